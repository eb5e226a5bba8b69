<%@ Page AutoEventWireup="false" Inherits="WebSuite.Message_MessageList" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkComposeMessage" runat="server" Text="ComposeMessage" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:LinkButton ID="lnkInbox" runat="server" Text="Inbox" />
    <asp:LinkButton ID="lnkSendItem" runat="server" Text="SendItem" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:DataGrid ID="gridMessage" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:TemplateColumn>
          <HeaderTemplate>
            <asp:CheckBox ID="chkSelectHeader" runat="server" />
          </HeaderTemplate>
          <ItemTemplate>
            <asp:CheckBox ID="chkSelect" runat="server" />
            <asp:LinkButton ID="imgLinkFile" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <div id="txtMsg" runat="server"></div>
  </form>
</body>
</html>
