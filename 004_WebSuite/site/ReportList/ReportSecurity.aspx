<%@ Page Inherits="WebSuite.ReportList_ReportSecurity" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Report Security</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:Label ID="Label2" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:Label ID="Label1" runat="server" />
      <asp:TextBox ID="txtEmpID" runat="server" ReadOnly="True" />
      <asp:Label ID="Label3" runat="server" />
    </asp:Panel>
    <asp:DataGrid ID="gridReportSecurity" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="ReportID" HeaderText="ID" />
        <asp:BoundColumn DataField="ReportName" HeaderText="Report Name" SortExpression="ReportName" />
        <asp:BoundColumn DataField="ReportGroup" HeaderText="Group" SortExpression="ReportGroup" />
        <asp:BoundColumn DataField="ReportFileName" HeaderText="Report File" SortExpression="ReportFileName" />
        <asp:TemplateColumn HeaderText="Allow" SortExpression="Allow"><HeaderTemplate><asp:CheckBox ID="chkHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="ChkAsn" runat="server" Checked='<%# Convert.ToString(Eval("Allow")) == "True" || Convert.ToString(Eval("Allow")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hdnUpdateSecurityTemplate" runat="server" Value="False" />
  </form>
</body>
</html>
