<%@ Page Inherits="WebSuite.TC1_AJAX" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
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
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkCancelAll" runat="server" Text="Cancel" />
    <asp:LinkButton ID="LnkPaste" runat="server" Text="Copy" />
    <asp:LinkButton ID="LnkPasteSpecial" runat="server" Text="Paste Special" />
    <asp:LinkButton ID="lnkFind" runat="server" Text="Find" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" PostBackUrl="TimeEntryBatchChange.aspx" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:CheckBox ID="chkSetStartTime" runat="server" Text="Set Start Time" /><br />
    <asp:CheckBox ID="chkShowTotals" runat="server" Text="Show Totals" /><br />
    <asp:CheckBox ID="chkShowControlHours" runat="server" Text="Show Control Hours" /><br />
    <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match By Name" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" /><br />
    <asp:Label ID="lblRows" runat="server" Text="Rows" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList><br />
    <asp:Panel ID="pnlViewBy" runat="server">
    <asp:Label ID="lblViewBy" runat="server" Text="View By" /> <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpProj" runat="server" Text="Employee" /> <asp:TextBox ID="txtEmpProj" runat="server" /><asp:Image ID="lstcmbEmp1" runat="server" /> <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Filters" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlSelection" runat="server">
    <asp:Label ID="lblPeriod" runat="server" Text="Period" /> <asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem>Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Bi-Monthly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>This Fiscal Quarter</asp:ListItem><asp:ListItem>Last Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Quarter</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblPeriodIncl" runat="server" Text="Period Incl" /> <asp:TextBox ID="txtPeriodIncludeDate" runat="server" /><br />
    From <asp:TextBox ID="txtDateFrom" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="To" /> <asp:TextBox ID="txtDateTo" runat="server" /><br />
    More Filters <asp:DropDownList ID="ddApplyFilters" runat="server" /><br />
    <a id="divLink" runat="server" href="#">divLink</a>
    </asp:Panel>
    <asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgEdit" runat="server" CommandName="Select" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEID" HeaderText="TEID" SortExpression="TEID" />
        <asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="TimeEntry.EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="TimeEntry.ProjectID" />
        <asp:BoundColumn DataField="ProjectName" HeaderText="Project Name" SortExpression="TimeEntry.ProjectName" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
        <asp:BoundColumn DataField="TEDescription" HeaderText="Description" SortExpression="TEDescription" />
        <asp:BoundColumn DataField="aHours" HeaderText="A-Hrs" SortExpression="aHours" />
        <asp:BoundColumn DataField="TEHours" HeaderText="B-Hrs" SortExpression="TEHours" />
        <asp:BoundColumn DataField="TEBill" HeaderText="Bill" SortExpression="TEBill" />
        <asp:BoundColumn DataField="TEPosted" HeaderText="Posted" SortExpression="TEPosted" />
        <asp:BoundColumn DataField="TEBillStatus" HeaderText="Status" SortExpression="TEBillStatus" />
        <asp:BoundColumn DataField="TEMemoExists" HeaderText="Memo" SortExpression="TEMemoExists" />
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /><asp:HiddenField ID="hdnTransactionID" runat="server" Value='<%# Eval("TransactionID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="CreatedOn" HeaderText="Created" SortExpression="CreatedOn" />
        <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" SortExpression="TransactionInvNum" />
        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Approval" SortExpression="ApprovalStatus" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <div id="txtMsg" runat="server"></div>
    <asp:Panel ID="pnlTotal" runat="server">
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" /><br />
    <asp:Label ID="lblBillableHours" runat="server" /><br />
    <asp:Label ID="lblNonBillableHours" runat="server" /><br />
    <asp:Label ID="lblBillablePercentage" runat="server" /><br />
    <asp:Label ID="lblTotHrs" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblQuickEntry" runat="server" Text="Quick Entry" />
    <asp:Panel ID="pnlNewEntry" runat="server">
    <asp:Label ID="lblQEDateHeader" runat="server" Text="Date" /> <asp:TextBox ID="txtQEDate" runat="server" /><br />
    <asp:Label ID="lblQEProjectHeader" runat="server" Text="Project" /> <asp:TextBox ID="txtQEEmpProj" runat="server" /><br />
    <asp:Label ID="lblQEAct" runat="server" Text="Activity" /> <asp:TextBox ID="txtQEActivity" runat="server" /><br />
    <asp:Label ID="lblQEDesc" runat="server" Text="Description" /> <asp:TextBox ID="txtQEDescription" runat="server" /><br />
    <asp:Label ID="lblQEHours" runat="server" Text="Hours" /> <asp:TextBox ID="txtQEAHrs" runat="server" /><br />
    <asp:Label ID="lblBillable" runat="server" Text="Billable" /> <asp:CheckBox ID="chkQEBillable" runat="server" /><br />
    <asp:Label ID="lblQEApprove" runat="server" Text="Approve" /> <asp:CheckBox ID="chkQEApprove" runat="server" /><br />
    <asp:LinkButton ID="btnQEAdd" runat="server" Text="Add" />
    <asp:LinkButton ID="btnQEClear" runat="server" Text="Clear" />
    </asp:Panel>
    <asp:Panel ID="pnlSummary" runat="server"><asp:Label ID="lblSummary" runat="server" /></asp:Panel>
    <asp:Panel ID="pnlEdit" runat="server">
    <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="lblTEDate" runat="server" Text="Date" /> <asp:TextBox ID="txtTEDate" runat="server" /><br />
    <asp:Label ID="lblEmpProj2" runat="server" Text="Project:" /> <asp:TextBox ID="txtEmpProj2" runat="server" /><asp:Image ID="lstcmbEmp2" runat="server" /> <asp:LinkButton ID="lnkEmpProj2Filters" runat="server" Text="Filters" /><br />
    <asp:Label ID="lblProjectName" runat="server" Text="Project Name" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
    <asp:Label ID="lblActivityID" runat="server" Text="Activity" /> <asp:TextBox ID="txtActivity" runat="server" /><asp:Image ID="lstActivity" runat="server" /> <asp:LinkButton ID="lnkActivityFilters" runat="server" Text="Filters" /><br />
    <asp:Label ID="lblTEDescription" runat="server" Text="Description" /> <asp:TextBox ID="txtTEDescription" runat="server" /><br />
    <asp:Label ID="lblaHours" runat="server" Text="Hours" /> <asp:TextBox ID="txtaHours" runat="server" /><br />
    <asp:Label ID="lblTEHours" runat="server" Text="B-Hrs" /> <asp:TextBox ID="txtTEHours" runat="server" /><br />
    <asp:Label ID="Label1" runat="server" Text="Start Time" /> <asp:DropDownList ID="ddStartTime" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Stop Time" /> <asp:DropDownList ID="ddStopTime" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Memo" /> <asp:TextBox ID="txtTEMemo" runat="server" /><img id="memoTimeStamp" runat="server" src="" alt="" /><br />
    <asp:CheckBox ID="chkMemoOnInvoice" runat="server" Text="Show Memo on Invoice" /><br />
    <asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Show Memo on Journal" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /><br />
    <asp:Label ID="lblIncomeAcount" runat="server" Text="Income Account" /> <asp:TextBox ID="txtIncomeAccount" runat="server" /><asp:Image ID="lstIncomeAccount" runat="server" /><br />
    <asp:Label ID="lblExpenseAccount" runat="server" Text="Expense Account" /> <asp:TextBox ID="txtExpenseAccount" runat="server" /><asp:Image ID="lstExpenseAccount" runat="server" /><br />
    <asp:Label ID="lblClass" runat="server" Text="Class" /> <asp:TextBox ID="txtClass" runat="server" /><asp:Image ID="lstClass" runat="server" /><br />
    <asp:Label ID="lblClassification" runat="server" Text="Classification" /> <asp:TextBox ID="txtClassification" runat="server" /><asp:Image ID="lstClassification" runat="server" /><br />
    <asp:Label ID="lblTEBillRate" runat="server" Text="Bill Rate" /> <asp:TextBox ID="txtTEBillRate" runat="server" /><br />
    <asp:Label ID="lblTECostRate" runat="server" Text="Cost Rate" /> <asp:TextBox ID="txtTECostRate" runat="server" /><br />
    <asp:Label ID="lblTEOther1" runat="server" Text="Custom Field 1" /> <asp:TextBox ID="txtTEOther1" runat="server" /><br />
    <asp:Label ID="lblOther1" runat="server" Text="Custom 1:" /> <asp:TextBox ID="txtOther1" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblOther2" runat="server" Text="Custom 2:" /> <asp:TextBox ID="txtOther2" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblOther3" runat="server" Text="Custom 3:" /> <asp:TextBox ID="txtOther3" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblOther4" runat="server" Text="Custom 4:" /> <asp:TextBox ID="txtOther4" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblOther5" runat="server" Text="Custom 5:" /> <asp:TextBox ID="txtOther5" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblOther6" runat="server" Text="Custom 6:" /> <asp:TextBox ID="txtOther6" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblTETax1" runat="server" Text="Tax 1" /> <asp:TextBox ID="txtTETax1" runat="server" /><br />
    <asp:Label ID="lblTETax2" runat="server" Text="Tax 2" /> <asp:TextBox ID="txtTETax2" runat="server" /><br />
    <asp:Label ID="lblTETax3" runat="server" Text="Tax 3" /> <asp:TextBox ID="txtTETax3" runat="server" /><br />
    <asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /><br />
    <asp:CheckBox ID="chkSubmit" runat="server" Text="Submitted" /><br />
    <asp:CheckBox ID="chkBillStatus" runat="server" Text="Billed" /><br />
    <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" /><br />
    <asp:CheckBox ID="chkComp" runat="server" Text="Comp Time" /><br />
    <asp:CheckBox ID="chkFlag1" runat="server" Text="Flag 1" /><br />
    <asp:CheckBox ID="chkFlag2" runat="server" Text="Flag 2" /><br />
    <asp:CheckBox ID="chkFlag3" runat="server" Text="Flag 3" /><br />
    <asp:Label ID="lblVB" runat="server" Text="Vendor Bill" /> <asp:Image ID="imgVB" runat="server" /><br />
    <asp:Label ID="lblCompany" runat="server" />
    Entry ID <asp:TextBox ID="txtTEID" runat="server" /><br />
    <asp:Image ID="ImgCover" runat="server" />
    </asp:Panel>
    </asp:Panel>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="txtQETEID" runat="server" />
    <asp:HiddenField ID="hdnQEBHrs_original" runat="server" />
    <asp:HiddenField ID="hdnQEAHrs_original" runat="server" />
    <asp:HiddenField ID="hdnOldBillable" runat="server" />
    <asp:HiddenField ID="hdnOldApproved" runat="server" />
    <asp:HiddenField ID="hdnClassID" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
    <asp:HiddenField ID="hdnBatchChangeIDs" runat="server" />
    <asp:HiddenField ID="hdnIsLocked" runat="server" />
    <asp:HiddenField ID="hdnIsInEditMode" runat="server" />
    <asp:HiddenField ID="hdnTCSVScroll" runat="server" />
    <asp:HiddenField ID="hdnisBilledSelected" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
