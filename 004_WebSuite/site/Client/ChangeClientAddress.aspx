<%@ Page AutoEventWireup="false" Inherits="WebSuite.Client_ChangeClientAddress" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel2" runat="server" />
    <asp:LinkButton ID="lnkNewHelp" runat="server" Text="NewHelp" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="plnMainPanel" runat="server" />
    <asp:Label ID="lblClientID" runat="server" />
    <asp:TextBox ID="txtClientID" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstClientID" runat="server" />
    <asp:Label ID="Label36" runat="server" />
    <asp:DropDownList ID="ddClientSalute" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label37" runat="server" />
    <asp:TextBox ID="txtFName" runat="server" />
    <asp:Label ID="Label38" runat="server" />
    <asp:TextBox ID="txtMI" runat="server" />
    <asp:Label ID="Label39" runat="server" />
    <asp:TextBox ID="txtLastName" runat="server" />
    <asp:Label ID="lblStreet" runat="server" />
    <asp:TextBox ID="txtCliSt1" runat="server" />
    <asp:TextBox ID="txtCliSt2" runat="server" />
    <asp:Label ID="LblCity" runat="server" />
    <asp:TextBox ID="txtCliCity" runat="server" />
    <asp:Label ID="lblClientState" runat="server" />
    <asp:TextBox ID="txtCliState" runat="server" />
    <asp:Label ID="lblClientZip" runat="server" />
    <asp:TextBox ID="txtCliZip" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="txtCliCountry" runat="server" />
    <asp:Label ID="LblEmail" runat="server" />
    <asp:TextBox ID="txtCliEmail" runat="server" />
    <asp:Label ID="LblFax" runat="server" />
    <asp:TextBox ID="txtFax" runat="server" />
    <asp:Label ID="LblMobile" runat="server" />
    <asp:TextBox ID="txtCliMobile" runat="server" />
    <asp:Label ID="LblHome" runat="server" />
    <asp:TextBox ID="txtCliPhone" runat="server" />
    <asp:TextBox ID="txtWeb" runat="server" />
    <asp:Label ID="LblWeb" runat="server" />
  </form>
</body>
</html>
