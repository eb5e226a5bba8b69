<%@ Page Inherits="WebSuite.ColumnChooser" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Column Chooser</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlColumnChooser" runat="server" />
    <asp:DataGrid ID="grdShowHideCols" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkShowHide" runat="server" Checked='<%# Convert.ToBoolean(Eval("IsVisible")) %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="FieldName" HeaderText="Column" SortExpression="FieldName" />
      </Columns>
    </asp:DataGrid>
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:Label ID="lblClient" runat="server" />
  </form>
</body>
</html>
