<%@ Page Inherits="WebSuite.ToDo_TasksNew" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnIsExistingGUID" runat="server" />
    <asp:HiddenField ID="hdnCloneFromGuid" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="NewTask" runat="server">
    <asp:Label ID="lblSubject" runat="server" Text="Subject" /> <asp:TextBox ID="txtSubject" runat="server" /><br />
    <asp:Label ID="lblAssignedTo" runat="server" Text="Assigned To" /> <asp:TextBox ID="txtAssignedTo" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
    <asp:Label ID="lblStatus" runat="server" Text="Status" /> <asp:DropDownList ID="cmbStatus" runat="server" /><br />
    <asp:Label ID="lblPriority" runat="server" Text="Priority" /> <asp:DropDownList ID="cmbPriority" runat="server" DataTextField="Name" DataValueField="Value" /><br />
    <div id="ExistingTasks" runat="server">
    <asp:Label ID="lblViewTasksBy" runat="server" Text="View Tasks By" /> <asp:DropDownList ID="ddViewTasksBy" runat="server" /><br />
    <asp:Label ID="lblSelectExisting" runat="server" Text="Select Existing Task" /> <asp:TextBox ID="txtSelectExisting" runat="server" /><br />
    </div>
    <asp:Label ID="lblComplete" runat="server" Text="% Complete" /> <asp:TextBox ID="txtCompletePercent" runat="server" /><br />
    <asp:Label ID="lblEntryType" runat="server" Text="Entry Type" /> <asp:DropDownList ID="cmbEntryType" runat="server" /><br />
    <asp:Label ID="lblDates" runat="server" Text="Dates" /><br />
    <asp:Label ID="lblStart" runat="server" Text="Start" /> <asp:TextBox ID="dtpStartDate" runat="server" /><br />
    <asp:Label ID="lblEnd" runat="server" Text="Due" /> <asp:TextBox ID="dtpEndDate" runat="server" /><br />
    <asp:Label ID="lblCompleted" runat="server" Text="Completed" /> <asp:TextBox ID="dtpDateCompleted" runat="server" /><br />
    <asp:Label ID="lblRemindOn" runat="server" Text="Remind On" /> <asp:TextBox ID="dtpRemindOn" runat="server" /><br />
    <asp:Label ID="lblMemo" runat="server" Text="Memo" /> <asp:TextBox ID="txtMemo" runat="server" /><br />
    <div id="Div1" runat="server">
    <asp:Label ID="lblDateTE" runat="server" Text="Time Entry Date" /> <asp:TextBox ID="txtDateTE" runat="server" /><br />
    <asp:Label ID="lblProjectTE" runat="server" Text="Project" /> <asp:TextBox ID="txtProjectTE" runat="server" /><asp:Image ID="imgLstProjectTE" runat="server" /><br />
    <asp:Label ID="lblActivityTE" runat="server" Text="Activity" /> <asp:TextBox ID="txtActivityTE" runat="server" /><asp:Image ID="imgActivityTE" runat="server" /><br />
    <asp:Label ID="lblEmployeeTE" runat="server" Text="Employee" /> <asp:TextBox ID="txtEmployeeTE" runat="server" /><asp:Image ID="imgEmployeeTE" runat="server" /><br />
    <asp:Label ID="lblHoursTE" runat="server" Text="Hours" /> <asp:TextBox ID="txtHoursTE" runat="server" /><br />
    <asp:Label ID="lblDescTE" runat="server" Text="Description" /> <asp:TextBox ID="txtDescTE" runat="server" /><br />
    <asp:Label ID="lblMEmoTE" runat="server" Text="Memo" /> <asp:TextBox ID="txtMemoTE" runat="server" /><img id="memoTimeStampTE" runat="server" src="" alt="" /><br />
    </div>
    </asp:Panel>
  </form>
</body>
</html>
