<%@ Page Inherits="WebSuite.EmployeeBatchChange" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Employee Batch Change</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlEmployeeBatchChange" runat="server" />
    <asp:Label ID="lblApplyChangesTo" runat="server" />
    <asp:RadioButton ID="optEmps" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
    <asp:TextBox ID="txtSelectEmp" runat="server" />
    <asp:ImageButton ID="Image1" runat="server" AlternateText="..." />
    <asp:Panel ID="PanEmp" runat="server" />
    <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" />
        <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" />
      </Columns>
    </asp:DataGrid>
    <asp:RadioButton ID="optEmpGrp" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
    <asp:TextBox ID="txtEmpGroups" runat="server" />
    <asp:Image ID="imgListGroups" runat="server" />
    <asp:Label ID="lblMainDetails" runat="server" />
    <asp:CheckBox ID="chkEmpDeptt" runat="server" />
    <asp:TextBox ID="txtEmpDept" runat="server" />
    <asp:CheckBox ID="chkEmpTitle" runat="server" />
    <asp:TextBox ID="txtEmpTitle" runat="server" />
    <asp:CheckBox ID="chkEmpMgr" runat="server" />
    <asp:TextBox ID="txtMangr" runat="server" />
    <asp:Image ID="imgListMangr" runat="server" />
    <asp:CheckBox ID="chkEmpSubmitTo" runat="server" />
    <asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem>Anyone</asp:ListItem><asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem><asp:ListItem>Employee Manager</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkEmpRole" runat="server" />
    <asp:DropDownList ID="ddEmpRole" runat="server"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Principal/Management</asp:ListItem><asp:ListItem>Billing</asp:ListItem><asp:ListItem>Time and Expense</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkEmpStatus" runat="server" />
    <asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkSecurity" runat="server" />
    <asp:DropDownList ID="ddEmpSecurity" runat="server" AppendDataBoundItems="True"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
    <div id="Div1" runat="server"></div>
    <asp:Label ID="lblAddressDetails" runat="server" />
    <asp:CheckBox ID="chkEmpCity" runat="server" />
    <asp:TextBox ID="txtEmpCity" runat="server" />
    <asp:CheckBox ID="chkEmpState" runat="server" />
    <asp:TextBox ID="txtEmpState" runat="server" />
    <asp:CheckBox ID="chkEmpCountry" runat="server" />
    <asp:TextBox ID="txtEmpCountry" runat="server" />
    <asp:CheckBox ID="chkEmpZIP" runat="server" />
    <asp:TextBox ID="txtEmpZip" runat="server" />
    <asp:Label ID="lblContact" runat="server" />
    <asp:CheckBox ID="chkEmpConName" runat="server" />
    <asp:TextBox ID="txtContactName" runat="server" />
    <asp:CheckBox ID="chkEmpConRelation" runat="server" />
    <asp:TextBox ID="txtContactRelationship" runat="server" />
    <asp:Label ID="lblChaneOtherSettings" runat="server" />
    <asp:Label ID="lblHrs" runat="server" />
    <asp:CheckBox ID="chkEmpVaccHrs" runat="server" />
    <asp:TextBox ID="txtVacHrs" runat="server" />
    <asp:CheckBox ID="chkEmpHolHrs" runat="server" />
    <asp:TextBox ID="txtHolHrs" runat="server" />
    <asp:CheckBox ID="chkEmpSickHrs" runat="server" />
    <asp:TextBox ID="txtSickHrs" runat="server" />
    <asp:Label ID="lblStandardHours" runat="server" />
    <asp:CheckBox ID="chkStanHrsDaily" runat="server" />
    <asp:TextBox ID="txtStanHrsDaily" runat="server" />
    <asp:CheckBox ID="chkEmpStanHrsWeekly" runat="server" />
    <asp:TextBox ID="txtStanHrsWeekly" runat="server" />
    <asp:Label ID="lblCompTimeDetails" runat="server" />
    <asp:CheckBox ID="cmbEmpFrquency" runat="server" />
    <asp:DropDownList ID="ddCTFreq" runat="server"><asp:ListItem>Daily</asp:ListItem><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem><asp:ListItem>Yearly</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkHrsCT" runat="server" />
    <asp:TextBox ID="txtCompTimeHrs" runat="server" />
    <asp:CheckBox ID="chkAutoOT" runat="server" />
    <asp:Label ID="lblChangeRates" runat="server" />
    <asp:CheckBox ID="chkEmpCostRate" runat="server" />
    <asp:TextBox ID="txtCostRate" runat="server" />
    <asp:CheckBox ID="chkEmpBillRate" runat="server" />
    <asp:TextBox ID="txtBillRate" runat="server" />
    <asp:CheckBox ID="chkEmpOHF" runat="server" />
    <asp:TextBox ID="txtEmpOHF" runat="server" />
    <asp:CheckBox ID="chkMemo" runat="server" />
    <asp:TextBox ID="txtEmpMemo" runat="server" />
    <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem>Append Top</asp:ListItem><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
  </form>
</body>
</html>
