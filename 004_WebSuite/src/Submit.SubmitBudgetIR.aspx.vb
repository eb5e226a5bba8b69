Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Collections.Generic

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

#Region "   gp_AddBudgetToWorkflow"

    ''' <summary>
    ''' Moves one budget or estimate through the approval workflow. It takes the record ID from the
    ''' request, reads the stored status, submitter and approver from the Budget row, and picks a
    ''' new status from the checked option button. It then rewrites the row and notifies the users
    ''' gathered into psMessage. Status values used here are 0 (new or un-submitted), 1 (pending), 2
    ''' (approved, final), 3 (resubmitted to a different approver) and 4 (rejected). Estimates are
    ''' read and written through the same Budget table and BudgetID column.
    ''' </summary>
    Private Sub fp_AddBudgetToWorkflow(ByVal conn As OleDbConnection, Optional ByVal IsEstimate As Boolean = False)
        Try
            Dim Emp As Boolean = False
            Dim Approve As Boolean = False
            Dim Reject As Boolean = False
            Dim pcTempVar As String = ""
            Dim pcEmployeeID As String = ""
            Dim pnStatus As Short
            Dim pcApprovalStatus As String = ""
            Dim pcSubmittedBy As String = ""
            Dim pcApprovedBy As String = ""

            Dim gbOK As Boolean = True
            Dim budType As String

            pcTempVar = ""
            pcEmployeeID = ""
            pcApprovalStatus = ""
            pcSubmittedBy = ""
            pcApprovedBy = ""
            budType = ""
            'new code to check security rights in budget and estimate
            gbOK = True
            If IsEstimate = True Then
                budType = "Estimate"
                ' Security setting 10 of the chosen module is fetched for both types but is only
                ' consulted in the Approve branch.
                gbOK = mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Estimate, 10)
                ' Only the request key differs between the two types; pcTempVar is used as the
                ' BudgetID in every query below, so it stays "" when the key is missing.
                If Not Request.Params("estimateID") Is Nothing Then
                    pcTempVar = Request.Params("estimateID")
                End If
            Else
                budType = "Budget"
                gbOK = mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Budget, 10)
                If Not Request.Params("budgetID") Is Nothing Then
                    pcTempVar = Request.Params("budgetID")
                End If
            End If

            ' pcEmployeeID stays "" when absent, which later triggers reading the target from the
            ' cmbEmp dropdown.
            If Not Request.Params("employeeID") Is Nothing Then
                pcEmployeeID = Request.Params("employeeID")
            End If

            ' The stored record, not the request, holds where the budget or estimate stands.
            pcApprovalStatus = Convert.ToString(fp_RunWithParameters(True, conn, "SELECT ApprovalStatus FROM Budget WHERE BudgetID = ?", pcTempVar))
            ' Convert.ToString turns a missing row or a NULL column into "", so an empty
            ' pcApprovalStatus is treated below as a brand-new record.
            pcSubmittedBy = Convert.ToString(fp_RunWithParameters(True, conn, "SELECT SubmittedBy FROM Budget WHERE BudgetID = ?", pcTempVar))
            pcApprovedBy = Convert.ToString(fp_RunWithParameters(True, conn, "SELECT ApprovedBy FROM Budget WHERE BudgetID = ?", pcTempVar))

            Dim session_userid As String

            ' The session user is written as SubmittedBy by the single UPDATE below, whichever
            ' action is taken.
            session_userid = Session("gs_UserID")

            Dim employeeID As String = ""
            Dim psMessage() As String = Nothing
            Dim ManEmpLoginID As String = ""

            ' The workflow step receives the ID, status, submitter and approver in this fixed
            ' order, and shares psMessage with the recipient-list calls that follow.
            Dim pavValues(3) As Object
            pavValues(0) = pcTempVar
            pavValues(1) = pcApprovalStatus
            pavValues(2) = pcSubmittedBy
            pavValues(3) = pcApprovedBy

            gp_ProcessWorkFlow(Me.Page, pavValues, budType, Nothing, psMessage)

            'End proces of authentication by workflow

            If pcApprovalStatus = "" Then
                pnStatus = 0
            End If
            ' A record already at status 2 is never changed: Approve is set and the method returns
            ' before the UPDATE.
            If Not pcApprovalStatus = "2" Then
                If rbUnSubmit.Checked = True Then
                    '1. New (No value in approval status field). 2. Pending
                    If pcApprovalStatus = "" OrElse CDbl(pcApprovalStatus) = 1 Then
                        pnStatus = 0
                        employeeID = Session("gs_UserID")
                        Emp = True
                    End If

                ElseIf rbApprove.Checked = True Then
                    ' Approval requires the security setting; without it the method returns with
                    ' nothing written and nothing sent.
                    If gbOK = True Then
                        pnStatus = 2
                        employeeID = Session("gs_UserID")
                    Else
                        Return
                    End If

                    ' The submitter is fetched again through gf_GetBudgetSubmittedID, replacing
                    ' the value read from the Budget row, so the person who submitted is the one
                    ' told of the approval.
                    pcSubmittedBy = mdlGProc.gf_GetBudgetSubmittedID(pcTempVar)
                    If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, pcSubmittedBy) = True Then
                        ManEmpLoginID = "Approve"
                    Else
                        ManEmpLoginID = ""
                    End If

                ElseIf rbReject.Checked = True Then
                    ' Only pending (1) or resubmitted (3) records can be rejected; any other
                    ' status returns without an update.
                    If pcApprovalStatus <> "" AndAlso (pcApprovalStatus = "1" Or pcApprovalStatus = "3") Then
                        pnStatus = 4
                        employeeID = Session("gs_UserID")
                        Reject = True
                    Else
                        Return
                    End If

                    ' As with approval, the notification list is built for the original submitter.
                    pcSubmittedBy = mdlGProc.gf_GetBudgetSubmittedID(pcTempVar)
                    If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, pcSubmittedBy) = True Then
                        ManEmpLoginID = "Reject"
                    Else
                        ManEmpLoginID = ""
                    End If

                Else
                    ' When "Submit To" is not chosen, the target comes from gp_GetSubmitToID_VB.
                    ' Choosing the employee's manager always gives status 1. Otherwise the status
                    ' drives the result: "", "0" and "4" give 1, and "1" gives 3 only when the
                    ' target differs from the current approver. For example, a rejected record
                    ' (status "4") resubmitted gets pnStatus 1 and ApprovedBy set to pcSubmitTo.
                    If rbSubmitTo.Checked = False Then
                        Dim pcSubmitTo As String = ""
                        pcSubmitTo = gp_GetSubmitToID_VB(Me.Page, "", pcEmployeeID)
                        If rbEmpManager.Checked = True Then
                            pnStatus = 1
                            employeeID = pcSubmitTo
                            If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, pcSubmitTo) = True Then
                                ManEmpLoginID = "Submit"
                            Else
                                ManEmpLoginID = ""
                            End If
                        ElseIf pcApprovalStatus = "" Then
                            pnStatus = 1
                            employeeID = pcSubmitTo
                        ElseIf pcApprovalStatus = "0" Then
                            pnStatus = 1
                            employeeID = pcSubmitTo
                        ElseIf pcApprovalStatus = "1" Then
                            ' The approver comparison ignores case.
                            If pcSubmitTo.ToUpper <> CStr(pcApprovedBy).ToUpper Then
                                pnStatus = 3
                                employeeID = pcSubmitTo
                            End If
                        ElseIf pcApprovalStatus = "4" Then
                            pnStatus = 1
                            employeeID = pcSubmitTo
                        End If
                    ElseIf pcApprovalStatus = "" Then
                        pnStatus = 1
                        employeeID = pcEmployeeID
                    ElseIf pcApprovalStatus = "0" Then
                        pnStatus = 1
                        employeeID = pcEmployeeID
                    ElseIf pcApprovalStatus = "1" Then
                        ' Here the request value is trimmed before the case-insensitive compare. A
                        ' pending record sent to the same approver keeps status 1.
                        If pcEmployeeID.Trim.ToUpper <> CStr(pcApprovedBy).ToUpper Then
                            pnStatus = 3
                        Else
                            pnStatus = CShort(pcApprovalStatus)
                        End If
                        employeeID = pcEmployeeID
                    ElseIf pcApprovalStatus = "4" Then
                        pnStatus = 1
                        employeeID = pcEmployeeID
                    ElseIf pcApprovalStatus = "3" Then
                        pnStatus = CShort(pcApprovalStatus)
                        employeeID = pcApprovedBy
                        If pcEmployeeID = pcApprovedBy Then
                            Approve = True
                        End If
                    End If

                    ' This runs after employeeID was chosen, so the parsed value only changes who
                    ' is notified, not the ApprovedBy written below.
                    If pcEmployeeID = "" Then 'If user selects 'Submit To' option then value of employee gets cleared at the time of form load
                        If rbEmpManager.Checked = False Then 'Selected value in dropdownlist form 'submitTo'
                            Dim pcSelectedEmp As String = cmbEmp.SelectedValue.ToString.ToUpper.Trim
                            If pcSelectedEmp <> "SUPERVISOR" Then
                                ' The ID is the text before the "|. " separator; for a value
                                ' "E100|. Name" this yields "E100". The "SUPERVISOR" entry leaves
                                ' pcEmployeeID empty.
                                pcEmployeeID = cmbEmp.SelectedValue.Substring(0, pcSelectedEmp.IndexOf("|. "))
                            End If
                            pcEmployeeID = pcEmployeeID.Trim
                        End If
                    End If
                    ' In this branch this call replaces any ManEmpLoginID set by the manager case
                    ' above, and the recipient is pcEmployeeID rather than pcSubmitTo.
                    If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, pcEmployeeID) = True Then
                        ManEmpLoginID = "Submit"
                    Else
                        ManEmpLoginID = ""
                    End If

                End If
            Else
                Approve = True
            End If

            If Reject = True Or Emp = True Then
                'If reject or emp then add remarks
                Dim lcRemarks As String
                If Reject = True Then
                    lcRemarks = "Do you want to give reasons for rejection?"
                Else
                    lcRemarks = "Do you want to give reasons for Un-Submit?"
                End If

            End If
            Emp = False
            Dim lcSQLStmt As String = ""
            Dim NotificationType As String
            ' Approve is set only for an already approved record or for status 3 resubmitted to
            ' its current approver; both skip the UPDATE and the notification.
            If Approve = True Then
                Return
            End If

            ' Single quotes are doubled inside each string literal, so a user ID O'Neil is written
            ' as 'O''Neil'. pnStatus is numeric and is left unquoted.
            lcSQLStmt = "Update Budget set ApprovalStatus=" & _
            CStr(pnStatus) & ", SubmittedBy='" & Replace(session_userid, "'", "''") & "', " & _
            " ApprovedBy='" & Replace(employeeID, "'", "''") & "' " & _
            "WHERE BudgetID= '" & Replace(pcTempVar, "'", "''") & "'"

            ' The affected-row count is not acted on, so an ID that matches no row passes
            ' silently.
            If gf_ExecuteQuery(conn, lcSQLStmt) > 0 Then
            End If

            ' This gives types such as "Approve Budget" or "Submit Estimate". When ManEmpLoginID
            ' is "", the type is just " Budget", but the send below is skipped.
            NotificationType = ""
            If IsEstimate = True Then
                NotificationType = ManEmpLoginID & " Estimate"
            Else
                NotificationType = ManEmpLoginID & " Budget"
            End If

            ' Un-submit never sets ManEmpLoginID, so it sends nothing. Other actions send only
            ' when a recipient list was built and is non-empty.
            If ManEmpLoginID <> "" And (Not IsNothing(psMessage) AndAlso psMessage.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, psMessage, CType(Session("gs_UserID"), String), NotificationType, conn, ManEmpLoginID, Nothing)
            End If


        Catch ex As Exception
            ' A bare Throw rethrows while keeping the original stack trace.
            Throw
        End Try

    End Sub

