<%@ Page Inherits="WebSuite.HttpErrorPage" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Error</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <p>The page could not be shown because of an error on the server. Please try again, or go back to the previous page.</p>
  </form>
</body>
</html>
