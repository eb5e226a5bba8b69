<%@ Page AutoEventWireup="false" Inherits="WebSuite.CollectionInvoices" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSelectLinkFile" runat="server" Text="SelectLinkFile" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:Label ID="Label8" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:LinkButton ID="lnkSelectExisting" runat="server" Text="SelectExisting" />
    <asp:Panel ID="Panel4" runat="server" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkReverse" runat="server" Text="Reverse" />
    <asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" />
    <asp:ImageButton ID="cmdClient" runat="server" />
    <asp:LinkButton ID="lnkClient" runat="server" Text="Client" />
    <asp:ImageButton ID="cmdClientManager" runat="server" />
    <asp:LinkButton ID="lnkClientManager" runat="server" Text="ClientManager" />
    <asp:ImageButton ID="cmdProjectManager" runat="server" />
    <asp:LinkButton ID="lnkProjectManager" runat="server" Text="ProjectManager" />
    <asp:ImageButton ID="cmdSWPreview" runat="server" />
    <asp:LinkButton ID="lnkSWPreview" runat="server" Text="SWPreview" />
    <asp:ImageButton ID="cmdOther" runat="server" />
    <asp:LinkButton ID="lnkOther" runat="server" Text="Other" />
    <div id="Div1" runat="server"></div>
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:LinkButton ID="lnkCalLateFee" runat="server" Text="CalLateFee" />
    <asp:Label ID="lblLateFeeUpTo" runat="server" />
    <asp:TextBox ID="txtLateFeeDate" runat="server" />
    <asp:CheckBox ID="chkLateFee" runat="server" />
    <asp:CheckBox ID="chkUseBalance" runat="server" />
    <asp:CheckBox ID="chkProj" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtProj" runat="server" />
    <asp:CheckBox ID="chkClient" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtClient" runat="server" />
    <asp:ListBox ID="lbClient" runat="server" />
    <asp:ListBox ID="lbInvNo" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:CheckBox ID="chkInv" runat="server" />
    <asp:TextBox ID="txtInvNo" runat="server" />
    <asp:Image ID="lstproj" runat="server" />
    <asp:Image ID="lstclient" runat="server" />
    <asp:Label ID="lblViewBy0" runat="server" />
    <asp:Panel ID="pnlStatus" runat="server" />
    <asp:CheckBox ID="chkISO" runat="server" />
    <asp:CheckBox ID="chkISC" runat="server" />
    <asp:CheckBox ID="chkPrinted" runat="server" />
    <asp:CheckBox ID="chkUnprinted" runat="server" />
    <asp:CheckBox ID="chkDraftInv" runat="server" />
    <asp:CheckBox ID="chkShowLateFeeInv" runat="server" />
    <asp:CheckBox ID="chkShowVoidInvoices" runat="server" />
    <asp:LinkButton ID="lnkColChooser" runat="server" Text="ColChooser" />
    <asp:Panel ID="pnlSelectionPanel" runat="server" />
    <asp:Label ID="lblFrom" runat="server" />
    <asp:TextBox ID="txtFrom" runat="server" />
    <asp:Image ID="imgListFrom" runat="server" />
    <asp:DropDownList ID="cmbFrom" runat="server" />
    <asp:Label ID="lblTo" runat="server" />
    <asp:TextBox ID="txtTo" runat="server" />
    <asp:Image ID="imgListTo" runat="server" />
    <asp:DropDownList ID="cmbTo" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server" />
    <asp:Label ID="lblViewBy2" runat="server" />
    <asp:TextBox ID="txtDateFrom1" runat="server" />
    <asp:TextBox ID="txtDateTo1" runat="server" />
    <asp:Label ID="lblDateFrom" runat="server" />
    <asp:Label ID="lblDateTo" runat="server" />
    <asp:DropDownList ID="ddPTOPeriod" runat="server" />
    <asp:Label ID="lblPeriod" runat="server" />
    <asp:Panel ID="pnlMore" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtPM" runat="server" />
    <asp:ListBox ID="lbPM" runat="server" />
    <asp:CheckBox ID="chkPG" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtPG" runat="server" />
    <asp:ListBox ID="lbPG" runat="server" />
    <asp:CheckBox ID="chkCG" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtCG" runat="server" />
    <asp:ListBox ID="lbCG" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="txtDateFrom" runat="server" />
    <asp:CheckBox ID="chkDated" runat="server" />
    <asp:TextBox ID="txtDateTo" runat="server" />
    <asp:CheckBox ID="chkPM" runat="server" />
    <asp:LinkButton ID="lnkPMFilters" runat="server" Text="PMFilters" />
    <asp:Image ID="lstemp" runat="server" />
    <div id="DivgridHeaderid" runat="server"></div>
    <div id="Divgrid" runat="server"></div>
    <asp:DataGrid ID="gridIRCC" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:BoundColumn DataField="" />
        <asp:TemplateColumn><HeaderTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" /><asp:LinkButton ID="lstProjJournal" runat="server" /><asp:CheckBox ID="chkIsVoid" runat="server" /><asp:HiddenField ID="hdnTransactionID" runat="server" /><asp:TextBox ID="txtInvoiceTemplate" runat="server" /></HeaderTemplate><ItemTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" /><asp:LinkButton ID="lstProjJournal" runat="server" /><asp:CheckBox ID="chkIsVoid" runat="server" /><asp:HiddenField ID="hdnTransactionID" runat="server" /><asp:TextBox ID="txtInvoiceTemplate" runat="server" /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" /><asp:LinkButton ID="lstProjJournal" runat="server" /><asp:CheckBox ID="chkIsVoid" runat="server" /><asp:HiddenField ID="hdnTransactionID" runat="server" /><asp:TextBox ID="txtInvoiceTemplate" runat="server" /></FooterTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="Hdn_viewbyfilter" runat="server" />
    <asp:HiddenField ID="Hdn_postback" runat="server" />
    <asp:HiddenField ID="Hdn_Morefilters" runat="server" />
    <asp:HiddenField ID="HdngridCellInvNum" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblAvrgHrlyRate" runat="server" />
    <asp:Label ID="lblFrom2" runat="server" />
    <asp:Label ID="lblAvgInvValue" runat="server" />
    <asp:Label ID="lblFrom4" runat="server" />
    <asp:Label ID="lblDaysToBill" runat="server" />
    <asp:Label ID="lblFrom6" runat="server" />
    <asp:Label ID="lblFrom7" runat="server" />
    <asp:Label ID="lblRetainerBalance" runat="server" />
    <asp:Label ID="lblFrom10" runat="server" />
    <asp:Label ID="lblFrom11" runat="server" />
    <asp:Label ID="lblDaysToPay" runat="server" />
    <asp:Label ID="lblDaysFrmWrkToPay" runat="server" />
    <asp:Panel ID="pnlDetails" runat="server" />
    <asp:Label ID="lblCurrentID" runat="server" />
    <asp:DataGrid ID="grdPaymentHistory" runat="server" />
    <asp:HiddenField ID="Hdn_CheckTemplateChange" runat="server" />
    <asp:HiddenField ID="Hdn_PreviousInvTemplate" runat="server" />
    <asp:HiddenField ID="Hdn_ConvertToPdfFlag" runat="server" />
    <asp:HiddenField ID="Hdn_AllowReadPayment" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
