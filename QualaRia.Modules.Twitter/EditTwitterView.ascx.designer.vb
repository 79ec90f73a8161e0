Option Strict On
Option Explicit On


Partial Public Class EditTwitterView

    '''<summary>
    '''lblTwitterConsumerKey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTwitterConsumerKey As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtTwitterConsumerKey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTwitterConsumerKey As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTwitterConsumerSecret control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTwitterConsumerSecret As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtTwitterConsumerSecret control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTwitterConsumerSecret As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTwitterSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTwitterSearch As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtTwitterSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTwitterSearch As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfvTwitterSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvTwitterSearch As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblTweetRefresh control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTweetRefresh As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''txtTweetRefresh control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTweetRefresh As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lblHostjQueryUI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHostjQueryUI As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkHostjQueryUI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkHostjQueryUI As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbljQueryUICSS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbljQueryUICSS As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''cboTheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboTheme As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lblModuleSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblModuleSettings As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''chkModuleSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkModuleSettings As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cmdSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.LinkButton
End Class
