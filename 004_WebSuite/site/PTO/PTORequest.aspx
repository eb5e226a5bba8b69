<%@ Page Inherits="WebSuite.PTO_PTORequest" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkOptions" runat="server" Text="Options" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkPrintPTO2" runat="server" Text="PrintPTO2" />
    <asp:LinkButton ID="lnkPrintPTO3" runat="server" Text="PrintPTO3" />
    <asp:CheckBox ID="chkShowEmployeesOnly" runat="server" AutoPostBack="True" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblEmployee" runat="server" />
    <asp:TextBox ID="txtEmpFrom" runat="server" />
    <asp:Image ID="lstFromID" runat="server" />
    <asp:Label ID="lblEmployeeTo" runat="server" />
    <asp:TextBox ID="txtEmpTo" runat="server" />
    <asp:Image ID="lstToID" runat="server" />
    <asp:Label ID="lblDate" runat="server" />
    <asp:TextBox ID="txtDate" runat="server" />
    <asp:Panel ID="pnlTimeOffPeriod" runat="server" />
    <asp:Label ID="lblTimeOffPeriod" runat="server" />
    <asp:Label ID="lblTimeOffFrom" runat="server" />
    <asp:TextBox ID="txtTimeOffFrom" runat="server" />
    <asp:Label ID="lblTimeOffPeriodTo" runat="server" />
    <asp:TextBox ID="txtTimeOffTo" runat="server" />
    <asp:Label ID="lblTimeOffPeriodHours" runat="server" />
    <asp:TextBox ID="txtTOPHours" runat="server" />
    <asp:Panel ID="pnlPTOUsage" runat="server" />
    <asp:Label ID="lblPTOUsage" runat="server" />
    <asp:Label ID="lblPTOPeriod" runat="server" />
    <asp:DropDownList ID="ddPTOPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblPTOFrom" runat="server" />
    <asp:TextBox ID="txtPnlDateFrom" runat="server" />
    <asp:Label ID="lblPTOTo" runat="server" />
    <asp:TextBox ID="txtPnlDateTo" runat="server" />
    <asp:Label ID="lblPermissible" runat="server" />
    <asp:Label ID="lblUsed" runat="server" />
    <asp:Label ID="lblBalance" runat="server" />
    <asp:Label ID="lblPTOCompTime" runat="server" />
    <asp:TextBox ID="txtPTOUCompTime" runat="server" />
    <asp:TextBox ID="txtPTOUCompTimeUsed" runat="server" />
    <asp:TextBox ID="txtPTOUCompTimeBalance" runat="server" />
    <asp:Label ID="lblPTOSick" runat="server" />
    <asp:TextBox ID="txtSick" runat="server" />
    <asp:TextBox ID="txtSickUsed" runat="server" />
    <asp:TextBox ID="txtSickBalance" runat="server" />
    <asp:Label ID="lblPTOVacation" runat="server" />
    <asp:TextBox ID="txtPTOUVacation" runat="server" />
    <asp:TextBox ID="txtPTOUVacationUsed" runat="server" />
    <asp:TextBox ID="txtPTOUVacationBalance" runat="server" />
    <asp:Panel ID="pnlTimeOffDistribution" runat="server" />
    <asp:Label ID="lblTimeOffDistribution" runat="server" />
    <asp:Label ID="lblPaidHours" runat="server" />
    <asp:TextBox ID="txtPaidHours" runat="server" />
    <asp:Label ID="lblUNPaidHours" runat="server" />
    <asp:TextBox ID="txtUNPaidHours" runat="server" />
    <asp:Label ID="lblCompHours" runat="server" />
    <asp:TextBox ID="txtCompHours" runat="server" />
    <textarea id="txtAreaPTORequest" runat="server"></textarea>
    <asp:Label ID="lblRequestText" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Panel ID="PnlConfirmPanel" runat="server" Visible="False"><asp:Label ID="lblConfirm" runat="server" /><asp:Button ID="btnYesConfirm" runat="server" Text="Yes" /><asp:Button ID="btnNoConfirm" runat="server" Text="No" /></asp:Panel>
  </form>
</body>
</html>
