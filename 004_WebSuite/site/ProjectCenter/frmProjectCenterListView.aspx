<%@ Page Inherits="WebSuite.ProjectCenter_frmProjectCenterListView" AutoEventWireup="false" %>
<%@ Register Assembly="Stubs" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title></title>
  <style type="text/css">.hiddenColumn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <br />Find: <asp:TextBox ID="txtFind" runat="server" />
    <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
    <br /><asp:Label ID="Label3" runat="server" Text="Rows:" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" Text="Show Active Only" /><br />
    Managers: <asp:TextBox ID="txtSelectEmp" runat="server" />
    <asp:ImageButton ID="imgbtn_filtermanagers" runat="server" AlternateText="Managers" />
    <asp:RadioButtonList ID="test" runat="server" />
    <asp:Panel ID="PanEmp" runat="server">
      <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn>
            <HeaderTemplate>
              <asp:CheckBox ID="chkSelectHeader" runat="server" />
            </HeaderTemplate>
            <ItemTemplate>
              <asp:CheckBox ID="chkSelect" runat="server" />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:BoundColumn DataField="ID" HeaderText="ID" />
          <asp:BoundColumn DataField="Manager Name" HeaderText="Manager Name" />
          <asp:BoundColumn DataField="Projects" HeaderText="Projects" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" Enabled="False" ImageUrl="~/Theme/CustomImages/tblank.gif" AlternateText="+" />
<asp:DataGrid ID="projGridChild1" runat="server" AutoGenerateColumns="False" OnItemCommand="HprojGridChild_ItemCommand" OnItemDataBound="HprojGridChild_ItemDataBound" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
  <Columns>
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" Enabled="False" ImageUrl="~/Theme/CustomImages/tblank.gif" AlternateText="+" /><asp:DataGrid ID="projGridChild2" runat="server" AutoGenerateColumns="False" OnItemCommand="HprojGridChild_ItemCommand" OnItemDataBound="HprojGridChild2_ItemDataBound" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
  <Columns>
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" Enabled="False" ImageUrl="~/Theme/CustomImages/tblank.gif" AlternateText="+" /><asp:DataGrid ID="projGridChild3" runat="server" AutoGenerateColumns="False" OnItemCommand="HprojGridChild_ItemCommand" OnItemDataBound="HprojGridChild3_ItemDataBound">
  <Columns>
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" Enabled="False" ImageUrl="~/Theme/CustomImages/tblank.gif" AlternateText="+" /></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" AlternateText="!" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
    <asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:HyperLink ID="lnkDetails" runat="server" Text='<%# Eval("ProjectName") %>' NavigateUrl='<%# "frmProjectCenterDetailsView.aspx?ProjectID=" + Server.UrlEncode(Eval("ProjectID").ToString()) %>' /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
    <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" />
    <asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>' /><asp:LinkButton ID="lnkUpdateCP" runat="server" CommandName="UPDATE" Text="Update" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
    <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" />
  </Columns>
</asp:DataGrid></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" AlternateText="!" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
    <asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:HyperLink ID="lnkDetails" runat="server" Text='<%# Eval("ProjectName") %>' NavigateUrl='<%# "frmProjectCenterDetailsView.aspx?ProjectID=" + Server.UrlEncode(Eval("ProjectID").ToString()) %>' /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
    <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" />
    <asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>' /><asp:LinkButton ID="lnkUpdateCP" runat="server" CommandName="UPDATE" Text="Update" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
    <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" />
  </Columns>
</asp:DataGrid></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" AlternateText="!" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
    <asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:HyperLink ID="lnkDetails" runat="server" Text='<%# Eval("ProjectName") %>' NavigateUrl='<%# "frmProjectCenterDetailsView.aspx?ProjectID=" + Server.UrlEncode(Eval("ProjectID").ToString()) %>' /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
    <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" />
    <asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>' /><asp:LinkButton ID="lnkUpdateCP" runat="server" CommandName="UPDATE" Text="Update" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
    <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" />
  </Columns>
