<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmProjCenterAllocateHrsUnits" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pannelTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    </asp:Panel>
    <asp:Panel ID="panelmain" runat="server">
      <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblProjectID" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProject" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
      <asp:Label ID="lblEmployeeID" runat="server" Text="Employee ID:" /> <asp:TextBox ID="txtEmployee" runat="server" /><asp:Image ID="imglstEmp" runat="server" /><br />
      <asp:CheckBox ID="chk_Vendor" runat="server" AutoPostBack="True" Text="Show Vendors" /><br />
    </asp:Panel>
    <asp:Panel ID="panelmain2" runat="server">
      <asp:Label ID="lblActivity" runat="server" Text="Activity ID:" /> <asp:TextBox ID="txtActivity" runat="server" /><asp:Image ID="imgLstAct" runat="server" /><br />
      <asp:Label ID="lblExpense" runat="server" Text="Expense ID:" /> <asp:TextBox ID="txtExpense" runat="server" /><asp:Image ID="imgLstExp" runat="server" /><br />
      <asp:Label ID="lblControlHrs" runat="server" Text="Control Hours:" /> <asp:TextBox ID="txtControlHours" runat="server" /><br />
      <asp:Label ID="lblControlUnits" runat="server" Text="Control Units:" /> <asp:TextBox ID="txtControlUnits" runat="server" /><br />
      <asp:Label ID="lblStartDate" runat="server" Text="Start Date:" /> <asp:TextBox ID="TxtStartDate" runat="server" /><br />
      <asp:Label ID="lblEndDate" runat="server" Text="End Date:" /> <asp:TextBox ID="TxtEndDate" runat="server" /><br />
      <asp:Label ID="l" runat="server" />
    </asp:Panel>
    <asp:DataGrid ID="gridEmpControlData" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="LineID" Visible="False" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="Units" SortExpression="Units" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkIsExpense" runat="server" Enabled="False" Checked='<%# !(Eval("IsExpense") is System.DBNull) && Convert.ToBoolean(Eval("IsExpense")) %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="IsEmployeeGroup" Visible="False" />
        <asp:BoundColumn DataField="IsItemGroup" Visible="False" />
        <asp:BoundColumn DataField="StartDate" HeaderText="Start Date" SortExpression="StartDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EndDate" HeaderText="End Date" SortExpression="EndDate" DataFormatString="{0:d}" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="lineid" runat="server" />
    <asp:HiddenField ID="hdnMore" runat="server" />
    <asp:HiddenField ID="hdnAllocateGrid" runat="server" />
    <asp:HiddenField ID="postback" runat="server" />
    <asp:HiddenField ID="hdnEmployee" runat="server" />
    <asp:HiddenField ID="hdnActivity" runat="server" />
    <asp:HiddenField ID="hdnExpense" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
    <input type="hidden" id="hdn_doPostBackProject" value="0" />
</form>
</body>
</html>
