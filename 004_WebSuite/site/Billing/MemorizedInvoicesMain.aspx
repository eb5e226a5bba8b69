<%@ Page AutoEventWireup="false" Inherits="WebSuite.Billing_MemorizedInvoicesMain" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title>Memorized Invoices</title>
  <script type="text/javascript" src="../_JSScript/WebSuite.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="pnlBottom" runat="server" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkInvoice" runat="server" Text="Invoice" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkEditClose" runat="server" Text="EditClose" />
    <asp:LinkButton ID="lnkManualInvoice" runat="server" Text="ManualInvoice" />
    <asp:LinkButton ID="lnkInvoiceReview" runat="server" Text="InvoiceReview" />
    <asp:LinkButton ID="lnkRetainerHistory" runat="server" Text="RetainerHistory" />
    <asp:Panel ID="pnlMain" runat="server" />
    <asp:DataGrid ID="gridMI" runat="server" AutoGenerateColumns="False">
      <Columns>
        <asp:BoundColumn DataField="RecurringID" HeaderText="RecurringID" Visible="False" />
        <asp:BoundColumn DataField="InvoiceNumber" HeaderText="Invoice" />
        <asp:BoundColumn DataField="ProjID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
        <asp:BoundColumn DataField="RecurringName" HeaderText="Name" />
        <asp:BoundColumn DataField="Frequency" HeaderText="Frequency" />
        <asp:BoundColumn DataField="StartDate" HeaderText="Start Date" DataFormatString="{0:d}" />
        <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:Image ID="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Inactive"><ItemTemplate><asp:CheckBox ID="chkGridInactive" runat="server" Enabled="False" Checked='<%# Convert.ToString(Eval("isInActive")) == "True" || Convert.ToString(Eval("isInActive")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="Description" HeaderText="Description" />
        <asp:BoundColumn DataField="RecurOption" Visible="False" />
        <asp:BoundColumn DataField="RecurValue" Visible="False" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" />
        <asp:BoundColumn DataField="TransactionOption" Visible="False" />
        <asp:BoundColumn DataField="NextInvNo" Visible="False" />
        <asp:BoundColumn DataField="RecMemo" Visible="False" />
        <asp:TemplateColumn HeaderText="Edit"><ItemTemplate><asp:LinkButton ID="imgEdit" runat="server" CommandName="Select" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Delete"><ItemTemplate><asp:LinkButton ID="imgDeleteButton" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProcessCounter" Visible="False" />
        <asp:BoundColumn DataField="BQTableID" Visible="False" />
        <asp:BoundColumn DataField="UseMemoOnInvoice" Visible="False" />
        <asp:BoundColumn DataField="InvBillAmt" HeaderText="Amount" />
        <asp:BoundColumn DataField="AlertType" Visible="False" />
        <asp:BoundColumn DataField="TransactionID" Visible="False" />
        <asp:BoundColumn DataField="LastUpdated" Visible="False" />
        <asp:BoundColumn DataField="ProcessAsDraft" Visible="False" />
      </Columns>
    </asp:DataGrid>
    <asp:Panel ID="pnlEditPanel" runat="server" />
    <asp:Label ID="lblInvoice" runat="server" />
    <asp:Label ID="lblInvoice0" runat="server" />
    <asp:Label ID="lblInvoice1" runat="server" />
    <asp:Label ID="lblSchedule" runat="server" />
    <asp:Label ID="lblchgAmt" runat="server" />
    <asp:TextBox ID="txtAmount" runat="server" />
    <asp:TextBox ID="txtInvoice" runat="server" />
    <asp:TextBox ID="txtDescription" runat="server" />
    <asp:TextBox ID="txtName" runat="server" />
    <asp:Label ID="lblInvoice4" runat="server" />
    <asp:Label ID="lblInvoice3" runat="server" />
    <asp:DropDownList ID="ddFrequency" runat="server">
        <asp:ListItem Value="Daily">Daily</asp:ListItem>
        <asp:ListItem Value="Weekly">Weekly</asp:ListItem>
        <asp:ListItem Value="BiWeekly">BiWeekly</asp:ListItem>
        <asp:ListItem Value="SemiMonthly">SemiMonthly</asp:ListItem>
        <asp:ListItem Value="Monthly">Monthly</asp:ListItem>
        <asp:ListItem Value="BiMonthly">BiMonthly</asp:ListItem>
        <asp:ListItem Value="Quarterly">Quarterly</asp:ListItem>
        <asp:ListItem Value="Semi-Annually">Semi-Annually</asp:ListItem>
        <asp:ListItem Value="Annually">Annually</asp:ListItem>
    </asp:DropDownList>
    <asp:RadioButton ID="optNeverExpires" runat="server" GroupName="Expire" Checked="True" />
    <asp:RadioButton ID="optRepeat" runat="server" GroupName="Expire" />
    <asp:RadioButton ID="optEndDate" runat="server" GroupName="Expire" />
    <asp:Label ID="lblNotifySettings" runat="server" />
    <asp:RadioButton ID="optProcessedBy" runat="server" GroupName="Take" Checked="True" />
    <asp:RadioButton ID="optAutomaticallyProcess" runat="server" GroupName="Take" />
    <asp:TextBox ID="txtProcessedByEmp" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstEmp1" runat="server" />
    <asp:TextBox ID="txtInformToEmp" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstEmp2" runat="server" />
    <asp:TextBox ID="txtRepeat" runat="server" />
    <asp:Label ID="lblTimes" runat="server" />
    <asp:TextBox ID="txtStartDate" runat="server" />
    <asp:TextBox ID="txtEndDate" runat="server" />
    <asp:Panel ID="pnlNotifySettings" runat="server" />
    <asp:Label ID="lblOtherSettings" runat="server" />
    <asp:RadioButton ID="optNextInvoiceNo" runat="server" GroupName="InvNo" Checked="True" />
    <asp:RadioButton ID="optCustomInvoiceNo" runat="server" GroupName="InvNo" />
    <asp:CheckBox ID="chkUseMemo" runat="server" />
    <asp:CheckBox ID="chkReleaseTime" runat="server" />
    <asp:CheckBox ID="chkReleaseExpenses" runat="server" />
    <asp:Label ID="lblPrefix" runat="server" />
    <asp:Label ID="lblSuffix" runat="server" />
    <asp:Label ID="lblLastInvoiceNumber" runat="server" />
    <asp:TextBox ID="txtPrefix" runat="server" />
    <asp:TextBox ID="txtLastInvoiceNo" runat="server" />
    <asp:TextBox ID="txtSuffix" runat="server" />
    <asp:CheckBox ID="chkProcessAsDraft" runat="server" />
    <asp:Label ID="lblMemo" runat="server" />
    <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    <asp:CheckBox ID="chkInactive" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
