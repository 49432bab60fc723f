<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CountStockAndRequestOrder.aspx.vb" Inherits="Inventory_CountStockAndRequestOrder" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagName="Menu" TagPrefix="uc" %>
<%@ Register Src="~/UserControl/Footer.ascx" TagName="Footer" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Count stock and request order</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <uc:Menu ID="menu" runat="server" />
        <div id="xHeader" runat="server">
            <h2><asp:Label ID="lt" runat="server" /></h2>
            <button id="btnCreateDocument" runat="server" type="button"></button>
            <button id="btnCreateDocumentfromTemplate" runat="server" type="button"></button>
            <button id="btnSeachDocument" runat="server" type="button"></button>
            <button id="btnSave" runat="server" type="button"></button>
            <button id="btnTemplate" runat="server" type="button" style="display:none"></button>
            <button id="btnAppove" runat="server" type="button"></button>
            <button id="btnCancelDocment" runat="server" type="button"></button>
            <button id="btnPreview" runat="server" type="button" style="display:none"></button>
            <button id="btnPrint" runat="server" type="button"></button>
            <button id="btnReload" runat="server" type="button" onclick="location.href = location.href;"></button>
            <asp:HiddenField ID="hdfDocumentID" runat="server" />
            <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
            <asp:HiddenField ID="hdfStockCountDocId" runat="server" />
            <asp:HiddenField ID="hdfStockCountShopId" runat="server" />
            <asp:HiddenField ID="hdfIndexList" runat="server" />
        </div>
        <div id="xButton" runat="server">
            <h3><asp:Label ID="lbDocumentName" runat="server" /></h3>
            <table>
                <tr>
                    <td><asp:Label ID="lb1" runat="server" /></td>
                    <td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
                    <td><asp:Label ID="lb2" runat="server" /></td>
                    <td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label ID="lb3" runat="server" /></td>
                    <td>
                        <asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlInv" Text="*" />
                    </td>
                    <td><asp:Label ID="lb6" runat="server" /></td>
                    <td><asp:TextBox ID="txtInvoice" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label ID="lb4" runat="server" /></td>
                    <td>
                        <asp:DropDownList ID="ddlToInv" runat="server" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="ddlToInv" Text="*" />
                    </td>
                    <td><asp:Label ID="lb8" runat="server" /></td>
                    <td>
                        <asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                        <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                        <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
                    </td>
                </tr>
                <tr>
                    <td><asp:Label ID="lb5" runat="server" /></td>
                    <td>
                        <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                        <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                        <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                    </td>
                    <td><asp:Label ID="lb7" runat="server" /></td>
                    <td><asp:TextBox ID="txtNote" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:FileUpload ID="flStockCount" runat="server" /></td>
                    <td><button id="btnLoadStockCount" runat="server" type="button">Upload</button></td>
                    <td colspan="2"><asp:Label ID="msErrorStockCount" runat="server" Visible="false" /></td>
                </tr>
                <tr>
                    <td><asp:FileUpload ID="flRequestOrder" runat="server" /></td>
                    <td><button id="btnLoadRequestOrder" runat="server" type="button">Upload</button></td>
                    <td colspan="2"><asp:Label ID="msErrorRequestOrder" runat="server" Visible="false" /></td>
                </tr>
            </table>
        </div>
        <table>
            <thead>
                <tr>
                    <th>#</th>
                    <th><asp:Label ID="lh1" runat="server" /></th>
                    <th><asp:Label ID="lh2" runat="server" /></th>
                    <th><asp:Label ID="lh3" runat="server" /></th>
                    <th><asp:Label ID="lh4" runat="server" /></th>
                    <th><asp:Label ID="lh5" runat="server" /> <asp:ImageButton ID="btnSaveStockCount" runat="server" AlternateText="Save counts" /></th>
                    <th><asp:Label ID="lh6" runat="server" /> <asp:ImageButton ID="btnSaveRequestOrder" runat="server" AlternateText="Save requests" /></th>
                    <th><asp:Label ID="lh7" runat="server" /></th>
                </tr>
            </thead>
            <tbody>
                <asp:Label ID="tr1" runat="server" />
                <asp:Label ID="tr2" runat="server" />
            </tbody>
            <asp:Label ID="ft" runat="server" />
        </table>
        <div id="responseText" runat="server">
            <asp:Label ID="msgResponse" runat="server" />
        </div>
        <div id="NotFoundMaterialList" runat="server"></div>
        <uc:Footer ID="Footer1" runat="server" />
    </form>
</body>
</html>
