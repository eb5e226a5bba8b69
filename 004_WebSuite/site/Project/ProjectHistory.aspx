<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectHistory" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Project History</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblProjHistory" runat="server" />
    <asp:Label ID="lblView" runat="server" Text="View:" />
    <asp:DropDownList ID="ddProjectHistyoryViews" runat="server" AutoPostBack="True"><asp:ListItem>Invoices</asp:ListItem><asp:ListItem>Purchase Orders</asp:ListItem><asp:ListItem>Vendor Bills</asp:ListItem><asp:ListItem>Retainers</asp:ListItem></asp:DropDownList>
    <asp:Label ID="Label4" runat="server" Text="Rows per page:" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:Button ID="btnOpeningBalance" runat="server" Text="Enter Opening Balance" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblProjID" runat="server" />
    <asp:Label ID="lblProjName" runat="server" />
    <asp:Label ID="lblTotAmt" runat="server" />
    <asp:DataGrid ID="grdProjectHistory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <PagerStyle Mode="NumericPages" />
      <Columns>
        <asp:BoundColumn DataField="TranType" SortExpression="TranType" HeaderText="Type" />
        <asp:BoundColumn DataField="TranDate" SortExpression="TranDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Invoice" SortExpression="Invoice" HeaderText="Invoice" />
        <asp:BoundColumn DataField="Amount" SortExpression="Amount" HeaderText="Amount" />
        <asp:BoundColumn DataField="ProjectID" Visible="False" />
        <asp:BoundColumn DataField="TranID" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="gridRetainerHistory" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="Type" SortExpression="Type" HeaderText="Type" />
        <asp:BoundColumn DataField="Date" SortExpression="Date" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Invoice" SortExpression="Invoice" HeaderText="Invoice" />
        <asp:BoundColumn DataField="Amount" SortExpression="Amount" HeaderText="Amount" />
        <asp:BoundColumn DataField="TransactionID" Visible="False" />
        <asp:BoundColumn DataField="PayID" Visible="False" />
        <asp:BoundColumn DataField="ProjectID" Visible="False" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
