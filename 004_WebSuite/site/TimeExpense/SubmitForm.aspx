<%@ Page Inherits="WebSuite.SubmitForm" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:RadioButton ID="rbClientmanager" runat="server" GroupName="grpSubmit" />
    <asp:RadioButton ID="rbProjManager" runat="server" GroupName="grpSubmit" />
    <asp:RadioButton ID="rbEmpManager" runat="server" GroupName="grpSubmit" />
    <asp:RadioButton ID="rbSubmitTo" runat="server" GroupName="grpSubmit" />
    <asp:DropDownList ID="cmbEmp" runat="server" />
    <asp:DropDownList ID="cmbCustomValidationDropDown" runat="server" />
    <asp:RadioButton ID="rbApprove" runat="server" GroupName="grpSubmit" />
    <asp:RadioButton ID="rbReject" runat="server" GroupName="grpSubmit" />
    <asp:RadioButton ID="rbUnSubmit" runat="server" GroupName="grpSubmit" />
    <asp:DropDownList ID="cmbSubmitType" runat="server" />
    <asp:CheckBox ID="chkDisclaimer" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkOK" runat="server" Text="lnkOK" />
    <input type="hidden" id="HiddenShowReminder" name="HiddenShowReminder" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="lnkCancel" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblSubmitTo" runat="server" />
    <div id="divSubmitTo" runat="server"></div>
    <asp:CheckBox ID="chk_ShowVendors" runat="server" AutoPostBack="True" />
    <div id="divCustom" runat="server"></div>
    <asp:Label ID="lblCustom" runat="server" />
    <asp:Label ID="lblWorkFlowType" runat="server" />
    <asp:Panel ID="pnlDisclaimer" runat="server" />
    <asp:TextBox ID="txtDisclaimer" runat="server" />
    <asp:Panel ID="pnlMemo" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <img id="memoTimeStamp" runat="server" src="" alt="" />
  </form>
</body>
</html>
