<%@ Page Inherits="WebSuite.ReportList" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Report List</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Image ID="imgCover" runat="server" />
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    </asp:Panel>
    <asp:DataGrid ID="gridReportList" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="ReportID" HeaderText="ID" />
        <asp:BoundColumn DataField="ReportName" HeaderText="Report Name" SortExpression="ReportName" />
        <asp:BoundColumn DataField="ReportFileName" HeaderText="Report File" SortExpression="ReportFileName" />
        <asp:BoundColumn DataField="ReportGroup" HeaderText="Group" SortExpression="ReportGroup" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlOther" runat="server">
      <asp:Label ID="Label5" runat="server" Text="Report Name" />
      <asp:TextBox ID="txtReportName" runat="server" />
      <asp:Label ID="Label1" runat="server" Text="Group" />
      <asp:TextBox ID="txtGroupName" runat="server" />
      <asp:Label ID="Label4" runat="server" Text="Report File" />
      <asp:TextBox ID="txtReportFile" runat="server" />
      <asp:Label ID="Label3" runat="server" />
      <asp:Button ID="cmdBrowse" runat="server" Text="Browse" />
      <asp:TextBox ID="Textbox1" runat="server" />
      <asp:FileUpload ID="FileUpload1" runat="server" />
      <asp:Label ID="Label2" runat="server" />
    </asp:Panel>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
  </form>
</body>
</html>
