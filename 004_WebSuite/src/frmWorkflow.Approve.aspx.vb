#Region " Imports "

Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Configuration.ConfigurationManager
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports WebChart
Imports System.Web.Mail
Imports System.Math
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.IO
Imports System.Web.Configuration
Imports System.Web.Script.Serialization

Imports System.Web.UI.WebControls.WebControl
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports BQUtilities

#End Region


Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    Private Sub fp_Approve()

        Dim v_WorkFlowType() As String

        Try


            ' Approval needs a child-grid row and a linked record ID. With no selection, a
            ' parent-grid selection or an empty ID, the method returns before any query. Finally
            ' still runs after Exit Sub, and it refreshes the grid only in the parent-grid case.
            If ((Me.ViewState("RowSelected") = "") Or (Me.ViewState("RowSelected") = "ParentGrid")) _
        OrElse IsNothing(Me.ViewState("RowSelected")) _
            OrElse ((Me.ViewState("LinkedRecordID") = "") Or IsNothing(Me.ViewState("LinkedRecordID"))) Then

                Exit Sub

            End If

            Dim ls_sql As String = ""
            ' Stays Nothing unless a notification branch below finds recipients. The send step
            ' after the loop checks it for Nothing and zero length, so branches that never touch
            ' it send nothing.
            Dim lasr_ListOfUsers() As String = Nothing
            Dim ls_NotificationText As String = ""
            ' Used only by the invoice branch, whose notification goes to whoever submitted the
            ' invoice rather than to an employee.
            Dim ls_Approver As String

            ' SET APPROVAL FOR ALL RECORDS
            If Me.ViewState("RowSelected") = "ParentGrid" Then

                ' Collects the WorkFlowType of every Submit entry for the selected record, so that
                ' each type can be approved in turn.
                ls_sql = "SELECT WorkFlowType FROM WorkFlow WHERE "


                ' The parent-grid selection handler maps only some labels to enWorkFlowScreens
                ' values, so Budget and Estimate rows still hold their custom label text here.
                ' They are converted before EntryType is put into SQL unquoted.
                If Me.ViewState("EntryType") = Session("Budget_CustomLabel") Then
                    Me.ViewState("EntryType") = enWorkFlowScreens.Budget
                ElseIf Me.ViewState("EntryType") = Session("Estimate_CustomLabel") Then
                    Me.ViewState("EntryType") = enWorkFlowScreens.Estimates
                End If

                ' EntryType goes into the SQL without quotes, so it must already be a numeric
                ' enWorkFlowScreens value by this point.
                ls_sql += " EntryType = " & Me.ViewState("EntryType")

                ls_sql += " AND LinkedRecordID = '" & Me.ViewState("LinkedRecordID") & "'"

                ls_sql += " AND WorkFlowAction = " & enWorkFlowAction.Submit


                ls_sql = ls_sql & ";"

                Dim dt As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql, True)
                Dim iRecords As Integer

                ' Each row adds one element. ReDim Preserve grows the array by one slot per row,
                ' so three Submit rows give indexes 0 to 2.
                For iRecords = 0 To dt.Rows.Count - 1
                    ReDim Preserve v_WorkFlowType(iRecords)
                    v_WorkFlowType(iRecords) = dt.Rows(iRecords)("WorkFlowType").ToString

                Next
            Else
                ' A child-grid row stands for a single workflow entry, so only its own
                ' WorkFlowType is processed.
                ReDim Preserve v_WorkFlowType(0)
                v_WorkFlowType(0) = Me.ViewState("WorkFlowType")
            End If


            ReDim v_WorkFlowType(0)
            v_WorkFlowType(0) = Me.ViewState("WorkFlowType")

            Dim lintRecordsVB As Integer

            ' Each workflow type is checked and approved on its own. The notification text is
            ' overwritten on every pass, so the last type processed decides the message.
            For lintRecordsVB = 0 To v_WorkFlowType.Length - 1

                'CHECK FOR ALREADY APPROVED RECORDS
                ls_sql = "SELECT Count(*) FROM WorkFlow "

                ' The derived table WF keeps the newest LastUpdated for each LinkedRecordID within
                ' this workflow type. The join then keeps only the newest WorkFlow row per record.
                ls_sql = ls_sql & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                ls_sql = ls_sql & " FROM WorkFlow WHERE WorkFlowType = '" & v_WorkFlowType(lintRecordsVB) & "'"
                ls_sql = ls_sql & " GROUP BY WorkFlow.LinkedRecordID) AS WF "

                'join on Last Updated...
                ls_sql = ls_sql & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_sql = ls_sql & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "

                ls_sql = ls_sql & " WHERE "

                ' The count is nonzero only when that newest row for this record and type is an
                ' Approve action. In other words, the record is already approved and has not been
                ' resubmitted since.
                ls_sql = ls_sql & " EntryType = " & Me.ViewState("EntryType")

                ls_sql = ls_sql & " AND WorkFlow.LinkedRecordID = '" & Me.ViewState("LinkedRecordID") & "'"

                'Added to check for all work flow entries.....
                ls_sql = ls_sql & " AND WorkFlowType = '" & v_WorkFlowType(lintRecordsVB) & "'"

                ls_sql = ls_sql & " AND WorkFlowAction = " & enWorkFlowAction.Approve

                ls_sql = ls_sql & ";"

                ' ls_sql is reused to hold the scalar result. It is compared as the text "0"
                ' below.
                ls_sql = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))

                If ls_sql <> "0" Then

                    ' Skipping prevents a second update and a duplicate Approve entry in the
                    ' workflow log for a type that is already approved.
                    Continue For
                End If

                'MARK ORIGINAL RECORD AS APPROVED
                '------------------------------------------
                '---------- TIMESHEET (LINKED)

                'IF PARENT USER LOGGED IN & ALLOW TO APPROVE HIS OWN -----  THEN APPROVE ALL TIME ENTRIES
                If Me.ViewState("EntryType") = enWorkFlowScreens.TimeEntry _
                AndAlso (((Me.ViewState("EmpID") = Session("gs_UserID")) And (Session("TEAllowApprove") = True) And (Session("TEAllowApproveMy") = True) _
                OrElse (Me.ViewState("EmpID") <> Session("gs_UserID")) And (Session("TEAllowApprove") = True))) Then

                    ' This branch runs for time entries when the approver may approve others'
                    ' time. If the entry belongs to the logged-in user, TEAllowApproveMy must also
                    ' be set. Operator precedence groups the two And chains before the OrElse.
                    ls_sql = "UPDATE TimeEntry SET "

                    ' Approve normal time entries
                    ls_sql = ls_sql & " ApprovalStatus = 2"
                    ls_sql = ls_sql & " , ApprovedBy = '" & Session("gs_UserID") & "'"
                    ' mark only those not picked up by Payroll yet
                    If Me.ViewState("WorkFlowType") = "Payroll" Then
                        ' The posted flag follows the WorkFlowType in ViewState, not the type of
                        ' the current loop pass.
                        ls_sql = ls_sql & " , TEPosted = 0 "
                    Else
                        ls_sql = ls_sql & " , TEPosted = -1 "
                    End If

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Jet date literals need # delimiters, while other providers take a quoted
                        ' string. The timestamp is the current time converted to UTC.
                        ls_sql = ls_sql & ",LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        ls_sql = ls_sql & ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
                    End If

                    ls_sql = ls_sql & " WHERE  TEID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ' Jet compares GUID columns against a {guid {...}} literal. Other
                        ' providers get the ID as a braced, quoted string.
                        ls_sql = ls_sql & " {guid {" & Me.ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_sql = ls_sql & " '{" & Me.ViewState("LinkedRecordID") & "}'"
                    End If

                    ls_sql = ls_sql & ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                    ' This Approve entry is the row that the duplicate check above finds on a
                    ' later call, so it must be written after the update.
                    gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.TimeEntry, enWorkFlowAction.Approve, Session("gs_UserID"), Me.ViewState("EmpID"), "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)

                    ' Recipients are looked up only for a non-empty EmpID. If the lookup fails,
                    ' the text is cleared so that no stale message from an earlier pass is sent.
                    If Me.ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(lasr_ListOfUsers, Me.ViewState("EmpID")) Then
                        ls_NotificationText = "APPROVE TIME"
                    Else
                        ls_NotificationText = ""
                    End If

                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.ExpenseLog _
                AndAlso (((Me.ViewState("EmpID") = Session("gs_UserID")) And (Session("ELAllowApprove") = True) And (Session("ELAllowApproveMy") = True) _
                OrElse (Me.ViewState("EmpID").ToString <> Session("gs_UserID")) And (Session("ELAllowApprove") = True))) Then

                    ' Expense approval follows the same permission rules as time entries, using
                    ' the ELAllowApprove and ELAllowApproveMy session flags.
                    ls_sql = "UPDATE ExpenseLog SET "

                    ls_sql = ls_sql & " ApprovalStatus = 2"
                    ls_sql = ls_sql & " , ApprovedBy = '" & Session("gs_UserID") & "'"

                    ' mark only those not picked up by Payroll yet
                    If Me.ViewState("WorkFlowType") = "Payroll" Then
                        ls_sql = ls_sql & " , ELPosted = 0 "
                    Else
                        ls_sql = ls_sql & " , ELPosted = -1 "
                    End If

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_sql = ls_sql & ",LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        ls_sql = ls_sql & ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
                    End If

                    ls_sql = ls_sql & " WHERE ELID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_sql = ls_sql & " {guid {" & Me.ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_sql = ls_sql & " '{" & Me.ViewState("LinkedRecordID") & "}'"
                    End If

                    ls_sql = ls_sql & ";"

                    '-- REIMBURSABLE EXPENSE -----------------------
                    ' Reimbursable expenses can be entered through
                    ' this form
                    Dim llstExpLogIDs As New ArrayList
                    llstExpLogIDs.Add(Me.ViewState("LinkedRecordID"))
                ' The reimbursable insert is called with this single expense ID before the
                ' ExpenseLog UPDATE built above is executed.
                gp_InsertReimbursableVB(llstExpLogIDs, False)

                '-- REIMBURSABLE EXPENSE -----------------------

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.ExpenseLog, enWorkFlowAction.Approve, Session("gs_UserID"), Me.ViewState("EmpID"), "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)

                If Me.ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(lasr_ListOfUsers, Me.ViewState("EmpID")) Then
                    ls_NotificationText = "APPROVE EXPENSE"
                Else
                    ls_NotificationText = ""
                End If

                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.Invoices AndAlso Session("fbINVAllowApprove") = True Then
                    ' Invoices are keyed by invoice number, not by a GUID. Every TransactionTable
                    ' row with that number is updated, except rows that already carry a PayID.
                    ls_sql = "UPDATE TransactionTable SET ApprovalStatus= 2, ApprovedBy='" & Session("gs_UserID") & "'"
                    ls_sql = ls_sql & " WHERE TransactionInvNum= '" & Me.ViewState("LinkedRecordID") & "' AND (PayID IS NULL);"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                    'Changed from update to add on 11/03/2010
                    '-- write approval to workflow
                    gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.Invoices, enWorkFlowAction.Approve, Session("gs_UserID"), "", "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)


                    ' Send notification and email to user who last said that it is ready for approval
                    ' added rev 6/8/14 
                    ' added check for empty EMP
                    ls_Approver = gf_ExecuteQueryScalar("SELECT ActionBy FROM WorkFlow " & _
                                                        "WHERE EntryType=" & enWorkFlowScreens.Invoices & " " & _
                                                        "AND WorkFlowAction=" & enWorkFlowAction.Submit & " " & _
                                                        "AND LinkedRecordID='" & Me.ViewState("LinkedRecordID").ToString.Trim & "'", Session("cnGlobal"))

                    ' The notification goes to the ActionBy of a Submit entry for this invoice. An
                    ' empty result skips the recipient lookup and clears the text.
                    If ls_Approver <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(lasr_ListOfUsers, ls_Approver.Trim) Then
                        ls_NotificationText = "APPROVE INVOICE"
                    Else
                        ls_NotificationText = ""
                    End If


                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.PTO AndAlso Session("fbPTOAllowApprove") = True Then


                    ' PTO approval needs only the fbPTOAllowApprove session flag. Unlike time and
                    ' expense, there is no own-record check.
                    ls_sql = "UPDATE PTORequests SET ApprovalStatus= 2, ApprovedBy='" & Session("gs_UserID") & "'"

                    ls_sql = ls_sql & " WHERE PTOID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_sql = ls_sql & " {guid {" & Me.ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_sql = ls_sql & " '{" & Me.ViewState("LinkedRecordID") & "}'"
                    End If

                    ls_sql = ls_sql & ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.PTO, enWorkFlowAction.Approve, Session("gs_UserID"), Me.ViewState("EmpID"), "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)

                    If Me.ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(lasr_ListOfUsers, Me.ViewState("EmpID")) Then
                        ls_NotificationText = "APPROVE PTO"
                    Else
                        ls_NotificationText = ""
                    End If

                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.Purchase_Order _
        AndAlso Session("fbPOAllowApprove") = True Then

                    ' The purchase-order and vendor-bill branches set no recipients and no
                    ' notification text, so an approval here sends nothing unless an earlier pass
                    ' filled them.
                    ls_sql = "UPDATE PurchaseOrder SET ApprovalStatus= 2, ApprovedBy='" & Session("gs_UserID") & "'"
                    ls_sql = ls_sql & " WHERE POID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_sql = ls_sql & " {guid {" & Me.ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_sql = ls_sql & " '{" & Me.ViewState("LinkedRecordID") & "}'"
                    End If

                    ls_sql = ls_sql & ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.Purchase_Order, enWorkFlowAction.Approve, Session("gs_UserID"), "", "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)


                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.VendorBill _
                AndAlso Session("fbVBAllowApprove") = True Then

                    ls_sql = "UPDATE VendorBill SET ApprovalStatus= 2, ApprovedBy='" & Session("gs_UserID") & "'"
                    ls_sql = ls_sql & " WHERE VendorBillID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_sql = ls_sql & " {guid {" & Me.ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_sql = ls_sql & " '{" & Me.ViewState("LinkedRecordID") & "}'"
                    End If

                    ls_sql = ls_sql & ";"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                    gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.VendorBill, enWorkFlowAction.Approve, Session("gs_UserID"), "", "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)

                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.Budget _
            AndAlso Session("fbBudgetAllowApprove") = True Then

                    ' Budget approval needs both the session flag and the security setting read
                    ' here. Without the setting, nothing is updated or logged, and the user only
                    ' sees a client-side alert.
                    Dim lb_CanApprove As Boolean = gf_GetSingleSecuritySetting(SecurityModuleID.Budget, 10)
                    If lb_CanApprove = True Then
                        fpApproveBudget()
                        gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.Budget, enWorkFlowAction.Approve, Session("gs_UserID"), Me.ViewState("EmpID"), "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','You do not have permission to approve the budget'); </script>")
                    End If

                    ' Because lb_CanApprove is part of this check, a refused approval never
                    ' produces a notification.
                    If lb_CanApprove = True AndAlso Me.ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(lasr_ListOfUsers, Me.ViewState("EmpID")) Then
                        ls_NotificationText = "APPROVE BUDGET"
                    Else
                        ls_NotificationText = ""
                    End If

                ElseIf Me.ViewState("EntryType") = enWorkFlowScreens.Estimates _
                AndAlso Session("fbEstimateAllowApprove") = True Then

                    Dim lb_CanApprove As Boolean = gf_GetSingleSecuritySetting(SecurityModuleID.Estimate, 10)
                    If lb_CanApprove = True Then
                        ' Estimates reuse fpApproveBudget, with their own security module and
                        ' alert label.
                        fpApproveBudget()
                        gf_WriteToWorkFlow(Me.ViewState("LinkedRecordID"), enWorkFlowScreens.Estimates, enWorkFlowAction.Approve, Session("gs_UserID"), Me.ViewState("EmpID"), "", v_WorkFlowType(lintRecordsVB), Nothing, Nothing, "", -1)
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','You do not have permission to approve the estimate'); </script>")
                    End If

                    If lb_CanApprove = True AndAlso Me.ViewState("EmpID") <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(lasr_ListOfUsers, Me.ViewState("EmpID")) Then
                        ls_NotificationText = "APPROVE ESTIMATE"
                    Else
                        ls_NotificationText = ""
                    End If

                End If

            Next

            'SEND NOTIFICATION
            If Not lasr_ListOfUsers Is Nothing AndAlso lasr_ListOfUsers.Length > 0 _
                    Then gf_SendNotification(Page, lasr_ListOfUsers, Session("gs_UserID"), ls_NotificationText, Session("cnGlobal"), "", Nothing)

        Catch ex As Exception

            ' Any failure in the queries lands here. The send step after the loop is skipped, and
            ' Finally still runs.
            gp_ExceptionHandler(ex, False, "")

        Finally
            If ((Me.ViewState("RowSelected") = "") Or IsNothing(Me.ViewState("RowSelected"))) OrElse ((Me.ViewState("LinkedRecordID") = "") Or IsNothing(Me.ViewState("LinkedRecordID"))) Then


            Else
                ' The grid is re-enabled and its details reloaded so that the new approval status
                ' shows after the postback.
                gridWorkFlow.Enabled = True
                fp_getDetailsInGrid(True, "", False, Nothing)

            End If


        End Try

    End Sub


End Class
