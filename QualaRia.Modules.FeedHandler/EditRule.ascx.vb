' Edits or creates one find-and-replace rule of a feed, and offers a button that opens a preview
' of the rule applied to that feed. RuleId and FeedId come from the request and are parsed once
' each, then used to load the Rule and Feed records on demand. The first load fills the labels
' and, for an existing rule, the form. Submit updates the rule when RuleId is positive and adds
' one otherwise, then redirects to the feed's rule list. Test builds a URL for the test page from
' the current form values and opens it in a pop-up through a startup script.
#Region " Namespaces "

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Utilities

#End Region

Public Class EditRule
    Inherits WNSPortalModuleBase

#Region " Declarations (fields, properties) "

    ''' <summary>
    ''' Cached request values: Null.NullInteger means "not read yet", so each getter parses its
    ''' parameter once. A missing parameter leaves the value at Null.NullInteger, which the handlers
    ''' treat as a new rule.
    ''' </summary>
    Private p_RuleId As Integer = Null.NullInteger
    Private p_Feed As FeedInfo = Nothing
    Private p_Rule As FeedRuleInfo = Nothing
    Private p_FeedId As Integer = Null.NullInteger

    Protected WithEvents vsError As ValidationSummary
    Protected WithEvents lblRuleName As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtRuleName As TextBox
    Protected WithEvents rfvRuleName As RequiredFieldValidator
    Protected WithEvents lblLookFor As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents rfvLookFor As RequiredFieldValidator
    Protected WithEvents txtLookFor As TextBox
    Protected WithEvents lblReplaceWith As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtReplaceWith As TextBox
    Protected WithEvents lnkTestRule As LinkButton
    Protected WithEvents lnkSubmit As LinkButton
    Protected WithEvents lnkDelete As LinkButton
    Protected WithEvents lnkCancel As LinkButton
    Protected WithEvents lblTest As Label

    Private ReadOnly Property RuleId() As Integer
        Get
            If p_RuleId = Null.NullInteger Then
                If Not Request.Params("RuleId") Is Nothing Then
                    ' Integer.Parse throws FormatException on a non-numeric RuleId; when this
                    ' happens during Page_Load, the exception ends up in
                    ' ProcessModuleLoadException.
                    p_RuleId = Integer.Parse(Request.Params("RuleId").ToString, NumberStyles.Integer)
                End If
            End If
            Return p_RuleId
        End Get
    End Property

    Private ReadOnly Property FeedId() As Integer
        Get
            If p_FeedId = Null.NullInteger Then
                If Not Request.Params("FeedId") Is Nothing Then
                    p_FeedId = Integer.Parse(Request.Params("FeedId").ToString, NumberStyles.Integer)
                End If
            End If
            Return p_FeedId
        End Get
    End Property

    Private ReadOnly Property Feed() As FeedInfo
        Get
            If p_Feed Is Nothing Then
                ' Loaded from the FeedId parameter on first use; saving and GoBack both take
                ' Feed.FeedId from this record, not from the raw parameter.
                p_Feed = FeedHandlerController.GetFeed(FeedId)
            End If
            Return p_Feed
        End Get
    End Property

    Private Property Rule() As FeedRuleInfo
        Get
            If p_Rule Is Nothing Then
                p_Rule = FeedHandlerController.GetFeedRule(RuleId)
            End If
            Return p_Rule
        End Get
        Set(ByVal value As FeedRuleInfo)
            p_Rule = value
        End Set
    End Property

#End Region

#Region " Page Events "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is filled only on the first request. On postback the TextBoxes keep the
            ' user's edits and the LinkButton texts come back from view state, so binding again
            ' would overwrite the input.
            If Not Page.IsPostBack Then
                BindData()
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCancel.Click
        GoBack()
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        ' Null.NullInteger here means no RuleId was passed, which is the unsaved new-rule case, so
        ' there is nothing to delete.
        If RuleId <> Null.NullInteger Then
            FeedHandlerController.DeleteFeedRule(RuleId)
            Response.Redirect(NavigateURL())
        Else
            Skins.Skin.AddModuleMessage(Me, GetLocalizedString("Error.RuleIdNull"), Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        End If
    End Sub

    Private Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSubmit.Click
        If Page.IsValid Then
            Try
                ' Any positive id updates that rule; a missing id (Null.NullInteger), zero or a
                ' negative id adds a new rule under the current feed.
                If RuleId > 0 Then
                    FeedHandlerController.UpdateFeedRule(RuleId, Feed.FeedId, txtRuleName.Text, txtLookFor.Text, txtReplaceWith.Text)
                Else
                    FeedHandlerController.AddFeedRule(Feed.FeedId, txtRuleName.Text, txtLookFor.Text, txtReplaceWith.Text)
                End If
                GoBack()
            Catch exc As System.Threading.ThreadAbortException
                ' GoBack's redirect ends the response by aborting the thread: the save went through.
            Catch exc As Exception
                ' The error is shown in the module and logged, and the user stays on the form with
                ' their input intact.
                Skins.Skin.AddModuleMessage(Me, exc.Message & "<br />" & exc.StackTrace, Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
                LogException(exc)
            End Try
        End If
    End Sub

    Private Sub lnkTestRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkTestRule.Click
        ' Unlike the validators, this check also requires ReplaceWith. The alert uses a fixed
        ' script key, so it is registered at most once per response.
        If String.IsNullOrEmpty(txtLookFor.Text) Or String.IsNullOrEmpty(txtReplaceWith.Text) Then
            Dim message As String = GetLocalizedString("Error.FillInForm")
            ClientAPI.RegisterStartUpScript(Page, "WnsXfhEditRule_Alert", GetClientScriptBlock(String.Format("alert('{0}');", message)))
        Else
            Dim url As String = GetFeedRuleTestUrl()
            ' JavaScriptStringEncode escapes quotes and backslashes so the URL stays inside the
            ' single-quoted JavaScript literal; because the window is named WnsXfhFeedComparer,
            ' later tests reuse the same window.
            ClientAPI.RegisterStartUpScript(Page, "WnsXfhEditRule_Window", GetClientScriptBlock(String.Format("window.open('{0}','WnsXfhFeedComparer','status=0,toolbar=0,menubar=0,resizable=0,scrollbars=1,height=600,width=800');", System.Web.HttpUtility.JavaScriptStringEncode(url))))
        End If
    End Sub

#End Region

#Region " Private Methods "

    Private Sub BindData()
        LocalizePage()

        ' Delete is offered whenever a RuleId was passed, even if no rule with that id turns out
        ' to exist.
        lnkDelete.Visible = (RuleId <> Null.NullInteger)

        lnkTestRule.Attributes.Add("onclick", "runWnsXfhRuleTest();")

        If RuleId <> Null.NullInteger Then
            ' Rule is fetched lazily at this point; if no rule matches the id, the form stays
            ' blank and an error message is shown.
            If Not Rule Is Nothing Then
                txtRuleName.Text = Rule.RuleName
                txtLookFor.Text = Rule.LookFor
                txtReplaceWith.Text = Rule.ReplaceWith
            Else
                Skins.Skin.AddModuleMessage(Me, GetLocalizedString("Error.RuleNotFound"), Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
                Exit Sub
            End If
        End If
    End Sub

    Private Sub LocalizePage()
        lnkCancel.Text = GetLocalizedString("lnkCancel.Text")
        lnkDelete.Text = GetLocalizedString("lnkDelete.Text")
        ' The confirm result is returned, so cancelling the dialog stops the postback that would
        ' reach lnkDelete_Click.
        lnkDelete.Attributes.Add("onclick", String.Format("return confirm('{0}');", GetLocalizedString("lnkDelete.Confirm")))
        lnkSubmit.Text = GetLocalizedString("lnkSubmit.Text")
        lnkTestRule.Text = GetLocalizedString("lnkTestRule.Text")

        rfvLookFor.ErrorMessage = GetLocalizedString("rfvLookFor.ErrorMessage")
        rfvRuleName.ErrorMessage = GetLocalizedString("rfvRuleName.ErrorMessage")
    End Sub

    Private Sub GoBack()
        ' Goes back to the rule list of the same feed, passing FeedId so that control can load it
        ' again.
        Response.Redirect(EditUrl(Null.NullString, Null.NullString, "EditRules", "FeedId=" & Feed.FeedId))
    End Sub

    Private Function GetFeedRuleTestUrl() As String
        Try
            ' /DesktopModules/WnsModules/FeedHandler/FeedRuleTest.aspx?FeedUrl="..."&LookFor="..."&ReplaceWith="..."
            ' ResolveClientUrl turns the module-relative path into a URL the browser can use
            ' from the current page.
            Dim strFeedRuleTestUrl As String = Page.ResolveClientUrl(ModulePath & "FeedRuleTest.aspx")

            Dim strQueryString As String = "?FeedUrl={0}&LookFor={1}&ReplaceWith={2}"

            ' Null.NullInteger is -1, so a module id of 0 or above selects the portal RSS URL of
            ' that module; otherwise the feed's import URL is used.
            If Feed.FeedModuleId > Null.NullInteger Then

                ' Each value is URL-encoded so that characters such as & or = in the pattern
                ' cannot split the query; for example, LookFor "a&b c" becomes "a%26b+c".
                strQueryString = String.Format(strQueryString, Server.UrlEncode(FeedHandlerController.GetDNNRssUrl(Feed.FeedModuleId)), Server.UrlEncode(txtLookFor.Text), Server.UrlEncode(txtReplaceWith.Text))

            Else

                strQueryString = String.Format(strQueryString, Server.UrlEncode(Feed.FeedImportUrl), Server.UrlEncode(txtLookFor.Text), Server.UrlEncode(txtReplaceWith.Text))

            End If

            Return strFeedRuleTestUrl & strQueryString

        Catch ex As Exception
            LogException(ex)
            Throw ex
        End Try
    End Function

#End Region

End Class
