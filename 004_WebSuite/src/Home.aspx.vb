Imports System.Globalization
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Home dashboard page for the signed-in user. On the first request it checks that the session's
''' stored ID matches the live session, works out reminder, message and invoice-review permissions
''' into Session flags, sends a project due-date notification at most once per day, and builds the
''' TN1 tree of records waiting for this user's action: submitted and rejected time, expenses,
''' purchase orders, invoices, budgets and estimates. Each tree node packs its data into its Value
''' as fields joined by Chr(254), such as record ID, owner, first and last date, type tag and
''' invoice number. TN1_SelectedNodeChanged splits that Value again, writes the Session filter keys
''' the target screen reads, and emits a script that points the parent frame at wbFrmMain.aspx with
''' a pageName. Other members build HTML summaries of hours and costs, reminders and unread messages
''' into labels, and count memorized invoices that are due so a popup list can be opened.
''' </summary>
Public Class Home
    Inherits BasePage

#Region "Page Load, Page Render and screen intialization "
    ''' <summary>
    ''' The permission routines must run before the label checks further down, because those checks
    ''' read the Session flags that the routines write. The tree is filled last, once the
    ''' invoice-review flag has been settled.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Order of Function Calls 
        '1. getUserReminderSecurity
        '2. getUserMessageSecurity
        '3. CheckForNotifications
        '4. FillTreeNode

        'Force authentication
        If Session("ID") <> Session.SessionID Then

            ' Session("ID") is compared with the live SessionID. When a session has timed out or
            ' been replaced, the stored ID is missing or different, so the page shows the timeout
            ' text instead of the dashboard.
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the request at this point. None of the dashboard set-up below and
            ' no later page event handler runs for a session that failed the check.
            Response.End()
        End If

        ' The permissions, notification and tree are built only on the first GET. On a postback,
        ' such as a tree click, the Session flags set here and the node state that the TreeView
        ' keeps between requests are reused.
        If Not IsPostBack Then

            ' Sets giReminder_AllowRead, giReminder_AllowDelete and AllowReminders_EmpVen. The
            ' reminder label check below reads all three.
            fp_getUserReminderSecurity()

            ' Sets giMS_AllowRead, giMS_AllowSend and giMS_AllowDelete. Only giMS_AllowRead is
            ' used on this page, by the message label check.
            fp_getUserMessageSecurity()

            ' Runs at most once per calendar day within a session, because of the NotifiedDate
            ' gate at the top of the routine.
            fp_CheckForNotifications()

            gp_MessageAlert(6, Page, True)

            ' If the screen is accessed by clicking on 'Copy' of an existing Invoice
            ' Employee or vendor control will be skipped, by setting the flag as TRUE
            Session("giIR_SkipEmployeeControl") = True
            ' The security lookup runs only when security is on and the user is not SUPERVISOR. In
            ' every other case giIR_SkipEmployeeControl keeps the True written on the line above.
            ' Because And is not short-circuiting, both Session reads are always evaluated.
            If HttpContext.Current.Session("gb_SecurityOn") = True _
                    And HttpContext.Current.Session("gs_UserID") & "" <> "SUPERVISOR" Then
                'If 'Security' on, then call the function to check the security settings that determine whether Skip EmpManager should be displayed
                '7301
                fp_GetIRSecurity(Session("gs_UserID") & "")
            End If


            'Set the labels
            If Session("MainSecurity_Reminder") = False Or Session("giReminder_AllowRead") = False Or Session("AllowReminders_EmpVen") = False Then
                ' Any one of the three reminder flags being False is enough to replace the
                ' reminder area with a permission message. The label receives raw HTML.
                lblReminderContent.Text = "<br><br><center><b>You do not have permission to view reminders</b></center>"
            End If
            ' Messages need both the main message security flag and the read flag. If either is
            ' False, the message area shows the permission text instead.
            If Session("MainSecurity_Message") = False Or Session("giMS_AllowRead") = False Then
                lblMessagesContent.Text = "<br><br><center><b>You do not have permission to view messages</b></center>"
            End If
            ' The tree is built whatever the permission outcome. Each section inside makes TN1
            ' visible only if its query returns rows.
            fp_FillTreeNode()

        End If


    End Sub

#Region "Check for Notification"
    ''' <summary>
    ''' if any event need to notify the user, 
    ''' notification will be show in Pending Notification
    ''' </summary>
    ''' <remarks></remarks>
    Sub fp_CheckForNotifications()

        ' NotifiedDate in Session limits the due-date check to once per day. The first call in a
        ' session stores today and carries on. A stored date equal to today exits at once, and any
        ' other stored date falls through to the check.
        If Session("NotifiedDate") Is Nothing Then
            Session("NotifiedDate") = Now.Date
        ElseIf DateDiff(DateInterval.Day, CDate(Session("NotifiedDate")), Now.Date) = 0 Then
            Exit Sub
        End If

        Dim lsCurrDate As String
        Dim lsNoOfDays As String
        Dim lsSelData As String
        Dim larrTo() As String
        Dim lstrSQL As String
        ' Any failure in the settings lookups, query or date conversions is swallowed by the empty
        ' Catch, and no notification is sent.
        Try
            'Find out whether project due dates need to be notified out
            If gf_GetSettings(Session("cnGlobal"), "NOTIFY_PROJECT_DUE_DATE", "0", True, Session("gs_UserID") & "".ToUpper) Then
                'Find out in how many days the projects due should be notified
                lsNoOfDays = gf_GetSettings(Session("cnGlobal"), "NOTIFY_PROJECT_DUE_DATE_DAYS", "7", True, Session("gs_UserID") & "".ToUpper)
                'Derive the date after n days so that projects which would be due after n days can be shown to the user
                lsCurrDate = Format(Now.AddDays(CDbl(lsNoOfDays)), "Short Date")

                'Form the SQL
                lstrSQL = "SELECT Count(ProjectID) "
                ' The count can be narrowed twice: first by the EmployeeControl join added below,
                ' then by the WHERE clause on due date, status and the project's own EmployeeID.
                lstrSQL &= " FROM Project "
                ' Count the Projects based on the security settings
                If (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" _
                  AndAlso (Session("gb_SecurityOn") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Project, ProjectModuleIDs.MiscExpensesEmployeeControl) = 0) Then
                    ' The join keeps only projects listed in EmployeeControl with ControlType 1
                    ' for this user. It is added only when security is on, the user is not
                    ' SUPERVISOR and the single security setting for MiscExpensesEmployeeControl
                    ' is 0.
                    lstrSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & Session("gs_UserID") & "') EC "
                    lstrSQL &= " ON Project.ProjectID = EC.ControlID "
                End If

                ' The date literal depends on the provider. "SQL" gets a quoted ISO date from
                ' gf_ConvertDateToISOFormat, and any other provider gets a #...# literal built by
                ' MakeUSDATE.
                Select Case Session("gs_DataProvider").ToUpper
                    Case "SQL"
                        ' Worked example: if NOTIFY_PROJECT_DUE_DATE_DAYS gives "7" and today is
                        ' 10 March, lsCurrDate is 17 March. The count then takes every project due
                        ' on or before 17 March, overdue ones included, that is not Canceled,
                        ' Inactive or Completed.
                        lstrSQL = lstrSQL & " WHERE (DueDate<='" & gf_ConvertDateToISOFormat(CDate(lsCurrDate)) & "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed')"
                    Case Else
                        lstrSQL = lstrSQL & " WHERE (DueDate<=#" & MakeUSDATE(CDate(lsCurrDate), False) & "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed')"
                End Select
                ' This is ANDed after the parenthesised date and status test, so only projects
                ' whose EmployeeID is the current user are counted.
                lstrSQL += " AND Project.EmployeeID = '" & Session("gs_UserID") & "'"
                lstrSQL &= " ;"

                ' The scalar comes back as a string. An empty string means no value, and that case
                ' sends nothing.
                lsSelData = gf_ExecuteQueryScalar(lstrSQL, Session("cnGlobal"))
                If lsSelData <> "" Then
                    If CInt(lsSelData) > 0 Then
                        ' The recipient list holds only the current user, who is also passed as
                        ' the sender of the "PROJECT DUE DATE" notification.
                        larrTo = New String() {Session("gs_UserID")}
                        Call gf_SendNotification(Page, larrTo, Session("gs_UserID"), "PROJECT DUE DATE", Session("cnGlobal"), "", Nothing)
                    End If
                End If
            End If

        Catch ex As Exception
            'Some exception happened
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Handles clicks on TN1. Top-level category nodes carry bare tags (TE, EL, IR, RTE, REL, PO,
    ''' BU, ES) and are ignored by the first test. Group nodes carry "ID&lt;Chr(254)&gt;tag". Record
    ''' nodes carry Chr(254)-joined fields: field 0 is the record or project ID, 2 and 3 are dates,
    ''' 4 is the type tag, and for invoices 5 is the invoice number. Each route ends by writing
    ''' Session filter keys and registering a script that navigates the parent frame.
    ''' </summary>
    Protected Sub TN1_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TN1.SelectedNodeChanged
        ' This event occurs when:
        '1. Dashboard link is clicked

        'first check if user click on group of record, ignore
        If TN1.SelectedNode.Value = "TE" Or TN1.SelectedNode.Value = "EL" Or TN1.SelectedNode.Value = "IR" Or TN1.SelectedNode.Value = "RTE" Or TN1.SelectedNode.Value = "REL" Or TN1.SelectedNode.Value = "PO" Or TN1.SelectedNode.Value = "BU" Or TN1.SelectedNode.Value = "ES" Then Exit Sub

        ' True when a group node (an employee or project heading with children) was clicked, and
        ' False for a single record node. This decides whether the target screen is filtered to a
        ' whole employee or to one record.
        Dim lblnUserDefinedField As Boolean

        Dim lsEmployeeID As String = ""
        Dim lsMinDate, lsMaxDate As String
        Dim lsProjectID As String = ""
        Dim larrNodeValue() As String
        ' In the group path this ends up holding the split Value of the last child visited by the
        ' loops below. So when larrDate(4) is read later to pick the Rejected or Submitted filter,
        ' it reads that child's tag.
        Dim larrDate() As String = Nothing
        Dim lblnIsExpenseLog As Boolean = False
        Dim lsDate As String

#Region "Temp Fix"
        ' Collects the quoted invoice number(s). Whether this string is empty decides, at the
        ' routing step after the branches, whether the click goes to Invoice Review.
        Dim lsTempValue As String = ""
        lsMinDate = "" : lsMaxDate = ""


