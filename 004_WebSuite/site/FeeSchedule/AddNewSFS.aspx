<%@ Page AutoEventWireup="false" Inherits="WebSuite.AddNewSFS" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>New SFS</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="LnlClose" runat="server" Text="LnlClose" />
    <asp:Panel ID="pnlNewScheduleID" runat="server" />
    <asp:Label ID="lblSchedID" runat="server" />
    <asp:Label ID="lblSchedDesc" runat="server" />
    <asp:TextBox ID="txtSFSID" runat="server" />
    <asp:TextBox ID="txtSFSDesc" runat="server" />
    <asp:DropDownList ID="cboSchBasedOn" runat="server" />
    <asp:CheckBox ID="SFSBasedOn" runat="server" />
  </form>
</body>
</html>
