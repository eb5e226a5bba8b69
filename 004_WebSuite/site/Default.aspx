<%@ Page AutoEventWireup="false" Inherits="WebSuite.wbFrmLogin" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Web Suite - Login</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <asp:Label ID="lblVersion" runat="server" />
  <form id="Form1" runat="server">
    <asp:Label ID="txtMessage" runat="server" />
    <asp:Panel ID="pnlLogin" runat="server">
      <asp:Panel ID="Panel2" runat="server">
        <asp:Label ID="Label3" runat="server" Text="Login" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      </asp:Panel>
      <p><asp:Label ID="lblLoginCompany" runat="server" /></p>
      <p><label for="txtID">User ID</label> <asp:TextBox ID="txtID" runat="server" /></p>
      <p><label for="txtPW">Password</label> <asp:TextBox ID="txtPW" runat="server" TextMode="Password" /></p>
      <p>
        <asp:LinkButton ID="lnkStartUpOptions" runat="server" Text="Company File Options" />
        <asp:LinkButton ID="cmdOK" runat="server" Text="Login" />
      </p>
      <p><asp:Label ID="lblStatus" runat="server" /></p>
    </asp:Panel>
    <asp:Panel ID="pnlDisclaimer" runat="server">
      <label for="txtDisclaimer">Disclaimer</label>
      <asp:TextBox ID="txtDisclaimer" runat="server" TextMode="MultiLine" ReadOnly="true" /><br />
      <asp:CheckBox ID="chkDisclaimer" runat="server" Text="I agree" />
    </asp:Panel>
    <asp:Panel ID="pnlEvalAlert" runat="server" Visible="false">
      <asp:Label ID="lblEvalMsg" runat="server" />
      <asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to buy?" />
      <asp:LinkButton ID="lnkLicense" runat="server" Text="Enter licence" />
    </asp:Panel>
    <asp:HiddenField ID="hdnClientDPI" runat="server" />
  </form>
</body>
</html>
