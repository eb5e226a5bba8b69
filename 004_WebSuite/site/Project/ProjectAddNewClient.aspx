<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectAddNewClient" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Add New Client</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkOk" runat="server" Text="OK" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="pnlNewClient" runat="server">
      <asp:Label ID="lblInfoHeader" runat="server" /><br />
      <asp:Label ID="lblClinetID" runat="server" Text="Client ID:" /> <asp:TextBox ID="txtCliID" runat="server" /><asp:LinkButton ID="lnklistClient" runat="server" Text="Client List..." /><br />
      <asp:Label ID="lblCompany" runat="server" Text="Company:" /> <asp:TextBox ID="txtCliCom" runat="server" /><br />
      <asp:Label ID="lblManager" runat="server" Text="Client Mgr:" /> <asp:TextBox ID="txtMangr" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
    </asp:Panel>
</form>
</body>
</html>
