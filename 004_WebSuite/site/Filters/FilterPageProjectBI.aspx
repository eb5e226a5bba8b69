<%@ Page Inherits="WebSuite.FilterPaeProjectBI" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Filters</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveProjFilters" runat="server" Text="Save Filters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
    <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False" AllowSorting="True" AllowPaging="True" PageSize="10000" PagerStyle-Visible="False">
      <Columns>
        <asp:BoundColumn DataField="ProjectName" HeaderText="Name" SortExpression="ProjectName" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="ID" SortExpression="ProjectID" />
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkProj" runat="server" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
