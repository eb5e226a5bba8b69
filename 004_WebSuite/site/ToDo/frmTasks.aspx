<%@ Page Inherits="WebSuite.ToDo_frmTasks" AutoEventWireup="false" EnableEventValidation="false" %>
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
    <asp:HiddenField ID="hdnDontShowTEDialog" runat="server" />
    <asp:HiddenField ID="hdnToDoAllowAddNew" runat="server" />
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkOptions" runat="server" Text="Options" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkMakeTE" runat="server" Text="MakeTE" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
    <asp:LinkButton ID="lnkPrintToDoEntrType" runat="server" Text="PrintToDoEntrType" />
    <asp:LinkButton ID="lnkPrintToDoPriority" runat="server" Text="PrintToDoPriority" />
    <asp:LinkButton ID="lnkExportToExcel" runat="server" Text="ExportToExcel" />
    <asp:CheckBox ID="chkActiveOnly" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" />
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
    <asp:Panel ID="PnlNewTask" runat="server" />
    <asp:Label ID="lblSubject" runat="server" />
    <asp:TextBox ID="txtSubject" runat="server" />
    <asp:Label ID="lblAssignedTo" runat="server" />
    <asp:TextBox ID="txtAssignedTo" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:Label ID="lblStatus" runat="server" />
    <asp:DropDownList ID="cmbStatus" runat="server" />
    <asp:Label ID="lblPriority" runat="server" />
    <asp:DropDownList ID="cmbPriority" runat="server" DataTextField="Name" DataValueField="Value" />
    <asp:Label ID="lblViewTasksBy" runat="server" />
    <asp:DropDownList ID="ddViewTasksBy" runat="server" />
    <asp:Label ID="lblSelectExisting" runat="server" />
    <asp:TextBox ID="txtSelectExisting" runat="server" />
    <asp:Label ID="lblComplete" runat="server" />
    <asp:TextBox ID="txtCompletePercent" runat="server" />
    <asp:Label ID="lblEntryType" runat="server" />
    <asp:DropDownList ID="cmbEntryType" runat="server" />
    <asp:Label ID="lblDates" runat="server" />
    <asp:Label ID="lblStart" runat="server" />
    <asp:TextBox ID="dtpStartDate" runat="server" />
    <asp:Label ID="lblEnd" runat="server" />
    <asp:TextBox ID="dtpEndDate" runat="server" />
    <asp:Label ID="lblRemindOn" runat="server" />
    <asp:TextBox ID="dtpRemindOn" runat="server" />
    <asp:Label ID="lblTaskOf" runat="server" />
    <asp:TextBox ID="txtTaskOf" runat="server" />
    <asp:Image ID="imgTaskOf" runat="server" />
    <asp:Label ID="lblCompleted" runat="server" />
    <asp:TextBox ID="dtpDateCompleted" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    <div id="txtMsg" runat="server"></div>
    <div id="divTimeEntry" runat="server"></div>
    <div id="Div1" runat="server"></div>
    <asp:Label ID="lblDateTE" runat="server" />
    <asp:TextBox ID="txtDateTE" runat="server" />
    <asp:Label ID="lblProjectTE" runat="server" />
    <asp:TextBox ID="txtProjectTE" runat="server" />
    <asp:Image ID="imgLstProjectTE" runat="server" />
    <asp:Label ID="lblActivityTE" runat="server" />
    <asp:TextBox ID="txtActivityTE" runat="server" />
    <asp:Image ID="imgActivityTE" runat="server" />
    <asp:Label ID="lblEmployeeTE" runat="server" />
    <asp:TextBox ID="txtEmployeeTE" runat="server" />
    <asp:Image ID="imgEmployeeTE" runat="server" />
    <asp:Label ID="lblHoursTE" runat="server" />
    <asp:TextBox ID="txtHoursTE" runat="server" />
    <asp:Label ID="lblDescTE" runat="server" />
    <asp:TextBox ID="txtDescTE" runat="server" />
    <asp:Label ID="lblMEmoTE" runat="server" />
    <img id="memoTimeStampTE" runat="server" alt="" />
    <asp:TextBox ID="txtMemoTE" runat="server" />
  </form>
</body>
</html>
