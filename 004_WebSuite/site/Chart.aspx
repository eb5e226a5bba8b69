<%@ Page Inherits="WebSuite.Chart" AutoEventWireup="false" %>
<%@ Register Assembly="Stubs" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Chart</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Chart ID="Chart2" runat="server">
      <Series>
        <asp:Series Name="PTETOTAL" />
        <asp:Series Name="NTETOTAL" />
      </Series>
    </asp:Chart>
  </form>
</body>
</html>
