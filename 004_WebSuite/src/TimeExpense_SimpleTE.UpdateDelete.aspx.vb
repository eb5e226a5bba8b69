' Validates and saves edits to one existing time entry, and deletes time entries, for a page whose
' other parts supply the controls, flags and result fields used here. updateTimeEntry checks
' hours, the date window, negative hours and project or activity status against session settings.
' It then loads the stored entry into a BQWS_TimeEntry.TimeEntry, fills its employee, project and
' activity tables, accounts, class, billable flag and hours, and calls UpdateTimeEntry unless
' approval, billing or closing-date rules stop it. fp_Delete runs permission, activity,
' closing-date and vendor-bill checks before deleting. Failed updates, and every delete outcome,
' are appended as "TEID,message" pairs to shared comma-separated string fields.
Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True only when UpdateTimeEntry succeeds; every rejection returns False. rtnMessage
    ''' is set for the zero-hour, date-window and save-failure cases but left as it was for the
    ''' others. rtnMessage must be empty on entry, because a non-empty value stops the update before
    ''' any data is loaded. pBillable and the Billable fields use 0 and -1.
    ''' </summary>
    Private Function updateTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByVal pTEID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String, ByVal pBillable As Integer, ByVal pTEOT As Integer, ByVal pTEXtra As Integer, ByVal pBHours As String,
                                     ByVal pBillableFlagModified As Boolean) As Boolean
        Dim li_dateDiff As Integer
        Dim lds_ActivityID As String
        Dim lds_ApplyToBhourOnly As String
        Dim lb_AllowZeroHourEntry As Boolean
        Dim lt_TimeEntry As BQWS_TimeEntry.TimeEntry
        Dim ld_OldHours As Double
        Dim li_DateEntOlder As Integer
        Dim li_DateEntGreater As Integer
        Dim ls_OlderMessage As String
        Dim ls_GreaterMessage As String
        Dim ls_ProjectControl As String
        Dim l_allowNegTE As Object
        Dim li_Negative As Integer
        Dim tabActivityChoices As DataTable
        Dim tabRows As DataRow()
        Dim tmpTabColumn As Array

        ' The setting is read on every call, and a missing value defaults to "0", which CBool
        ' turns into False, forbidding zero-hour entries.
        lb_AllowZeroHourEntry = CBool(mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))
        ' Blank hours become "0", so the CDbl calls below never see an empty string.
        If pHours <> "" Then
            pHours = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pHours)
        Else
            pHours = "0"
        End If
        If pBHours <> "" Then
            pBHours = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pBHours)
        Else
            pBHours = "0"
        End If
        ' Example: with the setting off, a blank pHours becomes "0" and the call stops here with a
        ' message.
        If Not lb_AllowZeroHourEntry And CDbl(pHours) = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return False
        End If
        ' Check Project or activity for is inactive or deleted
        If mdlTimeExpense.IsProjectOrItemID_Active(pProject, pActivity, True) <> "" Then
            Return False
        End If
        ' A positive difference means pDate is in the past: an entry dated three days ago gives 3,
        ' and one dated five days ahead gives -5.
        li_dateDiff = CInt(DateDiff(DateInterval.Day, CDate(pDate), CDate(Now.ToShortDateString)))
        ' The window is enforced only when the user may not adjust dates beyond system settings;
        ' DATE_ENT_OLDER and DATE_ENT_GREATER hold the day limits.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            li_DateEntOlder = CInt(Session("DATE_ENT_OLDER"))
            li_DateEntGreater = CInt(Session("DATE_ENT_GREATER"))
            Select Case li_dateDiff
                Case 0
                    'Time entry is for today.
                Case Is > 0
                    'Time entry is older.
                    If li_dateDiff > li_DateEntOlder Then
                        ' The limit is inclusive: with DATE_ENT_OLDER of 2, a difference of 2
                        ' passes and 3 is rejected.
                        ls_OlderMessage = "Your security settings restrict you from recording a time entry "
                        ls_OlderMessage = ls_OlderMessage & "that is more than " & li_DateEntOlder & " days old."
                        rtnMessage = ls_OlderMessage
                        Return False
                    End If
                Case Is < 0
                    'Time entry is greater.
                    If -li_dateDiff > li_DateEntGreater Then
                        ' The difference is negated before comparing, so -5 against a limit of 5
                        ' passes and -6 is rejected.
                        ls_GreaterMessage = "Your security settings restrict you from recording a time entry "
                        ls_GreaterMessage = ls_GreaterMessage & "that is more than " & li_DateEntGreater & " days in advance."
                        rtnMessage = ls_GreaterMessage
                        Return False
                    End If
            End Select
        End If
        'Check for negative time entries if negative time entries are not allowed
        l_allowNegTE = (Session("AllowNegTE") = False)
        ' l_allowNegTE holds True when the AllowNegTE session flag is False, so negative actual or
        ' billable hours are rejected exactly then, without setting rtnMessage.
        If CDbl(pHours) < 0 OrElse CDbl(pBHours) < 0 Then
            li_Negative = 1
        Else
            li_Negative = 0
        End If
        If l_allowNegTE And (li_Negative <> 0) Then
            Return False
        End If
        'Check for active project
        If mdlTimeExpense.IsProjectOrItemID_Active(pProject, pActivity, True) <> "" Then
            Return False
        End If
        ' rtnMessage is ByRef, so any text the caller passed in stops the update here.
        If rtnMessage <> "" Then
            Return False
        End If

        lds_ActivityID = pActivity

        ' Four activity-code settings are written into session on every update, falling back to
        ' the literal defaults when unset.
        Session("gs_DefaultGENVAC") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' Provider "JET" selects the MSAccess mode; any other provider value selects SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lt_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQWS_DataBaseType.MSAccess)
        Else
            lt_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQWS_DataBaseType.SQL)
        End If
        ' TEID is set before GetTimeEntryDetails, and later steps read aHours, ActivityID,
        ' TEHours, IsApproved and BillStatus from the object after this call.
        lt_TimeEntry.TEID = pTEID
        lt_TimeEntry.GetTimeEntryDetails("")
        ' Employee and Project rows are fetched by ID whichever view is selected; single quotes in
        ' each ID are doubled inside the SQL literal.
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 1 Then
            'Get Employee record
            lt_TimeEntry.EmployeeTable = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            lt_TimeEntry.ProjectTable = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        Else
            lt_TimeEntry.EmployeeTable = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            lt_TimeEntry.ProjectTable = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        End If
        lt_TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        ' The old actual hours are captured before aHours is overwritten below, and are passed to
        ' UpdateTimeEntry.
        ld_OldHours = lt_TimeEntry.aHours
        ' The Activity row is reloaded either way. Tax rates and billable status are taken from
        ' that row only when the activity differs from the stored one.
        If lt_TimeEntry.ActivityID = pActivity Then
            lt_TimeEntry.ActivityTable = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
        Else
            lt_TimeEntry.ActivityTable = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
            If Not lt_TimeEntry.ActivityTable Is Nothing AndAlso lt_TimeEntry.ActivityTable.Rows.Count > 0 Then
                ' A null tax rate counts as 0.
                If Not IsDBNull(lt_TimeEntry.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                    lt_TimeEntry.Tax1 = CDbl(lt_TimeEntry.ActivityTable.Rows(0).Item("Tax1_Rate"))
                Else
                    lt_TimeEntry.Tax1 = 0
                End If
                If Not IsDBNull(lt_TimeEntry.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                    lt_TimeEntry.Tax2 = CDbl(lt_TimeEntry.ActivityTable.Rows(0).Item("Tax2_Rate"))
                Else
                    lt_TimeEntry.Tax2 = 0
                End If
                If Not IsDBNull(lt_TimeEntry.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                    lt_TimeEntry.Tax3 = CDbl(lt_TimeEntry.ActivityTable.Rows(0).Item("Tax3_Rate"))
                Else
                    lt_TimeEntry.Tax3 = 0
                End If
                lt_TimeEntry.Billable = CInt(lt_TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable"))
                ' An activity list cached in session can override the billable status. Its rows
                ' are matched by an ID that starts with the entry's ActivityID followed by " |. ".
                If Not Session("TcSTActivityTableAJAX") Is Nothing Then
                    tabActivityChoices = CType(Session("TcSTActivityTableAJAX"), DataTable)
                    If Not tabActivityChoices Is Nothing Then
                        tabRows = tabActivityChoices.Select("ID Like '" & mdlGProc.EscapeFilter(lt_TimeEntry.ActivityID) & " |. %'")
                        If Not tabRows Is Nothing AndAlso tabRows.Length > 0 Then
                            ' Two-column rows carry the delimited text in the second column, and
                            ' other rows in the first; that text is split on " |. ".
                            If tabRows(0).ItemArray.Length = 2 Then 'modified to handle three columns: ID, Desc1 & Desc2
                                tmpTabColumn = Split(CStr(tabRows(0).Item(1)), " |. ")
                            Else
                                tmpTabColumn = Split(CStr(tabRows(0).Item(0)), " |. ")
                            End If
                            ' Only a third segment decides the flag: "NB" sets Billable to 0 and
                            ' anything else sets -1. With fewer segments, the activity's own value
                            ' stays.
                            If tmpTabColumn.Length > 2 Then
                                If tmpTabColumn(2).ToString.Trim = "NB" Then
                                    lt_TimeEntry.Billable = 0
                                Else
                                    lt_TimeEntry.Billable = -1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Project values win over activity values for the income account, expense account and
        ' class. An empty project value falls back to the activity's, then to empty. Both
        ' ProjectTable and ActivityTable need at least one row here, since Rows(0) is read
        ' directly.
        If lt_TimeEntry.ProjectTable.Rows(0)("IncomeAccountID").ToString <> String.Empty Then
            lt_TimeEntry.TEIncomeAccountID = CStr(lt_TimeEntry.ProjectTable.Rows(0)("IncomeAccountID"))
        ElseIf lt_TimeEntry.ActivityTable.Rows(0)("IncomeAccountID").ToString <> String.Empty Then
            lt_TimeEntry.TEIncomeAccountID = CStr(lt_TimeEntry.ActivityTable.Rows(0)("IncomeAccountID"))
        Else
            lt_TimeEntry.TEIncomeAccountID = String.Empty
        End If

        If lt_TimeEntry.ProjectTable.Rows(0)("ExpenseAccountID").ToString <> String.Empty Then
            lt_TimeEntry.TEExpenseAccountID = CStr(lt_TimeEntry.ProjectTable.Rows(0)("ExpenseAccountID"))
        ElseIf lt_TimeEntry.ActivityTable.Rows(0)("ExpenseAccountID").ToString <> String.Empty Then
            lt_TimeEntry.TEExpenseAccountID = CStr(lt_TimeEntry.ActivityTable.Rows(0)("ExpenseAccountID"))
        Else
            lt_TimeEntry.TEExpenseAccountID = String.Empty
        End If

        If lt_TimeEntry.ProjectTable.Rows(0)("ClassID").ToString <> String.Empty Then
            lt_TimeEntry.ClassID = lt_TimeEntry.ProjectTable.Rows(0)("ClassID").ToString
        ElseIf lt_TimeEntry.ActivityTable.Rows(0)("ClassID").ToString <> String.Empty Then
            lt_TimeEntry.ClassID = lt_TimeEntry.ActivityTable.Rows(0)("ClassID").ToString
        Else
            lt_TimeEntry.ClassID = String.Empty
        End If

        ' When the user has not touched the Billable flag, the control tables decide; otherwise
        ' the user's choice is stored as it is.
        If Not pBillableFlagModified Then 'User has not modified Billable flag
            'Start from the billable status defined for the activity.
            If lt_TimeEntry.ActivityTable IsNot Nothing AndAlso lt_TimeEntry.ActivityTable.Rows.Count > 0 Then
                lt_TimeEntry.Billable = CInt(lt_TimeEntry.ActivityTable.Rows(0)("ActivityBillable"))
            End If

            Dim billablelevel As String = ""
            Dim UseLowestLVL As String = ""
            ''Checks the  ProjectControlOff flag for the particular project
            ls_ProjectControl = lt_TimeEntry.ProjectTable.Select("ProjectID='" & Replace(pProject, "'", "''") & "'")(0)("ProjectControlOff") & ""

            'Sets the billstatus at the Employeecontrol level
            If Session("giTE_SkipEmployeeControl") = False Then
                ' EmployeeControl is checked when employee control is not skipped. ProjectControl
                ' is consulted only when employee control is skipped and the project's
                ' ProjectControlOff is not "-1". Rows with ControlType=2 are matched by the
                ' activity ID.
                billablelevel = "SELECT Billable FROM EmployeeControl WHERE ControlType=2 AND EmployeeID ='" & Replace(pEmployee, "'", "''") & "' AND ControlID = '" & Replace(pActivity, "'", "''") & "';"
                UseLowestLVL = mdlGDataAccess.gf_ExecuteQueryScalar(billablelevel, Session("cnGlobal"))

            ' Sets the billstatus at the projectcontrol level
            ElseIf ls_ProjectControl <> "-1" Then
                billablelevel = "SELECT Billable FROM ProjectControl WHERE ControlType=2 AND ProjectID ='" & Replace(pProject, "'", "''") & "' AND ControlID = '" & Replace(pActivity, "'", "''") & "';"
                UseLowestLVL = mdlGDataAccess.gf_ExecuteQueryScalar(billablelevel, Session("cnGlobal"))

                'if no value is stored at the lowest level, the billstatus
                'selected by the user from the dropdown on the UI will be used.
            End If

            ' Example: a stored Billable of "0" forces 0, any other non-empty result forces -1,
            ' and no row leaves the user's pBillable.
            If UseLowestLVL <> "" Then
                'If the lowest level is No, overwrite the billstatus the user has selected on the UI and store billstatus as NO
                If UseLowestLVL = "0" Then
                    lt_TimeEntry.Billable = "0"
                Else
                    lt_TimeEntry.Billable = "-1"
                End If
            Else
                lt_TimeEntry.Billable = pBillable 'pBillable holds the value selected from the drop down on the UI
            End If

        Else
            lt_TimeEntry.Billable = pBillable 'pBillable holds the value selected from the drop down on the UI
        End If

        ' When description editing is off, the activity description replaces whatever the user
        ' typed.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            lt_TimeEntry.Description = pTEDescription
        Else
            If Not lt_TimeEntry.ActivityTable Is Nothing And lt_TimeEntry.ActivityTable.Rows.Count > 0 Then
                lt_TimeEntry.Description = CStr(lt_TimeEntry.ActivityTable.Rows(0).Item("ActivityDescription"))
            End If
        End If
        ' Any non-zero pTEOT marks the entry as overtime.
        lt_TimeEntry.IsOverTime = (pTEOT <> 0)
        lt_TimeEntry.ExtraWork = pTEXtra
        lt_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = CBool(Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL"))

        ' Both hour strings were defaulted to "0" above, so these blocks run on every call that
        ' gets here. TEHours follows the actual hours only while it equalled them. Stored 8/8 with
        ' pBHours 8 and pHours 6 gives TEHours 6 and aHours 6. With pBHours 7 instead, it gives
        ' TEHours 7 and aHours 6. Stored TEHours 7 with aHours 8 takes pBHours directly.
        If pBHours <> "" Then
            If lt_TimeEntry.TEHours = lt_TimeEntry.aHours Then
                If CDbl(pBHours) = lt_TimeEntry.aHours Then
                    lt_TimeEntry.TEHours = CDbl(pHours)
                Else
                    lt_TimeEntry.TEHours = CDbl(pBHours)
                End If
            Else
                lt_TimeEntry.TEHours = CDbl(pBHours)
            End If
        End If
        If pHours <> "" Then
            If lt_TimeEntry.TEHours = lt_TimeEntry.aHours Then
                lt_TimeEntry.TEHours = CDbl(pHours)
            End If
            lt_TimeEntry.aHours = CDbl(pHours)
        End If
        ' An empty MinTimeIncrement session value is replaced by "0.25" and kept in session for
        ' later calls.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If
        ' A non-numeric setting counts as 0, which turns EvaluateApplyToBHoursOnly off; any other
        ' integer turns it on.
        lds_ApplyToBhourOnly = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
        If Not IsNumeric(lds_ApplyToBhourOnly) Then lds_ApplyToBhourOnly = CStr(0)
        If CInt(lds_ApplyToBhourOnly) = 0 Then
            lt_TimeEntry.EvaluateApplyToBHoursOnly = False
        Else
            lt_TimeEntry.EvaluateApplyToBHoursOnly = True
        End If
        lt_TimeEntry.MinimumTimeIncrement = CDbl(CDec(gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement")))))
        ' Approved entries are left untouched unless posted edits are allowed. That branch does
        ' nothing, so the function reaches its end and returns False with no message.
        If lt_TimeEntry.IsApproved <> 0 AndAlso Session("gi_TEAllowPostedEdit") = False Then
            'Approved time cannot be revised.
        Else
            ' Bill status "P" or "L" requires the billed-edit permission; without it the call
            ' returns False with no message.
            If lt_TimeEntry.BillStatus = "P" Or lt_TimeEntry.BillStatus = "L" Then
                If Session("gi_TEAllowBilledEdit") = False Then
                    Return False
                End If
            End If

            ' The date is wrapped in # delimiters, the Visual Basic and Access date-literal form.
            lt_TimeEntry.TEDate = "#" & pDate & "#"
            lt_TimeEntry.FirstDayOfWeek = CInt(Session("FirstDayOfWeek"))
            If pMemoUpdated = True Then
                lt_TimeEntry.Memo = pMemo
            End If
            ' The classification from gf_CheckSFSClassification is used first; an empty result
            ' falls back to gf_GetClassification.
            lt_TimeEntry.TEClassification = gf_CheckSFSClassification(pProject, pActivity, txtEmpProj.Text.Trim)
            If lt_TimeEntry.TEClassification = "" Then
                lt_TimeEntry.TEClassification = gf_GetClassification(lt_TimeEntry.TEClassification, pProject, pEmployee)
            End If
            ' The save runs only when no closing date is set or pDate is strictly after it.
            ' Otherwise a client alert is registered and the function ends returning False.
            If Session("gs_ClosingDate") Is Nothing OrElse Session("gs_ClosingDate").ToString.Trim = "" OrElse CDate(pDate) > CDate(Session("gs_ClosingDate")) Then
                'Call Method to update the time entry
                Dim lBoolret As Boolean
                lBoolret = lt_TimeEntry.UpdateTimeEntry(ld_OldHours)
                Dim lfailedGUIDArray As String = ""

                ' On failure, the ID and error text are appended as a "TEID,message" pair to
                ' fs_notupdatedGUIDArray, comma-joined after any earlier pairs.
                If lBoolret = False Then
                    lfailedGUIDArray = pTEID + "," + lt_TimeEntry.ErrorMessage
                    If fs_notupdatedGUIDArray = "" Then
                        fs_notupdatedGUIDArray = lfailedGUIDArray
                    Else
                        fs_notupdatedGUIDArray = fs_notupdatedGUIDArray + "," + lfailedGUIDArray
                    End If
                    rtnMessage = lt_TimeEntry.ErrorMessage
                    Return lBoolret
                Else
                    rtnMessage = lt_TimeEntry.ReturnMessage
                    Return lBoolret
                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> " &
                                                                                                          "BRINOMEXShowModalAlert('" & Page.Title & "','" & "Time Entries with date prior to the closing date cannot be updated." & "'); " &
                                                                                                          "</script>")
            End If
        End If

    End Function

    ''' <summary>
    ''' Deletes one time entry after checks in a fixed order: delete permission, active project and
    ''' activity, closing date, then vendor bill. Nothing is returned. Each outcome appends a
    ''' "TEID,message" pair to fs_deletedGUIDArray or fs_notdeletedGUIDArray, comma-joined after any
    ''' earlier pairs.
    ''' </summary>
    Private Sub fp_Delete(ByVal pTEID As String, ByVal pNewProjectID As String, ByVal pActivityID As String)
        Dim ls_Sql As String
        Dim laTEDate As String
        Dim lt_TimeEntry As BQWS_TimeEntry.TimeEntry
        Dim lds_CheckVendor As String
        Dim lds_vendorBillID As String
        Dim lfailedGUIDArray As String

        If Session("giTEAllowDelete") = True Then
            'Security permissions allow delete

            If IsProjectOrItemID_Active(pNewProjectID, pActivityID, True) <> "" Then
                'Check Project or activity for is inactive or deleted
                lfailedGUIDArray = pTEID & ",This entry can not be deleted because the Project or Activity ID is either inactive or has been deleted."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = lfailedGUIDArray
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + lfailedGUIDArray
                End If
            Else

                ' The GUID literal depends on the provider. SQL gets a quoted, braced string with
                ' single quotes doubled; other providers get a {guid {...}} literal built from
                ' fp_GuidText.
                ls_Sql = "SELECT TEDate FROM TimeEntry WHERE "
                If Session("gs_DataProvider") = "SQL" Then
                    ls_Sql += "TEID = '{" & Replace(pTEID, "'", "''") & "}';"
                Else
                    ls_Sql += "TEID = {guid {" & fp_GuidText(pTEID) & "}};"
                End If

                laTEDate = mdlGDataAccess.gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
                ' A missing date becomes "01/01/1900" so that CDate succeeds. Such an entry then
                ' counts as on or before any later closing date and is refused when a closing date
                ' is set.
                If laTEDate = "" Then
                    laTEDate = "01/01/1900"
                End If
                ' Added check to see if the closing date has been set
                If Not Session("gs_ClosingDate") Is Nothing AndAlso Session("gs_ClosingDate").ToString.Trim <> "" AndAlso CDate(laTEDate) <= CDate(Session("gs_ClosingDate")) Then
                    ' Entries dated on the closing date itself are refused too, which matches the
                    ' strictly-later rule in updateTimeEntry.
                    lfailedGUIDArray = pTEID & ",This entry can not be deleted due to company closing date."
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = lfailedGUIDArray
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + lfailedGUIDArray
                    End If
                Else
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lds_CheckVendor = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & Replace(pTEID, "'", "''") & "}';"
                    Else
                        lds_CheckVendor = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {guid {" & fp_GuidText(pTEID) & "}};"
                    End If
                    lds_vendorBillID = ""
                    lds_vendorBillID = mdlGDataAccess.gf_ExecuteQueryScalar(lds_CheckVendor, Session("cnGlobal"))
                    ' Any non-empty VendorBillID blocks deletion.
                    If lds_vendorBillID <> "" Then
                        lfailedGUIDArray = pTEID & ",This entry can not be deleted due to vendor bill."
                        If fs_notdeletedGUIDArray = "" Then
                            fs_notdeletedGUIDArray = lfailedGUIDArray
                        Else
                            fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + lfailedGUIDArray
                        End If
                    Else
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            lt_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQWS_DataBaseType.MSAccess)
                        Else
                            lt_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQWS_DataBaseType.SQL)
                        End If

                        ' After DeleteTimeEntry, the entry is removed from workflow. A change-ID
                        ' history record is then written with the same ID as both old and new
                        ' value, under the current user.
                        lt_TimeEntry.DeleteTimeEntry(pTEID)

                        Call gf_DeleteFromWorkFlow(pTEID, True, Nothing, CStr(enWorkFlowScreens.TimeEntry))
                        Call gp_ChangeIDHistoryAddRecord(BQENUMS.ChangeIDType.TimeEntryID, "TimeEntry", pTEID, pTEID, CStr(Session("gs_UserID")))


                        ' The success pair goes to fs_deletedGUIDArray in the same "TEID,message"
                        ' format as the failure lists.
                        lfailedGUIDArray = pTEID & ",This entry was deleted sucessfully."
                        If fs_deletedGUIDArray = "" Then
                            fs_deletedGUIDArray = lfailedGUIDArray
                        Else
                            fs_deletedGUIDArray = fs_deletedGUIDArray + "," + lfailedGUIDArray
                        End If
                    End If 'lds_vendorBillID
                End If
            End If  'IsProjectOrItemID_Active(pNewProjectID, pActivityID, True) <> ""
        Else
            lfailedGUIDArray = pTEID & ",This entry can not be deleted due to security permissions."
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = lfailedGUIDArray
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + lfailedGUIDArray
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalizes a GUID string for the non-SQL literal: "{0F8FAD5B-D9CB-469F-A165-70867728950E}"
    ''' becomes "0f8fad5b-d9cb-469f-a165-70867728950e", hyphenated and without braces. Text that
    ''' does not parse yields the empty GUID's text instead, so the literal stays well formed.
    ''' </summary>
    Private Shared Function fp_GuidText(ByVal pValue As String) As String
        Dim lg_Value As Guid
        If Guid.TryParse(pValue, lg_Value) Then
            Return lg_Value.ToString("D")
        End If
        Return Guid.Empty.ToString("D")
    End Function
End Class
