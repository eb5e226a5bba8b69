<%@ Page AutoEventWireup="false" Inherits="WebSuite.RetainerHistory" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Retainer History</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <div id="toolbar" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
    <asp:LinkButton ID="LnkBtnCreatInv" runat="server" Text="Create Retainer Invoice" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </div>
    <div id="toolbar2" runat="server">
    <asp:LinkButton ID="Linkhelp" runat="server" Text="Help" />
    <asp:LinkButton ID="LinkBtnDeleteRetInv" runat="server" Text="Delete Retainer Invoice" />
    <asp:LinkButton ID="LinkBtnRetInvEmail" runat="server" Text="Email Retainer Invoice" />
    <asp:LinkButton ID="LinkBtnRetInvPdf" runat="server" Text="Retainer Invoice PDF" />
    <asp:LinkButton ID="LinkBtnRetInvMemorize" runat="server" Text="Memorize Retainer Invoice" />
    <asp:LinkButton ID="LinkBtnRetInvMemo" runat="server" Text="Retainer Invoice Memo" />
    <asp:LinkButton ID="LnkBtnPayDetPrint" runat="server" Text="Print Account Transaction" />
    <asp:LinkButton ID="LnkBtnReturnToMain" runat="server" Text="Return" />
    </div>
    <asp:Label ID="Label3" runat="server" Text="Rows" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" /><br />
    <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" Text="Show Active Only" /><br />
    <asp:LinkButton ID="lnkPrintRH1" runat="server" Text="Print Account Transaction" />
    <asp:LinkButton ID="lnkPrintRH2" runat="server" Text="Print Client Retainer Summary" />
    <asp:LinkButton ID="lnkPrintRH3" runat="server" Text="Print Retainer History" />
    <asp:LinkButton ID="lnkEmailRH1" runat="server" Text="Email Account Transaction" />
    <asp:LinkButton ID="lnkEmailRH2" runat="server" Text="Email Client Retainer Summary" />
    <asp:LinkButton ID="lnkEmailRH3" runat="server" Text="Email Retainer History" />
    <asp:Panel ID="pnlFilters" runat="server">
    <asp:CheckBox ID="chkProject" runat="server" Text="Filter by Project" /><br />
    Project <asp:TextBox ID="txtProject" runat="server" />
    <asp:Image ID="imgLstProject" runat="server" /><br />
    <asp:CheckBox ID="chkClient" runat="server" Text="Filter by Client" /><br />
    Client <asp:TextBox ID="txtClient" runat="server" />
    <asp:Image ID="imgLstClient" runat="server" /><br />
    </asp:Panel>
    <asp:DataGrid ID="gridClientRH" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" AlternateText="+" /></ItemTemplate></asp:TemplateColumn>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" SortExpression="ClientID" />
        <asp:BoundColumn DataField="ClientCompany" HeaderText="Company" SortExpression="ClientCompany" />
        <asp:BoundColumn DataField="ClientFName" HeaderText="First Name" SortExpression="ClientFName" />
        <asp:BoundColumn DataField="ClientLName" HeaderText="Last Name" SortExpression="ClientLName" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
        <asp:TemplateColumn><ItemTemplate>
          <asp:DataGrid ID="GridProjAsChild" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" style="display:none" OnSelectedIndexChanged="GridProjAsChild_SelectedIndexChanged" OnPageIndexChanged="GridProjAsChild_PageIndexChanged" OnSortCommand="GridProjAsChild_SortCommand">
            <Columns>
              <asp:TemplateColumn />
              <asp:ButtonColumn CommandName="Select" Text="Select" />
              <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="Project.ProjectID" />
              <asp:BoundColumn DataField="ProjectName" HeaderText="Name" SortExpression="Project.ProjectName" />
              <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" SortExpression="Project.EmployeeID" />
              <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" SortExpression="Project.ClientID" />
            </Columns>
          </asp:DataGrid>
        </ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlEditPanel" runat="server">
    <asp:Label ID="LabelClientDetail" runat="server" />
    <asp:Label ID="LblDispClientID" runat="server" /><br />
    <asp:Label ID="lblCliRetPaid0" runat="server" />
    <asp:TextBox ID="lblCliRetPaid" runat="server" /><br />
    <asp:Label ID="lblCliCompany0" runat="server" Text="Client Name" />
    <asp:TextBox ID="lblCliCompany" runat="server" /><br />
    <asp:Label ID="LblCRetApp0" runat="server" />
    <asp:TextBox ID="txtCRetApp" runat="server" /><br />
    <asp:Label ID="LblCliID0" runat="server" />
    <asp:TextBox ID="LblCliID" runat="server" /><br />
    <asp:Label ID="lblClientRetAvail0" runat="server" />
    <asp:TextBox ID="lblClientRetAvail" runat="server" /><br />
    <asp:Label ID="LblProjectDetail" runat="server" />
    <asp:Label ID="LblDispProjID" runat="server" /><br />
    <asp:Label ID="lblProjectRetAvlbl" runat="server" />
    <asp:TextBox ID="lblProjRetPaid" runat="server" /><br />
    <asp:Label ID="lblProjectRetAppld" runat="server" />
    <asp:TextBox ID="lblPRetApp" runat="server" /><br />
    <asp:Label ID="LblProjectID0" runat="server" />
    <asp:TextBox ID="LblProjectID" runat="server" /><br />
    <asp:Label ID="lblProjRetAvail0" runat="server" />
    <asp:TextBox ID="lblProjRetAvail" runat="server" /><br />
    <asp:Label ID="lblTotAvlbl" runat="server" Text="Total Retainer Available" />
    <asp:TextBox ID="lblTotalRetainer" runat="server" /><br />
    <asp:DataGrid ID="grdRetainerHistoryUsed" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" ShowFooter="True">
      <Columns>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" />
        <asp:BoundColumn DataField="InvoiceDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:TemplateColumn HeaderText="Invoice Amount"><ItemTemplate><asp:Label ID="LblInvoiceAmntgrdRetUsed" runat="server" Text='<%# Eval("TransactionInvBillAmt") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblInvoiceAmntTotalgrdRetUsed" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Retainer Applied"><ItemTemplate><asp:Label ID="LblAppliedAmntgrdRetUsed" runat="server" Text='<%# Eval("InvRetainerAmtApplied") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblAppliedAmntTotalgrdRetUsed" runat="server" /></FooterTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:DataGrid ID="GridRetHistReceived" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkselect" runat="server" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="PayDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:TemplateColumn HeaderText="Invoice Amount"><ItemTemplate><asp:Label ID="LblTrnsctnInvBillAmtgrdRetRecvd" runat="server" Text='<%# Eval("TransactionInvBillAmt") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblTrnsctnInvBillAmtTotlgrdRetRecvd" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Paid"><ItemTemplate><asp:Label ID="LblPaidAmtgrdRetRecvd" runat="server" Text='<%# Eval("TransactionPayAmtApplied") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="LblPaidAmtTotalgrdRetRecvd" runat="server" /></FooterTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TransactionID" Visible="False" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
        <asp:BoundColumn DataField="TransactionMemo" HeaderText="Memo" />
        <asp:BoundColumn DataField="PayID" Visible="False" />
        <asp:BoundColumn HeaderText="Type" />
        <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" />
      </Columns>
    </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="PanelSumaryTabs" runat="server">
    <asp:LinkButton ID="btnRetainerHistUsed" runat="server" Text="Retainer Used" />
    <asp:LinkButton ID="btnRetHistPayment" runat="server" Text="Retainer Payments" />
    </asp:Panel>
    <asp:Panel ID="pnlMemo" runat="server">
    Memo <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="Save Memo" />
    </asp:Panel>
    <asp:HiddenField ID="Hidden3" runat="server" />
    <asp:HiddenField ID="hdnfChkgridChkBox" runat="server" />
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <div id="divFullList"></div>
    <div id="txtMsg" runat="server"></div>
  </form>
</body>
</html>
