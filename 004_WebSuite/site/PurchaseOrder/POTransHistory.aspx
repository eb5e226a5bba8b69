<%@ Page AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_POTransHistory" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Purchase Order History</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="pnlSchedule" runat="server">
      <asp:Label ID="Label1" runat="server" Text="PO Number" />
      <asp:TextBox ID="TxtBxAjxListPON" runat="server" />
      <asp:Image ID="ImgListPONOS" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblVendorID" runat="server" />
      <asp:TextBox ID="TxtVendor" runat="server" /><br />
      <asp:Label ID="lblAddress" runat="server" />
      <asp:TextBox ID="txtVendorAddress" runat="server" /><br />
      <asp:Label ID="lblScheduleStatus" runat="server" Text="PO Date" />
      <asp:TextBox ID="txtReciveDate" runat="server" /><br />
      <asp:Label ID="LblApprovalStatus" runat="server" Text="Approval Status" />
      <asp:Image ID="imgApprovalStatus" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
      <asp:CheckBox ID="ChkShowActive" runat="server" AutoPostBack="True" Text="Active orders only" /><br />
    </asp:Panel>
    <asp:DataGrid ID="GridPOHistory" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="Type" HeaderText="Type" SortExpression="Type" />
        <asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" SortExpression="ItemID" />
        <asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" />
        <asp:TemplateColumn HeaderText="Memo"><ItemTemplate><asp:LinkButton ID="LnkMemo" runat="server" Text="Memo" ToolTip='<%# Eval("Memo") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" />
        <asp:BoundColumn DataField="ID" HeaderText="ID" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <div id="txtMsg" runat="server"></div>
    <asp:Panel ID="pnlMemo" runat="server">
      Line Item Memo <asp:TextBox ID="txtliMemo" runat="server" TextMode="MultiLine" />
    </asp:Panel>
    <asp:HiddenField ID="HiddenFieldPOID" runat="server" Value="3" />
    <input type="hidden" id="HiddnDoPostBkPONO" value="0" />
  </form>
</body>
</html>
