' Edit screen for a Twitter module instance. On every request it localizes the labels and adds the
' jQuery plugin scripts and stylesheets, and on the first request only it fills the inputs from
' the current settings. Save records the search terms in the search history, at most once per
' user, and stores them in tab-module settings. It then writes the remaining settings either to
' the module, shared by every placement of it, or to this one placement, depending on the global
' checkbox. Save and Cancel both end by redirecting to the module's default view.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Reflection
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Skins
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security

Public MustInherit Class EditTwitterView
    Inherits WNSPortalModuleBase

#Region " Constants "

    ''' <summary>
    ''' Each plugin script is registered with the page under one of these keys, so a second
    ''' registration under the same key is skipped.
    ''' </summary>
    Private Const c_AutoCompleteKey As String = "jquery.plugin.autocomplete"
    Private Const c_SizzleCSSKey As String = "jquery.plugin.sizzlecss"
    Private Const c_SelectMenuKey As String = "jquery.plugin.selectmenu"
    Private Const c_jqTransformKey As String = "jquery.plugin.jqtransform"

#End Region

#Region " Members "

    ''' <summary>
    ''' Cache for SettingsHandlerPath; empty means the path has not been built yet, and user
    ''' controls are created anew on each request.
    ''' </summary>
    Private p_SettingsHandlerPath As String = String.Empty

#End Region

#Region " Properties "

    Protected ReadOnly Property SettingsHandlerPath() As String
        Get
            If Not String.IsNullOrEmpty(p_SettingsHandlerPath) Then
                Return p_SettingsHandlerPath
            Else
                If Request.IsSecureConnection Then
                    p_SettingsHandlerPath = "https://" & Request.Url.Authority & ControlPath & "settings.ashx"
                Else
                    p_SettingsHandlerPath = "http://" & Request.Url.Authority & ControlPath & "settings.ashx"
                End If
                Return p_SettingsHandlerPath
            End If
        End Get
    End Property

    Private p_SearchHistoryHandlerPath As String = String.Empty

    ''' <summary>
    ''' Built the same way as SettingsHandlerPath, but pointing at SearchHistory.ashx in the
    ''' control's folder, and cached after the first read.
    ''' </summary>
    Protected ReadOnly Property SearchHistoryHandlerPath() As String
        Get
            If Not String.IsNullOrEmpty(p_SearchHistoryHandlerPath) Then
                Return p_SearchHistoryHandlerPath
            Else
                If Request.IsSecureConnection Then
                    p_SearchHistoryHandlerPath = "https://" & Request.Url.Authority & ControlPath & "SearchHistory.ashx"
                Else
                    p_SearchHistoryHandlerPath = "http://" & Request.Url.Authority & ControlPath & "SearchHistory.ashx"
                End If
                Return p_SearchHistoryHandlerPath
            End If
        End Get
    End Property

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any failure while binding goes to DotNetNuke's module load exception handling instead of
        ' breaking the whole page.
        Try

            BindData()

        Catch exc As Exception
            'Module failed to load
            ProcessModuleLoadException(Me, exc, IsEditable)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        SendToDefaultView()

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        ' Settings must be saved before the redirect, because Response.Redirect ends the request
        ' and nothing after it runs.
        SaveSettings()
        SendToDefaultView()

    End Sub

#End Region

