<%@ Page Inherits="WebSuite.frmNotificationSubscribers" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Notifications</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTBar" runat="server">
      <asp:LinkButton ID="lnkOptions" runat="server" Text="Options" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" /><br />
      <asp:CheckBox ID="chkActive" runat="server" Text="Active only" Checked="True" AutoPostBack="True" /><br />
      <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" Text="Show Vendors" />
    </asp:Panel>
    <asp:GridView ID="grdNotification" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" ShowFooter="True">
      <Columns>
        <asp:TemplateField HeaderText="Notify" SortExpression="EmployeeID">
          <ItemTemplate><asp:Label ID="lblNotificationID" runat="server" Text='<%# Eval("NotificationID") %>' Visible="false" /><asp:Label ID="lblEmpID" runat="server" Text='<%# Eval("EmployeeID") %>' /></ItemTemplate>
          <EditItemTemplate><asp:Label ID="lblNotificationID" runat="server" Text='<%# Eval("NotificationID") %>' Visible="false" /><asp:TextBox ID="txtEditEmpID" runat="server" Text='<%# Eval("EmployeeID") %>' /></EditItemTemplate>
          <FooterTemplate><asp:TextBox ID="txtNewEmpID" runat="server" /></FooterTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="When" SortExpression="NotifyUpon">
          <ItemTemplate><asp:Label ID="lblWhen" runat="server" /></ItemTemplate>
          <EditItemTemplate><asp:DropDownList ID="ddlEditWhen" runat="server"><asp:ListItem>Upon Update</asp:ListItem><asp:ListItem>Upon Completion</asp:ListItem></asp:DropDownList></EditItemTemplate>
          <FooterTemplate><asp:DropDownList ID="ddlNewWhen" runat="server"><asp:ListItem>Upon Update</asp:ListItem><asp:ListItem>Upon Completion</asp:ListItem></asp:DropDownList></FooterTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="How" SortExpression="NotificationMethod">
          <ItemTemplate><asp:Label ID="lblHow" runat="server" /></ItemTemplate>
          <EditItemTemplate><asp:DropDownList ID="ddlEditHow" runat="server"><asp:ListItem>Message</asp:ListItem><asp:ListItem>Email</asp:ListItem><asp:ListItem>Both</asp:ListItem></asp:DropDownList></EditItemTemplate>
          <FooterTemplate><asp:DropDownList ID="ddlNewHow" runat="server"><asp:ListItem>Message</asp:ListItem><asp:ListItem>Email</asp:ListItem><asp:ListItem>Both</asp:ListItem></asp:DropDownList></FooterTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
          <ItemTemplate><asp:LinkButton ID="imgEditButton" runat="server" CommandName="Edit" Text="Edit" /> <asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate>
          <EditItemTemplate><asp:LinkButton ID="imgUpdateButton" runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton ID="imgCancelButton" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
          <FooterTemplate><asp:LinkButton ID="imgInsertButton" runat="server" CommandName="InsertNotification" Text="Add" /></FooterTemplate>
        </asp:TemplateField>
      </Columns>
      <EmptyDataTemplate>
        Notify: <asp:TextBox ID="txtNewEmpID" runat="server" /><br />
        When: <asp:DropDownList ID="ddlNewWhen" runat="server"><asp:ListItem>Upon Update</asp:ListItem><asp:ListItem>Upon Completion</asp:ListItem></asp:DropDownList><br />
        How: <asp:DropDownList ID="ddlNewHow" runat="server"><asp:ListItem>Message</asp:ListItem><asp:ListItem>Email</asp:ListItem><asp:ListItem>Both</asp:ListItem></asp:DropDownList>
        <asp:LinkButton ID="imgInsertButton" runat="server" CommandName="InsertNotification" Text="Add" />
      </EmptyDataTemplate>
    </asp:GridView>
    <asp:HiddenField ID="hdnIsGroup" runat="server" />
  </form>
</body>
</html>
