Imports System
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WebSuite.BaseClass

Partial Public Class Estimate
    Inherits BasePage
    ''' <summary>
    ''' Saves edits to the expense row selected in GridExpense by building one UPDATE against
    ''' BudgetExpense. It checks the form in this order: an expense ID or group is required, blank
    ''' numbers become zero, then the custom fields are validated. It then picks the date literal
    ''' for the provider, runs the statement and writes a "Modify" entry to the event log. Any
    ''' failed check exits before the database is touched.
    ''' </summary>
    Private Sub fp_UpdateExpenseActivity()
        Dim strBEID As String
        Dim strSQL As String = ""
        Dim strMessage As String
        Dim strDateNow As String

        ' The row key comes from the first cell of the selected grid item. It is passed through
        ' gf_IsGuidMalformed before it is used inside the braces of the WHERE clause below.
        strBEID = mdlGProc.gf_IsGuidMalformed(GridExpense.SelectedItem.Cells(0).Text)

        ' At least one of the typed expense ID or the dropdown group must be present. If both are
        ' empty, the user gets an alert and nothing is saved.
        If txtExp.Text = "" And ddXGID.SelectedValue = "" Then
            strMessage = "You must enter a value for " & Session("EC_CustomLabel") & " ID."
            ' The alert is sent as a client script block under the key "Alert Message". ASP.NET
            ' registers a given type and key pair only once per page, so only the first alert of a
            ' request is emitted.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & strMessage & "'); </script>")
            Exit Sub
        End If

        ' Each empty numeric box is set to zero so that gf_ConvertNumToUSDecimal always gets
        ' digits. Without this, the SQL would get an empty value between commas. The zero is also
        ' written back to the box, so the user sees 0 after the postback.
        If txtUnit.Text = "" Then
            txtUnit.Text = 0
        End If
        If txtCost.Text = "" Then
            txtCost.Text = 0
        End If
        If txtMU.Text = "" Then
            txtMU.Text = 0
        End If
        If txtTax1.Text = "" Then
            txtTax1.Text = 0
        End If
        If txtTax2.Text = "" Then
            txtTax2.Text = 0
        End If
        If txtTax3.Text = "" Then
            txtTax3.Text = 0
        End If

        ' The three Other boxes are checked against the expense field types kept in ViewState. A
        ' False result leaves the method before any SQL is built.
        If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateExpense"), ViewState("Other2TypeEstimateExpense"), ViewState("Other3TypeEstimateExpense"), Me.Page, False) = False Then Exit Sub

        strDateNow = ""

        ' The date literal depends on the provider. For "SQL" the value is wrapped in single
        ' quotes; for any other provider it is wrapped in # signs, the OLE DB/Access date form.
        ' For example, the same MakeUSDATE text becomes '…' in one case and #…# in the other.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strDateNow = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
        Else
            strDateNow = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
        End If

        ' The two statements differ only in PercentComplete. When the Done box is blank, that
        ' column is left out, so its stored value stays as it was. In text values a single quote
        ' is doubled, so 6' pipe is stored as '6'' pipe'. In the Other fields quotes are removed,
        ' so the same text becomes '6 pipe'.
        If txtDone.Text.Trim() = "" Then
            strSQL = "UPDATE BudgetExpense SET " &
                "ExpID='" & txtExp.Text.Trim().Replace("'", "''") & "'," &
                "XGID='" & ddXGID.SelectedValue.Replace("'", "''") & "'," &
                "BEDescription='" & txtDesc.Text.Replace("'", "''") & "'," &
                "BEUnits=" & gf_ConvertNumToUSDecimal(txtUnit.Text) & "," &
                "BEAmt=" & gf_ConvertNumToUSDecimal(txtCost.Text) & "," &
                "BEMarkup=" & gf_ConvertNumToUSDecimal(txtMU.Text) & "," &
                "BETax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & "," &
                "BETax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & "," &
                "BETax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & "," &
                "Other1='" & TxtOther1.Text.Replace("'", "") & "'," &
                "Other2='" & TxtOther2.Text.Replace("'", "") & "'," &
                "Other3='" & TxtOther3.Text.Replace("'", "") & "'," &
                "BEMemo='" & gf_CleanString(txtEstimateItemMemo.Text.Trim()) & "'," &
                "LastUpdated=" & strDateNow &
                " WHERE BEID ='{" & strBEID & "}'"
        Else
            strSQL = "UPDATE BudgetExpense SET " &
                "ExpID='" & txtExp.Text.Trim().Replace("'", "''") & "'," &
                "XGID='" & ddXGID.SelectedValue.Replace("'", "''") & "'," &
                "BEDescription='" & txtDesc.Text.Replace("'", "''") & "'," &
                "BEUnits=" & gf_ConvertNumToUSDecimal(txtUnit.Text) & "," &
                "BEAmt=" & gf_ConvertNumToUSDecimal(txtCost.Text) & "," &
                "BEMarkup=" & gf_ConvertNumToUSDecimal(txtMU.Text) & "," &
                "BETax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & "," &
                "BETax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & "," &
                "BETax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & "," &
                "Other1='" & TxtOther1.Text.Replace("'", "") & "'," &
                "Other2='" & TxtOther2.Text.Replace("'", "") & "'," &
                "Other3='" & TxtOther3.Text.Replace("'", "") & "'," &
                "PercentComplete=" & gf_ConvertNumToUSDecimal(txtDone.Text) & "," &
                "BEMemo='" & gf_CleanString(txtEstimateItemMemo.Text.Trim()) & "'," &
                "LastUpdated=" & strDateNow &
                " WHERE BEID ='{" & strBEID & "}'"
        End If

        ' The update runs on the connection held in Session("cnGlobal"). It is not wrapped in Try
        ' here, so an error passes to the caller before the log entry below is written.
        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

        ' The log entry is keyed by the estimate chosen in ddEstimateId, not by the expense row
        ' ID.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "Modify", ddEstimateId.SelectedValue)
    End Sub


    ''' <summary>
    ''' The order matters: fp_CancelEst runs first, then fp_AddActivity reads
    ''' Session("EstimateMode") to decide whether to blank the form, and only then is the grid
    ''' hidden.
    ''' </summary>
    Private Sub lnkAddNewAct_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        fp_CancelEst()
        fp_AddActivity()
        HideControls("Hide Grid")
    End Sub
    ''' <summary>
    ''' Puts the page into new-activity mode. fp_SaveActivityExpense later reads
    ''' Session("EstimateMode") = "New Activity" to choose the BudgetActivity INSERT path.
    ''' </summary>
    Private Sub fp_AddActivity()

        ' The entry boxes are cleared only when no mode is active. If a mode is already set,
        ' whatever the user typed stays in place.
        If Session("EstimateMode") = "" Then

            txtact.Text = ""
            txtDesc.Text = ""
            txtHrs.Text = ""
            txtRate.Text = ""
            txtDone.Text = ""
            txtEstimateItemMemo.Text = ""
            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""
        End If


        ' Only the service grid is shown, which matches the activity entry being prepared.
        gridService.Visible = True
        GridExpense.Visible = False
        lnkCancel.Enabled = True
        Session("EstimateMode") = "New Activity"
        ' Save follows the user's update right in Session("AllowUpdate_Estimate"). The next line
        ' turns it off again when the estimate is marked approved and the user may not change
        ' approved estimates.
        lnkSave.Enabled = Session("AllowUpdate_Estimate")
        If Session("chkApproveEstimateChkd") = True And Session("AllowUpdateApproved_Estimate") = False Then lnkSave.Enabled = False
        fp_ShowHideControls()
        fp_FillServiceGrid()
    End Sub

    Private Sub lnkAddNewExp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        fp_CancelEst()
        fp_AddExpense()
        HideControls("Hide Grid")
    End Sub
    ''' <summary>
    ''' Works like fp_AddActivity but for expenses. It clears the expense boxes, shows GridExpense
    ''' and sets the mode to "New Expense" for fp_SaveActivityExpense.
    ''' </summary>
    Private Sub fp_AddExpense()
        ' As with activities, the fields are reset only when the mode is empty, so values already
        ' typed survive.
        If Session("EstimateMode") = "" Then

            txtExp.Text = ""
            txtDesc.Text = ""
            txtUnit.Text = ""
            txtCost.Text = ""
            txtMU.Text = ""
            txtTax1.Text = ""
            txtTax2.Text = ""
            txtTax3.Text = ""
            txtEstimateItemMemo.Text = ""

            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""
        End If


        gridService.Visible = False
        GridExpense.Visible = True
        lnkCancel.Enabled = True
        ' This mode value is what routes the next save to the BudgetExpense INSERT branch.
        Session("EstimateMode") = "New Expense"
        lnkSave.Enabled = Session("AllowUpdate_Estimate")
        If Session("chkApproveEstimateChkd") = True And Session("AllowUpdateApproved_Estimate") = False Then lnkSave.Enabled = False
        fp_ShowHideControls()
        fp_FillExpenseGrid()
    End Sub

    ''' <summary>
    ''' Handles Save by delegating to fp_SaveActivityExpense, then turning the new row into an edit
    ''' target.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The mode is read before the save because fp_SaveActivityExpense clears
        ' Session("EstimateMode") when it reaches its end.
        Dim strMode As String = Session("EstimateMode")
        fp_SaveActivityExpense()
        ' A non-empty mode here means the save left early, through a validation alert or a failed
        ' insert. The method then stops, so Save stays enabled and the user can correct the form
        ' and retry.
        If Session("EstimateMode") <> "" Then Exit Sub
        lnkSave.Enabled = False
        ' After a save, Save is turned off and Update follows the user's update right.
        lnkUpdate.Enabled = Session("AllowUpdate_Estimate")
        ' Any captured mode other than "New Activity" switches to "Edit Expense". That includes
        ' the case where no estimate was selected, because that path also clears the mode.
        If strMode = "New Activity" Then
            Session("EstimateMode") = "Edit Activity"
        Else
            Session("EstimateMode") = "Edit Expense"
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new activity or expense line for the selected estimate. Session("EstimateMode")
    ''' decides which. On success it stores the new key in Session, logs it, refreshes both grids
    ''' and the total, and clears the mode. Validation failures and insert errors exit early and
    ''' leave the mode set.
    ''' </summary>
    Private Sub fp_SaveActivityExpense()
        Dim strSQL As String
        Dim flag As Short
        Dim strMessage As String
        Dim strDateNow As String
        Dim iAmt As Double

        ' No line can be added without a selected estimate. In that case only the alert in the
        ' Else branch runs, and the method still falls through to the grid refresh and mode reset.
        If ddEstimateId.SelectedValue <> "" Then

            ' The timestamp is the current local time converted to UTC. It is then wrapped as '…'
            ' for the SQL provider or #…# for any other provider.
            strDateNow = MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
            If Session("gs_DataProvider").toUpper() = "SQL" Then
                strDateNow = "'" & strDateNow & "'"
            Else
                strDateNow = "#" & strDateNow & "#"
            End If

            If Session("EstimateMode") = "New Activity" Then
                ' An activity needs either a typed activity ID or a group from ddAGID.
                If txtact.Text = "" And ddAGID.SelectedValue = "" Then
                    strMessage = "You must enter a value for " & Session("Activity_CustomLabel") & "ID. "
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & strMessage & "'); </script>")
                    Exit Sub
                End If

                ' The approval box is stored as IsLocked using the VB boolean values: checked
                ' gives -1 (True), unchecked gives 0.
                If chkApprove.Checked = True Then
                    flag = -1
                Else
                    flag = 0
                End If

                ' A blank misc amount becomes 0, so the numeric conversion in the header UPDATE
                ' gets digits.
                If txtMiscAmt.Text = "" Then
                    txtMiscAmt.Text = 0
                End If
                strSQL = ""
                ' Before inserting the activity, the estimate header in Budget is updated with the
                ' description, creator, status, lock flag and misc amount. Only the activity path
                ' does this.
                strSQL = "UPDATE Budget SET " &
                "BudgetGroupDesc='" & txEstimateDesc.Text.Replace("'", "''") & "'," &
                "EmployeeID ='" & txtcreatedby.Text.Trim().Replace("'", "''") & "'," &
                "Status='" & ddStatus.SelectedValue.Replace("'", "''") & "'," &
                "IsLocked =" & flag & "," &
                "BudgetMiscAmt =" & gf_ConvertNumToUSDecimal(txtMiscAmt.Text) &
                   " WHERE BudgetID ='" & ddEstimateId.SelectedValue.Replace("'", "''") & "'"

                ' Any exception from the header update is caught and dropped, so the activity
                ' insert goes ahead whatever happened to the header.
                Try
                    gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                Catch ex As Exception
                End Try

                ' The custom fields are validated after the header update. A failure here exits
                ' with the header already written and the activity not inserted.
                If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateActivity"), ViewState("Other2TypeEstimateActivity"), ViewState("Other3TypeEstimateActivity"), Me.Page, False) = False Then Exit Sub

                ' A new GUID is made on each save. It is stored in braces as BAID and kept for
                ' Session("BAID").
                Dim strNewCode As String = System.Guid.NewGuid().ToString()

                Try
                    ' Leaving Done blank drops PercentComplete from both the column list and the
                    ' values list. The two lists must stay the same length and in the same order.
                    If txtDone.Text.Trim() = "" Then
                        strSQL = "INSERT INTO BudgetActivity(" &
                            "BAID," &
                            "BudgetID," &
                            "ActivityID," &
                            "AGID," &
                            "BADescription," &
                            "BAHours," &
                            "BARate," &
                            "Other1," &
                            "Other2," &
                            "Other3," &
                            "LastUpdated," &
                            "BAMemo" &
                            ") values('{" & strNewCode & "}','" &
                            ddEstimateId.SelectedValue.Replace("'", "''") & "','" &
                            txtact.Text.Replace("'", "''") & "','" &
                            ddAGID.SelectedValue.Replace("'", "''") & "','" &
                            txtDesc.Text.Replace("'", "''") & "'," &
                             gf_ConvertNumToUSDecimal(txtHrs.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtRate.Text) & ",'" &
                             TxtOther1.Text.Replace("'", "") & "','" &
                             TxtOther2.Text.Replace("'", "") & "','" &
                             TxtOther3.Text.Replace("'", "") & "'," &
                            strDateNow & ",'" &
                            IIf(txtEstimateItemMemo.Text.Trim() = "", System.DBNull.Value, txtEstimateItemMemo.Text.Trim().Replace("'", "''")) &
                            "')"
                    Else
                        strSQL = "INSERT INTO BudgetActivity(" &
                            "BAID," &
                            "BudgetID," &
                            "ActivityID," &
                            "AGID," &
                            "BADescription," &
                            "BAHours," &
                            "BARate," &
                            "Other1," &
                            "Other2," &
                            "Other3," &
                            "LastUpdated," &
                            "PercentComplete," &
                            "BAMemo" &
                            ") values('{" & strNewCode & "}','" &
                            ddEstimateId.SelectedValue.Replace("'", "''") & "','" &
                            txtact.Text.Replace("'", "''") & "','" &
                            ddAGID.SelectedValue.Replace("'", "''") & "','" &
                            txtDesc.Text.Replace("'", "''") & "'," &
                             gf_ConvertNumToUSDecimal(txtHrs.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtRate.Text) & ",'" &
                             TxtOther1.Text.Replace("'", "") & "','" &
                             TxtOther2.Text.Replace("'", "") & "','" &
                             TxtOther3.Text.Replace("'", "") & "'," &
                            strDateNow & "," &
                             gf_ConvertNumToUSDecimal(txtDone.Text) & ",'" &
                            IIf(txtEstimateItemMemo.Text.Trim() = "", System.DBNull.Value, txtEstimateItemMemo.Text.Trim().Replace("'", "''")) &
                            "')"
                    End If

                    ' The new key is saved to Session only after the INSERT succeeds, so a failed
                    ' insert leaves the previous Session("BAID") unchanged.
                    gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                    Session("BAID") = strNewCode

                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "New", ddEstimateId.SelectedValue)
                Catch ex As Exception
                    ' An insert error shows a generic message and exits. This skips the refresh
                    ' and the mode reset, which lnkSave_Click treats as a failed save.
                    strMessage = "Unable to save " & Session("Activity_CustomLabel") & "."
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & strMessage & "'); </script>")
                    Exit Sub
                Finally
                End Try
            ElseIf Session("EstimateMode") = "New Expense" Then
                ' An expense needs either a typed expense ID or a group from ddXGID.
                If txtExp.Text = "" And ddXGID.SelectedValue = "" Then
                    strMessage = "You must enter a value for " & Session("EC_CustomLabel") & "ID."
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & strMessage & "'); </script>")
                    Exit Sub
                End If

                ' A new brace-wrapped GUID becomes BEID and, on success, Session("BEID").
                Dim strNewCode As String = System.Guid.NewGuid().ToString()

                Try
                    ' Blank numeric boxes become 0 here, inside the Try, the same way as in
                    ' fp_UpdateExpenseActivity.
                    If txtUnit.Text = "" Then
                        txtUnit.Text = 0
                    End If
                    If txtCost.Text = "" Then
                        txtCost.Text = 0
                    End If
                    If txtMU.Text = "" Then
                        txtMU.Text = 0
                    End If
                    If txtTax1.Text = "" Then
                        txtTax1.Text = 0
                    End If
                    If txtTax2.Text = "" Then
                        txtTax2.Text = 0
                    End If
                    If txtTax3.Text = "" Then
                        txtTax3.Text = 0
                    End If

                    ' Exiting inside the Try still runs the empty Finally. No insert happens and
                    ' the mode stays set.
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateExpense"), ViewState("Other2TypeEstimateExpense"), ViewState("Other3TypeEstimateExpense"), Me.Page, False) = False Then Exit Sub
                    Dim TempSQL As String = ""
                    ' As for activities, PercentComplete appears in the column and value lists
                    ' only when Done has text.
                    If txtDone.Text.Trim() = "" Then
                        TempSQL = "INSERT INTO BudgetExpense(" &
                            "BEID," &
                            "BudgetID," &
                            "ExpID," &
                            "XGID," &
                            "BEDescription," &
                            "BEUnits," &
                            "BEAmt," &
                            "BEMarkup," &
                            "BETax1_Rate," &
                            "BETax2_Rate," &
                            "BETax3_Rate," &
                            "Other1," &
                            "Other2," &
                            "Other3," &
                            "LastUpdated," &
                            "BEMemo" &
                            ") values('{" & strNewCode & "}','" &
                            ddEstimateId.SelectedValue.Replace("'", "''") & "','" &
                            txtExp.Text.Trim().Replace("'", "''") & "','" &
                            ddXGID.SelectedValue.Replace("'", "''") & "','" &
                            txtDesc.Text.Replace("'", "''") & "'," &
                             gf_ConvertNumToUSDecimal(txtUnit.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtCost.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtMU.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtTax1.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtTax2.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtTax3.Text) & ",'" &
                             TxtOther1.Text.Replace("'", "") & "','" &
                             TxtOther2.Text.Replace("'", "") & "','" &
                             TxtOther3.Text.Replace("'", "") & "'," &
                            strDateNow & ",'" &
                            IIf(txtEstimateItemMemo.Text.Trim() = "", System.DBNull.Value, txtEstimateItemMemo.Text.Trim().Replace("'", "''")) &
                            "')"
                    Else
                        TempSQL = "INSERT INTO BudgetExpense(" &
                            "BEID," &
                            "BudgetID," &
                            "ExpID," &
                            "XGID," &
                            "BEDescription," &
                            "BEUnits," &
                            "BEAmt," &
                            "BEMarkup," &
                            "BETax1_Rate," &
                            "BETax2_Rate," &
                            "BETax3_Rate," &
                            "Other1," &
                            "Other2," &
                            "Other3," &
                            "LastUpdated," &
                            "PercentComplete," &
                            "BEMemo" &
                            ") values('{" & strNewCode & "}','" &
                            ddEstimateId.SelectedValue.Replace("'", "''") & "','" &
                            txtExp.Text.Trim().Replace("'", "''") & "','" &
                            ddXGID.SelectedValue.Replace("'", "''") & "','" &
                            txtDesc.Text.Replace("'", "''") & "'," &
                             gf_ConvertNumToUSDecimal(txtUnit.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtCost.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtMU.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtTax1.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtTax2.Text) & "," &
                             gf_ConvertNumToUSDecimal(txtTax3.Text) & ",'" &
                             TxtOther1.Text.Replace("'", "") & "','" &
                             TxtOther2.Text.Replace("'", "") & "','" &
                             TxtOther3.Text.Replace("'", "") & "'," &
                             strDateNow & "," &
                             gf_ConvertNumToUSDecimal(txtDone.Text) & ",'" &
                            IIf(txtEstimateItemMemo.Text.Trim() = "", System.DBNull.Value, txtEstimateItemMemo.Text.Trim().Replace("'", "''")) &
                            "')"
                    End If

                    ' The statement is built in TempSQL and run only once it is complete.
                    ' Session("BEID") is set only after the INSERT succeeds.
                    gf_ExecuteQuery(Session("cnGlobal"), TempSQL)
                    Session("BEID") = strNewCode

                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "New", ddEstimateId.SelectedValue)
                Catch ex As Exception
                    ' An insert failure alerts with the expense label and exits without refreshing
                    ' the grids or clearing the mode.
                    strMessage = "Unable to save " & Session("EC_CustomLabel") & "."
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & strMessage & "'); </script>")
                    Exit Sub
                Finally

                End Try
            End If

        Else
            ' This message is shown whenever no estimate is selected, whatever the mode.
            strMessage = "You can not add " & Session("Activity_CustomLabel") & " without " & Session("Estimate_CustomLabel") & "ID"
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & strMessage & "'); </script>")
        End If

        ' Both grids go back to their first page with no row selected before they are refilled.
        gridService.CurrentPageIndex = 0
        gridService.SelectedIndex = -1
        fp_FillServiceGrid()
        GridExpense.CurrentPageIndex = 0
        GridExpense.SelectedIndex = -1
        fp_FillExpenseGrid()

        ' The total is summed from totalLab, totalMisc and totalExp after both refills. For
        ' example, 100 + 25.5 + 40 gives 165.5.
        iAmt = totalLab + totalMisc + totalExp
        ' FormatCurrency uses gs_DecimalPlacesForAmounts digits. With 2 places, 165.5 is shown as
        ' 165.50 with the current culture's currency symbol.
        txtTotal.Text = FormatCurrency(iAmt, gs_DecimalPlacesForAmounts)
        lnkSave.Enabled = False
        ' Clearing the mode here is how lnkSave_Click tells that the save reached the end.
        Session("EstimateMode") = ""
    End Sub
End Class
