<%@ Page Language="C#" AutoEventWireup="false" Inherits="Test" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Test</title></head>
<body><form id="form1" runat="server"><div id="divMainContainer" runat="server"></div></form></body>
</html>
