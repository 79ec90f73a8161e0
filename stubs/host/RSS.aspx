<%@ Page Language="C#" Inherits="DotNetNuke.Framework.RssPage" %>
<%-- Stand-in for the DotNetNuke host's RSS page (stubs/DotNetNuke/Host.vb: RssPage). --%>
