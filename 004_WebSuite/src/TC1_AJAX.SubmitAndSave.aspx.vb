' Handles the timecard page's submit-for-approval, save, new-entry, refresh, paging and close
' actions, plus a fee-schedule minimum-hours lookup. Submitting stores the checked grid rows in
' the session and resolves a submit-to code from the employee record. It then either redirects to
' SubmitForm.aspx or updates each matching TimeEntry row's approval fields, writes them back
' through an OleDb adapter and sends notifications. Saving applies DCAA and self-editing checks in
' fp_SaveClick, then fp_Save validates the fields and calls saveTimeEntry. State is shared through
' Session keys, ViewState flags and the page-level f_dt table, which both the paging handler and
' the fee-schedule lookup use.
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Web.UI.WebControls

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region "Submit all functionality"
    ''' <summary>
    ''' Submits the checked time entries for approval. With no submit-to code it hands off to
    ''' SubmitForm.aspx, and with a CM, PM or EM code it sets the approver and approval status on
    ''' each row here.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False
        If gridTE.Items.Count = 0 Then
            Exit Sub
        End If

        ' A non-empty ShowTimeEntryDetails query value blocks submission before any session state
        ' is touched.
        If Request.QueryString("ShowTimeEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowTimeEntryDetails") <> "" Then
            Alert.Show("Billed time entries cannot be submitted", "", False, "", Page.Title)
            Exit Sub
        End If

        ' The previous submission's IDs and filter flag are cleared first, so a stale list cannot
        ' survive an early exit below.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        Dim i As Integer = 0
        ' The array is sized for every grid row and trimmed after the loop to the number actually
        ' checked.
        Dim SubmitTEId(gridTE.Items.Count - 1) As String
        Dim oDataGridItem As DataGridItem
        Dim iArray As Array
        Dim oCheckbox As CheckBox
        Dim drArr As DataRow()

        For Each oDataGridItem In gridTE.Items

            ' The checkbox is read as the second control of the second cell, and the TEID is taken
            ' from the third cell's text.
            oCheckbox = CType(oDataGridItem.Cells(1).Controls(1), CheckBox)
            If oCheckbox.Checked Then
                SubmitTEId(i) = oDataGridItem.Cells(2).Text
                i = i + 1
            End If
        Next
        ' If nothing was checked, i is 0 and this becomes ReDim Preserve SubmitTEId(-1), an empty
        ' array, which the length test below catches.
        ReDim Preserve SubmitTEId(i - 1)

        If SubmitTEId.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','None of the time records have been selected.'); </script>")
            Exit Sub
        End If

        ' These keys are what SubmitForm.aspx can read if the redirect below is taken.
        Session.Add("SubmitTEIDs", SubmitTEId)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("AJAX", True)


        fp_SaveDisplaySettings()
        Dim empProj As String = "", SubmitTo As String = ""

        ' View-by indexes 0 and 2 take the ID from txtEmpProj, and index 1 takes it from
        ' txtEmpProj2.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            empProj = txtEmpProj.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            empProj = txtEmpProj2.Text
        End If

        ' The stored SubmitTo code is looked up only when submit options are not to be shown.
        ' Codes 1, 2 and 3 become CM, PM and EM, and any other non-empty, non-zero value becomes
        ' empty. For example, "2" yields "PM", while "0" or "" stays as read and leads to the
        ' redirect below.
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            SubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(empProj, "'", "''") & "';", Session("cnGlobal"))
            If SubmitTo <> "" And SubmitTo <> "0" Then
                Select Case SubmitTo
                    Case "1"
                        SubmitTo = "CM"
                    Case "2"
                        SubmitTo = "PM"
                    Case "3"
                        SubmitTo = "EM"
                    Case Else
                        SubmitTo = ""
                End Select
            End If
        End If

        ' Response.Redirect(url) ends the current response, so the approval update below runs only
        ' when SubmitTo is CM, PM or EM.
        If SubmitTo = "" Then
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(empProj, "'", "''") & "';", Session("cnGlobal"))
            End If
            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case SubmitTo
                Case "CM"
                    SubmitTo = "CM"
                Case "PM"
                    SubmitTo = "PM"
                Case "EM"
                    SubmitTo = "EM"
            End Select
        End If

        Dim submoto() As String = CType(Session("SubmitTEIDs"), String())
        Dim ds As New DataSet
        Dim sSql As String = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated," & _
                    "TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus" & _
                    " FROM TimeEntry "
        ' The WHERE clause comes from the session, so the rows loaded here (and the TEIDs that can
        ' be matched) depend on the filter set elsewhere on the page.
        sSql = sSql + Session("TCSV_Where")
        Dim dadTimeEntry As OleDbDataAdapter = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder generates the UPDATE command that dadTimeEntry.Update uses below, so
        ' it must exist before that call.
        Dim dacbSubmitAll As OleDbCommandBuilder = New OleDbCommandBuilder(dadTimeEntry)
        ds.EnforceConstraints = False
        dadTimeEntry.Fill(ds, "dataTE")
        Dim Msg As String = "Selected entries were successfully Submitted for Approval"
        Dim ListBoxEx1NewValues As String = ""
        Dim approver As String = ""
        ' One approver slot is reserved per submitted ID. Slot xx is filled even when no row
        ' matched, in which case it holds the previous approver or an empty string.
        iArray = Array.CreateInstance(GetType(System.String), i)
        Dim xx As Int16 = 0
        For Each id As String In submoto
            If CStr(id) IsNot Nothing Then
                drArr = ds.Tables("dataTE").Select("TEID='" + id.ToString + "'")

                ' An ID with no row in the loaded table is skipped, and the final message is
                ' switched.
                If drArr.Length > 0 Then
                    'this changes -- workflows
                    If drArr IsNot Nothing Then
                        If drArr.Length > 0 Then
                            ' Workflow processing receives the row before its approval fields are
                            ' changed below.
                            gp_ProcessWorkFlow(Nothing, drArr(0), "TimeEntry", CType(SubmitTo, String), Nothing)
                        End If
                    End If
                    drArr(0).BeginEdit()
                    approver = ""
                    If SubmitTo = "CM" Then
                        ' For CM, the client's employee for the entry's project is used, falling
                        ' back to the project's own EmployeeID when that is blank.
                        approver = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Microsoft.VisualBasic.Trim(CType(drArr(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        If approver.Trim = "" Then
                            approver = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Microsoft.VisualBasic.Trim(CType(drArr(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    If SubmitTo = "PM" Then
                        approver = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Microsoft.VisualBasic.Trim(CType(drArr(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                    End If
                    If SubmitTo = "EM" Then
                        ' For EM, the current user's EmpManager is used. The project's EmployeeID
                        ' is used instead for the SUPERVISOR user (matched case-insensitively) or
                        ' when no manager is found.
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            approver = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                        End If
                        If approver.Trim = "" Or (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                            approver = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Microsoft.VisualBasic.Trim(CType(drArr(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    ' Status transitions traced from the branches: null, 0 or 4 become 1 with the
                    ' resolved approver. A status of 1 becomes 3 only when the approver differs
                    ' from the stored ApprovedBy. Any other status keeps both fields unchanged.
                    If IsDBNull(drArr(0)("ApprovalStatus")) Then
                        drArr(0)("ApprovalStatus") = 1
                        drArr(0)("ApprovedBy") = approver
                    ElseIf drArr(0)("ApprovalStatus") = 0 Then
                        drArr(0)("ApprovalStatus") = 1
                        drArr(0)("ApprovedBy") = approver
                    ElseIf drArr(0)("ApprovalStatus") = 1 Then
                        If approver <> drArr(0)("ApprovedBy") Then
                            drArr(0)("ApprovalStatus") = 3
                            drArr(0)("ApprovedBy") = approver
                        End If
                    ElseIf drArr(0)("ApprovalStatus") = 4 Then
                        drArr(0)("ApprovalStatus") = 1
                        drArr(0)("ApprovedBy") = approver
                    End If

                    ' LastUpdated is stored as UTC, converted from the server's local time.
                    drArr(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                    drArr(0).EndEdit()

                Else
                    Msg = "Some of the Entries were skipped because they were already Approved"
                End If
            End If


            iArray(xx) = approver
            xx += 1


        Next

        ' Only rows in the ModifiedCurrent state are written back, and notifications go out only
        ' when at least one row changed.
        If ds.HasChanges(DataRowState.Modified) Then
            dadTimeEntry.Update(ds.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            If iArray.Length > 0 Then
                gf_SendNotification(Me.Page, iArray, Session("gs_UserID"), "SUBMIT TIME", Session("cnGlobal"), "Submit", Nothing)
            End If
        End If

        drArr = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' The grid is refreshed before the display settings are saved.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_CallRefresh()
        fp_SaveDisplaySettings()
    End Sub
    ''' <summary>
    ''' Refreshing is skipped while txtEmpProj is empty.
    ''' </summary>
    Private Sub fp_CallRefresh()

        If txtEmpProj.Text = String.Empty Then
            Exit Sub
        End If
        fp_Refresh(0)
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_cmdUpdateClick(sender)
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' The page index is reset before the page size changes, so it cannot point past the last
        ' page under the new size.
        gridTE.CurrentPageIndex = 0
        gridTE.PageSize = ddRows.SelectedValue
        ' The grid binds to the page-level f_dt, the same field that ff_SearchFeeSchedMinHours
        ' reassigns.
        BindGrid(gridTE, f_dt, False)

        fp_ShowHideHoursColumns()
        fp_Refresh(0)
    End Sub

    Private Sub fp_Close()
        ' When opened from invoice details, the window is closed and the opener's RefreshOpener is
        ' called inside a try block. The flag is then cleared, so the next close navigates home
        ' instead.
        If Session("CalledFromInvoiceDetails") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("CalledFromInvoiceDetails") = Nothing
        Else
            fp_NavigateToHome()
        End If
    End Sub


    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' The billed flag is reset before the form is cleared, and the startup script then
        ' re-enables every control on the client.
        hdnisBilledSelected.Value = "False"
        fp_New(sender)
        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>disableElementsOnBilledEntry('EnableAllControls'); </script>")
    End Sub

    ''' <summary>
    ''' Resets the form for a new entry. Clearing the LastAjax session keys makes the next AJAX
    ''' lookup start with no remembered employee, project, filter or activity.
    ''' </summary>
    Private Sub fp_New(ByVal sender As Object)
        Me.ViewState("TELinkedToAP") = False
        ' The sender is kept in _RequestingControl, and callers pass Nothing when the reset is not
        ' triggered by a control.
        _RequestingControl = sender
        Session("NewEntry") = True
        Session("TC1_AJAX_LinkFileGuid") = Nothing
        Session("gs_TC1FocusID") = ""

        Session("LastAjaxSenderID") = Nothing
        Session("LastAjaxEmployeeID") = Nothing
        Session("LastAjaxProjectID") = Nothing
        Session("LastAjaxFilterOn") = Nothing
        Session("LastAjaxActivityID") = Nothing

        fp_LockForEdit(False)
        fp_HideEditPanel(False)
        fp_NewTE()

        txtTEMemo.Enabled = True
        pnlViewBy.Enabled = True

        lstcmbEmp1.Visible = True

        lnkAttachFiles.Visible = False
        lnkWorkFlow.Visible = False
        fp_PopulateClassification()
        hdnIsLocked.Value = CStr(False)
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveClick()
    End Sub

    ''' <summary>
    ''' Under DCAA compliance or self-editing-only mode, the ID being saved must equal the current
    ''' user, read from txtEmpProj2 when view-by index 1 is selected and from txtEmpProj otherwise.
    ''' A mismatch stops the save; the alert appears only for DCAA, so self-editing-only exits
    ''' silently.
    ''' </summary>
    Private Sub fp_SaveClick(Optional ByVal pIsQuickAdd As Boolean = False)
        If (Me.ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True) Then
            If cmbViewBy.SelectedIndex <> 1 Then
                If Session("gs_UserID") <> txtEmpProj.Text.Trim Then

                    If Me.ViewState("DCAA_Compliant") = True Then
                        Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save time entry with this" & Session("gs_Employee_CusLabels_0") & "ID.", "", False, "", Page.Title)
                    End If
                    Exit Sub
                End If
            Else
                If Session("gs_UserID") <> txtEmpProj2.Text.Trim Then

                    If Me.ViewState("DCAA_Compliant") = True Then
                        Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "", False, "", Page.Title)
                    End If
                    Exit Sub
                End If
            End If
        End If
        Dim blnMsgOrNot As Boolean
        blnMsgOrNot = fp_Save(pIsQuickAdd)
        If (blnMsgOrNot = True) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
        End If

        ' A quick add leaves every button state as it was.
        If pIsQuickAdd = True Then
            Exit Sub
        End If


        lnkSave.Enabled = False

        ' On a failed save, Save, Print and Cancel All stay usable while Update and Delete are
        ' disabled.
        If blnMsgOrNot = False Then
            lnkSave.Enabled = True
            lnkUpdate.Enabled = False
            lnkPrint.Enabled = True
            lnkDelete.Enabled = False
            lnkCancelAll.Enabled = True
            Exit Sub
        End If


        If Session("RBAddNewModeTE") = True Then
            fp_New(Nothing)
        Else
            ImgCover.Visible = True
            lnkDelete.Enabled = False
            lnkUpdate.Enabled = True
            lnkSave.Enabled = False
            lnkNew.Enabled = True
        End If
        ' Besides being disabled, the delete link gets an onclick that returns false, so clicking
        ' it on the client does nothing.
        If lnkDelete.Enabled = False Then
            lnkDelete.Attributes.Add("onclick", "javascript:return false;")
        End If
    End Sub

    ''' <summary>
    ''' Returns True once saveTimeEntry succeeds. It returns False, the Boolean default, on a
    ''' missing required field or a failed custom-field check, and False when saveTimeEntry fails.
    ''' </summary>
    Private Function fp_Save(Optional ByVal pIsQuickAdd As Boolean = False) As Boolean

        txtBufferState.Value = "0"
        ' Activity and both employee/project boxes must be non-blank, whichever view-by mode is
        ' selected.
        If txtActivity.Text.Trim.Equals(String.Empty) Or txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Then
            lnkSave.Enabled = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
            Exit Function
        End If

        Dim oTextBoxes() As TextBox = {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5, txtOther6}
        ' Each text box is paired by position with its Other1 to Other6 type session value. Those
        ' values must be present in the session, because ToString is called on each one.
        Dim clsVPColumns() As String = {Session("Other1TypeAct").ToString, Session("Other2TypeAct").ToString, Session("Other3TypeAct").ToString, Session("Other4TypeAct").ToString, Session("Other5TypeAct").ToString, Session("Other6TypeAct").ToString}

        ' A failed custom-field check moves focus and ends the save.
        If fp_ValidateActivity_CustomFields(oTextBoxes, clsVPColumns) = False Then
            txtOther1.Focus()
            Exit Function
        End If

        ' Whichever hours box is hidden with display:none is copied from the other one, so both
        ' hold the same value before saving.
        If txtaHours.Attributes.CssStyle.Item("display") = "none" Then
            txtaHours.Text = txtTEHours.Text
        End If

        If txtTEHours.Attributes.CssStyle.Item("display") = "none" Then
            txtTEHours.Text = txtaHours.Text
        End If

        Dim blnAllowZeroHrEntry As Boolean = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
        ' In the zero-hour branch, a quick add does not return early. For example, with
        ' pIsQuickAdd True and add-new mode off, Save is disabled, the attach and workflow links
        ' are shown, and True is returned.
        If blnAllowZeroHrEntry = True Then
            If saveTimeEntry(pIsQuickAdd) = False Then
                Return False
            End If
            If Session("RBAddNewModeTE") = True Then
                fp_New(Nothing)
            Else
                lnkSave.Enabled = False
                lnkAttachFiles.Visible = True
                lnkWorkFlow.Visible = True
                Return True
            End If
            Return True
        End If
        ' In the normal branch, a quick add returns straight after saving, without touching any
        ' controls.
        If saveTimeEntry(pIsQuickAdd) = False Then
            Return False
        End If
        If pIsQuickAdd = True Then
            Return True
        End If
        If Session("RBAddNewModeTE") = True Then
            fp_New(Nothing)
        Else
            lnkSave.Enabled = False
            lnkAttachFiles.Visible = True
            lnkWorkFlow.Visible = True
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns the FSMinHours of a fee-schedule detail row for the schedule, optionally narrowed by
    ''' employee, employee group, activity and activity group. It returns an empty string when no
    ''' row matches or the value is null.
    ''' </summary>
    Function ff_SearchFeeSchedMinHours(ByVal pFSID As String, _
                                        ByVal pEmpID As String, _
                                        ByVal pEmpGroup As String, _
                                        ByVal pActID As String, _
                                        ByVal pActivityGroup As String) As String

        Dim strFilter, strSQL As String
        Dim iRow As Integer = 0
        Dim dv As DataView
        strFilter = ""
        iRow = 0
        strSQL = ""
        ' Appending an empty string turns a Nothing argument into "", so the <> "" tests below
        ' treat missing and empty values alike.
        pFSID = pFSID & ""
        pEmpID = pEmpID & ""
        pEmpGroup = pEmpGroup & ""
        pActID = pActID & ""
        pActivityGroup = pActivityGroup & ""
        ff_SearchFeeSchedMinHours = ""
        dv = Nothing
        If pFSID <> "" Then
            ' The union's first part expands employee-group members into EGEmployeeID, and the
            ' second expands activity-group members into AGActivityID. Each detail row can
            ' therefore match through a direct ID or through group membership.
            strSQL = "SELECT FeeScheduleDetail.FSID, FeeScheduleDetail.ActivityID, FeeScheduleDetail.FSBillRate, "
            strSQL = strSQL & "FeeScheduleDetail.FSOTMulti, FeeScheduleDetail.EmployeeID, FeeScheduleDetail.FSDirectMulti, "
            strSQL = strSQL & "FeeScheduleDetail.EGID, FeeScheduleDetail.AGID, FeeScheduleDetail.FSBRMarkup, FeeScheduleDetail.FSCostRate, "
            strSQL = strSQL & "FeeScheduleDetail.FSMinHours, EmployeeGroupDetail.EmployeeID AS EGEmployeeID, "
            strSQL = strSQL & "NULL as AGActivityID "
            strSQL = strSQL & "FROM FeeScheduleDetail LEFT JOIN EmployeeGroupDetail ON "
            strSQL = strSQL & "FeeScheduleDetail.EGID = EmployeeGroupDetail.EGID "
            strSQL = strSQL & "WHERE (((FeeScheduleDetail.FSID)='" & Replace(pFSID, "'", "''") & "'))"

            strSQL = strSQL & " UNION "
            strSQL = strSQL & "SELECT FeeScheduleDetail.FSID, FeeScheduleDetail.ActivityID, FeeScheduleDetail.FSBillRate, "
            strSQL = strSQL & "FeeScheduleDetail.FSOTMulti, FeeScheduleDetail.EmployeeID, FeeScheduleDetail.FSDirectMulti, "
            strSQL = strSQL & "FeeScheduleDetail.EGID, FeeScheduleDetail.AGID, FeeScheduleDetail.FSBRMarkup, FeeScheduleDetail.FSCostRate, "
            strSQL = strSQL & "FeeScheduleDetail.FSMinHours, NULL as EGEmployeeID, "
            strSQL = strSQL & "ActivityGroupDetail.ActivityID AS AGActivityID "
            strSQL = strSQL & "FROM FeeScheduleDetail LEFT JOIN ActivityGroupDetail ON "
            strSQL = strSQL & "FeeScheduleDetail.AGID = ActivityGroupDetail.AGID "
            strSQL = strSQL & "WHERE (((FeeScheduleDetail.FSID)='" & Replace(pFSID, "'", "''") & "'));"

            ' The result replaces the page-level f_dt, which is also the table the grid paging
            ' handler binds.
            f_dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQL, True)
            dv = New DataView(f_dt)

        End If

        ' For example, pFSID "F1" and pEmpID "E7", with the rest empty, gives: FSID = 'F1' AND
        ' ((EmployeeID = 'E7') OR (EGEmployeeID = 'E7')). Single quotes are doubled so that a
        ' value like A'B stays inside its literal.
        strFilter = "FSID = '" & Replace(Microsoft.VisualBasic.Trim(pFSID), "'", "''") & "'"
        If pEmpID <> "" Then
            strFilter = strFilter & " AND ((EmployeeID = '" & Replace(Microsoft.VisualBasic.Trim(pEmpID), "'", "''") & "') OR (EGEmployeeID = '" & Replace(Microsoft.VisualBasic.Trim(pEmpID), "'", "''") & "'))"
        End If
        If pEmpGroup <> "" Then
            strFilter = strFilter & " AND EGID = '" & Replace(Microsoft.VisualBasic.Trim(pEmpGroup), "'", "''") & "'"
        End If
        If pActID <> "" Then
            strFilter = strFilter & " AND ((ActivityID = '" & Replace(Microsoft.VisualBasic.Trim(pActID), "'", "''") & "') OR (AGActivityID = '" & Replace(Microsoft.VisualBasic.Trim(pActID), "'", "''") & "'))"
        End If
        If pActivityGroup <> "" Then
            strFilter = strFilter & " AND AGID = '" & Replace(Microsoft.VisualBasic.Trim(pActivityGroup), "'", "''") & "'"
        End If

        dv.RowFilter = strFilter
        ' Every filtered row shares the same FSID, so sorting on it lets Find return the index of
        ' one of those rows. Appending "" to FSMinHours turns DBNull into an empty string.
        If dv.Count > 0 Then
            dv.Sort = "FSID"
            iRow = dv.Find(Microsoft.VisualBasic.Trim(pFSID))
            If iRow >= 0 Then
                ff_SearchFeeSchedMinHours = dv(iRow)("FSMinHours") & ""

            Else
                ff_SearchFeeSchedMinHours = ""
            End If
        Else
            ff_SearchFeeSchedMinHours = ""
        End If

    End Function

End Class
