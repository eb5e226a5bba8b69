<%@ Page AutoEventWireup="false" Inherits="WebSuite.Budget_ConvertBudgettoEstimate" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Convert Budget to Estimate</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    Estimate ID: <asp:TextBox ID="txtEstimateID" runat="server" /><br />
    Description: <asp:TextBox ID="txtEstimateDesc" runat="server" /><br />
    <asp:LinkButton ID="lnkNewOk" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
  </form>
</body>
</html>
