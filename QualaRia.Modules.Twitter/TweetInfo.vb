' Serializable record of one tweet: id, publish time, link, title, image and an AuthorInfo author.
' It holds data only and is set through its properties or the full constructor.
Imports System.Xml.Serialization
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

<Serializable()> _
Public NotInheritable Class TweetInfo
    Implements ITweetInfo

#Region " Members "

    Private p_Id As String = Null.NullString
    ''' <summary>
    ''' Null.NullDate is DateTime.MinValue, so an unset publish time reads as that minimum value.
    ''' </summary>
    Private p_Published As DateTime = Null.NullDate
    Private p_Link As String = Null.NullString
    Private p_Title As String = Null.NullString
    ''' <summary>
    ''' Author stays Nothing until it is set, so code reading Author.Name or Author.Uri has to check
    ''' for Nothing first.
    ''' </summary>
    Private p_Author As AuthorInfo = Nothing
    Private p_Image As String = Null.NullString

#End Region

#Region " Properties "

    Public Property Id() As String Implements ITweetInfo.Id
        Get
            Return p_Id
        End Get
        Set(ByVal Value As String)
            p_Id = Value
        End Set
    End Property

    Public Property Published() As DateTime Implements ITweetInfo.Published
        Get
            Return p_Published
        End Get
        Set(ByVal Value As DateTime)
            p_Published = Value
        End Set
    End Property

    Public Property Link() As String Implements ITweetInfo.Link
        Get
            Return p_Link
        End Get
        Set(ByVal Value As String)
            p_Link = Value
        End Set
    End Property

    Public Property Title() As String Implements ITweetInfo.Title
        Get
            Return p_Title
        End Get
        Set(ByVal Value As String)
            p_Title = Value
        End Set
    End Property

    Public Property Author() As AuthorInfo Implements ITweetInfo.Author
        Get
            Return p_Author
        End Get
        Set(ByVal Value As AuthorInfo)
            p_Author = Value
        End Set
    End Property

    Public Property Image() As String Implements ITweetInfo.Image
        Get
            Return p_Image
        End Get
        Set(ByVal Value As String)
            p_Image = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameters put Title before Link and Image before Author. Positional callers must follow
    ''' this order, because the string arguments would otherwise land in the wrong fields without
    ''' any error.
    ''' </summary>
    Public Sub New(ByVal Id As String, ByVal Published As DateTime, ByVal Title As String, ByVal Link As String, ByVal Image As String, ByVal Author As AuthorInfo)

        p_Id = Id
        p_Published = Published
        p_Title = Title
        p_Link = Link
        p_Author = Author
        p_Image = Image

    End Sub

#End Region

End Class
