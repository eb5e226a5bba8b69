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
    <asp:Label ID="lblApplyChangesTo" runat="server" />
    <asp:CheckBox ID="chkProjID" runat="server" />
    <asp:TextBox ID="txtProjID" runat="server" />
    <asp:Image ID="imgListProj" runat="server" />
    <asp:CheckBox ID="chkCostRate" runat="server" />
    <asp:TextBox ID="txtCostRate" runat="server" />
    <asp:CheckBox ID="chkEmpID" runat="server" />
    <asp:TextBox ID="txtEmpID" runat="server" />
    <asp:Image ID="imgListEmployee" runat="server" />
    <asp:CheckBox ID="chkBillRateTo" runat="server" />
    <asp:TextBox ID="txtBillRateTo" runat="server" />
    <asp:CheckBox ID="chkActivityIDTo" runat="server" />
    <asp:TextBox ID="txtActivityIDTo" runat="server" />
    <asp:Image ID="imgListActivity" runat="server" />
    <asp:CheckBox ID="chkTax1To" runat="server" />
    <asp:TextBox ID="txtTax1To" runat="server" />
    <asp:CheckBox ID="chkDescTo" runat="server" />
    <asp:TextBox ID="txtDescTo" runat="server" />
    <asp:CheckBox ID="chkTax2To" runat="server" />
    <asp:TextBox ID="txtTax2To" runat="server" />
    <asp:CheckBox ID="chkDateTo" runat="server" />
    <asp:TextBox ID="txtDateTo" runat="server" />
    <asp:CheckBox ID="chkTax3To" runat="server" />
    <asp:TextBox ID="txtTax3To" runat="server" />
    <asp:CheckBox ID="chkClassifTo" runat="server" />
    <asp:TextBox ID="txtClassification" runat="server" />
    <asp:Image ID="imgListClassification" runat="server" />
    <asp:CheckBox ID="chkFilters" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkClassTE" runat="server" />
    <asp:TextBox ID="txtClass" runat="server" />
    <asp:Image ID="lstClass" runat="server" />
    <asp:CheckBox ID="chkInvoiceNo" runat="server" />
    <asp:TextBox ID="txtInvoiceNo" runat="server" />
    <asp:Image ID="imgListInvoiceNo" runat="server" />
    <asp:CheckBox ID="chkRecalWUD" runat="server" />
    <asp:CheckBox ID="chkOTFlag" runat="server" />
    <asp:RadioButtonList ID="rblOT" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkBillableFlag" runat="server" />
    <asp:RadioButtonList ID="rblBillableFlag" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkExtraFlag" runat="server" />
    <asp:RadioButtonList ID="rblExtra" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkApproveFlag" runat="server" />
    <asp:RadioButtonList ID="rblApprovedFlag" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkBilledStatusFlag" runat="server" />
    <asp:RadioButtonList ID="rblBilledStatus" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkChgFlag1" runat="server" />
    <asp:RadioButtonList ID="rblFlag1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkChgFlag2" runat="server" />
    <asp:RadioButtonList ID="rblFlag2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkChgFlag3" runat="server" />
    <asp:RadioButtonList ID="rblFlag3" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <asp:CheckBox ID="chkSetMemoOnInvoice" runat="server" />
    <asp:RadioButtonList ID="rblSetMemoOnInvoice" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:RadioButtonList>
    <div id="divCustomFields" runat="server"></div>
    <asp:CheckBox ID="chkMemo" runat="server" />
    <img id="memoTimeStamp" runat="server" src="" alt="" />
    <asp:TextBox ID="txtTEMEMO" runat="server" />
    <asp:CheckBox ID="chkCustom1To" runat="server" />
    <asp:TextBox ID="txtCustom1To" runat="server" style="top:0px;left:0px;width:150px;" />
    <asp:CheckBox ID="chkCustom2To" runat="server" />
    <asp:TextBox ID="txtCustom2To" runat="server" style="top:25px;left:0px;width:150px;" />
    <asp:CheckBox ID="chkCustom3To" runat="server" />
    <asp:TextBox ID="txtCustom3To" runat="server" style="top:50px;left:0px;width:150px;" />
    <asp:CheckBox ID="chkCustom4To" runat="server" />
    <asp:TextBox ID="txtCustom4To" runat="server" style="top:75px;left:0px;width:150px;" />
    <asp:CheckBox ID="chkCustom5To" runat="server" />
    <asp:TextBox ID="txtCustom5To" runat="server" style="top:100px;left:0px;width:150px;" />
    <asp:CheckBox ID="chkCustom6To" runat="server" />
    <asp:TextBox ID="txtCustom6To" runat="server" style="top:125px;left:0px;width:150px;" />
    <asp:CheckBox ID="chkWUD" runat="server" />
    <asp:TextBox ID="txtWUDBy" runat="server" />
    <asp:Label ID="lblDesc" runat="server" />
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnClassID" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
