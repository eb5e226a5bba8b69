<%@ Page Inherits="WebSuite.frmCompanyLogo" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Image ID="Image1" runat="server" />
  </form>
</body>
</html>
