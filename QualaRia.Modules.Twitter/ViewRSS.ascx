<%@ Control Language="C#" AutoEventWireup="false" Inherits="QualaRia.Modules.Twitter.ViewTwitterView" %>
<div class="tweets"><asp:PlaceHolder ID="phContent" runat="server" /></div>
