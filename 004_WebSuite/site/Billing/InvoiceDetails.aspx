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
    <asp:LinkButton ID="lnkViewTimeDetails" runat="server" Text="ViewTimeDetails" />
    <asp:LinkButton ID="lnkViewExpenseDetails" runat="server" Text="ViewExpenseDetails" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlInvoiceDetails" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="lblInvNum" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="lblinvDate" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="lblDueDate" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="lblProjectID" runat="server" />
    <asp:DropDownList ID="lblProject" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:TextBox ID="lblTerms" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:TextBox ID="lblClientID" runat="server" />
    <asp:TextBox ID="lblProjectName" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:TextBox ID="lblType" runat="server" />
    <asp:CheckBox ID="chkPosted" runat="server" />
    <asp:CheckBox ID="chkEmailed" runat="server" />
    <asp:CheckBox ID="chkPrinted" runat="server" />
    <asp:Label ID="lblSeviceAmt" runat="server" />
    <asp:TextBox ID="lblServiceAmt" runat="server" />
    <asp:Label ID="lblmainexp" runat="server" />
    <asp:TextBox ID="lblMET" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="lblServiceTax" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="lblExpAmt" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="lblExpTax" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="lblMST" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="lblOutstandingFor" runat="server" />
    <asp:Label ID="Label13" runat="server" />
    <asp:TextBox ID="lblRetainerUsed" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:TextBox ID="lblCreditPay" runat="server" />
    <asp:Label ID="Label15" runat="server" />
    <asp:TextBox ID="lblPreBal" runat="server" />
    <asp:Label ID="Label16" runat="server" />
    <asp:TextBox ID="lblDiscount" runat="server" />
    <asp:Label ID="Label17" runat="server" />
    <asp:TextBox ID="lblPayRec" runat="server" />
    <asp:Label ID="Label18" runat="server" />
    <asp:TextBox ID="lblInvAmt" runat="server" />
    <asp:Label ID="Label19" runat="server" />
    <asp:TextBox ID="lblAmtPaid" runat="server" />
    <asp:Label ID="Label20" runat="server" />
    <asp:TextBox ID="lblBalDue" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:Image ID="lblApprovalStatus" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <asp:TextBox ID="lblApprovedBy" runat="server" />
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
