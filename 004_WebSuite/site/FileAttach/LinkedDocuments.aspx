<%@ Page Inherits="WebSuite.FileAttach_LinkedDocuments" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Linked Documents</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlCommands" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View by" />
      <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" />
      <div id="divFromTo" runat="server">
        <asp:Label ID="Label5" runat="server" Text="From" />
        <asp:TextBox ID="txtFrom" runat="server" />
        <asp:Image ID="lstFromID" runat="server" />
        <asp:Label ID="lblToday0" runat="server" Text="To" />
        <asp:TextBox ID="txtTo" runat="server" />
        <asp:Image ID="lstToID" runat="server" />
      </div>
      <asp:Label ID="lblPeriod" runat="server" Text="Period" />
      <asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="True"><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As of Last Month</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
      <asp:Label ID="Label4" runat="server" Text="From" />
      <asp:TextBox ID="txtDateFrom" runat="server" />
      <asp:Label ID="lblToday" runat="server" Text="To" />
      <asp:TextBox ID="txtDateTo" runat="server" />
    </asp:Panel>
    <asp:DataGrid ID="gridLinkedDocuments" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
      <Columns>
        <asp:BoundColumn DataField="LinkedFileID" HeaderText="ID" />
        <asp:BoundColumn DataField="LinkedRecordID" HeaderText="Record" />
        <asp:BoundColumn DataField="EntryType" HeaderText="Type" />
        <asp:TemplateColumn HeaderText="File" SortExpression="FileURL"><ItemTemplate><asp:HyperLink ID="FileLink" runat="server" Target="_blank" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="LinkedRecordID" HeaderText="Item ID" SortExpression="LinkedRecordID" />
        <asp:BoundColumn HeaderText="Entry" SortExpression="EntryType" />
        <asp:TemplateColumn HeaderText="Description" SortExpression="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" SortExpression="LastUpdated" />
        <asp:BoundColumn DataField="FileURL" HeaderText="URL" />
        <asp:ButtonColumn CommandName="Select" Text="Update" />
        <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="HiddenFieldPOID" runat="server" />
  </form>
</body>
</html>
