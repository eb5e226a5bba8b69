<%@ Page Inherits="WebSuite.TEDetails" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="gridTD" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="LinkReturn" />
    <asp:TextBox ID="txtTEMemo" runat="server" />
    <asp:Label ID="lblTEMemo" runat="server" />
    <asp:TextBox ID="txtSmallestTimeIncrement" runat="server" />
  </form>
</body>
</html>
