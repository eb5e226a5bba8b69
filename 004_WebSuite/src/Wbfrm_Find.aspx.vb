Imports System
Imports System.Web
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.Principal
Imports System.Diagnostics
Imports System.Drawing.Color
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64

Partial Public Class Wbfrm_Find
    Inherits System.Web.UI.Page
#Region "Global Variable"
    ''' <summary>
    ''' Database table name for the current search, mapped from the list key by fp_FillCombo and
    ''' fp_FindValues (for example "Time Entry" becomes "TimeEntry" and "Vendor" becomes
    ''' "Employee"). Page fields start fresh on every request, so it only holds a value within the
    ''' request that set it.
    ''' </summary>
    Dim fs_Table As String = String.Empty
    ''' <summary>
    ''' Schema-only table that ff_FilterAll and ff_MakeSQLCompatible fill from a "WHERE 1=2" query.
    ''' Each call replaces it, so its columns always describe the table of the most recent call.
    ''' </summary>
    Dim dtCmbFields As DataTable
    ''' <summary>
    ''' Holds the list key (the item's Value, such as "Expense Log") rather than the database name.
    ''' Because it is reset on each request, fp_FindValues reloads it from TextBox1.
    ''' </summary>
    Dim getTable As String = String.Empty
    Dim dAdapter As OleDbDataAdapter
    Dim lArrayCombo() As String


#End Region
#Region "Initialize Code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
#End Region
#Region "Page Events"
    ''' <summary>
    ''' Runs before Load. InitializeComponent is empty, so this handler does no work of its own.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub



    ''' <summary>
    ''' Order matters here. The session and permission checks run first and end the response on
    ''' failure. On the first request, fp_getUserSecurity must write the security flags to ViewState
    ''' before fp_FillList reads them to decide which tables to offer.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A mismatch between the stored ID and the current session ID is treated as an expired
        ' session. Response.End stops the page, so nothing below runs for that request.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        'Check For the Particular Permission
        If Session("MainSecurity_Find") = False Then
            ' Reached when the Find permission flag is False. The message is written and
            ' Response.End stops processing before any list is built.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        ' First-request setup only. On postbacks the list items, the selection and the ddl_values
        ' entries come back from view state instead of being rebuilt.
        If Not IsPostBack Then
            fp_getUserSecurity()
            fp_ControlAttributes()
            fp_FillList()
            ' A requestedBy of "SV" preselects Time Entry and "EL" preselects Expense Log. The
            ' value is kept in session because fp_FillCombo reads it to set ShowSubmitted, and the
            ' close handlers read it to choose the LogoutNavigator argument.
            If Request.QueryString("requestedBy") IsNot Nothing Then
                Session("Find_requestedBy") = Request.QueryString("requestedBy")
                If Session("Find_requestedBy") = "SV" Then
                    ' FindByValue returns Nothing when fp_FillList did not add that table, so the
                    ' check avoids dereferencing a missing item. Setting SelectedIndex to -1 first
                    ' clears the index-0 selection made by fp_FillList, so only the requested item
                    ' ends up selected.
                    If lb_DataTables.Items.FindByValue("Time Entry") IsNot Nothing Then
                        lb_DataTables.SelectedIndex = -1
                        lb_DataTables.Items.FindByValue("Time Entry").Selected = True
                    End If
                ElseIf Session("Find_requestedBy") = "EL" Then
                    If lb_DataTables.Items.FindByValue("Expense Log") IsNot Nothing Then
                        lb_DataTables.SelectedIndex = -1
                        lb_DataTables.Items.FindByValue("Expense Log").Selected = True
                    End If
                End If
            Else
                ' With no requestedBy parameter, a leftover Find_requestedBy from an earlier visit
                ' is cleared unless Find_DoNotKillSession is set. When that flag is already
                ' Nothing, resetting it to Nothing changes nothing.
                If Session("Find_DoNotKillSession") Is Nothing Then
                    Session("Find_requestedBy") = Nothing
                    Session("Find_DoNotKillSession") = Nothing
                End If
            End If
            ' Fills ddl_values for whatever ended up selected: either the first list item or the
            ' preselected Time Entry or Expense Log.
            If lb_DataTables.SelectedIndex <> -1 Then
                fp_FillCombo(lb_DataTables.SelectedItem.Value)
            End If
            lb_DataTables.Focus()
        End If
        ' Runs on every request, including postbacks. TextBox1 carries the key of the previously
        ' selected table across postbacks. When the current selection differs from it, any old
        ' status message is hidden. TextBox1 is then updated because fp_FindValues reads the table
        ' key from it.
        If lb_DataTables.SelectedIndex <> -1 Then
            If Not (TextBox1.Text = lb_DataTables.SelectedItem.Value) Then
                lblStatus.Visible = False
                lblStatus.Attributes.Add("display", "none")

            End If
            TextBox1.Text = lb_DataTables.SelectedItem.Value
        Else
            ' With nothing selected, for example an empty list when no table is permitted, there
            ' is no table to search, so the Search button and the field drop-down are disabled.
            cmdSearch.Enabled = False 'Search Button
            ddl_values.Enabled = False
        End If
    End Sub
#End Region
#Region "DataTable List"
    ''' <summary>
    ''' Builds the table list. Each entry is added only when three checks all pass: the Find flag
    ''' set in ViewState by fp_getUserSecurity, the module's session flag, and
    ''' gf_GetSingleSecuritySetting for that module (Client Contact passes
    ''' Client_Permissions.ClientContact instead of 0). The key is the fixed name that fp_FillCombo
    ''' and fp_FindValues switch on. The value is the display label, mostly a session custom label.
    ''' </summary>
    Private Sub fp_FillList()
        ' A Hashtable does not keep insertion order, so the list shows the tables in hash order
        ' rather than in the order of the Add calls below. Add would throw on a repeated key;
        ' every key here is distinct.
        Dim tTables As New Hashtable
        'Activity
        If CBool(ViewState("giFind_AllowActivity")) = True And Session("MainSecurity_AC") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Activity, 0) Then
            tTables.Add("Activity", Session("Activity_CustomLabel"))
        End If
        'Expense
        If CBool(ViewState("giFind_AllowExpense")) = True And Session("MainSecurity_EC") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Expense, 0) Then
            tTables.Add("Expense", Session("EC_CustomLabel"))
        End If
        'Client
        If CBool(ViewState("giFind_AllowClient")) = True And Session("MainSecurity_CLIENT") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Client, 0) Then
            tTables.Add("Client", Session("Client_CustomLabel"))
        End If
        'Project
        If CBool(ViewState("giFind_AllowProject")) = True And Session("MainSecurity_PROJECT") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Project, 0) Then
            tTables.Add("Project", Session("gs_Project_CusLabels_0"))
        End If
        'Time Entry
        If CBool(ViewState("giFind_AllowTimeEntry")) = True And Session("MainSecurity_TC") = True And gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 0) Then
            tTables.Add("Time Entry", Session("TECustomLabel"))
        End If
        'Expense Log
        If CBool(ViewState("giFind_AllowExpenseLog")) = True And Session("MainSecurity_EL") = True And gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 0) Then
            tTables.Add("Expense Log", Session("ELCustomLabel"))
        End If
        'Budget
        If CBool(ViewState("giFind_AllowBudget")) = True And Session("MainSecurity_BUDGET") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Budget, 0) Then
            tTables.Add("Budget", Session("Budget_CustomLabel"))
        End If
        'Estimate
        If CBool(ViewState("giFind_AllowEstimate")) = True And Session("MainSecurity_ESTIMATE") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Estimate, 0) Then
            tTables.Add("Estimate", Session("Estimate_CustomLabel"))
        End If
        'Client Contact
        If CBool(ViewState("giFind_AllowClientContact")) = True And Session("MainSecurity_CLIENT") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Client, Client_Permissions.ClientContact) Then
            tTables.Add("Client Contact", Session("ClientCon_CustomLabel"))
        End If
        'Employee
        If CBool(ViewState("giFind_AllowEmployee")) = True And Session("MainSecurity_EMPLOYEE") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Employee, 0) Then
            tTables.Add("Employee", Session("gs_Employee_CusLabels_0"))
        End If
        'Vendor
        If CBool(ViewState("giFind_AllowVendor")) = True And Session("MainSecurity_Vendor") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Vendor, 0) Then
            tTables.Add("Vendor", Session("VNDRCustonLabel"))
        End If
        'Fee Schedule Details - with bill rates
        If CBool(ViewState("giFind_AllowFS")) = True And Session("MainSecurity_SFS") = True And gf_GetSingleSecuritySetting(SecurityModuleID.ServiceFeeSchedule, 0) Then
            tTables.Add("Fee Schedule", "Fee Schedule")
        End If
        'Expense Fee Schedule
        If CBool(ViewState("giFind_AllowExpenseFS")) = True And Session("MainSecurity_EFS") = True And gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseFeeSchedule, 0) Then
            ' The label is derived from the expense label: an EC_CustomLabel of "Expense" gives
            ' "Expense Fee Schedule". Vendor Bill builds its label the same way by appending "
            ' Bill" to the vendor label.
            tTables.Add("Expense Fee Schedule", Session("EC_CustomLabel") & " Fee Schedule")
        End If
        'Payments
        If CBool(ViewState("giFind_AllowPayment")) = True And Session("MainSecurity_PAYMENT") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Payment, 0) Then
            tTables.Add("Payment", "Payment")
        End If
        'Transaction
        If CBool(ViewState("giFind_AllowTransaction")) = True And Session("MainSecurity_IR") = True And gf_GetSingleSecuritySetting(SecurityModuleID.InvoiceReview, 0) Then
            tTables.Add("Transaction", "Transaction")
        End If
        'Purchase Order
        If CBool(ViewState("giFind_AllowPurchaseOrder")) = True And Session("MainSecurity_PurchaseOrder") = True And gf_GetSingleSecuritySetting(SecurityModuleID.PurchaseOrder, 0) Then
            tTables.Add("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If
        'Vendor Bill
        If CBool(ViewState("giFind_AllowVendorBill")) = True And Session("MainSecurity_VendorBill") = True And gf_GetSingleSecuritySetting(SecurityModuleID.VendorBill, 0) Then
            tTables.Add("Vendor Bill", Session("VNDRCustonLabel") & " Bill")
        End If
        'Chart of Accounts

        If CBool(ViewState("giFind_AllowChartOfAccounts")) = True And Session("MainSecurity_CHARTOFACCOUNTS") = True And gf_GetSingleSecuritySetting(SecurityModuleID.ChartOfAccounts, 0) Then
            tTables.Add("Chart of Accounts", "Chart of Accounts")
        End If

        'Personal Time Off
        If CBool(ViewState("giFind_AllowPersonalTimeOff")) = True And Session("MainSecurity_PTO") = True And gf_GetSingleSecuritySetting(SecurityModuleID.PersonalTimeOff, 0) Then
            tTables.Add("Personal Time Off", "Personal Time Off")
        End If
        'fill List
        lb_DataTables.Items.Clear()
        ' Binding a Hashtable enumerates DictionaryEntry items. Its "Key" becomes each item's
        ' Value (the name switched on elsewhere), and its "Value" becomes the displayed text.
        lb_DataTables.DataTextField = "Value"
        lb_DataTables.DataValueField = "Key"
        lb_DataTables.DataSource = tTables
        lb_DataTables.DataBind()
        ' Selecting the first item right after binding gives Page_Load a selection to pass to
        ' fp_FillCombo.
        lb_DataTables.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Runs on postback after Page_Load, which has already copied the new value into TextBox1. The
    ''' first assignment is immediately overwritten by the item's Value, so TextBox1 ends up holding
    ''' the key, not the label. Refilling ddl_values here keeps the field list matched to the newly
    ''' chosen table.
    ''' </summary>
    Private Sub lb_datatables_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_DataTables.SelectedIndexChanged
        TextBox1.Text = lb_DataTables.SelectedItem.Text
        TextBox1.Text = lb_DataTables.SelectedItem.Value
        getTable = TextBox1.Text
        fp_FillCombo(getTable)

        lb_DataTables.Focus()
    End Sub


    ''' <summary>
    ''' Maps a list key to its table name in fs_Table, binds ddl_values to the column names offered
    ''' for single-field search, and stores two session fragments for the results page. Part one
    ''' ends with "=" after a query-string name, and part two begins with "',". A record value
    ''' placed between them therefore completes one parent.pageLoadfromTabs call.
    ''' </summary>
    Private Sub fp_FillCombo(ByVal getTable As String)
        fs_Table = getTable
        ' Clearing both fragments first means an unmatched key leaves them Nothing instead of
        ' carrying over the previous table's link.
        Session("FindURLPart1") = Nothing
        Session("FindURLPart2") = Nothing
        Select Case getTable
            Case "Activity"
                fs_Table = "Activity"
                Dim lArray() As String = {"ActivityID", "ActivityDescription", "AC_CostRate", _
                        "AC_BillRate", "Other1", "Other2", "Other3"}
                ' These column names are placed as-is into the WHERE clause when a single field is
                ' searched, so each name must exist in the table that fs_Table names.
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Activity/ActivityCodes.aspx?ActivityID="
                Session("FindURLPart2") = "','ts_list', '" & Session("Activity_CustomLabel") & "', 'tab_activity');"
            Case "Expense"
                fs_Table = "Expense"
                Dim lArray() As String = {"ExpID", "ExpDescription", "ExpCost", "ExpMarkup", "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('ExpenseCode/ExpenseCode.aspx?ExpenseID="
                Session("FindURLPart2") = "','ts_list', '" & Session("EC_CustomLabel") & "', 'tab_expense');"

            Case "Client"
                fs_Table = "Client"
                Dim lArray() As String = {"ClientID", "ClientCompany", "ClientFName", "ClientLName", "ClientMainPhone", _
                "ClientMainFax", "ClientEmail", "ClientStreet", "ClientCity", "ClientZip", _
                "ClientOther1", "ClientOther2", "ClientOther3", "ClientOther4", "ClientOther5"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Client/client_Edit.aspx?ClientID="
                Session("FindURLPart2") = "','ts_list', '" & Session("Client_CustomLabel") & "', 'tab_client');"

            Case "Project"
                fs_Table = "Project"
                Dim lArray() As String = {"ProjectID", "ProjectName", "ProjectStreet", _
                "ProjectCity", "ProjectState", "ProjectZip", "ClientID", "EmployeeID", _
                "FSID", "ProjectConAmt", "ProjectOther1", "ProjectOther2"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Project/ProjectEdit.aspx?ProjectID="
                Session("FindURLPart2") = "','ts_list', '" & Session("gs_Project_CusLabels_0") & "', 'tab_project');"

            Case "Time Entry"
                ' The database name differs from the list key here ("Time Entry" versus
                ' "TimeEntry"). ff_FilterAll and ff_MakeSQLCompatible match on "TimeEntry" for
                ' this table.
                fs_Table = "TimeEntry"
                'help mag 8414
                Dim lArray() As String = {"TEDate", "EmployeeID", "ProjectID", "ActivityID", _
                     "TEHours", "aHours", "TECostRate", "TEBillRate", "TEDescription", "ProjectName", "TEMemo", "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                ' ShowSubmitted is False only when the page was opened with requestedBy "SV"; any
                ' other caller, or none, gets True. SelectSubmittedFilter is reset to "All" either
                ' way.
                If Not Session("Find_requestedBy") Is Nothing Then
                    If Session("Find_requestedBy") = "SV" Then
                        Session("ShowSubmitted") = False
                    Else
                        Session("ShowSubmitted") = True
                    End If
                Else
                    Session("ShowSubmitted") = True
                End If

                Session("SelectSubmittedFilter") = "All"
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('TimeExpense/TC1_AJAX.aspx?ShowSubmittedEmpID="
                Session("FindURLPart2") = "','ts_time', 'Sheet View', 'tab_sheetview');"

            Case "Expense Log"
                fs_Table = "ExpenseLog"
                'help mag 8414
                Dim lArray() As String = {"ELDate", "ExpID", "EmployeeID", "ProjectID", "ELUnits", "ELChgAmt", "ELCost", "ELDescription", "ELMemo", "Other1", "Other2", "Other3"}

                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                ' Same rule as Time Entry, keyed on "EL": ShowSubmitted is False only when the
                ' page was opened from Expense Log.
                If Not Session("Find_requestedBy") Is Nothing Then
                    If Session("Find_requestedBy") = "EL" Then
                        Session("ShowSubmitted") = False
                    Else
                        Session("ShowSubmitted") = True
                    End If
                Else
                    Session("ShowSubmitted") = True
                End If

                Session("SelectSubmittedFilter") = "All"
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('TimeExpense/EL1.aspx?ShowSubmittedEmpID="
                Session("FindURLPart2") = "','ts_time', '" & Session("ELCustomLabel") & "', 'tab_expenselog');"

            Case "Budget"
                fs_Table = "Budget"
                Dim lArray() As String = {"BudgetID", "BudgetGroupDesc", "FSID", _
                    "BudgetMiscAmt", "EmployeeID", "FSExpID"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Budget/Budget.aspx?NewBudgetIDCreatedFromEstimate="
                Session("FindURLPart2") = "','ts_management', '" & Session("Budget_CustomLabel") & "', 'tab_budget');"

            Case "Estimate"
                ' Estimates share the Budget table with budgets. fp_FindValues tells them apart by
                ' IsEstimate being zero or non-zero.
                fs_Table = "Budget"
                Dim lArray() As String = {"BudgetID", "BudgetGroupDesc", "FSID", _
                        "BudgetMiscAmt", "EmployeeID", "FSExpID"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Estimate/Estimate.aspx?NewlyCreatdBudgetIDFrmEstimate="
                Session("FindURLPart2") = "','ts_management', '" & Session("Estimate_CustomLabel") & "', 'tab_estimate');"

            Case "Client Contact"
                fs_Table = "ClientContact"
                Dim lArray() As String = {"CliConID", "ClientID", "CliConFName", _
                        "CliConLName", "CliConMI", "CliConWPhone", "CliConExt", _
                        "CliConWFax", "CliConEmail", "CliConPager", "CliConMobile", _
                        "CliConHFax", "CliConHPhone", "CliConTitle", _
                        "CliConDept", "CliConDept", "CliConCompany", "CliConStreet", _
                        "CliConCity", "CliConZip", "CliConState", "CliConCountry", _
                        "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                ' Unlike the other tables, part one is a plain marker string rather than the start
                ' of a javascript call. Part two keeps the same closing shape as elsewhere.
                Session("FindURLPart1") = "ClientContactFromFind"
                Session("FindURLPart2") = "','ts_list', '" & Session("ClientCon_CustomLabel") & "', 'tab_clientcontact');"
            Case "Employee"
                fs_Table = "Employee"

                Dim lArray() As String = {"EmployeeID", "EmpFName", "EmpLName", "EmpTitle", "EmpMI", "EmpSSN", "EmpStreet", _
                            "EmpCity", "EmpState", "EmpZip", "EmpContact", "EmpContactRelation", _
                        "EmpDepartment", "EmpContactPhone", "EmpOther1", "EmpOther2", "EmpOther3", "EmpOther4", "EmpOther5"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Employee/EmployeeView.aspx?EmployeeID="
                Session("FindURLPart2") = "','ts_list', '" & Session("gs_Employee_CusLabels_0") & "', 'tab_employee');"

            Case "Vendor"
                ' Vendors are stored in the Employee table, so the field list uses Emp column
                ' names. fp_FindValues separates vendors from employees with IsSub.
                fs_Table = "Employee"
                Dim lArray() As String = {"EmployeeID", "EmpLName", "EmpMI", "EmpFName", "EmpSSN", "EmpTitle", "EmpStreet", _
                           "EmpCity", "EmpState", "EmpZip", "EmpContact", "EmpContactRelation", _
                       "EmpDepartment", "EmpOther1", "EmpOther2", "EmpOther3", "EmpOther4", "EmpOther5"}

                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Vendor/VendorEdit.aspx?EmployeeID="
                Session("FindURLPart2") = "','ts_list', '" & Session("VNDRCustonLabel") & "', 'tab_vendor');"

            Case "Fee Schedule"
                fs_Table = "FeeScheduleDetail"

                Dim lArray() As String = {"FSID", "ActivityID", "EmployeeID", "EGID", "AGID", "FSBillRate"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('FeeSchedule/ServiceFeeSchedule.aspx?FSID="
                Session("FindURLPart2") = "','ts_management', 'Fee Schedule', 'tab_sfs');"



            Case "Payment"
                fs_Table = "Payment"
                Dim lArray() As String = {"PayDate", "PayAmt", "PayMemo", "ClientID", "PayMethod", "PayRef", _
                      "PayRetainer", "PayEnteredBy", "PayModifiedBy"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Payments/Payment.aspx?pViewPaymentFrmRetHistory=true&pClientID="
                Session("FindURLPart2") = "','ts_billing', 'Payment', 'tab_payment');"

            Case "Transaction"
                fs_Table = "Transaction"
                Dim lArray() As String = {"TransactionID", "PayID", "ProjectID", "ClientID", "CliConID", "EmployeeID", "TransactionDate", "InvoiceDate", _
                "TransactionInvBillAmt", "TransactionInvNum", "TransactionManInv", "TransactionPayAmtApplied", _
                "ServiceAmt", "ExpAmt", "ServiceTaxAmt", "ExpTaxAmt"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                ' Transaction results open in invoice review with submitted invoices shown and the
                ' draft-only filter off.
                Session("ShowSubmitted") = True
                Session("ShowDraftOnly") = False
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('Billing/InvReview.aspx?ShowSubmittedInvNum="
                Session("FindURLPart2") = "','ts_billing', 'Invoice Review', 'tab_invoicereview');"

            Case "Purchase Order"
                fs_Table = "PurchaseOrder"
                Dim lArray() As String = {"PONumber", "VendorID", "ClientID", "ProjectID", _
                      "CliConID", "ApprovedBy", "ShipToAddress", "PODate"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('PurchaseOrder/PurchaseOrder.aspx?PONumberFrmVendorHistory="
                Session("FindURLPart2") = "','ts_accounting', '" & Session("PurchaseOrder_CustomLabel") & "', 'tab_purchaseorder');"

            Case "Vendor Bill"
                fs_Table = "VendorBill"
                Dim lArray() As String = {"BillNumber", "VendorID", "BillMemo", "BillDate", "BillDueDate", _
                          "BillRef"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen="
                Session("FindURLPart2") = "','ts_accounting', '" & Session("VNDRCustonLabel") & " Bills', 'tab_vendorbill');"
            Case "Chart of Accounts"
                fs_Table = "AccountList"
                Dim lArray() As String = {"AccountID", "AccountName", "AccountDesc", "ParentAccountID", "OpenBalance"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('ChartofAccounts/ChartofAccounts.aspx?AccountID="
                Session("FindURLPart2") = "','ts_accounting', 'Chart of Accounts', 'tab_chartofaccount');"
            Case "Personal Time Off"
                fs_Table = "PTORequests"
                Dim lArray() As String = {"DateRequested", "EmployeeID", "StartDate", "EndDate", "TotalHours", _
                           "ApprovedBy"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('PTO/PTOReview.aspx?PTOID="
                Session("FindURLPart2") = "','ts_time', 'PTO Review', 'tab_ptoreview');"

            Case "Expense Fee Schedule"
                fs_Table = "FeeScheduleDetailExp"

                Dim lArray() As String = {"FSExpID", "ExpID", "EmployeeID", "EGID", "XGID", "Amount"}
                ddl_values.DataSource = lArray
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoadfromTabs('FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID="
                Session("FindURLPart2") = "','ts_management', 'Expense Fee Schedule', 'tab_efs');"
        End Select
    End Sub


#End Region

#Region "Find Values"

    ''' <summary>
    ''' Builds the search and hands it to the results page. A per-table Select Case sets sSQL to the
    ''' SELECT ... FROM part, and may also set wherestringtype (extra AND restrictions) and
    ''' wherestring (ORDER BY). Each of up to five checked keyword rows then adds one parenthesized
    ''' condition to f_criteria, joined by AND or OR. The finished SELECT and WHERE strings go into
    ''' session, and the browser is redirected to Wbfrm_result.aspx.
    ''' </summary>
    Private Sub fp_FindValues()
        Dim match As Boolean = True
        Dim sSQL As String = String.Empty
        Dim ls_criteria As String = String.Empty
        Dim wherestringtype As String = String.Empty

        Dim wherestring As String = String.Empty


        ' Square brackets are removed from every keyword before use, so a keyword cannot open a
        ' bracketed character range inside the LIKE patterns built below.
        txt_keyword1.Text = txt_keyword1.Text.Replace("[", "")
        txt_keyword2.Text = txt_keyword2.Text.Replace("[", "")
        txt_keyword3.Text = txt_keyword3.Text.Replace("[", "")
        txt_keyword4.Text = txt_keyword4.Text.Replace("[", "")
        txt_keyword5.Text = txt_keyword5.Text.Replace("[", "")

        ' getTable does not survive between requests, so the selected table key is read back from
        ' TextBox1, which Page_Load keeps in step with the list.
        getTable = TextBox1.Text
        fs_Table = getTable

        'Show only those fields which have been changed to make the code more realistable
        Select Case getTable
            Case "Activity"
                fs_Table = "Activity"
                sSQL = "SELECT ActivityID as ID, ActivityDescription as Description"
                'Magic# 8538 Hide field 02/26/2014
                If Not ((Session("gs_UserID").ToUpper <> "SUPERVISOR") And (Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(SecurityModuleID.Activity, Activity_Permissions.ModifyRates)) Then
                    ' The rate columns are left out only when all three conditions hold: the user
                    ' is not SUPERVISOR, security is on, and the ModifyRates permission is not
                    ' granted. Supervisors, users without security, and users with that permission
                    ' all see them.
                    sSQL = sSQL & ", AC_CostRate as CR, AC_BillRate as BR"
                End If
                sSQL = sSQL & ", Other1 AS Custom1, Other2 AS Custom2, Other3 AS Custom3 "
                sSQL = sSQL & " FROM Activity"
                ' The ORDER BY is kept apart from sSQL and appended after the user criteria, so it
                ' always ends the WHERE string built at the end of this method.
                wherestring = " ORDER BY ActivityID"

            Case "Expense"
                fs_Table = "Expense"
                sSQL = "SELECT ExpID as ID, ExpDescription as Description"
                'Magic# 8538 Hide field 02/26/2014
                If Not ((Session("gs_UserID").ToUpper <> "SUPERVISOR") And (Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(SecurityModuleID.Expense, Expense_Permissions.ModifyRates)) Then
                    ' Same rule as the Activity rates, using the Expense ModifyRates permission
                    ' for the cost and markup columns.
                    sSQL = sSQL & ", ExpCost as Cost, ExpMarkup as Markup"
                End If
                sSQL = sSQL & ", Other1 AS Custom1,  Other2 AS Custom2, Other3 AS Custom3 "
                sSQL = sSQL & " FROM Expense"
                wherestring = " ORDER BY ExpID"

            Case "Client"
                fs_Table = "Client"
                sSQL = "SELECT ClientID as ID, ClientCompany as Company, ClientFName as First_Name, ClientLName as Last_Name, "
                sSQL = sSQL & "ClientMainPhone as Phone, ClientMainFax as Fax, ClientEmail as Email, "
                sSQL = sSQL & "ClientStreet as Street,ClientCity as City,ClientZip as Zip, ClientOther1 AS Custom1,"
                sSQL = sSQL & " ClientOther2 AS Custom2, ClientOther3 AS Custom3, ClientOther4 AS Custom4, ClientOther5 AS Custom5 FROM Client"
                wherestring = " ORDER BY ClientID"

            Case "Project"
                fs_Table = "Project"
                sSQL = "SELECT ProjectID as ID, ProjectName as Name, ProjectStreet as Street, ProjectCity as City, "
                sSQL = sSQL & "ProjectState as State, ProjectZip as Zip, ClientID, EmployeeID, "
                sSQL = sSQL & "FSID, "
                sSQL = sSQL & "ProjectOther1 AS Custom1, ProjectOther2 AS Custom2 "
                sSQL = sSQL & "FROM Project "
                wherestring = " ORDER BY ProjectID"

            Case "Time Entry"
                fs_Table = "TimeEntry"
                'help mag 8414
                sSQL = "SELECT EmployeeID, ProjectID,"
                sSQL = sSQL & "ActivityID, TEDate, TEHours as BHrs,aHours as AHrs, "
                ' The bill rate column is added only when gi_TEShowBill_CostRates is True. Either
                ' way, Description and ProjectName follow, so the column list stays well formed.
                If Session("gi_TEShowBill_CostRates") = False Then
                    sSQL = sSQL & "TEDescription as Description, ProjectName,  "
                Else
                    sSQL = sSQL & "TEBillRate as Bill_Rate,TEDescription as Description, ProjectName, "
                End If
                sSQL = sSQL & "Other1 AS Custom1, Other2 AS Custom2, Other3 AS Custom3 FROM TimeEntry"
                wherestring = " ORDER BY TEDate"
                ' For users restricted by security whose giTERUDNUrTEs flag is False, results are
                ' limited to their own rows. The restriction is ANDed after the grouped user
                ' criteria, for example " AND (EmployeeID = 'USER1') ".
                If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    If Session("giTERUDNUrTEs") = False Then
                        'changed for issue mag 11118 on 11/06/2012 
                        'CONCATENATE Space with single quote to avoid any issue with existing paramters(in select criteria)
                        wherestringtype = " AND (EmployeeID = '" & Session("gs_UserID") & "') "
                    End If
                End If

            Case "Expense Log"
                fs_Table = "ExpenseLog"

                sSQL = "SELECT EmployeeID, ProjectID, ExpID AS [ExpenseID], ELDate,  ELUnits "
                ' Restricted users see the charge column only with ViewCharge and the cost column
                ' only with ViewCost, each checked on its own. Supervisors and users without
                ' security always get both.
                If Session("gs_UserID").toupper <> "SUPERVISOR" And Session("gb_SecurityOn") = True Then
                    If gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, ExpenseLog_Permissions.ViewCharge) = True Then
                        sSQL = sSQL & ", ELChgAmt as Charge_Amount"
                    End If
                    If gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, ExpenseLog_Permissions.ViewCost) = True Then
                        sSQL = sSQL & ", ELCost as Cost"
                    End If
                Else
                    sSQL = sSQL & ", ELChgAmt as Charge_Amount"
                    sSQL = sSQL & ", ELCost as Cost"
                End If

                'help mag 8414
                sSQL = sSQL & ",ELDescription as Description, "
                sSQL = sSQL & "Other1 AS Custom1, Other2 AS Custom2, Other3 AS Custom3 FROM ExpenseLog"

                wherestring = " ORDER BY ELDate"
                ' Same own-rows limit as Time Entry, controlled here by giELReadAllEmpData.
                If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    If Session("giELReadAllEmpData") = False Then
                        wherestringtype = " AND (EmployeeID = '" & Session("gs_UserID") & "') "
                    End If
                End If


            Case "Budget"
                sSQL = "SELECT BudgetID, BudgetGroupDesc as Description, FSID as [Fee Schedule], BudgetMiscAmt as [Misc Amount], "
                sSQL = sSQL & "EmployeeID, Status, "
                sSQL = sSQL & "FSExpID as [Expense Fee Schedule] "
                sSQL = sSQL & "FROM Budget"

                ' Budget and Estimate have no ORDER BY. The IsEstimate restriction is their only
                ' extra clause: zero for budgets, non-zero for estimates.
                wherestringtype = " AND IsEstimate = 0"

            Case "Estimate"
                sSQL = "SELECT BudgetID as EstimateID , BudgetGroupDesc as Description, FSID as [Fee Schedule], BudgetMiscAmt as [Misc Amount], "
                sSQL = sSQL & "EmployeeID, Status, "
                sSQL = sSQL & "FSExpID as [Expense Fee Schedule] "
                sSQL = sSQL & "FROM Budget"

                wherestringtype = " AND IsEstimate <> 0"

            Case "Client Contact"
                sSQL = "SELECT CliConID as ContactID, ClientContact.ClientID, CliConFName as [First Name], "
                sSQL = sSQL & "CliConLName as [Last Name], CliConMI as MI, CliConWPhone as [Work Phone], "
                sSQL = sSQL & "CliConExt as Extension, CliConWFax as [Work Fax], CliConEmail as Email, "
                sSQL = sSQL & "CliConPager as Pager, CliConMobile as Mobile, CliConHFax as [Home Fax], "
                sSQL = sSQL & "CliConDept as Department, "
                sSQL = sSQL & "CliConHPhone as [Home Phone], CliConTitle as Title,  "
                sSQL = sSQL & "CliConCompany as Company, CliConStreet as Street, "
                sSQL = sSQL & "CliConCity as City, CliConState as State, CliConZip as Zip, "
                sSQL = sSQL & "CliConCountry as Country, "
                sSQL = sSQL & "Other1 as Custom1, Other2 as Custom2, Other3 as Custom3 "
                sSQL = sSQL & "FROM ClientContact "
                'changes for Issue# 6406
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' For restricted users who are not exempt from employee control, the inner
                    ' join keeps only contacts whose client owns at least one project listed for
                    ' this user in EmployeeControl with ControlType 1. DISTINCT stops a client
                    ' with several such projects from duplicating its contacts.
                    sSQL = sSQL & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    sSQL = sSQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    sSQL = sSQL + "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                    sSQL = sSQL & "ON Project.ProjectID = EC2.ControlID) EC "
                    sSQL = sSQL & "ON ClientContact.ClientID = EC.ClientID "

                End If

                'End of changes ,issue# 6406

            Case "Employee"
                ' Employee and Vendor read the same Employee table. IsSub = 0 keeps employees
                ' here, and IsSub <> 0 keeps vendors in the next case.
                sSQL = "SELECT EmployeeID, EmpFName as [First Name], EmpLName as [Last Name], EmpTitle as Title, EmpStreet as Street, "
                sSQL = sSQL & " EmpCity as City, EmpState as State, EmpZip as Zip, EmpContact as Contact, EmpDepartment as Department, "
                sSQL = sSQL & "EmpContactPhone as [Contact Phone], EmpHPhone as [Home Phone], EmpHFax as [Home Fax], "
                sSQL = sSQL & "EmpOther1 as Custom1, EmpOther2 as Custom2, EmpOther3 as Custom3, EmpOther4 as Custom4, EmpOther5 as Custom5 FROM Employee "
                wherestringtype = " AND IsSub = 0"

            Case "Vendor"
                sSQL = "SELECT EmployeeID as VendorID, EmpFName as [First Name], EmpLName as [Last Name], EmpTitle as Title, EmpStreet as Street, "
                sSQL = sSQL & " EmpCity as City, EmpState as State, EmpZip as Zip, EmpContact as Contact, EmpDepartment as Department, "
                sSQL = sSQL & "EmpContactPhone as [Contact Phone], EmpHPhone as [Home Phone], EmpHFax as [Home Fax], "
                sSQL = sSQL & "EmpOther1 as Custom1, EmpOther2 as Custom2, EmpOther3 as Custom3, EmpOther4 as Custom4, EmpOther5 as Custom5 FROM Employee "
                wherestringtype = " AND IsSub <> 0"

            ' The remaining tables add no restriction and no ORDER BY, so their WHERE string is
            ' the user criteria alone.
            Case "Fee Schedule"
                sSQL = "SELECT FSID as ID, ActivityID, "
                sSQL = sSQL & "FSBillRate as [Bill Rate], FSOTMulti as [OT Multiplier], EmployeeID, "
                sSQL = sSQL & "FSDirectMulti as [Direct Multiplier], EGID as [Expense GroupID], AGID as [Activity GroupID], "
                sSQL = sSQL & "FSBRMarkup as Markup, FSCostRate as [Cost Rate], FSMinHours as [Minimum Hours] "
                sSQL = sSQL & "FROM FeeScheduleDetail"

            Case "Payment"
                sSQL = "SELECT Payment.ClientID, PayAmt as [Payment Amount], PayDate as [Payment Date], PayMethod as [Payment Method], "
                sSQL = sSQL & "PayRef as Reference, PayRetainer as Retainer FROM Payment "

            Case "Transaction"
                sSQL = "SELECT TransactionInvNum as [Invoice Number], ProjectID, ClientID, CliConID as [Client ContactID], TransactionDate as [Transaction Date], "
                sSQL = sSQL & "InvoiceDate as [Invoice Date], TransactionInvBillAmt as [Bill Amount], "
                sSQL = sSQL & "InvRetainerAmtApplied as [Retainer Amount Applied], TransactionInvStatus as [Invoice Status], TransactionJointInv as [Is Joint Invoice], "
                sSQL = sSQL & "TransactionManInv as [Is ManualInvoice], TransactionPayAmtApplied as [Pay Amount Applied], ServiceAmt as [Service Amount], ExpAmt as [Expense Amount], "
                sSQL = sSQL & "ServiceTaxAmt as [Service Tax Amount], ExpTaxAmt as [Expense Tax Amount] FROM TransactionTable "

            Case "Purchase Order"
                sSQL = "SELECT PONumber as [PurchaseOrder Number], PODate as [PurchaseOrder Date], VendorID, ClientID, ProjectID, "
                sSQL = sSQL & "CliConID as [Client ContactID], ShipToAddress, ApprovedBy "
                sSQL = sSQL & " FROM PurchaseOrder "

            Case "Vendor Bill"

                sSQL = "SELECT VendorBillID, BillNumber as [VendorBill Number], BillDate as [VendorBill Date], VendorID, BillDueDate, BillRef "
                sSQL = sSQL & " FROM VendorBill "
            Case "Chart of Accounts"
                sSQL = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                sSQL = sSQL & " FROM AccountList "
            Case "Personal Time Off"
                sSQL = "SELECT PTOID, DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                sSQL = sSQL & " FROM PTORequests "

            Case "Expense Fee Schedule"
                sSQL = "SELECT FSExpID as ID, ExpID as ExpenseID, "
                sSQL = sSQL & "Amount, EmployeeID, "
                sSQL = sSQL & "EGID as [Employee GroupID], XGID as [Expense GroupID], "
                sSQL = sSQL & "FSExpMarkup as Markup, ExpCost as [Expense Cost] "
                sSQL = sSQL & "FROM FeeScheduleDetailExp "

        End Select

        ' This is the table label passed to ff_FilterAll and ff_MakeSQLCompatible, whose Select
        ' Case lists use the same labels. Only some cases above overwrite fs_Table. For the rest
        ' (Budget, Estimate, Client Contact, Employee, Vendor, Fee Schedule and those after it) it
        ' stays equal to the list key, so the helpers see "TimeEntry" but "Client Contact".
        ls_criteria = fs_Table
        'Start building the criteria to search with
        Dim f_criteria As String = ""
        ' f_criteria stays empty until the first checked row writes the " WHERE " prefix. Every
        ' later checked row first adds " AND " or " OR ", then its own parenthesized condition.
        Dim sSQL1 As String = ""
        If ckb_1.Checked = True Then
            If f_criteria = "" Then
                f_criteria = " WHERE "
            End If
            ' This value is overwritten in both branches below, so the keyword reaches the
            ' criteria only through them.
            sSQL1 = Trim(txt_keyword1.Text) & ""

            ' When the first option of chk_optall is selected, ff_FilterAll matches the keyword
            ' against many columns at once as an OR chain. Otherwise only the column chosen in
            ' ddl_values is searched.
            If chk_optall.Items(0).Selected = True Then
                sSQL1 = ff_FilterAll(ls_criteria, Trim(txt_keyword1.Text), Trim(cmbMatch1.SelectedItem.Text))
            Else
                sSQL1 = Trim(ddl_values.SelectedItem.Text) & " "
                ' With the "SQL" provider, all three match types go through ff_MakeSQLCompatible,
                ' which also handles numeric columns. Other providers get a direct text condition
                ' with single quotes doubled. For example, field ClientLName, keyword O'Neil and
                ' "Start of Field" give "ClientLName  LIKE 'O''Neil%'", with two spaces because
                ' sSQL1 already ends in one.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch1.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                            Case "Whole Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                            Case "Start of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch1.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = sSQL1 & " LIKE '%" & txt_keyword1.Text.Replace("'", "''") & "%'"
                            Case "Whole Field"
                                sSQL1 = sSQL1 & " = '" & txt_keyword1.Text.Replace("'", "''") & "'"
                            Case "Start of Field"
                                sSQL1 = sSQL1 & " LIKE '" & txt_keyword1.Text.Replace("'", "''") & "%'"
                        End Select
                End Select
            End If
            ' The parentheses keep an OR chain returned by a helper together when it is joined to
            ' other rows with AND.
            f_criteria = f_criteria & "(" & sSQL1 & ")"
        End If
        If ckb_2.Checked = True Then
            If f_criteria = "" Then
                f_criteria = " WHERE "
            Else
                ' chk1 decides how row two joins what precedes it: its first item selected means
                ' AND, otherwise OR. If row one is unchecked, row two opens the WHERE and chk1 is
                ' not consulted. Mixed joins follow SQL precedence, so "(A) OR (B) AND (C)"
                ' evaluates the AND first.
                Select Case chk1.Items(0).Selected
                    Case True
                        f_criteria = f_criteria & " AND "
                    Case False
                        f_criteria = f_criteria & " OR "
                End Select
            End If
            ' Each row after the first repeats the same build with its own keyword and match list;
            ' only the joining check box differs.
            If chk_optall.Items(0).Selected = True Then
                sSQL1 = ff_FilterAll(ls_criteria, Trim(txt_keyword2.Text), Trim(cmbMatch2.SelectedItem.Text))
            Else
                sSQL1 = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch2.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                            Case "Whole Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                            Case "Start of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch2.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = sSQL1 & " LIKE '%" & txt_keyword2.Text.Replace("'", "''") & "%'"
                            Case "Whole Field"
                                sSQL1 = sSQL1 & " = '" & txt_keyword2.Text.Replace("'", "''") & "'"
                            Case "Start of Field"
                                sSQL1 = sSQL1 & " LIKE '" & txt_keyword2.Text.Replace("'", "''") & "%'"
                        End Select
                End Select
            End If
            f_criteria = f_criteria & "(" & sSQL1 & ")"
        End If
        If ckb_3.Checked = True Then
            If f_criteria = "" Then
                f_criteria = " WHERE "
            Else
                ' chk2 joins row three to the rows before it, with the same AND/OR rule as chk1.
                Select Case chk2.Items(0).Selected
                    Case True
                        f_criteria = f_criteria & " AND "
                    Case False
                        f_criteria = f_criteria & " OR "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                sSQL1 = ff_FilterAll(ls_criteria, Trim(txt_keyword3.Text), Trim(cmbMatch3.SelectedItem.Text))
            Else
                sSQL1 = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch3.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                            Case "Whole Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                            Case "Start of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch3.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = sSQL1 & " LIKE '%" & txt_keyword3.Text.Replace("'", "''") & "%'"
                            Case "Whole Field"
                                sSQL1 = sSQL1 & " = '" & txt_keyword3.Text.Replace("'", "''") & "'"
                            Case "Start of Field"
                                sSQL1 = sSQL1 & " LIKE '" & txt_keyword3.Text.Replace("'", "''") & "%'"
                        End Select
                End Select
            End If
            f_criteria = f_criteria & "(" & sSQL1 & ")"
        End If
        If ckb_4.Checked = True Then
            If f_criteria = "" Then
                f_criteria = " WHERE "
            Else
                ' chk3 joins row four, with the same rule.
                Select Case chk3.Items(0).Selected
                    Case True
                        f_criteria = f_criteria & " AND "
                    Case False
                        f_criteria = f_criteria & " OR "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                sSQL1 = ff_FilterAll(ls_criteria, Trim(txt_keyword4.Text), Trim(cmbMatch4.SelectedItem.Text))
            Else
                sSQL1 = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch4.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                            Case "Whole Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                            Case "Start of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch4.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = sSQL1 & " LIKE '%" & txt_keyword4.Text.Replace("'", "''") & "%'"
                            Case "Whole Field"
                                sSQL1 = sSQL1 & " = '" & txt_keyword4.Text.Replace("'", "''") & "'"
                            Case "Start of Field"
                                sSQL1 = sSQL1 & " LIKE '" & txt_keyword4.Text.Replace("'", "''") & "%'"
                        End Select
                End Select
            End If
            f_criteria = f_criteria & "(" & sSQL1 & ")"
        End If
        If ckb_5.Checked = True Then
            If f_criteria = "" Then
                f_criteria = " WHERE "
            Else
                ' chk4 joins row five, with the same rule.
                Select Case chk4.Items(0).Selected
                    Case True
                        f_criteria = f_criteria & " AND "
                    Case False
                        f_criteria = f_criteria & " OR "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                sSQL1 = ff_FilterAll(ls_criteria, Trim(txt_keyword5.Text), Trim(cmbMatch5.SelectedItem.Text))
            Else
                sSQL1 = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch5.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                            Case "Whole Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                            Case "Start of Field"
                                sSQL1 = ff_MakeSQLCompatible(ls_criteria, sSQL1, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch5.SelectedItem.Text
                            Case "Any Part of Field"
                                sSQL1 = sSQL1 & " LIKE '%" & txt_keyword5.Text.Replace("'", "''") & "%'"
                            Case "Whole Field"
                                sSQL1 = sSQL1 & " = '" & txt_keyword5.Text.Replace("'", "''") & "'"
                            Case "Start of Field"
                                sSQL1 = sSQL1 & " LIKE '" & txt_keyword5.Text.Replace("'", "''") & "%'"
                        End Select
                End Select
            End If
            f_criteria = f_criteria & "(" & sSQL1 & ")"
        End If



        ' The status message is hidden before deciding; only the empty-criteria path below shows
        ' it again.
        lblStatus.Attributes.Add("display", "none")
        lblStatus.Visible = False
        'if the user enters a *
        'change the * to % and ? to _ for search through SQL
        If f_criteria = "" And chk_optall.Items(1).Selected = True Then
            ' List-all mode applies only when no keyword row is checked. It matches every row
            ' whose chosen field is not NULL via LIKE '%', keeping the table restriction and
            ' ordering. For Budget with field BudgetID this gives " WHERE BudgetID LIKE '%' AND
            ' IsEstimate = 0".
            f_criteria = " WHERE " & Trim(ddl_values.SelectedItem.Text) & " LIKE '%'" & wherestringtype & wherestring
            ' The wildcard translation further down is not applied on this path.
            Session("sSQl") = sSQL
            Session("ls_criteria") = f_criteria
            Response.Redirect("Wbfrm_result.aspx")
        Else

            ' No row is checked and list-all is not selected, so the prompt is shown and the
            ' method stops without redirecting.
            If f_criteria = "" Then
                lblStatus.Attributes.Add("display", "block")
                lblStatus.Visible = True
                lblStatus.InnerText = "Please make sure you have entered the keyword to search for in the above search criteria panel."
                Exit Sub
            End If
            ' The leading " WHERE " (seven characters) is cut off so all row conditions can be
            ' grouped in one pair of parentheses before the restrictions are added. For example, "
            ' WHERE (A) OR (B)" with an own-rows limit becomes " WHERE ((A) OR (B)) AND
            ' (EmployeeID = 'USER1')  ORDER BY TEDate", so the limit applies to every row
            ' condition.
            f_criteria = " WHERE (" & f_criteria.Substring(" WHERE ".Length) & ")" & wherestringtype & wherestring
            ' If * or ? appears anywhere in the finished string, every % is removed first,
            ' including those added for "Any Part of Field" and "Start of Field". Then * becomes %
            ' and ? becomes _. So keyword ab* with "Any Part of Field" turns "LIKE '%ab*%'" into
            ' "LIKE 'ab%'": the user's pattern replaces the automatic one.
            If f_criteria.Contains("*") Or f_criteria.Contains("?") Then
                f_criteria = f_criteria.Replace("%", "")
                f_criteria = f_criteria.Replace("*", "%")
                f_criteria = f_criteria.Replace("?", "_")
            End If

            ' The results page is given the two halves separately: the SELECT ... FROM text and
            ' the WHERE/ORDER BY text built here.
            Session("sSQl") = sSQL
            Session("ls_criteria") = f_criteria
            ' Response.Redirect ends the current response, so nothing after this call runs in this
            ' request.
            Response.Redirect("Wbfrm_result.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Builds one OR chain that tests the keyword against many columns of a table. A "WHERE 1=2"
    ''' query returns no rows but still gives each column's name and type. The loop then adds a
    ''' clause per column until the chain passes the length limit. tablewanted must be one of the
    ''' labels below, which match the values fp_FindValues passes in.
    ''' </summary>
    Private Function ff_FilterAll(ByVal tablewanted As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim DA As OleDbDataAdapter
        Dim i As Integer
        Dim n_criteria As String
        Dim x As Integer
        Dim sCriteria As String
        Dim lType As Type

        Dim rFields As String = String.Empty

        Dim n_criteria2 As String = String.Empty

        ' Quotes are doubled once here, so the caller passes the raw keyword; O'Neil is embedded
        ' as 'O''Neil'.
        If ValToFind IsNot Nothing Then ValToFind = ValToFind.Replace("'", "''")

        n_criteria = ""
        Select Case tablewanted
            Case "Activity"
                n_criteria2 = "SELECT ActivityID, ActivityDescription, Other1, Other2, Other3, "
                n_criteria2 = n_criteria2 & "AC_BillRate FROM Activity WHERE 1=2;"

            Case "Expense"
                n_criteria2 = "SELECT ExpID, ExpDescription, Other1,  Other2, Other3, "
                n_criteria2 = n_criteria2 & "ExpMarkup FROM Expense WHERE 1=2;"

            Case "Client"
                n_criteria2 = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, ClientOther1, "
                n_criteria2 = n_criteria2 & "ClientOther2, ClientOther3, ClientOther4, ClientOther5, "
                n_criteria2 = n_criteria2 & "ClientMainPhone, ClientMainFax, ClientEmail, "
                n_criteria2 = n_criteria2 & "ClientStreet,ClientCity,"
                n_criteria2 = n_criteria2 & "ClientZip FROM Client WHERE 1=2;"

            Case "ExpenseLog"
                n_criteria2 = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                n_criteria2 = n_criteria2 & "Other1, Other2, Other3, "
                n_criteria2 = n_criteria2 & "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"

            Case "Project"
                n_criteria2 = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                n_criteria2 = n_criteria2 & "Project.ProjectOther1, Project.ProjectOther2, "
                n_criteria2 = n_criteria2 & "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                n_criteria2 = n_criteria2 & "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"

            Case "TimeEntry"
                'help mag 8414
                n_criteria2 = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                n_criteria2 = n_criteria2 & "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName, "
                n_criteria2 = n_criteria2 & "TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3 "
                n_criteria2 = n_criteria2 & "FROM TimeEntry WHERE 1=2; "

            Case "Budget"
                n_criteria2 = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                n_criteria2 = n_criteria2 & "EmployeeID, Status, "
                n_criteria2 = n_criteria2 & "FSExpID "
                n_criteria2 = n_criteria2 & "FROM Budget WHERE 1=2"

            Case "Estimate"
                n_criteria2 = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                n_criteria2 = n_criteria2 & "EmployeeID, Status, "
                n_criteria2 = n_criteria2 & "FSExpID "
                n_criteria2 = n_criteria2 & "FROM Budget WHERE 1=2"

            Case "Client Contact"
                n_criteria2 = "SELECT CliConID, ClientContact.ClientID, CliConFName, "
                n_criteria2 = n_criteria2 & "CliConLName, CliConMI, CliConWPhone, "
                n_criteria2 = n_criteria2 & "CliConExt, CliConWFax, CliConEmail, "
                n_criteria2 = n_criteria2 & "CliConPager, CliConMobile, CliConHFax, "
                n_criteria2 = n_criteria2 & "CliConDept, CliConHPhone, CliConTitle,  "
                n_criteria2 = n_criteria2 & "CliConCompany, CliConStreet, CliConStreet2, "
                n_criteria2 = n_criteria2 & "CliConCity, CliConState, CliConZip, CliConCountry, "
                n_criteria2 = n_criteria2 & "Other1, Other2, Other3 "
                n_criteria2 = n_criteria2 & "FROM ClientContact WHERE 1=2"

            Case "Employee"
                n_criteria2 = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                n_criteria2 = n_criteria2 & "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                n_criteria2 = n_criteria2 & "EmpContactPhone, EmpHPhone, EmpHFax, "
                n_criteria2 = n_criteria2 & "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                n_criteria2 = n_criteria2 & "FROM Employee WHERE 1=2"

            Case "Vendor"
                n_criteria2 = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                n_criteria2 = n_criteria2 & "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                n_criteria2 = n_criteria2 & "EmpContactPhone, EmpHPhone, EmpHFax, "
                n_criteria2 = n_criteria2 & "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                n_criteria2 = n_criteria2 & "FROM Employee WHERE 1=2"

            Case "Fee Schedule"

                n_criteria2 = "SELECT FSID, ActivityID, "
                n_criteria2 = n_criteria2 & "FSBillRate, FSOTMulti, EmployeeID, "
                n_criteria2 = n_criteria2 & "FSDirectMulti, EGID, AGID, "
                n_criteria2 = n_criteria2 & "FSBRMarkup, FSCostRate, FSMinHours "
                n_criteria2 = n_criteria2 & "FROM FeeScheduleDetail WHERE 1=2"

            Case "Payment"
                n_criteria2 = "SELECT PayID, Payment.ClientID, PayAmt, PayDate, PayMethod, "
                n_criteria2 = n_criteria2 & "PayRef, PayRetainer FROM Payment WHERE 1=2"

            Case "Transaction"
                n_criteria2 = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID, TransactionDate, "
                n_criteria2 = n_criteria2 & "InvoiceDate, TransactionInvBillAmt, TransactionInvNum, "
                n_criteria2 = n_criteria2 & "InvRetainerAmtApplied, TransactionInvStatus, TransactionJointInv, "
                n_criteria2 = n_criteria2 & "TransactionManInv, TransactionPayAmtApplied, ServiceAmt, ExpAmt, "
                n_criteria2 = n_criteria2 & "ServiceTaxAmt, ExpTaxAmt FROM TransactionTable WHERE 1=2"

            Case "Purchase Order"
                n_criteria2 = "SELECT PONumber, PODate, VendorID, ClientID, ProjectID, "
                n_criteria2 = n_criteria2 & "CliConID, ShipToAddress, ApprovedBy "
                n_criteria2 = n_criteria2 & " FROM PurchaseOrder WHERE 1=2"

            Case "Vendor Bill"
                n_criteria2 = "SELECT BillNumber, BillDate, VendorID, BillDueDate, BillRef "
                n_criteria2 = n_criteria2 & " FROM VendorBill WHERE 1=2"
            Case "Chart of Accounts"
                n_criteria2 = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                n_criteria2 = n_criteria2 & " FROM AccountList WHERE 1=2"
            Case "Personal Time Off"
                n_criteria2 = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                n_criteria2 = n_criteria2 & " FROM PTORequests WHERE 1=2"

            Case "Expense Fee Schedule"
                n_criteria2 = "SELECT FSExpID, ExpID, "
                n_criteria2 = n_criteria2 & "Amount, EmployeeID, "
                n_criteria2 = n_criteria2 & "EGID, XGID, "
                n_criteria2 = n_criteria2 & "FSExpMarkup, ExpCost "
                n_criteria2 = n_criteria2 & "FROM FeeScheduleDetailExp WHERE 1=2"

        End Select


        ' The shared connection comes from Session("cnGlobal"). Fill opens it for the query if it
        ' is closed and returns it to that state afterwards.
        DA = New OleDbDataAdapter(n_criteria2, DirectCast(Session("cnGlobal"), OleDbConnection))
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")
        DA.Fill(dtCmbFields)

        'loop through to see if field is numeric
        x = dtCmbFields.Columns.Count
        rFields = ""
        ' One pass per column, in the order of the schema query. When the length limit cuts the
        ' loop short, the later columns are the ones left out.
        For i = 0 To x - 1
            'skip number fields in transactions tables
            If Microsoft.VisualBasic.UCase(tablewanted) = "PROJECT" Or Microsoft.VisualBasic.UCase(tablewanted) = "CLIENT" Then
                'allow only character and datetime fields
                lType = dtCmbFields.Columns.Item(i).DataType
                ' For Project and Client, a column whose type is not text or date (or TimeSpan
                ' under SQL) jumps straight to the label below. That bypasses only the decimal
                ' block, so such a column still gets the general clause added after the label.
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        If lType <> System.Type.GetType("System.TimeSpan") And lType <> System.Type.GetType("System.String") And _
                                lType <> System.Type.GetType("System.DateTime") Then
                            GoTo SkipNumbersInTransactions
                        End If
                    Case Else
                        If lType <> System.Type.GetType("System.DateTime") And lType <> System.Type.GetType("System.String") Then
                            GoTo SkipNumbersInTransactions
                        End If
                End Select
            End If

            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    ' With the SQL provider and these four tables, a Decimal column first gets a
                    ' CONVERT(char(20), ...) clause so it can be matched as text. Control then
                    ' falls through to the general clause as well. For example, ELChgAmt with
                    ' keyword 12 and "Any Part of Field" yields "CONVERT(char(20),[ELChgAmt]) LIKE
                    ' '%12%' OR ELChgAmt  LIKE '%12%'".
                    If (Microsoft.VisualBasic.UCase(tablewanted) = "TIMEENTRY" Or Microsoft.VisualBasic.UCase(tablewanted) = "EXPENSELOG" _
                            Or Microsoft.VisualBasic.UCase(tablewanted) = "ACTIVITY" Or Microsoft.VisualBasic.UCase(tablewanted) = "EXPENSE") Then
                        lType = dtCmbFields.Columns.Item(i).DataType
                        If lType = System.Type.GetType("System.Decimal") Then
                            If rFields <> "" Then
                                rFields = rFields & " OR "
                            End If
                            sCriteria = dtCmbFields.Columns.Item(i).Caption
                            sCriteria = "CONVERT(char(20),[" & Trim(sCriteria) & "])"
                            'build criteria based on match
                            Select Case matchtype
                                Case "Any Part of Field"
                                    sCriteria = sCriteria & " LIKE '%" & ValToFind & "%'"
                                Case "Whole Field"
                                    sCriteria = sCriteria & " = '" & ValToFind & "'"
                                Case "Start of Field"
                                    sCriteria = sCriteria & " LIKE '" & ValToFind & "%'"
                            End Select
                            rFields = rFields & sCriteria
                            'max length for SQL stmt = 2098 we need to stop at  1149 (because we will be doubling all ' signs in ls_Criteria
                            If Len(rFields) > 1149 Then Exit For
                        End If
                    End If
                Case Else
            End Select

' Every column reaches this clause. Unlike ff_MakeSQLCompatible, "Whole Field" here uses LIKE
' without a wildcard rather than =, so a * or ? later translated by fp_FindValues still acts as a
' wildcard.
SkipNumbersInTransactions:
            If rFields <> "" Then
                rFields = rFields & " OR "
            End If
            sCriteria = dtCmbFields.Columns.Item(i).Caption
            sCriteria = Trim(sCriteria) & " "
            Select Case matchtype
                Case "Any Part of Field"
                    sCriteria = sCriteria & " LIKE '%" & ValToFind & "%'"
                Case "Whole Field"
                    sCriteria = sCriteria & " LIKE '" & ValToFind & "'"
                Case "Start of Field"
                    sCriteria = sCriteria & " LIKE '" & ValToFind & "%'"
            End Select
            rFields = rFields & sCriteria
            'max length for SQL stmt = 2098 we need to stop at  1149 (because we will be doubling all ' signs in ls_Criteria
            If Len(rFields) > 1149 Then Exit For

        Next

        ' The chain is returned without outer parentheses; fp_FindValues wraps it when adding it
        ' to the criteria. A schema with no columns gives an empty string.
        n_criteria = rFields
        ff_FilterAll = n_criteria
    End Function

    ''' <summary>
    ''' Builds the condition for a single chosen field under the SQL provider. It loads the same
    ''' kind of schema as ff_FilterAll, finds the column whose name matches FieldName ignoring case,
    ''' and builds clauses only for that column; Decimal columns get = for exact matches. If the
    ''' field is not among the schema columns, a plain text condition on FieldName is returned
    ''' instead.
    ''' </summary>
    Private Function ff_MakeSQLCompatible(ByVal tablewanted As String, ByVal FieldName As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim sCriteria As String = String.Empty
        Dim dfield As String = String.Empty
        Dim DA As OleDbDataAdapter
        Dim i As Integer
        Dim n_criteria As String
        Dim x As Integer
        Dim lType As Type
        Dim rFields As String = String.Empty
        Dim sSQL As String = String.Empty

        ' Quotes are doubled here, as in ff_FilterAll, so the caller passes the keyword untouched.
        If ValToFind IsNot Nothing Then ValToFind = ValToFind.Replace("'", "''")

        n_criteria = ""
        Select Case tablewanted
            Case "Activity"
                sSQL = "SELECT ActivityID, ActivityDescription, Other1, Other2, Other3, "
                sSQL = sSQL & "AC_BillRate FROM Activity WHERE 1=2;"

            Case "Expense"
                sSQL = "SELECT ExpID, ExpDescription, Other1,  Other2, Other3, "
                sSQL = sSQL & "ExpMarkup FROM Expense WHERE 1=2;"

            Case "Client"
                sSQL = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, ClientOther1, "
                sSQL = sSQL & "ClientOther2, ClientOther3, ClientOther4, ClientOther5, "
                sSQL = sSQL & "ClientMainPhone, ClientMainFax, ClientEmail, "
                sSQL = sSQL & "ClientStreet,ClientCity,"
                sSQL = sSQL & "ClientZip FROM Client WHERE 1=2;"

            Case "ExpenseLog"
                sSQL = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                sSQL = sSQL & "Other1, Other2, Other3, "
                sSQL = sSQL & "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"

            Case "Project"
                sSQL = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                sSQL = sSQL & "Project.ProjectOther1, Project.ProjectOther2, "
                sSQL = sSQL & "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                sSQL = sSQL & "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"

            Case "TimeEntry"
                'help mag 8414
                sSQL = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                sSQL = sSQL & "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName, "
                sSQL = sSQL & "TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3 "
                sSQL = sSQL & "FROM TimeEntry WHERE 1=2; "

            Case "Budget"
                sSQL = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                sSQL = sSQL & "EmployeeID, Status, "
                sSQL = sSQL & "FSExpID "
                sSQL = sSQL & "FROM Budget WHERE 1=2;"

            Case "Estimate"
                sSQL = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                sSQL = sSQL & "EmployeeID, Status, "
                sSQL = sSQL & "FSExpID "
                sSQL = sSQL & "FROM Budget WHERE 1=2;"

            Case "Client Contact"
                sSQL = "SELECT CliConID, ClientContact.ClientID, CliConFName, "
                sSQL = sSQL & "CliConLName, CliConMI, CliConWPhone, "
                sSQL = sSQL & "CliConExt, CliConWFax, CliConEmail, "
                sSQL = sSQL & "CliConPager, CliConMobile, CliConHFax, "
                sSQL = sSQL & "CliConDept, CliConHPhone, CliConTitle,  "
                sSQL = sSQL & "CliConCompany, CliConStreet, CliConStreet2, "
                sSQL = sSQL & "CliConCity, CliConState, CliConZip, CliConCountry, "
                sSQL = sSQL & "Other1, Other2, Other3 "
                sSQL = sSQL & "FROM ClientContact WHERE 1=2;"

            Case "Employee"
                sSQL = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                sSQL = sSQL & "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                sSQL = sSQL & "EmpContactPhone, EmpHPhone, EmpHFax, "
                sSQL = sSQL & "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                sSQL = sSQL & "FROM Employee WHERE 1=2;"

            Case "Vendor"
                sSQL = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                sSQL = sSQL & "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                sSQL = sSQL & "EmpContactPhone, EmpHPhone, EmpHFax, "
                sSQL = sSQL & "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                sSQL = sSQL & "FROM Employee WHERE 1=2;"

            Case "Fee Schedule"

                sSQL = "SELECT FSID, ActivityID, "
                sSQL = sSQL & "FSBillRate, FSOTMulti, EmployeeID, "
                sSQL = sSQL & "FSDirectMulti, EGID, AGID, "
                sSQL = sSQL & "FSBRMarkup, FSCostRate, FSMinHours "
                sSQL = sSQL & "FROM FeeScheduleDetail WHERE 1=2;"

            Case "Payment"
                sSQL = "SELECT PayID, Payment.ClientID, PayAmt, PayDate, PayMethod, "
                sSQL = sSQL & "PayRef, PayRetainer FROM Payment WHERE 1=2;"

            Case "Transaction"
                sSQL = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID, TransactionDate, "
                sSQL = sSQL & "InvoiceDate, TransactionInvBillAmt, TransactionInvNum, "
                sSQL = sSQL & "InvRetainerAmtApplied, TransactionInvStatus, TransactionJointInv, "
                sSQL = sSQL & "TransactionManInv, TransactionPayAmtApplied, ServiceAmt, ExpAmt, "
                sSQL = sSQL & "ServiceTaxAmt, ExpTaxAmt FROM TransactionTable WHERE 1=2;"


            Case "Purchase Order"

                sSQL = "SELECT PONumber, PODate, VendorID, ClientID, ProjectID, "
                sSQL = sSQL & "CliConID, ShipToAddress, ApprovedBy "
                sSQL = sSQL & " FROM PurchaseOrder WHERE 1=2;"

            Case "Vendor Bill"
                sSQL = "SELECT BillNumber, BillDate, VendorID, BillDueDate, BillRef "
                sSQL = sSQL & " FROM VendorBill WHERE 1=2;"
            Case "Chart of Accounts"
                sSQL = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                sSQL = sSQL & " FROM AccountList WHERE 1=2;"
            Case "Personal Time Off"
                sSQL = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                sSQL = sSQL & " FROM PTORequests WHERE 1=2;"

            Case "Expense Fee Schedule"
                sSQL = "SELECT FSExpID, ExpID, "
                sSQL = sSQL & "Amount, EmployeeID, "
                sSQL = sSQL & "EGID, XGID, "
                sSQL = sSQL & "FSExpMarkup, ExpCost "
                sSQL = sSQL & "FROM FeeScheduleDetailExp WHERE 1=2;"

        End Select

        ' Same schema-only load as ff_FilterAll. dtCmbFields is replaced, so it now describes this
        ' table.
        DA = New OleDbDataAdapter(sSQL, DirectCast(Session("cnGlobal"), OleDbConnection))
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")
        DA.Fill(dtCmbFields)

        'loop through to see if field is numeric
        x = dtCmbFields.Columns.Count
        n_criteria = ""
        Dim dtype As String = String.Empty
        For i = 0 To x - 1

            ' FieldName arrives from fp_FindValues with a trailing space, hence the Trim. Only the
            ' matching column gets clauses; every other column is skipped.
            If Microsoft.VisualBasic.UCase(dtCmbFields.Columns.Item(i).Caption) = Trim(Microsoft.VisualBasic.UCase(FieldName)) Then

                'skip number fields in transactions tables
                If Microsoft.VisualBasic.UCase(tablewanted) = "PROJECT" Or Microsoft.VisualBasic.UCase(tablewanted) = "CLIENT" Then
                    'allow only character and datetime fields
                    lType = dtCmbFields.Columns.Item(i).DataType
                    ' Same jump as in ff_FilterAll: for a non-text Project or Client column, the
                    ' decimal block is bypassed and only the general clause after the label is
                    ' built.
                    Select Case CStr(Session("gs_DataProvider")).ToUpper
                        Case "SQL"
                            If lType <> System.Type.GetType("System.TimeSpan") And lType <> System.Type.GetType("System.String") And _
                                   lType <> System.Type.GetType("System.DateTime") Then
                                GoTo SkipNumbersInTransactions
                            End If
                        Case Else
                            If lType <> System.Type.GetType("System.DateTime") And lType <> System.Type.GetType("System.String") Then
                                GoTo SkipNumbersInTransactions
                            End If
                    End Select
                End If

                ' For the four tables with decimal handling, "Whole Field" compares the number
                ' directly when the keyword is numeric, so TEHours with 8 gives "TEHours = 8"; a
                ' non-numeric keyword is quoted instead. The other two match types compare the
                ' CONVERT(char(20)) text.
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        If Microsoft.VisualBasic.UCase(tablewanted) = "TIMEENTRY" Or Microsoft.VisualBasic.UCase(tablewanted) = "EXPENSELOG" _
                                Or Microsoft.VisualBasic.UCase(tablewanted) = "ACTIVITY" Or Microsoft.VisualBasic.UCase(tablewanted) = "EXPENSE" Then
                            lType = dtCmbFields.Columns.Item(i).DataType
                            If lType = System.Type.GetType("System.Decimal") Then
                                If n_criteria <> "" Then
                                    n_criteria = n_criteria & " OR "
                                End If
                                dfield = dtCmbFields.Columns.Item(i).Caption
                                ' due to the sql datatype conversion, convert the like command to =
                                'build criteria based on match
                                Select Case matchtype
                                    Case "Any Part of Field"
                                        dfield = "CONVERT(char(20),[" & Trim(dfield) & "])"
                                        dfield = dfield & " LIKE '%" & ValToFind & "%'"
                                    Case "Whole Field"
                                        'any numeric fields in a SQL DB should use the = operator to match the text requested
                                        If lType = System.Type.GetType("System.Decimal") Then
                                            dfield = dfield & " = " & If(IsNumeric(ValToFind), ValToFind, "'" & ValToFind & "'") & ""
                                        Else
                                            dfield = "CONVERT(char(20),[" & Trim(dfield) & "])"
                                            dfield = dfield & " = '" & ValToFind & "'"
                                        End If
                                    Case "Start of Field"
                                        dfield = "CONVERT(char(20),[" & Trim(dfield) & "])"
                                        dfield = dfield & " LIKE '" & ValToFind & "%'"
                                End Select
                                n_criteria = n_criteria & dfield
                                'max length for SQL stmt = 2098 we need to stop at  1149 (because we will be doubling all ' signs in ls_Criteria
                                If Len(n_criteria) > 1149 Then Exit For
                            End If
                        End If
                    Case Else
                        ' do nothing
                End Select

' The general clause is added after the decimal one, so a decimal column yields two OR terms, for
' example "TEHours = 8 OR TEHours  = 8" for "Whole Field".
SkipNumbersInTransactions:
                If n_criteria <> "" Then
                    n_criteria = n_criteria & " OR "
                End If
                dfield = dtCmbFields.Columns.Item(i).Caption
                dfield = Trim(dfield) & " "
                'build criteria based on match
                Select Case matchtype
                    Case "Any Part of Field"
                        dfield = dfield & " LIKE '%" & ValToFind & "%'"
                    Case "Whole Field"
                        'AS per issue 6277
                        If lType = System.Type.GetType("System.Decimal") Then
                            ' lType is set only in the Project/Client check or the decimal block.
                            ' For any other table it is still Nothing here, so a "Whole Field"
                            ' value is always quoted.
                            dfield = dfield & " = " & If(IsNumeric(ValToFind), ValToFind, "'" & ValToFind & "'") & ""
                        Else
                            dfield = dfield & " = '" & ValToFind & "'"
                        End If

                    Case "Start of Field"
                        dfield = dfield & " LIKE '" & ValToFind & "%'"
                End Select
                n_criteria = n_criteria & dfield
                'max length for SQL stmt = 2098 we need to stop at  1149 (because we will be doubling all ' signs in ls_Criteria
                If Len(n_criteria) > 1149 Then Exit For
            End If
        Next

        ' Fallback when FieldName matched no schema column. TEMemo is offered for Time Entry but
        ' is not in the TimeEntry schema query, so "Whole Field" with abc gives "TEMemo = 'abc'".
        If n_criteria = "" Then
            Select Case matchtype
                Case "Any Part of Field"
                    n_criteria = Trim(FieldName) & " LIKE '%" & ValToFind & "%'"
                Case "Whole Field"
                    n_criteria = Trim(FieldName) & " = '" & ValToFind & "'"
                Case "Start of Field"
                    n_criteria = Trim(FieldName) & " LIKE '" & ValToFind & "%'"
            End Select
        End If

        ff_MakeSQLCompatible = n_criteria

        Exit Function
    End Function


#End Region
#Region "Buttons"
    'Clear Button
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        ' The Clear button resets only the keyword rows; the table, the field choice and the
        ' chk_optall and chk1 to chk4 options are kept.
        fp_clearValues()
    End Sub
    'Search Button
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        ' The Search button builds the criteria and redirects. fp_FindValues returns without
        ' redirecting only when no row is checked and list-all is off.
        fp_FindValues()
    End Sub
    'Clear Values
    Private Sub fp_clearValues()
        ' Keyword text, match choice and row check box are reset for all five rows. ClearSelection
        ' leaves each drop-down showing its first entry.
        txt_keyword1.Text = ""
        txt_keyword2.Text = ""
        txt_keyword3.Text = ""
        txt_keyword4.Text = ""
        txt_keyword5.Text = ""

        cmbMatch1.ClearSelection()
        cmbMatch2.ClearSelection()
        cmbMatch3.ClearSelection()
        cmbMatch4.ClearSelection()
        cmbMatch5.ClearSelection()

        ckb_1.Checked = False
        ckb_2.Checked = False
        ckb_3.Checked = False
        ckb_4.Checked = False
        ckb_5.Checked = False
    End Sub

    ''' <summary>
    ''' Same action as the Search button, for an image button. It has no Handles clause, so it runs
    ''' only when the click event is wired to it by name.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_FindValues()
    End Sub

    ''' <summary>
    ''' Image-button counterpart of Clear, also without a Handles clause.
    ''' </summary>
    Private Sub cmdClear2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_clearValues()
    End Sub
#End Region
#Region "Control Attributes"


    ''' <summary>
    ''' The client-side hooks and the help link are attached only on the first request. Attribute
    ''' collections on these controls are kept in view state, so they remain on postbacks. CheckMe
    ''' runs when any keyword box loses focus, and CheckMe_ddl runs when the field changes.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("href", "javascript:DisplayHelp('/find.htm',true)")
        txt_keyword1.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword2.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword3.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword4.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword5.Attributes.Add("onblur", "javascript:CheckMe()")
        ddl_values.Attributes.Add("onchange", "javascript:CheckMe_ddl()")
        lblStatus.Attributes.Add("display", "none")
        lblStatus.Visible = False

    End Sub

    ''' <summary>
    ''' Sets fixed pixel widths for the list, keyword boxes and drop-downs; the first keyword box is
    ''' wider than the other four.
    ''' </summary>
    Private Sub fp_ControlStyles()
        lb_DataTables.Style.Add("width", "144px")
        txt_keyword1.Style.Add("width", "175px")
        txt_keyword2.Style.Add("width", "148px")
        txt_keyword3.Style.Add("width", "148px")
        txt_keyword4.Style.Add("width", "148px")
        txt_keyword5.Style.Add("width", "148px")
        cmbMatch1.Style.Add("width", "142px")
        cmbMatch2.Style.Add("width", "142px")
        cmbMatch3.Style.Add("width", "142px")
        cmbMatch4.Style.Add("width", "142px")
        cmbMatch5.Style.Add("width", "142px")
        ddl_values.Style.Add("width", "142px")
    End Sub
    ''' <summary>
    ''' Added at PreRender on every request, and only to the first keyword box, so the other four
    ''' boxes have no keypress filter.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        txt_keyword1.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

    End Sub

#End Region

    ''' <summary>
    ''' Reads the Find permission string for the user and turns it into one ViewState flag per
    ''' searchable table, which fp_FillList checks. Every flag starts True and is set False only for
    ''' users restricted by security whose slot holds 0. The return value is always False; a failed
    ''' read permission ends the response instead.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        fp_getUserSecurity = False
        
        Dim num As Byte
        Dim sTemp As String

        Dim vTempNum As Short
        Dim vTemp2 As Short

        ' Twenty-one slots, index 0 to 20. Index 0 is the read permission, and indexes 1 to 19 are
        ' the tables in the order of the checks below.
        Dim sarray(20) As Byte
        'default access to Yes
        ViewState("giFind_AllowRead") = True
        ViewState("giFind_AllowActivity") = True
        ViewState("giFind_AllowBudget") = True
        ViewState("giFind_AllowClient") = True
        ViewState("giFind_AllowClientContact") = True
        ViewState("giFind_AllowEmployee") = True
        ViewState("giFind_AllowExpense") = True
        ViewState("giFind_AllowExpenseLog") = True
        ViewState("giFind_AllowFS") = True
        ViewState("giFind_AllowPayment") = True
        ViewState("giFind_AllowProject") = True
        ViewState("giFind_AllowTimeEntry") = True
        ViewState("giFind_AllowTransaction") = True
        ViewState("giFind_AllowEstimate") = True
        ViewState("giFind_AllowVendor") = True
        ViewState("giFind_AllowPurchaseOrder") = True
        ViewState("giFind_AllowVendorBill") = True
        ViewState("giFind_AllowChartOfAccounts") = True
        ViewState("giFind_AllowPersonalTimeOff") = True
        ViewState("giFind_AllowExpenseFS") = True

        ' Every slot defaults to allowed, so a position absent from the settings string keeps
        ' access. The string "1" converts to the Byte 1.
        For num = 0 To 20
            sarray(num) = "1"
        Next num

        ' The returned string is read as single-character values separated by "|".
        sTemp = mdlGProc.gf_GetSecuritySettings(27, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' An empty value between two pipes becomes 1 (allowed). One pass skips overlapping
        ' matches, so "|||" becomes "|1||" and the next pass completes it to "|1|1|".
        sTemp = sTemp.Replace("||", "|1|")
        sTemp = sTemp.Replace("||", "|1|")
        sTemp = sTemp.Replace("||", "|1|")

        ' Characters at even positions are taken as values, assuming each value is one character
        ' followed by a pipe; "1|0|1" yields slots 0, 1 and 2 as 1, 0 and 1. The Try swallows
        ' failures, so a non-digit character leaves its slot at the default 1, and values past the
        ' 21st are ignored.
        For vTempNum = 0 To Len(Trim(sTemp)) - 1 Step 2
            Try
                sarray(vTemp2) = sTemp.Substring(vTempNum, 1)
            Catch
            End Try
            vTemp2 = vTemp2 + 1
        Next vTempNum

        ' Only users restricted by security (security on and not SUPERVISOR) lose access. For
        ' everyone else, all flags stay True whatever the string holds.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").toupper <> "SUPERVISOR" Then
            'Read
            If sarray(0) = 0 Then ViewState("giFind_AllowRead") = False
            'Activity
            If sarray(1) = 0 Then ViewState("giFind_AllowActivity") = False
            'Budget
            If sarray(2) = 0 Then ViewState("giFind_AllowBudget") = False
            'Client
            If sarray(3) = 0 Then ViewState("giFind_AllowClient") = False
            'Client Contact
            If sarray(4) = 0 Then ViewState("giFind_AllowClientContact") = False
            'Employee
            If sarray(5) = 0 Then ViewState("giFind_AllowEmployee") = False
            'Expense
            If sarray(6) = 0 Then ViewState("giFind_AllowExpense") = False
            'Expense Log
            If sarray(7) = 0 Then ViewState("giFind_AllowExpenseLog") = False
            'Fee Schedules
            If sarray(8) = 0 Then ViewState("giFind_AllowFS") = False
            'Payment
            If sarray(9) = 0 Then ViewState("giFind_AllowPayment") = False
            'Project
            If sarray(10) = 0 Then ViewState("giFind_AllowProject") = False
            'Time Entry
            If sarray(11) = 0 Then ViewState("giFind_AllowTimeEntry") = False
            'Transaction
            If sarray(12) = 0 Then ViewState("giFind_AllowTransaction") = False
            'Estimate
            If sarray(13) = 0 Then ViewState("giFind_AllowEstimate") = False
            'Vendor
            If sarray(14) = 0 Then ViewState("giFind_AllowVendor") = False
            'PurchaseOrder
            If sarray(15) = 0 Then ViewState("giFind_AllowPurchaseOrder") = False
            'VendorBill
            If sarray(16) = 0 Then ViewState("giFind_AllowVendorBill") = False
            'Chart of Accounts
            If sarray(17) = 0 Then ViewState("giFind_AllowChartOfAccounts") = False
            'Personal Time Off
            If sarray(18) = 0 Then ViewState("giFind_AllowPersonalTimeOff") = False
            'Expense Fee Schedules
            If sarray(19) = 0 Then ViewState("giFind_AllowExpenseFS") = False
        End If
        ' Without read permission, the message is written and the response ends. Because Page_Load
        ' calls this before fp_FillList, no table list is rendered.
        If ViewState("giFind_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        Return False
    End Function
    ''' <summary>
    ''' Registers a script calling LogoutNavigator with true when the page was opened by another
    ''' screen (Find_requestedBy set), then removes that key so a later close passes false. Both
    ''' close handlers use the same type and key, and a script block whose key is already registered
    ''' is not added again.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        If Session("Find_requestedBy") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Session.Remove("Find_requestedBy")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Link version of the close action, with the same behavior as cmdClose_Click.
    ''' </summary>
    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click

        If Session("Find_requestedBy") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Session.Remove("Find_requestedBy")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub
End Class
