<%@ Page Inherits="WebSuite.Message_MessageCompose" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Message</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
    <br />
    To
    <asp:TextBox ID="txtTo" runat="server" /><br />
    Message
    <asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" Rows="15" Columns="80" />
  </form>
</body>
</html>
