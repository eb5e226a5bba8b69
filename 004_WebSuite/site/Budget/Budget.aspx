<%@ Page AutoEventWireup="false" Inherits="WebSuite.Budget" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <style type="text/css">.hiddenColumn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server">
      <asp:Label ID="lblBudgetID" runat="server" /> <asp:DropDownList ID="ddBudgetId" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="Label11" runat="server" Text="Status:" /> <asp:DropDownList ID="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
      <asp:Label ID="Label8" runat="server" Text="Created By:" /> <asp:TextBox ID="txtCreatedby" runat="server" /><asp:Image ID="lstEmp" runat="server" /><br />
      <asp:Label ID="Label10" runat="server" Text="Description:" /> <asp:TextBox ID="txtBudgetDesc" runat="server" /><br />
      <asp:Label ID="Label9" runat="server" Text="Service Fee Schedule:" /> <asp:DropDownList ID="ddSFS" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="Label12" runat="server" Text="Expense Fee Schedule:" /> <asp:DropDownList ID="ddEFS" runat="server" AutoPostBack="True" /><br />
      <asp:CheckBox ID="chkApprove" runat="server" Text="Approved" /><br />
      <asp:CheckBox ID="ChkApprovedOnly" runat="server" AutoPostBack="True" Text="Show approved only" /><br />
      <asp:LinkButton ID="lnkbtnshowEst" runat="server" Text="Show Estimate..." />
    </asp:Panel>
    <asp:Panel ID="pnlTotalSummary" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Service Total:" /> <asp:TextBox ID="txtLabTotal" runat="server" /><br />
      <asp:Label ID="Label2" runat="server" /> <asp:TextBox ID="txtExpTotal" runat="server" /><br />
      <asp:Label ID="Label3" runat="server" Text="Misc. Amount:" /> <asp:TextBox ID="txtMiscAmt" runat="server" /><br />
      <asp:Label ID="Label4" runat="server" Text="Total:" /> <asp:TextBox ID="txtTotal" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:LinkButton ID="btnService" runat="server" Text="Service" />
      <asp:LinkButton ID="btnExpense" runat="server" Text="Expense" />
    </asp:Panel>
    <asp:DataGrid ID="gridService" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="10">
      <PagerStyle Mode="NumericPages" Position="TopAndBottom" />
      <Columns>
        <asp:BoundColumn DataField="BAID" SortExpression="BAID" HeaderText="BAID" />
        <asp:BoundColumn DataField="Employee" SortExpression="Employee" HeaderText="Employee" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="EmployeeID" />
        <asp:BoundColumn DataField="EGID" SortExpression="EGID" HeaderText="EGID" />
        <asp:BoundColumn DataField="ActivityID" SortExpression="ActivityID" HeaderText="ActivityID" />
        <asp:BoundColumn DataField="AGID" SortExpression="AGID" HeaderText="AGID" />
        <asp:BoundColumn DataField="BADescription" SortExpression="BADescription" HeaderText="BADescription" />
        <asp:BoundColumn DataField="BAHours" SortExpression="BAHours" HeaderText="BAHours" />
        <asp:BoundColumn DataField="BARate" SortExpression="BARate" HeaderText="BARate" />
        <asp:BoundColumn DataField="BACostRate" SortExpression="BACostRate" HeaderText="BACostRate" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:TextBox ID="txtAmt" runat="server" ReadOnly="True" /><asp:LinkButton ID="imgEditSrvc" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /><asp:LinkButton ID="imgDeleteButtonSrvc" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /><asp:LinkButton ID="lnkAddNewAct" runat="server" Visible="False" /></ItemTemplate>
          <FooterTemplate><asp:LinkButton ID="lnkAddNewAct" runat="server" CommandArgument="AddActivity" Text="Add" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="PercentComplete" SortExpression="PercentComplete" HeaderText="PercentComplete" />
        <asp:BoundColumn DataField="ChargeAmount" SortExpression="ChargeAmount" HeaderText="ChargeAmount" />
        <asp:BoundColumn DataField="CostAmount" SortExpression="CostAmount" HeaderText="CostAmount" />
        <asp:BoundColumn DataField="ActualHours" SortExpression="ActualHours" HeaderText="ActualHours" />
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="ProjectID" />
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="GridExpense" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="10">
      <PagerStyle Mode="NumericPages" Position="TopAndBottom" />
      <Columns>
        <asp:BoundColumn DataField="BEID" SortExpression="BEID" HeaderText="BEID" />
        <asp:BoundColumn DataField="Employee" SortExpression="Employee" HeaderText="Employee" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="EmployeeID" />
        <asp:BoundColumn DataField="EGID" SortExpression="EGID" HeaderText="EGID" />
        <asp:BoundColumn DataField="ExpID" SortExpression="ExpID" HeaderText="ExpID" />
        <asp:BoundColumn DataField="XGID" SortExpression="XGID" HeaderText="XGID" />
        <asp:BoundColumn DataField="BEDescription" SortExpression="BEDescription" HeaderText="BEDescription" />
        <asp:BoundColumn DataField="BEUnits" SortExpression="BEUnits" HeaderText="BEUnits" />
        <asp:BoundColumn DataField="BEAmt" SortExpression="BEAmt" HeaderText="BEAmt" />
        <asp:BoundColumn DataField="BEMarkup" SortExpression="BEMarkup" HeaderText="BEMarkup" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:TextBox ID="txtAmountExp" runat="server" ReadOnly="True" /><asp:LinkButton ID="imgEditExpense" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /><asp:LinkButton ID="imgDeleteButtonExpense" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /><asp:LinkButton ID="lnkAddNewExp" runat="server" Visible="False" /></ItemTemplate>
          <FooterTemplate><asp:LinkButton ID="lnkAddNewExp" runat="server" CommandArgument="AddExpense" Text="Add" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="PercentComplete" SortExpression="PercentComplete" HeaderText="PercentComplete" />
        <asp:BoundColumn DataField="ELChargeAmount" SortExpression="ELChargeAmount" HeaderText="ELChargeAmount" />
        <asp:BoundColumn DataField="ELCostAmount" SortExpression="ELCostAmount" HeaderText="ELCostAmount" />
        <asp:BoundColumn DataField="ActualUnits" SortExpression="ActualUnits" HeaderText="ActualUnits" />
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="ProjectID" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlCumulative" runat="server">
      <asp:LinkButton ID="lnkAddActivityCumulative" runat="server" Text="Add Activity" />
      <asp:LinkButton ID="lnkAddExpenseCumulative" runat="server" Text="Add Expense" />
    </asp:Panel>
    <asp:Panel ID="pnlToolBarNewEdit" runat="server">
      <asp:LinkButton ID="lnkHelpPnlEdit" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrintPnlEdit" runat="server" Text="Print Budget Details" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkAddNewExpPnlEdit" runat="server" Text="Add New Expense" />
      <asp:LinkButton ID="lnkAddNewActPnlEdit" runat="server" Text="Add New Activity" />
      <asp:LinkButton ID="lnkNewClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="pnlEditPanel" runat="server">
      <asp:Label ID="Label25" runat="server" />
      <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" Text="Show Vendors" /><br />
      <asp:CheckBox ID="chkGetRatesFromActivity" runat="server" AutoPostBack="True" Text="Get rates from activity" /><br />
      <asp:Label ID="lblCProjectID" runat="server" Text="Project:" /> <asp:DropDownList ID="ddCProjectID" runat="server" /><br />
      <asp:Label ID="Label13" runat="server" /> <asp:TextBox ID="txtEmp" runat="server" /><asp:Image ID="lnkEmpList" runat="server" /><br />
      <asp:Label ID="Label14" runat="server" /> <asp:DropDownList ID="ddEmpGroupId" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblEC" runat="server" /> <asp:TextBox ID="txtExp" runat="server" /><asp:Image ID="lnkExpList" runat="server" /><br />
      <asp:Label ID="lblXGID" runat="server" /> <asp:DropDownList ID="ddXGID" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblAC" runat="server" /> <asp:TextBox ID="txtact" runat="server" /><asp:Image ID="lnkactList" runat="server" /><br />
      <asp:Label ID="lblAGID" runat="server" /> <asp:DropDownList ID="ddAGID" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblHrs" runat="server" Text="Hours:" /> <asp:TextBox ID="txtHrs" runat="server" /><br />
      <asp:Label ID="lblUnit" runat="server" Text="Units:" /> <asp:TextBox ID="txtUnit" runat="server" /><br />
      <asp:Label ID="lblCost" runat="server" Text="Cost:" /> <asp:TextBox ID="txtCost" runat="server" /><br />
      <asp:Label ID="lblCostRate" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="TxtCostRate" runat="server" /><br />
      <asp:Label ID="Label17" runat="server" Text="Description:" /> <asp:TextBox ID="txtDesc" runat="server" /><br />
      <asp:Label ID="lblRate" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtRate" runat="server" /><br />
      <asp:Label ID="lblMU" runat="server" Text="Markup:" /> <asp:TextBox ID="txtMU" runat="server" /><br />
      <asp:Label ID="lblTax1" runat="server" Text="Tax 1:" /> <asp:TextBox ID="txtTax1" runat="server" /><br />
      <asp:Label ID="lblTax2" runat="server" Text="Tax 2:" /> <asp:TextBox ID="txtTax2" runat="server" /><br />
      <asp:Label ID="lblTax3" runat="server" Text="Tax 3:" /> <asp:TextBox ID="txtTax3" runat="server" /><br />
      <asp:Label ID="Label24" runat="server" Text="% Complete:" /> <asp:TextBox ID="txtDone" runat="server" /><br />
      <asp:Label ID="Label5" runat="server" />
      <asp:LinkButton ID="lnkShowCustomFields" runat="server" Text="(-) Custom Fields" />
      <asp:Panel ID="PanelCustomFields22" runat="server">
        <asp:Label ID="Lbl1Other1" runat="server" /> <asp:TextBox ID="TxtOther1" runat="server" style="top:24px;left:0px;width:150px;" /><asp:Image ID="imgCustom1" runat="server" /><br />
        <asp:Label ID="Lbl1Other2" runat="server" /> <asp:TextBox ID="TxtOther2" runat="server" style="top:48px;left:0px;width:150px;" /><asp:Image ID="imgCustom2" runat="server" /><br />
        <asp:Label ID="Lbl1Other3" runat="server" /> <asp:TextBox ID="TxtOther3" runat="server" style="top:72px;left:0px;width:150px;" /><asp:Image ID="imgCustom3" runat="server" /><br />
      </asp:Panel>
      <asp:LinkButton ID="lnkCancel0" runat="server" Text="(-) Memo" />
      <asp:Panel ID="Panel8" runat="server">
        <asp:Label ID="Label6" runat="server" Text="Memo:" /> <asp:TextBox ID="txtBudget_ItemMemo" runat="server" /><br />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <div id="toolbar" runat="server"></div>
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrintBud" runat="server" Text="Print Budget Details" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
      <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkDeleteBudget" runat="server" Text="Delete Budget" />
      <asp:LinkButton ID="lnkInvoice" runat="server" Text="Invoice" />
      <asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" />
      <asp:LinkButton ID="lnkCreateEst" runat="server" Text="Create Estimate" />
      <asp:LinkButton ID="lnkWorkflow" runat="server" Text="Workflow" />
    </asp:Panel>
    <asp:Image ID="imgBudget" runat="server" Visible="False" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <input type="hidden" id="Hidden2" value="0" />
  </form>
</body>
</html>
