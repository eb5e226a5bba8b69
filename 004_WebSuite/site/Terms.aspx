<%@ Page Inherits="WebSuite.Terms" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Terms</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:DataGrid ID="gridTerm" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" PageSize="15">
      <Columns>
        <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label ID="lblTermID" runat="server" Text='<%# Eval("TermID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="lblTermID" runat="server" Text='<%# Eval("TermID") %>' /></EditItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:Label ID="lblName" runat="server" Text='<%# Eval("Name") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditName" runat="server" Text='<%# Eval("Name") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewName" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Grace Days"><ItemTemplate><asp:Label ID="lblDays" runat="server" Text='<%# Eval("GraceDays") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditDays" runat="server" Text='<%# Eval("GraceDays") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewDays" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
