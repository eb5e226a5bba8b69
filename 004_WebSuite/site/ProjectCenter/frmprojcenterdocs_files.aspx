<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmprojcenterdocs_files" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlCommands" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblPeriod" runat="server" Text="Period:" /> <asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="True">
      <asp:ListItem>All</asp:ListItem>
      <asp:ListItem>This Month</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>As Of Last Month</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList><br />
      <asp:Panel ID="pnlDateFrom" runat="server">
        <asp:Label ID="Label4" runat="server" Text="From:" /> <asp:TextBox ID="txtDateFrom" runat="server" />
      </asp:Panel>
      <asp:Panel ID="pnlDateTo" runat="server">
        <asp:Label ID="lblToday" runat="server" Text="To:" /> <asp:TextBox ID="txtDateTo" runat="server" />
      </asp:Panel>
      <div id="divFromTo" runat="server">
        From: <asp:TextBox ID="txtFrom" runat="server" /><asp:Image ID="lstFromID" runat="server" /><br />
        <asp:Label ID="Label5" runat="server" Text="To:" /> <asp:TextBox ID="txtTo" runat="server" /><asp:Image ID="lstToID" runat="server" />
        <asp:Label ID="lblToday0" runat="server" />
      </div>
    </asp:Panel>
    <asp:DataGrid ID="gridLinkedDocuments" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
      <Columns>
        <asp:BoundColumn DataField="LinkedFileID" Visible="False" />
        <asp:BoundColumn DataField="LRID" Visible="False" />
        <asp:BoundColumn DataField="EntryType" Visible="False" />
        <asp:BoundColumn DataField="LastUpdated" HeaderText="Date" SortExpression="LinkedFiles.LastUpdated" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="LRID" HeaderText="Item ID" SortExpression="LRID" />
        <asp:BoundColumn HeaderText="Type" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="LinkedFiles.EmployeeID" />
        <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="File"><ItemTemplate><asp:HyperLink ID="FileLink" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="FileURLName" Visible="False" />
        <asp:ButtonColumn CommandName="Select" Text="Update" />
        <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
</form>
</body>
</html>
