' Code-behind for an hours-allocation page that spreads hours over WEEK1..WEEKn interval columns,
' where an interval is a week or, when ddInterval is "Month", a calendar month. It builds the date
' range of each interval and moves the displayed period in 35-day steps. It redistributes hours
' above a per-interval cap (40, or 180 for months) into later intervals, either per row or per
' employee across rows. It adds "Other Tasks" rows so that a detail table's hours add up to its
' summary table's hours. fp_GetDefaults must run before fp_GetDateFilter's week branch, because
' that branch reads fs_FirstDay; fi_NumberofIntervals sets how many interval columns every loop
' touches.
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI
Imports BQTime.DataManager.ADO
Imports System.Math

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Localized name of the first day of the week, as taken from CurrentCulture DayNames in
    ''' fp_GetDefaults.
    ''' </summary>
    Private fs_FirstDayStr As String

    ''' <summary>
    ''' When unchecked, fp_InformAboutConflicts returns without querying the database.
    ''' </summary>
    Protected WithEvents chk_Conflict As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' fp_fillCalView reads its column index map from this grid before filling it.
    ''' </summary>
    Protected WithEvents gridCalview As Global.System.Web.UI.WebControls.GridView

    ''' <summary>
    ''' Caps each interval of a row at the limit and pushes the hours above the cap into later
    ''' intervals of the same row; the table is changed in place and also returned.
    ''' </summary>
    Private Function fp_EarlyFinishQueryBuild(pDataTable As DataTable) As DataTable
        Try
            ''**************************************************
            ' 1ros te fwras, alla 40 if is month 180
            ' pame sto 2o cell mexri sto kelpho
            ' ama perax apo ta 40 prosheta ston epomeno tha mou perasei
            ''**************************************************
            Dim lii_Cnt3 As Integer
            Dim ldcim_limit As Decimal
            Dim lddi_Extrahrs As Double
            Dim lii_msgpost As Integer
            ldcim_limit = 40

            If ddInterval.SelectedItem.Text = "Month" Then
                ldcim_limit = 180
            End If

            For lii_Cnt3 = 0 To pDataTable.Rows.Count - 1
                lddi_Extrahrs = 0
                ' WEEK1 has no earlier interval to receive hours from, so it can only give up its
                ' excess.
                If pDataTable.Rows(lii_Cnt3).Item("WEEK1") > ldcim_limit Then
                    lddi_Extrahrs = pDataTable.Rows(lii_Cnt3).Item("WEEK1") - ldcim_limit
                    pDataTable.Rows(lii_Cnt3).Item("WEEK1") = ldcim_limit
                End If

                For lii_msgpost = 2 To fi_NumberofIntervals
                    If pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) > ldcim_limit Then
                        lddi_Extrahrs = lddi_Extrahrs + (pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) - ldcim_limit)
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) = ldcim_limit
                    ElseIf (pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) + lddi_Extrahrs) > ldcim_limit Then
                        lddi_Extrahrs = lddi_Extrahrs + (pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) - ldcim_limit)
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) = ldcim_limit
                    Else
                        ' Everything carried fits here, so the carry is used up. Any carry still
                        ' left after the last interval is not written back to the row.
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_msgpost) += lddi_Extrahrs
                        lddi_Extrahrs = 0
                    End If
                Next

            Next
            Return pDataTable
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same capping as fp_EarlyFinishQueryBuild, except that the cap applies to each employee's
    ''' total per interval across all rows with the same EID, so earlier rows take priority over
    ''' later ones.
    ''' </summary>
    Private Function fp_EarlyFinishDetailQueryBuild(pDataTable As DataTable) As DataTable
        Try
            ''**************************************************
            ' 1ros te fwras, alla 40 if is month 180 per employee
            ' pame sto 2o cell mexri sto kelpho
            ' ama perax apo ta 40 prosheta ston epomeno tha mou perasei
            ''**************************************************
            Dim lii_Cnt3 As Integer
            Dim ldcim_limit As Decimal
            Dim lddi_Extrahrs As Decimal
            Dim ls_EID As String
            Dim lii_Counter As Integer = 0
            ' Keyed by EID followed by "WEEK" and the interval number, it holds the hours already
            ' placed for that employee in that interval. Every branch leaves the value at or below
            ' the limit, which is why the exact equality test below detects a full interval.
            Dim lddi_PreviousRowMaxHrs As Dictionary(Of String, Decimal)
            lddi_PreviousRowMaxHrs = New Dictionary(Of String, Decimal)
            ldcim_limit = 40

            If ddInterval.SelectedItem.Text = "Month" Then
                ldcim_limit = 180
            End If

            For lii_Cnt3 = 0 To pDataTable.Rows.Count - 1
                ls_EID = pDataTable.Rows(lii_Cnt3).Item("EID")
                ' The carry restarts for each row; only the per-employee totals persist across
                ' rows.
                lddi_Extrahrs = 0
                For lii_Counter = 1 To fi_NumberofIntervals
                    If lddi_PreviousRowMaxHrs.ContainsKey(ls_EID & "WEEK" & lii_Counter) = False Then
                        lddi_PreviousRowMaxHrs.Add(ls_EID & "WEEK" & lii_Counter, 0)
                    End If
                    ' The interval is already full for this employee, so the whole cell moves into
                    ' the carry and the cell becomes 0.
                    If lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter) = ldcim_limit Then
                        lddi_Extrahrs += pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter)
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) = 0
                    ElseIf pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) + lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter) > ldcim_limit Then
                        lddi_Extrahrs += pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) - (ldcim_limit - lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter))
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) = ldcim_limit - lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter)
                        lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter) += pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter)
                    ElseIf (pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) + lddi_Extrahrs + lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter)) > ldcim_limit Then
                        lddi_Extrahrs += pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) - (ldcim_limit - lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter))
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) = ldcim_limit - lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter)
                        lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter) += pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter)
                    Else
                        ' The cell plus the whole carry fit, so the carry is used up and the
                        ' employee's total grows by the new cell value.
                        pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter) += lddi_Extrahrs
                        lddi_Extrahrs = 0
                        lddi_PreviousRowMaxHrs(ls_EID & "WEEK" & lii_Counter) += pDataTable.Rows(lii_Cnt3).Item("WEEK" & lii_Counter)
                    End If
                Next

            Next
            Return pDataTable
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Moves the period forward by 35 days, then saves and redraws. Saving comes first because
    ''' fp_fillCalView begins by reading the user settings back.
    ''' </summary>
    Private Sub fp_NextSevenWeeks()
        Dim ldt_Date As Date
        Dim ls_Date As String
        Dim ldt_UseDate As DateTime
        ldt_Date = CDate(txtPeriodIncluding.Text)
        ls_Date = gf_ConvertDateToString(ldt_Date.Day, ldt_Date.Month, ldt_Date.Year)
        ldt_UseDate = DateValue(ls_Date)
        ldt_UseDate = DateAdd(DateInterval.Day, 5 * 7, ldt_UseDate)
        txtPeriodIncluding.Text = ldt_UseDate
        fp_SaveCalViewUserSettings()
        fp_fillCalView()

    End Sub
    Private Sub fp_PreviousSevenWeeks()
        Dim ldt_Date As Date
        Dim ls_Date As String
        Dim ldt_UseDate As DateTime
        ldt_Date = CDate(txtPeriodIncluding.Text)
        ls_Date = gf_ConvertDateToString(ldt_Date.Day, ldt_Date.Month, ldt_Date.Year)
        ldt_UseDate = DateValue(ls_Date)
        ' Moves back 35 days, the five weeks that the grid shows.
        ldt_UseDate = DateAdd(DateInterval.Day, -5 * 7, ldt_UseDate)
        txtPeriodIncluding.Text = ldt_UseDate
        fp_SaveCalViewUserSettings()
        fp_fillCalView()
    End Sub
    ''' <summary>
    ''' Warns the user when the employee already has assignments whose StartDate..EndDate range
    ''' contains pStartDate, leaving out the line being edited. It does nothing when the checkbox is
    ''' off or when the date or employee ID is empty.
    ''' </summary>
    Private Sub fp_InformAboutConflicts(ByVal pStartDate As String, ByVal pEmployeeID As String, ByVal pLineID As String)

        Dim ls_SQLString As String
        Dim ls_Msg As String
        Dim lii_Count As Integer
        Dim lvt_LineID As String

        If chk_Conflict.Checked = True Then
            If Not String.IsNullOrEmpty(pStartDate) Then
                If Not String.IsNullOrEmpty(pEmployeeID) Then
                    lvt_LineID = pLineID.ToString()
                    ls_SQLString = "SELECT COUNT(*) FROM EmployeeProjectData WHERE "
                    ls_SQLString += "(EmployeeID = '" & Replace(pEmployeeID.ToString(), "'", "''") & "') "
                    ' SQL Server takes dates as quoted strings; the other provider takes dates
                    ' between # signs and a GUID literal, so LineID there must parse as a Guid or
                    ' New Guid throws.
                    If Session("gs_DataProvider") = "SQL" Then
                        ls_SQLString += "AND ((StartDate <= '" & MakeUSDATE(CDate(pStartDate), False) & "') and (EndDate >= '" & MakeUSDATE(CDate(pStartDate), False) & "'))"
                        If lvt_LineID <> "" Then
                            ls_SQLString += " AND (LineID <> '" & Replace(lvt_LineID, "'", "''") & "');"
                        End If
                    Else
                        ls_SQLString += "AND ((StartDate <= #" & MakeUSDATE(CDate(pStartDate), False) & "#) and (EndDate >= #" & MakeUSDATE(CDate(pStartDate), False) & "#))"
                        If lvt_LineID <> "" Then
                            ls_SQLString += " AND (LineID <> {guid {" & New Guid(lvt_LineID).ToString() & "}});"
                        End If
                    End If
                    ' Only the count is used; its value selects the singular or plural wording of
                    ' the message.
                    lii_Count = gf_ExecuteQueryScalar(ls_SQLString, Session("cnGlobal"), True)
                    If lii_Count > 0 Then
                        If lii_Count > 1 Then
                            ls_Msg = "There are " & lii_Count & " tasks assigned "
                        Else
                            ls_Msg = "There is already a task assigned "
                        End If
                        ls_Msg &= "to " & pEmployeeID & " that conflicts with the "

                        ls_Msg &= "date of this task."
                        Alert.Show(ls_Msg, "", False, "", Me.Page.Title)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves the configured first day of the week into fs_FirstDay, a number from "1" to "7" in
    ''' VB Weekday numbering, where "1" is the culture's DayNames(0).
    ''' </summary>
    Private Sub fp_GetDefaults()
        Dim dayNamesArray As String()

        ''Obtain FirstDayWeek
        fs_FirstDay = "2"
        ' The stored setting defaults to DayNames(0) and is converted to a number that is used
        ' 1-based below; a value outside 1..7 would index past the DayNames array.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        dayNamesArray = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
        If Trim(Session("FirstDayOfWeek")) = "" Then
            fs_FirstDayStr = dayNamesArray(0)
        Else
            fs_FirstDayStr = dayNamesArray(Convert.ToInt32(CDec(Session("FirstDayOfWeek")) - 1))
        End If

        ' Maps the day name back to its array position plus one; for example, DayNames(1) gives
        ' "2". A name matching none of positions 1..6 falls to "1".
        Select Case fs_FirstDayStr.ToLower
            Case dayNamesArray(1).ToLower
                fs_FirstDay = "2"
            Case dayNamesArray(2).ToLower
                fs_FirstDay = "3"
            Case dayNamesArray(3).ToLower
                fs_FirstDay = "4"
            Case dayNamesArray(4).ToLower
                fs_FirstDay = "5"
            Case dayNamesArray(5).ToLower
                fs_FirstDay = "6"
            Case dayNamesArray(6).ToLower
                fs_FirstDay = "7"
            Case Else
                fs_FirstDay = "1"
        End Select
    End Sub

    ''' <summary>
    ''' Works out the period that contains pDate and returns it only through the ByRef fromDate and
    ''' toDate, which hold dates converted to strings.
    ''' </summary>
    Private Function fp_GetDateFilter(ByVal pDate As Date, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "", Optional pMakeUSDATE As Boolean = True) As String
        Dim lsh_Diff As Int16

        Dim lvdt_FromDate As String = "01/01/1900"
        Dim lvdt_ToDate As String = "01/01/2099"

        lvdt_FromDate = pDate

        If ddInterval.SelectedValue = "Month" Then
            Dim tmpDate As Date
            tmpDate = CDate(lvdt_FromDate)
            ' Moves the date back to the 1st of its month; for example, the 15th moves back 14
            ' days.
            If tmpDate.Day <> 1 Then
                lvdt_FromDate = DateAdd(DateInterval.Day, ((-1) * CDate(lvdt_FromDate).Day + 1), CDate(lvdt_FromDate))
            End If
            ' The end date is the day before the 1st of the month eleven months later, so a period
            ' starting on the 1st of a month ends on the last day of the tenth month after it.
            lvdt_ToDate = DateAdd(DateInterval.Month, 11, CDate(lvdt_FromDate))
            lvdt_ToDate = DateAdd(DateInterval.Day, -1, CDate(lvdt_ToDate))
            fromDate = lvdt_FromDate
            toDate = lvdt_ToDate
        Else
            ' Snaps back to the most recent week start. With fs_FirstDay "2" and a date whose
            ' Weekday is 1, the diff is +1, which would move forward to the next start day, so 7
            ' more days are subtracted to reach the previous one.
            If Weekday(CDate(lvdt_FromDate)) <> CInt(fs_FirstDay) Then
                lsh_Diff = ((-1) * (Weekday(CDate(lvdt_FromDate)) - CInt(fs_FirstDay)))
                lvdt_FromDate = DateAdd(DateInterval.Day, lsh_Diff, CDate(lvdt_FromDate))
                If lsh_Diff > 0 Then
                    lvdt_FromDate = DateAdd(DateInterval.Day, -7, CDate(lvdt_FromDate))
                End If
            End If
            ' The week ends six days after its start day.
            lvdt_ToDate = DateAdd("d", 7 * 1 - 1, CDate(lvdt_FromDate))
            fromDate = lvdt_FromDate
            fromDate = lvdt_FromDate
            toDate = lvdt_ToDate
        End If

        If pMakeUSDATE = True Then
            lvdt_FromDate = MakeUSDATE(CDate(lvdt_FromDate), False)
            lvdt_ToDate = MakeUSDATE(CDate(lvdt_ToDate), False)
        End If
    End Function

    ''' <summary>
    ''' Fills 1-based entries 1..fi_NumberofIntervals of both arrays, so each array needs that upper
    ''' bound; entry 0 is not written.
    ''' </summary>
    Private Sub fp_FillDateRangeArrays(ByRef pStartDate() As String, ByRef pEndDate() As String, ByVal pSelectedDate As DateTime, ByVal pMode As String, Optional pMakeUSDATE As Boolean = True)
        Dim lii_Cnt2 As Int32

        ' An empty mode is treated as weekly.
        If pMode = "" Then
            pMode = "Week"
        End If
        If (pMode = "Month") Then
            ' Month mode snaps to the 1st and also stores that date in fs_FromDateString. Week
            ' mode uses pSelectedDate as given and leaves that field unchanged.
            If pSelectedDate.Day <> 1 Then
                pSelectedDate = DateAdd(DateInterval.Day, ((-1) * pSelectedDate.Day + 1), pSelectedDate)
            End If
            fs_FromDateString = pSelectedDate
            If pMakeUSDATE = True Then
                fs_FromDateString = MakeUSDATE(CDate(fs_FromDateString), False)
            End If
        End If

        For lii_Cnt2 = 1 To fi_NumberofIntervals
            Select Case pMode
                Case "Month"
                    If pMakeUSDATE = True Then
                        ' Month i runs from the 1st of month i-1 after the start to the day before
                        ' the 1st of month i; for example, interval 2 covers the second month in
                        ' full.
                        pStartDate(lii_Cnt2) = MakeUSDATE(DateAdd(DateInterval.Month, (lii_Cnt2 - 1), CDate(pSelectedDate)), False)
                        pEndDate(lii_Cnt2) = MakeUSDATE(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, (lii_Cnt2), CDate(pSelectedDate))), False)
                    Else
                        pStartDate(lii_Cnt2) = DateAdd(DateInterval.Month, (lii_Cnt2 - 1), CDate(pSelectedDate))
                        pEndDate(lii_Cnt2) = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, (lii_Cnt2), CDate(pSelectedDate)))
                    End If
                Case Else
                    If pMakeUSDATE = True Then
                        ' Week i covers days 7(i-1) to 7i-1 after pSelectedDate; for example,
                        ' interval 2 covers days 7 through 13.
                        pStartDate(lii_Cnt2) = MakeUSDATE(DateAdd(DateInterval.Day, 7 * (lii_Cnt2 - 1), CDate(pSelectedDate)), False)
                        pEndDate(lii_Cnt2) = MakeUSDATE(DateAdd(DateInterval.Day, 7 * (lii_Cnt2) - 1, CDate(pSelectedDate)), False)
                    Else
                        pStartDate(lii_Cnt2) = DateAdd(DateInterval.Day, 7 * (lii_Cnt2 - 1), CDate(pSelectedDate))
                        pEndDate(lii_Cnt2) = DateAdd(DateInterval.Day, 7 * (lii_Cnt2) - 1, CDate(pSelectedDate))
                    End If
            End Select
        Next lii_Cnt2
    End Sub

    ''' <summary>
    ''' Reloads the saved settings, rebuilds the column map, then fills the grid by employee or by
    ''' project.
    ''' </summary>
    Private Sub fp_fillCalView()
        fp_GetCalViewUserSettings()

        colCalViewGrid = gf_fillColumnIndexFromGrid(gridCalview)
        ' The employee label is checked first, so dropdown text containing both labels shows by
        ' employee; text containing neither leaves the grid unfilled.
        If ddViewByCalView.SelectedItem.Text.Contains(Session("gs_Employee_CusLabels_0")) Then
            fp_fillCalViewByEmployee()
        ElseIf ddViewByCalView.SelectedItem.Text.Contains(Session("gs_Project_CusLabels_0")) Then
            fp_fillCalViewByProject()
        End If
    End Sub

    ''' <summary>
    ''' For each summary row, compares its Actual Hours with the sum over pSubTable rows whose EID
    ''' equals its ID. A difference is absorbed into an employee-group row, or else balanced by an
    ''' added "Other Tasks" row.
    ''' </summary>
    Private Sub fp_AddMissingRows(ByRef pMaintable As DataTable, ByVal pSubTable As DataTable, ByVal pViewBy As String)
        Dim lii_Cnt As Int32
        Dim ls_ID As String
        Dim ls_ActualHrs As String
        Dim rowCollection() As DataRow
        Dim ldcm_Value As Decimal
        Dim lii_Cnt2 As Int32
        Dim drow As DataRow
        Dim lii_Cnt3 As Int32
        Dim lb_EmployeeGroupExist As Boolean

        If pMaintable IsNot Nothing AndAlso pMaintable.Rows.Count > 0 Then
            For lii_Cnt = 0 To pMaintable.Rows.Count - 1
                If pViewBy = "Project" Then
                    ls_ID = pMaintable.Rows(lii_Cnt).Item("ID") & ""
                Else
                    ls_ID = pMaintable.Rows(lii_Cnt).Item("ID") & ""
                End If
                ' A null or empty Actual Hours counts as 0.
                ls_ActualHrs = pMaintable.Rows(lii_Cnt).Item("Actual Hours") & ""
                If ls_ActualHrs = "" Then
                    ls_ActualHrs = "0"
                End If
                If pSubTable IsNot Nothing AndAlso pSubTable.Rows.Count > 0 Then
                    If pViewBy = "Project" Then
                        rowCollection = pSubTable.Select("EID = '" & Replace(ls_ID, "'", "''") & "'")
                    Else
                        rowCollection = pSubTable.Select("EID = '" & Replace(ls_ID, "'", "''") & "'")
                    End If
                    ldcm_Value = 0
                    ' An ID with no matching detail rows gets no balancing row.
                    If rowCollection IsNot Nothing AndAlso rowCollection.Length > 0 Then
                        For lii_Cnt2 = 0 To rowCollection.Length - 1
                            ldcm_Value += IIf(IsDBNull(rowCollection(lii_Cnt2).Item("Actual Hours")), 0, rowCollection(lii_Cnt2).Item("Actual Hours"))
                        Next
                        If ldcm_Value <> CDec(ls_ActualHrs) Then
                            lb_EmployeeGroupExist = False
                            If pViewBy = "Employee" Then
                                If Not IsDBNull(pMaintable.Rows(lii_Cnt).Item("IsEmployeeGroup")) Then
                                    ' In employee view, a row whose IsEmployeeGroup is -1 takes
                                    ' the detail sum as its own Actual Hours instead of getting a
                                    ' balancing row.
                                    If pMaintable.Rows(lii_Cnt).Item("IsEmployeeGroup") = -1 Then
                                        pMaintable.Rows(lii_Cnt).Item("Actual Hours") = ldcm_Value
                                        lb_EmployeeGroupExist = True
                                    End If
                                End If
                            End If
                            If lb_EmployeeGroupExist = False Then
                                drow = pSubTable.NewRow
                                If pViewBy = "Project" Then
                                    drow.Item("EID") = ls_ID
                                    drow.Item("Name") = ""
                                    drow.Item("EmployeeTitle") = "Other Tasks"
                                Else
                                    drow.Item("EID") = ls_ID
                                    drow.Item("EmployeeTitle") = "Other Tasks"
                                End If
                                ' The new row carries the difference; for example, a summary of 50
                                ' with details of 30 and 10 adds an "Other Tasks" row of 10. Its
                                ' scheduled and interval hours are 0, so it adds nothing to the
                                ' interval columns.
                                drow.Item("Actual Hours") = CDec(ls_ActualHrs) - ldcm_Value
                                drow.Item("SchHours") = 0
                                For lii_Cnt3 = 1 To fi_NumberofIntervals
                                    drow.Item("WEEK" & lii_Cnt3) = 0
                                Next
                                ' The added row is part of pSubTable, so a later summary row with
                                ' the same ID and hours finds sums that already match and adds
                                ' nothing more.
                                pSubTable.Rows.Add(drow)
                                pSubTable.AcceptChanges()
                            End If

                        End If

                    End If
                End If
            Next
        End If
    End Sub


End Class
End Namespace
