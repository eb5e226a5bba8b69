<%@ Page Inherits="WebSuite.wbfrmPrintEL" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="cmdPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkShowMemos" runat="server" Text="Show Memos" />
    <asp:LinkButton ID="cmdClose" runat="server" Text="Close" />
    <asp:Label ID="lblCoName" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblProjName" runat="server" />
    <asp:Label ID="lblProjNameText" runat="server" />
    <asp:Label ID="lblID" runat="server" />
    <asp:Label ID="lblEmpProj" runat="server" />
    <asp:Label ID="lblPrintedOn" runat="server" />
    <asp:Label ID="lblFax" runat="server" />
    <asp:Label ID="lblPhone" runat="server" />
    <asp:Label ID="lblCity" runat="server" />
    <asp:Label ID="lblAddress" runat="server" />
    <asp:Label ID="lblReportTitle" runat="server" />
    <asp:DataGrid ID="gridELPrint" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ID" HeaderText="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
        <asp:BoundColumn DataField="ELDescription" HeaderText="Description" SortExpression="ELDescription" />
        <asp:BoundColumn DataField="ELUnits" HeaderText="Units" SortExpression="ELUnits" />
        <asp:BoundColumn DataField="ELCost" HeaderText="Cost" SortExpression="ELCost" />
        <asp:BoundColumn DataField="ELReimbAmt" HeaderText="Reimbursable" SortExpression="ELReimbAmt" />
        <asp:BoundColumn DataField="ELMarkUp" HeaderText="Markup" SortExpression="ELMarkUp" />
        <asp:BoundColumn DataField="ElchgAmt" HeaderText="Amount" SortExpression="ElchgAmt" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
