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
    <asp:Panel ID="pnlProjJournal1" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkLinkFile" runat="server" Text="LinkFile" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:Label ID="Label8" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:Panel ID="PnlProjCtlFilters" runat="server" />
    <asp:TextBox ID="txtProjectID" runat="server" />
    <asp:CheckBox ID="chkActiveJournals" runat="server" AutoPostBack="True" />
    <asp:ListBox ID="lstReporttypes" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:TextBox ID="txtJournalNotes" runat="server" />
    <asp:Label ID="lblJournalNotes" runat="server" />
    <asp:CheckBox ID="chkEditJournalActive" runat="server" />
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
    <asp:Panel ID="pnlNewProjJoornal" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:LinkButton ID="lnkNewJournalHelp" runat="server" Text="NewJournalHelp" />
    <asp:LinkButton ID="lnkNewLinkFile" runat="server" Text="NewLinkFile" />
    <asp:LinkButton ID="lnkNewJournalSave" runat="server" Text="NewJournalSave" />
    <asp:LinkButton ID="lnkNewJournalClose" runat="server" Text="NewJournalClose" />
    <asp:Panel ID="panel2" runat="server" />
    <asp:Label ID="lblDate" runat="server" />
    <asp:TextBox ID="txtJournalDate" runat="server" />
    <asp:Label ID="lblType" runat="server" />
    <asp:Label ID="lblProjID" runat="server" />
    <asp:TextBox ID="txtProjID" runat="server" />
    <asp:Image ID="lstNewProjID" runat="server" />
    <asp:Label ID="lblEmployee" runat="server" />
    <asp:Label ID="txtEmployee" runat="server" />
    <asp:Panel ID="Panel4" runat="server" />
    <asp:TextBox ID="txtNewJournalNote" runat="server" />
    <asp:Label ID="lblJournalNote" runat="server" />
    <asp:CheckBox ID="chkNewJournalActive" runat="server" />
    <asp:DropDownList ID="ddJournalType" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <input type="hidden" id="Hidden2" value="0" />
  </form>
</body>
</html>
