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
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Label ID="lblChangeActivity" runat="server" />
    <asp:CheckBox ID="chkCostRate" runat="server" />
    <asp:TextBox ID="txtCostRate" runat="server" />
    <asp:CheckBox ID="chkIncAccIDActivity" runat="server" />
    <asp:DropDownList ID="cmbChangeACTIncAccID" runat="server" />
    <asp:CheckBox ID="chkBillrate" runat="server" />
    <asp:TextBox ID="txtBillRate" runat="server" />
    <asp:CheckBox ID="chkExpAccIDActivity" runat="server" />
    <asp:TextBox ID="txtMinHrs" runat="server" />
    <asp:DropDownList ID="cmbChangeACTExpAccID" runat="server" />
    <asp:DropDownList ID="ddClassChange" runat="server" />
    <asp:CheckBox ID="cHkTax1" runat="server" />
    <asp:TextBox ID="txTAx1" runat="server" />
    <asp:CheckBox ID="chkMinHrs" runat="server" />
    <asp:CheckBox ID="chkTax2" runat="server" />
    <asp:TextBox ID="Txtax2" runat="server" />
    <asp:CheckBox ID="ChkTax3" runat="server" />
    <asp:TextBox ID="txTax3" runat="server" />
    <asp:CheckBox ID="chkInactive" runat="server" />
    <asp:CheckBox ID="chkInactive1" runat="server" />
    <asp:CheckBox ID="ChkAcDescription" runat="server" />
    <asp:CheckBox ID="chkClassChange" runat="server" />
    <asp:TextBox ID="txtDesc" runat="server" />
    <asp:CheckBox ID="chkBill" runat="server" />
    <asp:CheckBox ID="chkBill1" runat="server" />
  </form>
</body>
</html>
