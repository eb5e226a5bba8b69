<%@ Page AutoEventWireup="false" Inherits="WebSuite.Billing_MemorizedInvoicesList" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Memorized Invoices</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkExportToExcel" runat="server" Text="Export to Excel" />
    <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:DataGrid ID="gridMI" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="RecurringID" Visible="False" />
        <asp:TemplateColumn HeaderText="Process"><ItemTemplate><asp:CheckBox ID="chkB" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="InvoiceNumber" HeaderText="Invoice" />
        <asp:BoundColumn DataField="ProjID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
        <asp:BoundColumn DataField="RecurringName" HeaderText="Name" />
        <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:Image ID="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Frequency" HeaderText="Frequency" />
        <asp:BoundColumn DataField="ScheduledDate" HeaderText="Scheduled Date" DataFormatString="{0:d}" />
        <asp:TemplateColumn HeaderText="Draft"><ItemTemplate><asp:CheckBox ID="chkDraft" runat="server" Checked='<%# Convert.ToString(Eval("ProcessAsDraft")) == "True" || Convert.ToString(Eval("ProcessAsDraft")) == "-1" || Convert.ToString(Eval("ProcessAsDraft")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="BQTableID" Visible="False" />
        <asp:BoundColumn DataField="AlertType" Visible="False" />
        <asp:BoundColumn DataField="TransactionOption" Visible="False" />
        <asp:BoundColumn DataField="NextInvNo" Visible="False" />
        <asp:BoundColumn DataField="RecMemo" Visible="False" />
        <asp:BoundColumn DataField="UseMemoOnInvoice" Visible="False" />
        <asp:BoundColumn DataField="FrequencyCounter" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="PnlConfirmPanel" runat="server" Visible="False">
    <asp:Label ID="lblConfirm" runat="server" />
    <asp:Button ID="btnYesConfirm" runat="server" Text="Yes" />
    <asp:Button ID="btnNoConfirm" runat="server" Text="No" />
    </asp:Panel>
  </form>
</body>
</html>
