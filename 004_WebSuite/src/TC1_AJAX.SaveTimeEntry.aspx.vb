#Region "Imports"
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64.BQAccessControl2015_DataAccess

#End Region

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region "Private Methods"
    ''' <summary>
    ''' Checks the entered date and hours against session settings, then builds a
    ''' BQWS_TimeEntry.TimeEntry from the form controls and lookup tables, inserts it, and registers
    ''' a client script with the outcome. Every validation stop returns False before InsertTimeEntry
    ''' runs. pIsQuickAdd chooses the quick-add date box, the memo fallback, where the taxes come
    ''' from and where the Other fields come from.
    ''' </summary>
    Private Function saveTimeEntry(Optional ByVal pIsQuickAdd As Boolean = False) As Boolean
        Dim strDesc As String

        'Modified for 8 digit year handling 099641
        Dim strCurrentDate As String = ""

        '***
        'FROM TCQUICKADD.ASPX.VB: SETS THE DATE THAT WILL BE PASSED TO THE DB
        'INTO THE VARIABLE [strDate]
        'INCLUDED 8-DIGIT YEAR
        '***
        If pIsQuickAdd = False Then
            ' A normal save reads txtTEDate and quick add reads txtQEDate. The text is later
            ' parsed with CDate, so text that is not a date raises a conversion exception instead
            ' of returning False.
            strCurrentDate = txtTEDate.Text.Trim()
        Else
            strCurrentDate = txtQEDate.Text.Trim()
        End If

        'Prevent Posting the time if TE Date is held in Closing period
        If CDate(strCurrentDate) <= Session("gs_ClosingDate") Then
            ' Entries dated on or before gs_ClosingDate are refused before any other check, so the
            ' day-range and hours rules are never reached for them.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Time Entries with date prior to the closing date are not permitted.'); </script>")
            Return False
        End If

        Dim intcount As Integer = 0
        ' intcount is today minus the entry date in whole days, because ToShortDateString drops
        ' the time. It is positive for past dates and negative for future ones. For example, an
        ' entry from 3 days ago gives 3, and one dated 2 days ahead gives -2.
        intcount = DateDiff(DateInterval.Day, CDate(strCurrentDate), CDate(Now.ToShortDateString))
        '=====================================================

        Dim intTEDAYSOLD As Integer
        Dim intTEDAYSADVANCED As Integer

        ' The older and advance day limits apply only while giTEAdjustDateBeyondSystemSettings is
        ' False. Otherwise any date after the closing date passes.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            intTEDAYSOLD = CInt(Session("DATE_ENT_OLDER"))
            intTEDAYSADVANCED = CInt(Session("DATE_ENT_GREATER"))

            ' Case 0, today, always passes. For example, with DATE_ENT_OLDER 30, an entry 31 days
            ' old gives 31 > 30 and is refused, and one exactly 30 days old is accepted.
            Select Case intcount
                Case 0
                Case Is > 0
                    If intcount > intTEDAYSOLD Then
                        Dim strAlert As String = "Your security settings restrict you from recording a time entry "
                        strAlert &= "that is more than " & intTEDAYSOLD & " days old."

                        'Added .alert1 id to make sure that another one cannot be queued up.  If it is, we need to 
                        'display the alert.
                        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & strAlert & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    ' For future dates the count is negated before it is compared. With
                    ' DATE_ENT_GREATER 7, an entry 8 days ahead gives intcount -8; 8 > 7, so it is
                    ' refused.
                    If -intcount > intTEDAYSADVANCED Then
                        Dim strAlert As String = "Your security settings restrict you from recording a time entry "
                        strAlert &= "that is more than " & intTEDAYSADVANCED & " days in advance."

                        'Added .alert1 id to make sure that another one cannot be queued up.  If it is, we need to 
                        'display the alert.
                        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & strAlert & "') </script>")
                        Return False
                    End If
            End Select

        End If
        'R15 ADDED START

        If (txtaHours.Text.Trim = "") Then
            ' Blank hours become 0, so the CDbl conversions below never see empty text. It also
            ' means the later steps that copy one hours box into the other when it is empty find
            ' both boxes filled.
            txtaHours.Text = 0
        End If
        If (txtTEHours.Text.Trim = "") Then
            txtTEHours.Text = 0
        End If

        If HttpContext.Current.Session("cultureSetting") IsNot Nothing Then
            If HttpContext.Current.Session("cultureSetting").ToString.ToUpper = "FINLAND" Then 'check web.config
                ' For the FINLAND culture setting, the point is swapped for a comma in both boxes
                ' before any CDbl call. CDbl parses using the current culture.
                txtTEHours.Text = txtTEHours.Text.Replace(".", ",")
                txtaHours.Text = txtaHours.Text.Replace(".", ",")
            End If
        End If

        ' Negative hours in either box are refused unless AllowNegTE is True. VB's And and Or do
        ' not short-circuit, so both CDbl conversions run whatever AllowNegTE holds.
        If Session("AllowNegTE") = False And ( _
            (CDbl(txtaHours.Text.Trim) < 0) Or (CDbl(txtTEHours.Text.Trim) < 0) _
            ) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Negative Time Entry is not allowed.'); </script>")
            Return (False)
        End If

        If txtaHours.Text = ("") Then txtaHours.Text = txtTEHours.Text
        If txtTEHours.Text = ("") Then txtTEHours.Text = txtaHours.Text

        'R15 ADDED END

        Dim strEmpID As String
        Dim strEmpID2 As String
        Dim strActivityG As String
        Dim flgSaved As Boolean
        Dim intMemoReq As Integer

        strEmpID = String.Empty
        strEmpID2 = String.Empty
        strActivityG = txtActivity.Text

        ' The four leave-type activity IDs are reread on every save and cached in session for the
        ' comparison just below.
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        '*****7.0.588
        'IF activity eq VAC, SICK, HOL, COMP, don't evaluate OT Rates.  Get straight time rate, no OT rate should be evaluated.
        If ((strActivityG = Session("gs_DefaultGENVAC") Or strActivityG = Session("gs_DefaultGENSICK") Or _
            strActivityG = Session("gs_DefaultGENHOL") Or strActivityG = Session("gs_DefaultGENCOMP")) _
            And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True) Then
            ' Overtime rates are ignored only when the activity equals one of those four IDs and
            ' the session flag is already True. Setting the session flag again leaves it as it
            ' was.
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            ' For any other activity only the page-level flag is cleared; the session flag keeps
            ' its value.
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        ' A checked OT box overrides both branches and keeps overtime evaluation on.
        If chkOT.Checked = True Then IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        '**** 7.0.588
        Dim myTEntry As BQWS_TimeEntry.TimeEntry
        ' The provider JET selects the Access database type, and any other provider value is
        ' treated as SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            myTEntry = New BQWS_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            myTEntry = New BQWS_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        myTEntry.AllowOverTime = Session("gi_TEAllow_OT")
        myTEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        myTEntry.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly

        ' Each lookup table is loaded with single quotes in the ID doubled. Later steps read
        ' Rows(0) of the activity and project tables without checking the count, so both IDs must
        ' exist.
        myTEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Activity WHERE ActivityID='" & Replace(txtActivity.Text, "'", "''") & "'", 0, 10, 10, False)

        ' View indexes 0 and 2 treat txtEmpProj as the employee and txtEmpProj2 as the project,
        ' and every other index swaps them. Either way, strEmpID ends up as the employee ID and
        ' strEmpID2 as the project ID.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            myTEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj.Text, "'", "''") & "'", 0, 10, 10, False)
            myTEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Replace(txtEmpProj2.Text, "'", "''") & "'", 0, 10, 10, False)


            strEmpID = txtEmpProj.Text.Trim
            strEmpID2 = txtEmpProj2.Text.Trim

        Else
            myTEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj2.Text, "'", "''") & "'", 0, 10, 10, False)
            myTEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Replace(txtEmpProj.Text, "'", "''") & "'", 0, 10, 10, False)


            strEmpID = txtEmpProj2.Text.Trim
            strEmpID2 = txtEmpProj.Text.Trim

        End If

        myTEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL


        'Check to see if a Memo is required for this time entry
        '1) Check for a Memo Requirement for the selected project
        intMemoReq = Val(myTEntry.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & Replace(strEmpID2, "'", "''") & "'") & "")
        ' intMemoReq is the largest TEMemoRequired for the project, and Val turns a null result
        ' into 0. Any non-zero value requires a memo. An empty memo is filled from the activity's
        ' AC_Memo first, then for quick add from the current date and time. Otherwise the save
        ' stops.
        If intMemoReq Then
            If txtTEMemo.Text.Trim = "" Then
                '2)  If none then check the activity for a default text memo
                If (myTEntry.ActivityTable.Rows(0).Item("AC_Memo") & "") <> "" Then
                    'If text is available transfer to the memo text box
                    txtTEMemo.Text = CRTF2Text(myTEntry.ActivityTable.Rows(0).Item("AC_Memo").ToString)
                ElseIf pIsQuickAdd Then
                    If txtTEMemo.Text = "" Then
                        'Used current date for default memo in quick add grid
                        txtTEMemo.Text = Date.Now.ToString
                    End If
                Else
                    ' Only a normal save whose activity has no default memo ends here. This path
                    ' reports through Alert.Show instead of a registered script block.
                    Alert.Show("Memo is a required field.", "", False, "", Page.Title)
                    Return False
                End If
            End If
        End If

        'Check for Budget Restriction Here
        '//------------------------------------------------------------------------
        '// Checks to see if the employee is allowed to record time against the project
        '//------------------------------------------------------------------------
        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "2" Then
            ' The budget check runs only when txtEmpProj holds the employee, at index 0 or 2. The
            ' string literals are converted to numbers for the comparison. When the project
            ' restricts time to budget employees and has a BudgetID, the employee must be in
            ' BudgetActivity, either directly or through an employee group.
            Dim strBudgetID As String
            Dim intBudgetRestrictByEmp As Short
            Dim strSQLEmp As String
            Dim dataReader As IDataReader = Nothing

            strBudgetID = myTEntry.ProjectTable.Rows(0).Item("BudgetID") & ""
            ' intBudgetRestrictByEmp is a Short, and True converts to -1 when compared with it. So
            ' only a stored value of -1 turns the restriction on, and null leaves it at 0.
            If Not IsDBNull(myTEntry.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly")) Then intBudgetRestrictByEmp = (myTEntry.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & "")
            'The next line sets the var. for the employeeID passed into the function
            If intBudgetRestrictByEmp = True And Not (strBudgetID = "") Then
                strSQLEmp = "SELECT EmployeeID FROM BudgetActivity WHERE "
                strSQLEmp &= "BudgetID = '" & Replace(strBudgetID, "'", "''") & "' AND "
                ' The employee is taken from myTEntry.EmployeeID, not from strEmpID.
                strSQLEmp &= "EmployeeID = '" & Replace(myTEntry.EmployeeID, "'", "''") & "';"

                Try
                    dataReader = gf_ExecuteReader(strSQLEmp, Session("cnGlobal"))

                    ' A direct BudgetActivity row for the employee allows the save. Otherwise the
                    ' reader is closed and the employee-group join is tried.
                    If dataReader.Read Then
                        gp_CloseReader(dataReader)
                    Else
                        gp_CloseReader(dataReader)
                        strSQLEmp = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                        strSQLEmp &= "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                        strSQLEmp &= "((BudgetActivity.BudgetID = '" & Replace(strBudgetID, "'", "''") & "') AND "
                        strSQLEmp &= "(EmployeeGroupDetail.EmployeeID = '" & Replace(myTEntry.EmployeeID, "'", "''") & "'));"
                        dataReader = gf_ExecuteReader(strSQLEmp, Session("cnGlobal"))

                        If dataReader.Read Then
                        Else
                            'Else "You are not allowed to record time against this Project
                            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "BudgetMessage", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & "You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted." & "') </script>")
                            Return False
                        End If
                        gp_CloseReader(dataReader)
                    End If
                Catch ex As Exception

                Finally
                    ' This runs on every exit from the Try, including the early return, so the
                    ' reader is always closed. An exception in either query is caught by the empty
                    ' Catch, and the save carries on as if allowed.
                    gp_CloseReader(dataReader)
                End Try
            End If
        End If

        If (Session("gi_TEAllowDescriptionEdit") = True) Then
            'Make sure that the max length of description is 100.
            If txtTEDescription.Text <> String.Empty Then
                ' Only when description editing is allowed is the text passed on, cut to its first
                ' 100 characters.
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            myTEntry.Description = txtTEDescription.Text
        End If

        myTEntry.GeneralTimeEntry = New BQWS_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))

        myTEntry.GetCorrectRates = New BQWS_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))
        myTEntry.IsOverTime = chkOT.Checked
        ' CType of a Boolean to Integer gives -1 for True and 0 for False, so a checked box stores
        ' -1.
        myTEntry.ExtraWork = CType(chkXtra.Checked, Integer)

        ' With the Billable box disabled, billable starts from the activity's ActivityBillable and
        ' may be overridden by a control flag. Employee control applies unless
        ' giTE_SkipEmployeeControl is set. In that case project control applies unless the
        ' project's ProjectControlOff is -1. An empty flag keeps the activity value.
        If chkBillable.Enabled = False Then
            Dim strControlBillableFlag As String = ""
            If Not (myTEntry.ActivityTable Is Nothing) Then
                myTEntry.Billable = CInt(myTEntry.ActivityTable.Rows(0).Item("ActivityBillable"))
            End If
            ' Select(...)(0) requires the project to be in ProjectTable. An empty result raises an
            ' index exception.
            Dim strControlNotBillProjectControl As String = (myTEntry.ProjectTable.Select("ProjectID='" & Replace(strEmpID2, "'", "''") & "'")(0).Item("ProjectControlOff") & "")

            If Session("giTE_SkipEmployeeControl") = False Then
                strControlBillableFlag = gf_GetControlBillableFlag("EMPLOYEECONTROL", strEmpID, strActivityG, 2)
            ElseIf strControlNotBillProjectControl <> "-1" Then
                strControlBillableFlag = gf_GetControlBillableFlag("PROJECTCONTROL", strEmpID2, strActivityG, 2)
            End If

            If Not (strControlBillableFlag = "") Then
                myTEntry.Billable = CInt(strControlBillableFlag)
            End If
        Else
            ' When the box is enabled, its state wins: -1 if checked, 0 if not.
            myTEntry.Billable = CType(chkBillable.Checked, Integer)
        End If

        'IF NOT QUICK ADD: SINGLE DAY GRID OR DAY SUMMARY
        If pIsQuickAdd = False Then
            ' On a normal save, each tax comes from its box when that box has text. An empty
            ' hidden box gives 0, and an empty visible box sends the constant 1234567890.
            myTEntry.UpdateTaxes = True

            If txtTETax1.Text <> "" Then

                myTEntry.Tax1 = CDbl(txtTETax1.Text)
            Else
                'for case tax is not visible
                If txtTETax1.Visible = False Then
                    myTEntry.Tax1 = 0
                Else
                    myTEntry.Tax1 = 1234567890

                End If

            End If

            If txtTETax2.Text <> "" Then

                myTEntry.Tax2 = CDbl(txtTETax2.Text)
            Else
                'for case tax is not visible
                If txtTETax2.Visible = False Then
                    myTEntry.Tax2 = 0
                Else
                    myTEntry.Tax2 = 1234567890

                End If
            End If

            If txtTETax3.Text <> "" Then

                myTEntry.Tax3 = CDbl(txtTETax3.Text)
            Else
                'for case tax is not visible
                If txtTETax3.Visible = False Then
                    myTEntry.Tax3 = 0
                Else
                    myTEntry.Tax3 = 1234567890

                End If
            End If

        Else
            'IF QUICK ADD
            'SET TAX TO DEFAULT FROM ACTIVITY TABLE 
            'OR SET TO 0 IF ISDBNULL

            If Not IsDBNull(myTEntry.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                ' Quick add takes each tax from the activity's Tax1_Rate to Tax3_Rate, and a null
                ' rate becomes 0.
                myTEntry.Tax1 = myTEntry.ActivityTable.Rows(0).Item("Tax1_Rate")
            Else
                myTEntry.Tax1 = 0
            End If

            If Not IsDBNull(myTEntry.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                myTEntry.Tax2 = myTEntry.ActivityTable.Rows(0).Item("Tax2_Rate")
            Else
                myTEntry.Tax2 = 0
            End If

            If Not IsDBNull(myTEntry.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                myTEntry.Tax3 = myTEntry.ActivityTable.Rows(0).Item("Tax3_Rate")
            Else
                myTEntry.Tax3 = 0
            End If


        End If


        ' SSTimeIncr defaults to "15" when the session has none.
        myTEntry.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))
        If ddStartTime.Visible = True Then
            If ddStartTime.SelectedItem.Text <> ("") Then
                ' Start and stop times are built from today's date plus the selected time text,
                ' not from the entry date. For example, "9:00 AM" becomes today at 9:00. An empty
                ' selection leaves Nothing.
                myTEntry.StartTime = CDate(((Now.ToShortDateString & " " & ddStartTime.SelectedItem.Text)).ToString)
            Else
                myTEntry.StartTime = Nothing
            End If

            If ddStopTime.SelectedItem.Text <> ("") Then
                myTEntry.StopTime = CDate(((Now.ToShortDateString & " " & ddStopTime.SelectedItem.Text)).ToString)
            Else
                myTEntry.StopTime = Nothing
            End If

            ' When this setting is true and the hours are positive, the stop time is recomputed as
            ' start plus hours, replacing the selected stop. For example, a 9:00 start with 2.5
            ' hours gives 11:30. Without a start time, the selected stop is kept.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") = True Then
                Dim doubletxtTEHours As Double = CDbl(txtTEHours.Text)

                If doubletxtTEHours > 0 Then
                    If Not myTEntry.StartTime Is Nothing Then
                        myTEntry.StopTime = myTEntry.StartTime.Value.AddHours(doubletxtTEHours)
                    End If
                End If
            End If

        Else
            myTEntry.StartTime = Nothing
            myTEntry.StopTime = Nothing
        End If

        ' Each rate is set only when its box has text. Otherwise myTEntry keeps the value it
        ' already held.
        If txtTEBillRate.Text <> "" Then myTEntry.BillRate = CDbl(txtTEBillRate.Text)
        If txtTECostRate.Text <> "" Then myTEntry.CostRate = CDbl(txtTECostRate.Text)

        '======================ACHIEVED HOURS FIELD
        If txtaHours.Text <> "" Then
            ' Both hours boxes are non-empty by now, so each Else branch only covers an empty box
            ' by copying the other one.
            myTEntry.aHours = CDbl(txtaHours.Text)
        Else
            myTEntry.aHours = CDbl(txtTEHours.Text)
        End If
        '========
        If txtTEHours.Text <> "" Then
            myTEntry.TEHours = CDbl(txtTEHours.Text)
        Else
            myTEntry.TEHours = CDbl(txtaHours.Text)

        End If

        '=====================================================


        If chkFlag1.Checked = True Then myTEntry.Flag1 = -1 Else myTEntry.Flag1 = 0
        ' Checked flags are stored as -1 and unchecked as 0, matching the Boolean-to-Integer
        ' convention used above.
        If chkFlag2.Checked = True Then myTEntry.Flag2 = -1 Else myTEntry.Flag2 = 0
        If chkFlag3.Checked = True Then myTEntry.Flag3 = -1 Else myTEntry.Flag3 = 0
        ' An empty MinTimeIncrement becomes "0.25". The value is treated as a US-format number and
        ' passed through gf_ConvertUSNumToGlobalDecimal before CDec.
        If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
        myTEntry.MinimumTimeIncrement = (CDec(gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement")))))
        'SW based property from checkbox
        myTEntry.IsApproved = CType(chkApproved.Checked, Integer)
        ' The approver is the current user ID in upper case, and IsApproved follows the checkbox
        ' as -1 or 0.
        myTEntry.ApprovedBy = UCase(Session("gs_UserID"))
        myTEntry.TEDate = CDate(("#" & strCurrentDate & "#"))
        myTEntry.FirstDayOfWeek = Session("FirstDayOfWeek")
        myTEntry.Memo = txtTEMemo.Text
        'Use memo from timeentry transferred to journal
        If chkMemoOnJournal.Checked = False Then
            myTEntry.ShowMemoOnJournal = False
        Else
            myTEntry.ShowMemoOnJournal = True
        End If
        'Use memo from timeentry transferred to invoice
        If chkMemoOnInvoice.Checked = False Then
            myTEntry.ShowMemoOnInvoice = False
        Else
            myTEntry.ShowMemoOnInvoice = True
        End If
        ' ApprovalStatus is 1 when Submit is checked and 0 when it is not.
        myTEntry.ApprovalStatus = IIf(chkSubmit.Checked, 1, 0)

        If Session("HasCustomField1") = "True" Then myTEntry.TEOther1 = txtTEOther1.Text

        ' Quick add copies Other1 to Other6 from the activity row, with nulls becoming empty
        ' strings. A normal save takes them from the text boxes.
        If pIsQuickAdd Then
            myTEntry.Other1 = myTEntry.ActivityTable.Rows(0).Item("Other1") & ""
            myTEntry.Other2 = myTEntry.ActivityTable.Rows(0).Item("Other2") & ""
            myTEntry.Other3 = myTEntry.ActivityTable.Rows(0).Item("Other3") & ""
            myTEntry.Other4 = myTEntry.ActivityTable.Rows(0).Item("Other4") & ""
            myTEntry.Other5 = myTEntry.ActivityTable.Rows(0).Item("Other5") & ""
            myTEntry.Other6 = myTEntry.ActivityTable.Rows(0).Item("Other6") & ""
        Else
            myTEntry.Other1 = txtOther1.Text
            myTEntry.Other2 = txtOther2.Text
            myTEntry.Other3 = txtOther3.Text
            myTEntry.Other4 = txtOther4.Text
            myTEntry.Other5 = txtOther5.Text
            myTEntry.Other6 = txtOther6.Text
        End If
        myTEntry.TEClassification = txtClassification.Text

        '*****************************************************************************
        '******* MOST OF TE DATA SETUP IS NOT PUT THROUGH A FUNCTION YET *************
        '*****************************************************************************

        '**** Get Income and Expense GL ACCOUNT *****
        If ((myTEntry.ProjectTable.Rows(0).Item("IncomeAccountID") & "") <> "") Then
            ' The project's income account wins. Otherwise the text before the first " . " in the
            ' box is used; for example, "4000 . Sales" gives "4000".
            myTEntry.TEIncomeAccountID = (myTEntry.ProjectTable.Rows(0).Item("IncomeAccountID") & "")
        Else
            If String.IsNullOrWhiteSpace(txtIncomeAccount.Text) Then
                myTEntry.TEIncomeAccountID = ""
            Else
                myTEntry.TEIncomeAccountID = Split(txtIncomeAccount.Text, " . ")(0)
            End If
        End If
        If ((myTEntry.ProjectTable.Rows(0).Item("ExpenseAccountID") & "") <> "") Then
            ' The expense account follows the same rule as the income account: the project's value
            ' first, then the box text before " . ".
            myTEntry.TEExpenseAccountID = (myTEntry.ProjectTable.Rows(0).Item("ExpenseAccountID") & "")
        Else
            If String.IsNullOrWhiteSpace(txtExpenseAccount.Text) Then
                myTEntry.TEExpenseAccountID = ""
            Else
                myTEntry.TEExpenseAccountID = Split(txtExpenseAccount.Text, " . ")(0)
            End If
        End If
        ' ========================================================

        If String.IsNullOrWhiteSpace(hdnClassID.Value.Trim()) OrElse txtClass.Text = String.Empty Then
            ' The class is cleared when either the hidden ID or the visible text is empty, so a
            ' leftover hidden ID is not saved after the text is removed.
            myTEntry.ClassID = String.Empty
        Else
            myTEntry.ClassID = hdnClassID.Value.Trim()
        End If

        strDesc = ""

        flgSaved = myTEntry.InsertTimeEntry("")
        If Not flgSaved Then
            ' On failure, ErrorMessage is preferred and ReturnMessage is the fallback. On success,
            ' only ReturnMessage is shown.
            strDesc = If(myTEntry.ErrorMessage <> "", myTEntry.ErrorMessage, myTEntry.ReturnMessage)
        Else
            strDesc = myTEntry.ReturnMessage
        End If

        ' The comparison ignores case. When the success text is returned and
        ' TurnOffSaveUpdateMsgAlerts is -1, only the browser status line is set. Any other text
        ' shows a modal alert, and a plain success goes to gf_DisplayUpdateAddMessage. In the
        ' first two cases an empty memo box is refilled from myTEntry.Memo through CRTF2Text.
        If (strDesc.ToUpper = "DATA SAVED SUCCESSFULLY.") And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>window.status='" & strDesc & "' </script>")
            If txtTEMemo.Text = "" Then
                txtTEMemo.Text = CRTF2Text(myTEntry.Memo & "")
            End If
        ElseIf strDesc.Trim.ToUpper <> "DATA SAVED SUCCESSFULLY." Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & strDesc & "') </script>")
            If txtTEMemo.Text = "" Then
                txtTEMemo.Text = CRTF2Text(myTEntry.Memo & "")
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & strDesc & "','MID'); </script>")
        End If
        ' This is InsertTimeEntry's result, whichever message script was registered.
        Return flgSaved

    End Function

#End Region

End Class
