<%@ Page AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_PurchaseOrder" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="CommandPanel" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="LnkNewRecord" runat="server" Text="New" />
      <a id="lnkOptions" runat="server"></a>
      <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="Workflow" />
      <asp:LinkButton ID="lnkViewGeneralPOTab" runat="server" Text="General" />
      <asp:LinkButton ID="lnkViewPreviousPOTab" runat="server" Text="Previous Orders" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
      <asp:LinkButton ID="lnkPrintSV1" runat="server" Text="Print Purchase Orders Received Details" />
      <asp:LinkButton ID="lnkPrintSV2" runat="server" Text="Print Purchase Order List" />
      <asp:LinkButton ID="lnkPrintSV3" runat="server" Text="Print Purchase Order Time and Expense Details" />
      <asp:LinkButton ID="LinkBtnRI" runat="server" Text="Receive Items" />
      <asp:LinkButton ID="LnkBttnPOhistory" runat="server" Text="History" />
      <asp:LinkButton ID="LnkClone" runat="server" Text="Clone" />
      <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
      <asp:LinkButton ID="LnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
      <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
      <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
      <asp:LinkButton ID="lnkAddLineItem" runat="server" Text="Add Line Item" />
      <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attachments" />
    </asp:Panel>
    <asp:Panel ID="PanelAlert" runat="server" Visible="False">
      <asp:Label ID="lblTextDesc" runat="server" />
      <asp:Button ID="cmdPnlAlertOk" runat="server" Text="OK" />
      <asp:Button ID="cmdPnlAlertCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:Panel ID="pnlGridPreviousPOs" runat="server" style="display:none">
      <asp:Label ID="lblRows" runat="server" Text="Rows" />
      <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
      <asp:DataGrid ID="gridPreviousPO" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
        <Columns>
          <asp:BoundColumn DataField="POID" HeaderText="POID" />
          <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" SortExpression="PONumber" />
          <asp:BoundColumn DataField="POAmount" HeaderText="Amount" SortExpression="POAmount" />
          <asp:BoundColumn DataField="VendorID" HeaderText="Vendor" SortExpression="VendorID" />
          <asp:BoundColumn DataField="CreatedOn" HeaderText="Created On" SortExpression="CreatedOn" />
          <asp:TemplateColumn>
            <ItemTemplate>
              <asp:Image ID="imgSubmit" runat="server" />
              <asp:HiddenField ID="HdnApprovalSatusValue" runat="server" Value='<%# DataBinder.Eval(Container.DataItem, "ApprovalStatus") %>' />
            </ItemTemplate>
          </asp:TemplateColumn>
        </Columns>
      </asp:DataGrid>
    </asp:Panel>
    <asp:Panel ID="pnlSchedule" runat="server">
      <asp:Label ID="LblCreatedBy" runat="server" />
      <asp:HiddenField ID="hdnGetNewPONumber" runat="server" />
      <asp:Label ID="lblScheduleStatus" runat="server" Text="Approval Status" />
      <asp:Image ID="imgSubmit" runat="server" /><br />
      <asp:Label ID="lblVendorID" runat="server" />
      <asp:TextBox ID="TxtAjxVendor" runat="server" />
      <asp:Image ID="imgListVendorID" runat="server" AlternateText="..." />
      <asp:LinkButton ID="FilterEmpVen" runat="server" Text="Filter Vendors" /><br />
      <asp:HiddenField ID="Hidden2" runat="server" />
      <asp:Label ID="Label5" runat="server" Text="Term" />
      <asp:DropDownList ID="cmbPaymentTerm" runat="server" /><br />
      <asp:Label ID="Label2" runat="server" Text="PO Number" />
      <asp:TextBox ID="TxtPONOAjx" runat="server" />
      <asp:TextBox ID="TxtBxAjxListPON" runat="server" Visible="False" />
      <asp:Image ID="ImgListPONOS" runat="server" AlternateText="..." />
      <asp:LinkButton ID="LnkBtnViewPO" runat="server" Text="View Previous POs" /><br />
      <asp:HiddenField ID="HiddnDoPostBkPONO" runat="server" />
      <asp:HiddenField ID="txtDecPlaces" runat="server" />
      <asp:HiddenField ID="HiddenFieldPOID" runat="server" Value="3" />
      <asp:HiddenField ID="currentDateString" runat="server" />
      Purchase Orders <asp:DropDownList ID="DDPONo" runat="server" /><br />
      <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" Text="Use Filters" /><br />
      <asp:Label ID="lblShipTo" runat="server" />
      <asp:TextBox ID="txtShipToAjx" runat="server" />
      <asp:Image ID="ImgListShipToAddress" runat="server" AlternateText="..." />
      <asp:LinkButton ID="FilterClient" runat="server" Text="Filter Clients" />
      <asp:LinkButton ID="FilterProjAddrs" runat="server" Text="Filter Projects" /><br />
      <asp:HiddenField ID="Hidden3" runat="server" />
      Ship To Address
      <asp:TextBox ID="txtShipAddress" runat="server" /><br />
      <asp:Label ID="LblEmp" runat="server" Text="Ship To" />
      <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" AutoPostBack="True" /><br />
      <asp:Label ID="Label1" runat="server" Text="PO Date" />
      <asp:TextBox ID="txtPODate" runat="server" />
      <asp:Image ID="Image1" runat="server" AlternateText="..." /><br />
      <asp:Label ID="lblDueDate" runat="server" Text="Due Date" />
      <asp:TextBox ID="txtDueDate" runat="server" /><br />
      <asp:CheckBox ID="ChkIsActive" runat="server" Text="Active" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="TxtMemmo" runat="server" /><br />
      <asp:Label ID="LblDetails" runat="server" Text="Details" />
      <div id="hrDetails" runat="server"></div>
      <asp:Panel ID="PanelEditPOdetail" runat="server">
        <asp:Label ID="lblOTMul" runat="server" Text="Units" />
        <asp:TextBox ID="txtUnits" runat="server" /><br />
        <asp:Label ID="lblMinHrs" runat="server" Text="Rate" />
        <asp:TextBox ID="txtrate" runat="server" /><br />
        <asp:Label ID="lblProjID" runat="server" />
        <asp:TextBox ID="txtProjectIDajxForPoDet" runat="server" />
        <asp:Image ID="ImgListprojectForPoDet" runat="server" AlternateText="..." />
        <asp:LinkButton ID="FilterProject" runat="server" Text="Filter Projects" /><br />
        <asp:HiddenField ID="HiddencDoPostBackProject" runat="server" />
        <asp:Label ID="LBLItemID" runat="server" Text="Item ID" />
        <asp:TextBox ID="txtItemIDajxForPoDet" runat="server" />
        <asp:Image ID="ImgListItemForPoDet" runat="server" AlternateText="..." />
        <asp:LinkButton ID="FilterAct" runat="server" Text="Filter Activities" />
        <asp:LinkButton ID="FilterExp" runat="server" Text="Filter Expenses" /><br />
        <asp:HiddenField ID="HiddencDoPostBackActivity" runat="server" />
        <asp:CheckBox ID="chkdServiceOrExp" runat="server" Text="Service" /><br />
        <asp:RadioButton ID="RadExpenseOnly" runat="server" Text="Expenses only" />
        <asp:RadioButton ID="RadServicesOnly" runat="server" Text="Services only" />
        <asp:RadioButton ID="RadBoth" runat="server" Text="Both" /><br />
        <asp:Label ID="Label3" runat="server" Text="Description" />
        <asp:TextBox ID="TxtDescription" runat="server" /><br />
        <asp:Label ID="Label4" runat="server" Text="Amount" />
        <asp:TextBox ID="txtAmount" runat="server" /><br />
        <asp:Label ID="Label8" runat="server" Text="Line Item Memo" />
        <asp:TextBox ID="TxtLineItemMemo" runat="server" /><br />
      </asp:Panel>
      <asp:DataGrid ID="GridPODetail" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" ShowFooter="True">
        <Columns>
          <asp:BoundColumn DataField="POID" HeaderText="POID" />
          <asp:BoundColumn DataField="PODetailID" HeaderText="Detail ID" />
          <asp:BoundColumn DataField="PODMemo" HeaderText="Memo" />
          <asp:BoundColumn DataField="CreatedOn" HeaderText="Created On" />
          <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID:" SortExpression="ProjectID" />
          <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" SortExpression="ClientID" />
          <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" SortExpression="ItemID" />
          <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
          <asp:BoundColumn DataField="Units" HeaderText="Unit" SortExpression="Units" />
          <asp:BoundColumn DataField="Rate" HeaderText="Rate" SortExpression="Rate" />
          <asp:BoundColumn DataField="Amount" HeaderText="Amount" />
          <asp:BoundColumn DataField="ItemType" HeaderText="Service" />
          <asp:TemplateColumn>
            <ItemTemplate>
              <asp:ImageButton ID="imgEditButton" runat="server" CommandName="Select" CommandArgument="SelectRow" AlternateText="Edit" />
            </ItemTemplate>
          </asp:TemplateColumn>
          <asp:TemplateColumn>
            <ItemTemplate>
              <asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" />
            </ItemTemplate>
          </asp:TemplateColumn>
        </Columns>
      </asp:DataGrid>
      <asp:Label ID="lblTotAmt" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server" />
  </form>
</body>
</html>
