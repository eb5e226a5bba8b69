<%@ Page Inherits="WebSuite.HelpSearch" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Help Search</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
  </form>
</body>
</html>
