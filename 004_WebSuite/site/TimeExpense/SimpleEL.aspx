<%@ Page Inherits="WebSuite.TimeExpense_SimpleEL" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:RadioButton ID="optUnits" runat="server" GroupName="grpUnitsAmount" Checked="True" />
    <asp:RadioButton ID="optAmount" runat="server" GroupName="grpUnitsAmount" />
    <asp:GridView ID="gridELSimple" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
      <Columns>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtExpID" runat="server" Text='<%# Eval("ExpID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtELDescription" runat="server" Text='<%# Eval("ELDescription") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H0" runat="server" Text='<%# Eval("H0") %>' /><asp:TextBox ID="ELMemo0" runat="server" Text='<%# Eval("ELMemo0") %>' /><asp:HiddenField ID="hdnELMoreOptions0" runat="server" Value='<%# Eval("ELMoreOptions0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A0" runat="server" Text='<%# Eval("A0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H1" runat="server" Text='<%# Eval("H1") %>' /><asp:TextBox ID="ELMemo1" runat="server" Text='<%# Eval("ELMemo1") %>' /><asp:HiddenField ID="hdnELMoreOptions1" runat="server" Value='<%# Eval("ELMoreOptions1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A1" runat="server" Text='<%# Eval("A1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H2" runat="server" Text='<%# Eval("H2") %>' /><asp:TextBox ID="ELMemo2" runat="server" Text='<%# Eval("ELMemo2") %>' /><asp:HiddenField ID="hdnELMoreOptions2" runat="server" Value='<%# Eval("ELMoreOptions2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A2" runat="server" Text='<%# Eval("A2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H3" runat="server" Text='<%# Eval("H3") %>' /><asp:TextBox ID="ELMemo3" runat="server" Text='<%# Eval("ELMemo3") %>' /><asp:HiddenField ID="hdnELMoreOptions3" runat="server" Value='<%# Eval("ELMoreOptions3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A3" runat="server" Text='<%# Eval("A3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H4" runat="server" Text='<%# Eval("H4") %>' /><asp:TextBox ID="ELMemo4" runat="server" Text='<%# Eval("ELMemo4") %>' /><asp:HiddenField ID="hdnELMoreOptions4" runat="server" Value='<%# Eval("ELMoreOptions4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A4" runat="server" Text='<%# Eval("A4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H5" runat="server" Text='<%# Eval("H5") %>' /><asp:TextBox ID="ELMemo5" runat="server" Text='<%# Eval("ELMemo5") %>' /><asp:HiddenField ID="hdnELMoreOptions5" runat="server" Value='<%# Eval("ELMoreOptions5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A5" runat="server" Text='<%# Eval("A5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H6" runat="server" Text='<%# Eval("H6") %>' /><asp:TextBox ID="ELMemo6" runat="server" Text='<%# Eval("ELMemo6") %>' /><asp:HiddenField ID="hdnELMoreOptions6" runat="server" Value='<%# Eval("ELMoreOptions6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A6" runat="server" Text='<%# Eval("A6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="RowTotal" HeaderText="Units" />
        <asp:BoundField DataField="RowTotalCost" HeaderText="Amount" />
      </Columns>
    </asp:GridView>
    <asp:TextBox ID="txtMsg" runat="server" />
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="lnkAttachFiles" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="lnkSubmit" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
    <asp:CheckBox ID="chkFilters" runat="server" />
    <asp:CheckBox ID="chkShowMemo" runat="server" />
    <asp:CheckBox ID="chkMemoOnJournal" runat="server" />
    <asp:CheckBox ID="chkMemoOnInvoice" runat="server" />
    <asp:CheckBox ID="chkMatchByName" runat="server" />
    <asp:CheckBox ID="chkShowTotals" runat="server" />
    <asp:CheckBox ID="chkShowWeekends" runat="server" AutoPostBack="True" />
    <asp:CheckBox ID="chkShowControlUnits" runat="server" />
    <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="lnkWorkFlow" />
    <asp:LinkButton ID="lnkClearBlankRows" runat="server" Text="lnkClearBlankRows" />
    <asp:LinkButton ID="lnkPrintEL1" runat="server" Text="lnkPrintEL1" />
    <asp:LinkButton ID="lnkPrintEL2" runat="server" Text="lnkPrintEL2" />
    <asp:LinkButton ID="lnkPrintEL3" runat="server" Text="lnkPrintEL3" />
    <asp:LinkButton ID="lnkPrintEL4" runat="server" Text="lnkPrintEL4" />
    <asp:LinkButton ID="lnkPrintEL5" runat="server" Text="lnkPrintEL5" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="lnkPrevious" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="lnkNext" />
    <asp:Panel ID="pnlSelection" runat="server" />
    <asp:Label ID="lblViewBy" runat="server" />
    <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
    <asp:Label ID="lblEmpProj" runat="server" />
    <asp:TextBox ID="txtEmpProj" runat="server" />
    <asp:Image ID="lstcmbEmp1" runat="server" />
    <asp:Label ID="lblPeriodIncl" runat="server" />
    <asp:Label ID="lblMoreFilters" runat="server" />
    <asp:DropDownList ID="ddApplyFilters" runat="server" />
    <asp:Image ID="lstProject" runat="server" />
    <asp:Image ID="lstExpense" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" />
    <asp:CheckBox ID="chkSELShowMore" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:CheckBox ID="chkApproved" runat="server" />
    <asp:CheckBox ID="chkBillStatus" runat="server" />
    <asp:CheckBox ID="chkReimb" runat="server" />
    <asp:CheckBox ID="chkPaid" runat="server" />
    <asp:CheckBox ID="chkELXtra" runat="server" />
    <asp:CheckBox ID="chkCostIncludesPurchaseTax" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
    <asp:HiddenField ID="txtShowAmount" runat="server" Value="0" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:HiddenField ID="HiddenF1" runat="server" />
    <asp:Panel ID="pnlSummary" runat="server" />
    <asp:Label ID="lblSummary" runat="server" />
    <asp:Panel ID="pnlTotal" runat="server" />
    <asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" />
    <asp:Label ID="lblTotalBillablePerc" runat="server" />
    <asp:Label ID="lblCaptionBillableUnits" runat="server" />
    <asp:Label ID="lblBillableUnits" runat="server" />
    <asp:Label ID="lblCaptionNonBillableUnits" runat="server" />
    <asp:Label ID="lblNonBillableUnits" runat="server" />
    <asp:Label ID="lblCaptionTotalCostAmount" runat="server" />
    <asp:Label ID="lblTotalCostAmt" runat="server" />
    <asp:Label ID="lblCaptionTotalUnits" runat="server" />
    <asp:Label ID="lblTotalUnits" runat="server" />
    <asp:Label ID="lblCaptionTotalBillableAmt" runat="server" />
    <asp:Label ID="lblTotalBillableAmt" runat="server" />
    <asp:Label ID="lblCaptionTotalNonBillableAmt" runat="server" />
    <asp:Label ID="lblTotalNonBillableAmt" runat="server" />
    <asp:HiddenField ID="CallFromFrmList" runat="server" />
    <asp:HiddenField ID="hdnSELOPtionalPanelSecurity" runat="server" />
    <asp:HiddenField ID="hdnCostIncludesPurchaseTax" runat="server" Value="False" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:TextBox ID="txtSimpleELDate" runat="server" />
  </form>
</body>
</html>
