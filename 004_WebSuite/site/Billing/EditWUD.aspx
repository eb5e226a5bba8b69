<%@ Page Inherits="WebSuite.EditWUD" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Write-Up / Write-Down</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="gridWUD" runat="server" AutoGenerateColumns="False" DataKeyField="TEID">
      <Columns>
        <asp:BoundColumn DataField="TEDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="Activity ID" />
        <asp:BoundColumn DataField="TEHours" HeaderText="Hours" />
        <asp:BoundColumn DataField="TEBillRate" HeaderText="Bill Rate" />
        <asp:TemplateColumn HeaderText="WUD"><ItemTemplate><asp:TextBox ID="txtWUD" runat="server" Text='<%# Eval("WUD") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEAmount" HeaderText="Amount" DataFormatString="{0:N2}" />
      </Columns>
    </asp:DataGrid>
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
  </form>
</body>
</html>
