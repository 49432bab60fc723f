<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Menu.ascx.vb" Inherits="UserControl_Menu" %>
<div>
    <asp:HyperLink ID="lnkCountStock" runat="server">Count stock and request order</asp:HyperLink> |
    <asp:HyperLink ID="lnkLogout" runat="server">Log out</asp:HyperLink>
</div>
<hr />
