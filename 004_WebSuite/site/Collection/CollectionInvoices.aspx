<%@ Page AutoEventWireup="false" Inherits="WebSuite.CollectionInvoices" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <style type="text/css">.hiddenColumn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSelectLinkFile" runat="server" Text="Select Linked File" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:Label ID="Label8" runat="server" Text="Rows" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkSelectExisting" runat="server" Text="Select Existing File" />
    <asp:Panel ID="Panel4" runat="server" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkReverse" runat="server" Text="Reverse" />
    <asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" />
    <asp:ImageButton ID="cmdClient" runat="server" AlternateText="Client" />
    <asp:LinkButton ID="lnkClient" runat="server" Text="Client" />
    <asp:ImageButton ID="cmdClientManager" runat="server" AlternateText="Client Manager" />
    <asp:LinkButton ID="lnkClientManager" runat="server" Text="Client Manager" />
    <asp:ImageButton ID="cmdProjectManager" runat="server" AlternateText="Project Manager" />
    <asp:LinkButton ID="lnkProjectManager" runat="server" Text="Project Manager" />
    <asp:ImageButton ID="cmdSWPreview" runat="server" AlternateText="SW Preview" />
    <asp:LinkButton ID="lnkSWPreview" runat="server" Text="Send Without Preview" />
    <asp:ImageButton ID="cmdOther" runat="server" AlternateText="Other" />
    <asp:LinkButton ID="lnkOther" runat="server" Text="Other" />
    <div id="Div1" runat="server"></div>
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:LinkButton ID="lnkCalLateFee" runat="server" Text="Calculate Late Fee" />
    <asp:Label ID="lblLateFeeUpTo" runat="server" Text="Late Fee Up To" />
    <asp:TextBox ID="txtLateFeeDate" runat="server" /><br />
    <asp:CheckBox ID="chkLateFee" runat="server" Text="Late Fee" /><br />
    <asp:CheckBox ID="chkUseBalance" runat="server" Text="Use Balance" /><br />
    <asp:Label ID="lblViewBy" runat="server" Text="Filters" /><br />
    <asp:CheckBox ID="chkProj" runat="server" Text="Filter by Project" /><br />
    <asp:Label ID="Label1" runat="server" Text="Project" />
    <asp:TextBox ID="txtProj" runat="server" />
    <asp:Image ID="lstproj" runat="server" /><br />
    <asp:CheckBox ID="chkClient" runat="server" Text="Filter by Client" /><br />
    <asp:Label ID="Label2" runat="server" Text="Client" />
    <asp:TextBox ID="txtClient" runat="server" />
    <asp:Image ID="lstclient" runat="server" /><br />
    Selected Clients <asp:ListBox ID="lbClient" runat="server" /><br />
    <asp:CheckBox ID="chkInv" runat="server" Text="Filter by Invoice No." /><br />
    Invoice No. <asp:TextBox ID="txtInvNo" runat="server" /><br />
    Selected Invoices <asp:ListBox ID="lbInvNo" runat="server" /><br />
    <asp:Label ID="lblViewBy0" runat="server" Text="Status" /><br />
    <asp:Panel ID="pnlStatus" runat="server" />
    <asp:CheckBox ID="chkISO" runat="server" Text="Open Invoices" /><br />
    <asp:CheckBox ID="chkISC" runat="server" Text="Closed Invoices" /><br />
    <asp:CheckBox ID="chkPrinted" runat="server" Text="Printed" /><br />
    <asp:CheckBox ID="chkUnprinted" runat="server" Text="Unprinted" /><br />
    <asp:CheckBox ID="chkDraftInv" runat="server" AutoPostBack="True" Text="Draft Invoices" /><br />
    <asp:CheckBox ID="chkShowLateFeeInv" runat="server" AutoPostBack="True" Text="Late Fee Invoices" /><br />
    <asp:CheckBox ID="chkShowVoidInvoices" runat="server" Text="Show Void Invoices" /><br />
    <asp:LinkButton ID="lnkColChooser" runat="server" Text="Column Chooser" />
    <asp:Panel ID="pnlSelectionPanel" runat="server" />
    <asp:Label ID="lblViewBy2" runat="server" Text="View By" />
    <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True" /><br />
    <asp:Label ID="lblFrom" runat="server" Text="From" />
    <asp:TextBox ID="txtFrom" runat="server" />
    <asp:Image ID="imgListFrom" runat="server" />
    <asp:DropDownList ID="cmbFrom" runat="server" Visible="False" /><br />
    <asp:Label ID="lblTo" runat="server" Text="To" />
    <asp:TextBox ID="txtTo" runat="server" />
    <asp:Image ID="imgListTo" runat="server" />
    <asp:DropDownList ID="cmbTo" runat="server" Visible="False" /><br />
    <asp:Label ID="lblPeriod" runat="server" Text="Period" />
    <asp:DropDownList ID="ddPTOPeriod" runat="server" AutoPostBack="True">
      <asp:ListItem>All</asp:ListItem>
      <asp:ListItem>As Of</asp:ListItem>
      <asp:ListItem>This Month</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>As Of Last Month</asp:ListItem>
      <asp:ListItem>This Year To Date</asp:ListItem>
      <asp:ListItem>This Year</asp:ListItem>
      <asp:ListItem>This Fiscal Year To Date</asp:ListItem>
      <asp:ListItem>This Fiscal Year</asp:ListItem>
      <asp:ListItem>Last 2 Months</asp:ListItem>
      <asp:ListItem>Last 3 Months</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList><br />
    <asp:Label ID="lblDateFrom" runat="server" Text="Date From" />
    <asp:TextBox ID="txtDateFrom1" runat="server" />
    <asp:Label ID="lblDateTo" runat="server" Text="Date To" />
    <asp:TextBox ID="txtDateTo1" runat="server" /><br />
    <asp:Panel ID="pnlMore" runat="server" />
    <asp:CheckBox ID="chkPM" runat="server" Text="Filter by Project Manager" /><br />
    <asp:Label ID="Label3" runat="server" Text="Project Manager" />
    <asp:TextBox ID="txtPM" runat="server" />
    <asp:Image ID="lstemp" runat="server" />
    <asp:LinkButton ID="lnkPMFilters" runat="server" Text="Project Manager Filter" /><br />
    Selected Project Managers <asp:ListBox ID="lbPM" runat="server" /><br />
    <asp:CheckBox ID="chkPG" runat="server" Text="Filter by Project Group" /><br />
    <asp:Label ID="Label4" runat="server" Text="Project Group" />
    <asp:TextBox ID="txtPG" runat="server" /><br />
    Selected Project Groups <asp:ListBox ID="lbPG" runat="server" /><br />
    <asp:CheckBox ID="chkCG" runat="server" Text="Filter by Client Group" /><br />
    <asp:Label ID="Label5" runat="server" Text="Client Group" />
    <asp:TextBox ID="txtCG" runat="server" /><br />
    Selected Client Groups <asp:ListBox ID="lbCG" runat="server" /><br />
    <asp:CheckBox ID="chkDated" runat="server" Text="Filter by Date" /><br />
    <asp:Label ID="Label7" runat="server" Text="Date From" />
    <asp:TextBox ID="txtDateFrom" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" Text="Date To" />
    <asp:TextBox ID="txtDateTo" runat="server" /><br />
    <div id="DivgridHeaderid" runat="server"></div>
    <div id="Divgrid" runat="server"></div>
    <asp:DataGrid ID="gridIRCC" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn />
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="chkSelect" runat="server" AlternateText="Select" OnClick="chkSelect_Clicked" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Inv #" SortExpression="Inv#"><ItemTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" Text='<%# Eval("Inv#") %>' /><asp:HiddenField ID="hdnTransactionID" runat="server" Value='<%# Eval("TransactionID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Project ID" HeaderText="Project ID" SortExpression="Project ID" />
        <asp:BoundColumn DataField="Project Name" HeaderText="Project Name" SortExpression="Project Name" />
        <asp:BoundColumn DataField="Amount" HeaderText="Net Amount" SortExpression="Amount" />
        <asp:BoundColumn DataField="Paid" HeaderText="Paid" SortExpression="Paid" />
        <asp:BoundColumn DataField="Balance" HeaderText="Balance" SortExpression="Balance" />
        <asp:BoundColumn HeaderText="Late Fee" />
        <asp:BoundColumn DataField="Client ID" HeaderText="Client ID" SortExpression="Client ID" />
        <asp:BoundColumn DataField="TotalAmount" HeaderText="Amount" SortExpression="TotalAmount" />
        <asp:BoundColumn DataField="MainServiceTaxAmt" HeaderText="MST" SortExpression="MainServiceTaxAmt" />
        <asp:BoundColumn DataField="MainExpenseTaxAmt" HeaderText="MET" SortExpression="MainExpenseTaxAmt" />
        <asp:BoundColumn DataField="TotalTaxAmt" HeaderText="Total Tax" SortExpression="TotalTaxAmt" />
        <asp:BoundColumn DataField="Due Date" HeaderText="Due Date" SortExpression="Due Date" />
        <asp:BoundColumn DataField="Days Past Due" HeaderText="Over Due" SortExpression="Days Past Due" />
        <asp:TemplateColumn HeaderText="Void"><ItemTemplate><asp:CheckBox ID="chkIsVoid" runat="server" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Notes"><ItemTemplate><asp:LinkButton ID="lstProjJournal" runat="server" Text="Notes" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectManager" HeaderText="Manager" SortExpression="ProjectManager" />
        <asp:BoundColumn DataField="RetainagePayAmt" HeaderText="Retainage Paid" SortExpression="RetainagePayAmt" />
        <asp:BoundColumn DataField="RetainageAmount" HeaderText="Retainage" SortExpression="RetainageAmount" />
        <asp:BoundColumn DataField="FixedFee" HeaderText="Fixed Fee" SortExpression="FixedFee" />
        <asp:BoundColumn DataField="SubmittedBy" HeaderText="Submitted By" SortExpression="SubmittedBy" />
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" SortExpression="ApprovedBy" />
        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Status" SortExpression="ApprovalStatus" />
        <asp:TemplateColumn HeaderText="Template"><ItemTemplate><asp:TextBox ID="txtInvoiceTemplate" runat="server" Text='<%# Eval("InvFile") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn HeaderText="Row" />
        <asp:BoundColumn DataField="LastPrintedOn" HeaderText="Printed On" SortExpression="LastPrintedOn" />
        <asp:BoundColumn DataField="LastEmailedOn" HeaderText="Emailed On" SortExpression="LastEmailedOn" />
        <asp:BoundColumn DataField="ReferenceNum" HeaderText="Reference" SortExpression="ReferenceNum" />
        <asp:BoundColumn DataField="RFNumber" HeaderText="RF Number" SortExpression="RFNumber" />
        <asp:BoundColumn DataField="TransactionJointInv" HeaderText="Joint" SortExpression="TransactionJointInv" />
        <asp:BoundColumn DataField="ManInv" HeaderText="Manual" SortExpression="ManInv" />
        <asp:BoundColumn DataField="ProjectPO" HeaderText="PO Number" SortExpression="ProjectPO" />
        <asp:BoundColumn HeaderText="Payments" />
        <asp:BoundColumn DataField="JointProjectID" HeaderText="Projects" SortExpression="JointProjectID" />
        <asp:BoundColumn DataField="TransactionInvSendBill" HeaderText="Sent" SortExpression="TransactionInvSendBill" />
        <asp:BoundColumn DataField="TermID" HeaderText="Term" SortExpression="TermID" />
        <asp:BoundColumn DataField="IsLateFeeInvoice" HeaderText="Late Fee Invoice" SortExpression="IsLateFeeInvoice" />
        <asp:BoundColumn DataField="ProjectConType" HeaderText="Contract Type" SortExpression="ProjectConType" />
        <asp:BoundColumn DataField="InvType" HeaderText="Invoice Type" SortExpression="InvType" />
        <asp:BoundColumn DataField="ServiceAmt" HeaderText="Service" SortExpression="ServiceAmt" />
        <asp:BoundColumn DataField="ExpAmt" HeaderText="Expense" SortExpression="ExpAmt" />
        <asp:BoundColumn DataField="TransactionInvDiscount" HeaderText="Discount" SortExpression="TransactionInvDiscount" />
        <asp:BoundColumn DataField="InvRetainerAmtApplied" HeaderText="Retainer Applied" SortExpression="InvRetainerAmtApplied" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="Hdn_viewbyfilter" runat="server" />
    <asp:HiddenField ID="Hdn_postback" runat="server" />
    <asp:HiddenField ID="Hdn_Morefilters" runat="server" />
    <asp:HiddenField ID="HdngridCellInvNum" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblAvrgHrlyRate" runat="server" />
    <asp:Label ID="lblFrom2" runat="server" />
    <asp:Label ID="lblAvgInvValue" runat="server" />
    <asp:Label ID="lblFrom4" runat="server" />
    <asp:Label ID="lblDaysToBill" runat="server" />
    <asp:Label ID="lblFrom6" runat="server" />
    <asp:Label ID="lblFrom7" runat="server" />
    <asp:Label ID="lblRetainerBalance" runat="server" />
    <asp:Label ID="lblFrom10" runat="server" />
    <asp:Label ID="lblFrom11" runat="server" />
    <asp:Label ID="lblDaysToPay" runat="server" />
    <asp:Label ID="lblDaysFrmWrkToPay" runat="server" />
    <asp:Panel ID="pnlDetails" runat="server" />
    <asp:Label ID="lblCurrentID" runat="server" />
    <asp:DataGrid ID="grdPaymentHistory" runat="server" />
    <asp:HiddenField ID="Hdn_CheckTemplateChange" runat="server" />
    <asp:HiddenField ID="Hdn_PreviousInvTemplate" runat="server" />
    <asp:HiddenField ID="Hdn_ConvertToPdfFlag" runat="server" />
    <asp:HiddenField ID="Hdn_AllowReadPayment" runat="server" Value="True" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
