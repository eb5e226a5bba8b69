<%@ Page Inherits="WebSuite.Wbfrm_Find" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Find</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="cmdHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="cmdClear" runat="server" Text="Clear" />
      <asp:LinkButton ID="cmdSearch" runat="server" Text="Search" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="Pnl_Right" runat="server">
      <asp:Label ID="lbl_DataTables" runat="server" Text="Look in" />
      <asp:ListBox ID="lb_DataTables" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:Label ID="lbl_keyword" runat="server" Text="Keyword" />
      <asp:Label ID="lbl_match" runat="server" Text="Match" />
      <asp:Label ID="Label2" runat="server" />
      <asp:Label ID="Label3" runat="server" /><br />
      <asp:CheckBox ID="ckb_1" runat="server" Text="Use keyword 1" /><br />
      Keyword 1 <asp:TextBox ID="txt_keyword1" runat="server" /><br />
      Match <asp:DropDownList ID="cmbMatch1" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
      <br />
      With the next keyword
      <asp:RadioButtonList ID="chk1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
      <asp:CheckBox ID="ckb_2" runat="server" Text="Use keyword 2" /><br />
      Keyword 2 <asp:TextBox ID="txt_keyword2" runat="server" /><br />
      Match <asp:DropDownList ID="cmbMatch2" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
      <br />
      With the next keyword
      <asp:RadioButtonList ID="chk2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
      <asp:CheckBox ID="ckb_3" runat="server" Text="Use keyword 3" /><br />
      Keyword 3 <asp:TextBox ID="txt_keyword3" runat="server" /><br />
      Match <asp:DropDownList ID="cmbMatch3" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
      <br />
      With the next keyword
      <asp:RadioButtonList ID="chk3" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
      <asp:CheckBox ID="ckb_4" runat="server" Text="Use keyword 4" /><br />
      Keyword 4 <asp:TextBox ID="txt_keyword4" runat="server" /><br />
      Match <asp:DropDownList ID="cmbMatch4" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
      <br />
      With the next keyword
      <asp:RadioButtonList ID="chk4" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
      <asp:CheckBox ID="ckb_5" runat="server" Text="Use keyword 5" /><br />
      Keyword 5 <asp:TextBox ID="txt_keyword5" runat="server" /><br />
      Match <asp:DropDownList ID="cmbMatch5" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
      <br />
      Search in
      <asp:RadioButtonList ID="chk_optall" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="All">All Fields</asp:ListItem><asp:ListItem Value="Field" Selected="True">Field</asp:ListItem></asp:RadioButtonList>
      <asp:Label ID="Label1" runat="server" Text="Field" />
      <asp:DropDownList ID="ddl_values" runat="server" /><br />
      <asp:TextBox ID="TextBox1" runat="server" style="display:none" />
      <span id="lblStatus" runat="server"></span>
    </asp:Panel>
  </form>
</body>
</html>
