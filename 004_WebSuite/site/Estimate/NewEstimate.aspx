<%@ Page AutoEventWireup="false" Inherits="WebSuite.NewEstimate" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New Estimate</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:Panel ID="pnlNewScheduleID" runat="server">
      <asp:Label ID="lblID2" runat="server" Text="Estimate ID:" /> <asp:TextBox ID="txtID" runat="server" /><asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtID" ErrorMessage="*" /><br />
      <asp:Label ID="lblSchedDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtDesc" runat="server" /><br />
      <asp:CheckBox ID="chkBasedOn" runat="server" Text="Base Estimate On" /><br />
      Estimate to base on: <asp:DropDownList ID="ddBasedOn" runat="server" /><br />
    </asp:Panel>
    <asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkNewOk" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkNewCancel" runat="server" Text="Cancel" />
  </form>
</body>
</html>
