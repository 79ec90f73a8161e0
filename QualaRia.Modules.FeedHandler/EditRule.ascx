<%@ Control Language="C#" AutoEventWireup="false" Inherits="QualaRia.Modules.FeedHandler.EditRule" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<asp:ValidationSummary ID="vsError" runat="server" />
<script type="text/javascript">
  function runWnsXfhRuleTest() {
    document.getElementById('<%= lblTest.ClientID %>').innerHTML = '<%= GetLocalizedString("lblTest.Running") %>';
  }
</script>
<div>
  <dnn:LabelControl ID="lblRuleName" runat="server" Text="Rule name" />
  <asp:TextBox ID="txtRuleName" runat="server" />
  <asp:RequiredFieldValidator ID="rfvRuleName" runat="server" ControlToValidate="txtRuleName" Text="*" />
</div>
<div>
  <dnn:LabelControl ID="lblLookFor" runat="server" Text="Look for" />
  <asp:TextBox ID="txtLookFor" runat="server" />
  <asp:RequiredFieldValidator ID="rfvLookFor" runat="server" ControlToValidate="txtLookFor" Text="*" />
</div>
<div>
  <dnn:LabelControl ID="lblReplaceWith" runat="server" Text="Replace with" />
  <asp:TextBox ID="txtReplaceWith" runat="server" />
</div>
<div>
  <asp:LinkButton ID="lnkSubmit" runat="server" />
  <asp:LinkButton ID="lnkDelete" runat="server" CausesValidation="false" />
  <asp:LinkButton ID="lnkCancel" runat="server" CausesValidation="false" />
  <asp:LinkButton ID="lnkTestRule" runat="server" CausesValidation="false" />
  <asp:Label ID="lblTest" runat="server" />
</div>
