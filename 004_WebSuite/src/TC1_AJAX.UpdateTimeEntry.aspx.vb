Imports BQAccounting.BQEnums
Imports WebSuite.BQWS_TimeEntry
Imports WebSuite.BQENUMS
Imports BQTimeLock2015



Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Math
Imports BQ.DAL
Imports System.Data
Imports System.Data.OleDb
Imports System.IO.FileStream


Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports BQAccounting
Imports BQTimeExpence
Imports SentsibleBLL

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Reads the time-entry form, either the full editor or the quick-entry fields, and checks
    ''' custom fields, date limits and negative hours. It then loads the stored entry by its ID into
    ''' a TimeEntry object and overwrites that entry's fields from the controls. Activity, employee
    ''' and project rows are fetched and attached so the object has them when tax, billable and memo
    ''' values are derived. A change of approval state is written to the workflow log, and the entry
    ''' is saved only when its date falls after the session closing date. Any stop returns False;
    ''' otherwise the result of the object's UpdateTimeEntry is returned.
    ''' </summary>
    Private Function updateTimeEntry(Optional ByVal pIsQuickEntry As Boolean = False) As Boolean


        Call fp_GetCustomLabelAndTypes_CustomFields()

        Dim liDateDiff As Integer
        Dim sMsg As String
        Dim sActivity As String
        Dim bhasmemo As Integer
        Dim lsDate As String = ""

        ' Quick entry reads its date from its own box. The date limits, TEDate and the
        ' closing-date check all use this one lsDate string.
        If pIsQuickEntry = False Then
            lsDate = txtTEDate.Text.Trim
        Else
            lsDate = txtQEDate.Text.Trim
        End If

        Dim lo_TimeEntry As BQWS_TimeEntry.TimeEntry
        Dim lsTxtbxControlsTypeList As String()
        Dim aCustomFieldTypes As TextBox()
        ' The six boxes and six session type strings pair by index, so box n is validated against
        ' Session("OthernTypeAct"). ReDim with 5 gives indexes 0 to 5.
        aCustomFieldTypes = New TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5, txtOther6}
        ReDim lsTxtbxControlsTypeList(5)
        lsTxtbxControlsTypeList(0) = Session("Other1TypeAct").ToString
        lsTxtbxControlsTypeList(1) = Session("Other2TypeAct").ToString
        lsTxtbxControlsTypeList(2) = Session("Other3TypeAct").ToString
        lsTxtbxControlsTypeList(3) = Session("Other4TypeAct").ToString
        lsTxtbxControlsTypeList(4) = Session("Other5TypeAct").ToString
        lsTxtbxControlsTypeList(5) = Session("Other6TypeAct").ToString
        ' Custom-field validation runs only for the full editor. A failure puts focus on the first
        ' custom box and stops without saving.
        If pIsQuickEntry = False Then
            If fp_ValidateActivity_CustomFields(aCustomFieldTypes, lsTxtbxControlsTypeList) = False Then
                txtOther1.Focus()
                Return False
            End If
        End If

        ' liDateDiff counts days from the entry date to today. An entry dated 3 days ago gives 3,
        ' and one dated 2 days ahead gives -2.
        liDateDiff = DateDiff(DateInterval.Day, CDate(lsDate), CDate(Now.ToShortDateString))
        ' The age limits apply only when the user lacks the session override flag.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then

            Dim intOverLimit As Integer = Session("DATE_ENT_OLDER")
            Dim intAdvLimit As Integer = Session("DATE_ENT_GREATER")

            ' A difference of 0, meaning today, always passes. Because the comparison is strict,
            ' with DATE_ENT_OLDER of 30 an entry 30 days old passes and one 31 days old is blocked
            ' with an alert.
            Select Case liDateDiff
                Case 0
                Case Is > 0 ' positive, so older date
                    If liDateDiff > intOverLimit Then
                        sMsg = "Your security settings restrict you from recording a time entry "
                        sMsg &= "that is more than " & intOverLimit & " days old."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & sMsg & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    ' The sign is flipped so the future distance is compared with the advance
                    ' limit. With a limit of 7, a difference of -8 becomes 8, which is greater
                    ' than 7, so the entry is blocked.
                    If -liDateDiff > intAdvLimit Then   ' negative, so future date
                        sMsg = "Your security settings restrict you from recording a time entry "
                        sMsg &= "that is more than " & intAdvLimit & " days in advance."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & sMsg & "') </script>")
                        Return False
                    End If

            End Select

        End If

        ' Negative hours are rejected without any message when AllowNegTE is False. A negative
        ' value in either hour box is enough to stop the save.
        If Session("AllowNegTE") = False And (gf_ConvertUSNumToGlobalDecimal(txtaHours.Text.Trim) < 0 Or gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text.Trim) < 0) Then
            Return False
        End If
        ' Each empty hour box copies the other one, so a single filled box supplies both values.
        ' If both boxes are empty, both stay empty and the later assignments are skipped, leaving
        ' the loaded hours unchanged.
        If txtaHours.Text = "" Then
            txtaHours.Text = txtTEHours.Text
        End If

        If txtTEHours.Text = "" Then
            txtTEHours.Text = txtaHours.Text
        End If


        Dim strprojectid As String
        Dim stempid As String
        sActivity = txtActivity.Text
        stempid = String.Empty
        strprojectid = String.Empty

        ' The four leave activity IDs are read through gf_GetSettings and stored in the session on
        ' every call. The test that follows compares the entered activity with these IDs.
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' The overtime-ignore flag turns on only when the activity matches one of the four IDs and
        ' the session setting is already True. In every other case the page-level field is set to
        ' False.
        If (sActivity = Session("gs_DefaultGENVAC") Or sActivity = Session("gs_DefaultGENSICK") Or sActivity = Session("gs_DefaultGENHOL") Or sActivity = Session("gs_DefaultGENCOMP")) And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        ' A checked OT box always forces the flag off, which overrides the leave-activity rule
        ' above.
        If chkOT.Checked = True Then
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        ' The provider "JET", compared without regard to case, selects the Access database type.
        ' Any other provider uses SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lo_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        If pIsQuickEntry = False Then
            lo_TimeEntry.TEID = txtTEID.Text
        Else
            lo_TimeEntry.TEID = txtQETEID.Value
        End If
        ' The stored entry is loaded first, so values the form does not set keep their saved
        ' state. lOldAHours is captured before the form overwrites the hours and is passed to
        ' UpdateTimeEntry when the entry is saved.
        lo_TimeEntry.GetTimeEntryDetails("")
        lo_TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        lo_TimeEntry.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly

        Dim lOldAHours As Double = lo_TimeEntry.aHours
        Dim lOldACost As Double = lo_TimeEntry.aHours * lo_TimeEntry.CostRate
        Dim lsOldMemo As String = lo_TimeEntry.Memo

        ' If the activity is unchanged, the full editor takes the taxes from the form, and an
        ' empty box is set to 1234567890.0. Quick entry keeps the loaded taxes. If the activity
        ' changed, the taxes are reset from the new activity's rate columns below.
        If lo_TimeEntry.ActivityID = txtActivity.Text Then
            If pIsQuickEntry = False Then
                If txtTETax1.Text <> "" Then
                    lo_TimeEntry.Tax1 = txtTETax1.Text
                Else
                    lo_TimeEntry.Tax1 = 1234567890.0
                End If
                If txtTETax2.Text <> "" Then
                    lo_TimeEntry.Tax2 = txtTETax2.Text
                Else
                    lo_TimeEntry.Tax2 = 1234567890.0
                End If
                If txtTETax3.Text <> "" Then
                    lo_TimeEntry.Tax3 = txtTETax3.Text
                Else
                    lo_TimeEntry.Tax3 = 1234567890.0
                End If
            End If
            lo_TimeEntry.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * " &
  "FROM Activity WHERE ActivityID='" & Replace(txtActivity.Text, "'", "''") & "'", 0, 10, 10, False)
        Else
            lo_TimeEntry.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * " &
  "FROM Activity WHERE ActivityID='" & Replace(txtActivity.Text, "'", "''") & "'", 0, 10, 10, False)
            ' Rows(0) requires that the entered activity ID matches a row. A DBNull rate becomes
            ' 0.
            If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                lo_TimeEntry.Tax1 = lo_TimeEntry.ActivityTable.Rows(0).Item("Tax1_Rate")
            Else
                lo_TimeEntry.Tax1 = 0.0
            End If
            If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                lo_TimeEntry.Tax2 = lo_TimeEntry.ActivityTable.Rows(0).Item("Tax2_Rate")
            Else
                lo_TimeEntry.Tax2 = 0.0
            End If
            If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                lo_TimeEntry.Tax3 = lo_TimeEntry.ActivityTable.Rows(0).Item("Tax3_Rate")
            Else
                lo_TimeEntry.Tax3 = 0.0
            End If
        End If
        ' In view modes 0 and 2, txtEmpProj holds the employee and txtEmpProj2 the project; other
        ' modes swap them. stempid and strprojectid then drive the billable lookup, the memo rule
        ' and the workflow entry.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then

            lo_TimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * " &
  "FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj.Text, "'", "''") & "'", 0, 10, 10, False)
            lo_TimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * " &
  "FROM Project WHERE ProjectID='" & Replace(txtEmpProj2.Text, "'", "''") & "'", 0, 10, 10, False)


            stempid = txtEmpProj.Text.Trim()
            strprojectid = txtEmpProj2.Text.Trim()


        Else

            lo_TimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * " &
  "FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj2.Text, "'", "''") & "'", 0, 10, 10, False)
            lo_TimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * " &
  "FROM Project WHERE ProjectID='" & Replace(txtEmpProj.Text, "'", "''") & "'", 0, 10, 10, False)

            stempid = txtEmpProj2.Text.Trim()
            strprojectid = txtEmpProj.Text.Trim()

        End If

        ' When description editing is allowed, text longer than 100 characters is cut to its first
        ' 100. For example, 130 characters keep the first 100.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            lo_TimeEntry.Description = txtTEDescription.Text
        End If

        ' Quick entry refuses to edit an entry whose status is 1 or 3 unless
        ' giAllowEditSubmittedTE is set. The full editor has no such check here.
        If pIsQuickEntry = True Then
            If lo_TimeEntry.ApprovalStatus = 1 OrElse lo_TimeEntry.ApprovalStatus = 3 Then
                If Session("giAllowEditSubmittedTE") = False Then
                    Alert.Show("Your security settings prevent you from editing a submitted entry", "", False, "", Me.Page.Title)
                    Return False
                End If
            End If
        End If


        If pIsQuickEntry = False Then
            lo_TimeEntry.IsOverTime = chkOT.Checked
            lo_TimeEntry.ExtraWork = chkXtra.Checked

            ' Comp time is written only while its checkbox is enabled, so a disabled box keeps the
            ' stored value.
            If chkComp.Enabled = True Then lo_TimeEntry.IsCompTime = chkComp.Checked
        End If

        ' When the billable box is disabled, billable is derived instead of read. It starts from
        ' the activity's ActivityBillable value and is then overridden by a non-empty flag from
        ' employee control. When employee control is skipped, project control supplies the flag
        ' instead, unless the project's ProjectControlOff is "-1". An empty flag keeps the
        ' activity value.
        If chkBillable.Enabled = False Then
            Dim lsBillableFlg As String = ""
            Dim lsProjBillFlg As String
            If lo_TimeEntry.ActivityTable IsNot Nothing Then
                lo_TimeEntry.Billable = lo_TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
            End If
            lsProjBillFlg = lo_TimeEntry.ProjectTable.Select("ProjectID='" & Replace(strprojectid, "'", "''") & "'")(0).Item("ProjectControlOff") & ""
            If Session("giTE_SkipEmployeeControl") = False Then
                lsBillableFlg = gf_GetControlBillableFlag("EMPLOYEECONTROL", stempid, sActivity, BQENUMS.BQWS_EmployeeControlType.Activity)
            Else
                If lsProjBillFlg <> "-1" Then
                    lsBillableFlg = gf_GetControlBillableFlag("PROJECTCONTROL", strprojectid, sActivity, BQENUMS.BQWS_ProjectControlType.Activity)
                End If
            End If
            If lsBillableFlg <> "" Then
                lo_TimeEntry.Billable = lsBillableFlg
            End If

        Else
            lo_TimeEntry.Billable = chkBillable.Checked
        End If

        If pIsQuickEntry = False Then
            ' The time increment falls back to "15" when the session has no value.
            lo_TimeEntry.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))

            If ddStartTime.Visible = True Then

                If ddStartTime.SelectedItem.Text <> "" Then

                    ' The chosen time text is joined to today's date only so it can be parsed, so
                    ' only the time of day matters. An empty selection clears the time.
                    lo_TimeEntry.StartTime = CDate((Now.ToShortDateString & " " & ddStartTime.SelectedItem.Text).ToString)
                Else
                    lo_TimeEntry.StartTime = Nothing
                End If
                If ddStopTime.SelectedItem.Text <> "" Then

                    lo_TimeEntry.StopTime = CDate((Now.ToShortDateString & " " & ddStopTime.SelectedItem.Text).ToString)
                Else
                    lo_TimeEntry.StopTime = Nothing
                End If

                ' When this setting is true and TEHours is positive, the stop time becomes the
                ' start time plus TEHours. For example, a 09:00 start with 2.5 hours gives 11:30.
                ' Without a start time the stop time stays as it was picked.
                Dim bCalculateEndTimeFromStartTime_AndBillableHours As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "")
                Dim ldCalculateEndTimeFromStartTime_AndBillableHours As Double
                If bCalculateEndTimeFromStartTime_AndBillableHours = True Then
                    ldCalculateEndTimeFromStartTime_AndBillableHours = CDbl(txtTEHours.Text)
                    If ldCalculateEndTimeFromStartTime_AndBillableHours > 0 Then
                        If lo_TimeEntry.StartTime IsNot Nothing Then
                            lo_TimeEntry.StopTime = lo_TimeEntry.StartTime.Value.AddHours(ldCalculateEndTimeFromStartTime_AndBillableHours)
                        End If
                    End If
                End If
            Else

                ' When the pickers are hidden, both start and stop times are cleared.
                lo_TimeEntry.StartTime = Nothing
                lo_TimeEntry.StopTime = Nothing

            End If

        End If

        ' An empty rate box leaves the rate loaded from the stored entry.
        If txtTEBillRate.Text <> "" Then
            lo_TimeEntry.BillRate = txtTEBillRate.Text
        End If

        If txtTECostRate.Text <> "" Then
            lo_TimeEntry.CostRate = txtTECostRate.Text
        End If
        lo_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        ' Hours pass through gf_ConvertUSNumToGlobalDecimal, the same conversion used by the
        ' negative check above.
        If txtaHours.Text <> "" Then
            lo_TimeEntry.aHours = gf_ConvertUSNumToGlobalDecimal(txtaHours.Text)
        End If
        If txtTEHours.Text <> "" Then
            lo_TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
        End If

        If pIsQuickEntry = False Then
            ' The flags are stored as -1 when checked and 0 when unchecked, the same convention
            ' used for true elsewhere in the session values.
            If chkFlag1.Checked = True Then
                lo_TimeEntry.Flag1 = -1
            Else
                lo_TimeEntry.Flag1 = 0
            End If
            If chkFlag2.Checked = True Then
                lo_TimeEntry.Flag2 = -1
            Else
                lo_TimeEntry.Flag2 = 0
            End If

            If chkFlag3.Checked = True Then
                lo_TimeEntry.Flag3 = -1
            Else
                lo_TimeEntry.Flag3 = 0
            End If
        End If

        ' An empty minimum increment defaults to "0.25" and is written back to the session, so
        ' later calls find the value set.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If


        lo_TimeEntry.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))

        lo_TimeEntry.TEDate = CDate("#" & lsDate & "#")

        lo_TimeEntry.FirstDayOfWeek = CInt(Session("FirstDayOfWeek"))
        If pIsQuickEntry = False Then
            lo_TimeEntry.Memo = txtTEMemo.Text
        End If

        ' Takes the MAX of TEMemoRequired over the project's rows. No matching row or a null value
        ' yields an empty string, which Val turns into 0, so no memo is required.
        bhasmemo = Val(lo_TimeEntry.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & Replace(strprojectid, "'", "''") & "'") & "")

        ' A required memo is filled from the activity's AC_Memo text, converted by CRTF2Text, when
        ' that text is present. Otherwise quick entry stamps the current date and time if the
        ' stored memo is empty, and the full editor stops with an alert. The test reads txtTEMemo
        ' in both modes.
        If bhasmemo <> 0 AndAlso txtTEMemo.Text.Trim = "" Then
            If lo_TimeEntry.ActivityTable.Rows(0).Item("AC_Memo") & "" <> "" Then 'load memo
                lo_TimeEntry.Memo = CRTF2Text(lo_TimeEntry.ActivityTable.Rows(0).Item("AC_Memo").ToString)
            ElseIf pIsQuickEntry = True Then

                If lo_TimeEntry.Memo = "" Then
                    lo_TimeEntry.Memo = System.DateTime.Now.ToString
                End If
            Else
                ' memo required message
                Alert.Show("Memo is a required field.", "", False, "", Me.Page.Title)
                Return False
            End If
        End If


        ' This runs only when the approved box differs from the stored state. The approver is
        ' recorded in upper case, the status is set, and an Approve or UnApprove workflow row is
        ' written; unapproving also clears chkSubmit.
        If (lo_TimeEntry.IsApproved) <> (chkApproved.Checked) Then
            lo_TimeEntry.IsApproved = chkApproved.Checked

            lo_TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
            lo_TimeEntry.ApprovalStatus = IIf(chkApproved.Checked = False, ApprovalTypes.UNSUBMIT, ApprovalTypes.APPROVE)
            If (chkApproved.Checked) Then
                gf_WriteToWorkFlow(lo_TimeEntry.TEID.ToString, enWorkFlowScreens.TimeEntry, enWorkFlowAction.Approve, Session("gs_UserID"), stempid & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
            Else
                gf_WriteToWorkFlow(lo_TimeEntry.TEID.ToString, enWorkFlowScreens.TimeEntry, enWorkFlowAction.UnApprove, Session("gs_UserID"), stempid & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                chkSubmit.Checked = False
            End If
        End If

        If pIsQuickEntry = False Then


            ' The custom field flag is compared with the string "True".
            If Session("HasCustomField1") = "True" Then
                lo_TimeEntry.TEOther1 = txtTEOther1.Text
            End If
            lo_TimeEntry.Other1 = txtOther1.Text
            lo_TimeEntry.Other2 = txtOther2.Text
            lo_TimeEntry.Other3 = txtOther3.Text
            lo_TimeEntry.Other4 = txtOther4.Text
            lo_TimeEntry.Other5 = txtOther5.Text
            lo_TimeEntry.Other6 = txtOther6.Text
            lo_TimeEntry.TEClassification = txtClassification.Text

            ' The account boxes hold display text, and the part before the first " . " is kept as
            ' the ID. For example, "4000 . Sales" stores "4000".
            If String.IsNullOrWhiteSpace(txtIncomeAccount.Text) Then
                lo_TimeEntry.TEIncomeAccountID = ""
            Else
                lo_TimeEntry.TEIncomeAccountID = Split(txtIncomeAccount.Text, " . ")(0)
            End If

            If String.IsNullOrWhiteSpace(txtExpenseAccount.Text) Then
                lo_TimeEntry.TEExpenseAccountID = ""
            Else
                lo_TimeEntry.TEExpenseAccountID = Split(txtExpenseAccount.Text, " . ")(0)
            End If

            ' The class ID is taken from the hidden field only when both the hidden value and the
            ' visible class text are non-empty.
            If String.IsNullOrWhiteSpace(hdnClassID.Value.Trim()) OrElse txtClass.Text = String.Empty Then
                lo_TimeEntry.ClassID = String.Empty
            Else
                lo_TimeEntry.ClassID = hdnClassID.Value.Trim
            End If

        End If

        ' The memo visibility flags are set in both modes, so quick entry also overwrites them
        ' from the checkboxes.
        If chkMemoOnInvoice.Checked = False Then
            lo_TimeEntry.ShowMemoOnInvoice = False
        Else
            lo_TimeEntry.ShowMemoOnInvoice = True
        End If
        If chkMemoOnJournal.Checked = False Then
            lo_TimeEntry.ShowMemoOnJournal = False
        Else
            lo_TimeEntry.ShowMemoOnJournal = True
        End If

        ' Saving happens only when the entry date is strictly after the closing date, so a date
        ' equal to the closing date is rejected.
        If CDate(lsDate) > CDate(Session("gs_ClosingDate")) Then

            Dim lbReturn As Boolean = lo_TimeEntry.UpdateTimeEntry(lOldAHours)

            ' When the save succeeds and TurnOffSaveUpdateMsgAlerts is -1, the message goes to the
            ' browser status bar. Otherwise an error message is shown through Alert, or the return
            ' message is shown through gf_DisplayUpdateAddMessage.
            If lo_TimeEntry.ReturnMessage.Trim.ToUpper = "DATA UPDATED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>window.status='" & lo_TimeEntry.ReturnMessage & "' </script>")
            Else
                If lo_TimeEntry.ErrorMessage <> "" Then
                    Alert.Show(lo_TimeEntry.ErrorMessage, "", False, "", Me.Page.Title)
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lo_TimeEntry.ReturnMessage & "','MID'); </script>")
                End If

            End If


            ' The object's save result is returned whichever message was shown.
            Return lbReturn

        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','time Entries with date prior to the closing date cannot be updated.'); </script>")
            Return False
        End If
    End Function


End Class
