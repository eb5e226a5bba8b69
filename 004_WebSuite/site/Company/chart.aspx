<%@ Page Inherits="WebSuite.Company_chart_aspx" AutoEventWireup="false" %>
<%@ Register Assembly="Stubs" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Company</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Chart ID="cht_Company" runat="server">
      <ChartAreas>
        <asp:ChartArea Name="ChartArea1" />
      </ChartAreas>
    </asp:Chart>
  </form>
</body>
</html>
