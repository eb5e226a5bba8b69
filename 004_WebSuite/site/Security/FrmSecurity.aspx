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
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNss" runat="server" Text="Security Profiles" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Copy" />
    <asp:LinkButton ID="lnkReportSecurity" runat="server" Text="Report Security" />
    <asp:LinkButton ID="lnkReset" runat="server" Text="Reset" /><br />
    <asp:CheckBox ID="chkSelect" runat="server" AutoPostBack="True" Text="Select all rights" /><br />
    <asp:Panel ID="mainDiv" runat="server">
    <asp:Panel ID="PanelMain" runat="server" />
    <asp:LinkButton ID="LnkBtn1" runat="server" Text="Refresh" /><br />
    <asp:Label ID="lblEmployee" runat="server" />
    <asp:TextBox ID="txtEmployee" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgList" runat="server" /><br />
    <asp:Label ID="lblShow" runat="server" Text="Show" />
    <asp:DropDownList ID="ddShowList" runat="server" AutoPostBack="True"><asp:ListItem>Security Profiles</asp:ListItem><asp:ListItem>Employee</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chkSecurity" runat="server" Text="Security on" /><br />
    <asp:Label ID="lblPassword" runat="server" Text="Password" />
    <asp:TextBox ID="txtPassword" runat="server" /><br />
    <asp:Label ID="lblReType" runat="server" Text="Retype password" />
    <asp:TextBox ID="txtReType" runat="server" /><br />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change Password" /><br />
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
    </asp:Panel>
    <asp:Panel ID="pnlTemplateName" runat="server" Visible="False">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="Label36" runat="server" Text="Profile name" />
    <asp:TextBox ID="txtTemplateName" runat="server" /><br />
    <asp:ImageButton ID="cmdTemplateNameOk" runat="server" AlternateText="OK" />
    <asp:LinkButton ID="lnkTemplateNameOk" runat="server" Text="OK" />
    <asp:ImageButton ID="cmdTemplateNameCancel" runat="server" AlternateText="Cancel" />
    <asp:LinkButton ID="lnkTemplateNameCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="conformationPanel" runat="server" style="display:none">
    <asp:Label ID="lblconformationText" runat="server" Text="Would you like to update the security of the users who have this profile too?" /><br />
    <asp:Button ID="btnYes" runat="server" Text="Yes" />
    <asp:Button ID="btnNo" runat="server" Text="No" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:HiddenField ID="hddChangeUserSecurity" runat="server" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="HiddenField3" runat="server" />
    <asp:HiddenField ID="HiddenField4" runat="server" />
    <asp:HiddenField ID="hdnPasswordStrengthResult" runat="server" />
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
  </form>
</body>
</html>
