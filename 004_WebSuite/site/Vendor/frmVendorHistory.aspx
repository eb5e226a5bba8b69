<%@ Page Inherits="WebSuite.Vendor_frmVendorHistory" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Vendor History</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Label ID="lblHeadingPO" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    Rows per page: <asp:DropDownList ID="ddRows" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" />
    <asp:Label ID="lblTotAmtPO" runat="server" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
    <asp:DataGrid ID="grdPO" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" SortExpression="PONumber" />
        <asp:BoundColumn DataField="PODate" HeaderText="PO Date" SortExpression="PODate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client" SortExpression="ClientID" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" DataFormatString="{0:C}" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:BoundColumn DataField="IsInActive" HeaderText="Inactive" SortExpression="IsInActive" />
        <asp:BoundColumn DataField="POID" HeaderText="ID" SortExpression="POID" />
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="lblVendorHistory" runat="server" />
    <asp:Label ID="lblTotAmt" runat="server" />
    <asp:DataGrid ID="grdVendorHistory" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="BillNumber" HeaderText="Bill Number" SortExpression="BillNumber" />
        <asp:BoundColumn DataField="BillDate" HeaderText="Bill Date" SortExpression="BillDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="BillDueDate" HeaderText="Due Date" SortExpression="BillDueDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" DataFormatString="{0:C}" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:BoundColumn DataField="VendorBillID" HeaderText="ID" SortExpression="VendorBillID" />
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="lblCredits" runat="server" Text="Credits" />
    <asp:Label ID="lblTotAmtCredits" runat="server" />
    <asp:HiddenField ID="hdnTotalCreditAmount" runat="server" Value="0" />
    <asp:DataGrid ID="gridVendorCredit" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="Ref" HeaderText="Ref" SortExpression="Ref" />
        <asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" DataFormatString="{0:C}" />
        <asp:BoundColumn DataField="Used" HeaderText="Used" SortExpression="Used" DataFormatString="{0:C}" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:BoundColumn DataField="APID" HeaderText="ID" SortExpression="APID" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
