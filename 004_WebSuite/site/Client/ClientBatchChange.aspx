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
    <asp:Label ID="lblApplyChangesTo" runat="server" />
    <asp:RadioButton ID="optClients" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
    <asp:TextBox ID="txtClientSelections" runat="server" />
    <asp:ImageButton ID="Image1" runat="server" AlternateText="..." />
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
    <asp:RadioButton ID="optClientGroup" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
    <asp:TextBox ID="txtClientGroup" runat="server" />
    <asp:Image ID="imgListGroups" runat="server" />
    <asp:Label ID="lblChange" runat="server" />
    <asp:CheckBox ID="chkManager" runat="server" />
    <asp:TextBox ID="txtClientMgr" runat="server" />
    <asp:Image ID="imgListMangr" runat="server" />
    <asp:CheckBox ID="chkClientSince" runat="server" />
    <asp:TextBox ID="txtDateSince" runat="server" />
    <asp:CheckBox ID="chkStatus" runat="server" />
    <asp:DropDownList ID="ddCliStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>InActive</asp:ListItem></asp:DropDownList>
    <div id="Div1" runat="server"></div>
    <asp:Label ID="lblAddressDetails" runat="server" />
    <asp:CheckBox ID="chkCity" runat="server" />
    <asp:TextBox ID="txtClientCity" runat="server" />
    <asp:CheckBox ID="chkClientState" runat="server" />
    <asp:TextBox ID="txtClientState" runat="server" />
    <asp:CheckBox ID="chkClientCountry" runat="server" />
    <asp:TextBox ID="txtClientCountry" runat="server" />
    <asp:CheckBox ID="chkClientZIP" runat="server" />
    <asp:TextBox ID="txtClientZip" runat="server" />
    <asp:Label ID="lblContact" runat="server" />
    <asp:CheckBox ID="chkFirstName" runat="server" />
    <asp:TextBox ID="txtFName" runat="server" />
    <asp:CheckBox ID="chkLastName" runat="server" />
    <asp:TextBox ID="txtLastName" runat="server" />
    <asp:CheckBox ID="chkPhone" runat="server" />
    <asp:TextBox ID="txtContactPhone" runat="server" />
    <asp:CheckBox ID="chkFax" runat="server" />
    <asp:TextBox ID="txtMainConFax" runat="server" />
    <asp:CheckBox ID="chkExt" runat="server" />
    <asp:TextBox ID="txtMainConExt" runat="server" />
    <asp:Label ID="lblChaneOtherSettings" runat="server" />
    <asp:CheckBox ID="chkMI" runat="server" />
    <asp:TextBox ID="txtMI" runat="server" />
    <asp:CheckBox ID="chkSalutation" runat="server" />
    <asp:DropDownList ID="ddSalutation" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkPaymentTerm" runat="server" />
    <asp:DropDownList ID="ddClientTerm" runat="server" />
    <asp:CheckBox ID="chkCurrency" runat="server" />
    <asp:DropDownList ID="ddClientCurrency" runat="server" />
    <asp:CheckBox ID="chkMST" runat="server" />
    <asp:TextBox ID="txtMainServiceTax" runat="server" />
    <asp:CheckBox ID="chkMET" runat="server" />
    <asp:TextBox ID="txtMainExpenseTax" runat="server" />
    <asp:CheckBox ID="chkExemptTaxes" runat="server" />
    <asp:CheckBox ID="chkEmailInvoice" runat="server" />
    <asp:CheckBox ID="chkJointInvoice" runat="server" />
    <asp:CheckBox ID="chkMsgOnInvoices" runat="server" />
    <asp:TextBox ID="txtMsgOnInvoices" runat="server" />
    <asp:CheckBox ID="chkMemo" runat="server" />
    <asp:TextBox ID="txtClientMemo" runat="server" />
    <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem>Append Top</asp:ListItem><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
