<%@ Page AutoEventWireup="false" Inherits="WebSuite.Collection_Journal" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title id="title1" runat="server"></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:HiddenField ID="HiddenMultiProjectCountField" runat="server" />
    <asp:Panel ID="pnlProjJournal1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkLinkFile" runat="server" Text="Link File" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:Label ID="Label8" runat="server" Text="Rows" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    </asp:Panel>
    <asp:Panel ID="PnlProjCtlFilters" runat="server">
    Project ID <asp:TextBox ID="txtProjectID" runat="server" /><br />
    <asp:CheckBox ID="chkActiveJournals" runat="server" AutoPostBack="True" Text="Active Only" /><br />
    Reports <asp:ListBox ID="lstReporttypes" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="Panel3" runat="server">
    <asp:Label ID="lblJournalNotes" runat="server" Text="Notes" />
    <asp:TextBox ID="txtJournalNotes" runat="server" /><br />
    <asp:CheckBox ID="chkEditJournalActive" runat="server" Text="Active" /><br />
    </asp:Panel>
    <asp:DataGrid ID="grdProjectJournal" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="JournalID" Visible="False" />
        <asp:BoundColumn DataField="Notes" HeaderText="Notes" SortExpression="Notes" />
        <asp:BoundColumn DataField="jDate" HeaderText="Date" SortExpression="jDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID:" SortExpression="EmployeeID" />
        <asp:BoundColumn HeaderText="Type" />
        <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Enabled="False" Checked='<%# Convert.ToInt32(Eval("Status")) != 0 %>' /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="pnlNewProjJoornal" runat="server" Visible="False">
    <asp:Panel ID="Panel1" runat="server">
    <asp:LinkButton ID="lnkNewJournalHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkNewLinkFile" runat="server" Text="Link File" />
    <asp:LinkButton ID="lnkNewJournalSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNewJournalClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="panel2" runat="server">
    <asp:Label ID="lblDate" runat="server" Text="Date" />
    <asp:TextBox ID="txtJournalDate" runat="server" /><br />
    <asp:Label ID="lblType" runat="server" Text="Type" />
    <asp:DropDownList ID="ddJournalType" runat="server" /><br />
    <asp:Label ID="lblProjID" runat="server" />
    <asp:TextBox ID="txtProjID" runat="server" />
    <asp:Image ID="lstNewProjID" runat="server" /><br />
    <asp:Label ID="lblEmployee" runat="server" />
    <asp:Label ID="txtEmployee" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="Panel4" runat="server">
    <asp:Label ID="lblJournalNote" runat="server" Text="Note" />
    <asp:TextBox ID="txtNewJournalNote" runat="server" /><br />
    <asp:CheckBox ID="chkNewJournalActive" runat="server" Text="Active" /><br />
    </asp:Panel>
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="Hidden2" value="0" />
  </form>
</body>
</html>
