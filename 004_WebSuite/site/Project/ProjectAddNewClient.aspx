<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectAddNewClient" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Add New Client</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Panel ID="pnlNewClient" runat="server" />
    <asp:Label ID="lblClinetID" runat="server" />
    <asp:Label ID="lblCompany" runat="server" />
    <asp:Label ID="lblManager" runat="server" />
    <asp:TextBox ID="txtCliCom" runat="server" />
    <asp:TextBox ID="txtCliID" runat="server" />
    <asp:Label ID="lblInfoHeader" runat="server" />
    <asp:TextBox ID="txtMangr" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:LinkButton ID="lnklistClient" runat="server" Text="listClient" />
  </form>
</body>
</html>
