<%@ Page Inherits="WebSuite.WebiTimer" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="FormTimer" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkStart" runat="server" Text="Start" />
    <asp:LinkButton ID="lnkStop" runat="server" Text="Stop" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkLog" runat="server" Text="Log" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:CheckBox ID="chkRem" runat="server" Text="Reminder" />
    </asp:Panel>
    <asp:Panel ID="TimerTabs" runat="server"><asp:Panel ID="btnInfo" runat="server">Info</asp:Panel><asp:Panel ID="btnMore" runat="server">More</asp:Panel></asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="lbl_AdjTime" runat="server" Text="Time" /> <asp:TextBox ID="txtTime" runat="server" /><input type="button" id="lnk1" value="Adjust" onclick="document.getElementById('txtTime').select();" /> <asp:Label ID="lbl_hrs1" runat="server" Text="hrs" /><br />
    <asp:Label ID="lbl_beep" runat="server" Text="Remind After" /> <asp:TextBox ID="txtBeep" runat="server" /><br />
    <asp:Label ID="lblHrs" runat="server" Text="Hours" /> <asp:ListBox ID="lbHrs" runat="server" /><br />
    <asp:Label ID="lblMins" runat="server" Text="Minutes" /> <asp:ListBox ID="lbMins" runat="server" /><br />
    <asp:Label ID="lblSecs" runat="server" Text="Seconds" /> <asp:ListBox ID="lbSecs" runat="server" /><br />
    <asp:Label ID="Label1" runat="server" Text="Elapsed Time" /> <asp:TextBox ID="time" runat="server" /><br />
    <asp:Label ID="lbl_date" runat="server" Text="Date" /> <asp:TextBox ID="txtDate" runat="server" /><br />
    <asp:Label ID="lbl_emp" runat="server" Text="Employee" /> <asp:TextBox ID="txtempproj2" runat="server" /><asp:Image ID="lstEmp" runat="server" /><br />
    <asp:Label ID="lbl_Activity" runat="server" /> <asp:TextBox ID="txtActivity" runat="server" /><asp:Image ID="lstActivity" runat="server" /><br />
    <asp:Label ID="lbl_ProjName" runat="server" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
    <asp:Label ID="lbl_ActDesc" runat="server" Text="Description" /> <asp:TextBox ID="txtTEDescription" runat="server" /><br />
    <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match By Name" /><br />
    <asp:Label ID="lbl_Project" runat="server" /> <asp:TextBox ID="txtempProj" runat="server" /><asp:Image ID="lstProject" runat="server" /><br />
    <asp:Label ID="lbl_CR" runat="server" Text="Cost Rate" /> <asp:TextBox ID="txtCR" runat="server" /><br />
    <asp:Label ID="lbl_BR" runat="server" Text="Bill Rate" /> <asp:TextBox ID="txtBR" runat="server" /><br />
    <asp:Label ID="lbl_tax1" runat="server" Text="Tax 1" /> <asp:TextBox ID="TxtTax1" runat="server" /><br />
    <asp:Label ID="lbl_tax2" runat="server" Text="Tax 2" /> <asp:TextBox ID="TxtTax2" runat="server" /><br />
    <asp:Label ID="lbl_tax3" runat="server" Text="Tax 3" /> <asp:TextBox ID="TxtTax3" runat="server" /><br />
    <asp:CheckBox ID="chkBhrs" runat="server" Text="B-Hrs" /><br />
    B-Hrs Time <asp:TextBox ID="txtBhrs" runat="server" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /><br />
    <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" /><br />
    <asp:CheckBox ID="chkFlag1" runat="server" Text="Flag 1" /><br />
    <asp:CheckBox ID="chkFlag2" runat="server" Text="Flag 2" /><br />
    <asp:CheckBox ID="chkFlag3" runat="server" Text="Flag 3" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" /><br />
    <asp:Panel ID="pnlMemo" runat="server">
    <asp:Label ID="lblMemo" runat="server" Text="Memo" /> <asp:TextBox ID="txtTEMemo" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblStatus" runat="server" /><br />
    Minimum Time Increment <asp:TextBox ID="txtMinTimeIncrement" runat="server" /><br />
    Start Time <asp:TextBox ID="txtStartTime" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
