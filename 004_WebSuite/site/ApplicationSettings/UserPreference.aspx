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
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Panel ID="pnlTabTimeExp" runat="server" />
    <asp:Panel ID="pnlTabMore" runat="server" />
    <asp:Panel ID="pnlTabFilters" runat="server" />
    <asp:Panel ID="pnlTabCalendarServerDetails" runat="server" />
    <asp:Panel ID="pnlTEMiddle" runat="server" />
    <asp:Label ID="lblTimeEntry" runat="server" />
    <asp:CheckBox ID="ichkRBAddNewModeTE" runat="server" />
    <asp:CheckBox ID="ichkTax1FieldforTE" runat="server" />
    <asp:CheckBox ID="ichkTax3FieldforTE" runat="server" />
    <asp:CheckBox ID="ichkTax2FieldforTE" runat="server" />
    <asp:CheckBox ID="chkbOther1FieldforTE" runat="server" />
    <asp:CheckBox ID="chkbOther2FieldforTE" runat="server" />
    <asp:CheckBox ID="chkbOther3FieldforTE" runat="server" />
    <asp:CheckBox ID="chkbOther4FieldforTE" runat="server" />
    <asp:CheckBox ID="chkbOther5FieldforTE" runat="server" />
    <asp:CheckBox ID="chkbOther6FieldforTE" runat="server" />
    <asp:CheckBox ID="chkStartStopTime" runat="server" />
    <asp:CheckBox ID="chkAutoFillSimpleTE" runat="server" />
    <asp:CheckBox ID="chkAutoFillStartTime" runat="server" />
    <asp:CheckBox ID="chkDefaultStartTime" runat="server" />
    <asp:DropDownList ID="ddStartTime" runat="server" />
    <asp:CheckBox ID="chkDefaultStopTime" runat="server" />
    <asp:DropDownList ID="ddStopTime" runat="server" />
    <asp:DropDownList ID="ddAutoFillSimpleTECount" runat="server"><asp:ListItem>5</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>30</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblDefaultAppointmentView" runat="server" />
    <asp:DropDownList ID="ddCalendarViews" runat="server"><asp:ListItem Value="0">Week</asp:ListItem><asp:ListItem Value="1">Month</asp:ListItem><asp:ListItem Value="2">Week list</asp:ListItem><asp:ListItem Value="3">Day list</asp:ListItem><asp:ListItem Value="4">Work week</asp:ListItem><asp:ListItem Value="5">Day</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblProject" runat="server" />
    <asp:Label ID="lblExpenseEntry0" runat="server" />
    <asp:Label ID="lblExpenseEntry" runat="server" />
    <asp:CheckBox ID="ichkRBAddNewModeEE" runat="server" />
    <asp:CheckBox ID="ichkTax1FieldforEE" runat="server" />
    <asp:CheckBox ID="ichkTax2FieldforEE" runat="server" />
    <asp:CheckBox ID="ichkTax3FieldforEE" runat="server" />
    <asp:CheckBox ID="chkbOther1FieldforEE" runat="server" />
    <asp:CheckBox ID="chkbOther2FieldforEE" runat="server" />
    <asp:CheckBox ID="chkbOther3FieldforEE" runat="server" />
    <asp:CheckBox ID="chkbOther4FieldforEE" runat="server" />
    <asp:CheckBox ID="chkbOther5FieldforEE" runat="server" />
    <asp:CheckBox ID="chkbOther6FieldforEE" runat="server" />
    <asp:CheckBox ID="chkDefaultCurrentWeekSimpleTE" runat="server" />
    <asp:Panel ID="pnlMoreMiddle" runat="server" />
    <asp:CheckBox ID="chkEmailMeInvoiceApproval" runat="server" />
    <asp:CheckBox ID="chkEmailMeMyInvoiceStatus" runat="server" />
    <asp:CheckBox ID="chkEmailMeTEApproval" runat="server" />
    <asp:CheckBox ID="chkEmailMeTEReject" runat="server" />
    <asp:CheckBox ID="chkNotifyViaEmail" runat="server" />
    <asp:CheckBox ID="chkEmailMePOApproval" runat="server" />
    <asp:CheckBox ID="chkEmailMeVBApproval" runat="server" />
    <asp:CheckBox ID="chkEmailMePTORequestSubmitMe" runat="server" />
    <asp:CheckBox ID="chkEmailMePTORequestApprovalReject" runat="server" />
    <asp:CheckBox ID="chkToDoTasksAssignedToMe" runat="server" />
    <asp:CheckBox ID="chkAllocateHoursUnitsToMe" runat="server" />
    <asp:CheckBox ID="chkNotifyProjectDueDate" runat="server" />
    <asp:DropDownList ID="ddNotifyProjectDueDate" runat="server" />
    <asp:CheckBox ID="chkMySubmittedBudget" runat="server" />
    <asp:CheckBox ID="chkMySubmittedEstimate" runat="server" />
    <asp:CheckBox ID="chkMeSubmittedBudget" runat="server" />
    <asp:CheckBox ID="chkMeSubmittedEstimate" runat="server" />
    <asp:Label ID="lblDays" runat="server" />
    <asp:Label ID="lblNotify" runat="server" />
    <asp:CheckBox ID="chkSendEmail" runat="server" />
    <asp:CheckBox ID="chkSendWSMessages" runat="server" />
    <asp:CheckBox ID="chkShowProjectAssignTab" runat="server" />
    <asp:Label ID="lblEmail" runat="server" />
    <asp:RadioButton ID="rInvoices" runat="server" GroupName="EmailBody" AutoPostBack="True" Checked="True" Text="Invoices" />
    <asp:RadioButton ID="rStatements" runat="server" GroupName="EmailBody" AutoPostBack="True" Text="Statements" />
    <asp:RadioButton ID="rReports" runat="server" GroupName="EmailBody" AutoPostBack="True" Text="Reports" />
    <asp:TextBox ID="txtEmailBdyReports" runat="server" TextMode="MultiLine" Visible="false" />
    <asp:TextBox ID="txtEmailBdyStatements" runat="server" TextMode="MultiLine" Visible="false" />
    <asp:TextBox ID="txtEmailBdyInvoices" runat="server" TextMode="MultiLine" />
    <asp:Label ID="lblTimeEntry0" runat="server" />
    <asp:CheckBox ID="chkRememberMyLastVisitedPage" runat="server" />
    <asp:CheckBox ID="chkAutoCompleteOff" runat="server" />
    <asp:Label ID="lblMessageWindow" runat="server" />
    <asp:Label ID="lblOpacity" runat="server" />
    <asp:DropDownList ID="ddMessageOpacity" runat="server" />
    <asp:Label ID="lblDuration" runat="server" />
    <asp:DropDownList ID="ddMessageDuration" runat="server" />
    <asp:Label ID="lblSecs" runat="server" />
    <asp:Label ID="lblShowAccounts" runat="server" />
    <asp:RadioButtonList ID="radAccountDisplay" runat="server"><asp:ListItem Value="AccountNameOnly">Account name only</asp:ListItem><asp:ListItem Value="AccountNumberAndName">Account number and name</asp:ListItem></asp:RadioButtonList>
    <asp:Panel ID="pnlFilterMiddle" runat="server" />
    <asp:LinkButton ID="lnkClientFilter" runat="server" Text="lnkClientFilter" />
    <asp:LinkButton ID="lnkProjectFilter" runat="server" Text="lnkProjectFilter" />
    <asp:LinkButton ID="lnkEmployeeFilter" runat="server" Text="lnkEmployeeFilter" />
    <asp:LinkButton ID="lnkActivityFilter" runat="server" Text="lnkActivityFilter" />
    <asp:LinkButton ID="lnkExpenseFilter" runat="server" Text="lnkExpenseFilter" />
    <asp:Label ID="lblFilters" runat="server" />
    <asp:Button ID="btnMigrate" runat="server" Text="btnMigrate" />
    <asp:Panel ID="pnlCalendarServerDetails" runat="server" />
    <asp:Label ID="lblCalendarHeading" runat="server" />
    <asp:Label ID="lblCalendarEmailAddress" runat="server" />
    <asp:TextBox ID="txtCalendarEmailAddress" runat="server" />
    <asp:Label ID="lblUserName" runat="server" />
    <asp:TextBox ID="txtLoginID" runat="server" />
    <asp:Label ID="lblPassword" runat="server" />
    <asp:TextBox ID="txtPassword" runat="server" />
    <asp:Label ID="lblRetypePassword" runat="server" />
    <asp:TextBox ID="txtRetypePassword" runat="server" />
    <asp:Label ID="lblDomain" runat="server" />
    <asp:TextBox ID="txtDomain" runat="server" />
    <asp:Label ID="lblURL" runat="server" />
    <asp:TextBox ID="txtURL" runat="server" />
    <asp:Label ID="lblEWSVersion" runat="server" />
    <asp:DropDownList ID="ddEWSVersion" runat="server"><asp:ListItem>Exchange2007_SP1</asp:ListItem><asp:ListItem>Exchange2010</asp:ListItem><asp:ListItem>Exchange2010_SP1</asp:ListItem><asp:ListItem>Exchange2010_SP2</asp:ListItem><asp:ListItem>Exchange2013</asp:ListItem><asp:ListItem>Exchange2013_SP1</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblTimeZone" runat="server" />
    <asp:DropDownList ID="ddTimeZones" runat="server" />
    <asp:Button ID="btnTestConnection" runat="server" Text="btnTestConnection" />
    <asp:Label ID="lblWarnMsgBeforeSave" runat="server" />
    <asp:HiddenField ID="txtpnl" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
  </form>
</body>
</html>
