<%@ Page Inherits="WebSuite.filterpageemployee" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Employee Filters</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveProjFilters" runat="server" Text="Save Filters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
    <asp:CheckBox ID="chkVendorOnly" runat="server" AutoPostBack="True" />
    <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False" AllowSorting="True" AllowPaging="True" PageSize="10000" PagerStyle-Visible="False">
      <Columns>
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" SortExpression="EmployeeID" />
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkEmp" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
