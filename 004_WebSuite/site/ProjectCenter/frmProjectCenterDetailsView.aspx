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
    <asp:Label ID="lbl_id" runat="server" />
    <asp:Label ID="lbl_name" runat="server" />
    <asp:Panel ID="btnOverview" runat="server">Overview</asp:Panel>
    <asp:Panel ID="btnTimeexpense" runat="server">Timeexpense</asp:Panel>
    <asp:Panel ID="btnJournal" runat="server">Journal</asp:Panel>
    <asp:Panel ID="btndocs_files" runat="server">docs_files</asp:Panel>
    <asp:LinkButton ID="Lnk_assign" runat="server" Text="_assign" />
    <asp:LinkButton ID="lnkAllocate" runat="server" Text="Allocate" />
    <asp:Panel ID="btnAccount" runat="server">Account</asp:Panel>
    <asp:LinkButton ID="lnkProjHistory" runat="server" Text="ProjHistory" />
    <iframe id="ifrmProjectCenter" name="ifrmProjectCenter" src="about:blank" frameborder="0" style="width:100%;height:600px;border:0"></iframe>
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" OnClick="lnkPrevious_Click" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" OnClick="lnkNext_Click" />
    <asp:LinkButton ID="Lnkclose" runat="server" Text="Close" OnClick="Lnkclose_Click" />
    <asp:Panel ID="pnlAccountTab" runat="server" />
    <asp:TextBox ID="lblNetLaborCost" runat="server" />
    <asp:TextBox ID="lblExtraLaborCost" runat="server" />
    <asp:TextBox ID="lblTotLbrCostAmt" runat="server" />
    <asp:TextBox ID="lblNonReimbExpCost" runat="server" />
    <asp:TextBox ID="lblReimbExpCost" runat="server" />
    <asp:TextBox ID="lblTotExpCostAmt" runat="server" />
    <asp:TextBox ID="lblTotalCost" runat="server" />
    <asp:CheckBox ID="chkCumulativeData" runat="server" AutoPostBack="True" OnCheckedChanged="chkCumulativeData_CheckedChanged" />
    <asp:TextBox ID="txtFromDate" runat="server" />
    <asp:TextBox ID="txtToDate" runat="server" />
    <asp:Label ID="Label64" runat="server" />
    <asp:Label ID="Label71" runat="server" />
    <asp:DropDownList ID="ddDateRange" runat="server" />
    <asp:LinkButton ID="cmdRefresh" runat="server" Text="Refresh" OnClick="cmdRefresh_Click" />
    <asp:LinkButton ID="btnPrint" runat="server" Text="Print" OnClick="btnPrint_Click" />
    <asp:Label ID="LblTotalAHours" runat="server" />
    <asp:Label ID="LblTotalBHours" runat="server" />
    <asp:Label ID="lblBillAmt" runat="server" />
    <asp:Label ID="lblCliRetainerAvl" runat="server" />
    <asp:Label ID="lblEarnedValue" runat="server" />
    <asp:Label ID="lblEarnedValuePercent" runat="server" />
    <asp:Label ID="lblExpBilled" runat="server" />
    <asp:Label ID="lblExpUnBilled" runat="server" />
    <asp:Label ID="lblExpenseAmtBilledToDt" runat="server" />
    <asp:Label ID="lblExtraExpBIlled" runat="server" />
    <asp:Label ID="lblExtraExpBillable" runat="server" />
    <asp:Label ID="lblExtraExpUnBilled" runat="server" />
    <asp:Label ID="lblExtraLaborAmt" runat="server" />
    <asp:Label ID="lblExtraServicesBilled" runat="server" />
    <asp:Label ID="lblExtraServicesUnBilled" runat="server" />
    <asp:Label ID="lblGrossBilled" runat="server" />
    <asp:Label ID="lblNetLaborBillAmt" runat="server" />
    <asp:Label ID="lblProjRetainerAvl" runat="server" />
    <asp:Label ID="lblRetUsed" runat="server" />
    <asp:Label ID="lblRetainerPaid" runat="server" />
    <asp:Label ID="lblServiceAmtBilledToDt" runat="server" />
    <asp:Label ID="lblServicesUnBilled" runat="server" />
    <asp:Label ID="lblTotAmtBillable" runat="server" />
    <asp:Label ID="lblTotAmtPaid" runat="server" />
    <asp:Label ID="lblTotExpBillAmt" runat="server" />
    <asp:Label ID="lblTotLbrBillAmt" runat="server" />
    <asp:Label ID="lblTotalAmtOwed" runat="server" />
    <asp:Label ID="lblTotalBillable" runat="server" />
    <asp:Label ID="lblTotalExpBillable" runat="server" />
    <asp:Label ID="lblTotalExpUnBilled" runat="server" />
    <asp:Label ID="lblTotalServicesBilled" runat="server" />
    <asp:Label ID="lblTotalServicesUnBilled" runat="server" />
    <asp:Label ID="lblTotalUnBilled" runat="server" />
    <asp:TextBox ID="txtTotalSpent" runat="server" />
    <asp:Label ID="Label122" runat="server" />
    <asp:Label ID="Label121" runat="server" />
    <asp:Label ID="Label120" runat="server" />
    <asp:Label ID="Label47" runat="server" />
    <asp:TextBox ID="lblTotAmtBilled" runat="server" />
    <asp:Label ID="l2" runat="server" />
    <asp:Label ID="l1" runat="server" />
    <asp:Label ID="l0" runat="server" />
    <asp:Panel ID="pnlGeneralTab" runat="server" />
    <asp:Label ID="lblComparisonType" runat="server" />
    <asp:Label ID="lbl_cost" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:Label ID="lblComparisonType_Cost" runat="server" />
    <asp:Label ID="Lbl_SPENT" runat="server" />
    <asp:Label ID="Lbl_Remaining" runat="server" />
    <asp:Label ID="lblCompServiceAmount" runat="server" />
    <asp:Label ID="lblServiceSpentAmount" runat="server" />
    <asp:Label ID="lblServiceRemainingAmount" runat="server" />
    <asp:Label ID="lblCompExpenseAmount" runat="server" />
    <asp:Label ID="lblExpenseSpentAmount" runat="server" />
    <asp:Label ID="lblExpenseRemainingAmount" runat="server" />
    <asp:Label ID="lblCompTotalAmount" runat="server" />
    <asp:Label ID="lblTotalSpentAmount" runat="server" />
    <asp:Label ID="lblTotalRemainingAmount" runat="server" />
    <asp:Label ID="lbl_Hours" runat="server" />
    <asp:Label ID="lblComparisonType_Hours" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="lblComparisonHours" runat="server" />
    <asp:Label ID="lblSpentHours" runat="server" />
    <asp:Label ID="lblRemainingHours" runat="server" />
    <asp:CheckBox ID="chkCumulateOverView" runat="server" AutoPostBack="True" />
    <asp:DropDownList ID="ddl_type" runat="server" AutoPostBack="True">
      <asp:ListItem>Contract Comparison</asp:ListItem>
      <asp:ListItem>Budget Comparison</asp:ListItem>
    </asp:DropDownList>
    <asp:LinkButton ID="cmdRefreshAmt" runat="server" Text="RefreshAmt" />
    <asp:LinkButton ID="btnPrintbugeted" runat="server" Text="Printbugeted" />
    <asp:Table ID="Table1" runat="server" />
    <asp:Chart ID="cht_ProfitAnalysis" runat="server" />
    <asp:Chart ID="cht_BillabilityAnalysis" runat="server" />
    <asp:Table ID="Table2" runat="server" />
    <asp:Chart ID="cht_EVGridProjects" runat="server" />
    <asp:Chart ID="cht_Efficiency" runat="server" />
    <asp:Table ID="Table3" runat="server" />
    <asp:Chart ID="cht_TimeLine" runat="server" />
    <asp:Panel ID="pnlHistory" runat="server" />
    <div id="ifProjectHistory" runat="server"></div>
    <asp:Panel ID="Advancedmemo" runat="server" />
    <img id="memoTimeStamp" runat="server" alt="" />
    <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="SaveMemo" />
    <asp:LinkButton ID="Lnkcleartxtmemo" runat="server" Text="cleartxtmemo" />
    <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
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
