<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_frmSkipEmployeeControlFor" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMiddle" runat="server" />
    <asp:CheckBox ID="chkCustomReports" runat="server" />
    <asp:CheckBox ID="chkCreditMemo" runat="server" />
    <asp:CheckBox ID="chkProjectScreen" runat="server" />
    <asp:CheckBox ID="chkPaymentScreen" runat="server" />
    <asp:CheckBox ID="chkInvoiceReview" runat="server" />
    <asp:CheckBox ID="chkActivityScreen" runat="server" />
    <asp:CheckBox ID="chkAllReports" runat="server" />
    <asp:CheckBox ID="chkImport" runat="server" />
    <asp:CheckBox ID="chkExport" runat="server" />
    <asp:CheckBox ID="chkBillingFunctions" runat="server" />
    <asp:CheckBox ID="chkVendorBill" runat="server" />
    <asp:CheckBox ID="chkTimer" runat="server" />
    <asp:CheckBox ID="chkTimeEntryScreen" runat="server" />
    <asp:CheckBox ID="chkStandardReports" runat="server" />
    <asp:CheckBox ID="chkServiceFeeSchedule" runat="server" />
    <asp:CheckBox ID="chkRetainerHistory" runat="server" />
    <asp:CheckBox ID="chkPurchaseOrder" runat="server" />
    <asp:CheckBox ID="chkAllocateScreen" runat="server" />
    <asp:CheckBox ID="chkClientScreen" runat="server" />
    <asp:CheckBox ID="chkExpenseScreen" runat="server" />
    <asp:CheckBox ID="chkExpenseLogScreen" runat="server" />
    <asp:CheckBox ID="chkExpenseFeeSchedule" runat="server" />
    <asp:CheckBox ID="chkEstimate" runat="server" />
    <asp:CheckBox ID="chkDocumentManagement" runat="server" />
    <asp:CheckBox ID="chkBudgetScreen" runat="server" />
    <asp:CheckBox ID="chkBillingSchedule" runat="server" />
    <asp:Label ID="lblTitle1" runat="server" />
    <asp:Label ID="lblTitle0" runat="server" />
    <asp:Label ID="lblTitle6" runat="server" />
    <asp:Label ID="lblTitle5" runat="server" />
    <asp:Label ID="lblTitle2" runat="server" />
    <asp:Label ID="lblTitle7" runat="server" />
    <asp:Label ID="lblTitle4" runat="server" />
    <asp:Label ID="lblTitle3" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:ImageButton ID="cmdClose" runat="server" />
    <asp:ImageButton ID="cmdSave" runat="server" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="cmdHelp" runat="server" />
  </form>
</body>
</html>
