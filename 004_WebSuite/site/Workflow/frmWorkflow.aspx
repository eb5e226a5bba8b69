<%@ Page AutoEventWireup="false" Inherits="WebSuite.Workflow_frmWorkflow" %>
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
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkPrintWF1" runat="server" Text="Print Work Flow Detail" />
    <asp:LinkButton ID="lnkPrintWF2" runat="server" Text="Print Work Flow Detail with Memo" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkReject" runat="server" Text="Reject" />
    <asp:LinkButton ID="lnkForward" runat="server" Text="Forward" />
    <br />
    <asp:Label ID="Label3" runat="server" Text="Rows" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" /><br />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblPeriod" runat="server" Text="Period" /> <asp:DropDownList ID="cmbTimeFrame" runat="server" DataTextField="Name" AutoPostBack="True">
      <asp:ListItem>All</asp:ListItem>
      <asp:ListItem>Day</asp:ListItem>
      <asp:ListItem>Week</asp:ListItem>
      <asp:ListItem>Bi-Weekly</asp:ListItem>
      <asp:ListItem>Month</asp:ListItem>
      <asp:ListItem>Year</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList><br />
    <asp:Label ID="lblMuduleID" runat="server" Text="Module" /> <asp:DropDownList ID="cmbModuleId" runat="server" /><br />
    <asp:Label ID="lblActionType" runat="server" Text="Action Type" /> <asp:DropDownList ID="cmbActionType" runat="server" /><br />
    <asp:Label ID="lblFrom" runat="server" Text="Period Incl:" /> <asp:TextBox ID="dateFrom" runat="server" /><br />
    <asp:Label ID="lblTo" runat="server" Text="To" /> <asp:TextBox ID="dateTo" runat="server" /><br />
    <asp:Label ID="lblActionBy" runat="server" Text="Action By" /> <asp:TextBox ID="txtActionBy" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
    <asp:Label ID="lblMemo" runat="server" Text="Memo" /> <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
    <asp:DataGrid ID="gridWorkFlow" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="EventDate" HeaderText="Date" SortExpression="EventDate" />
        <asp:BoundColumn DataField="RecordDate" HeaderText="Entry Date" SortExpression="RecordDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EntryType" HeaderText="Type" SortExpression="EntryType" />
        <asp:BoundColumn DataField="ActionBy" HeaderText="Action By" SortExpression="ActionBy" />
        <asp:BoundColumn DataField="EmpID" HeaderText="Employee" SortExpression="EmpID" />
        <asp:BoundColumn DataField="WorkFlowAction" HeaderText="Action" SortExpression="WorkFlowAction" />
        <asp:BoundColumn DataField="WorkFlowType" HeaderText="Workflow" SortExpression="WorkFlowType" />
        <asp:BoundColumn DataField="LinkedRecordID" Visible="False" />
        <asp:BoundColumn DataField="SentTo" HeaderText="Sent To" SortExpression="SentTo" />
        <asp:BoundColumn DataField="Notes" HeaderText="Notes" />
        <asp:BoundColumn DataField="WorkFlowId" Visible="False" />
        <asp:BoundColumn Visible="False" />
        <asp:BoundColumn Visible="False" />
        <asp:BoundColumn Visible="False" />
        <asp:BoundColumn Visible="False" />
        <asp:BoundColumn Visible="False" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" Enabled="False" ImageUrl="~/Theme/CustomImages/tblank.gif" AlternateText="+" />
            <asp:DataGrid ID="WorkflowGridChild1" runat="server" AutoGenerateColumns="False" OnSelectedIndexChanged="WrkFlowGridChild_SelectedIndexChanged">
              <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select" />
                <asp:BoundColumn DataField="EventDate" HeaderText="Date" />
                <asp:BoundColumn DataField="EntryType" HeaderText="Type" />
                <asp:BoundColumn DataField="ActionBy" HeaderText="Action By" />
                <asp:BoundColumn DataField="SentTo" HeaderText="Sent To" />
                <asp:BoundColumn DataField="WorkFlowAction" HeaderText="Action" />
                <asp:BoundColumn DataField="WorkFlowType" HeaderText="Workflow" />
                <asp:BoundColumn DataField="LinkedRecordID" Visible="False" />
                <asp:BoundColumn DataField="LastUpdated" Visible="False" />
                <asp:BoundColumn DataField="Notes" HeaderText="Notes" />
                <asp:BoundColumn DataField="WorkFlowId" Visible="False" />
              </Columns>
            </asp:DataGrid>
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
