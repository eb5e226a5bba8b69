<%@ Page AutoEventWireup="false" Inherits="WebSuite.BQWS_Payments.CreditMemo" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Credit Memo</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkVoid" runat="server" Text="Void" />
      <asp:LinkButton ID="lnkPayment" runat="server" Text="Payment" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" /><br />
      <asp:Label ID="lblRows" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
      <asp:CheckBox ID="chkAutoApply" runat="server" AutoPostBack="True" Text="Auto Apply" /><br />
      <asp:Label ID="lblAmount" runat="server" Text="Amount" />
      <asp:TextBox ID="txtAmount" runat="server" /><br />
      <asp:Label ID="Label1" runat="server" Text="Date" />
      <asp:TextBox ID="txtPaymentDate" runat="server" /><br />
      <asp:Label ID="lblReference" runat="server" Text="Reference" />
      <asp:TextBox ID="txtReference" runat="server" />
      <asp:Image ID="imgListaaaa" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
      <asp:Image ID="imgbtnReference" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblProjectID" runat="server" />
      <asp:TextBox ID="txtProjectID" runat="server" />
      <asp:Image ID="lstproject" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblClient_Inv_ID" runat="server" />
      <asp:TextBox ID="txtClientID" runat="server" />
      <asp:Image ID="lstclient" runat="server" AlternateText="..." /><br />
      Earlier Memos <asp:ListBox ID="lstbxmemo" runat="server" /><br />
      Earlier References <asp:ListBox ID="lstbxReference" runat="server" /><br />
      <asp:Label ID="lblReference0" runat="server" Text="Notes" />
      <asp:TextBox ID="txtDescCM" runat="server" /><br />
      <asp:Label ID="lblCreditMemo" runat="server" Text="Credit Memo Date" />
      <asp:TextBox ID="txtShowCreditDate" runat="server" />
      <img id="imgbtnCreditPaymenttgrid" runat="server" alt="Credit Memos" />
    </asp:Panel>
    <asp:HiddenField ID="lblJsRtn" runat="server" />
    <div id="divPreviousPayment" runat="server"></div>
    <asp:DataGrid ID="gridCmbCreditMemo" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="PaymentID" HeaderText="#" />
        <asp:BoundColumn DataField="PayID" HeaderText="PayID" Visible="False" />
        <asp:BoundColumn DataField="PayDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="PayAmt" HeaderText="Amount" />
        <asp:BoundColumn DataField="PayRef" HeaderText="Reference" />
        <asp:BoundColumn DataField="PayMemo" HeaderText="Memo" />
        <asp:BoundColumn DataField="isVoid" HeaderText="Void" />
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="grdAppliedTo" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="InvNum" HeaderText="Invoice" SortExpression="InvNum" />
        <asp:BoundColumn DataField="TransDate" HeaderText="Date" SortExpression="TransDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="AmtApplied" HeaderText="Applied" SortExpression="AmtApplied" />
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="gridP" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDetails" runat="server" CommandName="View_Details" AlternateText="Details" OnClientClick="fp_NavPostToWindow(this, 'PaymentDisbursement')" PostBackUrl='<%# GetPostBackUrl(Eval("Inv #").ToString(), HttpUtility.UrlEncode(Eval("ProjectID").ToString())).ToString() %>' style="visibility:hidden" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="Inv #" HeaderText="Inv #" SortExpression="Inv #" />
        <asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" />
        <asp:BoundColumn DataField="NetBill" HeaderText="Net Bill" />
        <asp:BoundColumn DataField="Paid" HeaderText="Paid" />
        <asp:BoundColumn DataField="Bal" HeaderText="Balance" />
        <asp:TemplateColumn HeaderText="Apply"><ItemTemplate><asp:TextBox ID="txtAmntApp" runat="server" Text='<%# Eval("AmtApplied") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ApplyTo" HeaderText="ApplyTo" Visible="False" />
        <asp:BoundColumn DataField="BillAmt" HeaderText="Bill Amount" />
        <asp:BoundColumn DataField="InvRetainerAmtApplied" HeaderText="Retainer" />
        <asp:BoundColumn DataField="TransactionInvDiscount" HeaderText="Discount" />
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="hdnConfirm" runat="server" />
    <asp:HiddenField ID="hdnjson" runat="server" />
    <input type="hidden" id="HdnDoPostBack" value="0" />
    <asp:HiddenField ID="hdnAmountAvailable" runat="server" />
    <asp:HiddenField ID="hdnSave" runat="server" Value="False" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
