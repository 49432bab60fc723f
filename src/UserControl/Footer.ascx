<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Footer.ascx.vb" Inherits="UserControl_Footer" %>
<hr />
<div>Web inventory</div>
