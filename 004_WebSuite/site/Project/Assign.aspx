<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_Assign" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Assign</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSaveFS" runat="server" Text="SaveFS" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Label ID="Label2" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:LinkButton ID="lnkUnAssigned" runat="server" Text="UnAssigned" />
    <asp:LinkButton ID="lnkAssigned" runat="server" Text="Assigned" />
    <asp:CheckBox ID="chkShowAssigned" runat="server" AutoPostBack="True" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblSFS" runat="server" />
    <asp:TextBox ID="txtAssignFS" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgListSchdlID" runat="server" />
    <asp:CheckBox ID="chkInactive" runat="server" />
    <asp:Panel ID="pnlGroupFilters" runat="server" />
    <asp:CheckBox ID="ChckActiveProject" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkProjectGrp" runat="server" />
    <asp:CheckBox ID="chkClientGrp" runat="server" />
    <asp:TextBox ID="txtPG" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgLstPG" runat="server" />
    <asp:TextBox ID="txtCG" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgLstCG" runat="server" />
    <input type="hidden" id="hdnListPostback" value="0" />
    <asp:DataGrid ID="gridAssignFS" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <PagerStyle Mode="NumericPages" />
      <Columns>
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project" />
        <asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Project Name" />
        <asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client Name" />
        <asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type" />
        <asp:TemplateColumn HeaderText="Assign"><HeaderTemplate><asp:CheckBox ID="chkSelectAllAssign" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="ChkAsn" runat="server" Checked='<%# Convert.ToBoolean(Eval("Assign")) %>' /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
