<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="SearchTranferOrRequestDocument.aspx.vb" Inherits="Inventory_SearchTranferOrRequestDocument" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Search document</title>
</head>
<body>
    <form id="form1" runat="server">
        <table>
            <tr><td colspan="2"><asp:Label ID="lb1" runat="server" /></td></tr>
            <tr>
                <td><asp:Label ID="lb2" runat="server" /></td>
                <td><asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                    <button id="btnSearchDocument" runat="server"></button>
                    <button id="btnBack" runat="server"></button></td>
            </tr>
            <tr><td><asp:Label ID="lb5" runat="server" /></td><td><asp:DropDownList ID="ddlDocumentStatus" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lb3" runat="server" /></td><td><asp:DropDownList ID="ddlToInv" runat="server" /></td></tr>
            <tr id="trPMD" runat="server">
                <td><asp:Label ID="lb6" runat="server" /></td>
                <td><asp:CheckBox ID="chkDelivery" runat="server" /> <asp:CheckBox ID="chkIncludeNoDelivery" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" /><asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" /><asp:DropDownList ID="RdoDocs_DdlYear" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb7" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDoce_DdlDay" runat="server" /><asp:DropDownList ID="RdoDoce_DdlMonth" runat="server" /><asp:DropDownList ID="RdoDoce_DdlYear" runat="server" /></td>
            </tr>
        </table>
        <asp:Label ID="lbbuttonAdd" runat="server" />
        <div id="responseText" runat="server"></div>
        <button id="DoAddRequestDocumentToBatch" runat="server"></button>
        <button id="DoPrintDocTransfer" runat="server">Print</button>
        <button id="DoCloseWindow" runat="server" type="button">Close</button>
        <asp:HiddenField ID="hddCloseBrowser" runat="server" />
        <asp:Label ID="msgResponse" runat="server" EnableViewState="false" />
    </form>
    <script>
        var checkAll = document.getElementById('chks_11');
        if (checkAll) checkAll.onclick = function () {
            var boxes = document.getElementsByClassName('chks_12');
            for (var i = 0; i < boxes.length; i++) boxes[i].checked = checkAll.checked;
        };
        // hddCloseBrowser holds the opener's new address, quoted, and the call that closes this window.
        var closeTo = document.getElementById('hddCloseBrowser').value;
        if (closeTo) eval('window.parent.opener.document.location.href=' + closeTo);
    </script>
</body>
</html>
