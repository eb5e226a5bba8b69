<%@ Page AutoEventWireup="false" Inherits="WebSuite.CreateManualInvoice" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Create Manual Invoice</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
    <asp:LinkButton ID="ProcessAndPreview" runat="server" Text="Process and Preview" />
    <asp:Panel ID="pnlOpeningBalance" runat="server">
    <asp:Label ID="Label11" runat="server" Text="Opening Balance" /><br />
    <asp:Label ID="lblDateAsof" runat="server" Text="As of Date" />
    <asp:TextBox ID="txtDateAsof" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" Text="Services" /><br />
    <asp:Label ID="lblservicebilled" runat="server" Text="Service Billed" />
    <asp:TextBox ID="txtservicebilled" runat="server" /><br />
    <asp:Label ID="lblservicetaxbilled" runat="server" Text="Service Tax Billed" />
    <asp:TextBox ID="txtservicetaxbilled" runat="server" /><br />
    <asp:Label ID="lblmstbilled" runat="server" Text="Main Service Tax Billed" />
    <asp:TextBox ID="txtmstbilled" runat="server" /><br />
    <asp:Label ID="Label13" runat="server" Text="Expenses" /><br />
    <asp:Label ID="lblexpensebilled" runat="server" Text="Expense Billed" />
    <asp:TextBox ID="txtexpensebilled" runat="server" /><br />
    <asp:Label ID="lblexpensetaxbilled" runat="server" Text="Expense Tax Billed" />
    <asp:TextBox ID="txtexpensetaxbilled" runat="server" /><br />
    <asp:Label ID="lblmetbilled" runat="server" Text="Main Expense Tax Billed" />
    <asp:TextBox ID="txtmetbilled" runat="server" /><br />
    <asp:Label ID="Label14" runat="server" Text="Payments and Retainers" /><br />
    <asp:Label ID="lbldiscountsapplied" runat="server" Text="Discounts Applied" />
    <asp:TextBox ID="txtdiscountsapplied" runat="server" /><br />
    <asp:Label ID="lblpaid" runat="server" Text="Paid" />
    <asp:TextBox ID="txtpaid" runat="server" /><br />
    <asp:Label ID="lblretainerreceived" runat="server" Text="Retainer Received" />
    <asp:TextBox ID="txtretainerreceived" runat="server" /><br />
    <asp:Label ID="lblretainerapplied" runat="server" Text="Retainer Applied" />
    <asp:TextBox ID="txtretainerapplied" runat="server" /><br />
    <asp:Label ID="lblBBF" runat="server" Text="Balance Brought Forward" />
    <asp:TextBox ID="txtBBF" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
