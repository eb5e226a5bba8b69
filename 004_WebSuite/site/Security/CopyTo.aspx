<%@ Page Inherits="WebSuite.CopyTo" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Copy To</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="Copy security from" />
    <asp:TextBox ID="txtCopyFrom" runat="server" />
    <asp:Image ID="imgList1" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Copy to" />
    <asp:TextBox ID="txtCopyTo" runat="server" />
    <asp:Image ID="imgLst2" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" />
  </form>
</body>
</html>
