<%@ Page AutoEventWireup="false" Inherits="WebSuite.filterPageClient" %>
<!DOCTYPE html>
<html>
<head id="head1" runat="server">
  <title></title>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveClieFilters" runat="server" Text="SaveClieFilters" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="LinkReturn" />
    <asp:DataGrid ID="gridClient" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:TemplateColumn>
          <HeaderTemplate>
            <asp:CheckBox ID="chkHeader" runat="server" />
          </HeaderTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
