<%@ Page AutoEventWireup="false" Inherits="WebSuite.Pastespecial" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="LnkOk" runat="server" Text="LnkOk" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:CheckBox ID="chkPasteDate" runat="server" />
    <asp:CheckBox ID="chkPasteProjID" runat="server" />
    <asp:CheckBox ID="chkPasteEmpID" runat="server" />
    <asp:TextBox ID="txt_PasteEmpID" runat="server" />
    <asp:Image ID="img_PasteEmpID" runat="server" />
    <asp:CheckBox ID="chkPasteEG" runat="server" />
    <asp:TextBox ID="txt_PasteEG" runat="server" />
    <asp:Image ID="img_PasteEG" runat="server" />
    <asp:TextBox ID="txtIncrDay" runat="server" />
    <asp:CheckBox ID="chkDecr" runat="server" />
    <asp:TextBox ID="txtDecr" runat="server" />
    <asp:CheckBox ID="chkIncrTE" runat="server" />
    <asp:CheckBox ID="chkIgnoreDupes" runat="server" />
    <asp:TextBox ID="txt_PasteProjID" runat="server" />
    <asp:Image ID="img_PasteProjID" runat="server" />
    <asp:TextBox ID="txt_calPasteDate" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="Label3" runat="server" />
  </form>
</body>
</html>
