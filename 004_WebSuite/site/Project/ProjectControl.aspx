<%@ Page AutoEventWireup="false" Inherits="WebSuite.BQWebSuite_ProjectControl.ProjectControl" %>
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
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSkipECFor" runat="server" Text="SkipECFor" />
    <asp:LinkButton ID="lnkOptions" runat="server" Text="Options" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkcancel" runat="server" Text="cancel" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkFromBudget" runat="server" Text="FromBudget" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblProjectGroup" runat="server" />
    <asp:Panel ID="PanelMain" runat="server" />
    <asp:HiddenField ID="hddnECMesage" runat="server" Value="0" />
    <asp:TextBox ID="txtProject" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgList" runat="server" />
    <asp:TextBox ID="txtProjectName" runat="server" />
    <asp:Label ID="lblProject" runat="server" />
    <asp:Label ID="lblProjectName" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" />
    <asp:Panel ID="pAssign" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:RadioButton ID="rbEmployee" runat="server" GroupName="ShowWhat" Checked="True" AutoPostBack="True" />
    <asp:RadioButton ID="rbActivity" runat="server" GroupName="ShowWhat" AutoPostBack="True" />
    <asp:RadioButton ID="rbExpense" runat="server" GroupName="ShowWhat" AutoPostBack="True" />
    <asp:CheckBox ID="chkOnlyAssigned" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkUnAssigned" runat="server" AutoPostBack="True" />
    <asp:LinkButton ID="EmployeeReAssign" runat="server" Text="EmployeeReAssign" />
    <div id="divECPCfilters" runat="server"></div>
    <asp:CheckBox ID="chkFromTo" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblfrom" runat="server" />
    <asp:TextBox ID="txtFrom" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstFrom" runat="server" />
    <asp:Label ID="lblto" runat="server" />
    <asp:TextBox ID="txtTo" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstTo" runat="server" />
    <asp:CheckBox ID="chkGroup" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblgroup" runat="server" />
    <asp:TextBox ID="txtGroup" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstGroup" runat="server" />
    <asp:HiddenField ID="hdnProject" runat="server" />
    <asp:DataGrid ID="GridProjectControl" runat="server" AutoGenerateColumns="False" AllowPaging="True">
      <Columns>
        <asp:BoundColumn DataField="ItemID" />
        <asp:BoundColumn DataField="Item1" />
        <asp:TemplateColumn HeaderText="Assign">
          <HeaderTemplate>
            <asp:CheckBox ID="chkSelectAllProjCtrl" runat="server" Text="Assign" />
          </HeaderTemplate>
          <ItemTemplate>
            <asp:CheckBox ID="chkProjCtrl" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable">
          <ItemTemplate>
            <asp:CheckBox ID="chkBillable" runat="server" Enabled="False" Checked='<%# Convert.ToString(Eval("Billable")) == "-1" || Convert.ToString(Eval("Billable")) == "True" %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Control Billable">
          <ItemTemplate>
            <asp:CheckBox ID="chkCtrlBillable" runat="server" Checked='<%# Convert.ToString(Eval("ControlBillable")) == "-1" || Convert.ToString(Eval("ControlBillable")) == "True" %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Active">
          <ItemTemplate>
            <asp:CheckBox ID="chkActive" runat="server" Enabled="False" Checked='<%# Convert.ToString(Eval("IsActive")) == "-1" || Convert.ToString(Eval("IsActive")) == "True" %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:Image ID="imgVendor" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Classification">
          <ItemTemplate>
            <asp:TextBox ID="txtPCClassification" runat="server" Text='<%# Eval("EClassification") %>' />
            <asp:DropDownList ID="ddPCClassification" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="EcPcID" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
