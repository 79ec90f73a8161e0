<%@ Page Language="C#" Inherits="DotNetNuke.Framework.RssPage" %>
