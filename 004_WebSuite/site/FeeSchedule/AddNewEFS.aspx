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
    <asp:LinkButton ID="lnk_NHelp" runat="server" Text="_NHelp" />
    <asp:LinkButton ID="lnk_Nsave" runat="server" Text="_Nsave" />
    <asp:LinkButton ID="lnk_NCancel" runat="server" Text="_NCancel" />
    <asp:Panel ID="pnlNewScheduleID" runat="server" />
    <asp:Label ID="lblSchedID" runat="server" />
    <asp:Label ID="lblSchedDesc" runat="server" />
    <asp:CheckBox ID="chkBasedOn" runat="server" />
    <asp:DropDownList ID="ddbasedOn" runat="server" />
    <asp:TextBox ID="txtNewScheduleDesc" runat="server" />
    <asp:TextBox ID="txtNewScheduleID" runat="server" />
  </form>
</body>
</html>
