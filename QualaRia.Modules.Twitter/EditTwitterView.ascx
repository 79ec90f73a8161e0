<%@ Control Language="C#" AutoEventWireup="false" Inherits="QualaRia.Modules.Twitter.EditTwitterView" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<div>
  <dnn:LabelControl ID="lblTwitterConsumerKey" runat="server" Text="Consumer key" />
  <asp:TextBox ID="txtTwitterConsumerKey" runat="server" />
</div>
<div>
  <dnn:LabelControl ID="lblTwitterConsumerSecret" runat="server" Text="Consumer secret" />
  <asp:TextBox ID="txtTwitterConsumerSecret" runat="server" />
</div>
<div>
  <dnn:LabelControl ID="lblTwitterSearch" runat="server" Text="Search terms" />
  <asp:TextBox ID="txtTwitterSearch" runat="server" />
  <asp:RequiredFieldValidator ID="rfvTwitterSearch" runat="server" ControlToValidate="txtTwitterSearch" />
</div>
<div>
  <dnn:LabelControl ID="lblTweetRefresh" runat="server" Text="Refresh rate" />
  <input type="text" id="txtTweetRefresh" runat="server" />
</div>
<div>
  <dnn:LabelControl ID="lblHostjQueryUI" runat="server" Text="Hosted jQuery UI" />
  <asp:CheckBox ID="chkHostjQueryUI" runat="server" />
</div>
<div>
  <dnn:LabelControl ID="lbljQueryUICSS" runat="server" Text="jQuery UI theme" />
  <select id="cboTheme" runat="server">
    <option value="ui-lightness">ui-lightness</option>
    <option value="ui-darkness">ui-darkness</option>
    <option value="smoothness">smoothness</option>
    <option value="start">start</option>
    <option value="redmond">redmond</option>
    <option value="sunny">sunny</option>
    <option value="cupertino">cupertino</option>
    <option value="le-frog">le-frog</option>
  </select>
</div>
<div>
  <dnn:LabelControl ID="lblModuleSettings" runat="server" Text="Settings for every instance of the module" />
  <asp:CheckBox ID="chkModuleSettings" runat="server" />
</div>
<div>
  <asp:LinkButton ID="cmdSave" runat="server" />
  <asp:LinkButton ID="cmdCancel" runat="server" CausesValidation="false" />
</div>
