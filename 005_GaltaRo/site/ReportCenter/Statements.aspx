<%@ Page AutoEventWireup="false" Inherits="GaltaRo.Billing_Statements" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title>
  <script type="text/javascript" src="../_JSScript/ReportCenter.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkClient" runat="server" Text="Email to Client" />
    <asp:LinkButton ID="lnkClientManager" runat="server" Text="Email to Client Manager" />
    <asp:LinkButton ID="lnkSWPreview" runat="server" Text="Email without Preview" />
    <asp:LinkButton ID="lnkOther" runat="server" Text="Email to Other" />
    <asp:UpdatePanel ID="UpdatePanel" runat="server" />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="Invoice dates" />
    <asp:RadioButtonList ID="InvoiceDateFilters" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Dates</asp:ListItem>
      <asp:ListItem>As Of</asp:ListItem>
      <asp:ListItem>Date Range</asp:ListItem>
    </asp:RadioButtonList>
    As of <asp:TextBox ID="cmbStatDate" runat="server" /><br />
    Date range
    <asp:DropDownList ID="cmbDateShortCuts" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">This Month</asp:ListItem>
      <asp:ListItem>This Quarter</asp:ListItem>
      <asp:ListItem>This Year</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>Last Quarter</asp:ListItem>
      <asp:ListItem>Last Year</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList>
    <br />
    <asp:Label ID="lblFROM" runat="server" Text="From" /> <asp:TextBox ID="dateFrom1" runat="server" /><br />
    <asp:Label ID="lblTO" runat="server" Text="To" /> <asp:TextBox ID="dateTo1" runat="server" /><br />
    <asp:CheckBox ID="chkExclude" runat="server" AutoPostBack="True" Text="Exclude Clients invoiced in this date range" /><br />
    <asp:Label ID="Label4" runat="server" Text="Date range" />
    <asp:DropDownList ID="cmbDateShortCuts1" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">This Month</asp:ListItem>
      <asp:ListItem>This Quarter</asp:ListItem>
      <asp:ListItem>This Year</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>Last Quarter</asp:ListItem>
      <asp:ListItem>Last Year</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList>
    <br />
    <asp:Label ID="lblFROM_EX" runat="server" Text="From" /> <asp:TextBox ID="dateFrom_EX" runat="server" /><br />
    <asp:Label ID="lblTO_EX" runat="server" Text="To" /> <asp:TextBox ID="dateTo_EX" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Statement type" />
    <asp:RadioButtonList ID="StatementType" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">Statement by Client</asp:ListItem>
      <asp:ListItem>Statement by Project</asp:ListItem>
      <asp:ListItem Value="optCustomStat">Custom Statement</asp:ListItem>
    </asp:RadioButtonList>
    Template <asp:TextBox ID="cmbTemplates" runat="server" />
    <asp:ImageButton ID="imgbtnStatementTypes" runat="server" AlternateText="Select Statement Template" />
    <asp:Image ID="cmdBrowseReports" runat="server" /><br />
    <asp:Panel ID="PnlStatementType" runat="server" Visible="False">
      <div id="DivStatementType" runat="server"></div>
      <asp:DataGrid ID="gridStatementTypes" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:ButtonColumn CommandName="Select" Text="Select" />
          <asp:BoundColumn DataField="FriendlyName" HeaderText="Statement" />
          <asp:BoundColumn DataField="FileName" HeaderText="File" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="PanelTabs" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:LinkButton ID="btnBasic" runat="server" Text="Basic" />
    <asp:LinkButton ID="btnGroups" runat="server" Text="Groups" /><br />
    Clients
    <asp:RadioButtonList ID="Basic_AllClients" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Clients</asp:ListItem>
      <asp:ListItem>Selected Clients</asp:ListItem>
    </asp:RadioButtonList>
    Selected clients <asp:TextBox ID="txtDiscrete1" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete1" runat="server" AlternateText="Select Items" /><br />
    Projects
    <asp:RadioButtonList ID="Basic_AllProjects" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Projects</asp:ListItem>
      <asp:ListItem>Selected Projects</asp:ListItem>
    </asp:RadioButtonList>
    Selected projects <asp:TextBox ID="txtDiscrete2" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete2" runat="server" AlternateText="Select Items" /><br />
    Managers
    <asp:RadioButtonList ID="Basic_AllManagers" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Managers</asp:ListItem>
      <asp:ListItem>Selected Managers</asp:ListItem>
    </asp:RadioButtonList>
    Selected managers <asp:TextBox ID="txtDiscrete3" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete3" runat="server" AlternateText="Select Items" /><br />
    Client groups
    <asp:RadioButtonList ID="Groups_AllClients" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Clients</asp:ListItem>
      <asp:ListItem>Selected Clients</asp:ListItem>
    </asp:RadioButtonList>
    Selected client groups <asp:TextBox ID="txtDiscrete4" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete4" runat="server" AlternateText="Select Items" /><br />
    Project groups
    <asp:RadioButtonList ID="Groups_AllProjects" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Projects</asp:ListItem>
      <asp:ListItem>Selected Projects</asp:ListItem>
    </asp:RadioButtonList>
    Selected project groups <asp:TextBox ID="txtDiscrete5" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete5" runat="server" AlternateText="Select Items" /><br />
    <asp:CheckBox ID="chkBalanceCheck" runat="server" Text="Only balances over an amount" /><br />
    Balance over <asp:TextBox ID="txtBalance" runat="server" /><br />
    <asp:CheckBox ID="ChkActiveClients" runat="server" AutoPostBack="True" Text="Active Clients" /><br />
    <asp:CheckBox ID="ChkActiveProjects" runat="server" AutoPostBack="True" Text="Active Projects" /><br />
    <asp:CheckBox ID="chkAging" runat="server" Text="Only invoices older than a number of days" /><br />
    Age over (days) <asp:TextBox ID="txtAging" runat="server" /><br />
    <asp:CheckBox ID="ChkInActiveClients" runat="server" AutoPostBack="True" Text="Inactive Clients" /><br />
    <asp:CheckBox ID="ChkInActiveProjects" runat="server" AutoPostBack="True" Text="Inactive Projects" /><br />
    <asp:Label ID="Label3" runat="server" Text="Message on statement" /> <asp:TextBox ID="txtMessageonStatement" runat="server" /><br />
    <asp:Panel ID="PnlStatementType_PC" runat="server" Visible="False">
      <div id="DivPnlStatementType_PC" runat="server"></div>
      <asp:DataGrid ID="gridStatements_PC" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn>
            <ItemTemplate>
              <asp:CheckBox ID="chkSel" runat="server" />
            </ItemTemplate>
          </asp:TemplateColumn>
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <asp:HiddenField ID="hdn_Reportname" runat="server" />
    <asp:HiddenField ID="otherfilters" runat="server" />
    <asp:HiddenField ID="advancedfilters" runat="server" />
    <asp:HiddenField ID="messageOnStatement" runat="server" />
    <asp:HiddenField ID="postback" runat="server" />
    <asp:HiddenField ID="imgSender" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnOnmouseout" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
