<%@ Page AutoEventWireup="false" Inherits="WebSuite.Billing_BillingSchedule" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkEditClose" runat="server" Text="Close" />
    <asp:Label ID="lblRows" runat="server" Text="Rows" />
    <asp:DropDownList ID="ddRows" runat="server"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" />
    <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtProj" runat="server" />
    <asp:Image ID="lstproj" runat="server" />
    <asp:LinkButton ID="lnkProjFilter" runat="server" Text="Project Filter" /><br />
    <asp:Label ID="Label2" runat="server" Text="Contract Amount" />
    <asp:TextBox ID="txtContractAmt" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Contract Type" />
    <asp:TextBox ID="txtContractType" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtRetAmt" runat="server" /><br />
    Net Billable <asp:TextBox ID="txtNetBillable" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtClientRetainer" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlEditPanel" runat="server">
    <asp:HiddenField ID="Hidden2" runat="server" />
    <asp:Label ID="lblBill" runat="server" Text="Bill #" />
    <asp:TextBox ID="txtBill" runat="server" /><br />
    <asp:Label ID="Label10" runat="server" Text="Reminder Date" />
    <asp:TextBox ID="txtRemainderDate" runat="server" /><br />
    <asp:Label ID="lblchgAmt" runat="server" Text="Amount" />
    <asp:TextBox ID="txtAmtEdtble" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" Text="Retainer" />
    <asp:TextBox ID="txtRetEdtble" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="txtNetBilEdble" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Amount %" />
    <asp:TextBox ID="txtPerCntAmtEdtble" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" Text="Retainer %" />
    <asp:TextBox ID="txtPerRetAmtEdtble" runat="server" /><br />
    <asp:CheckBox ID="chkExp" runat="server" Text="Include Expenses" /><br />
    <asp:CheckBox ID="chkExt" runat="server" Text="Include Extras" /><br />
    <asp:CheckBox ID="ChkShwNotes" runat="server" Text="Show Notes on Invoice" /><br />
    <asp:Label ID="Label11" runat="server" Text="Notes" />
    <asp:TextBox ID="txtBSNotesEdtble" runat="server" /><br />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlGrid" runat="server">
    <asp:DataGrid ID="gridBS" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgEdit" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" />
        <asp:BoundColumn DataField="BSDBillNum" HeaderText="Bill #" SortExpression="BSDBillNum" />
        <asp:BoundColumn DataField="BSDAmount" HeaderText="Amount" SortExpression="BSDAmount" />
        <asp:BoundColumn DataField="BSDRetainerAppliedAmt" HeaderText="Retainer" SortExpression="BSDRetainerAppliedAmt" />
        <asp:BoundColumn DataField="calc_BSDNetBill" HeaderText="Net Bill" SortExpression="calc_BSDNetBill" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ChkBSDInclExp" runat="server" Enabled="false" Checked='<%# Eval("BSDInclExp").ToString() == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ChkBSDInclExt" runat="server" Enabled="false" Checked='<%# Eval("BSDInclExtra").ToString() == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="BSDPercent" HeaderText="Amount %" SortExpression="BSDPercent" />
        <asp:BoundColumn DataField="BSDRetainerAppliedPerc" HeaderText="Retainer %" SortExpression="BSDRetainerAppliedPerc" />
        <asp:BoundColumn DataField="BSDDate" HeaderText="Date" SortExpression="BSDDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="BSDNotes" HeaderText="Notes" SortExpression="BSDNotes" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ChkShwNotOnInv" runat="server" Enabled="false" Checked='<%# Eval("BSShowNotesonInv").ToString() == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TransactionInvNum" />
        <asp:BoundColumn DataField="BSDCounter" />
        <asp:BoundColumn DataField="TransactionInvBillAmt" />
        <asp:BoundColumn DataField="BSDStatus" />
        <asp:BoundColumn DataField="TransactionID" Visible="false" />
        <asp:BoundColumn DataField="TransNumOld" Visible="false" />
        <asp:BoundColumn DataField="LastUpdated" Visible="false" />
        <asp:BoundColumn DataField="BSDInclExp" Visible="false" />
        <asp:BoundColumn DataField="BSDInclExtra" Visible="false" />
        <asp:BoundColumn DataField="BSShowNotesonInv" Visible="false" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="pnlBillSummary" runat="server">
    <asp:Label ID="Label16" runat="server" />
    <asp:Label ID="Label12" runat="server" Text="Total Amount" />
    <asp:TextBox ID="txtSumryBillAmount" runat="server" /><br />
    <asp:Label ID="Label13" runat="server" Text="Total Amount %" />
    <asp:TextBox ID="txtSumryAmtPercnt" runat="server" /><br />
    <asp:Label ID="Label14" runat="server" Text="Total Retainer" />
    <asp:TextBox ID="txtSumRetAmt" runat="server" /><br />
    <asp:Label ID="Label15" runat="server" Text="Total Retainer %" />
    <asp:TextBox ID="txtSumRetPer" runat="server" /><br />
    <asp:Label ID="Label17" runat="server" Text="Total Net Bill" />
    <asp:TextBox ID="txtSumNetAmt" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
