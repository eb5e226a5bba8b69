<%@ Page AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_RecieveItemsCreateVendorBill" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:Panel ID="CommandPanel" runat="server">
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
      <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
    </asp:Panel>
    <asp:Panel ID="pnlSchedule" runat="server">
      <asp:Label ID="lblShipTo" runat="server" />
      <asp:TextBox ID="txtShipToAjx" runat="server" /><br />
      <asp:Label ID="Label1" runat="server" Text="Ship To Address" />
      <asp:TextBox ID="txtShipAddress" runat="server" /><br />
      <asp:Label ID="lblVendorID" runat="server" />
      <asp:TextBox ID="TxtAjxVendor" runat="server" /><br />
      <asp:Label ID="lblReferenceNumber" runat="server" Text="Reference Number" />
      <asp:TextBox ID="txtReferenceNumber" runat="server" /><br />
      <asp:Label ID="LblEmp" runat="server" Text="Ship To" />
      <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" /><br />
      <asp:Label ID="lblScheduleStatus" runat="server" Text="Date" />
      <asp:TextBox ID="txtVBDate" runat="server" /><br />
      PO Number <asp:TextBox ID="TxtBxAjxListPON" runat="server" />
      <asp:HiddenField ID="HiddnDoPostBkPONO" runat="server" />
      <asp:Image ID="ImgListPONOS" runat="server" AlternateText="..." />
      <asp:Image ID="imgSubmit" runat="server" /><br />
      <asp:CheckBox ID="ChckShowAllPOS" runat="server" Text="Show all POs" /><br />
      <asp:Label ID="lblShipTo0" runat="server" Text="Approved By" />
      <asp:TextBox ID="txtApprovedBy" runat="server" /><br />
      <asp:CheckBox ID="chkShowAll" runat="server" AutoPostBack="True" Text="Show received lines too" /><br />
      <asp:CheckBox ID="ChkBxCreateVndrBill" runat="server" Text="Create Vendor Bill On Save" /><br />
      <asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="True" Text="Select lines to receive" /><br />
    </asp:Panel>
    <asp:Label ID="lblAmount" runat="server" />
    <asp:DataGrid ID="GridPODetail" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:TemplateColumn HeaderText="Apply">
          <ItemTemplate>
            <asp:CheckBox ID="ChckApply" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Detail ID">
          <ItemTemplate>
            <asp:Label ID="PODetailID" runat="server" Text='<%# Eval("PODetailID") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="POID" HeaderText="POID" />
        <asp:BoundColumn DataField="PODMemo" HeaderText="PO Memo" />
        <asp:TemplateColumn HeaderText="Project ID">
          <ItemTemplate>
            <asp:Label ID="ProjectID" runat="server" Text='<%# Eval("ProjectID") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
        <asp:TemplateColumn HeaderText="Item ID">
          <ItemTemplate>
            <asp:Label ID="ItemID" runat="server" Text='<%# Eval("ItemID") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Description">
          <ItemTemplate>
            <asp:Label ID="Description" runat="server" Text='<%# Eval("Description") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="Units" HeaderText="Unit" />
        <asp:TemplateColumn HeaderText="In Hand">
          <ItemTemplate>
            <asp:Label ID="OnHand" runat="server" Text='<%# Eval("ReceivedUnits") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Receive">
          <ItemTemplate>
            <asp:TextBox ID="TxtBxunitsRcvd" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Rate">
          <ItemTemplate>
            <asp:Label ID="Rate" runat="server" Text='<%# Eval("Rate") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Amount">
          <ItemTemplate>
            <asp:Label ID="Amount" runat="server" Text='<%# Eval("Amount") %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Service">
          <ItemTemplate>
            <asp:CheckBox ID="ChckBxSrvcExp" runat="server" Checked='<%# Convert.ToString(Eval("ItemType")) == "1" %>' />
          </ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Memo">
          <ItemTemplate>
            <asp:LinkButton ID="LnkMemo" runat="server" Text="+" />
            <asp:TextBox ID="TextMemo" runat="server" />
          </ItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlMemo" runat="server">
      Line ID <asp:TextBox ID="TxtBxID_Hidden" runat="server" /><br />
      <asp:Label ID="lblMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtMemo" runat="server" />
      <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="Save Memo" />
    </asp:Panel>
    <asp:HiddenField ID="HiddenFieldPOID" runat="server" Value="3" />
  </form>
</body>
</html>
