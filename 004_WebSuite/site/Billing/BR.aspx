<%@ Page AutoEventWireup="false" Inherits="WebSuite.br" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Billing Review</title>
  <style type="text/css">.hdn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="BR" runat="server">
    <asp:Panel ID="pnlactionstrip" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkAddProjects" runat="server" Text="Add Projects" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
      <asp:LinkButton ID="lnkProcessDraft" runat="server" Text="Process as Draft" />
      <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
      <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" />
    </asp:Panel>
    <asp:Panel ID="selectionPanel" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View By" />
      <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true" /><br />
      <asp:Label ID="lblItemFrom" runat="server" Text="From" />
      <asp:TextBox ID="txtIDFrom" runat="server" />
      <asp:Image ID="lnkListIDFrom" runat="server" /><br />
      <asp:Label ID="lblItemTo" runat="server" Text="To" />
      <asp:TextBox ID="txtIDTo" runat="server" />
      <asp:Image ID="lnkListIDTo" runat="server" /><br />
      <asp:Label ID="lblPeriod" runat="server" Text="Period" />
      <asp:DropDownList ID="cmbPeriod" runat="server">
        <asp:ListItem>All</asp:ListItem>
        <asp:ListItem>As Of</asp:ListItem>
        <asp:ListItem>This Month</asp:ListItem>
        <asp:ListItem>Last Month</asp:ListItem>
        <asp:ListItem>As Of Last Month</asp:ListItem>
        <asp:ListItem>This Year To Date</asp:ListItem>
        <asp:ListItem>This Year</asp:ListItem>
        <asp:ListItem>This Fiscal Year To Date</asp:ListItem>
        <asp:ListItem>This Fiscal Year</asp:ListItem>
        <asp:ListItem>Last 2 Months</asp:ListItem>
        <asp:ListItem>Last 3 Months</asp:ListItem>
        <asp:ListItem>Custom</asp:ListItem>
      </asp:DropDownList><br />
      <asp:Label ID="lblDateFrom" runat="server" Text="Date From" />
      <asp:TextBox ID="txtDateFrom" runat="server" /><br />
      <asp:Label ID="lblDateTo" runat="server" Text="Date To" />
      <asp:TextBox ID="txtDateTo" runat="server" /><br />
      Minimum Bill Amount <asp:TextBox ID="txtminBillAmt" runat="server" /><br />
      <asp:LinkButton ID="lnkFilter" runat="server" Text="Filter" />
    </asp:Panel>
    <asp:Panel ID="pnlBRGrid" runat="server">
      <asp:GridView ID="gridBR" runat="server" AutoGenerateColumns="False" ShowFooter="True" ClientIDMode="AutoID">
        <Columns>
          <asp:TemplateField HeaderText="Bill"><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkBill" runat="server" /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="G"><ItemTemplate><asp:TextBox ID="txtGrp" runat="server" Text='<%# Eval("G") %>' /></ItemTemplate></asp:TemplateField>
          <asp:BoundField DataField="ProjectID" HeaderText="ProjectID" />
          <asp:BoundField DataField="Description" HeaderText="Description" />
          <asp:BoundField DataField="AmtBilled" HeaderText="AmtBilled" />
          <asp:BoundField DataField="ContractType" HeaderText="ContractType" />
          <asp:BoundField DataField="Hrs" HeaderText="Hrs" />
          <asp:TemplateField HeaderText="Expenses"><ItemTemplate><asp:TextBox ID="txtExpenses" runat="server" AutoPostBack="true" OnTextChanged="txtExpenses_TextChanged" Text='<%# Eval("Exp") %>' /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Net Bill"><ItemTemplate><asp:TextBox ID="txtAmtNextDue" runat="server" AutoPostBack="true" OnTextChanged="txtAmtNextDue_TextChanged" Text='<%# Eval("AmtNextDue", "{0:C}") %>' /><asp:HiddenField ID="hdnNetBill" runat="server" Value="0" /><asp:HiddenField ID="hdnBillableGrid" runat="server" Value="0" /><asp:HiddenField ID="hdnServiceAmt" runat="server" Value="0" /><asp:HiddenField ID="hdnServiceTaxAmt" runat="server" Value="0" /><asp:HiddenField ID="hdnMainServiceTaxAmt" runat="server" Value="0" /><asp:HiddenField ID="hdnFixedFeeAmt" runat="server" Value="0" /><asp:HiddenField ID="hdnTotalLabour" runat="server" Value="0" /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Discount"><ItemTemplate><asp:TextBox ID="txtDiscount" runat="server" AutoPostBack="true" OnTextChanged="txtDiscount_TextChanged" Text='<%# Eval("Discount") %>' /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Retainer"><ItemTemplate><asp:TextBox ID="txtRetainer" runat="server" AutoPostBack="true" OnTextChanged="txtRetainer_TextChanged" Text='<%# Eval("Retainer") %>' /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Percent Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" AutoPostBack="true" OnTextChanged="txtPercentComplete_TextChanged" Text='<%# Eval("PercentComplete") %>' /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Invoice Date"><ItemTemplate><asp:TextBox ID="txtInvDate" runat="server" Text='<%# Eval("InvDate", "{0:d}") %>' /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Memo"><ItemTemplate><asp:LinkButton ID="LnkMemo" runat="server" Text="Memo" /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Details"><ItemTemplate><asp:LinkButton ID="lnkTimeDetails" runat="server" Text="Time" OnClick="fp_GridBRShowTimeDetails" /> <asp:LinkButton ID="lnkExpDetails" runat="server" Text="Expenses" OnClick="fp_GridBRShowExpenseDetails" /> <asp:LinkButton ID="lnkWUD" runat="server" Text="WUD" OnClick="lnkWUD_Click" /> <asp:LinkButton ID="lnkProjJournal" runat="server" Text="Journal" /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Class"><ItemTemplate><asp:DropDownList ID="ddClassID_BR" runat="server" /></ItemTemplate></asp:TemplateField>
          <asp:BoundField DataField="ContractAmount" HeaderText="ContractAmount" />
          <asp:TemplateField HeaderText="AR Account"><ItemTemplate><asp:DropDownList ID="ddARAccountID_BR" runat="server" /></ItemTemplate></asp:TemplateField>
          <asp:BoundField DataField="AmtPaid" HeaderText="AmtPaid" />
          <asp:BoundField DataField="AmtOwed" HeaderText="AmtOwed" />
          <asp:BoundField DataField="AmtBillable" HeaderText="AmtBillable" />
          <asp:BoundField DataField="RetPaid" HeaderText="RetPaid" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="RetApply" HeaderText="RetApply" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="RetAvail" HeaderText="RetAvail" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ClientRetAvail" HeaderText="ClientRetAvail" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="RetainageAmt" HeaderText="RetainageAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="RetainageTillDate" HeaderText="RetainageTillDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ProjectPONum" HeaderText="ProjectPONum" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="MaxRetainageAmt" HeaderText="MaxRetainageAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="DueDate" HeaderText="DueDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ClientID" HeaderText="ClientID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="Joint" HeaderText="Joint" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="Row" HeaderText="Row" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ParentProject" HeaderText="ParentProject" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="PhaseDescription" HeaderText="PhaseDescription" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ProjectStatus" HeaderText="ProjectStatus" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ProjMgr" HeaderText="ProjMgr" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="FixedFeeAmt" HeaderText="FixedFeeAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ServiceAmt" HeaderText="ServiceAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExpAmt" HeaderText="ExpAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ServiceTaxAmt" HeaderText="ServiceTaxAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ClassID" HeaderText="ClassID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="BillSched" HeaderText="BillSched" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExpTaxAmt" HeaderText="ExpTaxAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="MainServiceTaxAmt" HeaderText="MainServiceTaxAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="BSDCounter" HeaderText="BSDCounter" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="Memo" HeaderText="Memo" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="MainExpenseTaxAmt" HeaderText="MainExpenseTaxAmt" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ServiceAmtBilledtoDate" HeaderText="ServiceAmtBilledtoDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="Memo2" HeaderText="Memo2" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="FixedFeeAmtBilledtoDate" HeaderText="FixedFeeAmtBilledtoDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ProjJointFlag" HeaderText="ProjJointFlag" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="InvDate" HeaderText="InvDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="CliConID" HeaderText="CliConID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="MST" HeaderText="MST" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExpAmtBilledtoDate" HeaderText="ExpAmtBilledtoDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ServiceTaxAmtBilledtoDate" HeaderText="ServiceTaxAmtBilledtoDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="MET" HeaderText="MET" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraAmount" HeaderText="ExtraAmount" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraTaxAmount" HeaderText="ExtraTaxAmount" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraExpAmount" HeaderText="ExtraExpAmount" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="TermID" HeaderText="TermID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="TotalLabour" HeaderText="TotalLabour" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="TotalExpense" HeaderText="TotalExpense" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="MSTBilledToDate" HeaderText="MSTBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="METBilledToDate" HeaderText="METBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExpTaxAmtBilledToDate" HeaderText="ExpTaxAmtBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraAmountBilledToDate" HeaderText="ExtraAmountBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraExpTaxAmount" HeaderText="ExtraExpTaxAmount" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraTaxAmtBilledToDate" HeaderText="ExtraTaxAmtBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraExpAmountBilledToDate" HeaderText="ExtraExpAmountBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ExtraExpTaxAmtBilledToDate" HeaderText="ExtraExpTaxAmtBilledToDate" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="CurrencyID" HeaderText="CurrencyID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ARAccountID" HeaderText="ARAccountID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="IncomeAccountID" HeaderText="IncomeAccountID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="WUD" HeaderText="WUD" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
        </Columns>
      </asp:GridView>
    </asp:Panel>
    <asp:Panel ID="pnlTEDToolbar" runat="server" style="display: none">
      <asp:LinkButton ID="lnkHelp_ted" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkClose_ted" runat="server" Text="Close" />
      <asp:Label ID="lblRows" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true">
        <asp:ListItem>10</asp:ListItem>
        <asp:ListItem>25</asp:ListItem>
        <asp:ListItem>50</asp:ListItem>
        <asp:ListItem>100</asp:ListItem>
      </asp:DropDownList>
      <asp:LinkButton ID="lnkExcludeAll" runat="server" Text="Exclude All" />
    </asp:Panel>
    <asp:Panel ID="divTEDetails" runat="server" style="display: none">
      <asp:HiddenField ID="CurrentRowIndex" runat="server" />
      <asp:HiddenField ID="currentMode" runat="server" />
      <asp:HiddenField ID="PageTitleMode" runat="server" Value="BR" />
      <asp:GridView ID="gridTEDetails" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
        <Columns>
          <asp:TemplateField HeaderText="Exclude"><ItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /> <asp:CheckBox ID="chkMarkBilled" runat="server" /></ItemTemplate></asp:TemplateField>
          <asp:TemplateField HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBillable" runat="server" /></ItemTemplate></asp:TemplateField>
          <asp:BoundField DataField="TEDate" HeaderText="Date" DataFormatString="{0:d}" />
          <asp:TemplateField HeaderText="Edit"><ItemTemplate><asp:TextBox ID="txtTEHours" runat="server" Text='<%# Eval("TEHours") %>' /> <asp:TextBox ID="txtCostRate" runat="server" Text='<%# Eval("TECostRate") %>' /> <asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("TEBillRate") %>' /></ItemTemplate></asp:TemplateField>
          <asp:BoundField DataField="ProjectID" />
          <asp:BoundField DataField="EmployeeID" />
          <asp:BoundField DataField="ActivityID" />
          <asp:BoundField DataField="TEHours" />
          <asp:BoundField DataField="TECostRate" />
          <asp:BoundField DataField="TEBillRate" />
          <asp:BoundField DataField="Amount" />
          <asp:TemplateField HeaderText="&lt;span Title='Overtime'&gt;OT&lt;/span&gt;"><ItemTemplate><%# Eval("TEOT") %></ItemTemplate></asp:TemplateField>
          <asp:BoundField DataField="TEID" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="Billable" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ELTax1" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ELTax2" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="ELTax3" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
          <asp:BoundField DataField="TEBillStatus" HeaderStyle-CssClass="hdn" ItemStyle-CssClass="hdn" FooterStyle-CssClass="hdn" />
        </Columns>
      </asp:GridView>
    </asp:Panel>
    <asp:Panel ID="pnlDetails" runat="server">
      <asp:Label ID="lblCurrentID" runat="server" />
      <asp:Label ID="lblProjectID" runat="server" />
      <asp:Label ID="txtProjectID" runat="server" />
      <asp:Label ID="lblConType" runat="server" />
      <asp:Label ID="txtConType" runat="server" />
      <asp:Label ID="lblConAmount" runat="server" />
      <asp:Label ID="txtConAmount" runat="server" />
      <asp:Label ID="lblProjectName" runat="server" />
      <asp:Label ID="txtProjectName" runat="server" />
      <asp:Label ID="lblManager" runat="server" />
      <asp:Label ID="txtManager" runat="server" />
      <asp:Label ID="lblClientID" runat="server" />
      <asp:Label ID="txtClientID" runat="server" />
      <asp:Label ID="lblBilled" runat="server" />
      <asp:Label ID="txtBilled" runat="server" />
      <asp:Label ID="lblPaid" runat="server" />
      <asp:Label ID="txtPaid" runat="server" />
      <asp:Label ID="lblOwed" runat="server" />
      <asp:Label ID="txtOwed" runat="server" />
      <asp:Label ID="lblFixedFee" runat="server" />
      <asp:Label ID="txtFixedFee" runat="server" />
      <asp:Label ID="lblRetainage" runat="server" />
      <asp:Label ID="txtRetainage" runat="server" />
      <asp:Label ID="lblProjectRetainer" runat="server" />
      <asp:Label ID="txtProjectRetainer" runat="server" />
      <asp:Label ID="lblClientRetainer" runat="server" />
      <asp:Label ID="txtClientRetainer" runat="server" />
      <asp:Label ID="lblMST" runat="server" />
      <asp:Label ID="txtMST" runat="server" />
      Details <asp:ListBox ID="lstDetails" runat="server" /><br />
      Search <asp:TextBox ID="txtSearchProj" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlMemo" runat="server">
      Memo <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    </asp:Panel>
    <asp:HiddenField ID="txtBufferState" runat="server" Value="0" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnPercentageChanged" runat="server" Value="False" />
    <asp:HiddenField ID="hdnFromWUD" runat="server" Value="False" />
    <asp:HiddenField ID="hdnBillable" runat="server" />
    <asp:HiddenField ID="hdnSelectedRowNumber" runat="server" />
  </form>
</body>
</html>
