<%@ Page AutoEventWireup="false" Inherits="GaltaRo.Report_View" %>
<%@ Register Assembly="Stubs" Namespace="CrystalDecisions.Web" TagPrefix="CR" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title>
  <script type="text/javascript" src="_JSScript/ReportCenter.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel3" runat="server">
      <asp:Label ID="Label3" runat="server" Text="Export format" /> <asp:DropDownList ID="cmbExportType" runat="server" />
      <asp:LinkButton ID="lnkExport" runat="server" Text="Export" /><br />
      <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkfirst" runat="server" Text="First" />
      <asp:LinkButton ID="lnknext" runat="server" Text="Next" />
      <asp:LinkButton ID="lnkprev" runat="server" Text="Previous" />
      <asp:LinkButton ID="lnklnklast" runat="server" Text="Last" />
    </asp:Panel>
    <asp:Label ID="Label1" runat="server" />
    <asp:Panel ID="pnlReportViewer" runat="server" />
    <asp:Panel ID="pnlToolBar" runat="server">
      <asp:Label ID="lblSortText" runat="server" Text="Sort by" /> <asp:DropDownList ID="cmbSort" runat="server" />
      <asp:ImageButton ID="btnSortAsc" runat="server" AlternateText="Sort Ascending" />
      <asp:ImageButton ID="btnSortDesc" runat="server" AlternateText="Sort Descending" /><br />
      <asp:Label ID="lblTotalRecords" runat="server" /><br />
      Email as <asp:ListBox ID="ListEmail" runat="server"><asp:ListItem Value="0">PDF</asp:ListItem><asp:ListItem Value="1">Excel</asp:ListItem><asp:ListItem Value="2">Word</asp:ListItem></asp:ListBox>
      <asp:ImageButton ID="cmdEmail" runat="server" AlternateText="Email" />
      <asp:ImageButton ID="cmdClosepage" runat="server" AlternateText="Close" />
    </asp:Panel>
    <asp:Label ID="lblReportIndex" runat="server" />
    <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Button ID="Button1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
  </form>
</body>
</html>
