<%@ Page AutoEventWireup="false" Inherits="WebSuite.frmVendorBills" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnklistProjJournal" runat="server" Text="listProjJournal" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkViewjournal" runat="server" Text="Viewjournal" />
    <asp:LinkButton ID="lnkUpdateVB" runat="server" Text="UpdateVB" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="btnAdd" runat="server" Text="Add Line Item" OnClick="btnAdd_Click" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="WorkFlow" />
    <asp:LinkButton ID="lnkTD" runat="server" Text="TD" />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:Panel ID="VendorBillsTabs" runat="server" />
    <asp:LinkButton ID="lnkViewGeneralTab" runat="server" Text="ViewGeneralTab" />
    <asp:LinkButton ID="lnkPORecvClose" runat="server" Text="PORecvClose" />
    <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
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
    <asp:Panel ID="pnlfrmTE" runat="server" />
    <asp:Panel ID="Panel7" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:Panel ID="Panel8" runat="server" />
    <div id="Label5" runat="server"></div>
    <asp:CheckBox ID="chkBilledTE" runat="server" />
    <asp:CheckBox ID="chkUnbilledTE" runat="server" />
    <asp:CheckBox ID="chkApprovedUnbilledTE" runat="server" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkHelpTE" runat="server" Text="HelpTE" />
    <asp:LinkButton ID="lnkPrintTE" runat="server" Text="PrintTE" />
    <asp:LinkButton ID="lnkOkTE" runat="server" Text="OkTE" />
    <asp:LinkButton ID="lnkCloseTE" runat="server" Text="CloseTE" />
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
    <asp:Panel ID="PnlUnbilledTes" runat="server" />
    <asp:Label ID="LblMsgUnbilledTendEl" runat="server" />
    <asp:Button ID="BtnOkPnlMsgOnbilled" runat="server" Text="OkPnlMsgOnbilled" />
    <asp:Button ID="BtnCancelPnlMsgOnbilled" runat="server" Text="CancelPnlMsgOnbilled" />
    <asp:Panel ID="PanelAlert" runat="server" />
    <asp:CheckBox ID="chk_DeleteTEndEXP_OnVendorBillDelelete" runat="server" />
    <asp:Label ID="lblAlertTextDesc" runat="server" />
    <asp:Button ID="cmdAlertOk" runat="server" Text="AlertOk" />
    <asp:Button ID="cmdAlertCancel" runat="server" Text="AlertCancel" />
    <asp:HiddenField ID="HiddenField1" runat="server" />
    <asp:HiddenField ID="HiddenField2" runat="server" />
    <asp:HiddenField ID="hdnCancel" runat="server" Value="0" />
    <asp:HiddenField ID="hdnCancel2" runat="server" Value="0" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:LinkButton ID="lnkEPreviousBillsTab" runat="server" Text="EPreviousBillsTab" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:TextBox ID="txtVendorID" runat="server" />
    <asp:Image ID="imgListVendorID" runat="server" />
    <asp:Label ID="lblReference" runat="server" />
    <asp:TextBox ID="txtReference" runat="server" />
    <asp:Label ID="lblVBTerm" runat="server" />
    <asp:DropDownList ID="ddVBTerm" runat="server" AutoPostBack="True" />
    <asp:Label ID="lblAcctPayable" runat="server" />
    <asp:DropDownList ID="ddAcctPayable" runat="server" />
    <asp:Label ID="lblVendorID" runat="server" />
    <asp:Label ID="lblDate" runat="server" />
    <asp:TextBox ID="txtDate" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:Label ID="lblBillNo" runat="server" />
    <asp:TextBox ID="txtBillNo" runat="server" />
    <asp:Label ID="lblDueDate" runat="server" />
    <asp:TextBox ID="txtDueDate" runat="server" />
    <asp:LinkButton ID="FilterEmpVen" runat="server" Text="FilterEmpVen" />
    <asp:Image ID="imgBillNo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:LinkButton ID="LnkBtnViewVB" runat="server" Text="View Previous Bills" />
    <asp:Image ID="imgSubmitVB" runat="server" />
    <asp:CheckBox ID="chkChangeBillNo" runat="server" />
    <asp:TextBox ID="txtChangeBillNo" runat="server" />
    <asp:Label ID="lblTotalVBAmount" runat="server" />
    <asp:Label ID="lblBalanceDisplay" runat="server" />
    <asp:Label ID="lblBalanceValue" runat="server" />
    <asp:Panel ID="Panel3" runat="server" />
    <asp:Label ID="lblTextDesc" runat="server" />
    <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
    <asp:Button ID="Button1" runat="server" Text="Button1" />
    <asp:Panel ID="pnlVBItemDetails" runat="server" />
    <asp:Label ID="LblDetails" runat="server" />
    <div id="hrDetails" runat="server"></div>
    <asp:TextBox ID="txtrate" runat="server" />
    <asp:TextBox ID="txtUnits" runat="server" />
    <asp:Label ID="lblItem" runat="server" />
    <asp:Label ID="lblRate" runat="server" />
    <asp:Label ID="lblUnits" runat="server" />
    <asp:Label ID="Lblproject" runat="server" />
    <asp:TextBox ID="txtProj" runat="server" />
    <input type="hidden" id="HiddencDoPostBackProject" value="0" />
    <asp:Image ID="imgListPro" runat="server" />
    <asp:TextBox ID="txtActivity" runat="server" />
    <input type="hidden" id="HiddnDoPostBkActivity" value="0" />
    <asp:Image ID="ImgListActivity" runat="server" />
    <asp:TextBox ID="txtAmount" runat="server" />
    <asp:Label ID="lblAmount" runat="server" />
    <asp:TextBox ID="TxtDescription" runat="server" />
    <asp:Label ID="lblDescription" runat="server" />
    <asp:TextBox ID="txtNewMemo" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:LinkButton ID="FilterAct" runat="server" Text="FilterAct" />
    <asp:LinkButton ID="FilterExp" runat="server" Text="FilterExp" />
    <asp:CheckBox ID="chkdServiceOrExp" runat="server" />
    <asp:CheckBox ID="chkXtra" runat="server" />
    <asp:LinkButton ID="FilterProject" runat="server" Text="FilterProject" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:TextBox ID="txtClassification" runat="server" />
    <asp:TextBox ID="txtMarkUp" runat="server" />
    <asp:Label ID="lblMarkUp" runat="server" />
    <asp:Label ID="lblPurchaseTax" runat="server" />
    <asp:TextBox ID="txtPurchaseTax" runat="server" />
    <asp:DropDownList ID="ddClassList" runat="server" />
    <asp:TextBox ID="txtInactiveClass" runat="server" />
    <asp:RadioButton ID="RadExpenseOnly" runat="server" />
    <asp:RadioButton ID="RadServicesOnly" runat="server" />
    <asp:RadioButton ID="RadBoth" runat="server" />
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
    <asp:Panel ID="pnlGridPreviousVBs" runat="server" />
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
    <asp:Panel ID="pnlPODetails" runat="server" />
    <asp:Panel ID="Panel4" runat="server" />
    <asp:Label ID="lblTitle" runat="server" />
    <asp:Panel ID="Panel5" runat="server" />
    <asp:CheckBox ID="chkShowItemLevelDetails" runat="server" AutoPostBack="True" />
    <asp:LinkButton ID="lnkPORecvHelp" runat="server" Text="PORecvHelp" />
    <asp:LinkButton ID="lnkPORecvPrint" runat="server" Text="PORecvPrint" />
    <asp:ImageButton ID="cmdPORecvPrint" runat="server" AlternateText="Print" />
  </form>
</body>
</html>
