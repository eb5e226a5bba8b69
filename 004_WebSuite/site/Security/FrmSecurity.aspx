<%@ Page Inherits="WebSuite.Security" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="lnkNss" runat="server" Text="lnkNss" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="lnkClone" />
    <asp:LinkButton ID="lnkReportSecurity" runat="server" Text="lnkReportSecurity" />
    <asp:LinkButton ID="lnkReset" runat="server" Text="lnkReset" />
    <asp:CheckBox ID="chkSelect" runat="server" AutoPostBack="True" />
    <asp:Panel ID="mainDiv" runat="server" />
    <asp:Panel ID="PanelMain" runat="server" />
    <asp:LinkButton ID="LnkBtn1" runat="server" Text="LnkBtn1" />
    <asp:Label ID="lblEmployee" runat="server" />
    <asp:TextBox ID="txtEmployee" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgList" runat="server" />
    <asp:Label ID="lblShow" runat="server" />
    <asp:DropDownList ID="ddShowList" runat="server" AutoPostBack="True"><asp:ListItem>Security Profiles</asp:ListItem><asp:ListItem>Employee</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkSecurity" runat="server" />
    <asp:Label ID="lblReType" runat="server" />
    <asp:Label ID="lblPassword" runat="server" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="lnkChange" />
    <asp:TextBox ID="txtReType" runat="server" />
    <asp:TextBox ID="txtPassword" runat="server" />
    <div id="divTest" runat="server"></div>
    <asp:DataGrid ID="GrdModule" runat="server" AutoGenerateColumns="False" AllowSorting="True">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="MODID" HeaderText="ID" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CheckBox1" runat="server" Checked='<%# Eval("Rights") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="MODNAME" HeaderText="Module" SortExpression="MODNAME" />
      </Columns>
    </asp:DataGrid>
    <asp:GridView ID="grdAccessName" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateField><ItemTemplate><asp:CheckBox ID="CheckBox2" runat="server" Checked='<%# Eval("Rights") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="CAPTION" HeaderText="Access" />
      </Columns>
    </asp:GridView>
    <asp:Panel ID="pnlTemplateName" runat="server" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:ImageButton ID="cmdTemplateNameOk" runat="server" AlternateText="TemplateNameOk" />
    <asp:LinkButton ID="lnkTemplateNameOk" runat="server" Text="lnkTemplateNameOk" />
    <asp:ImageButton ID="cmdTemplateNameCancel" runat="server" AlternateText="TemplateNameCancel" />
    <asp:LinkButton ID="lnkTemplateNameCancel" runat="server" Text="lnkTemplateNameCancel" />
    <asp:TextBox ID="txtTemplateName" runat="server" />
    <asp:Label ID="Label36" runat="server" />
    <asp:Panel ID="conformationPanel" runat="server" />
    <asp:Label ID="lblconformationText" runat="server" />
    <asp:Button ID="btnYes" runat="server" Text="btnYes" />
    <asp:Button ID="btnNo" runat="server" Text="btnNo" />
    <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
    <asp:HiddenField ID="hddChangeUserSecurity" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="HiddenField3" runat="server" />
    <asp:HiddenField ID="HiddenField4" runat="server" />
    <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
  </form>
</body>
</html>
