<%@ Page Inherits="WebSuite.FileAttach_FileAttach" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>File Attachments</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server" enctype="multipart/form-data">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkAddLink" runat="server" Text="Add Link" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="pnlAttachFile" runat="server">
      <input type="file" id="myFile" runat="server" />
      <asp:Panel ID="pnlWait" runat="server">
        <asp:Label ID="lblUploadStatus" runat="server" />
        <asp:Label ID="lblWaitStatus" runat="server" Text="Uploading... Please wait." />
      </asp:Panel>
      <asp:Button ID="cmdAttach" runat="server" Text="Attach" />
    </asp:Panel>
    <asp:GridView ID="gridFileAttach" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:TemplateField HeaderText="File" SortExpression="FileName"><ItemTemplate><asp:HyperLink ID="FileLink" runat="server" Text='<%# Eval("FileName") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="Location" HeaderText="Location" SortExpression="Location" />
        <asp:TemplateField HeaderText="Description" SortExpression="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="LastUpdated" HeaderText="Last Updated" SortExpression="LastUpdated" />
        <asp:BoundField DataField="LinkedFileID" HeaderText="ID" />
        <asp:BoundField DataField="LinkedRecordID" HeaderText="Record" />
        <asp:BoundField DataField="EntryType" HeaderText="Type" />
        <asp:BoundField DataField="FileURL" HeaderText="URL" />
        <asp:BoundField DataField="IsDirty" HeaderText="Changed" />
        <asp:CommandField ShowSelectButton="True" SelectText="Save" />
        <asp:CommandField ShowDeleteButton="True" />
      </Columns>
    </asp:GridView>
    <asp:Label ID="lblWarning" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
  </form>
</body>
</html>
