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
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:Panel ID="PnlProjectBatchChange" runat="server" />
    <asp:Label ID="lblApplyChangesTo" runat="server" />
    <asp:RadioButton ID="optProjects" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
    <asp:TextBox ID="txtSelectProj" runat="server" />
    <asp:ImageButton ID="Image1" runat="server" AlternateText="List" />
    <asp:Panel ID="PanProj" runat="server" />
    <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ProjectName" HeaderText="Name" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" />
      </Columns>
    </asp:DataGrid>
    <asp:RadioButton ID="optPG" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
    <asp:TextBox ID="txtProjGroups" runat="server" />
    <asp:Image ID="imgListGroups" runat="server" />
    <asp:Label ID="lblMainDetails" runat="server" />
    <asp:CheckBox ID="chkName" runat="server" />
    <asp:TextBox ID="txtName" runat="server" />
    <asp:TextBox ID="txtContractAmt" runat="server" />
    <asp:CheckBox ID="chkClientId" runat="server" />
    <asp:TextBox ID="txtEmpID" runat="server" />
    <asp:Image ID="imgListEmpID" runat="server" />
    <asp:TextBox ID="txtClientID" runat="server" AutoPostBack="True" />
    <asp:Image ID="imgListClientID" runat="server" />
    <asp:CheckBox ID="chkContact" runat="server" />
    <asp:DropDownList ID="cmbCliConID" runat="server" DataValueField="CliConID" DataTextField="CliConID" />
    <asp:CheckBox ID="chkConType" runat="server" />
    <asp:CheckBox ID="chkProjStatus" runat="server" />
    <asp:CheckBox ID="chkProjMang" runat="server" />
    <asp:DropDownList ID="cmbProjStatus" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem><asp:ListItem>Main</asp:ListItem><asp:ListItem>Completed</asp:ListItem><asp:ListItem>Hold</asp:ListItem><asp:ListItem>Canceled</asp:ListItem><asp:ListItem>Archived</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chkJointInv" runat="server" />
    <asp:CheckBox ID="chkInvoiceEmail" runat="server" />
    <asp:CheckBox ID="chkContAmt" runat="server" />
    <asp:CheckBox ID="ChkDue" runat="server" />
    <asp:DropDownList ID="cmbContType" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Hourly</asp:ListItem><asp:ListItem>Fixed</asp:ListItem><asp:ListItem>Percentage</asp:ListItem><asp:ListItem>Hourly Not to Exceed</asp:ListItem><asp:ListItem>Recurring</asp:ListItem><asp:ListItem>Recurring With Cap</asp:ListItem><asp:ListItem>Recurring + Expense</asp:ListItem><asp:ListItem>Recurring + Hourly</asp:ListItem><asp:ListItem>Cost + Fixed Fee</asp:ListItem><asp:ListItem>Cost + Percentage</asp:ListItem><asp:ListItem>Marketing</asp:ListItem><asp:ListItem>Overhead</asp:ListItem></asp:DropDownList>
    <asp:TextBox ID="txtDueDate" runat="server" />
    <div id="Div3" runat="server"></div>
    <asp:CheckBox ID="chkCurrency" runat="server" />
    <asp:CheckBox ID="chkBudID" runat="server" />
    <asp:CheckBox ID="chkExpFeeSchd" runat="server" />
    <asp:CheckBox ID="chkFeeSchd" runat="server" />
    <asp:CheckBox ID="chkRecrrAmt" runat="server" />
    <asp:CheckBox ID="chkClassChng" runat="server" />
    <asp:DropDownList ID="ddClassChng" runat="server" />
    <asp:CheckBox ID="chkRecrrFreq" runat="server" />
    <asp:CheckBox ID="chkTerm" runat="server" />
    <asp:TextBox ID="txtRecrAmt" runat="server" />
    <asp:Label ID="lblChaneOtherSettings" runat="server" />
    <asp:CheckBox ID="chkMST" runat="server" />
    <asp:TextBox ID="txtMST" runat="server" />
    <asp:CheckBox ID="chkMET" runat="server" />
    <asp:TextBox ID="txtMET" runat="server" />
    <asp:CheckBox ID="chkExstPerComp" runat="server" />
    <asp:TextBox ID="txtPerComp" runat="server" />
    <asp:DropDownList ID="cboCurrency" runat="server" />
    <asp:DropDownList ID="cmbBudget" runat="server" DataValueField="BudgetID" DataTextField="myText" />
    <asp:DropDownList ID="cmbExpFeeSchd" runat="server" DataValueField="FSExpID" DataTextField="myText" />
    <asp:DropDownList ID="cmbFeeSchd" runat="server" DataValueField="FSID" DataTextField="myText" />
    <asp:DropDownList ID="cmbRecrFreq" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Biweekly</asp:ListItem><asp:ListItem>Semimonthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem><asp:ListItem>Bimonthly</asp:ListItem><asp:ListItem>Quarterly</asp:ListItem><asp:ListItem>Semi-Annually</asp:ListItem><asp:ListItem>Annually</asp:ListItem></asp:DropDownList>
    <asp:DropDownList ID="cboTerms" runat="server" />
    <asp:ImageButton ID="imgCustomSection" runat="server" AlternateText="CustomSection" />
    <asp:CheckBox ID="chkOther1" runat="server" />
    <asp:Label ID="lblOther1" runat="server" />
    <asp:TextBox ID="txtOther1" runat="server" />
    <asp:CheckBox ID="chkOther2" runat="server" />
    <asp:Label ID="lblOther2" runat="server" />
    <asp:TextBox ID="txtOther2" runat="server" />
    <asp:CheckBox ID="chkOther3" runat="server" />
    <asp:Label ID="lblOther3" runat="server" />
    <asp:TextBox ID="txtOther3" runat="server" />
    <asp:CheckBox ID="chkOther4" runat="server" />
    <asp:Label ID="lblOther4" runat="server" />
    <asp:TextBox ID="txtOther4" runat="server" />
    <asp:CheckBox ID="chkOther5" runat="server" />
    <asp:Label ID="lblOther5" runat="server" />
    <asp:TextBox ID="txtOther5" runat="server" />
    <asp:CheckBox ID="chkOther6" runat="server" />
    <asp:Label ID="lblOther6" runat="server" />
    <asp:TextBox ID="txtOther6" runat="server" />
    <asp:CheckBox ID="chkOther7" runat="server" />
    <asp:Label ID="lblOther7" runat="server" />
    <asp:TextBox ID="txtOther7" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <asp:CheckBox ID="ddInvType" runat="server" />
    <asp:Label ID="Label29" runat="server" />
    <asp:TextBox ID="txtInvFile" runat="server" />
    <asp:Image ID="cmdBrowseInv" runat="server" />
    <asp:Label ID="Label26" runat="server" />
    <asp:CheckBox ID="ddJointType" runat="server" />
    <asp:Label ID="Label32" runat="server" />
    <asp:TextBox ID="txtJointFile" runat="server" />
    <asp:Image ID="cmdBrowseJoint" runat="server" />
    <asp:Label ID="Label27" runat="server" />
    <asp:CheckBox ID="ddStatType" runat="server" />
    <asp:Label ID="Label33" runat="server" />
    <asp:TextBox ID="txtStatFile" runat="server" />
    <asp:Image ID="cmdBrowseStat" runat="server" />
    <asp:Label ID="Label28" runat="server" />
    <asp:CheckBox ID="ddMIType" runat="server" />
    <asp:Label ID="Label34" runat="server" />
    <asp:TextBox ID="txtMIFile" runat="server" />
    <asp:Image ID="cmdBrowseMI" runat="server" />
    <asp:CheckBox ID="chkMemo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem>Append Top</asp:ListItem><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
    <asp:Panel ID="pnlRules" runat="server" />
    <asp:CheckBox ID="chkSkipELEval" runat="server" />
    <asp:CheckBox ID="chkSkipTEEval" runat="server" />
    <asp:CheckBox ID="chkStopatLimit" runat="server" />
    <asp:CheckBox ID="chkCtrlHrs" runat="server" />
    <asp:CheckBox ID="chkCtrlUnits" runat="server" />
    <asp:CheckBox ID="chkUnPostTEEL" runat="server" />
    <asp:CheckBox ID="chkACRateSwitch" runat="server" />
    <asp:CheckBox ID="chkUse_ACfromBudgetOnly" runat="server" />
    <asp:CheckBox ID="chkUse_ECfromBudgetOnly" runat="server" />
    <asp:CheckBox ID="chkUseEmpfromBudg" runat="server" />
    <asp:CheckBox ID="chkMSTExcServiceTax" runat="server" />
    <asp:CheckBox ID="chkUnPostEL" runat="server" />
    <asp:CheckBox ID="chkautoappEL" runat="server" />
    <asp:CheckBox ID="chkautoappTE" runat="server" />
    <asp:CheckBox ID="chkShowGSTOnInvoices" runat="server" />
    <asp:CheckBox ID="chkMETExcExpenseTax" runat="server" />
    <asp:CheckBox ID="chkProjectMemo" runat="server" />
    <asp:CheckBox ID="chkTEMemoRequired" runat="server" />
    <asp:CheckBox ID="chkELMemoRequired" runat="server" />
    <asp:CheckBox ID="chkAlwaysShowBR" runat="server" />
    <asp:CheckBox ID="chkTaxExempted" runat="server" />
    <asp:CheckBox ID="chkExpensePartOfContract" runat="server" />
    <asp:CheckBox ID="ChkShowAccountSummaryOnInvoices" runat="server" />
    <asp:CheckBox ID="ChkPCOff" runat="server" />
    <asp:CheckBox ID="chkTElnkInv" runat="server" />
    <asp:CheckBox ID="chkELlnkInv" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnAccordionNodeState" runat="server" />
  </form>
</body>
</html>
