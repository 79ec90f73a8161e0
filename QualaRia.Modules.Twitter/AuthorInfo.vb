' Holds one tweet author as a display name and a URI. Both values start as DotNetNuke's null
' string until a constructor or setter fills them.
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

''' <summary>
''' Serializable tweet author with a display name and a URI.
''' </summary>
<Serializable()> _
Public NotInheritable Class AuthorInfo
    Implements IAuthorInfo

#Region " Members "

    ''' <summary>
    ''' These fields are public and back the properties directly, so writing p_Name or p_Uri changes
    ''' what Name and Uri return.
    ''' </summary>
    Public p_Name As String = Null.NullString
    Public p_Uri As String = Null.NullString

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(ByVal Name As String, ByVal Uri As String)

        p_Name = Name
        p_Uri = Uri

    End Sub

#End Region

#Region " Properties "

    Public Property Name() As String Implements IAuthorInfo.Name
        Get
            Return p_Name
        End Get
        Set(ByVal Value As String)
            p_Name = Value
        End Set
    End Property

    Public Property Uri() As String Implements IAuthorInfo.Uri
        Get
            Return p_Uri
        End Get
        Set(ByVal Value As String)
            p_Uri = Value
        End Set
    End Property

#End Region

End Class
