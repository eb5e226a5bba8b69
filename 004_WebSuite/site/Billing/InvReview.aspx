<%@ Page Inherits="WebSuite.InvReview" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Invoice Review</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
    <asp:LinkButton ID="lnkUpdateInvNo" runat="server" Text="Update Invoice No." />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkPDF" runat="server" Text="PDF" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkMemo" runat="server" Text="Memo" />
    <asp:LinkButton ID="lnkMarkPrinted" runat="server" Text="Mark Printed" />
    <asp:LinkButton ID="LnkBtnChangeInvoice" runat="server" Text="Change Invoices" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="LinkInvoiceDetails" runat="server" Text="Invoice Details" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
    <asp:LinkButton ID="lnkProjFilter" runat="server" Text="Project Filter" />
    <asp:LinkButton ID="lnkClientFilters" runat="server" Text="Client Filter" />
    <asp:Label ID="Label8" runat="server" Text="Rows" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkReverse" runat="server" Text="Reverse" />
    <asp:LinkButton ID="lnkVoid" runat="server" Text="Void" />
    <asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" />
    <asp:LinkButton ID="lnkClient" runat="server" Text="Client" />
    <asp:LinkButton ID="lnkClientManager" runat="server" Text="Client Manager" />
    <asp:LinkButton ID="lnkProjectManager" runat="server" Text="Project Manager" />
    <asp:LinkButton ID="lnkSWPreview" runat="server" Text="Send Without Preview" />
    <asp:LinkButton ID="lnkOther" runat="server" Text="Other" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkSelectExisting" runat="server" Text="Select Existing File" />
    <asp:Label ID="lblCompany" runat="server" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:Button ID="lnkCalLateFee" runat="server" Text="Calculate Late Fee" />
    <asp:Label ID="lblLateFeeUpTo" runat="server" Text="Late Fee Up To" />
    <asp:TextBox ID="txtLateFeeDate" runat="server" /><br />
    <asp:CheckBox ID="chkLateFee" runat="server" Text="Late Fee" /><br />
    <asp:CheckBox ID="chkUseBalance" runat="server" Text="Use Balance" /><br />
    <asp:Label ID="lblViewBy" runat="server" Text="View By" /><br />
    <asp:CheckBox ID="chkInv" runat="server" Text="Filter by Invoice No." /><br />
    Invoice No. <asp:TextBox ID="txtInvNo" runat="server" />
    <asp:Image ID="lstInvo" runat="server" /><br />
    Selected Invoices <asp:ListBox ID="lbInvNo" runat="server" /><br />
    <asp:CheckBox ID="chkProj" runat="server" Text="Filter by Project" /><br />
    <asp:Label ID="Label1" runat="server" Text="Project" />
    <asp:TextBox ID="txtProj" runat="server" />
    <asp:Image ID="lstproj" runat="server" /><br />
    Selected Projects <asp:ListBox ID="lbProject" runat="server" /><br />
    <asp:CheckBox ID="chkClient" runat="server" Text="Filter by Client" /><br />
    <asp:Label ID="Label2" runat="server" Text="Client" />
    <asp:TextBox ID="txtClient" runat="server" />
    <asp:Image ID="lstclient" runat="server" /><br />
    Selected Clients <asp:ListBox ID="lbClient" runat="server" /><br />
    <asp:Panel ID="pnlStatus" runat="server" />
    <asp:CheckBox ID="chkISO" runat="server" Text="Open Invoices" /><br />
    <asp:CheckBox ID="chkISC" runat="server" Text="Closed Invoices" /><br />
    <asp:CheckBox ID="chkPrinted" runat="server" Text="Printed" /><br />
    <asp:CheckBox ID="chkUnprinted" runat="server" Text="Unprinted" /><br />
    <asp:CheckBox ID="chkDraftInv" runat="server" AutoPostBack="True" Text="Draft Invoices" /><br />
    <asp:CheckBox ID="chkShowLateFeeInv" runat="server" AutoPostBack="True" Text="Late Fee Invoices" /><br />
    <asp:CheckBox ID="chkShowVoidInvoices" runat="server" Text="Show Void Invoices" /><br />
    <asp:CheckBox ID="chkVoidInvoicesOnly" runat="server" Text="Void Invoices Only" /><br />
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
    <asp:DataGrid ID="gridIR" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="25">
      <Columns>
        <asp:TemplateColumn />
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelected" runat="server" AutoPostBack="True" OnCheckedChanged="chkSelect_Clicked" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Inv #" SortExpression="Inv#"><ItemTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" Text='<%# Eval("Inv#") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Date" SortExpression="Date"><ItemTemplate><asp:TextBox ID="txtInvoiceDate" runat="server" Text='<%# Eval("Date", "{0:d}") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Project ID" HeaderText="Project ID" SortExpression="Project ID" />
        <asp:BoundColumn DataField="Project Name" HeaderText="Project Name" SortExpression="Project Name" />
        <asp:TemplateColumn HeaderText="Net Amount" SortExpression="Net Amount"><ItemTemplate><asp:TextBox ID="txtEditNetAmnt" runat="server" Text='<%# Eval("Net Amount") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Paid" HeaderText="Paid" SortExpression="Paid" />
        <asp:BoundColumn DataField="Balance" HeaderText="Balance" SortExpression="Balance" />
        <asp:BoundColumn DataField="Late Fee" HeaderText="Late Fee" SortExpression="Late Fee" />
        <asp:BoundColumn DataField="Client ID" HeaderText="Client ID" SortExpression="Client ID" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
        <asp:BoundColumn DataField="MST" HeaderText="MST" SortExpression="MST" />
        <asp:BoundColumn DataField="MET" HeaderText="MET" SortExpression="MET" />
        <asp:BoundColumn DataField="Total Tax" HeaderText="Total Tax" SortExpression="Total Tax" />
        <asp:BoundColumn DataField="Due Date" HeaderText="Due Date" SortExpression="Due Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="OverDue" HeaderText="Over Due" SortExpression="OverDue" />
        <asp:TemplateColumn HeaderText="Void"><ItemTemplate><asp:CheckBox ID="chkIsVoid" runat="server" Enabled="False" Checked='<%# Convert.ToString(Eval("IsVoid")) == "True" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Memo" HeaderText="Notes" SortExpression="Memo" />
        <asp:BoundColumn DataField="ProjectManager" HeaderText="Manager" SortExpression="ProjectManager" />
        <asp:BoundColumn DataField="RetainagePaid" HeaderText="Retainage Paid" SortExpression="RetainagePaid" />
        <asp:BoundColumn DataField="Retainage" HeaderText="Retainage" SortExpression="Retainage" />
        <asp:BoundColumn DataField="FixedFee" HeaderText="Fixed Fee" SortExpression="FixedFee" />
        <asp:BoundColumn DataField="SubmittedBy" HeaderText="Submitted By" SortExpression="SubmittedBy" />
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" SortExpression="ApprovedBy" />
        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Status" SortExpression="ApprovalStatus" />
        <asp:TemplateColumn HeaderText="Template"><ItemTemplate><asp:TextBox ID="txtInvoiceTemplate" runat="server" Text='<%# Eval("InvFile") %>' /><asp:ImageButton ID="cmdBrowseInvTemplate" runat="server" AlternateText="..." /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Row" HeaderText="Row" SortExpression="Row" />
        <asp:TemplateColumn HeaderText="Printed On" SortExpression="LastPrintedOn"><ItemTemplate><asp:TextBox ID="txtPrintedOn" runat="server" Text='<%# Eval("LastPrintedOn") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Emailed On" SortExpression="LastEmailedOn"><ItemTemplate><asp:TextBox ID="txtEmailedOn" runat="server" Text='<%# Eval("LastEmailedOn") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ReferenceNum" HeaderText="Reference" SortExpression="ReferenceNum" />
        <asp:BoundColumn DataField="RFNumber" HeaderText="RF Number" SortExpression="RFNumber" />
        <asp:BoundColumn DataField="TransactionJointInv" HeaderText="Joint" SortExpression="TransactionJointInv" />
        <asp:BoundColumn DataField="IsManualInv" HeaderText="Manual" SortExpression="IsManualInv" />
        <asp:TemplateColumn HeaderText="PO Number"><ItemTemplate><asp:TextBox ID="txtProjectPONumber" runat="server" Text='<%# Eval("ProjectPO") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Other1"><ItemTemplate><asp:TextBox ID="txtOther1" runat="server" Text='<%# Eval("Other1") %>' style="top:0px;left:0px;width:80px" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Other2"><ItemTemplate><asp:TextBox ID="txtOther2" runat="server" Text='<%# Eval("Other2") %>' style="top:0px;left:0px;width:80px" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Other3"><ItemTemplate><asp:TextBox ID="txtOther3" runat="server" Text='<%# Eval("Other3") %>' style="top:0px;left:0px;width:80px" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Other4"><ItemTemplate><asp:TextBox ID="txtOther4" runat="server" Text='<%# Eval("Other4") %>' style="top:0px;left:0px;width:80px" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Other5"><ItemTemplate><asp:TextBox ID="txtOther5" runat="server" Text='<%# Eval("Other5") %>' style="top:0px;left:0px;width:80px" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="CustomInvoiceNumber" HeaderText="Custom #" SortExpression="CustomInvoiceNumber" />
        <asp:TemplateColumn HeaderText="Class"><ItemTemplate><asp:TextBox ID="txtClassName" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="AR Account"><ItemTemplate><asp:TextBox ID="txtARAccountName" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ClassID" HeaderText="ClassID" SortExpression="ClassID" />
        <asp:BoundColumn DataField="ARAccountID" HeaderText="ARAccountID" SortExpression="ARAccountID" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="Hdn_viewbyfilter" runat="server" />
    <asp:HiddenField ID="Hdn_postback" runat="server" />
    <asp:HiddenField ID="Hdn_Morefilters" runat="server" />
    <asp:HiddenField ID="Hdn_CheckTemplateChange" runat="server" />
    <asp:HiddenField ID="Hdn_PreviousInvTemplate" runat="server" />
    <asp:HiddenField ID="Hdn_ConvertToPdfFlag" runat="server" />
    <asp:HiddenField ID="hdnMultipleSelected" runat="server" Value="0" />
    <asp:HiddenField ID="hdnAttachMultiple" runat="server" />
    <asp:HiddenField ID="hdnSelectedProjects" runat="server" />
    <asp:HiddenField ID="hdnSelectedInvoices" runat="server" />
    <asp:HiddenField ID="hdnSelectedCG" runat="server" />
    <asp:HiddenField ID="hdnSelectedClient" runat="server" />
    <asp:HiddenField ID="hdnSelectedPM" runat="server" />
    <asp:HiddenField ID="hdnSelectedPG" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
