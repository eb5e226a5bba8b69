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
    <asp:LinkButton ID="LnkOk" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <br />
    <asp:CheckBox ID="chkPasteDate" runat="server" Text="Date" /><br />
    <asp:Label ID="Label3" runat="server" Text="Paste Date" /> <asp:TextBox ID="txt_calPasteDate" runat="server" /><br />
    <asp:CheckBox ID="chkPasteProjID" runat="server" Text="Project ID" /><br />
    <asp:Label ID="Label2" runat="server" Text="Paste Project ID" /> <asp:TextBox ID="txt_PasteProjID" runat="server" /><asp:Image ID="img_PasteProjID" runat="server" /><br />
    <asp:CheckBox ID="chkPasteEmpID" runat="server" Text="Employee ID" /><br />
    Paste Employee ID <asp:TextBox ID="txt_PasteEmpID" runat="server" /><asp:Image ID="img_PasteEmpID" runat="server" /><br />
    <asp:CheckBox ID="chkPasteEG" runat="server" Text="Employee Group ID" /><br />
    Paste Employee Group ID <asp:TextBox ID="txt_PasteEG" runat="server" /><asp:Image ID="img_PasteEG" runat="server" /><br />
    <asp:CheckBox ID="chkIncrTE" runat="server" Text="Increase Date" /><br />
    Days to Increase <asp:TextBox ID="txtIncrDay" runat="server" /><br />
    <asp:CheckBox ID="chkDecr" runat="server" Text="Decrease Date" /><br />
    Days to Decrease <asp:TextBox ID="txtDecr" runat="server" /><br />
    <asp:CheckBox ID="chkIgnoreDupes" runat="server" Text="Ignore Duplicates" /><br />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
  </form>
</body>
</html>
