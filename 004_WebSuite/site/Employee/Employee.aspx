<%@ Page Inherits="WebSuite.Employee_Employee" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Employees</title>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkPrintEmpDetailList" runat="server" Text="PrintEmpDetailList" />
    <asp:LinkButton ID="lnkPrintEmpPerformance" runat="server" Text="PrintEmpPerformance" />
    <asp:LinkButton ID="lnkPrintEmpTCardSumm" runat="server" Text="PrintEmpTCardSumm" />
    <asp:LinkButton ID="lnkPrintEmpVacHolCmp" runat="server" Text="PrintEmpVacHolCmp" />
    <asp:LinkButton ID="lnkPrintEmpGrps" runat="server" Text="PrintEmpGrps" />
    <asp:LinkButton ID="lnkPrintEmpDailTCard" runat="server" Text="PrintEmpDailTCard" />
    <asp:LinkButton ID="lnkPrintEmpMonTCard" runat="server" Text="PrintEmpMonTCard" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
    <asp:Label ID="Label2" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" />
    <asp:CheckBox ID="chk_Status" runat="server" />
    <asp:DataGrid ID="gridEmp" runat="server" AutoGenerateColumns="False" ShowFooter="True">
      <Columns>
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:BoundColumn />
        <asp:TemplateColumn>
          <ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" /></ItemTemplate>
          <EditItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" /></EditItemTemplate>
          <FooterTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
