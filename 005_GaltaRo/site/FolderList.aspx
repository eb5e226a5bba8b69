<%@ Page AutoEventWireup="false" Inherits="WebSuite.FolderList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title>
  <script type="text/javascript" src="_JSScript/ReportCenter.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="LinkButton1" runat="server" />
    <asp:TreeView ID="tv" runat="server" />
  </form>
</body>
</html>
