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
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Label ID="lblChangeExpense" runat="server" />
    <asp:CheckBox ID="chkCost" runat="server" />
    <asp:TextBox ID="txtCost" runat="server" />
    <asp:CheckBox ID="chkIncAccID" runat="server" />
    <asp:CheckBox ID="chkMU" runat="server" />
    <asp:TextBox ID="txtMU" runat="server" />
    <asp:CheckBox ID="chkExpAccID" runat="server" />
    <asp:DropDownList ID="cmbChangeExpAccID" runat="server" />
    <asp:CheckBox ID="cHkTax1" runat="server" />
    <asp:TextBox ID="txtTax1" runat="server" />
    <asp:CheckBox ID="uchkExpenseType" runat="server" />
    <asp:DropDownList ID="ucmbExpenseType" runat="server"><asp:ListItem>Expense</asp:ListItem><asp:ListItem>Product</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="cmbChangeIncAccID" runat="server" />
    <asp:CheckBox ID="chkTax2" runat="server" />
    <asp:TextBox ID="txtTax2" runat="server" />
    <asp:CheckBox ID="ChkTax3" runat="server" />
    <asp:TextBox ID="txtTax3" runat="server" />
    <asp:CheckBox ID="chkPurchaseTax" runat="server" />
    <asp:TextBox ID="txtPurchaseTax" runat="server" />
    <asp:CheckBox ID="chkInactive" runat="server" />
    <asp:CheckBox ID="chkInactive1" runat="server" />
    <asp:CheckBox ID="chkDescription" runat="server" />
    <asp:TextBox ID="txtDescription" runat="server" />
    <asp:CheckBox ID="chkClassChange" runat="server" />
    <asp:DropDownList ID="ddClassChangeExp" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:CheckBox ID="chkBill1" runat="server" />
    <asp:CheckBox ID="chkReimb" runat="server" />
    <asp:CheckBox ID="chkRemb" runat="server" />
  </form>
</body>
</html>
