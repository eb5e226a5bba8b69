<%@ Page Inherits="WebSuite.ColumnChooser" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Column Chooser</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlColumnChooser" runat="server" />
    <asp:DataGrid ID="grdShowHideCols" runat="server" AutoGenerateColumns="False">
      <Columns>
      </Columns>
    </asp:DataGrid>
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:Label ID="lblClient" runat="server" />
  </form>
</body>
</html>
