<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="TransferWithCostDocument.aspx.vb" Inherits="Inventory_TransferWithCostDocument" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagName="Menu" TagPrefix="uc" %>
<%@ Register Src="~/UserControl/Footer.ascx" TagName="Footer" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Transfer with cost</title>
</head>
<body>
    <form id="form1" runat="server">
        <uc:Menu ID="menu" runat="server" />
        <h2><asp:Label ID="lt" runat="server" /></h2>
        <div>
            <button id="btnCreateDocument" runat="server" type="button"></button>
            <button id="btnSearchRequestDocument" runat="server" type="button"></button>
            <button id="btnSeachDocument" runat="server" type="button"></button>
            <button id="btnSave" runat="server" type="button"></button>
            <button id="btnTemplate" runat="server" type="button" style="display:none"></button>
            <button id="btnAppove" runat="server" type="button"></button>
            <button id="btnCancelDocment" runat="server" type="button"></button>
            <button id="btnPreview" runat="server" type="button" style="display:none"></button>
            <button id="btnPrint" runat="server" type="button"></button>
        </div>
        <asp:HiddenField ID="hdfDocumentID" runat="server" />
        <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
        <asp:HiddenField ID="hdfIndexList" runat="server" />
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
                <td><asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlInv" Text="*" /></td>
                <td><asp:Label ID="lb6" runat="server" /></td>
                <td><asp:TextBox ID="txtInvoice" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td><asp:DropDownList ID="ddlToInv" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="ddlToInv" Text="*" /></td>
                <td><asp:Label ID="lb8" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlYear" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb5" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" /></td>
                <td><asp:Label ID="lb7" runat="server" /></td>
                <td><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" /></td>
            </tr>
        </table>
        <table id="lines">
            <thead>
                <tr>
                    <th colspan="2"><span id="chk" runat="server"></span></th>
                    <th><asp:Label ID="lh1" runat="server" /></th>
                    <th><asp:Label ID="lh2" runat="server" /></th>
                    <th><asp:Label ID="lh99" runat="server" /></th>
                    <th><asp:Label ID="lh3" runat="server" /></th>
                    <th><asp:Label ID="lh5" runat="server" /></th>
                    <th><asp:Label ID="lh4" runat="server" /></th>
                    <th><asp:Label ID="lh6" runat="server" /></th>
                    <th><asp:Label ID="lh7" runat="server" /></th>
                    <th><asp:Label ID="lh8" runat="server" /></th>
                    <th></th>
                </tr>
            </thead>
            <tbody>
                <asp:Label ID="tr1" runat="server" />
                <tr id="trEdit" runat="server">
                    <td colspan="2">
                        <button id="btnDelete" runat="server" type="button"></button>
                        <button id="btnCancelMaterial" runat="server" type="button"></button>
                    </td>
                    <td><asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" />
                        <button id="btnSearchMaterial" runat="server" type="button">...</button></td>
                    <td><asp:Label ID="lbMaterialName" runat="server" /></td>
                    <td><asp:Label ID="lbMaterialStock" runat="server" /></td>
                    <td><asp:TextBox ID="txtAmount" runat="server" /></td>
                    <td><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
                    <td><asp:TextBox ID="txtPricePerUnit" runat="server" /></td>
                    <td><asp:TextBox ID="txtDiscount" runat="server" />
                        <asp:DropDownList ID="ddlDiscount" runat="server">
                            <asp:ListItem Value="1" Text="฿" />
                            <asp:ListItem Value="2" Text="%" />
                        </asp:DropDownList></td>
                    <td><asp:DropDownList ID="ddlVAT" runat="server">
                            <asp:ListItem Value="0" Text="N" />
                            <asp:ListItem Value="1" Text="E" />
                            <asp:ListItem Value="2" Text="V" />
                        </asp:DropDownList></td>
                    <td><asp:Label ID="lbTotal" runat="server" /></td>
                    <td><button id="btnSaveMaterial" runat="server" type="button"></button>
                        <asp:HiddenField ID="hdfMaterialID" runat="server" />
                        <asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
                        <asp:HiddenField ID="hdfDocDetailID" runat="server" />
                        <asp:HiddenField ID="hdfStockOnHand" runat="server" /></td>
                </tr>
                <asp:Label ID="tr2" runat="server" />
            </tbody>
            <tbody>
                <tr><td colspan="10"><asp:Label ID="lf1" runat="server" /></td><td colspan="2"><asp:Label ID="lbSubTotal" runat="server" /></td></tr>
                <tr><td colspan="10"><asp:Label ID="lf2" runat="server" /></td><td colspan="2"><asp:Label ID="lbDiscount" runat="server" /></td></tr>
                <tr><td colspan="10"><asp:Label ID="lf3" runat="server" /></td><td colspan="2"><asp:Label ID="lbNetPrice" runat="server" /></td></tr>
                <tr><td colspan="10"><asp:Label ID="lf4" runat="server" /></td><td colspan="2"><asp:Label ID="lbTotalVAT" runat="server" /></td></tr>
                <tr><td colspan="10"><asp:Label ID="lf5" runat="server" /></td><td colspan="2"><asp:Label ID="lbGrandTotal" runat="server" /></td></tr>
            </tbody>
            <asp:Label ID="ft" runat="server" />
        </table>
        <div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" /></div>
        <uc:Footer ID="Footer1" runat="server" />
    </form>
</body>
</html>
