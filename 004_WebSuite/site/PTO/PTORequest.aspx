<%@ Page Inherits="WebSuite.PTO_PTORequest" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkOptions" runat="server" Text="Options" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkPrintPTO2" runat="server" Text="Print Personal Time Off By Employee" />
    <asp:LinkButton ID="lnkPrintPTO3" runat="server" Text="Print Employee Vac Sick Holiday Hours" />
    <asp:CheckBox ID="chkShowEmployeesOnly" runat="server" AutoPostBack="True" Text="Show Employees Only" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="lblEmployee" runat="server" Text="Employee" /> <asp:TextBox ID="txtEmpFrom" runat="server" /><asp:Image ID="lstFromID" runat="server" /><br />
    <asp:Label ID="lblEmployeeTo" runat="server" Text="Send To" /> <asp:TextBox ID="txtEmpTo" runat="server" /><asp:Image ID="lstToID" runat="server" /><br />
    <asp:Label ID="lblDate" runat="server" Text="Date Requested" /> <asp:TextBox ID="txtDate" runat="server" /><br />
    <asp:Panel ID="pnlTimeOffPeriod" runat="server">
    <asp:Label ID="lblTimeOffPeriod" runat="server" Text="Time Off Period" /><br />
    <asp:Label ID="lblTimeOffFrom" runat="server" Text="From" /> <asp:TextBox ID="txtTimeOffFrom" runat="server" /><br />
    <asp:Label ID="lblTimeOffPeriodTo" runat="server" Text="To" /> <asp:TextBox ID="txtTimeOffTo" runat="server" /><br />
    <asp:Label ID="lblTimeOffPeriodHours" runat="server" Text="Hours" /> <asp:TextBox ID="txtTOPHours" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlPTOUsage" runat="server">
    <asp:Label ID="lblPTOUsage" runat="server" Text="PTO Usage" /><br />
    <asp:Label ID="lblPTOPeriod" runat="server" Text="Period" /> <asp:DropDownList ID="ddPTOPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblPTOFrom" runat="server" Text="From" /> <asp:TextBox ID="txtPnlDateFrom" runat="server" /><br />
    <asp:Label ID="lblPTOTo" runat="server" Text="To" /> <asp:TextBox ID="txtPnlDateTo" runat="server" /><br />
    <asp:Label ID="lblPTOCompTime" runat="server" Text="Comp Time" /><br />
    Earned <asp:TextBox ID="txtPTOUCompTime" runat="server" /><br />
    Used <asp:TextBox ID="txtPTOUCompTimeUsed" runat="server" /><br />
    Balance <asp:TextBox ID="txtPTOUCompTimeBalance" runat="server" /><br />
    <asp:Label ID="lblPTOSick" runat="server" Text="Sick" /><br />
    <asp:Label ID="lblPermissible" runat="server" Text="Permissible" /> <asp:TextBox ID="txtSick" runat="server" /><br />
    <asp:Label ID="lblUsed" runat="server" Text="Used" /> <asp:TextBox ID="txtSickUsed" runat="server" /><br />
    <asp:Label ID="lblBalance" runat="server" Text="Balance" /> <asp:TextBox ID="txtSickBalance" runat="server" /><br />
    <asp:Label ID="lblPTOVacation" runat="server" Text="Vacation" /><br />
    Permissible <asp:TextBox ID="txtPTOUVacation" runat="server" /><br />
    Used <asp:TextBox ID="txtPTOUVacationUsed" runat="server" /><br />
    Balance <asp:TextBox ID="txtPTOUVacationBalance" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlTimeOffDistribution" runat="server">
    <asp:Label ID="lblTimeOffDistribution" runat="server" Text="Time Off Distribution" /><br />
    <asp:Label ID="lblPaidHours" runat="server" Text="Paid Hours" /> <asp:TextBox ID="txtPaidHours" runat="server" /><br />
    <asp:Label ID="lblUNPaidHours" runat="server" Text="Unpaid Hours" /> <asp:TextBox ID="txtUNPaidHours" runat="server" /><br />
    <asp:Label ID="lblCompHours" runat="server" Text="Comp Hours" /> <asp:TextBox ID="txtCompHours" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblRequestText" runat="server" Text="Reason for Time Off" /> <textarea id="txtAreaPTORequest" runat="server"></textarea><br />
    </asp:Panel>
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Panel ID="PnlConfirmPanel" runat="server" Visible="False"><asp:Label ID="lblConfirm" runat="server" /><asp:Button ID="btnYesConfirm" runat="server" Text="Yes" /><asp:Button ID="btnNoConfirm" runat="server" Text="No" /></asp:Panel>
  </form>
</body>
</html>
