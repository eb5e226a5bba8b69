' Reassigns a project's rows from one class or account to another by building UPDATE statements as
' text and running them through gf_ExecuteQuery on the session connection "cnGlobal". The session
' value "gs_DataProvider" chooses the dialect: "SQL" gets quoted date literals and UPDATE…FROM
' joins, and any other value gets #date# literals and UPDATE…INNER JOIN…SET. Each updater matches
' rows whose column equals the old value or is NULL, stamps LastUpdated with the current UTC time
' through MakeUSDATE, and hands any exception to gp_ExceptionHandler instead of rethrowing it. Two
' wrappers open the session connection if it is closed and pass orphan-record account creation to
' a BQAccounting object from fp_IntializeAccountingDll. A ProjectControl lookup, a sync-app URL
' builder and the module's shared enums complete the file.
Option Strict Off
Option Explicit On
Imports system.Collections.Generic
Imports BQTimeLock2015Netx64
Imports BQTimeLock2015Netx64.TimeLock
Imports System.ComponentModel
Imports System.Web
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.Page
Imports System.Web.UI
Imports MeldaZa.BQAccounting
Partial Public Module mdlGProc

    ''' <summary>
    ''' Moves a project's TimeEntry and ExpenseLog rows, and unless pBQMsgResult is "Un-Billed" also
    ''' its TransactionTable and ManInvDetail rows, from oldClassID (or no class) to ClassID.
    ''' "Billed" limits time and expense rows to status 'P', "Un-Billed" limits them to 'N' or NULL,
    ''' and any other value applies no status filter.
    ''' </summary>
    Sub gp_UpdateProjectClassID(projectID As String, ClassID As String, pBQMsgResult As String, oldClassID As String)
        Dim lSQLQuery As String
        Dim lAppendSQLQuery As String
        Dim lAppendSQLELQuery As String
        Dim lAppendSQLLastUpdated As String

        Try
            lSQLQuery = ""
            lAppendSQLQuery = ""
            lAppendSQLELQuery = ""
            lAppendSQLLastUpdated = ""

            'Update Time Entry
            lSQLQuery = "UPDATE TimeEntry SET "
            ' An empty ClassID clears the column to NULL instead of going through
            ' gf_AppendSQLUpdateString. The resulting SET fragment is reused by every later
            ' statement.
            If ClassID = String.Empty Then
                lAppendSQLQuery = " ClassID = NULL "
            Else
                ' The helper's output serves both as the SET assignment here and as an equality
                ' test in the WHERE clauses below, where it is given oldClassID.
                lAppendSQLQuery = gf_AppendSQLUpdateString("ClassID", ClassID, "guid", System.Web.HttpContext.Current.Session("gs_DataProvider"))
            End If

            ' ToUpper makes the provider check case-insensitive. Any value other than "SQL" takes
            ' the #…# date form.
            If Web.HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                lAppendSQLLastUpdated = " , LastUpdated ='" & MakeUSDATE(Now.ToUniversalTime, True) & "' "
            Else
                lAppendSQLLastUpdated = " , LastUpdated = #" & MakeUSDATE(Now.ToUniversalTime, True) & "# "
            End If

            ' The OR ClassID IS NULL branch lets rows that never had a class pick up the new one
            ' along with rows on the old class.
            lSQLQuery = lSQLQuery & lAppendSQLQuery & lAppendSQLLastUpdated & " WHERE ProjectID = '" & Replace(projectID, "'", "''") & "' AND (" _
                   & gf_AppendSQLUpdateString("ClassID", oldClassID, "guid", System.Web.HttpContext.Current.Session("gs_DataProvider")) & " OR ClassID IS NULL)  "

            'Billed
            If pBQMsgResult = "Billed" Then
                ' The bill-status filter is appended after the closing parenthesis. The matching
                ' ELBilled filter is also built here and reused for ExpenseLog.
                lSQLQuery = lSQLQuery & " AND " & "  TEBillStatus='P'" & " "
                lAppendSQLELQuery = "AND " & "ELBilled" & " = 'P' "
            ElseIf pBQMsgResult = "Un-Billed" Then
                lSQLQuery = lSQLQuery & " AND " & "  (TEBillStatus='N' OR " & " TEBillStatus IS NULL" & ") "
                lAppendSQLELQuery = " AND " & "  (ELBilled" & "='N' OR " & " ELBilled" & " IS NULL) "
            End If

            ' Each statement runs as soon as it is built. If a later one throws, the catch skips
            ' the rest, and updates already executed are not rolled back here.
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lSQLQuery)

            'Update Expense Log
            lSQLQuery = "UPDATE ExpenseLog SET " & lAppendSQLQuery & lAppendSQLLastUpdated & " WHERE ProjectID = '" & Replace(projectID, "'", "''") & "'" & lAppendSQLELQuery & " AND (" _
                  & gf_AppendSQLUpdateString("ClassID", oldClassID, "guid", System.Web.HttpContext.Current.Session("gs_DataProvider")) & " OR ClassID IS NULL)  "
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lSQLQuery)

            ' This substitution happens only after the TimeEntry and ExpenseLog statements have
            ' run. It means the New Guid call in the non-SQL ManInvDetail branch gets a parseable
            ' string instead of throwing on an empty one.
            If oldClassID = String.Empty Then
                Dim myUID As Guid = Guid.Empty
                oldClassID = myUID.ToString
            End If

            'Update Transaction Table
            If pBQMsgResult <> "Un-Billed" Then
                ' Only "Un-Billed" skips this block. "Billed" and every other value update the
                ' transaction and manual-invoice rows.
                lSQLQuery = "UPDATE TransactionTable SET " & lAppendSQLQuery & lAppendSQLLastUpdated & " WHERE ProjectID = '" & Replace(projectID, "'", "''") & "' AND (" _
                    & gf_AppendSQLUpdateString("ClassID", oldClassID, "guid", System.Web.HttpContext.Current.Session("gs_DataProvider")) & " OR ClassID IS NULL)  "
                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lSQLQuery)

                'Update Man Inv Detail
                If Web.HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                    ' Trim drops the fragment's leading space so the alias attaches directly, e.g.
                    ' " ClassID = NULL " becomes "m.ClassID = NULL".
                    lSQLQuery = " UPDATE m SET m." & lAppendSQLQuery.Trim & " , m.LastUpdated ='" & MakeUSDATE(Now.ToUniversalTime, True) & "' "
                    lSQLQuery = lSQLQuery & " FROM ManInvDetail m INNER JOIN TransactionTable t on m.TransactionID = t.TransactionID "
                    lSQLQuery = lSQLQuery & " WHERE t.ProjectID='" & Replace(projectID, "'", "''") & "' AND  "
                    ' Here the old class is compared as a plain quoted string, not through
                    ' gf_AppendSQLUpdateString.
                    lSQLQuery = lSQLQuery & " (m.ClassID ='" & Replace(oldClassID, "'", "''") & "' OR m.ClassID IS NULL)"
                Else
                    ' This dialect places the join before SET and qualifies the columns with the
                    ' table name instead of an alias.
                    lSQLQuery = " UPDATE ManInvDetail INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID SET ManInvDetail." & lAppendSQLQuery.Trim & ", ManInvDetail.LastUpdated = #" & MakeUSDATE(Now.ToUniversalTime, True) & "#"
                    lSQLQuery = lSQLQuery & " WHERE TransactionTable.ProjectID ='" & Replace(projectID, "'", "''") & "' AND "
                    ' The value is built in {guid {…}} form by parsing oldClassID. A non-GUID
                    ' value throws here and lands in the catch, so ManInvDetail is left unchanged.
                    lSQLQuery = lSQLQuery & "( ManInvDetail.ClassID = {guid {" & New Guid(oldClassID).ToString() & "}} OR ManInvDetail.ClassID IS NULL)"
                End If

                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lSQLQuery)
            End If
        Catch ex As Exception
            ' The routine returns normally whether or not it failed, so callers cannot tell
            ' success from failure by the return.
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Reassigns ARAccountID on a project's TransactionTable rows. An empty new value, or a null or
    ''' blank old value, falls back to cARAccount.
    ''' </summary>
    Sub gp_UpdateARAccountID(projectID As String, ARAccountID As String, pBQMsgResult As String, OldARAccountID As String)
        Dim lSQLQuery As String
        Dim lAppendSQLQuery As String
        Dim lAppendSQLELQuery As String
        Dim lAppendSQLLastUpdated As String

        Try
            lSQLQuery = ""
            lAppendSQLQuery = ""
            lAppendSQLELQuery = ""
            lAppendSQLLastUpdated = ""

            lSQLQuery = "UPDATE TransactionTable SET "
            ' Only an exactly empty new value is replaced. The old-value check below also treats
            ' null and whitespace as missing.
            If ARAccountID = String.Empty Then
                lAppendSQLQuery = " ARAccountID ='" & cARAccount & "'"
            Else
                lAppendSQLQuery = " ARAccountID = '" & Replace(ARAccountID, "'", "''") & "'"
            End If

            If Web.HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                lAppendSQLLastUpdated = " , LastUpdated ='" & MakeUSDATE(Now.ToUniversalTime, True) & "' "
            Else
                lAppendSQLLastUpdated = " , LastUpdated = #" & MakeUSDATE(Now.ToUniversalTime, True) & "# "
            End If

            If String.IsNullOrWhiteSpace(OldARAccountID) Then
                OldARAccountID = cARAccount
            End If

            ' Example: OldARAccountID "" and ARAccountID "A1" set ARAccountID='A1' on rows whose
            ' value is cARAccount or NULL.
            lSQLQuery = lSQLQuery & lAppendSQLQuery & lAppendSQLLastUpdated & " WHERE ProjectID = '" & Replace(projectID, "'", "''") & "' AND (ARAccountID = '" _
                   & Replace(OldARAccountID, "'", "''") & "' OR ARAccountID IS NULL)  "
            'Update Transaction Table

            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lSQLQuery)

        Catch ex As Exception
            ' Errors are reported and swallowed, so the routine returns normally either way.
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the AR routine, applied to IncomeAccountID with
    ''' ccDefaultRetainerLiabilityAccount as the fallback for both the new and the old value.
    ''' </summary>
    Sub gp_UpdateProjectLiabilityAccount(ByRef projectID As String, AccountID As String, pBQMsgResult As String, oldAccountId As String)
        Dim lSQLQuery As String
        Dim lAppendSQLQuery As String
        Dim lAppendSQLLastUpdated As String
        Try

            ' Both locals are assigned on every path before use, so no blank initialisation
            ' precedes them.
            If Web.HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                lAppendSQLLastUpdated = " , LastUpdated ='" & MakeUSDATE(Now.ToUniversalTime, True) & "' "
            Else
                lAppendSQLLastUpdated = " , LastUpdated = #" & MakeUSDATE(Now.ToUniversalTime, True) & "# "
            End If

            If AccountID = String.Empty Then
                lAppendSQLQuery = " IncomeAccountID = '" & ccDefaultRetainerLiabilityAccount & "'"
            Else
                lAppendSQLQuery = " IncomeAccountID = '" & Replace(AccountID, "'", "''") & "'"
            End If

            ' Example: a blank old value and AccountID "L9" set IncomeAccountID='L9' where it
            ' currently equals the default liability account or is NULL.
            If String.IsNullOrWhiteSpace(oldAccountId) Then
                oldAccountId = ccDefaultRetainerLiabilityAccount
            End If
            ' Unlike the class routine, this runs one statement on TransactionTable only and
            ' ignores pBQMsgResult.
            lSQLQuery = " UPDATE TransactionTable SET " & lAppendSQLQuery & lAppendSQLLastUpdated & " WHERE ProjectID='" & Replace(projectID, "'", "''") & "' AND (IncomeAccountID ='" & Replace(oldAccountId, "'", "''") & "' OR IncomeAccountID IS NULL) "
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lSQLQuery)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub


    ''' <summary>
    ''' Opens the session connection if it is closed, then passes both arguments unchanged to
    ''' BQAccounting. An empty pProjectID is forwarded as is.
    ''' </summary>
    Sub gp_CreateAccountInforForOrphanInvoicesPayments(Optional pProjectID As String = "", Optional pSetDefaults As Boolean = False)
        'Open cnn
        If CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
        Dim lBQAcc As MeldaZa.BQAccounting.BQAccounting
        lBQAcc = fp_IntializeAccountingDll()
        Try
            lBQAcc.CreateAccountInforForOrphanInvoicesPayments(pProjectID, pSetDefaults)
        Finally
            ' Finally disposes the accounting object even when the call throws. There is no Catch,
            ' so unlike the update routines the exception reaches the caller.
            lBQAcc.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same open-call-dispose sequence as the invoice and payment wrapper, with only the project id
    ''' passed on.
    ''' </summary>
    Sub gp_CreateAccountInforForOrphanVBs(Optional pProjectID As String = "")
        'Open cnn
        If CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
        Dim lBQAcc As MeldaZa.BQAccounting.BQAccounting
        lBQAcc = fp_IntializeAccountingDll()
        Try
            lBQAcc.CreateAccountInforForOrphanVBs(pProjectID)
        Finally
            lBQAcc.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ProjectControlID of the row matching project, control type and control id. It
    ''' returns "" when no row is found or when an error occurs.
    ''' </summary>
    Public Function gf_IsControlExistsInPC(controlID As String, projectID As String, ByRef controlType As BQENUMS.BQWS_ProjectControlType) As String
        Try

            Dim lSQL As String
            Dim Result As String
            lSQL = "Select ProjectControlID FROM  ProjectControl WHERE ("
            lSQL = lSQL & "ProjectID='" & Replace(projectID, "'", "''") & "' "
            ' VB's & turns the enum into its underlying number, so the clause compares ControlType
            ' with an integer.
            lSQL = lSQL & "AND ControlType=" & controlType & " "
            lSQL = lSQL & "AND ControlID='" & Replace(controlID, "'", "''") & "');"
            Result = gf_ExecuteQueryScalar(lSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
            ' A result other than "" is returned as found. Anything equal to "" falls through to
            ' the empty return.
            If Result <> "" Then

                gf_IsControlExistsInPC = Result
            Else
                gf_IsControlExistsInPC = ""
            End If
            ' Exit Function returns the value already assigned to the function name. The trailing
            ' Return "" is reached only after the Catch.
            Exit Function
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' SecurityTable module IDs, as the pages pass them to gf_GetSecuritySettings (time entry 8,
    ''' expense log 10, invoice review 4, global settings 20).
    ''' </summary>
    Enum ModuleEnum
        icInvoice = 4
        icTimecard = 8
        icExpense = 10
        icSystemSetting = 20
    End Enum

    ''' <summary>
    ''' Members take implicit values 0, 1, 2… in declaration order, and each carries a Description
    ''' string. Some strings repeat (TimeEntry and ExpenseLog both carry "43"), so a Description
    ''' cannot be traced back to a single member.
    ''' </summary>
    Enum SecurityModuleID
        <Description("74")>
        Main
        <Description("12")>
        Activity
        <Description("7")>
        BillingSchedule
        <Description("3")>
        ArchiveRestore
        <Description("13")>
        BillingFunction
        <Description("10")>
        Budget
        <Description("17")>
        Client
        <Description("2")>
        Company
        <Description("43")>
        TimeEntry
        <Description("14")>
        Employee
        <Description("43")>
        ExpenseLog
        <Description("7")>
        ServiceFeeSchedule
        <Description("7")>
        ExpenseFeeSchedule
        <Description("20")>
        InvoiceReview
        <Description("11")>
        Payment
        <Description("2")>
        UserPreferences
        <Description("19")>
        Project
        <Description("14")>
        StandardReports
        <Description("5")>
        CustomReports
        <Description("10")>
        ReportCenter
        <Description("4")>
        GlobalSettings
        <Description("12")>
        Expense
        <Description("9")>
        UtilitiesMenu
        <Description("11")>
        Timer
        <Description("2")>
        Import
        <Description("2")>
        Export
        <Description("2")>
        Reminder
        <Description("20")>
        Find
        <Description("5")>
        Security
        <Description("15")>
        Vendor
        <Description("2")>
        CustomLabels
        <Description("5")>
        ProjectControl
        <Description("6")>
        Integration
        <Description("10")>
        Estimate
        <Description("5")>
        DocumentManagement
        <Description("3")>
        LogViewer
        <Description("5")>
        CurrencyMultiplier
        <Description("3")>
        Message
        <Description("5")>
        Terms
        <Description("2")>
        RetainerHistory
        <Description("6")>
        AutoComplete
        <Description("6")>
        CreditMemo
        <Description("5")>
        ProjectJournal
        <Description("10")>
        Navigators
        <Description("12")>
        PurchaseOrder
        <Description("5")>
        ChartOfAccounts
        <Description("12")>
        VendorBill
        <Description("18")>
        Dashboard
        <Description("5")>
        ProjectJournalCategory
        <Description("6")>
        PersonalTimeOff
        <Description("10")>
        Reviewer
        <Description("4")>
        Attachments
        <Description("7")>
        Assign
        <Description("4")>
        MemorizedInvoices
        <Description("11")>
        AllocationAndForecasting
        <Description("5")>
        ToDoTasks
        <Description("3")>
        Workflow
        <Description("4")>
        Deposits
        <Description("3")>
        PayVendorBills
        <Description("5")>
        WriteChecks
        <Description("4")>
        TransferFunds
        <Description("6")>
        GeneralJournal
        <Description("5")>
        AccountsPayable
        <Description("4")>
        AccountsReceivable
        <Description("5")>
        AccountJournal
        <Description("5")>
        BankAccountJournal
        <Description("4")>
        CreditCard
        <Description("4")>
        CreditCardPayment
        <Description("4")>
        EnterCredits
        <Description("3")>
        PrintChecks
        <Description("4")>
        Reconcile
        <Description("4")>
        ProjectCenter
        <Description("3")>
        Collections
        <Description("3")>
        OvertimeCalculator
        <Description("4")>
        Classes
    End Enum
    ''' <summary>
    ''' Every screen except All has the same number as the matching enTables member (for example
    ''' TimeEntry 8, ExpenseLog 7, Budget 18). All is 0 here but 13 in enTables, so casting it gives
    ''' enTables.Employees.
    ''' </summary>
    Enum enWorkFlowScreens
        All = 0
        TimeEntry = 8
        ExpenseLog = 7
        VendorBill = 11
        Purchase_Order = 15
        Invoices = 9
        PTO = 16
        Estimates = 12
        Budget = 18
    End Enum
    ''' <summary>
    ''' The numbers match the first six ApprovalTypes members (UnSubmit 0 through UnApprove 5).
    ''' </summary>
    Enum enWorkFlowAction
        UnSubmit = 0
        Submit = 1
        Approve = 2
        Forward = 3
        Reject = 4
        UnApprove = 5
    End Enum

    ''' <summary>
    ''' The numbering is shared with enWorkFlowScreens for workflow entities. All = 13 sits between
    ''' the entity values rather than at either end.
    ''' </summary>
    Enum enTables
        Employees = 0
        Vendors = 1
        Clients = 2
        Projects = 3
        Activities = 4
        ExpenseCodes = 5
        Accounts = 6
        ExpenseLog = 7
        TimeEntries = 8
        Invoices = 9
        Payments = 10
        VendorBill = 11
        Estimates = 12
        All = 13
        CreditMemo = 14
        Purchase_Order = 15
        PTO = 16
        General = 17
        Budget = 18
    End Enum
    ''' <summary>
    ''' Builds the sync-app address only when the session Mode is "HOST", and returns an empty
    ''' string otherwise. The address is the request scheme, "://", the authority, the trimmed
    ''' application path, then "/QBOnlineSyncApp/".
    ''' </summary>
    Public Function gf_GetQBOnlineAppURL() As String
        Dim sApp As String = String.Empty
        If (Web.HttpContext.Current.Session("Mode") = "HOST") Then
            Dim request As HttpRequest = HttpContext.Current.Request
            Dim appUrl As String = HttpRuntime.AppDomainAppVirtualPath

            ' If(…) guards against a Nothing virtual path. TrimEnd turns a root path "/" into ""
            ' so the result has no double slash before the suffix.
            appUrl = If(appUrl, String.Empty).TrimEnd("/"c)

            Dim baseUrl As String = String.Format("{0}://{1}{2}", request.Url.Scheme, request.Url.Authority, appUrl)
            sApp = baseUrl & "/QBOnlineSyncApp/"
        End If
        Return sApp
    End Function
    Enum NotificationType
        Allocation = 0
        Invoice = 1
    End Enum
    ''' <summary>
    ''' These values differ from enTables for the same entity (ExpenseLog is 1 here and 7 there), so
    ''' values cannot be cast between the two enums.
    ''' </summary>
    Enum FileAttachmentEntryType
        None = 0
        ExpenseLog = 1
        TimeEntry = 2
        Project = 3
        Client = 4
        Vendor = 5
        Employee = 6
        VendorBill = 7
        Purchase_Order = 8
        Invoice = 9
        Payment = 10
        ServiceFeeSchedule = 11
        ExpenseFeeSchedule = 12
        Budget = 13
        Estimate = 14
        ClientContact = 15
        Messaging = 16
        ProjectJournal = 17
        PTO = 18
        Activity = 19
        Expense = 20
        CustomReport = 21
        CustomInvoice = 22
    End Enum
    Enum VendorType
        Vendor = 0
        Contract_Employee = 1
        Outside_Consultant = 2
    End Enum
    ''' <summary>
    ''' Several names share a count (Company, Client, Employee, Vendor and InvoiceReview are all 5),
    ''' so turning a count back into a name does not identify which entity it belongs to.
    ''' </summary>
    Enum enCustomFieldCount
        Company = 5
        Activity = 6
        Expense = 6
        Project = 7
        Client = 5
        ClientContact = 3
        Employee = 5
        Vendor = 5
        Budget = 3
        Estimate = 3
        TimeEntry = 6
        ExpenseLog = 6
        InvoiceReview = 5
    End Enum
    ''' <summary>
    ''' UNSUBMIT is declared out of order but keeps its explicit 0. UnBilled has no value of its own
    ''' and follows Billed as 9, and 6 and 7 are unused.
    ''' </summary>
    Enum ApprovalTypes
        SUBMIT = 1
        APPROVE = 2
        FORWARD = 3
        REJECT = 4
        UNSUBMIT = 0
        UNAPPROVE = 5
        Billed = 8
        UnBilled
    End Enum
End Module
