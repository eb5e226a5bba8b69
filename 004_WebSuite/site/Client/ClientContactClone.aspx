<%@ Page Inherits="WebSuite.ClientContactClone" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title id="title1" runat="server">Client Contact</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="Clone from:" /> <asp:TextBox ID="txtcClientConID" runat="server" /> <asp:Image ID="imgListCli" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Clone to:" /> <asp:TextBox ID="txtCloneID" runat="server" /><br />
  </form>
</body>
</html>
