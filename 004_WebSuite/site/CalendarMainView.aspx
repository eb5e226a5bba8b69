<%@ Page Inherits="WebSuite.CalendarMainView" AutoEventWireup="false" %>
<%@ Register Assembly="System.Web.Extensions, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35" Namespace="System.Web.UI" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="frmCalViewMain" runat="server">
    <div id="Body1" runat="server"></div>
    <asp:HiddenField ID="otherfilters" runat="server" />
    <asp:HiddenField ID="advancedfilters" runat="server" />
    <asp:HiddenField ID="HIDDENdvUsers" runat="server" />
    <asp:HiddenField ID="HIDDENdvContacts" runat="server" />
    <asp:HiddenField ID="HIDDENdvStatus" runat="server" />
    <asp:HiddenField ID="postback" runat="server" />
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:HyperLink ID="lnkHelp" runat="server" Text="Help" />
    <asp:Panel ID="pnlMain" runat="server" />
    Go to date
    <asp:TextBox ID="txtGotoDate" runat="server" /><br />
    <asp:CheckBox ID="chkShowWeekends" runat="server" Text="Show weekends" /><br />
    <div id="calendar" runat="server"></div>
    Start date
    <asp:TextBox ID="txtStartDateUpdate" runat="server" /><br />
    Start time
    <asp:TextBox ID="txtStartTimeUpdate" runat="server" /><br />
    End date
    <asp:TextBox ID="txtEndDateUpdate" runat="server" /><br />
    End time
    <asp:TextBox ID="txtEndTimeUpdate" runat="server" /><br />
    <div id="saveAsTimeEntry" runat="server"></div>
    <asp:HiddenField ID="HiddenID" runat="server" />
    <asp:HiddenField ID="HiddenTEID" runat="server" />
    <table id="Table2" runat="server"><tr><td></td></tr></table>
    <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match by name" />
    <asp:Label ID="lblMatchByName" runat="server" /><br />
    Project
    <asp:TextBox ID="txtProjectID_SaveTE" runat="server" />
    <asp:Image ID="lstProjectID" runat="server" /><br />
    Project name
    <asp:TextBox ID="txtProjectName" runat="server" /><br />
    Description
    <asp:TextBox ID="txtDescription" runat="server" /><br />
    <table><tr><td id="Td4" runat="server"></td></tr></table>
    Activity
    <asp:TextBox ID="txtActivityID_SaveTE" runat="server" />
    <asp:Image ID="lstActivityID" runat="server" /><br />
    Date
    <asp:TextBox ID="txtDate" runat="server" /><br />
    Start time
    <asp:TextBox ID="txtStartTimeSave" runat="server" /><br />
    End time
    <asp:TextBox ID="txtEndTimeSave" runat="server" /><br />
    Duration
    <asp:TextBox ID="txtDuration" runat="server" /><br />
    <div id="jsonDiv" runat="server"></div>
    <asp:HiddenField ID="hdn_LoggedInWebSuiteUserID" runat="server" />
    <input type="hidden" id="hdClient" runat="server" />
    <asp:HiddenField ID="userid" runat="server" />
    <asp:HiddenField ID="ol_client_id" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="HiddenUserid_current" runat="server" />
    <asp:HiddenField ID="HiddenSecuritybits" runat="server" />
    <asp:HiddenField ID="HiddenLastView" runat="server" />
    <asp:HiddenField ID="HiddenStartDate" runat="server" />
    <asp:HiddenField ID="HiddenStartDateUpdate" runat="server" />
    <asp:HiddenField ID="hdnTempHHMMTime" runat="server" />
    <asp:HiddenField ID="MinTimeIncrement" runat="server" />
    <asp:Panel ID="crInfocontainer" runat="server" />
    <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
    <asp:HiddenField ID="CrGroupSeperator" runat="server" />
    <asp:HiddenField ID="crTestValue" runat="server" />
    <asp:HiddenField ID="CrSymbol" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:Label ID="lblWaitDivMsg" runat="server" />
  </form>
</body>
</html>
