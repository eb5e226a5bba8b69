<%@ Page Inherits="WebSuite.Home" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Home</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lblReminderContent" runat="server" />
    <asp:Label ID="lblMessagesContent" runat="server" />
    <asp:DropDownList ID="ddEmployeeID" runat="server" />
    <div id="MaincontentDashBoard" runat="server"></div>
    <div id="Label4" runat="server"></div>
    <asp:TreeView ID="TN1" runat="server" />
    <div id="Label6" runat="server"></div>
    <div id="Label7" runat="server"></div>
    <div id="Label2" runat="server"></div>
    <asp:HiddenField ID="Hidden1" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
