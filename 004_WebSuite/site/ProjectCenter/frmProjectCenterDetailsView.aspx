<%@ Page Inherits="WebSuite.ProjectCenter_frmProjectCenterDetailsView" %>
<%@ Register Assembly="Stubs" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lbl_id" runat="server" /><br />
    <asp:Label ID="lbl_name" runat="server" /><br />
    <asp:Panel ID="btnOverview" runat="server">Overview</asp:Panel>
    <asp:Panel ID="btnTimeexpense" runat="server">Time and Expenses</asp:Panel>
    <asp:Panel ID="btnJournal" runat="server">Journal</asp:Panel>
    <asp:Panel ID="btndocs_files" runat="server">Docs and Files</asp:Panel>
    <asp:Panel ID="btnAccount" runat="server">Account</asp:Panel>
    <asp:LinkButton ID="Lnk_assign" runat="server" Text="Assign" />
    <asp:LinkButton ID="lnkAllocate" runat="server" Text="Allocate" />
    <asp:LinkButton ID="lnkProjHistory" runat="server" Text="History" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" OnClick="lnkPrevious_Click" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" OnClick="lnkNext_Click" />
    <asp:LinkButton ID="Lnkclose" runat="server" Text="Close" OnClick="Lnkclose_Click" />
    <iframe id="ifrmProjectCenter" name="ifrmProjectCenter" src="about:blank" frameborder="0" style="width:100%;height:600px;border:0"></iframe>
    <asp:Panel ID="pnlGeneralTab" runat="server">
      Comparison: <asp:DropDownList ID="ddl_type" runat="server" AutoPostBack="True">
      <asp:ListItem>Contract Comparison</asp:ListItem>
      <asp:ListItem>Budget Comparison</asp:ListItem>
    </asp:DropDownList><br />
      <asp:CheckBox ID="chkCumulateOverView" runat="server" AutoPostBack="True" Text="Cumulative data of all phases" /><br />
      <asp:LinkButton ID="cmdRefreshAmt" runat="server" Text="Refresh" />
      <asp:LinkButton ID="btnPrintbugeted" runat="server" Text="Print Comparison Report" /><br />
      <asp:Label ID="lbl_cost" runat="server" /><br />
      <asp:Label ID="lblComparisonType" runat="server" /> <asp:Label ID="lblComparisonType_Cost" runat="server" /> <asp:Label ID="Lbl_SPENT" runat="server" Text="Spent" /> <asp:Label ID="Lbl_Remaining" runat="server" Text="Remaining" /><br />
      <asp:Label ID="Label4" runat="server" Text="Services:" /> <asp:Label ID="lblCompServiceAmount" runat="server" /> <asp:Label ID="lblServiceSpentAmount" runat="server" /> <asp:Label ID="lblServiceRemainingAmount" runat="server" /><br />
      <asp:Label ID="Label1" runat="server" Text="Expenses:" /> <asp:Label ID="lblCompExpenseAmount" runat="server" /> <asp:Label ID="lblExpenseSpentAmount" runat="server" /> <asp:Label ID="lblExpenseRemainingAmount" runat="server" /><br />
      <asp:Label ID="Label3" runat="server" Text="Total:" /> <asp:Label ID="lblCompTotalAmount" runat="server" /> <asp:Label ID="lblTotalSpentAmount" runat="server" /> <asp:Label ID="lblTotalRemainingAmount" runat="server" /><br />
      <asp:Label ID="lbl_Hours" runat="server" Text="Hours" /><br />
      <asp:Label ID="lblComparisonType_Hours" runat="server" Text="Planned" /> <asp:Label ID="Label2" runat="server" Text="Spent" /> <asp:Label ID="Label7" runat="server" Text="Remaining" /><br />
      Hours: <asp:Label ID="lblComparisonHours" runat="server" /> <asp:Label ID="lblSpentHours" runat="server" /> <asp:Label ID="lblRemainingHours" runat="server" /><br />
      <asp:Table ID="Table1" runat="server" />
      <asp:Chart ID="cht_ProfitAnalysis" runat="server" />
      <asp:Chart ID="cht_BillabilityAnalysis" runat="server" />
      <asp:Table ID="Table2" runat="server" />
      <asp:Chart ID="cht_EVGridProjects" runat="server" />
      <asp:Chart ID="cht_Efficiency" runat="server" />
      <asp:Table ID="Table3" runat="server" />
      <asp:Chart ID="cht_TimeLine" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlAccountTab" runat="server">
      Date Range: <asp:DropDownList ID="ddDateRange" runat="server" /><br />
      From: <asp:TextBox ID="txtFromDate" runat="server" /><br />
      To: <asp:TextBox ID="txtToDate" runat="server" /><br />
      <asp:CheckBox ID="chkCumulativeData" runat="server" AutoPostBack="True" OnCheckedChanged="chkCumulativeData_CheckedChanged" Text="Cumulative data of all phases" /><br />
      <asp:LinkButton ID="cmdRefresh" runat="server" Text="Refresh" OnClick="cmdRefresh_Click" />
      <asp:LinkButton ID="btnPrint" runat="server" Text="Print Project Account Tab" OnClick="btnPrint_Click" /><br />
      <asp:Label ID="Label120" runat="server" Text="Billed" /><br />
      <asp:Label ID="Label47" runat="server" Text="Total Amount Billed:" /> <asp:TextBox ID="lblTotAmtBilled" runat="server" /><br />
      Gross Billed: <asp:Label ID="lblGrossBilled" runat="server" /><br />
      Services Billed to Date: <asp:Label ID="lblServiceAmtBilledToDt" runat="server" /><br />
      Extra Services Billed: <asp:Label ID="lblExtraServicesBilled" runat="server" /><br />
      Total Services Billed: <asp:Label ID="lblTotalServicesBilled" runat="server" /><br />
      Expenses Billed to Date: <asp:Label ID="lblExpenseAmtBilledToDt" runat="server" /><br />
      Expenses Billed: <asp:Label ID="lblExpBilled" runat="server" /><br />
      Extra Expenses Billed: <asp:Label ID="lblExtraExpBIlled" runat="server" /><br />
      Earned Value: <asp:Label ID="lblEarnedValue" runat="server" /><br />
      Earned Value %: <asp:Label ID="lblEarnedValuePercent" runat="server" /><br />
      <asp:Label ID="Label121" runat="server" Text="Unbilled" /><br />
      Services Unbilled: <asp:Label ID="lblServicesUnBilled" runat="server" /><br />
      Extra Services Unbilled: <asp:Label ID="lblExtraServicesUnBilled" runat="server" /><br />
      Total Services Unbilled: <asp:Label ID="lblTotalServicesUnBilled" runat="server" /><br />
      Expenses Unbilled: <asp:Label ID="lblExpUnBilled" runat="server" /><br />
      Extra Expenses Unbilled: <asp:Label ID="lblExtraExpUnBilled" runat="server" /><br />
      Total Expenses Unbilled: <asp:Label ID="lblTotalExpUnBilled" runat="server" /><br />
      Total Unbilled: <asp:Label ID="lblTotalUnBilled" runat="server" /><br />
      Total Actual Hours: <asp:Label ID="LblTotalAHours" runat="server" /><br />
      Total Billable Hours: <asp:Label ID="LblTotalBHours" runat="server" /><br />
      Net Labor Billable: <asp:Label ID="lblNetLaborBillAmt" runat="server" /><br />
      Extra Labor Billable: <asp:Label ID="lblExtraLaborAmt" runat="server" /><br />
      Total Labor Billable: <asp:Label ID="lblTotLbrBillAmt" runat="server" /><br />
      Extra Expenses Billable: <asp:Label ID="lblExtraExpBillable" runat="server" /><br />
      Total Expenses Billable: <asp:Label ID="lblTotalExpBillable" runat="server" /><br />
      Total Expense Billable Amount: <asp:Label ID="lblTotExpBillAmt" runat="server" /><br />
      Total Billable: <asp:Label ID="lblTotalBillable" runat="server" /><br />
      Total Amount Billable: <asp:Label ID="lblTotAmtBillable" runat="server" /><br />
      Bill Amount: <asp:Label ID="lblBillAmt" runat="server" /><br />
      <asp:Label ID="Label122" runat="server" Text="Cost" /><br />
      <asp:Label ID="l0" runat="server" Text="Net Labor Cost:" /> <asp:TextBox ID="lblNetLaborCost" runat="server" /><br />
      <asp:Label ID="l1" runat="server" Text="Extra Labor Cost:" /> <asp:TextBox ID="lblExtraLaborCost" runat="server" /><br />
      <asp:Label ID="l2" runat="server" Text="Total Labor Cost:" /> <asp:TextBox ID="lblTotLbrCostAmt" runat="server" /><br />
      Non-reimbursable Expense Cost: <asp:TextBox ID="lblNonReimbExpCost" runat="server" /><br />
      Reimbursable Expense Cost: <asp:TextBox ID="lblReimbExpCost" runat="server" /><br />
      Total Expense Cost: <asp:TextBox ID="lblTotExpCostAmt" runat="server" /><br />
      Total Cost: <asp:TextBox ID="lblTotalCost" runat="server" /><br />
      Total Spent: <asp:TextBox ID="txtTotalSpent" runat="server" /><br />
      Retainer Used: <asp:Label ID="lblRetUsed" runat="server" /><br />
      <asp:Label ID="Label71" runat="server" /> <asp:Label ID="lblRetainerPaid" runat="server" /><br />
      <asp:Label ID="Label64" runat="server" /> <asp:Label ID="lblProjRetainerAvl" runat="server" /><br />
      Client Retainer Available: <asp:Label ID="lblCliRetainerAvl" runat="server" /><br />
      Total Amount Paid: <asp:Label ID="lblTotAmtPaid" runat="server" /><br />
      Total Amount Owed: <asp:Label ID="lblTotalAmtOwed" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="Advancedmemo" runat="server">
      Memo: <img id="memoTimeStamp" runat="server" alt="" /><asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
      <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="Save Memo" />
      <asp:LinkButton ID="Lnkcleartxtmemo" runat="server" Text="Clear Memo" />
    </asp:Panel>
    <asp:Panel ID="pnlHistory" runat="server">
      <div id="ifProjectHistory" runat="server"></div>
    </asp:Panel>
    <asp:HiddenField ID="hdnGetClientSFSnEFSConfirm" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hiddenProPercentComp" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="txtClientAjax" runat="server" />
    <asp:TextBox ID="HiddenField1" runat="server" />
    <asp:TextBox ID="txtpnl" runat="server" />
    <asp:TextBox ID="txtTemp" runat="server" />
    <asp:HiddenField ID="hdnSetFocus" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnPrevContractAmtValue" runat="server" />
    <asp:HiddenField ID="otherfilters" runat="server" />
    <asp:HiddenField ID="postback" runat="server" />
    <asp:HiddenField ID="advancedfilters" runat="server" />
    <asp:HiddenField ID="hdn_memo" runat="server" />
    <asp:HiddenField ID="hdnprojid" runat="server" />
    <asp:HiddenField ID="hdnMore" runat="server" />
    <asp:TextBox ID="txtRulesPanelFlag" runat="server" />
    <asp:HiddenField ID="ContractAmountValue" runat="server" />
    <asp:HiddenField ID="currentDateCulture" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
</form>
</body>
</html>
