<%@ Page Inherits="WebSuite.EL1" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Log</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem>Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Bi-Monthly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>This Fiscal Quarter</asp:ListItem><asp:ListItem>Last Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Quarter</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
    <asp:TextBox ID="txtDateFromEL" runat="server" />
    <asp:TextBox ID="txtDateToEL" runat="server" />
    <asp:Label ID="lblEmpProj" runat="server" />
    <asp:Label ID="lblEmpProj2" runat="server" />
    <asp:TextBox ID="txtExpense" runat="server" />
    <asp:CheckBox ID="chkBillStatus" runat="server" />
    <asp:CheckBox ID="chkCostIncludesPurchaseTax" runat="server" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="WorkFlow" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:TextBox ID="txtProjectName" runat="server" />
    <asp:TextBox ID="txtClass" runat="server" />
    <asp:TextBox ID="txtClassification" runat="server" />
    <asp:TextBox ID="txtddMonthPaid" runat="server" />
    <asp:CheckBox ID="chkPaid" runat="server" AutoPostBack="True" />
    <asp:TextBox ID="TxtCstm1" runat="server" style="position:absolute; top:600px; left:0px; width:150px;" />
    <asp:TextBox ID="TxtCstm2" runat="server" style="position:absolute; top:625px; left:0px; width:150px;" />
    <asp:TextBox ID="TxtCstm3" runat="server" style="position:absolute; top:650px; left:0px; width:150px;" />
    <asp:TextBox ID="TxtCstm4" runat="server" style="position:absolute; top:675px; left:0px; width:150px;" />
    <asp:TextBox ID="TxtCstm5" runat="server" style="position:absolute; top:700px; left:0px; width:150px;" />
    <asp:TextBox ID="TxtCstm6" runat="server" style="position:absolute; top:725px; left:0px; width:150px;" />
    <asp:CheckBox ID="chkSubmit" runat="server" />
    <asp:CheckBox ID="chkELXtra" runat="server" />
    <asp:CheckBox ID="chkFlag2" runat="server" />
    <asp:CheckBox ID="chkFlag3" runat="server" />
    <asp:Label ID="lblVB" runat="server" />
    <asp:Image ID="imgVB" runat="server" />
    <div id="txtMsg" runat="server"></div>
    <asp:TextBox ID="txtELID" runat="server" />
    <asp:HiddenField ID="hdnIsLocked" runat="server" />
    <asp:HiddenField ID="hdnActualMU" runat="server" />
    <asp:HiddenField ID="hdnActualUnits" runat="server" />
    <asp:HiddenField ID="hdnActualForeignAmount" runat="server" />
    <asp:HiddenField ID="hdnActualChargeAmt" runat="server" />
    <asp:HiddenField ID="hdnActualForeignCost" runat="server" />
    <asp:HiddenField ID="hdnisBilledSelected" runat="server" />
    <asp:Label ID="lblClassification" runat="server" />
    <asp:Label ID="lblExpenseAccount" runat="server" />
    <asp:Label ID="lblIncomeAcount" runat="server" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:TextBox ID="txtIncomeAccount" runat="server" />
    <asp:Image ID="lstIncomeAccount" runat="server" />
    <asp:TextBox ID="txtExpenseAccount" runat="server" />
    <asp:Image ID="lstExpenseAccount" runat="server" />
    <asp:Image ID="lstClassification" runat="server" />
    <asp:Label ID="LblExpnsOthr1" runat="server" />
    <asp:Label ID="LblExpnsOthr2" runat="server" />
    <asp:Label ID="LblExpnsOthr3" runat="server" />
    <asp:Label ID="LblExpnsOthr4" runat="server" />
    <asp:Label ID="LblExpnsOthr5" runat="server" />
    <asp:Label ID="LblExpnsOthr6" runat="server" />
    <asp:HiddenField ID="hdn_gi_ELShowCostAmount" runat="server" />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkMatchByName" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
    <asp:TextBox ID="txtEmpProj" runat="server" />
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
    <asp:TextBox ID="txtEmpProj2" runat="server" />
    <asp:Label ID="lblForeignAmount" runat="server" />
    <asp:TextBox ID="txtForeignAmount" runat="server" />
    <asp:Label ID="lblPurchaseTaxRate" runat="server" />
    <asp:TextBox ID="txtELPurchaseTaxRate" runat="server" />
    <asp:Label ID="lblELTax1" runat="server" />
    <asp:TextBox ID="txtELTax1" runat="server" />
    <asp:Label ID="lblELTax2" runat="server" />
    <asp:TextBox ID="txtELTax2" runat="server" />
    <asp:Label ID="lblELTax3" runat="server" />
    <asp:TextBox ID="txtELTax3" runat="server" />
    <asp:CheckBox ID="chkApproved" runat="server" />
    <asp:HiddenField ID="hdnFromHome" runat="server" Value="Clear" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkFind" runat="server" Text="Find" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:LinkButton ID="lnkPrintEL1" runat="server" Text="PrintEL1" />
    <asp:LinkButton ID="lnkPrintEL2" runat="server" Text="PrintEL2" />
    <asp:LinkButton ID="lnkPrintEL3" runat="server" Text="PrintEL3" />
    <asp:LinkButton ID="lnkPrintEL4" runat="server" Text="PrintEL4" />
    <asp:LinkButton ID="lnkPrintEL5" runat="server" Text="PrintEL5" />
    <asp:CheckBox ID="chkShowTotals" runat="server" />
    <asp:CheckBox ID="chkShowControlUnits" runat="server" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
    <asp:Panel ID="pnlSelection" runat="server" />
    <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:Image ID="lstcmbEmp1" runat="server" />
    <div id="pnlinnerSelection" runat="server"></div>
    <asp:Label ID="lblPeriod" runat="server" />
    <asp:Label ID="lblPeriodIncl" runat="server" />
    <asp:TextBox ID="periodIncludingDate" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:DropDownList ID="ddApplyFilters" runat="server" />
    <a id="divLink" runat="server"></a>
    <asp:Panel ID="pnlEdit" runat="server" />
    <asp:Label ID="lblTEDate" runat="server" />
    <asp:TextBox ID="txtNewDate" runat="server" />
    <asp:Image ID="lstcmbEmp2" runat="server" />
    <asp:LinkButton ID="lnkEmpProj2Filters" runat="server" Text="EmpProj2Filters" />
    <asp:Label ID="lblExpenseID" runat="server" />
    <asp:Image ID="lstExpense" runat="server" />
    <asp:LinkButton ID="lnkExpenseFilters" runat="server" Text="ExpenseFilters" />
    <asp:Label ID="lblUnits" runat="server" />
    <asp:TextBox ID="txtUnits" runat="server" />
    <asp:Label ID="lblCost" runat="server" />
    <asp:TextBox ID="txtForeignCost" runat="server" />
    <asp:TextBox ID="txtCost" runat="server" />
    <asp:Label ID="lblmu" runat="server" />
    <asp:TextBox ID="txtMU" runat="server" />
    <asp:Label ID="lblchgAmt" runat="server" />
    <asp:TextBox ID="txtchgAmt" runat="server" />
    <asp:Label ID="lblELDescription" runat="server" />
    <asp:TextBox ID="txtELDescription" runat="server" />
    <asp:Label ID="lblCostAmt" runat="server" />
    <asp:TextBox ID="txtCostAmt" runat="server" />
    <div id="pnlMemo" runat="server"></div>
    <asp:Label ID="Label1" runat="server" />
    <img id="memoTimeStamp" runat="server" alt="" />
    <asp:TextBox ID="txtELMemo" runat="server" />
    <asp:CheckBox ID="chkShowELMemoOnInvoice" runat="server" />
    <asp:CheckBox ID="chkShowELMemoOnJournal" runat="server" />
    <asp:CheckBox ID="chkReimb" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:CheckBox ID="chkFlag1" runat="server" />
    <asp:Label ID="lblCurrency" runat="server" />
    <asp:DropDownList ID="ddELCurrency" runat="server" />
    <asp:Label ID="lblCM" runat="server" />
    <asp:TextBox ID="txtCurrencyMultiplier" runat="server" />
    <asp:Label ID="lblProjectName" runat="server" />
    <asp:Label ID="lblClass" runat="server" />
    <asp:Image ID="lstClass" runat="server" />
    <asp:Label ID="lblPaidDate" runat="server" />
    <div id="TaxPanel" runat="server"></div>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="hdnClassID" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:Panel ID="pnlTotal" runat="server" />
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" />
    <asp:Label ID="lblTotalBillablePerc" runat="server" />
    <asp:Label ID="lblCaptionBillableUnits" runat="server" />
    <asp:Label ID="lblBillableUnits" runat="server" />
    <asp:Label ID="lblCaptionNonBillableUnits" runat="server" />
    <asp:Label ID="lblNonBillableUnits" runat="server" />
    <asp:Label ID="lblCaptionTotalCostAmount" runat="server" />
    <asp:Label ID="lblTotalCostAmt" runat="server" />
    <asp:Label ID="lblCaptionTotalUnits" runat="server" />
    <asp:Label ID="lblTotalUnits" runat="server" />
    <asp:Label ID="lblCaptionTotalBillableAmt" runat="server" />
    <asp:Label ID="lblTotalBillableAmt" runat="server" />
    <asp:Label ID="lblCaptionTotalNonBillableAmt" runat="server" />
    <asp:Label ID="lblTotalNonBillableAmt" runat="server" />
    <asp:Panel ID="pnlSummary" runat="server" />
    <asp:Label ID="lblSummary" runat="server" />
    <asp:HiddenField ID="hdnBatchChangeIDs" runat="server" />
    <asp:HiddenField ID="hdnShowZeroCostMsg" runat="server" />
    <asp:HiddenField ID="hdnUserInput" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
