<%@ Page Inherits="WebSuite.CustomLabel" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Custom Labels</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblMsg" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:HiddenField ID="hidoprstatus" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtcaption" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:DropDownList ID="cmbMask" runat="server" />
    <asp:TextBox ID="txtMask" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:DropDownList ID="cmbDataType" runat="server" />
    <asp:TextBox ID="txtSize" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:DropDownList ID="cmbUIType" runat="server" />
    <asp:DropDownList ID="cmbCustomList" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:LinkButton ID="lnkAddNewList" runat="server" Text="AddNewList" />
    <asp:Panel ID="pnlTreeview" runat="server" />
    <asp:TreeView ID="trvCustomLabel" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="lblTableName" runat="server" />
    <asp:TextBox ID="lblFieldName" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
  </form>
</body>
</html>
