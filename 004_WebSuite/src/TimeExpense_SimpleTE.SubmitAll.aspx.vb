' Handles the submit-all action and other events of a simple time entry page. fp_SubmitAll
' collects the saved entry IDs from the grid's seven TEID columns and stores them in session. It
' then resolves an approver role and either redirects to a submission form, or marks the matching
' TimeEntry rows as submitted, writes them back and sends notifications. fp_SaveDisplaySettings
' stores the page options as one " .| "-delimited string, and fp_GetLastUserInfo reads them back
' by position, so both must keep the same field order. The other handlers respond to the calendar,
' the employee/project box, the view mode and the navigation links, clearing or rebuilding lookup
' tables cached in session.
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page

Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Collects the TEIDs, stores them in session, then either redirects to SubmitForm.aspx when no
    ''' approver role is resolved, or updates ApprovalStatus, ApprovedBy and LastUpdated on the
    ''' matching TimeEntry rows in one adapter update.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False

        ' Clears the previous submission state first, so an early exit below cannot leave IDs from
        ' an earlier submit in session.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        Dim lstrArrayMissedTimeEntries() As String
        Dim drNewRows() As DataRow
        Dim dsSaveTE As DataSet
        Dim ocbMissedTE As OleDbCommandBuilder
        Dim intArraySize As Integer
        Dim shtArrayPosition As Short
        Dim l_lstrWFEmpID As String
        Dim ods As OleDbDataAdapter
        Dim strSQLString As String
        Dim l_row As DataRow

        ' Starts with one slot per grid row. Each row can hold up to seven IDs, so the array grows
        ' one slot at a time once the count passes the row count. With 2 rows and 5 IDs, it grows
        ' at IDs 3, 4 and 5.
        ReDim lstrArrayMissedTimeEntries(f_dtNew.Rows.Count - 1)

        For intCntr As Integer = 0 To f_dtNew.Rows.Count - 1
            l_row = f_dtNew.Rows(intCntr)
            ' Reads the seven columns TEID0 to TEID6 of each grid row. A DBNull or empty value
            ' means no saved entry in that cell.
            For intRow As Integer = 0 To 6
                If IsDBNull(l_row("TEID" & intRow)) = False Then
                    If l_row("TEID" & intRow) <> "" Then
                        If intArraySize > f_dtNew.Rows.Count - 1 Then
                            ReDim Preserve lstrArrayMissedTimeEntries(intArraySize)
                        End If
                        lstrArrayMissedTimeEntries(intArraySize) = l_row("TEID" & intRow) & ""
                        intArraySize = intArraySize + 1
                    End If
                End If
            Next
        Next

        ' Resizes to intArraySize + 1 slots, so the last slot is always Nothing. With 3 IDs, the
        ' array has 4 elements and element 3 is Nothing. The loops below skip Nothing items.
        ReDim Preserve lstrArrayMissedTimeEntries(intArraySize)

        ' When no saved entry exists, shows a client-side alert and stops before any session keys
        ' are set.
        If intArraySize < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','There are no saved time entries on this sheet.'); </script>")
            Exit Sub
        End If

        Session.Add("SubmitTEIDs", lstrArrayMissedTimeEntries)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLETE", True)

        ' Saves the display settings before any redirect, so the page can restore its options when
        ' the user returns.
        fp_SaveDisplaySettings()

        Me.MaintainScrollPositionOnPostBack = False

        If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
        End If

        Dim lstrEmpID As String = ""
        lstrEmpID = txtEmpProj.Text.Trim
        Dim lstrApprover As String = ""
        ' When submit options are hidden, the employee's SubmitTo code decides the role: "1"
        ' becomes CM, "2" PM, "3" EM, and any other non-empty code except "0" becomes empty. An
        ' empty result sends the user to SubmitForm.aspx.
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            lstrApprover = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(lstrEmpID, "'", "''") & "';", Session("cnGlobal"))
            If lstrApprover <> "" And lstrApprover <> "0" Then
                Select Case lstrApprover
                    Case "1" : lstrApprover = "CM"
                    Case "2" : lstrApprover = "PM"
                    Case "3" : lstrApprover = "EM"
                    Case Else : lstrApprover = ""
                End Select
            End If
        End If
        ' Response.Redirect ends the response by default, so the code below runs only when an
        ' approver role was resolved here.
        If lstrApprover = "" Then
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(lstrEmpID, "'", "''") & "';", Session("cnGlobal"))
            End If
            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case lstrApprover
                Case "CM" : lstrApprover = "CM"
                Case "PM" : lstrApprover = "PM"
                Case "EM" : lstrApprover = "EM"
            End Select
        End If

        lstrArrayMissedTimeEntries = Session("SubmitTEIDs")

        dsSaveTE = New DataSet()

        ' The OleDbCommandBuilder derives the UPDATE command from this SELECT when ods.Update
        ' runs. Session("TCST_Where") supplies the WHERE clause that limits the rows loaded.
        strSQLString = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "
        strSQLString = strSQLString + Session("TCST_Where")
        ods = New OleDbDataAdapter(strSQLString, CType(Session("cnGlobal"), OleDbConnection))
        ocbMissedTE = New OleDbCommandBuilder(ods)
        dsSaveTE.EnforceConstraints = False
        ods.Fill(dsSaveTE, "dataTE")

        Dim oTaskArray As Array
        Dim lstrMessage As String = "Selected entries were successfully Submitted for Approval"

        Dim auditdetail As String = ""
        l_lstrWFEmpID = ""

        ' Holds one approver ID per collected TEID, for gf_SendNotification. Only non-Nothing
        ' items advance shtArrayPosition, so the trailing Nothing slot never overruns the array.
        oTaskArray = Array.CreateInstance(GetType(System.String), intArraySize)

        shtArrayPosition = 0

        For Each sItem As String In lstrArrayMissedTimeEntries
            If sItem IsNot Nothing Then
                ' Single quotes are doubled because the TEID is placed inside a DataTable filter
                ' expression. Only the first matching row is used below.
                drNewRows = dsSaveTE.Tables("dataTE").Select("TEID='" & Replace(sItem.ToString(), "'", "''") & "'")

                If drNewRows.Length > 0 Then
                    If drNewRows IsNot Nothing AndAlso drNewRows.Length > 0 Then
                        ' Calls the workflow routine for the matched row with the resolved role
                        ' before the approver fields are changed.
                        Call gp_ProcessWorkFlow(Nothing, drNewRows(0), "TimeEntry", lstrApprover, Nothing)
                    End If

                    drNewRows(0).BeginEdit()

                    ' Resets the approver for each row, so a role that finds nobody leaves
                    ' ApprovedBy empty instead of carrying over the previous row's value.
                    l_lstrWFEmpID = ""

                    ' CM uses the employee linked to the project's client, and falls back to the
                    ' project's own EmployeeID when that lookup is blank.
                    If lstrApprover = "CM" Then
                        l_lstrWFEmpID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(drNewRows(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        If l_lstrWFEmpID.Trim = "" Then
                            l_lstrWFEmpID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(drNewRows(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    If lstrApprover = "PM" Then
                        l_lstrWFEmpID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(drNewRows(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If

                    If lstrApprover = "EM" Then
                        ' EM uses the logged-in user's EmpManager, except for the SUPERVISOR user.
                        ' It falls back to the project's EmployeeID when the user is SUPERVISOR or
                        ' no manager is found.
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            l_lstrWFEmpID = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                        End If
                        If l_lstrWFEmpID.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            l_lstrWFEmpID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(drNewRows(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    ' Status transitions: null, 0 or 4 become 1 with the new approver. A status of
                    ' 1 with a different stored approver becomes 3 and takes the new one; for
                    ' example, "E1" replaced by "E2" gives status 3. A status of 1 with the same
                    ' approver or a null ApprovedBy, and any other status, stay unchanged.
                    If IsDBNull(drNewRows(0)("ApprovalStatus")) Then
                        drNewRows(0)("ApprovalStatus") = 1
                        drNewRows(0)("ApprovedBy") = l_lstrWFEmpID
                    ElseIf drNewRows(0)("ApprovalStatus") = 0 Then
                        drNewRows(0)("ApprovalStatus") = 1
                        drNewRows(0)("ApprovedBy") = l_lstrWFEmpID
                    ElseIf drNewRows(0)("ApprovalStatus") = 1 Then
                        If IsDBNull(drNewRows(0)("ApprovedBy")) = False Then
                            If l_lstrWFEmpID <> drNewRows(0)("ApprovedBy").ToString Then
                                drNewRows(0)("ApprovalStatus") = 3
                                drNewRows(0)("ApprovedBy") = l_lstrWFEmpID
                            End If
                        End If
                    ElseIf drNewRows(0)("ApprovalStatus") = 4 Then
                        drNewRows(0)("ApprovalStatus") = 1
                        drNewRows(0)("ApprovedBy") = l_lstrWFEmpID
                    End If

                    ' Stamps LastUpdated in UTC on every matched row, so each matched row is
                    ' Modified and is written back even when its status did not change.
                    drNewRows(0)("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    drNewRows(0).EndEdit()
                End If

            Else
                lstrMessage = "Some of the Entries were skipped because they were already Approved"
            End If
            If sItem IsNot Nothing Then
                oTaskArray(shtArrayPosition) = l_lstrWFEmpID
                shtArrayPosition = shtArrayPosition + 1
            End If

            drNewRows = Nothing
        Next

        ' Writes only rows in ModifiedCurrent state through the generated UPDATE. Notifications
        ' are sent only when such changes exist.
        If dsSaveTE.HasChanges(DataRowState.Modified) Then
            ods.Update(dsSaveTE.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))

            If oTaskArray.Length > 0 Then
                gf_SendNotification(Page, oTaskArray, Session("gs_UserID"), "SUBMIT TIME", Session("cnGlobal"), "Submit", Nothing)
            End If
        End If

        Me.MaintainScrollPositionOnPostBack = True

    End Sub

    ''' <summary>
    ''' Saves the page options under the upper-cased user ID, in the fixed order that
    ''' fp_GetLastUserInfo reads by index. Any exception is caught and ignored, so callers continue.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lstrSettingValue As String
        Dim l_strSettingName As String

        Try
            l_strSettingName = Session("gs_UserID").ToUpper

            lstrSettingValue = cmbViewBy.SelectedIndex
            lstrSettingValue = lstrSettingValue & " .| " & txtEmpProj.Text
            lstrSettingValue = lstrSettingValue & " .| " & txtPeriodDate.Text
            ' CInt of a Boolean gives -1 for True and 0 for False. Those strings convert back to
            ' True and False when assigned to Checked.
            lstrSettingValue = lstrSettingValue & " .| " & CInt(chkFilters.Checked)
            lstrSettingValue = lstrSettingValue & " .| " & CInt(chkShowMemo.Checked)
            lstrSettingValue = lstrSettingValue & " .| " & CInt(chkMatchByName.Checked)
            lstrSettingValue = lstrSettingValue & " .| " & CInt(chkSTCMoreOptions.Checked)
            lstrSettingValue = lstrSettingValue & " .| " & CInt(chkShowTotals.Checked)
            lstrSettingValue = lstrSettingValue & " .| " & CInt(chkShowControlHours.Checked)
            lstrSettingValue = lstrSettingValue & " .| " & ddApplyFilters.SelectedIndex

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TCST_DisplaySettings", lstrSettingValue, True, l_strSettingName)

        Catch ex As Exception

        End Try

    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub fp_GetLastUserInfo()
        ' With On Error Resume Next, a failing step is skipped. For example, a stored string with
        ' only 9 fields makes larySplit(9) fail, and only ddApplyFilters is left unchanged.
        On Error Resume Next
        Dim lstrUserID As String
        Dim lstrSettingValue As String
        Dim larySplit() As String
        Dim datDateTime As Date

        lstrUserID = UCase(Session("gs_UserID"))

        lstrSettingValue = ""
        lstrSettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TCST_DisplaySettings", "0", True, lstrUserID)

        larySplit = Split(lstrSettingValue, " .| ")

        ' Requires at least four fields before restoring anything. Otherwise the period date falls
        ' back to today's date.
        If UBound(larySplit) > 2 Then

            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")

            cmbViewBy.SelectedIndex = larySplit(0)

            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            Else
                lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            End If

            ' The stored employee/project value is restored, after validation by
            ' gf_ValidateLastUserInfo, only when the giTERUDNUrTEs session flag is set.
            If Session("giTERUDNUrTEs") = False Then
            Else
                txtEmpProj.Text = gf_ValidateLastUserInfo(larySplit(1), cmbViewBy.SelectedIndex, True)
            End If

            If UBound(larySplit) > 1 Then
                txtPeriodDate.Text = larySplit(2)
            End If

            chkFilters.Checked = larySplit(3)

            If UBound(larySplit) > 3 Then chkShowMemo.Checked = larySplit(4)
            If UBound(larySplit) > 4 Then chkMatchByName.Checked = larySplit(5)
            If UBound(larySplit) > 5 Then chkSTCMoreOptions.Checked = larySplit(6)
            ' Fields added later in the string may be absent from older saved values. Totals and
            ' control hours then default to unchecked.
            If UBound(larySplit) > 6 Then
                chkShowTotals.Checked = larySplit(7)
            Else
                chkShowTotals.Checked = False
            End If
            If UBound(larySplit) > 7 Then
                chkShowControlHours.Checked = larySplit(8)
            Else
                chkShowControlHours.Checked = False
            End If
            ddApplyFilters.SelectedIndex = larySplit(9)

        Else
            datDateTime = Date.Today
            datDateTime.AddDays(Now.Day - 1)
            datDateTime.AddMonths(Now.Month - 1)
            datDateTime.AddYears(Now.Year)
            txtPeriodDate.Text = datDateTime
        End If

        ' In a live session, a per-user _DEFAULT_CURRENT_WEEK setting of "-1" overrides any
        ' restored period date with today's date.
        If Session("SessionExpired") = "False" Then
            lstrSettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK", "0", False, "")
            If lstrSettingValue = "-1" Then
                datDateTime = Date.Today
                datDateTime.AddDays(Now.Day - 1)
                datDateTime.AddMonths(Now.Month - 1)
                datDateTime.AddYears(Now.Year)
                txtPeriodDate.Text = datDateTime
            End If
        End If

    End Sub

    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        Dim ldateSelectedDate As DateTime

        ldateSelectedDate = Calendar1.SelectedDate
        ' Ignores selections with a year outside 1980 to 2090, leaving the date box and calendar
        ' unchanged.
        If Year(ldateSelectedDate) > 2090 Or Year(ldateSelectedDate) < 1980 Then Exit Sub

        txtPeriodDate.Text = ldateSelectedDate

        Calendar1.Style("visibility") = "hidden"

        ' Reloads the grid only when an employee or project has been entered.
        If txtEmpProj.Text <> "" Then
            fp_Refresh(False)
        End If

    End Sub

    Protected Sub Calendar1_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        ' Changing the month causes a postback, so the calendar is made visible again to keep it
        ' open.
        Calendar1.Style("visibility") = "visible"
    End Sub

    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged

        Session("ItemID") = txtEmpProj.Text

        ' A call from code passes a Nothing e. It then sets focus only when none is recorded yet,
        ' while a real text change always moves focus to the grid's first project field.
        If Session("gs_STFocusID") = "" Or IsNothing(e) = False Then
            If chkMatchByName.Checked Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectName"
            Else
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            End If
        End If

        If txtEmpProj.Text = "" Then Session("gs_STFocusID") = ""

        ' Copies the user's filter and security options from session into the lookup object before
        ' building the tables.
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Session("STC_TempProjectID_PC") IsNot Nothing Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = 0
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
        obj_GetDataTable.ProjectManagerSecurity = Session("gi_TEAllow_RUD_ProjMgrOnly")
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' Builds two active-project tables for the AJAX lookups: one keyed "ID |. Name" and one
        ' "Name |. ID" using "ByProjectName". Only the field expression and that argument differ
        ' between the two.
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "", 999)
        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "ByProjectName", 999)

        fp_SaveDisplaySettings()
        ' Refreshes only for a real control event with a non-empty value, so calls from code with
        ' a Nothing e just rebuild the tables.
        If Not txtEmpProj.Text = "" And Not IsNothing(e) Then
            fp_Refresh(False)
        End If

    End Sub

    Private Sub fp_NavigateToHome()

        ' Removes the time entry permission keys only when none of the three other timecard page
        ' flags is set, so those pages keep their permissions.
        If Session("IS_FRMTC2_LOADED") Is Nothing And Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
            Session.Remove("giTEAllowUpdate")
            Session.Remove("giTEAllowDelete")
            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")
            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")
            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")
            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("HideTaxFieldforTE")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")
            Session.Remove("gi_TEAllow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")
            Session.Remove("giAllowEditSubmittedTE")
        End If

        Session.Remove("gs_STFocusID")

        fp_SaveDisplaySettings()
        Me.MaintainScrollPositionOnPostBack = False

        Session.Remove("IS_FRMST_LOADED")
        ' Clears this page's loaded flag, then hands navigation to the client-side LogoutNavigator
        ' script.
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged

        ' Drops the cached lookup tables and last AJAX keys, so the next lookup rebuilds them for
        ' the new view mode.
        Session("TcSTEmployeeTableAJAX") = Nothing
        Session("TcSTEmpVenTableAJAX") = Nothing
        Session("TcSTProjectTableAJAX") = Nothing
        Session("TcSTProjectNameTableAJAX") = Nothing

        Session("TcSTActivityTableAJAX") = Nothing

        Context.Session("LastAjaxSenderID") = Nothing
        Context.Session("LastAjaxEmployeeID") = Nothing
        Context.Session("LastAjaxProjectID") = Nothing
        Context.Session("LastAjaxFilterOn") = Nothing
        Context.Session("LastAjaxActivityID") = Nothing

        txtEmpProj.Text = String.Empty

        If cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If

        ' The box was just cleared above, so focus goes to txtEmpProj after a view mode change.
        If txtEmpProj.Text <> "" Then
            If chkMatchByName.Checked Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectName"
            Else
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            End If
        Else
            Session("gs_STFocusID") = "txtEmpProj"
        End If

    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_NextWeek()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_PreviousWeek()
    End Sub

    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        ' Redirects to the employee filter page and ends the current response.
        Response.Redirect("../Filters/FilterPageEmployee.aspx", True)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh(False)
    End Sub

End Class
