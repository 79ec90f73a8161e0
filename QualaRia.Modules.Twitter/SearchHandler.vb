' HTTP handler that reads the search terms from the st query value and the text kept as
' AuthorSaidText from the as value. It passes both to SearchAPI.GetSearchResults and writes the
' returned text as a plain-text response.
Imports System.Web
Imports System.Web.SessionState
Imports System.Security.Policy
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Public Class SearchHandler
    Implements System.Web.IHttpHandler
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Members "

    Private p_SearchTerms As String = Null.NullString
    Private p_AuthorSaidText As String = Null.NullString

#End Region

#Region " Properties "

    Private ReadOnly Property SearchTerms() As String
        Get
            Return p_SearchTerms
        End Get
    End Property

    Private ReadOnly Property AuthorSaidText() As String
        Get
            Return p_AuthorSaidText
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        context.Response.ContentType = "text/plain"

        ' Both query values are required; if either is missing, an ArgumentNullException naming it
        ' is thrown and no search runs.
        If Not context.Request.QueryString("st") Is Nothing Then
            p_SearchTerms = context.Request.QueryString("st").ToString
        Else
            Throw New ArgumentNullException("st")
        End If

        If Not context.Request.QueryString("as") Is Nothing Then
            p_AuthorSaidText = context.Request.QueryString("as").ToString
        Else
            Throw New ArgumentNullException("as")
        End If

        context.Response.Write(SearchAPI.GetSearchResults(Me.SearchTerms, AuthorSaidText))
        ' Response.End stops the request here, so nothing else is appended after the results.
        context.Response.End()

    End Sub

    ''' <summary>
    ''' Returning False keeps ASP.NET from reusing an instance, so the values held in the instance
    ''' fields never carry over between requests.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

#End Region

End Class
