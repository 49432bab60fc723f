<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="SearchTranferOrRequestDocument.aspx.vb" Inherits="Inventory_SearchTranferOrRequestDocument" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search documents</title>
</head>
<body>
    <h2>Stock count documents</h2>
    <asp:Literal ID="DocumentList" runat="server" />
</body>
</html>
