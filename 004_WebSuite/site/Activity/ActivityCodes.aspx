<%@ Page AutoEventWireup="false" Inherits="WebSuite.ActivityCodes" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1">
  <title></title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="Form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkAddNew" runat="server" Text="AddNew" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkChange" runat="server" Text="Change" />
    <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
    <asp:Label ID="Label11" runat="server" />
    <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
    <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" />
    <asp:DataGrid ID="gridActivity" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
      <Columns>
        <asp:BoundColumn />
        <asp:BoundColumn DataField="ActivityID" />
        <asp:BoundColumn DataField="ActivityCode" HeaderText="Code" SortExpression="ActivityCode" />
        <asp:BoundColumn DataField="ActivitySub" HeaderText="Sub" SortExpression="ActivitySub" />
        <asp:TemplateColumn HeaderText="ID" SortExpression="ActivityID"><ItemTemplate><asp:LinkButton ID="lnk_ActivityID" runat="server" CommandName="Select" CommandArgument="SelectRow" Text='<%# Eval("ActivityID") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ActivityDescription" HeaderText="Description" SortExpression="ActivityDescription" />
        <asp:BoundColumn DataField="ActivityBillable" HeaderText="Billable" SortExpression="ActivityBillable" />
        <asp:BoundColumn DataField="Other1" HeaderText="Other1" SortExpression="Other1" />
        <asp:BoundColumn DataField="Other2" HeaderText="Other2" SortExpression="Other2" />
        <asp:BoundColumn DataField="Other3" HeaderText="Other3" SortExpression="Other3" />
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
    <asp:Panel ID="pnlEditPanel" runat="server" />
    <asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
    <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
    <asp:Label ID="Label10" runat="server" />
    <asp:TextBox ID="txtactcode" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="txtactsub" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="txtactdesc" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:Label ID="lbtax1" runat="server" />
    <asp:Label ID="lbtax2" runat="server" />
    <asp:Label ID="lbtax3" runat="server" />
    <asp:TextBox ID="txtactrate3" runat="server" />
    <asp:TextBox ID="txtactcostrate" runat="server" />
    <asp:TextBox ID="txtactrat1" runat="server" />
    <asp:TextBox ID="txtactrat2" runat="server" />
    <asp:TextBox ID="txtactbillrate" runat="server" />
    <asp:TextBox ID="txtminhrs" runat="server" />
    <asp:TextBox ID="txtactmemo" runat="server" />
    <asp:Label ID="Label2" runat="server" />
    <asp:TextBox ID="txtactotbillrate" runat="server" />
    <asp:Label ID="Label94" runat="server" />
    <asp:TextBox ID="txtActivityDefaultGroup" runat="server" />
    <asp:Image ID="imgLstDefaultGroup" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:CheckBox ID="chkBillable" runat="server" />
    <asp:CheckBox ID="chkinactive" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:DropDownList ID="DDIncAccntID" runat="server" />
    <asp:DropDownList ID="DDExpnseAccntID" runat="server" />
    <asp:DropDownList ID="ddClass" runat="server" />
    <asp:TextBox ID="txtClassID" runat="server" />
    <asp:Label ID="Lbl1Other1" runat="server" />
    <asp:Label ID="Lbl1Other2" runat="server" />
    <asp:TextBox ID="TxtOther1" runat="server" style="top:24px;left:0px;width:150px;" />
    <asp:TextBox ID="TxtOther2" runat="server" style="top:48px;left:0px;width:150px;" />
    <asp:Label ID="Lbl1Other3" runat="server" />
    <asp:TextBox ID="TxtOther3" runat="server" style="top:72px;left:0px;width:150px;" />
    <asp:Label ID="lblOther4" runat="server" />
    <asp:Label ID="lblOther5" runat="server" />
    <asp:TextBox ID="txtOther4" runat="server" style="top:96px;left:0px;width:150px;" />
    <asp:TextBox ID="txtOther5" runat="server" style="top:120px;left:0px;width:150px;" />
    <asp:Label ID="lblOther6" runat="server" />
    <asp:TextBox ID="txtOther6" runat="server" style="top:144px;left:0px;width:150px;" />
    <img id="memoTimeStamp" runat="server" alt="" />
    <asp:Panel ID="pnlTB" runat="server" />
    <asp:Label ID="lblSelectedActivity" runat="server" />
    <asp:LinkButton ID="lnkHelpEditPanel" runat="server" Text="HelpEditPanel" />
    <asp:LinkButton ID="lnkPrintEditPanel" runat="server" Text="PrintEditPanel" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:CheckBox ID="chkFilters" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
    <asp:HiddenField ID="txtBufferState" runat="server" />
    <asp:Panel ID="PanelAlert" runat="server" />
    <asp:Label ID="lblTextDesc" runat="server" />
    <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
    <asp:Button ID="cmdPnlCancel" runat="server" Text="PnlCancel" />
    <asp:HiddenField ID="currentDateString" runat="server" />
    <asp:HiddenField ID="hidSelectedRow" runat="server" />
  </form>
</body>
</html>
