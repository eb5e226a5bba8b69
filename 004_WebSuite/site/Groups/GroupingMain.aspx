<%@ Page Inherits="WebSuite.GroupingMain" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Groups</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    Find
    <asp:TextBox ID="txtFind" runat="server" />
    <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <br />
    <asp:CheckBox ID="chkIncludeAll" runat="server" AutoPostBack="True" Text="Include all" /><br />
    <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" Text="Show active only" /><br />
    <asp:Panel ID="PnlProjCtlFilters" runat="server" />
    <asp:Label ID="lblTitle" runat="server" /><br />
    <asp:Label ID="lblName" runat="server" Text="Group ID" />
    <asp:TextBox ID="txtGrpID" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstGpID" runat="server" /><br />
    Group name
    <asp:TextBox ID="txtGrpName" runat="server" /><br />
    <asp:CheckBox ID="chkInActive" runat="server" Text="Inactive" /><br />
    <asp:Label ID="lblHeading1" runat="server" Text="Available" />
    <asp:GridView ID="gridAvailableItems" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateField><HeaderTemplate><asp:CheckBox ID="chkAllAssigned" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelIttem" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:CommandField ShowSelectButton="True" />
        <asp:BoundField DataField="Col1" HeaderText="Col1" SortExpression="Col1" />
        <asp:BoundField DataField="Col2" HeaderText="Col2" SortExpression="Col2" />
        <asp:BoundField DataField="Col3" HeaderText="Col3" SortExpression="Col3" />
        <asp:BoundField DataField="Col4" HeaderText="Col4" SortExpression="Col4" />
        <asp:BoundField DataField="Col5" HeaderText="Col5" SortExpression="Col5" />
      </Columns>
    </asp:GridView>
    <input type="hidden" id="Hidden2" value="0" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:Button ID="cmdAdd" runat="server" Text="Add" />
    <asp:Button ID="cmdRemove" runat="server" Text="Remove" />
    <asp:Button ID="cmdAddAll" runat="server" Text="Add All" />
    <asp:Button ID="cmdRemoveAll" runat="server" Text="Remove All" />
    <br />
    <asp:Label ID="lblHeading2" runat="server" Text="Assigned" />
    <asp:GridView ID="gridAssignedItems" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateField><HeaderTemplate><asp:CheckBox ID="chkAllAssigned" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelAssignedItem" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:CommandField ShowSelectButton="True" />
        <asp:BoundField DataField="Col1" HeaderText="Col1" SortExpression="Col1" />
        <asp:BoundField DataField="Col2" HeaderText="Col2" SortExpression="Col2" />
        <asp:BoundField DataField="Col3" HeaderText="Col3" SortExpression="Col3" />
        <asp:BoundField DataField="Col4" HeaderText="Col4" SortExpression="Col4" />
        <asp:BoundField DataField="Col5" HeaderText="Col5" SortExpression="Col5" />
      </Columns>
    </asp:GridView>
  </form>
</body>
</html>
