<%@ Page Inherits="WebSuite.FilterPageActivity" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Activity Filters</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:LinkButton ID="lnkSaveProjFilters" runat="server" Text="Save" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
    <asp:DataGrid ID="gridActivity" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="ActivityDescription" HeaderText="Description" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="ID" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
