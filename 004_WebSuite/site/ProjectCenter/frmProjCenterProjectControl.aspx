<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmProjCenterProjectControl" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pannelTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSkipECFor" runat="server" Text="Skip Employee Control For" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkcancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkFromBudget" runat="server" Text="Budget" />
      <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" /><br />
      <asp:Label ID="lblRows" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
      <asp:Label ID="lblProjectGroup" runat="server" />
    </asp:Panel>
    <asp:Panel ID="PanelMain" runat="server">
      <asp:Panel ID="PanelMain1" runat="server">
        <asp:HiddenField ID="hddnECMesage" runat="server" />
        <input type="hidden" id="Hidden1" value="0" />
        <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" /><br />
        <asp:Label ID="lblProject" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProject" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
        <asp:Label ID="lblProjectName" runat="server" Text="Project Name:" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
        Assign flag: <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" /><br />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pAssign" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Show:" /><br />
      <asp:RadioButton ID="rbEmployee" runat="server" GroupName="rbAssignTo" Checked="True" AutoPostBack="True" Text="Employee" /><br />
      <asp:RadioButton ID="rbActivity" runat="server" GroupName="rbAssignTo" AutoPostBack="True" Text="Activity" /><br />
      <asp:RadioButton ID="rbExpense" runat="server" GroupName="rbAssignTo" AutoPostBack="True" Text="Expense" /><br />
      <asp:CheckBox ID="chkOnlyAssigned" runat="server" AutoPostBack="True" Text="Assigned only" /><br />
      <asp:CheckBox ID="chkUnAssigned" runat="server" AutoPostBack="True" Text="Unassigned only" /><br />
      <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" Text="Active only" /><br />
      <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" Text="Show Vendors" /><br />
      <asp:LinkButton ID="EmployeeReAssign" runat="server" Text="Re-Assign Employee" />
    </asp:Panel>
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
