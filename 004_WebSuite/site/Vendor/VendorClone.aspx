<%@ Page Inherits="WebSuite.VendorClone" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="Clone from:" /> <asp:TextBox ID="txtEmpClone" runat="server" /> <asp:Image ID="imgList" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Clone to:" /> <asp:TextBox ID="txtCloneID" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" />
  </form>
</body>
</html>
