<%@ Page Inherits="WebSuite.BM_Chart" AutoEventWireup="false" %>
<%@ Register Assembly="Stubs" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Business Management</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Chart ID="cht_BusinessManagement" runat="server">
      <ChartAreas>
        <asp:ChartArea Name="ChartArea1" />
      </ChartAreas>
    </asp:Chart>
  </form>
</body>
</html>
