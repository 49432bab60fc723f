<%-- A stand-in for the report viewer, which is not rebuilt here: it shows the request order document as a plain page. --%>
<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRReportTransferDocument.aspx.vb" Inherits="Inventory_Report_CRReportTransferDocument" %>
<!DOCTYPE html>
<html>
<head>
    <title>Request order</title>
</head>
<body>
    <asp:Literal ID="Report" runat="server" />
</body>
</html>
