<%@ Page Inherits="WebSuite.CustomLabel_CustomList" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Custom List</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel2" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="plnMain" runat="server" />
    <asp:Label ID="lblListName" runat="server" />
    <asp:DropDownList ID="ddItemList" runat="server" />
    <asp:TextBox ID="txtItemName" runat="server" />
    <asp:DataGrid ID="gridList" runat="server" AutoGenerateColumns="False">
      <Columns>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
