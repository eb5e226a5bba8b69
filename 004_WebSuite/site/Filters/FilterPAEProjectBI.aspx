<%@ Page Inherits="WebSuite.FilterPaeProjectBI" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Filters</title>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveProjFilters" runat="server" Text="SaveProjFilters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="LinkReturn" />
    <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False">
      <Columns>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
