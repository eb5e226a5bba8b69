' Builds the filter choices for the report named on the page. A long table pairs display labels
' with Crystal field references, and only the fields whose table the loaded report actually
' contains are offered. Date fields go to the first two drop-downs and other fields to drop-downs
' three to six. Group filters derived from the ID fields in the third list go to seven and eight.
' Labels are assembled from per-client custom names kept in session, which are loaded on demand
' first, and the report file is opened only to read its table list and parameter status.
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Diagnostics
Imports Jayrock.Json.Conversion
Imports System.Math

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region "Functions"

    ''' <summary>
    ''' Rebuilds all eight cmbField lists from scratch on every call; pSender is only passed on to
    ''' fp_CheckSelectedTreeview along with the report name. The work runs in phases: reset the
    ''' lists, make sure custom labels are in session, build the label/field table, load the report,
    ''' distribute the matching fields, add the extra items (combined invoice/payment date, sync
    ''' flag, group filters), then append a blank "None" choice to each list and select it.
    ''' Exceptions are shown through Alert.Show rather than rethrown, so the caller never sees a
    ''' failure.
    ''' </summary>
    Private Sub fp_GetFilterListNET_v11(ByVal pSender As String)
        'Show Wait Panel
        BQJavaScriptGlobalLib.ShowWaitPanel("Loading Report Filters ...")

        ' gs_ReportDir is not declared in this method, so it is page-level state shared with other
        ' members; it is refreshed from session on every call, before any report work starts.
        gs_ReportDir = Session("ReportsPath")

        ' The document is created before the Try so the Finally block can always close and dispose
        ' it, even when the method leaves before Load has run.
        Dim xReportDoc As New ReportDocument
        Dim xCriteriaFields1 As New ArrayList
        Dim xCriteriaTblColumns1 As New ArrayList
        ' xAll1 collects the labels of date fields only; it is sorted later and used as a lookup
        ' set that decides whether a field goes to the date lists or the general lists.
        Dim xAll1 As New ArrayList
        Dim xDataTable1 As System.Data.DataTable
        Dim xReportPath As String
        Dim xReportName As String
        Dim xFilterPath As String

        Dim xi As Short
        Dim xa As Short
        Dim xc As Short
        Dim xTable As String
        Dim xFound As Boolean
        Dim xoListItem1 As ListItem
        Dim xoListItem2 As ListItem

        Dim xFieldFound As Boolean

        xDataTable1 = New DataTable
        xDataTable1.Columns.Add("FilterName")
        xDataTable1.Columns.Add("FieldName")

        ' All eight lists are emptied before the Try, so an empty report name or a failure while
        ' loading still leaves no stale choices from a previously selected report.
        cmbField1.Items.Clear()
        cmbField2.Items.Clear()
        cmbField3.Items.Clear()
        cmbField4.Items.Clear()
        cmbField5.Items.Clear()
        cmbField6.Items.Clear()
        cmbField7.Items.Clear()
        cmbField8.Items.Clear()

        ' The text of the report name label is the only input that identifies which report's
        ' filters are built.
        xReportName = lblReportName.Text
        cmbField1.DataSource = Nothing
        cmbField2.DataSource = Nothing
        cmbField3.DataSource = Nothing
        cmbField4.DataSource = Nothing
        cmbField5.DataSource = Nothing
        cmbField6.DataSource = Nothing

        ' These flags, together with blnCheckLastFG3, make sure each kind of group filter is added
        ' to cmbField7 and cmbField8 at most once, even when several ID fields of the same kind
        ' appear in cmbField3.
        Dim blnClient As Boolean = False
        Dim blnEmployee As Boolean = False
        Dim blnProject As Boolean = False
        Dim blnExpense As Boolean = False
        Dim blnActivity As Boolean = False
        Dim blnCheckLastFG3 As Boolean = False
        Try

            ' A blank or whitespace-only name ends the method here; because the lists were already
            ' cleared, the page is left with eight empty filter lists.
            xFilterPath = Trim(xReportName) & ""
            If xFilterPath = "" Then
                Exit Sub
            End If
            ' xReportPath has no other assignment in this method and is next read by
            ' xReportDoc.Load, so the file that gets opened is whatever this call leaves in it for
            ' the given name and sender.
            fp_CheckSelectedTreeview(xFilterPath, xReportPath, pSender)

            '<check client custom labels>
            If Session("ELCustomLabelFlag1") = "" Then fp_GetCustomLabel("ELCustomLabelFlag")

            ' Each custom-label family is fetched only when its first entry is empty in session;
            ' the = "" test is also true when the value is Nothing, because Visual Basic compares
            ' Nothing as an empty string. The invoice label check below also tests Is Nothing
            ' explicitly, while the time entry label check reloads only on Nothing, so an empty
            ' string stored under that key is kept as it is.
            If Session("gs_Employee_CusLabels_1") = "" Then fp_GetCustomLabel("gs_Employee_CusLabels")
            If Session("gs_Project_CusLabels_1") = "" Then fp_GetCustomLabel("gs_Project_CusLabels")
            If Session("Client_CustomLabel_1") = "" Then fp_GetCustomLabel("Client_CustomLabel")
            If Session("gs_IR_CustLabel_1") Is Nothing OrElse Session("gs_IR_CustLabel_1") = "" Then fp_GetCustomLabel("Invoice_CustomLabel")

            If Session("gs_TimeEntry_CusLabels_1") Is Nothing Then fp_GetCustomLabel("TE_CustomLabel")

            '</check client custom labels>

            xCriteriaFields1.Add("PTO Approval Status")
            ' xCriteriaFields1 and xCriteriaTblColumns1 are parallel lists: the label at index n
            ' describes the Crystal field reference at index n, and the distribution loop reads
            ' both with the same index. Every Add to one list must be paired with an Add to the
            ' other in the same position, or every later label would be attached to the wrong
            ' field. Each reference has the form {Table.Field}, and only the Table part decides
            ' whether the report offers the field.
            xCriteriaTblColumns1.Add("{PTORequests.ApprovalStatus}")

            ' Labels are concatenated from session strings, and a missing entry concatenates as
            ' empty, so with both entries missing this label is a lone space. Two labels that
            ' collapse to the same text this way are both kept, so a list can show duplicate
            ' captions for different fields.
            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_1"))
            xCriteriaTblColumns1.Add("{TimeEntry.Other1}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_2"))
            xCriteriaTblColumns1.Add("{TimeEntry.Other2}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_3"))
            xCriteriaTblColumns1.Add("{TimeEntry.Other3}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_4"))
            xCriteriaTblColumns1.Add("{TimeEntry.Other4}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_5"))
            xCriteriaTblColumns1.Add("{TimeEntry.Other5}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_6"))
            xCriteriaTblColumns1.Add("{TimeEntry.Other6}")

            ' The six custom slots map by position: custom label key _1 names column Other1, _2
            ' names Other2, and so on up to Other6.
            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_1"))
            xCriteriaTblColumns1.Add("{ExpenseLog.Other1}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_2"))
            xCriteriaTblColumns1.Add("{ExpenseLog.Other2}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_3"))
            xCriteriaTblColumns1.Add("{ExpenseLog.Other3}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_4"))
            xCriteriaTblColumns1.Add("{ExpenseLog.Other4}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_5"))
            xCriteriaTblColumns1.Add("{ExpenseLog.Other5}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_6"))
            xCriteriaTblColumns1.Add("{ExpenseLog.Other6}")

            xCriteriaFields1.Add("Time Expense Custom 1")
            xCriteriaTblColumns1.Add("{TimeExpense.Other1}")

            xCriteriaFields1.Add("Time Expense Custom 2")
            xCriteriaTblColumns1.Add("{TimeExpense.Other2}")

            xCriteriaFields1.Add("Time Expense Custom 3")
            xCriteriaTblColumns1.Add("{TimeExpense.Other3}")

            xCriteriaFields1.Add("Time Expense Custom 4")
            xCriteriaTblColumns1.Add("{TimeExpense.Other4}")

            xCriteriaFields1.Add("Time Expense Custom 5")
            xCriteriaTblColumns1.Add("{TimeExpense.Other5}")

            xCriteriaFields1.Add("Time Expense Custom 6")
            xCriteriaTblColumns1.Add("{TimeExpense.Other6}")

            xCriteriaFields1.Add("Time Expense Type")
            xCriteriaTblColumns1.Add("{TimeExpense.DataTbl}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " Type")
            xCriteriaTblColumns1.Add("{ExpenseLog.ExpType}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " Type")
            xCriteriaTblColumns1.Add("{Expense.ExpType}")

            ' Order in this table matters beyond display. The allocation ID labels come before the
            ' plain project and employee ID labels, and the group-filter scan at the end takes the
            ' first cmbField3 item whose text contains the matching "<label> ID", so earlier
            ' entries win.
            xCriteriaFields1.Add("Allocation " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{EmployeeProjectData.ProjectID}")

            xCriteriaFields1.Add("Allocation " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{EmployeeProjectData.EmployeeID}")

            xCriteriaFields1.Add("Allocation Priority")
            xCriteriaTblColumns1.Add("{EmployeeProjectData.Priority}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{Project.ProjectID}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Client.ClientID}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{Employee.EmployeeID}")

            xCriteriaFields1.Add(Session("Activity_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Activity.ActivityID}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Expense.ExpID}")

            xCriteriaFields1.Add("Parent " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{Project.ParentProjectID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Project.BudgetID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Project.ClientID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Contract Type")
            xCriteriaTblColumns1.Add("{Project.ProjectConType}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Fee Schedule")
            xCriteriaTblColumns1.Add("{Project.FSID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Manager")
            xCriteriaTblColumns1.Add("{Project.EmployeeID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Status")
            xCriteriaTblColumns1.Add("{Project.ProjectStatus}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Group")
            xCriteriaTblColumns1.Add("{ProjectGroup.PGID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther1}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther2}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther3}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther4}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther5}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther6}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))
            xCriteriaTblColumns1.Add("{Project.ProjectOther7}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " Manager")
            xCriteriaTblColumns1.Add("{Client.EmployeeID}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " Status")
            xCriteriaTblColumns1.Add("{Client.Status}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " Zip Code")
            xCriteriaTblColumns1.Add("{Client.ClientZip}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " Group")
            xCriteriaTblColumns1.Add("{ClientGroup.CGID}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"))
            xCriteriaTblColumns1.Add("{Client.ClientOther1}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"))
            xCriteriaTblColumns1.Add("{Client.ClientOther2}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"))
            xCriteriaTblColumns1.Add("{Client.ClientOther3}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"))
            xCriteriaTblColumns1.Add("{Client.ClientOther4}")

            xCriteriaFields1.Add(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
            xCriteriaTblColumns1.Add("{Client.ClientOther5}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " Department")
            xCriteriaTblColumns1.Add("{Employee.EmpDepartment}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " Title")
            xCriteriaTblColumns1.Add("{Employee.EmpTitle}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " Group")
            xCriteriaTblColumns1.Add("{EmployeeGroup.EGID}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " Status")
            xCriteriaTblColumns1.Add("{Employee.Status}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " Manager")
            xCriteriaTblColumns1.Add("{Employee.EmpManager}")

            xCriteriaFields1.Add(Session("VNDRCustonLabel") & " Records")
            xCriteriaTblColumns1.Add("{Employee.IsSub}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"))
            xCriteriaTblColumns1.Add("{Employee.EmpOther1}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"))
            xCriteriaTblColumns1.Add("{Employee.EmpOther2}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"))
            xCriteriaTblColumns1.Add("{Employee.EmpOther3}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"))
            xCriteriaTblColumns1.Add("{Employee.EmpOther4}")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
            xCriteriaTblColumns1.Add("{Employee.EmpOther5}")

            xCriteriaFields1.Add(Session("Activity_CustomLabel") & " Billable")
            xCriteriaTblColumns1.Add("{Activity.ActivityBillable}")

            xCriteriaFields1.Add(Session("Activity_CustomLabel") & " Group")
            xCriteriaTblColumns1.Add("{ActivityGroup.AGID}")

            xCriteriaFields1.Add(Session("Activity_CustomLabel") & " Is Inactive")
            xCriteriaTblColumns1.Add("{Activity.IsInActive}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " Group")
            xCriteriaTblColumns1.Add("{ExpenseGroup.XGID}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " Paid to Employee")
            xCriteriaTblColumns1.Add("{ExpenseLog.ELPaid}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " is Product")
            xCriteriaTblColumns1.Add("{ExpenseLog.IsProduct}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " Billable")
            xCriteriaTblColumns1.Add("{Expense.ExpBillable}")

            xCriteriaFields1.Add(Session("EC_CustomLabel") & " Is Inactive")
            xCriteriaTblColumns1.Add("{Expense.IsInActive}")

            xCriteriaFields1.Add("Account ID")
            xCriteriaTblColumns1.Add("{AccountList.AccountID}")

            xCriteriaFields1.Add("Account Type")
            xCriteriaTblColumns1.Add("{AccountList.AccountTypeID}")

            xCriteriaFields1.Add("Account Is Inactive")
            xCriteriaTblColumns1.Add("{AccountList.IsInActive}")

            ' This label also contains "<project label> ID", so it too can be the item the project
            ' group filter attaches to when no earlier project ID label was offered.
            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{TimeEntry.ProjectID}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{TimeEntry.ActivityID}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " Bill")
            xCriteriaTblColumns1.Add("{TimeEntry.TEBill}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " Bill Status")
            xCriteriaTblColumns1.Add("{TimeEntry.TEBillStatus}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{TimeEntry.EmployeeID}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " Extra Work")
            xCriteriaTblColumns1.Add("{TimeEntry.TEXtraWork}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " Approved")
            xCriteriaTblColumns1.Add("{TimeEntry.TEPosted}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("TECustomLabelFlag1"))
            xCriteriaTblColumns1.Add("{TimeEntry.TEFlag1}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("TECustomLabelFlag2"))
            xCriteriaTblColumns1.Add("{TimeEntry.TEFlag2}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " " & Session("TECustomLabelFlag3"))
            xCriteriaTblColumns1.Add("{TimeEntry.TEFlag3}")

            xCriteriaFields1.Add(Session("TECustomLabel") & " OT")
            xCriteriaTblColumns1.Add("{TimeEntry.TEOT}")

            'task #20161018112224 Add Approval Status to PR Filter
            xCriteriaFields1.Add(Session("TECustomLabel") & " Approval Status")
            xCriteriaTblColumns1.Add("{TimeEntry.ApprovalStatus}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ExpenseLog.EmployeeID}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{ExpenseLog.ExpID}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ExpenseLog.ProjectID}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " Billable")
            xCriteriaTblColumns1.Add("{ExpenseLog.ELBillable}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " Billed")
            xCriteriaTblColumns1.Add("{ExpenseLog.ELBilled}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1"))
            xCriteriaTblColumns1.Add("{ExpenseLog.ELFlag1}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2"))
            xCriteriaTblColumns1.Add("{ExpenseLog.ELFlag2}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3"))
            xCriteriaTblColumns1.Add("{ExpenseLog.ELFlag3}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " Approved")
            xCriteriaTblColumns1.Add("{ExpenseLog.ELPosted}")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " Approval Status")
            xCriteriaTblColumns1.Add("{ExpenseLog.ApprovalStatus}")

            xCriteriaFields1.Add("Time Expense " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{TimeExpense.ProjectID}")

            xCriteriaFields1.Add("Time Expense " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{TimeExpense.EmployeeID}")

            xCriteriaFields1.Add("Time Expense Billable")
            xCriteriaTblColumns1.Add("{TimeExpense.TEBill}")

            xCriteriaFields1.Add("Time Expense Bill Status")
            xCriteriaTblColumns1.Add("{TimeExpense.TEBillStatus}")

            xCriteriaFields1.Add("Time Expense Approved")
            xCriteriaTblColumns1.Add("{TimeExpense.TEPosted}")

            xCriteriaFields1.Add("Time Expense Overtime")
            xCriteriaTblColumns1.Add("{TimeExpense.TEOT}")

            xCriteriaFields1.Add("Time Expense is Vendor")
            xCriteriaTblColumns1.Add("{TimeExpense.IsSub}")

            xCriteriaFields1.Add("Time Expense Extra")
            xCriteriaTblColumns1.Add("{TimeExpense.TEXtraWork}")

            xCriteriaFields1.Add("Time Expense Flag 1")
            xCriteriaTblColumns1.Add("{TimeExpense.TEFlag1}")

            xCriteriaFields1.Add("Time Expense Flag 2")
            xCriteriaTblColumns1.Add("{TimeExpense.TEFlag2}")

            xCriteriaFields1.Add("Time Expense Flag 3")
            xCriteriaTblColumns1.Add("{TimeExpense.TEFlag3}")

            'task #20161018112224 Add Approval Status to PR Filter
            xCriteriaFields1.Add("Time Expense Approval Status")
            xCriteriaTblColumns1.Add("{TimeExpense.ApprovalStatus}")

            xCriteriaFields1.Add("Time Expense Memo Exists")
            xCriteriaTblColumns1.Add("{TimeExpense.TEMemoExists}")

            xCriteriaFields1.Add("Time Expense Bill Rate")
            xCriteriaTblColumns1.Add("{TimeExpense.TEBillRate}")

            xCriteriaFields1.Add("Time Expense Cost Rate")
            xCriteriaTblColumns1.Add("{TimeExpense.TECostRate}")

            xCriteriaFields1.Add("Time Expense Reimbursable")
            xCriteriaTblColumns1.Add("{ExpenseLog.Reimbursable}")

            xCriteriaFields1.Add("Time Expense Item")
            xCriteriaTblColumns1.Add("{TimeExpense.ActivityID}")

            xCriteriaFields1.Add("Invoice Number")
            xCriteriaTblColumns1.Add("{TransactionTable.TransactionInvNum}")

            xCriteriaFields1.Add("Transaction " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{TransactionTable.ProjectID}")
            xCriteriaFields1.Add("Late Fee Invoices")
            xCriteriaTblColumns1.Add("{TransactionTable.isLateFeeInvoice}")

            xCriteriaFields1.Add("Transaction " & Session("Client_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{TransactionTable.ClientID}")

            'task #20161018112224 Add Approval Status to Transaction Filter
            xCriteriaFields1.Add("Invoice Approval Status")
            xCriteriaTblColumns1.Add("{TransactionTable.ApprovalStatus}")

            xCriteriaFields1.Add("Payment " & Session("Client_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Payment.ClientID}")

            xCriteriaFields1.Add("Payment Retainer")
            xCriteriaTblColumns1.Add("{Payment.PayRetainer}")

            xCriteriaFields1.Add("Payment Method")
            xCriteriaTblColumns1.Add("{Payment.PayMethod}")

            xCriteriaFields1.Add("Payment Reference")
            xCriteriaTblColumns1.Add("{Payment.PayRef}")

            xCriteriaFields1.Add(Session("Budget_CustomLabel") & " ID")
            xCriteriaTblColumns1.Add("{Budget.BudgetID}")

            xCriteriaFields1.Add("Fee Schedule ID")
            xCriteriaTblColumns1.Add("{FeeSchedule.FSID}")

            xCriteriaFields1.Add("Fee Schedule Status")
            xCriteriaTblColumns1.Add("{FeeSchedule.Status}")

            xCriteriaFields1.Add("Expense Fee Schedule ID")
            xCriteriaTblColumns1.Add("{FeeScheduleExp.FSExpID}")

            xCriteriaFields1.Add("Expense Fee Schedule Status")
            xCriteriaTblColumns1.Add("{FeeScheduleExp.Status}")

            xCriteriaFields1.Add(Session("VNDRCustonLabel") & " Bill Number")
            xCriteriaTblColumns1.Add("{VendorBill.BillNumber}")

            xCriteriaFields1.Add(Session("VNDRCustonLabel") & " ID")
            xCriteriaTblColumns1.Add("{VendorBill.VendorID}")

            xCriteriaFields1.Add(Session("VNDRCustonLabel") & " Bill Approval Status")
            xCriteriaTblColumns1.Add("{VendorBill.ApprovalStatus}")

            xCriteriaFields1.Add(Session("PurchaseOrder_CustomLabel") & " Number")
            xCriteriaTblColumns1.Add("{PurchaseOrder.PONumber}")

            xCriteriaFields1.Add(Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID")
            xCriteriaTblColumns1.Add("{PurchaseOrder.VendorID}")

            xCriteriaFields1.Add(Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{PurchaseOrder.ProjectID}")

            xCriteriaFields1.Add(Session("PurchaseOrder_CustomLabel") & " Detail " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{PurchaseOrderDetail.ProjectID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " ID (PC)")
            xCriteriaTblColumns1.Add("{ProjectControl.ProjectID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ProjectJournal.ProjectID}")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ProjectJournal.EmployeeID}")

            xCriteriaFields1.Add("Journal Type")
            xCriteriaTblColumns1.Add("{ProjectJournal.JType}")

            xCriteriaFields1.Add("Retainer Invoice Number")
            xCriteriaTblColumns1.Add("{RetainerHistory.TransactionInvNum}")

            xCriteriaFields1.Add("To Do Entry Type")
            xCriteriaTblColumns1.Add("{ToDoTable.EntryType}")

            xCriteriaFields1.Add("To Do Status")
            xCriteriaTblColumns1.Add("{ToDoTable.Status}")

            xCriteriaFields1.Add("Priority")
            xCriteriaTblColumns1.Add("{ToDoTable.Priority}")

            xCriteriaFields1.Add("Work Flow Entry Type")
            xCriteriaTblColumns1.Add("{WorkFlow.EntryType}")

            xCriteriaFields1.Add("Work Flow Action")
            xCriteriaTblColumns1.Add("{WorkFlow.WorkFlowAction}")

            xCriteriaFields1.Add("Work Flow Action By")
            xCriteriaTblColumns1.Add("{WorkFlow.ActionBy}")

            xCriteriaFields1.Add("Work Flow Type")
            xCriteriaTblColumns1.Add("{WorkFlow.WorkFlowType}")

            xCriteriaFields1.Add("Transaction Type")
            xCriteriaTblColumns1.Add("{APTransactionTable.TransactionType}")

            xCriteriaFields1.Add("Reference")
            xCriteriaTblColumns1.Add("{APTransactionTable.Ref}")

            xCriteriaFields1.Add("Payee")
            xCriteriaTblColumns1.Add("{APTransactionTable.PayeeID}")

            xCriteriaFields1.Add("Payee Type")
            xCriteriaTblColumns1.Add("{APTransactionTable.PayeeType}")

            xCriteriaFields1.Add("Debit Account")
            xCriteriaTblColumns1.Add("{APTransactionDetails.DebitAccountID}")

            xCriteriaFields1.Add("Credit Account")
            xCriteriaTblColumns1.Add("{APTransactionDetails.CreditAccountID}")

            xCriteriaFields1.Add("Check Number")
            xCriteriaTblColumns1.Add("{CheckDetails.CheckNumber}")

            xCriteriaFields1.Add("To Print")
            xCriteriaTblColumns1.Add("{CheckDetails.PrintStatus}")

            xCriteriaFields1.Add("Deposit To Account")
            xCriteriaTblColumns1.Add("{Deposit.DepositToAccountID}")

            xCriteriaFields1.Add("Deposit From Account")
            xCriteriaTblColumns1.Add("{DepositDetails.DepositFromAccountID}")

            xCriteriaFields1.Add("Depositor")
            xCriteriaTblColumns1.Add("{DepositDetails.DepositorID}")

            xCriteriaFields1.Add("Depositor Type")
            xCriteriaTblColumns1.Add("{DepositDetails.DepositorType}")

            ' Exactly one of the two invoice reference entries is added, chosen by the stored
            ' setting. When gf_GetSettings returns the text "137 Method", the filter offers
            ' "Reference Number" on {TransactionTable.ReferenceNum}; any other result offers
            ' "Referral Number" on {TransactionTable.RFNumber}. The session object "cnGlobal" is
            ' cast with CType, so a value of another type makes the cast throw and the method ends
            ' in the Catch.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", "137 Method", False, "") = "137 Method" Then
                xCriteriaFields1.Add("Reference Number")
                xCriteriaTblColumns1.Add("{TransactionTable.ReferenceNum}")
            Else
                xCriteriaFields1.Add("Referral Number")
                xCriteriaTblColumns1.Add("{TransactionTable.RFNumber}")
            End If

            xCriteriaFields1.Add("PL Cash Account ID")
            xCriteriaTblColumns1.Add("{ProfitAndLossCash.AccountID}")

            xCriteriaFields1.Add("PL Cash " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ProfitAndLossCash.ProjectID}")

            xCriteriaFields1.Add("PL Cash " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ProfitAndLossCash.EmployeeID}")

            xCriteriaFields1.Add("PL Accrual Account ID")
            xCriteriaTblColumns1.Add("{ProfitAndLossAccrual.AccountID}")

            xCriteriaFields1.Add("PL Accrual " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ProfitAndLossAccrual.ProjectID}")

            xCriteriaFields1.Add("PL Accrual " & Session("gs_Employee_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{ProfitAndLossAccrual.EmployeeID}")

            xCriteriaFields1.Add("Budget " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{BudgetComparisonByActivity.ProjectID}")

            xCriteriaFields1.Add("Budget_1 " & Session("gs_Project_CusLabels_0") & " ID")
            xCriteriaTblColumns1.Add("{BudgetComparisonByEmployee.ProjectID}")

            ' From here on, date fields are also added to xAll1. The text given to xAll1 must
            ' match the label character for character, because the lookup compares whole strings;
            ' if they differ, the date field is treated as an ordinary field and lands in
            ' cmbField3 to cmbField6 instead of the date lists.
            xCriteriaFields1.Add("Allocation Start Date")
            xCriteriaTblColumns1.Add("{EmployeeProjectData.StartDate}")
            xAll1.Add("Allocation Start Date")

            xCriteriaFields1.Add("Allocation End Date")
            xCriteriaTblColumns1.Add("{EmployeeProjectData.EndDate}")
            xAll1.Add("Allocation End Date")

            xCriteriaFields1.Add("Journal Entry Date")
            xCriteriaTblColumns1.Add("{ProjectJournal.JDate}")
            xAll1.Add("Journal Entry Date")

            xCriteriaFields1.Add(Session("VNDRCustonLabel") & " Bill Date")
            xCriteriaTblColumns1.Add("{VendorBill.BillDate}")
            ' The label and its xAll1 entry are built from the same session value in consecutive
            ' statements, so they match whatever custom vendor name is stored.
            xAll1.Add(Session("VNDRCustonLabel") & " Bill Date")

            xCriteriaFields1.Add("Time Expense Date")
            xCriteriaTblColumns1.Add("{TimeExpense.TEDate}")
            xAll1.Add("Time Expense Date")

            xCriteriaFields1.Add(Session("TECustomLabel") & " Date")
            xCriteriaTblColumns1.Add("{TimeEntry.TEDate}")
            xAll1.Add(Session("TECustomLabel") & " Date")

            xCriteriaFields1.Add(Session("ELCustomLabel") & " Date")
            xCriteriaTblColumns1.Add("{ExpenseLog.ELDate}")
            xAll1.Add(Session("ELCustomLabel") & " Date")

            xCriteriaFields1.Add("Invoice Date")
            xCriteriaTblColumns1.Add("{TransactionTable.InvoiceDate}")
            xAll1.Add("Invoice Date")

            xCriteriaFields1.Add("Transaction Date")
            xCriteriaTblColumns1.Add("{TransactionTable.TransactionDate}")
            xAll1.Add("Transaction Date")

            xCriteriaFields1.Add("Payment Date")
            xCriteriaTblColumns1.Add("{Payment.PayDate}")
            xAll1.Add("Payment Date")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Start Date")
            xCriteriaTblColumns1.Add("{Project.ProjectStartDate}")
            xAll1.Add(Session("gs_Project_CusLabels_0") & " Start Date")

            xCriteriaFields1.Add(Session("gs_Project_CusLabels_0") & " Due Date")
            xCriteriaTblColumns1.Add("{Project.DueDate}")
            xAll1.Add(Session("gs_Project_CusLabels_0") & " Due Date")

            xCriteriaFields1.Add(Session("gs_Employee_CusLabels_0") & " Date Hired")
            xCriteriaTblColumns1.Add("{Employee.EmpDateHired}")
            xAll1.Add(Session("gs_Employee_CusLabels_0") & " Date Hired")

            xCriteriaFields1.Add("Retainer Invoice Date")
            xCriteriaTblColumns1.Add("{RetainerHistory.InvoiceDate}")
            xAll1.Add("Retainer Invoice Date")

            xCriteriaFields1.Add("To Do Start Date")
            xCriteriaTblColumns1.Add("{ToDoTable.StartDate}")
            xAll1.Add("To Do Start Date")

            xCriteriaFields1.Add("To Do End Date")
            xCriteriaTblColumns1.Add("{ToDoTable.EndDate}")
            xAll1.Add("To Do End Date")

            xCriteriaFields1.Add("To Do Completed Date")
            xCriteriaTblColumns1.Add("{ToDoTable.DateCompleted}")
            xAll1.Add("To Do Completed Date")

            xCriteriaFields1.Add("Work Flow Event Date")
            xCriteriaTblColumns1.Add("{WorkFlow.EventDate}")
            xAll1.Add("Work Flow Event Date")

            xCriteriaFields1.Add("AP Transaction Date")
            xCriteriaTblColumns1.Add("{APTransactionTable.TransactionDate}")
            xAll1.Add("AP Transaction Date")

            xCriteriaFields1.Add("Check Date")
            xCriteriaTblColumns1.Add("{CheckDetails.CheckDate}")
            xAll1.Add("Check Date")

            xCriteriaFields1.Add("Deposit Date")
            xCriteriaTblColumns1.Add("{Deposit.TransactionDate}")
            xAll1.Add("Deposit Date")

            xCriteriaFields1.Add("Accrual Basis Invoice Date")
            xCriteriaTblColumns1.Add("{ProfitAndLossAccrual.InvoiceDate}")
            xAll1.Add("Accrual Basis Invoice Date")

            xCriteriaFields1.Add("Cash Basis Payment Date")
            xCriteriaTblColumns1.Add("{ProfitAndLossCash.PayDate}")
            xAll1.Add("Cash Basis Payment Date")

            xCriteriaFields1.Add("Transaction Detail Date")
            xCriteriaTblColumns1.Add("{TransactionDetail.Date}")
            xAll1.Add("Transaction Detail Date")

            ' The invoice custom fields sit among the date entries but are not added to xAll1, so
            ' they go to the general lists.
            xCriteriaFields1.Add("Invoice " & Session("gs_IR_CustLabel_1"))
            xCriteriaTblColumns1.Add("{TransactionTable.Other1}")

            xCriteriaFields1.Add("Invoice " & Session("gs_IR_CustLabel_2"))
            xCriteriaTblColumns1.Add("{TransactionTable.Other2}")

            xCriteriaFields1.Add("Invoice " & Session("gs_IR_CustLabel_3"))
            xCriteriaTblColumns1.Add("{TransactionTable.Other3}")

            xCriteriaFields1.Add("Invoice " & Session("gs_IR_CustLabel_4"))
            xCriteriaTblColumns1.Add("{TransactionTable.Other4}")

            xCriteriaFields1.Add("Invoice " & Session("gs_IR_CustLabel_5"))
            xCriteriaTblColumns1.Add("{TransactionTable.Other5}")

            xCriteriaFields1.Add("Transaction Summary Date")
            xCriteriaTblColumns1.Add("{TransactionSummary.TransactionDate}")
            xAll1.Add("Transaction Summary Date")

            xCriteriaFields1.Add("Balance Sheet Date")
            xCriteriaTblColumns1.Add("{BalanceSheetCash.Date}")
            xAll1.Add("Balance Sheet Date")

            xCriteriaFields1.Add("Balance Sheet Transaction Date")
            xCriteriaTblColumns1.Add("{BalanceSheetAccrual.TransactionDate}")
            xAll1.Add("Balance Sheet Transaction Date")

            ' These create-date labels use fixed text rather than session labels, so they read the
            ' same whatever custom names the client has set.
            xCriteriaFields1.Add("Time Entry Create Date")
            xCriteriaTblColumns1.Add("{TimeEntry.CreatedOn}")
            xAll1.Add("Time Entry Create Date")

            xCriteriaFields1.Add("Expense Log Create Date")
            xCriteriaTblColumns1.Add("{ExpenseLog.CreatedOn}")
            xAll1.Add("Expense Log Create Date")

            xCriteriaFields1.Add("Time Expense Create Date")
            xCriteriaTblColumns1.Add("{TimeExpense.CreatedOn}")
            xAll1.Add("Time Expense Create Date")

            xCriteriaFields1.Add("Purchase Order Date")
            xCriteriaTblColumns1.Add("{PurchaseOrder.PODate}")
            xAll1.Add("Purchase Order Date")

            xCriteriaFields1.Add("Client Since")
            xCriteriaTblColumns1.Add("{Client.ClientSince}")
            xAll1.Add("Client Since")

            xCriteriaFields1.Add("AP Statement Date")
            xCriteriaTblColumns1.Add("{Reconciliation.StatementDate}")
            xAll1.Add("AP Statement Date")

            xCriteriaFields1.Add("PTO Request Date")
            xCriteriaTblColumns1.Add("{PTORequests.DateRequested}")
            xAll1.Add("PTO Request Date")

            xCriteriaFields1.Add("PTO Start Date")
            xCriteriaTblColumns1.Add("{PTORequests.StartDate}")
            xAll1.Add("PTO Start Date")

            xCriteriaFields1.Add("Class")
            xCriteriaTblColumns1.Add("{ClassList.ClassName}")

            ' ArrayList.BinarySearch only gives reliable answers on a list sorted with the same
            ' comparer, so this Sort must stay after the last xAll1.Add and before the
            ' distribution loop; both calls use the default comparer.
            xAll1.Sort()

            Dim xi1, xa1 As Integer
            xi1 = 0
            xa1 = 0

            ' The report is loaded only to be inspected: its Database.Tables collection drives the
            ' field matching below, and fp_CheckParametrizedReport examines it. A missing or
            ' unreadable file throws here and ends in the Catch, after the lists were cleared but
            ' before any choices are added.
            xReportDoc.Load(xReportPath)
            ' The parameter check result is kept in the hidden field hdnIsParam, so it is posted
            ' back with the page and is available on later requests.
            hdnIsParam.Value = WebSuite.mdlReports.fp_CheckParametrizedReport(xReportDoc)


            ' For each candidate field, the report's tables are searched for the table named in
            ' its reference. Fields whose table the report lacks are skipped entirely, so a report
            ' built only on Project data offers no TimeEntry or invoice filters.
            For xc = 0 To xCriteriaFields1.Count - 1
                xTable = xCriteriaTblColumns1(xc)
                For xa = 0 To xReportDoc.Database.Tables.Count - 1
                    xFound = False
                    ' The table name is cut out between the opening brace and the first dot: for
                    ' "{Project.ProjectID}", IndexOf(".") is 8, so Substring(1, 7) yields
                    ' "Project". Every reference in the table contains a dot, which this
                    ' extraction relies on.
                    If xReportDoc.Database.Tables(xa).Name = xTable.Substring(1, xTable.IndexOf(".") - 1) Then
                        xFound = True
                        Exit For
                    End If
                Next xa

                If xFound Then
                    ' BinarySearch returns a non-negative index only when the label is in the
                    ' sorted date list. Date fields go to cmbField1 and cmbField2, each with the
                    ' label as Text and the field reference as Value, and everything else goes to
                    ' the four lists handled in the Else branch.
                    If xAll1.BinarySearch(xCriteriaFields1(xc)) >= 0 Then
                        xoListItem1 = New ListItem
                        xoListItem1.Text = xCriteriaFields1(xc)
                        xoListItem1.Value = xCriteriaTblColumns1(xc)
                        cmbField1.Items.Add(xoListItem1)

                        ' A second ListItem is built instead of reusing the first because Selected
                        ' is held on the ListItem itself; one instance shared by two lists would
                        ' show a selection made in one list in the other as well.
                        xoListItem2 = New ListItem
                        xoListItem2.Text = xCriteriaFields1(xc)
                        xoListItem2.Value = xCriteriaTblColumns1(xc)
                        cmbField2.Items.Add(xoListItem2)
                    Else
                        ' xi from 0 to 3 reaches cmbField3 through cmbField6 by name through
                        ' FindControl, with a fresh ListItem for each list for the same reason as
                        ' above. If a control of that name were not found, the Add would throw and
                        ' the method would end in the Catch.
                        For xi = 0 To 3
                            Dim xDrpLst As New DropDownList
                            Dim xDdlName As String
                            Dim xoListItem0 As ListItem

                            xDdlName = "cmbField" & CStr(xi + 3)
                            xDrpLst = Me.FindControl(xDdlName)
                            xoListItem0 = New ListItem
                            xoListItem0.Text = xCriteriaFields1(xc)
                            xoListItem0.Value = xCriteriaTblColumns1(xc)
                            xDrpLst.Items.Add(xoListItem0)
                        Next xi
                    End If
                End If
            Next xc

            ' This block enables the two date lists and looks for the two dates that together
            ' allow a combined invoice/payment date choice.
            If Not cmbField1.Items Is Nothing Then
                cmbField1.Enabled = True
                cmbField2.Enabled = True
                Dim xIsLateFee As Boolean = False
                Dim xIsCheckLateFee As Boolean = False
                ' ListItem.ToString returns the item's Text, so these tests compare displayed
                ' labels. Both flags can only be set when the report contains both
                ' TransactionTable and Payment, since those are the tables behind "Invoice Date"
                ' and "Payment Date".
                For xa = 0 To cmbField1.Items.Count - 1
                    If cmbField1.Items(xa).ToString = "Invoice Date" Then
                        xIsLateFee = True
                    End If
                    If cmbField1.Items(xa).ToString = "Payment Date" Then
                        xIsCheckLateFee = True
                    End If
                Next xa

                If xIsLateFee Then
                    If xIsCheckLateFee Then
                        ' Items.Add with a string creates an item whose Text and Value are both
                        ' "Invoice/Payment Date", so this choice carries no field reference;
                        ' anything reading the selected value sees this literal text.
                        cmbField1.Items.Add("Invoice/Payment Date")
                        cmbField2.Items.Add("Invoice/Payment Date")
                    End If
                End If
            Else
                cmbField1.Enabled = False
                cmbField2.Enabled = False
            End If

            ' This check runs before the blank "None" item is appended further down, so it counts
            ' only real date choices; a report without any matching date field gets both date
            ' lists disabled.
            If cmbField1.Items.Count = 0 Then
                cmbField1.Enabled = False
                cmbField2.Enabled = False
            End If

            ' The sync option is offered only when view state names sync software. The loop probes
            ' each report table for the field named in view state "fsSyncFieldName"; a lookup that
            ' finds no such field throws, and the empty Catch moves on to the next table.
            If Not (Me.ViewState("fsSyncSoftware") = "") Then
                Dim xFieldName As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition
                For xa = 0 To xReportDoc.Database.Tables.Count
                    Try
                        xFieldName = xReportDoc.Database.Tables(xa).Fields(Me.ViewState("fsSyncFieldName"))
                        xFieldFound = True
                        Exit For
                    Catch ex As Exception
                    End Try
                Next xa

                ' When a table has that field, each of cmbField3 to cmbField6 gets an item whose
                ' Text and Value are both the software name followed by " Synced", again with a
                ' separate ListItem per list.
                If xFieldFound Then
                    For xc = 0 To 3
                        Dim xDrpLst As New DropDownList
                        Dim xDdlName As String
                        Dim xoListItem0 As ListItem

                        xDdlName = "cmbField" & CStr(xc + 3)
                        xDrpLst = Me.FindControl(xDdlName)
                        xoListItem0 = New ListItem
                        xoListItem0.Text = Me.ViewState("fsSyncSoftware") & " " & "Synced"
                        xoListItem0.Value = Me.ViewState("fsSyncSoftware") & " " & "Synced"
                        xDrpLst.Items.Add(xoListItem0)
                    Next xc
                End If

            End If

            ' Lists 1 to 6 each end with a blank choice whose Text is a single space, so it shows
            ' as empty, and whose Value is "None". It is added after all real items, so it sits at
            ' the bottom of each list.
            For xc = 1 To 6
                Dim xDrpLst As New DropDownList
                Dim xDdlName As String
                Dim xoListItem0 As ListItem

                xDdlName = "cmbField" & xc.ToString
                xDrpLst = Me.FindControl(xDdlName)
                xoListItem0 = New ListItem
                xoListItem0.Text = " "
                xoListItem0.Value = "None"
                xDrpLst.Items.Add(xoListItem0)
            Next xc

            ' Setting SelectedValue to a value absent from a non-empty DropDownList raises an
            ' ArgumentOutOfRangeException, so these assignments depend on the "None" items added
            ' just above and must stay after them.
            cmbField1.SelectedValue = "None"
            cmbField2.SelectedValue = "None"
            cmbField3.SelectedValue = "None"
            cmbField4.SelectedValue = "None"
            cmbField5.SelectedValue = "None"
            cmbField6.SelectedValue = "None"

            ' Group filters are derived from cmbField3 alone; it receives the same field items as
            ' cmbField4 to cmbField6, so it stands for all four. Each kind is matched with
            ' Contains on the item text, and its flag stops further matches after the first hit.
            If Not cmbField3.Items Is Nothing Then
                For xa = 0 To cmbField3.Items.Count - 1
                    ' With project label "Job" and a report containing EmployeeProjectData and
                    ' Project, cmbField3 lists "Allocation Job ID" before "Job ID" because of the
                    ' table order above. The first hit is therefore "Allocation Job ID", and the
                    ' value becomes "{ProjectGroup.PGID}^Allocation Job ID". With no project label
                    ' in session, the search text is just " ID", which any ID label contains.
                    If cmbField3.Items(xa).ToString.Contains(Session("gs_Project_CusLabels_0") & " ID") And blnProject = False Then
                        Dim xoListItem3 As New ListItem
                        Dim xoListItem4 As New ListItem

                        xoListItem3.Text = Session("gs_Project_CusLabels_0") & " Group"
                        ' The Value joins the group field reference and the matched item's Text
                        ' with a caret; the part after the caret is the label, not the matched
                        ' item's field reference.
                        xoListItem3.Value = "{ProjectGroup.PGID}" & "^" & cmbField3.Items(xa).ToString
                        xoListItem4.Text = Session("gs_Project_CusLabels_0") & " Group"
                        xoListItem4.Value = "{ProjectGroup.PGID}" & "^" & cmbField3.Items(xa).ToString
                        cmbField7.Items.Add(xoListItem3)
                        cmbField8.Items.Add(xoListItem4)
                        blnProject = True
                    End If
                    ' The client group is attached to the first cmbField3 label containing
                    ' "<client label> ID", which can be a project, transaction or payment client
                    ' ID as well as the plain one, depending on which tables the report has.
                    If cmbField3.Items(xa).ToString.Contains(Session("Client_CustomLabel") & " ID") And blnClient = False Then
                        Dim xoListItem3 As New ListItem
                        Dim xoListItem4 As New ListItem

                        xoListItem3.Text = Session("Client_CustomLabel") & " Group"
                        xoListItem3.Value = "{ClientGroup.CGID}" & "^" & cmbField3.Items(xa).ToString
                        xoListItem4.Text = Session("Client_CustomLabel") & " Group"
                        xoListItem4.Value = "{ClientGroup.CGID}" & "^" & cmbField3.Items(xa).ToString
                        cmbField7.Items.Add(xoListItem3)
                        cmbField8.Items.Add(xoListItem4)
                        blnClient = True
                    End If
                    If cmbField3.Items(xa).ToString.Contains(Session("gs_Employee_CusLabels_0") & " ID") And blnEmployee = False Then
                        Dim xoListItem3 As New ListItem
                        Dim xoListItem4 As New ListItem

                        xoListItem3.Text = Session("gs_Employee_CusLabels_0") & " Group"
                        xoListItem3.Value = "{EmployeeGroup.EGID}" & "^" & cmbField3.Items(xa).ToString
                        xoListItem4.Text = Session("gs_Employee_CusLabels_0") & " Group"
                        xoListItem4.Value = "{EmployeeGroup.EGID}" & "^" & cmbField3.Items(xa).ToString
                        cmbField7.Items.Add(xoListItem3)
                        cmbField8.Items.Add(xoListItem4)
                        blnEmployee = True
                    End If
                    ' The vendor group uses blnCheckLastFG3 as its once-only flag, in the same way
                    ' the other kinds use their own named flags.
                    If cmbField3.Items(xa).ToString.Contains(Session("VNDRCustonLabel") & " ID") And blnCheckLastFG3 = False Then
                        Dim xoListItem3 As New ListItem
                        Dim xoListItem4 As New ListItem

                        xoListItem3.Text = Session("VNDRCustonLabel") & " Group"
                        xoListItem3.Value = "{VendorGroup.XGID}" & "^" & cmbField3.Items(xa).ToString
                        xoListItem4.Text = Session("VNDRCustonLabel") & " Group"
                        xoListItem4.Value = "{VendorGroup.XGID}" & "^" & cmbField3.Items(xa).ToString
                        cmbField7.Items.Add(xoListItem3)
                        cmbField8.Items.Add(xoListItem4)
                        blnCheckLastFG3 = True
                    End If
                    If cmbField3.Items(xa).ToString.Contains(Session("Activity_CustomLabel") & " ID") And blnActivity = False Then
                        Dim xoListItem3 As New ListItem
                        Dim xoListItem4 As New ListItem

                        xoListItem3.Text = Session("Activity_CustomLabel") & " Group"
                        xoListItem3.Value = "{ActivityGroup.AGID}" & "^" & cmbField3.Items(xa).ToString
                        xoListItem4.Text = Session("Activity_CustomLabel") & " Group"
                        xoListItem4.Value = "{ActivityGroup.AGID}" & "^" & cmbField3.Items(xa).ToString
                        cmbField7.Items.Add(xoListItem3)
                        cmbField8.Items.Add(xoListItem4)
                        blnActivity = True
                    End If
                    ' Expense log labels such as "<log label> <expense label> ID" also contain the
                    ' searched text, so the expense group can attach to them when they come first.
                    If cmbField3.Items(xa).ToString.Contains(Session("EC_CustomLabel") & " ID") And blnExpense = False Then
                        Dim xoListItem3 As New ListItem
                        Dim xoListItem4 As New ListItem

                        xoListItem3.Text = Session("EC_CustomLabel") & " Group"
                        xoListItem3.Value = "{ExpenseGroup.XGID}" & "^" & cmbField3.Items(xa).ToString
                        xoListItem4.Text = Session("EC_CustomLabel") & " Group"
                        xoListItem4.Value = "{ExpenseGroup.XGID}" & "^" & cmbField3.Items(xa).ToString
                        cmbField7.Items.Add(xoListItem3)
                        cmbField8.Items.Add(xoListItem4)
                        blnExpense = True
                    End If

                Next xa
                ' Lists 7 and 8 get the same blank "None" item after the group items, and it is
                ' selected. When no ID field matched, this blank item is the only choice in both
                ' lists.
                For xc = 7 To 8
                    Dim xDrpLst As New DropDownList
                    Dim xDdlName As String
                    Dim xoListItem0 As ListItem

                    xDdlName = "cmbField" & xc.ToString
                    xDrpLst = Me.FindControl(xDdlName)
                    xoListItem0 = New ListItem
                    xoListItem0.Text = " "
                    xoListItem0.Value = "None"
                    xDrpLst.Items.Add(xoListItem0)
                Next xc

                cmbField7.SelectedValue = "None"
                cmbField8.SelectedValue = "None"
            Else
                cmbField7.DataSource = Nothing
                cmbField8.DataSource = Nothing

            End If

        Catch ex As Exception
            ' Any failure ends here, for example an unreadable report path, a failed cast of the
            ' connection, or a control name that FindControl does not resolve. The user sees the
            ' exception message in an alert panel, and the lists keep whatever items were added
            ' before the failure.
            Alert.Show("The report filters could not be loaded: " & ex.Message, "alert", False, "MID", "Alert Panel")
        Finally
            ' This runs on every path, including the early Exit Sub and an exception. The
            ' report document is closed and disposed, and the wait panel is hidden, however the
            ' method ends.
            xReportDoc.Close()
            xReportDoc.Dispose()

            ' Setting the lists to Nothing only drops these local references; the lists themselves
            ' are not otherwise cleaned up.
            xCriteriaFields1 = Nothing
            xCriteriaTblColumns1 = Nothing
            xAll1 = Nothing

            'Hide Wait Panel
            BQJavaScriptGlobalLib.HideWaitPanel()
        End Try
    End Sub

#End Region
End Class
