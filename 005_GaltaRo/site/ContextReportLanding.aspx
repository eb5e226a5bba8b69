<%@ Page AutoEventWireup="false" Inherits="GaltaRo.ContextReportLanding" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title>
  <script type="text/javascript" src="_JSScript/ReportCenter.js"></script>
</head>
<body>
  <form id="form1" runat="server">
  </form>
</body>
</html>
