<%@ Page AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_PurchaseOrder" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="CommandPanel" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="LnkNewRecord" runat="server" Text="LnkNewRecord" />
    <asp:Panel ID="pnlSchedule" runat="server" />
    <asp:Label ID="LblDetails" runat="server" />
    <div id="hrDetails" runat="server"></div>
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
    <asp:Panel ID="PanelAlert" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <a id="lnkOptions" runat="server"></a>
    <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="WorkFlow" />
    <asp:LinkButton ID="lnkViewGeneralPOTab" runat="server" Text="ViewGeneralPOTab" />
    <asp:LinkButton ID="lnkViewPreviousPOTab" runat="server" Text="ViewPreviousPOTab" />
    <asp:Image ID="ImgListShipToAddress" runat="server" />
    <asp:Image ID="imgListVendorID" runat="server" />
    <asp:LinkButton ID="FilterClient" runat="server" Text="FilterClient" />
    <asp:LinkButton ID="FilterProjAddrs" runat="server" Text="FilterProjAddrs" />
    <asp:Image ID="ImgListItemForPoDet" runat="server" />
    <asp:Panel ID="pnlGridPreviousPOs" runat="server" style="display:none" />
    <asp:Label ID="LblCreatedBy" runat="server" />
    <asp:HiddenField ID="hdnGetNewPONumber" runat="server" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkPrintSV1" runat="server" Text="PrintSV1" />
    <asp:LinkButton ID="lnkPrintSV2" runat="server" Text="PrintSV2" />
    <asp:LinkButton ID="lnkPrintSV3" runat="server" Text="PrintSV3" />
    <asp:LinkButton ID="LinkBtnRI" runat="server" Text="LinkBtnRI" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    <asp:LinkButton ID="LnkBttnPOhistory" runat="server" Text="LnkBttnPOhistory" />
    <asp:LinkButton ID="LnkClone" runat="server" Text="LnkClone" />
    <asp:Label ID="lblVendorID" runat="server" />
    <asp:TextBox ID="TxtAjxVendor" runat="server" />
    <asp:HiddenField ID="Hidden2" runat="server" />
    <asp:DropDownList ID="cmbPaymentTerm" runat="server" />
    <asp:TextBox ID="TxtPONOAjx" runat="server" />
    <asp:LinkButton ID="LnkBtnViewPO" runat="server" Text="View Previous POs" />
    <asp:TextBox ID="TxtBxAjxListPON" runat="server" Visible="False" />
    <asp:HiddenField ID="HiddnDoPostBkPONO" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:Label ID="lblTotAmt" runat="server" />
    <asp:HiddenField ID="HiddenFieldPOID" runat="server" Value="3" />
    <asp:Label ID="lblProjID" runat="server" />
    <asp:CheckBox ID="chkdServiceOrExp" runat="server" />
    <asp:LinkButton ID="FilterAct" runat="server" Text="FilterAct" />
    <asp:LinkButton ID="FilterExp" runat="server" Text="FilterExp" />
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
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Label ID="lblShipTo" runat="server" />
    <asp:DropDownList ID="DDPONo" runat="server" />
    <asp:Panel ID="PanelEditPOdetail" runat="server" />
    <asp:Image ID="ImgListprojectForPoDet" runat="server" />
    <asp:LinkButton ID="lnkEmail" runat="server" Text="Email" />
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="lblScheduleStatus" runat="server" />
    <asp:Label ID="LblEmp" runat="server" />
    <asp:Image ID="Image1" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:Label ID="lblDueDate" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:LinkButton ID="FilterEmpVen" runat="server" Text="FilterEmpVen" />
    <asp:Label ID="lblOTMul" runat="server" />
    <asp:Label ID="lblMinHrs" runat="server" />
    <asp:Label ID="LBLItemID" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:LinkButton ID="FilterProject" runat="server" Text="FilterProject" />
    <asp:Label ID="Label8" runat="server" />
    <asp:RadioButton ID="RadExpenseOnly" runat="server" />
    <asp:RadioButton ID="RadServicesOnly" runat="server" />
    <asp:RadioButton ID="RadBoth" runat="server" />
    <asp:Label ID="lblTextDesc" runat="server" />
    <asp:Button ID="cmdPnlAlertOk" runat="server" Text="OK" />
    <asp:Button ID="cmdPnlAlertCancel" runat="server" Text="Cancel" />
    <asp:LinkButton ID="LnkSave" runat="server" Text="LnkSave" />
    <asp:LinkButton ID="LnlClose" runat="server" Text="LnlClose" />
    <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:Label ID="lblRows" runat="server" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkAddLineItem" runat="server" Text="AddLineItem" />
    <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
    <asp:TextBox ID="txtShipToAjx" runat="server" />
    <asp:HiddenField ID="Hidden3" runat="server" />
    <asp:TextBox ID="txtShipAddress" runat="server" />
    <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" AutoPostBack="True" />
    <asp:TextBox ID="txtPODate" runat="server" />
    <asp:TextBox ID="txtDueDate" runat="server" />
    <asp:CheckBox ID="ChkIsActive" runat="server" />
    <asp:Image ID="ImgListPONOS" runat="server" />
    <asp:Image ID="imgSubmit" runat="server" />
    <asp:TextBox ID="TxtMemmo" runat="server" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:TextBox ID="txtUnits" runat="server" />
    <asp:TextBox ID="txtrate" runat="server" />
    <asp:TextBox ID="txtProjectIDajxForPoDet" runat="server" />
    <asp:HiddenField ID="HiddencDoPostBackProject" runat="server" />
    <asp:TextBox ID="txtItemIDajxForPoDet" runat="server" />
    <asp:HiddenField ID="HiddencDoPostBackActivity" runat="server" />
    <asp:TextBox ID="TxtDescription" runat="server" />
    <asp:TextBox ID="txtAmount" runat="server" />
    <asp:TextBox ID="TxtLineItemMemo" runat="server" />
  </form>
</body>
</html>
