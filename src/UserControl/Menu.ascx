<%@ Control Language="VB" AutoEventWireup="false" CodeBehind="Menu.ascx.vb" Inherits="UserControl_Menu" %>
<div class="menu"><a href="../logout.aspx">Logout</a></div>
