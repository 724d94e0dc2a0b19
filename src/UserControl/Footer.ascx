<%@ Control Language="VB" AutoEventWireup="false" CodeBehind="Footer.ascx.vb" Inherits="UserControl_Footer" %>
<div class="footer">Inventory</div>
