<%@ Page AutoEventWireup="false" Inherits="WebSuite.ProjectClone" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Project Clone</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlClone" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Clone Project:" /> <asp:TextBox ID="txtProjClone" runat="server" /><asp:Image ID="imgList" runat="server" /><br />
      <asp:Label ID="Label2" runat="server" Text="New Project ID:" /> <asp:TextBox ID="txtCloneID" runat="server" /><br />
      <asp:Label ID="Label3" runat="server" Text="Project Code:" /> <asp:TextBox ID="txtCloneCode" runat="server" /><br />
      <asp:Label ID="Label4" runat="server" Text="Phase:" /> <asp:TextBox ID="txtClonePhase" runat="server" /><br />
      <asp:Label ID="Label5" runat="server" Text="Description:" /> <asp:TextBox ID="txtCloneDescrpt" runat="server" /><br />
      <asp:Label ID="lblSetting" runat="server" Text="Clone:" /> <asp:CheckBoxList ID="chklistProjectCloneSetting" runat="server"><asp:ListItem>Project Data and Phases</asp:ListItem><asp:ListItem>Group Associations</asp:ListItem><asp:ListItem>Time and Expense Defaults</asp:ListItem><asp:ListItem>To-Do Items</asp:ListItem><asp:ListItem>Project Control</asp:ListItem><asp:ListItem>Resource Allocations</asp:ListItem><asp:ListItem>Project Memo</asp:ListItem><asp:ListItem>Invoice and Statement File Paths</asp:ListItem><asp:ListItem>Accounts</asp:ListItem><asp:ListItem>Class</asp:ListItem></asp:CheckBoxList><br />
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
</form>
</body>
</html>
