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
    <asp:Label ID="lblPaid" runat="server" Text="Paid Today" />
    <asp:TextBox ID="txtPayAmt" runat="server" /><br />
    Previous Memos <asp:DropDownList ID="cmbMemo" runat="server" /><br />
    <asp:Label ID="lblToalProjPercent" runat="server" Text="Memo" />
    <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
    <asp:Label ID="lblCPayMethod" runat="server" Text="Payment Method" />
    <asp:DropDownList ID="cmbMethod" runat="server" /><br />
    <asp:Label ID="lblClientNote" runat="server" Text="Client Note" />
    <asp:Image ID="memoTimeStamp" runat="server" />
    <asp:TextBox ID="txtCliNotes" runat="server" TextMode="MultiLine" /><br />
    Previous References <asp:DropDownList ID="cmbRef" runat="server" /><br />
    <asp:Label ID="lblReference" runat="server" Text="Reference" />
    <asp:TextBox ID="txtRef" runat="server" /><br />
    <asp:Label ID="lblDate" runat="server" Text="Date" />
    <asp:TextBox ID="txtDate" runat="server" /><br />
    <asp:Panel ID="pnltolBar" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
