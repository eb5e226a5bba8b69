<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_frmSkipEmployeeControlFor" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMiddle" runat="server">
      <asp:CheckBox ID="chkCustomReports" runat="server" SkinID="18,4" Text="Custom Reports" />
      <asp:CheckBox ID="chkCreditMemo" runat="server" SkinID="41,5" Text="Credit Memo" />
      <asp:CheckBox ID="chkProjectScreen" runat="server" SkinID="16,14" Text="Project Screen" />
      <asp:CheckBox ID="chkPaymentScreen" runat="server" SkinID="14,10" Text="Payment Screen" />
      <asp:CheckBox ID="chkInvoiceReview" runat="server" SkinID="13,11" Text="Invoice Review" />
      <asp:CheckBox ID="chkActivityScreen" runat="server" SkinID="1,11" Text="Activity Screen" />
      <asp:CheckBox ID="chkAllReports" runat="server" SkinID="19,4" Text="Report Center" />
      <asp:CheckBox ID="chkImport" runat="server" SkinID="24,1" Text="Import" />
      <asp:CheckBox ID="chkExport" runat="server" SkinID="25,1" Text="Export" />
      <asp:CheckBox ID="chkBillingFunctions" runat="server" SkinID="4,12" Text="Billing Functions" />
      <asp:CheckBox ID="chkVendorBill" runat="server" SkinID="46,5" Text="Vendor Bill" />
      <asp:CheckBox ID="chkTimer" runat="server" SkinID="23,8" Text="Timer" />
      <asp:CheckBox ID="chkTimeEntryScreen" runat="server" SkinID="8,22" Text="Time Entry Screen" />
      <asp:CheckBox ID="chkStandardReports" runat="server" SkinID="17,12" Text="Standard Reports" />
      <asp:CheckBox ID="chkServiceFeeSchedule" runat="server" SkinID="11,6" Text="Service Fee Schedule" />
      <asp:CheckBox ID="chkRetainerHistory" runat="server" SkinID="39,1" Text="Retainer History" />
      <asp:CheckBox ID="chkPurchaseOrder" runat="server" SkinID="44,6" Text="Purchase Order" />
      <asp:CheckBox ID="chkAllocateScreen" runat="server" SkinID="54,6" Text="Allocate Hours and Units" />
      <asp:CheckBox ID="chkClientScreen" runat="server" SkinID="6,15" Text="Client Screen" />
      <asp:CheckBox ID="chkExpenseScreen" runat="server" SkinID="21,11" Text="Expense Screen" />
      <asp:CheckBox ID="chkExpenseLogScreen" runat="server" SkinID="10,22" Text="Expense Log Screen" />
      <asp:CheckBox ID="chkExpenseFeeSchedule" runat="server" SkinID="12,6" Text="Expense Fee Schedule" />
      <asp:CheckBox ID="chkEstimate" runat="server" SkinID="33,8" Text="Estimate" />
      <asp:CheckBox ID="chkDocumentManagement" runat="server" SkinID="34,4" Text="Document Management" />
      <asp:CheckBox ID="chkBudgetScreen" runat="server" SkinID="5,8" Text="Budget Screen" />
      <asp:CheckBox ID="chkBillingSchedule" runat="server" SkinID="2,5" Text="Billing Schedule" />
    </asp:Panel>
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
    <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
    <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
  </form>
</body>
</html>
