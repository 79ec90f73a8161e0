<%@ Page Language="C#" Inherits="DotNetNuke.Framework.DefaultPage" %>
<%-- Stand-in for the DotNetNuke host page (stubs/DotNetNuke/Host.vb: DefaultPage). --%>
<!DOCTYPE html>
<html>
<head runat="server"><title>Site</title></head>
<body><form id="Form" runat="server"></form></body>
</html>
