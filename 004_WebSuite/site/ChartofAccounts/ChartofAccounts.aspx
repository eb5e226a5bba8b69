<%@ Page AutoEventWireup="false" Inherits="WebSuite.ChartOfAccounts_ChartOfAccounts" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Chart of Accounts</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlToolBar" runat="server" />
    <asp:LinkButton ID="LnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="LnkNew" runat="server" Text="New" />
    <asp:Panel ID="pnlAccountEdit" runat="server">
    <asp:Label ID="Label10" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="Account type" />
    <asp:DropDownList ID="DDAcctype" runat="server" AutoPostBack="True" DataTextField="AccountTypeName" DataValueField="AccountTypeID" /><br />
    <asp:Label ID="Label2" runat="server" Text="Account name" />
    <asp:TextBox ID="txtaccname" runat="server" /><br />
    <asp:Label ID="lblNewGroupID" runat="server" Text="Account number" />
    <asp:TextBox ID="txtaccno" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Sub-account of" />
    <asp:DropDownList ID="DDSubAcctOf" runat="server" DataTextField="Name" DataValueField="AccountID" /><br />
    <asp:Label ID="Label6" runat="server" />
    <asp:CheckBox ID="chkinactive" runat="server" Text="Inactive" /><br />
    <asp:Label ID="Label7" runat="server" Text="Description" />
    <asp:TextBox ID="txtaccDescrpsn" runat="server" TextMode="MultiLine" /><br />
    <asp:Panel ID="pnlOpeningBalance" runat="server">
    <asp:Label ID="Label4" runat="server" Text="Opening balance" />
    <asp:TextBox ID="txtaccBlnc" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Opening balance date" />
    <asp:TextBox ID="txtBalanceDate" runat="server" /><br />
    </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlAccountTree" runat="server" />
    <asp:Label ID="Label8" runat="server" Text="Accounts" />
    <asp:TreeView ID="TreeView1" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
