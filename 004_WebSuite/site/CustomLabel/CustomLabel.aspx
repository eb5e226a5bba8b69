<%@ Page Inherits="WebSuite.CustomLabel" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Custom Labels</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblMsg" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:HiddenField ID="hidoprstatus" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:Label ID="Label2" runat="server" Text="Caption" />
    <asp:TextBox ID="txtcaption" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Mask" />
    <asp:DropDownList ID="cmbMask" runat="server" /><br />
    Custom mask
    <asp:TextBox ID="txtMask" runat="server" /><br />
    <asp:Label ID="Label1" runat="server" Text="Data type" />
    <asp:DropDownList ID="cmbDataType" runat="server" /><br />
    Size
    <asp:TextBox ID="txtSize" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" Text="Input type" />
    <asp:DropDownList ID="cmbUIType" runat="server"><asp:ListItem Value="TextBox">Text Box</asp:ListItem><asp:ListItem Value="ddListAuto">Auto List</asp:ListItem><asp:ListItem Value="ddListCustom">Custom List</asp:ListItem><asp:ListItem Value="Date">Date</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label11" runat="server" Text="Custom list" />
    <asp:DropDownList ID="cmbCustomList" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:LinkButton ID="lnkAddNewList" runat="server" Text="Add New List" /><br />
    <asp:Panel ID="pnlTreeview" runat="server" />
    <asp:TreeView ID="trvCustomLabel" runat="server">
      <Nodes>
        <asp:TreeNode Text="Custom Label" Value="Custom Label"><asp:TreeNode Text="Client" Value="Client"><asp:TreeNode Text="Other1" Value="Custom1" /><asp:TreeNode Text="Other2" Value="Custom2" /><asp:TreeNode Text="Other3" Value="Custom3" /><asp:TreeNode Text="Other4" Value="Custom4" /><asp:TreeNode Text="Other5" Value="Custom5" /><asp:TreeNode Text="Phone" Value="Phone" /><asp:TreeNode Text="Fax" Value="Fax" /><asp:TreeNode Text="State" Value="State" /><asp:TreeNode Text="Zip" Value="Zip" /><asp:TreeNode Text="FedID Label" Value="FedID Label" /></asp:TreeNode><asp:TreeNode Text="Employee" Value="Employee"><asp:TreeNode Text="Other1" Value="Custom1" /><asp:TreeNode Text="Other2" Value="Custom2" /><asp:TreeNode Text="Other3" Value="Custom3" /><asp:TreeNode Text="Other4" Value="Custom4" /><asp:TreeNode Text="Other5" Value="Custom5" /><asp:TreeNode Text="Phone" Value="Phone" /><asp:TreeNode Text="Fax" Value="Fax" /><asp:TreeNode Text="State" Value="State" /><asp:TreeNode Text="Zip" Value="Zip" /><asp:TreeNode Text="SSN Label" Value="SSN Label" /></asp:TreeNode><asp:TreeNode Text="Vendor" Value="Vendor"><asp:TreeNode Text="Other1" Value="Custom1" /><asp:TreeNode Text="Other2" Value="Custom2" /><asp:TreeNode Text="Other3" Value="Custom3" /><asp:TreeNode Text="Other4" Value="Custom4" /><asp:TreeNode Text="Other5" Value="Custom5" /><asp:TreeNode Text="Phone" Value="Phone" /><asp:TreeNode Text="Fax" Value="Fax" /><asp:TreeNode Text="State" Value="State" /><asp:TreeNode Text="Zip" Value="Zip" /></asp:TreeNode><asp:TreeNode Text="Project" Value="Project"><asp:TreeNode Text="Other1" Value="Custom1" /><asp:TreeNode Text="Other2" Value="Custom2" /><asp:TreeNode Text="Other3" Value="Custom3" /><asp:TreeNode Text="Other4" Value="Custom4" /><asp:TreeNode Text="Other5" Value="Custom5" /><asp:TreeNode Text="Other6" Value="Custom6" /><asp:TreeNode Text="Other7" Value="Custom7" /><asp:TreeNode Text="State" Value="State" /><asp:TreeNode Text="Zip" Value="Zip" /></asp:TreeNode><asp:TreeNode Text="Activity" Value="Activity"><asp:TreeNode Text="Other1" Value="Custom1" /><asp:TreeNode Text="Other2" Value="Custom2" /><asp:TreeNode Text="Other3" Value="Custom3" /><asp:TreeNode Text="Other4" Value="Custom4" /><asp:TreeNode Text="Other5" Value="Custom5" /><asp:TreeNode Text="Other6" Value="Custom6" /></asp:TreeNode><asp:TreeNode Text="Expense" Value="Expense"><asp:TreeNode Text="Other1" Value="Custom1" /><asp:TreeNode Text="Other2" Value="Custom2" /><asp:TreeNode Text="Other3" Value="Custom3" /><asp:TreeNode Text="Other4" Value="Custom4" /><asp:TreeNode Text="Other5" Value="Custom5" /><asp:TreeNode Text="Other6" Value="Custom6" /></asp:TreeNode><asp:TreeNode Text="Company" Value="Company"><asp:TreeNode Text="Phone" Value="Phone" /><asp:TreeNode Text="Fax" Value="Fax" /><asp:TreeNode Text="State" Value="State" /><asp:TreeNode Text="Zip" Value="Zip" /><asp:TreeNode Text="CoTaxID" Value="CoTaxID" /><asp:TreeNode Text="Check" Value="Check" /></asp:TreeNode></asp:TreeNode>
      </Nodes>
    </asp:TreeView>
    <asp:Label ID="Label3" runat="server" Text="Table" />
    <asp:TextBox ID="lblTableName" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="Field" />
    <asp:TextBox ID="lblFieldName" runat="server" /><br />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <a id="cmdHelp" href="#" onfocus="if(document.getElementById('HiddenField1').value==1) __doPostBack('fillCustomListCombo','');"></a>
  </form>
</body>
</html>
