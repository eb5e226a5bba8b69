<%@ Page Inherits="WebSuite.WebiTimer" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="FormTimer" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkStart" runat="server" Text="lnkStart" />
    <asp:LinkButton ID="lnkStop" runat="server" Text="lnkStop" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="lnkClear" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
    <asp:LinkButton ID="lnkLog" runat="server" Text="lnkLog" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
    <asp:CheckBox ID="chkRem" runat="server" />
    <asp:Panel ID="TimerTabs" runat="server" />
    <asp:Panel ID="btnInfo" runat="server" />
    <asp:Panel ID="btnMore" runat="server" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lbl_AdjTime" runat="server" />
    <asp:TextBox ID="txtTime" runat="server" />
    <input type="button" id="lnk1" value="Adjust" onclick="document.getElementById('txtTime').select();" />
    <asp:Label ID="lbl_hrs1" runat="server" />
    <asp:Label ID="lbl_beep" runat="server" />
    <asp:TextBox ID="txtBeep" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblHrs" runat="server" />
    <asp:Label ID="lblMins" runat="server" />
    <asp:Label ID="lblSecs" runat="server" />
    <asp:ListBox ID="lbHrs" runat="server" />
    <asp:ListBox ID="lbMins" runat="server" />
    <asp:ListBox ID="lbSecs" runat="server" />
    <asp:TextBox ID="time" runat="server" />
    <asp:Label ID="lbl_date" runat="server" />
    <asp:TextBox ID="txtDate" runat="server" />
    <asp:Label ID="lbl_Activity" runat="server" />
    <asp:Label ID="lbl_Project" runat="server" />
    <asp:Label ID="lbl_emp" runat="server" />
    <asp:TextBox ID="txtempproj2" runat="server" />
    <asp:Image ID="lstEmp" runat="server" />
    <asp:Label ID="lbl_ProjName" runat="server" />
    <asp:TextBox ID="txtActivity" runat="server" />
    <asp:Image ID="lstActivity" runat="server" />
    <asp:Label ID="lbl_ActDesc" runat="server" />
    <asp:TextBox ID="txtProjectName" runat="server" />
    <asp:TextBox ID="txtTEDescription" runat="server" />
    <asp:CheckBox ID="chkMatchByName" runat="server" />
    <asp:TextBox ID="txtempProj" runat="server" />
    <asp:Image ID="lstProject" runat="server" />
    <asp:Label ID="lbl_BR" runat="server" />
    <asp:Label ID="lbl_CR" runat="server" />
    <asp:TextBox ID="txtCR" runat="server" />
    <asp:TextBox ID="txtBR" runat="server" />
    <asp:Label ID="lbl_tax1" runat="server" />
    <asp:TextBox ID="TxtTax1" runat="server" />
    <asp:Label ID="lbl_tax2" runat="server" />
    <asp:TextBox ID="TxtTax2" runat="server" />
    <asp:Label ID="lbl_tax3" runat="server" />
    <asp:TextBox ID="TxtTax3" runat="server" />
    <asp:TextBox ID="txtBhrs" runat="server" />
    <asp:CheckBox ID="chkBhrs" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:CheckBox ID="chkOT" runat="server" />
    <asp:CheckBox ID="chkXtra" runat="server" />
    <asp:CheckBox ID="chkFlag1" runat="server" />
    <asp:CheckBox ID="chkFlag2" runat="server" />
    <asp:CheckBox ID="chkFlag3" runat="server" />
    <asp:CheckBox ID="chkFilters" runat="server" />
    <asp:Panel ID="pnlMemo" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:TextBox ID="txtTEMemo" runat="server" />
    <asp:Label ID="lblStatus" runat="server" />
    <asp:TextBox ID="txtMinTimeIncrement" runat="server" />
    <asp:TextBox ID="txtStartTime" runat="server" />
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
