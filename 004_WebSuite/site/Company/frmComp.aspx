<%@ Page Inherits="WebSuite.frmComp" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="FormCompany" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkAdd" runat="server" Text="Add" />
    <asp:LinkButton ID="lnkRemove" runat="server" Text="Remove" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkLicense" runat="server" Text="License" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Label ID="lblCompName" runat="server" />
    <asp:TextBox ID="txtCompName" runat="server" />
    <asp:Label ID="lblAddress" runat="server" />
    <asp:TextBox ID="txtAddress" runat="server" />
    <asp:TextBox ID="txtAddress2" runat="server" />
    <asp:Label ID="lblcity" runat="server" />
    <asp:TextBox ID="txtCity" runat="server" />
    <asp:Label ID="lblState" runat="server" />
    <asp:TextBox ID="txtState" runat="server" />
    <asp:Label ID="lblZip" runat="server" />
    <asp:TextBox ID="txtZip" runat="server" />
    <asp:Label ID="lblCountry" runat="server" />
    <asp:TextBox ID="txtCountry" runat="server" />
    <asp:Label ID="lblPhone" runat="server" />
    <asp:TextBox ID="txtPhone" runat="server" />
    <asp:Label ID="lblFax" runat="server" />
    <asp:TextBox ID="txtFax" runat="server" />
    <asp:Label ID="lblEmpEmail" runat="server" />
    <asp:TextBox ID="txtEmail" runat="server" />
    <asp:Label ID="lblWeb" runat="server" />
    <asp:TextBox ID="txtweb" runat="server" />
    <asp:Label ID="lblTaxID" runat="server" />
    <asp:TextBox ID="txtTaxID" runat="server" />
    <asp:Label ID="lblEmployee" runat="server" />
    <asp:TextBox ID="txtEmpID" runat="server" />
    <asp:Label ID="lblHomeCurrency" runat="server" />
    <asp:DropDownList ID="ddHomeCurrency" runat="server" />
    <asp:Label ID="lblCustom1" runat="server" />
    <asp:TextBox ID="txtCust1" runat="server" />
    <asp:Label ID="lblCustom2" runat="server" />
    <asp:TextBox ID="txtCust2" runat="server" />
    <asp:Label ID="lblCustom3" runat="server" />
    <asp:TextBox ID="txtCust3" runat="server" />
    <asp:Label ID="lblCustom4" runat="server" />
    <asp:TextBox ID="txtCust4" runat="server" />
    <asp:Label ID="lblCustom5" runat="server" />
    <asp:TextBox ID="txtcust5" runat="server" />
    <asp:Label ID="Label13" runat="server" />
    <asp:TextBox ID="txtMsgOnInvoice" runat="server" />
    <asp:ImageButton ID="btnImgApply" runat="server" />
    <asp:Label ID="Label19" runat="server" />
    <asp:Label ID="lblLogo" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Panel ID="pnlLogo" runat="server" />
    <asp:Image ID="LogoPic" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtMST" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtMET" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="txtStartDate" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="txtEndDate" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="txtClosingDate" runat="server" />
    <asp:Panel ID="conformationPanel" runat="server" />
    <asp:Label ID="lblconformationText" runat="server" />
    <asp:Button ID="btnYes" runat="server" Text="Yes" />
    <asp:Button ID="btnYesToAll" runat="server" Text="YesToAll" />
    <asp:Button ID="btnNo" runat="server" Text="No" />
    <asp:Panel ID="PanelAlert" runat="server" />
    <asp:Label ID="lblTextDesc" runat="server" />
    <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
    <asp:Button ID="cmdPnlCancel" runat="server" Text="PnlCancel" />
    <asp:Panel ID="pnlAddLogo" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
    <asp:Button ID="cmdAddLogo" runat="server" Text="AddLogo" />
    <input type="file" id="myFile" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:TextBox ID="txtClosingDatePassword" runat="server" />
    <asp:Button ID="btnClosingDateOk" runat="server" Text="ClosingDateOk" />
    <asp:Button ID="btnClose" runat="server" Text="Close" />
    <asp:HiddenField ID="hdnSaveClosingDate" runat="server" />
  </form>
</body>
</html>
