<%@ Page Inherits="WebSuite.CustomLabel_CustomList" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Custom List</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel2" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="plnMain" runat="server" />
    <asp:Label ID="lblListName" runat="server" />
    <asp:DropDownList ID="ddItemList" runat="server" AutoPostBack="True" />
    <asp:TextBox ID="txtItemName" runat="server" Visible="False" /><br />
    <asp:DataGrid ID="gridList" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label ID="lblListDetailID" runat="server" Text='<%# Eval("ListDetailID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="lblListDetailID" runat="server" Text='<%# Eval("ListDetailID") %>' /></EditItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:Label ID="lblDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditDescription" runat="server" Text='<%# Eval("Description") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewDescription" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
