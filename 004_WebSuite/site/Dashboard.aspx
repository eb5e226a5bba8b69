<%@ Page Inherits="WebSuite.Dashboard" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
    <a id="lnkHelp" runat="server" href="#">Help</a><br />
    <asp:CheckBox ID="chkCompany" runat="server" Text="Company" /><br />
    <asp:CheckBox ID="chkManagement" runat="server" Text="Management" /><br />
    <asp:CheckBox ID="chkBilling" runat="server" Text="Billing" /><br />
    <asp:CheckBox ID="chkTE" runat="server" Text="Time and Expense" /><br />
    </asp:Panel>
    <div id="MaincontentDashBoard" runat="server"></div>
    <div id="Label1" runat="server"></div>
    <div id="Label6" runat="server"></div>
    <div id="Label4" runat="server"></div>
    <div id="Label7" runat="server"></div>
    <asp:Label ID="lblddReportName" runat="server" Text="Report" />
    <asp:DropDownList ID="ddReportName" runat="server" /><br />
    <asp:Label ID="lblYear" runat="server" Text="Year" />
    <asp:DropDownList ID="ddYear" runat="server" /><br />
    <asp:Button ID="btnSaveFilters" runat="server" Text="Save Filters" />
    <asp:HiddenField ID="hdnDashboardState" runat="server" />
    <asp:HiddenField ID="hdnFilters_Billing" runat="server" />
    <asp:HiddenField ID="hdnFilters_Company" runat="server" />
    <asp:HiddenField ID="hdnFilters_Management" runat="server" />
    <asp:HiddenField ID="hdnFilters_TE" runat="server" />
    <asp:HiddenField ID="hdn_charId" runat="server" />
    <asp:HiddenField ID="hndGrdSortExp" runat="server" />
    <asp:HiddenField ID="hndCurrentFilter" runat="server" />
    <asp:HiddenField ID="hdnDashboardSecurity" runat="server" />
    <asp:HiddenField ID="defaultReportNameCompany" runat="server" />
    <asp:HiddenField ID="defaultReportNameBM" runat="server" />
    <asp:HiddenField ID="defaultReportNameBilling" runat="server" />
    <asp:HiddenField ID="defaultReportNameTE" runat="server" />
    <asp:HiddenField ID="defaultYearCompany" runat="server" />
    <asp:HiddenField ID="defaultYearBM" runat="server" />
    <asp:HiddenField ID="defaultYearbilling" runat="server" />
    <asp:HiddenField ID="defaultYearTE" runat="server" />
  </form>
</body>
</html>
