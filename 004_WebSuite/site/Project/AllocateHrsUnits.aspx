<%@ Page AutoEventWireup="false" Inherits="WebSuite.AllocateHrsUnits.Project_AllocateHrsUnits" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <style type="text/css">.hiddenColumn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pannelTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="ImgNotifications" runat="server" Text="Notifications" />
      <asp:LinkButton ID="lnkCopyFromBudget" runat="server" Text="Copy From Budget" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkPrintAllocation1" runat="server" Text="Print Allocation Units Summary" />
      <asp:LinkButton ID="lnkPrintAllocation2" runat="server" Text="Print Allocation Calendar" />
      <asp:LinkButton ID="lnkPrintAllocation3" runat="server" Text="Print Allocation Calendar Summarized" />
      <asp:LinkButton ID="lnkAllocationView" runat="server" Text="Allocation View" />
      <asp:LinkButton ID="lnkCalView" runat="server" Text="Calendar View" />
      <asp:Label ID="lblProjectGroup" runat="server" />
    </asp:Panel>
    <div id="toolbar2" runat="server" Visible="False">
      <asp:LinkButton ID="lnkPrevious7Weeks" runat="server" Text="Previous 7 Weeks" />
      <asp:LinkButton ID="lnkNext7Weeks" runat="server" Text="Next 7 Weeks" />
    </div>
    <div id="DivAllocationView" runat="server">
      <asp:Panel ID="panelmain" runat="server">
        <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" /><br />
        <asp:Label ID="lblProjectID" runat="server" /> <asp:TextBox ID="txtProject" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
        <asp:CheckBox ID="chk_Vendor" runat="server" AutoPostBack="True" Text="Show Vendors" /><br />
        <asp:CheckBox ID="chk_Conflict" runat="server" Text="Check for conflicts" /><br />
      </asp:Panel>
      <asp:Panel ID="panelmain2" runat="server">
        <asp:Label ID="lblEmployeeID" runat="server" /> <asp:TextBox ID="txtEmployee" runat="server" /><asp:Image ID="imglstEmp" runat="server" /><br />
        <asp:Label ID="lblActivity" runat="server" Text="Activity:" /> <asp:TextBox ID="txtActivity" runat="server" /><asp:Image ID="imgLstAct" runat="server" /><br />
        <asp:Label ID="lblControlUnits" runat="server" Text="Control Units:" /> <asp:TextBox ID="txtControlUnits" runat="server" /><br />
        <asp:Label ID="Label1" runat="server" Text="Start Date:" /> <asp:TextBox ID="txtStartDate" runat="server" /><br />
        <asp:Label ID="Label2" runat="server" Text="End Date:" /> <asp:TextBox ID="txtEndDate" runat="server" /><br />
        <asp:Label ID="lblDelay" runat="server" Text="Delay (days):" /> <asp:TextBox ID="txtDelay" runat="server" /><br />
        <asp:Label ID="lblPercentComplete" runat="server" Text="% Complete:" /> <asp:TextBox ID="txtPercentComplete" runat="server" /><br />
        <asp:Label ID="lblPriority" runat="server" Text="Priority:" /> <asp:DropDownList ID="ddPriority" runat="server" /><br />
        <asp:Label ID="lblPredecessorTask" runat="server" Text="Predecessor Task:" /> <asp:DropDownList ID="ddPredecessorTask" runat="server" /><br />
        <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <img id="memoTimeStamp" runat="server" alt="" /><asp:TextBox ID="txtAllocateMemo" runat="server" /><br />
      </asp:Panel>
      <asp:DataGrid ID="gridEmpControlData" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="LineID" />
        <asp:BoundColumn DataField="EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" />
        <asp:BoundColumn DataField="ID" />
        <asp:BoundColumn DataField="Units" />
        <asp:BoundColumn DataField="IsExpense" />
      </Columns>
    </asp:DataGrid>
    </div>
    <div id="DivCalendarView" runat="server" Visible="False">
      <asp:Label ID="lblViewbyCalView" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewByCalView" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblInterval" runat="server" Text="Interval:" /> <asp:DropDownList ID="ddInterval" runat="server" AutoPostBack="True">
      <asp:ListItem>Week</asp:ListItem>
      <asp:ListItem>Month</asp:ListItem>
    </asp:DropDownList><br />
      <asp:Label ID="lblPeriodIncluding" runat="server" Text="Period Including:" /> <asp:TextBox ID="txtPeriodIncluding" runat="server" /><br />
      <asp:Label ID="lblMode" runat="server" Text="Mode:" /> <asp:DropDownList ID="ddMode" runat="server" AutoPostBack="True" /><br />
      <asp:GridView ID="gridCalview" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:TemplateField><ItemTemplate>
          <asp:GridView ID="gridChildCalview" runat="server" AutoGenerateColumns="False" OnRowDataBound="gridChildCalview_RowDataBound">
            <Columns>
              <asp:BoundField DataField="Name" HeaderText="Name" />
              <asp:BoundField DataField="EID" HeaderText="EID" />
              <asp:BoundField DataField="ID" HeaderText="ID" />
              <asp:BoundField DataField="EmployeeTitle" HeaderText="Title" />
              <asp:BoundField DataField="Actual Hours" HeaderText="Actual" />
              <asp:BoundField DataField="SchHours" HeaderText="Scheduled" />
              <asp:BoundField DataField="WEEK1" HeaderText="WEEK1" />
              <asp:BoundField DataField="WEEK2" HeaderText="WEEK2" />
              <asp:BoundField DataField="WEEK3" HeaderText="WEEK3" />
              <asp:BoundField DataField="WEEK4" HeaderText="WEEK4" />
              <asp:BoundField DataField="WEEK5" HeaderText="WEEK5" />
            </Columns>
          </asp:GridView>
        </ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="ID" />
        <asp:BoundField DataField="EmpName" />
        <asp:BoundField DataField="EmpTitle" />
        <asp:BoundField DataField="StandardHours" HeaderText="StandardHours" />
        <asp:BoundField DataField="Actual Hours" />
        <asp:BoundField DataField="SchHours" />
        <asp:BoundField DataField="WEEK1" HeaderText="WEEK1" />
        <asp:BoundField DataField="WEEK2" HeaderText="WEEK2" />
        <asp:BoundField DataField="WEEK3" HeaderText="WEEK3" />
        <asp:BoundField DataField="WEEK4" HeaderText="WEEK4" />
        <asp:BoundField DataField="WEEK5" HeaderText="WEEK5" />
      </Columns>
    </asp:GridView>
    </div>
    <asp:HiddenField ID="lineid" runat="server" />
    <asp:HiddenField ID="hdnViewBY" runat="server" />
    <asp:HiddenField ID="hdnMore" runat="server" />
    <asp:HiddenField ID="hdnAllocateGrid" runat="server" />
    <asp:HiddenField ID="postback" runat="server" />
    <asp:HiddenField ID="hdnEmployee" runat="server" />
    <asp:HiddenField ID="hdnActivity" runat="server" />
    <asp:HiddenField ID="hdnExpense" runat="server" />
    <asp:HiddenField ID="currentDateCulture" runat="server" />
    <asp:HiddenField ID="hdnEndDate" runat="server" />
    <asp:HiddenField ID="hdnDelay" runat="server" />
    <asp:HiddenField ID="hdnPercentComplete" runat="server" />
    <asp:HiddenField ID="hdnAssociatedBudgetID" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="hdnAllowAddNew" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
    <input type="hidden" id="hdn_doPostBackProject" value="0" />
</form>
</body>
</html>
