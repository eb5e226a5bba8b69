<%@ Page Inherits="WebSuite.ExpenseCodesBatchChange" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Batch Change</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hdnOriginalExpCost" runat="server" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" /><br />
    <asp:Label ID="lblChangeExpense" runat="server" /><br />
    <asp:CheckBox ID="chkCost" runat="server" Text="Change cost" /><br />
    Cost: <asp:TextBox ID="txtCost" runat="server" /><br />
    <asp:CheckBox ID="chkIncAccID" runat="server" Text="Change income account" /><br />
    Income Account: <asp:DropDownList ID="cmbChangeIncAccID" runat="server" /><br />
    <asp:CheckBox ID="chkMU" runat="server" Text="Change markup" /><br />
    Markup %: <asp:TextBox ID="txtMU" runat="server" /><br />
    <asp:CheckBox ID="chkExpAccID" runat="server" Text="Change expense account" /><br />
    Expense Account: <asp:DropDownList ID="cmbChangeExpAccID" runat="server" /><br />
    <asp:CheckBox ID="cHkTax1" runat="server" Text="Tax 1" /><br />
    Tax 1 Rate: <asp:TextBox ID="txtTax1" runat="server" /><br />
    <asp:CheckBox ID="chkTax2" runat="server" Text="Tax 2" /><br />
    Tax 2 Rate: <asp:TextBox ID="txtTax2" runat="server" /><br />
    <asp:CheckBox ID="ChkTax3" runat="server" Text="Tax 3" /><br />
    Tax 3 Rate: <asp:TextBox ID="txtTax3" runat="server" /><br />
    <asp:CheckBox ID="uchkExpenseType" runat="server" Text="Change type" /><br />
    Type: <asp:DropDownList ID="ucmbExpenseType" runat="server"><asp:ListItem>Expense</asp:ListItem><asp:ListItem>Product</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkPurchaseTax" runat="server" Text="Change purchase tax" /><br />
    Purchase Tax: <asp:TextBox ID="txtPurchaseTax" runat="server" /><br />
    <asp:CheckBox ID="chkInactive" runat="server" Text="Change inactive" /><br />
    <asp:CheckBox ID="chkInactive1" runat="server" Text="Inactive" /><br />
    <asp:CheckBox ID="chkDescription" runat="server" Text="Change description" /><br />
    Description: <asp:TextBox ID="txtDescription" runat="server" /><br />
    <asp:CheckBox ID="chkClassChange" runat="server" Text="Change class" /><br />
    Class: <asp:DropDownList ID="ddClassChangeExp" runat="server" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Change billable" /><br />
    <asp:CheckBox ID="chkBill1" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkReimb" runat="server" Text="Change reimbursable" /><br />
    <asp:CheckBox ID="chkRemb" runat="server" Text="Reimbursable" /><br />
  </form>
</body>
</html>
