<%@ Page AutoEventWireup="false" Inherits="WebSuite.Workflow_frmWorkflow" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkPrintWF1" runat="server" Text="PrintWF1" />
    <asp:LinkButton ID="lnkPrintWF2" runat="server" Text="PrintWF2" />
    <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
    <asp:LinkButton ID="lnkReject" runat="server" Text="Reject" />
    <asp:LinkButton ID="lnkForward" runat="server" Text="Forward" />
    <asp:Label ID="Label3" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:Label ID="lblTo" runat="server" />
    <asp:Label ID="lblFrom" runat="server" />
    <asp:Label ID="lblPeriod" runat="server" />
    <asp:Label ID="lblActionBy" runat="server" />
    <asp:DropDownList ID="cmbTimeFrame" runat="server" />
    <asp:DropDownList ID="cmbModuleId" runat="server" />
    <asp:Label ID="lblMuduleID" runat="server" />
    <asp:DropDownList ID="cmbActionType" runat="server" />
    <asp:Label ID="lblActionType" runat="server" />
    <asp:TextBox ID="dateFrom" runat="server" />
    <asp:TextBox ID="dateTo" runat="server" />
    <asp:TextBox ID="txtActionBy" runat="server" />
    <asp:Image ID="imgList" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:DataGrid ID="gridWorkFlow" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:BoundColumn DataField="!" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:ImageButton ID="ImageP" runat="server" />
            <asp:DataGrid ID="WorkflowGridChild1" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
