' Serializable record of one saved search: search id, module id, user id and search text. It can
' be built through its constructors or filled from a data reader through DotNetNuke's IHydratable
' contract, where KeyID is the same value as SearchId. Fields start at DotNetNuke's null values,
' so anything not set or not read stays null.
Imports System.Data
Imports System.Xml.Serialization
Imports System.Globalization
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

<Serializable()> _
Public NotInheritable Class SearchHistoryInfo
    Implements ISearchHistoryInfo
    Implements DotNetNuke.Entities.Modules.IHydratable

#Region " Members "

    Private p_SearchId As Integer = Null.NullInteger
    Private p_ModuleId As Integer = Null.NullInteger
    Private p_UserId As Integer = Null.NullInteger
    Private p_SearchText As String = Null.NullString

#End Region

#Region " Properties "

    Public Property SearchId() As Integer Implements ISearchHistoryInfo.SearchId
        Get
            Return p_SearchId
        End Get
        Set(ByVal Value As Integer)
            p_SearchId = Value
        End Set
    End Property

    Public Property ModuleId() As Integer Implements ISearchHistoryInfo.ModuleId
        Get
            Return p_ModuleId
        End Get
        Set(ByVal Value As Integer)
            p_ModuleId = Value
        End Set
    End Property

    Public Property UserId() As Integer Implements ISearchHistoryInfo.UserId
        Get
            Return p_UserId
        End Get
        Set(ByVal Value As Integer)
            p_UserId = Value
        End Set
    End Property

    Public Property SearchText() As String Implements ISearchHistoryInfo.SearchText
        Get
            Return p_SearchText
        End Get
        Set(ByVal Value As String)
            p_SearchText = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves SearchId at the null integer, for a record whose id has not been assigned yet.
    ''' </summary>
    Public Sub New(ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String)

        p_ModuleId = ModuleId
        p_UserId = UserId
        p_SearchText = SearchText

    End Sub

    Public Sub New(ByVal SearchId As Integer, ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal SearchText As String)

        p_SearchId = SearchId
        p_ModuleId = ModuleId
        p_UserId = UserId
        p_SearchText = SearchText

    End Sub

#End Region

    Public Property KeyID() As Integer Implements DotNetNuke.Entities.Modules.IHydratable.KeyID
        Get
            Return Me.p_SearchId
        End Get
        Set(ByVal value As Integer)
            Me.p_SearchId = value
        End Set
    End Property

    ''' <summary>
    ''' Reads every remaining row and overwrites the fields each time, so with several rows the last
    ''' one wins. A DBNull column gives an empty string that Integer.Parse rejects; the exception is
    ''' logged and the loop ends with the fields set so far. The reader is closed in every case, so
    ''' the caller cannot read from it afterwards.
    ''' </summary>
    Public Sub Fill(ByVal dr As System.Data.IDataReader) Implements DotNetNuke.Entities.Modules.IHydratable.Fill
        Try
            Do While dr.Read()
                If Not dr("SearchId") Is Nothing Then Me.p_SearchId = Integer.Parse(dr("SearchId").ToString, NumberStyles.Integer)
                If Not dr("ModuleId") Is Nothing Then Me.p_ModuleId = Integer.Parse(dr("ModuleId").ToString, NumberStyles.Integer)
                If Not dr("UserId") Is Nothing Then Me.p_UserId = Integer.Parse(dr("UserId").ToString, NumberStyles.Integer)
                If Not dr("SearchText") Is Nothing Then Me.p_SearchText = dr("SearchText").ToString()
            Loop

        Catch ex As Exception
            Exceptions.LogException(ex)

        Finally
            If Not dr.IsClosed Then
                dr.Close()
            End If

        End Try

    End Sub

End Class
