<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectCenter_frmProjCenterJournal" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title id="title1" runat="server"></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:HiddenField ID="HiddenMultiProjectCountField" runat="server" />
    <asp:Panel ID="pnlProjJournal1" runat="server">
      <asp:Panel ID="pnlBottom" runat="server">
        <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
        <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
        <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
        <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
        <asp:LinkButton ID="lnkProjJournalEmp" runat="server" Text="Print Project Journal By Employee" />
        <asp:LinkButton ID="lnkProjJournalProject" runat="server" Text="Print Project Journal By Project" />
        <asp:LinkButton ID="lnkProjJournalType" runat="server" Text="Print Project Journal By Type" />
        <asp:LinkButton ID="lnkLinkFile" runat="server" Text="Link File" />
        <asp:LinkButton ID="lnkAddJournalCategory" runat="server" Text="Add Journal Category" /><br />
        <asp:Label ID="Label2" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
      </asp:Panel>
      <asp:Panel ID="PnlProjCtlFilters" runat="server">
        <asp:Label ID="lblViewBy" runat="server" Text="View By:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True" /><br />
        <asp:Label ID="lblProjectID" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProjectID" runat="server" AutoPostBack="True" /><asp:Image ID="lstProjID" runat="server" /><br />
        <asp:CheckBox ID="chkShowChildProjectNotes" runat="server" AutoPostBack="True" Text="Show notes of the phases" /><br />
        <asp:Label ID="lblPeriod" runat="server" Text="Period:" /> <asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="True">
      <asp:ListItem>This Month</asp:ListItem>
      <asp:ListItem>Last Month</asp:ListItem>
      <asp:ListItem>As of Last Month</asp:ListItem>
      <asp:ListItem>All</asp:ListItem>
      <asp:ListItem>Custom</asp:ListItem>
    </asp:DropDownList><br />
        <asp:CheckBox ID="chkActiveJournals" runat="server" AutoPostBack="True" Text="Active journals only" /><br />
        <asp:Panel ID="pnlFromTo" runat="server">
          <asp:Label ID="lblFrom" runat="server" Text="From:" /> <asp:TextBox ID="txtDateFrom" runat="server" /><br />
          <asp:Label ID="lblTo" runat="server" Text="To:" /> <asp:TextBox ID="txtDateTo" runat="server" /><br />
        </asp:Panel>
        <asp:Panel ID="PanList" runat="server">
          Projects: <asp:TextBox ID="txtMultiProjectIDS" runat="server" /><asp:ImageButton ID="Image1" runat="server" AlternateText="List" />
          <asp:Panel ID="PanListProject" runat="server">
            <asp:DataGrid ID="gridProjectList" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:CheckBox ID="chkSelect" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="ID" />
        <asp:BoundColumn DataField="ID" HeaderText="Name" />
      </Columns>
    </asp:DataGrid>
          </asp:Panel>
        </asp:Panel>
      </asp:Panel>
      <asp:DataGrid ID="grdProjectJournal" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="JournalID" Visible="False" />
        <asp:BoundColumn DataField="Notes" HeaderText="Notes" SortExpression="Notes" />
        <asp:BoundColumn DataField="jDate" HeaderText="Date" SortExpression="jDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID:" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="Description" HeaderText="Type" SortExpression="Description" />
        <asp:TemplateColumn HeaderText="Active">
          <ItemTemplate>
            <asp:CheckBox ID="chkActive" runat="server" Enabled="False" Checked='<%# Convert.ToInt32(Eval("Status")) != 0 %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
      <asp:Panel ID="Panel3" runat="server">
        <asp:Label ID="lblJournalNotes" runat="server" Text="Journal Notes:" /> <asp:TextBox ID="txtJournalNotes" runat="server" TextMode="MultiLine" /><br />
        <asp:CheckBox ID="chkEditJournalActive" runat="server" Text="Active" />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlNewProjJoornal" runat="server" Visible="False">
      <asp:Panel ID="Panel1" runat="server">
        <asp:LinkButton ID="lnkNewJournalHelp" runat="server" Text="Help" />
        <asp:LinkButton ID="lnkNewLinkFile" runat="server" Text="Link File" />
        <asp:LinkButton ID="lnkNewJournalSave" runat="server" Text="Save" />
        <asp:LinkButton ID="lnkNewJournalClose" runat="server" Text="Close" />
      </asp:Panel>
      <asp:Panel ID="panel2" runat="server">
        <asp:Label ID="lblDate" runat="server" Text="Date:" /> <asp:TextBox ID="txtNewDate" runat="server" /><br />
        <asp:Label ID="lblType" runat="server" Text="Type:" /> <asp:DropDownList ID="ddJournalType" runat="server" /><br />
        <asp:Label ID="lblProjID" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProjID" runat="server" /><asp:Image ID="lstNewProjID" runat="server" /><br />
        <asp:Label ID="lblEmployee" runat="server" Text="Employee ID:" /> <asp:Label ID="txtEmployee" runat="server" /><br />
        <asp:CheckBox ID="chkNewJournalActive" runat="server" Checked="True" Text="Active" />
      </asp:Panel>
      <asp:Panel ID="Panel4" runat="server">
        <asp:Label ID="lblJournalNote" runat="server" Text="Journal Note:" /> <asp:TextBox ID="txtNewJournalNote" runat="server" TextMode="MultiLine" />
      </asp:Panel>
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="Hidden2" value="0" />
</form>
</body>
</html>
