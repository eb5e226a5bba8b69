<%@ Page AutoEventWireup="false" Inherits="WebSuite.filterPageClient" %>
<!DOCTYPE html>
<html>
<head id="head1" runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveClieFilters" runat="server" Text="Save Filters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
    <asp:DataGrid ID="gridClient" runat="server" AutoGenerateColumns="False" AllowSorting="True" AllowPaging="True" PageSize="10000" PagerStyle-Visible="False">
      <Columns>
        <asp:BoundColumn DataField="ClientLName" HeaderText="Last Name" SortExpression="ClientLName" />
        <asp:BoundColumn DataField="ClientID" HeaderText="ID" SortExpression="ClientID" />
        <asp:TemplateColumn>
          <HeaderTemplate><asp:CheckBox ID="chkHeader" runat="server" /></HeaderTemplate>
          <ItemTemplate><asp:CheckBox ID="chkClie" runat="server" /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ClientFName" HeaderText="First Name" SortExpression="ClientFName" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
