<%@ Page Inherits="WebSuite.Vendor_VendorEdit" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="hdnPreviousCostRateValue" runat="server" />
    <asp:HiddenField ID="hdnFSDirectMulti" runat="server" />
    <asp:HiddenField ID="hdnConfirmStatus" runat="server" />
    <asp:HiddenField ID="hdnRemoveUser" runat="server" />
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblSelectedVendor" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkTasks" runat="server" Text="Tasks" />
    <asp:LinkButton ID="lnkViewTasks" runat="server" Text="View Tasks" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkCovertToEmp" runat="server" Text="Convert to Employee" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="True" /><br />
    <asp:Panel ID="VendorTabs" runat="server">
    <asp:Panel ID="btnVenGeneral" runat="server">General</asp:Panel>
    <asp:Panel ID="btnVenRate" runat="server">Rates</asp:Panel>
    <asp:Panel ID="btnVenDetail" runat="server">Details</asp:Panel>
    <asp:Panel ID="btnVenAccount" runat="server">Account</asp:Panel>
    </asp:Panel>
    <asp:LinkButton ID="lnkProjHistory" runat="server" Text="History" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:Panel ID="VendorGeneral" runat="server">
    <asp:Label ID="lblEmpID" runat="server" Text="Vendor ID:" /> <asp:TextBox ID="txtEmpID" runat="server" /><br />
    <asp:Label ID="lblEmpSS" runat="server" Text="SSN:" /> <asp:TextBox ID="txtEmpSS" runat="server" /><br />
    <asp:Label ID="lblEmpRole" runat="server" Text="Role:" /> <asp:DropDownList ID="ddEmpRole" runat="server" DataTextField="VenRole" DataValueField="VenRoleIndex" /><br />
    <asp:Label ID="lblEmpDep" runat="server" /> <asp:TextBox ID="txtCompany" runat="server" /><br />
    <asp:Label ID="lblSubmitTo" runat="server" Text="Submit To:" /> <asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem>Anyone</asp:ListItem><asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem><asp:ListItem>Employee Manager</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpName" runat="server" Text="Salutation:" /> <asp:DropDownList ID="ddEmpName" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpFName" runat="server" Text="First Name:" /> <asp:TextBox ID="txtEmpFName" runat="server" /><br />
    <asp:Label ID="lblEmpMI" runat="server" Text="MI:" /> <asp:TextBox ID="txtEmpMI" runat="server" /><br />
    <asp:Label ID="lblEmpLName" runat="server" Text="Last Name:" /> <asp:TextBox ID="txtEmpLName" runat="server" /><br />
    <asp:Label ID="lblEmpManager" runat="server" Text="Manager:" /> <asp:TextBox ID="txtMangr" runat="server" /> <asp:Image ID="lstcmbEmpMgr" runat="server" /> <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Employee Filters" /><br />
    <asp:Label ID="lblEmpTitle" runat="server" Text="Title:" /> <asp:TextBox ID="txtEmpTitle" runat="server" /><br />
    <asp:Label ID="lblEmpStatus" runat="server" Text="Status:" /> <asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label94" runat="server" Text="Default Group:" /> <asp:TextBox ID="txtVendorDefaultGroup" runat="server" /> <asp:Image ID="imgLstDefaultGroup" runat="server" /><br />
    <asp:Label ID="Label16" runat="server" Text="Login:" /> <asp:TextBox ID="txtLogin" runat="server" /><br />
    <asp:Label ID="lblEmpStreet" runat="server" Text="Street:" /> <asp:TextBox ID="txtEmpStreet" runat="server" /><br />
    <asp:Label ID="lblEmpStreet2" runat="server" Text="Street 2:" /> <asp:TextBox ID="txtEmpstreet2" runat="server" /><br />
    <asp:Label ID="lblEmpCity" runat="server" Text="City:" /> <asp:TextBox ID="txtEmpCity" runat="server" /><br />
    <asp:Label ID="lblEmpState" runat="server" Text="State:" /> <asp:TextBox ID="txtEmpState" runat="server" /><br />
    <asp:Label ID="lblEmpZip" runat="server" Text="Zip:" /> <asp:TextBox ID="txtEmpZip" runat="server" /><br />
    <asp:Label ID="lblEmpCountry" runat="server" Text="Country:" /> <asp:TextBox ID="txtEmpCountry" runat="server" /><br />
    <asp:Label ID="lblEmpPhone" runat="server" Text="Phone:" /> <asp:TextBox ID="txtEmpPhone" runat="server" /><br />
    <asp:Label ID="lblEmpExt" runat="server" Text="Ext:" /> <asp:TextBox ID="txtEmpExt" runat="server" /><br />
    <asp:Label ID="lblEmpFax" runat="server" Text="Fax:" /> <asp:TextBox ID="txtEmpFax" runat="server" /><br />
    <asp:Label ID="lblMobNo" runat="server" Text="Mobile:" /> <asp:TextBox ID="txtMobNo" runat="server" /><br />
    <asp:Label ID="lblEmpEmail" runat="server" Text="Email:" /> <asp:TextBox ID="txtEmpEmail" runat="server" /><br />
    <asp:Label ID="lblEmpOther1" runat="server" Text="Custom 1:" /> <asp:TextBox ID="txtEmpOther1" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblEmpSecurity" runat="server" Text="Security:" /> <asp:DropDownList ID="ddEmpSecurity" runat="server" AppendDataBoundItems="True"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <img id="memoTimeStamp" runat="server" src="" alt="" /> <asp:TextBox ID="txtEmpMemo" runat="server" /><br />
    <asp:CheckBox ID="chkWebUser" runat="server" Text="Web user" /><br />
    <asp:CheckBox ID="chkEmpBQUser" runat="server" Text="Application user" /><br />
    <asp:Label ID="lblEmpOther2" runat="server" Text="Custom 2:" /> <asp:TextBox ID="txtEmpOther2" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    </asp:Panel>
    <asp:Panel ID="VendorRate" runat="server">
    <asp:Label ID="Label35" runat="server" Text="Bill Rates" /><br />
    <asp:Label ID="Label36" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtEmpBR" runat="server" /><br />
    <asp:Label ID="Label37" runat="server" Text="Overtime Bill Rate:" /> <asp:TextBox ID="txtEmpBROT" runat="server" /><br />
    <asp:Label ID="Label27" runat="server" Text="Cost Rates" /><br />
    <asp:Label ID="Label38" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="txtEmpCR" runat="server" /><br />
    <asp:Label ID="Label39" runat="server" Text="Overtime Cost Rate:" /> <asp:TextBox ID="txtEmpCROT" runat="server" /><br />
    <asp:Label ID="lblOverHeadMult" runat="server" Text="Overhead Multiplier:" /> <asp:TextBox ID="txtOverHeadMult" runat="server" /><br />
    <asp:Label ID="Label43" runat="server" Text="Dates" /><br />
    <asp:Label ID="Label3" runat="server" Text="Hired:" /> <asp:TextBox ID="txtHiredDate" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Released:" /> <asp:TextBox ID="txtReleaseDate" runat="server" /><br />
    <asp:Label ID="lblVendorCurrency" runat="server" Text="Currency:" /> <asp:DropDownList ID="ddVendorCurrency" runat="server" /><br />
    <asp:Label ID="lblVendorTerm" runat="server" Text="Terms:" /> <asp:DropDownList ID="ddVendorTerm" runat="server" /><br />
    <asp:Label ID="lblType" runat="server" />
    <asp:Label ID="lblVendorType" runat="server" Text="Type:" /> <asp:DropDownList ID="ddVendorType" runat="server" /><br />
    <asp:Label ID="lblAccounts" runat="server" />
    <asp:Label ID="lbl" runat="server" Text="Accounts Payable:" /> <asp:DropDownList ID="ddAccountsPayable" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="VendorDetail" runat="server">
    <asp:Label ID="Label64" runat="server" Text="Contact" /><br />
    <asp:Label ID="Label70" runat="server" Text="Name:" /> <asp:TextBox ID="txtEmpDetFName" runat="server" /><br />
    <asp:Label ID="Label71" runat="server" Text="Relationship:" /> <asp:TextBox ID="txtEmpRelation" runat="server" /><br />
    <asp:Label ID="Label72" runat="server" Text="Phone:" /> <asp:TextBox ID="txtEmpPh" runat="server" /><br />
    <asp:Label ID="Label80" runat="server" Text="Reminder" /><br />
    <asp:CheckBox ID="chkEmpDate" runat="server" Text="Remind on date" /><br />
    Reminder Date: <asp:TextBox ID="txtReminderDate" runat="server" /><br />
    <asp:Label ID="Label21" runat="server" Text="Reminders For:" /> <asp:TextBox ID="txtRemindersFor" runat="server" /> <asp:ImageButton ID="Image1" runat="server" AlternateText="List" /><br />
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
    <asp:Label ID="Label66" runat="server" Text="Next Reminder:" /> <asp:TextBox ID="txtNextReminderDate" runat="server" /><br />
    <asp:CheckBox ID="chkEmpRemind" runat="server" Text="Show reminder" /><br />
    <asp:Label ID="Label65" runat="server" Text="Reminder Message:" /> <asp:TextBox ID="txtEmpRemindMess" runat="server" /><br />
    <asp:CheckBox ID="chkAutoApproveTE" runat="server" Text="Auto-approve time entries" /><br />
    <asp:CheckBox ID="chkAutoApproveEL" runat="server" Text="Auto-approve expense entries" /><br />
    <asp:Label ID="Label12" runat="server" />
    <asp:Label ID="lblEmpOther3" runat="server" Text="Custom 3:" /> <asp:TextBox ID="txtEmpOther3" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblEmpOther4" runat="server" Text="Custom 4:" /> <asp:TextBox ID="txtEmpOther4" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="lblEmpOther5" runat="server" Text="Custom 5:" /> <asp:TextBox ID="txtEmpOther5" runat="server" style="top:0px;left:0px;width:120px;" /><br />
    <asp:Label ID="Label76" runat="server" Text="Standard Hours" /><br />
    <asp:Label ID="Label78" runat="server" Text="Per Day:" /> <asp:TextBox ID="txtEmpPerDay" runat="server" /><br />
    <asp:Label ID="Label79" runat="server" Text="Per Week:" /> <asp:TextBox ID="txtEmpPerWeek" runat="server" /><br />
    <asp:Label ID="Label95" runat="server" />
    <asp:CheckBox ID="chkEmpAutoOvertime" runat="server" Text="Automatic overtime" /><br />
    </asp:Panel>
    <asp:Panel ID="VendorAccount" runat="server">
    Date Range: <asp:DropDownList ID="cmbDateShortCuts" runat="server" AutoPostBack="True"><asp:ListItem>All Dates</asp:ListItem><asp:ListItem>Today</asp:ListItem><asp:ListItem>As Of</asp:ListItem><asp:ListItem>As of Last Month</asp:ListItem><asp:ListItem>As of Last Year</asp:ListItem><asp:ListItem>This Week to Date</asp:ListItem><asp:ListItem>This Month to Date</asp:ListItem><asp:ListItem>This Quarter to Date</asp:ListItem><asp:ListItem>This Year to Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Year</asp:ListItem><asp:ListItem>Last Fiscal Quarter</asp:ListItem><asp:ListItem>This Fiscal Quarter</asp:ListItem><asp:ListItem>Last Week</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>Last Quarter</asp:ListItem><asp:ListItem>Last Year</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label92" runat="server" Text="From:" /> <asp:TextBox ID="txtStartDate" runat="server" /><br />
    <asp:Label ID="Label93" runat="server" Text="To:" /> <asp:TextBox ID="txtEndDate" runat="server" /><br />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="LinkPrint" runat="server" Text="Print Vendor Account Tab" /><br />
    <asp:Table ID="Table1" runat="server" />
    <asp:Label ID="Label86" runat="server" Text="Vendor Bill Time:" /> <asp:TextBox ID="TotalVendorBillTime" runat="server" /><br />
    <asp:Label ID="Label87" runat="server" Text="Total:" /> <asp:TextBox ID="lblVBTime_Total" runat="server" /><br />
    <asp:Label ID="Label88" runat="server" Text="Average per Project:" /> <asp:TextBox ID="lblVBTime_Avg" runat="server" /><br />
    Vendor Bill Expenses: <asp:TextBox ID="lblAllowedHrs_HOL" runat="server" /><br />
    Total: <asp:TextBox ID="lblVBExp_Total" runat="server" /><br />
    Average per Project: <asp:TextBox ID="lblVBExp_Avg" runat="server" /><br />
    Other Time: <asp:TextBox ID="lblAllowedHrs_SICK" runat="server" /><br />
    Total: <asp:TextBox ID="lblOtherTime_Total" runat="server" /><br />
    Average per Project: <asp:TextBox ID="lblOtherTime_Avg" runat="server" /><br />
    Other Expenses: <asp:TextBox ID="lblAllowedHrs_TOTAL" runat="server" /><br />
    Total: <asp:TextBox ID="lblOtherExp_Total" runat="server" /><br />
    Average per Project: <asp:TextBox ID="lblOtherExp_Avg" runat="server" /><br />
    Grand Total: <asp:TextBox ID="TextBox1" runat="server" /><br />
    Total: <asp:TextBox ID="lblGrandTotal1" runat="server" /><br />
    Average per Project: <asp:TextBox ID="lblGrandTotal2" runat="server" /><br />
    <asp:Table ID="Table2" runat="server" />
    <asp:Label ID="lblTotalVendorProjects_LABEL" runat="server" Text="Projects:" /> <asp:TextBox ID="txtTotalVendorProjects" runat="server" /><br />
    <asp:Label ID="lblPO" runat="server" Text="Total Purchase Orders:" /> <asp:TextBox ID="lblTotalPO" runat="server" /><br />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_UnbilledAmount" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label50" runat="server" Text="Unbilled Amount:" /> <asp:TextBox ID="lblUnBilledAmt" runat="server" /><br />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_Unbilledcost" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label51" runat="server" Text="Unbilled Cost:" /> <asp:TextBox ID="lblUnBilledAmt_Cost" runat="server" /><br />
    <asp:Table ID="Table3" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_cell1" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label1" runat="server" Text="Billed Amount:" /> <asp:TextBox ID="lblBilledAmt" runat="server" /><br />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_cell2" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label4" runat="server" Text="Profit:" /> <asp:TextBox ID="lblProfit" runat="server" /><br />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_Profit" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label6" runat="server" Text="Profit %:" /> <asp:TextBox ID="lblProfit_Percent" runat="server" /><br />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="thc_CostofBilled" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label2" runat="server" Text="Billed Cost:" /> <asp:TextBox ID="lblBilledCost" runat="server" /><br />
    <asp:Table ID="Table4" runat="server" />
    <asp:Table runat="server"><asp:TableHeaderRow><asp:TableHeaderCell ID="TableHeaderCell1" runat="server" /></asp:TableHeaderRow></asp:Table>
    <asp:Label ID="Label7" runat="server" Text="Total Spent:" /> <asp:TextBox ID="lblTotalSpent" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="VendorHistory" runat="server">
    <iframe id="ifVendorHistory" runat="server" src="about:blank" frameborder="0" style="display:none;width:100%;height:400px;border:0"></iframe>
    </asp:Panel>
    <asp:HiddenField ID="hdnVenEditFocus" runat="server" Value="0" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:TextBox ID="PanelToShow" runat="server" />
  </form>
</body>
</html>
