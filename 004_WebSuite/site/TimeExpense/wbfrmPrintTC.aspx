<%@ Page Inherits="WebSuite.wbfrmPrintTC" AutoEventWireup="false" %>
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
    <asp:LinkButton ID="lnkShowMemoswithTime" runat="server" Text="Show Memos with Time" />
    <asp:LinkButton ID="lnkShowMemos" runat="server" Text="Show Memos" />
    <asp:LinkButton ID="cmdClose" runat="server" Text="Close" />
    <asp:Label ID="lblCoName" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="lblTotalHrs" runat="server" />
    <asp:Label ID="lblOTHrs" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:Label ID="lblRegHrs" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblProjName" runat="server" />
    <asp:Label ID="lblProjNameText" runat="server" />
    <asp:Label ID="lblID" runat="server" />
    <asp:Label ID="lblEmpProj" runat="server" />
    <asp:Label ID="lblPrintedOn" runat="server" />
    <asp:Label ID="lblReportTitle" runat="server" />
    <asp:Label ID="lblFax" runat="server" />
    <asp:Label ID="lblPhone" runat="server" />
    <asp:Label ID="lblCity" runat="server" />
    <asp:Label ID="lblAddress" runat="server" />
    <asp:Label ID="lblBHours" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:Label ID="lblNBHours" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:DataGrid ID="gridTEPrint" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ID" HeaderText="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
        <asp:BoundColumn DataField="TEDescription" HeaderText="Description" SortExpression="TEDescription" />
        <asp:BoundColumn DataField="aHours" HeaderText="Hours" SortExpression="aHours" />
        <asp:BoundColumn DataField="ProjectName" HeaderText="Project Name" SortExpression="ProjectName" />
        <asp:BoundColumn DataField="TEOT" HeaderText="OT" SortExpression="TEOT" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
