<%@ Page Inherits="WebSuite.TEDetails" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title>Time Details</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="gridTD" runat="server" AutoGenerateColumns="False" AllowSorting="True" AllowPaging="True" PageSize="1000">
      <PagerStyle Visible="False" />
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgSelect" runat="server" AlternateText="Select" OnClick="chkSelect_Clicked" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEID" Visible="False" />
        <asp:TemplateColumn HeaderText="Exclude"><ItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Mark Billed"><ItemTemplate><asp:CheckBox ID="chkMarkBilled" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="Activity ID" SortExpression="ActivityID" />
        <asp:TemplateColumn HeaderText="Hours"><ItemTemplate><asp:TextBox ID="txtBHrs" runat="server" Text='<%# Eval("TEHours") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Bill Rate"><ItemTemplate><asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("TEBillRate") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBillable" runat="server" Checked='<%# Convert.ToString(Eval("TEBill")) == "True" || Convert.ToString(Eval("TEBill")) == "-1" || Convert.ToString(Eval("TEBill")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEAmount" HeaderText="Amount" SortExpression="TEAmount" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="TEDescription" HeaderText="Description" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlBottom" runat="server">
      <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
      <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
      <asp:Label ID="lblTEMemo" runat="server" Text="Memo" />
      <asp:TextBox ID="txtTEMemo" runat="server" TextMode="MultiLine" />
      <asp:TextBox ID="txtSmallestTimeIncrement" runat="server" style="display:none" />
    </asp:Panel>
  </form>
</body>
</html>
