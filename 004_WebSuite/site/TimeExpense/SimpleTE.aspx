<%@ Page Inherits="WebSuite.TimeExpense_SimpleTE" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
  <style type="text/css">.BQGridCellDisplayNone { display: none; }</style>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lblPeriodIncl" runat="server" Text="Period Incl" /> <asp:TextBox ID="txtPeriodDate" runat="server" /><asp:Calendar ID="Calendar1" runat="server" /><br />
    <asp:Label ID="lblMoreFilters" runat="server" Text="More Filters" /> <asp:DropDownList ID="ddApplyFilters" runat="server" /><br />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:GridView ID="gridTESimple" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
      <Columns>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtActivityID" runat="server" Text='<%# Eval("ActivityID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtTEDescription" runat="server" Text='<%# Eval("TEDescription") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H0" runat="server" Text='<%# Eval("H0") %>' /><asp:TextBox ID="TEMemo0" runat="server" Text='<%# Eval("TEMemo0") %>' /><asp:TextBox ID="TEID0" runat="server" Text='<%# Eval("TEID0") %>' /><asp:HiddenField ID="hdnSTCMoreOptions0" runat="server" Value='<%# Eval("TEBill0") + "|" + Eval("TEOT0") + "|" + Eval("TEXtraWork0") + "|" + Eval("TEBillStatus0") + "|" + Eval("TEHours0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H1" runat="server" Text='<%# Eval("H1") %>' /><asp:TextBox ID="TEMemo1" runat="server" Text='<%# Eval("TEMemo1") %>' /><asp:TextBox ID="TEID1" runat="server" Text='<%# Eval("TEID1") %>' /><asp:HiddenField ID="hdnSTCMoreOptions1" runat="server" Value='<%# Eval("TEBill1") + "|" + Eval("TEOT1") + "|" + Eval("TEXtraWork1") + "|" + Eval("TEBillStatus1") + "|" + Eval("TEHours1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H2" runat="server" Text='<%# Eval("H2") %>' /><asp:TextBox ID="TEMemo2" runat="server" Text='<%# Eval("TEMemo2") %>' /><asp:TextBox ID="TEID2" runat="server" Text='<%# Eval("TEID2") %>' /><asp:HiddenField ID="hdnSTCMoreOptions2" runat="server" Value='<%# Eval("TEBill2") + "|" + Eval("TEOT2") + "|" + Eval("TEXtraWork2") + "|" + Eval("TEBillStatus2") + "|" + Eval("TEHours2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H3" runat="server" Text='<%# Eval("H3") %>' /><asp:TextBox ID="TEMemo3" runat="server" Text='<%# Eval("TEMemo3") %>' /><asp:TextBox ID="TEID3" runat="server" Text='<%# Eval("TEID3") %>' /><asp:HiddenField ID="hdnSTCMoreOptions3" runat="server" Value='<%# Eval("TEBill3") + "|" + Eval("TEOT3") + "|" + Eval("TEXtraWork3") + "|" + Eval("TEBillStatus3") + "|" + Eval("TEHours3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H4" runat="server" Text='<%# Eval("H4") %>' /><asp:TextBox ID="TEMemo4" runat="server" Text='<%# Eval("TEMemo4") %>' /><asp:TextBox ID="TEID4" runat="server" Text='<%# Eval("TEID4") %>' /><asp:HiddenField ID="hdnSTCMoreOptions4" runat="server" Value='<%# Eval("TEBill4") + "|" + Eval("TEOT4") + "|" + Eval("TEXtraWork4") + "|" + Eval("TEBillStatus4") + "|" + Eval("TEHours4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H5" runat="server" Text='<%# Eval("H5") %>' /><asp:TextBox ID="TEMemo5" runat="server" Text='<%# Eval("TEMemo5") %>' /><asp:TextBox ID="TEID5" runat="server" Text='<%# Eval("TEID5") %>' /><asp:HiddenField ID="hdnSTCMoreOptions5" runat="server" Value='<%# Eval("TEBill5") + "|" + Eval("TEOT5") + "|" + Eval("TEXtraWork5") + "|" + Eval("TEBillStatus5") + "|" + Eval("TEHours5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H6" runat="server" Text='<%# Eval("H6") %>' /><asp:TextBox ID="TEMemo6" runat="server" Text='<%# Eval("TEMemo6") %>' /><asp:TextBox ID="TEID6" runat="server" Text='<%# Eval("TEID6") %>' /><asp:HiddenField ID="hdnSTCMoreOptions6" runat="server" Value='<%# Eval("TEBill6") + "|" + Eval("TEOT6") + "|" + Eval("TEXtraWork6") + "|" + Eval("TEBillStatus6") + "|" + Eval("TEHours6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="RowTotal" HeaderText="Total" />
      </Columns>
    </asp:GridView>
    <asp:Image ID="lstProject" runat="server" />
    <asp:Image ID="lstActivity" runat="server" />
    Memo <asp:TextBox ID="txtMemo" runat="server" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /><br />
    <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" /><br />
    <asp:Label ID="lblBHrs" runat="server" Text="B-Hrs" /> <asp:TextBox ID="txtBHrs" runat="server" /><br />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="HiddenF1" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
    <asp:Panel ID="pnlSummary" runat="server"><asp:Label ID="lblSummary" runat="server" /></asp:Panel>
    <asp:Panel ID="pnlTotal" runat="server">
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" /><br />
    <asp:Label ID="lblBillablePercentage" runat="server" /><br />
    <asp:Label ID="lblBillableHours" runat="server" /><br />
    <asp:Label ID="lblNonBillableHours" runat="server" /><br />
    <asp:Label ID="lblTotHrs" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="hdnSTCOPtionalPanelSecurity" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:CheckBox ID="chkShowWeekends" runat="server" AutoPostBack="True" Text="Show Weekends" /><br />
    <asp:Panel ID="pnlSelection" runat="server">
    <asp:Label ID="lblViewBy" runat="server" Text="View By" /> <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpProj" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmpProj" runat="server" /><asp:Image ID="lstcmbEmp1" runat="server" /> <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Filters" /><br />
    </asp:Panel>
    Message <asp:TextBox ID="txtMsg" runat="server" /><br />
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="LnkCopy" runat="server" Text="Copy" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkPrintSV1" runat="server" Text="Print Weekview Timecard" />
    <asp:LinkButton ID="lnkPrintSV2" runat="server" Text="Print Time Card" />
    <asp:LinkButton ID="lnkPrintSV3" runat="server" Text="Print Employee Time Card (bi-weekly)" />
    <asp:LinkButton ID="lnkPrintSV4" runat="server" Text="Print Employee Time Card (daily)" />
    <asp:LinkButton ID="lnkPrintSV5" runat="server" Text="Print Employee Time Records with Start and Stop Time" />
    <asp:LinkButton ID="lnkPrintSV6" runat="server" Text="Print Time Verification" />
    <asp:LinkButton ID="lnkPrintSV7" runat="server" Text="Print Time Verification (with memo)" />
    <asp:LinkButton ID="lnkPrintSV8" runat="server" Text="Print Project Time Records" />
    <asp:LinkButton ID="lnkPrintSV9" runat="server" Text="Print Project Time Records (by emp-activity)" />
    <asp:LinkButton ID="lnkPrintSV10" runat="server" Text="Print Project Control Hours Comparison" />
    </asp:Panel>
    <asp:CheckBox ID="chkShowMemo" runat="server" Text="Show Memo" /><br />
    <asp:CheckBox ID="chkSTCMoreOptions" runat="server" Text="More Options" /><br />
    <asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Show Memo on Journal" /><br />
    <asp:CheckBox ID="chkMemoOnInvoice" runat="server" Text="Show Memo on Invoice" /><br />
    <asp:CheckBox ID="chkShowTotals" runat="server" Text="Show Totals" /><br />
    <asp:CheckBox ID="chkShowControlHours" runat="server" Text="Show Control Hours" /><br />
    <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match By Name" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" /><br />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
    <asp:LinkButton ID="lnkClearBlankRows" runat="server" Text="Clear Blank Rows" />
    <asp:Label ID="lblCopyPaste" runat="server" Text="Copy From Week Of" /> <asp:TextBox ID="txtddCopyPasteMonth" runat="server" /><br />
    <asp:LinkButton ID="lnkPasteWeekTimeEntries" runat="server" Text="Paste Week Time Entries" />
    <asp:LinkButton ID="lnkCancelCopy" runat="server" Text="Cancel Copy" />
  </form>
</body>
</html>
