<%@ Page Inherits="WebSuite.ExpDetails" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Expense Details</title>
</head>
<body>
  <form id="Form2" runat="server">
    <asp:DataGrid ID="gridED" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:TemplateColumn>
          <ItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /><asp:CheckBox ID="chkMarkBilled" runat="server" /><asp:TextBox ID="txtCost" runat="server" /><asp:TextBox ID="txtUnits" runat="server" /><asp:TextBox ID="txtMU" runat="server" /></ItemTemplate>
          <EditItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /><asp:CheckBox ID="chkMarkBilled" runat="server" /><asp:TextBox ID="txtCost" runat="server" /><asp:TextBox ID="txtUnits" runat="server" /><asp:TextBox ID="txtMU" runat="server" /></EditItemTemplate>
          <FooterTemplate><asp:CheckBox ID="chkExclude" runat="server" /><asp:CheckBox ID="chkMarkBilled" runat="server" /><asp:TextBox ID="txtCost" runat="server" /><asp:TextBox ID="txtUnits" runat="server" /><asp:TextBox ID="txtMU" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:TextBox ID="txtELMemo" runat="server" />
    <asp:Label ID="lblELMemo" runat="server" />
  </form>
</body>
</html>
