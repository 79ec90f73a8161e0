Imports System.Web
Imports System.Web.SessionState
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Exceptions

''' <summary>
''' An HTTP handler that reads module settings from the query string, checks that the user has edit
''' rights, and saves the settings either for the whole module or for one tab-module instance.
''' Implementing IRequiresSessionState gives the handler access to session state during the request.
''' On success it answers with the plain text "true".
''' </summary>
Public Class SettingsHandler : Implements Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

#Region " Global Members "

    ''' <summary>
    ''' Holds the framework's null integer until ProcessRequest parses "tmid". Together with
    ''' ModuleId, this id keys every save and delete below.
    ''' </summary>
    Private p_TabModuleId As Integer = Null.NullInteger
    Private p_ModuleId As Integer = Null.NullInteger
    Private p_TwitterConsumerKey As String = Null.NullString
    Private p_TwitterConsumerSecret As String = Null.NullString
    Private p_TwitterSearchTerms As String = Null.NullString
    Private p_TwitterRefreshRate As Integer = Null.NullInteger
    ''' <summary>
    ''' Nullable, so a value that has not been parsed yet is told apart from False. It is set from
    ''' "jh".
    ''' </summary>
    Private p_jQueryHosted As Boolean? = Nothing
    Private p_jQueryHostedUrl As String = Null.NullString
    ''' <summary>
    ''' Set only when "jh" is true. Otherwise it stays Nothing, and the jQueryUIHosted property
    ''' reads it as False.
    ''' </summary>
    Private p_jQueryUIHosted As Boolean? = Nothing
    Private p_jQueryUIHostedUrl As String = Null.NullString
    Private p_jQueryUITheme As String = Null.NullString
    ''' <summary>
    ''' Set from "sg". It decides whether SaveSettings writes at module scope or at tab-module
    ''' scope.
    ''' </summary>
    Private p_SettingsGlobal As Boolean? = Nothing

#End Region

