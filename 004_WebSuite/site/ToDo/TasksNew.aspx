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
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="lnkClone" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
    <asp:Panel ID="NewTask" runat="server" />
    <asp:Label ID="lblSubject" runat="server" />
    <asp:TextBox ID="txtSubject" runat="server" />
    <asp:Label ID="lblAssignedTo" runat="server" />
    <asp:TextBox ID="txtAssignedTo" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:Label ID="lblStatus" runat="server" />
    <asp:DropDownList ID="cmbStatus" runat="server" />
    <asp:Label ID="lblPriority" runat="server" />
    <asp:DropDownList ID="cmbPriority" runat="server" DataTextField="Name" DataValueField="Value" />
    <div id="ExistingTasks" runat="server"></div>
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
    <asp:Label ID="lblCompleted" runat="server" />
    <asp:TextBox ID="dtpDateCompleted" runat="server" />
    <asp:Label ID="lblRemindOn" runat="server" />
    <asp:TextBox ID="dtpRemindOn" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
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
    <img id="memoTimeStampTE" runat="server" src="" alt="" />
    <asp:TextBox ID="txtMemoTE" runat="server" />
  </form>
</body>
</html>
