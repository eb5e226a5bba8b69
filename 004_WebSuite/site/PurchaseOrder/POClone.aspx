<%@ Page AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_POClone" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Clone Purchase Order</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:TextBox ID="TxtBxAjxListPON" runat="server" />
    <asp:Image ID="ImgListPONOS" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="TxtPONO" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="TextBox1" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="TxtAjxVendor" runat="server" />
    <asp:Image ID="imgListVendorID" runat="server" />
    <asp:Label ID="LblEmp" runat="server" />
    <asp:Label ID="lblShipTo" runat="server" />
    <asp:TextBox ID="txtShipToAjx" runat="server" />
    <asp:Image ID="ImgListShipToAddress" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtPoCloneDate" runat="server" />
    <asp:TextBox ID="txtShipAddress" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" AutoPostBack="True" />
    <asp:CheckBox ID="ChkIsActive" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:DropDownList ID="cmbPaymentTerm" runat="server" />
    <asp:CheckBox ID="ChkSkipCopyMemo" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:HiddenField ID="HiddenFieldPOID" runat="server" Value="3" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="Hidden_DoPostBackTxtShipTo" value="0" />
    <input type="hidden" id="HiddnDoPostBkPONO" value="0" />
  </form>
</body>
</html>
