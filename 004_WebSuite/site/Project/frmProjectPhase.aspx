<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_frmProjectPhase" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Project Phase</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server">
      <asp:Label ID="Label1" runat="server" Text="Project Phase" />
    </asp:Panel>
    <asp:Panel ID="pnltolBar" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
      <asp:Label ID="lblProjectID" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProjectID" runat="server" /><br />
      <asp:Label ID="lblCode" runat="server" />
      <asp:Label ID="lblPhase" runat="server" Text="Phase:" /> <asp:TextBox ID="txtProjPhase" runat="server" /><br />
      <asp:Label ID="lblProjName" runat="server" Text="Name:" /> <asp:TextBox ID="txtProjName" runat="server" /><br />
      <asp:Label ID="lblProjPhaseDescription" runat="server" Text="Phase Description:" /> <asp:TextBox ID="txtProjPhaseDescription" runat="server" /><br />
      <asp:Label ID="lblToalProjPercent" runat="server" Text="% of Total Project:" /> <asp:TextBox ID="txtProjTotalPercent" runat="server" /><br />
      <asp:Label ID="lblContractType" runat="server" Text="Contract Type:" /> <asp:DropDownList ID="cmbContractType" runat="server" AutoPostBack="True"><asp:ListItem>Hourly</asp:ListItem><asp:ListItem>Fixed</asp:ListItem><asp:ListItem>Percentage</asp:ListItem><asp:ListItem>Hourly Not to Exceed</asp:ListItem><asp:ListItem>Recurring</asp:ListItem><asp:ListItem>Recurring With Cap</asp:ListItem><asp:ListItem>Recurring + Expense</asp:ListItem><asp:ListItem>Recurring + Hourly</asp:ListItem><asp:ListItem>Cost + Fixed Fee</asp:ListItem><asp:ListItem>Cost + Percentage</asp:ListItem><asp:ListItem>Marketing</asp:ListItem><asp:ListItem>Overhead</asp:ListItem></asp:DropDownList><br />
      <asp:Label ID="lblContractAmt" runat="server" Text="Contract Amount:" /> <asp:TextBox ID="txtContractAmt" runat="server" /><br />
      <asp:Label ID="lblLabourAmt" runat="server" Text="Labor Amount:" /> <asp:TextBox ID="txtLaborAmt" runat="server" /><br />
      <asp:Label ID="lblExpenseAmt" runat="server" Text="Expense Amount:" /> <asp:TextBox ID="txtExpAmt" runat="server" /><br />
      <asp:Label ID="lblFF" runat="server" Text="Fixed Fee:" /> <asp:TextBox ID="txtFixedFee" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="hdnContractAmountChanged" runat="server" />
    <asp:HiddenField ID="hdnPrevContractAmtValue" runat="server" />
</form>
</body>
</html>
