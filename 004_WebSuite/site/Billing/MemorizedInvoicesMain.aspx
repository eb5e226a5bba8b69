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
    <asp:LinkButton ID="lnkInvoice" runat="server" Text="Memorized Invoice List" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkEditClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkManualInvoice" runat="server" Text="Manual Invoice" />
    <asp:LinkButton ID="lnkInvoiceReview" runat="server" Text="Invoice Review" />
    <asp:LinkButton ID="lnkRetainerHistory" runat="server" Text="Retainer History" />
    <asp:Panel ID="pnlMain" runat="server">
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
    </asp:Panel>
    <asp:Panel ID="pnlEditPanel" runat="server">
    <asp:Label ID="lblInvoice" runat="server" Text="Invoice:" />
    <asp:TextBox ID="txtInvoice" runat="server" /><br />
    <asp:Label ID="lblchgAmt" runat="server" Text="Amount" />
    <asp:TextBox ID="txtAmount" runat="server" /><br />
    <asp:Label ID="lblInvoice0" runat="server" Text="Description" />
    <asp:TextBox ID="txtDescription" runat="server" /><br />
    <asp:Label ID="lblInvoice1" runat="server" Text="Name" />
    <asp:TextBox ID="txtName" runat="server" /><br />
    <asp:Label ID="lblSchedule" runat="server" Text="Schedule" /><br />
    <asp:Label ID="lblInvoice4" runat="server" Text="Frequency" />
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
    </asp:DropDownList><br />
    <asp:Label ID="lblInvoice3" runat="server" Text="Start Date" />
    <asp:TextBox ID="txtStartDate" runat="server" /><br />
    <asp:RadioButton ID="optNeverExpires" runat="server" GroupName="Expire" Checked="True" Text="Never Expires" /><br />
    <asp:RadioButton ID="optRepeat" runat="server" GroupName="Expire" Text="Repeat" /><br />
    <asp:Label ID="lblTimes" runat="server" Text="Times" />
    <asp:TextBox ID="txtRepeat" runat="server" /><br />
    <asp:RadioButton ID="optEndDate" runat="server" GroupName="Expire" Text="End by Date" /><br />
    End Date <asp:TextBox ID="txtEndDate" runat="server" /><br />
    <asp:Label ID="lblNotifySettings" runat="server" Text="Notify Settings" /><br />
    <asp:RadioButton ID="optProcessedBy" runat="server" GroupName="Take" Checked="True" Text="To Be Processed By" /><br />
    Employee <asp:TextBox ID="txtProcessedByEmp" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstEmp1" runat="server" /><br />
    <asp:RadioButton ID="optAutomaticallyProcess" runat="server" GroupName="Take" Text="Process Automatically and Inform" /><br />
    Employee to Inform <asp:TextBox ID="txtInformToEmp" runat="server" AutoPostBack="True" />
    <asp:Image ID="lstEmp2" runat="server" /><br />
    <asp:Panel ID="pnlNotifySettings" runat="server">
    <asp:Label ID="lblOtherSettings" runat="server" Text="Other Settings" /><br />
    <asp:RadioButton ID="optNextInvoiceNo" runat="server" GroupName="InvNo" Checked="True" Text="Use Next Invoice No." /><br />
    <asp:RadioButton ID="optCustomInvoiceNo" runat="server" GroupName="InvNo" Text="Use Custom Invoice No." /><br />
    <asp:CheckBox ID="chkUseMemo" runat="server" Text="Use Memo on Invoice" /><br />
    <asp:CheckBox ID="chkReleaseTime" runat="server" Text="Release Time Entries" /><br />
    <asp:CheckBox ID="chkReleaseExpenses" runat="server" Text="Release Expenses" /><br />
    <asp:Label ID="lblPrefix" runat="server" Text="Prefix" />
    <asp:TextBox ID="txtPrefix" runat="server" /><br />
    <asp:Label ID="lblLastInvoiceNumber" runat="server" Text="Last Invoice No." />
    <asp:TextBox ID="txtLastInvoiceNo" runat="server" /><br />
    <asp:Label ID="lblSuffix" runat="server" Text="Suffix" />
    <asp:TextBox ID="txtSuffix" runat="server" /><br />
    </asp:Panel>
    <asp:CheckBox ID="chkProcessAsDraft" runat="server" Text="Process as Draft" /><br />
    <asp:Label ID="lblMemo" runat="server" Text="Memo" />
    <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /><br />
    <asp:CheckBox ID="chkInactive" runat="server" Text="Inactive" /><br />
    </asp:Panel>
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
