<%@ Page AutoEventWireup="false" Inherits="WebSuiteAdmin.frmNewdatabase" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Web Suite - Company Database</title>
</head>
<body>
  <asp:Label ID="lblVersion" runat="server" />
  <asp:HyperLink ID="Hyperlink1" runat="server" NavigateUrl="frmStartupOptions.aspx" Text="Company File Options" />
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlLogin" runat="server">
      <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="lblCaption" runat="server" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      </asp:Panel>
      <p><asp:Label ID="lblDBName" runat="server" AssociatedControlID="txtDatabaseName" Text="Database name" />
        <asp:TextBox ID="txtDatabaseName" runat="server" />
        <asp:Image ID="cmdBrowse" runat="server" AlternateText="Browse" /></p>
      <p><asp:Label ID="lblPassword" runat="server" AssociatedControlID="txtPassword" Text="Password" />
        <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
      <p><asp:Label ID="lblCompanyName" runat="server" AssociatedControlID="txtCompanyName" Text="Company name" />
        <asp:TextBox ID="txtCompanyName" runat="server" /></p>
      <fieldset id="fsSQLServer" runat="server">
        <asp:Panel ID="pnlSQLServer" runat="server">
          <p><asp:Label ID="lblServerName" runat="server" AssociatedControlID="txtSQLServerName" Text="SQL Server name" />
            <asp:TextBox ID="txtSQLServerName" runat="server" /></p>
          <p><asp:Label ID="lblSQLUserID" runat="server" AssociatedControlID="txtSQLUserID" Text="User ID" />
            <asp:TextBox ID="txtSQLUserID" runat="server" /></p>
          <p><asp:Label ID="lblSQLPassword" runat="server" AssociatedControlID="txtSQLPassword" Text="Password" />
            <asp:TextBox ID="txtSQLPassword" runat="server" TextMode="Password" /></p>
          <asp:CheckBox ID="chkUseWinAuth" runat="server" Text="Use Windows authentication" />
          <asp:CheckBox ID="chkSQLDB" runat="server" AutoPostBack="true" Text="SQL Server database" />
        </asp:Panel>
      </fieldset>
      <p><asp:Label ID="lblTips" runat="server" /></p>
      <p><asp:Label ID="txtMessage" runat="server" /></p>
      <fieldset id="fsFileAttachment" runat="server">
        <asp:Panel ID="pnlFileAttachment" runat="server">
          <asp:Label ID="lblFileAttachment" runat="server" AssociatedControlID="txtFileAttachment" Text="File attachment folder" />
          <asp:TextBox ID="txtFileAttachment" runat="server" />
          <asp:Image ID="cmdBrowseFileLink" runat="server" AlternateText="Browse" />
        </asp:Panel>
      </fieldset>
      <fieldset id="fsReportsLocation" runat="server">
        <asp:Panel ID="pnlReportsLocation" runat="server">
          <p><asp:Label ID="lblReportsLocation" runat="server" AssociatedControlID="txtReportsLocation" Text="Reports folder" />
            <asp:TextBox ID="txtReportsLocation" runat="server" />
            <asp:Image ID="cmdBrowseReports" runat="server" AlternateText="Browse" /></p>
          <p><asp:Label ID="lblInvoicesLocation" runat="server" AssociatedControlID="txtInvoicesLocation" Text="Invoices folder" />
            <asp:TextBox ID="txtInvoicesLocation" runat="server" />
            <asp:Image ID="cmdBrowseInvoices" runat="server" AlternateText="Browse" /></p>
        </asp:Panel>
      </fieldset>
      <fieldset id="fsLogFile" runat="server">
        <asp:Panel ID="pnlLogFile" runat="server">
          <asp:CheckBox ID="chkLogPath" runat="server" Text="Log events" />
          <asp:Label ID="lblLogPath" runat="server" AssociatedControlID="txtLogPath" Text="Log folder" />
          <asp:TextBox ID="txtLogPath" runat="server" />
          <asp:Image ID="cmdBrowseLogPath" runat="server" AlternateText="Browse" />
        </asp:Panel>
      </fieldset>
      <asp:CheckBox ID="chkMigratePreviousFilterSettings" runat="server" Text="Migrate previous filter settings" />
      <div id="toolbar2" runat="server">
        <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
        <asp:Button ID="cmdOK" runat="server" Text="OK" />
      </div>
    </asp:Panel>
  </form>
</body>
</html>
