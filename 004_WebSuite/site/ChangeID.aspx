<%@ Page Inherits="WebSuite.ChangeID" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Change ID</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="confirmstatus" runat="server" />
    <asp:HiddenField ID="hdnDoPostBack" runat="server" />
    <asp:Panel ID="pnlTop" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:Panel ID="pnlMiddle" runat="server" />
    <asp:Label ID="lblChangeID" runat="server" Text="Change the ID of" />
    <asp:RadioButtonList ID="SelectIDtoChange" runat="server" AutoPostBack="True"><asp:ListItem Value="Client" Selected="True">Client</asp:ListItem><asp:ListItem Value="Activity">Activity</asp:ListItem><asp:ListItem Value="Employee">Employee</asp:ListItem><asp:ListItem Value="SFS">SFS</asp:ListItem><asp:ListItem Value="Budget">Budget</asp:ListItem><asp:ListItem Value="Project">Project</asp:ListItem><asp:ListItem Value="Expense">Expense</asp:ListItem><asp:ListItem Value="Vendor">Vendor</asp:ListItem><asp:ListItem Value="EFS">EFS</asp:ListItem><asp:ListItem Value="Estimate">Estimate</asp:ListItem><asp:ListItem Value="COA">COA</asp:ListItem></asp:RadioButtonList>
    <asp:Label ID="Label2" runat="server" Text="Old ID:" />
    <asp:TextBox ID="txtOldID" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgListOld" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="New ID:" />
    <asp:TextBox ID="txtNewID" runat="server" />
    <asp:TextBox ID="CmbMergeID" runat="server" Visible="False" />
    <asp:Image ID="imglistNew" runat="server" /><br />
    <asp:CheckBox ID="chkMerge" runat="server" AutoPostBack="True" Visible="False" Text="Merge into an existing account" />
  </form>
</body>
</html>
