<%@ Page Inherits="WebSuite.CurrencyMultiplier" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title id="title1" runat="server">Currency</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:Label ID="Label2" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:DataGrid ID="gridCM" runat="server" AutoGenerateColumns="False">
      <Columns>
      </Columns>
    </asp:DataGrid>
    <asp:LinkButton ID="lnkExchangeRate" runat="server" Text="ExchangeRate" />
  </form>
</body>
</html>
