<%@ Page Inherits="WebSuite.ClientHistory" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Client History</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblClientHistory" runat="server" />
    <asp:Label ID="lblClientID" runat="server" />
    <asp:Label ID="lblClientName" runat="server" />
    <asp:Label ID="lblTotAmt" runat="server" />
    <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <br />
    <asp:Label ID="lblRows" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddRows_SelectedIndexChanged" />
    <asp:DataGrid ID="grdClientHistory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" OnSortCommand="grdClientHistory_SortCommand" OnPageIndexChanged="grdClientHistory_PageIndexChanged" OnSelectedIndexChanged="grdClientHistory_SelectedIndexChanged">
      <Columns>
        <asp:BoundColumn DataField="TranType" HeaderText="Type" SortExpression="TranType" />
        <asp:BoundColumn DataField="TranDate" HeaderText="Date" SortExpression="TranDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Invoice" HeaderText="Invoice" SortExpression="Invoice" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" DataFormatString="{0:C}" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
