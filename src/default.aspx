<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagName="Menu" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head><title>Web inventory</title></head>
<body>
    <uc:Menu ID="menu" runat="server" />
</body>
</html>
