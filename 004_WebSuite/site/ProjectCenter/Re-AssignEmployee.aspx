<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_Re_AssignEmployee" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTop" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="Label3" runat="server" Text="Employee to re-assign:" /> <asp:TextBox ID="cmbEmpToReassign" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
      <asp:Label ID="Label2" runat="server" Text="Re-assign with:" /> <asp:TextBox ID="cmbReassignWith" runat="server" /><asp:Image ID="imgList1" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="Hidden1" runat="server" />
</form>
</body>
</html>
