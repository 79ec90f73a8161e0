Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Framework
Imports Twitterizer
Imports DotNetNuke.Entities
Imports DotNetNuke.UI
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Security
Imports DotNetNuke.Security.Permissions

''' <summary>
''' Module view control. On load it registers the jQuery UI stylesheet, then shows either an error
''' message when no search terms are set or the search results markup. It also offers an Edit menu
''' action. Members such as TwitterSearchTerms, jQueryUITheme and TwitterConsumerKey are not
''' declared in this class.
''' </summary>
Public MustInherit Class ViewTwitterView
    Inherits WNSPortalModuleBase
    Implements IActionable

#Region " Constants "

    ''' <summary>
    ''' Resource key for the menu title. c_Edit is the control key passed to EditUrl.
    ''' </summary>
    Private Const c_MenuItem_Title As String = "MenuItem.Edit.Title"
    Private Const c_Edit As String = "Edit"

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Backing fields for lazily loaded values. An empty value means the value has not been found
    ''' yet.
    ''' </summary>
    Private p_OAuth_Token As String = Null.NullString
    Private p_OAuth_Secret As String = Null.NullString
    Private p_TwitterUsername As String = Null.NullString
    Private p_TwitterUserId As Int32 = Null.NullInteger
    Private p_ShowAuthenticate As Boolean = Null.NullBoolean
    Private p_TokenResponse As OAuthTokenResponse = Nothing
    Private p_Tokens As OAuthTokens = Nothing
    Private p_SearchHandlerPath As String = Null.NullString

#End Region

#Region " Properties "

    Protected WithEvents phContent As PlaceHolder

    ''' <summary>
    ''' Reads the "oauth_token" cookie and caches it. When the cookie is absent the field stays
    ''' empty, so the next access checks the cookie again.
    ''' </summary>
    Private ReadOnly Property OAuth_Token As String
        Get
            If Not String.IsNullOrEmpty(p_OAuth_Token) Then
                Return p_OAuth_Token
            End If
            Dim cookie As System.Web.HttpCookie = Me.Request.Cookies.Item("oauth_token")
            If (cookie IsNot Nothing) Then
                p_OAuth_Token = cookie.Value
            End If
            Return p_OAuth_Token
        End Get
    End Property

    ''' <summary>
    ''' The secret is taken from the cookie named "oauth_verifier".
    ''' </summary>
    Private ReadOnly Property OAuth_Secret As String
        Get
            If Not String.IsNullOrEmpty(p_OAuth_Secret) Then
                Return p_OAuth_Secret
            End If
            Dim cookie As System.Web.HttpCookie = Me.Request.Cookies.Item("oauth_verifier")
            If (cookie IsNot Nothing) Then
                p_OAuth_Secret = cookie.Value
            End If
            Return p_OAuth_Secret
        End Get
    End Property

    Private ReadOnly Property TokenResponse As OAuthTokenResponse
        Get
            Return p_TokenResponse
        End Get
    End Property

    Private ReadOnly Property TwitterUsername As String
        Get
            Return p_TwitterUsername
        End Get
    End Property

    Private ReadOnly Property TwitterUserId As Int32
        Get
            Return p_TwitterUserId
        End Get
    End Property

    ''' <summary>
    ''' Built only when both the token and the secret are non-empty. And evaluates both getters, so
    ''' both cookies are read. Otherwise it returns Nothing, and later accesses try again.
    ''' </summary>
    Private ReadOnly Property Tokens As OAuthTokens
        Get
            If p_Tokens IsNot Nothing Then
                Return p_Tokens
            End If
            If Not String.IsNullOrEmpty(OAuth_Token) And Not String.IsNullOrEmpty(OAuth_Secret) Then
                p_Tokens = New OAuthTokens()
                p_Tokens.AccessToken = Me.OAuth_Token
                p_Tokens.AccessTokenSecret = Me.OAuth_Secret
                p_Tokens.ConsumerKey = TwitterConsumerKey
                p_Tokens.ConsumerSecret = TwitterConsumerSecret
            End If
            Return p_Tokens
        End Get
    End Property

    ''' <summary>
    ''' Set True by BindData when the token or secret is missing. It is protected so the control's
    ''' markup can read it.
    ''' </summary>
    Protected ReadOnly Property ShowAuthenticate As Boolean
        Get
            Return p_ShowAuthenticate
        End Get
    End Property

    Protected ReadOnly Property SearchHandlerPath As String
        Get
            If Not String.IsNullOrEmpty(p_SearchHandlerPath) Then
                Return p_SearchHandlerPath
            End If
            If Request.IsSecureConnection Then
                p_SearchHandlerPath = "https://" & Request.Url.Authority & ControlPath & "search.ashx"
            Else
                p_SearchHandlerPath = "http://" & Request.Url.Authority & ControlPath & "search.ashx"
            End If
            Return p_SearchHandlerPath
        End Get
    End Property

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' The stylesheet is registered before the content is bound. Any exception goes to
    ''' ProcessModuleLoadException, which receives IsEditable.
    ''' </summary>
    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ImportPlugins()
            BindData()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc, IsEditable)
        End Try
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' When hosted, a link tag to the CDN stylesheet, with the theme name in its path, is added
    ''' straight into the page head; this needs Page.Header to exist. Otherwise the local
    ''' css/{theme}/jquery-ui.css under ControlPath is registered.
    ''' </summary>
    Private Sub ImportPlugins()
        If jQueryUIHosted Then
            Me.Page.Header.Controls.Add(New LiteralControl(String.Format("<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", String.Format("http://ajax.googleapis.com/ajax/libs/jqueryui/1.8.14/themes/{0}/jquery-ui.css", Me.jQueryUITheme))))
        Else
            PageBase.RegisterStyleSheet(Me.Page, Me.ControlPath & String.Format("css/{0}/jquery-ui.css", Me.jQueryUITheme))
        End If
    End Sub

    Private Sub LocalizeModule()

    End Sub

    Private Sub BindData()
        LocalizeModule()
        ' Or evaluates both properties, so both cookies are read. Either one missing flags the
        ' authenticate prompt.
        If String.IsNullOrEmpty(Me.OAuth_Token) Or String.IsNullOrEmpty(Me.OAuth_Secret) Then
            p_ShowAuthenticate = True
        End If
        ' Without search terms a red error message is shown and no results are added.
        If String.IsNullOrEmpty(Me.TwitterSearchTerms) Then
            UI.Skins.Skin.AddModuleMessage(Me, GetLocalizedString("MissingModuleSettings.Text"), Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        Else
            BuildSearchResults()
        End If
    End Sub

    Private Sub BuildSearchResults()
        ' The returned string is inserted unchanged as a literal, with the localized "Author.Said"
        ' text passed in.
        phContent.Controls.Add(New LiteralControl(SearchAPI.GetSearchResults(Me.TwitterSearchTerms, GetLocalizedString("Author.Said"))))
    End Sub

#End Region

#Region " Optional Interfaces "

    ''' <summary>
    ''' Builds a new collection on each access, holding one Edit action. Its URL comes from EditUrl
    ''' with control key "Edit", and it requires Edit access level.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements IActionable.ModuleActions
        Get
            Dim Actions As New ModuleActionCollection
            Actions.Add(GetNextActionID, GetLocalizedString(c_MenuItem_Title), String.Empty, String.Empty, String.Empty, EditUrl(String.Empty, String.Empty, c_Edit), False, SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#End Region

End Class
