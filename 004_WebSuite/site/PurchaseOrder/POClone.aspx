<%@ Page AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_POClone" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Clone Purchase Order</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server">
      Clone PO Number <asp:TextBox ID="TxtBxAjxListPON" runat="server" />
      <asp:Image ID="ImgListPONOS" runat="server" AlternateText="..." /><br />
      <asp:Label ID="Label1" runat="server" Text="New PO Number" />
      <asp:TextBox ID="TxtPONO" runat="server" /><br />
      <asp:Label ID="Label3" runat="server" />
      <asp:TextBox ID="TextBox1" runat="server" /><br />
      <asp:Label ID="Label4" runat="server" />
      <asp:TextBox ID="TxtAjxVendor" runat="server" />
      <asp:Image ID="imgListVendorID" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblShipTo" runat="server" />
      <asp:TextBox ID="txtShipToAjx" runat="server" />
      <asp:Image ID="ImgListShipToAddress" runat="server" AlternateText="..." /><br />
      <asp:Label ID="Label5" runat="server" Text="PO Date" />
      <asp:TextBox ID="txtPoCloneDate" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Ship To Address" />
      <asp:TextBox ID="txtShipAddress" runat="server" /><br />
      <asp:Label ID="LblEmp" runat="server" Text="Ship To" />
      <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" AutoPostBack="True" /><br />
      <asp:CheckBox ID="ChkIsActive" runat="server" Text="Active" /><br />
      <asp:Label ID="Label2" runat="server" Text="Term" />
      <asp:DropDownList ID="cmbPaymentTerm" runat="server" /><br />
      <asp:CheckBox ID="ChkSkipCopyMemo" runat="server" Text="Do not copy the memo" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:HiddenField ID="HiddenFieldPOID" runat="server" Value="3" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="Hidden_DoPostBackTxtShipTo" value="0" />
    <input type="hidden" id="HiddnDoPostBkPONO" value="0" />
  </form>
</body>
</html>
