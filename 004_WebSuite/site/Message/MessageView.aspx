<%@ Page Inherits="WebSuite.Message_MessageView" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Message</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="MessageViewForm" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkComposeMessage" runat="server" Text="Compose" />
      <asp:LinkButton ID="lnkReply" runat="server" Text="Reply" />
      <asp:LinkButton ID="lnkForward" runat="server" Text="Forward" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkLinkFile" runat="server" Text="Link File" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:LinkButton ID="lnkInbox" runat="server" Text="Inbox" PostBackUrl="MessageList.aspx" />
      <asp:LinkButton ID="lnkSendItem" runat="server" Text="Sent Items" PostBackUrl="MessageList.aspx?List=SendItem" />
    </asp:Panel>
    <asp:Panel ID="Panel3" runat="server">
      <asp:Label ID="Label1" runat="server" Text="From:" />
      <asp:TextBox ID="txtFromID" runat="server" ReadOnly="True" /><br />
      Message
      <asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" ReadOnly="True" Rows="15" Columns="80" />
    </asp:Panel>
  </form>
</body>
</html>
