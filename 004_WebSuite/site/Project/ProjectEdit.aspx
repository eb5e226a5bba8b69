<%@ Page Inherits="WebSuite.Project_ProjectEdit" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
      <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
      <asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
      <asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" />
      <asp:LinkButton ID="lnkTasks" runat="server" Text="Tasks" />
      <asp:LinkButton ID="lnkViewTasks" runat="server" Text="View Tasks" />
      <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
      <asp:LinkButton ID="lnkProjHistory" runat="server" Text="History" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkPrintProjectDetailList" runat="server" Text="Print Project Master File (detail)" />
      <asp:LinkButton ID="lnkPrintProjectAcctTranDetails" runat="server" Text="Print Account Transaction" />
      <asp:LinkButton ID="lnkPrintProjectTEAcct" runat="server" Text="Print Project Account Details" />
      <asp:LinkButton ID="lnkPrintProjectExpenseByExp" runat="server" Text="Print Project Expense By Expense Code" />
      <asp:LinkButton ID="lnkPrintProjectGrps" runat="server" Text="Print Project Groups" />
      <asp:LinkButton ID="lnkPrintProjectMgrBillngAnalys" runat="server" Text="Print Project Manager Billing Analysis" />
      <asp:LinkButton ID="lnkPrintProjectTE" runat="server" Text="Print Project Time and Expense" />
      <asp:LinkButton ID="lnkPrintProjectTimeRecords" runat="server" Text="Print Project Time Records" />
      <asp:LinkButton ID="lnkPrintProjectDueDate" runat="server" Text="Print Project Due Date" />
    </asp:Panel>
    <asp:Label ID="lblSelectedProject" runat="server" />
    <asp:Panel ID="pnlTab" runat="server">
      <asp:Panel ID="btnGeneral" runat="server">General</asp:Panel>
      <asp:Panel ID="btnBilling" runat="server">Billing</asp:Panel>
      <asp:Panel ID="btnOptions" runat="server">Options</asp:Panel>
      <asp:Panel ID="btnDefaults" runat="server">Defaults</asp:Panel>
      <asp:Panel ID="btnTemplates" runat="server">Templates</asp:Panel>
      <asp:Panel ID="btnAccount" runat="server">Account</asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlGeneralTab" runat="server">
      <asp:Label ID="lblProject" runat="server" Text="Project ID:" /> <asp:TextBox ID="lblID" runat="server" /><br />
      <asp:Label ID="lblProjCode" runat="server" Text="Project Code:" /> <asp:TextBox ID="txtCode" runat="server" /><br />
      <asp:Label ID="lblProjPhase" runat="server" Text="Phase:" /> <asp:TextBox ID="txtPhase" runat="server" /><br />
      <asp:Label ID="Label3" runat="server" Text="Name:" /> <asp:TextBox ID="txtName" runat="server" /><br />
      <asp:Label ID="Label14" runat="server" /> <asp:TextBox ID="txtClientAjax" runat="server" AutoPostBack="True" /><asp:Image ID="imgLstClient" runat="server" /><asp:ImageButton ID="cmdAddNewClient" runat="server" AlternateText="Add New Client" /><asp:LinkButton ID="lnklistClient" runat="server" Text="Client List..." /><asp:LinkButton ID="lnkClientFilters" runat="server" Text="Client Filters" /><br />
      <asp:Label ID="Label4" runat="server" Text="Manager:" /> <asp:TextBox ID="txtMangr" runat="server" /><asp:Image ID="imgList" runat="server" /><asp:LinkButton ID="listlinkMgr" runat="server" Text="Manager List..." /><asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="Employee Filters" /><br />
      <asp:Label ID="Label6" runat="server" Text="Status:" /> <asp:DropDownList ID="cmbStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem><asp:ListItem>Main</asp:ListItem><asp:ListItem>Completed</asp:ListItem><asp:ListItem>Hold</asp:ListItem><asp:ListItem>Canceled</asp:ListItem><asp:ListItem>Archived</asp:ListItem></asp:DropDownList><br />
      <asp:Label ID="Label5" runat="server" Text="Contract Type:" /> <asp:DropDownList ID="cmbContractType" runat="server" AutoPostBack="True"><asp:ListItem>Hourly</asp:ListItem><asp:ListItem>Fixed</asp:ListItem><asp:ListItem>Percentage</asp:ListItem><asp:ListItem>Hourly Not to Exceed</asp:ListItem><asp:ListItem>Recurring</asp:ListItem><asp:ListItem>Recurring With Cap</asp:ListItem><asp:ListItem>Recurring + Expense</asp:ListItem><asp:ListItem>Recurring + Hourly</asp:ListItem><asp:ListItem>Cost + Fixed Fee</asp:ListItem><asp:ListItem>Cost + Percentage</asp:ListItem><asp:ListItem>Marketing</asp:ListItem><asp:ListItem>Overhead</asp:ListItem></asp:DropDownList><br />
      <asp:Label ID="Label11" runat="server" Text="Contract Amount:" /> <asp:TextBox ID="txtContractAmt" runat="server" /><asp:TextBox ID="txtContAmtHide" runat="server" Visible="False" /><br />
      <asp:Label ID="Label30" runat="server" Text="Labor Amount:" /> <asp:TextBox ID="txtLaborAmt" runat="server" /><br />
      <asp:Label ID="Label31" runat="server" Text="Expense Amount:" /> <asp:TextBox ID="txtExpAmt" runat="server" /><br />
      <asp:Label ID="lblFixedFee" runat="server" Text="Fixed Fee:" /> <asp:TextBox ID="txtFixedFee" runat="server" /><br />
      <asp:Label ID="lblPercent" runat="server" Text="Fixed Fee %:" /> <asp:TextBox ID="txtFixedFeePercentage" runat="server" /><br />
      <asp:Label ID="Label23" runat="server" Text="% Complete:" /> <asp:TextBox ID="txtProjPercentComplete" runat="server" /><br />
      <asp:Label ID="lblProjSettelement" runat="server" /> <asp:TextBox ID="txtProjectSettelementAmt" runat="server" /><br />
      <asp:CheckBox ID="ChkSameasClient" runat="server" Text="Address same as client" /><br />
      <asp:Label ID="Label16" runat="server" Text="Street:" /> <asp:TextBox ID="txtStreet" runat="server" /><br />
      <asp:Label ID="lblStreet2" runat="server" Text="Street 2:" /> <asp:TextBox ID="txtStreet2" runat="server" /><br />
      <asp:Label ID="Label17" runat="server" Text="City:" /> <asp:TextBox ID="txtCity" runat="server" /><br />
      <asp:Label ID="lblProjState" runat="server" Text="State:" /> <asp:TextBox ID="txtState" runat="server" /><br />
      <asp:Label ID="lblProjZip" runat="server" Text="Zip:" /> <asp:TextBox ID="txtZip" runat="server" /><br />
      <asp:Label ID="Label18" runat="server" Text="Country:" /> <asp:TextBox ID="txtCountry" runat="server" /><br />
      <asp:Label ID="Label12" runat="server" Text="PO Number:" /> <asp:TextBox ID="txtPONumber" runat="server" /><br />
      <asp:Label ID="lblProjDueDate" runat="server" Text="Due Date:" /> <asp:TextBox ID="txtProjDueDate" runat="server" /><br />
      <asp:Label ID="Label20" runat="server" Text="Memo:" /> <img id="memoTimeStamp" runat="server" alt="" /><asp:TextBox ID="txtMemo" runat="server" /><br />
      <asp:Label ID="lblEstimate" runat="server" />
      <asp:Panel ID="PanelCustomContainer" runat="server">
        <asp:Label ID="lblProjOther1" runat="server" /> <asp:TextBox ID="txtOther1" runat="server" style="top:0px;left:0px;width:150px;" /><br />
        <asp:Label ID="lblProjOther2" runat="server" /> <asp:TextBox ID="txtOther2" runat="server" style="top:24px;left:0px;width:150px;" /><br />
        <asp:Label ID="lblProjOther3" runat="server" /> <asp:TextBox ID="txtOther3" runat="server" style="top:48px;left:0px;width:150px;" /><br />
        <asp:Label ID="lblProjOther4" runat="server" /> <asp:TextBox ID="txtOther4" runat="server" style="top:72px;left:0px;width:150px;" /><br />
      </asp:Panel>
      <asp:Panel ID="PanelCustomContainer2" runat="server">
        <asp:Label ID="lblProjOther5" runat="server" /> <asp:TextBox ID="txtOther5" runat="server" style="top:0px;left:0px;width:150px;" /><br />
        <asp:Label ID="lblProjOther6" runat="server" /> <asp:TextBox ID="txtOther6" runat="server" style="top:24px;left:0px;width:150px;" /><br />
        <asp:Label ID="lblProjOther7" runat="server" /> <asp:TextBox ID="txtOther7" runat="server" style="top:48px;left:0px;width:150px;" /><br />
      </asp:Panel>
      <asp:Panel ID="pnlGrouping" runat="server">
        <asp:Label ID="Label125" runat="server" Text="Default Group:" /> <asp:TextBox ID="txtDefaultGroup" runat="server" /><asp:Image ID="lstGpID" runat="server" /><br />
        <asp:Label ID="Label126" runat="server" Text="Groups:" /> <img id="imgGroups" runat="server" alt="" /> <asp:Label ID="Label124" runat="server" />
        <asp:Panel ID="PnlProjectGroups" runat="server">
          <asp:Label ID="Label8" runat="server" Text="Find group:" /> <asp:TextBox ID="txtProjGrp" runat="server" /><br />
          <asp:Label ID="lblCustomHR" runat="server" Text="Project groups:" /> <asp:CheckBoxList ID="lstGroups" runat="server" />
        </asp:Panel>
      </asp:Panel>
      <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Use filters" />
    </asp:Panel>
    <asp:Panel ID="pnlBillingTab" runat="server">
      <asp:Label ID="Label35" runat="server" />
      <asp:Label ID="Label38" runat="server" Text="Recurring Amount:" /> <asp:TextBox ID="mskRecurring" runat="server" /><br />
      <asp:Label ID="Label39" runat="server" Text="Frequency:" /> <asp:DropDownList ID="cmbFreq" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Biweekly</asp:ListItem><asp:ListItem>Semimonthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem><asp:ListItem>Bimonthly</asp:ListItem><asp:ListItem>Quarterly</asp:ListItem><asp:ListItem>Semi-Annually</asp:ListItem><asp:ListItem>Annually</asp:ListItem></asp:DropDownList><br />
      <asp:Label ID="Label21" runat="server" Text="Start Date:" /> <asp:TextBox ID="txtStartDay" runat="server" /><br />
      <asp:ImageButton ID="imgBillingSchedule" runat="server" AlternateText="Billing Schedule" /><br />
      <asp:Label ID="lblMinRetainer" runat="server" Text="Minimum Retainer:" /> <asp:TextBox ID="txtMinRetainer" runat="server" /><br />
      <asp:Label ID="Label45" runat="server" Text="Retainer Amount:" /> <asp:TextBox ID="mskRetainerAmt" runat="server" /><asp:ImageButton ID="cmdRetainerPrint" runat="server" AlternateText="Print Retainer Invoice" /><br />
      <asp:LinkButton ID="lnkRetainerInvoice1" runat="server" Text="Print Retainer Invoice" />
      <asp:LinkButton ID="lnkRetainerInvoice2" runat="server" Text="Print Retainer Invoice with memo" />
      <asp:LinkButton ID="lnkRetainerInvoice3" runat="server" Text="Print Retainer Invoice (Template-2)" /><br />
      <asp:Label ID="Label94" runat="server" />
      <asp:Label ID="Label96" runat="server" Text="Retainage %:" /> <asp:TextBox ID="txtRetainage" runat="server" /><br />
      <asp:Label ID="Label95" runat="server" Text="Retainage Maximum Amount:" /> <asp:TextBox ID="txtRetainageMaxAmt" runat="server" /><br />
      <asp:Label ID="Label36" runat="server" />
      <asp:Label ID="lblSFS" runat="server" Text="Service Fee Schedule:" /> <asp:DropDownList ID="cmbFS2" runat="server" DataValueField="FSID" DataTextField="myText" /><br />
      <asp:Label ID="lblExpFS" runat="server" Text="Expense Fee Schedule:" /> <asp:DropDownList ID="cmbFSExp2" runat="server" DataValueField="FSExpID" DataTextField="myText" /><br />
      <asp:Label ID="lblTrigType" runat="server" Text="Delayed Fee Schedule" /><br />
      <asp:Label ID="Label46" runat="server" Text="Fee Schedule after trigger:" /> <asp:DropDownList ID="cmbDFS2" runat="server" DataValueField="FSID" DataTextField="myText" /><br />
      <asp:Label ID="lblTriggerType" runat="server" Text="Trigger Type:" /> <asp:DropDownList ID="ddlTriggerType" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Retainer Used</asp:ListItem><asp:ListItem>Recurring Amount</asp:ListItem><asp:ListItem>Hours</asp:ListItem><asp:ListItem>Amount</asp:ListItem></asp:DropDownList><br />
      <asp:Label ID="lblTriggerValue" runat="server" Text="Trigger Value:" /> <asp:TextBox ID="txtTriggerValue" runat="server" /><br />
      <asp:HyperLink ID="lnkEstimate" runat="server" /> <asp:DropDownList ID="ddlEstimate" runat="server" DataValueField="BudgetID" DataTextField="myText" /><asp:HyperLink ID="lnkViewCumulativeEstimate" runat="server" /><br />
      <asp:HyperLink ID="lnkBudget" runat="server" /> <asp:DropDownList ID="cmbBudget" runat="server" DataValueField="BudgetID" DataTextField="myText" /><asp:HyperLink ID="lnkViewCumulativeBudget" runat="server" /><br />
      <asp:Label ID="Label9" runat="server" />
      <asp:Label ID="Label25" runat="server" Text="Terms:" /> <asp:DropDownList ID="ddProjectTerm" runat="server" /><br />
      <asp:Label ID="Label24" runat="server" Text="Currency:" /> <asp:DropDownList ID="ddProjectCurrency" runat="server" /><br />
      <asp:Label ID="Label86" runat="server" Text="Interest after days:" /> <asp:TextBox ID="txtInterestDays" runat="server" /><br />
      <asp:Label ID="Label85" runat="server" Text="Interest % monthly:" /> <asp:TextBox ID="txtInterestMonthly" runat="server" /><br />
      <asp:Label ID="Label37" runat="server" />
      <asp:Label ID="Label43" runat="server" Text="Profile Code:" /> <asp:TextBox ID="txtProfileCode" runat="server" /><br />
      <asp:Label ID="Label44" runat="server" Text="Contact:" /> <asp:DropDownList ID="cmbContact2" runat="server" DataValueField="CliConID" DataTextField="CliConID" /><asp:ImageButton ID="imgClientContact" runat="server" AlternateText="Client Contact" /><br />
      <asp:CheckBox ID="SendInvoiceToContacts" runat="server" Text="Send invoice to contacts" /><br />
      <asp:CheckBox ID="chkJoint_Invoice" runat="server" Text="Joint invoice" /><br />
      <asp:CheckBox ID="chkEmail_Invoice" runat="server" Text="E-mail invoice" /><br />
      <asp:CheckBox ID="chkCustInvoiceNo" runat="server" Text="Use custom invoice number" /><br />
      <asp:Label ID="Label90" runat="server" />
      <asp:Label ID="Label93" runat="server" Text="Invoice Number Prefix:" /> <asp:TextBox ID="txtLastInvNoPrefix" runat="server" /><br />
      <asp:Label ID="Label91" runat="server" Text="Last Invoice Number:" /> <asp:TextBox ID="txtLastInvNo" runat="server" /><br />
      <asp:Label ID="Label92" runat="server" Text="Invoice Number Suffix:" /> <asp:TextBox ID="txtLastInvNoSuffix" runat="server" /><br />
      <asp:Label ID="Label15" runat="server" Text="Memo on Invoice:" /> <asp:TextBox ID="txtMenoOnInvoice" runat="server" /><br />
      <asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" /><asp:Image ID="imgMemorize" runat="server" />
      <asp:DropDownList ID="ddHddAddLst" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlOptionTab" runat="server">
      <asp:CheckBox ID="chkProjectIsPhase" runat="server" Text="Set this project as phase of:" /><br />
      <asp:Label ID="Label89" runat="server" Text="Main Project:" /> <asp:TextBox ID="txtProjPhase" runat="server" /><asp:LinkButton ID="lstProject" runat="server" Text="Project List..." /><br />
      <asp:Label ID="Label77" runat="server" /> <asp:TextBox ID="txtPhasePercent" runat="server" /><br />
      <asp:Label ID="Label78" runat="server" Text="Phase Description:" /> <asp:TextBox ID="txtPhaseDescription" runat="server" /><br />
      <asp:Button ID="btnCreatePhase" runat="server" Text="Create Phase" /><br />
      <asp:Panel ID="pnlSubOptions" runat="server">
        <asp:Label ID="lblProjMST" runat="server" Text="Main Service Tax:" /> <asp:TextBox ID="MainServiceTax" runat="server" /> <asp:Label ID="Label87" runat="server" /><br />
        <asp:CheckBox ID="chkMSTExcServiceTax" runat="server" Text="Main service tax excludes item service tax" /><br />
        <asp:Label ID="lblProjMET" runat="server" Text="Main Expense Tax:" /> <asp:TextBox ID="MainExpenseTax" runat="server" /> <asp:Label ID="Label76" runat="server" /><br />
        <asp:CheckBox ID="chkMETExcExpenseTax" runat="server" Text="Main expense tax excludes item expense tax" /><br />
      </asp:Panel>
      <asp:Label ID="lblRules" runat="server" Text="Rules" /><br />
      <asp:Panel ID="pnlRules" runat="server">
        <asp:CheckBox ID="ChkPCOff" runat="server" Text="Project control off" /><br />
        <asp:CheckBox ID="chkSkipTEEval" runat="server" Text="Skip time entry evaluation" /><br />
        <asp:CheckBox ID="chkSkipELEval" runat="server" Text="Skip expense log evaluation" /><br />
        <asp:CheckBox ID="chkStopatLimit" runat="server" Text="Stop at limit" /><br />
        <asp:CheckBox ID="chkCtrlHrs" runat="server" Text="Stop at controlled hours" /><br />
        <asp:CheckBox ID="chkCtrlUnits" runat="server" Text="Stop at controlled expense units" /><br />
        <asp:CheckBox ID="chkUnPostTEEL" runat="server" Text="Prevent time entries" /><br />
        <asp:CheckBox ID="chkUnPostEL" runat="server" Text="Prevent expense entries" /><br />
        <asp:CheckBox ID="chkautoappTE" runat="server" Text="Auto-approve time entries" /><br />
        <asp:CheckBox ID="chkautoappEL" runat="server" Text="Auto-approve expense entries" /><br />
        <asp:CheckBox ID="chkTEMemoRequired" runat="server" Text="Memo required on time entries" /><br />
        <asp:CheckBox ID="chkELMemoRequired" runat="server" Text="Memo required on expense entries" /><br />
        <asp:CheckBox ID="chkTElnkInv" runat="server" Text="Link time entry attachments to invoices" /><br />
        <asp:CheckBox ID="chkELlnkInv" runat="server" Text="Link expense attachments to invoices" /><br />
        <asp:CheckBox ID="chkACRateSwitch" runat="server" Text="Use rates in activity codes" /><br />
        <asp:CheckBox ID="chkUseEmpfromBudg" runat="server" Text="Budgeted employees only" /><br />
        <asp:CheckBox ID="chkUse_ACfromBudgetOnly" runat="server" Text="Budgeted activities only" /><br />
        <asp:CheckBox ID="chkUse_ECfromBudgetOnly" runat="server" Text="Budgeted expenses only" /><br />
        <asp:CheckBox ID="chkProjectMemo" runat="server" Text="Use project memo on invoices" /><br />
        <asp:CheckBox ID="chkAlwaysShowBR" runat="server" Text="Always show in Billing Review" /><br />
        <asp:CheckBox ID="chkShowGSTOnInvoices" runat="server" Text="Show GST on invoices" /><br />
        <asp:CheckBox ID="ChkShowAccountSummaryOnInvoices" runat="server" Text="Show account summary on invoices" /><br />
        <asp:CheckBox ID="chkTaxExempted" runat="server" Text="Tax exempt" /><br />
        <asp:CheckBox ID="chkExpensePartOfContract" runat="server" Text="Expenses are part of the contract" /><br />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlDefaults" runat="server">
      <asp:Label ID="Label81" runat="server" Text="Accounts Receivable:" /> <asp:DropDownList ID="ddAccountsReceivable" runat="server" /><br />
      <asp:Label ID="Label82" runat="server" Text="Income Account:" /> <asp:DropDownList ID="ddIncomeAccount" runat="server" /><br />
      <asp:Label ID="Label83" runat="server" Text="Expense Account:" /> <asp:DropDownList ID="ddExpenseAccount" runat="server" /><br />
      <asp:Label ID="Label84" runat="server" Text="Retainer Liability Account:" /> <asp:DropDownList ID="ddRetLiabilityAcct" runat="server" /><br />
      <asp:Label ID="Label88" runat="server" Text="Class:" /> <asp:DropDownList ID="ddClassList" runat="server" /><br />
      Inactive Class: <asp:TextBox ID="txtInactiveClass" runat="server" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlTemplates" runat="server">
      <asp:CheckBox ID="ddInvType" runat="server" Text="Custom invoice template" /><br />
      <asp:Label ID="Label1" runat="server" Text="Invoice Template:" /> <asp:TextBox ID="txtInvFile" runat="server" /><asp:Image ID="cmdBrowseInv" runat="server" /><br />
      <asp:CheckBox ID="ddJointType" runat="server" Text="Custom joint invoice template" /><br />
      <asp:Label ID="Label22" runat="server" Text="Joint Invoice Template:" /> <asp:TextBox ID="txtJointFile" runat="server" /><asp:Image ID="cmdBrowseJoint" runat="server" /><br />
      <asp:CheckBox ID="ddStatType" runat="server" Text="Custom statement template" /><br />
      <asp:Label ID="Label26" runat="server" Text="Statement Template:" /> <asp:TextBox ID="txtStatFile" runat="server" /><asp:Image ID="cmdBrowseStat" runat="server" /><br />
      <asp:CheckBox ID="ddMIType" runat="server" Text="Custom manual invoice template" /><br />
      <asp:Label ID="Label27" runat="server" Text="Manual Invoice Template:" /> <asp:TextBox ID="txtMIFile" runat="server" /><asp:Image ID="cmdBrowseMI" runat="server" /><br />
      <asp:Label ID="Label28" runat="server" /> <asp:Label ID="Label29" runat="server" /> <asp:Label ID="Label32" runat="server" /> <asp:Label ID="Label33" runat="server" /> <asp:Label ID="Label34" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlAccountTab" runat="server">
      <asp:Panel ID="pnlDatefilters" runat="server">
        <asp:Label ID="lblfilter" runat="server" Text="Date Range:" /> <asp:DropDownList ID="ddDateRange" runat="server" /><br />
        <asp:Label ID="lblFrom" runat="server" Text="From:" /> <asp:TextBox ID="txtFromDate" runat="server" /><br />
        <asp:Label ID="lblTo" runat="server" Text="To:" /> <asp:TextBox ID="txtToDate" runat="server" /><br />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
      </asp:Panel>
      <asp:CheckBox ID="chkCumulativeData" runat="server" AutoPostBack="True" Text="Cumulative data of all phases" /><br />
      <asp:LinkButton ID="lnkPrintAccount" runat="server" Text="Print Project Account Tab" />
      <asp:Panel ID="pnlAccountDetails" runat="server">
        <asp:Label ID="lblHeaderBilled" runat="server" Text="Billed" /><br />
        <asp:Label ID="Label47" runat="server" Text="Total Amount Billed:" /> <asp:TextBox ID="lblTotAmtBilled" runat="server" /><br />
        <asp:Label ID="Label48" runat="server" Text="Gross Billed:" /> <asp:TextBox ID="lblGrossBilled" runat="server" /><br />
        <asp:Label ID="Label49" runat="server" Text="Services Billed to Date:" /> <asp:TextBox ID="lblServiceAmtBilledToDt" runat="server" /><br />
        <asp:Label ID="Label50" runat="server" Text="Extra Services Billed:" /> <asp:TextBox ID="lblExtraServicesBilled" runat="server" /><br />
        <asp:Label ID="Label52" runat="server" Text="Total Services Billed:" /> <asp:TextBox ID="lblTotalServicesBilled" runat="server" /><br />
        <asp:Label ID="Label53" runat="server" Text="Expenses Billed to Date:" /> <asp:TextBox ID="lblExpenseAmtBilledToDt" runat="server" /><br />
        <asp:Label ID="Label54" runat="server" Text="Expenses Billed:" /> <asp:TextBox ID="lblExpBilled" runat="server" /><br />
        <asp:Label ID="Label55" runat="server" Text="Extra Expenses Billed:" /> <asp:TextBox ID="lblExtraExpBIlled" runat="server" /><br />
        <asp:Label ID="Label56" runat="server" Text="Earned Value:" /> <asp:TextBox ID="lblEarnedValue" runat="server" /><br />
        <asp:Label ID="Label57" runat="server" Text="Earned Value %:" /> <asp:TextBox ID="lblEarnedValuePercent" runat="server" /><br />
        <asp:Label ID="Label120" runat="server" Text="Unbilled" /><br />
        <asp:Label ID="Label58" runat="server" Text="Services Unbilled:" /> <asp:TextBox ID="lblServicesUnBilled" runat="server" /><br />
        <asp:Label ID="Label59" runat="server" Text="Extra Services Unbilled:" /> <asp:TextBox ID="lblExtraServicesUnBilled" runat="server" /><br />
        <asp:Label ID="Label60" runat="server" Text="Total Services Unbilled:" /> <asp:TextBox ID="lblTotalServicesUnBilled" runat="server" /><br />
        <asp:Label ID="Label61" runat="server" Text="Expenses Unbilled:" /> <asp:TextBox ID="lblExpUnBilled" runat="server" /><br />
        <asp:Label ID="Label62" runat="server" Text="Extra Expenses Unbilled:" /> <asp:TextBox ID="lblExtraExpUnBilled" runat="server" /><br />
        <asp:Label ID="Label63" runat="server" Text="Total Expenses Unbilled:" /> <asp:TextBox ID="lblTotalExpUnBilled" runat="server" /><br />
        <asp:Label ID="Label65" runat="server" Text="Total Unbilled:" /> <asp:TextBox ID="lblTotalUnBilled" runat="server" /><br />
        <asp:Label ID="Label121" runat="server" Text="Billable" /><br />
        <asp:Label ID="Label66" runat="server" Text="Total Actual Hours:" /> <asp:TextBox ID="LblTotalAHours" runat="server" /><br />
        <asp:Label ID="Label123" runat="server" Text="Total Billable Hours:" /> <asp:TextBox ID="LblTotalBHours" runat="server" /><br />
        <asp:Label ID="Label68" runat="server" Text="Net Labor Billable:" /> <asp:TextBox ID="lblNetLaborBillAmt" runat="server" /><br />
        <asp:Label ID="Label69" runat="server" Text="Extra Labor Billable:" /> <asp:TextBox ID="lblExtraLaborAmt" runat="server" /><br />
        <asp:Label ID="Label70" runat="server" Text="Total Labor Billable:" /> <asp:TextBox ID="lblTotLbrBillAmt" runat="server" /><br />
        <asp:Label ID="Label72" runat="server" Text="Extra Expenses Billable:" /> <asp:TextBox ID="lblExtraExpBillable" runat="server" /><br />
        <asp:Label ID="Label73" runat="server" Text="Total Expenses Billable:" /> <asp:TextBox ID="lblTotalExpBillable" runat="server" /><br />
        Total Expense Billable Amount: <asp:TextBox ID="lblTotExpBillAmt" runat="server" /><br />
        Total Billable: <asp:TextBox ID="lblTotalBillable" runat="server" /><br />
        Total Amount Billable: <asp:TextBox ID="lblTotAmtBillable" runat="server" /><br />
        Bill Amount: <asp:TextBox ID="lblBillAmt" runat="server" /><br />
        <asp:Label ID="Label122" runat="server" Text="Cost" /><br />
        <asp:Label ID="l0" runat="server" Text="Net Labor Cost:" /> <asp:TextBox ID="lblNetLaborCost" runat="server" /><br />
        <asp:Label ID="l1" runat="server" Text="Extra Labor Cost:" /> <asp:TextBox ID="lblExtraLaborCost" runat="server" /><br />
        <asp:Label ID="l2" runat="server" Text="Total Labor Cost:" /> <asp:TextBox ID="lblTotLbrCostAmt" runat="server" /><br />
        Non-reimbursable Expense Cost: <asp:TextBox ID="lblNonReimbExpCost" runat="server" /><br />
        Reimbursable Expense Cost: <asp:TextBox ID="lblReimbExpCost" runat="server" /><br />
        Total Expense Cost: <asp:TextBox ID="lblTotExpCostAmt" runat="server" /><br />
        Total Cost: <asp:TextBox ID="lblTotalCost" runat="server" /><br />
        <asp:Label ID="lblTotalSpent" runat="server" Text="Total Spent:" /> <asp:TextBox ID="txtTotalSpent" runat="server" /><br />
        Retainer Used: <asp:TextBox ID="lblRetUsed" runat="server" /><br />
        <asp:Label ID="Label71" runat="server" /> <asp:TextBox ID="lblRetainerPaid" runat="server" /><br />
        <asp:Label ID="Label64" runat="server" /> <asp:TextBox ID="lblProjRetainerAvl" runat="server" /><br />
        <asp:Label ID="Label74" runat="server" Text="Client Retainer Available:" /> <asp:TextBox ID="lblCliRetainerAvl" runat="server" /><br />
        Total Amount Paid: <asp:TextBox ID="lblTotAmtPaid" runat="server" /><br />
        Total Amount Owed: <asp:TextBox ID="lblTotalAmtOwed" runat="server" /><br />
      </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlHistory" runat="server">
      <iframe id="ifProjectHistory" runat="server" src="about:blank" frameborder="0" style="display:none;width:100%;height:400px;border:0"></iframe>
    </asp:Panel>
    <asp:HiddenField ID="hdnSetFocus" runat="server" Value="1" />
    <asp:HiddenField ID="hdnPrjPhasesStatusChange" runat="server" />
    <asp:HiddenField ID="hdnContractAmountChanged" runat="server" />
    <asp:HiddenField ID="hdnPrjPhasesCustomInvoicenoChange" runat="server" Value="False" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnPrevContractAmtValue" runat="server" />
    <asp:HiddenField ID="hdnContAmtChangeForPhases" runat="server" />
    <asp:HiddenField ID="hdnContractAmountPhaseChanged" runat="server" />
    <asp:HiddenField ID="ContractAmountValue" runat="server" />
    <asp:HiddenField ID="currentDateCulture" runat="server" />
    <asp:HiddenField ID="hdnContractTypeChanged" runat="server" />
    <asp:HiddenField ID="hdnPrevContractType" runat="server" />
    <asp:HiddenField ID="hdnProjectStatusChanged" runat="server" />
    <asp:HiddenField ID="hdnPrevProjectStatus" runat="server" />
    <asp:HiddenField ID="hdnUpdatePhases" runat="server" />
    <asp:HiddenField ID="hdnProjectChangeTrackFields" runat="server" />
    <asp:HiddenField ID="hdnProjectChangeTrackPrevValues" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="hdnIsPhasedProject" runat="server" />
    <asp:HiddenField ID="hdnInvoiceChange" runat="server" />
    <asp:HiddenField ID="hdnPrevInvTempVal" runat="server" />
    <asp:HiddenField ID="HiddenField2" runat="server" />
    <asp:HiddenField ID="hdnTrackChangesInAccounting" runat="server" />
    <asp:HiddenField ID="hdnParentOnly" runat="server" Value="True" />
    <asp:HiddenField ID="hdnGetClientSFSnEFSConfirm" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hiddenProPercentComp" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="hdnPrevClient" runat="server" />
    <asp:TextBox ID="HiddenField1" runat="server" />
    <asp:TextBox ID="txtpnl" runat="server" />
    <asp:TextBox ID="txtTemp" runat="server" />
    <asp:HiddenField ID="hiddenconfirmRetainerInvoice" runat="server" />
    <asp:TextBox ID="txtRulesPanelFlag" runat="server" />
    <asp:HiddenField ID="hdnOldClient" runat="server" />
    <asp:HiddenField ID="hiddenProjPhase" runat="server" />
    <asp:HiddenField ID="hdnIsContactChange" runat="server" />
    <asp:HiddenField ID="hdnMainProjAddress" runat="server" />
</form>
</body>
</html>
