<%@ Page Inherits="WebSuite.Employee_EmployeeView" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Employee</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form2" runat="server">
    <asp:Label ID="Label96" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_VAC" runat="server" />
    <asp:TextBox ID="lblUsedHrs_VAC" runat="server" />
    <asp:TextBox ID="lblPerHrsRem_VAC" runat="server" />
    <asp:Label ID="Label97" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_HOL" runat="server" />
    <asp:TextBox ID="lblUsedHrs_HOL" runat="server" />
    <asp:TextBox ID="lblPerHrsRem_HOL" runat="server" />
    <asp:Label ID="Label101" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_SICK" runat="server" />
    <asp:TextBox ID="lblUsedHrs_SICK" runat="server" />
    <asp:TextBox ID="lblPerHrsRem_SICK" runat="server" />
    <asp:Label ID="Label99" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_TOTAL" runat="server" />
    <asp:TextBox ID="lblUsedHrs_TOTAL" runat="server" />
    <asp:TextBox ID="lblPerHrsRem_TOTAL" runat="server" />
    <table id="table_grossmargins" runat="server"><tr><td></td></tr></table>
    <asp:Label ID="Label89" runat="server" />
    <asp:Label ID="Label54" runat="server" />
    <table><tr><td id="td_cost" runat="server"></td></tr></table>
    <asp:Label ID="Label57" runat="server" />
    <asp:Label ID="Label58" runat="server" />
    <asp:Label ID="Label67" runat="server" />
    <asp:Label ID="Label100" runat="server" />
    <asp:TextBox ID="lblBillableAmt" runat="server" />
    <table><tr><td id="td_billablecost" runat="server"></td></tr></table>
    <asp:TextBox ID="lblBillableAmt_Cost" runat="server" />
    <asp:TextBox ID="lblBillableAmt_Profit" runat="server" />
    <asp:TextBox ID="lblBillableAmt_Profit_Percent" runat="server" />
    <asp:Label ID="Label95" runat="server" />
    <asp:TextBox ID="lblBilledAmt_1" runat="server" />
    <table><tr><td id="td_billedcost" runat="server"></td></tr></table>
    <asp:TextBox ID="lblBilledAmt1_Cost" runat="server" />
    <asp:TextBox ID="lblBilledAmt1_Profit" runat="server" />
    <asp:TextBox ID="lblBilledAmt1_Profit_Percent" runat="server" />
    <asp:Label ID="Label91" runat="server" />
    <asp:Label ID="Label69" runat="server" />
    <asp:Label ID="Label77" runat="server" />
    <asp:Label ID="Label85" runat="server" />
    <asp:TextBox ID="lblCompEarnedHrs" runat="server" />
    <asp:TextBox ID="lblCompUsedHrs" runat="server" />
    <asp:TextBox ID="lblCompRemHrs" runat="server" />
    <asp:Table ID="Table1" runat="server" />
    <asp:Label ID="Label28" runat="server" />
    <asp:Label ID="Label34" runat="server" />
    <asp:Label ID="Label50" runat="server" />
    <asp:Label ID="Label51" runat="server" />
    <asp:TextBox ID="lblBilledHrs" runat="server" />
    <asp:TextBox ID="lblBilledAmt" runat="server" />
    <asp:TextBox ID="lblRealizationRate" runat="server" />
    <asp:TextBox ID="lblRealizationPercent" runat="server" />
    <asp:Table ID="Table2" runat="server" />
    <asp:Label ID="Label81" runat="server" />
    <asp:Label ID="Label82" runat="server" />
    <asp:Label ID="Label83" runat="server" />
    <asp:Label ID="Label84" runat="server" />
    <asp:TextBox ID="lblGrossBillableValue" runat="server" />
    <asp:TextBox ID="lblWUD" runat="server" />
    <asp:TextBox ID="lblNetBillable" runat="server" />
    <asp:TextBox ID="lblNetBillablePercent" runat="server" />
    <asp:Table ID="Table3" runat="server" />
    <asp:Label ID="Label20" runat="server" />
    <asp:Label ID="Label24" runat="server" />
    <asp:Label ID="Label25" runat="server" />
    <asp:Label ID="Label27" runat="server" />
    <asp:TextBox ID="lblBillableHrs" runat="server" />
    <asp:TextBox ID="lblNonBillableHrs" runat="server" />
    <asp:TextBox ID="lblTotalHrs" runat="server" />
    <asp:TextBox ID="lblUtilPercent" runat="server" />
    <asp:TextBox ID="PanelToShow" runat="server" />
    <asp:HiddenField ID="hdnPreviousCostRateValue" runat="server" />
    <asp:HiddenField ID="hdnFSDirectMulti" runat="server" />
    <asp:HiddenField ID="hdnConfirmStatus" runat="server" />
    <asp:HiddenField ID="hdnConfirmUnmarkingWebUser" runat="server" />
    <asp:HiddenField ID="hdnEmpViewFocus" runat="server" />
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblSelectedEmployee" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="Viewjournal" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkPrintEmpDetailList" runat="server" Text="PrintEmpDetailList" />
    <asp:LinkButton ID="lnkPrintEmpPerformance" runat="server" Text="PrintEmpPerformance" />
    <asp:LinkButton ID="lnkPrintEmpTCardSumm" runat="server" Text="PrintEmpTCardSumm" />
    <asp:LinkButton ID="lnkPrintEmpVacHolCmp" runat="server" Text="PrintEmpVacHolCmp" />
    <asp:LinkButton ID="lnkPrintEmpGrps" runat="server" Text="PrintEmpGrps" />
    <asp:LinkButton ID="lnkPrintEmpDailTCard" runat="server" Text="PrintEmpDailTCard" />
    <asp:LinkButton ID="lnkPrintEmpMonTCard" runat="server" Text="PrintEmpMonTCard" />
    <asp:LinkButton ID="lnkTasks" runat="server" Text="Tasks" />
    <asp:LinkButton ID="lnkViewTasks" runat="server" Text="ViewTasks" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
    <asp:Panel ID="EmployeeTabs" runat="server" />
    <asp:Panel ID="btnEmpGeneral" runat="server" />
    <asp:Panel ID="btnEmpRate" runat="server" />
    <asp:Panel ID="btnEmpDetail" runat="server" />
    <asp:Panel ID="btnEmpTax" runat="server" />
    <asp:Panel ID="btnEmpAllowance" runat="server" />
    <asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" />
    <asp:Panel ID="btnPerformance" runat="server" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
    <asp:Panel ID="EmployeeGeneral" runat="server" />
    <asp:Label ID="lblEmpID" runat="server" />
    <asp:TextBox ID="txtEmpID" runat="server" />
    <asp:Label ID="lblSalutation" runat="server" />
    <asp:DropDownList ID="ddEmpSalute" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblEmpFName" runat="server" />
    <asp:TextBox ID="txtEmpFName" runat="server" />
    <asp:Label ID="lblEmpMI" runat="server" />
    <asp:TextBox ID="txtEmpMI" runat="server" />
    <asp:Label ID="lblEmpLName" runat="server" />
    <asp:TextBox ID="txtEmpLName" runat="server" />
    <asp:Label ID="lblEmpStatus" runat="server" />
    <asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblEmpRole" runat="server" />
    <asp:DropDownList ID="ddEmpRole" runat="server" DataTextField="EmpRole" DataValueField="EmpRoleIndex" />
    <asp:ImageButton ID="imgAllocateUnitsHours" runat="server" AlternateText="Allocate Hours/Units" />
    <asp:Label ID="lblEmpSecurity" runat="server" />
    <asp:DropDownList ID="ddEmpSecurity" runat="server" AppendDataBoundItems="True"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label16" runat="server" />
    <asp:TextBox ID="txtLogin" runat="server" />
    <asp:Label ID="Label94" runat="server" />
    <asp:TextBox ID="txtEmployeeDefaultGroup" runat="server" />
    <asp:Image ID="imgLstDefaultGroup" runat="server" />
    <asp:Label ID="lblEmpDep" runat="server" />
    <asp:TextBox ID="txtEmpDept" runat="server" />
    <asp:Label ID="lblEmpTitle" runat="server" />
    <asp:TextBox ID="txtEmpTitle" runat="server" />
    <asp:Label ID="lblSubmitTo" runat="server" />
    <asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem>Anyone</asp:ListItem><asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem><asp:ListItem>Employee Manager</asp:ListItem></asp:DropDownList>
    <asp:ImageButton ID="imgEditSecurity" runat="server" AlternateText="Edit Security" />
    <asp:Label ID="lblEmpManager" runat="server" />
    <asp:TextBox ID="txtMangr" runat="server" />
    <asp:Image ID="lstcmbEmpMgr" runat="server" />
    <asp:Label ID="lblEmpSS" runat="server" />
    <asp:TextBox ID="txtEmpSS" runat="server" />
    <asp:Label ID="lblEmpStreet" runat="server" />
    <asp:TextBox ID="txtEmpStreet" runat="server" />
    <asp:Label ID="lblEmpStreet2" runat="server" />
    <asp:TextBox ID="txtEmpstreet2" runat="server" />
    <asp:Label ID="lblEmpCity" runat="server" />
    <asp:TextBox ID="txtEmpCity" runat="server" />
    <asp:Label ID="lblEmpState" runat="server" />
    <asp:TextBox ID="txtEmpState" runat="server" />
    <asp:TextBox ID="txtEmpStateUnemp" runat="server" />
    <asp:Label ID="Label47" runat="server" />
    <asp:TextBox ID="txtEmpStateWith" runat="server" />
    <asp:Label ID="Label46" runat="server" />
    <asp:TextBox ID="txtEmpStateMisc" runat="server" />
    <asp:Panel ID="EmployeeDetail" runat="server" />
    <asp:Label ID="Label64" runat="server" />
    <asp:Label ID="Label70" runat="server" />
    <asp:TextBox ID="txtEmpDetFName" runat="server" />
    <asp:Label ID="Label71" runat="server" />
    <asp:TextBox ID="txtEmpRelation" runat="server" />
    <asp:Label ID="Label72" runat="server" />
    <asp:TextBox ID="txtEmpPh" runat="server" />
    <asp:Label ID="Label68" runat="server" />
    <asp:Label ID="Label73" runat="server" />
    <asp:TextBox ID="txtEmpVacc" runat="server" />
    <asp:Label ID="Label74" runat="server" />
    <asp:TextBox ID="txtEmpHol" runat="server" />
    <asp:Label ID="Label75" runat="server" />
    <asp:TextBox ID="txtEmpSick" runat="server" />
    <asp:Label ID="lblEmpOtherHour1" runat="server" />
    <asp:TextBox ID="txtEmpOthHour1" runat="server" />
    <asp:Label ID="lblEmpOtherHour2" runat="server" />
    <asp:TextBox ID="txtEmpOthHour2" runat="server" />
    <asp:Label ID="Label76" runat="server" />
    <asp:Label ID="Label78" runat="server" />
    <asp:TextBox ID="txtEmpPerDay" runat="server" />
    <asp:Label ID="Label79" runat="server" />
    <asp:TextBox ID="txtEmpPerWeek" runat="server" />
    <asp:Label ID="lblCTHrs" runat="server" />
    <asp:TextBox ID="txtCTHrs" runat="server" />
    <asp:Label ID="lblAP" runat="server" />
    <asp:Label ID="lblAccounts" runat="server" />
    <asp:DropDownList ID="ddAccountsPayable" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:CheckBox ID="chkEmpAutoOvertime" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblCTFrequency" runat="server" />
    <asp:DropDownList ID="ddCTFreq" runat="server" DataTextField="Frequency" DataValueField="No" />
    <asp:Label ID="lblEmpOther3" runat="server" />
    <asp:TextBox ID="txtEmpOther3" runat="server" style="position:absolute; top:650px; left:0px; width:150px;" />
    <asp:Label ID="lblEmpOther4" runat="server" />
    <asp:TextBox ID="txtEmpOther4" runat="server" style="position:absolute; top:675px; left:0px; width:150px;" />
    <asp:Label ID="lblEmpOther5" runat="server" />
    <asp:TextBox ID="txtEmpOther5" runat="server" style="position:absolute; top:700px; left:0px; width:150px;" />
    <asp:CheckBox ID="chkAutoApproveTE" runat="server" />
    <asp:CheckBox ID="chkAutoApproveEL" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:Panel ID="EmployeeAllowance" runat="server" />
    <asp:Label ID="Label23" runat="server" />
    <asp:TextBox ID="txtEmpBankRoute" runat="server" />
    <asp:CheckBox ID="chkEmpAutoDep" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <asp:TextBox ID="txtEmpAccNo" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:Label ID="lblEmpPension" runat="server" />
    <asp:TextBox ID="txtEmpPensPerc" runat="server" />
    <asp:TextBox ID="txtEmpPensAmt" runat="server" />
    <asp:Label ID="Label17" runat="server" />
    <asp:TextBox ID="txtEmpVisionPerc" runat="server" />
    <asp:TextBox ID="txtEmpVisionAmt" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:Label ID="Label15" runat="server" />
    <asp:Label ID="Label13" runat="server" />
    <asp:TextBox ID="txtEmpMedPerc" runat="server" />
    <asp:TextBox ID="txtEmpMedAmt" runat="server" />
    <asp:Label ID="Label18" runat="server" />
    <asp:TextBox ID="txtEmpDeferPerc" runat="server" />
    <asp:TextBox ID="txtEmpDeferAmt" runat="server" />
    <asp:Label ID="Label26" runat="server" />
    <asp:TextBox ID="txtEmpDentalPerc" runat="server" />
    <asp:TextBox ID="txtEmpDentalAmt" runat="server" />
    <asp:Label ID="Label19" runat="server" />
    <asp:TextBox ID="txtEmpCafPerc" runat="server" />
    <asp:TextBox ID="txtEmpCafAmt" runat="server" />
    <asp:Label ID="lblEmpDedAmt1" runat="server" />
    <asp:TextBox ID="txtEmpDedAmt1Perc" runat="server" />
    <asp:TextBox ID="txtEmpDedAmt1Amt" runat="server" />
    <asp:Label ID="lblEmpDedAmt2" runat="server" />
    <asp:TextBox ID="txtEmpDedAmt2Perc" runat="server" />
    <asp:TextBox ID="txtEmpDedAmt2Amt" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:Panel ID="EmployeePerformance" runat="server" />
    <asp:DropDownList ID="cmbDateShortCuts" runat="server" AutoPostBack="True">
      <asp:ListItem>This Week</asp:ListItem>
      <asp:ListItem>This Week to Date</asp:ListItem>
      <asp:ListItem>This Month</asp:ListItem>
      <asp:ListItem>This Month to Date</asp:ListItem>
      <asp:ListItem>This Quarter</asp:ListItem>
      <asp:ListItem>This Quarter to Date</asp:ListItem>
      <asp:ListItem>This Year</asp:ListItem>
      <asp:ListItem>This Year to Date</asp:ListItem>
      <asp:ListItem>This Fiscal Year</asp:ListItem>
      <asp:ListItem>This Fiscal Year to Date</asp:ListItem>
      <asp:ListItem>Last Week</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>Last Quarter</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="Label92" runat="server" />
    <asp:TextBox ID="txtStartDate" runat="server" />
    <asp:Label ID="Label93" runat="server" />
    <asp:TextBox ID="txtEndDate" runat="server" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="LinkPrint" runat="server" Text="LinkPrint" />
    <asp:Table ID="Table4" runat="server" />
    <asp:Label ID="Label98" runat="server" />
    <asp:TextBox ID="lblTotalSpent" runat="server" />
    <asp:Label ID="Label90" runat="server" />
    <asp:Label ID="Label86" runat="server" />
    <asp:Label ID="Label87" runat="server" />
    <asp:Label ID="Label88" runat="server" />
    <asp:Label ID="lblEmpZip" runat="server" />
    <asp:TextBox ID="txtEmpZip" runat="server" />
    <asp:Label ID="lblEmpCountry" runat="server" />
    <asp:TextBox ID="txtEmpCountry" runat="server" />
    <asp:Label ID="lblEmpPhone" runat="server" />
    <asp:TextBox ID="txtEmpPhone" runat="server" />
    <asp:Label ID="lblEmpExt" runat="server" />
    <asp:TextBox ID="txtEmpExt" runat="server" />
    <asp:Label ID="lblEmpFax" runat="server" />
    <asp:TextBox ID="txtEmpFax" runat="server" />
    <asp:Label ID="lblMobNo" runat="server" />
    <asp:TextBox ID="txtMobNo" runat="server" />
    <asp:Label ID="lblEmpEmail" runat="server" />
    <asp:TextBox ID="txtEmpEmail" runat="server" />
    <asp:Label ID="lblEmpOther1" runat="server" />
    <asp:TextBox ID="txtEmpOther1" runat="server" style="position:absolute; top:600px; left:0px; width:150px;" />
    <asp:Label ID="lblEmpOther2" runat="server" />
    <asp:TextBox ID="txtEmpOther2" runat="server" style="position:absolute; top:625px; left:0px; width:150px;" />
    <asp:Label ID="lblMemo" runat="server" />
    <img id="memoTimeStamp" runat="server" alt="" />
    <asp:TextBox ID="txtEmpMemo" runat="server" />
    <asp:CheckBox ID="chkWebUser" runat="server" />
    <asp:CheckBox ID="chkEmpBQUser" runat="server" />
    <asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="EmpProjFilters" />
    <asp:Panel ID="EmployeeRate" runat="server" />
    <asp:Label ID="Label35" runat="server" />
    <asp:Label ID="Label36" runat="server" />
    <asp:TextBox ID="txtEmpBR" runat="server" />
    <asp:Label ID="Label37" runat="server" />
    <asp:TextBox ID="txtEmpBROT" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:Label ID="Label38" runat="server" />
    <asp:TextBox ID="txtEmpCR" runat="server" />
    <asp:Label ID="Label39" runat="server" />
    <asp:TextBox ID="txtEmpCROT" runat="server" />
    <asp:Label ID="lblOverHeadMult" runat="server" />
    <asp:TextBox ID="txtOverHeadMult" runat="server" />
    <asp:Label ID="Label43" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtHiredDate" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtRaiseDate" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtReleaseDate" runat="server" />
    <asp:Label ID="lblEmpCurrency" runat="server" />
    <asp:DropDownList ID="ddEmpCurrency" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:Label ID="Label40" runat="server" />
    <asp:DropDownList ID="txtEmpPayPeriod" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label42" runat="server" />
    <asp:TextBox ID="txtEmpPayAmt" runat="server" />
    <asp:Label ID="Label80" runat="server" />
    <asp:CheckBox ID="chkEmpDate" runat="server" />
    <asp:TextBox ID="txtReminderDate" runat="server" />
    <asp:Label ID="Label66" runat="server" />
    <asp:TextBox ID="txtNextReminderDate" runat="server" />
    <asp:CheckBox ID="chkEmpRemind" runat="server" />
    <asp:Label ID="Label65" runat="server" />
    <asp:TextBox ID="txtEmpRemindMess" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:TextBox ID="txtRemindersFor" runat="server" />
    <asp:ImageButton ID="Image1" runat="server" AlternateText="..." />
    <asp:Panel ID="PanEmp" runat="server" />
    <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSel" runat="server" Checked='<%# Convert.ToBoolean(Eval("cSEL")) %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" />
        <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" />
        <asp:BoundColumn DataField="EmpVen" HeaderText="Type" />
        <asp:BoundColumn DataField="IsGroup" HeaderText="Group" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="EmployeeTax" runat="server" />
    <asp:Label ID="Label29" runat="server" />
    <asp:Label ID="Label59" runat="server" />
    <asp:DropDownList ID="ddEmpFedStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Single</asp:ListItem><asp:ListItem>Married</asp:ListItem><asp:ListItem Value="HeadofHousehold">Head of Household</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label60" runat="server" />
    <asp:TextBox ID="txtEmpFedAllow" runat="server" />
    <asp:Label ID="Label61" runat="server" />
    <asp:TextBox ID="txtEmpFedExtra" runat="server" />
    <asp:CheckBox ID="chkEmpDeffered" runat="server" />
    <asp:CheckBox ID="chkEmpFuta" runat="server" />
    <asp:CheckBox ID="chkEmpIncTax" runat="server" />
    <asp:CheckBox ID="chkEmpMedicare" runat="server" />
    <asp:CheckBox ID="chkEmpSocSec" runat="server" />
    <asp:CheckBox ID="chkEmpPension" runat="server" />
    <asp:Label ID="Label56" runat="server" />
    <asp:Label ID="Label62" runat="server" />
    <asp:DropDownList ID="ddEmpStateStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Single</asp:ListItem><asp:ListItem>Married</asp:ListItem><asp:ListItem Value="HeadofHousehold">Head of Household</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label63" runat="server" />
    <asp:TextBox ID="txtEmpStateAllow" runat="server" />
    <asp:Label ID="Label44" runat="server" />
    <asp:TextBox ID="txtEmpStateExtra" runat="server" />
    <asp:Label ID="Label55" runat="server" />
    <asp:TextBox ID="txtEmpStateDI" runat="server" />
    <asp:Label ID="Label53" runat="server" />
    <asp:TextBox ID="txtStateUnemp" runat="server" />
    <asp:Label ID="Label52" runat="server" />
    <asp:TextBox ID="txtEmpStateW2" runat="server" />
    <asp:Label ID="Label41" runat="server" />
    <asp:TextBox ID="txtStateWith" runat="server" />
    <asp:Label ID="Label33" runat="server" />
    <asp:Label ID="Label32" runat="server" />
    <asp:DropDownList ID="ddEmpLocalStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Single</asp:ListItem><asp:ListItem>Married</asp:ListItem><asp:ListItem Value="HeadofHousehold">Head of Household</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label31" runat="server" />
    <asp:TextBox ID="txtEmpLocalAllow" runat="server" />
    <asp:Label ID="Label30" runat="server" />
    <asp:TextBox ID="txtEmpLocalW2" runat="server" />
    <asp:Label ID="Label49" runat="server" />
    <asp:Label ID="Label48" runat="server" />
    <asp:TextBox ID="txtEmpStateDis" runat="server" />
    <asp:Label ID="Label45" runat="server" />
  </form>
</body>
</html>
