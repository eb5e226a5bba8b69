<%@ Page Inherits="WebSuite.frmComp" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="FormCompany" runat="server" enctype="multipart/form-data">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkAdd" runat="server" Text="Add" />
      <asp:LinkButton ID="lnkRemove" runat="server" Text="Remove" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkLicense" runat="server" Text="License" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:Label ID="lblCompName" runat="server" Text="Company Name:" />
      <asp:TextBox ID="txtCompName" runat="server" /><br />
      <asp:Label ID="lblAddress" runat="server" Text="Address:" />
      <asp:TextBox ID="txtAddress" runat="server" /><br />
      Address line 2
      <asp:TextBox ID="txtAddress2" runat="server" /><br />
      <asp:Label ID="lblcity" runat="server" Text="City:" />
      <asp:TextBox ID="txtCity" runat="server" /><br />
      <asp:Label ID="lblState" runat="server" Text="State:" />
      <asp:TextBox ID="txtState" runat="server" /><br />
      <asp:Label ID="lblZip" runat="server" Text="Zip:" />
      <asp:TextBox ID="txtZip" runat="server" /><br />
      <asp:Label ID="lblCountry" runat="server" Text="Country:" />
      <asp:TextBox ID="txtCountry" runat="server" /><br />
      <asp:Label ID="lblPhone" runat="server" Text="Phone:" />
      <asp:TextBox ID="txtPhone" runat="server" /><br />
      <asp:Label ID="lblFax" runat="server" Text="Fax:" />
      <asp:TextBox ID="txtFax" runat="server" /><br />
      <asp:Label ID="lblEmpEmail" runat="server" Text="E-mail:" />
      <asp:TextBox ID="txtEmail" runat="server" /><br />
      <asp:Label ID="lblWeb" runat="server" Text="Web:" />
      <asp:TextBox ID="txtweb" runat="server" /><br />
      <asp:Label ID="lblTaxID" runat="server" Text="Tax ID:" />
      <asp:TextBox ID="txtTaxID" runat="server" /><br />
      <asp:Label ID="lblEmployee" runat="server" Text="Employer ID:" />
      <asp:TextBox ID="txtEmpID" runat="server" /><br />
      <asp:Label ID="lblHomeCurrency" runat="server" Text="Home Currency:" />
      <asp:DropDownList ID="ddHomeCurrency" runat="server" /><br />
      <asp:Label ID="lblCustom1" runat="server" Text="Custom 1:" />
      <asp:TextBox ID="txtCust1" runat="server" style="top:24px;left:0px;width:150px;" /><br />
      <asp:Label ID="lblCustom2" runat="server" Text="Custom 2:" />
      <asp:TextBox ID="txtCust2" runat="server" style="top:48px;left:0px;width:150px;" /><br />
      <asp:Label ID="lblCustom3" runat="server" Text="Custom 3:" />
      <asp:TextBox ID="txtCust3" runat="server" style="top:72px;left:0px;width:150px;" /><br />
      <asp:Label ID="lblCustom4" runat="server" Text="Custom 4:" />
      <asp:TextBox ID="txtCust4" runat="server" style="top:96px;left:0px;width:150px;" /><br />
      <asp:Label ID="lblCustom5" runat="server" Text="Custom 5:" />
      <asp:TextBox ID="txtcust5" runat="server" style="top:120px;left:0px;width:150px;" /><br />
      <asp:Label ID="Label13" runat="server" Text="Message on Invoice:" />
      <asp:TextBox ID="txtMsgOnInvoice" runat="server" /><br />
      <asp:ImageButton ID="btnImgApply" runat="server" AlternateText="Apply" /><br />
      <asp:Label ID="Label19" runat="server" />
      <asp:Label ID="lblLogo" runat="server" Text="Logo:" />
      <asp:Label ID="Label1" runat="server" />
    <asp:Panel ID="pnlLogo" runat="server">
          <asp:Image ID="LogoPic" runat="server" />
    </asp:Panel>
      <asp:Label ID="Label2" runat="server" Text="Main Service Tax:" />
      <asp:TextBox ID="txtMST" runat="server" />
      <asp:Label ID="Label4" runat="server" Text="%" /><br />
      <asp:Label ID="Label3" runat="server" Text="Main Expense Tax:" />
      <asp:TextBox ID="txtMET" runat="server" />
      <asp:Label ID="Label5" runat="server" Text="%" /><br />
      <asp:Label ID="Label6" runat="server" Text="Fiscal Year Start:" />
      <asp:TextBox ID="txtStartDate" runat="server" /><br />
      <asp:Label ID="Label8" runat="server" Text="Fiscal Year End:" />
      <asp:TextBox ID="txtEndDate" runat="server" /><br />
      <asp:Label ID="Label7" runat="server" Text="Closing Date:" />
      <asp:TextBox ID="txtClosingDate" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="conformationPanel" runat="server" style="position:absolute;top:550px;left:12px">
      <asp:Label ID="lblconformationText" runat="server" Text="Set this message on invoice for clients and projects: Yes for those that have none, Yes to all for every one." />
      <asp:Button ID="btnYes" runat="server" Text="Yes" />
      <asp:Button ID="btnYesToAll" runat="server" Text="Yes to all" />
      <asp:Button ID="btnNo" runat="server" Text="No" />
    </asp:Panel>
    <asp:Panel ID="PanelAlert" runat="server" Visible="false">
      <asp:Label ID="lblTextDesc" runat="server" Text="The licence is registered to the company name: changing it needs a new licence key. Do you want to continue?" />
      <asp:Button ID="cmdPnlOk" runat="server" Text="OK" />
      <asp:Button ID="cmdPnlCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="pnlAddLogo" runat="server" style="display:none">
      <asp:Label ID="Label10" runat="server" Text="Logo file (.bmp or .jpg):" />
      <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
      <asp:Button ID="cmdAddLogo" runat="server" Text="Add logo" />
      <input type="file" id="myFile" runat="server" />
    </asp:Panel>
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    Closing date password
    <asp:TextBox ID="txtClosingDatePassword" runat="server" />
    <asp:Button ID="btnClosingDateOk" runat="server" Text="OK" />
    <asp:Button ID="btnClose" runat="server" Text="Close" />
    <asp:HiddenField ID="hdnSaveClosingDate" runat="server" Value="True" />
  </form>
</body>
</html>
