<%@ Page Inherits="WebSuite.frmList" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lblTitle" runat="server" />
    <asp:DataGrid ID="gridlist" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:HyperLinkColumn DataNavigateUrlField="ID" DataTextField="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="Name" SortExpression="Name" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
