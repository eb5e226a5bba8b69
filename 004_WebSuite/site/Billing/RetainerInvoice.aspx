<%@ Page AutoEventWireup="false" Inherits="WebSuite.Billing_RetainerInvoice" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
    <asp:LinkButton ID="lnkPayment" runat="server" Text="Payment" />
    <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkRetainerInvoice1" runat="server" Text="Print Retainer Invoice" />
    <asp:LinkButton ID="lnkRetainerInvoice2" runat="server" Text="Print Retainer Invoice with Memo" />
    <asp:LinkButton ID="lnkRetainerInvoice3" runat="server" Text="Print Retainer Invoice (Template-2)" />
    <asp:LinkButton ID="lnkRetainerInvoiceEmail1" runat="server" Text="Email Retainer Invoice" />
    <asp:LinkButton ID="lnkRetainerInvoiceEmail2" runat="server" Text="Email Retainer Invoice with Memo" />
    <asp:LinkButton ID="lnkRetainerInvoiceEmail3" runat="server" Text="Email Retainer Invoice (Template-2)" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblDate" runat="server" Text="Date" />
    <asp:TextBox ID="txtDate" runat="server" /><br />
    <asp:Label ID="lblInvoice" runat="server" Text="Invoice No." />
    <asp:TextBox ID="txtInvoiceNo" runat="server" /><br />
    <asp:Label ID="lblProject" runat="server" />
    <asp:TextBox ID="txtProjectID" runat="server" />
    <asp:Image ID="lnkList" runat="server" /><br />
    <asp:Label ID="lblRetainerAmount" runat="server" Text="Retainer Amount" />
    <asp:TextBox ID="txtRetainerAmount" runat="server" /><br />
    <asp:Label ID="lblAddress" runat="server" />
    <asp:TextBox ID="txtAddress" runat="server" />
    <asp:LinkButton ID="lnkChangeClientAddress" runat="server" Text="Change Client Address" /><br />
    <asp:Label ID="lblDescription" runat="server" Text="Description" />
    <asp:TextBox ID="txtDescription" runat="server" /><br />
    <asp:Label ID="lblRetainerInvoiceFor" runat="server" Text="Retainer Invoice For" />
    <asp:DropDownList ID="ddRetainerInvoiceFor" runat="server" /><br />
    <asp:DataGrid ID="gridRI" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="TransactionID" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
        <asp:BoundColumn DataField="TransactionMemo" HeaderText="Description" />
        <asp:BoundColumn DataField="PayDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="TransactionInvBillAmt" HeaderText="Invoiced" />
        <asp:BoundColumn DataField="TransactionPayAmtApplied" HeaderText="Received" />
        <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice No." />
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgEdit" runat="server" CommandName="Select" ToolTip="Edit" AlternateText="Edit" /><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" ToolTip="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="PostBackHiddenField" runat="server" />
    <asp:HiddenField ID="HiddenFieldClientID" runat="server" />
  </form>
</body>
</html>
