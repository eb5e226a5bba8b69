<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmprojcenterdocs_files" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlCommands" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" />
    <asp:Label ID="lblPeriod" runat="server" />
    <asp:DropDownList ID="ddPeriod" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:Panel ID="pnlDateFrom" runat="server" />
    <asp:TextBox ID="txtDateFrom" runat="server" />
    <asp:Label ID="lblToday" runat="server" />
    <asp:Panel ID="pnlDateTo" runat="server" />
    <asp:TextBox ID="txtDateTo" runat="server" />
    <div id="divFromTo" runat="server"></div>
    <asp:TextBox ID="txtFrom" runat="server" />
    <asp:Image ID="lstFromID" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtTo" runat="server" />
    <asp:Image ID="lstToID" runat="server" />
    <asp:Label ID="lblToday0" runat="server" />
    <asp:DataGrid ID="gridLinkedDocuments" runat="server" AutoGenerateColumns="False">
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
          <ItemTemplate>
            <asp:TextBox ID="txtDescription" runat="server" />
            <asp:HyperLink ID="FileLink" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
