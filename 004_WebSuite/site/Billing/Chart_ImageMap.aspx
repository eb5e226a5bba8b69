<%@ Page Inherits="WebSuite.Billing_Chart_ImageMap" AutoEventWireup="false" %>
<%@ Register Assembly="Stubs" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Billing</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Chart ID="cht_Billing" runat="server">
      <ChartAreas>
        <asp:ChartArea Name="ChartArea1" />
      </ChartAreas>
    </asp:Chart>
  </form>
</body>
</html>
