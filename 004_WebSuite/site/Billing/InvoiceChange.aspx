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
    <asp:CheckBox ID="chkChangMemo" runat="server" Text="Change Memo" /><br />
    Memo <asp:Image ID="memoTimeStamp" runat="server" />
    <asp:TextBox ID="txtChangeMemoTo" runat="server" TextMode="MultiLine" /><br />
    <asp:CheckBox ID="chkPostSatus" runat="server" Text="Change Post Status" /><br />
    Post Status <asp:RadioButtonList ID="rbtnPostSatus" runat="server">
      <asp:ListItem Value="Post" Selected="True">Post</asp:ListItem>
      <asp:ListItem Value="Unpost">Unpost</asp:ListItem>
    </asp:RadioButtonList><br />
    <asp:CheckBox ID="chkTemplateTo" runat="server" Text="Change Template" /><br />
    Template <asp:TextBox ID="txt_Template" runat="server" />
    <asp:ImageButton ID="ImgBtnBrowseTemplate" runat="server" AlternateText="..." /><br />
    <asp:CheckBox ID="chkChangeDateTo" runat="server" Text="Change Date" /><br />
    Date <asp:TextBox ID="txt_DateTo" runat="server" /><br />
    <asp:CheckBox ID="chkChang2ndMemo" runat="server" Text="Change 2nd Memo" /><br />
    2nd Memo <asp:Image ID="memoTimeStamp2" runat="server" />
    <asp:TextBox ID="txtChange2ndMemoTo" runat="server" TextMode="MultiLine" /><br />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
