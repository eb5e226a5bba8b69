<%@ Page Inherits="WebSuite.TimeExpense_SimpleTE" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lblPeriodIncl" runat="server" />
    <asp:TextBox ID="txtPeriodDate" runat="server" />
    <asp:Calendar ID="Calendar1" runat="server" />
    <asp:Label ID="lblMoreFilters" runat="server" />
    <asp:DropDownList ID="ddApplyFilters" runat="server" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="lnkPrevious" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="lnkNext" />
    <asp:GridView ID="gridTESimple" runat="server" />
    <asp:Image ID="lstProject" runat="server" />
    <asp:Image ID="lstActivity" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:CheckBox ID="chkOT" runat="server" />
    <asp:CheckBox ID="chkXtra" runat="server" />
    <asp:Label ID="lblBHrs" runat="server" />
    <asp:TextBox ID="txtBHrs" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="HiddenF1" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
    <asp:Panel ID="pnlSummary" runat="server" />
    <asp:Label ID="lblSummary" runat="server" />
    <asp:Panel ID="pnlTotal" runat="server" />
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" />
    <asp:Label ID="lblBillablePercentage" runat="server" />
    <asp:Label ID="lblBillableHours" runat="server" />
    <asp:Label ID="lblNonBillableHours" runat="server" />
    <asp:Label ID="lblTotHrs" runat="server" />
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="hdnSTCOPtionalPanelSecurity" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="lnkAttachFiles" />
    <asp:CheckBox ID="chkShowWeekends" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server" />
    <asp:TextBox ID="txtEmpProj" runat="server" />
    <asp:TextBox ID="txtMsg" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="LnkCopy" runat="server" Text="LnkCopy" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="lnkSubmit" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
    <asp:LinkButton ID="lnkPrintSV1" runat="server" Text="lnkPrintSV1" />
    <asp:LinkButton ID="lnkPrintSV2" runat="server" Text="lnkPrintSV2" />
    <asp:LinkButton ID="lnkPrintSV3" runat="server" Text="lnkPrintSV3" />
    <asp:LinkButton ID="lnkPrintSV4" runat="server" Text="lnkPrintSV4" />
    <asp:LinkButton ID="lnkPrintSV5" runat="server" Text="lnkPrintSV5" />
    <asp:LinkButton ID="lnkPrintSV6" runat="server" Text="lnkPrintSV6" />
    <asp:LinkButton ID="lnkPrintSV7" runat="server" Text="lnkPrintSV7" />
    <asp:LinkButton ID="lnkPrintSV8" runat="server" Text="lnkPrintSV8" />
    <asp:LinkButton ID="lnkPrintSV9" runat="server" Text="lnkPrintSV9" />
    <asp:LinkButton ID="lnkPrintSV10" runat="server" Text="lnkPrintSV10" />
    <asp:CheckBox ID="chkShowMemo" runat="server" />
    <asp:CheckBox ID="chkSTCMoreOptions" runat="server" />
    <asp:CheckBox ID="chkMemoOnJournal" runat="server" />
    <asp:CheckBox ID="chkMemoOnInvoice" runat="server" />
    <asp:CheckBox ID="chkShowTotals" runat="server" />
    <asp:CheckBox ID="chkShowControlHours" runat="server" />
    <asp:CheckBox ID="chkMatchByName" runat="server" />
    <asp:CheckBox ID="chkFilters" runat="server" />
    <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="lnkWorkFlow" />
    <asp:LinkButton ID="lnkClearBlankRows" runat="server" Text="lnkClearBlankRows" />
    <asp:Label ID="lblCopyPaste" runat="server" />
    <asp:TextBox ID="txtddCopyPasteMonth" runat="server" />
    <asp:LinkButton ID="lnkPasteWeekTimeEntries" runat="server" Text="lnkPasteWeekTimeEntries" />
    <asp:LinkButton ID="lnkCancelCopy" runat="server" Text="lnkCancelCopy" />
    <asp:Panel ID="pnlSelection" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:Label ID="lblEmpProj" runat="server" />
    <asp:Image ID="lstcmbEmp1" runat="server" />
  </form>
</body>
</html>
