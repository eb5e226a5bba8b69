<%@ Page AutoEventWireup="false" Inherits="WebSuite.changePwd" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTop" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="pnlMiddle" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="User ID" />
    <asp:TextBox ID="txtID" runat="server" /><br />
    <asp:Label ID="lblOldPwd" runat="server" Text="Old password" />
    <asp:TextBox ID="txtPW" runat="server" TextMode="Password" /><br />
    <asp:Label ID="lblNewPwd" runat="server" Text="New password" />
    <asp:TextBox ID="txtNewPwd" runat="server" TextMode="Password" /><br />
    <asp:Label ID="lblConfirmPwd" runat="server" Text="Confirm new password" />
    <asp:TextBox ID="txtConfirmPwd" runat="server" TextMode="Password" /><br />
    <asp:Label ID="lblStatus" runat="server" />
    <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
  </form>
</body>
</html>
