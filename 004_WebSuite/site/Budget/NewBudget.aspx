<%@ Page AutoEventWireup="false" Inherits="WebSuite.NewBudget" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New Budget</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel2" runat="server" />
    <asp:LinkButton ID="lnkNewHelp" runat="server" Text="NewHelp" />
    <asp:LinkButton ID="lnkNewOk" runat="server" Text="NewOk" />
    <asp:LinkButton ID="lnkNewCancel" runat="server" Text="NewCancel" />
    <asp:Panel ID="pnlNewScheduleID" runat="server" />
    <asp:Label ID="lblID2" runat="server" />
    <asp:Label ID="lblSchedDesc" runat="server" />
    <asp:CheckBox ID="chkBasedOn" runat="server" />
    <asp:TextBox ID="txtNewID" runat="server" />
    <asp:TextBox ID="txtNewDesc" runat="server" />
    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtNewID" ErrorMessage="*" />
    <asp:DropDownList ID="ddBudgetBased" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
  </form>
</body>
</html>
