<%@ Page AutoEventWireup="false" Inherits="WebSuite.Client_ClientContact" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Client Contact</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:TextBox ID="txtClientID" runat="server" AutoPostBack="True" />
    <asp:DataGrid ID="gridContact" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn HeaderText="ID"><ItemTemplate><asp:LinkButton ID="lnk_CliConID" runat="server" CommandName="SelectRow" CommandArgument='<%# Eval("CliConID") %>' Text='<%# Eval("CliConID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
        <asp:BoundColumn DataField="CliConFName" HeaderText="First Name" />
        <asp:BoundColumn DataField="CliConLName" HeaderText="Last Name" />
        <asp:BoundColumn DataField="CliConWPhone" HeaderText="Work Phone" />
        <asp:BoundColumn DataField="CliConEmail" HeaderText="Email" />
        <asp:BoundColumn DataField="CliConMain" HeaderText="Main" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="DeleteRow" CommandArgument='<%# Eval("CliConID") %>' Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:TextBox ID="txtCliConID" runat="server" />
    <asp:CheckBox ID="chkMain" runat="server" Text="Main" />
    <asp:TextBox ID="txtSalutation" runat="server" />
    <asp:TextBox ID="txtFName" runat="server" />
    <asp:TextBox ID="txtMI" runat="server" />
    <asp:TextBox ID="txtLName" runat="server" />
    <asp:TextBox ID="txtTitle" runat="server" />
    <asp:TextBox ID="txtCompany" runat="server" />
    <asp:TextBox ID="txtDept" runat="server" />
    <asp:TextBox ID="txtStreet" runat="server" />
    <asp:TextBox ID="txtStreet2" runat="server" />
    <asp:TextBox ID="txtCity" runat="server" />
    <asp:TextBox ID="txtState" runat="server" />
    <asp:TextBox ID="txtZip" runat="server" />
    <asp:TextBox ID="txtCountry" runat="server" />
    <asp:TextBox ID="txtWPhone" runat="server" />
    <asp:TextBox ID="txtExt" runat="server" />
    <asp:TextBox ID="txtWFax" runat="server" />
    <asp:TextBox ID="txtHPhone" runat="server" />
    <asp:TextBox ID="txtHFax" runat="server" />
    <asp:TextBox ID="txtMobile" runat="server" />
    <asp:TextBox ID="txtPager" runat="server" />
    <asp:TextBox ID="txtEmail" runat="server" />
    <asp:TextBox ID="TxtOther1" runat="server" />
    <asp:TextBox ID="TxtOther2" runat="server" />
    <asp:TextBox ID="TxtOther3" runat="server" />
  </form>
</body>
</html>
