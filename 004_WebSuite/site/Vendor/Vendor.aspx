<%@ Page Inherits="WebSuite.Vendor_Vendor" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
</head>
<body>
  <form id="Form2" runat="server">
    <asp:HiddenField ID="hdnVendorFocus" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="lnkChange" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="lnkGroup" />
    <asp:Label ID="Label3" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:CheckBox ID="chk_Status" runat="server" />
    <asp:DataGrid ID="gridEmp" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
