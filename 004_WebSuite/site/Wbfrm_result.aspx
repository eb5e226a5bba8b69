<%@ Page Inherits="WebSuite.Wbfrm_result" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Find Results</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:LinkButton ID="lnkNewSearch" runat="server" Text="New Search" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Label ID="lblStatus" runat="server" />
    <asp:DataGrid ID="gridResult" runat="server" AutoGenerateColumns="True" />
  </form>
</body>
</html>
