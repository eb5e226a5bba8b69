<%@ Page AutoEventWireup="false" Inherits="WebSuite.NewBudget" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New Budget</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Panel ID="pnlNewScheduleID" runat="server">
      <asp:Label ID="lblID2" runat="server" Text="Budget ID:" /> <asp:TextBox ID="txtNewID" runat="server" /><asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtNewID" ErrorMessage="*" /><br />
      <asp:Label ID="lblSchedDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtNewDesc" runat="server" /><br />
      <asp:CheckBox ID="chkBasedOn" runat="server" Text="Base Budget on" /><br />
      Budget to base on: <asp:DropDownList ID="ddBudgetBased" runat="server" /><br />
    </asp:Panel>
    <asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkNewOk" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkNewCancel" runat="server" Text="Cancel" />
  </form>
</body>
</html>
