<%@ Page Inherits="WebSuite.Estimate" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Estimate</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server">
      <asp:Label ID="lblEstimateID" runat="server" /> <asp:DropDownList ID="ddEstimateId" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="Label10" runat="server" Text="Description:" /> <asp:TextBox ID="txEstimateDesc" runat="server" /><br />
      <asp:Label ID="Label8" runat="server" Text="Created By:" /> <asp:TextBox ID="txtcreatedby" runat="server" /><asp:Image ID="lstEmp" runat="server" /><br />
      <asp:Label ID="Label11" runat="server" Text="Status:" /> <asp:DropDownList ID="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
      <asp:CheckBox ID="chkApprove" runat="server" Text="Approved" /><br />
      <asp:LinkButton ID="lnkbtnshowbudget" runat="server" Text="Show Budget..." />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Service Total:" /> <asp:TextBox ID="txtLabTotal" runat="server" /><br />
      <asp:Label ID="Label2" runat="server" /> <asp:TextBox ID="txtExpTotal" runat="server" /><br />
      <asp:Label ID="Label3" runat="server" Text="Misc. Amount:" /> <asp:TextBox ID="txtMiscAmt" runat="server" /><asp:CustomValidator ID="CVMiscAmt" runat="server" /><br />
      <asp:Label ID="Label4" runat="server" Text="Total:" /> <asp:TextBox ID="txtTotal" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="Paneltab" runat="server">
      <asp:Panel ID="Panel3" runat="server"><asp:LinkButton ID="lnkservices" runat="server" Text="Services" /></asp:Panel>
      <asp:Panel ID="Panel4" runat="server"><asp:LinkButton ID="lnkExpenses" runat="server" Text="Expenses" /></asp:Panel>
    </asp:Panel>
    <asp:DataGrid ID="gridService" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="10">
      <PagerStyle Mode="NumericPages" Position="TopAndBottom" />
      <Columns>
        <asp:BoundColumn DataField="BAID" SortExpression="BAID" HeaderText="BAID" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="EmployeeID" />
        <asp:BoundColumn DataField="Activity" SortExpression="Activity" HeaderText="Activity" />
        <asp:BoundColumn DataField="BADescription" SortExpression="BADescription" HeaderText="BADescription" />
        <asp:BoundColumn DataField="BAHours" SortExpression="BAHours" HeaderText="BAHours" />
        <asp:BoundColumn DataField="BARate" SortExpression="BARate" HeaderText="BARate" />
        <asp:BoundColumn DataField="EGID" SortExpression="EGID" HeaderText="EGID" />
        <asp:BoundColumn DataField="PercentComplete" SortExpression="PercentComplete" HeaderText="PercentComplete" />
        <asp:BoundColumn DataField="ChargeAmount" SortExpression="ChargeAmount" HeaderText="ChargeAmount" Visible="False" />
        <asp:BoundColumn DataField="CostAmount" SortExpression="CostAmount" HeaderText="CostAmount" Visible="False" />
        <asp:BoundColumn DataField="ActualHours" SortExpression="ActualHours" HeaderText="ActualHours" Visible="False" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:TextBox ID="txtAmtSer" runat="server" ReadOnly="True" /><asp:LinkButton ID="imgEditSrvc" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /><asp:LinkButton ID="imgDeleteButtonSrvc" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /><asp:LinkButton ID="lnkAddNewAct" runat="server" Visible="False" /></ItemTemplate>
          <FooterTemplate><asp:LinkButton ID="lnkAddNewAct" runat="server" CommandArgument="AddActivity" Text="Add" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="GridExpense" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="10">
      <PagerStyle Mode="NumericPages" Position="TopAndBottom" />
      <Columns>
        <asp:BoundColumn DataField="BEID" SortExpression="BEID" HeaderText="BEID" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="EmployeeID" />
        <asp:BoundColumn DataField="Expense" SortExpression="Expense" HeaderText="Expense" />
        <asp:BoundColumn DataField="BEDescription" SortExpression="BEDescription" HeaderText="BEDescription" />
        <asp:BoundColumn DataField="BEUnits" SortExpression="BEUnits" HeaderText="BEUnits" />
        <asp:BoundColumn DataField="BEAmt" SortExpression="BEAmt" HeaderText="BEAmt" />
        <asp:BoundColumn DataField="BEMarkup" SortExpression="BEMarkup" HeaderText="BEMarkup" />
        <asp:BoundColumn DataField="BETax1_Rate" SortExpression="BETax1_Rate" HeaderText="BETax1_Rate" />
        <asp:BoundColumn DataField="BETax2_Rate" SortExpression="BETax2_Rate" HeaderText="BETax2_Rate" />
        <asp:BoundColumn DataField="BETax3_Rate" SortExpression="BETax3_Rate" HeaderText="BETax3_Rate" />
        <asp:BoundColumn DataField="PercentComplete" SortExpression="PercentComplete" HeaderText="PercentComplete" />
        <asp:BoundColumn DataField="XGID" SortExpression="XGID" HeaderText="XGID" />
        <asp:BoundColumn DataField="ELChargeAmount" SortExpression="ELChargeAmount" HeaderText="ELChargeAmount" Visible="False" />
        <asp:BoundColumn DataField="ELCostAmount" SortExpression="ELCostAmount" HeaderText="ELCostAmount" Visible="False" />
        <asp:BoundColumn DataField="ActualUnits" SortExpression="ActualUnits" HeaderText="ActualUnits" Visible="False" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:TextBox ID="txtAmtExp" runat="server" ReadOnly="True" /><asp:LinkButton ID="imgEditExpense" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /><asp:LinkButton ID="imgDeleteButtonExpense" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /><asp:LinkButton ID="lnkAddNewExp" runat="server" Visible="False" /></ItemTemplate>
          <FooterTemplate><asp:LinkButton ID="lnkAddNewExp" runat="server" CommandArgument="AddExpense" Text="Add" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlEditTB" runat="server">
      <asp:LinkButton ID="lnkHelpEditTB" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrintEditTB" runat="server" Text="Print Estimate Details" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkAddNewExpenseEditTB" runat="server" Text="Add New Expense" />
      <asp:LinkButton ID="lnkAddNewActivityEditTB" runat="server" Text="Add New Activity" />
      <asp:LinkButton ID="lnkReturnEditTB" runat="server" Text="Return" />
    </asp:Panel>
    <asp:Panel ID="pnlEditPanel" runat="server">
      <asp:Label ID="Label25" runat="server" />
      <asp:Label ID="lblAC" runat="server" /> <asp:TextBox ID="txtact" runat="server" /><asp:Image ID="lstact" runat="server" /><br />
      <asp:Label ID="lblActivityGrp" runat="server" /> <asp:DropDownList ID="ddAGID" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblEC" runat="server" /> <asp:TextBox ID="txtExp" runat="server" /><asp:Image ID="lstexp" runat="server" /><br />
      <asp:Label ID="lblExpGrp" runat="server" /> <asp:DropDownList ID="ddXGID" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblUnit" runat="server" Text="Units:" /> <asp:TextBox ID="txtUnit" runat="server" /><asp:CustomValidator ID="CVUnit" runat="server" /><br />
      <asp:Label ID="lblHrs" runat="server" Text="Hours:" /> <asp:TextBox ID="txtHrs" runat="server" /><asp:CustomValidator ID="CVHrs" runat="server" /><br />
      <asp:Label ID="Label17" runat="server" Text="Description:" /> <asp:TextBox ID="txtDesc" runat="server" /><br />
      <asp:Label ID="lblRate" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtRate" runat="server" /><asp:CustomValidator ID="CVRate" runat="server" /><br />
      <asp:Label ID="lblCost" runat="server" Text="Cost:" /> <asp:TextBox ID="txtCost" runat="server" /><asp:CustomValidator ID="CVCost" runat="server" /><br />
      <asp:Label ID="lblMU" runat="server" Text="Markup:" /> <asp:TextBox ID="txtMU" runat="server" /><asp:CustomValidator ID="CVMu" runat="server" /><br />
      <asp:Label ID="lblTax1" runat="server" Text="Tax 1:" /> <asp:TextBox ID="txtTax1" runat="server" /><asp:CustomValidator ID="CVTax1" runat="server" /><br />
      <asp:Label ID="lblTax2" runat="server" Text="Tax 2:" /> <asp:TextBox ID="txtTax2" runat="server" /><asp:CustomValidator ID="CVTax2" runat="server" /><br />
      <asp:Label ID="lblTax3" runat="server" Text="Tax 3:" /> <asp:TextBox ID="txtTax3" runat="server" /><asp:CustomValidator ID="CVTax3" runat="server" /><br />
      <asp:Label ID="Label24" runat="server" Text="% Complete:" /> <asp:TextBox ID="txtDone" runat="server" /><asp:CustomValidator ID="CVDone" runat="server" /><br />
      <asp:Label ID="Label5" runat="server" />
      <asp:LinkButton ID="lnkShowCustomFields" runat="server" Text="(--) Custom Fields" />
      <asp:Panel ID="PanelCustomFields22" runat="server">
        <asp:Label ID="Lbl1Other1" runat="server" /> <asp:TextBox ID="TxtOther1" runat="server" style="position:absolute; top:600px; left:0px; width:150px;" /><asp:Image ID="imgCustom1" runat="server" /><br />
        <asp:Label ID="Lbl1Other2" runat="server" /> <asp:TextBox ID="TxtOther2" runat="server" style="position:absolute; top:625px; left:0px; width:150px;" /><asp:Image ID="imgCustom2" runat="server" /><br />
        <asp:Label ID="Lbl1Other3" runat="server" /> <asp:TextBox ID="TxtOther3" runat="server" style="position:absolute; top:650px; left:0px; width:150px;" /><asp:Image ID="imgCustom3" runat="server" /><br />
      </asp:Panel>
      <asp:LinkButton ID="lnkExpandMemo" runat="server" Text="(--) Memo" />
      <asp:Panel ID="PanelMemo" runat="server">
        <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtEstimateItemMemo" runat="server" /><br />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <div id="toolbar" runat="server"></div>
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrintEst" runat="server" Text="Print Estimate Details" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
      <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkDeleteEstimate" runat="server" Text="Delete Estimate" />
      <asp:LinkButton ID="lnkInvoice" runat="server" Text="Invoice" />
      <asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" />
      <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
      <asp:LinkButton ID="lnkCreatebudget" runat="server" Text="Create Budget" />
      <asp:LinkButton ID="lnkWorkflow" runat="server" Text="Workflow" />
    </asp:Panel>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <input type="hidden" id="Hidden2" value="0" />
    <input type="hidden" id="cmdDeletEstimate" />
    <div id="Conformationdiv" runat="server"></div>
  </form>
</body>
</html>
