<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_frmProjEmpCopyToDialog" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Copy To</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="lblTitle" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlCtrls" runat="server">
      <asp:CheckBox ID="chkGroup" runat="server" Checked="True" AutoPostBack="True" Text="Copy to a group" /><br />
      <asp:CheckBox ID="chkBasedOn" runat="server" Text="Based on" /><br />
      <asp:Label ID="lblGroupName" runat="server" /> <asp:DropDownList ID="ddProjectGroup" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkOk" runat="server" Text="OK" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    </asp:Panel>
</form>
</body>
</html>
