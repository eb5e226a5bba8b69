<%@ Page Inherits="WebSuite.ExpenseFeeSchedule" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Fee Schedule</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrintEFS" runat="server" Text="Print Expense Fee Schedule List" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
      <asp:LinkButton ID="lnkNewScheduleID" runat="server" Text="New Schedule" />
      <asp:LinkButton ID="lnkSaveEFS" runat="server" Text="Save Schedule" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkdelsched" runat="server" Text="Delete Schedule" />
      <asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="Employee Filters" />
      <asp:LinkButton ID="lnkExpensFilters" runat="server" Text="Expense Filters" />
      <asp:LinkButton ID="LnkAssign" runat="server" Text="Assign" /><br />
      <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Apply filters" />
    </asp:Panel>
    <asp:Panel ID="pnlSchedule" runat="server">
      <asp:Label ID="lblShID" runat="server" Text="Schedule ID:" /> <asp:DropDownList ID="ddScheduleID" runat="server" AutoPostBack="True" DataTextField="FSExpID" /><br />
      <asp:Label ID="lblDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtDescription" runat="server" /><br />
      <asp:Label ID="lblstatus" runat="server" Text="Status:" /> <asp:DropDownList ID="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
      Assigned: <asp:TextBox ID="TxtFSAssigned" runat="server" /><br />
    </asp:Panel>
    <div id="DivMoreFilters" runat="server">
      <asp:Panel ID="pnlMore" runat="server">
        <asp:CheckBox ID="chkEmployee" runat="server" Text="Filter by employee" /><br />
        Employee: <asp:TextBox ID="txtEmployee" runat="server" /><asp:Image ID="lnklistEmployee" runat="server" /><br />
        <asp:CheckBox ID="chkEmployeeGrp" runat="server" Text="Filter by employee group" /><br />
        Employee Group: <asp:TextBox ID="txtEmpGrpID" runat="server" /><asp:Image ID="lnklistEmployeeGrpID" runat="server" /><br />
        <asp:CheckBox ID="chkFExpense" runat="server" Text="Filter by expense" /><br />
        Expense: <asp:TextBox ID="txtFExpense" runat="server" /><asp:Image ID="lnklistExpense" runat="server" /><br />
        <asp:CheckBox ID="chkFExpenseGrp" runat="server" Text="Filter by expense group" /><br />
        Expense Group: <asp:TextBox ID="txtFExpenseGrp" runat="server" /><asp:Image ID="lnklistFExpenseGrp" runat="server" /><br />
      </asp:Panel>
    </div>
    <asp:DataGrid ID="grdExpenseFeeSchedule" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Select" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Employee" />
        <asp:BoundColumn DataField="EGID" SortExpression="EGID" HeaderText="Employee Group" />
        <asp:BoundColumn DataField="ExpID" SortExpression="ExpID" HeaderText="Expense" />
        <asp:BoundColumn DataField="XGID" SortExpression="XGID" HeaderText="Expense Group" />
        <asp:BoundColumn DataField="FSExpMarkup" SortExpression="FSExpMarkup" HeaderText="Markup" />
        <asp:BoundColumn DataField="ExpCost" SortExpression="ExpCost" HeaderText="Cost" />
        <asp:BoundColumn DataField="Reimbursable" SortExpression="Reimbursable" HeaderText="Reimbursable" />
        <asp:BoundColumn DataField="Classification" SortExpression="Classification" HeaderText="Classification" />
        <asp:BoundColumn DataField="Amount" SortExpression="Amount" HeaderText="Amount" />
        <asp:BoundColumn DataField="Tax1_Rate" HeaderText="Tax 1" />
        <asp:BoundColumn DataField="Tax2_Rate" HeaderText="Tax 2" />
        <asp:BoundColumn DataField="FSCounter" HeaderText="Counter" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /></ItemTemplate>
          <FooterTemplate><asp:LinkButton ID="lnkNew" runat="server" CommandArgument="AddEFSDetailRow" Text="New" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="PriorityNumber" SortExpression="PriorityNumber" HeaderText="Priority" />
        <asp:BoundColumn DataField="Tax3_Rate" HeaderText="Tax 3" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="Label10" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmp" runat="server" /><asp:Image ID="imgListEmp" runat="server" /><br />
      <asp:Label ID="Label11" runat="server" Text="Employee Group:" /> <asp:DropDownList ID="ddEGID" runat="server" /><br />
      <asp:Label ID="Label12" runat="server" Text="Expense:" /> <asp:TextBox ID="txtExp" runat="server" /><asp:Image ID="ImgListExpense" runat="server" /><br />
      <asp:Label ID="Label13" runat="server" Text="Expense Group:" /> <asp:DropDownList ID="ddXGID" runat="server" /><br />
      <asp:Label ID="Label2" runat="server" Text="Markup %:" /> <asp:TextBox ID="txtMarkup" runat="server" /><br />
      <asp:Label ID="Label1" runat="server" Text="Cost:" /> <asp:TextBox ID="txtcost" runat="server" /><br />
      <asp:Label ID="Label4" runat="server" Text="Tax 1:" /> <asp:TextBox ID="txtTax1" runat="server" /><br />
      <asp:Label ID="Label5" runat="server" Text="Tax 2:" /> <asp:TextBox ID="txtTax2" runat="server" /><br />
      <asp:Label ID="Label6" runat="server" Text="Tax 3:" /> <asp:TextBox ID="txtTax3" runat="server" /><br />
      <asp:CheckBox ID="chkReimb" runat="server" Text="Reimbursable" /><br />
      <asp:Label ID="lblClassification" runat="server" Text="Classification:" /> <asp:DropDownList ID="cmboClassification" runat="server" /><br />
      New classification: <asp:TextBox ID="txtAddComboItem" runat="server" /><asp:LinkButton ID="lnkShowCombo" runat="server" Text="List" /><br />
      <asp:Label ID="lblPriority" runat="server" Text="Priority:" /> <asp:DropDownList ID="ddPriorityNum" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblWarning" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
