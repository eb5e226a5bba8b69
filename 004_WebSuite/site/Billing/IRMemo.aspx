<%@ Page AutoEventWireup="false" Inherits="WebSuite.IRMemo" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Invoice Memo</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblTop" runat="server" /><br />
    Memo <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
    <asp:Label ID="Label1" runat="server" Text="2nd Memo" />
    <asp:TextBox ID="txtMemo2" runat="server" TextMode="MultiLine" /><br />
    <asp:Label ID="lblProjectID" runat="server" Visible="False" />
    <asp:DropDownList ID="cmbProjectID" runat="server" Visible="False" /><br />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="LnkClose" runat="server" Text="Close" />
  </form>
</body>
</html>
