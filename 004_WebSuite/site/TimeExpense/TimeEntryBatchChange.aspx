<%@ Page Inherits="WebSuite.TimeEntryBatchChange" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="frmTEBatchChange" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlTimeEntryBatchChange" runat="server" />
    <asp:Label ID="lblApplyChangesTo" runat="server" Text="Apply Changes To" /><br />
    <asp:CheckBox ID="chkProjID" runat="server" Text="Change Project ID To" /><br />
    Project ID <asp:TextBox ID="txtProjID" runat="server" /><asp:Image ID="imgListProj" runat="server" /><br />
    <asp:CheckBox ID="chkCostRate" runat="server" Text="Change Cost Rate To" /><br />
    Cost Rate <asp:TextBox ID="txtCostRate" runat="server" /><br />
    <asp:CheckBox ID="chkEmpID" runat="server" Text="Change Employee ID To" /><br />
    Employee ID <asp:TextBox ID="txtEmpID" runat="server" /><asp:Image ID="imgListEmployee" runat="server" /><br />
    <asp:CheckBox ID="chkBillRateTo" runat="server" Text="Change Bill Rate To" /><br />
    Bill Rate <asp:TextBox ID="txtBillRateTo" runat="server" /><br />
    <asp:CheckBox ID="chkActivityIDTo" runat="server" Text="Change Activity ID To" /><br />
    Activity ID <asp:TextBox ID="txtActivityIDTo" runat="server" /><asp:Image ID="imgListActivity" runat="server" /><br />
    <asp:CheckBox ID="chkTax1To" runat="server" Text="Change Tax 1 To" /><br />
    Tax 1 <asp:TextBox ID="txtTax1To" runat="server" /><br />
    <asp:CheckBox ID="chkDescTo" runat="server" Text="Change Description To" /><br />
    Description <asp:TextBox ID="txtDescTo" runat="server" /><br />
    <asp:CheckBox ID="chkTax2To" runat="server" Text="Change Tax 2 To" /><br />
    Tax 2 <asp:TextBox ID="txtTax2To" runat="server" /><br />
    <asp:CheckBox ID="chkDateTo" runat="server" Text="Change Date To" /><br />
    Date <asp:TextBox ID="txtDateTo" runat="server" /><br />
    <asp:CheckBox ID="chkTax3To" runat="server" Text="Change Tax 3 To" /><br />
    Tax 3 <asp:TextBox ID="txtTax3To" runat="server" /><br />
    <asp:CheckBox ID="chkClassifTo" runat="server" Text="Change Classification To" /><br />
    Classification <asp:TextBox ID="txtClassification" runat="server" /><asp:Image ID="imgListClassification" runat="server" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" /><br />
    View By <asp:DropDownList ID="cmbViewBy" runat="server"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkClassTE" runat="server" Text="Change Class To" /><br />
    Class <asp:TextBox ID="txtClass" runat="server" /><asp:Image ID="lstClass" runat="server" /><br />
    <asp:CheckBox ID="chkInvoiceNo" runat="server" Text="Change Invoice No To" /><br />
    Invoice No <asp:TextBox ID="txtInvoiceNo" runat="server" /><asp:Image ID="imgListInvoiceNo" runat="server" /><br />
    <asp:CheckBox ID="chkRecalWUD" runat="server" Text="Recalculate Write Up/Down" /><br />
    <asp:CheckBox ID="chkOTFlag" runat="server" Text="Change Overtime To" /><br />
    Overtime <asp:RadioButtonList ID="rblOT" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkBillableFlag" runat="server" Text="Change Billable To" /><br />
    Billable <asp:RadioButtonList ID="rblBillableFlag" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkExtraFlag" runat="server" Text="Change Extra To" /><br />
    Extra <asp:RadioButtonList ID="rblExtra" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkApproveFlag" runat="server" Text="Change Approved To" /><br />
    Approved <asp:RadioButtonList ID="rblApprovedFlag" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkBilledStatusFlag" runat="server" Text="Change Billed Status To" /><br />
    Billed <asp:RadioButtonList ID="rblBilledStatus" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkChgFlag1" runat="server" Text="Change Flag 1 To" /><br />
    Flag 1 <asp:RadioButtonList ID="rblFlag1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkChgFlag2" runat="server" Text="Change Flag 2 To" /><br />
    Flag 2 <asp:RadioButtonList ID="rblFlag2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkChgFlag3" runat="server" Text="Change Flag 3 To" /><br />
    Flag 3 <asp:RadioButtonList ID="rblFlag3" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkSetMemoOnInvoice" runat="server" Text="Change Show Memo on Invoice To" /><br />
    Show Memo on Invoice <asp:RadioButtonList ID="rblSetMemoOnInvoice" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList><br />
    <asp:CheckBox ID="chkMemo" runat="server" Text="Change Memo To" /><br />
    Memo <asp:TextBox ID="txtTEMEMO" runat="server" /><img id="memoTimeStamp" runat="server" src="" alt="" /><br />
    <div id="divCustomFields" runat="server">
    <asp:CheckBox ID="chkCustom1To" runat="server" Text="Custom 1 To" /><br />
    Custom 1 <asp:TextBox ID="txtCustom1To" runat="server" style="top:0px;left:0px;width:150px;" /><br />
    <asp:CheckBox ID="chkCustom2To" runat="server" Text="Custom 2 To" /><br />
    Custom 2 <asp:TextBox ID="txtCustom2To" runat="server" style="top:25px;left:0px;width:150px;" /><br />
    <asp:CheckBox ID="chkCustom3To" runat="server" Text="Custom 3 To" /><br />
    Custom 3 <asp:TextBox ID="txtCustom3To" runat="server" style="top:50px;left:0px;width:150px;" /><br />
    <asp:CheckBox ID="chkCustom4To" runat="server" Text="Custom 4 To" /><br />
    Custom 4 <asp:TextBox ID="txtCustom4To" runat="server" style="top:75px;left:0px;width:150px;" /><br />
    <asp:CheckBox ID="chkCustom5To" runat="server" Text="Custom 5 To" /><br />
    Custom 5 <asp:TextBox ID="txtCustom5To" runat="server" style="top:100px;left:0px;width:150px;" /><br />
    <asp:CheckBox ID="chkCustom6To" runat="server" Text="Custom 6 To" /><br />
    Custom 6 <asp:TextBox ID="txtCustom6To" runat="server" style="top:125px;left:0px;width:150px;" /><br />
    </div>
    <asp:CheckBox ID="chkWUD" runat="server" Text="Write Up/Down" /><br />
    Write Up/Down By <asp:TextBox ID="txtWUDBy" runat="server" /><br />
    <asp:Label ID="lblDesc" runat="server" />
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnClassID" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
