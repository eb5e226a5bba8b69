<%@ Page AutoEventWireup="false" Inherits="WebSuite.Message_MessageList" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <input type="hidden" id="cmdDelete" disabled="disabled" />
    <asp:LinkButton ID="lnkComposeMessage" runat="server" Text="Compose Message" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:LinkButton ID="lnkInbox" runat="server" Text="Inbox" PostBackUrl="MessageList.aspx" />
    <asp:LinkButton ID="lnkSendItem" runat="server" Text="Sent Items" PostBackUrl="MessageList.aspx?List=SendItem" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:DataGrid ID="gridMessage" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
      <Columns>
        <asp:BoundColumn DataField="MessageID" Visible="False" />
        <asp:TemplateColumn>
          <HeaderTemplate>
            <asp:CheckBox ID="chkSelectHeader" runat="server" />
          </HeaderTemplate>
          <ItemTemplate>
            <asp:CheckBox ID="chkSelect" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="MessageFrom" HeaderText="From" SortExpression="MessageFrom" />
        <asp:BoundColumn DataField="MessageTo" HeaderText="To" SortExpression="MessageTo" />
        <asp:HyperLinkColumn DataTextField="Message" HeaderText="Message" SortExpression="Message" />
        <asp:BoundColumn DataField="MessageDate" HeaderText="Date" SortExpression="MessageDate" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:LinkButton ID="imgLinkFile" runat="server" Text="Link Files" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn Visible="False" />
        <asp:ButtonColumn CommandName="Delete" Text="Delete" />
        <asp:BoundColumn DataField="MessageReaded" Visible="False" />
        <asp:BoundColumn DataField="HasLinkedFiles" Visible="False" />
        <asp:BoundColumn DataField="DeleteStatus" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <div id="txtMsg" runat="server"></div>
  </form>
</body>
</html>
