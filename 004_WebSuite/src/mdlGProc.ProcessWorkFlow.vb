' Sends a time entry, expense, invoice, purchase order, vendor bill, budget or estimate into the
' approval workflow. gp_ProcessWorkFlow reads the record's ID, table and approval status from the
' row it is given. It then picks an action, either from the page's radio buttons or from the
' status alone when no page is passed, and chooses a recipient through one of the gp_GetSubmitToID
' lookups before handing everything to gf_WriteToWorkFlow. The lookups read the session's
' "cnGlobal" OleDbConnection and "gs_UserID", so a live session is required. CRTF2Text converts
' the page's RTF memo into plain text before it is written.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.web.Mail
Imports System.Math

Imports System.Security.Policy

Imports System.Web.Mail.MailMessage

Imports System.Text.Encoding
Imports System.Web.UI.HtmlControls
Imports Renvodex.BQ_TimeLock
Imports System.Web.Services

Partial Public Module mdlGProc

    'Created 11/24/11
#Region "Page Security"


    '--New functions. Security is contained in HTML tags
#Region "WorkFlow"


    'Created 12/30/10
    Public Sub gp_ProcessWorkFlow(ByRef frmSub As System.Web.UI.Page, ByRef prow As Object, ByVal psFormCalledFrom As String, Optional ByVal psMiscInfo As String = Nothing, Optional ByRef ps_EmailTo() As String = Nothing)
        ' prow is read both by column name (TEID, ELID, ProjectID) and by position, so the caller
        ' must pass a row-like object that supports whichever indexing the chosen psFormCalledFrom
        ' branch uses.
        Dim cmbEmp, cmbSubmitType As DropDownList
        Dim lnAction As enWorkFlowAction
        Dim lnTable As enTables
        Dim lsApprovalStatus, lsRecID, lsMemo, lsEmpID As String
        Dim rbApprove, rbReject, rbSubmitTo, rbUnSubmit As RadioButton
        Dim txtMemo As TextBox
        Dim lsNewSubmitToID, lsSubmitToID, lsSelEmp As String

        ' Any failure is passed to gp_ExceptionHandler and is not rethrown, so the caller cannot
        ' tell whether the workflow row was written.
        Try
            lsRecID = String.Empty
            lsEmpID = String.Empty
            lsMemo = String.Empty
            lsApprovalStatus = String.Empty

            ' With no page, only TimeEntry and ExpenseLog are mapped; any other form name leaves
            ' the record ID empty and the table at its default value, and the write still runs.
            If IsNothing(frmSub) Then
                If psFormCalledFrom = "TimeEntry" Then
                    lsRecID = prow("TEID").ToString
                    lnTable = enTables.TimeEntries
                    lsEmpID = prow("EmployeeID")
                    lsApprovalStatus = prow("ApprovalStatus").ToString
                ElseIf psFormCalledFrom = "ExpenseLog" Then
                    lsRecID = prow("ELID").ToString
                    lnTable = enTables.ExpenseLog
                    lsEmpID = prow("EmployeeID")
                    lsApprovalStatus = prow("ApprovalStatus").ToString
                End If

                ' psMiscInfo carries the recipient code ("CM", "PM", "EM"; "" or "0" means project
                ' manager), and the result replaces the row's EmployeeID as the workflow
                ' recipient.
                lsNewSubmitToID = gp_GetSubmitToID(Nothing, prow("ProjectID"), psMiscInfo)
                lsEmpID = lsNewSubmitToID

                ' Status "", "0", "2" or "4" submits and "1" or "3" forwards; there is no Case
                ' Else, so any other status leaves lnAction at its enum default.
                Select Case lsApprovalStatus
                    Case ""
                        lnAction = enWorkFlowAction.Submit
                    Case "0"
                        lnAction = enWorkFlowAction.Submit
                    Case "1"
                        lnAction = enWorkFlowAction.Forward
                    Case "2"
                        lnAction = enWorkFlowAction.Submit
                    Case "3"
                        lnAction = enWorkFlowAction.Forward
                    Case "4"
                        lnAction = enWorkFlowAction.Submit
                End Select

                ' The page-less path always records the billing-and-payroll workflow type, because
                ' there is no cmbSubmitType to read.
                gf_WriteToWorkFlow(lsRecID, lnTable, lnAction, HttpContext.Current.Session("gs_UserID"), lsEmpID, lsMemo, cWorkFlowTypeBillingAndPayroll, ps_EmailTo, Nothing, "", -1)
                Exit Sub
            End If

            ' The page must contain every one of these controls; a missing one becomes Nothing,
            ' and the first .Text or .Checked on it throws into the Catch below.
            txtMemo = CType(frmSub.FindControl("txtMemo"), TextBox)
            rbUnSubmit = CType(frmSub.FindControl("rbUnSubmit"), RadioButton)
            rbApprove = CType(frmSub.FindControl("rbApprove"), RadioButton)
            rbReject = CType(frmSub.FindControl("rbReject"), RadioButton)
            rbSubmitTo = CType(frmSub.FindControl("rbSubmitTo"), RadioButton)
            cmbEmp = CType(frmSub.FindControl("cmbEmp"), DropDownList)
            cmbSubmitType = CType(frmSub.FindControl("cmbSubmitType"), DropDownList)

            ' The memo is trimmed and stripped of RTF; an empty box leaves lsMemo as String.Empty.
            If txtMemo.Text.Trim <> "" Then
                lsMemo = CRTF2Text(txtMemo.Text.Trim)
            End If

            ' Time entries, expenses and invoices are read by column name; purchase orders, vendor
            ' bills, budgets and estimates use position 0 for the record ID and position 1 for the
            ' approval status.
            If psFormCalledFrom = "TimeEntry" Then
                lsRecID = prow("TEID").ToString
                lnTable = enTables.TimeEntries
                lsEmpID = prow("EmployeeID")
                lsApprovalStatus = prow("ApprovalStatus").ToString
            ElseIf psFormCalledFrom = "ExpenseLog" Then
                lsRecID = prow("ELID").ToString
                lnTable = enTables.ExpenseLog
                lsEmpID = prow("EmployeeID")
                lsApprovalStatus = prow("ApprovalStatus").ToString
            ElseIf psFormCalledFrom = "InvReview" Then
                lsRecID = prow("TransactionInvNum").ToString
                lnTable = enTables.Invoices
                ' These record types carry no employee, so a recipient is only filled in later on
                ' the submit/forward path; unsubmit, approve and reject send an empty recipient.
                lsEmpID = ""
                lsApprovalStatus = prow("ApprovalStatus").ToString
            ElseIf psFormCalledFrom = "PurchaseOrder" Then
                lsRecID = prow(0)
                lnTable = enTables.Purchase_Order
                lsEmpID = ""
                lsApprovalStatus = prow(1)
            ElseIf psFormCalledFrom = "VendorBills" Then
                lsRecID = prow(0)
                lnTable = enTables.VendorBill
                lsEmpID = ""
                lsApprovalStatus = prow(1)
            ElseIf psFormCalledFrom = "Budget" Or psFormCalledFrom = "Estimate" Then
                lsRecID = prow(0)
                If psFormCalledFrom = "Estimate" Then
                    lnTable = enTables.Estimates
                Else
                    lnTable = enTables.Budget
                End If
                lsEmpID = ""
                lsApprovalStatus = prow(1)
            End If

            ' The buttons are checked in this order, so if several are checked, UnSubmit wins over
            ' Approve and Approve over Reject; none checked means submit or forward.
            If rbUnSubmit.Checked Then
                lnAction = enWorkFlowAction.UnSubmit
            ElseIf rbApprove.Checked Then
                lnAction = enWorkFlowAction.Approve
            ElseIf rbReject.Checked Then
                lnAction = enWorkFlowAction.Reject
            Else
                lsSubmitToID = ""
                ' The dropdown value is upper-cased and, unless it is SUPERVISOR, cut at the first
                ' "|. " separator, e.g. "ab7|. name" gives "AB7"; a value without the separator
                ' makes Substring throw. This parsing happens before the rbSubmitTo test, so the
                ' value must be well formed even when a manager button decides the recipient.
                lsSelEmp = cmbEmp.SelectedValue.ToString.ToUpper.Trim
                If lsSelEmp <> "SUPERVISOR" Then
                    lsSelEmp = lsSelEmp.Substring(0, lsSelEmp.IndexOf("|. "))
                End If

                ' When no explicit employee is chosen, the manager radio buttons decide the
                ' recipient through a lookup that depends on the table; purchase orders pass
                ' position 4 as the client ID and vendor bills pass position 2 as the vendor ID.
                If Not rbSubmitTo.Checked Then
                    If lnTable = enTables.Purchase_Order Then
                        lsSubmitToID = gp_GetSubmitToID_PO(frmSub, prow("ProjectID"), prow(4))
                    ElseIf lnTable = enTables.VendorBill Then
                        lsSubmitToID = gp_GetSubmitToID_VB(frmSub, prow("ProjectID"), prow(2))
                    ElseIf lnTable = enTables.Budget Or lnTable = enTables.Estimates Then
                        ' Budgets and estimates have no project context here, so the recipient
                        ' comes only from the current user's manager.
                        lsSubmitToID = gp_GetSubmitToID_BE(frmSub, "", "")
                    ElseIf lnTable = enTables.Invoices Then
                        lsSubmitToID = gp_GetSubmitToID(frmSub, prow("ProjectID"), "")
                    Else
                        lsSubmitToID = gp_GetSubmitToID(frmSub, prow("ProjectID"), "")
                    End If
                Else
                    lsSubmitToID = lsSelEmp.Trim
                End If

                ' The resolved recipient replaces the row's employee and becomes the workflow
                ' target.
                lsEmpID = lsSubmitToID

                ' This uses the same status-to-action mapping as the page-less path: "", "0", "2"
                ' and "4" submit, "1" and "3" forward.
                Select Case lsApprovalStatus
                    Case ""
                        lnAction = enWorkFlowAction.Submit
                    Case "0"
                        lnAction = enWorkFlowAction.Submit
                    Case "1"
                        lnAction = enWorkFlowAction.Forward
                    Case "2"
                        lnAction = enWorkFlowAction.Submit
                    Case "3"
                        lnAction = enWorkFlowAction.Forward
                    Case "4"
                        lnAction = enWorkFlowAction.Submit
                End Select
            End If

            ' On this path the workflow type comes from cmbSubmitType, and the acting user is the
            ' session's gs_UserID.
            gf_WriteToWorkFlow(lsRecID, lnTable, lnAction, HttpContext.Current.Session("gs_UserID"), lsEmpID, lsMemo, cmbSubmitType.SelectedValue, ps_EmailTo, Nothing, "", -1)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    'Created 12/30/10
    Public Function gp_GetSubmitToID(ByRef frmSub As System.Web.UI.Page, ByVal psProjectID As String, Optional ByVal lsSubmitTo As String = "") As String
        ' Returns the employee who should receive a submission for a project. With a page, the
        ' choice comes from three radio buttons; without one, it comes from the lsSubmitTo code.
        ' An unrecognised code leaves every flag False and returns "".
        Dim lbClientMgr, lbEmpMgr, lbProjMgr As Boolean
        Dim lsID As String = ""

        If Not IsNothing(frmSub) Then
            Dim rbClientmanager As RadioButton = CType(frmSub.FindControl("rbClientmanager"), RadioButton)
            Dim rbEmpManager As RadioButton
            Dim rbProjManager As RadioButton = CType(frmSub.FindControl("rbProjManager"), RadioButton)
            rbEmpManager = CType(frmSub.FindControl("rbEmpManager"), RadioButton)
            lbClientMgr = rbClientmanager.Checked
            lbProjMgr = rbProjManager.Checked
            lbEmpMgr = rbEmpManager.Checked
        Else
            lbClientMgr = IIf(lsSubmitTo = "CM", True, False)
            lbProjMgr = IIf(lsSubmitTo = "PM", True, False)
            lbEmpMgr = IIf(lsSubmitTo = "EM", True, False)
            ' A blank or "0" code defaults to the project manager and is checked in addition to
            ' the three codes above.
            If lsSubmitTo = "" Or lsSubmitTo = "0" Then
                lbProjMgr = True
            End If
        End If

        ' Only one branch runs, in the order client manager, project manager, employee manager, so
        ' the first flag set wins.
        If lbClientMgr Then
            ' The LEFT JOIN keeps projects that have no client; if the client has no assigned
            ' employee, the lookup falls back to the project's own EmployeeID. Single quotes are
            ' doubled before being embedded in the SQL text.
            lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(psProjectID, "'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If lsID.Trim = "" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & Replace(psProjectID, "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        ElseIf lbProjMgr Then
            lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & Replace(psProjectID, "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        ElseIf lbEmpMgr Then
            ' Appending "" turns a missing session value into "". A SUPERVISOR user skips the
            ' EmpManager lookup and always gets the project's employee.
            If (HttpContext.Current.Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
            If lsID.Trim = "" Or (HttpContext.Current.Session("gs_UserID") & "").ToUpper = "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & Replace(psProjectID, "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        End If

        ' Returns "" when no flag was set.
        Return lsID
    End Function
#End Region

#Region "Billing and Payroll"

    ''' <summary>
    ''' Used as the workflow type when gp_ProcessWorkFlow runs without a page.
    ''' </summary>
    Public Const cWorkFlowTypeBillingAndPayroll As String = "Billing and Payroll"

    '---Created 4/24/09
    Public Function gp_GetSubmitToID_BE(ByRef frmSub As System.Web.UI.Page, Optional ByVal psEmpID As String = "", Optional ByVal lsSubmitTo As String = "") As String
        ' frmSub, psEmpID and lsSubmitTo are not read; the result depends only on the session
        ' user's EmpManager.
        Dim lsID As String = ""

        ' Any exception is handled here, and the function then returns whatever lsID held, "" if
        ' the first query failed.
        Try
            If (HttpContext.Current.Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
            If lsID.Trim = "" Or (HttpContext.Current.Session("gs_UserID") & "").ToUpper = "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return lsID
    End Function

    Public Function gp_GetSubmitToID_PO(ByRef frmSub As System.Web.UI.Page, ByVal psProjectID As String, ByVal psClientID As String) As String
        ' frmSub must not be Nothing, and there is no Try block, so lookup errors propagate to
        ' gp_ProcessWorkFlow's Catch.
        Dim lsID As String = ""
        Dim rbClientmanager As RadioButton = CType(frmSub.FindControl("rbClientmanager"), RadioButton)
        Dim rbEmpManager As RadioButton
        Dim rbProjManager As RadioButton = CType(frmSub.FindControl("rbProjManager"), RadioButton)
        rbEmpManager = CType(frmSub.FindControl("rbEmpManager"), RadioButton)

        ' The client is looked up directly by psClientID rather than through the project, with the
        ' project's EmployeeID as the fallback when the client has no employee.
        If rbClientmanager.Checked Then
            lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Client WHERE Client.ClientID ='" & Replace(Trim(psClientID), "'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If lsID.Trim = "" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & Replace(Trim(psProjectID), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        ElseIf rbProjManager.Checked Then
            lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & Replace(Trim(psProjectID), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        ElseIf rbEmpManager.Checked Then
            ' A SUPERVISOR user skips the first EmpManager lookup; a blank result or a SUPERVISOR
            ' user leads to a second EmpManager lookup for the same session user.
            If (HttpContext.Current.Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
            If lsID.Trim = "" Or (HttpContext.Current.Session("gs_UserID") & "").ToUpper = "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        End If

        Return lsID
    End Function

    Public Function gp_GetSubmitToID_VB(ByRef frmSub As System.Web.UI.Page, ByVal psProjectID As String, ByVal psVendorID As String) As String
        ' Like the purchase-order lookup, this needs a page and has no Try block. psVendorID is
        ' matched against Employee.EmployeeID, and that employee's EmpManager is returned.
        Dim lsID As String = ""
        Dim rbClientmanager As RadioButton = CType(frmSub.FindControl("rbClientmanager"), RadioButton)
        Dim rbEmpManager As RadioButton
        Dim rbProjManager As RadioButton = CType(frmSub.FindControl("rbProjManager"), RadioButton)
        rbEmpManager = CType(frmSub.FindControl("rbEmpManager"), RadioButton)

        If rbClientmanager.Checked Then
            ' The project query is skipped when there is no project ID, so lsID stays "" and the
            ' code falls through to the EmpManager of the employee with the vendor ID.
            If psProjectID <> "" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(psProjectID), "'", "''") & "'", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
            If lsID.Trim = "" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & Replace(Trim(psVendorID), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        ElseIf rbProjManager.Checked Then
            ' The project-manager choice does not consult the project at all; it uses the same
            ' vendor-keyed EmpManager lookup.
            lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & Replace(Trim(psVendorID), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        ElseIf rbEmpManager.Checked Then
            ' The employee-manager branch repeats the purchase-order logic: SUPERVISOR skips the
            ' first EmpManager lookup, and a blank result or SUPERVISOR runs it again for the
            ' session user.
            If (HttpContext.Current.Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
            If lsID.Trim = "" Or (HttpContext.Current.Session("gs_UserID") & "").ToUpper = "SUPERVISOR" Then
                lsID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            End If
        End If

        Return lsID
    End Function

#End Region


    ''' <summary>
    ''' Plain text of a memo kept as Rich Text: control words, font/colour tables and other
    ''' destinations are dropped, \par and \line become line breaks, \tab a tab, and \'hh and \uN
    ''' give their characters. Text that is not RTF comes back as it is.
    ''' </summary>
    Public Function CRTF2Text(ByVal pText As String) As String
        ' Nothing and non-RTF text are returned unchanged; leading whitespace before "{\rtf" is
        ' allowed.
        If pText Is Nothing OrElse Not pText.TrimStart().StartsWith("{\rtf") Then Return pText
        Dim sb As New System.Text.StringBuilder
        ' Each "{" saves the current skip flag and the matching "}" restores it, so a skipped
        ' destination hides everything nested inside it and nothing after it.
        Dim skipStack As New Stack(Of Boolean)
        Dim skip As Boolean = False
        Dim ucSkip As Integer = 1, pendingSkip As Integer = 0
        Dim i As Integer = 0
        Dim s As String = pText
        While i < s.Length
            Dim c As Char = s(i)
            If c = "{"c Then
                skipStack.Push(skip) : i += 1
                ' "{\*" marks an ignorable destination, so the whole group is skipped.
                If i + 1 < s.Length AndAlso s(i) = "\"c AndAlso s(i + 1) = "*"c Then skip = True
            ElseIf c = "}"c Then
                ' A stray "}" with nothing on the stack is ignored rather than failing.
                If skipStack.Count > 0 Then skip = skipStack.Pop()
                i += 1
            ElseIf c = "\"c AndAlso i + 1 < s.Length Then
                Dim n As Char = s(i + 1)
                If Char.IsLetter(n) Then
                    Dim j As Integer = i + 1
                    While j < s.Length AndAlso Char.IsLetter(s(j)) : j += 1 : End While
                    Dim word As String = s.Substring(i + 1, j - i - 1)
                    Dim k As Integer = j
                    If k < s.Length AndAlso (s(k) = "-"c OrElse Char.IsDigit(s(k))) Then
                        k += 1
                        While k < s.Length AndAlso Char.IsDigit(s(k)) : k += 1 : End While
                    End If
                    Dim param As String = s.Substring(j, k - j)
                    ' One space after a control word is its delimiter, not text, so it is
                    ' consumed.
                    If k < s.Length AndAlso s(k) = " "c Then k += 1
                    i = k
                    Select Case word
                        ' Skipping lasts until the enclosing group's "}" restores the saved flag.
                        Case "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "listtable", "listoverridetable", "generator"
                            skip = True
                        Case "par", "line"
                            If Not skip Then sb.Append(vbCrLf)
                        Case "tab"
                            If Not skip Then sb.Append(vbTab)
                        Case "uc"
                            ucSkip = CInt(Val(param))
                        Case "u"
                            ' Masking with &HFFFF maps negative values to their unsigned code
                            ' units, e.g. -3913 becomes 61623. The following ucSkip characters are
                            ' the fallback and are swallowed.
                            If Not skip Then sb.Append(ChrW(CInt(Val(param)) And &HFFFF))
                            pendingSkip = ucSkip
                    End Select
                ElseIf n = "'"c AndAlso i + 3 < s.Length Then
                    If pendingSkip > 0 Then
                        pendingSkip -= 1
                    ElseIf Not skip Then
                        sb.Append(System.Text.Encoding.GetEncoding(1252).GetString(New Byte() {System.Convert.ToByte(s.Substring(i + 2, 2), 16)}))
                    End If
                    i += 4
                Else
                    ' Escaped \, { and } are kept as literals and \~ becomes a plain space; any
                    ' other control symbol is dropped.
                    If Not skip AndAlso (n = "\"c OrElse n = "{"c OrElse n = "}"c) Then sb.Append(n)
                    If n = "~"c AndAlso Not skip Then sb.Append(" "c)
                    i += 2
                End If
            ElseIf c = vbCr OrElse c = vbLf Then
                i += 1
            Else
                If pendingSkip > 0 Then
                    pendingSkip -= 1
                ElseIf Not skip Then
                    sb.Append(c)
                End If
                i += 1
            End If
        End While
        ' Trailing breaks, usually from a final \par, are removed; breaks inside the text are
        ' kept.
        Return sb.ToString().TrimEnd(ControlChars.Cr, ControlChars.Lf)
    End Function

#End Region

End Module
