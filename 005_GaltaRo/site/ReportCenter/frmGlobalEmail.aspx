<%@ Page AutoEventWireup="false" Inherits="GaltaRo.GlobalEmail" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title>
  <script type="text/javascript" src="../_JSScript/ReportCenter.js"></script>
</head>
<body>
  <div id="LoadingDivC"></div>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
    <asp:LinkButton ID="lnkAttach" runat="server" Text="Attach" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" /><br />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblTo" runat="server" Text="To" /> <asp:TextBox ID="txtTo" runat="server" /><br />
    <asp:Label ID="lblCC" runat="server" Text="CC" /> <asp:TextBox ID="txtCC" runat="server" /><br />
    <asp:Label ID="lblBCC" runat="server" Text="BCC" /> <asp:TextBox ID="txtBCC" runat="server" /><br />
    <asp:Label ID="lblSubject" runat="server" Text="Subject" /> <asp:TextBox ID="txtSubject" runat="server" /><br />
    Message <asp:TextBox ID="txtMessage" runat="server" /><br />
    <asp:Label ID="lblAttachment" runat="server" Text="Attachment" /> <asp:TextBox ID="txtAttachment" runat="server" />
    <asp:Label ID="lblAttachmentHyperLinked" runat="server" /><br />
    <asp:Panel ID="pnlUserAttachments" runat="server" />
    <asp:HiddenField ID="AttachmentTempName" runat="server" />
    <asp:HiddenField ID="DynamicCheckBoxState" runat="server" />
    <asp:HiddenField ID="hdnChangeInMailMsg" runat="server" />
  </form>
</body>
</html>
