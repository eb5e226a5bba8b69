' Edits one row of a fee schedule's detail grid. Selecting a grid row copies its cells into the
' edit controls, fills the group combos from lookup tables cached in Session, and stores the row
' key in Session("FSCounter"). UpdateSFSDetailTable then builds an UPDATE for FeeScheduledetail
' from those controls, and may recompute the bill rate from the employee's rates through the two
' multiplier functions. After the update, ff_UpdatePriorityNumber may renumber priorities, and
' fp_RefreshGrid reloads the grid. A row must be selected before the update runs, because the
' update reads both SFSGrid.SelectedItem and the session key.
Partial Public Class ServiceFeeSchedule
    Inherits BasePage
    '***********************************************************************************
    ' Procedure:    SFSGrid_SelectedIndexChanged
    ' Description:  This event is called when a row in the grid is selected
    '***********************************************************************************
    Private Sub SFSGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SFSGrid.SelectedIndexChanged
        Dim strEmpGroup As String
        Dim strEmpID As String
        Dim strActivityID As String
        Dim strActivityGID As String
        Dim strPriorityNumber As String
        Dim tblFillControls As DataTable
        Dim strSQL As String = ""
        Dim lngPriorityNumberIndex As Integer

        'Hide the Grid and show the textboxes with data for editing        
        Call HideControls("Hide Grid")

        pnlSchedule.Style.Add("display", "block")

        PanelAdEditSFSdetail.Style.Add("top", "140px")

        'reset the controls to blank and initial state
        Call fp_Reset_Add_Edit_Record_Controls()

        'Hide the combo boxes and make the update button disabled
        Call fp_Hide_UnHideCombos(True)

        ' The save link is turned off while a row is being edited, and the session flag set next
        ' marks that update mode is active.
        lnkSave.Enabled = False

        'Store the information about update condition
        Session("UpdateSFSDetail") = True

        'show the data to be edited in textboxes of a div layer
        Session("FSCounter") = SFSGrid.SelectedItem.Cells(12).Text.Trim()

        'Employee ID
        tblFillControls = ff_GetEmployeeSessionTable()
        ' Cell indices follow the grid's column layout: 1 employee, 2 employee group, 3 activity,
        ' 4 activity group, 5 to 11 rates, multipliers, minimum hours and memo, 12 the row key, 14
        ' classification, and 17 to 19 taxes. If the grid columns are reordered, these indices
        ' must change with them.
        strEmpID = SFSGrid.SelectedItem.Cells(1).Text.Trim()

        ' DataGrid renders an empty or null bound value as "&nbsp;", so this text marks a blank
        ' cell.
        If strEmpID <> "&nbsp;" Then
            txtEmp.Text = strEmpID
        End If

        strSQL = "Select EGID from EmployeeGroup where IsInActive <> -1;"

        ' Each lookup table is read from the database once and then reused from Session on later
        ' selections. Groups added or deactivated afterwards therefore appear only when the
        ' session key is empty again.
        If Not Session("FSEmpGrp_Table") Is Nothing Then
            tblFillControls = Session("FSEmpGrp_Table")
        Else
            tblFillControls = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, 0, True)
            Session("FSEmpGrp_Table") = tblFillControls
        End If

        ' Only DataValueField is set, so each list item's text falls back to its value and the
        ' combo displays the EGID itself.
        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = tblFillControls
        cboNewEmpGID.DataBind()

        ' The blank entry at index 0 means "no group". UpdateSFSDetailTable treats SelectedIndex 0
        ' as nothing chosen, so this entry must stay first.
        cboNewEmpGID.Items.Insert(0, "")
        cboNewEmpGID.SelectedIndex = 0

        'Employee Group Id
        strEmpGroup = SFSGrid.SelectedItem.Cells(2).Text.Trim()

        If (strEmpGroup <> "&nbsp;") Then
            ' The combo is aligned to the row's group only when the cell is not blank; otherwise
            ' it stays on the blank first entry.
            gf_HandleMissingComboItem(cboNewEmpGID, strEmpGroup, False, True)
        End If

        'Activity Group ID
        strSQL = "Select AGID from ActivityGroup where IsInActive <> -1;"

        If Not Session("FSActivityGrp_Table") Is Nothing Then
            tblFillControls = Session("FSActivityGrp_Table")
        Else
            tblFillControls = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, 0, True)
            Session("FSActivityGrp_Table") = tblFillControls
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = tblFillControls
        cboNewActivityGID.DataBind()

        cboNewActivityGID.Items.Insert(0, "")
        cboNewActivityGID.SelectedIndex = 0

        'Activity GID
        strActivityGID = SFSGrid.SelectedItem.Cells(4).Text.Trim

        ' A blank activity group cell leaves the activity group combo on its empty first entry.
        If (strActivityGID <> "&nbsp;") Then
            gf_HandleMissingComboItem(cboNewActivityGID, strActivityGID, False, True)
        End If

        'Activity ID
        strSQL = "Select ActivityId from Activity WHERE IsInActive=0 ORDER By ActivityID;"

        If Not Session("FSActivity_Table") Is Nothing Then
            tblFillControls = Session("FSActivity_Table")
        Else
            tblFillControls = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, 0, True)
            Session("FSActivity_Table") = tblFillControls
        End If

        strActivityID = SFSGrid.SelectedItem.Cells(3).Text.Trim

        If (strActivityID <> "&nbsp;") Then
            txtActivity.Text = strActivityID
        End If

        'Bill Rate
        If SFSGrid.SelectedItem.Cells(5).Text <> "&nbsp;" Then
            ' Grid rates are read as US-format numbers, converted to the local decimal form, and
            ' shown as currency with gs_DecimalPlacesForRates places. For example, a cell of 85.5
            ' with two places appears as 85.50 in the current culture's currency format.
            txtNewBillRate.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(SFSGrid.SelectedItem.Cells(5).Text), gs_DecimalPlacesForRates)
        End If

        'Bill Rate Multiplier
        If SFSGrid.SelectedItem.Cells(6).Text <> "&nbsp;" Then
            ' Multipliers are copied as raw grid text with no number conversion, unlike the bill
            ' and cost rates.
            txtNewBRMult.Text = SFSGrid.SelectedItem.Cells(6).Text
        End If

        'Cost Rate
        If SFSGrid.SelectedItem.Cells(7).Text <> "&nbsp;" Then
            txtNewCostRate.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(SFSGrid.SelectedItem.Cells(7).Text), gs_DecimalPlacesForRates)
        End If

        'Cost Rate Multiplier
        If SFSGrid.SelectedItem.Cells(8).Text <> "&nbsp;" Then
            txtNewCostRateMult.Text = SFSGrid.SelectedItem.Cells(8).Text
        End If

        'OT Multiplier
        If SFSGrid.SelectedItem.Cells(9).Text <> "&nbsp;" Then txtNewOTMul.Text = SFSGrid.SelectedItem.Cells(9).Text


        'Minimum hours
        If SFSGrid.SelectedItem.Cells(10).Text <> "&nbsp;" Then txtNewMinHrs.Text = SFSGrid.SelectedItem.Cells(10).Text


        'Memo
        If SFSGrid.SelectedItem.Cells(11).Text <> "&nbsp;" Then txtNewMemo.Text = SFSGrid.SelectedItem.Cells(11).Text


        If SFSGrid.SelectedItem.Cells(14).Text <> "&nbsp;" Then
            ' The classification text must already be an item of cmboClassification, because
            ' setting SelectedValue to a value not in the list throws. txtAddComboItem also
            ' receives the text, and it is the field the update writes.
            cmboClassification.SelectedValue = SFSGrid.SelectedItem.Cells(14).Text
            txtAddComboItem.Text = SFSGrid.SelectedItem.Cells(14).Text
        Else
            cmboClassification.SelectedIndex = 0
            txtAddComboItem.Text = ""

        End If
        'Taxes
        If SFSGrid.SelectedItem.Cells(17).Text <> "&nbsp;" Then
            txtTax1.Text = SFSGrid.SelectedItem.Cells(17).Text
        End If

        If SFSGrid.SelectedItem.Cells(18).Text <> "&nbsp;" Then
            txtTax2.Text = SFSGrid.SelectedItem.Cells(18).Text
        End If

        If SFSGrid.SelectedItem.Cells(19).Text <> "&nbsp;" Then
            txtTax3.Text = SFSGrid.SelectedItem.Cells(19).Text
        End If

        Session("RecallIndex") = txtEmp.Text
        ' These session values hold the rates as loaded, before any edit. The conversion here
        ' receives the currency-formatted box text set above.
        Session("BRvalue") = gf_ConvertNumToUSDecimal(txtNewBillRate.Text)
        Session("CRvalue") = gf_ConvertNumToUSDecimal(txtNewCostRate.Text)

        'If Employee is changed to blank
        If txtEmp.Text <> "" Then
            'Since the rates are displayed in the text boxes without any decimal conversion do not convert the rate here
            Session("OrgBR") = fp_GetRateforEmp(strEmpID, "BR")
            ' These are set only for rows with an employee. For group rows, OrgBR and orgCR keep
            ' whatever an earlier selection stored in the session.
            Session("orgCR") = fp_GetRateforEmp(strEmpID, "CR")
        End If

        'PriorityNumber
        fp_PopulatePriorityNoDropdown("")
        ' The priority column is located by its bound field name rather than a fixed index. The
        ' dropdown is filled first so the row's value can be matched against it.
        lngPriorityNumberIndex = GetDataGridBoundColumnIndexByName(SFSGrid, "PriorityNumber")
        'Fetching the text for the data grid by column index.
        strPriorityNumber = SFSGrid.SelectedItem.Cells(lngPriorityNumberIndex).Text.Trim()
        If (strPriorityNumber <> "&nbsp;") Then
            ' The row's priority must be one of the dropdown values, since SelectedValue throws on
            ' a missing item.
            ddPriorityNum.SelectedValue = strPriorityNumber
        Else
            ddPriorityNum.SelectedIndex = 0
        End If
        ddPriorityNum.Visible = True
        lblPriority.Visible = True


    End Sub
    '***********************************************************************************
    ' Procedure:    lnkUpdate_Click
    ' Description:  updates the record according to the textboxes
    '***********************************************************************************
    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ' This handler only forwards the click; all update work happens in fp_UpdateRecord.
        fp_UpdateRecord()

    End Sub
    '***********************************************************************************
    ' Procedure:    fp_ResetControls
    ' Description:  Resets the controls to the blank state
    '***********************************************************************************
    Private Sub fp_ResetControls()
        ' Clearing the items also removes the blank first entry of the group combo, so the combo
        ' must be rebound before SelectedIndex 0 checks mean anything.
        cboNewEmpGID.Items.Clear()
        txtEmp.Text = ""
    End Sub
    '***********************************************************************************
    ' Procedure:    fp_RefreshGrid
    ' Description:  Refreshes the grid
    '***********************************************************************************
    Private Sub fp_RefreshGrid(Optional ByVal filterClause As String = "")
        ' Rebinds the grid straight from the database rather than the session caches, so it shows
        ' changes just written.
        Dim dt As DataTable
        Dim strOrderBy As String
        Dim strSQL As String
        Dim strFSID As String

        ' Only details of the fee schedule chosen in FSID are shown. Its value has single quotes
        ' doubled before it goes into the SQL.
        strFSID = FSID.SelectedValue

        strOrderBy = "ORDER BY "
        ' The sort column comes from the user's GRIDSORTFIELD_SFS setting, with EmployeeID passed
        ' as the default. After a successful priority change this setting becomes PriorityNumber
        ' ASC, so the following refresh orders by priority.
        strOrderBy = strOrderBy & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper())

        'Changed the query to suit the new structure of the table
        strSQL = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo,Classification,Tax1_Rate,Tax2_Rate,Tax3_Rate,PriorityNumber from FeeScheduledetail where FSID='" & Replace(strFSID, "'", "''") & "'" 'v4.3.18

        ' filterClause is appended as raw SQL after AND, so a caller must pass a complete
        ' condition.
        If filterClause <> "" Then
            strSQL = strSQL & " AND " & filterClause
        End If
        strSQL = strSQL & " " & strOrderBy

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, 0, True)

        SFSGrid.DataSource = dt
        ' The row count is kept in ViewState so that ff_UpdatePriorityNumber can compare it with
        ' the number of items the grid currently holds.
        SFSGrid.DataBind()

        'Used to identify whether there are any changes to the grid
        ViewState("gridItemCount") = dt.Rows.Count

    End Sub
    '***********************************************************************************
    ' Procedure:    UpdateSFSDetailTable
    ' Description:  Updates the document-specific table to reflect changes
    '***********************************************************************************
    Private Sub UpdateSFSDetailTable()
        ' The key stored when the row was selected identifies the record to update; it is wrapped
        ' in quotes and braces wherever it is used in SQL.
        Dim strFSCounter As String = Session("FSCounter")
        Dim dblBillRateMultiplier As Double 'v4.3.15
        Dim strChangeBy As String = ""
        Dim strSQL As String
        Dim strSQLPart As String
        Dim strOrderByClause As String = ""


        ' Values to check the change in rate and multiplier
        Dim lngNewBRMultiplier As Double
        ' lngNewBRMultiplier and lngNewPRMultiplier hold what is typed in the multiplier boxes,
        ' while the other doubles hold values read from the stored row. All of them use -999 to
        ' mean absent.
        Dim lngNewPRMultiplier As Double
        Dim lngBRMultiplier As Double
        Dim lngNewBRMarkup, lngNewCostRate, lngNewCRMultiplier, lngNewOvHdMultiplier, lngNewMinBillableHrs As Double
        Dim dcolQueryData As DataRowCollection
        Dim strQuery As String

        ' Any failure while building or running the statements goes to gp_ExceptionHandler, and in
        ' that case the grid refresh and the success alert are skipped.
        Try
            'Get Existing BR/CR/OT Mult/R.Mult/BRMarkup form the table for comparison, when checked for using defaults
            strSQL = "UPDATE FeeScheduledetail SET "
            strSQLPart = ""
            strChangeBy = ""

            ' Employee and group exclude each other: writing one sets the other column to NULL,
            ' and the next block does the reverse. When neither is set, both columns are left
            ' unchanged.
            If txtEmp.Text <> "" Then
                strSQL = strSQL & "EmployeeId='" & Replace(Trim(txtEmp.Text), "'", "''") & "',"
                strSQL = strSQL & "EGID=NULL,"
            End If

            If cboNewEmpGID.SelectedIndex <> 0 Then
                strSQL = strSQL & "EGID='" & Replace(Trim(cboNewEmpGID.SelectedValue), "'", "''") & "',"
                strSQL = strSQL & "EmployeeId=NULL,"
            End If

            ' Activity and activity group follow the same rule: whichever one is written, the
            ' other is set to NULL.
            If txtActivity.Text <> "" Then
                strSQL = strSQL & "ActivityID='" & Replace(Trim(txtActivity.Text), "'", "''") & "',"
                strSQL = strSQL & "AGID=NULL,"
            End If

            If cboNewActivityGID.SelectedIndex <> 0 Then
                strSQL = strSQL & "AGID='" & Replace(Trim(cboNewActivityGID.SelectedValue), "'", "''") & "',"
                strSQL = strSQL & "ActivityID=NULL,"
            End If

            ' Reads the row's stored rates and multipliers so that the multiplier boxes can be
            ' compared with what is already saved.
            strQuery = "SELECT FSBillRate, FSCostRate, FSBRMarkup, FSDirectMulti, FSOTMulti FROM FeeScheduledetail WHERE FSCounter= '{" & strFSCounter & "}';"
            dcolQueryData = Nothing
            dcolQueryData = gf_GetDataRows(strQuery)

            'v4.3.16
            If (Not dcolQueryData Is Nothing) AndAlso (dcolQueryData.Count > 0) Then
                ' assign data available in the DB if the fields are not available in the screen
                lngBRMultiplier = CType(IIf(IsDBNull(dcolQueryData(0)("FSBillRate")) = True, -999, dcolQueryData(0)("FSBillRate")), Double)
                lngNewCostRate = CType(IIf(IsDBNull(dcolQueryData(0)("FSCostRate")) = True, -999, dcolQueryData(0)("FSCostRate")), Double)
                ' FSBRMarkup holds the stored bill rate multiplier and FSDirectMulti the stored
                ' cost rate multiplier, since they are written from txtNewBRMult and
                ' txtNewCostRateMult below. These two are the values the edited multipliers are
                ' compared with.
                lngNewBRMarkup = CType(IIf(IsDBNull(dcolQueryData(0)("FSBRMarkup")) = True, -999, dcolQueryData(0)("FSBRMarkup")), Double)
                lngNewCRMultiplier = CType(IIf(IsDBNull(dcolQueryData(0)("FSDirectMulti")) = True, -999, dcolQueryData(0)("FSDirectMulti")), Double)
                lngNewOvHdMultiplier = CType(IIf(IsDBNull(dcolQueryData(0)("FSOTMulti")) = True, -999, dcolQueryData(0)("FSOTMulti")), Double)
            End If
            strSQLPart = ""
            ' If the stored row was not found, the stored values stay at 0, so any non-zero typed
            ' multiplier counts as changed.
            lngNewBRMultiplier = -999
            lngNewPRMultiplier = -999
            If txtNewBRMult.Text <> "" Then lngNewBRMultiplier = gf_ConvertUSNumToGlobalDecimal(txtNewBRMult.Text.Trim)
            If txtNewCostRateMult.Text <> "" Then lngNewPRMultiplier = gf_ConvertUSNumToGlobalDecimal(txtNewCostRateMult.Text.Trim)

            ' The bill rate is chosen in this order: a blank box writes NULL; a changed bill
            ' multiplier recomputes the rate from the employee bill rate; a changed cost
            ' multiplier recomputes it from the employee cost rate; otherwise the typed rate is
            ' kept. For example, with a stored FSBRMarkup of 1.5, a box showing 2 triggers a
            ' recompute, while 1.5 keeps the typed rate.
            If txtNewBillRate.Text.Trim = "" Then
                strSQL = strSQL & " FSBillRate= NULL ,"
            ElseIf lngNewBRMultiplier <> -999 AndAlso lngNewBRMultiplier <> lngNewBRMarkup Then
                ' This call also clears txtNewCostRateMult and overwrites txtNewBillRate. As a
                ' result, FSBRMarkup below receives the bill multiplier and FSDirectMulti becomes
                ' NULL.
                dblBillRateMultiplier = ff_OnChangeBillRateMultiplier()
                ' The string result is compared with the number -999, and the "-999" result is
                ' written as NULL rather than as a rate.
                If dblBillRateMultiplier = -999 Then
                    strSQL = strSQL & " FSBillRate= NULL ,"
                Else
                    strSQL = strSQL & " FSBillRate=" & gf_ConvertNumToUSDecimal(dblBillRateMultiplier) & ", "
                End If
            ElseIf lngNewPRMultiplier <> -999 AndAlso lngNewPRMultiplier <> lngNewCRMultiplier Then
                ' This call clears txtNewBRMult, so FSBRMarkup below becomes NULL while
                ' FSDirectMulti keeps the cost multiplier.
                dblBillRateMultiplier = ff_OnChangePayRateMultiplier()
                If dblBillRateMultiplier = -999 Then
                    strSQL = strSQL & " FSBillRate= NULL ,"
                Else
                    strSQL = strSQL & " FSBillRate=" & gf_ConvertNumToUSDecimal(dblBillRateMultiplier) & ", "
                End If
            Else
                ' Neither multiplier differs from its stored value, so the typed bill rate is
                ' saved after conversion to US decimal form.
                strSQL = strSQL & " FSBillRate=" & gf_ConvertNumToUSDecimal(txtNewBillRate.Text.Trim) & ", "
            End If

            'Check to ensure Bill Rate is edited. Otherwise null the values entered in the text box.
            ' if Bill Rate is updated update only Bill rate
            ' If Bill Rate Multiplier is updated calculate and update Bill Rate and Bill Rate Multiplier.

            If txtNewBRMult.Text.Trim <> "" And txtNewCostRateMult.Text.Trim = "" Then
                ' The bill multiplier is saved only when the cost multiplier box is blank. When
                ' both boxes are filled, FSBRMarkup is set to NULL and only FSDirectMulti keeps a
                ' value.
                strSQL = strSQL & "FSBRMarkup=" & gf_ConvertNumToUSDecimal(txtNewBRMult.Text.Trim) & ","
            Else
                strSQL = strSQL & "FSBRMarkup= NULL ,"
            End If

            If txtNewCostRate.Text.Trim <> "" Then
                ' The cost rate is always saved as typed and is never recomputed from a
                ' multiplier.
                strSQL = strSQL & "FSCostRate=" & gf_ConvertNumToUSDecimal(txtNewCostRate.Text.Trim) & ","
            Else
                strSQL = strSQL & "FSCostRate= NULL ,"
            End If

            'v4.3.16

            If txtNewCostRateMult.Text.Trim <> "" Then
                strSQL = strSQL & "FSDirectMulti=" & gf_ConvertNumToUSDecimal(txtNewCostRateMult.Text.Trim) & ","
            Else
                strSQL = strSQL & "FSDirectMulti= NULL ,"
            End If

            If txtNewOTMul.Text.Trim <> "" Then
                strSQL = strSQL & "FSOTMulti=" & gf_ConvertNumToUSDecimal(txtNewOTMul.Text.Trim) & ","
            Else
                strSQL = strSQL & "FSOTMulti= NULL ,"
            End If

            If txtNewMinHrs.Text.Trim <> "" Then
                strSQL = strSQL & "FSMinHours=" & gf_ConvertNumToUSDecimal(txtNewMinHrs.Text.Trim) & ","
            Else
                strSQL = strSQL & "FSMinHours= NULL ,"
            End If

            If txtNewMemo.Text.Trim <> "" Then
                ' Single quotes are doubled so the memo stays inside its SQL string literal.
                strSQL = strSQL & "FSMemo='" & Replace(txtNewMemo.Text.Trim, "'", "''") & "',"
            Else
                strSQL = strSQL & "FSMemo= NULL ,"
            End If

            If txtAddComboItem.Text.Trim = "" Then
                strSQL = strSQL & "Classification = NULL ,"
            Else
                ' The "Add New ..." placeholder, matched without regard to case through ToUpper,
                ' is saved as an empty string instead of as its own text.
                strSQL = strSQL & "Classification='" & Replace(If(txtAddComboItem.Text.Trim.ToUpper = "ADD NEW ...", "", txtAddComboItem.Text.Trim), "'", "''") & "',"
            End If

            If txtTax1.Text = "" Then
                strSQL = strSQL & "Tax1_Rate = NULL ,"
            Else
                ' Each tax rate is written as a US decimal number, or as NULL when its box is
                ' empty.
                strSQL = strSQL & "Tax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & ", "
            End If

            If txtTax2.Text = "" Then
                strSQL = strSQL & "Tax2_Rate = NULL ,"
            Else
                strSQL = strSQL & "Tax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & ", "
            End If

            If txtTax3.Text = "" Then
                strSQL = strSQL & "Tax3_Rate = NULL ,"
            Else
                strSQL = strSQL & "Tax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & ", "
            End If

            ' LastUpdated is the last assignment and has no trailing comma. Every earlier part
            ' ends in a comma, which keeps the SET list valid.
            strSQL = strSQL & "LastUpdated=" & fs_LastUpdated & ""

            strSQL = strSQL & " WHERE FSCounter= '{" & strFSCounter & "}';"

            ' The return value is treated as the count of rows changed, and priority renumbering
            ' is tried only when at least one row was updated.
            Dim RecordsAffected As Integer = gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)

            If RecordsAffected > 0 Then

                'PriorityNumber: if the selected value is not equal to the grid value call the update method
                Dim lngPriorityNumberIndex As Integer
                Dim strPriorityNumber As String

                ' The grid cell holds "&nbsp;" for a blank priority, so a blank always compares as
                ' different from the dropdown; ff_UpdatePriorityNumber then returns False for it.
                lngPriorityNumberIndex = GetDataGridBoundColumnIndexByName(SFSGrid, "PriorityNumber")
                'Fetching the text for the data grid by column index.
                strPriorityNumber = SFSGrid.SelectedItem.Cells(lngPriorityNumberIndex).Text.Trim()
                'Call the function only when the selected priority no. not equal to the existing one.

                If strPriorityNumber <> ddPriorityNum.SelectedValue Then
                    ' Only a successful renumbering switches the user's saved sort to
                    ' PriorityNumber ASC, so the refresh below shows the new order. A refused or
                    ' failed renumbering leaves the setting unchanged.
                    If ff_UpdatePriorityNumber() Then
                        strOrderByClause = "PriorityNumber ASC"
                        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_SFS", strOrderByClause, True, Session("gs_UserID").ToUpper())
                    End If

                End If

            End If

            'Show the default "filter" instead of no data found
            fp_RefreshGrid("")

            ' The alert does not depend on RecordsAffected, so it also appears when no row matched
            ' the key.
            Alert.Show("Data updated successfully", "SFS_Detail_Updated", True, "MID", Page.Title)

        Catch exc As Exception
            gp_ExceptionHandler(exc, True, "")
        End Try

    End Sub
    '***********************************************************************************
    ' Procedure:    ff_OnChangePayRateMultiplier
    ' Description:  Calculates the Billrate based on the multiplier of the costrate
    '***********************************************************************************
    Private Function ff_OnChangePayRateMultiplier() As String
        ' Returns the bill rate derived from the employee cost rate, overhead factor and cost
        ' multiplier, or "-999" when the multiplier box is blank, no employee or group is set, or
        ' the employee row or its cost rate is missing, or its overhead factor is missing or zero.
        If Trim(txtNewCostRateMult.Text) = "" Then
            Return ("-999")
            Exit Function
        End If

        Dim strSQL As String
        Dim dblNewMultiplier As Double
        Dim dblEmpCostRate As Double
        Dim dblEmpOverHeadFactor As Double
        Dim dblNewRate As Double
        Dim dcolQueryData As DataRowCollection

        ' The box text is treated as US format and converted to the local decimal value before it
        ' is used.
        dblNewMultiplier = gf_ConvertUSNumToGlobalDecimal(txtNewCostRateMult.Text.Trim)
        If Not IsNumeric(dblNewMultiplier) Then
            Return ("-999")
            Exit Function
        End If

        If dblNewMultiplier < 0 Then
            ' A negative multiplier is made positive and written back to the box. For example,
            ' -1.2 becomes 1.2, so the FSDirectMulti saved from the box matches the rate computed
            ' here.
            dblNewMultiplier = Math.Abs(dblNewMultiplier)
            txtNewCostRateMult.Text = dblNewMultiplier
        End If

        If CStr(dblNewMultiplier) = "" Then
            Return ("-999")
            Exit Function
        End If

        'Deselect rate cell
        txtNewBRMult.Text = ""

        'Get primary information from employee table based on EmployeeID
        If txtEmp.Text.Trim <> "" Then
            ' For an employee row, the base comes from the Employee table; for a group row with no
            ' employee, the typed bill rate is used instead.
            strSQL = "SELECT OverheadFactor, EmpCostRate FROM Employee WHERE EmployeeID= '" & Replace(Trim(txtEmp.Text), "'", "''") & "';"
            dcolQueryData = Nothing
            dcolQueryData = gf_GetDataRows(strSQL)

            'v4.3.16
            If (Not dcolQueryData Is Nothing) AndAlso (dcolQueryData.Count > 0) Then

                ' Null columns become -999 so the check below rejects them, and a zero overhead
                ' factor is rejected as well so the division cannot be by zero.
                dblEmpOverHeadFactor = CType(IIf(IsDBNull(dcolQueryData(0)("OverheadFactor")) = True, -999, dcolQueryData(0)("OverheadFactor")), Double)
                dblEmpCostRate = CType(IIf(IsDBNull(dcolQueryData(0)("EmpCostRate")) = True, -999, dcolQueryData(0)("EmpCostRate")), Double)
                If dblEmpCostRate <> -999 AndAlso dblEmpOverHeadFactor <> -999 AndAlso dblEmpOverHeadFactor <> 0 Then

                    ' The cost rate is divided by the overhead factor and scaled by the
                    ' multiplier. For example, a cost rate of 60, an overhead factor of 1.5 and a
                    ' multiplier of 2 give (60 / 1.5) * 2 = 80.
                    dblNewRate = (dblEmpCostRate / dblEmpOverHeadFactor) * dblNewMultiplier
                    ' The computed rate is also put into the bill rate box, so the screen shows
                    ' the value that gets saved.
                    txtNewBillRate.Text = dblNewRate
                    Return dblNewRate
                Else
                    Return ("-999")
                    Exit Function
                End If

            End If
        Else
            ' With no employee but a group chosen, the typed bill rate is returned unchanged. With
            ' neither, or when the employee row is not found, the result is "-999".
            If cboNewEmpGID.SelectedIndex <> 0 Then
                If txtNewBillRate.Text <> "" Then
                    Return gf_ConvertUSNumToGlobalDecimal(txtNewBillRate.Text.Trim)
                Else
                    Return ("-999")
                End If
            End If
        End If
        Return ("-999")
    End Function
    '***********************************************************************************
    ' Procedure:    ff_OnChangeBillRateMultiplier
    ' Description:  Calculates the Billrate based on the multiplier 'v4.3.15
    '***********************************************************************************
    Private Function ff_OnChangeBillRateMultiplier() As String
        If Trim(txtNewBRMult.Text) = "" Then
            Return ("-999")
            Exit Function
        End If

        Dim strSQL As String
        Dim dblNewMultiplier As Double
        Dim dblEmpBillRate As Double
        Dim dblEmpOverHeadFactor As Double
        Dim dblNewRate As Double
        Dim dcolQueryData As DataRowCollection

        ' The box text is converted from US format, and a negative value is made positive and
        ' written back, as in the cost multiplier path.
        dblNewMultiplier = gf_ConvertUSNumToGlobalDecimal(txtNewBRMult.Text.Trim)
        If Not IsNumeric(dblNewMultiplier) Then
            Return ("-999")
            Exit Function
        End If

        If dblNewMultiplier < 0 Then
            dblNewMultiplier = Math.Abs(dblNewMultiplier)
            txtNewBRMult.Text = dblNewMultiplier
        End If

        If CStr(dblNewMultiplier) = "" Then
            Return ("-999")
            Exit Function
        End If

        'Deselect rate cell
        txtNewCostRateMult.Text = ""

        'Get primary information from employee table based on EmployeeID
        If txtEmp.Text.Trim <> "" Then
            ' Unlike the cost path, this result does not depend on the overhead factor: only the
            ' employee bill rate and the multiplier determine it.
            strSQL = "SELECT OverheadFactor, EmpBillRate FROM Employee WHERE EmployeeID= '" & Replace(Trim(txtEmp.Text), "'", "''") & "';"
            dcolQueryData = Nothing
            dcolQueryData = gf_GetDataRows(strSQL)

            'v4.3.16
            If (Not dcolQueryData Is Nothing) AndAlso (dcolQueryData.Count > 0) Then

                dblEmpOverHeadFactor = CType(IIf(IsDBNull(dcolQueryData(0)("OverheadFactor")) = True, -999, dcolQueryData(0)("OverheadFactor")), Double)
                dblEmpBillRate = CType(IIf(IsDBNull(dcolQueryData(0)("EmpBillRate")) = True, -999, dcolQueryData(0)("EmpBillRate")), Double)
                If dblEmpBillRate <> -999 Then
                    ' For example, a bill rate of 90 and a multiplier of 1.1 give 99. The function
                    ' returns the value as a string, and the caller converts it to US decimal form
                    ' for the SQL.
                    dblNewRate = (dblEmpBillRate * dblNewMultiplier)
                    txtNewBillRate.Text = dblNewRate
                    Return dblNewRate
                Else
                    Return ("-999")
                    Exit Function
                End If

            End If
        Else
            ' For a group row with no employee, the typed bill rate is passed through unchanged; a
            ' blank box gives "-999".
            If cboNewEmpGID.SelectedIndex <> 0 Then
                If txtNewBillRate.Text <> "" Then
                    Return gf_ConvertUSNumToGlobalDecimal(txtNewBillRate.Text.Trim)
                Else
                    Return ("-999")
                End If
            End If
        End If
        Return ("-999")

    End Function
    '***********************************************************************************
    ' Procedure:    ff_UpdatePriorityNumber
    ' Description:  Updates a Priority Number is the information entered into the datagrid
    '***********************************************************************************
    Private Function ff_UpdatePriorityNumber() As Boolean

        ' Moves the selected row to the chosen priority and shifts each row between the old and
        ' new positions by one place, then saves through a data adapter. The guard that follows
        ' lets this run only when no count is stored or the grid holds at least as many items as
        ' the last refresh counted. Otherwise the function returns its default, False.
        Dim dtad As OleDbDataAdapter = Nothing
        Dim dt As DataTable = New DataTable()
        Dim cmb As OleDbCommandBuilder = Nothing
        Dim strSQL As String
        Dim i As Integer
        Dim strSelIndex As String
        Dim strFirstPriorityVal As String
        Dim strSecondPriorityVal As String
        Dim lngPriorityNumberIndex As Integer

        'Only allow updates when the whole grid is loaded or retrieved from db    
        If String.IsNullOrWhiteSpace(ViewState("gridItemCount")) = True OrElse CInt(ViewState("gridItemCount")) <= SFSGrid.Items.Count Then

            'Only allow allocation change when:
            '1)Empty employee filter 2)Blank month filter 3)Sorted by Employee Ascending 4)Grid has data

            If Not ff_IsGridSortedByPriorityAsc() Then
                ' Grid positions are used as positions in the priority-ordered table, so the grid
                ' must be sorted by ascending priority. When it is not, a client alert is shown,
                ' and Return Nothing gives False for a Boolean.
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('SFS','To change the Priority Number, please sort the grid in Ascending Priority No.'); </script>")
                Return Nothing
            End If

            Try

                Dim strActConsVal As String
                ' Loads every detail row of the current fee schedule ordered by priority, so that
                ' row i of dt lines up with grid row i when the grid shows the same rows in the
                ' same order.
                dtad = New OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetail WHERE FSID='" & Replace(FSID.SelectedValue, "'", "''") & "' ORDER BY PriorityNumber ASC", CType(Session("cnGlobal"), OleDbConnection))

                dtad.Fill(dt)
                ' The command builder generates the update commands from this SELECT, which
                ' requires the SELECT to return a primary key or unique column.
                cmb = New OleDbCommandBuilder(dtad)

                strSelIndex = SFSGrid.SelectedIndex

                ' -1 means no grid row is selected, and leaving here returns False.
                If CType(strSelIndex, Double) = -1 Then
                    Exit Function
                End If

                ' Update the settings table and display the data based on the Priority No.
                lngPriorityNumberIndex = GetDataGridBoundColumnIndexByName(SFSGrid, "PriorityNumber")
                'Fetching the text for the data grid by column index.
                strFirstPriorityVal = SFSGrid.SelectedItem.Cells(lngPriorityNumberIndex).Text.Trim()

                'If the cell value is blank, return false.
                If strFirstPriorityVal = "&nbsp;" OrElse strFirstPriorityVal = "" Then
                    ' A blank priority cannot be shifted, so the caller receives False and the
                    ' sort setting is left unchanged.
                    ff_UpdatePriorityNumber = False
                    Exit Function
                End If

                ' Moving to a later position: with priorities 1 to 4 at rows 0 to 3, moving row 1
                ' (priority 2) to 4 at dropdown index 3 sets row 1 to 4. The loop then runs i = 1
                ' to 2, giving row 2 the value 2 and row 3 the value 3, so each of those rows
                ' moves up one place.
                If CType(strFirstPriorityVal, Integer) < CType(ddPriorityNum.SelectedValue, Integer) Then
                    strSecondPriorityVal = SFSGrid.SelectedItem.Cells(lngPriorityNumberIndex).Text.Trim()
                    dt.Rows(strSelIndex).Item(1) = ddPriorityNum.SelectedValue

                    For i = strSelIndex To ddPriorityNum.SelectedIndex - 1 Step 1
                        strActConsVal = dt.Rows(i + 1).Item(1)
                        dt.Rows(i + 1).Item(1) = strSecondPriorityVal
                        strSecondPriorityVal = strActConsVal
                    Next


                Else
                    strSecondPriorityVal = strFirstPriorityVal

                    dt.Rows(strSelIndex).Item(1) = ddPriorityNum.SelectedValue

                    ' Moving to an earlier position: moving row 3 (priority 4) to 2 at dropdown
                    ' index 1 sets row 3 to 2. The loop runs i = 2 down to 1, giving row 2 the
                    ' value 4 and row 1 the value 3, so the rows in between each move down one
                    ' place.
                    For i = strSelIndex - 1 To ddPriorityNum.SelectedIndex Step -1

                        strActConsVal = dt.Rows(i).Item(1)
                        dt.Rows(i).Item(1) = strSecondPriorityVal
                        strSecondPriorityVal = strActConsVal
                    Next
                End If
                ' Only the changed PriorityNumber values are written back. Any exception is caught
                ' and returns False, so no sort setting is written.
                dtad.Update(dt)

                Return True

            Catch ex As Exception
                Return False

            Finally
                dtad = Nothing
                dt = Nothing
                cmb = Nothing
            End Try
        End If

    End Function

End Class
