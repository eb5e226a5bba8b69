<%@ Page Inherits="WebSuite.ClassList" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Class List</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="hdnFromProject" runat="server" />
    <asp:LinkButton ID="lnkHelpClassList" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkCloseClassList" runat="server" Text="Close" />
    <asp:DataGrid ID="gridClassList" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True" AllowPaging="True" PageSize="15">
      <Columns>
        <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label ID="lblClassID" runat="server" Text='<%# Eval("ClassID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="lblClassID" runat="server" Text='<%# Eval("ClassID") %>' /></EditItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Class" SortExpression="ClassName"><ItemTemplate><asp:Label ID="lblClassName" runat="server" Text='<%# Eval("ClassName") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditClassName" runat="server" Text='<%# Eval("ClassName") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewClassName" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Inactive" SortExpression="InActive"><ItemTemplate><asp:CheckBox ID="chkInActive" runat="server" Enabled="False" Checked='<%# Convert.ToBoolean(Eval("InActive")) %>' /></ItemTemplate><EditItemTemplate><asp:CheckBox ID="chkEditInActive" runat="server" Checked='<%# Convert.ToBoolean(Eval("InActive")) %>' /></EditItemTemplate><FooterTemplate><asp:CheckBox ID="chkNewInActive" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgClassDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
