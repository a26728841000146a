<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_SearchDocument" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Search Document</title>
</head>
<body>
    <form id="form1" runat="server">
        <table>
            <tr>
                <td colspan="4"><h3><asp:Label ID="lb1" runat="server" /></h3></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb2" runat="server" /></td>
                <td><asp:DropDownList ID="ddlInv" runat="server" /></td>
                <td colspan="2">
                    <button id="btnSearchDocument" runat="server" type="button"></button>
                    <button id="btnBack" runat="server" type="button"></button>
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lb5" runat="server" /></td>
                <td colspan="3"><asp:DropDownList ID="ddlDocumentStatus" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb3" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
                </td>
                <td><asp:Label ID="lblVendorGroup" runat="server" /><asp:Label ID="lblAddReduce" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="ddlVendorGroup" runat="server" AutoPostBack="true" />
                    <asp:DropDownList ID="ddlAddReduce" runat="server" AutoPostBack="true" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="RdoDoce_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDoce_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDoce_DdlYear" runat="server" />
                </td>
                <td><asp:Label ID="lblVendor" runat="server" /><asp:Label ID="lblAddReduceDocument" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="ddlVendor" runat="server" />
                    <asp:DropDownList ID="ddlAddReduceDocumentType" runat="server" />
                </td>
            </tr>
        </table>
        <div id="responseText" runat="server"></div>
    </form>
</body>
</html>
