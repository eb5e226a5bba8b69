<%@ Page Inherits="WebSuite.UserManagement" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>User Management</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTop" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="ilnkbtnSave" runat="server" Text="Save" />
      <asp:LinkButton ID="ilnkbtnRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="ilnkbtnReturn" runat="server" Text="Return" />
      <asp:Label ID="lblRows" runat="server" Text="Rows:" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
      <asp:Label ID="lblShow" runat="server" Text="Show:" />
      <asp:DropDownList ID="ddShowList" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>Employee Only</asp:ListItem><asp:ListItem>Vendor Only</asp:ListItem><asp:ListItem>Web Users Only</asp:ListItem></asp:DropDownList>
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Licenses:" />
      <asp:TextBox ID="itxtnoOfLicense" runat="server" ReadOnly="True" />
      <asp:Label ID="Label2" runat="server" Text="Assigned:" />
      <asp:TextBox ID="itxtNoOfAssignedUsers" runat="server" ReadOnly="True" />
      <asp:Label ID="Label3" runat="server" Text="Available:" />
      <asp:TextBox ID="itxtNoOfAvailableLicense" runat="server" ReadOnly="True" />
    </asp:Panel>
    <asp:DataGrid ID="igridWebUsers" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" AllowSorting="True">
      <PagerStyle Mode="NumericPages" Position="Top" />
      <Columns>
        <asp:TemplateColumn>
          <HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate>
          <ItemTemplate> <asp:CheckBox ID="ichkWebUsers" runat="server" /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
        <asp:BoundColumn DataField="LoginID" HeaderText="Login ID" SortExpression="LoginID" />
        <asp:ButtonColumn CommandName="Select" Text="Password" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlMiddle" runat="server" style="display:none">
      <asp:Label ID="lblNewPwd" runat="server" Text="New Password:" />
      <asp:TextBox ID="txtNewPwd" runat="server" TextMode="Password" />
      <asp:Label ID="lblConfirmPwd" runat="server" Text="Confirm New Password:" />
      <asp:TextBox ID="txtConfirmPwd" runat="server" TextMode="Password" />
      <asp:Button ID="btnSavePassword" runat="server" Text="Save" />
      <asp:Button ID="btnCancelPassword" runat="server" Text="Cancel" />
      <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
    </asp:Panel>
  </form>
</body>
</html>
