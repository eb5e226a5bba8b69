<%@ Page Inherits="WebSuite.ExpDetails" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Details</title>
</head>
<body>
  <form id="Form2" runat="server">
    <asp:DataGrid ID="gridED" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:TextBox ID="txtELMemo" runat="server" />
    <asp:Label ID="lblELMemo" runat="server" />
  </form>
</body>
</html>
