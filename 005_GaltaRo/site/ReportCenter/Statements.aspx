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
    <asp:Label ID="Label1" runat="server" />
    <asp:RadioButtonList ID="InvoiceDateFilters" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Dates</asp:ListItem>
      <asp:ListItem>As Of</asp:ListItem>
      <asp:ListItem>Date Range</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="cmbStatDate" runat="server" />
    <asp:DropDownList ID="cmbDateShortCuts" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">This Month</asp:ListItem>
      <asp:ListItem>This Quarter</asp:ListItem>
      <asp:ListItem>This Year</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>Last Quarter</asp:ListItem>
      <asp:ListItem>Last Year</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="lblFROM" runat="server" />
    <asp:TextBox ID="dateFrom1" runat="server" />
    <asp:Label ID="lblTO" runat="server" />
    <asp:TextBox ID="dateTo1" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:CheckBox ID="chkExclude" runat="server" AutoPostBack="True" />
    <asp:DropDownList ID="cmbDateShortCuts1" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">This Month</asp:ListItem>
      <asp:ListItem>This Quarter</asp:ListItem>
      <asp:ListItem>This Year</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>Last Quarter</asp:ListItem>
      <asp:ListItem>Last Year</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="lblFROM_EX" runat="server" />
    <asp:TextBox ID="dateFrom_EX" runat="server" />
    <asp:Label ID="lblTO_EX" runat="server" />
    <asp:TextBox ID="dateTo_EX" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:RadioButtonList ID="StatementType" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">Statement by Client</asp:ListItem>
      <asp:ListItem>Statement by Project</asp:ListItem>
      <asp:ListItem Value="optCustomStat">Custom Statement</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="cmbTemplates" runat="server" />
    <asp:ImageButton ID="imgbtnStatementTypes" runat="server" AlternateText="Select Statement Template" />
    <asp:Image ID="cmdBrowseReports" runat="server" />
    <asp:Panel ID="PnlStatementType" runat="server" />
    <div id="DivStatementType" runat="server"></div>
    <asp:DataGrid ID="gridStatementTypes" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="FriendlyName" HeaderText="Statement" />
        <asp:BoundColumn DataField="FileName" HeaderText="File" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="PanelTabs" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:LinkButton ID="btnBasic" runat="server" Text="Basic" />
    <asp:LinkButton ID="btnGroups" runat="server" Text="Groups" />
    <asp:RadioButtonList ID="Basic_AllClients" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Clients</asp:ListItem>
      <asp:ListItem>Selected Clients</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="txtDiscrete1" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete1" runat="server" AlternateText="Select Items" />
    <asp:RadioButtonList ID="Basic_AllProjects" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Projects</asp:ListItem>
      <asp:ListItem>Selected Projects</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="txtDiscrete2" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete2" runat="server" AlternateText="Select Items" />
    <asp:RadioButtonList ID="Basic_AllManagers" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Managers</asp:ListItem>
      <asp:ListItem>Selected Managers</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="txtDiscrete3" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete3" runat="server" AlternateText="Select Items" />
    <asp:RadioButtonList ID="Groups_AllClients" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Clients</asp:ListItem>
      <asp:ListItem>Selected Clients</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="txtDiscrete4" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete4" runat="server" AlternateText="Select Items" />
    <asp:RadioButtonList ID="Groups_AllProjects" runat="server" AutoPostBack="True">
      <asp:ListItem Selected="True">All Projects</asp:ListItem>
      <asp:ListItem>Selected Projects</asp:ListItem>
    </asp:RadioButtonList>
    <asp:TextBox ID="txtDiscrete5" runat="server" />
    <asp:ImageButton ID="imgtxtDiscrete5" runat="server" AlternateText="Select Items" />
    <asp:CheckBox ID="chkBalanceCheck" runat="server" />
    <asp:TextBox ID="txtBalance" runat="server" />
    <asp:CheckBox ID="ChkActiveClients" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="ChkActiveProjects" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkAging" runat="server" />
    <asp:TextBox ID="txtAging" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:CheckBox ID="ChkInActiveClients" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="ChkInActiveProjects" runat="server" AutoPostBack="True" />
    <asp:TextBox ID="txtMessageonStatement" runat="server" />
    <asp:Panel ID="PnlStatementType_PC" runat="server" />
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
