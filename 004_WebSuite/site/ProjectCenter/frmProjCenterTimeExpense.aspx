<%@ Page Inherits="WebSuite.ProjectCenter_frmprojCenterTimeExpense" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <style type="text/css">.hiddenColumn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlToolBar" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
      <asp:LinkButton ID="lnkPrintRV1" runat="server" Text="Print Time and Expense Details" />
      <asp:LinkButton ID="lnkPrintRV2" runat="server" Text="Print Approved Time and Expense" />
      <asp:LinkButton ID="lnkFilterEmpVen" runat="server" Text="Employee Filters" />
      <asp:LinkButton ID="lnkFilterProj" runat="server" Text="Project Filters" />
      <asp:LinkButton ID="LnkBtnMarkBilled" runat="server" Text="Mark Billed" />
      <asp:LinkButton ID="LnkBtnMarkUnBilled" runat="server" Text="Mark Unbilled" />
      <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" /><br />
      <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Apply filters" /><br />
      <asp:Label ID="lblRows" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="pnlSelectionPanel" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblFrom" runat="server" Text="From:" /> <asp:TextBox ID="txtFrom" runat="server" /><asp:DropDownList ID="cmbFrom" runat="server" Visible="False" /><asp:Image ID="imgListFrom" runat="server" /><br />
      <asp:Label ID="lblTo" runat="server" Text="To:" /> <asp:TextBox ID="txtTo" runat="server" /><asp:DropDownList ID="cmbTo" runat="server" Visible="False" /><asp:Image ID="imgListTo" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlSelectionPanelnew" runat="server">
      <asp:Label ID="Label3" runat="server" Text="Date From:" /> <asp:TextBox ID="txtDateFrom" runat="server" /><br />
      <asp:Label ID="lblToday" runat="server" Text="Date To:" /> <asp:TextBox ID="txtDateTo" runat="server" /><br />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkShowFilters" runat="server" Text="Show More Filters" />
    </asp:Panel>
    <asp:Panel ID="PanelMoreFilters" runat="server" Visible="False">
      <asp:CheckBox ID="chkApprovedOnly" runat="server" Text="Approved only" /><br />
      <asp:CheckBox ID="chkUnApprovedOnly" runat="server" Text="Unapproved only" /><br />
      <asp:CheckBox ID="chkBilledOnly" runat="server" Text="Billed only" /><br />
      <asp:CheckBox ID="chkUnBilledOnly" runat="server" Text="Unbilled only" /><br />
      <asp:CheckBox ID="chkSubmittedOnly" runat="server" Text="Submitted only" /><br />
      <asp:CheckBox ID="chkUnSubmittedOnly" runat="server" Text="Unsubmitted only" /><br />
      <asp:CheckBox ID="chkRejectedOnly" runat="server" Text="Rejected only" /><br />
      <asp:CheckBox ID="Chck_ShowVendorBills" runat="server" Text="Show vendor bills" /><br />
      <asp:CheckBox ID="Chck_ShowBillableOnly" runat="server" Text="Billable only" /><br />
      <asp:CheckBox ID="Chck_ShowNonBillableOnly" runat="server" Text="Non-billable only" /><br />
      <asp:CheckBox ID="Chck_ShowTEntryOnly" runat="server" Text="Time entries only" /><br />
      <asp:CheckBox ID="Chck_ShowExpenseEntryOnly" runat="server" Text="Expense entries only" /><br />
    </asp:Panel>
    <asp:HiddenField ID="hdnTEELID" runat="server" />
    <asp:HiddenField ID="hdnType" runat="server" />
    <asp:HiddenField ID="HiddenFieldProjectID" runat="server" />
    <asp:DataGrid ID="grdReviewer" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" ShowFooter="True">
      <Columns>
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate>
          <asp:CheckBox ID="chkSelected" runat="server" /><asp:TextBox ID="TeEl_ID" runat="server" Visible="False" Text='<%# Eval("ID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="dDate" HeaderText="Date" SortExpression="dDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" SortExpression="ItemID" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
        <asp:TemplateColumn HeaderText="Hrs./Units"><ItemTemplate><asp:Label ID="lblHrs" runat="server" Text='<%# Eval("Units") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="lblTotHrs" runat="server" /> <asp:Label ID="LblTotUnits" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Cost Rate"><ItemTemplate><asp:Label ID="LblCostRate" runat="server" Text='<%# Eval("CRate") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblTotCostRate" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Bill Rate"><ItemTemplate><asp:Label ID="LblBillRate" runat="server" Text='<%# Eval("BRate") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblTotBillRate" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="InvNum" HeaderText="Inv #" SortExpression="InvNum" />
        <asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:Label ID="LblChrgAmount" runat="server" Text='<%# Eval("ChgAmount") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblTotChrgAmount" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBilled" runat="server" Enabled="False" Checked='<%# !(Eval("Billed") is System.DBNull) && Convert.ToDouble(Eval("Billed")) != 0 %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Memo"><ItemTemplate><asp:LinkButton ID="LnkMemo" runat="server" Text="Memo" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:Label ID="LBLType" runat="server" Text='<%# Eval("TYPE") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Approved"><HeaderTemplate><asp:CheckBox ID="chkSelectHeaderApprove" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkApproved" runat="server" Checked='<%# !(Eval("Approved") is System.DBNull) && Convert.ToDouble(Eval("Approved")) != 0 %>' /><asp:HiddenField ID="HdnApprovalSatus" runat="server" Value="99" /><asp:HiddenField ID="HdnApprovalSatusValue" runat="server" Value='<%# Eval("ApprovalStatus") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="BillStatus" HeaderText="Billed" SortExpression="BillStatus" />
        <asp:BoundColumn DataField="ID" Visible="False" />
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" SortExpression="ApprovedBy" />
        <asp:BoundColumn DataField="Approved" Visible="False" />
        <asp:BoundColumn DataField="ShowMemoOnInvoice" Visible="False" />
        <asp:BoundColumn DataField="ShowMemoOnJournal" Visible="False" />
        <asp:TemplateColumn HeaderText="Vendor Bill"><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" AlternateText="VB" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Cost Amount"><ItemTemplate><asp:Label ID="lblCostAmount" runat="server" Text='<%# Eval("CAmount") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblTotCostAmount" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgSubmit" runat="server" AlternateText="Submitted" /></ItemTemplate><FooterTemplate><asp:Label ID="LblTotFooter" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Other1" HeaderText="Other 1" SortExpression="Other1" />
        <asp:BoundColumn DataField="Other2" HeaderText="Other 2" SortExpression="Other2" />
        <asp:BoundColumn DataField="Other3" HeaderText="Other 3" SortExpression="Other3" />
        <asp:TemplateColumn HeaderText="MU/WUD"><ItemTemplate><asp:Label ID="Lblwud" runat="server" Text='<%# Eval("MU") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Xtra" Visible="False" />
        <asp:BoundColumn DataField="OT" Visible="False" />
        <asp:BoundColumn DataField="CT" Visible="False" />
        <asp:BoundColumn DataField="Flag1" Visible="False" />
        <asp:BoundColumn DataField="Flag2" Visible="False" />
        <asp:BoundColumn DataField="Flag3" Visible="False" />
        <asp:BoundColumn DataField="CreatedOn" HeaderText="Created On" SortExpression="CreatedOn" />
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgBtnAddLinkFile" runat="server" AlternateText="Files" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Classification" HeaderText="Classification" SortExpression="Classification" />
        <asp:BoundColumn DataField="aHours" HeaderText="aHours" SortExpression="aHours" />
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgType" runat="server" AlternateText="Details" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlMemo" runat="server">
      Memo: <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
      <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="Save Memo" />
    </asp:Panel>
    <asp:Panel ID="pnlDetails" runat="server">
      <asp:Label ID="lblCurrentID" runat="server" /><br />
      <asp:Label ID="lblCostRate" runat="server" Text="Cost Rate:" /> <asp:Label ID="txtCostRate" runat="server" /><br />
      <asp:Label ID="lblBillRate" runat="server" Text="Bill Rate:" /> <asp:Label ID="txtBillRate" runat="server" /><br />
      <asp:Label ID="lblInvNum" runat="server" Text="Invoice No.:" /> <asp:Label ID="txtInvNum" runat="server" /><br />
      <asp:Label ID="lblApprovedBy" runat="server" Text="Approved By:" /> <asp:Label ID="txtApprovedBy" runat="server" /><br />
      <asp:Label ID="lblBilled" runat="server" Text="Billed:" /> <asp:Label ID="txtBilled" runat="server" /><br />
      <asp:CheckBox ID="chkMemoOnInv" runat="server" Text="Memo on invoice" /><br />
      <asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Memo on journal" /><br />
      <asp:CheckBox ID="chkExtra" runat="server" Text="Extra" /><br />
      <asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /><br />
      <asp:CheckBox ID="chkCT" runat="server" Text="Comp time" /><br />
      <asp:CheckBox ID="chkFlag1" runat="server" Text="Flag 1" /><br />
      <asp:CheckBox ID="chkFlag2" runat="server" Text="Flag 2" /><br />
      <asp:CheckBox ID="chkFlag3" runat="server" Text="Flag 3" /><br />
      <asp:Label ID="lblVendorBill" runat="server" Text="Vendor Bill:" /> <asp:LinkButton ID="lnkVendorBill" runat="server" Text="Vendor Bill" /><br />
      <asp:Label ID="lblCostAmount" runat="server" Text="Cost Amount:" /> <asp:Label ID="txtCostAmount" runat="server" /><br />
      <asp:Label ID="lblMarkup" runat="server" Text="Markup:" /> <asp:Label ID="txtMarkup" runat="server" /><br />
      <asp:Label ID="lblOther1" runat="server" /> <asp:Label ID="txtOther1" runat="server" /><br />
      <asp:Label ID="lblOther2" runat="server" /> <asp:Label ID="txtOther2" runat="server" /><br />
      <asp:Label ID="lblOther3" runat="server" /> <asp:Label ID="txtOther3" runat="server" /><br />
      <asp:Label ID="lblOther4" runat="server" /> <asp:Label ID="txtOther4" runat="server" /><br />
      <asp:Label ID="lblOther5" runat="server" /> <asp:Label ID="txtOther5" runat="server" /><br />
      <asp:Label ID="lblOther6" runat="server" /> <asp:Label ID="txtOther6" runat="server" /><br />
      <asp:Label ID="lblCreatedOn" runat="server" Text="Created On:" /> <asp:Label ID="txtCreatedOn" runat="server" /><br />
      <asp:Label ID="lblLinkFile" runat="server" Text="Linked File:" /> <asp:LinkButton ID="lnkLinkFile" runat="server" Text="Link File" /><br />
      <asp:Label ID="lblClassification" runat="server" Text="Classification:" /> <asp:Label ID="txtClassification" runat="server" /><br />
      <asp:Label ID="lblAhoursUnits" runat="server" Text="Actual Hours/Units:" /> <asp:Label ID="txtAhoursUnits" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="HidenFocus" runat="server" />
    <asp:HiddenField ID="HdnChkSecurity_ShowExpnsCostAmunt" runat="server" />
    <asp:HiddenField ID="HdnChkScrity_ShowBillCostRate" runat="server" />
    <asp:HiddenField ID="HdnChkSecurity_HideCostRate" runat="server" />
    <asp:HiddenField ID="HdnTEAcessToOther123" runat="server" />
    <asp:HiddenField ID="HdnELAcessToOther123" runat="server" />
    <asp:HiddenField ID="HdnChkScrity_ShowAHours" runat="server" />
    <asp:HiddenField ID="hdnTEOtherCustomLabels" runat="server" />
    <asp:HiddenField ID="hdnELOtherCustomLabels" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
</form>
</body>
</html>
