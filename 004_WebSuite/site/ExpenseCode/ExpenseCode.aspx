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
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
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
    <asp:Label ID="lblSelectedExpense" runat="server" />
    <asp:TextBox ID="txtexpcode" runat="server" />
    <asp:TextBox ID="txtexpsub" runat="server" />
    <asp:TextBox ID="txtexpdesc" runat="server" />
    <asp:TextBox ID="txtexpcost" runat="server" />
    <asp:TextBox ID="txtexpmarkup" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" />
    <asp:CheckBox ID="chkReimbursable" runat="server" Text="Reimbursable" />
    <asp:Label ID="lbtax1" runat="server" />
    <asp:TextBox ID="txtexprat1" runat="server" />
    <asp:Label ID="lbtax2" runat="server" />
    <asp:TextBox ID="txtexprat2" runat="server" />
    <asp:Label ID="lbtax3" runat="server" />
    <asp:TextBox ID="txtexprat3" runat="server" />
    <asp:TextBox ID="txtPurchaseTax" runat="server" />
    <asp:DropDownList ID="ddExpType" runat="server"><asp:ListItem>Expense</asp:ListItem><asp:ListItem>Product</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="DDIncAccntID" runat="server" />
    <asp:DropDownList ID="DDExpnseAccntID" runat="server" />
    <asp:DropDownList ID="ddClass" runat="server" />
    <asp:TextBox ID="TxtOther1" runat="server" />
    <asp:TextBox ID="TxtOther2" runat="server" />
    <asp:TextBox ID="TxtOther3" runat="server" />
    <asp:TextBox ID="txtexpmemo" runat="server" TextMode="MultiLine" />
    <asp:CheckBox ID="chkinactive" runat="server" Text="Inactive" />
  </form>
</body>
</html>
