<%@ Page Inherits="WebSuite.wbFrmMain" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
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
    <asp:LinkButton ID="lnkLogOut" runat="server" Text="lnkLogOut" />
    <a id="btnhome" runat="server" href="javascript:pageLoad('Home.aspx','ts_home','Home','btnhome')">Home</a>
    <a id="tab_newDashboard" runat="server" href="javascript:pageLoadfromTabs('Dashboard.aspx','ts_home','Dashboard','tab_newDashboard')">Dashboard</a>
    <a id="tab_message" runat="server" href="javascript:pageLoadfromTabs('Message/MessageList.aspx','ts_home','Message','tab_message')">Message</a>
    <a id="tab_find" runat="server" href="#">tab_find</a>
    <a id="tab_help" runat="server" href="#">tab_help</a>
    <a id="tab_QBOnline" runat="server" href="#">tab_QBOnline</a>
    <a id="btntime" runat="server" href="#">btntime</a>
    <a id="tab_simpletc" runat="server" href="#">tab_simpletc</a>
    <a id="tab_sheetview" runat="server" href="#">tab_sheetview</a>
    <a id="tab_timer" runat="server" href="#">tab_timer</a>
    <a id="tab_reviewer" runat="server" href="#">tab_reviewer</a>
    <a id="tab_ptorequest" runat="server" href="#">tab_ptorequest</a>
    <a id="tab_ptoreview" runat="server" href="#">tab_ptoreview</a>
    <a id="tab_calendarview" runat="server" href="javascript:pageLoadfromTabs('CalendarMainView.aspx','ts_time','Calendar','tab_calendarview')">Calendar</a>
    <a id="btnexpense" runat="server" href="#">btnexpense</a>
    <a id="tab_simpleel" runat="server" href="#">tab_simpleel</a>
    <a id="tab_expenselog" runat="server" href="#">tab_expenselog</a>
    <a id="tab_reviewer2" runat="server" href="#">tab_reviewer2</a>
    <a id="btnlist" runat="server" href="#">btnlist</a>
    <a id="tab_employee" runat="server" href="#">tab_employee</a>
    <a id="tab_vendor" runat="server" href="#">tab_vendor</a>
    <a id="tab_client" runat="server" href="#">tab_client</a>
    <a id="tab_clientcontact" runat="server" href="#">tab_clientcontact</a>
    <a id="tab_project" runat="server" href="#">tab_project</a>
    <a id="tab_projectcenter" runat="server" href="#">tab_projectcenter</a>
    <a id="tab_activity" runat="server" href="#">tab_activity</a>
    <a id="tab_expense" runat="server" href="#">tab_expense</a>
    <a id="tab_term" runat="server" href="#">tab_term</a>
    <a id="tab_linkedDocuments" runat="server" href="#">tab_linkedDocuments</a>
    <a id="tab_Workflow" runat="server" href="javascript:pageLoadfromTabs('Workflow/frmWorkflow.aspx','ts_list','Workflow','tab_Workflow')">Workflow</a>
    <a id="tab_todo" runat="server" href="javascript:pageLoadfromTabs('ToDo/frmTasks.aspx','ts_list','To-Do Tasks','tab_todo')">To-Do Tasks</a>
    <a id="btnbilling" runat="server" href="#">btnbilling</a>
    <a id="tab_billingreview" runat="server" href="#">tab_billingreview</a>
    <a id="tab_invoicereview" runat="server" href="#">tab_invoicereview</a>
    <a id="tab_payment" runat="server" href="#">tab_payment</a>
    <a id="tab_manualinvoice" runat="server" href="#">tab_manualinvoice</a>
    <a id="tab_billingschedule" runat="server" href="#">tab_billingschedule</a>
    <a id="tab_memorizedinvoices" runat="server" href="#">tab_memorizedinvoices</a>
    <a id="tab_Statements" runat="server" href="#">tab_Statements</a>
    <a id="tab_retainerhistory" runat="server" href="#">tab_retainerhistory</a>
    <a id="tab_creditmemo" runat="server" href="#">tab_creditmemo</a>
    <a id="tab_collection" runat="server" href="#">tab_collection</a>
    <a id="btnmanagement" runat="server" href="#">btnmanagement</a>
    <a id="tab_budget" runat="server" href="#">tab_budget</a>
    <a id="tab_estimate" runat="server" href="#">tab_estimate</a>
    <a id="tab_sfs" runat="server" href="#">tab_sfs</a>
    <a id="tab_efs" runat="server" href="#">tab_efs</a>
    <a id="tab_assign" runat="server" href="#">tab_assign</a>
    <a id="tab_projectcontrol" runat="server" href="#">tab_projectcontrol</a>
    <a id="tab_employeecontrol" runat="server" href="#">tab_employeecontrol</a>
    <a id="tab_allocate" runat="server" href="#">tab_allocate</a>
    <a id="tab_projectjournal" runat="server" href="#">tab_projectjournal</a>
    <a id="tab_currencymanager" runat="server" href="#">tab_currencymanager</a>
    <a id="btnaccounting" runat="server" href="#">btnaccounting</a>
    <a id="tab_chartofaccount" runat="server" href="#">tab_chartofaccount</a>
    <a id="tab_Class" runat="server" href="#">tab_Class</a>
    <a id="tab_purchaseorder" runat="server" href="#">tab_purchaseorder</a>
    <a id="tab_receiveitem" runat="server" href="#">tab_receiveitem</a>
    <a id="tab_receiveitemandcreatebill" runat="server" href="#">tab_receiveitemandcreatebill</a>
    <a id="tab_vendorbill" runat="server" href="#">tab_vendorbill</a>
    <a id="btnreport" runat="server" href="#">btnreport</a>
    <a id="tab_rptaging" runat="server" href="#">tab_rptaging</a>
    <a id="btnsetting" runat="server" href="#">btnsetting</a>
    <a id="tab_userpreference" runat="server" href="#">tab_userpreference</a>
    <a id="tab_globalsetting" runat="server" href="#">tab_globalsetting</a>
    <a id="tab_company" runat="server" href="#">tab_company</a>
    <a id="tab_security" runat="server" href="#">tab_security</a>
    <a id="tab_managewebuser" runat="server" href="#">tab_managewebuser</a>
    <a id="tab_customlabel" runat="server" href="#">tab_customlabel</a>
    <a id="tab_logviewer" runat="server" href="#">tab_logviewer</a>
    <a id="tab_password" runat="server" href="#">tab_password</a>
    <a id="tab_changeidfeature" runat="server" href="#">tab_changeidfeature</a>
    <a id="tab_reassignemployee" runat="server" href="#">tab_reassignemployee</a>
    <a id="tab_autocomplete" runat="server" href="#">tab_autocomplete</a>
    <asp:LinkButton ID="lnkMessages" runat="server" Text="lnkMessages" />
    <div id="info" runat="server"></div>
    <asp:Label ID="lblMainMessage" runat="server" />
    <asp:Panel ID="pnliFrame" runat="server" />
    <div id="f1" runat="server"></div>
    <asp:Panel ID="pnlEvalAlert" runat="server" />
    <asp:Label ID="lblEvalMsg" runat="server" />
    <asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="lnkReadyToBuy" />
    <asp:LinkButton ID="lnkLicense" runat="server" Text="lnkLicense" />
    <asp:HiddenField ID="Hidden1" runat="server" />
    <asp:HiddenField ID="hdnFrmMainScroll" runat="server" />
    <asp:Label ID="labelCompany" runat="server" />
    <asp:Label ID="lblVersion" runat="server" />
  </form>
</body>
</html>
