<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmProjCenterProjectControl" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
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
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:Label ID="lblProjectGroup" runat="server" />
    <asp:Panel ID="PanelMain" runat="server" />
    <asp:Panel ID="pAssign" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:RadioButton ID="rbEmployee" runat="server" />
    <asp:RadioButton ID="rbActivity" runat="server" />
    <asp:RadioButton ID="rbExpense" runat="server" />
    <asp:CheckBox ID="chkOnlyAssigned" runat="server" />
    <asp:CheckBox ID="chkShowActive" runat="server" />
    <asp:CheckBox ID="chkShowVendors" runat="server" />
    <asp:CheckBox ID="chkUnAssigned" runat="server" />
    <asp:LinkButton ID="EmployeeReAssign" runat="server" Text="EmployeeReAssign" />
    <asp:Panel ID="PanelMain1" runat="server" />
    <asp:HiddenField ID="hddnECMesage" runat="server" />
    <asp:TextBox ID="txtProject" runat="server" />
    <asp:TextBox ID="txtProjectName" runat="server" />
    <asp:Label ID="lblProject" runat="server" />
    <asp:Label ID="lblProjectName" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" />
    <asp:DataGrid ID="GridProjectControl" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:CheckBox ID="chkProjCtrl" runat="server" />
            <asp:CheckBox ID="chkBillable" runat="server" />
            <asp:CheckBox ID="chkCtrlBillable" runat="server" />
            <asp:DropDownList ID="ddPCClassification" runat="server" />
            <asp:TextBox ID="txtPCClassification" runat="server" />
            <asp:Image ID="imgVendor" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