#End Region

        'To check is this record
        If (TN1.SelectedNode.ChildNodes.Count > 0) Then
            'This is group node
            lblnUserDefinedField = True
            ' A group directly under the PO top node is a submitter heading, and clicking it does
            ' nothing. PO records are handled in the record-node branch instead.
            If TN1.SelectedNode.Parent.Value = "PO" Then
                Exit Sub
            ElseIf TN1.SelectedNode.Parent.Value = "EL" Or TN1.SelectedNode.Parent.Value = "REL" Then
                ' Groups under the submitted or rejected expense nodes route to the expense log.
                ' All other groups route to the time sheet view unless the invoice branch below
                ' returns first.
                lblnIsExpenseLog = True
            Else
                lblnIsExpenseLog = False
            End If
            'this is group node, get employee ID or timesheetID
            larrNodeValue = TN1.SelectedNode.Value.Split(Chr(254))
            lsEmployeeID = larrNodeValue(0)

            'get Min and Max date for invoices
            If TN1.SelectedNode.Parent.Value = "IR" Then
                Dim i As Integer
                Dim lsTempDate As String

                'Process only those records in which Invoice Number is NOT Blank
                'Because if Invoice Number is Blank, it means not real 'Draft Invoice' but 'Timekeeping Draft' (like Memorized Invoice)
                'If Invoice Number is Blank, then let's give this Timekeeping Draft a unique notation of case 1: Employee Z.<&TransactionID> 

                For i = 0 To TN1.SelectedNode.ChildNodes.Count - 1

                    ' Each invoice child's field 5 holds its TransactionInvNum.
                    larrDate = Split(TN1.SelectedNode.ChildNodes(i).Value, Chr(254))
                    ' On the first pass, numbers starting with "<" are skipped. For children
                    ' numbered 1001 and 1002, lsTempValue becomes "'1001'<sep>'1002'<sep>", where
                    ' <sep> is Chr(254).
                    If larrDate(5).StartsWith("<") Then Continue For
                    lsTempValue = lsTempValue & "'" & larrDate(5) & "'" & Chr(254)
                Next

                ' If every child was a "<" entry, the first pass collected nothing. This second
                ' pass then takes all children unfiltered, so the list is not left empty.
                If lsTempValue = "" Then
                    For i = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                        larrDate = Split(TN1.SelectedNode.ChildNodes(i).Value, Chr(254))
                        lsTempValue = lsTempValue & "'" & larrDate(5) & "'" & Chr(254)
                    Next
                End If

                ' Drops the trailing separator, turning "'1001'<sep>'1002'<sep>" into
                ' "'1001'<sep>'1002'". The group has at least one child, so there is always
                ' something to trim.
                lsTempValue = lsTempValue.Substring(0, Len(lsTempValue) - 1)

                If lsTempValue <> "" Then
                    If lblnUserDefinedField Then
                        'avoid the "empty quotes" issue when we will apply "Replace" function later on
                        Session("ShowSubmitted") = True
                        ' The employee filter is cleared, so the invoice review list is driven by
                        ' the invoice numbers alone.
                        Session("ShowSubmittedEmpID") = ""

                        'To remove the 'inverted commas' that we had added before
                        lsTempValue = lsTempValue.Replace("'", "")
                        ' After the quotes are removed, e.g. "1001<sep>1002", the list starts with
                        ' "<" only when the first pass found no numbered invoices. So
                        ' ShowDraftOnly becomes True only when every child of the group was a "<"
                        ' entry.
                        Session("ShowSubmittedInvNum") = lsTempValue
                    End If

                    ' Set Session variable depending on invoice type when user comes  navigates from Home Page: Invoice review: View
                    If lsTempValue.StartsWith("<") Then    ' If the user selected is Draft
                        'The final list to be displayed will be restricted to only Draft invoices
                        Session("ShowDraftOnly") = True
                    Else                                    ' If the user selected is submitted or (manager/supervisor/peer reviewer access)
                        'Same as before. Do not set the session variable to show draft invoice only.
                        Session("ShowDraftOnly") = False
                    End If

                    'the end of temp fix

                    ClientScript.RegisterClientScriptBlock(GetType(Object), "IR", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=InvoiceReview';</script>")
                    ' Returns here so the shared routing after the branches does not register a
                    ' second navigation for the same click.
                    Exit Sub
                End If
            Else
                ' Non-invoice group: this scans all children to find the earliest start date
                ' (field 2) and the latest end date (field 3). For children spanning 3/1–3/5 and
                ' 2/20–3/10, lsMinDate ends as 2/20 and lsMaxDate as 3/10.
                lsTempValue = ""
                For i As Integer = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                    larrDate = Split(TN1.SelectedNode.ChildNodes(i).Value, Chr(254))
                    ' The dates are compared as dates through CDate, not as strings. The strings
                    ' were written from DataRow values in the current culture and are parsed back
                    ' with the same culture.
                    lsDate = larrDate(2)
                    ' An empty lsMinDate means nothing has been seen yet, so the first child's
                    ' date is taken as it is.
                    If lsMinDate <> "" Then
                        If CDate(lsDate) < CDate(lsMinDate) Then
                            lsMinDate = lsDate
                        End If
                    Else
                        lsMinDate = lsDate
                    End If

                    lsDate = larrDate(3)
                    If lsMaxDate <> "" Then
                        If CDate(lsDate) > CDate(lsMaxDate) Then
                            lsMaxDate = lsDate
                        End If
                    Else
                        lsMaxDate = lsDate
                    End If
                Next


            End If

        Else
            'this is record node, get employee ID from the parent node
            lblnUserDefinedField = False
            ' A PO record's parent has the literal Value "PONumber", set when the tree was built.
            ' The record's own Value is just the PO number.
            If TN1.SelectedNode.Parent.Value = "PONumber" Then
                larrNodeValue = TN1.SelectedNode.Value.Split(Chr(254))
                ' The purchase order screen reads NewPOCloneID to know which PO to open.
                ' Navigation then happens through the registered script, and the method returns.
                Session("NewPOCloneID") = larrNodeValue(0)
                ClientScript.RegisterClientScriptBlock(GetType(Object), "PO", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=PurchaseOrder';</script>")
                Exit Sub
            End If
            ' Record layout: field 0 is the project (or budget) ID, fields 2 and 3 are the dates,
            ' and field 4 is the tag such as TE, RTE, EL, REL or IR.
            larrDate = Split(TN1.SelectedNode.Value, Chr(254))
            lsProjectID = larrDate(0)
            lsMinDate = larrDate(2)
            lsMaxDate = larrDate(3)
            ' The employee comes from the parent group's Value, field 0, not from the record
            ' itself.
            larrNodeValue = TN1.SelectedNode.Parent.Value.Split(Chr(254))
            lsEmployeeID = larrNodeValue(0)
            If larrDate(4) = "EL" Or larrDate(4) = "REL" Then
                lblnIsExpenseLog = True
            Else
                lblnIsExpenseLog = False
            End If

            ' An invoice record contributes exactly one quoted number, e.g. "'1001'". That sends
            ' the routing below to Invoice Review.
            If larrDate(4) = "IR" Then
                lsTempValue = "'" & larrDate(5) & "'"

            Else
                lsTempValue = ""
            End If

            ' Parent.Parent is the top-level category node. Budget and estimate records pass their
            ' field 0 (the BudgetID) through Session.
            If TN1.SelectedNode.Parent.Parent.Value = "BU" Then   ' Variable "BU" means "Budget"
                Session("ShowSubmittedBudgetID") = larrDate(0)

                Session("ShowSubmittedEmpID") = lsEmployeeID

                ' Registered under type Object and key "TC", the same pair the sheetview scripts
                ' below use. ClientScriptManager emits only the first block registered under a
                ' given type and key in a request.
                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=budget';</script>")
            ElseIf TN1.SelectedNode.Parent.Parent.Value = "ES" Then
                Session("ShowSubmittedEstimateID") = larrDate(0)

                Session("ShowSubmittedEmpID") = lsEmployeeID

                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=estimate';</script>")
            End If

        End If

        ' Routing order: invoice numbers go to Invoice Review; otherwise time entries go to
        ' sheetview; otherwise expenses go to the expense log.
        If lsTempValue <> "" Then
            If lblnUserDefinedField Then
                '1. When a manager clicks on a whole employee's record group in the navigation tree
                '2. Be aware that in this case, lblnUserDefinedField = True, and lsTempValue will contain 'Multiple Quoted Invoice Number1', 'Multiple Quoted Invoice Number2', ..., 'Multiple Quoted Invoice NumberN'   
                Session("ShowSubmitted") = True
                ' Group case: the review is filtered by employee, with no invoice list.
                Session("ShowSubmittedEmpID") = lsEmployeeID
                Session("ShowSubmittedInvNum") = ""
            Else
                '1. When Self clicks on Self's record in the navigation tree 
                '2. When a user clicks on a particular invoice
                'NOTE: In either of these cases, lsTempValue will always contain only one 'Invoice Number'

                Session("ShowSubmitted") = True

                'avoid the "empty quotes" issue when we will apply "Replace" function later on
                Session("ShowSubmittedEmpID") = ""

                'To remove the 'inverted commas' that we had added before
                lsTempValue = lsTempValue.Replace("'", "")
                ' Single-record case: the quotes are stripped, so "'1001'" is stored as "1001". A
                ' number starting with "<" then turns on ShowDraftOnly below.
                Session("ShowSubmittedInvNum") = lsTempValue
            End If

            ' Set Session variable depending on invoice type when user comes  navigates from Home Page: Invoice review: View
            If lsTempValue.StartsWith("<") Then    ' If the user selected is Draft
                'The final list to be displayed will be restricted to only Draft invoices
                Session("ShowDraftOnly") = True
            Else                                    ' If the user selected is submitted or (manager/supervisor/peer reviewer access)
                'Same as before. Do not set the session variable to show draft invoice only.
                Session("ShowDraftOnly") = False
            End If

            'the end of temp fix

            ClientScript.RegisterClientScriptBlock(GetType(Object), "IR", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=InvoiceReview';</script>")
        ElseIf Not lblnIsExpenseLog Then
            ' Time entries go to sheetview. A group click filters by employee with a blank
            ' project. A record click also sets ShowSubmittedProjectID to that project, and clears
            ' ShowSubmittedEmpID while keeping ShowOnlyEmployee.
            If lblnUserDefinedField Then
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = lsEmployeeID
                Session("ShowOnlyEmployee") = lsEmployeeID
                Session("ShowSubmittedProjectID") = ""
                ' The RTE tag marks rejected time. For a group click larrDate is the last child's
                ' split value, and each child in a rejected group carries RTE.
                If larrDate(4) = "RTE" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If
                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=sheetview';</script>")
            Else
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = ""
                Session("ShowSubmittedProjectID") = lsProjectID
                Session("ShowOnlyEmployee") = lsEmployeeID
                If larrDate(4) = "RTE" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If
                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=sheetview';</script>")
            End If
        Else
            ' This mirrors the time-entry routing for expenses. REL selects the Rejected filter,
            ' and any other expense tag selects Submitted.
            If lblnUserDefinedField Then
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = lsEmployeeID
                Session("ShowOnlyEmployee") = lsEmployeeID
                Session("ShowSubmittedProjectID") = ""
                If larrDate(4) = "REL" Then
                    Session("SelectSubmittedFilter") = "Rejected"

                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If
                ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=expenselog';</script>")
            Else
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = ""
                Session("ShowSubmittedProjectID") = lsProjectID
                Session("ShowOnlyEmployee") = lsEmployeeID
                If larrDate(4) = "REL" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If
                ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=expenselog';</script>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' PreRenderComplete runs after Page_Load, so the session check has already passed by the time
    ''' the once-per-session script is queued.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRenderComplete
        'Code to apply the 'Selected' style for the menu links, that requires 'pageName' variable in the URL (== postback) 
        'This has been done instead of doing it from the 'PreRenerMenu' event handler of the Master page
        'Because 'PreRenderMenu' event gets fired 'even before' Page_Load, 
        'and it is during Page_Load that we get this variable "pageName" (if any)
        'so can't get this "pageName" from 'PreRenderMenu' event handler

        If Session("HomePageLoadedIstTime") Is Nothing Then
            ' This queues a client call to fCheckMemorizedInvoices 500 ms after load, and the
            ' page's client script must define that function. The type Home and key "MyWin" are
            ' the same pair fp_CheckMemorizedInvoices uses for its popup, so only one of the two
            ' can be emitted in a single request.
            ClientScript.RegisterClientScriptBlock(GetType(Home), "MyWin", "<script language=Javascript> setTimeout('fCheckMemorizedInvoices()', 500);</script>")
            ' Storing a non-Nothing value marks that this session has already queued the
            ' memorized-invoice check, so later loads of the page skip it.
            Session("HomePageLoadedIstTime") = Session("ID")
        End If
    End Sub

#End Region


#Region "Fill Quick summary"


    '******************************************************************************
    ' Procedure:            fp_GetQuickSummary
    ' Description:          This function will get the quick summary of current week, 
    '                       current month, current year and total hours at top right. 
    '
    ' Parameters:           
    '*********************************************************************************

    Private Sub fp_GetQuickSummary()

        ' The page returns with whatever summary rows were built before any failure, because the
        ' Catch is empty. The HTML goes into lsTmp: a table with Today, Weekly, Bi-Weekly and
        ' Month rows, each with two time cells and two expense cells.
        Try
            Dim lsTmp As String

            lsTmp = ""
            Dim a, b, c As DateTime
            Dim SupervisorsCount As Integer
            ' Counts the employees whose EmpManager is this user, not counting the user
            ' themselves. Zero direct reports makes the user a plain employee for this summary.
            SupervisorsCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee WHERE EmpManager='" & Session("gs_UserID") & "' AND EmployeeID <> '" & Session("gs_UserID") & "'", Session("cnGlobal"), "Double")
            a = System.DateTime.Now
            ' Assigning the short date string back to a DateTime gives midnight today. Later, b+1s
            ' to b+23:59:59 covers today, while a keeps the current time for the week check.
            b = a.ToShortDateString
            ' Plain employees see their own billable and non-billable figures. Managers and
            ' SUPERVISOR get the employee drop-down and billed or unbilled figures for whoever is
            ' selected there.
            If SupervisorsCount = 0 And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                lsTmp = "<table width='450' align='center' class='quickSummaryTable'><tr >"
                lsTmp = lsTmp & "<th colspan='3' width='225' align='left' style='color:#006699; >Time Summary</th>"
                lsTmp = lsTmp & "<th colspan='3' width='225' align='left' style='color:#006699;>Expense Summary</th></tr>"

                ' Time cells filter on TEBill and expense cells on ELBillable. The -1 and 0 values
                ' split each sum into the billable and non-billable columns.
                lsTmp = lsTmp + "<tr><td>Today</td><td class='Billable' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " TEBill=-1", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " TEBill=0", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billable' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") + "</td></tr>"

                'GET THE START OF THE WEEK FROM SYSTEM SETTINGS..STARTING
                ' With the date stored for a particular year as 01-jan-2010, the value returned by DatePart("ww", b) was '1' i.e. 'week number of the year is 1'
                'Taking a cue from the 'week begin day' setting specified in the current session, we need to return the date of the appropriate week
                b = DateAdd("d", (CDbl(-1 * Weekday(b, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)) + gf_ConvertWeekDayToNumber(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))), b)
                ' The line above moves b by (n − Weekday(b)) days, where n is the configured
                ' week-begin day converted to a number. Example: today is Wednesday (Weekday 4).
                ' With n = 2, b becomes Monday, two days back. With n = 5, b lands on Thursday,
                ' which is later than a, so this step moves it back to last Thursday.
                If b > a Then b = b.AddDays(-7)
                ' c is six days after b, so the weekly range covers seven calendar days starting
                ' on the configured first day.
                c = b.AddDays(6)
                'GET THE START OF THE WEEK FROM SYSTEM SETTINGS..ENDING

                lsTmp = lsTmp + "<tr><td >Weekly</td><td class='Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), "  TEBill=-1", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " TEBill=0", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") + "</td></tr>"

                ' Bi-Weekly reuses the week end c and starts seven days before b, giving a 14-day
                ' window made of this week and the previous one.
                lsTmp = lsTmp + "<tr><td>Bi-Weekly</td><td class='Billable' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, Session("gs_UserID"), " TEBill=-1", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, Session("gs_UserID"), "TEBill=0", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billable' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") + "</td></tr>"

                a = System.DateTime.Now
                ' Both values are reset to now and to midnight today, because b was moved to the
                ' start of the week above.
                b = a.ToShortDateString

                'Get current month first date.
                b = DateAdd("D", -1 * DatePart("D", b, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1, b)
                ' The line above subtracts (day of month − 1) days, so 13 March becomes 1 March.
                ' Adding a month and taking away a day gives the month end, 31 March, which holds
                ' for 28-, 29-, 30- and 31-day months.
                c = b.AddMonths(1)
                c = c.AddDays(-1)

                lsTmp = lsTmp + "<tr><td>Month</td><td class='Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " TEBill=-1", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " TEBill=0", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Non-Billable' align='center'>" + ff_GetQuickSummaryData(b, c, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") + "</td></tr></table>"

            Else
                'This is a manager so sum for all employees not supervisor
                Dim lsSQL As String = String.Empty
                Dim dtEmpID As DataTable = Nothing
                Dim drEmpID As DataRow = Nothing


                ' The drop-down is shown only in the manager branch. Its SelectedValue replaces
                ' the session user as the employee whose figures are summed.
                ddEmployeeID.Visible = True
                ' The drop-down is filled once, on the first GET, so the manager's choice survives
                ' postbacks.
                If Not Page.IsPostBack Then

                    ' Lists the manager's direct reports, not counting the manager.
                    lsSQL = "SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID") & "' AND EmployeeID <> '" & Session("gs_UserID") & "';"

                    'Must process the Supervisor case.
                    If Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' SUPERVISOR instead sees every employee, in EmployeeID order.
                        lsSQL = "select EmployeeID from Employee order by EmployeeID"

                    End If

                    ddEmployeeID.DataValueField = "EmployeeID"
                    ddEmployeeID.DataTextField = "EmployeeID"

                    dtEmpID = gf_GetDataTable(Session("CnGlobal"), lsSQL, 1, 10, Session("MaximumRecords"), True)

                    'Just add 1 extra item into the drop down list, if not a supervisor.
                    If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ' The manager's own ID is inserted as row 0. With no explicit choice, the
                        ' drop-down's SelectedValue is the first item, so the figures default to
                        ' the manager's own.
                        drEmpID = dtEmpID.NewRow
                        drEmpID(0) = Session("gs_UserID")
                        dtEmpID.Rows.InsertAt(drEmpID, 0)

                    End If

                    ddEmployeeID.DataSource = dtEmpID
                    ddEmployeeID.DataBind()
                End If

                lsTmp = "<table width='450' align='center' class='quickSummaryTable'><tr >"
                lsTmp = lsTmp & "<th colspan='3' width='225' align='left' style='color:#006699;>Time Summary</th>"
                lsTmp = lsTmp & "<th colspan='3' width='225' align='left' style='color:#006699;>Expense Summary</th></tr>"

                ' Managers see billed and unbilled columns: TEBillStatus and ELBilled of 'P'
                ' versus 'N'. b here is still midnight today, set before the branch split.
                lsTmp = lsTmp + "<tr><td>Today</td><td class='Billed' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billed' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b.AddSeconds(1), b.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") + "</td></tr>"

                'GET THE START OF THE WEEK FROM SYSTEM SETTINGS..STARTING
                ' With the date stored for a particular year as 01-jan-2010, the value returned by DatePart("ww", b) was '1' i.e. 'week number of the year is 1'
                'Taking a cue from the 'week begin day' setting specified in the current session, we need to return the date of the appropriate week
                b = DateAdd("d", (CDbl(-1 * Weekday(b, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)) + gf_ConvertWeekDayToNumber(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))), b)
                ' This uses the same week-start rule and step back as the employee branch, with a
                ' still holding the current time.
                If b > a Then b = b.AddDays(-7)
                c = b.AddDays(6)
                lsTmp = lsTmp + "<tr><td >Weekly</td><td class='Billed' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billed' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") + "</td></tr>"

                lsTmp = lsTmp + "<tr><td>Bi-Weekly</td><td class='Billed' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billed' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b.AddDays(-7), c, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") + "</td></tr>"

                'Get current month first date.
                a = Now
                b = a.ToShortDateString

                ' Month start is found as in the employee branch: b is moved back to day 1, and c
                ' is the last day of that month.
                b = DateAdd("D", -1 * DatePart("D", b, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1, b)
                c = b.AddMonths(1)
                c = c.AddDays(-1)

                lsTmp = lsTmp + "<tr><td>Month</td><td class='Billed' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") + "</td>"
                lsTmp = lsTmp + "<td class='Billed' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") + "</td>"
                lsTmp = lsTmp + "<td class='UnBilled' align='center'>" + ff_GetQuickSummaryData(b, c, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") + "</td></tr></table>"


            End If

        Catch ex As Exception

        End Try


    End Sub

    '******************************************************************************
    ' Procedure:            ff_GetQuickSummaryData
    ' Description:          This function will calculate the totle 
    '                       SUM(ELUnits * ELCost) in Expenselog and
    '                       SUM (aHours) in TimeEntry for a given range of dates
    '                       and Hours or Cost as the Billable, NonBillable, Billed or
    '                       NonBilled value
    '
    ' Parameters:           pDateFrom (start dat)
    '                       pDateTo (end date)
    '                       pEmpID (employee id)
    '                       pWhereClause (The Billable, NonBillable, Billed or NonBilled value)
    '                       pSummaryType (I.E. TimeSummary, ExpenseSummary, IRSummary...)
    '*********************************************************************************
    Private Function ff_GetQuickSummaryData(ByVal pDateFrom As DateTime, ByVal pDateTo As DateTime, ByVal pEmpID As String, ByVal pWhereClause As String, ByVal pSummaryType As String) As String
        ' Builds one SUM query for the given employee and date range, adds the caller's extra
        ' condition and returns the result as formatted text. An empty result becomes zero, and
        ' any failure returns "".
        Dim lsSQL As String
        Try
            lsSQL = ""

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"  ' 'SUM (aHours) in TimeEntry

                    ' Single quotes in the employee ID are doubled, so an ID such as O'Neil stays
                    ' inside its string literal.
                    lsSQL = "SELECT SUM(aHours) FROM TimeEntry where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "

                    'Catering to the database specific requirements for Date field
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ' JET needs #...# date literals, and other providers get quoted strings.
                        ' BETWEEN includes both ends, so callers pass the full last second of a
                        ' day for the Today row.
                        lsSQL = lsSQL & "AND TEDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        lsSQL = lsSQL & "AND TEDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If

                Case "EXPENSESUMMARY"   'SUM(ELUnits * ELCost) in Expenselog

                    ' The expense total is units times cost, summed over the ExpenseLog rows in
                    ' the range.
                    lsSQL = "SELECT SUM (ELUnits * ELCost) as ELCost FROM ExpenseLog where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "

                    'Catering to the database specific requirements for Date field
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lsSQL = lsSQL & "AND ELDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        lsSQL = lsSQL & "AND ELDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If

            End Select

            'Apply the extra filter condition coming from the corresponding parameter
            lsSQL = lsSQL & " AND " & pWhereClause & ";"

            ' lsSQL is reused to hold the scalar result. A SUM over no matching rows has no value
            ' and comes back empty.
            lsSQL = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            If lsSQL = "" Then
                ' Replaces an empty result with zero in the current decimal format. With
                ' gs_decChar "." this is "0.0", which is then formatted below.
                lsSQL = "0" & gs_decChar & "0"
            End If

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Hours are shown with two decimals, so 7.5 becomes "7.50". Expenses use
                    ' FormatCurrency, which adds the current culture's currency symbol.
                    ff_GetQuickSummaryData = FormatNumber(lsSQL, 2)
                Case "EXPENSESUMMARY"
                    ff_GetQuickSummaryData = FormatCurrency(lsSQL, 2)
            End Select


        Catch ex As Exception
            ' Any failure, such as a bad date or conversion, gives an empty cell rather than
            ' stopping the summary.
            ff_GetQuickSummaryData = ""
        End Try
    End Function
#End Region

#Region "Get Reminder"
    '******************************************************************************
    ' Procedure:            fp_getReminder
    ' Description:          This function will check if the employee has any reminders
    '                       for today.  The reminders can include reminder, services, or projects.
    '
    ' Parameters:           pDateFrom (end date)
    '*********************************************************************************
    Private Sub fp_getReminder(ByVal pDateFrom As DateTime)
        ' Builds an HTML list in lblReminderContent from up to five sources: the employee
        ' reminder, the next important date, projects due on pDateFrom, pending billing schedule
        ' lines and unprinted invoices. liCount tracks how many items were added, and if it stays
        ' at zero the list is replaced with a no-reminders message.
        Dim lsSQL As String = ""
        Dim lrdr As IDataReader = Nothing
        Dim liProjCount As Integer = 0
        Dim lsProj As String = ""
        Dim liCount As Integer = 0
        Try
            ' Picks the user's own reminder when its date is on or after pDateFrom and the
            ' reminder switch EmpReminderOnOff is non-zero.
            lsSQL = "SELECT EmpReminderDate,  EmpReminderMessage, IsSub FROM Employee WHERE EmployeeID ='" & Session("gs_UserID") & "' AND( EmpReminderDate "

#Region "Catering to the database specific requirements for Date field   "
            If Session("gs_DataProvider").ToString.ToUpper() = "JET" Then               'may need to pass carefully later on
                lsSQL = lsSQL & ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
            Else
                lsSQL = lsSQL & ">= '" & MakeUSDATE(pDateFrom, False) & "') "
            End If
#End Region
            lsSQL &= " AND (EmpReminderOnOff <> 0);"
            lrdr = gf_ExecuteReader(lsSQL, Session("cnGlobal"))

            lblReminderContent.Text = "<ul class='reminderSummary'>"
            ' Only the first matching row is read, so at most one personal reminder line appears.
            ' IsSub 0 labels it with the employee custom label, and anything else with the vendor
            ' label.
            If lrdr.Read Then
                lblReminderContent.Text += "<li>" & IIf(lrdr("IsSub") = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel")) & " Reminder dated " & lrdr("EmpReminderDate") & " : " & HttpUtility.HtmlEncode(Convert.ToString(lrdr("EmpReminderMessage"))) & "</li>"
                liCount += 1
            End If
            ' The reader is closed before lrdr is reused for the next query. The Finally block
            ' closes whatever reader lrdr holds last.
            gp_CloseReader(lrdr)
            'Second, get employee's next important reminder..
            lsSQL = "SELECT EmpNextImpDate, IsSub FROM Employee WHERE EmployeeID ='" & Session("gs_UserID") & "' AND( EmpNextImpDate "
            If Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                lsSQL = lsSQL & ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
            Else
                lsSQL = lsSQL & ">= '" & MakeUSDATE(pDateFrom, False) & "') "
            End If
            lsSQL &= " AND (EmpLoadReminder <> 0);"
            ' The result replaces the SQL text in lsSQL. An empty result means no upcoming
            ' important date, or that EmpLoadReminder is 0.
            lsSQL = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If lsSQL <> "" Then
                lblReminderContent.Text += "<li>Important Date Reminder : Next important date for you  is " & CDate(lsSQL).ToShortDateString & "</li>"
                liCount += 1
            End If

            'TItle - Due Date
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Looks for projects due exactly on pDateFrom that are not Canceled, Inactive or
                ' Completed. This query is not filtered by user.
                lsSQL = "SELECT ProjectID FROM Project WHERE (DueDate=#" & MakeUSDATE(pDateFrom, False) & "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed');"
            Else
                lsSQL = "SELECT ProjectID FROM Project WHERE (DueDate='" & MakeUSDATE(pDateFrom, False) & "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed');"
            End If
            lrdr = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
            liProjCount = 0
            While lrdr.Read
                'format the proj string 
                lsProj = lsProj & HttpUtility.HtmlEncode(Convert.ToString(lrdr("ProjectID"))) & ", "
                liProjCount += 1
            End While
            gp_CloseReader(lrdr)

            If liProjCount > 0 Then
                ' Trim removes the trailing space and Substring drops the trailing comma, so "P1,
                ' P2, " becomes "P1, P2".
                lsProj = lsProj.Trim.Substring(0, lsProj.Trim.Length - 1)
                If liProjCount = 1 Then
                    ' With the project custom label in Session, the text reads "1 <label> [P1] is
                    ' due today." for one project, or "2 <label>s [P1, P2] are due today." for
                    ' more.
                    lsProj = liProjCount & " " & Session("gs_Project_CusLabels_0") & " [" & lsProj & "] is due today."
                Else
                    lsProj = liProjCount & " " & Session("gs_Project_CusLabels_0") & "s [" & lsProj & "] are due today."
                End If

                lblReminderContent.Text += "<li>" & Session("gs_Project_CusLabels_0") & " Due Date Reminder : " & lsProj & "</li>"
                liCount += 1
            End If

            'Billing Reminder
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' For the JET provider the billing query uses DISTINCTROW. Other providers get a
                ' plain SELECT.
                lsSQL = "SELECT DISTINCTROW BSDCounter,  "
            Else
                lsSQL = "SELECT BSDCounter, "
            End If

            lsSQL &= " BSDAmount, ProjectID "
            lsSQL &= " FROM BillingScheduleDetail"
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                lsSQL = lsSQL & " WHERE (((BillingScheduleDetail.BSDDate)<= #" & MakeUSDATE(pDateFrom, False) & "#) AND"
            Else
                lsSQL = lsSQL & " WHERE (((BillingScheduleDetail.BSDDate)<= '" & MakeUSDATE(pDateFrom, False) & "') AND"
            End If
            ' By the parentheses, a row qualifies when its date is on or before pDateFrom and its
            ' status is Null, or when its status is anything other than 'P', whatever its date.
            lsSQL = lsSQL & " ((BillingScheduleDetail.BSDStatus) Is Null)) OR "
            lsSQL = lsSQL & " (((BillingScheduleDetail.BSDStatus)<>'P'));"
            Dim lbillingKB As Double = 0.0
            Dim liCounter As Integer = 0
            Dim Projects As String = ""
            lrdr = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
            While lrdr.Read
                liCounter += 1
                lbillingKB = lbillingKB + lrdr("BSDAmount")
                ' Each pending line adds one text line for the tooltip, e.g. "Process Invoice for
                ' P1 :   Amount <symbol> 250".
                Projects += "Process Invoice for " & lrdr("ProjectID") & " :   Amount " & gs_decCurrSym & " " & lrdr("BSDAmount") & Environment.NewLine
            End While
            gp_CloseReader(lrdr)

            If liCounter > 0 Then
                ' The visible text gives the count and the summed amount. The per-project lines go
                ' into the title attribute, encoded so quotes or markup in project IDs cannot
                ' break the attribute.
                lblReminderContent.Text += "<li title='" & HttpUtility.HtmlAttributeEncode(Projects) & "'>Billing Reminder :  You have " & liCounter & " invoices worth " & gs_decCurrSym & lbillingKB & " </li>"
                liCount += 1
            End If

            'In Review Reminder
            Dim lIRCost As Double = 0.0
            lsSQL = "SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount "
            lsSQL &= "FROM TransactionTable "
            lsSQL &= "WHERE (((TransactionTable.TransactionInvSendBillFlag)='Y') AND "
            lsSQL &= "((TransactionTable.IsDraft)=0 Or (TransactionTable.IsDraft) Is Null) AND "
            lsSQL &= "((TransactionTable.TransactionInvNum)<>'0') AND ((TransactionTable.PayID) Is Null)) "
            ' Grouping by invoice number makes each row one invoice, so liCounter counts invoices
            ' that are flagged to send, are not drafts, have a real number and are unpaid.
            lsSQL &= "GROUP BY TransactionTable.TransactionInvNum;"

            lrdr = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
            liCounter = 0
            While lrdr.Read
                liCounter += 1
                lIRCost = lIRCost + lrdr("cAmount")
            End While
            gp_CloseReader(lrdr)

            If liCounter >= 0 Then
                ' IIf adds the plural "s" for any count other than 1.
                lblReminderContent.Text += "<li>Invoice Reminder : You have " & liCounter & " unprinted invoice" & IIf(liCounter = 1, "", "s") & "</li>"
                liCount += 1
            End If

            ' End of invoice reminder
            lblReminderContent.Text += "</ul>"

            ' If no item was added, the whole list, including its opening tag, is replaced with a
            ' plain message.
            If liCount = 0 Then
                lblReminderContent.Text = "<br><br><center><b>You do not have any reminders</b></center>"
            End If


        Catch ex As Exception
            ' Errors are reported through gp_ExceptionHandler, and the label keeps whatever was
            ' built up to that point.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(lrdr)
        End Try
    End Sub

#End Region

#Region "Show messages"
    '******************************************************************************
    ' Procedure:            fp_getMessage
    ' Description:          This function will display the highest X messages in the 
    '                       messages table (may want to allow user to define value X)
    '*********************************************************************************
    Private Sub fp_getMessage()

        ' Fills lblMessagesContent with links to up to five of the newest messages addressed to
        ' the user. Messages count when MessageReaded is 0 or -1 and DeleteStatus is not 2. If
        ' none are found, a no-new-messages text is shown.
        Dim lsSQL As String = ""
        Dim lrdr As IDataReader = Nothing
        Dim liCount As Integer = 0
        Try
            'Get the latest unread messages
            lsSQL = "SELECT TOP 5 MessageID, MessageDate, MessageFrom, MessageReaded, "

            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' The SQL provider uses SUBSTRING and others use MID. Both keep the first 30
                ' characters of the message and add " ...", so every preview ends with " ..." even
                ' when the message is short.
                lsSQL += "SUBSTRING([Message],1,30) + ' ...' AS [Message] FROM MessageTable WHERE MessageTo='" & Session("gs_UserID") & "' "
                lsSQL &= " AND (MessageReaded=0 or MessageReaded=-1) AND (DeleteStatus <> 2 OR DeleteStatus IS NULL) "
                lsSQL &= " ORDER BY MessageDate DESC;"
            Else
                lsSQL += " MID([Message],1,30) + ' ...' AS [Message] FROM MessageTable WHERE MessageTo='" & Session("gs_UserID") & "' "
                lsSQL &= " AND (MessageReaded=0 or MessageReaded=-1) AND (DeleteStatus <> 2 OR DeleteStatus IS NULL) "
                lsSQL &= " ORDER BY MessageDate DESC;"
            End If

            lrdr = gf_ExecuteReader(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
            lblMessagesContent.Text = "<ul class='MessageSummary'>"
            While lrdr.Read
                ' Each item links to Message/MessageView.aspx with the encoded MessageID. Items
                ' with MessageReaded 0 are wrapped in bold, and the text and sender are
                ' HTML-encoded.
                lblMessagesContent.Text += "<li><a href='Message/MessageView.aspx?MessageID=" & HttpUtility.HtmlAttributeEncode(lrdr("MessageID").ToString) & "'>" & IIf(lrdr("MessageReaded") = 0, "<b>", "") & HttpUtility.HtmlEncode(Convert.ToString(lrdr("Message"))) & "  From : " & HttpUtility.HtmlEncode(Convert.ToString(lrdr("MessageFrom"))) & IIf(lrdr("MessageReaded") = 0, "</b>", "") & "</a></li>"
                liCount += 1
            End While
            gp_CloseReader(lrdr)
            lblMessagesContent.Text += "</ul>"

            If liCount = 0 Then
                lblMessagesContent.Text = "<br><br><center><b>You have no new messages in your inbox</b></center>"
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(lrdr)
        End Try
    End Sub


#End Region

#Region "Security checks for dashboard stuff"
    ''' <summary>
    ''' Reads the Reminder security string and then, when security applies, the Employee or Vendor
    ''' string. It sets giReminder_AllowRead, giReminder_AllowDelete and AllowReminders_EmpVen, and
    ''' every flag starts as allowed and is only turned off by a 0 in the string. Any exception ends
    ''' the routine silently.
    ''' </summary>
    Private Function fp_getUserReminderSecurity() As Boolean
        'Note - Should base this decision on the role functions as well when that is available.  Currently is just main access

        Dim lbytAccessType() As Byte            'Used to store the access security settings.
        Dim lsSecuritySettings As String        'Used to hold the raw security settings so contents of lbytAccessType can be extracted
        Dim lbytPosition As Short
        Dim liCounter As Short

        Try
            ' Three slots, each set to "1" (allow) by default. Converting the string "1" gives the
            ' byte 1.
            ReDim lbytAccessType(2)

            Session("giReminder_AllowRead") = True : Session("giReminder_AllowDelete") = True
            For liCounter = 0 To 2
                lbytAccessType(liCounter) = "1"
            Next liCounter
            ' The settings arrive as flags separated by "|", with empty slots appearing as "||".
            lsSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.Reminder, Session("gs_UserID"), Session("cnGlobal"), True, False)
            ' String.Replace does not match overlapping runs, so one pass turns "|||" into "|1||".
            ' A second pass gives "|1|1|". Three passes fill runs of empty slots, defaulting each
            ' to 1.
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Flags sit at even character positions, and Step 2 reads them in order. "1|0|1" gives
            ' slot 0 = 1, slot 1 = 0, slot 2 = 1. A character that fails to convert, or a position
            ' past the array, is skipped by the inner Try and the slot keeps its default.
            For liCounter = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                Try
                    lbytAccessType(lbytPosition) = lsSecuritySettings.Substring(liCounter, 1)
                Catch
                End Try
                lbytPosition += 1
            Next liCounter

            ' The flags are only turned off when security is on and the user is not SUPERVISOR.
            ' Everyone else keeps the True values set above.
            If Session("gb_SecurityOn") = True And (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                ' The module ID constants are 1-based, so each is reduced by one to index the
                ' array.
                If lbytAccessType(ReminderModuleIDs.Reminder_Read - 1) = 0 Then Session("giReminder_AllowRead") = False
                If lbytAccessType(ReminderModuleIDs.Reminder_Delete - 1) = 0 Then Session("giReminder_AllowDelete") = False
            End If

            If Session("gb_SecurityOn") = True And (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                Dim liIsSub As Integer
                'For employee
                liIsSub = CInt(gf_ExecuteQueryScalar("select IsSub from Employee where EmployeeID='" & Session("gs_UserID") & "'", Session("cnGlobal")))

                If liIsSub = 0 Then
                    ReDim lbytAccessType(13)
                    Session("AllowReminders_EmpVen") = True
                    For liCounter = 0 To 13
                        lbytAccessType(lbytPosition) = "1"
                    Next liCounter
                    lsSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.Employee, Session("gs_UserID"), Session("cnGlobal"), True, False)
                    lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    ' Removes a leading "|" by dropping both the first and the last character.
                    ' "|1|0|" becomes "1|0", so flags sit at even positions again.
                    If Left(lsSecuritySettings, 1) = "|" Then lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)


                    ' The position is reset because it was left past the end by the Reminder parse
                    ' above.
                    lbytPosition = 0
                    For liCounter = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                        Try
                            lbytAccessType(lbytPosition) = lsSecuritySettings.Substring(liCounter, 1)
                        Catch
                        End Try
                        lbytPosition += 1
                    Next liCounter
                    ' A 0 in the employee reminder delete-alert slot turns AllowReminders_EmpVen
                    ' off, which hides the reminder area in Page_Load.
                    If lbytAccessType(EmployeeReminderModuleIDs.Employee_Reminder_DeleteAlert - 1) = 0 Then
                        Session("AllowReminders_EmpVen") = False
                    End If
                Else
                    'Vendor
                    ReDim lbytAccessType(14)
                    Session("AllowReminders_EmpVen") = True
                    ' All 15 vendor slots default to "1" before parsing.
                    For liCounter = 0 To lbytAccessType.Length - 1

                        lbytAccessType(liCounter) = "1"

                    Next liCounter
                    lsSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.Vendor, Session("gs_UserID"), Session("cnGlobal"), True, False)
                    lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    If Left(lsSecuritySettings, 1) = "|" Then lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)
                    Try
                        lbytPosition = 0
                        For liCounter = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                            Try
                                lbytAccessType(lbytPosition) = lsSecuritySettings.Substring(liCounter, 1)
                            Catch
                            End Try
                            lbytPosition += 1
                        Next liCounter
                    Catch ex As Exception
                    End Try
                    ' For vendors, the vendor reminder delete slot decides AllowReminders_EmpVen.
                    If lbytAccessType(VendorReminderModuleIDs.Vendor_Reminder_Delete - 1) = 0 Then
                        Session("AllowReminders_EmpVen") = False
                    End If
                End If
            Else
                ' With security off, or for SUPERVISOR, employee and vendor reminders are always
                ' allowed.
                Session("AllowReminders_EmpVen") = True
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Uses the same pipe-string parsing as the reminder routine, for the Message module. The read,
    ''' send and delete flags start True and are turned off by a 0 only when security is on and the
    ''' user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserMessageSecurity() As Boolean

        Dim lbytAccessType() As Byte            'Used to store the access security settings.
        Dim lsSecuritySettings As String        'Used to hold the raw security settings so contents of lbytAccessType can be extracted
        Dim lbytPosition As Short
        Dim liCounter As Short

        Try
            ReDim lbytAccessType(3)

            Session("giMS_AllowRead") = True : Session("giMS_AllowSend") = True : Session("giMS_AllowDelete") = True
            For liCounter = 0 To 3
                lbytAccessType(liCounter) = "1"
            Next liCounter
            lsSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.Message, Session("gs_UserID"), Session("cnGlobal"), True, False)
            ' Empty "||" slots are filled with "1" in three non-overlapping passes, so a missing
            ' flag means allowed.
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            For liCounter = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                Try
                    lbytAccessType(lbytPosition) = lsSecuritySettings.Substring(liCounter, 1)
                Catch
                End Try
                lbytPosition += 1
            Next liCounter
            ' Only giMS_AllowRead affects this page. The send and delete flags are left in Session
            ' for the message screens.
            If Session("gb_SecurityOn") = True And (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                If lbytAccessType(MessageModuleIDs.Message_Read - 1) = 0 Then Session("giMS_AllowRead") = False
                If lbytAccessType(MessageModuleIDs.Message_Send - 1) = 0 Then Session("giMS_AllowSend") = False
                If lbytAccessType(MessageModuleIDs.Message_Delete - 1) = 0 Then Session("giMS_AllowDelete") = False
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Decides giIR_SkipEmployeeControl for the given user ID from the InvoiceReview security
    ''' string. It starts True and stays True when security is off.
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)

        Dim lbytPosition As Short
        Dim lsSecuritySettings As String = ""        'Used to hold the raw security settings so contents of lbytAccessType can be extracted
        ' 13 slots, each defaulting to 1 (allow) in the loop below.
        Dim lbytAccessType(12) As Byte            'Used to store the access security settings.

        Session("giIR_SkipEmployeeControl") = True
        For liCounter As Short = 0 To 12
            lbytAccessType(liCounter) = "1"
        Next liCounter
        'Get securities and read each into the access array.
        If Session("gb_SecurityOn") = True Then
            lsSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.InvoiceReview, UID, Session("cnGlobal"), True, False)
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Strips the leading and trailing character when the string starts with "|", so flags
            ' sit at even positions.
            If Left(lsSecuritySettings, 1) = "|" Then lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)
            For liCounter As Short = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                Try
                    lbytAccessType(lbytPosition) = "1"
                Catch
                End Try
                Try
                    lbytAccessType(lbytPosition) = lsSecuritySettings.Substring(liCounter, 1)
                Catch
                End Try
                lbytPosition += 1
            Next liCounter
            ' For product flavor "BAS" or "LITE" the flag is forced True, whatever the security
            ' string says.
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                'If the product flavor is "Basic" or "Light", then we should disable the Skip Employee control by Default
                Session("giIR_SkipEmployeeControl") = True
            Else
                'Skip if Bypass security flag is set and security is enabled
                Session("giIR_SkipEmployeeControl") = CBool(lbytAccessType(InvoiceModuleIDs.IR_SkipEmployeeMgrAccess - 1))
            End If
        End If

    End Sub
