<%@ Page AutoEventWireup="false" Inherits="WebSuite.Billing_InvoiceTemplate" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkAddInvoice" runat="server" Text="Add Invoice Template" />
    <asp:LinkButton ID="lnkDeleteCustomInvoices" runat="server" Text="Delete Custom Invoice" />
    <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <div id="pnlHide" runat="server"></div>
    <div id="DivleftTree" runat="server"></div>
    <asp:Panel ID="pnlTreeView" runat="server" />
    <asp:TreeView ID="tv" runat="server" />
    <div id="divInfo" runat="server"></div>
    <asp:LinkButton ID="lnkAssignToStandard" runat="server" Text="Assign to Standard Invoice" />
    <asp:LinkButton ID="lnkAssignToJoint" runat="server" Text="Assign to Joint Invoice" />
    <asp:LinkButton ID="lnkAssignToManual" runat="server" Text="Assign to Manual Invoice" />
    Selected Template <asp:TextBox ID="txtFind" runat="server" />
    <asp:HiddenField ID="VScrollPos" runat="server" />
    <asp:HiddenField ID="hdnSelectedInvoiceImage" runat="server" />
  </form>
</body>
</html>
