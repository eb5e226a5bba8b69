<%@ Page Inherits="WebSuite.ServiceFeeSchedule" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrintSFS" runat="server" Text="Print Service Fee Schedule" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
      <asp:LinkButton ID="lnkAddNewSFS" runat="server" Text="New Schedule" />
      <asp:LinkButton ID="lnkUpdateSFS" runat="server" Text="Update Schedule" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkDeleteSFS" runat="server" Text="Delete Schedule" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="Employee Filters" />
      <asp:LinkButton ID="lnkActivityFilters" runat="server" Text="Activity Filters" />
      <asp:LinkButton ID="LnkAssign" runat="server" Text="Assign" /><br />
      Report: <asp:ListBox ID="LstReports" runat="server" Visible="False"><asp:ListItem Selected="True">Service Fee Schedule Report</asp:ListItem><asp:ListItem>Service Fee Schedule with cost</asp:ListItem></asp:ListBox><br />
      <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Apply filters" /><br />
      <asp:CheckBox ID="chkActiveSfs" runat="server" AutoPostBack="True" Text="Active schedules only" />
    </asp:Panel>
    <asp:Panel ID="pnlSchedule" runat="server">
      <asp:Label ID="lblScheduleID" runat="server" Text="Schedule ID:" /> <asp:DropDownList ID="FSID" runat="server" AutoPostBack="True" DataTextField="FSID" /><br />
      <asp:Label ID="lblScheduleDesc" runat="server" Text="Description:" /> <asp:TextBox ID="TxtSFSName" runat="server" /><br />
      <asp:Label ID="lblScheduleStatus" runat="server" Text="Status:" /> <asp:DropDownList ID="SFSStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
      Assigned: <asp:TextBox ID="TxtFSAssigned" runat="server" /><br />
    </asp:Panel>
    <div id="DivMoreFilters" runat="server">
      <asp:Panel ID="pnlMore" runat="server">
        <asp:CheckBox ID="chkEmployee" runat="server" Text="Filter by employee" /><br />
        Employee: <asp:TextBox ID="txtEmployee" runat="server" /><asp:Image ID="lnklistEmployee" runat="server" /><br />
        <asp:CheckBox ID="chkEmployeeGrp" runat="server" Text="Filter by employee group" /><br />
        Employee Group: <asp:TextBox ID="txtEmpGrpID" runat="server" /><asp:Image ID="lnklistEmployeeGrpID" runat="server" /><br />
        <asp:CheckBox ID="chkFActivity" runat="server" Text="Filter by activity" /><br />
        Activity: <asp:TextBox ID="txtFActivity" runat="server" /><asp:Image ID="lnklistFActivity" runat="server" /><br />
        <asp:CheckBox ID="chkFActivityGrp" runat="server" Text="Filter by activity group" /><br />
        Activity Group: <asp:TextBox ID="txtFActivityGrp" runat="server" /><asp:Image ID="lnklistFActivityGrp" runat="server" /><br />
      </asp:Panel>
    </div>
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
    <asp:Panel ID="PanelAdEditSFSdetail" runat="server">
      <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
      <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
      <asp:Label ID="LblEmp" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmp" runat="server" /><asp:Image ID="imgListEmp" runat="server" /><br />
      <asp:Label ID="lblEGID" runat="server" Text="Employee Group:" /> <asp:DropDownList ID="cboNewEmpGID" runat="server" /><br />
      <asp:Label ID="lblActivity" runat="server" Text="Activity:" /> <asp:TextBox ID="txtActivity" runat="server" /><asp:Image ID="ImgListActivity" runat="server" /><br />
      <asp:Label ID="lblAGID" runat="server" Text="Activity Group:" /> <asp:DropDownList ID="cboNewActivityGID" runat="server" /><br />
      <asp:Label ID="lblRatesTitle" runat="server" Text="Rates" /><br />
      <asp:Label ID="lblBillRate" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtNewBillRate" runat="server" /><br />
      <asp:Label ID="lblBRMul" runat="server" Text="Bill Rate Multiplier:" /> <asp:TextBox ID="txtNewBRMult" runat="server" /><br />
      <asp:Label ID="lblCostRate" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="txtNewCostRate" runat="server" /><br />
      <asp:Label ID="lblCostRateMult" runat="server" Text="Cost Rate Multiplier:" /> <asp:TextBox ID="txtNewCostRateMult" runat="server" /><br />
      <asp:Label ID="lblOTMul" runat="server" Text="Overtime Multiplier:" /> <asp:TextBox ID="txtNewOTMul" runat="server" /><br />
      <asp:Label ID="lblMinHrs" runat="server" Text="Minimum Hours:" /> <asp:TextBox ID="txtNewMinHrs" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtNewMemo" runat="server" /><br />
      <asp:Label ID="lblPriority" runat="server" Text="Priority:" /> <asp:DropDownList ID="ddPriorityNum" runat="server" /><br />
      <asp:Label ID="lblClassification" runat="server" Text="Classification:" /> <asp:DropDownList ID="cmboClassification" runat="server" /><br />
      New classification: <asp:TextBox ID="txtAddComboItem" runat="server" /><asp:LinkButton ID="lnkShowCombo" runat="server" Text="List" /><br />
      <asp:Label ID="lblTaxes" runat="server" Text="Taxes" /><br />
      <asp:Label ID="lblTax1" runat="server" Text="Tax 1:" /> <asp:TextBox ID="txtTax1" runat="server" /><br />
      <asp:Label ID="lblTax2" runat="server" Text="Tax 2:" /> <asp:TextBox ID="txtTax2" runat="server" /><br />
      <asp:Label ID="lblTax3" runat="server" Text="Tax 3:" /> <asp:TextBox ID="txtTax3" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
    <input type="hidden" id="Hidden1" value="0" />
  </form>
</body>
</html>
