<%@ Page AutoEventWireup="false" Inherits="Inventory_InOutStockReport" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>In/Out Stock Report</title>
</head>
<body>
    <form id="form1" runat="server">
        <div style="display:none;">
            <asp:Label ID="lh1" runat="server" /><asp:Label ID="lh2" runat="server" /><asp:Label ID="lh3" runat="server" />
            <asp:Label ID="lh4" runat="server" /><asp:Label ID="lh5" runat="server" /><asp:Label ID="lh6" runat="server" />
        </div>
        <h2><asp:Label ID="lb1" runat="server" /></h2>
        <table>
            <tr>
                <td><asp:Label ID="lb2" runat="server" /></td>
                <td><asp:DropDownList ID="ddlInv" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator7" runat="server" ControlToValidate="ddlInv" ErrorMessage="*" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb7" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="RdoDocs_DdlDay" ErrorMessage="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="RdoDocs_DdlMonth" ErrorMessage="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="RdoDocs_DdlYear" ErrorMessage="*" /></td>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td><asp:DropDownList ID="ddlMaterialGroup" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb8" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="RdoDues_DdlDay" ErrorMessage="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator5" runat="server" ControlToValidate="RdoDues_DdlMonth" ErrorMessage="*" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator6" runat="server" ControlToValidate="RdoDues_DdlYear" ErrorMessage="*" /></td>
                <td><asp:Label ID="lb5" runat="server" /></td>
                <td><asp:DropDownList ID="ddlMaterialDept" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:CheckBox ID="cbMaterialHasMovement" runat="server" /> <asp:Label ID="lb9" runat="server" /></td>
                <td><asp:Label ID="lb6" runat="server" /></td>
                <td><asp:TextBox ID="txtMaterialCode" runat="server" /></td>
            </tr>
        </table>
        <button id="btnSearch" runat="server" type="submit"></button>
        <button id="btnExportExcel" runat="server" type="submit"></button>
        <span id="xButton" runat="server"></span>
        <div id="responseText" runat="server"></div>
        <asp:Label ID="msgResponse" runat="server" />
    </form>
</body>
</html>
