<%@ Page Inherits="WebSuite.FileAttach_SelectedLinkedDocuments" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Linked Documents</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlCommands" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:TreeView ID="TreeView1" runat="server" ShowCheckBoxes="Leaf" />
  </form>
</body>
</html>
