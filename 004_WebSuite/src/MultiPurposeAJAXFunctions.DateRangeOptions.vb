' Answers an AJAX request with a date range built from a preset name in the value query field,
' optional dateFrom and dateTo fields, and two session values: the earliest date and the
' fiscal-year start. Defaults for both ends come first from the session and query string. The
' Select Case on the preset then overwrites one or both. The first weekday is read from settings
' and stored in session before the Select because the week presets pass it to Weekday. When value
' is present and not ALL, both dates are then rebuilt from their day, month and year and written
' out joined by ###.
Imports System.Web

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage

    ''' <summary>
    ''' The whole result is the text written at the end, so a caller reads the response body and
    ''' splits it on ###. Strings and session objects are assigned to Date variables throughout, so
    ''' conversion follows the current culture.
    ''' </summary>
    Protected Sub fp_GetDateRangeOptions()
        Dim ld_FromDate As Date
        Dim ld_ToDate As Date
        Dim li_Days As Integer
        Dim ls_Year As String
        Dim ls_DateValue As String = ""
        Dim li_Month As Short

        ' When the session holds no earliest date, a dateFrom in the query string is ignored and
        ' the start defaults to 1 Jan 1970; the calls further down pass gf_ConvertDateToString its
        ' day, month and year in that order.
        If (Session("gd_FromDate") = Nothing) Then
            ld_FromDate = gf_ConvertDateToString("1", "1", "1970")
        ElseIf (Not Request.QueryString("dateFrom") Is Nothing AndAlso Request.QueryString("dateFrom") <> "") Then
            Try
                ' The query text is converted by the current culture; text it cannot read throws,
                ' and the catch puts today, at midnight, in its place.
                ld_FromDate = Request.QueryString("dateFrom")
            Catch ex As Exception
                ld_FromDate = Date.Now().ToShortDateString()
            End Try
        Else
            ld_FromDate = Session("gd_FromDate")
        End If


        ' Without dateTo the end defaults to 1 Jan 2099; every preset replaces it except the two
        ' fiscal quarter presets when none of their branches match.
        If (Not Request.QueryString("dateTo") Is Nothing AndAlso Request.QueryString("dateTo") <> "") Then
            Try
                ld_ToDate = Request.QueryString("dateTo")
            Catch ex As Exception
                ld_ToDate = Date.Now().ToShortDateString()
            End Try
        Else
            ld_ToDate = gf_ConvertDateToString("1", "1", "2099")
        End If


        If (Not Request.QueryString("value") Is Nothing) Then
            ' The name is upper-cased and trimmed here and again in the Select, so matching
            ' ignores case and outer spaces.
            ls_DateValue = Request.QueryString("value").ToUpper().Trim()
        End If

        ' The default Today's Date matches no Case label once upper-cased, so it ends in Case
        ' Else, not TODAY, giving the session start to 31 Dec 2099.
        If ls_DateValue = "" Then
            ls_DateValue = "Today's Date"
        End If


        Dim ls_FirstDayOfWeek As String = "1"
        ' The setting is looked up with the culture's DayNames(0), the name of Sunday, as its
        ' default, turned into a number and stored in session, then read straight back.
        HttpContext.Current.Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(HttpContext.Current.Session.Item("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0)))
        ls_FirstDayOfWeek = HttpContext.Current.Session("FirstDayOfWeek")

        Try
            ' Exit Try skips the numeric check once the value is already fixed at 1. The number is
            ' later given to Weekday as its FirstDayOfWeek, where 1 is Sunday and 2 is Monday.
            If ls_FirstDayOfWeek = "" Then
                ls_FirstDayOfWeek = "1"
                Exit Try
            End If

            ' A non-numeric value falls back to 1, so CInt in the week presets gets a number; a
            ' numeric value is kept as it is.
            If (Not IsNumeric(ls_FirstDayOfWeek)) Then
                ls_FirstDayOfWeek = "1"
            End If
        Catch ex As Exception

        End Try

        Select Case Trim(UCase(ls_DateValue))
            Case "ALL"
                ' ALL takes the session start as it stands, and its dates skip the rebuild after
                ' the Select.
                ld_FromDate = Session("gd_FromDate")
                ld_ToDate = gf_ConvertDateToString("1", "1", "2099")
            Case "AS OF"
                ' AS OF runs from the session start up to dateTo, or up to today when dateTo is
                ' absent, rather than to the 2099 default.
                ld_FromDate = HttpContext.Current.Session.Item("gd_FromDate")
                If (Not Request.QueryString("dateTo") Is Nothing AndAlso Request.QueryString("dateTo") <> "") Then
                    Try
                        ld_ToDate = Request.QueryString("dateTo")
                    Catch ex As Exception
                        ld_ToDate = Date.Now().ToShortDateString()
                    End Try
                Else
                    ld_ToDate = Today()

                End If
            Case "THIS MONTH"
                ' Now goes through its string form and back, so both dates keep the time of day
                ' until the rebuild after the Select. Taking off day minus one reaches the 1st; on
                ' the 20th, 19 days back. A month on, less a day, gives the month's last day, 31
                ' Aug for August.
                ld_FromDate = Now.ToString
                ld_ToDate = Now.ToString
                li_Days = (Val(DatePart(DateInterval.Day, ld_FromDate)) - 1)
                ld_FromDate = DateAdd(DateInterval.Day, (-1 * li_Days), ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Month, 1, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)

            Case "LAST MONTH"
                ' Taking off today's day minus one reaches this month's 1st, then a month back;
                ' the end is a month after that, less a day. On 15 Mar this gives 1 Feb to the end
                ' of February, 28 or 29; in January it gives all of December of the year before.
                ld_FromDate = DateAdd(DateInterval.Day, (-Today.Day + 1), Today)
                ld_FromDate = DateAdd(DateInterval.Month, -1, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Month, 1, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)

            Case "AS OF LAST MONTH"
                ld_FromDate = HttpContext.Current.Session.Item("gd_FromDate")
                ' The end reaches the last day of the previous month by going back a month, to its
                ' 1st, forward a month and back a day: on 15 Mar, 15 Feb, 1 Feb, 1 Mar, then the
                ' end of February.
                ld_ToDate = DateAdd(DateInterval.Month, -1, Today)
                ld_ToDate = DateAdd(DateInterval.Day, (-ld_ToDate.Day + 1), ld_ToDate)
                ld_ToDate = DateAdd(DateInterval.Month, 1, ld_ToDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)

            Case "THIS YEAR TO DATE"
                ' Going back DayOfYear minus one days gives 1 Jan of the current year.
                ld_FromDate = DateAdd(DateInterval.Day, (-Today.DayOfYear + 1), Today)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ld_ToDate = FormatDateTime(Now(), DateFormat.ShortDate)

            Case "THIS YEAR"
                ld_FromDate = DateAdd(DateInterval.Day, (-Today.DayOfYear + 1), Today)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ' Twelve months on from 1 Jan, less a day, is 31 Dec of the same year.
                ld_ToDate = DateAdd(DateInterval.Month, 12, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)

            Case "THIS FISCAL YEAR TO DATE"
                ' The fiscal presets use the stored fiscal start with its own year as given;
                ' nothing moves it to the year holding today.
                Dim ld_TempDate As Date = HttpContext.Current.Session.Item("gs_CoFYBeginDate")
                ld_FromDate = ld_TempDate
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ld_ToDate = FormatDateTime(Now(), DateFormat.ShortDate)

            Case "THIS FISCAL YEAR"
                Dim ld_TempDate As Date = HttpContext.Current.Session.Item("gs_CoFYBeginDate")
                ld_FromDate = ld_TempDate
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ' With a fiscal start of 1 Apr, twelve months on less a day gives 31 Mar of the
                ' following year.
                ld_ToDate = DateAdd(DateInterval.Month, 12, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)

            Case "LAST FISCAL YEAR"
                Dim ld_TempDate As Date = HttpContext.Current.Session.Item("gs_CoFYBeginDate")
                ' A year before the stored fiscal start, then the same twelve-month span, gives
                ' the fiscal year before it.
                ld_FromDate = DateAdd(DateInterval.Year, -1, ld_TempDate)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ld_ToDate = DateAdd(DateInterval.Month, 12, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)

            Case "LAST FISCAL QUARTER"
                Dim ld_TempDate As Date = HttpContext.Current.Session.Item("gs_CoFYBeginDate")
                Dim li_CurrentQuarter As Integer

                ld_FromDate = ld_TempDate
                ' DateDiff counts month boundaries crossed, not whole months, so one is taken off
                ' while today's day of the month is before the start day. With a fiscal start
                ' of 1 Apr and today 20 Aug this gives 4. A count below 0 takes the first branch.
                ' At 12 or more no branch matches, so the start stays at the fiscal start and the
                ' end keeps the value set before the Select.
                li_CurrentQuarter = gf_WholeMonthsSince(ld_TempDate)
                ' Each band of three counted months picks the quarter before the one holding
                ' today: a count of 4 falls in 3 to 5 and gives the first fiscal quarter, 1 Apr to
                ' 30 Jun for an April start; below 3 it gives the three months just before the
                ' fiscal start.
                If li_CurrentQuarter < 3 Then
                    ld_FromDate = DateAdd(DateInterval.Month, -3, ld_TempDate)
                    ld_ToDate = DateAdd(DateInterval.Day, -1, ld_TempDate)
                ElseIf li_CurrentQuarter >= 3 AndAlso li_CurrentQuarter < 6 Then
                    ld_FromDate = ld_TempDate
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ld_TempDate))
                ElseIf li_CurrentQuarter >= 6 AndAlso li_CurrentQuarter < 9 Then
                    ld_FromDate = DateAdd(DateInterval.Month, 3, ld_TempDate)
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ld_TempDate))
                ElseIf li_CurrentQuarter >= 9 AndAlso li_CurrentQuarter < 12 Then
                    ld_FromDate = DateAdd(DateInterval.Month, 6, ld_TempDate)
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ld_TempDate))
                End If

            Case "THIS FISCAL QUARTER"
                Dim ld_TempDate As Date = HttpContext.Current.Session.Item("gs_CoFYBeginDate")
                Dim li_CurrentQuarter As Integer

                ld_FromDate = ld_TempDate
                li_CurrentQuarter = gf_WholeMonthsSince(ld_TempDate)
                ' Here the band picks the quarter holding today, so a count of 4 gives 1 Jul to 30
                ' Sep for an April start; the counts below 0 and at 12 or more behave as in the
                ' quarter above.
                If li_CurrentQuarter < 3 Then
                    ld_FromDate = ld_TempDate
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, ld_TempDate))
                ElseIf li_CurrentQuarter >= 3 AndAlso li_CurrentQuarter < 6 Then
                    ld_FromDate = DateAdd(DateInterval.Month, 3, ld_TempDate)
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, ld_TempDate))
                ElseIf li_CurrentQuarter >= 6 AndAlso li_CurrentQuarter < 9 Then
                    ld_FromDate = DateAdd(DateInterval.Month, 6, ld_TempDate)
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, ld_TempDate))
                ElseIf li_CurrentQuarter >= 9 AndAlso li_CurrentQuarter < 12 Then
                    ld_FromDate = DateAdd(DateInterval.Month, 9, ld_TempDate)
                    ld_ToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, ld_TempDate))
                End If

            Case "LAST 2 MONTHS"
                ' Both dates start a month back through a string round trip that keeps the time;
                ' the start goes to that month's 1st and the end to its last day, then the start
                ' steps one more month back. On 20 Aug this gives 1 Jun to 31 Jul, leaving out the
                ' current month.
                ld_FromDate = DateAdd(DateInterval.Month, -1, Now()).ToString
                ld_ToDate = DateAdd(DateInterval.Month, -1, Now()).ToString
                li_Days = (Val(DatePart(DateInterval.Day, ld_FromDate)) - 1)
                ld_FromDate = DateAdd(DateInterval.Day, (-1 * li_Days), ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Month, 1, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)
                ld_FromDate = DateAdd(DateInterval.Month, -1, ld_FromDate).ToString

            Case "LAST 3 MONTHS"
                ' The same steps, with the start moved two months back at the end: on 20 Aug, 1
                ' May to 31 Jul.
                ld_FromDate = DateAdd(DateInterval.Month, -1, Now()).ToString
                ld_ToDate = DateAdd(DateInterval.Month, -1, Now()).ToString
                li_Days = (Val(DatePart(DateInterval.Day, ld_FromDate)) - 1)
                ld_FromDate = DateAdd(DateInterval.Day, (-1 * li_Days), ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Month, 1, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)
                ld_FromDate = DateAdd(DateInterval.Month, -2, ld_FromDate).ToString

            Case "THIS WEEK TO DATE"
                Dim li_DayOfWeek As Integer
                ' Weekday gives today's place in the week counted from the configured first day, 1
                ' to 7, and going back that count less one reaches the week's first day. With
                ' Monday (2) as the first day, a Wednesday gives 3 and the start is two days back.
                li_DayOfWeek = Weekday(Now(), CInt(ls_FirstDayOfWeek))
                ld_ToDate = FormatDateTime(Now(), DateFormat.ShortDate)
                ld_FromDate = FormatDateTime(DateAdd(DateInterval.Day, (0 - li_DayOfWeek) + 1, ld_ToDate), DateFormat.ShortDate)

            Case "THIS MONTH TO DATE"
                ld_FromDate = DateAdd(DateInterval.Day, (-Today.Day + 1), Today)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ld_ToDate = FormatDateTime(Now(), DateFormat.ShortDate)

            Case "THIS QUARTER TO DATE"
                ' li_Month becomes today's place within its calendar quarter, 1 to 3: August gives
                ' 8 Mod 3 = 2, then one month back and to the 1st gives 1 Jul. Months 1 to 3 are
                ' used as they are, which matches what Mod would give once 0 becomes 3.
                If Today.Month > 3 Then
                    li_Month = Today.Month Mod 3
                Else
                    li_Month = Today.Month
                End If
                If li_Month = 0 Then
                    li_Month = 3
                End If

                ld_FromDate = DateAdd(DateInterval.Month, (-li_Month + 1), Today)
                ld_FromDate = DateAdd(DateInterval.Day, (0 - ld_FromDate.Day) + 1, ld_FromDate)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ld_ToDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "LAST WEEK"
                Dim li_DayOfWeek As Integer
                li_DayOfWeek = Weekday(Now(), CInt(ls_FirstDayOfWeek))
                ' Going back the full Weekday count lands on the last day of the previous week,
                ' and six days before that is its first: on a Wednesday with Monday starts, three
                ' days back is Sunday and the start is the Monday before it.
                ld_ToDate = FormatDateTime(DateAdd(DateInterval.Day, (0 - li_DayOfWeek), Today), DateFormat.ShortDate)
                ld_FromDate = FormatDateTime(DateAdd(DateInterval.Day, -6, ld_ToDate), DateFormat.ShortDate)

            Case "LAST QUARTER"
                ' Three months back lands in the previous calendar quarter; the same
                ' place-in-quarter step finds its first day, and one quarter on, less a day, its
                ' last. On 20 Aug: 20 May, place 2, 1 Apr, end 30 Jun. In January to March this
                ' gives October to December of the year before.
                ld_FromDate = DateAdd(DateInterval.Month, -3, Today)
                If ld_FromDate.Month > 3 Then
                    li_Month = ld_FromDate.Month Mod 3
                Else
                    li_Month = ld_FromDate.Month
                End If
                If li_Month = 0 Then
                    li_Month = 3
                End If

                ld_FromDate = DateAdd(DateInterval.Month, (-li_Month + 1), ld_FromDate)
                ld_FromDate = DateAdd(DateInterval.Day, (0 - ld_FromDate.Day) + 1, ld_FromDate)
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)

                ld_ToDate = DateAdd(DateInterval.Quarter, 1, ld_FromDate)
                ld_ToDate = DateAdd(DateInterval.Day, -1, ld_ToDate)

            Case "LAST YEAR"
                ld_FromDate = DateAdd(DateInterval.Year, -1, Today)
                ls_Year = ld_FromDate.Year
                ' "1/1/" reads the same in day-first and month-first cultures. The end date is
                ' built from its year, month and day.
                ld_FromDate = "1/1/" + ls_Year
                ld_FromDate = FormatDateTime(ld_FromDate, DateFormat.ShortDate)
                ld_ToDate = New Date(CInt(ls_Year), 12, 31)
                ld_ToDate = FormatDateTime(ld_ToDate, DateFormat.ShortDate)

            Case "TODAY"
                ld_FromDate = FormatDateTime(Now, DateFormat.ShortDate)
                ld_ToDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "AS OF LAST YEAR"
                ' The end is 31 Dec of the year before today, built from year, month and day as in
                ' LAST YEAR.
                ld_FromDate = HttpContext.Current.Session.Item("gd_FromDate")
                ld_ToDate = DateAdd(DateInterval.Year, -1, Today)
                ls_Year = ld_ToDate.Year
                ld_ToDate = New Date(CInt(ls_Year), 12, 31)
                ld_ToDate = FormatDateTime(ld_ToDate, DateFormat.ShortDate)

            Case "CUSTOM"
                If (Not Request.QueryString("dateFrom") Is Nothing AndAlso Request.QueryString("dateFrom") <> "") Then
                    ' Text that cannot convert falls back to today, as for dateTo.
                    Try
                        ld_FromDate = Request.QueryString("dateFrom")
                    Catch ex As Exception
                        ld_FromDate = DateTime.Now.ToShortDateString()
                    End Try
                Else
                    ' Each missing end of a CUSTOM range becomes today, so with neither field the
                    ' range is today alone.
                    ld_FromDate = Today
                End If
                If (Not Request.QueryString("dateTo") Is Nothing AndAlso Request.QueryString("dateTo") <> "") Then
                    Try
                        ld_ToDate = Request.QueryString("dateTo")
                    Catch ex As Exception
                        ld_ToDate = DateTime.Now.ToShortDateString()
                    End Try
                Else
                    ld_ToDate = Today
                End If

            Case Else
                ' Any other name runs from the session start to 31 Dec 2099.
                ld_FromDate = HttpContext.Current.Session.Item("gd_FromDate")
                ld_ToDate = gf_ConvertDateToString("31", "12", "2099")
        End Select


        ' The rebuild passes only day, month and year, so the time of day is not carried into it.
        ' This test does not trim, so ALL with outer spaces matches the ALL case above yet is
        ' still rebuilt.
        If Not Request.QueryString("value") Is Nothing Then
            If Request.QueryString("value").ToUpper() <> "ALL" Then
                ld_FromDate = gf_ConvertDateToString(ld_FromDate.Day, ld_FromDate.Month, ld_FromDate.Year)
                ld_ToDate = gf_ConvertDateToString(ld_ToDate.Day, ld_ToDate.Month, ld_ToDate.Year)
            End If
        End If

        ' CStr writes each date in the current culture's short form, adding the time when it is
        ' not midnight, so the client must read both halves in the server's culture.
        Response.Write(CStr(ld_FromDate) + "###" + CStr(ld_ToDate))
    End Sub


End Class
