<%@ Page AutoEventWireup="false" Inherits="WebSuite.Client" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title id="title1" runat="server"></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    Find: <asp:TextBox ID="txtFind" runat="server" />
    <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" /><br />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkPrintClientDetailList" runat="server" Text="Print Client List (Detail)" />
    <asp:LinkButton ID="lnkPrintClientList" runat="server" Text="Print Client List" />
    <asp:LinkButton ID="lnkPrintClientWorkInHand" runat="server" Text="Print Work In Hand By Client" />
    <asp:LinkButton ID="lnkPrintClientInvRegister" runat="server" Text="Print Invoice Register by Client" />
    <asp:LinkButton ID="lnkPrintClientGraphServices" runat="server" Text="Print Graph Services By Client" />
    <asp:LinkButton ID="lnkPrintClientTranDetails" runat="server" Text="Print Client Transaction Details" />
    <asp:LinkButton ID="lnkPrintClientRetainerStatus" runat="server" Text="Print Retainer Status by Client" />
    <asp:LinkButton ID="lnkPrintClientTESummary" runat="server" Text="Print Time &amp; Expense Summarized By Client" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkMerge" runat="server" Text="Merge" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
    <br />
    <asp:Label ID="Label2" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <br />
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" Text="Show active only" /><br />
    <asp:DataGrid ID="gridClient" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" AlternateText="+" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ClientID" Visible="False" />
        <asp:BoundColumn DataField="ClientID" HeaderText="ID" SortExpression="ClientID" />
        <asp:BoundColumn DataField="ClientCompany" HeaderText="Company" SortExpression="ClientCompany" />
        <asp:BoundColumn DataField="ClientLName" HeaderText="Last Name" SortExpression="ClientLName" />
        <asp:BoundColumn DataField="ClientFName" HeaderText="First Name" SortExpression="ClientFName" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" />
          <asp:DataGrid ID="gridClientChild" runat="server" AutoGenerateColumns="False" style="display:none" OnItemDataBound="gridClientChild_ItemDataBound" OnSelectedIndexChanged="gridClientChild_SelectedIndexChanged">
            <Columns>
              <asp:ButtonColumn CommandName="Select" Text="Select" />
              <asp:BoundColumn DataField="ClientID" Visible="False" />
              <asp:BoundColumn DataField="ProjectID" HeaderText="ID" />
              <asp:BoundColumn DataField="ProjectName" HeaderText="Name" />
              <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
            </Columns>
          </asp:DataGrid></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
