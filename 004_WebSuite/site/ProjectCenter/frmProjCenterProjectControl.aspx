<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmProjCenterProjectControl" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pannelTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSkipECFor" runat="server" Text="SkipECFor" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkcancel" runat="server" Text="cancel" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkFromBudget" runat="server" Text="FromBudget" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblProjectGroup" runat="server" />
    <asp:Panel ID="PanelMain" runat="server" />
    <asp:Panel ID="pAssign" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:RadioButton ID="rbEmployee" runat="server" GroupName="rbAssignTo" Checked="True" AutoPostBack="True" />
    <asp:RadioButton ID="rbActivity" runat="server" GroupName="rbAssignTo" AutoPostBack="True" />
    <asp:RadioButton ID="rbExpense" runat="server" GroupName="rbAssignTo" AutoPostBack="True" />
    <asp:CheckBox ID="chkOnlyAssigned" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkUnAssigned" runat="server" AutoPostBack="True" />
    <asp:LinkButton ID="EmployeeReAssign" runat="server" Text="EmployeeReAssign" />
    <asp:Panel ID="PanelMain1" runat="server" />
    <asp:HiddenField ID="hddnECMesage" runat="server" />
    <input type="hidden" id="Hidden1" value="0" />
    <asp:TextBox ID="txtProject" runat="server" />
    <asp:TextBox ID="txtProjectName" runat="server" />
    <asp:Label ID="lblProject" runat="server" />
    <asp:Label ID="lblProjectName" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" />
    <asp:DataGrid ID="GridProjectControl" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="15">
      <Columns>
        <asp:BoundColumn DataField="ItemID" />
        <asp:BoundColumn DataField="Item1" />
        <asp:TemplateColumn HeaderText="Assign"><ItemTemplate>
          <asp:CheckBox ID="chkProjCtrl" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate>
          <asp:CheckBox ID="chkBillable" runat="server" Enabled="False" Checked='<%# !(Eval("Billable") is System.DBNull) && Convert.ToDouble(Eval("Billable")) != 0 %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Control Billable"><ItemTemplate>
          <asp:CheckBox ID="chkCtrlBillable" runat="server" Checked='<%# !(Eval("ControlBillable") is System.DBNull) && Convert.ToDouble(Eval("ControlBillable")) != 0 %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Active"><ItemTemplate>
          <asp:CheckBox runat="server" Enabled="False" Checked='<%# !(Eval("IsActive") is System.DBNull) && Convert.ToDouble(Eval("IsActive")) != 0 %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendor" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Classification"><ItemTemplate>
          <asp:TextBox ID="txtPCClassification" runat="server" Text='<%# Eval("EClassification") %>' /><asp:DropDownList ID="ddPCClassification" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EcPcID" Visible="False" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
