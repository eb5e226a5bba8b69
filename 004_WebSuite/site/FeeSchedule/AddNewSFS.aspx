<%@ Page AutoEventWireup="false" Inherits="WebSuite.AddNewSFS" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New SFS</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlNewScheduleID" runat="server">
      <asp:Label ID="lblSchedID" runat="server" Text="Schedule ID:" /> <asp:TextBox ID="txtSFSID" runat="server" /><br />
      <asp:Label ID="lblSchedDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtSFSDesc" runat="server" /><br />
      <asp:CheckBox ID="SFSBasedOn" runat="server" Text="Base schedule on" /><br />
      Schedule to base on: <asp:DropDownList ID="cboSchBasedOn" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
    </asp:Panel>
  </form>
</body>
</html>
