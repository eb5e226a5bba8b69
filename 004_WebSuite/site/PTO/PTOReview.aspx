<%@ Page AutoEventWireup="false" Inherits="WebSuite.PTO_PTOReview" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlCommands" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
    <asp:LinkButton ID="lnkForward" runat="server" Text="Forward" />
    <asp:LinkButton ID="lnkUnapprove" runat="server" Text="Unapprove" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkPrintPTO1" runat="server" Text="Print Personal Time Off By Approval Status" />
    <asp:LinkButton ID="lnkPrintPTO2" runat="server" Text="Print Personal Time Off By Employee" />
    <asp:LinkButton ID="lnkPrintPTO3" runat="server" Text="Print Employee Vac Sick Holiday Hours" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkReject" runat="server" Text="Reject" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" Text="View By" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem><asp:ListItem>Employee Group</asp:ListItem><asp:ListItem>Vendor Group</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="lblFrom" runat="server" Text="From" /> <asp:TextBox ID="txtFrom" runat="server" /><asp:Image ID="imgListFrom" runat="server" /><br />
    <asp:Label ID="lblTo" runat="server" Text="To" /> <asp:TextBox ID="txtTo" runat="server" /><asp:Image ID="imgListTo" runat="server" /><br />
    Employee IDs <asp:TextBox ID="txtEmployeeIDS" runat="server" /><asp:ImageButton ID="Image1" runat="server" AlternateText="..." /><br />
    <asp:Panel ID="PanFilter" runat="server" />
    <asp:CheckBox ID="chkApprovedOnly" runat="server" Text="Approved Only" /><br />
    <asp:CheckBox ID="chkUnApprovedOnly" runat="server" Text="Unapproved Only" /><br />
    <asp:CheckBox ID="chkSubmittedOnly" runat="server" Text="Submitted Only" /><br />
    <asp:CheckBox ID="chkRejectedOnly" runat="server" Text="Rejected Only" /><br />
    <asp:Label ID="lblPeriod" runat="server" Text="Period" /> <asp:DropDownList ID="ddPTOPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label4" runat="server" Text="From" /> <asp:TextBox ID="txtDateFrom" runat="server" /><br />
    <asp:Label ID="lblToday" runat="server" Text="To" /> <asp:TextBox ID="txtDateTo" runat="server" /><br />
    <asp:Panel ID="pnlTextBox" runat="server" />
    <asp:Label ID="lblRequestText" runat="server" Text="Request" /> <textarea id="txtAreaPTORequest" runat="server"></textarea><br />
    <asp:Label ID="lblApprovedNote" runat="server" Text="Approval Note" /> <textarea id="txtAreaPTOApproval" runat="server"></textarea><br />
    <asp:DataGrid ID="gridPTOReview" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="PTOID" Visible="False" />
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:ButtonColumn CommandName="Select" Text="Edit" />
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgStatusButton" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="Send To" SortExpression="ApprovedBy" />
        <asp:BoundColumn DataField="DateRequested" HeaderText="Requested" SortExpression="DateRequested" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="StartDate" HeaderText="From" SortExpression="StartDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EndDate" HeaderText="To" SortExpression="EndDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="TotalHours" HeaderText="Hours" SortExpression="TotalHours" />
        <asp:BoundColumn DataField="PaidHours" HeaderText="Paid" SortExpression="PaidHours" />
        <asp:BoundColumn DataField="UnPaidHours" HeaderText="Unpaid" SortExpression="UnPaidHours" />
        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Status" SortExpression="ApprovalStatus" />
        <asp:BoundColumn DataField="AdminMemo" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="HiddenMessage" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="cmdDelete" />
  </form>
</body>
</html>
