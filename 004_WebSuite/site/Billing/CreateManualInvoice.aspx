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
    <asp:LinkButton ID="ProcessAndPreview" runat="server" Text="ProcessAndPreview" />
    <asp:Panel ID="pnlOpeningBalance" runat="server">
    <asp:Label ID="Label11" runat="server" />
    <asp:Label ID="lblDateAsof" runat="server" />
    <asp:TextBox ID="txtDateAsof" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:Label ID="lblservicebilled" runat="server" />
    <asp:TextBox ID="txtservicebilled" runat="server" />
    <asp:Label ID="lblservicetaxbilled" runat="server" />
    <asp:TextBox ID="txtservicetaxbilled" runat="server" />
    <asp:Label ID="lblmstbilled" runat="server" />
    <asp:TextBox ID="txtmstbilled" runat="server" />
    <asp:Label ID="Label13" runat="server" />
    <asp:Label ID="lblexpensebilled" runat="server" />
    <asp:TextBox ID="txtexpensebilled" runat="server" />
    <asp:Label ID="lblexpensetaxbilled" runat="server" />
    <asp:TextBox ID="txtexpensetaxbilled" runat="server" />
    <asp:Label ID="lblmetbilled" runat="server" />
    <asp:TextBox ID="txtmetbilled" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:Label ID="lbldiscountsapplied" runat="server" />
    <asp:TextBox ID="txtdiscountsapplied" runat="server" />
    <asp:Label ID="lblpaid" runat="server" />
    <asp:TextBox ID="txtpaid" runat="server" />
    <asp:Label ID="lblretainerreceived" runat="server" />
    <asp:TextBox ID="txtretainerreceived" runat="server" />
    <asp:Label ID="lblretainerapplied" runat="server" />
    <asp:TextBox ID="txtretainerapplied" runat="server" />
    <asp:Label ID="lblBBF" runat="server" />
    <asp:TextBox ID="txtBBF" runat="server" />
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