#Region " Properties "
    Protected ReadOnly Property TabModuleId() As Integer
        Get
            Return p_TabModuleId
        End Get
    End Property
    Protected ReadOnly Property ModuleId() As Integer
        Get
            Return p_ModuleId
        End Get
    End Property
    Protected ReadOnly Property TwitterConsumerKey() As String
        Get
            Return p_TwitterConsumerKey
        End Get
    End Property
    Protected ReadOnly Property TwitterConsumerSecret() As String
        Get
            Return p_TwitterConsumerSecret
        End Get
    End Property
    Protected ReadOnly Property TwitterSearchTerms() As String
        Get
            Return p_TwitterSearchTerms
        End Get
    End Property
    Protected ReadOnly Property TwitterRefreshRate() As Integer
        Get
            Return p_TwitterRefreshRate
        End Get
    End Property
    ''' <summary>
    ''' Converts the nullable field to Boolean. ProcessRequest and SaveSettings read it only after
    ''' "jh" has been parsed.
    ''' </summary>
    Protected ReadOnly Property jQueryHosted() As Boolean
        Get
            Return p_jQueryHosted
        End Get
    End Property
    Protected ReadOnly Property jQueryHostedUrl() As String
        Get
            Return p_jQueryHostedUrl
        End Get
    End Property
    ''' <summary>
    ''' GetValueOrDefault turns an unset field into False. So when "jh" is false, "jqueryui.hosted"
    ''' is saved as "False".
    ''' </summary>
    Protected ReadOnly Property jQueryUIHosted() As Boolean
        Get
            Return p_jQueryUIHosted.GetValueOrDefault()
        End Get
    End Property
    Protected ReadOnly Property jQueryUIHostedUrl() As String
        Get
            Return p_jQueryUIHostedUrl
        End Get
    End Property
    Protected ReadOnly Property jQueryUITheme() As String
        Get
            Return p_jQueryUITheme
        End Get
    End Property
    ''' <summary>
    ''' Converts the nullable field to Boolean. It is read only after "sg" has been parsed.
    ''' </summary>
    Protected ReadOnly Property SettingsGlobal() As Boolean
        Get
            Return p_SettingsGlobal
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Reads the query parameters in a fixed order, fills the fields, then saves. A missing
    ''' required parameter or an unparsable value throws before SaveSettings runs, so a partial
    ''' request stores nothing.
    ''' </summary>
    Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Try
            ' Turns off caching so each call reaches the server instead of a cached "true".
            context.Response.Cache.SetCacheability(HttpCacheability.NoCache)
            context.Response.ContentType = "text/plain"

            ' Both ids must be parsed before the permission check, because HasEditPermissions
            ' takes ModuleId.
            If Not context.Request.QueryString("tmid") Is Nothing Then
                p_TabModuleId = Int32.Parse(context.Request.QueryString("tmid").ToString, System.Globalization.NumberStyles.Integer)
            Else
                Throw New ArgumentNullException("tmid parameter missing")
            End If
            If Not context.Request.QueryString("mid") Is Nothing Then
                p_ModuleId = Int32.Parse(context.Request.QueryString("mid").ToString, System.Globalization.NumberStyles.Integer)
            Else
                Throw New ArgumentNullException("mid parameter missing")
            End If
            ' Edit rights are checked before any setting value is read. A user without them gets a
            ' 403 HttpException, which the Catch below logs.
            If Not DotNetNuke.Security.PortalSecurity.HasEditPermissions(ModuleId) Then
                Throw New HttpException(403, "edit rights on mid missing")
            End If
            ' The key and secret are optional. When absent they keep Null.NullString, and that
            ' value is what SaveSettings writes.
            If Not context.Request.QueryString("tck") Is Nothing Then
                p_TwitterConsumerKey = context.Request.QueryString("tck").ToString
            End If
            If Not context.Request.QueryString("tcs") Is Nothing Then
                p_TwitterConsumerSecret = context.Request.QueryString("tcs").ToString
            End If
            If Not context.Request.QueryString("jh") Is Nothing Then
                ' Boolean.Parse accepts "true" or "false" in any letter case. Text such as "1"
                ' throws a FormatException and ends the request.
                p_jQueryHosted = Boolean.Parse(context.Request.QueryString("jh").ToString)
            Else
                Throw New ArgumentNullException("jh parameter missing")
            End If
            ' "jhu" and "juih" are required only when hosting is on. With "jh=false" they are
            ' ignored even if sent.
            If jQueryHosted Then
                If Not context.Request.QueryString("jhu") Is Nothing Then
                    p_jQueryHostedUrl = context.Request.QueryString("jhu").ToString
                Else
                    Throw New ArgumentNullException("jhu parameter missing")
                End If
                If Not context.Request.QueryString("juih") Is Nothing Then
                    p_jQueryUIHosted = Boolean.Parse(context.Request.QueryString("juih").ToString)
                Else
                    Throw New ArgumentNullException("juih parameter missing")
                End If
            End If
            ' "juihu" is required on every request, though SaveSettings stores it only when jQuery
            ' hosting is on.
            If Not context.Request.QueryString("juihu") Is Nothing Then
                p_jQueryUIHostedUrl = context.Request.QueryString("juihu").ToString
            Else
                Throw New ArgumentNullException("juihu parameter missing")
            End If
            If Not context.Request.QueryString("juit") Is Nothing Then
                p_jQueryUITheme = context.Request.QueryString("juit").ToString
            Else
                Throw New ArgumentNullException("juit parameter missing")
            End If
            If Not context.Request.QueryString("sg") Is Nothing Then
                p_SettingsGlobal = Boolean.Parse(context.Request.QueryString("sg").ToString)
            Else
                Throw New ArgumentNullException("sg parameter missing")
            End If
            If Not context.Request.QueryString("trr") Is Nothing Then
                ' NumberStyles.Integer allows surrounding whitespace and a leading sign, so " -5 "
                ' parses to -5. No range check follows.
                p_TwitterRefreshRate = Int32.Parse(context.Request.QueryString("trr").ToString, System.Globalization.NumberStyles.Integer)
            Else
                Throw New ArgumentNullException("trr parameter missing")
            End If
            If Not context.Request.QueryString("tst") Is Nothing Then
                p_TwitterSearchTerms = context.Request.QueryString("tst").ToString
            Else
                Throw New ArgumentNullException("tst parameter missing")
            End If

            ' Reached only after every required parameter has been read and parsed.
            SaveSettings()

            ' The client sees "true" only when parsing, the permission check and every save have
            ' succeeded.
            context.Response.Write("true")

        Catch e As System.Exception
            ' Every failure, including the 403 for missing edit rights, is logged through the
            ' DotNetNuke exception service.
            LogException(e)

            ' In edit mode the message and stack trace become the response body, and Response.End
            ' stops processing. Otherwise nothing is written, so the caller gets no "true".
            If IsEditMode() Then
                context.Response.Write(e.Message & Environment.NewLine & e.StackTrace)
                context.Response.End()
            End If
        End Try
    End Sub

