<%@ Page Inherits="WebSuite.ExpDetails" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Details</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form2" runat="server">
    <asp:DataGrid ID="gridED" runat="server" AutoGenerateColumns="False" AllowSorting="True" AllowPaging="True" PageSize="1000">
      <PagerStyle Visible="False" />
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="ELID" Visible="False" />
        <asp:TemplateColumn HeaderText="Exclude"><ItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Mark Billed"><ItemTemplate><asp:CheckBox ID="chkMarkBilled" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ExpID" HeaderText="Expense ID" SortExpression="ExpID" />
        <asp:TemplateColumn HeaderText="Units"><ItemTemplate><asp:TextBox ID="txtUnits" runat="server" Text='<%# Eval("ELUnits") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Cost"><ItemTemplate><asp:TextBox ID="txtCost" runat="server" Text='<%# Eval("ELCost") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Markup"><ItemTemplate><asp:TextBox ID="txtMU" runat="server" Text='<%# Eval("ELMarkup") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBillable" runat="server" Checked='<%# Convert.ToString(Eval("ELBillable")) == "True" || Convert.ToString(Eval("ELBillable")) == "-1" || Convert.ToString(Eval("ELBillable")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELChgAmt" HeaderText="Amount" SortExpression="ELChgAmt" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="ELDescription" HeaderText="Description" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
      <asp:Label ID="lblELMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtELMemo" runat="server" TextMode="MultiLine" />
    </asp:Panel>
  </form>
</body>
</html>
