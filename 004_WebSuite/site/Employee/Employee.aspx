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
    <asp:LinkButton ID="lnkPrintEmpDetailList" runat="server" Text="Print Employee Master File (Detail)" />
    <asp:LinkButton ID="lnkPrintEmpPerformance" runat="server" Text="Print Employee Performance Tab" />
    <asp:LinkButton ID="lnkPrintEmpTCardSumm" runat="server" Text="Print Employee Time Card Summary" />
    <asp:LinkButton ID="lnkPrintEmpVacHolCmp" runat="server" Text="Print Employee Vac Sick Holiday (Comparison)" />
    <asp:LinkButton ID="lnkPrintEmpGrps" runat="server" Text="Print Employee Master File By Groups" />
    <asp:LinkButton ID="lnkPrintEmpDailTCard" runat="server" Text="Print Employee Time Card (Daily)" />
    <asp:LinkButton ID="lnkPrintEmpMonTCard" runat="server" Text="Print Employee Time Card (Monthly)" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" /><br />
    <asp:Label ID="Label2" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" /><br />
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" Text="Show active only" /><br />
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
