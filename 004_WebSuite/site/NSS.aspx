<%@ Page Inherits="WebSuite.NSS" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkDel" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkLoad" runat="server" Text="Load" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lbl_three" runat="server" Text="Employee:" /><br />
    <asp:Label ID="lbl_first" runat="server" Text="Security profile" />
    <asp:DropDownList ID="cmdTemplate" runat="server" DataTextField="myText" DataValueField="myText" /><br />
    <asp:Label ID="lbl_four" runat="server" Text="Profile name" />
    <asp:TextBox ID="txtTemplate" runat="server" />
    <asp:HiddenField ID="hddOverwriteTemplate" runat="server" />
  </form>
</body>
</html>
