<%@ Page AutoEventWireup="false" Inherits="WebSuite.Project" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Project</title>
  <style type="text/css">.hiddenColumn { display: none; }</style>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
      Find: <asp:TextBox ID="txtFind" runat="server" /><asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
      <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
      <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
      <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
      <asp:LinkButton ID="lnkPrintProjectDetailList" runat="server" Text="Print Project Master File (detail)" />
      <asp:LinkButton ID="lnkPrintProjectAcctTranDetails" runat="server" Text="Print Account Transaction" />
      <asp:LinkButton ID="lnkPrintProjectTEAcct" runat="server" Text="Print Project Account Details" />
      <asp:LinkButton ID="lnkPrintProjectExpenseByExp" runat="server" Text="Print Project Expense By Expense Code" />
      <asp:LinkButton ID="lnkPrintProjectGrps" runat="server" Text="Print Project Groups" />
      <asp:LinkButton ID="lnkPrintProjectMgrBillngAnalys" runat="server" Text="Print Project Manager Billing Analysis" />
      <asp:LinkButton ID="lnkPrintProjectTE" runat="server" Text="Print Project Time and Expense" />
      <asp:LinkButton ID="lnkPrintProjectTimeRecords" runat="server" Text="Print Project Time Records" />
      <asp:LinkButton ID="lnkPrintProjectDueDate" runat="server" Text="Print Project Due Date" />
      <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
      <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" /><br />
      <asp:Label ID="Label3" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" /><br />
      <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" Text="Show active projects only" />
    </asp:Panel>
    <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <PagerStyle Mode="NumericPages" />
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" ImageUrl="~/Theme/CustomImages/blank.gif" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Name" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Manager" />
        <asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client" />
        <asp:BoundColumn DataField="ProjectStatus" SortExpression="ProjectStatus" HeaderText="Status" />
        <asp:BoundColumn DataField="LastUpdated" SortExpression="LastUpdated" HeaderText="Last Updated" />
        <asp:BoundColumn DataField="ParentProjectID" SortExpression="ParentProjectID" HeaderText="Parent" />
        <asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type" />
        <asp:TemplateColumn><ItemTemplate>
          <asp:DataGrid ID="projGridChild1" runat="server" AutoGenerateColumns="False" ShowHeader="False" OnItemDataBound="HprojGridChild_ItemDataBound" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
            <Columns>
              <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/Theme/CustomImages/blank.gif" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
              <asp:TemplateColumn />
              <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
              <asp:BoundColumn DataField="ProjectName" />
              <asp:BoundColumn DataField="EmployeeID" />
              <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
              <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
              <asp:BoundColumn DataField="LastUpdated" />
              <asp:BoundColumn DataField="ParentProjectID" />
              <asp:BoundColumn DataField="ProjectConType" />
              <asp:TemplateColumn><ItemTemplate>
                <asp:DataGrid ID="projGridChild2" runat="server" AutoGenerateColumns="False" ShowHeader="False" OnItemDataBound="HprojGridChild2_ItemDataBound" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
                  <Columns>
                    <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/Theme/CustomImages/blank.gif" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
                    <asp:TemplateColumn />
                    <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                    <asp:BoundColumn DataField="ProjectName" />
                    <asp:BoundColumn DataField="EmployeeID" />
                    <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
                    <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
                    <asp:BoundColumn DataField="LastUpdated" />
                    <asp:BoundColumn DataField="ParentProjectID" />
                    <asp:BoundColumn DataField="ProjectConType" />
                    <asp:TemplateColumn><ItemTemplate>
                      <asp:DataGrid ID="projGridChild3" runat="server" AutoGenerateColumns="False" ShowHeader="False" OnItemDataBound="HprojGridChild3_ItemDataBound">
                        <Columns>
                          <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" ImageUrl="~/Theme/CustomImages/blank.gif" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
                          <asp:TemplateColumn />
                          <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                          <asp:BoundColumn DataField="ProjectName" />
                          <asp:BoundColumn DataField="EmployeeID" />
                          <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
                          <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
                          <asp:BoundColumn DataField="LastUpdated" />
                          <asp:BoundColumn DataField="ParentProjectID" />
                          <asp:BoundColumn DataField="ProjectConType" />
                        </Columns>
                      </asp:DataGrid>
                    </ItemTemplate></asp:TemplateColumn>
                  </Columns>
                </asp:DataGrid>
              </ItemTemplate></asp:TemplateColumn>
            </Columns>
          </asp:DataGrid>
        </ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:HiddenField ID="Hidden3" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
    <asp:HiddenField ID="hdnScrollPos" runat="server" />
</form>
</body>
</html>
