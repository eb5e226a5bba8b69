<%@ Page Inherits="WebSuite.Vendor_Vendor" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form2" runat="server">
    <asp:HiddenField ID="hdnVendorFocus" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Panel ID="pnlOptions" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" /><br />
    <asp:Label ID="Label3" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" /><br />
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" Text="Show active only" /><br />
    <asp:DataGrid ID="gridEmp" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Vendor ID:" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="EmpCompany" HeaderText="Company" SortExpression="EmpCompany" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" SortExpression="EmpTitle" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
