<%@ Page Inherits="WebSuite.filterpageemployee" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Employee Filters</title>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveProjFilters" runat="server" Text="SaveProjFilters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="LinkReturn" />
    <asp:CheckBox ID="chkVendorOnly" runat="server" />
    <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False">
      <Columns>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
