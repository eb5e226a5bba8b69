<%@ Page AutoEventWireup="false" Inherits="WebSuite.ActivityCodes" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkAddNew" runat="server" Text="Add New" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" /><br />
    <asp:Label ID="Label11" runat="server" Text="Rows per page:" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList><br />
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" Text="Show active only" /><br />
    </asp:Panel>
    <asp:DataGrid ID="gridActivity" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn />
        <asp:BoundColumn DataField="ActivityID" />
        <asp:BoundColumn DataField="ActivityCode" HeaderText="Code" SortExpression="ActivityCode" />
        <asp:BoundColumn DataField="ActivitySub" HeaderText="Sub" SortExpression="ActivitySub" />
        <asp:TemplateColumn HeaderText="ID" SortExpression="ActivityID"><ItemTemplate><asp:LinkButton ID="lnk_ActivityID" runat="server" CommandName="Select" CommandArgument="SelectRow" Text='<%# Eval("ActivityID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ActivityDescription" HeaderText="Description" SortExpression="ActivityDescription" />
        <asp:BoundColumn DataField="ActivityBillable" HeaderText="Billable" SortExpression="ActivityBillable" />
        <asp:BoundColumn DataField="Tax1_Rate" HeaderText="Tax1" SortExpression="Tax1_Rate" />
        <asp:BoundColumn DataField="Tax2_Rate" HeaderText="Tax2" SortExpression="Tax2_Rate" />
        <asp:BoundColumn DataField="Tax3_Rate" HeaderText="Tax3" SortExpression="Tax3_Rate" />
        <asp:BoundColumn DataField="AC_CostRate" HeaderText="Cost Rate" SortExpression="AC_CostRate" />
        <asp:BoundColumn DataField="AC_BillRate" HeaderText="Bill Rate" SortExpression="AC_BillRate" />
        <asp:BoundColumn DataField="OTBR" HeaderText="OT Bill Rate" SortExpression="OTBR" />
        <asp:BoundColumn DataField="AC_MinHours" HeaderText="Min Hours" SortExpression="AC_MinHours" />
        <asp:BoundColumn DataField="IsInActive" HeaderText="Inactive" SortExpression="IsInActive" />
        <asp:BoundColumn DataField="DefaultGroupID" HeaderText="Group" SortExpression="DefaultGroupID" />
        <asp:BoundColumn DataField="ClassID" HeaderText="Class" />
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlTB" runat="server">
    <asp:Label ID="lblSelectedActivity" runat="server" />
    <asp:LinkButton ID="lnkHelpEditPanel" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrintEditPanel" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" /><br />
    </asp:Panel>
    <asp:Panel ID="pnlEditPanel" runat="server">
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" /><br />
    <asp:Label ID="Label10" runat="server" Text="Code:" /> <asp:TextBox ID="txtactcode" runat="server" /><br />
    <asp:Label ID="Label9" runat="server" Text="Sub:" /> <asp:TextBox ID="txtactsub" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Description:" /> <asp:TextBox ID="txtactdesc" runat="server" /><br />
    <asp:Label ID="Label7" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="txtactcostrate" runat="server" /><br />
    <asp:Label ID="Label6" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtactbillrate" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Overtime Bill Rate:" /> <asp:TextBox ID="txtactotbillrate" runat="server" /><br />
    <asp:Label ID="Label5" runat="server" Text="Minimum Hours:" /> <asp:TextBox ID="txtminhrs" runat="server" /><br />
    <asp:Label ID="lbtax1" runat="server" /> <asp:TextBox ID="txtactrat1" runat="server" /><br />
    <asp:Label ID="lbtax2" runat="server" /> <asp:TextBox ID="txtactrat2" runat="server" /><br />
    <asp:Label ID="lbtax3" runat="server" /> <asp:TextBox ID="txtactrate3" runat="server" /><br />
    <asp:Label ID="Label94" runat="server" Text="Default Group:" /> <asp:TextBox ID="txtActivityDefaultGroup" runat="server" /> <asp:Image ID="imgLstDefaultGroup" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><br />
    <asp:CheckBox ID="chkinactive" runat="server" Text="Inactive" /><br />
    <asp:Label ID="Label3" runat="server" Text="Income Account:" /> <asp:DropDownList ID="DDIncAccntID" runat="server" /><br />
    <asp:Label ID="Label4" runat="server" Text="Expense Account:" /> <asp:DropDownList ID="DDExpnseAccntID" runat="server" /><br />
    Class: <asp:DropDownList ID="ddClass" runat="server" /><br />
    Inactive class: <asp:TextBox ID="txtClassID" runat="server" /><br />
    <asp:Label ID="Lbl1Other1" runat="server" Text="Other 1:" /> <asp:TextBox ID="TxtOther1" runat="server" style="top:24px;left:0px;width:150px;" /><br />
    <asp:Label ID="Lbl1Other2" runat="server" Text="Other 2:" /> <asp:TextBox ID="TxtOther2" runat="server" style="top:48px;left:0px;width:150px;" /><br />
    <asp:Label ID="Lbl1Other3" runat="server" Text="Other 3:" /> <asp:TextBox ID="TxtOther3" runat="server" style="top:72px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblOther4" runat="server" Text="Other 4:" /> <asp:TextBox ID="txtOther4" runat="server" style="top:96px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblOther5" runat="server" Text="Other 5:" /> <asp:TextBox ID="txtOther5" runat="server" style="top:120px;left:0px;width:150px;" /><br />
    <asp:Label ID="lblOther6" runat="server" Text="Other 6:" /> <asp:TextBox ID="txtOther6" runat="server" style="top:144px;left:0px;width:150px;" /><br />
    Memo: <img id="memoTimeStamp" runat="server" alt="" /> <asp:TextBox ID="txtactmemo" runat="server" /><br />
    </asp:Panel>
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:Panel ID="PanelAlert" runat="server" Visible="False">
    <asp:Label ID="lblTextDesc" runat="server" />
    <asp:Button ID="cmdPnlOk" runat="server" Text="OK" />
    <asp:Button ID="cmdPnlCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
