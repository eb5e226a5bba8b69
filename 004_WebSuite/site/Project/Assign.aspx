<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_Assign" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Assign</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSaveFS" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkUnAssigned" runat="server" Text="Unassigned" />
      <asp:LinkButton ID="lnkAssigned" runat="server" Text="Assigned" /><br />
      <asp:Label ID="Label2" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList><br />
      <asp:CheckBox ID="chkShowAssigned" runat="server" AutoPostBack="True" Text="Show assigned only" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblSFS" runat="server" Text="Service Fee Schedule:" /> <asp:TextBox ID="txtAssignFS" runat="server" AutoPostBack="True" /><asp:Image ID="imgListSchdlID" runat="server" /><br />
      <asp:CheckBox ID="chkInactive" runat="server" Text="Show inactive" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlGroupFilters" runat="server">
      <asp:CheckBox ID="ChckActiveProject" runat="server" AutoPostBack="True" Text="Active projects only" /><br />
      <asp:CheckBox ID="chkProjectGrp" runat="server" Text="Project Groups:" /><br />
      Project Group: <asp:TextBox ID="txtPG" runat="server" AutoPostBack="True" /><asp:Image ID="imgLstPG" runat="server" /><br />
      <asp:CheckBox ID="chkClientGrp" runat="server" Text="Client Groups:" /><br />
      Client Group: <asp:TextBox ID="txtCG" runat="server" AutoPostBack="True" /><asp:Image ID="imgLstCG" runat="server" /><br />
    </asp:Panel>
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
