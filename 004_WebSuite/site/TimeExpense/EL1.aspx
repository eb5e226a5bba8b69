<%@ Page Inherits="WebSuite.EL1" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Log</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
  <style type="text/css">.hiddenColumn { display: none; }</style>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkFind" runat="server" Text="Find" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkPrintEL1" runat="server" Text="Print Employee Expenses" />
    <asp:LinkButton ID="lnkPrintEL2" runat="server" Text="Print Expense Log" />
    <asp:LinkButton ID="lnkPrintEL3" runat="server" Text="Print Project Expense" />
    <asp:LinkButton ID="lnkPrintEL4" runat="server" Text="Print Project Expense (with memo)" />
    <asp:LinkButton ID="lnkPrintEL5" runat="server" Text="Print Project Expense by Expense Code" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:CheckBox ID="chkShowTotals" runat="server" Text="Show Totals" /><br />
    <asp:CheckBox ID="chkShowControlUnits" runat="server" Text="Show Control Units" /><br />
    <asp:Label ID="lblRows" runat="server" Text="Rows" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList><br />
    <asp:Panel ID="pnlSelection" runat="server">
    <asp:Label ID="lblViewBy" runat="server" Text="View By" /> <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpProj" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmpProj" runat="server" /><asp:Image ID="lstcmbEmp1" runat="server" /> <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Filters" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" /><br />
    <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match By Name" /><br />
    <div id="pnlinnerSelection" runat="server">
    <asp:Label ID="lblPeriod" runat="server" Text="Period" /> <asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem>Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Bi-Monthly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>This Fiscal Quarter</asp:ListItem><asp:ListItem>Last Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Quarter</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblPeriodIncl" runat="server" Text="Period Incl" /> <asp:TextBox ID="periodIncludingDate" runat="server" /><br />
    From <asp:TextBox ID="txtDateFromEL" runat="server" /><br />
    To <asp:TextBox ID="txtDateToEL" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="More Filters" /> <asp:DropDownList ID="ddApplyFilters" runat="server" /><br />
    <a id="divLink" runat="server"></a>
    </div>
    </asp:Panel>
    <asp:DataGrid ID="gridEL" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="btnDel" runat="server" CommandName="Select" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELID" HeaderText="ELID" SortExpression="ELID" />
        <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
        <asp:BoundColumn DataField="ELDescription" HeaderText="Description" SortExpression="ELDescription" />
        <asp:BoundColumn DataField="ELUnits" HeaderText="Units" SortExpression="ELUnits" />
        <asp:BoundColumn DataField="ELCostForeign" HeaderText="Cost" SortExpression="ELCostForeign" />
        <asp:BoundColumn DataField="ELChgAmt" HeaderText="Amount" SortExpression="ELChgAmt" />
        <asp:BoundColumn DataField="ELBillable" HeaderText="Bill" SortExpression="ELBillable" />
        <asp:BoundColumn DataField="ELPosted" HeaderText="Posted" SortExpression="ELPosted" />
        <asp:BoundColumn DataField="ELBilled" HeaderText="Status" SortExpression="ELBilled" />
        <asp:BoundColumn DataField="ELMemoFlag" HeaderText="Memo" SortExpression="ELMemoFlag" />
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /><asp:HiddenField ID="hdnTransactionID" runat="server" Value='<%# Eval("TransactionID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="CreatedOn" HeaderText="Created" SortExpression="CreatedOn" />
        <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" SortExpression="TransactionInvNum" />
        <asp:BoundColumn DataField="ForeignAmount" HeaderText="Foreign Amount" SortExpression="ForeignAmount" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="CostAmt" HeaderText="Cost Amount" SortExpression="CostAmt" />
        <asp:TemplateColumn Visible="False"><ItemTemplate><asp:LinkButton ID="imgAttachments" runat="server" Text="Attachments" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <div id="txtMsg" runat="server"></div>
    <asp:Panel ID="pnlSummary" runat="server"><asp:Label ID="lblSummary" runat="server" /></asp:Panel>
    <asp:Panel ID="pnlEdit" runat="server">
    <asp:Label ID="lblTEDate" runat="server" Text="Date" /> <asp:TextBox ID="txtNewDate" runat="server" /><br />
    <asp:Label ID="lblEmpProj2" runat="server" Text="Project:" /> <asp:TextBox ID="txtEmpProj2" runat="server" /><asp:Image ID="lstcmbEmp2" runat="server" /> <asp:LinkButton ID="lnkEmpProj2Filters" runat="server" Text="Filters" /><br />
    <asp:Label ID="lblProjectName" runat="server" Text="Project Name" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
    <asp:Label ID="lblExpenseID" runat="server" Text="Expense ID" /> <asp:TextBox ID="txtExpense" runat="server" /><asp:Image ID="lstExpense" runat="server" /> <asp:LinkButton ID="lnkExpenseFilters" runat="server" Text="Filters" /><br />
    <asp:Label ID="lblUnits" runat="server" Text="Units" /> <asp:TextBox ID="txtUnits" runat="server" /><br />
    <asp:Label ID="lblCost" runat="server" Text="Cost" /> <asp:TextBox ID="txtForeignCost" runat="server" /><br />
    Cost in Home Currency <asp:TextBox ID="txtCost" runat="server" /><br />
    <asp:Label ID="lblmu" runat="server" Text="Markup %" /> <asp:TextBox ID="txtMU" runat="server" /><br />
    <asp:Label ID="lblchgAmt" runat="server" Text="Charge Amount" /> <asp:TextBox ID="txtchgAmt" runat="server" /><br />
    <asp:Label ID="lblELDescription" runat="server" Text="Description" /> <asp:TextBox ID="txtELDescription" runat="server" /><br />
    <asp:Label ID="lblCostAmt" runat="server" Text="Cost Amount" /> <asp:TextBox ID="txtCostAmt" runat="server" /><br />
    <div id="pnlMemo" runat="server">
    <asp:Label ID="Label1" runat="server" Text="Memo" /> <asp:TextBox ID="txtELMemo" runat="server" /><img id="memoTimeStamp" runat="server" alt="" /><br />
    <asp:CheckBox ID="chkShowELMemoOnInvoice" runat="server" Text="Show Memo on Invoice" /><br />
    <asp:CheckBox ID="chkShowELMemoOnJournal" runat="server" Text="Show Memo on Journal" /><br />
    </div>
    <asp:CheckBox ID="chkReimb" runat="server" Text="Reimbursable" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkFlag1" runat="server" Text="Flag 1" /><br />
    <asp:Label ID="lblCurrency" runat="server" Text="Currency" /> <asp:DropDownList ID="ddELCurrency" runat="server" /><br />
    <asp:Label ID="lblCM" runat="server" Text="Currency Multiplier" /> <asp:TextBox ID="txtCurrencyMultiplier" runat="server" /><br />
    <asp:CheckBox ID="chkBillStatus" runat="server" Text="Billed" /><br />
    <asp:CheckBox ID="chkCostIncludesPurchaseTax" runat="server" Text="Cost Includes Purchase Tax" /><br />
    <asp:Label ID="lblClass" runat="server" Text="Class" /> <asp:TextBox ID="txtClass" runat="server" /><asp:Image ID="lstClass" runat="server" /><br />
    <asp:Label ID="lblClassification" runat="server" Text="Classification" /> <asp:TextBox ID="txtClassification" runat="server" /><asp:Image ID="lstClassification" runat="server" /><br />
    <asp:Label ID="lblPaidDate" runat="server" Text="Paid Date" /> <asp:TextBox ID="txtddMonthPaid" runat="server" /><br />
    <asp:CheckBox ID="chkPaid" runat="server" AutoPostBack="True" Text="Paid" /><br />
    <asp:Label ID="LblExpnsOthr1" runat="server" Text="Custom 1:" /> <asp:TextBox ID="TxtCstm1" runat="server" style="top:600px; left:0px; width:150px;" /><br />
    <asp:Label ID="LblExpnsOthr2" runat="server" Text="Custom 2:" /> <asp:TextBox ID="TxtCstm2" runat="server" style="top:625px; left:0px; width:150px;" /><br />
    <asp:Label ID="LblExpnsOthr3" runat="server" Text="Custom 3:" /> <asp:TextBox ID="TxtCstm3" runat="server" style="top:650px; left:0px; width:150px;" /><br />
    <asp:Label ID="LblExpnsOthr4" runat="server" Text="Custom 4:" /> <asp:TextBox ID="TxtCstm4" runat="server" style="top:675px; left:0px; width:150px;" /><br />
    <asp:Label ID="LblExpnsOthr5" runat="server" Text="Custom 5:" /> <asp:TextBox ID="TxtCstm5" runat="server" style="top:700px; left:0px; width:150px;" /><br />
    <asp:Label ID="LblExpnsOthr6" runat="server" Text="Custom 6:" /> <asp:TextBox ID="TxtCstm6" runat="server" style="top:725px; left:0px; width:150px;" /><br />
    <asp:CheckBox ID="chkSubmit" runat="server" Text="Submitted" /><br />
    <asp:CheckBox ID="chkELXtra" runat="server" Text="Extra" /><br />
    <asp:CheckBox ID="chkFlag2" runat="server" Text="Flag 2" /><br />
    <asp:CheckBox ID="chkFlag3" runat="server" Text="Flag 3" /><br />
    <asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /><br />
    <asp:Label ID="lblVB" runat="server" Text="Vendor Bill" /> <asp:Image ID="imgVB" runat="server" /><br />
    Entry ID <asp:TextBox ID="txtELID" runat="server" /><br />
    <asp:Label ID="lblIncomeAcount" runat="server" Text="Income Account" /> <asp:TextBox ID="txtIncomeAccount" runat="server" /><asp:Image ID="lstIncomeAccount" runat="server" /><br />
    <asp:Label ID="lblExpenseAccount" runat="server" Text="Expense Account" /> <asp:TextBox ID="txtExpenseAccount" runat="server" /><asp:Image ID="lstExpenseAccount" runat="server" /><br />
    <asp:Label ID="lblForeignAmount" runat="server" Text="Foreign Amount" /> <asp:TextBox ID="txtForeignAmount" runat="server" /><br />
    <asp:Label ID="lblPurchaseTaxRate" runat="server" Text="Purchase Tax Rate" /> <asp:TextBox ID="txtELPurchaseTaxRate" runat="server" /><br />
    <div id="TaxPanel" runat="server">
    <asp:Label ID="lblELTax1" runat="server" Text="Tax 1" /> <asp:TextBox ID="txtELTax1" runat="server" /><br />
    <asp:Label ID="lblELTax2" runat="server" Text="Tax 2" /> <asp:TextBox ID="txtELTax2" runat="server" /><br />
    <asp:Label ID="lblELTax3" runat="server" Text="Tax 3" /> <asp:TextBox ID="txtELTax3" runat="server" /><br />
    </div>
    </asp:Panel>
    <asp:Panel ID="pnlTotal" runat="server">
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" /><br />
    Billable Percentage <asp:Label ID="lblTotalBillablePerc" runat="server" /><br />
    <asp:Label ID="lblCaptionBillableUnits" runat="server" Text="Billable Units" /> <asp:Label ID="lblBillableUnits" runat="server" /><br />
    <asp:Label ID="lblCaptionNonBillableUnits" runat="server" Text="Non-Billable Units" /> <asp:Label ID="lblNonBillableUnits" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalCostAmount" runat="server" Text="Total Cost Amount" /> <asp:Label ID="lblTotalCostAmt" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalUnits" runat="server" Text="Total Units" /> <asp:Label ID="lblTotalUnits" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalBillableAmt" runat="server" Text="Total Billable Amount" /> <asp:Label ID="lblTotalBillableAmt" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalNonBillableAmt" runat="server" Text="Total Non-Billable Amount" /> <asp:Label ID="lblTotalNonBillableAmt" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="hdnIsLocked" runat="server" />
    <asp:HiddenField ID="hdnActualMU" runat="server" />
    <asp:HiddenField ID="hdnActualUnits" runat="server" />
    <asp:HiddenField ID="hdnActualForeignAmount" runat="server" />
    <asp:HiddenField ID="hdnActualChargeAmt" runat="server" />
    <asp:HiddenField ID="hdnActualForeignCost" runat="server" />
    <asp:HiddenField ID="hdnisBilledSelected" runat="server" />
    <asp:HiddenField ID="hdn_gi_ELShowCostAmount" runat="server" />
    <asp:HiddenField ID="hdnFromHome" runat="server" Value="Clear" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="hdnClassID" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="hdnBatchChangeIDs" runat="server" />
    <asp:HiddenField ID="hdnShowZeroCostMsg" runat="server" />
    <asp:HiddenField ID="hdnUserInput" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
