<%@ Page Inherits="WebSuite.FilterPageExpense" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Filters</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveProjFilters" runat="server" Text="Save Filters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
    <asp:DataGrid ID="gridExpense" runat="server" AutoGenerateColumns="False" AllowSorting="True" AllowPaging="True" PageSize="10000" PagerStyle-Visible="False">
      <Columns>
        <asp:BoundColumn DataField="ExpDescription" HeaderText="Description" SortExpression="ExpDescription" />
        <asp:BoundColumn DataField="ExpID" HeaderText="ID" SortExpression="ExpID" />
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
