<%@ Page Inherits="WebSuite.Billing_InvoiceDetails" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Invoice Details</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="otherfilters" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkViewTimeDetails" runat="server" Text="View Time Details" />
    <asp:LinkButton ID="lnkViewExpenseDetails" runat="server" Text="View Expense Details" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlInvoiceDetails" runat="server" />
    <asp:Label ID="Label6" runat="server" Text="Invoice No." />
    <asp:TextBox ID="lblInvNum" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Date" />
    <asp:TextBox ID="lblinvDate" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Due Date" />
    <asp:TextBox ID="lblDueDate" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="lblProjectID" runat="server" />
    <asp:DropDownList ID="lblProject" runat="server" Visible="False" /><br />
    <asp:Label ID="Label10" runat="server" Text="Terms" />
    <asp:TextBox ID="lblTerms" runat="server" /><br />
    <asp:Label ID="Label11" runat="server" />
    <asp:TextBox ID="lblClientID" runat="server" /><br />
    Project Name <asp:TextBox ID="lblProjectName" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" Text="Contract Type" />
    <asp:TextBox ID="lblType" runat="server" /><br />
    <asp:CheckBox ID="chkPosted" runat="server" Text="Posted" /><br />
    <asp:CheckBox ID="chkEmailed" runat="server" Text="Emailed" /><br />
    <asp:CheckBox ID="chkPrinted" runat="server" Text="Printed" /><br />
    <asp:Label ID="lblSeviceAmt" runat="server" Text="Service Amount" />
    <asp:TextBox ID="lblServiceAmt" runat="server" /><br />
    <asp:Label ID="lblmainexp" runat="server" Text="Main Expense Tax" />
    <asp:TextBox ID="lblMET" runat="server" /><br />
    <asp:Label ID="Label1" runat="server" Text="Service Tax" />
    <asp:TextBox ID="lblServiceTax" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Expense Amount" />
    <asp:TextBox ID="lblExpAmt" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Expense Tax" />
    <asp:TextBox ID="lblExpTax" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="Main Service Tax" />
    <asp:TextBox ID="lblMST" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Outstanding For (days)" />
    <asp:TextBox ID="lblOutstandingFor" runat="server" /><br />
    <asp:Label ID="Label13" runat="server" Text="Retainer Used" />
    <asp:TextBox ID="lblRetainerUsed" runat="server" /><br />
    <asp:Label ID="Label14" runat="server" Text="Credit Applied" />
    <asp:TextBox ID="lblCreditPay" runat="server" /><br />
    <asp:Label ID="Label15" runat="server" Text="Previous Balance" />
    <asp:TextBox ID="lblPreBal" runat="server" /><br />
    <asp:Label ID="Label16" runat="server" Text="Discount" />
    <asp:TextBox ID="lblDiscount" runat="server" /><br />
    <asp:Label ID="Label17" runat="server" Text="Payments Received" />
    <asp:TextBox ID="lblPayRec" runat="server" /><br />
    <asp:Label ID="Label18" runat="server" Text="Invoice Amount" />
    <asp:TextBox ID="lblInvAmt" runat="server" /><br />
    <asp:Label ID="Label19" runat="server" Text="Amount Paid" />
    <asp:TextBox ID="lblAmtPaid" runat="server" /><br />
    <asp:Label ID="Label20" runat="server" Text="Balance Due" />
    <asp:TextBox ID="lblBalDue" runat="server" /><br />
    <asp:Label ID="Label21" runat="server" Text="Approval Status" />
    <asp:Image ID="lblApprovalStatus" runat="server" /><br />
    <asp:Label ID="Label22" runat="server" Text="Approved By" />
    <asp:TextBox ID="lblApprovedBy" runat="server" /><br />
    <asp:DataGrid ID="gridLinkedDocuments" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:BoundColumn />
        <asp:TemplateColumn>
          <ItemTemplate><asp:HyperLink ID="FileLink" runat="server" /><asp:Label ID="txtDescription" runat="server" /></ItemTemplate>
          <EditItemTemplate><asp:HyperLink ID="FileLink" runat="server" /><asp:Label ID="txtDescription" runat="server" /></EditItemTemplate>
          <FooterTemplate><asp:HyperLink ID="FileLink" runat="server" /><asp:Label ID="txtDescription" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
