<%@ Page Inherits="WebSuite.VendorBatchChange" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlEmployeeBatchChange" runat="server" />
    <asp:Label ID="lblApplyChangesTo" runat="server" Text="Apply changes to:" /><br />
    <asp:RadioButton ID="optEmps" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Vendor(s):" /><br />
    Selected: <asp:TextBox ID="txtSelectEmp" runat="server" /> <asp:ImageButton ID="Image1" runat="server" AlternateText="List" /><br />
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
    <asp:RadioButton ID="optEmpGrp" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Group:" /><br />
    Group: <asp:TextBox ID="txtVendorGroups" runat="server" /> <asp:Image ID="imgListGroups" runat="server" /><br />
    <asp:Label ID="lblMainDetails" runat="server" Text="Main Details" /><br />
    <asp:CheckBox ID="chkSecurity" runat="server" Text="Change security" /><br />
    Security: <asp:DropDownList ID="ddEmpSecurity" runat="server" AppendDataBoundItems="True"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkEmpTitle" runat="server" Text="Change title" /><br />
    Title: <asp:TextBox ID="txtEmpTitle" runat="server" /><br />
    <asp:CheckBox ID="chkEmpMgr" runat="server" Text="Change manager" /><br />
    Manager: <asp:TextBox ID="txtMangr" runat="server" /> <asp:Image ID="imgListMangr" runat="server" /><br />
    <asp:CheckBox ID="chkEmpSubmitTo" runat="server" Text="Change submit to" /><br />
    Submit To: <asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem>Anyone</asp:ListItem><asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem><asp:ListItem>Employee Manager</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkEmpRole" runat="server" Text="Change role" /><br />
    Role: <asp:DropDownList ID="ddEmpRole" runat="server"><asp:ListItem>Default</asp:ListItem><asp:ListItem>Principal/Management</asp:ListItem><asp:ListItem>Billing</asp:ListItem><asp:ListItem>Time and Expense</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkEmpStatus" runat="server" Text="Change status" /><br />
    Status: <asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
    <div id="Div1" runat="server"></div>
    <asp:Label ID="lblAddressDetails" runat="server" Text="Address Details" /><br />
    <asp:CheckBox ID="chkEmpCity" runat="server" Text="Change city" /><br />
    City: <asp:TextBox ID="txtEmpCity" runat="server" /><br />
    <asp:CheckBox ID="chkEmpState" runat="server" Text="Change state" /><br />
    State: <asp:TextBox ID="txtEmpState" runat="server" /><br />
    <asp:CheckBox ID="chkEmpCountry" runat="server" Text="Change country" /><br />
    Country: <asp:TextBox ID="txtEmpCountry" runat="server" /><br />
    <asp:CheckBox ID="chkEmpZIP" runat="server" Text="Change zip" /><br />
    Zip: <asp:TextBox ID="txtEmpZip" runat="server" /><br />
    <asp:Label ID="lblContact" runat="server" Text="Contact" /><br />
    <asp:CheckBox ID="chkEmpConName" runat="server" Text="Change contact name" /><br />
    Contact Name: <asp:TextBox ID="txtContactName" runat="server" /><br />
    <asp:CheckBox ID="chkEmpConRelation" runat="server" Text="Change relationship" /><br />
    Relationship: <asp:TextBox ID="txtContactRelationship" runat="server" /><br />
    <asp:Label ID="lblChaneOtherSettings" runat="server" Text="Other Settings" /><br />
    <asp:Label ID="lblStandardHours" runat="server" Text="Standard Hours" /><br />
    <asp:CheckBox ID="chkStanHrsDaily" runat="server" Text="Change hours per day" /><br />
    Hours per Day: <asp:TextBox ID="txtStanHrsDaily" runat="server" /><br />
    <asp:CheckBox ID="chkEmpStanHrsWeekly" runat="server" Text="Change hours per week" /><br />
    Hours per Week: <asp:TextBox ID="txtStanHrsWeekly" runat="server" /><br />
    <asp:CheckBox ID="chkAutoApproveTime" runat="server" Text="Auto-approve time entries" /><br />
    <asp:CheckBox ID="chkAutoApproveExp" runat="server" Text="Auto-approve expense entries" /><br />
    <asp:CheckBox ID="chkAutoOT" runat="server" Text="Automatic overtime" /><br />
    <asp:Label ID="lblChangeRates" runat="server" Text="Rates" /><br />
    <asp:CheckBox ID="chkEmpCostRate" runat="server" Text="Change cost rate" /><br />
    Cost Rate: <asp:TextBox ID="txtCostRate" runat="server" /><br />
    <asp:CheckBox ID="chkEmpBillRate" runat="server" Text="Change bill rate" /><br />
    Bill Rate: <asp:TextBox ID="txtBillRate" runat="server" /><br />
    <asp:CheckBox ID="chkEmpOHF" runat="server" Text="Change overhead factor" /><br />
    Overhead Factor: <asp:TextBox ID="txtEmpOHF" runat="server" /><br />
    <asp:CheckBox ID="chkMemo" runat="server" Text="Change memo" /><br />
    Memo: <asp:TextBox ID="txtEmpMemo" runat="server" /><br />
    Memo change: <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem>Append Top</asp:ListItem><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