#End Region

#Region "   gp_SubmitIR"

    ''' <summary>
    ''' Applies the chosen workflow action to every invoice number held in Session("IRInvoiceNos").
    ''' It writes one UPDATE per matched unpaid TransactionTable row, then sends at most one
    ''' notification after the loop. pcLoginUserID and psMessage carry over between invoices, so the
    ''' last invoice processed decides the notification type.
    ''' </summary>
    Private Sub fp_SubmitIR(ByVal conn As OleDbConnection)

        Try
            Dim changesMade As Boolean = True
            Dim Emp As Boolean = False
            Dim Reject As Boolean = False
            Dim pcSubmitTo As String = ""

            Dim pcLoginUserID As String = ""

            Dim ManEmpLoginID As String = ""
            Dim mcDataSet As DataSet
            Dim ReturnSQL As String = ""
            Dim psMessage() As String = Nothing
            Dim ApprovedByID As String() = Nothing
            Dim ViewPendingIr As DataView
            Dim arrInvoiceNo As String() = Nothing

            ' Without a selection, only a client-side alert is registered and the rest of the
            ' method is skipped.
            If Session("IRInvoiceNos") Is Nothing Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" + Me.Page.Title + "','Please select at least one row '); </script>")
                Exit Try
            End If

            'ManEmp = The id of an employee for whom this employee is a manager
            Dim ManEmp As String = Nothing
            ' ManEmp is the dropdown item's text before "|. ". The "> 0" test requires a non-empty
            ' prefix; otherwise ManEmp stays Nothing.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                ManEmp = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            End If

            pcLoginUserID = ""
            Dim ApprovedBy As String = Nothing
            ' On entry the session holds a String(). After the next line it holds a comma-joined
            ' String, which is spliced into the IN lists of both queries.
            arrInvoiceNo = DirectCast(Session("IRInvoiceNos"), String())
            Session("IRInvoiceNos") = String.Join(",", arrInvoiceNo)

            mcDataSet = New DataSet()

            ReturnSQL = "Selected entries are successfully Submitted for Approval"
            ' ManEmpLoginID is reused as SQL text here and again at the UPDATE. The PayID IS NULL
            ' filter limits the work to invoices not yet tied to a payment.
            ManEmpLoginID = "SELECT TransactionTable.TransactionInvNum,TransactionTable.ApprovalStatus,TransactionTable.SubmittedBy,TransactionTable.ApprovedBy,TransactionTable.ProjectID FROM TransactionTable WHERE TransactionInvNum IN (" & Session("IRInvoiceNos") & ") AND (PayID IS NULL);"

            'Query to get the Only one approver for particular Invoice
            Dim dsApproveBy As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), "SELECT ActionBy,LinkedRecordID FROM WorkFlow WHERE WorkFlowAction=1 AND EntryType=9 AND LinkedRecordID IN (" & Session("IRInvoiceNos").ToString() & ")", True)

            Dim MasterAdapter As New OleDbDataAdapter(ManEmpLoginID, conn)
            Dim MasterCommandBuilder As New OleDbCommandBuilder(MasterAdapter)
            mcDataSet.EnforceConstraints = False
            ' With constraints off, the fill loads the rows as returned, without enforcing key
            ' constraints on the local table.
            MasterAdapter.Fill(mcDataSet, "dataIR")

            Dim myString As String = ""
            Dim dataIR() As DataRow

            ' Each selected number is looked up in the loaded table. Empty entries are skipped,
            ' and the unquoted filter compares TransactionInvNum as a number.
            For Each myString In arrInvoiceNo
                If Not (myString Is Nothing Or myString = "") Then
                    dataIR = mcDataSet.Tables("dataIR").Select("TransactionInvNum=" & myString.ToString() & "")
                Else
                    dataIR = Nothing
                    Continue For
                End If
                If Not dataIR Is Nothing Then
                    If dataIR.Length > 0 Then
                        ' Only the first matching row is passed to the workflow step, and only
                        ' that row is updated below.
                        gp_ProcessWorkFlow(Me.Page, dataIR(0), "InvReview", Nothing, psMessage)
                    End If
                End If
                If Not dataIR Is Nothing Then
                    If dataIR.Length > 0 Then
                        ' A NULL status becomes 0 here, so the later IsDBNull tests on this column
                        ' are never true and a NULL record follows the status-0 paths.
                        If dataIR(0).Item("ApprovalStatus") Is DBNull.Value Then
                            dataIR(0).Item("ApprovalStatus") = 0
                        End If
                    End If
                End If
                ' A number with no unpaid row (already paid or not found) is skipped without an
                ' update.
                If dataIR.Length = 0 Then Continue For
                ' Approved rows (status 2) keep their values, but the UPDATE below still rewrites
                ' them unchanged.
                If dataIR(0).Item("ApprovalStatus") <> 2 Then
                    If rbUnSubmit.Checked = True Then
                        ' Un-submit only affects pending rows: the status returns to 0 and both
                        ' names are cleared.
                        If IsDBNull(dataIR(0).Item("ApprovalStatus")) Or dataIR(0).Item("ApprovalStatus") = 1 Then
                            dataIR(0).Item("SubmittedBy") = ""
                            dataIR(0).Item("ApprovalStatus") = 0
                            dataIR(0).Item("ApprovedBy") = ""

                            ApprovedBy = ""
                            Emp = True
                        End If

                    ElseIf rbApprove.Checked = True Then
                        ' Approval sets status 2 from any non-approved status. The person notified
                        ' is the ActionBy of the matching WorkFlow row with action 1 and entry
                        ' type 9.
                        If changesMade = True Then
                            dataIR(0).Item("ApprovalStatus") = 2
                            dataIR(0).Item("ApprovedBy") = Session("gs_UserID")
                            ApprovedBy = Session("gs_UserID")

                            If Not dsApproveBy Is Nothing AndAlso dsApproveBy.Rows.Count > 0 Then
                                ViewPendingIr = New DataView(dsApproveBy)
                                ' The filter quotes the invoice number because LinkedRecordID is
                                ' compared as text.
                                ViewPendingIr.RowFilter = "LinkedRecordID='" & dataIR(0).Item("TransactionInvNum").ToString.Trim & "'"
                                If Not ViewPendingIr Is Nothing AndAlso ViewPendingIr.Count > 0 AndAlso mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, CType(ViewPendingIr(0)("ActionBy").ToString.Trim, String)) = True Then
                                    pcLoginUserID = "APPROVE INVOICE"
                                Else
                                    pcLoginUserID = ""
                                End If
                            End If
                        End If
                    ElseIf rbReject.Checked = True Then
                        If Not IsDBNull(dataIR(0).Item("ApprovalStatus")) Then
                            ' Only pending (1) or resubmitted (3) invoices become rejected (4);
                            ' others are written back unchanged.
                            If dataIR(0).Item("ApprovalStatus") = 1 Or dataIR(0).Item("ApprovalStatus") = 3 Then
                                dataIR(0).Item("ApprovalStatus") = 4
                                dataIR(0).Item("ApprovedBy") = Session("gs_UserID")
                                Session("gs_UserID") = Session("gs_UserID")
                                ApprovedBy = Session("gs_UserID")
                                Reject = True

                                If Not dsApproveBy Is Nothing AndAlso dsApproveBy.Rows.Count > 0 Then
                                    ViewPendingIr = New DataView(dsApproveBy)
                                    ViewPendingIr.RowFilter = "LinkedRecordID='" & dataIR(0).Item("TransactionInvNum").ToString.Trim & "'"
                                    If Not ViewPendingIr Is Nothing AndAlso ViewPendingIr.Count > 0 AndAlso mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, CType(ViewPendingIr(0)("ActionBy").ToString.Trim, String)) = True Then
                                        pcLoginUserID = "REJECT INVOICE"
                                    Else
                                        pcLoginUserID = ""
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If rbSubmitTo.Checked = False Then
                            pcSubmitTo = ""
                            ' The approver is looked up per invoice from its ProjectID, so
                            ' invoices from different projects can go to different approvers.
                            pcSubmitTo = gp_GetSubmitToID(Me.Page, CStr(dataIR(0).Item("ProjectID").ToString), "")
                            If IsDBNull(dataIR(0).Item("ApprovalStatus")) Then
                                dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                dataIR(0).Item("ApprovalStatus") = 1
                                dataIR(0).Item("ApprovedBy") = pcSubmitTo
                                ApprovedBy = pcSubmitTo
                            ElseIf dataIR(0).Item("ApprovalStatus") = 0 Then
                                dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                dataIR(0).Item("ApprovalStatus") = 1
                                dataIR(0).Item("ApprovedBy") = pcSubmitTo
                                ApprovedBy = pcSubmitTo
                            ElseIf dataIR(0).Item("ApprovalStatus") = 1 Then ' pending
                                ' Appending "" turns a NULL ApprovedBy into "" for the compare.
                                ' Resubmitting to the same approver leaves the row unchanged.
                                If pcSubmitTo.ToUpper <> CStr(dataIR(0).Item("ApprovedBy") & "").ToUpper Then
                                    dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                    dataIR(0).Item("ApprovalStatus") = 3 ' Alt
                                    dataIR(0).Item("ApprovedBy") = pcSubmitTo
                                    ApprovedBy = pcSubmitTo
                                End If
                            ElseIf dataIR(0).Item("ApprovalStatus") = 4 Then
                                dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                dataIR(0).Item("ApprovalStatus") = 1
                                dataIR(0).Item("ApprovedBy") = pcSubmitTo
                                ApprovedBy = pcSubmitTo
                            End If
                            ' Each invoice rebuilds the recipient list and overwrites
                            ' pcLoginUserID, so only the last invoice's result reaches the send
                            ' after the loop.
                            If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, pcSubmitTo) = True Then
                                pcLoginUserID = "Submit Invoice"
                            Else
                                pcLoginUserID = ""
                            End If

                        Else
                            If IsDBNull(dataIR(0).Item("ApprovalStatus")) Then
                                dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                dataIR(0).Item("ApprovalStatus") = 1
                                dataIR(0).Item("ApprovedBy") = ManEmp
                                ApprovedBy = ManEmp

                            ElseIf dataIR(0).Item("ApprovalStatus") = 0 Then
                                dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                dataIR(0).Item("ApprovalStatus") = 1
                                dataIR(0).Item("ApprovedBy") = ManEmp
                                ApprovedBy = ManEmp

                            ElseIf dataIR(0).Item("ApprovalStatus") = 1 Then
                                ' Here the compare is case-sensitive and trims only ManEmp.
                                ' ApprovedBy is replaced even when unchanged, while the status
                                ' moves to 3 only when the approver differs.
                                If (ManEmp & "").Trim <> dataIR(0).Item("ApprovedBy") & "" Then
                                    dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                    dataIR(0).Item("ApprovalStatus") = 3 ' Alt
                                End If
                                dataIR(0).Item("ApprovedBy") = ManEmp
                                ApprovedBy = ManEmp

                            ElseIf dataIR(0).Item("ApprovalStatus") = 4 Then
                                dataIR(0).Item("SubmittedBy") = Session("gs_UserID")
                                dataIR(0).Item("ApprovalStatus") = 1
                                dataIR(0).Item("ApprovedBy") = ManEmp
                                ApprovedBy = ManEmp

                            End If
                            If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, CType(ManEmp, String)) = True Then
                                pcLoginUserID = "Submit Invoice"
                            Else
                                pcLoginUserID = ""
                            End If
                        End If

                        If rbSubmitTo.Checked = True Then
                            If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(psMessage, CType(ManEmp, String)) = True Then
                                pcLoginUserID = "Submit Invoice"
                            Else
                                pcLoginUserID = ""
                            End If
                        End If
                    End If

                End If
                ' The row's current values are written back by invoice number, again limited to
                ' unpaid rows. The status is inserted unquoted and string values have their quotes
                ' doubled.
                ManEmpLoginID = "Update TransactionTable set ApprovalStatus=" & dataIR(0).Item("ApprovalStatus").ToString & ", " & _
                "SubmittedBy='" & Replace(dataIR(0).Item("SubmittedBy").ToString, "'", "''") & "',  ApprovedBy='" & Replace(dataIR(0).Item("ApprovedBy").ToString, "'", "''") & "' " & _
                "WHERE TransactionInvNum= '" & Replace(dataIR(0).Item("TransactionInvNum").ToString, "'", "''") & "' AND (PayID IS NULL);"

                ' A zero row count is ignored, and the loop continues with the next invoice.
                If gf_ExecuteQuery(conn, ManEmpLoginID) > 0 Then
                End If
            Next

            If pcLoginUserID <> "" And (Not IsNothing(ApprovedByID) AndAlso ApprovedByID.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, ApprovedByID, CType(Session("gs_UserID"), String), "INVOICERVW", conn, pcLoginUserID, Nothing)
                Exit Try
            End If

            ' A single notification goes out after the loop, with pcLoginUserID (for example
            ' "Submit Invoice") as its type and "Submit" as its action.
            If pcLoginUserID <> "" And (Not IsNothing(psMessage) AndAlso psMessage.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, psMessage, CType(Session("gs_UserID"), String), pcLoginUserID, conn, "Submit", Nothing)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "gp_Cancel"

    ''' <summary>
    ''' Delegates to fp_Cancel so the return routing lives in one place.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        fp_Cancel()

    End Sub

    ''' <summary>
    ''' Returns the user to the page that opened this screen, chosen from session flags.
    ''' Response.Redirect with one argument ends the response, so the first flag that matches
    ''' decides the destination and clears only its own flag. Late-bound comparison treats an unset
    ''' flag as False, so the TC2 return needs only FROM_TCWV2 to be True.
    ''' </summary>
    Private Sub fp_Cancel()

        ' when cancel button is clicked on submit.aspx page clear TEIDs session
        Session.Remove("SubmitTEIDs")

        If Session("AJAX") = True Then
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
            Exit Sub
        End If

        If Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then
            Session("FROM_TCWV2") = False
            Response.Redirect("..\TimeExpense\TC2.aspx")
        ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then
            Session("FROM_TCSV1") = False
            Response.Redirect("..\TimeExpense\TC1.aspx")
        ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
            Session("FROM_EL3") = False
            Response.Redirect("..\TimeExpense\EL1.aspx")
        End If

        If Session("SIMPLETE") = True Then
            Session("SIMPLETE") = False
            Response.Redirect("..\TimeExpense\SimpleTE.aspx")
            Exit Sub
        End If

        If Session("TEReviewer") = True Then
            Session("TEReviewer") = False
            Response.Redirect("..\TimeExpense\Reviewer.aspx")
        End If

        If Session("TEVB") = True Then
            Session("TEVB") = False
            Response.Redirect("..\VendorBills\frmVendorBills.aspx")
        End If

        If Session("SimpleEL") = True Then
            Session("SimpleEL") = False
            Response.Redirect("..\TimeExpense\SimpleEL.aspx")
        End If

        If Session("FROM_PO") = True Then
            Session("FROM_PO") = False
            Response.Redirect("..\PurchaseOrder\PurchaseOrder.aspx")
        End If

        If Session("FROM_VB") = True Then
            Session("FROM_VB") = False
            Response.Redirect("..\VendorBills\frmVendorBills.aspx")
        End If

        If Session("SubmitFromIR") = True Then
            ' The invoice selection is cleared, so a later fp_SubmitIR call finds nothing and
            ' shows its "select a row" alert.
            Session("IRInvoiceNos") = Nothing
            Session("SubmitFromIR") = False
            Response.Redirect("..\Billing\InvReview.aspx")
        End If

        If Session("TEReviewerPC") = True Then
            Session("TEReviewerPC") = False
            Response.Redirect("..\ProjectCenter\frmProjCenterTimeExpense.aspx?pnltoshow=2")
            Exit Sub
        End If

        ' The flag is first removed and then stored as False, so later checks see False rather
        ' than an empty value.
        If Session("FROM_Workflow") = True Then
            Session("FROM_Workflow") = Nothing
            Session("FROM_Workflow") = False
            Response.Redirect("..\Workflow\frmWorkflow.aspx?pReturnFromSubmitScreen=True&pFromScreen=fromTEScreen ")
        End If

        ' Budget and estimate returns are checked last, after every other origin flag has had its
        ' turn.
        If Session("FROM_BUDGET") = True Then
            Session("FROM_BUDGET") = False
            Response.Redirect("..\Budget\Budget.aspx")
        End If

        If Session("FROM_ESTIMATE") = True Then
            Session("FROM_ESTIMATE") = False
            Response.Redirect("..\Estimate\Estimate.aspx")
        End If

    End Sub
#End Region

End Class
