<%@ Page AutoEventWireup="false" Inherits="WebSuite.ActivityCodesBatchChange" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" /><br />
    <asp:Label ID="lblChangeActivity" runat="server" /><br />
    <asp:CheckBox ID="chkCostRate" runat="server" Text="Change cost rate" /><br />
    Cost Rate: <asp:TextBox ID="txtCostRate" runat="server" /><br />
    <asp:CheckBox ID="chkIncAccIDActivity" runat="server" Text="Change income account" /><br />
    Income Account: <asp:DropDownList ID="cmbChangeACTIncAccID" runat="server" /><br />
    <asp:CheckBox ID="chkBillrate" runat="server" Text="Change bill rate" /><br />
    Bill Rate: <asp:TextBox ID="txtBillRate" runat="server" /><br />
    <asp:CheckBox ID="chkExpAccIDActivity" runat="server" Text="Change expense account" /><br />
    Expense Account: <asp:DropDownList ID="cmbChangeACTExpAccID" runat="server" /><br />
    <asp:CheckBox ID="chkMinHrs" runat="server" Text="Change minimum hours" /><br />
    Minimum Hours: <asp:TextBox ID="txtMinHrs" runat="server" /><br />
    <asp:CheckBox ID="chkClassChange" runat="server" Text="Change class" /><br />
    Class: <asp:DropDownList ID="ddClassChange" runat="server" /><br />
    <asp:CheckBox ID="cHkTax1" runat="server" Text="Tax 1" /><br />
    Tax 1 Rate: <asp:TextBox ID="txTAx1" runat="server" /><br />
    <asp:CheckBox ID="chkTax2" runat="server" Text="Tax 2" /><br />
    Tax 2 Rate: <asp:TextBox ID="Txtax2" runat="server" /><br />
    <asp:CheckBox ID="ChkTax3" runat="server" Text="Tax 3" /><br />
    Tax 3 Rate: <asp:TextBox ID="txTax3" runat="server" /><br />
    <asp:CheckBox ID="chkInactive" runat="server" Text="Change inactive" /><br />
    <asp:CheckBox ID="chkInactive1" runat="server" Text="Inactive" /><br />
    <asp:CheckBox ID="ChkAcDescription" runat="server" Text="Change description" /><br />
    Description: <asp:TextBox ID="txtDesc" runat="server" /><br />
    <asp:CheckBox ID="chkBill" runat="server" Text="Change billable" /><br />
    <asp:CheckBox ID="chkBill1" runat="server" Text="Billable" /><br />
  </form>
</body>
</html>
