<%@ Page AutoEventWireup="false" Inherits="WebSuite.frmVendorBills" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnklistProjJournal" runat="server" Text="Project Journal" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkViewjournal" runat="server" Text="View Journal" />
      <asp:LinkButton ID="lnkUpdateVB" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="btnAdd" runat="server" Text="Add Line Item" OnClick="btnAdd_Click" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attachments" />
      <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
      <asp:LinkButton ID="lnkTD" runat="server" Text="Time and Expense" /><br />
      <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Use Filters" /><br />
      <asp:Label ID="lblRows" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="VendorBillsTabs" runat="server">
      <asp:LinkButton ID="lnkViewGeneralTab" runat="server" Text="General" />
      <asp:LinkButton ID="lnkEPreviousBillsTab" runat="server" Text="Previous Bills" />
    </asp:Panel>
    <asp:Panel ID="pnlPODetails" runat="server" Visible="False">
      <asp:Panel ID="Panel4" runat="server">
        <asp:Label ID="lblTitle" runat="server" />
        <asp:LinkButton ID="lnkPORecvHelp" runat="server" Text="Help" />
        <asp:LinkButton ID="lnkPORecvPrint" runat="server" Text="Print" />
        <asp:ImageButton ID="cmdPORecvPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
        <asp:LinkButton ID="lnkPORecvClose" runat="server" Text="Close" />
      </asp:Panel>
      <asp:Panel ID="Panel5" runat="server">
        <asp:CheckBox ID="chkShowItemLevelDetails" runat="server" AutoPostBack="True" Text="Show item level details" />
      </asp:Panel>
      <asp:HiddenField ID="HiddenFieldUnReceivedPOs" runat="server" />
      <asp:DataGrid ID="gridPORecv" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn>
            <HeaderTemplate>
              <asp:CheckBox ID="chkSelAll" runat="server" />
            </HeaderTemplate>
            <ItemTemplate>
              <asp:CheckBox ID="chkSel" runat="server" />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:BoundColumn DataField="PODate" HeaderText="PO Date" DataFormatString="{0:d}" />
          <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" />
          <asp:BoundColumn DataField="POID" Visible="False" />
          <asp:BoundColumn DataField="DueDate" HeaderText="Due Date" DataFormatString="{0:d}" />
        </Columns>
      </asp:DataGrid>
      <asp:DataGrid ID="gridPORecvItemDetails" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn>
            <HeaderTemplate>
              <asp:CheckBox ID="chkSelAll" runat="server" />
            </HeaderTemplate>
            <ItemTemplate>
              <asp:CheckBox ID="chkSel" runat="server" />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:BoundColumn DataField="PODate" HeaderText="Received" DataFormatString="{0:d}" />
          <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" />
          <asp:BoundColumn DataField="POReceiveID" Visible="False" />
          <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="pnlfrmTE" runat="server" Visible="False">
      <asp:Panel ID="Panel7" runat="server">
        <asp:Label ID="Label3" runat="server" />
      </asp:Panel>
      <asp:Panel ID="Panel8" runat="server">
        <div id="Label5" runat="server"></div>
        <asp:CheckBox ID="chkBilledTE" runat="server" Text="Billed" />
        <asp:CheckBox ID="chkUnbilledTE" runat="server" Text="Unbilled" />
        <asp:CheckBox ID="chkApprovedUnbilledTE" runat="server" Text="Approved unbilled" /><br />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
        <asp:LinkButton ID="lnkHelpTE" runat="server" Text="Help" />
        <asp:LinkButton ID="lnkPrintTE" runat="server" Text="Print" />
        <asp:LinkButton ID="lnkOkTE" runat="server" Text="OK" />
        <asp:LinkButton ID="lnkCloseTE" runat="server" Text="Close" />
      </asp:Panel>
      <asp:HiddenField ID="HiddenFieldUnbilledTE" runat="server" />
      <asp:DataGrid ID="grdFrmTE" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn>
            <HeaderTemplate>
              <asp:CheckBox ID="chkSelAll" runat="server" />
            </HeaderTemplate>
            <ItemTemplate>
              <asp:CheckBox ID="chkSel" runat="server" />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
          <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" />
          <asp:BoundColumn DataField="Description" HeaderText="Description" />
          <asp:BoundColumn DataField="Cost" HeaderText="Cost" />
          <asp:BoundColumn DataField="dDate" HeaderText="Date" DataFormatString="{0:d}" />
          <asp:BoundColumn DataField="gID" Visible="False" />
          <asp:BoundColumn DataField="Units" HeaderText="Units" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="PnlUnbilledTes" runat="server" Visible="False">
      <asp:Label ID="LblMsgUnbilledTendEl" runat="server" />
      <asp:Button ID="BtnOkPnlMsgOnbilled" runat="server" Text="OK" />
      <asp:Button ID="BtnCancelPnlMsgOnbilled" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="PanelAlert" runat="server" Visible="False">
      <asp:Label ID="lblAlertTextDesc" runat="server" /><br />
      <asp:CheckBox ID="chk_DeleteTEndEXP_OnVendorBillDelelete" runat="server" Text="Delete its time and expense entries too" /><br />
      <asp:Button ID="cmdAlertOk" runat="server" Text="OK" />
      <asp:Button ID="cmdAlertCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="HiddenField2" runat="server" />
    <asp:HiddenField ID="hdnCancel" runat="server" Value="0" />
    <asp:HiddenField ID="hdnCancel2" runat="server" Value="0" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="lblVendorID" runat="server" />
      <asp:TextBox ID="txtVendorID" runat="server" />
      <asp:Image ID="imgListVendorID" runat="server" AlternateText="..." />
      <asp:LinkButton ID="FilterEmpVen" runat="server" Text="Filter Vendors" /><br />
      <asp:Label ID="lblReference" runat="server" Text="Reference" />
      <asp:TextBox ID="txtReference" runat="server" /><br />
      <asp:Label ID="lblVBTerm" runat="server" Text="Term" />
      <asp:DropDownList ID="ddVBTerm" runat="server" AutoPostBack="True" /><br />
      <asp:Label ID="lblAcctPayable" runat="server" Text="Accounts Payable" />
      <asp:DropDownList ID="ddAcctPayable" runat="server" /><br />
      <asp:Label ID="lblDate" runat="server" Text="Date" />
      <asp:TextBox ID="txtDate" runat="server" /><br />
      <asp:Label ID="lblBillNo" runat="server" Text="Bill Number" />
      <asp:TextBox ID="txtBillNo" runat="server" />
      <asp:Image ID="imgBillNo" runat="server" AlternateText="..." />
      <asp:LinkButton ID="LnkBtnViewVB" runat="server" Text="View Previous Bills" />
      <asp:Image ID="imgSubmitVB" runat="server" /><br />
      <asp:Label ID="lblDueDate" runat="server" Text="Due Date" />
      <asp:TextBox ID="txtDueDate" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtMemo" runat="server" /><br />
      <asp:CheckBox ID="chkChangeBillNo" runat="server" Text="Change the bill number" /><br />
      New Bill Number <asp:TextBox ID="txtChangeBillNo" runat="server" /><br />
      <asp:Label ID="lblTotalVBAmount" runat="server" /><br />
      <asp:Label ID="lblBalanceDisplay" runat="server" Text="Balance" />
      <asp:Label ID="lblBalanceValue" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel3" runat="server" Visible="False">
      <asp:Label ID="lblTextDesc" runat="server" Text="There are items received for this vendor without a bill. Would you like to review and include them?" />
      <asp:Button ID="cmdPnlOk" runat="server" Text="OK" />
      <asp:Button ID="Button1" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:Panel ID="pnlVBItemDetails" runat="server">
      <asp:Label ID="LblDetails" runat="server" Text="Details" />
      <div id="hrDetails" runat="server"></div>
      <asp:Label ID="lblRate" runat="server" Text="Rate" />
      <asp:TextBox ID="txtrate" runat="server" /><br />
      <asp:Label ID="lblUnits" runat="server" Text="Units" />
      <asp:TextBox ID="txtUnits" runat="server" /><br />
      <asp:Label ID="Lblproject" runat="server" />
      <asp:TextBox ID="txtProj" runat="server" />
      <input type="hidden" id="HiddencDoPostBackProject" value="0" />
      <asp:Image ID="imgListPro" runat="server" AlternateText="..." />
      <asp:LinkButton ID="FilterProject" runat="server" Text="Filter Projects" /><br />
      <asp:Label ID="lblItem" runat="server" Text="Item ID" />
      <asp:TextBox ID="txtActivity" runat="server" />
      <input type="hidden" id="HiddnDoPostBkActivity" value="0" />
      <asp:Image ID="ImgListActivity" runat="server" AlternateText="..." />
      <asp:LinkButton ID="FilterAct" runat="server" Text="Filter Activities" />
      <asp:LinkButton ID="FilterExp" runat="server" Text="Filter Expenses" /><br />
      <asp:Label ID="lblAmount" runat="server" Text="Amount" />
      <asp:TextBox ID="txtAmount" runat="server" /><br />
      <asp:Label ID="lblDescription" runat="server" Text="Description" />
      <asp:TextBox ID="TxtDescription" runat="server" /><br />
      <asp:Label ID="Label1" runat="server" Text="Line Item Memo" />
      <asp:TextBox ID="txtNewMemo" runat="server" /><br />
      <asp:CheckBox ID="chkdServiceOrExp" runat="server" Text="Service" />
      <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" />
      <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
      Classification <asp:TextBox ID="txtClassification" runat="server" /><br />
      <asp:Label ID="lblMarkUp" runat="server" Text="Markup" />
      <asp:TextBox ID="txtMarkUp" runat="server" /><br />
      <asp:Label ID="lblPurchaseTax" runat="server" Text="Purchase Tax" />
      <asp:TextBox ID="txtPurchaseTax" runat="server" /><br />
      Class <asp:DropDownList ID="ddClassList" runat="server" />
      Inactive Class <asp:TextBox ID="txtInactiveClass" runat="server" /><br />
      <asp:RadioButton ID="RadExpenseOnly" runat="server" Text="Expenses only" />
      <asp:RadioButton ID="RadServicesOnly" runat="server" Text="Services only" />
      <asp:RadioButton ID="RadBoth" runat="server" Text="Both" />
    </asp:Panel>
    <asp:DataGrid ID="gridVendorBillsItems" runat="server" AutoGenerateColumns="False" AllowPaging="True">
      <Columns>
        <asp:BoundColumn DataField="Type" HeaderText="Type" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:LinkButton ID="btnDel2" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" />
        <asp:BoundColumn DataField="Units" HeaderText="Units" />
        <asp:BoundColumn DataField="Cost" HeaderText="Cost" />
        <asp:BoundColumn DataField="MarkUp" HeaderText="MarkUp" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" />
        <asp:BoundColumn DataField="bMemo" HeaderText="Memo" />
        <asp:BoundColumn DataField="gID" HeaderText="gID" />
        <asp:BoundColumn DataField="VendorBillID" HeaderText="VendorBillID" />
        <asp:TemplateColumn HeaderText="Service">
          <ItemTemplate>
            <asp:CheckBox ID="chkService" runat="server" Enabled="False" Checked='<%# Eval("IsService").ToString() == "1" %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Xtra">
          <ItemTemplate>
            <asp:CheckBox ID="chkXtrag" runat="server" Enabled="False" Checked='<%# Convert.ToBoolean(Eval("Xtra") is DBNull ? 0 : Eval("Xtra")) %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable">
          <ItemTemplate>
            <asp:CheckBox ID="chkBillable" runat="server" Enabled="False" Checked='<%# Convert.ToBoolean(Eval("Billable") is DBNull ? 0 : Eval("Billable")) %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="Approved" HeaderText="Approved" />
        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="ApprovalStatus" />
        <asp:BoundColumn DataField="dDate" HeaderText="Date" />
        <asp:BoundColumn DataField="BillStatus" HeaderText="BillStatus" />
        <asp:BoundColumn DataField="Classification" HeaderText="Classification" />
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="ApprovedBy" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="EmployeeID" />
        <asp:BoundColumn DataField="IncomeAccountID" HeaderText="IncomeAccountID" />
        <asp:BoundColumn DataField="ExpenseAccountID" HeaderText="ExpenseAccountID" />
        <asp:BoundColumn DataField="PurchaseTaxRate" HeaderText="PurchaseTaxRate" />
        <asp:BoundColumn DataField="ClassID" HeaderText="ClassID" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:ImageButton ID="btnDel" runat="server" OnClick="btnDel_Click" AlternateText="Delete" />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlGridPreviousVBs" runat="server" style="display:none">
      <asp:DataGrid ID="gridPreviousVBs" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn>
            <ItemTemplate>
              <asp:HiddenField ID="HdnApprovalSatusValue" runat="server" Value='<%# Eval("ApprovalStatus") %>' />
              <asp:Image ID="imgSubmit" runat="server" />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:BoundColumn DataField="VendorBillID" Visible="False" />
          <asp:TemplateColumn HeaderText="Bill Number">
            <ItemTemplate>
              <asp:LinkButton ID="LnkBillNumber" runat="server" CommandName="Select" Text='<%# Eval("BillNumber") %>' />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:BoundColumn DataField="BillDate" HeaderText="Date" DataFormatString="{0:d}" />
          <asp:BoundColumn DataField="VendorID" HeaderText="Vendor ID" />
          <asp:BoundColumn DataField="VBAmount" HeaderText="Amount" />
          <asp:BoundColumn DataField="BillDueDate" HeaderText="Due Date" DataFormatString="{0:d}" />
          <asp:BoundColumn DataField="BillRef" HeaderText="Reference" />
          <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" />
          <asp:BoundColumn DataField="POID" Visible="False" />
          <asp:BoundColumn DataField="BillMemo" HeaderText="Memo" />
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
  </form>
</body>
</html>
