<%@ Page Inherits="WebSuite.Logviewer" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Log Viewer</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:Label ID="lblRows" runat="server" Text="Rows:" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View by:" />
      <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="1">User</asp:ListItem><asp:ListItem Value="2">Module</asp:ListItem><asp:ListItem Value="3">Action</asp:ListItem></asp:DropDownList>
      <asp:Label ID="lblAction" runat="server" />
      <asp:DropDownList ID="cmbAction" runat="server" AutoPostBack="True" Visible="false" />
      <asp:Label ID="Label1" runat="server" Text="Period:" />
      <asp:DropDownList ID="cmbPeriod" runat="server" AutoPostBack="True"><asp:ListItem>Day</asp:ListItem><asp:ListItem>Week</asp:ListItem><asp:ListItem Selected="True">Month</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
      <asp:Panel ID="pnlFrom" runat="server">
        <asp:Label ID="Label7" runat="server" Text="From:" />
        <asp:TextBox ID="txtLogFrom" runat="server" />
      </asp:Panel>
      <asp:Panel ID="pnlTo" runat="server">
        <asp:Label ID="Label6" runat="server" Text="To:" />
        <asp:TextBox ID="txtLogTo" runat="server" />
      </asp:Panel>
    </asp:Panel>
    <div id="divPrint">
      <asp:DataGrid ID="gridLogviewer" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
        <Columns>
          <asp:ButtonColumn CommandName="Select" Text="Select" Visible="False" />
          <asp:BoundColumn DataField="DateTime" HeaderText="Date/Time" SortExpression="DateTime" />
          <asp:BoundColumn DataField="User" HeaderText="User" SortExpression="User" />
          <asp:BoundColumn DataField="ModuleType" HeaderText="Module" SortExpression="ModuleType" />
          <asp:BoundColumn DataField="Action" HeaderText="Action" SortExpression="Action" />
          <asp:BoundColumn DataField="EntryID" HeaderText="Entry" SortExpression="EntryID" />
          <asp:TemplateColumn HeaderText="Status"><ItemTemplate><asp:LinkButton ID="Status" runat="server" CssClass="icon-info" Text="Status" /></ItemTemplate></asp:TemplateColumn>
          <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDeleteRow" runat="server" CommandName="Select" CommandArgument="DELETEROW" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
        </Columns>
      </asp:DataGrid>
    </div>
    <asp:Label ID="lblWarning" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
