<%@ Page Inherits="WebSuite.CurrencyMultiplier" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title id="title1" runat="server">Currency</title>
  <script type="text/javascript" src="_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:Label ID="Label2" runat="server" Text="Rows per page" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:DataGrid ID="gridCM" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True">
      <Columns>
        <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label ID="CurrencyID" runat="server" Text='<%# Eval("CurrencyID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="CurrencyID" runat="server" Text='<%# Eval("CurrencyID") %>' /></EditItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Country"><ItemTemplate><asp:Label ID="lblCountry" runat="server" Text='<%# Eval("Country") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditCountry" runat="server" Text='<%# Eval("Country") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewCountry" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Multiplier"><ItemTemplate><asp:Label ID="lblCurrentMultiplier" runat="server" Text='<%# Eval("CurrentMultiplier") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditCurrentMultiplier" runat="server" Text='<%# Eval("CurrentMultiplier") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewCurrentMultiplier" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Symbol"><ItemTemplate><asp:Label ID="lblCurrencySymbol" runat="server" Text='<%# Eval("CurrencySymbol") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditCurrencySymbol" runat="server" Text='<%# Eval("CurrencySymbol") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewCurrencySymbol" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Decimal"><ItemTemplate><asp:Label ID="lblDecimalCharacter" runat="server" Text='<%# Eval("DecimalChar") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditDecimalCharacter" runat="server" Text='<%# Eval("DecimalChar") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewDecimalCharacter" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Separator"><ItemTemplate><asp:Label ID="lblSeparatorCharacter" runat="server" Text='<%# Eval("SeparatorChar") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox ID="txtEditSeparatorCharacter" runat="server" Text='<%# Eval("SeparatorChar") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox ID="txtNewSeparatorCharacter" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:LinkButton ID="lnkExchangeRate" runat="server" Text="Exchange Rates" />
  </form>
</body>
</html>
