<%@ Page AutoEventWireup="false" Inherits="WebSuite.ExpenseCode_ExpenseCode" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" /><br />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
    <asp:DataGrid ID="gridExpense" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn HeaderText="ID"><ItemTemplate><asp:LinkButton ID="lnk_ExpID" runat="server" CommandName="SelectRow" CommandArgument='<%# Eval("ExpID") %>' Text='<%# Eval("ExpID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ExpDescription" HeaderText="Description" />
        <asp:BoundColumn DataField="ExpCost" HeaderText="Cost" />
        <asp:BoundColumn DataField="ExpMarkup" HeaderText="Markup" />
        <asp:BoundColumn DataField="ExpBillable" HeaderText="Billable" />
        <asp:BoundColumn DataField="IsInActive" HeaderText="Inactive" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="DeleteRow" CommandArgument='<%# Eval("ExpID") %>' Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="lblSelectedExpense" runat="server" /><br />
    Code: <asp:TextBox ID="txtexpcode" runat="server" /><br />
    Sub: <asp:TextBox ID="txtexpsub" runat="server" /><br />
    Description: <asp:TextBox ID="txtexpdesc" runat="server" /><br />
    Cost: <asp:TextBox ID="txtexpcost" runat="server" /><br />
    Markup %: <asp:TextBox ID="txtexpmarkup" runat="server" /><br />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkReimbursable" runat="server" Text="Reimbursable" /><br />
    <asp:Label ID="lbtax1" runat="server" /> <asp:TextBox ID="txtexprat1" runat="server" /><br />
    <asp:Label ID="lbtax2" runat="server" /> <asp:TextBox ID="txtexprat2" runat="server" /><br />
    <asp:Label ID="lbtax3" runat="server" /> <asp:TextBox ID="txtexprat3" runat="server" /><br />
    Purchase Tax: <asp:TextBox ID="txtPurchaseTax" runat="server" /><br />
    Type: <asp:DropDownList ID="ddExpType" runat="server"><asp:ListItem>Expense</asp:ListItem><asp:ListItem>Product</asp:ListItem></asp:DropDownList><br />
    Income Account: <asp:DropDownList ID="DDIncAccntID" runat="server" /><br />
    Expense Account: <asp:DropDownList ID="DDExpnseAccntID" runat="server" /><br />
    Class: <asp:DropDownList ID="ddClass" runat="server" /><br />
    Other 1: <asp:TextBox ID="TxtOther1" runat="server" /><br />
    Other 2: <asp:TextBox ID="TxtOther2" runat="server" /><br />
    Other 3: <asp:TextBox ID="TxtOther3" runat="server" /><br />
    Memo: <asp:TextBox ID="txtexpmemo" runat="server" TextMode="MultiLine" /><br />
    <asp:CheckBox ID="chkinactive" runat="server" Text="Inactive" /><br />
  </form>
</body>
</html>
