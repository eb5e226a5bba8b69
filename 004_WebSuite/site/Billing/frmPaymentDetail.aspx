<%@ Page AutoEventWireup="false" Inherits="WebSuite.Billing_frmPaymentDetail" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Payment Detail</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblToalProjPercent" runat="server" />
    <asp:Label ID="lblDate" runat="server" />
    <asp:Label ID="lblClientNote" runat="server" />
    <asp:Image ID="memoTimeStamp" runat="server" />
    <asp:Label ID="lblReference" runat="server" />
    <asp:Label ID="lblCPayMethod" runat="server" />
    <asp:TextBox ID="txtPayAmt" runat="server" />
    <asp:DropDownList ID="cmbMemo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    <asp:DropDownList ID="cmbMethod" runat="server" />
    <asp:TextBox ID="txtCliNotes" runat="server" TextMode="MultiLine" />
    <asp:DropDownList ID="cmbRef" runat="server" />
    <asp:TextBox ID="txtRef" runat="server" />
    <asp:TextBox ID="txtDate" runat="server" />
    <asp:Label ID="lblPaid" runat="server" />
    <asp:Panel ID="pnltolBar" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
