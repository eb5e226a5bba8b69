<%@ Page Inherits="WebSuite.ProjectCenter_frmProjCenterHistory" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:Label ID="lblProjID" runat="server" />
      <asp:Label ID="lblProjName" runat="server" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="lblProjHistory" runat="server" />
      <asp:Label ID="lblView" runat="server" Text="View:" />
      <asp:DropDownList ID="ddProjectHistory" runat="server" AutoPostBack="True">
        <asp:ListItem>Invoices</asp:ListItem>
        <asp:ListItem>Purchase Orders</asp:ListItem>
        <asp:ListItem>Vendor Bills</asp:ListItem>
        <asp:ListItem>Retainers</asp:ListItem>
      </asp:DropDownList>
      <asp:Label ID="Label4" runat="server" Text="Rows:" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True">
        <asp:ListItem>15</asp:ListItem>
        <asp:ListItem>20</asp:ListItem>
        <asp:ListItem>30</asp:ListItem>
        <asp:ListItem>50</asp:ListItem>
        <asp:ListItem>100</asp:ListItem>
      </asp:DropDownList>
    </asp:Panel>
    <asp:DataGrid ID="grdProjectHistory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="TranType" HeaderText="Type" SortExpression="TranType" />
        <asp:BoundColumn DataField="TranDate" HeaderText="Date" SortExpression="TranDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Invoice" HeaderText="Invoice" SortExpression="Invoice" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
        <asp:BoundColumn DataField="ProjectID" Visible="False" />
        <asp:BoundColumn DataField="TranID" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="gridRetainerHistory" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="Type" HeaderText="Type" SortExpression="Type" />
        <asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Invoice" HeaderText="Invoice" SortExpression="Invoice" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
        <asp:BoundColumn DataField="TransactionID" Visible="False" />
        <asp:BoundColumn DataField="PayID" Visible="False" />
        <asp:BoundColumn DataField="ProjectID" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="lblTotAmt" runat="server" />
  </form>
</body>
</html>
