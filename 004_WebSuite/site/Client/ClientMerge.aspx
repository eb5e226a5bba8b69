<%@ Page Inherits="WebSuite.ClientMerge" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Client Merge</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnltoolbar" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkOK" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:TextBox ID="txtFind" runat="server" />
    <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
    <asp:Label ID="lblselclient" runat="server" />
    <asp:Label ID="lblMerge" runat="server" />
    <asp:TextBox ID="txtMergeWith" runat="server" />
    <asp:Image ID="imgLstClient" runat="server" />
    <asp:DataGrid ID="gridClientMerge" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="ID" HeaderText="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="Company" HeaderText="Company" SortExpression="Company" />
        <asp:BoundColumn DataField="Name" HeaderText="Name" SortExpression="Name" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkselectRow" runat="server" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
    <asp:HiddenField ID="hdnConfirmation" runat="server" />
  </form>
</body>
</html>
