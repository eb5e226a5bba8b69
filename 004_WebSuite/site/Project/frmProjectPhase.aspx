<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project_frmProjectPhase" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Project Phase</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Panel ID="pnltolBar" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblProjectID" runat="server" />
    <asp:Label ID="lblCode" runat="server" />
    <asp:Label ID="lblToalProjPercent" runat="server" />
    <asp:Label ID="lblProjName" runat="server" />
    <asp:Label ID="lblPhase" runat="server" />
    <asp:Label ID="lblContractAmt" runat="server" />
    <asp:Label ID="lblLabourAmt" runat="server" />
    <asp:Label ID="lblExpenseAmt" runat="server" />
    <asp:Label ID="lblFF" runat="server" />
    <asp:Label ID="lblContractType" runat="server" />
    <asp:Label ID="lblProjPhaseDescription" runat="server" />
    <asp:TextBox ID="txtProjectID" runat="server" />
    <asp:TextBox ID="txtProjPhaseDescription" runat="server" />
    <asp:TextBox ID="txtProjName" runat="server" />
    <asp:TextBox ID="txtProjTotalPercent" runat="server" />
    <asp:TextBox ID="txtFixedFee" runat="server" />
    <asp:TextBox ID="txtContractAmt" runat="server" />
    <asp:TextBox ID="txtLaborAmt" runat="server" />
    <asp:TextBox ID="txtExpAmt" runat="server" />
    <asp:TextBox ID="txtProjPhase" runat="server" />
    <asp:DropDownList ID="cmbContractType" runat="server" AutoPostBack="True"><asp:ListItem>Hourly</asp:ListItem><asp:ListItem>Fixed</asp:ListItem><asp:ListItem>Percentage</asp:ListItem><asp:ListItem>Hourly Not to Exceed</asp:ListItem><asp:ListItem>Recurring</asp:ListItem><asp:ListItem>Recurring With Cap</asp:ListItem><asp:ListItem>Recurring + Expense</asp:ListItem><asp:ListItem>Recurring + Hourly</asp:ListItem><asp:ListItem>Cost + Fixed Fee</asp:ListItem><asp:ListItem>Cost + Percentage</asp:ListItem><asp:ListItem>Marketing</asp:ListItem><asp:ListItem>Overhead</asp:ListItem></asp:DropDownList>
    <asp:HiddenField ID="hdnContractAmountChanged" runat="server" />
    <asp:HiddenField ID="hdnPrevContractAmtValue" runat="server" />
  </form>
</body>
</html>
