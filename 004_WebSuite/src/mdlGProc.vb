' Works out a start and end date for a named reporting period such as a week, month, quarter,
' calendar year or fiscal year, returning both through ByRef arguments. gp_selStaticDate first
' reads the week-start setting through the session's shared OleDb connection and caches it in the
' session, then branches on the trimmed, upper-cased option text. Fiscal branches read the fiscal
' year start from session key gs_CoFYBeginDate, and the "as of" branches and the fallback read
' their start from gd_FromDate, so those session values must be set before the call.
' gf_WholeMonthsSince supplies the month count that places today inside a fiscal quarter. Option
' Strict Off lets the many FormatDateTime strings be assigned back to Date variables; that
' parse-back is what removes the time of day from values built from Now.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Web
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Imports BQCore
Imports BQCore.BQConstant
Imports BQCore.BQConstant.enum_FiscalAction
Imports BQCore.BQConstant.enum_ProcessResult
Imports BQCore.BQConstant.enum_JobStatus
Imports BQCore.BQConstant.enum_TaskStatus
Imports BQCore.BQConstant.enum_TaskAction
Imports System.Data.OleDb

Partial Public Module mdlGProc

    ''' <summary>
    ''' Whole months from pStart to today. DateDiff by month counts month boundaries crossed, so one
    ''' is taken off while today's day of the month is before the start day: a start of 15 Jan
    ''' gives 2 on 2 Apr, and a start after today a negative count.
    ''' </summary>
    Public Function gf_WholeMonthsSince(ByVal pStart As Date) As Integer
        Dim li_Months As Integer = CInt(DateDiff(DateInterval.Month, pStart, Today))
        If Today.Day < pStart.Day Then li_Months = li_Months - 1
        Return li_Months
    End Function

    ''' <summary>
    ''' Option text is matched after Trim and UCase, so case and surrounding spaces do not matter.
    ''' Any unrecognised text falls to Case Else. In the fiscal-quarter branches, a month count of
    ''' 12 or more matches no inner case. Start then keeps the fiscal start assigned before the
    ''' inner Select, and the end date is left as the caller passed it.
    ''' </summary>
    Public Sub gp_selStaticDate(ByVal Ps_Freq As String, ByRef ld_StaticStartDate As Date, ByRef ld_StaticEndDate As Date)
        '-------------------------------------------------------------------
        'DESCRIPTION:   This procedure returns the start and End Date
        '               of the option selected by the User
        'PARAMETERS:    Ps_Freq (IN) - The Date Option dropdown
        '               ld_StaticStartDate (OUT) - The Start Date
        '               ld_StaticEndDate (OUT) - The End Date
        'RETURNS:       N/A
        '-------------------------------------------------------------------
        Dim li_FirstDayOfWeek As Integer
        Dim ls_YearEnd As String = ""
        ' An empty option becomes "Today's Date", which upper-cases to the TODAY'S DATE case.
        If Ps_Freq = "" Then Ps_Freq = "Today's Date"
        Dim s_FirstDayOfWeek As String = "1"
        Dim li_CurrentQuarter As Short

        ' The connection is shared through the session under key cnGlobal and is only used here to
        ' read the week-start setting.
        Dim cn As OleDbConnection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
        ' The setting is re-read and written to session FirstDayOfWeek on every call. DayNames(0)
        ' is the current culture's name for Sunday, passed as the third argument to
        ' gf_GetSettings.
        HttpContext.Current.Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(cn, "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        s_FirstDayOfWeek = CType(HttpContext.Current.Session("FirstDayOfWeek"), String)
        Try
            ' An empty or non-numeric value falls back to "1", which the Weekday calls below take
            ' as their first-day argument. Any exception in this check is swallowed and the value
            ' is kept as read.
            If s_FirstDayOfWeek = "" Then
                s_FirstDayOfWeek = "1"
                ' The jump lands on the label directly after the Try block, so it only skips the
                ' numeric test.
                GoTo Proc_1
            Else
                If Not IsNumeric(s_FirstDayOfWeek) Then
                    s_FirstDayOfWeek = "1"
                End If
            End If
        Catch ex As Exception
        End Try
Proc_1:
        Select Case Trim(UCase(Ps_Freq))
            Case "THIS MONTH"
                ' Subtracting day-1 days gives the first of the month; on the 17th, 16 days are
                ' taken off.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ' FormatDateTime returns a short-date string, and assigning it back to a Date
                ' parses it again.
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' One month after the first, less one day, is the month's last day; Feb 1 gives
                ' Feb 28 or 29.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)

            Case "THIS WEEK"
                ' Weekday gives today's 1-based position in a week starting on the configured day.
                ' With Sunday first, a Wednesday is 4. The start is then today minus 3 (Sunday),
                ' and the end is start plus 6 (Saturday).
                li_FirstDayOfWeek = Weekday(Now, s_FirstDayOfWeek)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -li_FirstDayOfWeek + 1, ld_StaticEndDate), DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(DateAdd(DateInterval.Day, 6, ld_StaticStartDate), DateFormat.ShortDate)

            Case "THIS QUARTER"
                ' li_CurrentQuarter is today's 1-based position inside its calendar quarter, not
                ' the quarter number. August gives 8 Mod 3 = 2, and a Mod result of 0 (March, June
                ' and so on) becomes 3.
                If Today.Month > 3 Then
                    li_CurrentQuarter = CShort(Today.Month Mod 3)
                Else
                    li_CurrentQuarter = CShort(Today.Month)
                End If
                If li_CurrentQuarter = 0 Then li_CurrentQuarter = 3

                ' Going back position-1 months, then to day 1, gives the quarter's first day;
                ' August goes back one month to July 1.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -li_CurrentQuarter + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' Quarter start plus 3 months, less one day, is the quarter's last day; July 1
                ' gives Sep 30.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 3, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)

            Case "THIS WEEK TO DATE"
                ' The start is the same as THIS WEEK, but the end stays at today instead of the
                ' week's last day.
                li_FirstDayOfWeek = Weekday(Now, s_FirstDayOfWeek)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -li_FirstDayOfWeek + 1, ld_StaticEndDate), DateFormat.ShortDate)

            Case "THIS MONTH TO DATE"
                ' The first of the current month to today.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "THIS QUARTER TO DATE"
                ' Same in-quarter position as THIS QUARTER; only the end differs, being today.
                If Today.Month > 3 Then
                    li_CurrentQuarter = CShort(Today.Month Mod 3)
                Else
                    li_CurrentQuarter = CShort(Today.Month)
                End If
                If li_CurrentQuarter = 0 Then li_CurrentQuarter = 3

                ld_StaticStartDate = DateAdd(DateInterval.Month, -li_CurrentQuarter + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "THIS YEAR TO DATE"
                ' Going back DayOfYear-1 days reaches January 1; day 40 goes back 39 days.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "THIS YEAR"
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' Jan 1 plus 12 months, less one day, is Dec 31 of the same year.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

            Case "THIS FISCAL YEAR TO DATE"
                ' The start is the stored fiscal year start as it stands, with no check that it
                ' lies before today.
                Dim ld_fiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = ld_fiscalYearStart
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)

                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "THIS FISCAL YEAR"
                Dim ld_fiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = ld_fiscalYearStart
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' Fiscal start plus 12 months, less one day; a start of Apr 1 ends Mar 31 of the
                ' next year.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

            Case "LAST WEEK"
                ' Going back the full weekday position lands on the last day of the previous week.
                ' With Sunday first, a Wednesday (4) goes back to Saturday, and start is 6 days
                ' earlier.
                li_FirstDayOfWeek = Weekday(Now, s_FirstDayOfWeek)
                ld_StaticEndDate = FormatDateTime(DateAdd(DateInterval.Day, -li_FirstDayOfWeek, Today), DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -6, ld_StaticEndDate), DateFormat.ShortDate)

            Case "LAST MONTH"
                ' The first of this month, moved back one month, gives the previous month's first
                ' day. The end is the first of this month less one day; on Mar 10 this gives Feb 1
                ' to Feb 28 or 29.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)

            Case "LAST QUARTER"
                ' The in-quarter position is taken for the date three months ago, then rounded
                ' back to that quarter's first day. On Feb 10 the date three months back is Nov
                ' 10. 11 Mod 3 = 2 gives Oct 1, and adding one quarter less a day gives Dec 31.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -3, Today)
                If ld_StaticStartDate.Month > 3 Then
                    li_CurrentQuarter = CShort(ld_StaticStartDate.Month Mod 3)
                Else
                    li_CurrentQuarter = CShort(ld_StaticStartDate.Month)
                End If
                If li_CurrentQuarter = 0 Then li_CurrentQuarter = 3

                ld_StaticStartDate = DateAdd(DateInterval.Month, -li_CurrentQuarter + 1, ld_StaticStartDate)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Quarter, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

            Case "LAST YEAR"
                ' The year before today's; its Jan 1 is built from text and its Dec 31 with the
                ' Date constructor.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, Today)
                ls_YearEnd = CStr(ld_StaticStartDate.Year)
                ld_StaticStartDate = CDate("1/1/" & ls_YearEnd)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = New Date(CInt(ls_YearEnd), 12, 31)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)

            Case "TODAY'S DATE", "TODAY"
                ' Both dates are today, with the time removed by the string round trip.
                ld_StaticStartDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "AS OF"
                ' The start comes from session gd_FromDate, and the end is today.
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ld_StaticEndDate = Today

            Case "AS OF LAST MONTH"
                ' Last day of the previous month: back one month, to day 1, forward one month,
                ' back one day. Mar 10 goes to Feb 10, Feb 1, Mar 1, then Feb 28.
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ld_StaticEndDate = DateAdd(DateInterval.Month, -1, Today)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -ld_StaticEndDate.Day + 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

            Case "AS OF LAST YEAR"
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ' The end is Dec 31 of last year; the start comes from gd_FromDate as in AS OF.
                ld_StaticEndDate = DateAdd(DateInterval.Year, -1, Today)
                ls_YearEnd = CStr(ld_StaticEndDate.Year)
                ld_StaticEndDate = New Date(CInt(ls_YearEnd), 12, 31)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)

            Case "LAST FISCAL YEAR"
                ' One year before the fiscal start, ending the day before it. A start of Apr 1
                ' gives Apr 1 to Mar 31 a year later.
                Dim ld_currentFY As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, ld_currentFY)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

            Case "LAST FISCAL QUARTER"
                Dim ld_currentFY As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                Dim li_diffMonths As Integer
                ' This start remains when the month count matches none of the cases below.
                ld_StaticStartDate = ld_currentFY
                ' DateDiff by month counts calendar-month boundaries crossed, not whole months, so
                ' one is taken off while today's day of the month is before the start day. A
                ' fiscal start of Apr 15 and a today of Jul 1 give 2. A today before the fiscal
                ' start gives a negative value, which falls into the first case.
                li_diffMonths = gf_WholeMonthsSince(ld_currentFY)
                ' Each band of three whole months since the fiscal start is one fiscal quarter,
                ' and the branch picks the quarter before the current one. Under 3 months,
                ' including before the fiscal start, it returns the three months ending the day
                ' before the fiscal start. With a fiscal start of Apr 1 and today Aug 20 (4
                ' months), it gives Apr 1 to Jun 30.
                Select Case li_diffMonths
                    Case Is < 3
                        ld_StaticStartDate = DateAdd(DateInterval.Month, -3, ld_currentFY)
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_currentFY)
                    Case 3 To 5
                        ld_StaticStartDate = ld_currentFY
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ld_currentFY))
                    Case 6 To 8
                        ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ld_currentFY)
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ld_currentFY))
                    Case 9 To 11
                        ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ld_currentFY)
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ld_currentFY))
                End Select

            Case "THIS FISCAL QUARTER"
                Dim ld_currentFY As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                Dim li_diffMonths As Integer
                ld_StaticStartDate = ld_currentFY
                li_diffMonths = gf_WholeMonthsSince(ld_currentFY)
                ' Same bands as LAST FISCAL QUARTER but one quarter later; Apr 1 and Aug 20 give
                ' Jul 1 to Sep 30. A negative count also selects the first fiscal quarter.
                Select Case li_diffMonths
                    Case Is < 3
                        ld_StaticStartDate = ld_currentFY
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ld_currentFY))
                    Case 3 To 5
                        ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ld_currentFY)
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ld_currentFY))
                    Case 6 To 8
                        ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ld_currentFY)
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ld_currentFY))
                    Case 9 To 11
                        ld_StaticStartDate = DateAdd(DateInterval.Month, 9, ld_currentFY)
                        ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, ld_currentFY))
                End Select

            Case "LAST 2 MONTHS"
                Dim ld_currentFY As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                Dim diff_day As Integer = CInt(DateDiff(DateInterval.Day, ld_currentFY, Today))

                ' ToString and the implicit parse carry the time of day along; the final
                ' FormatDateTime drops it.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, Now).ToString
                ld_StaticEndDate = DateAdd(DateInterval.Month, -1, Now).ToString

                ' Day of the month minus one; subtracting it moves the date to the first of the
                ' previous month.
                diff_day = CInt(Val(CStr(DatePart(DateInterval.Day, ld_StaticStartDate))) - 1)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -1 * diff_day, ld_StaticStartDate)
                ' The previous month's first day plus one month, less one day, is that month's
                ' last day.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

                ' One more month back gives a two-month span; on Mar 10 it is Jan 1 to Feb 28 or
                ' 29.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, ld_StaticStartDate).ToString
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)

            Case "LAST 3 MONTHS"
                Dim ld_currentFY As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                Dim diff_day As Integer
                ' Same steps as LAST 2 MONTHS up to the end date.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, Now).ToString
                ld_StaticEndDate = DateAdd(DateInterval.Month, -1, Now).ToString

                diff_day = CInt(Val(CStr(DatePart(DateInterval.Day, ld_StaticStartDate))) - 1)
                ld_StaticStartDate = DateAdd(DateInterval.Day, -1 * diff_day, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)

                ' Going back two months from the previous month's first makes three months; on Mar
                ' 10 it is Dec 1 to Feb 28 or 29.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -2, ld_StaticStartDate).ToString
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
            Case "CUSTOM"
                ' CUSTOM returns today for both dates.
                ld_StaticStartDate = Today
                ld_StaticEndDate = Today
            Case Else
                ' Any other option text takes the start from session gd_FromDate and a fixed end
                ' from gf_ConvertDateToString, implicitly converted to Date.
                ld_StaticStartDate = CDate(HttpContext.Current.Session("gd_FromDate"))
                ld_StaticEndDate = gf_ConvertDateToString("31", "12", "2099")

        End Select
    End Sub

End Module
