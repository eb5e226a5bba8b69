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
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" /><br />
    Client ID: <asp:TextBox ID="txtClientID" runat="server" AutoPostBack="True" /><br />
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
    Contact ID: <asp:TextBox ID="txtCliConID" runat="server" /><br />
    <asp:CheckBox ID="chkMain" runat="server" Text="Main" /><br />
    Salutation: <asp:TextBox ID="txtSalutation" runat="server" /><br />
    First Name: <asp:TextBox ID="txtFName" runat="server" /><br />
    MI: <asp:TextBox ID="txtMI" runat="server" /><br />
    Last Name: <asp:TextBox ID="txtLName" runat="server" /><br />
    Title: <asp:TextBox ID="txtTitle" runat="server" /><br />
    Company: <asp:TextBox ID="txtCompany" runat="server" /><br />
    Department: <asp:TextBox ID="txtDept" runat="server" /><br />
    Street: <asp:TextBox ID="txtStreet" runat="server" /><br />
    Street 2: <asp:TextBox ID="txtStreet2" runat="server" /><br />
    City: <asp:TextBox ID="txtCity" runat="server" /><br />
    State: <asp:TextBox ID="txtState" runat="server" /><br />
    Zip: <asp:TextBox ID="txtZip" runat="server" /><br />
    Country: <asp:TextBox ID="txtCountry" runat="server" /><br />
    Work Phone: <asp:TextBox ID="txtWPhone" runat="server" /><br />
    Ext: <asp:TextBox ID="txtExt" runat="server" /><br />
    Work Fax: <asp:TextBox ID="txtWFax" runat="server" /><br />
    Home Phone: <asp:TextBox ID="txtHPhone" runat="server" /><br />
    Home Fax: <asp:TextBox ID="txtHFax" runat="server" /><br />
    Mobile: <asp:TextBox ID="txtMobile" runat="server" /><br />
    Pager: <asp:TextBox ID="txtPager" runat="server" /><br />
    Email: <asp:TextBox ID="txtEmail" runat="server" /><br />
    Other 1: <asp:TextBox ID="TxtOther1" runat="server" /><br />
    Other 2: <asp:TextBox ID="TxtOther2" runat="server" /><br />
    Other 3: <asp:TextBox ID="TxtOther3" runat="server" /><br />
  </form>
</body>
</html>