</asp:DataGrid>
        </ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn>
          <HeaderTemplate><asp:RadioButtonList ID="rbl" runat="server" AutoPostBack="True" RepeatDirection="Horizontal" OnSelectedIndexChanged="rbl_rbllHeaderText"><asp:ListItem Value="Profit">Profit</asp:ListItem><asp:ListItem Value="Budget">Budget</asp:ListItem><asp:ListItem Value="Contract">Contract</asp:ListItem></asp:RadioButtonList></HeaderTemplate>
          <ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" AlternateText="!" /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="Project.ProjectID" />
        <asp:TemplateColumn HeaderText="Name" SortExpression="Project.ProjectName"><ItemTemplate><asp:HyperLink ID="lnkDetails" runat="server" Text='<%# Eval("ProjectName") %>' NavigateUrl='<%# "frmProjectCenterDetailsView.aspx?ProjectID=" + Server.UrlEncode(Eval("ProjectID").ToString()) + "&pRowindex=" + Container.ItemIndex + "&RowIndexForSelection=" + (Container.ItemIndex + 1) + "&CurrentPageNo=" + gridProject.CurrentPageIndex %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ClientID" HeaderText="Client" SortExpression="Project.ClientID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" SortExpression="Project.EmployeeID" />
        <asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>' /><asp:LinkButton ID="lnkUpdateCP" runat="server" CommandName="UPDATE" Text="Update" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" SortExpression="Project.ProjectStatus" />
        <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" SortExpression="Project.LastUpdated" />
      </Columns>
    </asp:DataGrid>
    </asp:Panel>
    <asp:Table ID="Table2" runat="server" />
    <asp:Label ID="lbl_earnedvalue" runat="server" Text="Earned Value" />
    <asp:Chart ID="cht_EVGridProjects" runat="server">
      <ChartAreas><asp:ChartArea Name="MainChartArea" /></ChartAreas>
      <Series><asp:Series Name="Actual Cost" ChartType="Line"><Points><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /></Points></asp:Series><asp:Series Name="Earned Value Actual" ChartType="Line"><Points><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /></Points></asp:Series><asp:Series Name="Earned Value" ChartType="Line"><Points><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /><asp:DataPoint /></Points></asp:Series></Series>
    </asp:Chart>
    <asp:Label ID="lblmsgCount" runat="server" />
    <asp:Label ID="view_message" runat="server" />
    <asp:DataGrid ID="gridMessage" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="MessageDate" HeaderText="Date" SortExpression="MessageDate" />
        <asp:BoundColumn DataField="MessageFrom" HeaderText="From" SortExpression="MessageFrom" />
        <asp:HyperLinkColumn DataTextField="Message" DataNavigateUrlField="MessageID" DataNavigateUrlFormatString="../Message/MessageView.aspx?MessageID={0}&amp;DeleteStatus=2" HeaderText="Message" SortExpression="Message" />
      </Columns>
    </asp:DataGrid>
    <asp:Label ID="lblReminderContent" runat="server" />
    <asp:Label ID="lbldolistCount" runat="server" />
    <asp:DataGrid ID="gridToDoLists" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="20">
      <Columns>
        <asp:BoundColumn DataField="ToDoID" Visible="False" />
        <asp:BoundColumn DataField="TaskNumber" HeaderText="#" SortExpression="TaskNumber" />
        <asp:BoundColumn DataField="Subject" HeaderText="Subject" SortExpression="Subject" />
        <asp:BoundColumn DataField="LinkedRecordID" HeaderText="Project ID" SortExpression="LinkedRecordID" />
        <asp:BoundColumn DataField="AssignedTo" HeaderText="Assigned To" SortExpression="AssignedTo" />
        <asp:BoundColumn DataField="StartDate" HeaderText="Start" SortExpression="StartDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EndDate" HeaderText="End" SortExpression="EndDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Priority" HeaderText="Priority" SortExpression="Priority" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="Hidden3" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
    <asp:HiddenField ID="hdnAllocateGrid" runat="server" />
    <asp:HiddenField ID="postback" runat="server" />
    <asp:HiddenField ID="hdnMore" runat="server" />
    <asp:HiddenField ID="hdn_messages" runat="server" />
    <asp:HiddenField ID="hdn_reminders" runat="server" />
    <asp:HiddenField ID="hdn_todolist" runat="server" />
    <asp:HiddenField ID="hdnoptions" runat="server" />
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
