<%@ Page Inherits="WebSuite.SubmitForm" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
    <asp:LinkButton ID="lnkOK" runat="server" Text="OK" />
    <input type="hidden" id="HiddenShowReminder" name="HiddenShowReminder" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="lblSubmitTo" runat="server" Text="Submit To" /><br />
    <div id="divSubmitTo" runat="server">
    <asp:RadioButton ID="rbClientmanager" runat="server" GroupName="grpSubmit" Text="Client Manager" /><br />
    <asp:RadioButton ID="rbProjManager" runat="server" GroupName="grpSubmit" Text="Project Manager" /><br />
    <asp:RadioButton ID="rbEmpManager" runat="server" GroupName="grpSubmit" Text="Employee Manager" /><br />
    <asp:RadioButton ID="rbSubmitTo" runat="server" GroupName="grpSubmit" Text="Submit To" /><br />
    Employee <asp:DropDownList ID="cmbEmp" runat="server" /><br />
    <asp:CheckBox ID="chk_ShowVendors" runat="server" AutoPostBack="True" Text="Show Vendors" /><br />
    </div>
    <div id="divCustom" runat="server">
    <asp:Label ID="lblCustom" runat="server" Text="State" /> <asp:DropDownList ID="cmbCustomValidationDropDown" runat="server" /><br />
    </div>
    <asp:RadioButton ID="rbApprove" runat="server" GroupName="grpSubmit" Text="Approve" /><br />
    <asp:RadioButton ID="rbReject" runat="server" GroupName="grpSubmit" Text="Reject" /><br />
    <asp:RadioButton ID="rbUnSubmit" runat="server" GroupName="grpSubmit" Text="Unsubmit" /><br />
    <asp:Label ID="lblWorkFlowType" runat="server" Text="Workflow Type" /> <asp:DropDownList ID="cmbSubmitType" runat="server" /><br />
    <asp:Panel ID="pnlDisclaimer" runat="server">
    Disclaimer <asp:TextBox ID="txtDisclaimer" runat="server" /><br />
    <asp:CheckBox ID="chkDisclaimer" runat="server" Text="I Agree" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlMemo" runat="server">
    <asp:Label ID="lblMemo" runat="server" Text="Memo" /> <asp:TextBox ID="txtMemo" runat="server" /><img id="memoTimeStamp" runat="server" src="" alt="" /><br />
    </asp:Panel>
    </asp:Panel>
  </form>
</body>
</html>
