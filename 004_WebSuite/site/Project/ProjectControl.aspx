<%@ Page AutoEventWireup="false" Inherits="WebSuite.BQWebSuite_ProjectControl.ProjectControl" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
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
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:Label ID="lblProjectGroup" runat="server" />
    <asp:Panel ID="PanelMain" runat="server" />
    <asp:HiddenField ID="hddnECMesage" runat="server" />
    <asp:TextBox ID="txtProject" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:TextBox ID="txtProjectName" runat="server" />
    <asp:Label ID="lblProject" runat="server" />
    <asp:Label ID="lblProjectName" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" />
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
    <div id="divECPCfilters" runat="server"></div>
    <asp:CheckBox ID="chkFromTo" runat="server" />
    <asp:Label ID="lblfrom" runat="server" />
    <asp:TextBox ID="txtFrom" runat="server" />
    <asp:Image ID="lstFrom" runat="server" />
    <asp:Label ID="lblto" runat="server" />
    <asp:TextBox ID="txtTo" runat="server" />
    <asp:Image ID="lstTo" runat="server" />
    <asp:CheckBox ID="chkGroup" runat="server" />
    <asp:Label ID="lblgroup" runat="server" />
    <asp:TextBox ID="txtGroup" runat="server" />
    <asp:Image ID="lstGroup" runat="server" />
    <asp:HiddenField ID="hdnProject" runat="server" />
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
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