#Region " Support Methods "
    ''' <summary>
    ''' First records the chosen scope on the tab module, then clears every stored key at both
    ''' scopes, then writes the values to the chosen scope only. Clearing both scopes means
    ''' switching between global and instance settings leaves no old copy in the scope that is no
    ''' longer used.
    ''' </summary>
    Private Sub SaveSettings()
        Dim ctlModule As New ModuleController

        ' Written at tab-module level whichever scope is chosen. DeleteSettings never removes it.
        ctlModule.UpdateTabModuleSetting(TabModuleId, "settings.global", SettingsGlobal.ToString)

        DeleteSettings(ctlModule)

        If SettingsGlobal Then
            ctlModule.UpdateModuleSetting(ModuleId, "twitter.consumer.key", TwitterConsumerKey)
            ctlModule.UpdateModuleSetting(ModuleId, "twitter.consumer.secret", TwitterConsumerSecret)
            ctlModule.UpdateModuleSetting(ModuleId, "twitter.search.terms", TwitterSearchTerms)
            ctlModule.UpdateModuleSetting(ModuleId, "twitter.refresh.rate", TwitterRefreshRate.ToString)
            ctlModule.UpdateModuleSetting(ModuleId, "jquery.hosted", jQueryHosted.ToString)
            ' The URLs are written only when hosting is on. Because DeleteSettings has just
            ' removed them, turning hosting off leaves no URL keys stored.
            If jQueryHosted Then
                ctlModule.UpdateModuleSetting(ModuleId, "jquery.hosted.url", jQueryHostedUrl)
                ctlModule.UpdateModuleSetting(ModuleId, "jqueryui.hosted.url", jQueryUIHostedUrl)
            End If
            ' Written in both cases. With "jh=false" this stores "False" because of
            ' GetValueOrDefault.
            ctlModule.UpdateModuleSetting(ModuleId, "jqueryui.hosted", jQueryUIHosted.ToString)
            ctlModule.UpdateModuleSetting(ModuleId, "jqueryui.theme", jQueryUITheme)
        Else
            ' Same keys and values as the module branch, but stored against this one tab-module
            ' instance.
            ctlModule.UpdateTabModuleSetting(TabModuleId, "twitter.consumer.key", TwitterConsumerKey)
            ctlModule.UpdateTabModuleSetting(TabModuleId, "twitter.consumer.secret", TwitterConsumerSecret)
            ctlModule.UpdateTabModuleSetting(TabModuleId, "twitter.search.terms", TwitterSearchTerms)
            ctlModule.UpdateTabModuleSetting(TabModuleId, "twitter.refresh.rate", TwitterRefreshRate.ToString)
            ctlModule.UpdateTabModuleSetting(TabModuleId, "jquery.hosted", jQueryHosted.ToString)
            If jQueryHosted Then
                ctlModule.UpdateTabModuleSetting(TabModuleId, "jquery.hosted.url", jQueryHostedUrl)
                ctlModule.UpdateTabModuleSetting(TabModuleId, "jqueryui.hosted.url", jQueryUIHostedUrl)
            End If
            ctlModule.UpdateTabModuleSetting(TabModuleId, "jqueryui.hosted", jQueryUIHosted.ToString)
            ctlModule.UpdateTabModuleSetting(TabModuleId, "jqueryui.theme", jQueryUITheme)
        End If
    End Sub

    ''' <summary>
    ''' Removes the same nine keys at module level and at tab-module level. The key strings must
    ''' match those written in SaveSettings, or old values survive the save.
    ''' </summary>
    Private Sub DeleteSettings(ByVal ctlModule As ModuleController)

        ' delete the module-level settings
        ctlModule.DeleteModuleSetting(ModuleId, "twitter.consumer.key")
        ctlModule.DeleteModuleSetting(ModuleId, "twitter.consumer.secret")
        ctlModule.DeleteModuleSetting(ModuleId, "twitter.search.terms")
        ctlModule.DeleteModuleSetting(ModuleId, "twitter.refresh.rate")
        ctlModule.DeleteModuleSetting(ModuleId, "jquery.hosted")
        ctlModule.DeleteModuleSetting(ModuleId, "jquery.hosted.url")
        ctlModule.DeleteModuleSetting(ModuleId, "jqueryui.hosted")
        ctlModule.DeleteModuleSetting(ModuleId, "jqueryui.hosted.url")
        ctlModule.DeleteModuleSetting(ModuleId, "jqueryui.theme")

        ' delete the instance-level settings
        ctlModule.DeleteTabModuleSetting(TabModuleId, "twitter.consumer.key")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "twitter.consumer.secret")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "twitter.search.terms")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "twitter.refresh.rate")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "jquery.hosted")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "jquery.hosted.url")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "jqueryui.hosted")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "jqueryui.hosted.url")
        ctlModule.DeleteTabModuleSetting(TabModuleId, "jqueryui.theme")
    End Sub
#End Region

    ''' <summary>
    ''' False makes ASP.NET create a new handler for each request. The fields hold one request's
    ''' values, so a shared instance would mix requests.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
