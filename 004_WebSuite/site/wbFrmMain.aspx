<%@ Page Inherits="WebSuite.wbFrmMain" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:HiddenField ID="hdnConnectionString" runat="server" />
    <asp:HiddenField ID="hdnQBSyncURL" runat="server" />
    <asp:HiddenField ID="hdndirectConnectQBdataCompleted" runat="server" />
    <asp:HiddenField ID="hdnQBSyncSessionID" runat="server" />
    <asp:HiddenField ID="hdnFinalQBUrlParams" runat="server" />
    <asp:HiddenField ID="hdnPageTitle" runat="server" />
    <div id="logo" runat="server"></div>
    <img id="imgLogo" runat="server" src="" alt="" />
    <asp:Panel ID="pnlHdrTop" runat="server" />
    <div id="blueDotMenu" runat="server"></div>
    <asp:Label ID="lblUser" runat="server" />
    <asp:LinkButton ID="lnkLogOut" runat="server" Text="Log Out" />
    <a id="btnhome" runat="server" href="javascript:pageLoad('Home.aspx','ts_home','Home','btnhome')">Home</a>
    <a id="tab_newDashboard" runat="server" href="javascript:pageLoadfromTabs('Dashboard.aspx','ts_home','Dashboard','tab_newDashboard')">Dashboard</a>
    <a id="tab_message" runat="server" href="javascript:pageLoadfromTabs('Message/MessageList.aspx','ts_home','Message','tab_message')">Message</a>
    <a id="tab_find" runat="server" href="javascript:pageLoadfromTabs('Wbfrm_Find.aspx','ts_home','Find','tab_find')">Find</a>
    <a id="tab_help" runat="server" href="#">Help</a>
    <a id="tab_QBOnline" runat="server" href="#">QuickBooks Online</a>
    <a id="btntime" runat="server" href="javascript:pageLoad('TimeExpense/SimpleTE.aspx','ts_time','Simple Time Card','btntime')">Simple Time Card</a>
    <a id="tab_simpletc" runat="server" href="#">Simple Time Card</a>
    <a id="tab_sheetview" runat="server" href="#">Sheet View</a>
    <a id="tab_timer" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/WbfrmTimer.aspx','ts_time','Timer','tab_timer')">Timer</a>
    <a id="tab_reviewer" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/Reviewer.aspx','ts_time','Reviewer','tab_reviewer')">Reviewer</a>
    <a id="tab_ptorequest" runat="server" href="javascript:pageLoadfromTabs('PTO/PTORequest.aspx','ts_time','PTO Request','tab_ptorequest')">PTO Request</a>
    <a id="tab_ptoreview" runat="server" href="javascript:pageLoadfromTabs('PTO/PTOReview.aspx','ts_time','PTO Review','tab_ptoreview')">PTO Review</a>
    <a id="tab_calendarview" runat="server" href="javascript:pageLoadfromTabs('CalendarMainView.aspx','ts_time','Calendar','tab_calendarview')">Calendar</a>
    <a id="btnexpense" runat="server" href="javascript:pageLoad('TimeExpense/EL1.aspx','ts_time','Expense Log','btnexpense')">Expense Log</a>
    <a id="tab_simpleel" runat="server" href="#">Simple Expense Log</a>
    <a id="tab_expenselog" runat="server" href="#">Expense Log</a>
    <a id="tab_reviewer2" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/Reviewer.aspx','ts_time','Reviewer','tab_reviewer2')">Reviewer</a>
    <a id="btnlist" runat="server" href="#">Lists</a>
    <a id="tab_employee" runat="server" href="#">Employee</a>
    <a id="tab_vendor" runat="server" href="#">Vendor</a>
    <a id="tab_client" runat="server" href="#">Client</a>
    <a id="tab_clientcontact" runat="server" href="#">Client Contact</a>
    <a id="tab_project" runat="server" href="#">Project</a>
    <a id="tab_projectcenter" runat="server" href="#">Project Center</a>
    <a id="tab_activity" runat="server" href="#">Activity</a>
    <a id="tab_expense" runat="server" href="#">Expense</a>
    <a id="tab_term" runat="server" href="javascript:pageLoadfromTabs('Terms.aspx','ts_list','Terms','tab_term')">Terms</a>
    <a id="tab_linkedDocuments" runat="server" href="javascript:pageLoadfromTabs('FileAttach/LinkedDocuments.aspx','ts_list','Linked Documents','tab_linkedDocuments')">Linked Documents</a>
    <a id="tab_Workflow" runat="server" href="javascript:pageLoadfromTabs('Workflow/frmWorkflow.aspx','ts_list','Workflow','tab_Workflow')">Workflow</a>
    <a id="tab_todo" runat="server" href="javascript:pageLoadfromTabs('ToDo/frmTasks.aspx','ts_list','To-Do Tasks','tab_todo')">To-Do Tasks</a>
    <a id="btnbilling" runat="server" href="javascript:pageLoad('Billing/BR.aspx','ts_billing','Billing Review','btnbilling')">Billing Review</a>
    <a id="tab_billingreview" runat="server" href="javascript:pageLoadfromTabs('Billing/BR.aspx','ts_billing','Billing Review','tab_billingreview')">Billing Review</a>
    <a id="tab_invoicereview" runat="server" href="javascript:pageLoadfromTabs('Billing/InvReview.aspx','ts_billing','Invoice Review','tab_invoicereview')">Invoice Review</a>
    <a id="tab_payment" runat="server" href="javascript:pageLoadfromTabs('Payments/Payment.aspx','ts_billing','Payments','tab_payment')">Payments</a>
    <a id="tab_manualinvoice" runat="server" href="javascript:pageLoadfromTabs('Billing/ManualInvoice.aspx','ts_billing','Manual Invoice','tab_manualinvoice')">Manual Invoice</a>
    <a id="tab_billingschedule" runat="server" href="javascript:pageLoadfromTabs('Billing/BillingSchedule.aspx','ts_billing','Billing Schedule','tab_billingschedule')">Billing Schedule</a>
    <a id="tab_memorizedinvoices" runat="server" href="javascript:pageLoadfromTabs('Billing/MemorizedInvoicesList.aspx','ts_billing','Memorized Invoices','tab_memorizedinvoices')">Memorized Invoices</a>
    <a id="tab_Statements" runat="server" href="javascript:pageLoadfromTabs('Default.aspx?LoadApp=Statements','ts_billing','Statements','tab_Statements')">Statements</a>
    <a id="tab_retainerhistory" runat="server" href="javascript:pageLoadfromTabs('Billing/RetainerHistory.aspx','ts_billing','Retainer History','tab_retainerhistory')">Retainer History</a>
    <a id="tab_creditmemo" runat="server" href="javascript:pageLoadfromTabs('Payments/CreditMemo.aspx','ts_billing','Credit Memo','tab_creditmemo')">Credit Memo</a>
    <a id="tab_collection" runat="server" href="javascript:pageLoadfromTabs('Collection/Collection.htm','ts_billing','Collection','tab_collection')">Collection</a>
    <a id="btnmanagement" runat="server" href="#">Management</a>
    <a id="tab_budget" runat="server" href="#">Budget</a>
    <a id="tab_estimate" runat="server" href="#">Estimate</a>
    <a id="tab_sfs" runat="server" href="javascript:pageLoadfromTabs('FeeSchedule/ServiceFeeSchedule.aspx','ts_management','Service Fee Schedule','tab_sfs')">Service Fee Schedule</a>
    <a id="tab_efs" runat="server" href="javascript:pageLoadfromTabs('FeeSchedule/ExpenseFeeSchedule.aspx','ts_management','Expense Fee Schedule','tab_efs')">Expense Fee Schedule</a>
    <a id="tab_assign" runat="server" href="javascript:pageLoadfromTabs('Project/Assign.aspx','ts_management','Assign','tab_assign')">Assign</a>
    <a id="tab_projectcontrol" runat="server" href="#">Project Control</a>
    <a id="tab_employeecontrol" runat="server" href="#">Employee Control</a>
    <a id="tab_allocate" runat="server" href="javascript:pageLoadfromTabs('Project/AllocateHrsUnits.aspx','ts_management','Allocate Hours and Units','tab_allocate')">Allocate Hours and Units</a>
    <a id="tab_projectjournal" runat="server" href="#">Project Notes</a>
    <a id="tab_currencymanager" runat="server" href="javascript:pageLoadfromTabs('CurrencyMultiplier.aspx','ts_management','Currency Manager','tab_currencymanager')">Currency Manager</a>
    <a id="btnaccounting" runat="server" href="javascript:pageLoad('PurchaseOrder/PurchaseOrder.aspx','ts_accounting','Purchase Orders','btnaccounting')">Purchase Orders</a>
    <a id="tab_chartofaccount" runat="server" href="javascript:pageLoadfromTabs('ChartofAccounts/ChartofAccounts.aspx','ts_accounting','Chart of Accounts','tab_chartofaccount')">Chart of Accounts</a>
    <a id="tab_Class" runat="server" href="javascript:pageLoadfromTabs('Company/ClassList.aspx','ts_accounting','Class','tab_Class')">Class</a>
    <a id="tab_purchaseorder" runat="server" href="#">Purchase Order</a>
    <a id="tab_receiveitem" runat="server" href="#">Receive Items</a>
    <a id="tab_receiveitemandcreatebill" runat="server" href="#">Receive Items and Create Bill</a>
    <a id="tab_vendorbill" runat="server" href="#">Vendor Bills</a>
    <a id="btnreport" runat="server" href="javascript:pageLoad('Default.aspx?LoadApp=ReportCenter','ts_report','Report Center','btnreport')">Report Center</a>
    <a id="tab_rptaging" runat="server" href="javascript:pageLoadfromTabs('Default.aspx?LoadApp=ReportCenter','ts_report','Report Center','tab_rptaging')">Report Center</a>
    <a id="btnsetting" runat="server" href="javascript:pageLoad('ApplicationSettings/UserPreference.aspx','ts_setting','Preferences','btnsetting')">Preferences</a>
    <a id="tab_userpreference" runat="server" href="javascript:pageLoadfromTabs('ApplicationSettings/UserPreference.aspx','ts_setting','Preferences','tab_userpreference')">Preferences</a>
    <a id="tab_globalsetting" runat="server" href="javascript:pageLoadfromTabs('ApplicationSettings/GlobalSettings.aspx','ts_setting','Global Settings','tab_globalsetting')">Global Settings</a>
    <a id="tab_company" runat="server" href="#">Company</a>
    <a id="tab_security" runat="server" href="javascript:pageLoadfromTabs('Security/FrmSecurity.aspx','ts_setting','Security','tab_security')">Security</a>
    <a id="tab_managewebuser" runat="server" href="javascript:pageLoadfromTabs('UserManagement.aspx','ts_setting','Manage Web Users','tab_managewebuser')">Manage Web Users</a>
    <a id="tab_customlabel" runat="server" href="javascript:pageLoadfromTabs('CustomLabel/CustomLabel.aspx','ts_setting','Custom Labels','tab_customlabel')">Custom Labels</a>
    <a id="tab_logviewer" runat="server" href="javascript:pageLoadfromTabs('Logviewer.aspx','ts_setting','Log Viewer','tab_logviewer')">Log Viewer</a>
    <a id="tab_password" runat="server" href="javascript:pageLoadfromTabs('ApplicationSettings/changePwd.aspx','ts_setting','Change Password','tab_password')">Change Password</a>
    <a id="tab_changeidfeature" runat="server" href="javascript:pageLoadfromTabs('ChangeID.aspx','ts_setting','Change ID','tab_changeidfeature')">Change ID</a>
    <a id="tab_reassignemployee" runat="server" href="javascript:pageLoadfromTabs('Project/Re-AssignEmployee.aspx','ts_setting','Re-Assign Employee','tab_reassignemployee')">Re-Assign Employee</a>
    <a id="tab_autocomplete" runat="server" href="javascript:pageLoadfromTabs('AutoComplete.aspx','ts_setting','Auto Complete','tab_autocomplete')">Auto Complete</a>
    <asp:LinkButton ID="lnkMessages" runat="server" Text="Messages" />
    <div id="info" runat="server"></div>
    <asp:Label ID="lblMainMessage" runat="server" />
    <asp:Panel ID="pnliFrame" runat="server">
      <iframe id="f1" name="f1" runat="server" src="about:blank" frameborder="0" style="width:100%;height:100%;border:0"></iframe>
    </asp:Panel>
    <asp:Panel ID="pnlEvalAlert" runat="server">
    <asp:Label ID="lblEvalMsg" runat="server" />
    <asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to Buy?" />
    <asp:LinkButton ID="lnkLicense" runat="server" Text="Enter Licence" />
    </asp:Panel>
    <asp:HiddenField ID="Hidden1" runat="server" />
    <div id="divOverlay" style="display:none;position:fixed;left:0;top:0;width:100%;height:100%;background:rgba(0,0,0,0.4);z-index:900">
      <iframe id="ifrmOverlay" name="ifrmOverlay" src="about:blank" frameborder="0" style="position:absolute;left:10%;top:5%;width:80%;height:85%;background:#fff;border:0"></iframe>
    </div>
    <asp:HiddenField ID="hdnFrmMainScroll" runat="server" />
    <asp:Label ID="labelCompany" runat="server" />
    <asp:Label ID="lblVersion" runat="server" />
  </form>
</body>
</html>
