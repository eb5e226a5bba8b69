<%@ Page Inherits="WebSuite.TimeExpense_SimpleEL" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:RadioButton ID="optUnits" runat="server" GroupName="grpUnitsAmount" Checked="True" Text="Units" /><br />
    <asp:RadioButton ID="optAmount" runat="server" GroupName="grpUnitsAmount" Text="Amount" /><br />
    <asp:GridView ID="gridELSimple" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
      <Columns>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtExpID" runat="server" Text='<%# Eval("ExpID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtELDescription" runat="server" Text='<%# Eval("ELDescription") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H0" runat="server" Text='<%# Eval("H0") %>' /><asp:TextBox ID="ELMemo0" runat="server" Text='<%# Eval("ELMemo0") %>' /><asp:HiddenField ID="hdnELMoreOptions0" runat="server" Value='<%# Eval("ELMoreOptions0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A0" runat="server" Text='<%# Eval("A0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H1" runat="server" Text='<%# Eval("H1") %>' /><asp:TextBox ID="ELMemo1" runat="server" Text='<%# Eval("ELMemo1") %>' /><asp:HiddenField ID="hdnELMoreOptions1" runat="server" Value='<%# Eval("ELMoreOptions1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A1" runat="server" Text='<%# Eval("A1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H2" runat="server" Text='<%# Eval("H2") %>' /><asp:TextBox ID="ELMemo2" runat="server" Text='<%# Eval("ELMemo2") %>' /><asp:HiddenField ID="hdnELMoreOptions2" runat="server" Value='<%# Eval("ELMoreOptions2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A2" runat="server" Text='<%# Eval("A2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H3" runat="server" Text='<%# Eval("H3") %>' /><asp:TextBox ID="ELMemo3" runat="server" Text='<%# Eval("ELMemo3") %>' /><asp:HiddenField ID="hdnELMoreOptions3" runat="server" Value='<%# Eval("ELMoreOptions3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A3" runat="server" Text='<%# Eval("A3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H4" runat="server" Text='<%# Eval("H4") %>' /><asp:TextBox ID="ELMemo4" runat="server" Text='<%# Eval("ELMemo4") %>' /><asp:HiddenField ID="hdnELMoreOptions4" runat="server" Value='<%# Eval("ELMoreOptions4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A4" runat="server" Text='<%# Eval("A4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H5" runat="server" Text='<%# Eval("H5") %>' /><asp:TextBox ID="ELMemo5" runat="server" Text='<%# Eval("ELMemo5") %>' /><asp:HiddenField ID="hdnELMoreOptions5" runat="server" Value='<%# Eval("ELMoreOptions5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A5" runat="server" Text='<%# Eval("A5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H6" runat="server" Text='<%# Eval("H6") %>' /><asp:TextBox ID="ELMemo6" runat="server" Text='<%# Eval("ELMemo6") %>' /><asp:HiddenField ID="hdnELMoreOptions6" runat="server" Value='<%# Eval("ELMoreOptions6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A6" runat="server" Text='<%# Eval("A6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="RowTotal" HeaderText="Units" />
        <asp:BoundField DataField="RowTotalCost" HeaderText="Amount" />
      </Columns>
    </asp:GridView>
    Message <asp:TextBox ID="txtMsg" runat="server" /><br />
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    </asp:Panel>
    <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" /><br />
    <asp:CheckBox ID="chkShowMemo" runat="server" Text="Show Memo" /><br />
    <asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Show Memo on Journal" /><br />
    <asp:CheckBox ID="chkMemoOnInvoice" runat="server" Text="Show Memo on Invoice" /><br />
    <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match By Name" /><br />
    <asp:CheckBox ID="chkShowTotals" runat="server" Text="Show Totals" /><br />
    <asp:CheckBox ID="chkShowWeekends" runat="server" AutoPostBack="True" Text="Show Weekends" /><br />
    <asp:CheckBox ID="chkShowControlUnits" runat="server" Text="Show Control Units" /><br />
    <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Filters" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
    <asp:LinkButton ID="lnkClearBlankRows" runat="server" Text="Clear Blank Rows" />
    <asp:LinkButton ID="lnkPrintEL1" runat="server" Text="Print Employee Expenses" />
    <asp:LinkButton ID="lnkPrintEL2" runat="server" Text="Print Expense Log" />
    <asp:LinkButton ID="lnkPrintEL3" runat="server" Text="Print Project Expense" />
    <asp:LinkButton ID="lnkPrintEL4" runat="server" Text="Print Project Expense (with memo)" />
    <asp:LinkButton ID="lnkPrintEL5" runat="server" Text="Print Project Expense by Expense Code" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:Panel ID="pnlSelection" runat="server">
    <asp:Label ID="lblViewBy" runat="server" Text="View By" /> <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblEmpProj" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmpProj" runat="server" /><asp:Image ID="lstcmbEmp1" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblPeriodIncl" runat="server" Text="Period Incl" /> <asp:TextBox ID="txtSimpleELDate" runat="server" /><br />
    <asp:Label ID="lblMoreFilters" runat="server" Text="More Filters" /> <asp:DropDownList ID="ddApplyFilters" runat="server" /><br />
    <asp:Image ID="lstProject" runat="server" />
    <asp:Image ID="lstExpense" runat="server" />
    Memo <asp:TextBox ID="txtMemo" runat="server" /><br />
    <asp:CheckBox ID="chkSELShowMore" runat="server" Text="Show More" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /><br />
    <asp:CheckBox ID="chkBillStatus" runat="server" Text="Billed" /><br />
    <asp:CheckBox ID="chkReimb" runat="server" Text="Reimbursable" /><br />
    <asp:CheckBox ID="chkPaid" runat="server" Text="Paid" /><br />
    <asp:CheckBox ID="chkELXtra" runat="server" Text="Extra" /><br />
    <asp:CheckBox ID="chkCostIncludesPurchaseTax" runat="server" Text="Cost Includes Purchase Tax" /><br />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
    <asp:HiddenField ID="txtShowAmount" runat="server" Value="0" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="HiddenF1" runat="server" />
    <asp:Panel ID="pnlSummary" runat="server"><asp:Label ID="lblSummary" runat="server" /></asp:Panel>
    <asp:Panel ID="pnlTotal" runat="server">
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" /><br />
    Billable Percentage <asp:Label ID="lblTotalBillablePerc" runat="server" /><br />
    <asp:Label ID="lblCaptionBillableUnits" runat="server" Text="Billable Units" /> <asp:Label ID="lblBillableUnits" runat="server" /><br />
    <asp:Label ID="lblCaptionNonBillableUnits" runat="server" Text="Non-Billable Units" /> <asp:Label ID="lblNonBillableUnits" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalCostAmount" runat="server" Text="Total Cost Amount" /> <asp:Label ID="lblTotalCostAmt" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalUnits" runat="server" Text="Total Units" /> <asp:Label ID="lblTotalUnits" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalBillableAmt" runat="server" Text="Total Billable Amount" /> <asp:Label ID="lblTotalBillableAmt" runat="server" /><br />
    <asp:Label ID="lblCaptionTotalNonBillableAmt" runat="server" Text="Total Non-Billable Amount" /> <asp:Label ID="lblTotalNonBillableAmt" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="hdnSELOPtionalPanelSecurity" runat="server" />
    <asp:HiddenField ID="hdnCostIncludesPurchaseTax" runat="server" Value="False" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
