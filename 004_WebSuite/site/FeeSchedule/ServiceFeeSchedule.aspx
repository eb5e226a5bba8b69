<%@ Page Inherits="WebSuite.ServiceFeeSchedule" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="SFSGrid" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="EmployeeID" />
        <asp:BoundColumn DataField="EGID" HeaderText="EGID" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="ActivityID" />
        <asp:BoundColumn DataField="AGID" HeaderText="AGID" />
        <asp:BoundColumn DataField="FSBillRate" HeaderText="FSBillRate" />
        <asp:BoundColumn DataField="FSBRMarkup" HeaderText="FSBRMarkup" />
        <asp:BoundColumn DataField="FSCostRate" HeaderText="FSCostRate" />
        <asp:BoundColumn DataField="FSDirectMulti" HeaderText="FSDirectMulti" />
        <asp:BoundColumn DataField="FSOTMulti" HeaderText="FSOTMulti" />
        <asp:BoundColumn DataField="FSMinHours" HeaderText="FSMinHours" />
        <asp:BoundColumn DataField="FSMemo" HeaderText="FSMemo" />
        <asp:BoundColumn DataField="FSCounter" HeaderText="FSCounter" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkNew" runat="server" CommandArgument="AddSFSDetailRow" Text="New" /></FooterTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Classification" HeaderText="Classification" />
        <asp:BoundColumn DataField="PriorityNumber" HeaderText="PriorityNumber" />
        <asp:TemplateColumn />
        <asp:BoundColumn DataField="Tax1_Rate" HeaderText="Tax1_Rate" />
        <asp:BoundColumn DataField="Tax2_Rate" HeaderText="Tax2_Rate" />
        <asp:BoundColumn DataField="Tax3_Rate" HeaderText="Tax3_Rate" />
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="lblWarning" runat="server" />
    <asp:Panel ID="PanelAdEditSFSdetail" runat="server" />
    <asp:Label ID="LblEmp" runat="server" />
    <asp:TextBox ID="txtEmp" runat="server" />
    <asp:Image ID="imgListEmp" runat="server" />
    <asp:Label ID="lblEGID" runat="server" />
    <asp:DropDownList ID="cboNewEmpGID" runat="server" />
    <asp:Label ID="lblActivity" runat="server" />
    <asp:TextBox ID="txtActivity" runat="server" />
    <asp:Image ID="ImgListActivity" runat="server" />
    <asp:Label ID="lblAGID" runat="server" />
    <asp:DropDownList ID="cboNewActivityGID" runat="server" />
    <asp:Label ID="lblBillRate" runat="server" />
    <asp:TextBox ID="txtNewBillRate" runat="server" />
    <asp:Label ID="lblBRMul" runat="server" />
    <asp:TextBox ID="txtNewBRMult" runat="server" />
    <asp:Label ID="lblCostRate" runat="server" />
    <asp:TextBox ID="txtNewCostRate" runat="server" />
    <asp:Label ID="lblCostRateMult" runat="server" />
    <asp:TextBox ID="txtNewCostRateMult" runat="server" />
    <asp:Label ID="lblOTMul" runat="server" />
    <asp:TextBox ID="txtNewOTMul" runat="server" />
    <asp:Label ID="lblMinHrs" runat="server" />
    <asp:TextBox ID="txtNewMinHrs" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:TextBox ID="txtNewMemo" runat="server" />
    <asp:Label ID="lblPriority" runat="server" />
    <asp:DropDownList ID="ddPriorityNum" runat="server" />
    <asp:TextBox ID="txtAddComboItem" runat="server" />
    <asp:LinkButton ID="lnkShowCombo" runat="server" Text="lnkShowCombo" />
    <asp:DropDownList ID="cmboClassification" runat="server" />
    <asp:Label ID="lblClassification" runat="server" />
    <asp:Label ID="lblRatesTitle" runat="server" />
    <asp:Label ID="lblTaxes" runat="server" />
    <asp:Label ID="lblTax1" runat="server" />
    <asp:Label ID="lblTax2" runat="server" />
    <asp:Label ID="lblTax3" runat="server" />
    <asp:TextBox ID="txtTax1" runat="server" />
    <asp:TextBox ID="txtTax2" runat="server" />
    <asp:TextBox ID="txtTax3" runat="server" />
    <asp:TextBox ID="TxtFSAssigned" runat="server" />
    <asp:ListBox ID="LstReports" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
    <input type="hidden" id="Hidden1" value="0" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkPrintSFS" runat="server" Text="lnkPrintSFS" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="lnkAttachFiles" />
    <asp:LinkButton ID="lnkAddNewSFS" runat="server" Text="lnkAddNewSFS" />
    <asp:LinkButton ID="lnkUpdateSFS" runat="server" Text="lnkUpdateSFS" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="lnkUpdate" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="lnkCancel" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
    <asp:LinkButton ID="lnkDeleteSFS" runat="server" Text="lnkDeleteSFS" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
    <asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="lnkEmpProjFilters" />
    <asp:LinkButton ID="lnkActivityFilters" runat="server" Text="lnkActivityFilters" />
    <asp:LinkButton ID="LnkAssign" runat="server" Text="LnkAssign" />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkActiveSfs" runat="server" AutoPostBack="True" />
    <asp:Panel ID="pnlSchedule" runat="server" />
    <asp:Label ID="lblScheduleID" runat="server" />
    <asp:DropDownList ID="FSID" runat="server" AutoPostBack="True" DataTextField="FSID" />
    <asp:Label ID="lblScheduleDesc" runat="server" />
    <asp:TextBox ID="TxtSFSName" runat="server" />
    <asp:Label ID="lblScheduleStatus" runat="server" />
    <asp:DropDownList ID="SFSStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
    <asp:LinkButton ID="lnkNext" runat="server" Text="lnkNext" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="lnkPrevious" />
    <div id="DivMoreFilters" runat="server"></div>
    <asp:Panel ID="pnlMore" runat="server" />
    <asp:CheckBox ID="chkEmployee" runat="server" />
    <asp:TextBox ID="txtEmployee" runat="server" />
    <asp:Image ID="lnklistEmployee" runat="server" />
    <asp:CheckBox ID="chkEmployeeGrp" runat="server" />
    <asp:TextBox ID="txtEmpGrpID" runat="server" />
    <asp:Image ID="lnklistEmployeeGrpID" runat="server" />
    <asp:CheckBox ID="chkFActivity" runat="server" />
    <asp:TextBox ID="txtFActivity" runat="server" />
    <asp:Image ID="lnklistFActivity" runat="server" />
    <asp:CheckBox ID="chkFActivityGrp" runat="server" />
    <asp:TextBox ID="txtFActivityGrp" runat="server" />
    <asp:Image ID="lnklistFActivityGrp" runat="server" />
  </form>
</body>
</html>
