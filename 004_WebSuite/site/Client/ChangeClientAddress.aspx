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
    <asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="plnMainPanel" runat="server" />
    <asp:Label ID="lblClientID" runat="server" Text="Client ID:" /> <asp:TextBox ID="txtClientID" runat="server" AutoPostBack="True" /> <asp:Image ID="lstClientID" runat="server" /><br />
    <asp:Label ID="Label36" runat="server" Text="Salutation:" /> <asp:DropDownList ID="ddClientSalute" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label37" runat="server" Text="First Name:" /> <asp:TextBox ID="txtFName" runat="server" /><br />
    <asp:Label ID="Label38" runat="server" Text="MI:" /> <asp:TextBox ID="txtMI" runat="server" /><br />
    <asp:Label ID="Label39" runat="server" Text="Last Name:" /> <asp:TextBox ID="txtLastName" runat="server" /><br />
    <asp:Label ID="lblStreet" runat="server" Text="Street:" /> <asp:TextBox ID="txtCliSt1" runat="server" /><br />
    Street 2: <asp:TextBox ID="txtCliSt2" runat="server" /><br />
    <asp:Label ID="LblCity" runat="server" Text="City:" /> <asp:TextBox ID="txtCliCity" runat="server" /><br />
    <asp:Label ID="lblClientState" runat="server" Text="State:" /> <asp:TextBox ID="txtCliState" runat="server" /><br />
    <asp:Label ID="lblClientZip" runat="server" Text="Zip:" /> <asp:TextBox ID="txtCliZip" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Country:" /> <asp:TextBox ID="txtCliCountry" runat="server" /><br />
    <asp:Label ID="LblEmail" runat="server" Text="Email:" /> <asp:TextBox ID="txtCliEmail" runat="server" /><br />
    <asp:Label ID="LblFax" runat="server" Text="Fax:" /> <asp:TextBox ID="txtFax" runat="server" /><br />
    <asp:Label ID="LblMobile" runat="server" Text="Mobile:" /> <asp:TextBox ID="txtCliMobile" runat="server" /><br />
    <asp:Label ID="LblHome" runat="server" Text="Phone:" /> <asp:TextBox ID="txtCliPhone" runat="server" /><br />
    <asp:Label ID="LblWeb" runat="server" Text="Web:" /> <asp:TextBox ID="txtWeb" runat="server" /><br />
  </form>
</body>
</html>
