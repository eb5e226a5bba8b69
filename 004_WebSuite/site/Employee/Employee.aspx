<%@ Page Inherits="WebSuite.Employee_Employee" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Employees</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkPrintEmpDetailList" runat="server" Text="PrintEmpDetailList" />
    <asp:LinkButton ID="lnkPrintEmpPerformance" runat="server" Text="PrintEmpPerformance" />
    <asp:LinkButton ID="lnkPrintEmpTCardSumm" runat="server" Text="PrintEmpTCardSumm" />
    <asp:LinkButton ID="lnkPrintEmpVacHolCmp" runat="server" Text="PrintEmpVacHolCmp" />
    <asp:LinkButton ID="lnkPrintEmpGrps" runat="server" Text="PrintEmpGrps" />
    <asp:LinkButton ID="lnkPrintEmpDailTCard" runat="server" Text="PrintEmpDailTCard" />
    <asp:LinkButton ID="lnkPrintEmpMonTCard" runat="server" Text="PrintEmpMonTCard" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
    <asp:Label ID="Label2" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" />
    <asp:DataGrid ID="gridEmp" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="ID:" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="EmpDepartment" HeaderText="Department" SortExpression="EmpDepartment" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
        <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" SortExpression="EmpTitle" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate>
          <EditItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></EditItemTemplate>
          <FooterTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
