<%@ Page Inherits="WebSuite.RedirectPage" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Session Expired</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
</body>
</html>
