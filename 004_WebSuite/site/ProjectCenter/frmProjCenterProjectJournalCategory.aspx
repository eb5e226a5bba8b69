<%@ Page Inherits="WebSuite.ProjectCenter_frmProjCenterProjectJournalCategory" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    </asp:Panel>
    <asp:DataGrid ID="gridJournalCategory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
      <Columns>
        <asp:TemplateColumn HeaderText="#" SortExpression="JType">
          <ItemTemplate><asp:Label ID="JType" runat="server" Text='<%# Eval("JType") %>' /></ItemTemplate>
          <EditItemTemplate><asp:Label ID="JType" runat="server" Text='<%# Eval("JType") %>' /></EditItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn Visible="False">
          <ItemTemplate><asp:Label ID="lblJTypeID" runat="server" Text='<%# Eval("JTypeID") %>' /></ItemTemplate>
          <EditItemTemplate><asp:Label ID="lblJTypeID" runat="server" Text='<%# Eval("JTypeID") %>' /></EditItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Description" SortExpression="Description">
          <ItemTemplate><asp:Label ID="lblJournalDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate>
          <EditItemTemplate><asp:TextBox ID="txtEditDescription" runat="server" MaxLength="50" Text='<%# Eval("Description") %>' /></EditItemTemplate>
          <FooterTemplate><asp:TextBox ID="txtNewDescription" runat="server" MaxLength="50" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Inactive" SortExpression="isInActive">
          <ItemTemplate><asp:CheckBox ID="chkInActive" runat="server" Enabled="False" /><asp:Label ID="lblisInActive" runat="server" Visible="False" Text='<%# Eval("isInActive") %>' /></ItemTemplate>
          <EditItemTemplate><asp:CheckBox ID="chkInActive" runat="server" /><asp:Label ID="lblisInActive" runat="server" Visible="False" Text='<%# Eval("isInActive") %>' /></EditItemTemplate>
          <FooterTemplate><asp:CheckBox ID="chkNewInActive" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn Visible="False">
          <ItemTemplate><asp:Label ID="IsSystemType" runat="server" Text='<%# Eval("IsSystemType") %>' /></ItemTemplate>
          <EditItemTemplate><asp:Label ID="IsSystemType" runat="server" Text='<%# Eval("IsSystemType") %>' /></EditItemTemplate>
        </asp:TemplateColumn>
        <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
        <asp:TemplateColumn>
          <ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate>
          <FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
