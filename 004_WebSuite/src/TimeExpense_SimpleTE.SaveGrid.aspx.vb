' Saves a weekly time-entry grid and moves the period forward a week. fp_Save first guards against
' a repeated postback, checks that an employee or vendor is chosen, and aligns the period date to
' the configured first day of the week. It then validates hours and memos before writing. Each
' grid row is compared cell by cell with the f_dtNew snapshot, and changes go out in up to three
' passes: deletes, then updates, then inserts. ff_AdjustDateBeyondSystemSettings limits how far an
' entry date may sit from today, and fp_NextWeek moves the period seven days and refreshes.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BQTimeLock2015Netx64.WebAppLock
Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' i counts pending inserts and l counts pending updates while the passes run; both start at
    ''' zero on each call and decide whether passes 2 and 3 run.
    ''' </summary>
    Private Sub fp_Save()
        Dim i, l As Integer
        ' cw is never assigned, so it holds the default empty Color, which is what gets written to
        ' each hours box's BackColor below.
        Dim cw As System.Drawing.Color
        Try
            ' A save arriving less than 3 seconds after the previous one is dropped and the
            ' timestamp is cleared, so the next click after that goes through. For example, saves
            ' at 0s and 2s leave only the first. If the stored value cannot be parsed, the
            ' exception is swallowed and the save continues.
            If Session("STCLastSaveDateTime") Is Nothing Then
                Session("STCLastSaveDateTime") = DateTime.Now.ToString()
            Else
                Dim span As TimeSpan
                span = Date.Now.Subtract(DateTime.Parse(Session("STCLastSaveDateTime").ToString()))

                If span.TotalSeconds < 3 Then
                    Session("STCLastSaveDateTime") = Nothing
                    Exit Sub
                Else
                    Session("STCLastSaveDateTime") = DateTime.Now.ToString()
                End If
            End If
        Catch ex As Exception

        End Try

        Dim s_TempDefaultView As String
        Dim s_TempDefaultValue As String
        Dim s_TempName, s_TempTEID As String
        Dim TE_Save_Value, TE_Save_Version, TE_Save_Memo, TE_Save_Options, s_DetailMemo As String
        Dim i_Index, i_Count As Integer
        Dim bl_VoucherEntry As Boolean
        ' After a save completes, a new GUID goes into both Session and ViewState. A postback
        ' whose ViewState still carries an older key therefore jumps straight to the refresh
        ' without writing anything.
        If Session("SessionEditKey") <> Me.ViewState("SessionEditKey") And Session("SessionEditKey") <> "" Then
            GoTo Skip_Save
        End If

        Dim s_EmployeeCaption As String = "Employee"
        If (Session("gs_Employee_CusLabels_0") IsNot Nothing) Then
            s_EmployeeCaption = CType(Session("gs_Employee_CusLabels_0"), String)
        End If

        ' Nothing is saved without an employee or vendor ID, because that ID is passed to every
        ' insert and update below.
        If txtEmpProj.Text.Trim() = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select " & s_EmployeeCaption & " or Vendor ID from the list.');</script>")
            Exit Sub
        End If

        Dim TE_Save_Proj As String = ""
        Dim s_TempProjectID As String = ""
        Dim TE_Save_Act As String = ""
        Dim s_TempTaskID As String = ""
        Dim TE_Save_Desc As String = ""
        Dim s_TempDetailDescription As String = ""
        Dim option_vals As String

        option_vals = "0"
        Dim has_memo_error As Boolean = False
        Dim v_success As String = "success"
        Dim c_EnteredDate As Date
        Dim c_TempEnteredDate As String

        ' The period date is rebuilt from the day, month and year of txtPeriodDate, giving
        ' c_EnteredDate as the first column (index 0) of the week.
        c_EnteredDate = CDate(mdlGProc.gf_ConvertDateToString(CDate(txtPeriodDate.Text).Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year))
        c_TempEnteredDate = ""

        ' Weekday with Sunday first gives Sunday=1 … Saturday=7. If the session first day is 2
        ' (Monday) and the date is a Wednesday (4), the adjustment is -(4-2) = -2, which gives
        ' Monday. For a Sunday (1), the adjustment is +1, which is the next Monday, so the -7
        ' below moves it back to the Monday before.
        If Weekday(c_EnteredDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CType(Session("FirstDayOfWeek"), Integer) Then
            Dim i_Adjustment As Int16 = CType(-1 * (Weekday(c_EnteredDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CType(Session("FirstDayOfWeek"), Integer)), Int16)
            Dim dt_AdjustedDate As Date = DateAdd(DateInterval.Day, i_Adjustment, c_EnteredDate)

            'If the date passed in has been incremented 
            'then reset dt_AdjustedDate to its original value
            If i_Adjustment > 0 Then
                dt_AdjustedDate = DateAdd(DateInterval.Day, -7, dt_AdjustedDate)
            End If
            c_EnteredDate = dt_AdjustedDate
        End If

        ' These GUID list fields are class-level state and are emptied at the start of every save
        ' attempt that gets this far.
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""
        Dim bl_Error As Boolean = False
        ' fp_Customvalidation returns True when a cell fails its check, and the save stops before
        ' any memo check or database write.
        bl_Error = fp_Customvalidation()
        If bl_Error Then
            Alert.Show("Your time cannot be saved.\nHighlighted cells require either 'non zero time' or 'positive time'.", "", False, "", Me.Page.Title)
            bl_Error = False
            Exit Sub
        End If

        'First validate whether Memo is Provided IF Mandatory
        has_memo_error = False

        ' Memo pass: nothing is written here. It only flags changed cells that have hours but no
        ' memo, so a single missing memo blocks the whole save.
        For j As Integer = 0 To gridTESimple.Rows.Count - 1
            s_TempProjectID = CType(CType(gridTESimple.Rows(j).FindControl("txtProjectID"), System.Web.UI.WebControls.TextBox).Text, String)

            s_TempTaskID = CType(CType(gridTESimple.Rows(j).FindControl("txtActivityID"), System.Web.UI.WebControls.TextBox).Text, String)

            s_TempDetailDescription = CType(CType(gridTESimple.Rows(j).FindControl("txtTEDescription"), System.Web.UI.WebControls.TextBox).Text, String)

            If s_TempProjectID <> "" And s_TempTaskID <> "" And s_TempDetailDescription = "" Then
                ' When a row has project and activity but no description, the activity's
                ' description is looked up so the row still qualifies. The ID's single quotes are
                ' doubled before it goes into the SQL text.
                s_TempDetailDescription = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & s_TempTaskID.Replace("'", "''") & "';", Session("cnGlobal"))
            End If

            'Update only Modified Rows; check whether modified by comparing with Data Table Copy
            If j > f_dtNew.Rows.Count - 1 Then
                ' Grid rows past the end of f_dtNew have no saved baseline, so an empty baseline
                ' makes any entered value count as a change.
                TE_Save_Proj = ""
                TE_Save_Act = ""
                TE_Save_Desc = ""
            Else
                TE_Save_Proj = f_dtNew.Rows(j).Item("ProjectID") & ""
                TE_Save_Act = f_dtNew.Rows(j).Item("ActivityID") & ""
                TE_Save_Desc = f_dtNew.Rows(j).Item("TEDescription") & ""
            End If


            If s_TempProjectID <> "" And s_TempTaskID <> "" And s_TempDetailDescription <> "" Then
                For i_Index = 0 To 6 'Set index to 0 rather than 1 bec every day is saved

                    ' bl_VoucherEntry marks a cell that sits on an existing row and has hours but
                    ' no TEID. Such a cell is treated as changed and passed to fp_IsMemoRequired.
                    bl_VoucherEntry = False
                    s_TempTEID = ""
                    s_TempName = ""
                    TE_Save_Value = ""
                    TE_Save_Version = ""
                    s_TempDefaultValue = ""


                    'Check whether Memo has to be provided for this cell
                    TE_Save_Value = CType(CType(gridTESimple.Rows(j).FindControl("TEMemo" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                    TE_Save_Version = CType(CType(gridTESimple.Rows(j).FindControl("H" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                    CType(gridTESimple.Rows(j).FindControl("H" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).BackColor = cw

                    If j > f_dtNew.Rows.Count - 1 Then
                        s_TempDefaultValue = ""
                        s_TempTEID = ""
                        s_TempName = ""
                    Else
                        s_TempDefaultValue = f_dtNew.Rows(j).Item("H" & CType(i_Index, String)) & ""
                        s_TempTEID = f_dtNew.Rows(j).Item("TEID" & CType(i_Index, String)) & ""
                        s_TempName = f_dtNew.Rows(j).Item("TEMemo" & CType(i_Index, String)) & ""
                    End If

                    ' Only cells with hours and an empty memo are checked, because a cell that
                    ' already has a memo cannot be missing one.
                    If TE_Save_Value = "" And TE_Save_Version <> "" Then
                        If j <= (f_dtNew.Rows.Count - 1) AndAlso (TE_Save_Version <> "" And s_TempTEID = "") Then
                            bl_VoucherEntry = True
                        End If
                        If bl_VoucherEntry Or TE_Save_Version <> s_TempDefaultValue Or TE_Save_Proj <> s_TempProjectID Or TE_Save_Act <> s_TempTaskID Or TE_Save_Desc <> s_TempDetailDescription Or TE_Save_Value <> s_TempName Then
                            If fp_IsMemoRequired(j, i_Index, bl_VoucherEntry) Then
                                has_memo_error = True
                            End If
                        End If
                    End If

                Next
            End If
        Next

        'Check For Memo Error And Prompt
        If has_memo_error Then
            Alert.Show("The highlighted time record(s) were not saved because they require memo.", "AlertMemo", False, "", Me.Page.Title)
            has_memo_error = False
            Exit Sub
        End If

        'Insert the new StandardTimeEntries
        For i_Count = 1 To 3
            ' Pass 1 deletes and counts, pass 2 runs updates only if pass 1 counted any (l > 0),
            ' and pass 3 runs inserts only if i is non-zero at that point. Deletes happen only in
            ' pass 1, updates only in pass 2 and inserts only in pass 3.
            If i_Count = 2 And l = 0 Then
                Continue For
            End If
            If i_Count = 3 And i = 0 Then
                Exit For
            End If

            ' The grid is re-read on every pass, so each pass sees the same grid values and the
            ' same f_dtNew baseline.
            For j As Integer = 0 To gridTESimple.Rows.Count - 1
                s_TempProjectID = CType(CType(gridTESimple.Rows(j).FindControl("txtProjectID"), System.Web.UI.WebControls.TextBox).Text, String)
                s_TempTaskID = CType(CType(gridTESimple.Rows(j).FindControl("txtActivityID"), System.Web.UI.WebControls.TextBox).Text, String)
                s_TempDetailDescription = CType(CType(gridTESimple.Rows(j).FindControl("txtTEDescription"), System.Web.UI.WebControls.TextBox).Text, String)

                If s_TempProjectID <> "" And s_TempTaskID <> "" And s_TempDetailDescription = "" Then
                    s_TempDetailDescription = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & s_TempTaskID.Replace("'", "''") & "';", Session("cnGlobal"))
                End If


                'Update only Modified Rows; check whether modified by comparing with Data Table Copy
                If (j > (f_dtNew.Rows.Count - 1)) Then
                    TE_Save_Proj = ""
                    TE_Save_Act = ""
                    TE_Save_Desc = ""
                Else
                    TE_Save_Proj = f_dtNew.Rows(j).Item("ProjectID") & ""
                    TE_Save_Act = f_dtNew.Rows(j).Item("ActivityID") & ""
                    TE_Save_Desc = f_dtNew.Rows(j).Item("TEDescription") & ""
                End If

                ' Each index 0–6 is one day column; H, TEMemo, TEID and hdnSTCMoreOptions controls
                ' carry that index as a suffix.
                For i_Index = 0 To 6 'Set i_Index to 0 rather than 1 because every days data is being safed
                    TE_Save_Value = ""
                    s_TempDefaultView = ""
                    s_TempName = ""
                    TE_Save_Memo = String.Empty
                    Dim convData_1 As Boolean = False
                    s_TempTEID = ""
                    s_DetailMemo = ""
                    TE_Save_Options = String.Empty
                    Dim optionarr As String() = Nothing

                    '###  SUBTLE BUG FIX  ###
                    Dim blDifferentBilingDetected As Boolean = False
                    ' The hidden options value is split on "|". Fewer than five parts skips the
                    ' cell in every pass. Indexes 0, 1, 2 and 4 are passed to save and update, and
                    ' the raw unsplit string is compared with the stored options.
                    optionarr = CType(CType(gridTESimple.Rows(j).FindControl("hdnSTCMoreOptions" + CType(i_Index, String)), System.Web.UI.WebControls.HiddenField).Value, String).Split("|"c)
                    If (optionarr Is Nothing) Then
                        Continue For
                    ElseIf optionarr.Length() < 5 Then
                        Continue For
                    Else
                        TE_Save_Value = CType(CType(gridTESimple.Rows(j).FindControl("H" + CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                        TE_Save_Memo = CType(CType(gridTESimple.Rows(j).FindControl("TEMemo" + CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                        TE_Save_Options = CType(CType(gridTESimple.Rows(j).FindControl("hdnSTCMoreOptions" + CType(i_Index, String)), System.Web.UI.WebControls.HiddenField).Value, String)
                    End If
                    c_TempEnteredDate = ""

                    ' The cell's date is the week start plus the column index; with a Monday
                    ' start, index 3 is Thursday.
                    Dim c_EnteredDate_i_Index As Date = c_EnteredDate.AddDays(i_Index)

                    If j > f_dtNew.Rows.Count - 1 Then
                        s_TempDefaultView = ""
                        ' For rows without a baseline, the TEID still comes from the grid's hidden
                        ' box rather than from f_dtNew.
                        s_TempTEID = CType(CType(gridTESimple.Rows(j).FindControl("TEID" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                        s_TempName = CType(CType(gridTESimple.Rows(j).FindControl("TEMemo" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                        s_DetailMemo = ""
                        c_TempEnteredDate = ""
                    Else
                        s_TempDefaultView = f_dtNew.Rows(j).Item("H" & CType(i_Index, String)) & ""
                        s_TempTEID = CType(CType(gridTESimple.Rows(j).FindControl("TEID" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)

                        s_TempName = f_dtNew.Rows(j).Item("TEMemo" & CType(i_Index, String)) & ""
                        TE_Save_Memo = CType(CType(gridTESimple.Rows(j).FindControl("TEMemo" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).Text, String)
                        ' An existing row whose cell has hours but no TEID is forced to count as
                        ' changed, even if the hours equal the baseline.
                        If TE_Save_Value <> "" And s_TempTEID = "" Then
                            convData_1 = True
                        End If
                        ' The stored options are joined in the same "|" order as the hidden field
                        ' (bill, OT, extra work, bill status, hours), so a plain string comparison
                        ' can detect any option change.
                        s_DetailMemo = f_dtNew.Rows(j).Item("TEBill" & CType(i_Index, String)) & "|" & f_dtNew.Rows(j).Item("TEOT" & CType(i_Index, String)) & "|" & f_dtNew.Rows(j).Item("TEXtraWork" & CType(i_Index, String)) & "|" & f_dtNew.Rows(j).Item("TEBillStatus" & CType(i_Index, String)) & "|" & f_dtNew.Rows(j).Item("TEHours" & CType(i_Index, String)) & ""
                        ' Billing is compared against the raw first option before blanks are
                        ' replaced with 0 below, so a blank on the page differs from a stored 0.
                        If (f_dtNew.Rows(j).Item("TEBill" & CType(i_Index, String)) & "") <> optionarr(0) Then
                            blDifferentBilingDetected = True
                        End If

                    End If
                    ' check whether time entry is directly linked to AP voucher
                    Dim strTxnId = s_TempTEID
                    Dim strWarning As String = ""
                    ' A cell whose entry is linked to an AP voucher is skipped entirely in every
                    ' pass, whether the change is a delete, update or insert.
                    If mdlTimeExpense.gf_TEELLinkedToAP(strTxnId, strWarning) Then
                        GoTo Skip_InsertStdTimeEntries
                    End If

                    Dim error_message As String = String.Empty

                    Try
                        ' Blank option values 0–3 become "0" before being passed on. Index 4 is
                        ' left as entered, and the 5-part check above prevents index errors.
                        If optionarr(0) = "" Then
                            optionarr(0) = 0
                        End If
                        If optionarr(1) = "" Then
                            optionarr(1) = 0
                        End If
                        If optionarr(2) = "" Then
                            optionarr(2) = 0
                        End If
                        If optionarr(3) = "" Then
                            optionarr(3) = 0
                        End If

                    Catch ex As Exception
                    End Try

                    Dim needmemo As Boolean
                    ' needmemo is True only when the memo text changed and memos are allowed in
                    ' the session; it is passed to updates only.
                    If TE_Save_Memo = s_TempName Then
                        needmemo = False
                    Else
                        If Session("giTEAllowMemo") Then
                            needmemo = True
                        Else
                            needmemo = False
                        End If
                    End If

                    ' The date range check comes first. A cell outside the allowed range is never
                    ' written, but the alert appears only if the cell has hours, so empty
                    ' out-of-range days stay silent.
                    If Not ff_AdjustDateBeyondSystemSettings(c_EnteredDate_i_Index) Then
                        If TE_Save_Value <> String.Empty Then
                            error_message = "Some of your time entry(s) cannot be saved because "
                            error_message &= "your security settings restrict you from saving an time entry(s) "
                            error_message &= "whose entry date falls before and after the specified date range as set in Global Settings."
                            Alert.Show(error_message, "InsertAlert", False, "", Me.Page.Title)
                        End If
                    ElseIf (Session("giAllowEditSubmittedTE") = False) And (CType(gridTESimple.Rows(j).FindControl("H" & CType(i_Index, String)), System.Web.UI.WebControls.TextBox).ReadOnly) And (s_TempTEID <> String.Empty) Then
                        ' Read-only hours boxes on existing entries are not written when editing
                        ' submitted entries is off.
                        error_message = "Some of your time entry(s) cannot be updated because "
                        error_message &= "your security settings restrict you from saving time entry(s) "
                        error_message &= "that have already been submitted."
                        Alert.Show(error_message, "InsertAlert", False, "", Me.Page.Title)
                    ElseIf ((s_TempProjectID <> "" And s_TempTaskID <> "" And s_TempDetailDescription <> "") AndAlso (convData_1 _
                          Or TE_Save_Value <> s_TempDefaultView _
                          Or TE_Save_Proj <> s_TempProjectID _
                          Or TE_Save_Act <> s_TempTaskID _
                          Or TE_Save_Desc <> s_TempDetailDescription _
                          Or TE_Save_Memo <> s_TempName _
                          Or s_DetailMemo <> TE_Save_Options _
                )) Then
                        ' Deletion: clearing the hours of a cell that has a TEID removes that
                        ' entry in pass 1 and skips the rest of the cell. If the delete throws,
                        ' the cell falls through, but with empty hours no insert or update branch
                        ' matches.
                        If i_Count = 1 Then
                            'Delete time entry if nothing is entered and STCxxx is active
                            Try
                                ' Clearing the hours of an existing entry deletes it. Delete
                                ' failures are reported and mark the save as failed.
                                If TE_Save_Value = "" And s_TempTEID <> "" Then
                                    fp_Delete(s_TempTEID, s_TempProjectID, s_TempTaskID)
                                    GoTo Skip_InsertStdTimeEntries
                                End If
                            Catch exDel As Exception
                                v_success = "failed"
                                Alert.Show("Some of your time entry(s) could not be deleted.", "DeleteAlert", False, "", Me.Page.Title)
                            End Try
                        End If

                        ' New entry: hours present and no TEID. Passes 1 and 2 only increment i,
                        ' so pass 3 is entered whenever such a cell exists.
                        If TE_Save_Value <> "" And s_TempTEID = "" Then
                            If i_Count = 3 Then
                                'Only increase insert counter when data tp. temp table has been moved for saving
                                i = i - 1
                                If Session("giTEAllowAddNew") = True Then
                                    Try
                                        ' saveTimeEntry reports failure through its return value
                                        ' plus error_message. A False result with an empty message
                                        ' marks nothing as failed.
                                        If Not saveTimeEntry(c_EnteredDate_i_Index, TE_Save_Value, s_TempTaskID, txtEmpProj.Text, s_TempProjectID, s_TempDetailDescription, error_message, TE_Save_Memo, optionarr(0), optionarr(1), optionarr(2), optionarr(4), False, blDifferentBilingDetected) Then
                                            If error_message <> "" Then
                                                v_success = "failed"
                                                Alert.Show(error_message, "InsertAlert", False, "", Me.Page.Title)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        v_success = "failed"
                                        Alert.Show("Some of your time entry(s) could not be saved.", "InsertAlert", False, "", Me.Page.Title)
                                    End Try
                                Else
                                    Alert.Show("Your security settings do not allow to add new time entries.", "InsertAlert", False, "", Me.Page.Title)
                                End If
                                GoTo Skip_InsertStdTimeEntries
                            Else
                                i = i + 1
                            End If
                        End If

                        'Update STCxxx Entries
                        If TE_Save_Value <> "" And s_TempTEID <> "" Then
                            ' Existing entry with hours: passes other than 2 increment l, so pass
                            ' 2 runs only when at least one such cell was seen in pass 1.
                            If i_Count = 2 Then
                                l = l - 1
                                If Session("giTEAllowUpdate") = True Then
                                    Try
                                        If Not updateTimeEntry(c_EnteredDate_i_Index, TE_Save_Value, s_TempTaskID, txtEmpProj.Text, s_TempProjectID, s_TempDetailDescription, s_TempTEID, error_message, needmemo, TE_Save_Memo, optionarr(0), optionarr(1), optionarr(2), optionarr(4), blDifferentBilingDetected) Then
                                            If error_message <> "" Then
                                                v_success = "failed"
                                                Alert.Show(error_message, "UpdateAlert", False, "", Me.Page.Title)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        v_success = "failed"
                                        Alert.Show("Some of your time entry(s) could not be updated.", "UpdateAlert", False, "", Me.Page.Title)
                                    End Try
                                Else
                                    Alert.Show("Your security settings do not allow to update existing time entries.", "UpdateAlert", False, "", Me.Page.Title)
                                End If
                            Else
                                l = l + 1
                            End If
                        End If
                    End If
Skip_InsertStdTimeEntries:


                Next i_Index
            Next j
        Next i_Count


        ' Rotating the key after the passes is what makes a replay of this postback skip saving,
        ' as checked at the top.
        Session("SessionEditKey") = System.Guid.NewGuid.ToString()
        Me.ViewState.Add("SessionEditKey", Session("SessionEditKey"))

        'Save Event Log
        If v_success = "success" Then
            ' Logged even when some cells were skipped.
            mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Time Entry", "New", txtEmpProj.Text.Trim)
        End If

Skip_Save:
        ' Skip_Save is also reached after a normal save, so the grid is always reloaded from
        ' storage. The validation exits above return before this and leave the page as posted.
        fp_Refresh(False)
        ' The buffer state is reset to "0" only on this path, so early exits leave it as it was.
        Me.txtBufferState.Value = "0"

    End Sub

    ''' <summary>
    ''' Returns False when the entry date is outside the allowed window, unless
    ''' giTEAdjustDateBeyondSystemSettings is True, in which case any date passes.
    ''' </summary>
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pTEEntrydate As String) As Boolean
        Dim i_DaysDiff As Integer
        Dim s_message As String = ""
        ' The day difference runs from the entry date to today, so positive means past and
        ' negative means future. An entry 10 days ago gives 10; one due in 3 days gives -3.
        i_DaysDiff = CType(DateDiff(DateInterval.Day, CDate(pTEEntrydate), CDate(Now.ToShortDateString), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), Integer)

        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim DATE_ENT_OLDER = CInt(Session("DATE_ENT_OLDER"))
            Dim DATE_ENT_GREATER = CInt(Session("DATE_ENT_GREATER"))

            ' Zero (today) always passes. With DATE_ENT_OLDER = 7, a difference of 10 fails; with
            ' DATE_ENT_GREATER = 5, -3 passes because 3 is not above 5.
            Select Case i_DaysDiff
                Case Is = 0
                Case Is > 0
                    If i_DaysDiff > DATE_ENT_OLDER Then
                        Dim message As String
                        message = "Your security settings restrict you from recording a time entry "
                        message = message & "that is more than " & DATE_ENT_OLDER & " days old."
                        s_message = message
                        Return False
                    End If
                Case Is < 0
                    If (-i_DaysDiff) > DATE_ENT_GREATER Then
                        Dim message As String
                        message = "Your security settings restrict you from recording a time entry "
                        message = message & "that is more than " & DATE_ENT_GREATER & " days in advance."
                        s_message = message
                        Return False
                    End If
            End Select
        End If
       
        Return True
    End Function

    ''' <summary>
    ''' Moves the period date forward seven days and reloads the grid; nothing in the grid is saved
    ''' first.
    ''' </summary>
    Private Sub fp_NextWeek()
        Dim dtPeriod As Date
        Dim vs_ReturnValue As String
        dtPeriod = CDate(txtPeriodDate.Text)
        vs_ReturnValue = mdlGProc.gf_ConvertDateToString(dtPeriod.Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year)
        ' The date is rebuilt from its day, month and year before adding 7, so a Monday start
        ' becomes the next Monday.
        Dim dtNewDate As Date = DateAdd(DateInterval.Day, 7, DateValue(vs_ReturnValue))
        txtPeriodDate.Text = CType(dtNewDate, String)
        fp_Refresh(False)
    End Sub

End Class
