<%@ Page AutoEventWireup="false" Inherits="WebSuite.frmProjectChange" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="CountHiddenField" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="PnlProjectBatchChange" runat="server">
      <asp:Label ID="lblApplyChangesTo" runat="server" Text="Apply changes to:" /><br />
      <asp:RadioButton ID="optProjects" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Selected projects" /><br />
      Projects: <asp:TextBox ID="txtSelectProj" runat="server" /><asp:ImageButton ID="Image1" runat="server" AlternateText="List" />
      <asp:Panel ID="PanProj" runat="server">
        <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ProjectName" HeaderText="Name" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" />
      </Columns>
    </asp:DataGrid>
      </asp:Panel>
      <asp:RadioButton ID="optPG" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Project groups" /><br />
      Project Groups: <asp:TextBox ID="txtProjGroups" runat="server" /><asp:Image ID="imgListGroups" runat="server" /><br />
      <asp:Label ID="lblMainDetails" runat="server" Text="Main details" /><br />
      <asp:CheckBox ID="chkName" runat="server" Text="Change name" /><br />
      Name: <asp:TextBox ID="txtName" runat="server" /><br />
      <asp:CheckBox ID="chkClientId" runat="server" Text="Change client" /><br />
      Client: <asp:TextBox ID="txtClientID" runat="server" AutoPostBack="True" /><asp:Image ID="imgListClientID" runat="server" /><br />
      <asp:CheckBox ID="chkContact" runat="server" Text="Change contact" /><br />
      Contact: <asp:DropDownList ID="cmbCliConID" runat="server" DataValueField="CliConID" DataTextField="CliConID" /><br />
      <asp:CheckBox ID="chkProjMang" runat="server" Text="Change manager" /><br />
      Manager: <asp:TextBox ID="txtEmpID" runat="server" /><asp:Image ID="imgListEmpID" runat="server" /><br />
      <asp:CheckBox ID="chkProjStatus" runat="server" Text="Change status" /><br />
      Status: <asp:DropDownList ID="cmbProjStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem><asp:ListItem>Main</asp:ListItem><asp:ListItem>Completed</asp:ListItem><asp:ListItem>Hold</asp:ListItem><asp:ListItem>Canceled</asp:ListItem><asp:ListItem>Archived</asp:ListItem></asp:DropDownList><br />
      <asp:CheckBox ID="chkConType" runat="server" Text="Change contract type" /><br />
      Contract Type: <asp:DropDownList ID="cmbContType" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Hourly</asp:ListItem><asp:ListItem>Fixed</asp:ListItem><asp:ListItem>Percentage</asp:ListItem><asp:ListItem>Hourly Not to Exceed</asp:ListItem><asp:ListItem>Recurring</asp:ListItem><asp:ListItem>Recurring With Cap</asp:ListItem><asp:ListItem>Recurring + Expense</asp:ListItem><asp:ListItem>Recurring + Hourly</asp:ListItem><asp:ListItem>Cost + Fixed Fee</asp:ListItem><asp:ListItem>Cost + Percentage</asp:ListItem><asp:ListItem>Marketing</asp:ListItem><asp:ListItem>Overhead</asp:ListItem></asp:DropDownList><br />
      <asp:CheckBox ID="chkContAmt" runat="server" Text="Change contract amount" /><br />
      Contract Amount: <asp:TextBox ID="txtContractAmt" runat="server" /><br />
      <asp:CheckBox ID="ChkDue" runat="server" Text="Change due date" /><br />
      Due Date: <asp:TextBox ID="txtDueDate" runat="server" /><br />
      <div id="Div3" runat="server"></div>
      <asp:CheckBox ID="chkJointInv" runat="server" Text="Joint invoice" /><br />
      <asp:CheckBox ID="chkInvoiceEmail" runat="server" Text="E-mail invoice" /><br />
      <asp:CheckBox ID="chkCurrency" runat="server" Text="Change currency" /><br />
      Currency: <asp:DropDownList ID="cboCurrency" runat="server" /><br />
      <asp:CheckBox ID="chkBudID" runat="server" Text="Change budget" /><br />
      Budget: <asp:DropDownList ID="cmbBudget" runat="server" DataValueField="BudgetID" DataTextField="myText" /><br />
      <asp:CheckBox ID="chkFeeSchd" runat="server" Text="Change service fee schedule" /><br />
      Service Fee Schedule: <asp:DropDownList ID="cmbFeeSchd" runat="server" DataValueField="FSID" DataTextField="myText" /><br />
      <asp:CheckBox ID="chkExpFeeSchd" runat="server" Text="Change expense fee schedule" /><br />
      Expense Fee Schedule: <asp:DropDownList ID="cmbExpFeeSchd" runat="server" DataValueField="FSExpID" DataTextField="myText" /><br />
      <asp:CheckBox ID="chkRecrrAmt" runat="server" Text="Change recurring amount" /><br />
      Recurring Amount: <asp:TextBox ID="txtRecrAmt" runat="server" /><br />
      <asp:CheckBox ID="chkRecrrFreq" runat="server" Text="Change recurring frequency" /><br />
      Recurring Frequency: <asp:DropDownList ID="cmbRecrFreq" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Biweekly</asp:ListItem><asp:ListItem>Semimonthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem><asp:ListItem>Bimonthly</asp:ListItem><asp:ListItem>Quarterly</asp:ListItem><asp:ListItem>Semi-Annually</asp:ListItem><asp:ListItem>Annually</asp:ListItem></asp:DropDownList><br />
      <asp:CheckBox ID="chkTerm" runat="server" Text="Change terms" /><br />
      Terms: <asp:DropDownList ID="cboTerms" runat="server" /><br />
      <asp:CheckBox ID="chkClassChng" runat="server" Text="Change class" /><br />
      Class: <asp:DropDownList ID="ddClassChng" runat="server" /><br />
      <asp:Label ID="lblChaneOtherSettings" runat="server" Text="Other settings" /><br />
      <asp:CheckBox ID="chkMST" runat="server" Text="Change main service tax" /><br />
      Main Service Tax: <asp:TextBox ID="txtMST" runat="server" /><br />
      <asp:CheckBox ID="chkMET" runat="server" Text="Change main expense tax" /><br />
      Main Expense Tax: <asp:TextBox ID="txtMET" runat="server" /><br />
      <asp:CheckBox ID="chkExstPerComp" runat="server" Text="Change % complete" /><br />
      % Complete: <asp:TextBox ID="txtPerComp" runat="server" /><br />
      <asp:ImageButton ID="imgCustomSection" runat="server" AlternateText="Custom Fields" /><br />
      <asp:CheckBox ID="chkOther1" runat="server" Text="Change" /> <asp:Label ID="lblOther1" runat="server" /> <asp:TextBox ID="txtOther1" runat="server" /><br />
      <asp:CheckBox ID="chkOther2" runat="server" Text="Change" /> <asp:Label ID="lblOther2" runat="server" /> <asp:TextBox ID="txtOther2" runat="server" /><br />
      <asp:CheckBox ID="chkOther3" runat="server" Text="Change" /> <asp:Label ID="lblOther3" runat="server" /> <asp:TextBox ID="txtOther3" runat="server" /><br />
      <asp:CheckBox ID="chkOther4" runat="server" Text="Change" /> <asp:Label ID="lblOther4" runat="server" /> <asp:TextBox ID="txtOther4" runat="server" /><br />
      <asp:CheckBox ID="chkOther5" runat="server" Text="Change" /> <asp:Label ID="lblOther5" runat="server" /> <asp:TextBox ID="txtOther5" runat="server" /><br />
      <asp:CheckBox ID="chkOther6" runat="server" Text="Change" /> <asp:Label ID="lblOther6" runat="server" /> <asp:TextBox ID="txtOther6" runat="server" /><br />
      <asp:CheckBox ID="chkOther7" runat="server" Text="Change" /> <asp:Label ID="lblOther7" runat="server" /> <asp:TextBox ID="txtOther7" runat="server" /><br />
      <asp:Label ID="Label22" runat="server" /><asp:CheckBox ID="ddInvType" runat="server" Text="Change invoice template" /><br />
      <asp:Label ID="Label29" runat="server" Text="Invoice Template:" /> <asp:TextBox ID="txtInvFile" runat="server" /><asp:Image ID="cmdBrowseInv" runat="server" /><br />
      <asp:Label ID="Label26" runat="server" /><asp:CheckBox ID="ddJointType" runat="server" Text="Change joint invoice template" /><br />
      <asp:Label ID="Label32" runat="server" Text="Joint Invoice Template:" /> <asp:TextBox ID="txtJointFile" runat="server" /><asp:Image ID="cmdBrowseJoint" runat="server" /><br />
      <asp:Label ID="Label27" runat="server" /><asp:CheckBox ID="ddStatType" runat="server" Text="Change statement template" /><br />
      <asp:Label ID="Label33" runat="server" Text="Statement Template:" /> <asp:TextBox ID="txtStatFile" runat="server" /><asp:Image ID="cmdBrowseStat" runat="server" /><br />
      <asp:Label ID="Label28" runat="server" /><asp:CheckBox ID="ddMIType" runat="server" Text="Change manual invoice template" /><br />
      <asp:Label ID="Label34" runat="server" Text="Manual Invoice Template:" /> <asp:TextBox ID="txtMIFile" runat="server" /><asp:Image ID="cmdBrowseMI" runat="server" /><br />
      <asp:CheckBox ID="chkMemo" runat="server" Text="Change memo" /><br />
      Memo: <asp:TextBox ID="txtMemo" runat="server" /><br />
      Memo change: <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem>Append Top</asp:ListItem><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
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
        <asp:CheckBox ID="chkMSTExcServiceTax" runat="server" Text="Main service tax excludes item service tax" /><br />
        <asp:CheckBox ID="chkMETExcExpenseTax" runat="server" Text="Main expense tax excludes item expense tax" /><br />
        <asp:CheckBox ID="chkProjectMemo" runat="server" Text="Use project memo on invoices" /><br />
        <asp:CheckBox ID="chkAlwaysShowBR" runat="server" Text="Always show in Billing Review" /><br />
        <asp:CheckBox ID="chkShowGSTOnInvoices" runat="server" Text="Show GST on invoices" /><br />
        <asp:CheckBox ID="ChkShowAccountSummaryOnInvoices" runat="server" Text="Show account summary on invoices" /><br />
        <asp:CheckBox ID="chkTaxExempted" runat="server" Text="Tax exempt" /><br />
        <asp:CheckBox ID="chkExpensePartOfContract" runat="server" Text="Expenses are part of the contract" /><br />
      </asp:Panel>
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
</form>
</body>
</html>
