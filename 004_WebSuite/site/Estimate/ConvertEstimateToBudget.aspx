<%@ Page AutoEventWireup="false" Inherits="WebSuite.Estimate_ConvertEstimateToBudget" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Convert Estimate to Budget</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="lblEstimateID" runat="server" Text="Budget ID:" /> <asp:TextBox ID="txtBudgetID" runat="server" /><br />
      <asp:Label ID="lblEstimateDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtBudgetDesc" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkNewOk" runat="server" Text="OK" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    </asp:Panel>
  </form>
</body>
</html>
