<%@ Page AutoEventWireup="false" Inherits="WebSuite.BQWS_Payments.Payment" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkVoid" runat="server" Text="Void" />
    <asp:LinkButton ID="lnkDeleteAndReenter" runat="server" Text="DeleteAndReenter" />
    <asp:TextBox ID="txtPreviousPayment" runat="server" />
    <img id="imgbtnPaymentgrid" runat="server" alt="" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:CheckBox ID="chkHidePaidInvoices" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkAutoApply" runat="server" />
    <asp:TextBox ID="txtClientRetainerAvailable" runat="server" />
    <asp:TextBox ID="txtProjectRetainerAvailable" runat="server" />
    <asp:TextBox ID="txtBalance" runat="server" />
    <asp:TextBox ID="txtReference" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:ListBox ID="lstbxReference" runat="server" />
    <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True">
      <asp:ListItem>Client</asp:ListItem>
      <asp:ListItem>Project</asp:ListItem>
      <asp:ListItem>Invoice</asp:ListItem>
      <asp:ListItem>Reference Number</asp:ListItem>
    </asp:DropDownList>
    <asp:Label ID="lblClient_Inv_ID" runat="server" />
    <asp:CheckBox ID="chkShowActiveClientOnly" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowActiveProjectIDonly" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkApplyRet" runat="server" />
    <asp:DropDownList ID="ddPayMethod" runat="server">
      <asp:ListItem>Check</asp:ListItem>
      <asp:ListItem>Cash</asp:ListItem>
      <asp:ListItem>Credit</asp:ListItem>
      <asp:ListItem>Writeoff</asp:ListItem>
      <asp:ListItem>Other</asp:ListItem>
      <asp:ListItem>Debit</asp:ListItem>
      <asp:ListItem>Credit Card</asp:ListItem>
      <asp:ListItem>EFT</asp:ListItem>
      <asp:ListItem>Money Order</asp:ListItem>
      <asp:ListItem>Use Retainer</asp:ListItem>
      <asp:ListItem>NSF</asp:ListItem>
      <asp:ListItem>Paypal</asp:ListItem>
      <asp:ListItem>E-Check</asp:ListItem>
      <asp:ListItem>Wire Transfer</asp:ListItem>
    </asp:DropDownList>
    <asp:TextBox ID="txtAmount" runat="server" />
    <asp:TextBox ID="txtPaymentDate" runat="server" />
    <asp:TextBox ID="txtrem" runat="server" />
    <asp:Label ID="lblprojname" runat="server" />
    <div id="divPreviousPayment" runat="server"></div>
    <asp:DataGrid ID="gridPreviousPayments" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="TransactionInvNum" />
        <asp:BoundColumn DataField="PaymentID" />
        <asp:BoundColumn DataField="ClientID" />
        <asp:BoundColumn DataField="PayDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="PayAmt" />
        <asp:BoundColumn DataField="TransactionPayAmtApplied" />
        <asp:BoundColumn DataField="PayID" Visible="False" />
        <asp:BoundColumn DataField="PayRef" Visible="False" />
        <asp:BoundColumn DataField="PayMethod" Visible="False" />
        <asp:BoundColumn DataField="PayMemo" Visible="False" />
        <asp:BoundColumn DataField="PayRetainer" Visible="False" />
        <asp:BoundColumn DataField="IsVoid" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:CheckBox ID="ChkShowVoidPayments" runat="server" AutoPostBack="True" />
    <asp:ListBox ID="lstReporttypes" runat="server" />
    <asp:ListBox ID="lstbxmemo" runat="server" />
    <div id="DivgridHeaderid" runat="server"></div>
    <div id="Divgrid" runat="server"></div>
    <asp:DataGrid ID="grdApplyPayments" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:CheckBox ID="chkSelInv" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Amount Applied">
          <ItemTemplate>
            <asp:TextBox ID="txtAmntApp" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:ImageButton ID="imgDetails" runat="server" CommandName="View_Details" AlternateText="Details" OnClientClick="fp_NavPostToWindow(this, 'PaymentDisbursement')" PostBackUrl='<%# GetPostBackUrl(Eval("InvNum").ToString(), HttpUtility.UrlEncode(Eval("ProjectID").ToString())).ToString() %>' />
            <asp:LinkButton ID="lstProjJournal" runat="server" Text="Journal" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ProjectName" HeaderText="Project Name" />
        <asp:BoundColumn DataField="InvNum" HeaderText="Invoice" />
        <asp:BoundColumn DataField="InvDate" HeaderText="Date" />
        <asp:BoundColumn DataField="NetBill" HeaderText="Net Bill" />
        <asp:BoundColumn DataField="Paid" HeaderText="Paid" />
        <asp:BoundColumn DataField="Bal" HeaderText="Balance" />
        <asp:BoundColumn DataField="IsLateFeeInvoice" HeaderText="Late Fee" />
        <asp:BoundColumn DataField="Foreign" HeaderText="Foreign" />
        <asp:BoundColumn DataField="cTransactionInvDiscount" HeaderText="Discount" />
        <asp:BoundColumn DataField="RetainageAmount" HeaderText="Retainage" />
        <asp:BoundColumn DataField="IsLateFeeInvoice" HeaderText="Late Fee" />
        <asp:BoundColumn DataField="InvNum" Visible="False" />
        <asp:BoundColumn DataField="cInvRetainerAmtApplied" HeaderText="Retainer Applied" />
        <asp:BoundColumn DataField="cTransactionInvDiscount" HeaderText="Discount" />
      </Columns>
    </asp:DataGrid>
    <asp:TextBox ID="txtInv_ClientID" runat="server" />
    <asp:Image ID="lstclient" runat="server" />
    <asp:TextBox ID="txtProjectID" runat="server" />
    <asp:HiddenField ID="HiddenDoPostBackProj" runat="server" />
    <asp:Image ID="lstproject" runat="server" />
    <asp:TextBox ID="lblJsRtn" runat="server" />
    <asp:HiddenField ID="hdnConfirm" runat="server" />
    <asp:HiddenField ID="hdnjson" runat="server" />
    <asp:HiddenField ID="hdnAmountAvailable" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnPaymentSavedMode" runat="server" />
    <asp:HiddenField ID="hdnCompanyClosingDateExpired" runat="server" />
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:Image ID="ImageProgressBars" runat="server" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:Label ID="lblReference" runat="server" />
    <asp:Label ID="lblProjectID" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblClientRetainerAvailable" runat="server" />
    <asp:Label ID="lblProjectRetainerAvailable" runat="server" />
    <asp:Label ID="lblBalance" runat="server" />
    <asp:Label ID="lblUnUsedPayment" runat="server" />
    <asp:Label ID="lblPreviousPayments" runat="server" />
    <asp:Label ID="lblPaymethod" runat="server" />
    <asp:Label ID="lblAmount" runat="server" />
    <asp:Image ID="imgbtnReference" runat="server" />
    <asp:Image ID="imgbtnmemo" runat="server" />
  </form>
</body>
</html>
