<%@ Page AutoEventWireup="false" Inherits="WebSuite.AddNewEFS" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New EFS</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Panel ID="pnlNewScheduleID" runat="server">
      <asp:Label ID="lblSchedID" runat="server" Text="Schedule ID:" /> <asp:TextBox ID="txtNewScheduleID" runat="server" /><br />
      <asp:Label ID="lblSchedDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtNewScheduleDesc" runat="server" /><br />
      <asp:CheckBox ID="chkBasedOn" runat="server" Text="Base schedule on" /><br />
      Schedule to base on: <asp:DropDownList ID="ddbasedOn" runat="server" /><br />
    </asp:Panel>
    <asp:LinkButton ID="lnk_NHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnk_Nsave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnk_NCancel" runat="server" Text="Cancel" />
  </form>
</body>
</html>
