<%@ Page Inherits="WebSuite.GlobalSettings" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Global Settings</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTop" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkAddInvoice" runat="server" Text="Add Invoice Template" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    </asp:Panel>
    <asp:Panel ID="pnlSideNavigation" runat="server">
    <asp:Panel ID="pnlTabActivity" runat="server">Projects and Activities</asp:Panel>
    <asp:Panel ID="pnlTabTimeExp" runat="server">Time and Expense</asp:Panel>
    <asp:Panel ID="pnlTabMisc" runat="server">Billing and Miscellaneous</asp:Panel>
    <asp:Panel ID="pnlTabTemplate" runat="server">Templates</asp:Panel>
    <asp:Panel ID="pnlTabAccounting" runat="server">Accounting</asp:Panel>
    <asp:Panel ID="pnlTabMore" runat="server">Taxes and More</asp:Panel>
    <asp:Panel ID="pnlFolders" runat="server" />
    <asp:Panel ID="pnlTabOptions" runat="server">Options</asp:Panel>
    <asp:Panel ID="pnlTabMailSettings" runat="server">Mail Settings</asp:Panel>
    <asp:Panel ID="pnlTabSecurity" runat="server">Security</asp:Panel>
    <asp:Panel ID="pnlCalendarSettings" runat="server">Calendar Settings</asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlTE" runat="server">
    <asp:Label ID="lblExpenseEntry0" runat="server" />
    <asp:Label ID="lblTimeEntry" runat="server" Text="Time Entry" /><br />
    <asp:CheckBox ID="chkTEAuto" runat="server" Text="Auto-approve time entries" />
    <asp:ImageButton ID="cmdApplyAutoApproveTE" runat="server" AlternateText="Apply Auto Approve Time to All Projects" /><br />
    <asp:CheckBox ID="ichkAllowNegTE" runat="server" Text="Allow negative time entries" /><br />
    <asp:CheckBox ID="ichkDoNotShowTotals" runat="server" Text="Do not show totals" /><br />
    <asp:CheckBox ID="chkEvalTEBillableHrs" runat="server" Text="Apply evaluation to billable hours only" /><br />
    <asp:CheckBox ID="ichkShowBHrs" runat="server" Text="Show billable hours" /><br />
    <asp:CheckBox ID="ichkShowAHrs" runat="server" Text="Show actual hours" /><br />
    <asp:CheckBox ID="chkAllowZeroHrTE" runat="server" Text="Allow zero-hour time entries" /><br />
    <asp:CheckBox ID="chkTnEentryEval" runat="server" Text="Skip evaluation of time and expense entries" />
    <asp:ImageButton ID="cmdTnEentryEval" runat="server" AlternateText="Apply Skip Evaluation to All Projects" /><br />
    <asp:CheckBox ID="chkCompareAmountSpentWithBudget" runat="server" Text="Compare amount spent with budget" /><br />
    <asp:CheckBox ID="chkShowMemoOnJournal" runat="server" Text="Show time entry memo on journals" /><br />
    <asp:CheckBox ID="chkStartStopBHrs" runat="server" Text="Start and stop times set billable hours only" /><br />
    <asp:Label ID="lblTEDateBefore" runat="server" Text="Allow time entries dated up to" />
    <asp:TextBox ID="itxtDateEntOlder" runat="server" />
    <asp:Label ID="lblTENumberDays1" runat="server" Text="days before today" /><br />
    <asp:Label ID="lblTEDateAfter" runat="server" Text="Allow time entries dated up to" />
    <asp:TextBox ID="itxtDateEntGreater" runat="server" />
    <asp:Label ID="lblTENumberDays2" runat="server" Text="days after today" /><br />
    <asp:Label ID="Label58" runat="server" />
    <asp:Label ID="Label59" runat="server" Text="Start/stop time increment (minutes)" />
    <asp:TextBox ID="txtSSTimeIncr" runat="server" /><br />
    <asp:Label ID="Label40" runat="server" Text="Minimum time increment" />
    <asp:TextBox ID="txtMinTIncVal" runat="server" />
    <asp:Label ID="Label43" runat="server" Text="(h:mm)" /><br />
    <asp:CheckBox ID="chkBHrsOnly" runat="server" Text="Evaluate billable time entries only" /><br />
    <asp:Label ID="lblExpenseEntry" runat="server" Text="Expense Entry" /><br />
    <asp:CheckBox ID="chkAppExpLog" runat="server" Text="Auto-approve expense entries" />
    <asp:ImageButton ID="cmdApplyAutoApproveEL" runat="server" AlternateText="Apply Auto Approve Expenses to All Projects" /><br />
    <asp:Label ID="lblELDateBefore" runat="server" Text="Allow expense entries dated up to" />
    <asp:TextBox ID="itxtDateEntOlderexp" runat="server" />
    <asp:Label ID="lblELNumberDays1" runat="server" Text="days before today" /><br />
    <asp:Label ID="lblELDateAfter" runat="server" Text="Allow expense entries dated up to" />
    <asp:TextBox ID="itxtDateEntGreaterexp" runat="server" />
    <asp:Label ID="lblELNumberDays2" runat="server" Text="days after today" /><br />
    <asp:CheckBox ID="chkSortRecentProjectInSTC" runat="server" Text="Sort recent projects first on the simple time card" /><br />
    <asp:CheckBox ID="chkAutoApproveTEEmp" runat="server" Text="Auto-approve employees' time" />
    <asp:ImageButton ID="cmdAutoApproveTEEmp" runat="server" AlternateText="Apply Auto Approve Time to All Employees" /><br />
    <asp:CheckBox ID="chkTEMemoRequired" runat="server" Text="Time entry memo required" />
    <asp:ImageButton ID="cmdTEMemoRequired" runat="server" AlternateText="Apply Time Memo Required to All Projects" /><br />
    <asp:CheckBox ID="chkPromptSubmitTEEntries" runat="server" Text="Prompt to submit time entries" /><br />
    <asp:CheckBox ID="chkShowXtra" runat="server" Text="Show extra time" /><br />
    <asp:CheckBox ID="chkAutoApproveELEmp" runat="server" Text="Auto-approve employees' expenses" />
    <asp:ImageButton ID="cmdAutoApproveELEmp" runat="server" AlternateText="Apply Auto Approve Expenses to All Employees" /><br />
    <asp:CheckBox ID="chkELMemoRequired" runat="server" Text="Expense memo required" />
    <asp:ImageButton ID="cmdELMemoRequired" runat="server" AlternateText="Apply Expense Memo Required to All Projects" /><br />
    <asp:CheckBox ID="chkELShowPurchaseTax" runat="server" Text="Show purchase tax on the expense log" /><br />
    <asp:CheckBox ID="chkShowELForeignAmt" runat="server" Text="Show foreign amount on the expense log" /><br />
    <asp:HiddenField ID="HiddenTETab" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlActivity" runat="server">
    <asp:Label ID="Label81" runat="server" />
    <asp:CheckBox ID="chkAutoIncrProjCode" runat="server" Text="Auto-increment project code" /><br />
    <asp:Label ID="lblInvoiceNo1" runat="server" Text="Last project code" />
    <asp:TextBox ID="txtAutoIncrProjCode" runat="server" />
    <asp:Label ID="lbleg4" runat="server" Text="(e.g. P{1000})" /><br />
    <asp:CheckBox ID="chkContAmtIncTax" runat="server" Text="Contract amount includes tax" /><br />
    <asp:CheckBox ID="chkAutoTrackProjectChanges" runat="server" Text="Track project changes" /><br />
    <asp:CheckBox ID="chkExpensePartOfContractAmt" runat="server" Text="Expenses are part of the contract amount" /><br />
    <asp:CheckBox ID="chkUseRatesInActivityCodes" runat="server" Text="Use rates in activity codes" />
    <asp:ImageButton ID="cmdUseRatesInActivityCodes" runat="server" AlternateText="Apply Activity Code Rates to All Projects" /><br />
    <asp:CheckBox ID="chkAllowZeroRatesSFS" runat="server" Text="Allow zero rates in service fee schedules" /><br />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label4" runat="server" Text="Employee standard hours per week" />
    <asp:TextBox ID="txtEmpStndHrsWeek" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Employee standard hours per day" />
    <asp:TextBox ID="txtEmpStndHrsDay" runat="server" /><br />
    <asp:Label ID="lblActivity" runat="server" Text="Activities for time off" /><br />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="Label5" runat="server" Text="Vacation time" />
    <asp:DropDownList ID="ddVacationTime" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" Text="Sick time" />
    <asp:DropDownList ID="ddSickTime" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Holiday time" />
    <asp:DropDownList ID="ddHolidayTime" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Comp time" />
    <asp:DropDownList ID="ddCompTime" runat="server" /><br />
    <asp:Label ID="Label80" runat="server" />
    <asp:CheckBox ID="chkIgnoreOT" runat="server" Text="Ignore overtime" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlTemplate" runat="server">
    <asp:Label ID="lblDefaultInvoice" runat="server" />
    <asp:Label ID="lblDefaultStatement" runat="server" />
    <asp:Label ID="Label22" runat="server" Text="Fixed statement" />
    <asp:TextBox ID="txtDSFixed" runat="server" />
    <asp:Image ID="cmdBrowseSFixed" runat="server" /><br />
    <asp:Label ID="Label23" runat="server" Text="Hourly statement" />
    <asp:TextBox ID="txtDSHourly" runat="server" />
    <asp:Image ID="cmdBrowseSHourly" runat="server" /><br />
    <asp:Label ID="Label24" runat="server" Text="Manual statement" />
    <asp:TextBox ID="txtDSManual" runat="server" />
    <asp:Image ID="cmdBrowseSManual" runat="server" /><br />
    <asp:Label ID="Label25" runat="server" Text="Retainer statement" />
    <asp:TextBox ID="txtDSRnte" runat="server" />
    <asp:Image ID="cmdBrowseSRnte" runat="server" /><br />
    <asp:Label ID="Label26" runat="server" Text="Manual invoice" />
    <asp:TextBox ID="txtDIManual" runat="server" />
    <asp:Image ID="cmdBrowseManual" runat="server" /><br />
    <asp:Label ID="Label27" runat="server" Text="Retainer invoice" />
    <asp:TextBox ID="txtDITnte" runat="server" />
    <asp:Image ID="cmdBrowseTnte" runat="server" /><br />
    <asp:Label ID="Label28" runat="server" Text="Recurring invoice" />
    <asp:TextBox ID="txtRecurring" runat="server" />
    <asp:Image ID="cmdBrowseRecurring" runat="server" /><br />
    <asp:Label ID="lblRecurHourly" runat="server" Text="Recurring + hourly invoice" />
    <asp:TextBox ID="txtRecurringHourly" runat="server" />
    <asp:Image ID="cmdBrowseRecurrHourly" runat="server" /><br />
    <asp:Label ID="Label29" runat="server" Text="Percentage invoice" />
    <asp:TextBox ID="txtDIPercent" runat="server" />
    <asp:Image ID="cmdBrowsePercent" runat="server" /><br />
    <asp:Label ID="Label30" runat="server" Text="Overhead invoice" />
    <asp:TextBox ID="txtDIOverhead" runat="server" />
    <asp:Image ID="cmdBrowseOverhead" runat="server" /><br />
    <asp:Label ID="Label31" runat="server" Text="Marketing invoice" />
    <asp:TextBox ID="txtDIMarketing" runat="server" />
    <asp:Image ID="cmdBrowseMarketing" runat="server" /><br />
    <asp:Label ID="Label32" runat="server" Text="Hourly not to exceed invoice" />
    <asp:TextBox ID="txtDIHnte" runat="server" />
    <asp:Image ID="cmdBrowseHnte" runat="server" /><br />
    <asp:Label ID="Label33" runat="server" Text="Hourly invoice" />
    <asp:TextBox ID="txtDIHourly" runat="server" />
    <asp:Image ID="cmdBrowseHourly" runat="server" /><br />
    <asp:Label ID="Label34" runat="server" Text="Fixed invoice" />
    <asp:TextBox ID="txtDIFixed" runat="server" />
    <asp:Image ID="cmdBrowseFixed" runat="server" /><br />
    <asp:Label ID="Label35" runat="server" Text="Recurring statement" />
    <asp:TextBox ID="txtDSRecurring" runat="server" />
    <asp:Image ID="cmdBrowseSRecurring" runat="server" /><br />
    <asp:Label ID="Label36" runat="server" Text="Percentage statement" />
    <asp:TextBox ID="txtDSPercent" runat="server" />
    <asp:Image ID="cmdBrowseSPercent" runat="server" /><br />
    <asp:Label ID="Label37" runat="server" Text="Overhead statement" />
    <asp:TextBox ID="txtDSOverhead" runat="server" />
    <asp:Image ID="cmdBrowseSOverhead" runat="server" /><br />
    <asp:Label ID="Label38" runat="server" Text="Marketing statement" />
    <asp:TextBox ID="txtDSMarketing" runat="server" />
    <asp:Image ID="cmdBrowseSMarketing" runat="server" /><br />
    <asp:Label ID="Label39" runat="server" Text="Hourly not to exceed statement" />
    <asp:TextBox ID="txtDSHnte" runat="server" />
    <asp:Image ID="cmdBrowseSHnte" runat="server" /><br />
    <asp:Label ID="Label45" runat="server" Text="Joint invoice" />
    <asp:TextBox ID="txtDIJoin" runat="server" />
    <asp:Image ID="cmdBrowseJoint" runat="server" /><br />
    <asp:Label ID="Label60" runat="server" Text="Cost plus invoice" />
    <asp:TextBox ID="txtCostPlus" runat="server" />
    <asp:Image ID="cmdBrowseCostPlus" runat="server" /><br />
    <asp:Label ID="Label46" runat="server" Text="Retainer payment invoice" />
    <asp:TextBox ID="txtDSRetainer" runat="server" />
    <asp:Image ID="cmdBrowseRetainer" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlOptions" runat="server">
    <asp:Label ID="Label9" runat="server" Text="Decimal places for amounts" />
    <asp:DropDownList ID="ddDecNo" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList><br />
    Decimal places for units
    <asp:DropDownList ID="ddDecNoUnits" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList><br />
    Decimal places for rates
    <asp:DropDownList ID="ddDecNoRate" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem></asp:DropDownList><br />
    Culture
    <asp:DropDownList ID="ddCulture" runat="server"><asp:ListItem>en-US</asp:ListItem><asp:ListItem>en-GB</asp:ListItem><asp:ListItem>en-CA</asp:ListItem><asp:ListItem>en-AU</asp:ListItem><asp:ListItem>en-IN</asp:ListItem><asp:ListItem>en-NZ</asp:ListItem><asp:ListItem>en-ZA</asp:ListItem><asp:ListItem>fr-FR</asp:ListItem><asp:ListItem>fr-CA</asp:ListItem><asp:ListItem>de-DE</asp:ListItem><asp:ListItem>es-ES</asp:ListItem><asp:ListItem>es-MX</asp:ListItem><asp:ListItem>it-IT</asp:ListItem><asp:ListItem>nl-NL</asp:ListItem><asp:ListItem>pt-BR</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label44" runat="server" Text="Week begins on" />
    <asp:DropDownList ID="ddDaysofWeek" runat="server">
      <asp:ListItem Value="SUNDAY">Sunday</asp:ListItem>
      <asp:ListItem Value="MONDAY">Monday</asp:ListItem>
      <asp:ListItem Value="TUESDAY">Tuesday</asp:ListItem>
      <asp:ListItem Value="WEDNESDAY">Wednesday</asp:ListItem>
      <asp:ListItem Value="THURSDAY">Thursday</asp:ListItem>
      <asp:ListItem Value="FRIDAY">Friday</asp:ListItem>
      <asp:ListItem Value="SATURDAY">Saturday</asp:ListItem>
    </asp:DropDownList><br />
    <asp:Label ID="Label13" runat="server" Text="Fiscal year begins" />
    <asp:TextBox ID="txtYearFirstDay" runat="server" /><br />
    <asp:Label ID="Label14" runat="server" Text="Fiscal year ends" />
    <asp:TextBox ID="txtYearLastDay" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:Label ID="Label72" runat="server" />
    <asp:Label ID="Label73" runat="server" />
    <asp:Label ID="lblWorkingDays" runat="server" Text="Working days" />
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
    <asp:Label ID="lblMaxRecords" runat="server" Text="Maximum records in a list" />
    <asp:TextBox ID="itxtMaxRecords" runat="server" /><br />
    <asp:Label ID="lblReportCenter" runat="server" Text="Report Center URL" />
    <asp:TextBox ID="txtReportCenterURL" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlAccounting" runat="server">
    <asp:Label ID="Label11" runat="server" />
    <asp:CheckBox ID="chkDuplicateVB" runat="server" Text="Allow duplicate vendor bill numbers" /><br />
    <asp:Label ID="lblLstVB" runat="server" Text="Last vendor bill number" />
    <asp:TextBox ID="txtLstVB" runat="server" />
    <asp:Label ID="lbleg2" runat="server" Text="(e.g. VB{1000})" /><br />
    <asp:Label ID="lblLastPurchaseOrderNo" runat="server" Text="Last purchase order number" />
    <asp:TextBox ID="txtLastPurchaseOrderNo" runat="server" />
    <asp:Label ID="lbleg3" runat="server" Text="(e.g. PO{1000})" /><br />
    <asp:CheckBox ID="chkDuplicatePO" runat="server" Text="Allow duplicate purchase order numbers" /><br />
    <asp:Label ID="lblPaymentTermVendor" runat="server" Text="Default vendor payment term" />
    <asp:DropDownList ID="ddPaymentTermVendor" runat="server" /><br />
    <asp:CheckBox ID="chkAllowReceiveUnapprovedPO" runat="server" Text="Allow receiving unapproved purchase orders" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlMisc" runat="server">
    <asp:Label ID="lblBillingInvoice" runat="server" Text="Billing and Invoices" /><br />
    <asp:CheckBox ID="ichkAutoCompleteProject" runat="server" Text="Auto-complete projects" /><br />
    <asp:Label ID="lblInvoiceNo" runat="server" Text="Last invoice number" />
    <asp:TextBox ID="itxtLastPrintInvoice" runat="server" /><br />
    <asp:Label ID="Label20" runat="server" Text="Minimum billing amount" />
    <asp:TextBox ID="txtMinBillAmt" runat="server" /><br />
    <asp:Label ID="Label21" runat="server" Text="Aging period (days)" />
    <asp:TextBox ID="txtAgingPeriod" runat="server" /><br />
    <asp:Label ID="lblPaymentTermClient" runat="server" Text="Default client payment term" />
    <asp:DropDownList ID="ddPaymentTermClient" runat="server" /><br />
    Default project class
    <asp:DropDownList ID="ddDefClass" runat="server" />
    <asp:TextBox ID="txtInactiveDefClass" runat="server" Visible="False" /><br />
    <div id="divLocations" runat="server">
    <asp:Label ID="lblShowFields" runat="server" Text="Locations" /><br />
    <asp:CheckBox ID="chkLogPath" runat="server" Text="Log events" /><br />
    <asp:Label ID="lblLogPath" runat="server" Text="Log file location" />
    <asp:TextBox ID="txtLogPath" runat="server" />
    <asp:Image ID="cmdBrowseLogPath" runat="server" /><br />
    <asp:Label ID="lblLinkFilePath" runat="server" Text="Linked files location" />
    <asp:TextBox ID="txtLinkFilePath" runat="server" />
    <asp:Image ID="cmdBrowseLinkFilePath" runat="server" /><br />
    <asp:LinkButton ID="lnkSetLogFileLocation" runat="server" Text="Set Log File Location" />
    <asp:LinkButton ID="lnkSetLinkFileLocation" runat="server" Text="Set Linked File Location" />
    </div>
    <asp:Label ID="Label74" runat="server" />
    <asp:Label ID="lblRetainerInvoiceNo" runat="server" Text="Retainer invoice number" /><br />
    <asp:Label ID="lblRInvoicePrefix" runat="server" Text="Prefix" />
    <asp:TextBox ID="txtRIPrefix" runat="server" /><br />
    <asp:Label ID="lblRInvoiceSuffix" runat="server" Text="Suffix" />
    <asp:TextBox ID="txtRISuffix" runat="server" /><br />
    <asp:Label ID="lblRInvoiceNo" runat="server" Text="Last number" />
    <asp:TextBox ID="txtRetainerInvoiceNumber" runat="server" />
    <asp:Label ID="lbleg1" runat="server" Text="(e.g. RI1000A)" /><br />
    <asp:Label ID="Label82" runat="server" />
    <asp:Label ID="Label76" runat="server" Text="Currency exchange rates URL" />
    <asp:TextBox ID="txtCurrencyExRatesURL" runat="server" /><br />
    <asp:Label ID="Label66" runat="server" Text="Electronic invoice reference number method" />
    <asp:DropDownList ID="ddCalculationMethod" runat="server"><asp:ListItem>137 Method</asp:ListItem><asp:ListItem>RF Creditor Reference</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label67" runat="server" />
    <asp:CheckBox ID="chkShowReferenceNoOnInvoices" runat="server" Text="Show the reference number on invoices" /><br />
    <asp:CheckBox ID="chkRevWrtUpWrtDwnWenInvRev" runat="server" Text="Reverse write-ups and write-downs when an invoice is reversed" /><br />
    <asp:CheckBox ID="chkAutoApplyRet" runat="server" Text="Auto-apply retainers" /><br />
    <asp:CheckBox ID="chkApplyDiscountToPreTaxAmount" runat="server" Text="Apply discount to the pre-tax amount" /><br />
    <asp:CheckBox ID="chkTElnkInv" runat="server" Text="Link time entry attachments to invoices" /><br />
    <asp:CheckBox ID="chkELlnkInv" runat="server" Text="Link expense attachments to invoices" /><br />
    <asp:CheckBox ID="chkSkipWUDForExtraTE" runat="server" Text="Skip write-up/down for extra time" /><br />
    <asp:CheckBox ID="chkMrkProCompWenBilled" runat="server" Text="Mark project completed when billed" /><br />
    <asp:Label ID="Label64" runat="server" Text="Interest rate (%)" />
    <asp:TextBox ID="txtInterestRate" runat="server" /><br />
    <asp:Label ID="Label63" runat="server" Text="Interest grace days" />
    <asp:TextBox ID="txtIntrestDays" runat="server" /><br />
    <asp:RadioButton ID="rdbApplyBlank" runat="server" Text="Apply to projects with no interest rate" /><br />
    <asp:RadioButton ID="rdbApplyNonBlankRates" runat="server" Text="Apply to projects with grace days" /><br />
    <asp:ImageButton ID="cmdApplyRates" runat="server" AlternateText="Apply Interest Rate" /><br />
    <asp:CheckBox ID="chkShowBillingThruOnInv" runat="server" Text="Show billing-through date on invoices" /><br />
    <asp:CheckBox ID="chkEmailRetainerReceipt" runat="server" Text="Email a receipt when a retainer is received" /><br />
    <asp:CheckBox ID="chkShowAccountSummary" runat="server" Text="Show account summary on invoices" /><br />
    <asp:CheckBox ID="chkShowGST" runat="server" Text="Show GST on invoices" /><br />
    <asp:CheckBox ID="chkShowRetainerSummary" runat="server" Text="Show retainer summary on invoices" /><br />
    <asp:CheckBox ID="chkEmailInvoiceOnPaymentReceive" runat="server" Text="Email the invoice when a payment is received" /><br />
    <asp:CheckBox ID="chkPreprintStatement" runat="server" Text="Preprinted statements" /><br />
    <asp:CheckBox ID="chkShowProjMemoOnInv" runat="server" Text="Show project memo on invoices" /><br />
    <asp:CheckBox ID="chkShowTEMemo" runat="server" Text="Show time entry memos on projects' invoices" /><br />
    <asp:CheckBox ID="chkShowCountryInClientAddress" runat="server" Text="Show country in client address" /><br />
    <asp:CheckBox ID="chkHNBEEI" runat="server" Text="Hide no-charge expense entries on invoices" /><br />
    <asp:CheckBox ID="chkShowMemoOnInvoice" runat="server" Text="Show time entry memo on invoices" /><br />
    <asp:CheckBox ID="chkHNBTEI" runat="server" Text="Hide no-charge time entries on invoices" /><br />
    <asp:Label ID="Label89" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlMore" runat="server">
    <asp:CheckBox ID="chkDntDelInv" runat="server" Text="Do not delete invoices" /><br />
    <asp:Label ID="lblShowFields1" runat="server" Text="Main taxes" /><br />
    <asp:Label ID="lblMainServiceTax" runat="server" Text="Main service tax (%)" />
    <asp:TextBox ID="txtMainServiceTax" runat="server" /><br />
    <asp:Label ID="lblMainExpenseTax" runat="server" Text="Main expense tax (%)" />
    <asp:TextBox ID="txtMainExpenseTax" runat="server" /><br />
    <asp:Label ID="lblMainServiceTaxCT" runat="server" Text="Main service tax ceiling" />
    <asp:TextBox ID="txtMainServiceTaxCT" runat="server" /><br />
    <asp:Label ID="lblMainExpenseTaxCT" runat="server" Text="Main expense tax ceiling" />
    <asp:TextBox ID="txtMainExpenseTaxCT" runat="server" /><br />
    <asp:Label ID="lblShowFields2" runat="server" />
    <asp:ImageButton ID="cmdApplyTaxes" runat="server" AlternateText="Apply Taxes" /><br />
    <asp:Label ID="lblShowFields0" runat="server" Text="Hide tax fields" /><br />
    <asp:Label ID="Label42" runat="server" Text="Time entry:" />
    <asp:CheckBox ID="chkTETax1" runat="server" Text="Tax 1" />
    <asp:CheckBox ID="chkTETax2" runat="server" Text="Tax 2" />
    <asp:CheckBox ID="chkTETax3" runat="server" Text="Tax 3" /><br />
    <asp:Label ID="Label41" runat="server" Text="Expense entry:" />
    <asp:CheckBox ID="chkELTax1" runat="server" Text="Tax 1" />
    <asp:CheckBox ID="chkELTax2" runat="server" Text="Tax 2" />
    <asp:CheckBox ID="chkELTax3" runat="server" Text="Tax 3" /><br />
    <asp:Label ID="lblShowFields3" runat="server" Text="Tax rates" /><br />
    <asp:Label ID="Label85" runat="server" />
    <asp:Label ID="Label17" runat="server" Text="Tax 1 rate (%)" />
    <asp:TextBox ID="txtRate1" runat="server" /><br />
    <asp:Label ID="Label18" runat="server" Text="Tax 2 rate (%)" />
    <asp:TextBox ID="txtRate2" runat="server" /><br />
    <asp:Label ID="Label19" runat="server" Text="Tax 3 rate (%)" />
    <asp:TextBox ID="txtRate3" runat="server" /><br />
    <asp:Label ID="Label84" runat="server" />
    <asp:Label ID="Label86" runat="server" />
    <asp:Label ID="Label87" runat="server" />
    <asp:CheckBox ID="chkMSTExcludeServTax" runat="server" Text="Main service tax excludes service tax" /><br />
    <asp:CheckBox ID="chkMETExcludeExpTax" runat="server" Text="Main expense tax excludes expense tax" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlSecurity" runat="server">
    <asp:Label ID="Label65" runat="server" Text="Security" /><br />
    <asp:CheckBox ID="chkDCAACompliant" runat="server" AutoPostBack="True" Text="DCAA compliant" /><br />
    <asp:CheckBox ID="chkPwdClosingDate" runat="server" AutoPostBack="True" Text="Password-protect the closing date" /><br />
    <asp:LinkButton ID="lnkChangeDCAAPassword" runat="server" Text="Set DCAA Password" />
    <asp:LinkButton ID="lnkSetClosingDatePassword" runat="server" Text="Set Closing Date Password" />
    <asp:LinkButton ID="lnkRemoveDCAAPassword" runat="server" Text="Remove DCAA Password" />
    <asp:LinkButton ID="lnkRemoveClosingDatePassword" runat="server" Text="Remove Closing Date Password" /><br />
    <asp:Label ID="lblAdditionalRules" runat="server" Text="Additional rules" /><br />
    <asp:CheckBox ID="chkDisplayErrorMsg" runat="server" Text="Display error messages" /><br />
    <asp:CheckBox ID="saveUpdateMsgAlerts" runat="server" Text="Turn off save and update messages" /><br />
    <asp:CheckBox ID="chkShowRates" runat="server" Text="Show rates" /><br />
    <asp:CheckBox ID="chkPasswordRule" runat="server" Text="Passwords are case sensitive" /><br />
    <asp:Panel ID="pnlDisclaimer" runat="server">
    <asp:Label ID="Label79" runat="server" Text="Disclaimer" /><br />
    <asp:CheckBox ID="chkGSDisclaimer" runat="server" Text="Show the disclaimer at login" /><br />
    Disclaimer message
    <asp:TextBox ID="txtGSDisclaimerMsg" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblStronPassword" runat="server" Text="Strong passwords" /><br />
    <asp:CheckBox ID="chkForceStrongPassword" runat="server" Text="Force strong passwords" /><br />
    Days before a password must be reset
    <asp:TextBox ID="txtResetDays" runat="server" /><br />
    <asp:Label ID="lbloptimize" runat="server" Text="Optimize the database" /><br />
    <asp:LinkButton ID="LnkOptimizeTimeEntryTable" runat="server" Text="Optimize Time Entry Table" />
    <asp:LinkButton ID="LnkOptimizeExpLogTable" runat="server" Text="Optimize Expense Log Table" />
    <asp:LinkButton ID="LnkOptimizeOtherTables" runat="server" Text="Optimize Other Tables" />
    <asp:LinkButton ID="LnkOptimizeViews" runat="server" Text="Optimize Views" /><br />
    <div id="divShowPatchUpdate" runat="server">
    <asp:Label ID="lblShowPatchUpdateMsg" runat="server" Text="Patch update message" />
    <asp:TextBox ID="txtShowPatchUpdate" runat="server" />
    <asp:Label ID="lblShowPatchUpdate1" runat="server" />
    </div>
    </asp:Panel>
    <asp:Panel ID="pnlMail" runat="server">
    <asp:Label ID="Label47" runat="server" Text="SMTP Settings" /><br />
    <asp:Label ID="lblOutgoingserver" runat="server" Text="Outgoing mail server" />
    <asp:TextBox ID="txtOutGoingMailServer" runat="server" /><br />
    <asp:Label ID="Label48" runat="server" Text="Login ID" />
    <asp:TextBox ID="txtLoginID" runat="server" /><br />
    <asp:Label ID="Label49" runat="server" Text="Password" />
    <asp:TextBox ID="txtPassword" runat="server" /><br />
    <asp:Label ID="Label50" runat="server" Text="Outgoing email address" />
    <asp:TextBox ID="txtOutGoingEmailAdd" runat="server" /><br />
    <asp:Label ID="Label51" runat="server" />
    <asp:CheckBox ID="chkUseSMTPServerAuth" runat="server" Text="Use SMTP server authentication" /><br />
    <asp:Label ID="Label52" runat="server" Text="Authentication" />
    <asp:DropDownList ID="ddAuthenticate" runat="server">
      <asp:ListItem>Anonymous</asp:ListItem>
      <asp:ListItem>Basic</asp:ListItem>
      <asp:ListItem>NTLM</asp:ListItem>
    </asp:DropDownList><br />
    <asp:Label ID="Label53" runat="server" Text="Delivery method" />
    <asp:DropDownList ID="ddDeliveryMethod" runat="server">
      <asp:ListItem>Network</asp:ListItem>
      <asp:ListItem>Specified Pickup Directory</asp:ListItem>
      <asp:ListItem>Pickup Directory From IIS</asp:ListItem>
    </asp:DropDownList><br />
    <asp:Label ID="Label54" runat="server" Text="User name" />
    <asp:TextBox ID="txtUserName" runat="server" /><br />
    <asp:Label ID="Label55" runat="server" Text="User password" />
    <asp:TextBox ID="txtUserPassword" runat="server" /><br />
    <asp:Label ID="Label56" runat="server" Text="Port number" />
    <asp:TextBox ID="txtPortNo" runat="server" /><br />
    <asp:Label ID="Label57" runat="server" Text="Pickup directory" />
    <asp:TextBox ID="txtDirName" runat="server" />
    <asp:Image ID="Image1" runat="server" /><br />
    <asp:CheckBox ID="chkUseSSL" runat="server" Text="Use SSL" /><br />
    <asp:Label ID="Label61" runat="server" />
    <asp:ImageButton ID="cmdTestSMTP" runat="server" AlternateText="Test SMTP" /><br />
    <asp:Label ID="Label78" runat="server" Text="User information" /><br />
    <div id="divUserInfo" runat="server">
    <asp:Label ID="lblUserName" runat="server" Text="Your name" />
    <asp:TextBox ID="txtYourName" runat="server" /><br />
    <asp:Label ID="lblEmlFrom" runat="server" Text="Email from" />
    <asp:TextBox ID="txtEmlFrom" runat="server" /><br />
    <asp:Label ID="lblMailCC" runat="server" Text="CC" />
    <asp:TextBox ID="txtMailCC" runat="server" /><br />
    <asp:Label ID="lblMailBCC" runat="server" Text="BCC" />
    <asp:TextBox ID="txtMailBCC" runat="server" /><br />
    </div>
    <div id="divSettingTest" runat="server"></div>
    <asp:Label ID="Label83" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlCalendar" runat="server">
    <asp:Label ID="lblEWSHeading1" runat="server" Text="Exchange Web Services" /><br />
    <asp:Label ID="lblEWSURL" runat="server" Text="Exchange Web Services URL" />
    <asp:TextBox ID="txtEWSURL" runat="server" /><br />
    <asp:Label ID="lblEWSVersion" runat="server" Text="Exchange version" />
    <asp:DropDownList ID="ddEWSVersion" runat="server"><asp:ListItem>Exchange2007_SP1</asp:ListItem><asp:ListItem>Exchange2010</asp:ListItem><asp:ListItem>Exchange2010_SP1</asp:ListItem><asp:ListItem>Exchange2010_SP2</asp:ListItem><asp:ListItem>Exchange2013</asp:ListItem><asp:ListItem>Exchange2013_SP1</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblDomainName" runat="server" Text="Domain name" />
    <asp:TextBox ID="txtDomainName" runat="server" /><br />
    <asp:Label ID="lblEWSHeading2" runat="server" Text="Calendar account" /><br />
    <asp:Label ID="lblEWSEmailAccount" runat="server" Text="Email account" />
    <asp:TextBox ID="txtEWSEmailAccount" runat="server" /><br />
    <asp:Label ID="lblEWSUserName" runat="server" Text="User name" />
    <asp:TextBox ID="txtEWSUserName" runat="server" /><br />
    <asp:Label ID="lblEWSPassword" runat="server" Text="Password" />
    <asp:TextBox ID="txtEWSPassword" runat="server" /><br />
    <asp:Button ID="btnTestConnection" runat="server" Text="Test Connection" />
    <asp:Label ID="Label97" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlChangeDCAASetting" runat="server" Visible="False">
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Label ID="Label68" runat="server" Text="Password" />
    <asp:TextBox ID="txtDCAAPass" runat="server" /><br />
    <asp:ImageButton ID="cmdDACCOk" runat="server" AlternateText="OK" />
    <asp:LinkButton ID="lnkDACCOk" runat="server" Text="OK" />
    <asp:ImageButton ID="cmdDCAAClose" runat="server" AlternateText="Close" />
    <asp:LinkButton ID="lnkDCAAClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="pnlChangePassword" runat="server" Visible="False">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="Label69" runat="server" Text="Current password" />
    <asp:TextBox ID="txtChangeCurrentPass" runat="server" /><br />
    <asp:Label ID="Label70" runat="server" Text="New password" />
    <asp:TextBox ID="txtNewPass" runat="server" /><br />
    <asp:Label ID="Label71" runat="server" Text="Confirm new password" />
    <asp:TextBox ID="txtConfirmPass" runat="server" /><br />
    <asp:LinkButton ID="lnkChangePassOk" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkChangePassClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:TextBox ID="txtpnl" runat="server" style="display:none" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
