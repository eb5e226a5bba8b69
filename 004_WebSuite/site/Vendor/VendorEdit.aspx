<%@ Page Inherits="WebSuite.Vendor_VendorEdit" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:LinkButton ID="lnkCovertToEmp" runat="server" Text="lnkCovertToEmp" />
    <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
    <asp:Panel ID="VendorRate" runat="server" />
    <asp:Label ID="Label35" runat="server" />
    <asp:Label ID="Label36" runat="server" />
    <asp:TextBox ID="txtEmpBR" runat="server" />
    <asp:Label ID="Label37" runat="server" />
    <asp:TextBox ID="txtEmpBROT" runat="server" />
    <asp:Label ID="Label27" runat="server" />
    <asp:Label ID="Label38" runat="server" />
    <asp:TextBox ID="txtEmpCR" runat="server" />
    <asp:Label ID="Label39" runat="server" />
    <asp:TextBox ID="txtEmpCROT" runat="server" />
    <asp:Label ID="lblOverHeadMult" runat="server" />
    <asp:TextBox ID="txtOverHeadMult" runat="server" />
    <asp:Label ID="Label43" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtHiredDate" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtReleaseDate" runat="server" />
    <asp:Label ID="lblVendorCurrency" runat="server" />
    <asp:DropDownList ID="ddVendorCurrency" runat="server" />
    <asp:Label ID="lblVendorTerm" runat="server" />
    <asp:DropDownList ID="ddVendorTerm" runat="server" />
    <asp:Label ID="lblType" runat="server" />
    <asp:Label ID="lblVendorType" runat="server" />
    <asp:DropDownList ID="ddVendorType" runat="server" />
    <asp:Label ID="lblAccounts" runat="server" />
    <asp:Label ID="lbl" runat="server" />
    <asp:DropDownList ID="ddAccountsPayable" runat="server" />
    <asp:Panel ID="VendorDetail" runat="server" />
    <asp:Label ID="Label64" runat="server" />
    <asp:Label ID="Label70" runat="server" />
    <asp:TextBox ID="txtEmpDetFName" runat="server" />
    <asp:Label ID="Label71" runat="server" />
    <asp:TextBox ID="txtEmpRelation" runat="server" />
    <asp:Label ID="Label72" runat="server" />
    <asp:TextBox ID="txtEmpPh" runat="server" />
    <asp:Label ID="Label80" runat="server" />
    <asp:CheckBox ID="chkEmpDate" runat="server" />
    <asp:TextBox ID="txtReminderDate" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:TextBox ID="txtRemindersFor" runat="server" />
    <asp:ImageButton ID="Image1" runat="server" AlternateText="List" />
    <asp:Panel ID="PanVendor" runat="server" />
    <asp:DataGrid ID="gridVendor" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSel" runat="server" Checked='<%# Convert.ToBoolean(Eval("Sel")) %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" />
        <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" />
        <asp:BoundColumn DataField="EmpVen" HeaderText="Type" />
        <asp:BoundColumn DataField="IsGroup" HeaderText="Group" />
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="Label66" runat="server" />
    <asp:TextBox ID="txtNextReminderDate" runat="server" />
    <asp:CheckBox ID="chkEmpRemind" runat="server" />
    <asp:Label ID="Label65" runat="server" />
    <asp:TextBox ID="txtEmpRemindMess" runat="server" />
    <asp:CheckBox ID="chkAutoApproveTE" runat="server" />
    <asp:CheckBox ID="chkAutoApproveEL" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:Label ID="lblEmpOther3" runat="server" />
    <asp:TextBox ID="txtEmpOther3" runat="server" style="top:0px;left:0px;width:120px;" />
    <asp:Label ID="lblEmpOther4" runat="server" />
    <asp:TextBox ID="txtEmpOther4" runat="server" style="top:0px;left:0px;width:120px;" />
    <asp:Label ID="lblEmpOther5" runat="server" />
    <asp:TextBox ID="txtEmpOther5" runat="server" style="top:0px;left:0px;width:120px;" />
    <asp:Label ID="Label76" runat="server" />
    <asp:Label ID="Label78" runat="server" />
    <asp:TextBox ID="txtEmpPerDay" runat="server" />
    <asp:Label ID="Label79" runat="server" />
    <asp:TextBox ID="txtEmpPerWeek" runat="server" />
    <asp:Label ID="Label95" runat="server" />
    <asp:CheckBox ID="chkEmpAutoOvertime" runat="server" />
    <asp:Panel ID="VendorAccount" runat="server" />
    <asp:DropDownList ID="cmbDateShortCuts" runat="server" AutoPostBack="True"><asp:ListItem>All Dates</asp:ListItem><asp:ListItem>Today</asp:ListItem><asp:ListItem>As Of</asp:ListItem><asp:ListItem>As of Last Month</asp:ListItem><asp:ListItem>As of Last Year</asp:ListItem><asp:ListItem>This Week to Date</asp:ListItem><asp:ListItem>This Month to Date</asp:ListItem><asp:ListItem>This Quarter to Date</asp:ListItem><asp:ListItem>This Year to Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Quarter</asp:ListItem><asp:ListItem>This Fiscal Quarter</asp:ListItem><asp:ListItem>Last Week</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>Last Quarter</asp:ListItem><asp:ListItem>Last Year</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label92" runat="server" />
    <asp:TextBox ID="txtStartDate" runat="server" />
    <asp:Label ID="Label93" runat="server" />
    <asp:TextBox ID="txtEndDate" runat="server" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
    <asp:LinkButton ID="LinkPrint" runat="server" Text="LinkPrint" />
    <asp:Table ID="Table1" runat="server" />
    <asp:Label ID="Label86" runat="server" />
    <asp:Label ID="Label87" runat="server" />
    <asp:Label ID="Label88" runat="server" />
    <asp:TextBox ID="TotalVendorBillTime" runat="server" />
    <asp:TextBox ID="lblVBTime_Total" runat="server" />
    <asp:TextBox ID="lblVBTime_Avg" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_HOL" runat="server" />
    <asp:TextBox ID="lblVBExp_Total" runat="server" />
    <asp:TextBox ID="lblVBExp_Avg" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_SICK" runat="server" />
    <asp:TextBox ID="lblOtherTime_Total" runat="server" />
    <asp:TextBox ID="lblOtherTime_Avg" runat="server" />
    <asp:TextBox ID="lblAllowedHrs_TOTAL" runat="server" />
    <asp:TextBox ID="lblOtherExp_Total" runat="server" />
    <asp:TextBox ID="lblOtherExp_Avg" runat="server" />
    <asp:TextBox ID="TextBox1" runat="server" />
    <asp:TextBox ID="lblGrandTotal1" runat="server" />
    <asp:TextBox ID="lblGrandTotal2" runat="server" />
    <asp:Table ID="Table2" runat="server" />
    <asp:Label ID="lblTotalVendorProjects_LABEL" runat="server" />
    <asp:Label ID="lblPO" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_UnbilledAmount" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label50" runat="server" />
    <asp:HiddenField ID="hdnPreviousCostRateValue" runat="server" />
    <asp:HiddenField ID="hdnFSDirectMulti" runat="server" />
    <asp:HiddenField ID="hdnConfirmStatus" runat="server" />
    <asp:HiddenField ID="hdnRemoveUser" runat="server" />
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblSelectedVendor" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="lnkViewjournal" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
    <asp:LinkButton ID="lnkTasks" runat="server" Text="lnkTasks" />
    <asp:LinkButton ID="lnkViewTasks" runat="server" Text="lnkViewTasks" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="lnkAttachFiles" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="lnkClone" />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
    <asp:Panel ID="VendorTabs" runat="server" />
    <asp:Panel ID="btnVenGeneral" runat="server" />
    <asp:Panel ID="btnVenRate" runat="server" />
    <asp:Panel ID="btnVenDetail" runat="server" />
    <asp:Panel ID="btnVenAccount" runat="server" />
    <asp:LinkButton ID="lnkProjHistory" runat="server" Text="lnkProjHistory" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="lnkPrevious" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="lnkNext" />
    <asp:Panel ID="VendorGeneral" runat="server" />
    <asp:Label ID="lblEmpID" runat="server" />
    <asp:TextBox ID="txtEmpID" runat="server" />
    <asp:Label ID="lblEmpSS" runat="server" />
    <asp:TextBox ID="txtEmpSS" runat="server" />
    <asp:Label ID="lblEmpRole" runat="server" />
    <asp:DropDownList ID="ddEmpRole" runat="server" DataTextField="VenRole" DataValueField="VenRoleIndex" />
    <asp:Label ID="lblEmpDep" runat="server" />
    <asp:TextBox ID="txtCompany" runat="server" />
    <asp:Label ID="lblSubmitTo" runat="server" />
    <asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem>Anyone</asp:ListItem><asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem><asp:ListItem>Employee Manager</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblEmpName" runat="server" />
    <asp:DropDownList ID="ddEmpName" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblEmpFName" runat="server" />
    <asp:TextBox ID="txtEmpFName" runat="server" />
    <asp:Label ID="lblEmpMI" runat="server" />
    <asp:TextBox ID="txtEmpMI" runat="server" />
    <asp:Label ID="lblEmpLName" runat="server" />
    <asp:TextBox ID="txtEmpLName" runat="server" />
    <asp:Label ID="lblEmpManager" runat="server" />
    <asp:TextBox ID="txtMangr" runat="server" />
    <asp:Image ID="lstcmbEmpMgr" runat="server" />
    <asp:Label ID="lblEmpTitle" runat="server" />
    <asp:TextBox ID="txtEmpTitle" runat="server" />
    <asp:Label ID="lblEmpStatus" runat="server" />
    <asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label94" runat="server" />
    <asp:TextBox ID="txtVendorDefaultGroup" runat="server" />
    <asp:Image ID="imgLstDefaultGroup" runat="server" />
    <asp:Label ID="Label16" runat="server" />
    <asp:TextBox ID="txtLogin" runat="server" />
    <asp:Label ID="lblEmpStreet" runat="server" />
    <asp:TextBox ID="txtEmpStreet" runat="server" />
    <asp:Label ID="lblEmpStreet2" runat="server" />
    <asp:TextBox ID="txtEmpstreet2" runat="server" />
    <asp:Label ID="lblEmpCity" runat="server" />
    <asp:TextBox ID="txtEmpCity" runat="server" />
    <asp:Label ID="lblEmpState" runat="server" />
    <asp:TextBox ID="txtEmpState" runat="server" />
    <asp:Label ID="lblEmpZip" runat="server" />
    <asp:TextBox ID="txtEmpZip" runat="server" />
    <asp:Label ID="lblEmpCountry" runat="server" />
    <asp:TextBox ID="txtEmpCountry" runat="server" />
    <asp:Label ID="lblEmpPhone" runat="server" />
    <asp:TextBox ID="txtEmpPhone" runat="server" />
    <asp:Label ID="lblEmpExt" runat="server" />
    <asp:TextBox ID="txtEmpExt" runat="server" />
    <asp:Label ID="lblEmpFax" runat="server" />
    <asp:TextBox ID="txtEmpFax" runat="server" />
    <asp:Label ID="lblMobNo" runat="server" />
    <asp:TextBox ID="txtMobNo" runat="server" />
    <asp:Label ID="lblEmpEmail" runat="server" />
    <asp:TextBox ID="txtEmpEmail" runat="server" />
    <asp:Label ID="lblEmpOther1" runat="server" />
    <asp:TextBox ID="txtEmpOther1" runat="server" style="top:0px;left:0px;width:120px;" />
    <asp:Label ID="lblEmpSecurity" runat="server" />
    <asp:DropDownList ID="ddEmpSecurity" runat="server" AppendDataBoundItems="True"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblMemo" runat="server" />
    <img id="memoTimeStamp" runat="server" src="" alt="" />
    <asp:TextBox ID="txtEmpMemo" runat="server" />
    <asp:CheckBox ID="chkWebUser" runat="server" />
    <asp:CheckBox ID="chkEmpBQUser" runat="server" />
    <asp:Label ID="lblEmpOther2" runat="server" />
    <asp:TextBox ID="txtEmpOther2" runat="server" style="top:0px;left:0px;width:120px;" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_Unbilledcost" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label51" runat="server" />
    <asp:TextBox ID="txtTotalVendorProjects" runat="server" />
    <asp:TextBox ID="lblTotalPO" runat="server" />
    <asp:TextBox ID="lblUnBilledAmt" runat="server" />
    <asp:TextBox ID="lblUnBilledAmt_Cost" runat="server" />
    <asp:Table ID="Table3" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_cell1" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label1" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_cell2" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label4" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_Profit" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label6" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_CostofBilled" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="lblBilledAmt" runat="server" />
    <asp:TextBox ID="lblProfit" runat="server" />
    <asp:TextBox ID="lblProfit_Percent" runat="server" />
    <asp:TextBox ID="lblBilledCost" runat="server" />
    <asp:Table ID="Table4" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="TableHeaderCell1" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="lblTotalSpent" runat="server" />
    <asp:Panel ID="VendorHistory" runat="server" />
    <iframe id="ifVendorHistory" runat="server" src="about:blank" frameborder="0" style="display:none;width:100%;height:400px;border:0"></iframe>
    <asp:HiddenField ID="hdnVenEditFocus" runat="server" Value="0" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:TextBox ID="PanelToShow" runat="server" />
  </form>
</body>
</html>
