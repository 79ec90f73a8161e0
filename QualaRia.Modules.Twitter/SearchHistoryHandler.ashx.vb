Imports DotNetNuke.Common.Utilities
Imports System.Text
Imports System.Web
Imports System.Web.Services
Imports System.Web.SessionState

''' <summary>
''' HTTP handler that saves a search term for a user or returns a module's matching terms. It
''' implements IRequiresSessionState so the request runs with session state available.
''' </summary>
Public Class SearchHistoryHandler
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

#Region " Private Members "

    ''' <summary>
    ''' Filled from the query string during ProcessRequest. IsReusable is False, so each request
    ''' gets a fresh instance and these values never carry over between requests.
    ''' </summary>
    Private p_SearchTerms As String = Null.NullString
    Private p_Action As String = Null.NullString
    Private p_ModuleId As Int32 = Null.NullInteger
    Private p_UserId As Int32 = Null.NullInteger

#End Region

#Region " Properties "

    Private ReadOnly Property SearchTerms As String
        Get
            Return p_SearchTerms
        End Get
    End Property

    Private ReadOnly Property Action As String
        Get
            Return p_Action
        End Get
    End Property

    Private ReadOnly Property ModuleId As Int32
        Get
            Return p_ModuleId
        End Get
    End Property

    Private ReadOnly Property UserId As Int32
        Get
            Return p_UserId
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' The "get" reply is a JSON-style array, but it is still sent as plain text.
        context.Response.ContentType = "text/plain"
        ' All four parameters st, ac, mid and uid are required, even when the action does not use
        ' them. A missing one throws ArgumentNullException. An empty value passes this check.
        If context.Request.QueryString("st") IsNot Nothing Then
            p_SearchTerms = context.Request.QueryString("st").ToString
        Else
            Throw New ArgumentNullException("st")
        End If
        If context.Request.QueryString("ac") IsNot Nothing Then
            p_Action = context.Request.QueryString("ac").ToString
        Else
            Throw New ArgumentNullException("ac")
        End If
        If context.Request.QueryString("mid") IsNot Nothing Then
            ' NumberStyles.Integer allows a sign and surrounding whitespace. Non-numeric text
            ' throws FormatException, and values outside the Int32 range throw OverflowException.
            p_ModuleId = Int32.Parse(context.Request.QueryString("mid").ToString, System.Globalization.NumberStyles.Integer)
        Else
            Throw New ArgumentNullException("mid")
        End If
        If context.Request.QueryString("uid") IsNot Nothing Then
            p_UserId = Int32.Parse(context.Request.QueryString("uid").ToString, System.Globalization.NumberStyles.Integer)
        Else
            Throw New ArgumentNullException("uid")
        End If
        ' Rejects the request with 403 unless uid is the signed-in user's ID and that user has
        ' edit permission on module mid.
        If Me.UserId <> DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.UserID OrElse Not DotNetNuke.Security.PortalSecurity.HasEditPermissions(Me.ModuleId) Then
            Throw New HttpException(403, "uid must be the signed-in user, with edit rights on mid")
        End If

        Dim _TwitterController As TwitterController = New TwitterController

        ' Actions match case-insensitively, so "SAVE" also saves. Any other action writes nothing,
        ' and the response body stays empty.
        If String.Equals(Me.Action, "save", StringComparison.InvariantCultureIgnoreCase) Then
            ' The duplicate check is keyed on user and terms only, not module. A term this user
            ' already saved under another module is therefore not added again.
            If Not _TwitterController.DoesSearchHistoryExist(Me.UserId, Me.SearchTerms) Then
                _TwitterController.AddSearchHistory(Me.ModuleId, Me.UserId, Me.SearchTerms)
            End If
            ' Writes "true" whether or not a new row was added.
            context.Response.Write("true")
        ElseIf String.Equals(Me.Action, "get", StringComparison.InvariantCultureIgnoreCase) Then
            context.Response.Write(GetSearchHistory)
        End If

        ' Stops further processing of the request once the reply is written.
        context.Response.End()

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds an array string from this module's history matched against SearchTerms. Each
    ''' SearchText is escaped with JavaScriptStringEncode and quoted, so entries a and b give ["a",
    ''' "b"]. With no matches it returns Null.NullString instead of "[]".
    ''' </summary>
    Private Function GetSearchHistory() As String
        Dim RetValue As String

        Dim _TwitterController As TwitterController = New TwitterController
        Dim History As SearchHistoryInfoCollection = _TwitterController.GetSearchHistoryByModuleIdLike(Me.ModuleId, Me.SearchTerms)

        If History IsNot Nothing AndAlso History.Count > 0 Then
            Dim Index As Int32 = 0
            Dim SB As StringBuilder = New StringBuilder(20)

            SB.Append("[")
            For Each H As SearchHistoryInfo In History
                SB.AppendFormat("""{0}""", HttpUtility.JavaScriptStringEncode(H.SearchText))
                ' Index counts the entries so that the separator goes after every entry except the
                ' last.
                If Index <> History.Count - 1 Then
                    SB.Append(", ")
                End If
                Index += 1
            Next H
            SB.Append("]")

            RetValue = SB.ToString

        Else
            RetValue = Null.NullString
        End If

        Return RetValue

    End Function

#End Region

#Region " Unimplemented Properties "

    ''' <summary>
    ''' False makes ASP.NET create a new handler per request. This matters because the private
    ''' fields hold per-request state.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

#End Region

End Class
