<%@ Page Inherits="WebSuite.UserPreference" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Panel ID="pnlTabTimeExp" runat="server">Time and Expense</asp:Panel>
    <asp:Panel ID="pnlTabMore" runat="server">Notifications and More</asp:Panel>
    <asp:Panel ID="pnlTabFilters" runat="server">Filters</asp:Panel>
    <asp:Panel ID="pnlTabCalendarServerDetails" runat="server">Calendar Server Details</asp:Panel>
    <asp:Panel ID="pnlTEMiddle" runat="server">
    <asp:Label ID="lblTimeEntry" runat="server" Text="Time Entry" /><br />
    <asp:CheckBox ID="ichkRBAddNewModeTE" runat="server" Text="Return to a new entry after saving a time entry" /><br />
    <asp:CheckBox ID="ichkTax1FieldforTE" runat="server" Text="Show the Tax 1 field" /><br />
    <asp:CheckBox ID="ichkTax3FieldforTE" runat="server" Text="Show the Tax 3 field" /><br />
    <asp:CheckBox ID="ichkTax2FieldforTE" runat="server" Text="Show the Tax 2 field" /><br />
    <asp:CheckBox ID="chkbOther1FieldforTE" runat="server" Text="Show the Other 1 field" /><br />
    <asp:CheckBox ID="chkbOther2FieldforTE" runat="server" Text="Show the Other 2 field" /><br />
    <asp:CheckBox ID="chkbOther3FieldforTE" runat="server" Text="Show the Other 3 field" /><br />
    <asp:CheckBox ID="chkbOther4FieldforTE" runat="server" Text="Show the Other 4 field" /><br />
    <asp:CheckBox ID="chkbOther5FieldforTE" runat="server" Text="Show the Other 5 field" /><br />
    <asp:CheckBox ID="chkbOther6FieldforTE" runat="server" Text="Show the Other 6 field" /><br />
    <asp:CheckBox ID="chkStartStopTime" runat="server" Text="Show start and stop times" /><br />
    <asp:CheckBox ID="chkAutoFillSimpleTE" runat="server" Text="Auto-fill the simple time card" /><br />
    <asp:CheckBox ID="chkAutoFillStartTime" runat="server" Text="Auto-fill the start time" /><br />
    <asp:CheckBox ID="chkDefaultStartTime" runat="server" Text="Use a default start time" /><br />
    Default start time
    <asp:DropDownList ID="ddStartTime" runat="server" /><br />
    <asp:CheckBox ID="chkDefaultStopTime" runat="server" Text="Use a default stop time" /><br />
    Default stop time
    <asp:DropDownList ID="ddStopTime" runat="server" /><br />
    Rows to auto-fill on the simple time card
    <asp:DropDownList ID="ddAutoFillSimpleTECount" runat="server"><asp:ListItem>5</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>30</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblDefaultAppointmentView" runat="server" Text="Default calendar view" />
    <asp:DropDownList ID="ddCalendarViews" runat="server"><asp:ListItem Value="0">Week</asp:ListItem><asp:ListItem Value="1">Month</asp:ListItem><asp:ListItem Value="2">Week list</asp:ListItem><asp:ListItem Value="3">Day list</asp:ListItem><asp:ListItem Value="4">Work week</asp:ListItem><asp:ListItem Value="5">Day</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblProject" runat="server" />
    <asp:Label ID="lblExpenseEntry0" runat="server" />
    <asp:Label ID="lblExpenseEntry" runat="server" Text="Expense Entry" /><br />
    <asp:CheckBox ID="ichkRBAddNewModeEE" runat="server" Text="Return to a new entry after saving an expense" /><br />
    <asp:CheckBox ID="ichkTax1FieldforEE" runat="server" Text="Show the Tax 1 field" /><br />
    <asp:CheckBox ID="ichkTax2FieldforEE" runat="server" Text="Show the Tax 2 field" /><br />
    <asp:CheckBox ID="ichkTax3FieldforEE" runat="server" Text="Show the Tax 3 field" /><br />
    <asp:CheckBox ID="chkbOther1FieldforEE" runat="server" Text="Show the Other 1 field" /><br />
    <asp:CheckBox ID="chkbOther2FieldforEE" runat="server" Text="Show the Other 2 field" /><br />
    <asp:CheckBox ID="chkbOther3FieldforEE" runat="server" Text="Show the Other 3 field" /><br />
    <asp:CheckBox ID="chkbOther4FieldforEE" runat="server" Text="Show the Other 4 field" /><br />
    <asp:CheckBox ID="chkbOther5FieldforEE" runat="server" Text="Show the Other 5 field" /><br />
    <asp:CheckBox ID="chkbOther6FieldforEE" runat="server" Text="Show the Other 6 field" /><br />
    <asp:CheckBox ID="chkDefaultCurrentWeekSimpleTE" runat="server" Text="Open the simple time card on the current week" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlMoreMiddle" runat="server">
    <asp:CheckBox ID="chkEmailMeInvoiceApproval" runat="server" Text="Notify me when invoices are sent to me for approval" /><br />
    <asp:CheckBox ID="chkEmailMeMyInvoiceStatus" runat="server" Text="Notify me when my invoices are approved or rejected" /><br />
    <asp:CheckBox ID="chkEmailMeTEApproval" runat="server" Text="Notify me when my time and expenses are approved" /><br />
    <asp:CheckBox ID="chkEmailMeTEReject" runat="server" Text="Notify me when my time and expenses are rejected" /><br />
    <asp:CheckBox ID="chkNotifyViaEmail" runat="server" Text="Notify me when time and expenses are submitted to me" /><br />
    <asp:CheckBox ID="chkEmailMePOApproval" runat="server" Text="Notify me when Purchase Orders are sent to me for approval" /><br />
    <asp:CheckBox ID="chkEmailMeVBApproval" runat="server" Text="Notify me when Vendor Bills are sent to me for approval" /><br />
    <asp:CheckBox ID="chkEmailMePTORequestSubmitMe" runat="server" Text="Notify me when PTO requests are submitted to me" /><br />
    <asp:CheckBox ID="chkEmailMePTORequestApprovalReject" runat="server" Text="Notify me when my PTO requests are approved or rejected" /><br />
    <asp:CheckBox ID="chkToDoTasksAssignedToMe" runat="server" Text="Notify me when to-do tasks are assigned to me" /><br />
    <asp:CheckBox ID="chkAllocateHoursUnitsToMe" runat="server" Text="Notify me when hours or units are allocated to me" /><br />
    <asp:CheckBox ID="chkNotifyProjectDueDate" runat="server" Text="Notify me of project due dates" /><br />
    Notify me
    <asp:DropDownList ID="ddNotifyProjectDueDate" runat="server" />
    <asp:Label ID="lblDays" runat="server" Text="days before the due date" /><br />
    <asp:CheckBox ID="chkMySubmittedBudget" runat="server" Text="Notify me when my submitted Budget is approved or rejected" /><br />
    <asp:CheckBox ID="chkMySubmittedEstimate" runat="server" Text="Notify me when my submitted Estimate is approved or rejected" /><br />
    <asp:CheckBox ID="chkMeSubmittedBudget" runat="server" Text="Notify me when a Budget is submitted to me" /><br />
    <asp:CheckBox ID="chkMeSubmittedEstimate" runat="server" Text="Notify me when an Estimate is submitted to me" /><br />
    <asp:Label ID="lblNotify" runat="server" Text="Send notifications by:" />
    <asp:CheckBox ID="chkSendEmail" runat="server" Text="Email" />
    <asp:CheckBox ID="chkSendWSMessages" runat="server" Text="Messages" /><br />
    <asp:CheckBox ID="chkShowProjectAssignTab" runat="server" Text="Show Project Assign Tab" /><br />
    <asp:Label ID="lblEmail" runat="server" Text="Email message for:" />
    <asp:RadioButton ID="rInvoices" runat="server" GroupName="EmailBody" AutoPostBack="True" Checked="True" Text="Invoices" />
    <asp:RadioButton ID="rStatements" runat="server" GroupName="EmailBody" AutoPostBack="True" Text="Statements" />
    <asp:RadioButton ID="rReports" runat="server" GroupName="EmailBody" AutoPostBack="True" Text="Reports" /><br />
    Message
    <asp:TextBox ID="txtEmailBdyInvoices" runat="server" TextMode="MultiLine" />
    <asp:TextBox ID="txtEmailBdyReports" runat="server" TextMode="MultiLine" Visible="false" />
    <asp:TextBox ID="txtEmailBdyStatements" runat="server" TextMode="MultiLine" Visible="false" /><br />
    <asp:Label ID="lblTimeEntry0" runat="server" Text="Other" /><br />
    <asp:CheckBox ID="chkRememberMyLastVisitedPage" runat="server" Text="Remember my last visited page" /><br />
    <asp:CheckBox ID="chkAutoCompleteOff" runat="server" Text="Turn off auto-complete" /><br />
    <asp:Label ID="lblMessageWindow" runat="server" Text="Message window" /><br />
    <asp:Label ID="lblOpacity" runat="server" Text="Opacity" />
    <asp:DropDownList ID="ddMessageOpacity" runat="server" /><br />
    <asp:Label ID="lblDuration" runat="server" Text="Duration" />
    <asp:DropDownList ID="ddMessageDuration" runat="server" />
    <asp:Label ID="lblSecs" runat="server" Text="seconds" /><br />
    <asp:Label ID="lblShowAccounts" runat="server" Text="Show accounts as" />
    <asp:RadioButtonList ID="radAccountDisplay" runat="server"><asp:ListItem Value="AccountNameOnly">Account name only</asp:ListItem><asp:ListItem Value="AccountNumberAndName">Account number and name</asp:ListItem></asp:RadioButtonList>
    </asp:Panel>
    <asp:Panel ID="pnlFilterMiddle" runat="server">
    <asp:LinkButton ID="lnkClientFilter" runat="server" Text="Client Filter" /><br />
    <asp:LinkButton ID="lnkProjectFilter" runat="server" Text="Project Filter" /><br />
    <asp:LinkButton ID="lnkEmployeeFilter" runat="server" Text="Employee Filter" /><br />
    <asp:LinkButton ID="lnkActivityFilter" runat="server" Text="Activity Filter" /><br />
    <asp:LinkButton ID="lnkExpenseFilter" runat="server" Text="Expense Filter" /><br />
    <asp:Label ID="lblFilters" runat="server" Text="Filters of all employees:" />
    <asp:Button ID="btnMigrate" runat="server" Text="Migrate Filter Settings" />
    </asp:Panel>
    <asp:Panel ID="pnlCalendarServerDetails" runat="server">
    <asp:Label ID="lblCalendarHeading" runat="server" Text="Calendar Server" /><br />
    <asp:Label ID="lblCalendarEmailAddress" runat="server" Text="Email address" />
    <asp:TextBox ID="txtCalendarEmailAddress" runat="server" /><br />
    <asp:Label ID="lblUserName" runat="server" Text="Login ID" />
    <asp:TextBox ID="txtLoginID" runat="server" /><br />
    <asp:Label ID="lblPassword" runat="server" Text="Password" />
    <asp:TextBox ID="txtPassword" runat="server" /><br />
    <asp:Label ID="lblRetypePassword" runat="server" Text="Retype password" />
    <asp:TextBox ID="txtRetypePassword" runat="server" /><br />
    <asp:Label ID="lblDomain" runat="server" Text="Domain" />
    <asp:TextBox ID="txtDomain" runat="server" /><br />
    <asp:Label ID="lblURL" runat="server" Text="Exchange Web Services URL" />
    <asp:TextBox ID="txtURL" runat="server" /><br />
    <asp:Label ID="lblEWSVersion" runat="server" Text="Exchange version" />
    <asp:DropDownList ID="ddEWSVersion" runat="server"><asp:ListItem>Exchange2007_SP1</asp:ListItem><asp:ListItem>Exchange2010</asp:ListItem><asp:ListItem>Exchange2010_SP1</asp:ListItem><asp:ListItem>Exchange2010_SP2</asp:ListItem><asp:ListItem>Exchange2013</asp:ListItem><asp:ListItem>Exchange2013_SP1</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblTimeZone" runat="server" Text="Time zone" />
    <asp:DropDownList ID="ddTimeZones" runat="server" /><br />
    <asp:Button ID="btnTestConnection" runat="server" Text="Test Connection" />
    </asp:Panel>
    <asp:Label ID="lblWarnMsgBeforeSave" runat="server" />
    <asp:HiddenField ID="txtpnl" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
  </form>
</body>
</html>
