<%@ Page AutoEventWireup="false" Inherits="WebSuite.NewEstimate" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New Estimate</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel3" runat="server" />
    <asp:LinkButton ID="lnkNewHelp" runat="server" Text="NewHelp" />
    <asp:LinkButton ID="lnkNewOk" runat="server" Text="NewOk" />
    <asp:LinkButton ID="lnkNewCancel" runat="server" Text="NewCancel" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
    <asp:Panel ID="pnlNewScheduleID" runat="server" />
    <asp:Label ID="lblID2" runat="server" />
    <asp:Label ID="lblSchedDesc" runat="server" />
    <asp:CheckBox ID="chkBasedOn" runat="server" />
    <asp:TextBox ID="txtDesc" runat="server" />
    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtID" ErrorMessage="*" />
    <asp:TextBox ID="txtID" runat="server" />
    <asp:DropDownList ID="ddBasedOn" runat="server" />
  </form>
</body>
</html>