#Region " Private Methods "

    Private Sub BindData()

        LocalizeModule()

        ImportPlugins()

        ' Inputs are filled only on the first request. On a postback they keep what the user
        ' typed, so Save reads the edited values rather than the stored ones.
        If Not Page.IsPostBack Then
            LoadSettings()
        End If

    End Sub

    Private Sub ImportPlugins()

        ' The stylesheet path comes from the jQueryUITheme setting; for example, ui-lightness
        ' gives css/ui-lightness/jquery-ui.css under the control path. Header links are added on
        ' every request, unlike the keyed scripts below.
        Page.Header.Controls.Add(New LiteralControl(String.Format("<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", ControlPath & String.Format("css/{0}/jquery-ui.css", jQueryUITheme))))

        ' The final False means the tag is written exactly as given, without the page wrapping it
        ' in its own script element.
        If Not Page.ClientScript.IsClientScriptBlockRegistered(c_AutoCompleteKey) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, c_AutoCompleteKey, String.Format("<script language=""javascript"" type=""text/javascript"" src=""{0}""></script>", ControlPath & "js/jquery.autocomplete-min.js"), False)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered(c_SizzleCSSKey) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, c_SizzleCSSKey, String.Format("<script language=""javascript"" type=""text/javascript"" src=""{0}""></script>", ControlPath & "js/iphone-style-switches/sizzle.js"), False)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered(c_jqTransformKey) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, c_jqTransformKey, String.Format("<script language=""javascript"" type=""text/javascript"" src=""{0}""></script>", ControlPath & "js/jqTransform/jquery.jqtransform.js"), False)
        End If

        Page.Header.Controls.Add(New LiteralControl(String.Format("<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", ControlPath & "js/jqTransform/jqtransform.css")))

    End Sub

    Private Sub LocalizeModule()

        Me.rfvTwitterSearch.ErrorMessage = Me.GetLocalizedString("rfvTwitterSearch.ErrorMessage")
        Me.cmdCancel.Text = Me.GetLocalizedString("cmdCancel.Text")
        Me.cmdSave.Text = Me.GetLocalizedString("cmdSave.Text")

    End Sub

    Private Sub LoadSettings()

        Me.txtTwitterConsumerKey.Text = Me.TwitterConsumerKey
        Me.txtTwitterConsumerSecret.Text = Me.TwitterConsumerSecret
        Me.txtTwitterSearch.Text = Me.TwitterSearchTerms
        Me.chkHostjQueryUI.Checked = Me.jQueryUIHosted
        Try
            ' FindByValue returns Nothing when the stored theme is not among the list items, and
            ' setting Selected on Nothing throws; the Catch then selects ui-lightness. If that
            ' item is also absent, the second exception reaches Page_Load's handler.
            Me.cboTheme.Items.FindByValue(Me.jQueryUITheme).Selected = True
        Catch
            Me.cboTheme.Items.FindByValue("ui-lightness").Selected = True
        End Try
        Me.chkModuleSettings.Checked = Me.SettingsGlobal

    End Sub

    Private Sub SaveSettings()

        Dim _TwitterController As New TwitterController
        Dim _PortalSecurity As New PortalSecurity
        ' The search text is trimmed and stripped of markup before going into the history, and an
        ' entry the same user already has with the same text is not added again.
        Dim _Search As String = _PortalSecurity.InputFilter(Me.txtTwitterSearch.Text.Trim, PortalSecurity.FilterFlag.NoMarkup)

        If Not _TwitterController.DoesSearchHistoryExist(Me.UserId, _Search) Then _TwitterController.AddSearchHistory(Me.ModuleId, Me.UserId, _Search)

        Dim _Settings As New ModuleController

        ' The search terms and the global flag are always stored for this tab placement, whichever
        ' branch follows; the stored terms are the textbox text as typed.
        _Settings.UpdateTabModuleSetting(Me.TabModuleId, "twitter.search.terms", Me.txtTwitterSearch.Text)

        _Settings.UpdateTabModuleSetting(Me.TabModuleId, "settings.global", Me.chkModuleSettings.Checked.ToString)

        ' When checked, the credentials, refresh rate and jQuery UI options go to module settings,
        ' which every tab placement of this module shares; otherwise they go only to this
        ' placement's tab-module settings.
        If Me.chkModuleSettings.Checked Then

            ' Update Module Level 
            _Settings.UpdateModuleSetting(Me.ModuleId, "settings.global", Me.chkModuleSettings.Checked.ToString)

            _Settings.UpdateModuleSetting(Me.ModuleId, "twitter.consumer.key", Me.txtTwitterConsumerKey.Text)

            _Settings.UpdateModuleSetting(Me.ModuleId, "twitter.consumer.secret", Me.txtTwitterConsumerSecret.Text)

            _Settings.UpdateModuleSetting(Me.ModuleId, "twitter.refresh.rate", Me.txtTweetRefresh.Value)

            _Settings.UpdateModuleSetting(Me.ModuleId, "jqueryui.hosted", Me.chkHostjQueryUI.Checked.ToString)

            _Settings.UpdateModuleSetting(Me.ModuleId, "jqueryui.theme", Me.cboTheme.Value)

        Else
            ' Update Tab Module Level 

            _Settings.UpdateTabModuleSetting(Me.TabModuleId, "twitter.consumer.key", Me.txtTwitterConsumerKey.Text)

            _Settings.UpdateTabModuleSetting(Me.TabModuleId, "twitter.consumer.secret", Me.txtTwitterConsumerSecret.Text)

            _Settings.UpdateTabModuleSetting(Me.TabModuleId, "twitter.refresh.rate", Me.txtTweetRefresh.Value)

            _Settings.UpdateTabModuleSetting(Me.TabModuleId, "jqueryui.hosted", Me.chkHostjQueryUI.Checked.ToString)

            _Settings.UpdateTabModuleSetting(Me.TabModuleId, "jqueryui.theme", Me.cboTheme.Value)

        End If

        ' Synchronizing the module makes DotNetNuke refresh its cached copies, so the new settings
        ' show on the next load.
        ModuleController.SynchronizeModule(Me.ModuleId)

    End Sub

    Private Sub SendToDefaultView()

        ' NavigateURL with no arguments gives the current page's URL, returning the user to the
        ' module's normal view.
        Response.Redirect(NavigateURL())

    End Sub

    ''' <summary>
    ''' Logs the exception, then shows it on the module. Superusers and portal administrators also
    ''' see the stack trace; other users see only the message.
    ''' </summary>
    Private Sub HandleException(ByVal exc As Exception)

        Exceptions.LogException(exc)

        If UserInfo.IsSuperUser Or UserInfo.IsInRole(PortalSettings.AdministratorRoleName) Then
            Skin.AddModuleMessage(Me, exc.Message & "<br />" & exc.StackTrace, Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        Else
            Skin.AddModuleMessage(Me, exc.Message, Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        End If

    End Sub

#End Region

End Class
