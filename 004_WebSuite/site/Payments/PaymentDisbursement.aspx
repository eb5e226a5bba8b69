<%@ Page AutoEventWireup="false" Inherits="WebSuite.PaymentDisbursement" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:Label ID="Label11" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="pnlTotal" runat="server">
      <asp:Label ID="lblIvoiceNo" runat="server" Text="Invoice" />
      <asp:Label ID="lblIvoiceNoDisplay" runat="server" /><br />
      <asp:Label ID="lblAmountAvailable" runat="server" Text="Amount Applied" />
      <asp:Label ID="lblAmountAppliedDisplay" runat="server" /><br />
      <asp:Label ID="lblUnusedPayment" runat="server" Text="Unused Payment" />
      <asp:Label ID="lblUnusedPaymentDisplay" runat="server" /><br />
      <asp:Label ID="lblTotalUnPaidServices" runat="server" Text="Unpaid Services" />
      <asp:Label ID="lblTotalUnPaidServicesDisplay" runat="server" /><br />
      <asp:Label ID="lblTotalUnPaidExpenses" runat="server" Text="Unpaid Expenses" />
      <asp:Label ID="lblTotalUnPaidExpensesDisplay" runat="server" /><br />
      <asp:Label ID="lblApplyToServices" runat="server" Text="Apply to Services" />
      <asp:TextBox ID="txtApplyToServices" runat="server" />
      <asp:Button ID="btnApplyServices" runat="server" Text="Apply to Services" /><br />
      <asp:Label ID="lblApplyToExpenses" runat="server" Text="Apply to Expenses" />
      <asp:TextBox ID="txtApplyToExpenses" runat="server" />
      <asp:Button ID="btnApplyExpenses" runat="server" Text="Apply to Expenses" />
    </asp:Panel>
    <asp:DataGrid ID="gridDetails" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True">
      <Columns>
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:Image ID="imgType" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" />
        <asp:BoundColumn DataField="Date" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ActExpID" HeaderText="Activity/Expense" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" />
        <asp:TemplateColumn HeaderText="Amount">
          <ItemTemplate>
            <asp:Label ID="lblAmount" runat="server" />
          </ItemTemplate>
          <FooterTemplate>
            <asp:Label ID="lblAmountFooter" runat="server" />
          </FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Paid">
          <ItemTemplate>
            <asp:Label ID="lblPaid" runat="server" />
          </ItemTemplate>
          <FooterTemplate>
            <asp:Label ID="lblPaidFooter" runat="server" />
          </FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Balance">
          <ItemTemplate>
            <asp:Label ID="lblBalance" runat="server" />
          </ItemTemplate>
          <FooterTemplate>
            <asp:Label ID="lblBalanceFooter" runat="server" />
          </FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Apply">
          <ItemTemplate>
            <asp:CheckBox ID="chkApply" runat="server" Checked='<%# Convert.ToDouble(Eval("Apply")) != 0 %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Amount Applied">
          <ItemTemplate>
            <asp:TextBox ID="AmountApplied" runat="server" Text='<%# Eval("AmountApplied") %>' />
          </ItemTemplate>
          <FooterTemplate>
            <asp:Label ID="lblAmountAppliedFooter" runat="server" />
          </FooterTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="Inv #" HeaderText="Invoice" />
        <asp:BoundColumn DataField="Type" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <input type="hidden" id="hdnPaymentMethod" runat="server" />
  </form>
</body>
</html>
