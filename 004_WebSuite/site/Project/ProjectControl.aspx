<%@ Page AutoEventWireup="false" Inherits="WebSuite.BQWebSuite_ProjectControl.ProjectControl" %>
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
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkSkipECFor" runat="server" Text="Skip Employee Control For" />
      <asp:LinkButton ID="lnkOptions" runat="server" Text="Options" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkcancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
      <asp:LinkButton ID="lnkFromBudget" runat="server" Text="Budget" /><br />
      <asp:Label ID="lblRows" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
      <asp:Label ID="lblProjectGroup" runat="server" />
    </asp:Panel>
    <asp:Panel ID="PanelMain" runat="server">
      <asp:HiddenField ID="hddnECMesage" runat="server" Value="0" />
      <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblProject" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProject" runat="server" AutoPostBack="True" /><asp:Image ID="imgList" runat="server" /><br />
      <asp:Label ID="lblProjectName" runat="server" Text="Project Name:" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
      Assign flag: <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pAssign" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Show:" /><br />
      <asp:RadioButton ID="rbEmployee" runat="server" GroupName="ShowWhat" Checked="True" AutoPostBack="True" Text="Employee" /><br />
      <asp:RadioButton ID="rbActivity" runat="server" GroupName="ShowWhat" AutoPostBack="True" Text="Activity" /><br />
      <asp:RadioButton ID="rbExpense" runat="server" GroupName="ShowWhat" AutoPostBack="True" Text="Expense" /><br />
      <asp:CheckBox ID="chkOnlyAssigned" runat="server" AutoPostBack="True" Text="Assigned only" /><br />
      <asp:CheckBox ID="chkUnAssigned" runat="server" AutoPostBack="True" Text="Unassigned only" /><br />
      <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" Text="Active only" /><br />
      <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" Text="Show Vendors" /><br />
      <asp:LinkButton ID="EmployeeReAssign" runat="server" Text="Re-Assign Employee" />
    </asp:Panel>
    <div id="divECPCfilters" runat="server">
      <asp:CheckBox ID="chkFromTo" runat="server" AutoPostBack="True" Text="From / To filter" /><br />
      <asp:Label ID="lblfrom" runat="server" Text="From:" /> <asp:TextBox ID="txtFrom" runat="server" AutoPostBack="True" /><asp:Image ID="lstFrom" runat="server" /><br />
      <asp:Label ID="lblto" runat="server" Text="To:" /> <asp:TextBox ID="txtTo" runat="server" AutoPostBack="True" /><asp:Image ID="lstTo" runat="server" /><br />
      <asp:CheckBox ID="chkGroup" runat="server" AutoPostBack="True" Text="Group filter" /><br />
      <asp:Label ID="lblgroup" runat="server" Text="Group:" /> <asp:TextBox ID="txtGroup" runat="server" AutoPostBack="True" /><asp:Image ID="lstGroup" runat="server" /><br />
    </div>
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
