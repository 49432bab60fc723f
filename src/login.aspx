<%-- A stand-in for the program's own sign-in, which is not part of this code: it checks the credentials in web.config. --%>
<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="login.aspx.vb" Inherits="Login" %>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        <p>Staff ID <asp:TextBox ID="txtUser" runat="server" /></p>
        <p>Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
        <asp:Button ID="btnLogin" runat="server" Text="Sign in" />
        <asp:Label ID="msgLogin" runat="server" />
    </form>
</body>
</html>
