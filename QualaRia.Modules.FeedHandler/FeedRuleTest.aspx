<%@ Page Language="C#" AutoEventWireup="false" Inherits="QualaRia.Modules.FeedHandler.FeedRuleTest" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Feed rule test</title></head>
<body>
<h2>Before</h2><pre id="before"><asp:Literal ID="litBefore" runat="server" /></pre>
<h2>After</h2><pre id="after"><asp:Literal ID="litAfter" runat="server" /></pre>
</body>
</html>
