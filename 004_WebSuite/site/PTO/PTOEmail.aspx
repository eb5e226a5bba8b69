<%@ Page Inherits="WebSuite.PTO_PTOEmail" AutoEventWireup="false" %>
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
    <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="Panel1" runat="server">
    <asp:Label ID="lblTo" runat="server" Text="To" /> <asp:TextBox ID="txtTo" runat="server" /><br />
    <asp:Label ID="lblBody" runat="server" Text="Message" /> <textarea id="txtAreaBody" runat="server"></textarea><br />
    </asp:Panel>
  </form>
</body>
</html>
