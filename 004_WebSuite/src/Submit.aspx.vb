' Handles the OK action of a submit and approval page: fp_OK reads session flags set by the
' calling screen, enforces an optional disclaimer checkbox, runs the matching submit routine and
' redirects back. For time entries, cmdSubmit_ClickTC loads TimeEntry rows through a WHERE clause
' taken from session. It applies the chosen radio-button action (unsubmit, approve, reject, or
' submit to a manager or a named employee) to each TEID in Session("SubmitTEIDs"), saves the
' modified rows through a command-builder adapter and sends one notification.
' fp_getEmpCliProjManager resolves an approver ID from a project's client, project or employee
' manager. All of them use the connection stored in Session("cnGlobal").
Imports System.Data.OleDb

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page
    Protected WithEvents rbClientmanager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbProjManager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbEmpManager As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' rbSubmitTo routes entries to the employee chosen in cmbEmp, while the three manager radios
    ''' route through gp_GetSubmitToID.
    ''' </summary>
    Protected WithEvents rbSubmitTo As System.Web.UI.WebControls.RadioButton
    Protected WithEvents cmbEmp As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbCustomValidationDropDown As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rbApprove As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbReject As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbUnSubmit As System.Web.UI.WebControls.RadioButton
    Protected WithEvents cmbSubmitType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkDisclaimer As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Returns True once the loop and save finish. Returns False when the shared handler catches an
    ''' error, or when Submit To is chosen with an empty employee list; in that case nothing changed
    ''' by this call is saved.
    ''' </summary>
    Friend Function cmdSubmit_ClickTC(ByVal conn As OleDbConnection) As Boolean
        Dim dataTE As DataSet
        Dim cmd As OleDbCommandBuilder
        Dim sSQL As String
        Dim sValue As String
        Dim sEmpId As String
        Dim sEmpEntryBelongTo As String
        Dim [daTE] As OleDbDataAdapter
        Dim sMsgID As String
        Dim rowTE() As DataRow

        Dim sSendNotifyEmpEmailAddr() As String
        Dim sMessage As String

        ' Array of TEID strings set by the calling screen. Nothing entries are skipped; a Nothing
        ' array makes the For Each throw inside the Try, so the method returns False.
        Dim SubmitTEIDs As String() = Session("SubmitTEIDs")

        dataTE = New DataSet
        sMessage = ""
        sEmpEntryBelongTo = ""

        ' The command builder needs the table's key among these selected columns to generate the
        ' UPDATE used at the end.
        sSQL = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus," &
                "TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus "

        ' Other1 is loaded only when custom validation is on, and every write to Other1 below
        ' checks the same flag, so the column exists whenever it is written.
        If Session("UseCustomSubmitalValidation") = True Then
            sSQL &= ",TimeEntry.Other1 "
        End If

        sSQL &= " FROM TimeEntry "
        'Display Class List For TC2 & TC3   1/21/07
        If Session("FROM_TCSV") = True Then
            ' The first true flag picks the WHERE clause, tested in the order TCSV, TCWV,
            ' SIMPLETE, TEReviewer. If no flag is set, nothing is appended and every TimeEntry row
            ' is loaded.
            sSQL += Session("TCSV_Where")
        Else
            If Session("FROM_TCWV") = True Then
                sSQL += Session("TCWV_Where")
            Else
                If Session("SIMPLETE") = True Then
                    sSQL += Session("TCST_Where")
                Else
                    If Session("TEReviewer") = True Then
                        sSQL += Session("TERevSqlWhere")
                    End If
                End If
            End If
        End If

        ' The query and Fill run before the Try, so an SQL or connection error propagates to the
        ' caller instead of reaching gp_ExceptionHandler.
        [daTE] = New OleDbDataAdapter(sSQL, conn)
        ' The builder hooks into the adapter, so the Update at the end gets UPDATE commands
        ' generated from this SELECT.
        cmd = New OleDbCommandBuilder([daTE])

        ' Turned off so Fill can load rows without the DataSet checking constraints.
        dataTE.EnforceConstraints = False
        [daTE].Fill(dataTE, "dataTE")

        Try

            ' Default result text; it is replaced only when a posted row is skipped without custom
            ' validation.
            sMsgID = "Selected entries were successfully Submitted for Approval"

            For Each sValue In SubmitTEIDs
                If sValue IsNot Nothing Then
                    ' Only the first matching row is used. A TEID outside the loaded set, for
                    ' example one excluded by the WHERE clause, gives an empty array and is
                    ' ignored.
                    rowTE = dataTE.Tables("dataTE").Select("TEID='" & sValue.ToString() & "'")
                Else
                    rowTE = Nothing
                End If

                'Workflow
                If rowTE IsNot Nothing AndAlso rowTE.Length > 0 Then
                    ' Runs for every matched row before any status change, so the workflow sees
                    ' the values as loaded. It runs even for posted rows and when no action ends
                    ' up applying.
                    gp_ProcessWorkFlow(Page, rowTE(0), "TimeEntry", Nothing, sSendNotifyEmpEmailAddr)
                End If

                If rowTE IsNot Nothing AndAlso rowTE.Length > 0 Then
                    With rowTE(0)
                        'Because right now am disabling the delete button depending on the Approval Status flag
                        '..so, if someelse already had approved the time and am trying submit this time, Generating a message
                        If .Item("TEPosted") = 0 Then
                            ' Only unposted rows (TEPosted = 0) reach the actions, which are
                            ' tested in the order Unsubmit, Approve, Reject, then Submit. Unsubmit
                            ' resets a null or 1 status to 0 and leaves any other status, such as
                            ' the 2 set by Approve, as it is.
                            If rbUnSubmit.Checked Then
                                If IsDBNull(.Item("ApprovalStatus")) OrElse .Item("ApprovalStatus") = 1 Then
                                    .BeginEdit()
                                    .Item("ApprovalStatus") = 0
                                    sEmpEntryBelongTo = .Item("EmployeeID") & ""
                                    .EndEdit()
                                End If
                            ElseIf rbApprove.Checked Then

                                'Sngl Sign On 7/26/07
                                'If logged in employee is also the employee for the payroll entry and Allow Approve Own Time is True
                                'in this case approval is allowed
                                If (Session("gi_TEAllowApproveOwnTime") = True And .Item("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper) Then
                                    ' Own-time approval is checked first. An entry belonging to
                                    ' the logged-in user is therefore approved when
                                    ' gi_TEAllowApproveOwnTime is on, even if giAllowToApproveTEs
                                    ' is False.
                                    .BeginEdit()
                                    .Item("ApprovalStatus") = 2

                                    ' Payroll keeps TEPosted at 0, so the row can still be acted
                                    ' on later. Every other submit type sets it to -1, which makes
                                    ' this method skip the row on later calls.
                                    If cmbSubmitType.SelectedValue = "Payroll" Then
                                        .Item("TEPosted") = 0
                                    Else
                                        .Item("TEPosted") = -1
                                    End If

                                    'set the ApprovedBy
                                    sEmpId = Session("gs_UserID")
                                    .Item("ApprovedBy") = sEmpId

                                    'sEmpEntryBelongTo
                                    ls_EmpEntryBelongTo = .Item("EmployeeID") & ""
                                    sEmpEntryBelongTo = ls_EmpEntryBelongTo

                                    .EndEdit()

                                    ' The same recipient array is passed for every row. sMessage
                                    ' ends up holding the value set by the last row that reached a
                                    ' notifying branch.
                                    If gf_BuildListOfUsersForEmailAndNotification(sSendNotifyEmpEmailAddr, ls_EmpEntryBelongTo.Trim) Then
                                        sMessage = "Approve Time"
                                    Else
                                        sMessage = ""
                                    End If

                                ElseIf Session("giAllowToApproveTEs") = False Or (Session("gi_TEAllowApproveOwnTime") = False And .Item("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper) Then
                                    'nothing happens.
                                Else
                                    ' Reached when the user may approve and the entry is not their
                                    ' own. Example: giAllowToApproveTEs True and own-time off.
                                    ' Another employee's entry is approved here, while the user's
                                    ' own entry matches the ElseIf above and is left untouched.
                                    .BeginEdit()
                                    .Item("ApprovalStatus") = 2

                                    If cmbSubmitType.SelectedValue = "Payroll" Then
                                        .Item("TEPosted") = 0
                                    Else
                                        .Item("TEPosted") = -1
                                    End If

                                    'set the ApprovedBy
                                    sEmpId = Session("gs_UserID")
                                    .Item("ApprovedBy") = sEmpId

                                    'sEmpEntryBelongTo
                                    ls_EmpEntryBelongTo = .Item("EmployeeID") & ""
                                    sEmpEntryBelongTo = ls_EmpEntryBelongTo

                                    .EndEdit()

                                    If gf_BuildListOfUsersForEmailAndNotification(sSendNotifyEmpEmailAddr, ls_EmpEntryBelongTo.Trim) Then
                                        sMessage = "Approve Time"
                                    Else
                                        sMessage = ""
                                    End If
                                End If
                            ElseIf rbReject.Checked Then

                                ' Reject changes only rows with status 1 or 3, moving them to 4.
                                ' Rows with status null, 0, 2 or 4 keep their status but still get
                                ' a new LastUpdated below.
                                sEmpEntryBelongTo = .Item("EmployeeID") & ""
                                If Not IsDBNull(.Item("ApprovalStatus")) Then
                                    If .Item("ApprovalStatus") = 1 Or .Item("ApprovalStatus") = 3 Then
                                        .BeginEdit()
                                        .Item("ApprovalStatus") = 4
                                        sEmpId = .Item("ApprovedBy") & ""

                                        ls_EmpEntryBelongTo = .Item("EmployeeID") & ""
                                        sEmpEntryBelongTo = ls_EmpEntryBelongTo

                                        .EndEdit()
                                        If gf_BuildListOfUsersForEmailAndNotification(sSendNotifyEmpEmailAddr, ls_EmpEntryBelongTo.Trim) Then
                                            sMessage = "Reject Time"
                                        Else
                                            sMessage = ""
                                        End If
                                    End If
                                End If
                            Else
                                'Submit for Approval
                                .BeginEdit()
                                sEmpId = ""
                                ' Manager routing: gp_GetSubmitToID picks the approver from the
                                ' project ID. A null, 0 or 4 status becomes 1 with the new
                                ' approver. A status of 1 becomes 3 only when the approver changes
                                ' and is otherwise unchanged. Status 2 and 3 are left alone.
                                If (rbClientmanager.Checked Or rbProjManager.Checked Or rbEmpManager.Checked) Then
                                    sEmpId = gp_GetSubmitToID(Page, .Item("ProjectID").ToString, "")
                                    If IsDBNull(.Item("ApprovalStatus")) Then
                                        .Item("ApprovalStatus") = 1
                                        .Item("ApprovedBy") = sEmpId
                                        sEmpEntryBelongTo = sEmpId
                                    Else
                                        If .Item("ApprovalStatus") = 0 Then
                                            .Item("ApprovalStatus") = 1
                                            .Item("ApprovedBy") = sEmpId
                                            sEmpEntryBelongTo = sEmpId
                                        ElseIf .Item("ApprovalStatus") = 1 Then
                                            If sEmpId <> .Item("ApprovedBy") & "" Then
                                                .Item("ApprovalStatus") = 3
                                                .Item("ApprovedBy") = sEmpId
                                                sEmpEntryBelongTo = sEmpId
                                            End If
                                        ElseIf .Item("ApprovalStatus") = 4 Then
                                            .Item("ApprovalStatus") = 1
                                            .Item("ApprovedBy") = sEmpId
                                            sEmpEntryBelongTo = sEmpId
                                        End If
                                    End If
                                    ' Other1 is written on every manager submit, whatever the
                                    ' status outcome.
                                    If Session("UseCustomSubmitalValidation") = True Then
                                        .Item("Other1") = Me.cmbCustomValidationDropDown.SelectedValue
                                    End If
                                    If gf_BuildListOfUsersForEmailAndNotification(sSendNotifyEmpEmailAddr, sEmpId) Then
                                        sMessage = "Submit Time"
                                    Else
                                        sMessage = ""
                                    End If
                                End If
                                If rbSubmitTo.Checked Then
                                    ' An empty list ends the whole call with False before Update
                                    ' runs, so edits already made to earlier rows in this loop are
                                    ' not saved.
                                    If cmbEmp.Items.Count = 0 Then
                                        Return False
                                    End If
                                    ' The value is uppercased and trimmed; except for SUPERVISOR,
                                    ' the ID is the text before "|. ". Example: "jdoe |. Doe, J"
                                    ' gives "JDOE". A value without that marker makes Substring
                                    ' receive length -1, which throws; the Catch then returns
                                    ' False.
                                    sEmpId = cmbEmp.SelectedValue.ToString.ToUpper.Trim
                                    If sEmpId <> "SUPERVISOR" Then
                                        sEmpId = sEmpId.Substring(0, sEmpId.IndexOf("|. ")).Trim
                                    End If

                                    sEmpEntryBelongTo = sEmpId

                                    If IsDBNull(.Item("ApprovalStatus")) Then
                                        .Item("ApprovalStatus") = 1
                                        .Item("ApprovedBy") = sEmpId
                                        sEmpEntryBelongTo = sEmpId
                                    Else
                                        If .Item("ApprovalStatus") = 0 Then
                                            .Item("ApprovalStatus") = 1
                                            .Item("ApprovedBy") = sEmpId
                                            sEmpEntryBelongTo = sEmpId
                                        ' Unlike the manager branch, ApprovedBy is rewritten on
                                        ' status 1 even when the approver is unchanged; status 3
                                        ' is set only when the approver differs.
                                        ElseIf .Item("ApprovalStatus") = 1 Then
                                            If sEmpId <> .Item("ApprovedBy") & "" Then
                                                .Item("ApprovalStatus") = 3
                                            End If
                                            .Item("ApprovedBy") = sEmpId
                                            sEmpEntryBelongTo = sEmpId
                                        ElseIf .Item("ApprovalStatus") = 4 Then
                                            .Item("ApprovalStatus") = 1
                                            .Item("ApprovedBy") = sEmpId
                                            sEmpEntryBelongTo = sEmpId
                                        End If
                                    End If

                                    ' The parsed ID is kept in ViewState and read back as the
                                    ' notification target.
                                    ViewState("Specified_ID") = sEmpId.Trim

                                    If gf_BuildListOfUsersForEmailAndNotification(sSendNotifyEmpEmailAddr, ViewState("Specified_ID")) Then
                                        sMessage = "Submit Time"
                                    Else
                                        sMessage = ""
                                    End If
                                End If
                            End If
                            ' Every unposted matched row gets a new UTC LastUpdated. It is
                            ' therefore marked modified and written back even when its status did
                            ' not change.
                            .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                            .EndEdit()
                        Else
                            ' For posted rows with custom validation on, only Other1 and
                            ' LastUpdated are refreshed. Otherwise the row is left unchanged and
                            ' the result text notes the skip.
                            If Session("UseCustomSubmitalValidation") = True Then
                                .BeginEdit()
                                .Item("Other1") = Me.cmbCustomValidationDropDown.SelectedValue
                                .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                                .EndEdit()
                            Else
                                sMsgID = "Some of the Time Entries were skipped because they were already Approved"
                            End If
                        End If


                    End With
                End If
            Next

            'Update the Time Entries
            If dataTE.HasChanges(DataRowState.Modified) = True Then
                ' Only rows in the ModifiedCurrent state are passed to Update, and each one goes
                ' through the builder's generated UPDATE.
                Dim CommandRow() As System.Data.DataRow = dataTE.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)
                [daTE].Update(dataTE.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            End If
            rowTE = Nothing

            ' One notification is sent after the save. It uses the message from the last notifying
            ' row and all recipients gathered during the loop. The memo box is included only for
            ' Approve and Reject.
            If (sMessage <> "" And (Not IsNothing(sSendNotifyEmpEmailAddr) AndAlso sSendNotifyEmpEmailAddr.Length > 0)) Then
                If rbApprove.Checked Or rbReject.Checked Then
                    gf_SendNotification(Page, sSendNotifyEmpEmailAddr, Session("gs_UserID"), sMessage, conn, "Submit", txtMemo)
                Else
                    gf_SendNotification(Page, sSendNotifyEmpEmailAddr, Session("gs_UserID"), sMessage, conn, "Submit", Nothing)
                End If
            End If
            Return True
        Catch ex As Exception
            ' Errors in the loop or the save go to the shared handler and are reported as False;
            ' fp_OK then skips its redirect for that path.
            gp_ExceptionHandler(ex, False, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns an approver ID for the project of the first row in drow, chosen by the checked radio
    ''' button, or an empty string when none is checked. Each radio is tested in turn, so if more
    ''' than one were checked the last test would win. In the SQL literals, single quotes in the
    ''' project ID are doubled.
    ''' </summary>
    Private Function fp_getEmpCliProjManager(ByVal drow() As DataRow, ByVal conn As OleDbConnection) As String
        'get employee's client manager
        Dim rtnValue As String = ""

        If rbClientmanager.Checked Then
            ' The client manager is found through the project's client. If the client has none,
            ' the lookup falls back to the project's own EmployeeID.
            rtnValue = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Trim(drow(0)("ProjectID")).Replace("'", "''") & "'", conn)
            If rtnValue.Trim = "" Then
                rtnValue = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drow(0)("ProjectID")).Replace("'", "''") & "'", conn)
            End If
        End If

        If rbProjManager.Checked Then
            rtnValue = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drow(0)("ProjectID")).Replace("'", "''") & "'", conn)
        End If

        If rbEmpManager.Checked Then
            'Single Sign On 7/25/07
            '9/18/07 Issue #587
            'If the user is a supervisor then use the default project manaher
            '   instead of asking the employee manager of the employee. Issue #587 will create
            '   a circular reference between employees if the user is a supervisor and the
            '   employee of this time entry is also a supervisor. Then the master employee will
            '   look for someone above it and vice versa.
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Looks up the manager of the logged-in user (gs_UserID), not of the entry's
                ' employee. SUPERVISOR skips this lookup and, like an empty result, falls back to
                ' the project's EmployeeID.
                rtnValue = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & (Session("gs_UserID") & "").Replace("'", "''") & "';", conn)
            End If
            If rtnValue.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                rtnValue = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drow(0)("ProjectID")).Replace("'", "''") & "'", conn)
            End If
        End If
        fp_getEmpCliProjManager = rtnValue
    End Function

    Private Sub lnkOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOK.Click
        fp_OK()
    End Sub

    ''' <summary>
    ''' Dispatches on session flags set by the calling screen. Response.Redirect ends the response,
    ''' so the first redirect stops any further checks. When a submit returns False, its flag stays
    ''' set and control falls through to the later checks, leaving the user on this page.
    ''' </summary>
    Private Sub fp_OK()
        Dim conn As OleDbConnection = Session("cnGlobal")
        ' With ShowDisclaimer on, nothing is submitted until the I Agree box is checked.
        If Session("ShowDisclaimer") = True Then
            If chkDisclaimer.Checked = False Then
                Alert.Show("Please click on the ""I Agree"" checkbox.", "", True, "TOP", Page.Title)
                Exit Sub
            End If
        End If
        If Session("SIMPLEEL") = True Then
            If cmdSubmit_ClickEL(conn) Then
                Session("SIMPLEEL") = False
                Response.Redirect("..\TimeExpense\SimpleEL.aspx")
                Exit Sub
            End If
        End If
        If Session("SIMPLETE") = True Then
            If cmdSubmit_ClickTC(conn) Then
                Session("SIMPLETE") = False
                Response.Redirect("..\TimeExpense\SimpleTE.aspx")
                Exit Sub
            End If
        End If
        If Session("AJAX") = True Then
            If cmdSubmit_ClickTC(conn) Then
                Session("AJAX") = False
                Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
                Exit Sub
            End If
        End If
        If Session("TEVB") = True Then
            ' Uses And rather than AndAlso, so both the time and the expense submits always run;
            ' the redirect happens only when both return True.
            If cmdSubmit_ClickTC(conn) And cmdSubmit_ClickEL(conn) Then
                Session("TEVB") = False
                Response.Redirect("..\VendorBills\frmVendorBills.aspx")
                Exit Sub
            End If
        End If
        If Session("TEReviewer") = True Then
            If cmdSubmit_ClickTC(conn) And cmdSubmit_ClickEL(conn) Then
                Session("TEReviewer") = False
                Response.Redirect("..\TimeExpense\Reviewer.aspx")
                Exit Sub
            End If
        End If
        If Session("TEReviewerPC") = True Then
            If cmdSubmit_ClickTC(conn) And cmdSubmit_ClickEL(conn) Then
                Session("TEReviewerPC") = False
                Response.Redirect("..\ProjectCenter\frmProjCenterTimeExpense.aspx?pnltoshow=2")
                Exit Sub
            End If
        End If

        If Session("FROM_PO") = True Then
            'PO gets submitted from trans so need to route back to trans else will land in the apps page and PO is in else part of the if loop
            Session("FROM_PO") = False
            fp_SubmitPO(conn)
            Session("POID") = Request.Params("pPOID")
            If Request.Params.Count > 0 AndAlso Request.Params("pCalledFrmPO") = "PO" Then
                ' When HiddenShowReminder is "1", the page writes a script that moves the parent
                ' frame to the message compose page instead of redirecting this frame. It also
                ' stores the submitter for that page.
                If Request.Form("HiddenShowReminder") = "1" Then
                    Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=PO&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                    Session("pSubmittedBy") = Request.Params("pPO_SubmittedBy")
                Else
                    Response.Redirect("..\PurchaseOrder\PurchaseOrder.aspx?FromSubmit=true")
                End If
            Else
                If Request.Params("pCalledFrmRI") = "RI" Then
                    Response.Redirect("..\PurchaseOrder\RecieveItemsCreateVendorBill.aspx")
                End If
            End If
        Else
            If Session("FROM_VB") = True Then
                Session("FROM_VB") = False
                fp_SubmitVB(conn)
                If Request.Form("HiddenShowReminder") = "1" Then
                    Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=VB&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                    Session("pSubmittedBy") = Request.Params("pVB_SubmittedBy")
                Else
                    Response.Redirect("..\VendorBills\frmVendorBills.aspx")
                End If
            Else
                If Session("SubmitFromIR") = True Then
                    Session("SubmitFromIR") = False
                    fp_SubmitIR(conn)
                    Response.Redirect("..\Billing\InvReview.aspx")
                Else
                    ' The FROM_TCWV2 combination submits without redirecting, so this page
                    ' re-renders. The next two checks cover the TCSV1 and EL3 combinations, each
                    ' of which redirects.
                    If Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then
                        cmdSubmit_ClickTC(conn)
                    Else
                        If Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then
                            cmdSubmit_ClickTC(conn)
                            Response.Redirect("..\TimeExpense\TC1.aspx")
                        Else
                            If Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                                Session("FROM_EL3") = False
                                cmdSubmit_ClickEL(conn)
                                Response.Redirect("..\TimeExpense\EL1.aspx")
                            End If
                        End If
                    End If
                    ' The workflow, budget and estimate checks follow the time-entry checks in the
                    ' same branch, so they are reached only when none of the redirects above
                    ' fired.
                    If Session("FROM_Workflow") = True Then
                        Session("FROM_Workflow") = False
                        fp_ForwardWorkFlow()
                        ' The linked record ID from the request is passed back to the workflow
                        ' page.
                        Response.Redirect("..\Workflow\frmWorkflow.aspx?pReturnFromSubmitScreen=True&pFromScreen=fromTEScreen&pTEID=" & Request.Params("pLinkedRecordID") & "")
                    Else
                        If Session("FROM_BUDGET") = True Then
                            Session("FROM_BUDGET") = False
                            ' fp_AddBudgetToWorkflow is called with False from the budget path and
                            ' with True from the estimate path below.
                            fp_AddBudgetToWorkflow(conn, False)
                            Response.Redirect("..\Budget\Budget.aspx")
                        Else
                            If Session("FROM_ESTIMATE") = True Then
                                Session("FROM_ESTIMATE") = False
                                fp_AddBudgetToWorkflow(conn, True)
                                Response.Redirect("..\Estimate\Estimate.aspx")
                            End If
                        End If
                    End If

                End If
            End If
        End If
    End Sub

End Class
