<%@ Page AutoEventWireup="false" Inherits="WebSuite.InvoiceChange" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Change Invoices</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Image ID="memoTimeStamp" runat="server" />
    <asp:TextBox ID="txtChangeMemoTo" runat="server" TextMode="MultiLine" />
    <asp:CheckBox ID="chkPostSatus" runat="server" />
    <asp:TextBox ID="txt_Template" runat="server" />
    <asp:CheckBox ID="chkChangeDateTo" runat="server" />
    <asp:RadioButtonList ID="rbtnPostSatus" runat="server">
      <asp:ListItem Value="Post" Selected="True">Post</asp:ListItem>
      <asp:ListItem Value="Unpost">Unpost</asp:ListItem>
    </asp:RadioButtonList>
    <asp:CheckBox ID="chkChangMemo" runat="server" />
    <asp:CheckBox ID="chkTemplateTo" runat="server" />
    <asp:TextBox ID="txt_DateTo" runat="server" />
    <asp:ImageButton ID="ImgBtnBrowseTemplate" runat="server" AlternateText="..." />
    <asp:CheckBox ID="chkChang2ndMemo" runat="server" />
    <asp:TextBox ID="txtChange2ndMemoTo" runat="server" TextMode="MultiLine" />
    <asp:Image ID="memoTimeStamp2" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
