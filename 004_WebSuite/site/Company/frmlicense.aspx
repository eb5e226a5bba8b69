<%@ Page Inherits="WebSuite.frmLicense" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>License</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkValidate" runat="server" Text="Validate" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="Label1" runat="server" Text="License and Registration" />
      <asp:Label ID="lblCompName" runat="server" />
      <asp:TextBox ID="txtCompName" runat="server" />
      <asp:Label ID="lblAddress" runat="server" Text="License Key:" />
      <asp:TextBox ID="txtLicKey" runat="server" />
      <asp:Label ID="Label19" runat="server" Text="Registration Key:" />
      <asp:TextBox ID="txtRegKey" runat="server" />
      <asp:Label ID="lblMessage" runat="server" />
    </asp:Panel>
  </form>
</body>
</html>
