<%@ Page Inherits="WebSuite.GlobalSettings" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Global Settings</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTop" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkAddInvoice" runat="server" Text="AddInvoice" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:Panel ID="pnlSideNavigation" runat="server" />
    <asp:Panel ID="pnlTabActivity" runat="server" />
    <asp:Panel ID="pnlTabTimeExp" runat="server" />
    <asp:Panel ID="pnlTabMisc" runat="server" />
    <asp:Panel ID="pnlTabTemplate" runat="server" />
    <asp:Panel ID="pnlTabAccounting" runat="server" />
    <asp:Panel ID="pnlTabMore" runat="server" />
    <asp:Panel ID="pnlFolders" runat="server" />
    <asp:Panel ID="pnlTabOptions" runat="server" />
    <asp:Panel ID="pnlTabMailSettings" runat="server" />
    <asp:Panel ID="pnlTabSecurity" runat="server" />
    <asp:Panel ID="pnlCalendarSettings" runat="server" />
    <asp:Panel ID="pnlTE" runat="server" />
    <asp:Label ID="lblExpenseEntry0" runat="server" />
    <asp:Label ID="lblTimeEntry" runat="server" />
    <asp:CheckBox ID="chkTEAuto" runat="server" />
    <asp:ImageButton ID="cmdApplyAutoApproveTE" runat="server" AlternateText="Apply Auto Approve Time to All Projects" />
    <asp:CheckBox ID="ichkAllowNegTE" runat="server" />
    <asp:CheckBox ID="ichkDoNotShowTotals" runat="server" />
    <asp:CheckBox ID="chkEvalTEBillableHrs" runat="server" />
    <asp:CheckBox ID="ichkShowBHrs" runat="server" />
    <asp:CheckBox ID="ichkShowAHrs" runat="server" />
    <asp:CheckBox ID="chkAllowZeroHrTE" runat="server" />
    <asp:CheckBox ID="chkTnEentryEval" runat="server" />
    <asp:ImageButton ID="cmdTnEentryEval" runat="server" AlternateText="Apply Skip Evaluation to All Projects" />
    <asp:CheckBox ID="chkCompareAmountSpentWithBudget" runat="server" />
    <asp:CheckBox ID="chkShowMemoOnJournal" runat="server" />
    <asp:CheckBox ID="chkStartStopBHrs" runat="server" />
    <asp:Label ID="lblTEDateBefore" runat="server" />
    <asp:TextBox ID="itxtDateEntOlder" runat="server" />
    <asp:Label ID="lblTENumberDays1" runat="server" />
    <asp:Label ID="lblTEDateAfter" runat="server" />
    <asp:TextBox ID="itxtDateEntGreater" runat="server" />
    <asp:Label ID="lblTENumberDays2" runat="server" />
    <asp:Label ID="Label58" runat="server" />
    <asp:Label ID="Label59" runat="server" />
    <asp:TextBox ID="txtSSTimeIncr" runat="server" />
    <asp:Label ID="Label40" runat="server" />
    <asp:TextBox ID="txtMinTIncVal" runat="server" />
    <asp:Label ID="Label43" runat="server" />
    <asp:CheckBox ID="chkBHrsOnly" runat="server" />
    <asp:Label ID="lblExpenseEntry" runat="server" />
    <asp:CheckBox ID="chkAppExpLog" runat="server" />
    <asp:ImageButton ID="cmdApplyAutoApproveEL" runat="server" AlternateText="Apply Auto Approve Expenses to All Projects" />
    <asp:Label ID="lblELDateBefore" runat="server" />
    <asp:TextBox ID="itxtDateEntOlderexp" runat="server" />
    <asp:Label ID="lblELNumberDays1" runat="server" />
    <asp:Label ID="lblELDateAfter" runat="server" />
    <asp:TextBox ID="itxtDateEntGreaterexp" runat="server" />
    <asp:Label ID="lblELNumberDays2" runat="server" />
    <asp:CheckBox ID="chkSortRecentProjectInSTC" runat="server" />
    <asp:CheckBox ID="chkAutoApproveTEEmp" runat="server" />
    <asp:CheckBox ID="chkTEMemoRequired" runat="server" />
    <asp:ImageButton ID="cmdTEMemoRequired" runat="server" AlternateText="Apply Time Memo Required to All Projects" />
    <asp:CheckBox ID="chkPromptSubmitTEEntries" runat="server" />
    <asp:CheckBox ID="chkShowXtra" runat="server" />
    <asp:CheckBox ID="chkAutoApproveELEmp" runat="server" />
    <asp:CheckBox ID="chkELMemoRequired" runat="server" />
    <asp:CheckBox ID="chkELShowPurchaseTax" runat="server" />
    <asp:CheckBox ID="chkShowELForeignAmt" runat="server" />
    <asp:ImageButton ID="cmdELMemoRequired" runat="server" AlternateText="Apply Expense Memo Required to All Projects" />
    <asp:ImageButton ID="cmdAutoApproveELEmp" runat="server" AlternateText="Apply Auto Approve Expenses to All Employees" />
    <asp:ImageButton ID="cmdAutoApproveTEEmp" runat="server" AlternateText="Apply Auto Approve Time to All Employees" />
    <asp:HiddenField ID="HiddenTETab" runat="server" />
    <asp:Panel ID="pnlActivity" runat="server" />
    <asp:Label ID="Label81" runat="server" />
    <asp:CheckBox ID="chkAutoIncrProjCode" runat="server" />
    <asp:TextBox ID="txtAutoIncrProjCode" runat="server" />
    <asp:Label ID="lblInvoiceNo1" runat="server" />
    <asp:Label ID="lbleg4" runat="server" />
    <asp:CheckBox ID="chkContAmtIncTax" runat="server" />
    <asp:CheckBox ID="chkAutoTrackProjectChanges" runat="server" />
    <asp:CheckBox ID="chkExpensePartOfContractAmt" runat="server" />
    <asp:CheckBox ID="chkUseRatesInActivityCodes" runat="server" />
    <asp:ImageButton ID="cmdUseRatesInActivityCodes" runat="server" AlternateText="Apply Activity Code Rates to All Projects" />
    <asp:CheckBox ID="chkAllowZeroRatesSFS" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtEmpStndHrsWeek" runat="server" />
    <asp:TextBox ID="txtEmpStndHrsDay" runat="server" />
    <asp:Label ID="lblActivity" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:DropDownList ID="ddVacationTime" runat="server" />
    <asp:DropDownList ID="ddSickTime" runat="server" />
    <asp:DropDownList ID="ddHolidayTime" runat="server" />
    <asp:DropDownList ID="ddCompTime" runat="server" />
    <asp:Label ID="Label80" runat="server" />
    <asp:CheckBox ID="chkIgnoreOT" runat="server" />
    <asp:Panel ID="pnlTemplate" runat="server" />
    <asp:Label ID="lblDefaultInvoice" runat="server" />
    <asp:Label ID="lblDefaultStatement" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <asp:Label ID="Label23" runat="server" />
    <asp:Label ID="Label24" runat="server" />
    <asp:Label ID="lblRecurHourly" runat="server" />
    <asp:Label ID="Label25" runat="server" />
    <asp:Label ID="Label26" runat="server" />
    <asp:Label ID="Label27" runat="server" />
    <asp:Label ID="Label28" runat="server" />
    <asp:Label ID="Label29" runat="server" />
    <asp:Label ID="Label30" runat="server" />
    <asp:Label ID="Label31" runat="server" />
    <asp:Label ID="Label32" runat="server" />
    <asp:Label ID="Label33" runat="server" />
    <asp:Label ID="Label34" runat="server" />
    <asp:Label ID="Label35" runat="server" />
    <asp:Label ID="Label36" runat="server" />
    <asp:Label ID="Label37" runat="server" />
    <asp:Label ID="Label38" runat="server" />
    <asp:Label ID="Label39" runat="server" />
    <asp:Label ID="Label45" runat="server" />
    <asp:Label ID="Label60" runat="server" />
    <asp:Label ID="Label46" runat="server" />
    <asp:TextBox ID="txtDSFixed" runat="server" />
    <asp:TextBox ID="txtDSHourly" runat="server" />
    <asp:TextBox ID="txtDSManual" runat="server" />
    <asp:TextBox ID="txtDSRnte" runat="server" />
    <asp:TextBox ID="txtDIManual" runat="server" />
    <asp:TextBox ID="txtDITnte" runat="server" />
    <asp:TextBox ID="txtRecurring" runat="server" />
    <asp:TextBox ID="txtRecurringHourly" runat="server" />
    <asp:TextBox ID="txtDIPercent" runat="server" />
    <asp:TextBox ID="txtDIOverhead" runat="server" />
    <asp:TextBox ID="txtDIMarketing" runat="server" />
    <asp:TextBox ID="txtDIHnte" runat="server" />
    <asp:TextBox ID="txtDIHourly" runat="server" />
    <asp:TextBox ID="txtDIFixed" runat="server" />
    <asp:TextBox ID="txtDSRecurring" runat="server" />
    <asp:TextBox ID="txtDSPercent" runat="server" />
    <asp:TextBox ID="txtDSOverhead" runat="server" />
    <asp:TextBox ID="txtDSMarketing" runat="server" />
    <asp:TextBox ID="txtDSHnte" runat="server" />
    <asp:TextBox ID="txtDIJoin" runat="server" />
    <asp:TextBox ID="txtCostPlus" runat="server" />
    <asp:TextBox ID="txtDSRetainer" runat="server" />
    <asp:Image ID="cmdBrowseFixed" runat="server" />
    <asp:Image ID="cmdBrowseHourly" runat="server" />
    <asp:Image ID="cmdBrowseHnte" runat="server" />
    <asp:Image ID="cmdBrowseMarketing" runat="server" />
    <asp:Image ID="cmdBrowseOverhead" runat="server" />
    <asp:Image ID="cmdBrowsePercent" runat="server" />
    <asp:Image ID="cmdBrowseRecurring" runat="server" />
    <asp:Image ID="cmdBrowseTnte" runat="server" />
    <asp:Image ID="cmdBrowseManual" runat="server" />
    <asp:Image ID="cmdBrowseSFixed" runat="server" />
    <asp:Image ID="cmdBrowseSHourly" runat="server" />
    <asp:Image ID="cmdBrowseSHnte" runat="server" />
    <asp:Image ID="cmdBrowseSMarketing" runat="server" />
    <asp:Image ID="cmdBrowseSOverhead" runat="server" />
    <asp:Image ID="cmdBrowseSPercent" runat="server" />
    <asp:Image ID="cmdBrowseSRecurring" runat="server" />
    <asp:Image ID="cmdBrowseSRnte" runat="server" />
    <asp:Image ID="cmdBrowseSManual" runat="server" />
    <asp:Image ID="cmdBrowseRetainer" runat="server" />
    <asp:Image ID="cmdBrowseCostPlus" runat="server" />
    <asp:Image ID="cmdBrowseJoint" runat="server" />
    <asp:Image ID="cmdBrowseRecurrHourly" runat="server" />
    <asp:Panel ID="pnlOptions" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:DropDownList ID="ddDecNo" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="ddDecNoUnits" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="ddDecNoRate" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="ddCulture" runat="server"><asp:ListItem>en-US</asp:ListItem><asp:ListItem>en-GB</asp:ListItem><asp:ListItem>en-CA</asp:ListItem><asp:ListItem>en-AU</asp:ListItem><asp:ListItem>en-IN</asp:ListItem><asp:ListItem>en-NZ</asp:ListItem><asp:ListItem>en-ZA</asp:ListItem><asp:ListItem>fr-FR</asp:ListItem><asp:ListItem>fr-CA</asp:ListItem><asp:ListItem>de-DE</asp:ListItem><asp:ListItem>es-ES</asp:ListItem><asp:ListItem>es-MX</asp:ListItem><asp:ListItem>it-IT</asp:ListItem><asp:ListItem>nl-NL</asp:ListItem><asp:ListItem>pt-BR</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label44" runat="server" />
    <asp:DropDownList ID="ddDaysofWeek" runat="server">
      <asp:ListItem Value="SUNDAY">Sunday</asp:ListItem>
      <asp:ListItem Value="MONDAY">Monday</asp:ListItem>
      <asp:ListItem Value="TUESDAY">Tuesday</asp:ListItem>
      <asp:ListItem Value="WEDNESDAY">Wednesday</asp:ListItem>
      <asp:ListItem Value="THURSDAY">Thursday</asp:ListItem>
      <asp:ListItem Value="FRIDAY">Friday</asp:ListItem>
      <asp:ListItem Value="SATURDAY">Saturday</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="Label13" runat="server" />
    <asp:TextBox ID="txtYearFirstDay" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:TextBox ID="txtYearLastDay" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:Label ID="Label72" runat="server" />
    <asp:Label ID="Label73" runat="server" />
    <asp:Label ID="lblWorkingDays" runat="server" />
    <asp:CheckBoxList ID="chkDaysOfWeek" runat="server">
      <asp:ListItem>Sunday</asp:ListItem>
      <asp:ListItem>Monday</asp:ListItem>
      <asp:ListItem>Tuesday</asp:ListItem>
      <asp:ListItem>Wednesday</asp:ListItem>
      <asp:ListItem>Thursday</asp:ListItem>
      <asp:ListItem>Friday</asp:ListItem>
      <asp:ListItem>Saturday</asp:ListItem>
    </asp:CheckBoxList>
    <asp:Label ID="Label88" runat="server" />
    <asp:Label ID="lblMaxRecords" runat="server" />
    <asp:TextBox ID="itxtMaxRecords" runat="server" />
    <asp:Label ID="lblReportCenter" runat="server" />
    <asp:TextBox ID="txtReportCenterURL" runat="server" />
    <asp:Panel ID="pnlAccounting" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:CheckBox ID="chkDuplicateVB" runat="server" />
    <asp:Label ID="lblLstVB" runat="server" />
    <asp:TextBox ID="txtLstVB" runat="server" />
    <asp:TextBox ID="txtLastPurchaseOrderNo" runat="server" />
    <asp:CheckBox ID="chkDuplicatePO" runat="server" />
    <asp:Label ID="lblLastPurchaseOrderNo" runat="server" />
    <asp:Label ID="lbleg3" runat="server" />
    <asp:Label ID="lbleg2" runat="server" />
    <asp:Label ID="lblPaymentTermVendor" runat="server" />
    <asp:DropDownList ID="ddPaymentTermVendor" runat="server" />
    <asp:CheckBox ID="chkAllowReceiveUnapprovedPO" runat="server" />
    <asp:Panel ID="pnlMisc" runat="server" />
    <asp:Label ID="lblBillingInvoice" runat="server" />
    <asp:CheckBox ID="ichkAutoCompleteProject" runat="server" />
    <asp:Label ID="lblInvoiceNo" runat="server" />
    <asp:TextBox ID="itxtLastPrintInvoice" runat="server" />
    <asp:Label ID="Label20" runat="server" />
    <asp:TextBox ID="txtMinBillAmt" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:TextBox ID="txtAgingPeriod" runat="server" />
    <asp:Label ID="lblPaymentTermClient" runat="server" />
    <asp:DropDownList ID="ddPaymentTermClient" runat="server" />
    <asp:DropDownList ID="ddDefClass" runat="server" />
    <asp:TextBox ID="txtInactiveDefClass" runat="server" />
    <div id="divLocations" runat="server"></div>
    <asp:Label ID="lblShowFields" runat="server" />
    <asp:CheckBox ID="chkLogPath" runat="server" />
    <asp:Label ID="lblLogPath" runat="server" />
    <asp:TextBox ID="txtLogPath" runat="server" />
    <asp:Image ID="cmdBrowseLogPath" runat="server" />
    <asp:Label ID="lblLinkFilePath" runat="server" />
    <asp:TextBox ID="txtLinkFilePath" runat="server" />
    <asp:Image ID="cmdBrowseLinkFilePath" runat="server" />
    <asp:LinkButton ID="lnkSetLogFileLocation" runat="server" Text="SetLogFileLocation" />
    <asp:LinkButton ID="lnkSetLinkFileLocation" runat="server" Text="SetLinkFileLocation" />
    <asp:Label ID="Label74" runat="server" />
    <asp:Label ID="lblRetainerInvoiceNo" runat="server" />
    <asp:TextBox ID="txtRIPrefix" runat="server" />
    <asp:TextBox ID="txtRISuffix" runat="server" />
    <asp:TextBox ID="txtRetainerInvoiceNumber" runat="server" />
    <asp:Label ID="lblRInvoiceSuffix" runat="server" />
    <asp:Label ID="lblRInvoiceNo" runat="server" />
    <asp:Label ID="lblRInvoicePrefix" runat="server" />
    <asp:Label ID="lbleg1" runat="server" />
    <asp:Label ID="Label82" runat="server" />
    <asp:Label ID="Label76" runat="server" />
    <asp:TextBox ID="txtCurrencyExRatesURL" runat="server" />
    <asp:Label ID="Label66" runat="server" />
    <asp:DropDownList ID="ddCalculationMethod" runat="server"><asp:ListItem>137 Method</asp:ListItem><asp:ListItem>RF Creditor Reference</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label67" runat="server" />
    <asp:CheckBox ID="chkShowReferenceNoOnInvoices" runat="server" />
    <asp:CheckBox ID="chkRevWrtUpWrtDwnWenInvRev" runat="server" />
    <asp:CheckBox ID="chkAutoApplyRet" runat="server" />
    <asp:CheckBox ID="chkApplyDiscountToPreTaxAmount" runat="server" />
    <asp:CheckBox ID="chkTElnkInv" runat="server" />
    <asp:CheckBox ID="chkELlnkInv" runat="server" />
    <asp:CheckBox ID="chkSkipWUDForExtraTE" runat="server" />
    <asp:CheckBox ID="chkMrkProCompWenBilled" runat="server" />
    <asp:Label ID="Label64" runat="server" />
    <asp:Label ID="Label63" runat="server" />
    <asp:TextBox ID="txtInterestRate" runat="server" />
    <asp:TextBox ID="txtIntrestDays" runat="server" />
    <asp:RadioButton ID="rdbApplyBlank" runat="server" />
    <asp:RadioButton ID="rdbApplyNonBlankRates" runat="server" />
    <asp:ImageButton ID="cmdApplyRates" runat="server" AlternateText="Apply Interest Rate" />
    <asp:CheckBox ID="chkShowBillingThruOnInv" runat="server" />
    <asp:CheckBox ID="chkEmailRetainerReceipt" runat="server" />
    <asp:CheckBox ID="chkShowAccountSummary" runat="server" />
    <asp:CheckBox ID="chkShowGST" runat="server" />
    <asp:CheckBox ID="chkShowRetainerSummary" runat="server" />
    <asp:CheckBox ID="chkEmailInvoiceOnPaymentReceive" runat="server" />
    <asp:CheckBox ID="chkPreprintStatement" runat="server" />
    <asp:CheckBox ID="chkShowProjMemoOnInv" runat="server" />
    <asp:CheckBox ID="chkShowTEMemo" runat="server" />
    <asp:CheckBox ID="chkShowCountryInClientAddress" runat="server" />
    <asp:CheckBox ID="chkHNBEEI" runat="server" />
    <asp:CheckBox ID="chkShowMemoOnInvoice" runat="server" />
    <asp:CheckBox ID="chkHNBTEI" runat="server" />
    <asp:Label ID="Label89" runat="server" />
    <asp:Panel ID="pnlMore" runat="server" />
    <asp:CheckBox ID="chkDntDelInv" runat="server" />
    <asp:Label ID="lblShowFields1" runat="server" />
    <asp:Label ID="lblMainExpenseTaxCT" runat="server" />
    <asp:Label ID="lblMainServiceTaxCT" runat="server" />
    <asp:Label ID="lblMainServiceTax" runat="server" />
    <asp:TextBox ID="txtMainServiceTax" runat="server" />
    <asp:Label ID="lblMainExpenseTax" runat="server" />
    <asp:TextBox ID="txtMainExpenseTax" runat="server" />
    <asp:TextBox ID="txtMainServiceTaxCT" runat="server" />
    <asp:TextBox ID="txtMainExpenseTaxCT" runat="server" />
    <asp:Label ID="lblShowFields2" runat="server" />
    <asp:ImageButton ID="cmdApplyTaxes" runat="server" AlternateText="Apply Taxes" />
    <asp:Label ID="lblShowFields0" runat="server" />
    <asp:Label ID="Label42" runat="server" />
    <asp:CheckBox ID="chkTETax1" runat="server" />
    <asp:CheckBox ID="chkTETax2" runat="server" />
    <asp:CheckBox ID="chkTETax3" runat="server" />
    <asp:Label ID="Label41" runat="server" />
    <asp:CheckBox ID="chkELTax1" runat="server" />
    <asp:CheckBox ID="chkELTax2" runat="server" />
    <asp:CheckBox ID="chkELTax3" runat="server" />
    <asp:Label ID="lblShowFields3" runat="server" />
    <asp:Label ID="Label85" runat="server" />
    <asp:Label ID="Label17" runat="server" />
    <asp:TextBox ID="txtRate1" runat="server" />
    <asp:Label ID="Label18" runat="server" />
    <asp:TextBox ID="txtRate2" runat="server" />
    <asp:Label ID="Label19" runat="server" />
    <asp:TextBox ID="txtRate3" runat="server" />
    <asp:Label ID="Label84" runat="server" />
    <asp:Label ID="Label86" runat="server" />
    <asp:Label ID="Label87" runat="server" />
    <asp:CheckBox ID="chkMSTExcludeServTax" runat="server" />
    <asp:CheckBox ID="chkMETExcludeExpTax" runat="server" />
    <asp:Panel ID="pnlSecurity" runat="server" />
    <asp:Label ID="Label65" runat="server" />
    <asp:CheckBox ID="chkDCAACompliant" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkPwdClosingDate" runat="server" AutoPostBack="True" />
    <asp:LinkButton ID="lnkChangeDCAAPassword" runat="server" Text="ChangeDCAAPassword" />
    <asp:LinkButton ID="lnkSetClosingDatePassword" runat="server" Text="SetClosingDatePassword" />
    <asp:LinkButton ID="lnkRemoveDCAAPassword" runat="server" Text="RemoveDCAAPassword" />
    <asp:LinkButton ID="lnkRemoveClosingDatePassword" runat="server" Text="RemoveClosingDatePassword" />
    <asp:Label ID="lblAdditionalRules" runat="server" />
    <asp:CheckBox ID="chkDisplayErrorMsg" runat="server" />
    <asp:CheckBox ID="saveUpdateMsgAlerts" runat="server" />
    <asp:CheckBox ID="chkShowRates" runat="server" />
    <asp:CheckBox ID="chkPasswordRule" runat="server" />
    <asp:Panel ID="pnlDisclaimer" runat="server" />
    <asp:Label ID="Label79" runat="server" />
    <asp:CheckBox ID="chkGSDisclaimer" runat="server" />
    <asp:TextBox ID="txtGSDisclaimerMsg" runat="server" />
    <asp:Label ID="lblStronPassword" runat="server" />
    <asp:CheckBox ID="chkForceStrongPassword" runat="server" />
    <asp:TextBox ID="txtResetDays" runat="server" />
    <asp:Label ID="lbloptimize" runat="server" />
    <asp:LinkButton ID="LnkOptimizeTimeEntryTable" runat="server" Text="LnkOptimizeTimeEntryTable" />
    <asp:LinkButton ID="LnkOptimizeExpLogTable" runat="server" Text="LnkOptimizeExpLogTable" />
    <asp:LinkButton ID="LnkOptimizeOtherTables" runat="server" Text="LnkOptimizeOtherTables" />
    <asp:LinkButton ID="LnkOptimizeViews" runat="server" Text="LnkOptimizeViews" />
    <div id="divShowPatchUpdate" runat="server"></div>
    <asp:Label ID="lblShowPatchUpdateMsg" runat="server" />
    <asp:TextBox ID="txtShowPatchUpdate" runat="server" />
    <asp:Label ID="lblShowPatchUpdate1" runat="server" />
    <asp:Panel ID="pnlMail" runat="server" />
    <asp:Label ID="Label47" runat="server" />
    <asp:Label ID="lblOutgoingserver" runat="server" />
    <asp:TextBox ID="txtOutGoingMailServer" runat="server" />
    <asp:Label ID="Label48" runat="server" />
    <asp:TextBox ID="txtLoginID" runat="server" />
    <asp:Label ID="Label49" runat="server" />
    <asp:TextBox ID="txtPassword" runat="server" />
    <asp:Label ID="Label50" runat="server" />
    <asp:TextBox ID="txtOutGoingEmailAdd" runat="server" />
    <asp:Label ID="Label51" runat="server" />
    <asp:CheckBox ID="chkUseSMTPServerAuth" runat="server" />
    <asp:Label ID="Label52" runat="server" />
    <asp:DropDownList ID="ddAuthenticate" runat="server">
      <asp:ListItem>Anonymous</asp:ListItem>
      <asp:ListItem>Basic</asp:ListItem>
      <asp:ListItem>NTLM</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="Label53" runat="server" />
    <asp:DropDownList ID="ddDeliveryMethod" runat="server">
      <asp:ListItem>Network</asp:ListItem>
      <asp:ListItem>Specified Pickup Directory</asp:ListItem>
      <asp:ListItem>Pickup Directory From IIS</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="Label54" runat="server" />
    <asp:TextBox ID="txtUserName" runat="server" />
    <asp:Label ID="Label55" runat="server" />
    <asp:TextBox ID="txtUserPassword" runat="server" />
    <asp:Label ID="Label56" runat="server" />
    <asp:TextBox ID="txtPortNo" runat="server" />
    <asp:Label ID="Label57" runat="server" />
    <asp:TextBox ID="txtDirName" runat="server" />
    <asp:Image ID="Image1" runat="server" />
    <asp:CheckBox ID="chkUseSSL" runat="server" />
    <asp:Label ID="Label61" runat="server" />
    <asp:ImageButton ID="cmdTestSMTP" runat="server" AlternateText="Test SMTP" />
    <asp:Label ID="Label78" runat="server" />
    <div id="divUserInfo" runat="server"></div>
    <asp:Label ID="lblUserName" runat="server" />
    <asp:TextBox ID="txtYourName" runat="server" />
    <asp:Label ID="lblEmlFrom" runat="server" />
    <asp:TextBox ID="txtEmlFrom" runat="server" />
    <asp:Label ID="lblMailCC" runat="server" />
    <asp:TextBox ID="txtMailCC" runat="server" />
    <asp:Label ID="lblMailBCC" runat="server" />
    <asp:TextBox ID="txtMailBCC" runat="server" />
    <div id="divSettingTest" runat="server"></div>
    <asp:Label ID="Label83" runat="server" />
    <asp:Panel ID="pnlCalendar" runat="server" />
    <asp:Label ID="lblEWSHeading1" runat="server" />
    <asp:Label ID="lblEWSURL" runat="server" />
    <asp:TextBox ID="txtEWSURL" runat="server" />
    <asp:Label ID="lblEWSVersion" runat="server" />
    <asp:DropDownList ID="ddEWSVersion" runat="server"><asp:ListItem>Exchange2007_SP1</asp:ListItem><asp:ListItem>Exchange2010</asp:ListItem><asp:ListItem>Exchange2010_SP1</asp:ListItem><asp:ListItem>Exchange2010_SP2</asp:ListItem><asp:ListItem>Exchange2013</asp:ListItem><asp:ListItem>Exchange2013_SP1</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblDomainName" runat="server" />
    <asp:TextBox ID="txtDomainName" runat="server" />
    <asp:Label ID="lblEWSHeading2" runat="server" />
    <asp:Label ID="lblEWSEmailAccount" runat="server" />
    <asp:TextBox ID="txtEWSEmailAccount" runat="server" />
    <asp:Label ID="lblEWSUserName" runat="server" />
    <asp:TextBox ID="txtEWSUserName" runat="server" />
    <asp:Label ID="lblEWSPassword" runat="server" />
    <asp:TextBox ID="txtEWSPassword" runat="server" />
    <asp:Button ID="btnTestConnection" runat="server" Text="TestConnection" />
    <asp:Label ID="Label97" runat="server" />
    <asp:Panel ID="pnlChangeDCAASetting" runat="server" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:ImageButton ID="cmdDACCOk" runat="server" AlternateText="OK" />
    <asp:LinkButton ID="lnkDACCOk" runat="server" Text="DACCOk" />
    <asp:ImageButton ID="cmdDCAAClose" runat="server" AlternateText="Close" />
    <asp:LinkButton ID="lnkDCAAClose" runat="server" Text="DCAAClose" />
    <asp:Label ID="Label68" runat="server" />
    <asp:TextBox ID="txtDCAAPass" runat="server" />
    <asp:Panel ID="pnlChangePassword" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:LinkButton ID="lnkChangePassOk" runat="server" Text="ChangePassOk" />
    <asp:LinkButton ID="lnkChangePassClose" runat="server" Text="ChangePassClose" />
    <asp:TextBox ID="txtChangeCurrentPass" runat="server" />
    <asp:TextBox ID="txtConfirmPass" runat="server" />
    <asp:TextBox ID="txtNewPass" runat="server" />
    <asp:Label ID="Label69" runat="server" />
    <asp:Label ID="Label70" runat="server" />
    <asp:Label ID="Label71" runat="server" />
    <asp:TextBox ID="txtpnl" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