#End Region

#Region "Fill treeview"
    ''' <summary>
    ''' Rebuilds TN1 from scratch in up to eight sections: submitted time, rejected time, submitted
    ''' expenses, rejected expenses, purchase orders, invoices, budgets and estimates. Each section
    ''' queries its rows and adds a top node with a bare tag only if rows exist. Rows are turned
    ''' into group and record nodes by a control break, so each query's ordering decides how nodes
    ''' are grouped.
    ''' </summary>
    Friend Sub fp_FillTreeNode()
        Dim ltblData As DataTable               'Data source for treeview
        Dim liCounter As Integer
        Dim lsVariableSQL As String = ""
        Dim lstrEmployeeChangeBreak As String
        Dim lstrProjectEmployeeChangeBreak As String
        Dim lstrProjectName As String
        Dim lstrEmployeeName As String
        Dim lstrChangeBreakTE1 As String
        Dim lstrChangeBreakProject As String
        Dim lblnGroupByProject As Boolean

        'Default values
        lstrProjectName = ""
        lstrChangeBreakProject = ""
        lstrEmployeeName = ""
        lstrChangeBreakTE1 = ""

        'fill Time entry data first.
        lsVariableSQL = "SELECT TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
        ' Selects one row per employee and project, with total hours, the latest project name and
        ' the first and last entry dates.
        lsVariableSQL = lsVariableSQL & "TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS MaxOfProjectName, "
        lsVariableSQL = lsVariableSQL & "Sum(TimeEntry.TEHours) AS SumOfTEHours, MAX(TimeEntry.TEDate) as MaxofTEDate, MIN(TimeEntry.TEDate) as MinofTEDate "
        lsVariableSQL = lsVariableSQL & " FROM (TimeEntry INNER JOIN "
        lsVariableSQL = lsVariableSQL & " ( SELECT DISTINCT WorkFlow.LinkedRecordID FROM WorkFlow INNER JOIN"
        ' The inner query finds, for each linked record and workflow type with EntryType 8, its
        ' most recent LastUpdated. Joining back keeps only those latest workflow rows.
        lsVariableSQL = lsVariableSQL & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        lsVariableSQL = lsVariableSQL & " FROM WorkFlow WHERE (WorkFlow.EntryType = 8)  GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems"
        lsVariableSQL = lsVariableSQL & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated ="
        lsVariableSQL = lsVariableSQL & " LastWFItems.MaxofLastUpdated)"
        ' A record is pending when its latest workflow action is 1 or 3. Unless the user is
        ' SUPERVISOR, it must also have been sent to this user.
        lsVariableSQL = lsVariableSQL & " WHERE (WorkFlow.EntryType = 8) AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "
        If (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL += " AND (WorkFlow.SentTo='" & Session("gs_UserID") & "')"
        End If
        ' DISTINCT LinkedRecordID leaves one row per pending record, so the join cannot multiply
        ' time entry rows.
        lsVariableSQL = lsVariableSQL & " ) WorkFlow "

        'Data Provider and DataBase specific changes to retrieve correct rows from TimeEntry
        If Session("gs_DataProvider").ToUpper = "SQL" Then
            lsVariableSQL = lsVariableSQL & " ON TimeEntry.TEID=WorkFlow.LinkedRecordID) "
        Else
            ' For providers other than SQL, the linked ID is wrapped in braces before it is
            ' compared with TEID.
            lsVariableSQL = lsVariableSQL & " ON TimeEntry.TEID=('{' + WorkFlow.LinkedRecordID + '}')) "
        End If

        lsVariableSQL = lsVariableSQL & " INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
        lsVariableSQL = lsVariableSQL & " WHERE "

        'Data Provider and DataBase specific changes to filter rows from TimeEntry using the date stored for submitted entry
        If Session("gs_DataProvider") <> "SQL" Then
            ' Only time entries dated within the last six months are shown.
            lsVariableSQL = lsVariableSQL & " (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#) "

        Else
            lsVariableSQL = lsVariableSQL & " (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "') "
        End If

        ' With this False, rows are grouped by employee first and project second. The branches
        ' that test it pick between the two groupings and their matching ORDER BY.
        lblnGroupByProject = False

        If lblnGroupByProject Then
            lsVariableSQL = lsVariableSQL & " GROUP BY TimeEntry.ProjectID, TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName "
            lsVariableSQL = lsVariableSQL & "ORDER BY TimeEntry.ProjectID,TimeEntry.EmployeeID;"
        Else
            lsVariableSQL = lsVariableSQL & " GROUP BY TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, TimeEntry.ProjectID "
            ' The control break below starts a new employee node whenever EmployeeID changes. The
            ' ORDER BY keeps all of an employee's rows next to each other, which that depends on.
            lsVariableSQL = lsVariableSQL & "ORDER BY TimeEntry.EmployeeID, TimeEntry.ProjectID;"
        End If

        'Fill treeview for time waiting for approval. 
        'Step 1. get all value into table.
        ltblData = New DataTable

        ltblData = gf_GetDataTable(Session("cnGlobal"), lsVariableSQL, 1, 100, 0, True)
        ' Clearing first means a repeated call does not duplicate sections.
        TN1.Nodes.Clear()

        ' The tree stays hidden unless some section finds rows, because each section that adds a
        ' top node sets Visible to True.
        TN1.Visible = False


        Dim TopNodeSubmittedTime As System.Web.UI.WebControls.TreeNode
        Dim TopNodeSubmittedTime1 As System.Web.UI.WebControls.TreeNode
        Dim SubNodeSubmittedTime As System.Web.UI.WebControls.TreeNode = Nothing

        'Fill Submitted Time.
        If ltblData IsNot Nothing Then
            If ltblData.Rows.Count > 0 Then

                'Show submitted time for all employees
                If lblnGroupByProject Then

                    TN1.Visible = True
                    TopNodeSubmittedTime = New TreeNode("Submitted Time", "TE")
                    TN1.Nodes.Add(TopNodeSubmittedTime)

                    Dim SubDetailsNodeSubmittedTime1 As TreeNode = Nothing
                    Dim SubNodeSubmittedTime1 As TreeNode = Nothing

                    Dim lstrMinDate As String = ""
                    Dim lstrMaxDate As String = ""
                    Dim lsDate As String = ""

                    'Time Waiting for Approval.
                    'Show to all employees
                    For liCounter = 0 To ltblData.Rows.Count - 1
                        'Handle project change break
                        If ltblData.Rows(liCounter)("ProjectID") <> lstrProjectName Then
                            lstrProjectName = ltblData.Rows(liCounter)("ProjectID")
                            lstrEmployeeName = "(" & lstrProjectName & ") " & ltblData.Rows(liCounter)("MaxOfProjectName")
                            SubNodeSubmittedTime1 = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "TE")
                            TopNodeSubmittedTime.ChildNodes.Add(SubNodeSubmittedTime1)
                        End If
                        lstrChangeBreakTE1 = ltblData.Rows(liCounter)("EmployeeID") & Chr(254) & lstrProjectName
                        lsDate = "" : lsDate = ltblData.Rows(liCounter)("MaxofTEDate") & ""
                        lstrMaxDate = lsDate

                        lsDate = "" : lsDate = ltblData.Rows(liCounter)("MinofTEDate") & ""
                        lstrMinDate = lsDate

                        lstrChangeBreakTE1 = lstrChangeBreakTE1 & Chr(254) & lstrMinDate & Chr(254) & lstrMaxDate & Chr(254) & "TE"

                        lstrEmployeeName = ltblData.Rows(liCounter)("EmpFName") & " " & ltblData.Rows(liCounter)("EmpLName") & " (" & ltblData.Rows(liCounter)("SumOfTEHours") & ")"

                        SubDetailsNodeSubmittedTime1 = New TreeNode(lstrEmployeeName, lstrChangeBreakTE1)
                        SubNodeSubmittedTime1.ChildNodes.Add(SubDetailsNodeSubmittedTime1)

                    Next
                    TopNodeSubmittedTime.Expanded = True

                Else

                    TN1.Visible = True
                    TopNodeSubmittedTime1 = New TreeNode("Submitted Time", "TE")
                    TN1.Nodes.Add(TopNodeSubmittedTime1)
                    Dim lstrMinDate1 As String = "", lstrMaxDate1 As String = ""
                    Dim lsDate1 As String = ""

                    ' Control-break example: rows (E1,P1), (E1,P2), (E2,P1) give group E1 with two
                    ' project children and group E2 with one. lstrProjectName holds the current
                    ' employee ID here.
                    For liCounter = 0 To ltblData.Rows.Count - 1
                        'Handle employee change break
                        If ltblData.Rows(liCounter)("EmployeeID") <> lstrProjectName Then
                            lstrProjectName = ltblData.Rows(liCounter)("EmployeeID")
                            lstrEmployeeName = ltblData.Rows(liCounter)("EmpFName") & " " & ltblData.Rows(liCounter)("EmpLName")
                            ' The group Value is "EmployeeID<Chr(254)>TE". The click handler reads
                            ' field 0 of it as the employee.
                            SubNodeSubmittedTime = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "TE")
                            TopNodeSubmittedTime1.ChildNodes.Add(SubNodeSubmittedTime)
                        End If

                        Dim SubNodeSubmittedTime2 As System.Web.UI.WebControls.TreeNode = Nothing

                        lstrProjectEmployeeChangeBreak = ltblData.Rows(liCounter)("ProjectID") & Chr(254) & lstrProjectName
                        lsDate1 = "" : lsDate1 = ltblData.Rows(liCounter)("MaxofTEDate") & ""
                        lstrMaxDate1 = lsDate1
                        lsDate1 = "" : lsDate1 = ltblData.Rows(liCounter)("MinofTEDate") & ""
                        lstrMinDate1 = lsDate1

                        ' The record Value is "ProjectID, EmployeeID, first date, last date, TE",
                        ' joined by Chr(254). This matches the fields the click handler reads.
                        lstrProjectEmployeeChangeBreak = lstrProjectEmployeeChangeBreak & Chr(254) & lstrMinDate1 & Chr(254) & lstrMaxDate1 & Chr(254) & "TE"

                        ' The record text is the project name followed by the summed hours in
                        ' brackets, e.g. "Design (12.5)".
                        lstrEmployeeName = ltblData.Rows(liCounter)("MaxOfProjectName") & " (" & ltblData.Rows(liCounter)("SumOfTEHours") & ")"
                        SubNodeSubmittedTime2 = New TreeNode(lstrEmployeeName, lstrProjectEmployeeChangeBreak)
                        SubNodeSubmittedTime.ChildNodes.Add(SubNodeSubmittedTime2)
                    Next
                    TopNodeSubmittedTime1.Expanded = True

                End If
            Else
                TN1.Visible = False

            End If
        End If

        ltblData = Nothing

#Region "Construction of SQL for Rejected Time"

        ' Rejected time is shown only to users other than SUPERVISOR. It lists their own entries
        ' with ApprovalStatus 4 from the last six months.
        If (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL = "SELECT TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
            lsVariableSQL = lsVariableSQL & "TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS MaxOfProjectName, "
            lsVariableSQL = lsVariableSQL & "Sum(TimeEntry.TEHours) AS SumOfTEHours, MAX(TimeEntry.TEDate) as MaxofTEDate, MIN(TimeEntry.TEDate) as MinofTEDate "
            lsVariableSQL = lsVariableSQL & "FROM TimeEntry "
            lsVariableSQL = lsVariableSQL & "INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
            lsVariableSQL = lsVariableSQL & "WHERE (((TimeEntry.ApprovalStatus)=4) "
            lsVariableSQL += "AND ((TimeEntry.EmployeeID)='" & Session("gs_UserID") & "')"
            If Session("gs_DataProvider") <> "SQL" Then
                lsVariableSQL = lsVariableSQL & " AND (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#)) "

            Else
                lsVariableSQL = lsVariableSQL & " AND (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "')) "
            End If
            lsVariableSQL = lsVariableSQL & " GROUP BY TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, TimeEntry.ProjectID "
            lsVariableSQL = lsVariableSQL & "ORDER BY TimeEntry.EmployeeID, TimeEntry.ProjectID;"

            'Fill treeview for rejected time. 
            'Step 1. get all value into table.
            Dim ltblDataTE As DataTable = New DataTable

            ltblDataTE = gf_GetDataTable(Session("cnGlobal"), lsVariableSQL, 1, 100, 0, True)
            ' Resetting the break variables makes the first rejected row start a new employee
            ' group.
            lstrProjectName = "" : lstrEmployeeName = "" : lstrChangeBreakProject = "" : lstrChangeBreakTE1 = ""
            If Not ltblDataTE Is Nothing Then
                If ltblDataTE.Rows.Count > 0 Then
                    TN1.Visible = True
                    Dim TopNodeSubmittedTime2 As System.Web.UI.WebControls.TreeNode
                    TopNodeSubmittedTime2 = New TreeNode("Rejected Time", "RTE")
                    TN1.Nodes.Add(TopNodeSubmittedTime2)

                    Dim liCounterTE As Integer
                    Dim SubNodeSubmittedTime1 As System.Web.UI.WebControls.TreeNode = Nothing
                    Dim SubDetailsNodeSubmittedTime1 As System.Web.UI.WebControls.TreeNode = Nothing
                    Dim lstrMaxDate1 As String = "", lstrMinDate1 As String = ""

                    For liCounterTE = 0 To ltblDataTE.Rows.Count - 1
                        'employee node
                        If ltblDataTE.Rows(liCounterTE)("EmployeeID") <> lstrProjectName Then
                            lstrProjectName = ltblDataTE.Rows(liCounterTE)("EmployeeID")
                            lstrEmployeeName = ltblDataTE.Rows(liCounterTE)("EmpFName") & " " & ltblDataTE.Rows(liCounterTE)("EmpLName")
                            ' Rejected groups and records carry the RTE tag, which the click
                            ' handler turns into the Rejected filter.
                            SubNodeSubmittedTime1 = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "RTE")
                            TopNodeSubmittedTime2.ChildNodes.Add(SubNodeSubmittedTime1)
                        End If

                        lstrChangeBreakProject = ltblDataTE.Rows(liCounterTE)("ProjectID") & Chr(254) & lstrProjectName
                        lstrMaxDate1 = ltblDataTE.Rows(liCounterTE)("MaxofTEDate") & ""
                        lstrMinDate1 = ltblDataTE.Rows(liCounterTE)("MinofTEDate") & ""
                        lstrChangeBreakProject = lstrChangeBreakProject & Chr(254) & lstrMinDate1 & Chr(254) & lstrMaxDate1 & Chr(254) & "RTE"

                        lstrEmployeeName = ltblDataTE.Rows(liCounterTE)("MaxOfProjectName") & " (" & ltblDataTE.Rows(liCounterTE)("SumOfTEHours") & ")"
                        SubDetailsNodeSubmittedTime1 = New TreeNode(lstrEmployeeName, lstrChangeBreakProject)
                        SubNodeSubmittedTime1.ChildNodes.Add(SubDetailsNodeSubmittedTime1)
                    Next
                    TopNodeSubmittedTime2.Expanded = True
                End If

                ltblDataTE = Nothing
            End If

        End If

#End Region

#Region "Construction of SQL for Expenselog"

        ' Submitted expenses are grouped by employee and project, so the names come through MAX.
        ' The amount is the sum of ELChgAmt.
        lsVariableSQL = "SELECT Expenselog.EmployeeID, Expenselog.ProjectID, MAX(Employee.EmpFName) AS EmpFName, MAX(Employee.EmpLName) AS EmpLName, "
        lsVariableSQL = lsVariableSQL & " Max(Project.ProjectName) AS MaxOfProjectName, "
        lsVariableSQL = lsVariableSQL & " Sum(Expenselog.ELChgAmt) AS SumofAmount, MAX(Expenselog.ELDate) as MaxofELDate, MIN(Expenselog.ELDate) as MinofELDate "
        lsVariableSQL = lsVariableSQL & " FROM ((Expenselog INNER JOIN "
        lsVariableSQL = lsVariableSQL & " ( SELECT DISTINCT WorkFlow.LinkedRecordID FROM WorkFlow INNER JOIN"
        lsVariableSQL = lsVariableSQL & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        ' Uses the same latest-workflow-per-record pattern as the time section, with EntryType 7
        ' for expense log records.
        lsVariableSQL = lsVariableSQL & " FROM WorkFlow WHERE (WorkFlow.EntryType = 7) GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems"
        lsVariableSQL = lsVariableSQL & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated ="
        lsVariableSQL = lsVariableSQL & " LastWFItems.MaxofLastUpdated)"
        lsVariableSQL = lsVariableSQL & " WHERE (WorkFlow.EntryType = 7) AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "
        If (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL += " AND (WorkFlow.SentTo='" & Session("gs_UserID") & "')"
        End If
        lsVariableSQL = lsVariableSQL & " ) WorkFlow "

        'Data Provider and Database specific clauses for joining ExpenseLog and WorkFlow
        If Session("gs_DataProvider").ToUpper = "SQL" Then
            lsVariableSQL = lsVariableSQL & " ON Expenselog.ELID=WorkFlow.LinkedRecordID) "
        Else
            ' As with TEID, other providers compare ELID with the linked ID in braces.
            lsVariableSQL = lsVariableSQL & " ON Expenselog.ELID=('{' + WorkFlow.LinkedRecordID + '}')) "
        End If

        lsVariableSQL = lsVariableSQL & " INNER JOIN Employee ON Expenselog.EmployeeID = Employee.EmployeeID) "
        ' The Project join supplies the project name shown on each expense record node.
        lsVariableSQL = lsVariableSQL & " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "
        If lblnGroupByProject Then
            lsVariableSQL = lsVariableSQL & " GROUP BY Expenselog.ProjectID, Expenselog.EmployeeID "
            lsVariableSQL = lsVariableSQL & " ORDER BY Expenselog.ProjectID,Expenselog.EmployeeID;"
        Else
            lsVariableSQL = lsVariableSQL & " GROUP BY Expenselog.EmployeeID, Expenselog.ProjectID "
            lsVariableSQL = lsVariableSQL & " ORDER BY Expenselog.EmployeeID, Expenselog.ProjectID;"
        End If
        'Fill treeview for expense log. 
        'Step 1. get all value into table.
        Dim ltblData1 As DataTable = New DataTable

        ltblData1 = gf_GetDataTable(Session("cnGlobal"), lsVariableSQL, 1, 100, 0, True)
        lstrProjectName = "" : lstrEmployeeName = "" : lstrChangeBreakProject = "" : lstrChangeBreakTE1 = ""
        If Not ltblData1 Is Nothing Then
            If ltblData1.Rows.Count > 0 Then

                'Show submitted expenses for all the employees
                If lblnGroupByProject Then

                    TN1.Visible = True
                    Dim TopNodeSubmittedExpenses As System.Web.UI.WebControls.TreeNode
                    TopNodeSubmittedExpenses = New TreeNode("Submitted Expenses", "EL")
                    TN1.Nodes.Add(TopNodeSubmittedExpenses)

                    Dim liCounter1 As Integer

                    Dim SubDetailsNodeSubmittedTime2 As TreeNode = Nothing
                    Dim SubNodeSubmittedTime2 As TreeNode = Nothing
                    Dim lstrMaxDate1 As String = "", lstrMinDate1 As String = "", lsDate1 As String = ""

                    For liCounter1 = 0 To ltblData1.Rows.Count - 1
                        'Handle project change break
                        If ltblData1.Rows(liCounter1)("ProjectID") <> lstrProjectName Then
                            lstrProjectName = ltblData1.Rows(liCounter1)("ProjectID")
                            lstrEmployeeName = "(" & lstrProjectName & ") " & ltblData1.Rows(liCounter1)("MaxOfProjectName")
                            SubNodeSubmittedTime2 = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "EL")
                            TopNodeSubmittedExpenses.ChildNodes.Add(SubNodeSubmittedTime2)
                        End If
                        lstrChangeBreakTE1 = ltblData1.Rows(liCounter1)("EmployeeID") & Chr(254) & lstrProjectName
                        lsDate1 = "" : lsDate1 = ltblData1.Rows(liCounter1)("MaxofELDate") & ""
                        lstrMaxDate1 = lsDate1
                        lsDate1 = "" : lsDate1 = ltblData1.Rows(liCounter1)("MinofELDate") & ""
                        lstrMinDate1 = lsDate1
                        lstrChangeBreakTE1 = lstrChangeBreakTE1 & Chr(254) & lstrMinDate1 & Chr(254) & lstrMaxDate1 & Chr(254) & "EL"

                        ' Amounts are shown as currency with two decimals.
                        lstrEmployeeName = ltblData1.Rows(liCounter1)("EmpFName") & " " & ltblData1.Rows(liCounter1)("EmpLName") & " (" & FormatCurrency(ltblData1.Rows(liCounter1)("SumOfAmount"), 2) & ")"
                        SubDetailsNodeSubmittedTime2 = New TreeNode(lstrEmployeeName, lstrChangeBreakTE1)
                        SubNodeSubmittedTime2.ChildNodes.Add(SubDetailsNodeSubmittedTime2)

                    Next
                    TopNodeSubmittedExpenses.Expanded = True
                Else
                    'Show is group by employee.
                    TN1.Visible = True

                    Dim TopNodeSubmittedTime2 As System.Web.UI.WebControls.TreeNode
                    TopNodeSubmittedTime2 = New TreeNode("Submitted Expenses", "EL")
                    TN1.Nodes.Add(TopNodeSubmittedTime2)

                    Dim liCounter1 As Integer

                    Dim SubNodeSubmittedTime2 As TreeNode = Nothing
                    Dim lstrMaxDate1 As String = "", lstrMinDate1 As String = "", lsDate1 As String = ""

                    ' Same employee-then-project control break as submitted time, with the EL tag,
                    ' so clicks route to the expense log.
                    For liCounter1 = 0 To ltblData1.Rows.Count - 1
                        'Handle employee change break
                        If ltblData1.Rows(liCounter1)("EmployeeID") <> lstrProjectName Then
                            lstrProjectName = ltblData1.Rows(liCounter1)("EmployeeID")
                            lstrEmployeeName = ltblData1.Rows(liCounter1)("EmpFName") & " " & ltblData1.Rows(liCounter1)("EmpLName")
                            SubNodeSubmittedTime2 = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "EL")
                            TopNodeSubmittedTime2.ChildNodes.Add(SubNodeSubmittedTime2)
                        End If

                        'Handle project detail
                        Dim SubNodeSubmittedTime3 As System.Web.UI.WebControls.TreeNode = Nothing
                        lstrEmployeeChangeBreak = ltblData1.Rows(liCounter1)("ProjectID") & Chr(254) & lstrProjectName
                        lsDate1 = "" : lsDate1 = ltblData1.Rows(liCounter1)("MaxofELDate") & ""
                        lstrMaxDate1 = lsDate1
                        lsDate1 = "" : lsDate1 = ltblData1.Rows(liCounter1)("MinofELDate") & ""
                        lstrMinDate1 = lsDate1
                        lstrEmployeeChangeBreak = lstrEmployeeChangeBreak & Chr(254) & lstrMinDate1 & Chr(254) & lstrMaxDate1 & Chr(254) & "EL"

                        lstrEmployeeName = ltblData1.Rows(liCounter1)("MaxOfProjectName") & " (" & FormatCurrency(ltblData1.Rows(liCounter1)("SumOfAmount"), 2) & ")"


                        SubNodeSubmittedTime3 = New TreeNode(lstrEmployeeName, lstrEmployeeChangeBreak)
                        SubNodeSubmittedTime2.ChildNodes.Add(SubNodeSubmittedTime3)

                    Next
                    TopNodeSubmittedTime2.Expanded = True
                End If

            End If
        End If
        ltblData1 = Nothing

#End Region

#Region "Construction of SQL for Rejected Expenses"

        ' Rejected expenses are the user's own ExpenseLog rows with ApprovalStatus 4. This query
        ' has no six-month date window.
        If (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL = "SELECT Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
            lsVariableSQL = lsVariableSQL & "Project.ProjectID, Max(Project.ProjectName) AS MaxOfProjectName, "
            lsVariableSQL = lsVariableSQL & "Sum(Expenselog.ELChgAmt) AS SumofAmount, MAX(Expenselog.ELDate) as MaxofELDate, MIN(Expenselog.ELDate) as MinofELDate "
            lsVariableSQL = lsVariableSQL & "FROM (Expenselog INNER JOIN Project ON Expenselog.ProjectID = Project.ProjectID) "
            lsVariableSQL = lsVariableSQL & "INNER JOIN Employee ON Expenselog.EmployeeID = Employee.EmployeeID "
            lsVariableSQL = lsVariableSQL & "WHERE (((Expenselog.ApprovalStatus)=4) "
            lsVariableSQL += "AND ((Expenselog.EmployeeID)='" & Session("gs_UserID") & "')"
            lsVariableSQL = lsVariableSQL & ") GROUP BY Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, Project.ProjectID "
            lsVariableSQL = lsVariableSQL & "ORDER BY Expenselog.EmployeeID, Project.ProjectID;"

            'Fill treeview for rejected expenses. 
            'Step 1. get all value into table.
            Dim ltblDataEL As New DataTable

            ltblDataEL = gf_GetDataTable(Session("cnGlobal"), lsVariableSQL, 1, 100, 0, True)
            lstrProjectName = "" : lstrEmployeeName = "" : lstrChangeBreakProject = "" : lstrChangeBreakTE1 = ""
            If ltblDataEL.Rows.Count > 0 Then
                TN1.Visible = True
                Dim TopNodeSubmittedTime2 As System.Web.UI.WebControls.TreeNode
                TopNodeSubmittedTime2 = New TreeNode("Rejected Expenses", "REL")
                TN1.Nodes.Add(TopNodeSubmittedTime2)

                Dim liCounterEL As Integer
                Dim SubNodeSubmittedTime2 As System.Web.UI.WebControls.TreeNode = Nothing
                Dim SubDetailsNodeSubmittedTime2 As System.Web.UI.WebControls.TreeNode = Nothing
                Dim lstrMaxDate1 As String = "", lstrMinDate1 As String = "", lsDate1 As String = ""
                For liCounterEL = 0 To ltblDataEL.Rows.Count - 1
                    'Handle employee change break
                    If ltblDataEL.Rows(liCounterEL)("EmployeeID") <> lstrProjectName Then
                        lstrProjectName = ltblDataEL.Rows(liCounterEL)("EmployeeID")
                        lstrEmployeeName = ltblDataEL.Rows(liCounterEL)("EmpFName") & " " & ltblDataEL.Rows(liCounterEL)("EmpLName")
                        ' Rejected expense nodes carry REL, which selects the Rejected filter in
                        ' the click handler.
                        SubNodeSubmittedTime2 = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "REL")
                        TopNodeSubmittedTime2.ChildNodes.Add(SubNodeSubmittedTime2)
                    End If

                    'Handle project detail
                    lstrChangeBreakProject = ltblDataEL.Rows(liCounterEL)("ProjectID") & Chr(254) & lstrProjectName
                    lsDate1 = "" : lsDate1 = ltblDataEL.Rows(liCounterEL)("MaxofELDate") & ""
                    lstrMaxDate1 = lsDate1
                    lsDate1 = "" : lsDate1 = ltblDataEL.Rows(liCounterEL)("MinofELDate") & ""
                    lstrMinDate1 = lsDate1
                    lstrChangeBreakProject = lstrChangeBreakProject & Chr(254) & lstrMinDate1 & Chr(254) & lstrMaxDate1 & Chr(254) & "REL"

                    lstrEmployeeName = ltblDataEL.Rows(liCounterEL)("MaxOfProjectName") & " (" & FormatCurrency(ltblDataEL.Rows(liCounterEL)("SumOfAmount"), 2) & ")"


                    SubDetailsNodeSubmittedTime2 = New TreeNode(lstrEmployeeName, lstrChangeBreakProject)
                    SubNodeSubmittedTime2.ChildNodes.Add(SubDetailsNodeSubmittedTime2)
                Next
                TopNodeSubmittedTime2.Expanded = True
            End If

            ltblDataEL = Nothing

        End If
#End Region

#Region "Construction of sql for PO."

        ' Purchase orders with ApprovalStatus 1 where this user is the ApprovedBy person.
        lsVariableSQL = "SELECT PONumber, SubmittedBy, VendorID, PODate  FROM PurchaseOrder "
        lsVariableSQL = lsVariableSQL & "WHERE ApprovalStatus=1 "
        lsVariableSQL += "AND ApprovedBy='" & Session("gs_UserID") & "' ORDER BY PONumber"

        Dim ltblDataPO As New DataTable

        ltblDataPO = gf_GetDataTable(Session("cnGlobal"), lsVariableSQL, 0, 50, 0, False)
        lstrProjectName = "" : lstrEmployeeName = "" : lstrChangeBreakProject = "" : lstrChangeBreakTE1 = ""
        If ltblDataPO.Rows.Count > 0 Then
            TN1.Visible = True
            Dim liCounterPO As Int32

            Dim TopNodePO As TreeNode = New TreeNode("Submitted Purchase Order", "PO")

            TN1.Nodes.Add(TopNodePO)

            Dim SubNodePO As TreeNode = Nothing
            Dim child As TreeNode
            Dim lstrChangeBreak As String = String.Empty
            Dim lstrDeatils As String = String.Empty
            For liCounterPO = 0 To ltblDataPO.Rows.Count - 1

                'Handle submitter change break

                If ltblDataPO.Rows(liCounterPO)("SubmittedBy") <> lstrProjectName Then

                    ' The break is on SubmittedBy, so consecutive rows from the same submitter
                    ' share one group node.
                    lstrProjectName = ltblDataPO.Rows(liCounterPO)("SubmittedBy")
                    lstrEmployeeName = ltblDataPO.Rows(liCounterPO)("SubmittedBy")


                    ' Every submitter group gets the literal Value "PONumber". The click handler
                    ' uses it to recognise PO records beneath it.
                    SubNodePO = New TreeNode(lstrEmployeeName, "PONumber")

                    TopNodePO.ChildNodes.Add(SubNodePO)


                End If
                lstrDeatils = ltblDataPO.Rows(liCounterPO)("PONumber") & " (" & ltblDataPO.Rows(liCounterPO)("VendorID") & "-" & ltblDataPO.Rows(liCounterPO)("PODate") & ")"

                ' The record Value is only the PO number. The click handler stores it as
                ' NewPOCloneID.
                child = New TreeNode(lstrDeatils, ltblDataPO.Rows(liCounterPO)("PONumber"))

                SubNodePO.ChildNodes.Add(child)

            Next
            TopNodePO.Expanded = True

        End If
        ltblDataPO = Nothing
#End Region

#Region "Construction of SQL for Submitted Invoices"
        lstrProjectName = "" : lstrEmployeeName = "" : lstrChangeBreakProject = "" : lstrChangeBreakTE1 = ""

        ' SQL Server has to have the table name before *
        lsVariableSQL = "SELECT TransactionTable.SubmittedBy, TransactionTable.SubmittedBy AS EmpFName, '' AS EmpLName, "
        ' Invoices use SubmittedBy as the display name and an empty last name. TransactionInvNum
        ' is selected so each invoice gets its own node.
        lsVariableSQL = lsVariableSQL & " TransactionTable.ProjectID,TransactionTable.TransactionInvNum, "
        lsVariableSQL = lsVariableSQL & " MAX(TransactionTable.TransactionDate) as MaxofIRDate, MIN(TransactionTable.TransactionDate) as MinofIRDate "
        lsVariableSQL = lsVariableSQL & " ,'Billing' AS WorkflowType "
        lsVariableSQL = lsVariableSQL & " FROM TransactionTable INNER JOIN "
        lsVariableSQL = lsVariableSQL & " ( SELECT DISTINCT WorkFlow.LinkedRecordID FROM WorkFlow INNER JOIN"
        lsVariableSQL = lsVariableSQL & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        ' Latest-workflow selection for EntryType 9. The invoice number is the linked record ID.
        lsVariableSQL = lsVariableSQL & " FROM WorkFlow WHERE (WorkFlow.EntryType = 9) GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType"
        lsVariableSQL = lsVariableSQL & " ) LastWFItems"
        lsVariableSQL = lsVariableSQL & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated = LastWFItems.MaxofLastUpdated)"
        lsVariableSQL = lsVariableSQL & " WHERE (WorkFlow.EntryType = 9) AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "
        If (Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL += " AND (WorkFlow.SentTo='" & Session("gs_UserID") & "".ToUpper & "')"
        End If
        lsVariableSQL = lsVariableSQL & " ) WorkFlow "
        ' Joins on the invoice number. Grouping by SubmittedBy, invoice number and project gives
        ' one row per invoice per project.
        lsVariableSQL = lsVariableSQL & " ON TransactionTable.TransactionInvNum=WorkFlow.LinkedRecordID "
        ' Only unpaid invoices (PayID Null) dated within the last six months are listed.
        If Session("gs_DataProvider") <> "SQL" Then
            lsVariableSQL = lsVariableSQL & " WHERE (PayID IS NULL AND (TransactionTable.InvoiceDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#)) "
        Else
            lsVariableSQL = lsVariableSQL & " WHERE (PayID IS NULL AND (TransactionTable.InvoiceDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "')) "
        End If
        lblnGroupByProject = False
        If lblnGroupByProject Then
            lsVariableSQL = lsVariableSQL & " GROUP BY TransactionTable.ProjectID, TransactionTable.SubmittedBy, TransactionTable.TransactionInvNum"
            lsVariableSQL = lsVariableSQL & " ORDER BY TransactionTable.ProjectID,TransactionTable.SubmittedBy,TransactionTable.TransactionInvNum;"
        Else
            lsVariableSQL = lsVariableSQL & " GROUP BY TransactionTable.SubmittedBy, TransactionTable.TransactionInvNum,TransactionTable.ProjectID"
            ' Sorting by SubmittedBy keeps each submitter's invoices together for the control
            ' break, and then orders them by project and invoice number.
            lsVariableSQL = lsVariableSQL & " ORDER BY TransactionTable.SubmittedBy, TransactionTable.ProjectID,TransactionTable.TransactionInvNum;"
        End If

        Dim ltblDataIR As DataTable

        ltblDataIR = gf_GetDataTable(Session("CnGlobal"), lsVariableSQL, 1, 100, 0, True)

        If ltblDataIR IsNot Nothing Then
            If ltblDataIR.Rows.Count > 0 Then
                If lblnGroupByProject Then
                    TN1.Visible = True
                    Dim TopNodeInvoicesTime As System.Web.UI.WebControls.TreeNode
                    TopNodeInvoicesTime = New TreeNode("Submitted Invoices", "IR")
                    TN1.Nodes.Add(TopNodeInvoicesTime)

                    Dim SubDetailsNodeInvoicesTime As System.Web.UI.WebControls.TreeNode = Nothing
                    Dim SubNodeInvoicesTime As System.Web.UI.WebControls.TreeNode = Nothing
                    Dim lstrMaxDate1 As String = "", lstrMinDate1 As String = "", lsDate1 As String = ""

                    'Submitted Invoices.
                    For liCounter = 0 To ltblDataIR.Rows.Count - 1
                        'Handle project change break
                        If ltblDataIR.Rows(liCounter)("ProjectID") <> lstrProjectName Then
                            lstrProjectName = ltblDataIR.Rows(liCounter)("ProjectID")
                            lstrEmployeeName = "(" & lstrProjectName & ") "
                            SubNodeInvoicesTime = New TreeNode(lstrProjectName, lstrProjectName & Chr(254) & "IR")
                            TopNodeInvoicesTime.ChildNodes.Add(SubNodeInvoicesTime)
                        End If

                        Dim VCSTR As String = ""
                        VCSTR = ltblDataIR.Rows(liCounter)("InvoiceAmount") & ""

                        lstrChangeBreakTE1 = ltblDataIR.Rows(liCounter)("SubmittedBy") & Chr(254) & lstrProjectName
                        lsDate1 = "" : lsDate1 = ltblDataIR.Rows(liCounter)("MaxofIRDate") & ""
                        lstrMaxDate1 = lsDate1
                        lsDate1 = "" : lsDate1 = ltblDataIR.Rows(liCounter)("MinofIRDate") & ""
                        lstrMinDate1 = lsDate1
                        lstrChangeBreakTE1 = lstrChangeBreakTE1 & Chr(254) & lstrMinDate1 & Chr(254) & lstrMaxDate1 & Chr(254) & "IR" & Chr(254) & ltblDataIR.Rows(liCounter)("TransactionInvNum")

                        lstrEmployeeName = ltblDataIR.Rows(liCounter)("EmpFName") & " " _
                            & ltblDataIR.Rows(liCounter)("EmpLName") & " (" _
                            & ltblDataIR.Rows(liCounter)("TransactionInvNum") & ") - " _
                            & FormatCurrency(VCSTR, 2)

                        SubDetailsNodeInvoicesTime = New TreeNode(lstrEmployeeName, lstrChangeBreakTE1)
                        SubNodeInvoicesTime.ChildNodes.Add(SubDetailsNodeInvoicesTime)
                    Next

                    TopNodeInvoicesTime.Expanded = True

                Else
                    TN1.Visible = True
                    Dim TopNodeInvoicesTime1 As System.Web.UI.WebControls.TreeNode
                    TopNodeInvoicesTime1 = New TreeNode("Submitted Invoices", "IR")
                    TN1.Nodes.Add(TopNodeInvoicesTime1)

                    Dim SubNodeInvoicesTime As System.Web.UI.WebControls.TreeNode = Nothing
                    Dim lsMaxDate As String = "", lsMinDate As String = "", lsDate As String = ""
                    Dim lstrName As String = ""

                    'Submitted Invoices.
                    For liCounter = 0 To ltblDataIR.Rows.Count - 1
                        'Handle employee change break
                        If ltblDataIR.Rows(liCounter)("SubmittedBy") <> lstrProjectName Then
                            lstrProjectName = ltblDataIR.Rows(liCounter)("SubmittedBy")
                            lstrEmployeeName = ltblDataIR.Rows(liCounter)("EmpFName") & " " & ltblDataIR.Rows(liCounter)("EmpLName")
                            ' The group Value is "SubmittedBy<Chr(254)>IR". A click on it collects
                            ' the field 5 invoice numbers of all its children.
                            SubNodeInvoicesTime = New TreeNode(lstrEmployeeName, lstrProjectName & Chr(254) & "IR")
                            TopNodeInvoicesTime1.ChildNodes.Add(SubNodeInvoicesTime)
                        End If

                        'Handle invoice detail
                        Dim SubNodeInvoicesTime2 As System.Web.UI.WebControls.TreeNode = Nothing
                        lstrEmployeeChangeBreak = ""

                        lstrEmployeeChangeBreak = ltblDataIR.Rows(liCounter)("ProjectID") & Chr(254) & lstrProjectName
                        lsDate = "" : lsDate = ltblDataIR.Rows(liCounter)("MaxofIRDate") & ""
                        lsMaxDate = lsDate
                        lsDate = "" : lsDate = ltblDataIR.Rows(liCounter)("MinofIRDate") & ""
                        lsMinDate = lsDate

                        ' The record Value has six fields: ProjectID, SubmittedBy, first date,
                        ' last date, IR, and the invoice number. Field 5 is what the click handler
                        ' quotes and stores.
                        lstrEmployeeChangeBreak = lstrEmployeeChangeBreak & Chr(254) & lsMinDate & Chr(254) & lsMaxDate & Chr(254) & "IR" & Chr(254) & ltblDataIR.Rows(liCounter)("TransactionInvNum")

                        ' The visible text is "ProjectID (InvoiceNumber) ", with no amount.
                        lstrName = ltblDataIR.Rows(liCounter)("ProjectID") & " (" & ltblDataIR.Rows(liCounter)("TransactionInvNum") & ") "
                        SubNodeInvoicesTime2 = New TreeNode(lstrName, lstrEmployeeChangeBreak)
                        SubNodeInvoicesTime.ChildNodes.Add(SubNodeInvoicesTime2)
                    Next
                    TopNodeInvoicesTime1.Expanded = True
                End If
            End If
        End If
        ltblDataIR = Nothing

#End Region


#Region "Construction of SQL for Budgets and Estimates"

        lstrProjectName = "" : lstrEmployeeName = "" : lstrChangeBreakProject = "" : lstrChangeBreakTE1 = ""

        ' One row per BudgetID, with its EmployeeID, the highest pending workflow action and the
        ' creation date range. The rows come from the Budget table joined to its latest workflow
        ' entries.
        lsVariableSQL = "SELECT Budget.BudgetID,  Max(Budget.EmployeeID) as EmployeeID,   MAX(WorkFlow.WorkFlowAction) as WorkFlowAction , Max(Budget.CreatedOn) as MaxCreatedOn, Min(Budget.CreatedOn) as MinCreatedOn"
        lsVariableSQL = lsVariableSQL & " FROM Budget  INNER JOIN"
        lsVariableSQL = lsVariableSQL & " (SELECT DISTINCT WorkFlow.LinkedRecordID,WorkFlow.WorkFlowAction"
        lsVariableSQL = lsVariableSQL & " FROM WorkFlow      INNER JOIN"
        lsVariableSQL = lsVariableSQL & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        ' enTables.Budget selects the workflow entry type for budgets.
        lsVariableSQL = lsVariableSQL & "  FROM WorkFlow  WHERE (WorkFlow.EntryType = " & enTables.Budget & ") GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems "
        lsVariableSQL = lsVariableSQL & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID"
        lsVariableSQL = lsVariableSQL & " AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated = LastWFItems.MaxofLastUpdated)"
        lsVariableSQL = lsVariableSQL & "  WHERE (WorkFlow.EntryType = " & enTables.Budget & ")  AND (WorkFlow.WorkFlowAction=1  OR WorkFlow.WorkFlowAction=3)"
        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL = lsVariableSQL & " AND (WorkFlow.SentTo='" & Session("gs_UserID").ToString & "')"
        End If
        ' The join matches BudgetID to the linked record ID of the pending workflow rows.
        lsVariableSQL = lsVariableSQL & " " & vbTab & ") WorkFlow ON Budget.BudgetID=WorkFlow.LinkedRecordID"

        If Session("gs_DataProvider") <> "SQL" Then
            lsVariableSQL = lsVariableSQL & " WHERE (Budget.CreatedOn > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#)"
        Else
            lsVariableSQL = lsVariableSQL & " WHERE (Budget.CreatedOn > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "')"
        End If

        lsVariableSQL = lsVariableSQL & " GROUP BY Budget.BudgetID"
        Dim TNTMP As DataTable
        ' This query has no ORDER BY, so rows for one employee are grouped only as far as the
        ' returned order keeps them together.
        TNTMP = gf_GetDataTable(Session("CnGlobal"), lsVariableSQL, 1, 100, 0, True)
        Dim liRows As Integer

        Dim topmichen As System.Web.UI.WebControls.TreeNode
        Dim MidNodeInvoicesTime As TreeNode = Nothing
        If TNTMP IsNot Nothing Then
            If TNTMP.Rows.Count > 0 Then
                TN1.Visible = True
                topmichen = New TreeNode("Submitted " & Session("Budget_CustomLabel").ToString, "BU")
                TN1.Nodes.Add(topmichen)

                Dim DeptNodeTME1 As System.Web.UI.WebControls.TreeNode = Nothing
                Dim SUBNODETIME1 As System.Web.UI.WebControls.TreeNode = Nothing

                Dim smaxDate1 As String = "", sMinDate1 As String = "", SUBD1 As String = "", DeptNodeTE1 As String = "", stempRecordValue As String = ""
                Dim TempCurrentProjectID4 = String.Empty
                Dim lstrBudgetName As String

                For liRows = 0 To TNTMP.Rows.Count - 1
                    ' A null or blank EmployeeID is replaced with a single space. The comparison
                    ' and the group header then always work with a string.
                    If String.IsNullOrWhiteSpace(Convert.ToString(TNTMP.Rows(liRows)("EmployeeID"))) Then TNTMP.Rows(liRows)("EmployeeID") = " "
                    'If employee id is change then
                    If TNTMP.Rows(liRows)("EmployeeID") <> lstrProjectName Then 'reset group name
                        lstrProjectName = TNTMP.Rows(liRows)("EmployeeID")
                        TempCurrentProjectID4 = TNTMP.Rows(liRows)("EmployeeID")
                        'add new group header
                        DeptNodeTME1 = New TreeNode(lstrProjectName, lstrProjectName & Chr(254) & "Budget")
                        ' The group Value is "EmployeeID<Chr(254)>Budget". Its text is the
                        ' employee ID itself.
                        topmichen.ChildNodes.Add(DeptNodeTME1)
                        'goto next step
                    End If
                    'Get group detail
                    'get maxdate for record in this group
                    DeptNodeTE1 = TNTMP.Rows(liRows)("BudgetID") & Chr(254) & lstrProjectName
                    smaxDate1 = "" : smaxDate1 = TNTMP.Rows(liRows)("MaxCreatedOn") & ""
                    sMinDate1 = "" : sMinDate1 = TNTMP.Rows(liRows)("MinCreatedOn") & ""
                    'get mindate in this group

                    stempRecordValue = TNTMP.Rows(liRows)("BudgetID").ToString & Chr(254) & sMinDate1 & Chr(254)
                    stempRecordValue = stempRecordValue & smaxDate1 & Chr(254) & "BudgetID" & Chr(254)
                    ' The record Value has six fields: BudgetID, first date, last date,
                    ' "BudgetID", a GUID made fresh on each build, and the workflow action in
                    ' brackets. The click handler reads field 0 as the budget ID.
                    SUBD1 = stempRecordValue + Guid.NewGuid.ToString & Chr(254) & "[" & TNTMP.Rows(liRows)("WorkFlowAction") & "]"
                    ' The text shows the ID, e.g. "Budget ID [42]".
                    lstrBudgetName = "Budget ID [" & TNTMP.Rows(liRows)("BudgetID") & "]"
                    MidNodeInvoicesTime = New TreeNode(lstrBudgetName, SUBD1)
                    DeptNodeTME1.ChildNodes.Add(MidNodeInvoicesTime)
                Next
                topmichen.Expanded = True
            End If
        End If

        lstrProjectName = "" : lstrEmployeeName = ""

        ' Estimates are read from the same Budget table. They are picked out only by having
        ' workflow entries of type enTables.Estimates.
        lsVariableSQL = "SELECT Budget.BudgetID,  Max(Budget.EmployeeID) as EmployeeID,   MAX(WorkFlow.WorkFlowAction) as WorkFlowAction , Max(Budget.CreatedOn) as MaxCreatedOn, Min(Budget.CreatedOn) as MinCreatedOn"
        lsVariableSQL = lsVariableSQL & " FROM Budget  INNER JOIN"
        lsVariableSQL = lsVariableSQL & " (SELECT DISTINCT WorkFlow.LinkedRecordID,WorkFlow.WorkFlowAction"
        lsVariableSQL = lsVariableSQL & " FROM WorkFlow      INNER JOIN"
        lsVariableSQL = lsVariableSQL & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        lsVariableSQL = lsVariableSQL & "  FROM WorkFlow  WHERE (WorkFlow.EntryType = " & enTables.Estimates & ") GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems "
        lsVariableSQL = lsVariableSQL & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID"
        lsVariableSQL = lsVariableSQL & " AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated = LastWFItems.MaxofLastUpdated)"
        lsVariableSQL = lsVariableSQL & "  WHERE (WorkFlow.EntryType = " & enTables.Estimates & ")  AND (WorkFlow.WorkFlowAction=1  OR WorkFlow.WorkFlowAction=3)"
        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lsVariableSQL = lsVariableSQL & " AND (WorkFlow.SentTo='" & Session("gs_UserID").ToString & "')"
        End If
        lsVariableSQL = lsVariableSQL & " " & vbTab & ") WorkFlow ON Budget.BudgetID=WorkFlow.LinkedRecordID"

        If Session("gs_DataProvider") <> "SQL" Then
            lsVariableSQL = lsVariableSQL & " WHERE (Budget.CreatedOn > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#)"
        Else
            lsVariableSQL = lsVariableSQL & " WHERE (Budget.CreatedOn > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "')"
        End If

        lsVariableSQL = lsVariableSQL & " GROUP BY Budget.BudgetID"

        Dim TNTMPes As System.Web.UI.WebControls.TreeNode
        Dim MidNodeInvoicesTimees As TreeNode = Nothing


        TNTMP = Nothing
        ' The budget results are dropped, and the estimate results are loaded into the same
        ' variable.
        TNTMP = gf_GetDataTable(Session("CnGlobal"), lsVariableSQL, 1, 100, 0, True)
        If TNTMP IsNot Nothing Then
            If TNTMP.Rows.Count > 0 Then
                TN1.Visible = True
                ' The top node text uses the Estimate custom label from Session. Its Value, "ES",
                ' routes record clicks to the estimate screen.
                TNTMPes = New TreeNode("Submitted " & Session("Estimate_CustomLabel").ToString, "ES")
                TN1.Nodes.Add(TNTMPes)

                Dim DeptNodeTMES1 As System.Web.UI.WebControls.TreeNode = Nothing
                Dim SUBNODETIMES1 As System.Web.UI.WebControls.TreeNode = Nothing

                Dim smaxDateES As String = "", sMinDateES As String = "", SUBDES As String = "", DeptNodeTE1ES As String = "", stempRecordValueES As String = ""
                Dim TempCurrentProjectIDES = String.Empty
                Dim lstrEstimateName As String

                For liRows = 0 To TNTMP.Rows.Count - 1
                    If String.IsNullOrWhiteSpace(Convert.ToString(TNTMP.Rows(liRows)("EmployeeID"))) Then TNTMP.Rows(liRows)("EmployeeID") = " "
                    'If employee id is change then
                    If TNTMP.Rows(liRows)("EmployeeID") <> lstrProjectName Then 'reset group name
                        lstrProjectName = TNTMP.Rows(liRows)("EmployeeID")
                        TempCurrentProjectIDES = TNTMP.Rows(liRows)("EmployeeID")
                        'add new group header
                        DeptNodeTMES1 = New TreeNode(lstrProjectName, lstrProjectName & Chr(254) & "Estimate")
                        ' Estimate groups carry the "Estimate" tag and are built in the same
                        ' employee control break as budgets.
                        TNTMPes.ChildNodes.Add(DeptNodeTMES1)
                        'goto next step
                    End If
                    'Get group detail
                    'get maxdate for record in this group
                    DeptNodeTE1ES = TNTMP.Rows(liRows)("BudgetID") & Chr(254) & lstrProjectName
                    smaxDateES = "" : smaxDateES = TNTMP.Rows(liRows)("MaxCreatedOn") & ""
                    sMinDateES = "" : sMinDateES = TNTMP.Rows(liRows)("MinCreatedOn") & ""

                    stempRecordValueES = TNTMP.Rows(liRows)("BudgetID").ToString & Chr(254) & sMinDateES & Chr(254)
                    stempRecordValueES = stempRecordValueES & smaxDateES & Chr(254) & "BudgetID" & Chr(254)
                    ' Same six-field record Value as budgets. Field 0 is stored as
                    ' ShowSubmittedEstimateID when clicked.
                    SUBDES = stempRecordValueES + Guid.NewGuid.ToString & Chr(254) & "[" & TNTMP.Rows(liRows)("WorkFlowAction") & "]"
                    lstrEstimateName = "Estimate ID [" & TNTMP.Rows(liRows)("BudgetID") & "]"
                    MidNodeInvoicesTimees = New TreeNode(lstrEstimateName, SUBDES)
                    DeptNodeTMES1.ChildNodes.Add(MidNodeInvoicesTimees)
                    'go to next record
                Next
                TNTMPes.Expanded = True
            End If
        End If

#End Region

    End Sub

    ''' <summary>
    ''' Counts the current user's active recurring schedules that are due. If any are, it opens the
    ''' memorized-invoice list in a popup window. Errors are swallowed, and then no popup appears.
    ''' </summary>
    Protected Sub fp_CheckMemorizedInvoices()
        Try
            Dim QueryResult As String

            Dim mySQL As String = "SELECT Count(*) AS CountOfTransactionID FROM ("

            ' The three UNION parts gather schedules linked to an active project through
            ' TransactionTable, through RetainerHistory, or directly by ProjectID. UNION removes
            ' rows that appear in more than one part.
            mySQL &= "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            mySQL &= "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            mySQL &= "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            mySQL &= "UNION "
            mySQL &= "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            mySQL &= "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID) "
            mySQL &= "INNER JOIN Project ON RetainerHistory.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            mySQL &= "UNION "
            mySQL &= " SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            mySQL &= " RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules "
            mySQL &= " INNER JOIN Project ON RecurringSchedules.ProjectID = Project.ProjectID) WHERE Project.ProjectStatus='Active' "
            ' The union becomes a derived table, so one WHERE clause can filter all three sources.
            mySQL &= ") AS PARTIALTABLE "

            ' Only active schedules (isInActive 0) with a non-negative ProcessCounter that belong
            ' to the user are counted.
            mySQL += "WHERE ProcessCounter >= 0 AND isInActive=0 AND PARTIALTABLE.EmployeeID='" & Session("gs_UserID") & "' AND "
            ' StartDate plus ProcessCounter adds that many days. With a start of 1 March and a
            ' counter of 10, the schedule is due from 11 March. SQL compares against today's date
            ' as a 10-character ISO string, and other providers use Now().
            mySQL &= "(Startdate + ProcessCounter) <= " & If(Session("gs_DataProvider").ToString.ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") & " AND "

            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' RecurOption 1 is always due. Option 2 is due while StartDate+ProcessCounter is
                ' no later than RecurValue−2. Option 3 is due while ProcessCounter is below
                ' RecurValue.
                mySQL &= "(1=CASE WHEN(RecurOption = 1) THEN 1 ELSE " &
                               "CASE WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) THEN 1 ELSE " &
                                    "CASE WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 " &
                     "ELSE 0 END END END);"
            Else
                ' The non-SQL form uses nested IIF. Here option 2 compares
                ' StartDate+ProcessCounter with RecurValue itself.
                mySQL &= _
                    "(1=IIF(RecurOption=1, 1," & _
                              "IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, " & _
                                   "IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));"

            End If
            QueryResult = gf_ExecuteQueryScalar(mySQL, System.Web.HttpContext.Current.Session("cnGlobal"))
            ' An empty scalar is treated as a count of zero before the numeric comparison below.
            If QueryResult.Trim = "" Then QueryResult = "0"
            If QueryResult > 0 Then
                ' Uses the same type and key ("MyWin") as the once-per-session script in
                ' Page_PreRenderComplete, so only one of the two blocks is emitted in the same
                ' request.
                ClientScript.RegisterClientScriptBlock(GetType(Home), "MyWin", "<script language=Javascript> var Wnd=window.open('Billing/MemorizedInvoicesList.aspx','FileAttach','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Wnd.focus()</script>")
                gp_MessageAlert(6, Me.Page, False)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
