<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_AddReduceMonthlyStockAndCost_New" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagPrefix="uc" TagName="Menu" %>
<%@ Register Src="~/UserControl/Footer.ascx" TagPrefix="uc" TagName="Footer" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Adjust Ending Stock</title>
    <style>
        table.detail { border-collapse: collapse; width: 100%; }
        table.detail th, table.detail td { border: 1px solid #ccc; padding: 3px; }
        tr.row0 { background: #f4f4f4; }
    </style>
</head>
<body>
<form id="form1" runat="server">
    <uc:Menu ID="menu" runat="server" />
    <div id="xHeader" runat="server"></div>
    <h2><asp:Label ID="lt" runat="server" /></h2>
    <div class="buttons">
        <button id="btnCreateDocument" runat="server" type="button" />
        <button id="btnCreateDocumentfromTemplate" runat="server" type="button" />
        <button id="btnSearchRequestDocument" runat="server" type="button">Search Request Document</button>
        <button id="btnSeachDocument" runat="server" type="button" />
        <button id="btnSave" runat="server" type="button" validationgroup="SaveDocument" />
        <button id="btnTemplate" runat="server" type="button" style="display:none">Template</button>
        <button id="btnAppove" runat="server" type="button" />
        <button id="btnCancelDocment" runat="server" type="button" />
        <button id="btnResetStockInDocument" runat="server" type="button">Reset Carried-forward Stock</button>
        <button id="btnPreview" runat="server" type="button" style="display:none">Preview</button>
        <button id="btnPrint" runat="server" type="button" />
    </div>
    <asp:HiddenField ID="hdfDocumentID" runat="server" />
    <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
    <asp:HiddenField ID="hdfIndexList" runat="server" />
    <table class="header">
        <tr>
            <td><asp:Label ID="lbDocumentName" runat="server" /></td>
            <td><asp:Label ID="lb1" runat="server" /></td>
            <td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
            <td><asp:Label ID="lb2" runat="server" /></td>
            <td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
            <td><asp:Label ID="lb3" runat="server" /></td>
        </tr>
        <tr>
            <td colspan="2">
                <asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlInv" ValidationGroup="SaveDocument" ErrorMessage="*" ForeColor="Red" />
            </td>
            <td><asp:Label ID="lb7" runat="server" /></td>
            <td colspan="3">
                <asp:TextBox ID="txtNote" runat="server" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtNote" ValidationGroup="SaveDocument" ErrorMessage="*" ForeColor="Red" />
            </td>
        </tr>
        <tr>
            <td colspan="3">
                <asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
            </td>
            <td><asp:Label ID="lb5" runat="server" /></td>
            <td colspan="2"><asp:DropDownList ID="ddlToInv" runat="server" /></td>
        </tr>
        <tr>
            <td colspan="3">
                <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
            </td>
            <td colspan="3"><asp:Label ID="lb8" runat="server" /></td>
        </tr>
    </table>
    <p><asp:Label ID="lbCheckCountingStock" runat="server" ForeColor="Red" /></p>
    <table class="detail">
        <thead>
            <tr>
                <th>#</th>
                <th><span id="chk" runat="server"></span></th>
                <th><asp:Label ID="lh1" runat="server" /></th>
                <th><asp:Label ID="lh2" runat="server" /></th>
                <th><asp:Label ID="lh99" runat="server" /></th>
                <th><asp:Label ID="lh100" runat="server" /></th>
                <th><asp:Label ID="lh3" runat="server" /></th>
                <th><asp:Label ID="lh101" runat="server" /></th>
                <th><asp:Label ID="lh4" runat="server" /></th>
                <th></th>
            </tr>
        </thead>
        <tbody>
            <asp:Label ID="tr1" runat="server" />
            <tr id="trEdit" runat="server">
                <td colspan="2">
                    <button id="btnDelete" runat="server" type="button" />
                    <button id="btnCancelMaterial" runat="server" type="button" />
                </td>
                <td>
                    <asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" Width="80" />
                    <button id="btnSearchMaterial" runat="server" type="button">...</button>
                </td>
                <td><asp:Label ID="lbMaterialName" runat="server" /></td>
                <td><asp:Label ID="lbMaterialStock" runat="server" /></td>
                <td><asp:Label ID="lbMaterialCost" runat="server" /></td>
                <td><asp:TextBox ID="txtAmount" runat="server" Width="70" /></td>
                <td><asp:TextBox ID="txtPricePerUnit" runat="server" Width="70" /></td>
                <td><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
                <td>
                    <button id="btnSaveMaterial" runat="server" type="button" />
                    <asp:HiddenField ID="hdfMaterialID" runat="server" Value="0" />
                    <asp:HiddenField ID="hdfMaterialUnitID" runat="server" Value="0" />
                    <asp:HiddenField ID="hdfDocDetailID" runat="server" Value="-1" />
                    <asp:HiddenField ID="hdfStockOnHand" runat="server" Value="0" />
                    <asp:HiddenField ID="hdfCurrentCost" runat="server" Value="0" />
                </td>
            </tr>
            <asp:Label ID="tr2" runat="server" />
        </tbody>
        <asp:Label ID="ft" runat="server" />
    </table>
    <div id="responseText" runat="server"></div>
    <asp:Label ID="msgResponse" runat="server" ForeColor="Red" />
    <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
