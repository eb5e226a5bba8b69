<%@ Page AutoEventWireup="false" Inherits="WebSuite.ManualInvoice" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form2" runat="server">
    <asp:Panel ID="pnlMainLoad" runat="server">
    <asp:Panel ID="pnlLoadFrom" runat="server">
    <asp:Label ID="lblBudget" runat="server" />
    <asp:DropDownList ID="ddBudget" runat="server" AutoPostBack="True" /><br />
    <asp:Label ID="lblPrevInvoiceNo" runat="server" Text="Previous Invoice" />
    <asp:DropDownList ID="ddPrevInvoice" runat="server" AutoPostBack="True" /><br />
    <asp:Label ID="lblEstimate" runat="server" />
    <asp:DropDownList ID="ddEstimate" runat="server" AutoPostBack="True" /><br />
    <asp:Label ID="lblBillingSchedule" runat="server" Text="Billing Schedule" />
    <asp:DropDownList ID="ddBillingSchedule" runat="server" AutoPostBack="True" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlLoadFromTE" runat="server">
    <asp:Label ID="lblPeriodFrom" runat="server" Text="Time and Expenses From" />
    <asp:TextBox ID="txtBuildDateFrom" runat="server" /><br />
    <asp:Label ID="lblPeriodTo" runat="server" Text="Time and Expenses To" />
    <asp:TextBox ID="txtBuildDateTo" runat="server" /><br />
    <asp:CheckBox ID="chkNonBilllableItems" runat="server" Text="Include Non-Billable Items" /><br />
    <asp:CheckBox ID="chkShowDates" runat="server" Text="Show Dates" /><br />
    <asp:CheckBox ID="chkGroupbyItem" runat="server" Text="Group by Item" /><br />
    </asp:Panel>
    </asp:Panel>
    <asp:Label ID="Label7" runat="server" Text="Saved Manual Invoice" />
    <asp:DropDownList ID="ddInvNum" runat="server" AutoPostBack="True" /><br />
    <asp:Label ID="lblDateFrom" runat="server" Text="Period From" />
    <asp:TextBox ID="txtDateFrom" runat="server" /><br />
    <asp:Label ID="lblDateTo" runat="server" Text="Period To" />
    <asp:TextBox ID="txtDateTo" runat="server" /><br />
    <asp:Label ID="lblAccount" runat="server" Text="AR Account" />
    <asp:DropDownList ID="ddARAccountID_MI" runat="server" /><br />
    Tax Exempt <asp:TextBox ID="txtExemptItemTax" runat="server" /><br />
    <asp:LinkButton ID="lnkProjFilters" runat="server" Text="Project Filter" />
    <div id="dvGrdMI" runat="server"></div>
    <asp:DataGrid ID="grdManualInv" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn HeaderText="Item"><ItemTemplate><asp:LinkButton ID="btnDel" runat="server" CommandName="Delete" Text="Delete" /><asp:TextBox ID="txtNewItemID" runat="server" Text='<%# Eval("ManInvItemID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtNewDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Units"><ItemTemplate><asp:TextBox ID="txtNewUnits" runat="server" Text='<%# Eval("ItemUnits") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Rate"><ItemTemplate><asp:TextBox ID="txtNewRate" runat="server" Text='<%# Eval("ItemRate") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtNewAmount" runat="server" Text='<%# Eval("Amount") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtNewPercentComplete" runat="server" Text='<%# Eval("PercentComplete") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Tax %"><ItemTemplate><asp:TextBox ID="txtNewTaxPerc" runat="server" Text='<%# Eval("Taxpercent") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Total"><ItemTemplate><asp:TextBox ID="txtNewTotalAmt" runat="server" Text='<%# Eval("TotalAmt") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Income Account"><ItemTemplate><asp:DropDownList ID="DDIncAccntID" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Expense Account"><ItemTemplate><asp:DropDownList ID="ddExpAccntID" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Expense"><ItemTemplate><asp:CheckBox ID="chkNewIsExpense" runat="server" Checked='<%# Eval("ExpFlag") is bool && (bool)Eval("ExpFlag") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Class"><ItemTemplate><asp:DropDownList ID="ddClassID_MI" runat="server" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:LinkButton ID="lnkAddItem" runat="server" Text="Add Item" />
    <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="Label14" runat="server" Text="Subtotal" />
    <asp:TextBox ID="lblsubtotal" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtRetAva" runat="server" /><br />
    <asp:Label ID="lblTax" runat="server" Text="Tax" />
    <asp:TextBox ID="lblTaxTot" runat="server" /><br />
    <asp:Label ID="Label15" runat="server" />
    <asp:TextBox ID="txtClientRetainer" runat="server" /><br />
    <asp:Label ID="Label1" runat="server" Text="Miscellaneous" />
    <asp:TextBox ID="mskMisc" runat="server" /><br />
    <asp:Label ID="Label13" runat="server" Text="Services" />
    <asp:TextBox ID="txtServiceAmt" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Discount" />
    <asp:TextBox ID="mskDisc" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Expenses" />
    <asp:TextBox ID="txtExpAmt" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Retainer Applied" />
    <asp:TextBox ID="mskRetainer" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" Text="Retainage" />
    <asp:TextBox ID="txtRetainage" runat="server" /><br />
    <asp:Label ID="lblFixedFee" runat="server" Text="Fixed Fee" />
    <asp:TextBox ID="txtFixedFee" runat="server" /><br />
    <asp:Label ID="lblMST" runat="server" Text="Main Service Tax" />
    <asp:TextBox ID="txtMST" runat="server" /><br />
    <asp:Label ID="lblMET" runat="server" Text="Main Expense Tax" />
    <asp:TextBox ID="txtMET" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Total" />
    <asp:TextBox ID="lblTotal" runat="server" /><br />
    Paid Today <asp:TextBox ID="mskPaidToday" runat="server" />
    <asp:LinkButton ID="lblPaidToday" runat="server" Text="Payment Details" /><br />
    <asp:Label ID="Label9" runat="server" Text="Balance Due" />
    <asp:TextBox ID="lblBalDue" runat="server" /><br />
    Service Tax <asp:TextBox ID="txtServiceTaxAmt" runat="server" /><br />
    Expense Tax <asp:TextBox ID="txtExpTaxAmt" runat="server" /><br />
    <asp:Label ID="Label18" runat="server" Text="Item Tax" />
    <asp:TextBox ID="TaxAmt" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="conformationPanel" runat="server" Visible="False">
    <div id="lblconformationCapVal" runat="server">Manual Invoice</div>
    <div id="lblconformationTextVal" runat="server">Mark this project's unbilled time and expense entries as billed on this invoice?</div>
    <asp:Button ID="btnYes" runat="server" Text="Yes" />
    <asp:Button ID="btnNo" runat="server" Text="No" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="pnlMemo" runat="server">
    <asp:Label ID="Label10" runat="server" Text="Memo" />
    <asp:Image ID="memoTimeStamp" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" /><br />
    <asp:Label ID="lblBillTo" runat="server" Text="Bill To" />
    <asp:TextBox ID="lblClient" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="hdnClassID" runat="server" />
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="hdnLinkTEAttachments" runat="server" />
    <asp:HiddenField ID="hdnLinkELAttachments" runat="server" />
    <asp:HiddenField ID="otherfilters" runat="server" />
    <asp:HiddenField ID="hdnContrilIdToFocus" runat="server" />
    <asp:HiddenField ID="currentDateCulture" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="hdnPostback" value="0" />
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkProjJournal" runat="server" Text="Project Journal" />
    <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkRefreshTE" runat="server" Text="Refresh Time and Expenses" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkPreview" runat="server" Text="Preview" />
    <asp:LinkButton ID="lnkPP" runat="server" Text="Print and Process" />
    <asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
    <asp:Label ID="lblRows" runat="server" Text="Rows" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" />
    <asp:LinkButton ID="lnkTD" runat="server" Text="Time Details" />
    <asp:LinkButton ID="lnkExpDetails" runat="server" Text="Expense Details" />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
    <asp:Label ID="lblProjectID" runat="server" />
    <asp:TextBox ID="txtProjectID" runat="server" />
    <asp:Image ID="imgListProjectID" runat="server" /><br />
    <asp:Label ID="lblInvoiceDate" runat="server" Text="Invoice Date" />
    <asp:TextBox ID="txtInvDate" runat="server" /><br />
    <asp:Label ID="lblInvoiceNo" runat="server" Text="Invoice No." />
    <asp:TextBox ID="txtInv" runat="server" /><br />
    </asp:Panel>
  </form>
</body>
</html>
