<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_ProjectJournalCategory" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Journal Category</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:DataGrid ID="gridJournalCategory" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
      <PagerStyle Mode="NumericPages" />
      <Columns>
        <asp:TemplateColumn HeaderText="Type" SortExpression="JType"><ItemTemplate><asp:Label ID="JType" runat="server" Text='<%# Eval("JType") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="JType" runat="server" Text='<%# Eval("JType") %>' /></EditItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label ID="lblJTypeID" runat="server" Text='<%# Eval("JTypeID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="lblJTypeID" runat="server" Text='<%# Eval("JTypeID") %>' /></EditItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Description" SortExpression="Description"><ItemTemplate><asp:Label ID="lblJournalDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditDescription" runat="server" Text='<%# Eval("Description") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewDescription" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
        <asp:TemplateColumn HeaderText="Inactive" SortExpression="isInActive"><ItemTemplate><asp:Label ID="lblisInActive" runat="server" Text='<%# Eval("isInActive") %>' Visible="False" /><asp:Label ID="IsSystemType" runat="server" Text='<%# Eval("IsSystemType") %>' Visible="False" /><asp:CheckBox ID="chkInActive" runat="server" Enabled="False" /></ItemTemplate><EditItemTemplate><asp:Label ID="lblisInActive" runat="server" Text='<%# Eval("isInActive") %>' Visible="False" /><asp:Label ID="IsSystemType" runat="server" Text='<%# Eval("IsSystemType") %>' Visible="False" /><asp:CheckBox ID="chkInActive" runat="server" /></EditItemTemplate><FooterTemplate><asp:CheckBox ID="chkNewInActive" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
