<%@ Page Inherits="WebSuite.Employee_EmployeeView" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Employee</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form2" runat="server">
    <asp:HiddenField ID="hdnPreviousCostRateValue" runat="server" />
    <asp:HiddenField ID="hdnFSDirectMulti" runat="server" />
    <asp:HiddenField ID="hdnConfirmStatus" runat="server" />
    <asp:HiddenField ID="hdnConfirmUnmarkingWebUser" runat="server" />
    <asp:HiddenField ID="hdnEmpViewFocus" runat="server" />
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:TextBox ID="PanelToShow" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblSelectedEmployee" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkPrintEmpDetailList" runat="server" Text="Print Employee Master File (Detail)" />
    <asp:LinkButton ID="lnkPrintEmpPerformance" runat="server" Text="Print Employee Performance Tab" />
    <asp:LinkButton ID="lnkPrintEmpTCardSumm" runat="server" Text="Print Employee Time Card Summary" />
    <asp:LinkButton ID="lnkPrintEmpVacHolCmp" runat="server" Text="Print Employee Vac Sick Holiday (Comparison)" />
    <asp:LinkButton ID="lnkPrintEmpGrps" runat="server" Text="Print Employee Master File By Groups" />
    <asp:LinkButton ID="lnkPrintEmpDailTCard" runat="server" Text="Print Employee Time Card (Daily)" />
    <asp:LinkButton ID="lnkPrintEmpMonTCard" runat="server" Text="Print Employee Time Card (Monthly)" />
    <asp:LinkButton ID="lnkTasks" runat="server" Text="Tasks" />
    <asp:LinkButton ID="lnkViewTasks" runat="server" Text="View Tasks" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="True" /><br />
    <asp:Panel ID="EmployeeTabs" runat="server">
    <asp:Panel ID="btnEmpGeneral" runat="server">General</asp:Panel>
    <asp:Panel ID="btnEmpRate" runat="server">Rates</asp:Panel>
    <asp:Panel ID="btnEmpDetail" runat="server">Details</asp:Panel>
    <asp:Panel ID="btnEmpTax" runat="server">Taxes</asp:Panel>
    <asp:Panel ID="btnEmpAllowance" runat="server">Deductions</asp:Panel>
    <asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" />
    <asp:Panel ID="btnPerformance" runat="server">Performance</asp:Panel>
    </asp:Panel>
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:Panel ID="EmployeeGeneral" runat="server">
    <asp:Label ID="lblEmpID" runat="server" /> <asp:TextBox ID="txtEmpID" runat="server" /><br />
    <asp:Label ID="lblSalutation" runat="server" Text="Salutation:" /> <asp:DropDownList ID="ddEmpSalute" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpFName" runat="server" Text="First Name:" /> <asp:TextBox ID="txtEmpFName" runat="server" /><br />
    <asp:Label ID="lblEmpMI" runat="server" Text="MI:" /> <asp:TextBox ID="txtEmpMI" runat="server" /><br />
    <asp:Label ID="lblEmpLName" runat="server" Text="Last Name:" /> <asp:TextBox ID="txtEmpLName" runat="server" /><br />
    <asp:Label ID="lblEmpStatus" runat="server" Text="Status:" /> <asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpRole" runat="server" Text="Role:" /> <asp:DropDownList ID="ddEmpRole" runat="server" DataTextField="EmpRole" DataValueField="EmpRoleIndex" /> <asp:ImageButton ID="imgAllocateUnitsHours" runat="server" AlternateText="Allocate Hours/Units" /><br />
    <asp:Label ID="lblEmpSecurity" runat="server" Text="Security:" /> <asp:DropDownList ID="ddEmpSecurity" runat="server" AppendDataBoundItems="True"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList> <asp:ImageButton ID="imgEditSecurity" runat="server" AlternateText="Edit Security" /><br />
    <asp:Label ID="Label16" runat="server" Text="Login:" /> <asp:TextBox ID="txtLogin" runat="server" /><br />
    <asp:Label ID="Label94" runat="server" Text="Default Group:" /> <asp:TextBox ID="txtEmployeeDefaultGroup" runat="server" /> <asp:Image ID="imgLstDefaultGroup" runat="server" /><br />
    <asp:Label ID="lblEmpDep" runat="server" Text="Department:" /> <asp:TextBox ID="txtEmpDept" runat="server" /><br />
    <asp:Label ID="lblEmpTitle" runat="server" Text="Title:" /> <asp:TextBox ID="txtEmpTitle" runat="server" /><br />
    <asp:Label ID="lblSubmitTo" runat="server" Text="Submit To:" /> <asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem>Anyone</asp:ListItem><asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem><asp:ListItem>Employee Manager</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpManager" runat="server" Text="Manager:" /> <asp:TextBox ID="txtMangr" runat="server" /> <asp:Image ID="lstcmbEmpMgr" runat="server" /> <asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="Employee Filters" /><br />
    <asp:Label ID="lblEmpSS" runat="server" /> <asp:TextBox ID="txtEmpSS" runat="server" /><br />
    <asp:Label ID="lblEmpStreet" runat="server" Text="Street:" /> <asp:TextBox ID="txtEmpStreet" runat="server" /><br />
    <asp:Label ID="lblEmpStreet2" runat="server" Text="Street 2:" /> <asp:TextBox ID="txtEmpstreet2" runat="server" /><br />
    <asp:Label ID="lblEmpCity" runat="server" Text="City:" /> <asp:TextBox ID="txtEmpCity" runat="server" /><br />
    <asp:Label ID="lblEmpState" runat="server" /> <asp:TextBox ID="txtEmpState" runat="server" /><br />
    <asp:Label ID="lblEmpZip" runat="server" /> <asp:TextBox ID="txtEmpZip" runat="server" /><br />
    <asp:Label ID="lblEmpCountry" runat="server" Text="Country:" /> <asp:TextBox ID="txtEmpCountry" runat="server" /><br />
    <asp:Label ID="lblEmpPhone" runat="server" Text="Phone:" /> <asp:TextBox ID="txtEmpPhone" runat="server" /><br />
    <asp:Label ID="lblEmpExt" runat="server" Text="Ext:" /> <asp:TextBox ID="txtEmpExt" runat="server" /><br />
    <asp:Label ID="lblEmpFax" runat="server" Text="Fax:" /> <asp:TextBox ID="txtEmpFax" runat="server" /><br />
    <asp:Label ID="lblMobNo" runat="server" Text="Mobile:" /> <asp:TextBox ID="txtMobNo" runat="server" /><br />
    <asp:Label ID="lblEmpEmail" runat="server" Text="Email:" /> <asp:TextBox ID="txtEmpEmail" runat="server" /><br />
    <asp:Label ID="lblEmpOther1" runat="server" style="position:absolute; top:600px; left:330px;" /> <asp:TextBox ID="txtEmpOther1" runat="server" style="position:absolute; top:600px; left:400px; width:150px;" /><br />
    <asp:Label ID="lblEmpOther2" runat="server" style="position:absolute; top:625px; left:330px;" /> <asp:TextBox ID="txtEmpOther2" runat="server" style="position:absolute; top:625px; left:400px; width:150px;" /><br />
    <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <img id="memoTimeStamp" runat="server" alt="" /> <asp:TextBox ID="txtEmpMemo" runat="server" /><br />
    <asp:CheckBox ID="chkWebUser" runat="server" Text="Web user" /><br />
    <asp:CheckBox ID="chkEmpBQUser" runat="server" Text="Application user" /><br />
    </asp:Panel>
    <asp:Panel ID="EmployeeRate" runat="server">
    <asp:Label ID="Label35" runat="server" Text="Bill Rates" /><br />
    <asp:Label ID="Label36" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtEmpBR" runat="server" /><br />
    <asp:Label ID="Label37" runat="server" Text="Overtime Bill Rate:" /> <asp:TextBox ID="txtEmpBROT" runat="server" /><br />
    <asp:Label ID="Label11" runat="server" Text="Cost Rates" /><br />
    <asp:Label ID="Label38" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="txtEmpCR" runat="server" /><br />
    <asp:Label ID="Label39" runat="server" Text="Overtime Cost Rate:" /> <asp:TextBox ID="txtEmpCROT" runat="server" /><br />
    <asp:Label ID="lblOverHeadMult" runat="server" Text="Overhead Multiplier:" /> <asp:TextBox ID="txtOverHeadMult" runat="server" /><br />
    <asp:Label ID="Label43" runat="server" Text="Dates" /><br />
    <asp:Label ID="Label3" runat="server" Text="Hired:" /> <asp:TextBox ID="txtHiredDate" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="Last Raise:" /> <asp:TextBox ID="txtRaiseDate" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Released:" /> <asp:TextBox ID="txtReleaseDate" runat="server" /><br />
    <asp:Label ID="lblEmpCurrency" runat="server" Text="Currency:" /> <asp:DropDownList ID="ddEmpCurrency" runat="server" /><br />
    <asp:Label ID="Label14" runat="server" Text="Payroll" /><br />
    <asp:Label ID="Label40" runat="server" Text="Pay Period:" /> <asp:DropDownList ID="txtEmpPayPeriod" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label42" runat="server" Text="Salary:" /> <asp:TextBox ID="txtEmpPayAmt" runat="server" /><br />
    <asp:Label ID="Label80" runat="server" Text="Reminder" /><br />
    <asp:CheckBox ID="chkEmpDate" runat="server" Text="Remind on date" /><br />
    Reminder Date: <asp:TextBox ID="txtReminderDate" runat="server" /><br />
    <asp:Label ID="Label66" runat="server" Text="Next Reminder:" /> <asp:TextBox ID="txtNextReminderDate" runat="server" /><br />
    <asp:CheckBox ID="chkEmpRemind" runat="server" Text="Show reminder" /><br />
    <asp:Label ID="Label65" runat="server" Text="Reminder Message:" /> <asp:TextBox ID="txtEmpRemindMess" runat="server" /><br />
    <asp:Label ID="Label21" runat="server" Text="Reminders For:" /> <asp:TextBox ID="txtRemindersFor" runat="server" /> <asp:ImageButton ID="Image1" runat="server" AlternateText="..." /><br />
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
    </asp:Panel>
    <asp:Panel ID="EmployeeDetail" runat="server">
    <asp:Label ID="Label64" runat="server" Text="Emergency Contact" /><br />
    <asp:Label ID="Label70" runat="server" Text="Name:" /> <asp:TextBox ID="txtEmpDetFName" runat="server" /><br />
    <asp:Label ID="Label71" runat="server" Text="Relationship:" /> <asp:TextBox ID="txtEmpRelation" runat="server" /><br />
    <asp:Label ID="Label72" runat="server" Text="Phone:" /> <asp:TextBox ID="txtEmpPh" runat="server" /><br />
    <asp:Label ID="Label68" runat="server" Text="Allowed Hours" /><br />
    <asp:Label ID="Label73" runat="server" Text="Vacation:" /> <asp:TextBox ID="txtEmpVacc" runat="server" /><br />
    <asp:Label ID="Label74" runat="server" Text="Holiday:" /> <asp:TextBox ID="txtEmpHol" runat="server" /><br />
    <asp:Label ID="Label75" runat="server" Text="Sick:" /> <asp:TextBox ID="txtEmpSick" runat="server" /><br />
    <asp:Label ID="lblEmpOtherHour1" runat="server" /> <asp:TextBox ID="txtEmpOthHour1" runat="server" /><br />
    <asp:Label ID="lblEmpOtherHour2" runat="server" /> <asp:TextBox ID="txtEmpOthHour2" runat="server" /><br />
    <asp:Label ID="Label76" runat="server" Text="Standard Hours" /><br />
    <asp:Label ID="Label78" runat="server" Text="Per Day:" /> <asp:TextBox ID="txtEmpPerDay" runat="server" /><br />
    <asp:Label ID="Label79" runat="server" Text="Per Week:" /> <asp:TextBox ID="txtEmpPerWeek" runat="server" /><br />
    <asp:Label ID="lblCTHrs" runat="server" Text="Comp Time Hours:" /> <asp:TextBox ID="txtCTHrs" runat="server" /><br />
    <asp:Label ID="lblAP" runat="server" />
    <asp:Label ID="lblAccounts" runat="server" Text="Accounts Payable:" /> <asp:DropDownList ID="ddAccountsPayable" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" />
    <asp:CheckBox ID="chkEmpAutoOvertime" runat="server" Text="Automatic overtime" /><br />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblCTFrequency" runat="server" Text="Comp Time Frequency:" /> <asp:DropDownList ID="ddCTFreq" runat="server" DataTextField="Frequency" DataValueField="No" /><br />
    <asp:Label ID="lblEmpOther3" runat="server" style="position:absolute; top:650px; left:330px;" /> <asp:TextBox ID="txtEmpOther3" runat="server" style="position:absolute; top:650px; left:400px; width:150px;" /><br />
    <asp:Label ID="lblEmpOther4" runat="server" style="position:absolute; top:675px; left:330px;" /> <asp:TextBox ID="txtEmpOther4" runat="server" style="position:absolute; top:675px; left:400px; width:150px;" /><br />
    <asp:Label ID="lblEmpOther5" runat="server" style="position:absolute; top:700px; left:330px;" /> <asp:TextBox ID="txtEmpOther5" runat="server" style="position:absolute; top:700px; left:400px; width:150px;" /><br />
    <asp:CheckBox ID="chkAutoApproveTE" runat="server" Text="Auto-approve time entries" /><br />
    <asp:CheckBox ID="chkAutoApproveEL" runat="server" Text="Auto-approve expense entries" /><br />
    <asp:Label ID="Label12" runat="server" />
    </asp:Panel>
    <asp:Panel ID="EmployeeAllowance" runat="server">
    <asp:Label ID="Label23" runat="server" Text="Bank Routing Number:" /> <asp:TextBox ID="txtEmpBankRoute" runat="server" /><br />
    <asp:CheckBox ID="chkEmpAutoDep" runat="server" Text="Automatic deposit" /><br />
    <asp:Label ID="Label22" runat="server" Text="Bank Account Number:" /> <asp:TextBox ID="txtEmpAccNo" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Deductions" /><br />
    <asp:Label ID="lblEmpPension" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Percent:" /> <asp:TextBox ID="txtEmpPensPerc" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" Text="Amount:" /> <asp:TextBox ID="txtEmpPensAmt" runat="server" /><br />
    <asp:Label ID="Label17" runat="server" Text="Vision" /><br />
    Percent: <asp:TextBox ID="txtEmpVisionPerc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpVisionAmt" runat="server" /><br />
    <asp:Label ID="Label10" runat="server" />
    <asp:Label ID="Label15" runat="server" />
    <asp:Label ID="Label13" runat="server" Text="Medical" /><br />
    Percent: <asp:TextBox ID="txtEmpMedPerc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpMedAmt" runat="server" /><br />
    <asp:Label ID="Label18" runat="server" Text="Deferred Compensation" /><br />
    Percent: <asp:TextBox ID="txtEmpDeferPerc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpDeferAmt" runat="server" /><br />
    <asp:Label ID="Label26" runat="server" Text="Dental" /><br />
    Percent: <asp:TextBox ID="txtEmpDentalPerc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpDentalAmt" runat="server" /><br />
    <asp:Label ID="Label19" runat="server" Text="Cafeteria Plan" /><br />
    Percent: <asp:TextBox ID="txtEmpCafPerc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpCafAmt" runat="server" /><br />
    <asp:Label ID="lblEmpDedAmt1" runat="server" /><br />
    Percent: <asp:TextBox ID="txtEmpDedAmt1Perc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpDedAmt1Amt" runat="server" /><br />
    <asp:Label ID="lblEmpDedAmt2" runat="server" /><br />
    Percent: <asp:TextBox ID="txtEmpDedAmt2Perc" runat="server" /><br />
    Amount: <asp:TextBox ID="txtEmpDedAmt2Amt" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" />
    </asp:Panel>
    <asp:Panel ID="EmployeeTax" runat="server">
    <asp:Label ID="Label29" runat="server" Text="Federal" /><br />
    <asp:Label ID="Label59" runat="server" Text="Filing Status:" /> <asp:DropDownList ID="ddEmpFedStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Single</asp:ListItem><asp:ListItem>Married</asp:ListItem><asp:ListItem Value="HeadofHousehold">Head of Household</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label60" runat="server" Text="Allowances:" /> <asp:TextBox ID="txtEmpFedAllow" runat="server" /><br />
    <asp:Label ID="Label61" runat="server" Text="Extra Withholding:" /> <asp:TextBox ID="txtEmpFedExtra" runat="server" /><br />
    <asp:CheckBox ID="chkEmpDeffered" runat="server" Text="Deferred compensation" /><br />
    <asp:CheckBox ID="chkEmpFuta" runat="server" Text="FUTA" /><br />
    <asp:CheckBox ID="chkEmpIncTax" runat="server" Text="Federal income tax" /><br />
    <asp:CheckBox ID="chkEmpMedicare" runat="server" Text="Medicare" /><br />
    <asp:CheckBox ID="chkEmpSocSec" runat="server" Text="Social Security" /><br />
    <asp:CheckBox ID="chkEmpPension" runat="server" Text="Pension" /><br />
    <asp:Label ID="Label56" runat="server" Text="State" /><br />
    <asp:Label ID="Label62" runat="server" Text="Filing Status:" /> <asp:DropDownList ID="ddEmpStateStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Single</asp:ListItem><asp:ListItem>Married</asp:ListItem><asp:ListItem Value="HeadofHousehold">Head of Household</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label63" runat="server" Text="Allowances:" /> <asp:TextBox ID="txtEmpStateAllow" runat="server" /><br />
    <asp:Label ID="Label44" runat="server" Text="Extra Withholding:" /> <asp:TextBox ID="txtEmpStateExtra" runat="server" /><br />
    <asp:Label ID="Label55" runat="server" Text="State DI ID:" /> <asp:TextBox ID="txtEmpStateDI" runat="server" /><br />
    <asp:Label ID="Label53" runat="server" Text="State Unemployment ID:" /> <asp:TextBox ID="txtStateUnemp" runat="server" /><br />
    <asp:Label ID="Label52" runat="server" Text="State W-2 ID:" /> <asp:TextBox ID="txtEmpStateW2" runat="server" /><br />
    <asp:Label ID="Label41" runat="server" Text="State Withholding ID:" /> <asp:TextBox ID="txtStateWith" runat="server" /><br />
    <asp:Label ID="Label33" runat="server" Text="Local" /><br />
    <asp:Label ID="Label32" runat="server" Text="Filing Status:" /> <asp:DropDownList ID="ddEmpLocalStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Single</asp:ListItem><asp:ListItem>Married</asp:ListItem><asp:ListItem Value="HeadofHousehold">Head of Household</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label31" runat="server" Text="Allowances:" /> <asp:TextBox ID="txtEmpLocalAllow" runat="server" /><br />
    <asp:Label ID="Label30" runat="server" Text="Local W-2 ID:" /> <asp:TextBox ID="txtEmpLocalW2" runat="server" /><br />
    <asp:Label ID="Label49" runat="server" Text="Pay Items" /><br />
    <asp:Label ID="Label48" runat="server" Text="State Disability:" /> <asp:TextBox ID="txtEmpStateDis" runat="server" /><br />
    <asp:Label ID="Label45" runat="server" Text="State Unemployment:" /> <asp:TextBox ID="txtEmpStateUnemp" runat="server" /><br />
    <asp:Label ID="Label47" runat="server" Text="State Withholding:" /> <asp:TextBox ID="txtEmpStateWith" runat="server" /><br />
    <asp:Label ID="Label46" runat="server" Text="State Miscellaneous:" /> <asp:TextBox ID="txtEmpStateMisc" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="EmployeePerformance" runat="server">
    Date Range: <asp:DropDownList ID="cmbDateShortCuts" runat="server" AutoPostBack="True">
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
    </asp:DropDownList><br />
    <asp:Label ID="Label92" runat="server" Text="From:" /> <asp:TextBox ID="txtStartDate" runat="server" /><br />
    <asp:Label ID="Label93" runat="server" Text="To:" /> <asp:TextBox ID="txtEndDate" runat="server" /><br />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="LinkPrint" runat="server" Text="Print Employee Performance Tab" /><br />
    <asp:Label ID="Label96" runat="server" Text="Vacation" /><br />
    Allowed Hours: <asp:TextBox ID="lblAllowedHrs_VAC" runat="server" /><br />
    Used Hours: <asp:TextBox ID="lblUsedHrs_VAC" runat="server" /><br />
    Remaining Hours: <asp:TextBox ID="lblPerHrsRem_VAC" runat="server" /><br />
    <asp:Label ID="Label97" runat="server" Text="Holiday" /><br />
    Allowed Hours: <asp:TextBox ID="lblAllowedHrs_HOL" runat="server" /><br />
    Used Hours: <asp:TextBox ID="lblUsedHrs_HOL" runat="server" /><br />
    Remaining Hours: <asp:TextBox ID="lblPerHrsRem_HOL" runat="server" /><br />
    <asp:Label ID="Label101" runat="server" Text="Sick" /><br />
    Allowed Hours: <asp:TextBox ID="lblAllowedHrs_SICK" runat="server" /><br />
    Used Hours: <asp:TextBox ID="lblUsedHrs_SICK" runat="server" /><br />
    Remaining Hours: <asp:TextBox ID="lblPerHrsRem_SICK" runat="server" /><br />
    <asp:Label ID="Label99" runat="server" Text="Total" /><br />
    Allowed Hours: <asp:TextBox ID="lblAllowedHrs_TOTAL" runat="server" /><br />
    Used Hours: <asp:TextBox ID="lblUsedHrs_TOTAL" runat="server" /><br />
    Remaining Hours: <asp:TextBox ID="lblPerHrsRem_TOTAL" runat="server" /><br />
    <table id="table_grossmargins" runat="server"><tr><td>
    <asp:Label ID="Label89" runat="server" Text="Gross Margins" /><br />
    <asp:Label ID="Label100" runat="server" Text="Billable" /><br />
    <asp:Label ID="Label54" runat="server" /> <asp:TextBox ID="lblBillableAmt" runat="server" /><br />
    <table><tr><td id="td_cost" runat="server"><asp:Label ID="Label57" runat="server" Text="Cost:" /></td><td id="td_billablecost" runat="server"><asp:TextBox ID="lblBillableAmt_Cost" runat="server" /></td></tr></table>
    <asp:Label ID="Label58" runat="server" /> <asp:TextBox ID="lblBillableAmt_Profit" runat="server" /><br />
    <asp:Label ID="Label67" runat="server" Text="Margin %:" /> <asp:TextBox ID="lblBillableAmt_Profit_Percent" runat="server" /><br />
    <asp:Label ID="Label95" runat="server" Text="Billed" /><br />
    Amount: <asp:TextBox ID="lblBilledAmt_1" runat="server" /><br />
    <table><tr><td id="td_billedcost" runat="server">Cost: <asp:TextBox ID="lblBilledAmt1_Cost" runat="server" /></td></tr></table>
    Margin: <asp:TextBox ID="lblBilledAmt1_Profit" runat="server" /><br />
    Margin %: <asp:TextBox ID="lblBilledAmt1_Profit_Percent" runat="server" /><br />
    </td></tr></table>
    <asp:Label ID="Label91" runat="server" Text="Comp Time" /><br />
    <asp:Label ID="Label69" runat="server" Text="Earned Hours:" /> <asp:TextBox ID="lblCompEarnedHrs" runat="server" /><br />
    <asp:Label ID="Label77" runat="server" Text="Used Hours:" /> <asp:TextBox ID="lblCompUsedHrs" runat="server" /><br />
    <asp:Label ID="Label85" runat="server" Text="Remaining Hours:" /> <asp:TextBox ID="lblCompRemHrs" runat="server" /><br />
    <asp:Table ID="Table1" runat="server" />
    <asp:Label ID="Label28" runat="server" Text="Billed Hours:" /> <asp:TextBox ID="lblBilledHrs" runat="server" /><br />
    <asp:Label ID="Label34" runat="server" Text="Billed Amount:" /> <asp:TextBox ID="lblBilledAmt" runat="server" /><br />
    <asp:Label ID="Label50" runat="server" Text="Realization Rate:" /> <asp:TextBox ID="lblRealizationRate" runat="server" /><br />
    <asp:Label ID="Label51" runat="server" Text="Realization %:" /> <asp:TextBox ID="lblRealizationPercent" runat="server" /><br />
    <asp:Table ID="Table2" runat="server" />
    <asp:Label ID="Label81" runat="server" Text="Gross Billable Value:" /> <asp:TextBox ID="lblGrossBillableValue" runat="server" /><br />
    <asp:Label ID="Label82" runat="server" Text="Write Up/Down:" /> <asp:TextBox ID="lblWUD" runat="server" /><br />
    <asp:Label ID="Label83" runat="server" Text="Net Billable:" /> <asp:TextBox ID="lblNetBillable" runat="server" /><br />
    <asp:Label ID="Label84" runat="server" Text="Net Billable %:" /> <asp:TextBox ID="lblNetBillablePercent" runat="server" /><br />
    <asp:Table ID="Table3" runat="server" />
    <asp:Label ID="Label20" runat="server" Text="Billable Hours:" /> <asp:TextBox ID="lblBillableHrs" runat="server" /><br />
    <asp:Label ID="Label24" runat="server" Text="Non-billable Hours:" /> <asp:TextBox ID="lblNonBillableHrs" runat="server" /><br />
    <asp:Label ID="Label25" runat="server" Text="Total Hours:" /> <asp:TextBox ID="lblTotalHrs" runat="server" /><br />
    <asp:Label ID="Label27" runat="server" Text="Utilization %:" /> <asp:TextBox ID="lblUtilPercent" runat="server" /><br />
    <asp:Table ID="Table4" runat="server" />
    <asp:Label ID="Label98" runat="server" Text="Total Spent:" /> <asp:TextBox ID="lblTotalSpent" runat="server" /><br />
    <asp:Label ID="Label90" runat="server" />
    <asp:Label ID="Label86" runat="server" />
    <asp:Label ID="Label87" runat="server" />
    <asp:Label ID="Label88" runat="server" />
    </asp:Panel>
  </form>
</body>
</html>
