<%@ Page Inherits="RenneLin.ClientBatchChange" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Client Batch Change</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlClientBatchChange" runat="server" />
    <asp:Label ID="lblApplyChangesTo" runat="server" Text="Apply changes to:" /><br />
    <asp:RadioButton ID="optClients" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Client(s):" /><br />
    Selected: <asp:TextBox ID="txtClientSelections" runat="server" /> <asp:ImageButton ID="Image1" runat="server" AlternateText="..." /><br />
    <asp:Panel ID="PanClient" runat="server" />
    <asp:DataGrid ID="gridClient" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ClientID" HeaderText="ID" />
        <asp:BoundColumn DataField="ClientCompany" HeaderText="Company" />
        <asp:BoundColumn DataField="ClientLName" HeaderText="Last Name" />
        <asp:BoundColumn DataField="ClientFName" HeaderText="First Name" />
      </Columns>
    </asp:DataGrid>
    <asp:RadioButton ID="optClientGroup" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Group:" /><br />
    Group: <asp:TextBox ID="txtClientGroup" runat="server" /> <asp:Image ID="imgListGroups" runat="server" /><br />
    <asp:Label ID="lblChange" runat="server" Text="Change:" /><br />
    <asp:CheckBox ID="chkManager" runat="server" Text="Change client manager" /><br />
    Client Manager: <asp:TextBox ID="txtClientMgr" runat="server" /> <asp:Image ID="imgListMangr" runat="server" /><br />
    <asp:CheckBox ID="chkClientSince" runat="server" Text="Change client since" /><br />
    Client Since: <asp:TextBox ID="txtDateSince" runat="server" /><br />
    <asp:CheckBox ID="chkStatus" runat="server" Text="Change status" /><br />
    Status: <asp:DropDownList ID="ddCliStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>InActive</asp:ListItem></asp:DropDownList><br />
    <div id="Div1" runat="server"></div>
    <asp:Label ID="lblAddressDetails" runat="server" Text="Address Details" /><br />
    <asp:CheckBox ID="chkCity" runat="server" Text="Change city" /><br />
    City: <asp:TextBox ID="txtClientCity" runat="server" /><br />
    <asp:CheckBox ID="chkClientState" runat="server" Text="Change state" /><br />
    State: <asp:TextBox ID="txtClientState" runat="server" /><br />
    <asp:CheckBox ID="chkClientCountry" runat="server" Text="Change country" /><br />
    Country: <asp:TextBox ID="txtClientCountry" runat="server" /><br />
    <asp:CheckBox ID="chkClientZIP" runat="server" Text="Change zip" /><br />
    Zip: <asp:TextBox ID="txtClientZip" runat="server" /><br />
    <asp:Label ID="lblContact" runat="server" Text="Main Contact" /><br />
    <asp:CheckBox ID="chkFirstName" runat="server" Text="Change first name" /><br />
    First Name: <asp:TextBox ID="txtFName" runat="server" /><br />
    <asp:CheckBox ID="chkLastName" runat="server" Text="Change last name" /><br />
    Last Name: <asp:TextBox ID="txtLastName" runat="server" /><br />
    <asp:CheckBox ID="chkPhone" runat="server" Text="Change phone" /><br />
    Phone: <asp:TextBox ID="txtContactPhone" runat="server" /><br />
    <asp:CheckBox ID="chkFax" runat="server" Text="Change fax" /><br />
    Fax: <asp:TextBox ID="txtMainConFax" runat="server" /><br />
    <asp:CheckBox ID="chkExt" runat="server" Text="Change extension" /><br />
    Ext: <asp:TextBox ID="txtMainConExt" runat="server" /><br />
    <asp:Label ID="lblChaneOtherSettings" runat="server" Text="Other Settings" /><br />
    <asp:CheckBox ID="chkMI" runat="server" Text="Change middle initial" /><br />
    MI: <asp:TextBox ID="txtMI" runat="server" /><br />
    <asp:CheckBox ID="chkSalutation" runat="server" Text="Change salutation" /><br />
    Salutation: <asp:DropDownList ID="ddSalutation" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkPaymentTerm" runat="server" Text="Change terms" /><br />
    Terms: <asp:DropDownList ID="ddClientTerm" runat="server" /><br />
    <asp:CheckBox ID="chkCurrency" runat="server" Text="Change currency" /><br />
    Currency: <asp:DropDownList ID="ddClientCurrency" runat="server" /><br />
    <asp:CheckBox ID="chkMST" runat="server" Text="Change main service tax" /><br />
    Main Service Tax: <asp:TextBox ID="txtMainServiceTax" runat="server" /><br />
    <asp:CheckBox ID="chkMET" runat="server" Text="Change main expense tax" /><br />
    Main Expense Tax: <asp:TextBox ID="txtMainExpenseTax" runat="server" /><br />
    <asp:CheckBox ID="chkExemptTaxes" runat="server" Text="Exempt from taxes" /><br />
    <asp:CheckBox ID="chkEmailInvoice" runat="server" Text="Email invoice" /><br />
    <asp:CheckBox ID="chkJointInvoice" runat="server" Text="Default to joint invoice" /><br />
    <asp:CheckBox ID="chkMsgOnInvoices" runat="server" Text="Change message on invoices" /><br />
    Message on Invoices: <asp:TextBox ID="txtMsgOnInvoices" runat="server" /><br />
    <asp:CheckBox ID="chkMemo" runat="server" Text="Change memo" /><br />
    Memo: <asp:TextBox ID="txtClientMemo" runat="server" /><br />
    Memo change: <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem>Append Top</asp:ListItem><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
