<%@ Page AutoEventWireup="false" Inherits="WebSuite.Reviewer" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkUnApprove" runat="server" Text="UnApprove" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkPrintRV1" runat="server" Text="PrintRV1" />
    <asp:LinkButton ID="lnkPrintRV2" runat="server" Text="PrintRV2" />
    <asp:LinkButton ID="lnkFilterEmpVen" runat="server" Text="FilterEmpVen" />
    <asp:LinkButton ID="lnkFilterProj" runat="server" Text="FilterProj" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="LnkBtnMarkBilled" runat="server" Text="LnkBtnMarkBilled" />
    <asp:LinkButton ID="LnkBtnMarkUnBilled" runat="server" Text="LnkBtnMarkUnBilled" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:CheckBox ID="chkFilters" runat="server" />
    <asp:HiddenField ID="hdnTEOtherCustomLabels" runat="server" />
    <asp:HiddenField ID="hdnELOtherCustomLabels" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Panel ID="pnlSelectionPanel" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server" />
    <asp:Label ID="lblFrom" runat="server" />
    <asp:TextBox ID="txtFrom" runat="server" />
    <asp:Image ID="imgListFrom" runat="server" />
    <asp:DropDownList ID="cmbFrom" runat="server" />
    <asp:Label ID="lblTo" runat="server" />
    <asp:TextBox ID="txtTo" runat="server" />
    <asp:Image ID="imgListTo" runat="server" />
    <asp:DropDownList ID="cmbTo" runat="server" />
    <asp:LinkButton ID="lnkShowFilters" runat="server" Text="ShowFilters" />
    <asp:Label ID="lblPeriod" runat="server" />
    <asp:DropDownList ID="cmbPeriod" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtDateFrom" runat="server" />
    <asp:Label ID="lblToday" runat="server" />
    <asp:TextBox ID="txtDateTo" runat="server" />
    <asp:Panel ID="PanelMoreFilters" runat="server" />
    <asp:CheckBox ID="chkApprovedOnly" runat="server" />
    <asp:CheckBox ID="chkUnApprovedOnly" runat="server" />
    <asp:CheckBox ID="chkBilledOnly" runat="server" />
    <asp:CheckBox ID="chkUnBilledOnly" runat="server" />
    <asp:CheckBox ID="chkSubmittedOnly" runat="server" />
    <asp:CheckBox ID="chkUnSubmittedOnly" runat="server" />
    <asp:CheckBox ID="chkRejectedOnly" runat="server" />
    <asp:CheckBox ID="Chck_ShowVendorBills" runat="server" />
    <asp:CheckBox ID="Chck_ShowBillableOnly" runat="server" />
    <asp:CheckBox ID="Chck_ShowNonBillableOnly" runat="server" />
    <asp:CheckBox ID="Chck_ShowTEntryOnly" runat="server" />
    <asp:CheckBox ID="Chck_ShowExpenseEntryOnly" runat="server" />
    <asp:HiddenField ID="hdnTEELID" runat="server" />
    <asp:HiddenField ID="hdnType" runat="server" />
    <asp:HiddenField ID="HiddenFieldProjectID" runat="server" />
    <div id="DivgridHeaderid" runat="server"></div>
    <div id="Divgrid" runat="server"></div>
    <asp:DataGrid ID="grdReviewer" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" />
        <asp:BoundColumn DataField="ProjectName" />
        <asp:BoundColumn DataField="ItemID" />
        <asp:BoundColumn DataField="InvNum" />
        <asp:BoundColumn DataField="ApprovalStatus" />
        <asp:BoundColumn DataField="ID" />
        <asp:BoundColumn DataField="dDate" />
        <asp:BoundColumn DataField="BillStatus" />
        <asp:BoundColumn DataField="Description" />
        <asp:BoundColumn DataField="ApprovedBy" />
        <asp:BoundColumn DataField="Other1" />
        <asp:BoundColumn DataField="Other2" />
        <asp:BoundColumn DataField="Other3" />
        <asp:BoundColumn DataField="Classification" />
        <asp:BoundColumn DataField="aHours" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlMemo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="SaveMemo" />
    <asp:Panel ID="pnlDetails" runat="server" />
    <asp:Label ID="lblCurrentID" runat="server" />
    <asp:Label ID="lblCostRate" runat="server" />
    <asp:Label ID="txtCostRate" runat="server" />
    <asp:Label ID="lblBillRate" runat="server" />
    <asp:Label ID="txtBillRate" runat="server" />
    <asp:Label ID="lblInvNum" runat="server" />
    <asp:Label ID="txtInvNum" runat="server" />
    <asp:Label ID="lblApprovedBy" runat="server" />
    <asp:Label ID="txtApprovedBy" runat="server" />
    <asp:Label ID="lblBilled" runat="server" />
    <asp:Label ID="txtBilled" runat="server" />
    <asp:CheckBox ID="chkMemoOnInv" runat="server" />
    <asp:CheckBox ID="chkMemoOnJournal" runat="server" />
    <asp:CheckBox ID="chkExtra" runat="server" />
    <asp:CheckBox ID="chkOT" runat="server" />
    <asp:CheckBox ID="chkCT" runat="server" />
    <asp:CheckBox ID="chkFlag1" runat="server" />
    <asp:CheckBox ID="chkFlag2" runat="server" />
    <asp:CheckBox ID="chkFlag3" runat="server" />
    <asp:Label ID="lblVendorBill" runat="server" />
    <asp:LinkButton ID="lnkVendorBill" runat="server" Text="VendorBill" />
    <asp:Label ID="lblCostAmount" runat="server" />
    <asp:Label ID="txtCostAmount" runat="server" />
    <asp:Label ID="lblMarkup" runat="server" />
    <asp:Label ID="txtMarkup" runat="server" />
    <asp:Label ID="lblOther1" runat="server" />
    <asp:Label ID="txtOther1" runat="server" />
    <asp:Label ID="lblOther2" runat="server" />
    <asp:Label ID="txtOther2" runat="server" />
    <asp:Label ID="lblOther3" runat="server" />
    <asp:Label ID="txtOther3" runat="server" />
    <asp:Label ID="lblOther4" runat="server" />
    <asp:Label ID="txtOther4" runat="server" />
    <asp:Label ID="lblOther5" runat="server" />
    <asp:Label ID="txtOther5" runat="server" />
    <asp:Label ID="lblOther6" runat="server" />
    <asp:Label ID="txtOther6" runat="server" />
    <asp:Label ID="lblCreatedOn" runat="server" />
    <asp:Label ID="txtCreatedOn" runat="server" />
    <asp:Label ID="lblLinkFile" runat="server" />
    <asp:LinkButton ID="lnkLinkFile" runat="server" Text="LinkFile" />
    <asp:Label ID="lblClassification" runat="server" />
    <asp:Label ID="txtClassification" runat="server" />
    <asp:Label ID="lblAhoursUnits" runat="server" />
    <asp:Label ID="txtAhoursUnits" runat="server" />
    <asp:HiddenField ID="HidenFocus" runat="server" />
    <asp:HiddenField ID="HdnChkSecurity_ShowExpnsCostAmunt" runat="server" />
    <asp:HiddenField ID="HdnChkScrity_ShowBillCostRate" runat="server" />
    <asp:HiddenField ID="HdnChkSecurity_HideCostRate" runat="server" />
    <asp:HiddenField ID="HdnTEAcessToOther123" runat="server" />
    <asp:HiddenField ID="HdnELAcessToOther123" runat="server" />
    <asp:HiddenField ID="HdnChkScrity_ShowAHours" runat="server" />
  </form>
</body>
</html>
