<%@ Page AutoEventWireup="false" CodeBehind="ReasonText.aspx.vb" Inherits="ManageReasonText.ReasonText" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Reason Text</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2><asp:Label ID="lh" runat="server" Text="Reason Text" /></h2>
        <table>
            <tr>
                <td>Reason group</td>
                <td><asp:DropDownList ID="ddlReasonGroup" runat="server" /></td>
            </tr>
            <tr>
                <td>Reason text</td>
                <td><asp:TextBox ID="txtReasonText" runat="server" /></td>
            </tr>
            <tr>
                <td>Ordering</td>
                <td><asp:TextBox ID="txtOrdering" runat="server" /></td>
            </tr>
            <tr>
                <td></td>
                <td>
                    <asp:Button ID="btnSave" runat="server" Text="Save" />
                    <asp:Button ID="btnUpdate" runat="server" Text="Update" Visible="false" />
                    <asp:Button ID="btnCancel" runat="server" Text="Cancel" Visible="false" />
                    <asp:Label ID="errMsg" runat="server" />
                </td>
            </tr>
        </table>
        <asp:Label ID="OutStringData" runat="server" />
    </form>
</body>
</html>
