' Decides, for one new time entry, whether to set the page's fi_isOT and fi_isComp values to -1.
' fp_CompOTCheck reads the employee's AutoOTCheck, StandardHours and StandardDayHours through
' gf_ExecuteQueryScalar on the Session("cnGlobal") connection. It then compares them with
' TimeEntry.aHours already stored for the entry's day or week. Overtime is checked only when
' AutoOTCheck is set, while the comp check runs for any employee with positive weekly hours.
' Session values FirstDayOfWeek, gs_DataProvider and the four gs_DefaultGEN activity IDs must be
' set before the call.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration.ConfigurationManager


Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Nothing is returned and neither flag is cleared first, so a flag keeps its prior value when
    ''' no condition below matches.
    ''' </summary>
    Private Sub fp_CompOTCheck(ByVal pTEDate As Date, ByVal pEmployeeID As String, ByVal pHours As Decimal, ByVal pActivityID As String)
        Dim ldd_BeginDate As Date, ldd_EndDate As Date, li_Amount As Int16
        Dim lsAutoOTCheck As String
        Dim lsSQL As String = String.Empty
        lsAutoOTCheck = "0"
        Dim work As String = String.Empty
        ' Doubling single quotes lets the ID sit inside the quoted SQL literals in every query
        ' below.
        Dim lsEmployeeID As String = Replace(pEmployeeID, "'", "''")

        lsSQL = "SELECT AutoOTCheck FROM Employee WHERE EmployeeID = '" & lsEmployeeID & "';"
        lsAutoOTCheck = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
        ' A missing or null value becomes "0", so CBool later yields False instead of failing on
        ' an empty string.
        If String.IsNullOrEmpty(lsAutoOTCheck) Then lsAutoOTCheck = "0"

        lsSQL = "SELECT StandardHours FROM Employee WHERE EmployeeID = '" & lsEmployeeID & "';"
        work = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
        ' A missing StandardHours becomes 0, which skips both weekly checks further down.
        If work = "" Then work = "0"

        Dim ldd_StandardDayHours As Single
        ' CSng keeps fractional hours, so 37.5 stays 37.5.
        Dim ldd_StandardHours As Single = CSng(work)
        Dim ldb_TotalHours As Single, ldb_OldTotalHours As Single

        'existed O.T. calculator
        If CBool(lsAutoOTCheck) = True Then
            lsSQL = "SELECT StandardDayHours FROM Employee WHERE EmployeeID = '" & lsEmployeeID & "';"
            work = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If work = "" Then work = "0"
            ldd_StandardDayHours = CSng(work)

            ' A zero or missing daily standard skips the daily check entirely.
            If ldd_StandardDayHours > 0.0 Then      ' If Standard daily Hours.
                ldd_BeginDate = pTEDate
                ' Get total work hours in one day.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & lsEmployeeID & _
                                    "' AND TimeEntry.TEDate = '" & ldd_BeginDate & "';"
                Else
                    lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & lsEmployeeID & _
                                    "' AND TimeEntry.TEDate = #" & ldd_BeginDate & "#;"
                End If
                work = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                ' SUM over no matching rows returns nothing, which is counted as 0 hours already
                ' booked.
                If String.IsNullOrEmpty(work) Then        ' If Read NoRecord
                    ldb_TotalHours = CSng("0")
                Else
                    ldb_TotalHours = Convert.ToSingle(work)
                End If
                ldb_OldTotalHours = ldb_TotalHours
                ldb_TotalHours += Convert.ToSingle(pHours)

                ' Both the new total and the hours booked before this entry must exceed the daily
                ' standard, and the activity must match none of the four session default IDs. With
                ' a standard of 8, 9 booked plus 2 new flags overtime, but 7 booked plus 2 new
                ' does not.
                If ldb_TotalHours > ldd_StandardDayHours And (pActivityID <> Session("gs_DefaultGENVAC") And pActivityID <> Session("gs_DefaultGENSICK") And pActivityID <> Session("gs_DefaultGENHOL") And pActivityID <> Session("gs_DefaultGENCOMP")) AndAlso ldb_TotalHours - Convert.ToSingle(pHours) > ldd_StandardDayHours Then         ' If Over O.T.
                    fi_isOT = -1
                End If
            End If

            If ldd_StandardHours > 0.0 Then             ' If Standard Weekly Hours
                ldd_BeginDate = pTEDate
                ' Weekday counts Sunday as 1 through Saturday as 7. With FirstDayOfWeek 2, a
                ' Wednesday (4) moves back 2 days to Monday. A Sunday (1) gives +1, and the extra
                ' -7 turns that into the previous Monday.
                If Weekday(ldd_BeginDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then   ' if not first day of week
                    li_Amount = -1 * (Weekday(ldd_BeginDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                    ldd_BeginDate = DateAdd(DateInterval.Day, li_Amount, ldd_BeginDate)
                    If li_Amount > 0 Then
                        ldd_BeginDate = DateAdd(DateInterval.Day, -7, ldd_BeginDate)
                    End If
                End If
                ' The week runs from its first day through six days later, both ends included by
                ' BETWEEN.
                ldd_EndDate = DateAdd("d", 6, ldd_BeginDate)

                ' Get total work hours in one week.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ldd_BeginDate = FormatDateTime(ldd_BeginDate, DateFormat.GeneralDate)
                    ldd_EndDate = FormatDateTime(ldd_EndDate, DateFormat.GeneralDate)
                    lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & lsEmployeeID & _
                                            "' AND TimeEntry.TEDate BETWEEN '" & ldd_BeginDate & "' AND '" & ldd_EndDate & "';"
                Else
                    ldd_BeginDate = FormatDateTime(ldd_BeginDate, DateFormat.ShortDate)
                    ldd_EndDate = FormatDateTime(ldd_EndDate, DateFormat.ShortDate)
                    lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & lsEmployeeID & _
                                            "' AND TimeEntry.TEDate BETWEEN #" & ldd_BeginDate & "# AND #" & ldd_EndDate & "#;"
                End If
                work = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                If String.IsNullOrEmpty(work) Then        ' If Read NoRecord
                    ldb_TotalHours = CSng("0")
                Else
                    ldb_TotalHours = Convert.ToSingle(work)
                End If
                ldb_OldTotalHours = ldb_TotalHours

                ' Now, we count the current timeentry record.
                ldb_TotalHours += Convert.ToSingle(pHours)

                ' Same rule as the daily check against the weekly standard. With 40 standard
                ' hours, 41 booked plus 3 new flags overtime, but exactly 40 booked does not,
                ' because the comparison is strict.
                If ldb_TotalHours > ldd_StandardHours And (pActivityID <> Session("gs_DefaultGENVAC") And pActivityID <> Session("gs_DefaultGENSICK") And pActivityID <> Session("gs_DefaultGENHOL") And pActivityID <> Session("gs_DefaultGENCOMP")) AndAlso ldb_TotalHours - Convert.ToSingle(pHours) > ldd_StandardHours Then           ' If this record over O.T.
                    If CBool(lsAutoOTCheck) = True Then                 ' Check this employee is set in AutoOTCheck.
                        fi_isOT = -1
                    Else                                                ' If this employee isn't set in the AutoOTCheck.
                        fi_isOT = 0
                    End If
                End If
            End If
        End If

        ' The comp check runs outside the AutoOTCheck branch and recomputes the week start the
        ' same way as above.
        ldd_BeginDate = pTEDate
        If ldd_StandardHours > 0.0 Then
            If Weekday(ldd_BeginDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                li_Amount = -1 * (Weekday(ldd_BeginDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                ldd_BeginDate = DateAdd(DateInterval.Day, li_Amount, ldd_BeginDate)
                If li_Amount > 0 Then
                    ldd_BeginDate = DateAdd(DateInterval.Day, -7, ldd_BeginDate)
                End If
            End If
            ldd_EndDate = DateAdd("d", 6, ldd_BeginDate)

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ldd_BeginDate = FormatDateTime(ldd_BeginDate, DateFormat.GeneralDate)
                ldd_EndDate = FormatDateTime(ldd_EndDate, DateFormat.GeneralDate)
                lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & lsEmployeeID & _
                                        "' AND TimeEntry.TEDate BETWEEN '" & ldd_BeginDate & "' AND '" & ldd_EndDate & "';"
            Else
                ldd_BeginDate = FormatDateTime(ldd_BeginDate, DateFormat.ShortDate)
                ldd_EndDate = FormatDateTime(ldd_EndDate, DateFormat.ShortDate)
                lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & lsEmployeeID & _
                                        "' AND TimeEntry.TEDate BETWEEN #" & ldd_BeginDate & "# AND #" & ldd_EndDate & "#;"
            End If
            work = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If String.IsNullOrEmpty(work) Then        ' If Read NoRecord
                ldb_TotalHours = CSng("0")
            Else
                ldb_TotalHours = Convert.ToSingle(work)
            End If
            ldb_OldTotalHours = ldb_TotalHours
            ldb_TotalHours += Convert.ToSingle(pHours)

            ' Unlike the overtime checks, this test uses >=, so reaching the weekly standard
            ' already counts. With 40 standard hours, 40 booked plus 1 new sets fi_isComp,
            ' although the weekly overtime check above would not fire.
            If ldb_TotalHours >= ldd_StandardHours And (pActivityID <> Session("gs_DefaultGENVAC") And pActivityID <> Session("gs_DefaultGENSICK") And pActivityID <> Session("gs_DefaultGENHOL") And pActivityID <> Session("gs_DefaultGENCOMP")) AndAlso ldb_TotalHours - Convert.ToSingle(pHours) >= ldd_StandardHours Then
                fi_isComp = -1
            End If
        End If
    End Sub

End Class
