<%@ Page AutoEventWireup="false" Inherits="WebSuite.Client_Edit" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title id="title1" runat="server"></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:Label ID="lblSelectedClient" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:LinkButton ID="lnkPrintClientDetailList" runat="server" Text="Print Client List (Detail)" />
    <asp:LinkButton ID="lnkPrintClientList" runat="server" Text="Print Client List" />
    <asp:LinkButton ID="lnkPrintClientWorkInHand" runat="server" Text="Print Work In Hand By Client" />
    <asp:LinkButton ID="lnkPrintClientInvRegister" runat="server" Text="Print Invoice Register by Client" />
    <asp:LinkButton ID="lnkPrintClientGraphServices" runat="server" Text="Print Graph Services By Client" />
    <asp:LinkButton ID="lnkPrintClientTranDetails" runat="server" Text="Print Client Transaction Details" />
    <asp:LinkButton ID="lnkPrintClientRetainerStatus" runat="server" Text="Print Retainer Status by Client" />
    <asp:LinkButton ID="lnkPrintClientTESummary" runat="server" Text="Print Time &amp; Expense Summarized By Client" />
    <asp:ImageButton ID="cmdContact" runat="server" AlternateText="Contact" />
    <asp:LinkButton ID="LnkContact" runat="server" Text="Contact" />
    <asp:ImageButton ID="cmdTasks" runat="server" AlternateText="Tasks" />
    <asp:LinkButton ID="lnkTasks" runat="server" Text="Tasks" />
    <asp:ImageButton ID="cmdViewTasks" runat="server" AlternateText="View Tasks" />
    <asp:LinkButton ID="lnkViewTasks" runat="server" Text="View Tasks" />
    <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" /><br />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Filters" /><br />
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" Text="Show active only" /><br />
    <asp:Panel ID="Panel1" runat="server">
    <asp:Panel ID="btnGeneral" runat="server">General</asp:Panel>
    <asp:Panel ID="btnBilling" runat="server">Billing</asp:Panel>
    <asp:Panel ID="btnOther" runat="server">Other</asp:Panel>
    <asp:Panel ID="btnAccount" runat="server">Account</asp:Panel>
    </asp:Panel>
    <asp:LinkButton ID="lnkClientHistory" runat="server" Text="History" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
    <asp:Panel ID="ClientGeneral" runat="server">
    <asp:CheckBox ID="chkAutoAdd" runat="server" AutoPostBack="True" Text="Auto Add New Project" /><br />
    <asp:Panel ID="pnlAddNewProj" runat="server" Visible="False">
    <asp:Label ID="Label14" runat="server" Text="Copy From Project:" /> <asp:TextBox ID="txtcProjectID" runat="server" /> <asp:Image ID="ImgListCliProj" runat="server" /> <asp:LinkButton ID="FilterProject" runat="server" Text="Project Filters" /><br />
    <asp:Label ID="Label3" runat="server" Text="Project Code:" /> <asp:TextBox ID="txtProjCode" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Phase:" /> <asp:TextBox ID="txtProjPhase" runat="server" /><br />
    </asp:Panel>
    <asp:Label ID="lblClient" runat="server" /> <asp:TextBox ID="txtCliID" runat="server" /><br />
    <asp:Label ID="lblClientCompany" runat="server" /> <asp:TextBox ID="txtCliCo" runat="server" /><br />
    <asp:Label ID="Label17" runat="server" /> <asp:TextBox ID="txtcClientManager" runat="server" /> <asp:Image ID="imgListCli" runat="server" /> <asp:LinkButton ID="FilterEmpVen" runat="server" Text="Employee Filters" /><br />
    <asp:Label ID="lblClientFedID" runat="server" /> <asp:TextBox ID="txtCliFedId" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" /> <asp:TextBox ID="txtClientSince" runat="server" /><br />
    <asp:Label ID="Label16" runat="server" Text="Status:" /> <asp:DropDownList ID="cmbClientStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>InActive</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label94" runat="server" Text="Default Group:" /> <asp:TextBox ID="txtClientDefaultGroup" runat="server" /> <asp:Image ID="imgLstDefaultGroup" runat="server" /><br />
    <asp:Label ID="Label59" runat="server" Text="Address" /><br />
    <asp:Label ID="lblStreet" runat="server" Text="Street:" /> <asp:TextBox ID="txtCliSt" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Country:" /> <asp:TextBox ID="txtCliCountry" runat="server" /><br />
    <asp:Label ID="Label18" runat="server" Text="Street 2:" /> <asp:TextBox ID="txtStreet2" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="City:" /> <asp:TextBox ID="txtCliCity" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Phone:" /> <asp:TextBox ID="txtCliPhone" runat="server" /><br />
    <asp:Label ID="lblClientState" runat="server" /> <asp:TextBox ID="txtCliState" runat="server" /><br />
    <asp:Label ID="lblClientZip" runat="server" /> <asp:TextBox ID="txtCliZip" runat="server" /><br />
    <asp:Label ID="Label10" runat="server" Text="Fax:" /> <asp:TextBox ID="txtCliFax" runat="server" /><br />
    <asp:Label ID="Label11" runat="server" Text="Web:" /> <asp:TextBox ID="txtCliWeb" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" Text="Email:" /> <asp:TextBox ID="txtCliEmail" runat="server" /><br />
    <asp:Label ID="lblClientOther1" runat="server" /> <asp:TextBox ID="txtOther1" runat="server" style="top:24px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblClientOther2" runat="server" /> <asp:TextBox ID="txtOther2" runat="server" style="top:48px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <img id="memoTimeStamp" runat="server" alt="" /> <asp:TextBox ID="txtCliMemo" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="ClientBilling" runat="server">
    <asp:Label ID="Label13" runat="server" Text="Billing" /><br />
    <asp:Label ID="Label20" runat="server" Text="Terms:" /> <asp:DropDownList ID="ddClientTerm" runat="server" /><br />
    <asp:Label ID="Label19" runat="server" Text="Currency:" /> <asp:DropDownList ID="ddClientCurrency" runat="server" /><br />
    <asp:Label ID="Label1" runat="server" Text="Fee Schedules" /><br />
    <asp:Label ID="Label15" runat="server" Text="Service Fee Schedule:" /> <asp:DropDownList ID="cmbsFS" runat="server" DataValueField="FSID" DataTextField="myText" /><br />
    <asp:Label ID="Label47" runat="server" Text="Expense Fee Schedule:" /> <asp:DropDownList ID="cmbFSExp" runat="server" DataValueField="FSExpID" DataTextField="myText" /><br />
    <asp:Label ID="Label43" runat="server" Text="Taxes" /><br />
    <asp:Label ID="lblClientMST" runat="server" /> <asp:TextBox ID="MainServiceTax" runat="server" /><br />
    <asp:Label ID="lblClientMET" runat="server" /> <asp:TextBox ID="MainExpenseTax" runat="server" /><br />
    <asp:CheckBox ID="chkTaxExempted" runat="server" Text="Tax exempt" /><br />
    <asp:CheckBox ID="ChckMstToExcludeSrvctax" runat="server" Text="Exclude item taxes on services" /><br />
    <asp:CheckBox ID="ChckMetToExcludeExpnstax" runat="server" Text="Exclude item taxes on expenses" /><br />
    <asp:Label ID="Label2" runat="server" Text="Invoices" /><br />
    <asp:CheckBox ID="chkEmailInvoice" runat="server" Text="Email invoice" /><br />
    <asp:CheckBox ID="chkJointInvoice" runat="server" Text="Default to Joint Invoice" /><br />
    <asp:Label ID="Label57" runat="server" Text="Message on Invoice:" /> <asp:TextBox ID="txtMsgOnInvoice" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="ClientDetails" runat="server">
    <asp:Label ID="Label35" runat="server" Text="Main Contact" /><br />
    <asp:Label ID="Label36" runat="server" Text="Salutation:" /> <asp:DropDownList ID="ddClientSalute" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList><br />
    <asp:Label ID="Label37" runat="server" Text="First Name:" /> <asp:TextBox ID="txtFName" runat="server" /><br />
    <asp:Label ID="Label38" runat="server" Text="MI:" /> <asp:TextBox ID="txtMI" runat="server" /><br />
    <asp:Label ID="Label39" runat="server" Text="Last Name:" /> <asp:TextBox ID="txtLastName" runat="server" /><br />
    <asp:Label ID="Label40" runat="server" Text="Phone:" /> <asp:TextBox ID="txtPhone" runat="server" /><br />
    <asp:Label ID="Label41" runat="server" Text="Ext:" /> <asp:TextBox ID="txtExt" runat="server" /><br />
    <asp:Label ID="Label42" runat="server" Text="Fax:" /> <asp:TextBox ID="txtFax" runat="server" /><br />
    <asp:Label ID="Label56" runat="server" Text="Mobile:" /> <asp:TextBox ID="txtMobile" runat="server" /><br />
    <asp:Label ID="Label44" runat="server" Text="Other" /><br />
    <asp:Label ID="lblClientOther3" runat="server" /> <asp:TextBox ID="txtOther3" runat="server" style="top:72px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblClientOther4" runat="server" /> <asp:TextBox ID="txtOther4" runat="server" style="top:96px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblClientOther5" runat="server" /> <asp:TextBox ID="txtOther5" runat="server" style="top:120px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblAdditionalcontacts" runat="server" Text="Additional Contacts" /><br />
    <asp:GridView ID="gridAdditionalContacts" runat="server" />
    <asp:Label ID="lblNoAdditionalContacts" runat="server" Text="No additional contacts" /><br />
    </asp:Panel>
    <asp:Panel ID="ClientAccounts" runat="server">
    <asp:Panel ID="pnlClientDatefilters" runat="server">
    <asp:Label ID="lblfilter" runat="server" Text="Date Range:" /> <asp:DropDownList ID="ddDateRange" runat="server" /><br />
    <asp:Label ID="lblFrom" runat="server" Text="From:" /> <asp:TextBox ID="txtDateFrom" runat="server" /><br />
    <asp:Label ID="lblTo" runat="server" Text="To:" /> <asp:TextBox ID="txtDateTo" runat="server" /><br />
    <asp:LinkButton ID="Linkbutton1" runat="server" Text="Print Client Account Tab" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlCientAccountDetails" runat="server">
    Time Entry Hours: <asp:TextBox ID="lblTEHours" runat="server" /><br />
    <asp:Label ID="Label65" runat="server" Text="Services" /><br />
    <asp:Label ID="LabelCostth" runat="server" Text="Cost:" /> <asp:TextBox ID="lblNetLaborCost" runat="server" /><br />
    <asp:Label ID="Label63" runat="server" Text="Billable:" /> <asp:TextBox ID="lblNetLaborBillAmt" runat="server" /><br />
    <asp:Label ID="Label64" runat="server" Text="Billed:" /> <asp:TextBox ID="lblServicesBilled" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" Text="Unbilled:" /> <asp:TextBox ID="lblServicesUnbilled" runat="server" /><br />
    <asp:Label ID="Label66" runat="server" Text="Extra Services" /><br />
    Cost: <asp:TextBox ID="lblExtraLaborCost" runat="server" /><br />
    Billable: <asp:TextBox ID="lblExtraLaborAmt" runat="server" /><br />
    Billed: <asp:TextBox ID="lblExtraServicesBilled" runat="server" /><br />
    Unbilled: <asp:TextBox ID="lblExtraServicesUnbilled" runat="server" /><br />
    <asp:Label ID="Label67" runat="server" Text="Total Services" /><br />
    Cost: <asp:TextBox ID="lblTotLbrCostAmt" runat="server" /><br />
    Billable: <asp:TextBox ID="lblTotLbrBillAmt" runat="server" /><br />
    Billed: <asp:TextBox ID="lblTotalServicesBilled" runat="server" /><br />
    Unbilled: <asp:TextBox ID="lblTotalServicesUnbilled" runat="server" /><br />
    <asp:Label ID="Label74" runat="server" Text="Expenses" /><br />
    Cost: <asp:TextBox ID="lblExpCost" runat="server" /><br />
    Non-reimbursable: <asp:TextBox ID="lblNonReimbExpCost" runat="server" /><br />
    Billed: <asp:TextBox ID="lblExpBilled" runat="server" /><br />
    Unbilled: <asp:TextBox ID="lblExpUnbilled" runat="server" /><br />
    <asp:Label ID="Label75" runat="server" Text="Extra Expenses" /><br />
    Cost: <asp:TextBox ID="lblExtraExpCost" runat="server" /><br />
    Reimbursable: <asp:TextBox ID="lblReimbExpCost" runat="server" /><br />
    Billed: <asp:TextBox ID="lblExtraExpBilled" runat="server" /><br />
    Unbilled: <asp:TextBox ID="lblExtraExpUnbilled" runat="server" /><br />
    <asp:Label ID="Label76" runat="server" Text="Total Expenses" /><br />
    Cost: <asp:TextBox ID="lblTotExpCostAmt" runat="server" /><br />
    Billable: <asp:TextBox ID="lblTotExpBillAmt" runat="server" /><br />
    Billed: <asp:TextBox ID="lblTotalExpBilled" runat="server" /><br />
    Unbilled: <asp:TextBox ID="lblTotalExpUnbilled" runat="server" /><br />
    <asp:Label ID="Label80" runat="server" Text="Total" /><br />
    Cost: <asp:TextBox ID="lblTotalCost" runat="server" /><br />
    Billable: <asp:TextBox ID="lblTotAmtBillable" runat="server" /><br />
    Billed: <asp:TextBox ID="lblTotalBilled" runat="server" /><br />
    Unbilled: <asp:TextBox ID="lblTotalUnbilled" runat="server" /><br />
    <asp:Label ID="Label90" runat="server" />
    <asp:Label ID="Label91" runat="server" />
    <asp:Label ID="Label89" runat="server" />
    <asp:Label ID="LabelTotHrs5" runat="server" Text="Actual Hours:" /> <asp:TextBox ID="lblaHours" runat="server" /><br />
    <asp:Label ID="LabelRetPaid2" runat="server" Text="Retainer Paid:" /> <asp:TextBox ID="lblRetainerPaid" runat="server" /><br />
    <asp:Label ID="LabelRetPaid3" runat="server" Text="Retainer Used:" /> <asp:TextBox ID="lblRetainerUsed" runat="server" /><br />
    <asp:Label ID="LabelRetUsed2" runat="server" Text="Retainer Available:" /> <asp:TextBox ID="lblRetainerAvail" runat="server" /><br />
    <asp:Label ID="LabelBilledPre_Tax" runat="server" Text="Billed (Pre-Tax):" /> <asp:TextBox ID="lblPreTaxBilled" runat="server" /><br />
    <asp:Label ID="LabelNetBilled2" runat="server" Text="Net Billed:" /> <asp:TextBox ID="lblNetAmtBilled" runat="server" /><br />
    <asp:Label ID="LabelTotBilled2" runat="server" Text="Total Billed:" /> <asp:TextBox ID="lblTotAmtBilled" runat="server" /><br />
    <asp:Label ID="LabelTotPaid2" runat="server" Text="Total Paid:" /> <asp:TextBox ID="lblTotAmtPaid" runat="server" /><br />
    <asp:Label ID="Label104" runat="server" Text="Amount Owed:" /> <asp:TextBox ID="lblTotalAmtOwed" runat="server" /><br />
    <asp:Label ID="lbl_TotalSpent" runat="server" Text="Total Spent:" /> <asp:TextBox ID="lbl_TotalSpents" runat="server" /><br />
    </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="ClientHistory" runat="server">
    <iframe id="ifClientHistory" runat="server" src="about:blank" frameborder="0" style="display:none;width:100%;height:400px;border:0"></iframe>
    </asp:Panel>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hdnClientViewFocus" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="PanelToShow" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="Hidden1" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <input type="hidden" id="Hidden2" name="Hidden2" />
  </form>
</body>
</html>
