<%@ Page AutoEventWireup="false" Inherits="WebSuite.BQWS_Payments.Payment" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlTB" runat="server">
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:ListBox ID="lstReporttypes" runat="server" Visible="False" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkVoid" runat="server" Text="Void" />
      <asp:LinkButton ID="lnkDeleteAndReenter" runat="server" Text="Delete and Re-enter" />
      <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attachments" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:Image ID="ImageProgressBars" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
      <asp:Label ID="lblPreviousPayments" runat="server" Text="Previous Payment" />
      <asp:TextBox ID="txtPreviousPayment" runat="server" />
      <img id="imgbtnPaymentgrid" runat="server" alt="Previous Payments" /><br />
      <asp:CheckBox ID="chkHidePaidInvoices" runat="server" AutoPostBack="True" Text="Hide paid invoices" /><br />
      <asp:CheckBox ID="chkAutoApply" runat="server" Text="Auto Apply" /><br />
      <asp:Label ID="lblClientRetainerAvailable" runat="server" />
      <asp:TextBox ID="txtClientRetainerAvailable" runat="server" /><br />
      <asp:Label ID="lblProjectRetainerAvailable" runat="server" />
      <asp:TextBox ID="txtProjectRetainerAvailable" runat="server" /><br />
      <asp:Label ID="lblBalance" runat="server" Text="Balance" />
      <asp:TextBox ID="txtBalance" runat="server" /><br />
      <asp:Label ID="lblReference" runat="server" Text="Reference" />
      <asp:TextBox ID="txtReference" runat="server" />
      <asp:Image ID="imgbtnReference" runat="server" AlternateText="..." />
      <asp:ListBox ID="lstbxReference" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtMemo" runat="server" />
      <asp:Image ID="imgbtnmemo" runat="server" AlternateText="..." />
      <asp:ListBox ID="lstbxmemo" runat="server" /><br />
      <asp:Label ID="lblRows" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" /><br />
      View By
      <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True">
        <asp:ListItem>Client</asp:ListItem>
        <asp:ListItem>Project</asp:ListItem>
        <asp:ListItem>Invoice</asp:ListItem>
        <asp:ListItem>Reference Number</asp:ListItem>
      </asp:DropDownList>
      <br />
      <asp:CheckBox ID="chkShowActiveClientOnly" runat="server" AutoPostBack="True" Text="Active clients only" /><br />
      <asp:CheckBox ID="chkShowActiveProjectIDonly" runat="server" AutoPostBack="True" Text="Active projects only" /><br />
      <asp:CheckBox ID="chkApplyRet" runat="server" Text="Record as a retainer" /><br />
      <asp:Label ID="lblPaymethod" runat="server" Text="Payment Method" />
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
      <br />
      <asp:Label ID="lblAmount" runat="server" Text="Amount" />
      <asp:TextBox ID="txtAmount" runat="server" /><br />
      <asp:Label ID="Label1" runat="server" Text="Payment Date" />
      <asp:TextBox ID="txtPaymentDate" runat="server" /><br />
      <asp:Label ID="lblUnUsedPayment" runat="server" Text="Unused Amount" />
      <asp:TextBox ID="txtrem" runat="server" /><br />
      <div id="divPreviousPayment" runat="server">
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
      </div>
      <asp:CheckBox ID="ChkShowVoidPayments" runat="server" AutoPostBack="True" Text="Show void payments" /><br />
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
      <asp:Label ID="lblClient_Inv_ID" runat="server" />
      <asp:TextBox ID="txtInv_ClientID" runat="server" />
      <asp:Image ID="lstclient" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblProjectID" runat="server" />
      <asp:TextBox ID="txtProjectID" runat="server" />
      <asp:HiddenField ID="HiddenDoPostBackProj" runat="server" />
      <asp:Image ID="lstproject" runat="server" AlternateText="..." />
      <asp:Label ID="lblprojname" runat="server" /><br />
      Retainer Amount <asp:TextBox ID="lblJsRtn" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="hdnConfirm" runat="server" />
    <asp:HiddenField ID="hdnjson" runat="server" />
    <asp:HiddenField ID="hdnAmountAvailable" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnPaymentSavedMode" runat="server" />
    <asp:HiddenField ID="hdnCompanyClosingDateExpired" runat="server" />
  </form>
</body>
</html>
