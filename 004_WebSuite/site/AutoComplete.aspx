<%@ Page Inherits="WebSuite.AutoComplete" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title id="title1" runat="server">Auto Complete</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:Label ID="lblRows" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="pnlMainContainer" runat="server">
      <asp:Panel ID="pnlEdit" runat="server">
        <asp:Label ID="lblACompID" runat="server" Text="Auto Complete ID" />
        <asp:TextBox ID="txtAutoCompID" runat="server" />
        <asp:Label ID="lblAutoCompText" runat="server" Text="Auto Complete Text" />
        <asp:TextBox ID="txtAutoCompText" runat="server" TextMode="MultiLine" />
        <asp:CheckBox ID="chkEditIsShared" runat="server" Text="Share this Shortcut" />
      </asp:Panel>
      <asp:Panel ID="pnlGrid" runat="server">
        <asp:DataGrid ID="gridAutoComp" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
          <Columns>
            <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="ACompID" />
            <asp:ButtonColumn CommandName="Select" DataTextField="ACompID" HeaderText="ID" SortExpression="ACompID" />
            <asp:BoundColumn DataField="ACompText" HeaderText="Text" SortExpression="ACompText" />
            <asp:TemplateColumn HeaderText="Shared" SortExpression="IsShared"><ItemTemplate><asp:CheckBox ID="chkIsShared" runat="server" Enabled="False" Checked='<%# Convert.ToString(Eval("IsShared")) == "True" || Convert.ToString(Eval("IsShared")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" SortExpression="LastUpdated" />
            <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
          </Columns>
        </asp:DataGrid>
      </asp:Panel>
    </asp:Panel>
    <asp:HiddenField ID="hdn_secruityshared" runat="server" />
  </form>
</body>
</html>
