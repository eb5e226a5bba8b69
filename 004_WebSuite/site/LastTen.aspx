<%@ Page Inherits="WebSuite.LastTen" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel3" runat="server">
      <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="Label1" runat="server" />
        <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      </asp:Panel>
      <asp:DataGrid ID="gridProjectList" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:BoundColumn DataField="ProjectID" HeaderText="ID" />
          <asp:BoundColumn DataField="ProjectName" HeaderText="Name" />
        </Columns>
      </asp:DataGrid>
      <asp:Panel ID="Panel2" runat="server">
        <asp:Label ID="lblActivity" runat="server" />
        <asp:ImageButton ID="cmdRefresh2" runat="server" AlternateText="Refresh" />
        <asp:LinkButton ID="lnkRefresh2" runat="server" Text="Refresh" />
      </asp:Panel>
      <asp:DataGrid ID="gridActivityList" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:BoundColumn DataField="ID" HeaderText="ID" />
          <asp:BoundColumn DataField="Description" HeaderText="Description" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
  </form>
</body>
</html>
