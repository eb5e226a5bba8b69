<%@ Page Inherits="WebSuite.Groups" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Groups</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Panel ID="pnlCtrls" runat="server" />
    <asp:Label ID="LblGroupId" runat="server" Text="Group ID" />
    <asp:TextBox ID="txtGrpID" runat="server" /><br />
    <asp:Label ID="lblGroupName" runat="server" Text="Group name" />
    <asp:TextBox ID="txtGrpName" runat="server" /><br />
    <asp:CheckBox ID="chkBasedOn" runat="server" Text="Based on an existing group" /><br />
    <asp:Label ID="lblBasedOnL" runat="server" Text="Existing group" />
    <asp:DropDownList ID="ddBasedOnPrevGrps" runat="server" DataTextField="GNAME" DataValueField="GID" /><br />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
    <asp:Label ID="lblBasedOn" runat="server" />
  </form>
</body>
</html>
