<%@ Page Inherits="WebSuite.ProjectCenter_frmprojectcenterTasks" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnIsExistingTaskGUID" runat="server" />
    <asp:HiddenField ID="hdnCloneFromGuid" runat="server" />
    <asp:Panel ID="pnlTB" runat="server">
      <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:ImageButton ID="cmdClone" runat="server" AlternateText="Clone" /><asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
      <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /><asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
      <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
      <asp:LinkButton ID="lnkPrintToDoEntrType" runat="server" Text="Print To-Do Tasks By Entry Type" />
      <asp:LinkButton ID="lnkPrintToDoPriority" runat="server" Text="Print To-Do Tasks By Priority" /><br />
      <asp:CheckBox ID="chkActiveOnly" runat="server" AutoPostBack="True" Text="Active only" />
    </asp:Panel>
    <asp:DataGrid ID="gridToDoLists" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="20">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="ToDoID" Visible="False" />
        <asp:BoundColumn DataField="EntryType" HeaderText="Type" SortExpression="EntryType" />
        <asp:BoundColumn DataField="TaskNumber" HeaderText="#" SortExpression="TaskNumber" />
        <asp:BoundColumn DataField="Subject" HeaderText="Subject" SortExpression="Subject" />
        <asp:BoundColumn DataField="LinkedRecordID" HeaderText="Task Of" SortExpression="LinkedRecordID" />
        <asp:BoundColumn DataField="Priority" HeaderText="Priority" SortExpression="Priority" />
        <asp:BoundColumn DataField="AssignedTo" HeaderText="Assigned To" SortExpression="AssignedTo" />
        <asp:BoundColumn DataField="EndDate" HeaderText="Due" SortExpression="EndDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="PnlNewTask" runat="server">
      <asp:Label ID="lblSubject" runat="server" Text="Description:" /> <asp:TextBox ID="txtSubject" runat="server" /><br />
      <asp:Label ID="lblAssignedTo" runat="server" Text="Assigned To:" /> <asp:TextBox ID="txtAssignedTo" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
      <asp:Label ID="lblStatus" runat="server" Text="Status:" /> <asp:DropDownList ID="cmbStatus" runat="server" /><br />
      <asp:Label ID="lblPriority" runat="server" Text="Priority:" /> <asp:DropDownList ID="cmbPriority" runat="server" DataTextField="Name" DataValueField="Value" /><br />
      <asp:Label ID="lblViewTasksBy" runat="server" Text="View Tasks By:" /> <asp:DropDownList ID="ddViewTasksBy" runat="server" /><br />
      <asp:Label ID="lblSelectExisting" runat="server" Text="Select Existing:" /> <asp:TextBox ID="txtSelectExisting" runat="server" /><br />
      <asp:Label ID="lblComplete" runat="server" Text="% Complete:" /> <asp:TextBox ID="txtCompletePercent" runat="server" /><br />
      <asp:Label ID="lblEntryType" runat="server" Text="Entry Type:" /> <asp:DropDownList ID="cmbEntryType" runat="server" /><br />
      <asp:Label ID="lblDates" runat="server" Text="Dates" /><br />
      <asp:Label ID="lblStart" runat="server" Text="Start:" /> <asp:TextBox ID="dtpStartDate" runat="server" /><br />
      <asp:Label ID="lblEnd" runat="server" Text="End:" /> <asp:TextBox ID="dtpEndDate" runat="server" /><br />
      <asp:Label ID="lblCompleted" runat="server" Text="Completed:" /> <asp:TextBox ID="dtpDateCompleted" runat="server" /><br />
      <asp:Label ID="lblRemindOn" runat="server" Text="Remind On:" /> <asp:TextBox ID="dtpRemindOn" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
    </asp:Panel>
    <div id="txtMsg" runat="server"></div>
</form>
</body>
</html>
