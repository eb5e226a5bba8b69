' Turns a named reporting period such as "This Quarter", "Last Week" or "This Fiscal Year" into a
' start and end date, and declares report state held at module level. gp_selStaticDate first reads
' the configured first weekday through gf_GetSettings on the session's "cnGlobal" OleDbConnection
' and stores it in the session under "FirstDayOfWeek". It then branches on the trimmed,
' upper-cased period name and writes both dates back through ByRef parameters. The fiscal periods
' read the session value "gs_CoFYBeginDate" and the "As of" periods read "gd_FromDate", so the
' session must hold those values, and the connection, before the call.
Imports Microsoft.VisualBasic
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Math
Imports System.Collections.ArrayList
Imports System.IO

Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Partial Public Module mdlReports
    Public Const ACCESS_ARCHIVE_FILE_EXTENSION As String = ".ar16"

    Dim gs_ReportDir As String = "" ' Top directory for all reports for this user.
    ''' <summary>
    ''' Declared with upper bound 21, so it has 22 slots, indexes 0 through 21.
    ''' </summary>
    Dim gs_Company_CusLabels(21) As String ' Custom Labels on the Company Screen
    Dim gs_Company_CusLabelsType(5) As String ' Custom Labels  Type on the Company Screen
    ' These are the client specific parameters expected by the reports
    ' within this folder, which are accessed by calling the API
    Dim gs_FormulaName(100) As String ' maximum of 100 formulas
    ''' <summary>
    ''' Sized like gs_FormulaName, with the same index range 0 through 100.
    ''' </summary>
    Dim gs_FormulaValue(100) As String
    Dim gi_PrintFormulasLoaded As Boolean = False ' Have the formulas been populated?
  
    ''' <summary>
    ''' Declared without New, so it is Nothing until other code assigns a dictionary to it.
    ''' </summary>
    Private _commandSQL As Dictionary(Of String, String)
    Private _FirstDayWeek As String

    ''' <summary>
    ''' A Public field of a Module exists once per application, so every session and request shares
    ''' this one list, unlike the values kept in HttpContext.Current.Session.
    ''' </summary>
    Public g_ReportObject As New ArrayList
    ''' <summary>
    ''' Sets both ByRef dates from the period name in Ps_Freq. Each branch builds its dates from
    ''' Today or Now, from the configured first weekday, or from the session's fiscal-year and
    ''' from-date values. FormatDateTime with ShortDate returns a string that is converted back to
    ''' Date, which leaves a date with no time part.
    ''' </summary>
    Public Sub gp_selStaticDate(ByVal Ps_Freq As String, ByRef ld_StaticStartDate As Date, ByRef ld_StaticEndDate As Date)
        ' An empty period name gives the same result as today's date, since "TODAY'S DATE" is
        ' matched after upper-casing.
        If Ps_Freq = "" Then
            Ps_Freq = "Today's Date"
        End If
        Dim li_Week As Integer
        Dim ls_Year As String

        Dim ls_FirsDayOfWeek As String = "1"
        ' The default passed to gf_GetSettings is DayNames(0) of the current culture, and the
        ' converted number is cached in the session on every call before it is read back.
        HttpContext.Current.Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        ls_FirsDayOfWeek = HttpContext.Current.Session("FirstDayOfWeek")
        Try
            ' A missing or non-numeric value falls back to "1", which as a FirstDayOfWeek value
            ' means Sunday, so the weekly cases below can always run CInt on it.
            If ls_FirsDayOfWeek = "" Then
                ls_FirsDayOfWeek = "1"
            ElseIf IsNumeric(ls_FirsDayOfWeek) = False Then
                ls_FirsDayOfWeek = "1"
            End If
        Catch ex As Exception

        End Try

        ' Trimming and upper-casing make the match ignore case and surrounding spaces, so " this
        ' month" selects "THIS MONTH".
        Select Case Trim(UCase(Ps_Freq))
            Case "THIS MONTH"
                ' Stepping back (Day - 1) days reaches the 1st of the month: on the 17th it steps
                ' back 16 days.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' The 1st of next month minus one day gives the last day of this month, whatever
                ' its length: 1 March, then 1 April, then 31 March.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
            Case "THIS WEEK"
                ' Weekday gives today's position, 1 to 7, in a week that begins on the configured
                ' day. For example, with Monday as the first day, a Wednesday gives 3, so the
                ' start is two days back on Monday and the end is six days later on Sunday.
                li_Week = Weekday(Now, CType(CInt(ls_FirsDayOfWeek), FirstDayOfWeek))
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -li_Week + 1, ld_StaticEndDate), DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(DateAdd(DateInterval.Day, 6, ld_StaticStartDate), DateFormat.ShortDate)
            Case "THIS QUARTER"
                Dim li_LQ As Short
                ' li_LQ becomes the month's position, 1 to 3, inside its calendar quarter. For
                ' months above March, Mod 3 gives 1, 2 or 0, and 0 is mapped to 3. August gives 2,
                ' so the start moves back one month to July and then to 1 July, and the end is 1
                ' October minus one day, 30 September.
                If Today.Month > 3 Then
                    li_LQ = (Today.Month Mod 3)
                Else
                    li_LQ = Today.Month
                End If
                If li_LQ = 0 Then
                    li_LQ = 3
                End If

                ' DateAdd clamps the day when the target month is shorter (31 May minus one month
                ' gives 30 April), but the next step resets the day to the 1st anyway.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -li_LQ + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Day, _
                          -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 3, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
            ' Same week start as "THIS WEEK", but the end stays at today.
            Case "THIS WEEK TO DATE"
                li_Week = Weekday(Now, CType(CInt(ls_FirsDayOfWeek), FirstDayOfWeek))
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -li_Week + 1, ld_StaticEndDate), DateFormat.ShortDate)
            Case "THIS MONTH TO DATE"
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "THIS QUARTER TO DATE"
                Dim li_LQ As Short
                If Today.Month > 3 Then
                    li_LQ = (Today.Month Mod 3)
                Else
                    li_LQ = Today.Month
                End If
                If li_LQ = 0 Then
                    li_LQ = 3
                End If

                ld_StaticStartDate = DateAdd(DateInterval.Month, -li_LQ + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Day, _
                          -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "THIS YEAR TO DATE"
                ' Stepping back (DayOfYear - 1) days reaches 1 January of the current year. Adding
                ' 12 months and subtracting a day in "THIS YEAR" then gives 31 December.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "THIS YEAR"
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "THIS FISCAL YEAR TO DATE"
                ' Converted implicitly from the session object to Date, so the session value must
                ' hold a date the current culture can read.
                Dim ld_CoFYBeginDate As Date = HttpContext.Current.Session("gs_CoFYBeginDate")
                ld_StaticStartDate = ld_CoFYBeginDate
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "THIS FISCAL YEAR"
                Dim ld_CoFYBeginDate As Date = HttpContext.Current.Session("gs_CoFYBeginDate")
                ld_StaticStartDate = ld_CoFYBeginDate
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ' Twelve months after the fiscal start minus one day closes the year: a 1 July
                ' start ends on 30 June of the next year.
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST WEEK"
                li_Week = Weekday(Now, CType(CInt(ls_FirsDayOfWeek), FirstDayOfWeek))
                ' Stepping back li_Week days lands on the day before this week's first day. With
                ' Monday first and today Wednesday (3), the end is the previous Sunday and the
                ' start is the Monday six days before it.
                ld_StaticEndDate = FormatDateTime(DateAdd(DateInterval.Day, -li_Week, Today), DateFormat.ShortDate)
                ld_StaticStartDate = FormatDateTime(DateAdd(DateInterval.Day, -6, ld_StaticEndDate), DateFormat.ShortDate)
            Case "LAST MONTH"
                ' The 1st of this month, moved back one month, starts last month. In March this
                ' gives 1 February to 28 or 29 February.
                ld_StaticStartDate = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
                ld_StaticStartDate = DateAdd(DateInterval.Month, -1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
            Case "LAST QUARTER"
                Dim li_LQ As Short
                ' The date three months ago falls in the previous quarter, and the same
                ' position-in-quarter rule then finds that quarter's 1st. On 10 February this
                ' gives 10 November, position 2, so the start is 1 October and the end is one
                ' quarter later minus a day, 31 December.
                ld_StaticStartDate = DateAdd(DateInterval.Month, -3, Today)
                If ld_StaticStartDate.Month > 3 Then
                    li_LQ = (ld_StaticStartDate.Month Mod 3)
                Else
                    li_LQ = ld_StaticStartDate.Month
                End If
                If li_LQ = 0 Then
                    li_LQ = 3
                End If

                ld_StaticStartDate = DateAdd(DateInterval.Month, _
                            -li_LQ + 1, ld_StaticStartDate)
                ld_StaticStartDate = DateAdd(DateInterval.Day, _
                      -ld_StaticStartDate.Day + 1, ld_StaticStartDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Quarter, 1, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST YEAR"
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, Today)
                ls_Year = ld_StaticStartDate.Year
                ' The string "1/1/" plus the year is converted with the current culture. Day and
                ' month are both 1, so it reads the same in day-first and month-first orders.
                ld_StaticStartDate = ("1/1/" & ls_Year)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = New Date(CInt(ls_Year), 12, 31)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
            Case "TODAY'S DATE", "TODAY"
                ld_StaticStartDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "AS OF"
                ' All "As of" cases start at the session's "gd_FromDate" and differ only in their
                ' end date.
                ld_StaticStartDate = HttpContext.Current.Session("gd_FromDate")
                ld_StaticEndDate = Today
            Case "AS OF TODAY"
                ld_StaticStartDate = HttpContext.Current.Session("gd_FromDate")
                ld_StaticEndDate = FormatDateTime(Now, DateFormat.ShortDate)
            Case "AS OF LAST MONTH"
                ld_StaticStartDate = HttpContext.Current.Session("gd_FromDate")
                ' One month back, then to its 1st, then forward one month and back one day, gives
                ' the last day of the previous month.
                ld_StaticEndDate = DateAdd(DateInterval.Month, -1, Today)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -ld_StaticEndDate.Day + 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 1, ld_StaticEndDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "AS OF LAST YEAR"
                Dim yearStr As String

                ld_StaticStartDate = HttpContext.Current.Session("gd_FromDate")
                ' The end is 31 December of the year before the current one.
                ld_StaticEndDate = DateAdd(DateInterval.Year, -1, Today)
                yearStr = ld_StaticEndDate.Year
                ld_StaticEndDate = New Date(CInt(yearStr), 12, 31)
                ld_StaticEndDate = FormatDateTime(ld_StaticEndDate, DateFormat.ShortDate)
            Case "LAST FISCAL YEAR"
                Dim ld_CoFYBeginDate As Date = HttpContext.Current.Session("gs_CoFYBeginDate")
                ' One year before the fiscal start, plus 12 months minus a day, ends the day
                ' before the current fiscal year began.
                ld_StaticStartDate = DateAdd(DateInterval.Year, -1, ld_CoFYBeginDate)
                ld_StaticStartDate = FormatDateTime(ld_StaticStartDate, DateFormat.ShortDate)
                ld_StaticEndDate = DateAdd(DateInterval.Month, 12, ld_StaticStartDate)
                ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_StaticEndDate)
            Case "LAST FISCAL QUARTER"
                Dim ld_CoFYBeginDate As Date = HttpContext.Current.Session("gs_CoFYBeginDate")
                ld_StaticStartDate = ld_CoFYBeginDate
                ' DateDiff by month counts calendar-month boundaries, not whole months, so from 31
                ' July to 1 August counts as 1. Under 3 (negative counts too) the previous quarter
                ' is the last three months before the fiscal start. Counts of 12 or more match no
                ' branch, which leaves the start at the fiscal start and the end as the caller
                ' passed it.
                Dim ls_NoOfMonths As Integer = DateDiff(DateInterval.Month, ld_CoFYBeginDate, Today())
                If ls_NoOfMonths < 3 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, -3, ld_CoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, ld_CoFYBeginDate)
                ElseIf ls_NoOfMonths >= 3 AndAlso ls_NoOfMonths < 6 Then
                    ld_StaticStartDate = ld_CoFYBeginDate
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ld_CoFYBeginDate))
                ElseIf ls_NoOfMonths >= 6 AndAlso ls_NoOfMonths < 9 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ld_CoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ld_CoFYBeginDate))
                ElseIf ls_NoOfMonths >= 9 AndAlso ls_NoOfMonths < 12 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ld_CoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ld_CoFYBeginDate))
                End If
            Case "THIS FISCAL QUARTER"
                Dim ld_CoFYBeginDate As Date = HttpContext.Current.Session("gs_CoFYBeginDate")
                ld_StaticStartDate = ld_CoFYBeginDate
                ' Each band of three months since the fiscal start picks one quarter. With a 1
                ' April start and today in November, the count is 7, so the start is 1 October and
                ' the end is 31 December. At 12 or more, the start stays at the fiscal start and
                ' the end is left unchanged.
                Dim ls_NoOfMonths As Integer = DateDiff(DateInterval.Month, ld_CoFYBeginDate, Today())
                If ls_NoOfMonths < 3 Then
                    ld_StaticStartDate = ld_CoFYBeginDate
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ld_CoFYBeginDate))
                ElseIf ls_NoOfMonths >= 3 AndAlso ls_NoOfMonths < 6 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 3, ld_CoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ld_CoFYBeginDate))
                ElseIf ls_NoOfMonths >= 6 AndAlso ls_NoOfMonths < 9 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 6, ld_CoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ld_CoFYBeginDate))
                ElseIf ls_NoOfMonths >= 9 AndAlso ls_NoOfMonths < 12 Then
                    ld_StaticStartDate = DateAdd(DateInterval.Month, 9, ld_CoFYBeginDate)
                    ld_StaticEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, ld_CoFYBeginDate))
                End If
            Case "CUSTOM"
                ' Both dates are set to today.
                ld_StaticStartDate = Today
                ld_StaticEndDate = Today
            Case Else
                ' Any name not listed, "LAST FISCAL YEAR TO DATE" for example, starts at the
                ' session's from-date and ends at the date gf_ConvertDateToString builds from the
                ' fixed day, month and year parts.
                ld_StaticStartDate = HttpContext.Current.Session("gd_FromDate")
                ld_StaticEndDate = gf_ConvertDateToString("31", "12", "2099")
        End Select

    End Sub
    
End Module
