<%@ Page AutoEventWireup="false" Inherits="WebSuite.PaymentDisbursement" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Label ID="Label11" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:Panel ID="pnlTotal" runat="server" />
    <asp:Label ID="lblIvoiceNo" runat="server" />
    <asp:Label ID="lblIvoiceNoDisplay" runat="server" />
    <asp:Label ID="lblAmountAvailable" runat="server" />
    <asp:Label ID="lblAmountAppliedDisplay" runat="server" />
    <asp:Label ID="lblUnusedPayment" runat="server" />
    <asp:Label ID="lblUnusedPaymentDisplay" runat="server" />
    <asp:Label ID="lblTotalUnPaidServices" runat="server" />
    <asp:Label ID="lblTotalUnPaidServicesDisplay" runat="server" />
    <asp:Label ID="lblTotalUnPaidExpenses" runat="server" />
    <asp:Label ID="lblTotalUnPaidExpensesDisplay" runat="server" />
    <asp:Label ID="lblApplyToServices" runat="server" />
    <asp:TextBox ID="txtApplyToServices" runat="server" />
    <asp:Label ID="lblApplyToExpenses" runat="server" />
    <asp:TextBox ID="txtApplyToExpenses" runat="server" />
    <asp:Button ID="btnApplyServices" runat="server" />
    <asp:Button ID="btnApplyExpenses" runat="server" />
    <asp:DataGrid ID="gridDetails" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
      </Columns>
    </asp:DataGrid>
    <input type="hidden" id="hdnPaymentMethod" runat="server" />
  </form>
</body>
</html>
