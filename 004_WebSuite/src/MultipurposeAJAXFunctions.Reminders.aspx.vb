' Builds an HTML tree of every reminder that applies to the signed-in user and writes it straight
' into the page response. A single routine runs a series of independent queries against the
' session's global OleDb connection: employee reminders, important dates, projects due, retainer
' shortfalls, scheduled billing, unprinted and draft invoices, pending approvals, to-do tasks, and
' unsubmitted time and expense entries. Each section sits in its own Try block, so a failing query
' is passed to gp_ExceptionHandler and the following sections still run. Each non-empty section
' appends one "folder" item, holding a nested list of "file" items, to a shared string and adds
' one to a section counter. Session values supply the user ID, data provider, security flags and
' display labels, and the provider decides how date literals are written.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols

Imports System.Data.OleDb

Imports System.Web.UI
Imports TBWebAppCommon.clsConstants
Imports TBWebAppCommon.clsDBIO
Imports TBWebAppCommon.clsMessages
Imports BQTimeLock2015X

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage

#Region " Not directly Callable AJAX Functions  "

#Region " Function Parts "
#Region " Begin part 6 of this function "
    ''' <summary>
    ''' pDateFrom is the reference date, and its meaning differs by section. Reminders, important
    ''' dates and RemindOn must fall on or after it, project due dates must equal it, and billing
    ''' rows and late tasks must fall on or before it. The result is written to Response rather than
    ''' returned, so the caller must let this output reach the client.
    ''' </summary>
    Private Sub fp_getReminder(ByVal pDateFrom As Date)
        Dim sqlString As String = ""
        Dim sReminder As String
        Dim rsX As IDataReader = Nothing
        Dim lNumOfItems As Integer = 0
        Dim sDueProjectIDs As String = ""
        Dim sProjectList As String = ""
        Dim iTotalLateReminders As Integer = 0
        ' Concatenating with "" turns a missing session value into an empty string. Doubling each
        ' single quote lets the ID sit inside the quoted SQL literals that every query below
        ' builds.
        Dim sSqlUserID As String = Replace(Session("gs_UserID") & "", "'", "''")
        Try
            Try
                ' The user ID SUPERVISOR, compared without regard to case, sees reminders from
                ' every employee row. Any other user sees only rows whose ReminderFor names them
                ' directly or through one of their employee groups.
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    sqlString = "SELECT EmpReminderDate, " &
                    " EmpReminderMessage, " &
                    "IsSub, " &
                    "EmployeeID " &
                    "FROM Employee " &
                    "WHERE ((ReminderFor " &
                    " LIKE '%" & Chr(254) & sSqlUserID & Chr(254) & "%') "

                    'Get EGID
                    Dim tEGIDtable As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection),
                        "SELECT DISTINCT EGID FROM EmployeeGroupDetail WHERE EmployeeID = '" & sSqlUserID & "';", True)
                    ' A group token is marked by Chr(251) right after the opening delimiter, which
                    ' keeps group IDs apart from user IDs. Each group the user belongs to adds one
                    ' OR alternative. With no groups, only the direct match applies.
                    If tEGIDtable.Rows.Count > 0 Then
                        For Each row As DataRow In tEGIDtable.Rows
                            sqlString += " OR (ReminderFor LIKE '%" & Chr(254) & Chr(251) & Replace(row("EGID") & "", "'", "''") & Chr(254) & "%') "
                        Next
                    End If

                    ' This closes the OR group and leaves the string ending in an open date
                    ' comparison, the same ending the SUPERVISOR branch produces. That lets the
                    ' shared provider code below finish either query the same way.
                    sqlString += ") AND( EmpReminderDate "
                    tEGIDtable = Nothing
                Else
                    sqlString = "SELECT EmpReminderDate, " &
                    " EmpReminderMessage, " &
                    "IsSub, " &
                    "EmployeeID " &
                    "FROM Employee " &
                    "WHERE ( EmpReminderDate "
                End If

                ' A Jet provider needs dates between # signs; every other provider gets a quoted
                ' string. Both use MakeUSDATE so the literal has the same layout either way. The
                ' closing parenthesis ends the date condition opened above.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString += ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
                Else
                    sqlString += ">= '" & MakeUSDATE(pDateFrom, False) & "') "
                End If
                ' Only reminders with EmpReminderOnOff set to a nonzero value count. Without this
                ' line, reminders that were switched off would still be listed.
                sqlString += " AND (EmpReminderOnOff <> 0);"

                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                sReminder = "<ul>"
                Dim lIsSub As Integer = 0
                Dim sReminderDate As String = ""
                lNumOfItems = 0
                sProjectList = "<ul id='browser' class='treeview-gray'>" ' UL Items

                ' Each row becomes one file item. IsSub 0 selects the employee label and any other
                ' value selects the vendor label. The ID and message are HTML-encoded, but the
                ' labels and the date are inserted as they are.
                Do While rsX.Read
                    'Reminder List
                    sReminder = sReminder &
                    "<li>" & "<span class='file'>" &
                    IIf(rsX("IsSub") = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel")) & " (" &
                    Server.HtmlEncode(rsX("EmployeeID") & "") & ") " &
                    "Reminder dated " & rsX("EmpReminderDate") & " : " &
                    Server.HtmlEncode(rsX("EmpReminderMessage") & "") & "</span>" &
                    "</li>"

                    lNumOfItems = lNumOfItems + 1
                    ' These two values are overwritten on each row, so after the loop they hold
                    ' the last row read. The folder header uses them. For example, with three
                    ' reminders the header shows the third row's label and date and says "You have
                    ' 3 reminder(s)".
                    lIsSub = rsX("IsSub")
                    sReminderDate = rsX("EmpReminderDate") & ""
                Loop

                ' The reader is closed before the next query reuses rsX. The Finally block repeats
                ' the call so that a reader left open by an exception in the loop also gets
                ' closed.
                gp_CloseReader(rsX)

                'build Reminder HTML
                If lNumOfItems > 0 Then
                    ' The trailing "</ul></li>" closes both the list opened in sReminder and this
                    ' folder item. Every later section follows the same pattern with its own local
                    ' list string.
                    sProjectList = sProjectList &
                    "<li>" & "<span class='folder'>" &
                    IIf(lIsSub = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel")) & " Reminder dated " & sReminderDate & " : " &
                    " You have " & lNumOfItems & " reminder(s)" & "</span>" &
                    sReminder & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
                'End of Employee Reminder------------------------------------------------------------------------
            Catch ex As Exception
                ' An exception is logged through gp_ExceptionHandler, and processing continues
                ' with the next section. Whatever earlier sections already appended to
                ' sProjectList is kept.
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            ' The important-date section uses the same ReminderFor and group matching as the
            ' reminder section. It filters on EmpNextImpDate and the EmpLoadReminder flag instead.
            Try
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    sqlString = "SELECT EmpNextImpDate, " &
                    "IsSub, " &
                    "EmployeeID " &
                    "FROM Employee " &
                    "WHERE ((ReminderFor " &
                    " LIKE '%" & Chr(254) & sSqlUserID & Chr(254) & "%') "

                    'Get EGID
                    Dim tEGIDtable As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection),
                        "SELECT DISTINCT EGID FROM EmployeeGroupDetail WHERE EmployeeID = '" & sSqlUserID & "';", True)
                    If tEGIDtable.Rows.Count > 0 Then
                        For Each row As DataRow In tEGIDtable.Rows
                            sqlString += " OR (ReminderFor LIKE '%" & Chr(254) & Chr(251) & Replace(row("EGID") & "", "'", "''") & Chr(254) & "%') "
                        Next
                    End If

                    ' As in the reminder query, this closes the ReminderFor OR group and opens the
                    ' date comparison that the provider branch completes.
                    sqlString += ") AND( EmpNextImpDate "
                    tEGIDtable = Nothing
                Else
                    sqlString = "SELECT EmpNextImpDate, " &
                    "IsSub, " &
                    "EmployeeID " &
                    "FROM Employee " &
                    "WHERE ( EmpNextImpDate "
                End If

                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString += ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
                Else
                    sqlString += ">= '" & MakeUSDATE(pDateFrom, False) & "') "
                End If
                ' Only employees with EmpLoadReminder set to a nonzero value produce an
                ' important-date item.
                sqlString += " AND (EmpLoadReminder <> 0);"

                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                Dim iCounter As Integer = 0
                Dim sDueProjectList, aProjectID As String
                sDueProjectList = "<ul>"
                aProjectID = ""
                iCounter = 0
                Do While rsX.Read
                    ' CDate fails on a NULL date; that is not possible here, because the WHERE
                    ' comparison excludes NULL EmpNextImpDate values. ToShortDateString formats
                    ' the date using the server's current culture.
                    sDueProjectList = sDueProjectList &
                    "<li>" & "<span class='file'>" &
                    Server.HtmlEncode(rsX("EmployeeID") & "") & " Important Date Reminder : Next important date for you  is " & CDate(rsX("EmpNextImpDate")).ToShortDateString & "</span>" &
                    "</li>"
                    iCounter = iCounter + 1
                Loop

                If iCounter > 0 Then
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                    "Important Date Reminder :  You have " & iCounter & " important date reminder(s)" &
                    "</span>" & sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If

                gp_CloseReader(rsX)

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try
            '--- End of Employee Load in Rem list

            Try
                ' The projects-due section uses two separate project security rights, and both may
                ' apply at once. Lacking right 14 joins EmployeeControl with ControlType 1, which
                ' limits results to projects linked to the user. Lacking right 4 further limits
                ' them to projects whose EmployeeID is the user.
                sqlString = "SELECT ProjectID FROM Project "
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True And Not gf_GetSingleSecuritySetting(SecurityModuleID.Project, 14) Then ' Does not have right
                    sqlString &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & sSqlUserID & "') EC "
                    sqlString &= " ON Project.ProjectID = EC.ControlID "
                End If

                ' A project is listed only when DueDate equals pDateFrom exactly and its status is
                ' not Canceled, Inactive or Completed. A project past its due date is not listed
                ' again.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString &= " WHERE (DueDate=#" & MakeUSDATE(pDateFrom, False) &
                    "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed') "
                Else
                    sqlString &= " WHERE (DueDate='" & MakeUSDATE(pDateFrom, False) &
                    "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed') "
                End If
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True And Not gf_GetSingleSecuritySetting(SecurityModuleID.Project, 4) Then ' Does not have right
                    sqlString &= " AND Project.EmployeeID = '" & sSqlUserID & "'"
                End If

                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                lNumOfItems = 0

                Do While rsX.Read
                    ' The IDs are collected into a flat string, each followed by ", ", rather than
                    ' into nested file items.
                    sDueProjectIDs = sDueProjectIDs & Server.HtmlEncode(rsX("ProjectID") & "") & ", "
                    lNumOfItems = lNumOfItems + 1
                Loop
                gp_CloseReader(rsX)

                If lNumOfItems > 0 Then
                    ' Trimming removes the final space and Substring then drops the trailing
                    ' comma. For example, "P1, P2, " becomes "P1, P2,", then "P1, P2". This only
                    ' runs when at least one row was read, so the string is never empty here.
                    sDueProjectIDs = sDueProjectIDs.Trim.Substring(0, sDueProjectIDs.Trim.Length - 1)
                    ' The count selects the wording. With one project and a label of Project the
                    ' text is "1 Project [P1] is due today."; with two it is "2 Projects [P1, P2]
                    ' are due today.", with an s appended to the label.
                    If lNumOfItems = 1 Then
                        sDueProjectIDs = lNumOfItems & " " & Session("gs_Project_CusLabels_0") & " [" & sDueProjectIDs & "] is due today."
                    Else
                        sDueProjectIDs = lNumOfItems & " " & Session("gs_Project_CusLabels_0") & "s [" & sDueProjectIDs & "] are due today."
                    End If

                    ' This folder item has no nested list; the joined IDs appear directly in its
                    ' span.
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" & Session("gs_Project_CusLabels_0") & " Due Date Reminder : " & sDueProjectIDs & "</span></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            ' Projects - Minimum Retainer Reminders
            Try
                ' Received sums TransactionPayAmtApplied per project over rows whose
                ' TransactionInvNum is '0', leaving out the '{CLIENT RETAINER}' project ID.
                ' Applied sums PRA per project over all transactions. Because the joins are LEFT
                ' joins, every project appears, and Received and Applied are NULL where no
                ' matching rows exist.
                sqlString = "SELECT ProjectID, Project.MinimumRetainer, (Received - Applied) AS RetainerAvailable From (Project LEFT JOIN"
                sqlString &= " (SELECT * FROM "
                sqlString &= " (SELECT ProjectID AS P1, SUM(TransactionTable.TransactionPayAmtApplied) AS Received "
                sqlString &= " FROM TransactionTable WHERE TransactionTable.TransactionInvNum='0' And ProjectID <>'{CLIENT RETAINER}' "
                sqlString &= " GROUP BY TransactionTable.ProjectID) AS RetainerReceived "
                sqlString &= " LEFT JOIN "
                sqlString &= " (SELECT ProjectID AS P2, SUM(TransactionTable.PRA) AS Applied "
                sqlString &= " FROM TransactionTable "
                sqlString &= " GROUP BY TransactionTable.ProjectID) AS RetainerPaid "
                sqlString &= " ON RetainerReceived.P1 = RetainerPaid.P2"
                sqlString &= " ) Q1 ON Project.ProjectID = Q1.P1)"
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True And Not gf_GetSingleSecuritySetting(SecurityModuleID.Project, 14) Then ' Does not have right
                    ' This join follows the closing parenthesis of the FROM expression, so it
                    ' applies to the already joined Project and Q1 set. Users lacking right 14 see
                    ' only their controlled projects.
                    sqlString &= "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & sSqlUserID & "') EC "
                    sqlString &= "ON Project.ProjectID = EC.ControlID "
                End If
                ' A project is listed when its available retainer is below its minimum. For
                ' example, a minimum of 500 with 800 received and 400 applied leaves 400, so the
                ' project is listed. The second clause also lists projects with a positive minimum
                ' whose available amount is NULL, because a comparison with NULL alone would never
                ' be true.
                sqlString &= " WHERE (Project.MinimumRetainer > (Received - Applied) "
                sqlString &= " OR (Project.MinimumRetainer > 0 AND (Received - Applied) IS NULL)) "

                If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True And Not gf_GetSingleSecuritySetting(SecurityModuleID.Project, 4) Then ' Does not have right
                    sqlString &= " AND Project.EmployeeID = '" & sSqlUserID & "'"
                End If
                sqlString &= " ;"

                Dim iCounter As Integer = 0
                Dim sDueProjectList As String = "<ul>"
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                Do While rsX.Read
                    iCounter = iCounter + 1
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" &
                        "Minimum Retainer Reminder for " & Session("gs_Project_CusLabels_0") & ": " &
                            Server.HtmlEncode(rsX("ProjectID") & "") &
                            " Minimum Retainer/Available Retainer: " &
                            FormatCurrency(IIf(Not (IsDBNull(rsX("MinimumRetainer"))), rsX("MinimumRetainer"), 0),
                                gs_DecimalPlaces, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & "/" &
                            FormatCurrency(IIf(Not (IsDBNull(rsX("RetainerAvailable"))), rsX("RetainerAvailable"), 0),
                                gs_DecimalPlaces, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) &
                        "</span>" &
                        "</li>"
                Loop

                gp_CloseReader(rsX)

                If iCounter > 0 Then
                    sProjectList = sProjectList &
                        "<li>" & "<span class='folder'>" &
                        Session("gs_Project_CusLabels_0") & " Minimum Retainer Reminder : " &
                            "You have " & iCounter & " Minimum Retainer Reminder  " &
                         "</span>" & sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try
            '--- End of Projects Minimum Retainer Reminders
            Try
                ' For Jet, DISTINCTROW is added after SELECT; other providers get a plain SELECT.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString = "SELECT DISTINCTROW BSDCounter,  "
                Else
                    sqlString = "SELECT BSDCounter, "
                End If

                sqlString &= " BSDAmount, ProjectID "
                sqlString &= " FROM BillingScheduleDetail"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString &= " WHERE (((BillingScheduleDetail.BSDDate)<= #" & MakeUSDATE(pDateFrom, False) & "#) AND"
                Else
                    sqlString &= " WHERE (((BillingScheduleDetail.BSDDate)<= '" & MakeUSDATE(pDateFrom, False) & "') AND"
                End If
                ' AND binds tighter than OR, so rows match in two ways. They match when they are
                ' dated on or before pDateFrom with a NULL status, or whenever BSDStatus is
                ' anything other than 'P'.
                sqlString &= " ((BillingScheduleDetail.BSDStatus) Is Null)) OR "
                sqlString &= " (((BillingScheduleDetail.BSDStatus)<>'P'));"

                Dim iCounter As Integer = 0
                Dim sDueProjectList As String = "<ul>"
                Dim dTotalBillAmount As Double = 0
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                Do While rsX.Read
                    iCounter = iCounter + 1
                    ' dTotalBillAmount adds up the BSDAmount of every listed row and is shown in
                    ' the folder header. Each item shows its own raw amount after gs_decCurrSym.
                    dTotalBillAmount = dTotalBillAmount + rsX("BSDAmount")
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" &
                        "Process Invoice for " & Server.HtmlEncode(rsX("ProjectID") & "") & " :  " & " Amount " & gs_decCurrSym & " " & rsX("BSDAmount") &
                        "</span>" &
                        "</li>"
                Loop
                gp_CloseReader(rsX)

                If iCounter > 0 Then
                    ' The total is appended as a Double in default string form, not through
                    ' FormatCurrency. A total of 1250.5 therefore appears as the currency symbol
                    ' followed by 1250.5.
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        "Billing Reminder : " & " You have " & iCounter & " invoices worth " & gs_decCurrSym & dTotalBillAmount & " </span>" &
                        sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try
            'End of Schedule Billing Reminder-------------------------------------------------
            Try
                Dim sDueProjectList As String = "<ul>"
                Dim dTotalBillAmount As Double = 0

                ' Unprinted invoices are summed per invoice number. An invoice qualifies when its
                ' send-bill flag is 'Y', it is not a draft (IsDraft 0 or NULL), its number is not
                ' '0' and it has no PayID.
                sqlString = "SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount, " &
                                "TransactionTable.TransactionInvNum "
                ' Wrapping the first join in parentheses lets a second INNER JOIN follow it. Jet
                ' requires this when joins are chained.
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True And Not gf_GetSingleSecuritySetting(SecurityModuleID.Project, 14) Then 'Does not have right
                    sqlString &= " FROM (TransactionTable "
                    sqlString &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                            " ControlType = 1 AND EmployeeControl.EmployeeID = '" & sSqlUserID & "') EC "
                    sqlString &= " ON TransactionTable.ProjectID = EC.ControlID "
                    'close the inner join
                    sqlString &= " )"
                Else
                    sqlString &= " FROM TransactionTable "
                End If

                ' Users lacking InvoiceReview right 5 see only invoices on projects whose
                ' EmployeeID is theirs. That branch leaves WHERE followed by a condition and AND;
                ' the other leaves a bare WHERE. Either way the shared conditions below can be
                ' appended directly.
                If (Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") AndAlso Not gf_GetSingleSecuritySetting(SecurityModuleID.InvoiceReview, 5) Then
                    '9.08.12 added where employeeid = ""
                    sqlString &= " INNER JOIN (SELECT ProjectID AS PID, EmployeeID as EID FROM Project) AS Prj ON TransactionTable.ProjectID = Prj.PID "
                    sqlString &= " WHERE EID = '" & sSqlUserID & "' AND "
                Else
                    sqlString &= " WHERE "
                End If

                ' These conditions pick out finished invoices still flagged for sending. Rows with
                ' TransactionInvNum '0' are left out; the retainer section treats that value as a
                ' receipt.
                sqlString &= " (((TransactionTable.TransactionInvSendBillFlag)='Y') AND "
                sqlString &= "((TransactionTable.IsDraft)=0 Or (TransactionTable.IsDraft) Is Null) AND "
                sqlString &= "((TransactionTable.TransactionInvNum)<>'0') AND ((TransactionTable.PayID) Is Null)) "
                sqlString &= "GROUP BY TransactionTable.TransactionInvNum;"
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                lNumOfItems = 0
                Do While rsX.Read
                    lNumOfItems = lNumOfItems + 1
                    dTotalBillAmount = dTotalBillAmount + rsX("cAmount")
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" &
                        "Unprinted invoices for " & Server.HtmlEncode(rsX("TransactionInvNum") & "") & " :  " &
                        " Amount " & gs_decCurrSym & " " & rsX("cAmount") &
                        "</span>" &
                        "</li>"
                Loop

                gp_CloseReader(rsX)

                If lNumOfItems > 0 Then
                    ' IIf adds "s" unless exactly one invoice was found.
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        "Invoice Reminder : " & "You have " & lNumOfItems & " unprinted invoice" & IIf(lNumOfItems = 1, "", "s") & "</span>" &
                        sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            Try
                Dim sDueProjectList As String = "<ul>"
                Dim dTotalBillAmount As Double = 0
                ' bAllowRUD decides whether the EmployeeControl join is skipped for draft
                ' invoices. It is True for the BAS and LITE product flavors, or when the session
                ' flag giIR_SkipEmployeeControl is set; otherwise it is False.
                Dim bAllowRUD As Boolean = True

                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    bAllowRUD = True
                ElseIf Session("giIR_SkipEmployeeControl") = True Then
                    bAllowRUD = True
                Else
                    bAllowRUD = False
                End If

                sqlString = "SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount,TransactionTable.TransactionInvNum "
                ' The controlled-project join applies only when bAllowRUD is False, security is on
                ' and the user is not SUPERVISOR.
                If bAllowRUD = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    sqlString &= " FROM (TransactionTable "
                    sqlString &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                    " ControlType = 1 AND EmployeeControl.EmployeeID = '" & sSqlUserID & "') EC "
                    sqlString &= " ON TransactionTable.ProjectID = EC.ControlID "
                    'close the inner join
                    sqlString &= " )"
                Else
                    sqlString &= " FROM TransactionTable "
                End If

                ' When the session value AllowRUDAllEmpData_IR is 0 (and security is on for a
                ' non-SUPERVISOR user), drafts are limited to projects whose EmployeeID is the
                ' user. The string is left ready for the conditions appended below.
                If (Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") AndAlso Session("AllowRUDAllEmpData_IR") = 0 Then
                    '9.08.12 added where employeeid = ""
                    sqlString &= " INNER JOIN (SELECT ProjectID AS PID, EmployeeID as EID FROM Project) AS Prj ON TransactionTable.ProjectID = Prj.PID "
                    sqlString &= " WHERE EID = '" & sSqlUserID & "' AND "
                Else
                    sqlString &= " WHERE "
                End If
                ' Drafts are the rows with IsDraft equal to -1 and no PayID. They are grouped per
                ' invoice number, so each draft invoice is one item with its summed amount.
                sqlString &= "TransactionTable.IsDraft=-1 AND "
                sqlString &= " TransactionTable.PayID Is Null "
                sqlString &= "GROUP BY TransactionTable.TransactionInvNum;"
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                lNumOfItems = 0
                Do While rsX.Read
                    lNumOfItems = lNumOfItems + 1
                    dTotalBillAmount = dTotalBillAmount + rsX("cAmount")
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" &
                        "Draft Invoice for " & Server.HtmlEncode(rsX("TransactionInvNum") & "") & " :  " &
                        " Amount " & gs_decCurrSym & " " & rsX("cAmount") &
                        "</span>" &
                        "</li>"
                Loop

                gp_CloseReader(rsX)

                If lNumOfItems > 0 Then
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        "Draft Invoice Reminder : " & "You have " & lNumOfItems & " Draft Invoice" & IIf(lNumOfItems = 1, "", "s") & "</span>" &
                        sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
            ' Get PO App

            Try
                ' The purchase-order section lists orders whose ApprovedBy is the user and whose
                ' ApprovalStatus is 1. No security check applies, because the filter already names
                ' the user.
                sqlString = "SELECT PONumber, VendorID "
                sqlString &= " FROM PurchaseOrder"
                sqlString &= " WHERE ApprovalStatus= 1 AND  ApprovedBy = '" & sSqlUserID & "'"

                Dim iCounter As Integer = 0
                Dim sDueProjectList As String = "<ul>"
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                Do While rsX.Read
                    iCounter = iCounter + 1
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" & Session("PurchaseOrder_CustomLabel") & " No. " & Server.HtmlEncode(rsX("PONumber") & "") & " for " & Server.HtmlEncode(rsX("VendorID") & "") &
                        " waiting for your approval " &
                        "</span>" &
                        "</li>"
                Loop

                gp_CloseReader(rsX)

                If iCounter > 0 Then
                    ' The label appears twice, once before "Reminder :" and once directly after
                    ' the count, with no space between the count and the label.
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        Session("PurchaseOrder_CustomLabel") & " Reminder : " & iCounter & Session("PurchaseOrder_CustomLabel") & " (s) waiting for your approval " & " </span>" &
                        sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            'get bill app
            Try
                sqlString = "SELECT BillNumber, VendorID "
                sqlString &= " FROM VendorBill"
                ' Vendor bills count when ApprovalStatus is 1 or 3 and ApprovedBy is the user.
                sqlString &= " WHERE (ApprovalStatus=1 or ApprovalStatus = 3) AND  ApprovedBy = '" & sSqlUserID & "'"

                Dim iCounter As Integer = 0
                Dim sDueProjectList As String = "<ul>"
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                Do While rsX.Read
                    iCounter = iCounter + 1
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" & Session("VNDRCustonLabel") & " Bill No. " & Server.HtmlEncode(rsX("BillNumber") & "") & " for " & Server.HtmlEncode(rsX("VendorID") & "") &
                        " waiting for your approval " &
                        "</span>" &
                        "</li>"
                Loop

                gp_CloseReader(rsX)

                If iCounter > 0 Then
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        Session("VNDRCustonLabel") & " Bill Reminder : " & iCounter & Session("VNDRCustonLabel") & " Bill(s) waiting for your approval " & " </span>" &
                        sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            '-Get PTO App

            Try
                sqlString = "SELECT EmployeeID "
                sqlString &= " FROM PTORequests"
                ' Grouping by EmployeeID makes one item per requesting employee, not one per
                ' request. For example, three requests from A and one from B give two items, and
                ' the header says 2.
                sqlString &= " WHERE (ApprovalStatus=1 or ApprovalStatus = 3) AND  ApprovedBy = '" & sSqlUserID & "' GROUP BY EmployeeID"

                Dim iCounter As Integer = 0
                Dim sDueProjectList As String = "<ul>"
                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                Do While rsX.Read
                    iCounter = iCounter + 1
                    sDueProjectList = sDueProjectList &
                        "<li>" & "<span class='file'>" & "PTO request by " & Server.HtmlEncode(rsX("EmployeeID") & "") &
                        " waiting for your approval " &
                        "</span>" &
                        "</li>"
                Loop

                gp_CloseReader(rsX)

                If iCounter > 0 Then
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        "PTO Request Reminder : " & iCounter & " PTO request(s) waiting for your approval " & " </span>" &
                        sDueProjectList & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            '--- END OF Projectbase Reminders

            '--- To-Do Task Reminder
            Dim iCounter1 As Integer = 0
            ' These lists are declared outside the Try block. List 1 collects tasks that others
            ' assigned to the user; list 2 collects the user's own tasks. Both come from one UNION
            ' query.
            Dim sDueProjectList1 As String = "<ul>"
            Dim iCounter2 As Integer = 0
            Dim sDueProjectList2 As String = "<ul>"

            Try
                ' The first SELECT tags tasks assigned to the user by someone else with MY '0'.
                ' The second tags the user's own tasks with MY '1'. Both need RemindOn on or after
                ' pDateFrom and Status 'Active'. UNION also removes duplicate rows.
                sqlString = "SELECT  EntryType, Subject,  EndDate, " &
                               "OwnerID, '0' as [MY] " &
                               "FROM ToDoTable " &
                               "WHERE ("
                sqlString &= "( OwnerID <> '" & sSqlUserID & "' AND AssignedTo ='" & sSqlUserID & "' ) AND "
                sqlString &= " RemindOn "
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString &= ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
                Else
                    sqlString &= ">= '" & MakeUSDATE(pDateFrom, False) & "') "
                End If

                sqlString &= "AND (Status='Active') "

                sqlString &= "UNION " &
                    "SELECT  EntryType, Subject, " &
                      "EndDate, " &
                       "OwnerID, '1' as [MY] " &
                       "FROM ToDoTable " &
                       "WHERE ("
                sqlString &= "(OwnerID = '" & sSqlUserID & "') AND "

                sqlString &= " RemindOn "
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sqlString &= ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
                Else
                    sqlString &= ">= '" & MakeUSDATE(pDateFrom, False) & "') "
                End If
                sqlString &= "AND (Status='Active')"

                rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                Do While rsX.Read
                    ' The MY column sends each row to the assigned-to-me list or the my-tasks
                    ' list.
                    If rsX("MY") = "0" Then
                        sDueProjectList1 &= "<li>" & "<span class='file'>"
                        ' EntryType 0, 1, 2 and 3 pick the employee, vendor, client or project
                        ' label, and 17 writes General. Any other value adds no label, so the item
                        ' text starts with " : ".
                        Select Case rsX("EntryType")
                            Case 0 'emloyee
                                sDueProjectList1 &= Session("gs_Employee_CusLabels_0")
                            Case 1 'vendor
                                sDueProjectList1 &= Session("VNDRCustonLabel")
                            Case 2 'client
                                sDueProjectList1 &= Session("Client_CustomLabel")
                            Case 3 'project
                                sDueProjectList1 &= Session("gs_Project_CusLabels_0")
                            Case 17 'general
                                sDueProjectList1 &= "General"
                        End Select

                        sDueProjectList1 &= " : " & Server.HtmlEncode(rsX("Subject") & "") & " (task assigned by " & Server.HtmlEncode(rsX("OwnerID") & "") & ")" & "</span></li>"
                        iCounter1 += 1
                    Else
                        sDueProjectList2 &= "<li>" & "<span class='file'>"
                        Select Case rsX("EntryType")
                            Case 0 'emloyee
                                sDueProjectList2 &= Session("gs_Employee_CusLabels_0")
                            Case 1 'vendor
                                sDueProjectList2 &= Session("VNDRCustonLabel")
                            Case 2 'client
                                sDueProjectList2 &= Session("Client_CustomLabel")
                            Case 3 'project
                                sDueProjectList2 &= Session("gs_Project_CusLabels_0")
                            Case 17 'general
                                sDueProjectList2 &= "General"
                        End Select

                        ' Items for the user's own tasks show the task end date. Items for
                        ' assigned tasks show the owner instead.
                        sDueProjectList2 &= " : " & Server.HtmlEncode(rsX("Subject") & "") & " (task end date " & rsX("EndDate") & ")" & "</span></li>"
                        iCounter2 += 1
                    End If
                Loop

                gp_CloseReader(rsX)

                ' Each non-empty list becomes its own folder and adds its own count to
                ' iTotalLateReminders. A user can therefore gain two sections from this one query.
                If iCounter1 > 0 Then
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        "To-Do Tasks Assigned to Me Reminder : " & "You have " & iCounter1 & " To-Do Task(s) reminder " & " </span>" &
                        sDueProjectList1 & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If

                If iCounter2 > 0 Then
                    sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                        "My To-Do Tasks Reminder : " & "You have " & iCounter2 & " To-Do Task(s) reminder " & " </span>" &
                        sDueProjectList2 & "</ul></li>"
                    iTotalLateReminders = iTotalLateReminders + 1
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            Try
                Dim lCasecnt As Integer
                Dim strOwnerID, strEntryName As String
                ' The three passes list late tasks the user owns, tasks assigned to the user by
                ' others, and tasks linked to projects the user manages. Each pass builds its own
                ' query and folder. A task can appear in more than one folder, for example one the
                ' user owns that is also linked to a project the user manages.
                For lCasecnt = 0 To 2
                    strOwnerID = ""
                    strEntryName = ""
                    ' the 3 cases are for cases to do tasks, those assigned to the from person and those that are project base tasks
                    sqlString = "SELECT ToDoID, EntryType, Subject, StartDate, EndDate, Priority, RemindOn, " &
                                            "OwnerID " &
                                            " FROM ToDoTable "
                    If lCasecnt = 0 Then
                        sqlString &= " WHERE ( OwnerID = '" & sSqlUserID & "' )  "
                        strOwnerID = " (My tasks) "
                    ElseIf lCasecnt = 1 Then
                        sqlString &= " WHERE ( OwnerID <> '" & sSqlUserID & "' AND AssignedTo ='" & sSqlUserID & "' )  "
                        strOwnerID = " (Assigned to me) "
                    Else
                        ' Pass 2 ties tasks to projects through LinkedRecordID and keeps only
                        ' projects whose EmployeeID is the user. No owner filter applies in this
                        ' pass.
                        sqlString &= " INNER JOIN Project ON Project.ProjectID = ToDoTable.LinkedRecordID "
                        sqlString &= " WHERE Project.EmployeeID = '" & sSqlUserID & "'"
                        strOwnerID = " (" & Session("gs_Project_CusLabels_0") & "s I Manage) "
                    End If
                    ' A task counts as late when it has no DateCompleted, has an EndDate, that
                    ' EndDate falls on or before pDateFrom, and its status is Active.
                    sqlString &= " AND DateCompleted IS NULL AND EndDate IS NOT NULL "
                    sqlString &= " AND ( EndDate "
                    ' In this section only a provider value of SQL gets a quoted date. Any other
                    ' value gets # delimiters, whereas the other sections quote unless the
                    ' provider is JET.
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            sqlString &= "<= '" & MakeUSDATE(pDateFrom, False) & "') "
                        Case Else
                            sqlString &= "<= #" & MakeUSDATE(pDateFrom, False) & "#) "
                    End Select
                    sqlString &= "AND (Status='Active')"
                    sqlString &= ";"

                    lNumOfItems = 0
                    Dim sDueProjectList As String = "<ul>"
                    rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                    Do While rsX.Read
                        ' Unlike the UNION section, any EntryType outside 0 to 3, including a NULL
                        ' turned into "" by the concatenation, is labeled General.
                        Select Case rsX("EntryType") & ""
                            Case 0 'emloyee
                                strEntryName = Session("gs_Employee_CusLabels_0")
                            Case 1 'vendor
                                strEntryName = Session("VNDRCustonLabel")
                            Case 2 'client
                                strEntryName = Session("Client_CustomLabel")
                            Case 3 'project
                                strEntryName = Session("gs_Project_CusLabels_0")
                            Case Else
                                strEntryName = "General"
                        End Select
                        lNumOfItems = lNumOfItems + 1
                        sDueProjectList = sDueProjectList &
                            "<li>" & "<span class='file'>" & strEntryName & " Task : " & Server.HtmlEncode(rsX("Subject") & "") & " " &
                            CDate(rsX("EndDate")).ToShortDateString &
                            "</span>" &
                            "</li>"
                    Loop
                    ' All three passes share one Try block. An exception in one pass is logged and
                    ' skips the passes still to come.
                    gp_CloseReader(rsX)

                    If lNumOfItems > 0 Then
                        sProjectList = sProjectList & "<li>" & "<span class='folder'>" &
                            "Late To Do Tasks " & strOwnerID & " :  You have " & lNumOfItems & " Late To-Do Task(s) reminder " & " </span> " &
                            sDueProjectList & "</ul></li>"
                        iTotalLateReminders = iTotalLateReminders + 1
                    End If
                Next
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            '-----If TimeCard Reminder is active ----------------------------------------------------
            Try
                ' The time-entry section runs when security is off, or when the user has TimeEntry
                ' right 1 and the session flag MainSecurity_TC is True. It also needs the
                ' FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES setting to be on; that setting defaults to
                ' "0".
                If Session("gb_SecurityOn") = False OrElse (gf_GetSingleSecuritySetting(
                      SecurityModuleID.TimeEntry, 1) And Session("MainSecurity_TC") = True) Then
                    If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, "") Then
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ' Hours from entries with ApprovalStatus 0 are summed per project.
                            ' Each project becomes one item showing its total hours.
                            sqlString = "SELECT SUM(Ahours) as SumTE, " &
                                "Timeentry.ProjectID " &
                                " FROM TimeEntry WHERE " &
                                " TimeEntry.ApprovalStatus = 0 " &
                                " AND (VendorBillID IS NULL) GROUP BY ProjectID ;"
                        Else
                            sqlString = "SELECT SUM(Ahours) as SumTE ," &
                                "Timeentry.ProjectID " &
                                " FROM TimeEntry WHERE " &
                                " TimeEntry.ApprovalStatus = 0 AND TimeEntry.EmployeeID = '" & sSqlUserID & "' " &
                                "GROUP BY ProjectID ;"

                        End If
                        lNumOfItems = 0
                        Dim sDueProjectList As String = "<ul>"
                        rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))
                        Do While rsX.Read
                            lNumOfItems = lNumOfItems + 1
                            sDueProjectList = sDueProjectList &
                                "<li>" & "<span class='file'>Time Entries waiting for submission for " & Session("gs_Project_CusLabels_0") &
                                  ": " & Server.HtmlEncode(rsX("ProjectID") & "") & " hours " & rsX("SumTE") & "</span>" &
                                "</li>"
                        Loop

                        gp_CloseReader(rsX)

                        ' The header counts projects with waiting hours, not individual time
                        ' entries.
                        If lNumOfItems > 0 Then
                            sProjectList = sProjectList & "<li>" & "<span class='folder'>Time Entry Un-Submitted Reminder : " &
                             " You have " & lNumOfItems & " Un-Submitted Time Entries " & " </span>" &
                            sDueProjectList & "</ul></li>"
                            iTotalLateReminders = iTotalLateReminders + 1
                        End If
                    End If
                End If
                'End of Unsubmitted TimeCard Reminder ------------------------------------------------
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            Try
                ' The expense section is gated by ExpenseLog right 1 and the MainSecurity_EL flag,
                ' in the same way as the time-entry section.
                If Session("gb_SecurityOn") = False OrElse (gf_GetSingleSecuritySetting(
                      SecurityModuleID.ExpenseLog, 1) And Session("MainSecurity_EL") = True) Then
                    ' This check reads the same FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES setting as
                    ' the time-entry section, so one switch turns both sections on or off.
                    If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, "") Then
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ' ELChgAmt is summed per project over expense rows with ApprovalStatus
                            ' 0. Each project becomes one item showing its raw total.
                            sqlString = "SELECT SUM(ELChgAmt) as SumEL, " &
                                "ExpenseLog.ProjectID " &
                                " FROM ExpenseLog WHERE " &
                                " ExpenseLog.ApprovalStatus = 0 " &
                                " AND (VendorBillID IS NULL) GROUP BY ProjectID ;"
                        Else
                            sqlString = "SELECT SUM(ELChgAmt) as SumEL ," &
                                "ExpenseLog.ProjectID " &
                                " FROM ExpenseLog WHERE " &
                                " ExpenseLog.ApprovalStatus = 0 AND ExpenseLog.EmployeeID = '" & sSqlUserID & "' " &
                                "GROUP BY ProjectID ;"
                        End If
                        lNumOfItems = 0
                        Dim sDueProjectList As String = "<ul>"
                        rsX = gf_ExecuteReader(sqlString, Session("cnGlobal"))

                        Do While rsX.Read
                            lNumOfItems = lNumOfItems + 1
                            sDueProjectList = sDueProjectList &
                                "<li>" & "<span class='file'>Expense Entries waiting for submission for " & Session("gs_Project_CusLabels_0") &
                                   ": " & Server.HtmlEncode(rsX("ProjectID") & "") & " amount " & rsX("SumEL") & "</span>" &
                                "</li>"
                        Loop

                        gp_CloseReader(rsX)

                        If lNumOfItems > 0 Then
                            sProjectList = sProjectList & "<li>" & "<span class='folder'>Expense Entry Un-Submitted Reminder : " &
                             "You have " & lNumOfItems & " Un-Submitted Expense Entries " & " </span>" &
                            sDueProjectList & "</ul></li>"
                            iTotalLateReminders = iTotalLateReminders + 1
                        End If
                    End If
                End If
                'End of Unsubmitted ExpenseLog Reminder --------------------------------------------
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsX)
            End Try

            ' This closes the outer list opened before the first query loop. Every section's
            ' folder items sit inside it.
            sProjectList = sProjectList & "</ul>"

            ' When no section added a folder, the whole tree, including its empty <ul>, is
            ' replaced by a plain centered message.
            If iTotalLateReminders = 0 Then
                sProjectList = "<br><br><center><b>You do not have any reminders</b></center>"
            End If

            ' The HTML is written straight into the response, with no wrapper or encoding added at
            ' this point.
            Response.Write(sProjectList)

        Catch ex As Exception
            ' This handles anything the per-section handlers did not catch. It writes the same
            ' message used for an empty result, so the user sees "no reminders" rather than an
            ' error.
            Response.Write("<br><br><center><b>You do not have any reminders</b></center>")
        Finally
            gp_CloseReader(rsX)
        End Try

    End Sub

#End Region

#End Region

#End Region

End Class
