' Collects the saved expense entry IDs on the simple expense sheet and submits them for approval.
' fp_SubmitAll either redirects to SubmitForm.aspx, passing the IDs through session, or resolves
' an approver per entry, updates each ExpenseLog row's approval fields, writes the changes back
' and sends a notification. fp_SaveDisplaySettings saves the page's display state as a " .|
' "-separated string, and fp_GetLastUserInfo reads it back, so both must keep the same field
' order. txtEmpProj_TextChanged rebuilds the project and expense lookup tables that are kept in
' session, and the remaining handlers switch the view, move between weeks or leave the page.
Imports System.Data.OleDb

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage


    ''' <summary>
    ''' Gathers the IDs, chooses a submit type, and then either hands off to SubmitForm.aspx or
    ''' submits each entry here with its approver.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False
        ' These keys are cleared first so that, when there is nothing to submit, no ID list from
        ' an earlier submit is left in session.
        Session("SubmitELIDs") = Nothing
        Session("SubmitFilterOn") = Nothing


        Dim rowKey As String
        Dim lintSubmitCount As Integer
        Dim foundRows() As System.Data.DataRow
        Dim objCB As OleDbCommandBuilder
        Dim lstrMessage As String
        Dim laryItemKey As Array
        Dim lintCount As Short
        Dim lobjda As OleDbDataAdapter
        Dim lstrSQL As String
        Dim lstrSubmitType As String
        Dim lstrSubmitTo As String


        Dim intCounter As Integer


        ' The array starts with one slot per row, but each row can hold seven IDs (ELID0 to
        ' ELID6), so it grows on demand. With 2 rows and 3 IDs it starts with 2 slots, and the
        ' third ID finds lintSubmitCount 2 greater than 1 and grows the array to 3 slots.
        Dim NewArr(Me.dtNew.Rows.Count - 1) As String
        lintSubmitCount = 0


        For intCounter = 0 To dtNew.Rows.Count - 1
            Dim row As DataRow = dtNew.Rows(intCounter)

            For i = 0 To 6
                ' Null and empty cells are skipped, and appending "" turns the cell value into a
                ' String.
                If IsDBNull(row.Item("ELID" & i)) = False _
                AndAlso row.Item("ELID" & i) <> "" Then
                    If lintSubmitCount > dtNew.Rows.Count - 1 Then
                        ReDim Preserve NewArr(lintSubmitCount)
                    End If
                    NewArr(lintSubmitCount) = row.Item("ELID" & i) & ""
                    lintSubmitCount += 1
                End If
            Next

        Next
        ' Resizes the array to lintSubmitCount + 1 slots, dropping unused slots and leaving the
        ' last slot Nothing.
        ReDim Preserve NewArr(lintSubmitCount)
        ' With no IDs found, only a client alert is registered, and nothing is stored in session
        ' or sent to the database.
        If lintSubmitCount < 1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> alert('There are no saved expense entries on this sheet.'); </script>")
            Exit Sub
        End If
        Session.Add("SubmitELIDs", NewArr)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLEEL", True)


        ' Saves the display settings before any redirect, so that fp_GetLastUserInfo can restore
        ' the sheet later.
        fp_SaveDisplaySettings()


        lstrSubmitType = ""
        ' When submit options are hidden, the employee's SubmitTo code picks the type: "1" is CM,
        ' "2" is PM and "3" is EM. Empty, "0" or any other value leaves the type "", which sends
        ' the user to SubmitForm.aspx.
        If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then
            lstrSubmitType = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            If Not (lstrSubmitType = "") And Not (lstrSubmitType = "0") Then
                Select Case lstrSubmitType
                    Case "1"
                        lstrSubmitType = "CM"
                    Case "2"
                        lstrSubmitType = "PM"
                    Case "3"
                        lstrSubmitType = "EM"
                    Case Else
                        lstrSubmitType = ""
                End Select
            End If
        End If

        ' With no submit type, the choice is left to SubmitForm.aspx, and the employee's raw
        ' SubmitTo value is stored only when the view is not the project label.
        If lstrSubmitType = "" Then
            Me.MaintainScrollPositionOnPostBack = False
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            End If
            Response.Redirect("SubmitForm.aspx")

            Me.MaintainScrollPositionOnPostBack = True
        Else

            Select Case lstrSubmitType
                Case "CM"
                    lstrSubmitType = "CM"
                Case "PM"
                    lstrSubmitType = "PM"
                Case "EM"
                    lstrSubmitType = "EM"
            End Select

        End If

        Dim lds As New DataSet
        ' Loads the ExpenseLog columns, using the filter text held in Session("ELST_Where") as the
        ' rest of the query.
        lstrSQL = "SELECT ExpenseLog.ELID" _
            & ", ExpenseLog.EmployeeID" _
            & ", ExpenseLog.ProjectID" _
            & ", ExpenseLog.ExpID" _
            & ", ExpenseLog.ELDescription" _
            & ", ExpenseLog.ELCost" _
            & ", ExpenseLog.ELMarkup" _
            & ", ExpenseLog.ELBillable" _
            & ", ExpenseLog.ELChgAmt" _
            & ", ExpenseLog.ELMemo" _
            & ", ExpenseLog.ELBilled" _
            & ", ExpenseLog.ELBilled" _
            & ", ExpenseLog.ELDate" _
            & ", ExpenseLog.TransactionID" _
            & ", ExpenseLog.ELUnits" _
            & ", ExpenseLog.TransNumOld" _
            & ", ExpenseLog.ELMemoFlag" _
            & ", ExpenseLog.ELPosted" _
            & ", ExpenseLog.ELFlag1" _
            & ", ExpenseLog.ELFlag2" _
            & ", ExpenseLog.ELFlag3" _
            & ", ExpenseLog.ELTax1" _
            & ", ExpenseLog.ELTax2" _
            & ", ExpenseLog.ELTax3" _
            & ", ExpenseLog.ELTaxFlag" _
            & ", ExpenseLog.Reimbursable" _
            & ", ExpenseLog.ELPaid" _
            & ", ExpenseLog.IsProduct" _
            & ", ExpenseLog.isSub" _
            & ", ExpenseLog.LastUpdated" _
            & ", ExpenseLog.ApprovedBy" _
            & ", ExpenseLog.ApprovalStatus" & " FROM ExpenseLog "

        lstrSQL = lstrSQL + Session("ELST_Where")


        lobjda = New OleDbDataAdapter(lstrSQL, CType(Session("cnGlobal"), OleDbConnection))

        ' The command builder generates the UPDATE that lobjda.Update uses further down, from this
        ' SELECT, which requires the query to return the table's key column.
        objCB = New OleDbCommandBuilder(lobjda)

        ' Constraint checking is turned off on the DataSet so that Fill can load the rows without
        ' constraint errors.
        lds.EnforceConstraints = False


        lobjda.Fill(lds, "DataEL")

        lstrMessage = "Selected entries were successfully Submitted for Approval"


        rowKey = ""
        lstrSubmitTo = ""


        ' Holds one approver per processed ID, and this list is what gf_SendNotification receives.
        laryItemKey = Array.CreateInstance(GetType(String), lintSubmitCount)
        lintCount = 0


        For Each rowKey In NewArr
            If rowKey IsNot Nothing Then

                ' Only the first row matching the ID is used.
                foundRows = lds.Tables("DataEL").Select("ELID='" + rowKey.ToString() + "'")

                If foundRows.Length > 0 Then
                    If Not foundRows Is Nothing AndAlso foundRows.Length > 0 Then
                        ' The workflow step runs on the row before its approval fields are
                        ' changed, and it receives the chosen submit type.
                        gp_ProcessWorkFlow(Nothing, foundRows(0), "ExpenseLog", lstrSubmitType, Nothing)

                    End If

                    Call foundRows(0).BeginEdit()
                    lstrSubmitTo = ""
                    ' For CM, the approver is the employee of the project's client, falling back
                    ' to the project's own employee when that is blank.
                    If lstrSubmitType = "CM" Then

                        lstrSubmitTo = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(foundRows(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        If lstrSubmitTo.Trim = "" Then
                            lstrSubmitTo = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(foundRows(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    If lstrSubmitType = "PM" Then
                        lstrSubmitTo = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(foundRows(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                    ' For EM, the approver is the logged-in user's manager. The user SUPERVISOR,
                    ' or a blank manager, falls back to the project's employee.
                    If lstrSubmitType = "EM" Then
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            lstrSubmitTo = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal"))
                        End If
                        If lstrSubmitTo.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            lstrSubmitTo = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(foundRows(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    ' A status that is null, 0 or 4 becomes 1 with the new approver. Status 1
                    ' becomes 3 only when the approver differs, so ApprovedBy "A" with new
                    ' approver "B" gives 3 and "B", while "A" again changes nothing. Any other
                    ' status keeps its approval fields.
                    If IsDBNull(foundRows(0).Item("ApprovalStatus")) Then
                        foundRows(0).Item("ApprovalStatus") = 1
                        foundRows(0).Item("ApprovedBy") = lstrSubmitTo
                    ElseIf foundRows(0).Item("ApprovalStatus") = 0 Then
                        foundRows(0).Item("ApprovalStatus") = 1
                        foundRows(0).Item("ApprovedBy") = lstrSubmitTo
                    ElseIf foundRows(0).Item("ApprovalStatus") = 1 Then
                        If lstrSubmitTo <> foundRows(0).Item("ApprovedBy") Then
                            foundRows(0).Item("ApprovalStatus") = 3
                            foundRows(0).Item("ApprovedBy") = lstrSubmitTo
                        End If
                    ElseIf foundRows(0).Item("ApprovalStatus") = 4 Then
                        foundRows(0).Item("ApprovalStatus") = 1
                        foundRows(0).Item("ApprovedBy") = lstrSubmitTo
                    End If


                    ' Stamps the row with UTC time whatever its status branch, so every found row
                    ' counts as modified.
                    foundRows(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    Call foundRows(0).EndEdit()
                End If
            Else

                lstrMessage = "Some of the Entries were skipped because they were already Approved"
            End If

            If rowKey IsNot Nothing Then
                ' Records lstrSubmitTo as it stands. When no row matched this key, it still holds
                ' the approver from the previous key, or "" for the first.
                laryItemKey(lintCount) = lstrSubmitTo
                lintCount = lintCount + 1
            End If
            foundRows = Nothing
        Next

        ' Only modified rows are sent to the database, and the notification goes out only after
        ' that update succeeds.
        If lds.HasChanges(DataRowState.Modified) Then
            lobjda.Update(lds.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))

            If laryItemKey.Length > 0 Then
                gf_SendNotification(Me.Page, laryItemKey, Session("gs_UserID"), "SUBMIT EXPENSE", Session("cnGlobal"), "Submit", Nothing)

            End If

        End If


        Me.MaintainScrollPositionOnPostBack = True


    End Sub
    ''' <summary>
    ''' Saves 12 fields in this order: view index, employee/project text, date, filters, memo, match
    ''' by name, show amount, show more, totals, control units, cost includes tax and apply-filters
    ''' index. Booleans go through CInt, so True is saved as -1 and False as 0.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()

        Dim lstrLastUserID As String
        Dim lstrStoreInfo As String
        Dim Ex As Exception

        Try


            ' The settings are stored under the upper-cased user ID, which fp_GetLastUserInfo also
            ' uses when reading them back.
            lstrLastUserID = Session("gs_UserID").ToUpper

            lstrStoreInfo = ""

            lstrStoreInfo = cmbViewBy.SelectedIndex


            lstrStoreInfo = lstrStoreInfo & " .| " & txtEmpProj.Text


            lstrStoreInfo = lstrStoreInfo & " .| " & txtSimpleELDate.Text

            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkFilters.Checked)

            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkShowMemo.Checked)

            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkMatchByName.Checked)

            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(txtShowAmount.Value)

            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkSELShowMore.Checked)
            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkShowTotals.Checked)
            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkShowControlUnits.Checked)
            lstrStoreInfo = lstrStoreInfo & " .| " & CInt(chkCostIncludesPurchaseTax.Checked)

            lstrStoreInfo = lstrStoreInfo & " .| " & ddApplyFilters.SelectedIndex

            ' Any failure while building or writing the string falls to the empty Catch, so the
            ' settings are simply not saved and no error is shown.
            gf_WriteSettings(Session("cnGlobal"), "SEL_DisplaySettings", lstrStoreInfo, True, lstrLastUserID)


        Catch Ex


        End Try

    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub
    ''' <summary>
    ''' Restores the controls from the string written by fp_SaveDisplaySettings. On Error Resume
    ''' Next skips any statement that fails, such as a bad conversion, and goes on to the next.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim lstrSeparator As String
        Dim larrStoreInfo() As String
        Dim lstrLastUserID As String
        Dim lstrStoreInfo As String


        On Error Resume Next

        lstrLastUserID = UCase(Session("gs_UserID"))
        lstrStoreInfo = ""

        lstrSeparator = " .| "
        lstrStoreInfo = gf_GetSettings(Session("cnGlobal"), "SEL_DisplaySettings", "0", True, lstrLastUserID)

        larrStoreInfo = Split(lstrStoreInfo, lstrSeparator)

        ' At least four fields are needed. Each later field is read only if it is present, so
        ' shorter saved strings still load and missing flags get their defaults.
        If UBound(larrStoreInfo) > 2 Then
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")
            cmbViewBy.SelectedIndex = larrStoreInfo(0)

            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            Else
                lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            End If
            ' The saved employee/project text is restored, through gf_ValidateLastUserInfo, only
            ' when giELReadAllEmpData is true.
            If Session("giELReadAllEmpData") = False Then
            Else
                txtEmpProj.Text = gf_ValidateLastUserInfo(larrStoreInfo(1), cmbViewBy.SelectedIndex, True)

            End If
            txtSimpleELDate.Text = larrStoreInfo(2)
            ' Saved values such as "-1" and "0" become Booleans here through implicit conversion.
            chkFilters.Checked = larrStoreInfo(3)

            If UBound(larrStoreInfo) > 3 Then
                chkShowMemo.Checked = larrStoreInfo(4)
            End If
            If UBound(larrStoreInfo) > 4 Then
                chkMatchByName.Checked = larrStoreInfo(5)
            End If

            If UBound(larrStoreInfo) > 5 Then
                ' A saved show-amount of "0" selects units, and any other value selects amount.
                ' txtShowAmount is set back to the 0 or -1 that CInt wrote.
                If larrStoreInfo(6) = "0" Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = 0
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = -1
                End If
            End If

            If UBound(larrStoreInfo) > 6 Then
                chkSELShowMore.Checked = larrStoreInfo(7)
            End If
            If UBound(larrStoreInfo) > 7 Then
                chkShowTotals.Checked = larrStoreInfo(8)
            Else
                chkShowTotals.Checked = False
            End If
            If UBound(larrStoreInfo) > 8 Then
                chkShowControlUnits.Checked = larrStoreInfo(9)
            Else
                chkShowControlUnits.Checked = False
            End If
            If UBound(larrStoreInfo) > 9 Then
                chkCostIncludesPurchaseTax.Checked = larrStoreInfo(10)
                hdnCostIncludesPurchaseTax.Value = chkCostIncludesPurchaseTax.Checked
            Else
                chkCostIncludesPurchaseTax.Checked = False
                hdnCostIncludesPurchaseTax.Value = False
            End If
            If UBound(larrStoreInfo) > 10 Then
                ddApplyFilters.SelectedIndex = larrStoreInfo(11)
            End If
            txtSimpleELDate.Text = DateTime.Now.Date
        End If
        ' A per-user setting equal to "-1" makes the sheet open on today's date.
        If gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK", "0", False, "") = "-1" Then
            txtSimpleELDate.Text = DateTime.Now.Date
        End If

    End Sub
    ''' <summary>
    ''' Also called with e Nothing, and then the grid is not refreshed, while focus and the lookup
    ''' tables are still reset.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpProj.TextChanged
        Session("ItemID") = txtEmpProj.Text


        ' The focus moves to the project ID box when match-by-name is off, to the project name box
        ' when it is on and text is present, and is cleared when the text is empty.
        If (Session("gs_STFocusID") = "" Or Not e Is Nothing) AndAlso chkMatchByName.Checked = False Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        End If
        If txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectName"
        End If
        If txtEmpProj.Text = "" Then
            Session("gs_STFocusID") = ""
        End If
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")

        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked

        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' The record limit defaults to 1000 when the session gives none.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If


        ' The project control flag is recomputed from the temporary project ID whenever one is
        ' held in session, and is otherwise reused from session.
        If Session("SEL_TempProjectID_PC") IsNot Nothing Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString().Trim, Session("cnGlobal"))
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
        obj_GetDataTable.ProjectManagerSecurity = Session("gi_ELAllow_RUD_ProjMgrOnly")


        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' The same object builds both project tables, so ProjectFieldNames is set before each call
        ' to pick ID-first or name-first display.
        Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleExpenseLog, "", 999)

        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("ELSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleExpenseLog, "ByProjectName", 999)
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleExpenseLog, "", 999)

        ' Saves the settings after the lookups, so the new employee/project text is what gets
        ' stored.
        fp_SaveDisplaySettings()

        If txtEmpProj.Text <> "" And Not e Is Nothing Then
            fp_Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Clears the page's session markers and saves the settings before the client script
    ''' LogoutNavigator runs.
    ''' </summary>
    Private Sub fp_NavigateToHome()

        Session.Remove("gs_STFocusID")
        fp_SaveDisplaySettings()
        Me.MaintainScrollPositionOnPostBack = False

        Session.Remove("IS_FRMST_LOADED")
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> LogoutNavigator();</script>")

    End Sub
    ''' <summary>
    ''' Changing the view clears the employee/project text and sets Session("ViewBy") to the
    ''' matching custom label.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        If cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")

        End If
        If txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectName"
        ElseIf txtEmpProj.Text <> "" Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        Else

            Session("gs_STFocusID") = ""
        End If
    End Sub
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNext.Click
        fp_NextWeek()
    End Sub
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrevious.Click
        fp_PreviousWeek()
    End Sub
    ''' <summary>
    ''' Redirects with endResponse True, so the request stops here.
    ''' </summary>
    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkEmpProjFilters.Click
        Response.Redirect("../Filters/FilterPageEmployee.aspx", True)
    End Sub


End Class
