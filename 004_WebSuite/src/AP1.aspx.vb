' Turns the period picked in cmbPeriod into a from/to date range, then either returns it as an
' ELDate BETWEEN clause or, for report printing, hands both dates back through ByRef parameters.
' Calendar periods are anchored on pDate, fiscal periods on the fiscal-year start date held in
' Session, and week-based periods on the Session value for the first day of the week. The
' delimiters of the date literals depend on the Session data provider. The two date text boxes
' supply the range only for the custom period.
Imports System
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports Microsoft.VisualBasic
Imports WebSuite.BaseClass

Partial Public Class EL1
    Inherits BasePage

#Region " Controls Declaration "
    ''' <summary>
    ''' Its selected item's trimmed, upper-cased text decides which range GetDateFilter builds.
    ''' </summary>
    Protected WithEvents cmbPeriod As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Read only when the custom period is chosen, together with txtDateToEL; if either box is
    ''' empty, a fixed wide range is used instead.
    ''' </summary>
    Protected WithEvents txtDateFromEL As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDateToEL As System.Web.UI.WebControls.TextBox
#End Region


#Region "Procedures"


    ''' <summary>
    ''' The period is read from cmbPeriod's text, not from pPeriod. Each case leaves ldFrom and ldTo
    ''' as strings, which are parsed with CDate at the end, so every case must produce text the
    ''' current culture can read as a date.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date _
        , Optional ByVal RptPrint As Boolean = False _
        , Optional ByRef fromDate As String = "" _
        , Optional ByRef toDate As String = "") As String

        Dim ldFrom As String
        Dim ldTo As String
        Dim i As Short
        Dim iBiWeek As Short
        Dim iDays As Short
        Dim iFDW As Short

        ' These defaults survive when no case matches, such as an unknown period text or a fiscal
        ' month count above 11.
        ldFrom = "01/01/1900"
        ldTo = "01/01/2099"
        Select Case cmbPeriod.SelectedItem.Text.Trim.ToUpper
            Case "DAY"     'Works
                ldFrom = pDate
                ldTo = ldFrom

            Case "WEEK"     'Works
                ldFrom = pDate
                ' Aligns to the most recent first day of the week on or before pDate. With weekday
                ' 4 and a first day of 1, i = -3, which moves back three days. With weekday 1 and
                ' a first day of 2, i = 1 moves forward, so the extra -7 gives a net -6, back to
                ' the previous first day.
                If Weekday(ldFrom) <> CInt(Session("FirstDayOfWeek")) Then
                    i = -1 * (Weekday(ldFrom) - CInt(Session("FirstDayOfWeek")))
                    ldFrom = DateAdd(DateInterval.Day, i, CDate(ldFrom))
                    If i > 0 Then
                        ldFrom = DateAdd(DateInterval.Day, -7, CDate(ldFrom))
                    End If

                End If
                ' The week is seven days inclusive, so the end is start + 6.
                ldTo = DateAdd("d", 6, CDate(ldFrom))

            Case "BI-WEEKLY"     'Works
                ldFrom = pDate
                If Weekday(ldFrom) <> CInt(Session("FirstDayOfWeek")) Then
                    iBiWeek = -1 * (Weekday(ldFrom) - CInt(Session("FirstDayOfWeek")))
                    ldFrom = DateAdd(DateInterval.Day, iBiWeek, CDate(ldFrom))
                    If iBiWeek > 0 Then
                        ldFrom = DateAdd(DateInterval.Day, -7, CDate(ldFrom))
                    End If
                End If
                ' Same alignment as the week case, spanning two weeks inclusive.
                ldTo = DateAdd("d", 13, CDate(ldFrom))

            Case "MONTH"     'Works
                ldFrom = pDate
                ldTo = pDate
                ' For a pDate on the 17th, iDays = 16, which moves back to the 1st. Adding one
                ' month and subtracting one day then gives the last day of that month, whatever
                ' its length.
                iDays = Val(CStr(DatePart(DateInterval.Day, CDate(ldFrom)))) - 1
                ldFrom = DateAdd(DateInterval.Day, -1 * iDays, CDate(ldFrom))
                ldTo = DateAdd(DateInterval.Month, 1, CDate(ldFrom))
                ldTo = DateAdd(DateInterval.Day, -1, CDate(ldTo))

            Case "BI-MONTHLY"
                ldFrom = pDate
                If Weekday(ldFrom) <> CInt(Session("FirstDayOfWeek")) Then
                    iFDW = -1 * (Weekday(ldFrom) - CInt(Session("FirstDayOfWeek")))
                    ldFrom = DateAdd(DateInterval.Day, iFDW, CDate(ldFrom))
                    If iFDW > 0 Then
                        ldFrom = DateAdd(DateInterval.Day, -7, CDate(ldFrom))
                    End If
                End If
                ' Uses week alignment rather than month alignment, and covers 60 days inclusive
                ' from the aligned start.
                ldTo = DateAdd("d", 59, CDate(ldFrom))
            Case "SEMI-MONTHLY"
                ldFrom = pDate 'Works
                ldTo = pDate
                Dim pdateSep As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator
                Dim strPattern1 As String = "d" & pdateSep & "MM" & pdateSep & "yyyy"
                Dim strPattern2 As String = "dd" & pdateSep & "MM" & pdateSep & "yyyy"
                Dim strPattern3 As String = "d" & pdateSep & "M" & pdateSep & "yyyy"
                ' When the short date pattern is day-first, the strings are built day-first, so
                ' that CDate later reads the day and the month correctly. Any other pattern gets
                ' month-first strings.
                If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strPattern1 Or _
                   System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strPattern2 Or _
                   System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = strPattern3 Then
                    ' Days 1 to 15 form the first half. The 16th to DaysInMonth form the second,
                    ' so the 30th of a 30-day month maps to the 16th through the 30th.
                    If pDate.Day < 16 Then
                        ldFrom = "1" & pdateSep & pDate.Month & pdateSep & Year(ldFrom)
                        ldTo = "15" & pdateSep & pDate.Month & pdateSep & Year(ldFrom)
                    Else
                        ldFrom = "16" & pdateSep & pDate.Month & pdateSep & Year(ldFrom)
                        ldTo = DateTime.DaysInMonth(pDate.Year, pDate.Month) & pdateSep & pDate.Month & pdateSep & Year(ldFrom)
                    End If
                Else
                    If pDate.Day < 16 Then
                        ldFrom = pDate.Month & pdateSep & "1" & pdateSep & Year(ldFrom)
                        ldTo = pDate.Month & pdateSep & "15" & pdateSep & Year(ldFrom)
                    Else
                        ldFrom = pDate.Month & pdateSep & "16" & pdateSep & Year(ldFrom)
                        ldTo = pDate.Month & pdateSep & DateTime.DaysInMonth(pDate.Year, pDate.Month) & pdateSep & Year(ldFrom)
                    End If
                End If

            Case "YEAR"     'Works
                ldFrom = pDate
                ldTo = pDate
                ldFrom = "Jan 01 " & Year(ldFrom)
                ' Year(ldFrom) re-reads the year from the "Jan 01" text assigned just above.
                ldTo = "December 31 " & Year(ldFrom)

            Case "THIS FISCAL YEAR TO DATE"
                Dim l_FiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ldFrom = CDate(l_FiscalYearStart)
                ldFrom = FormatDateTime(CDate(ldFrom), DateFormat.ShortDate)
                ' The range runs from the fiscal-year start to today.
                ldTo = FormatDateTime(Now, DateFormat.ShortDate)

            Case "THIS FISCAL YEAR"
                Dim l_FiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                'get first date of the fiscal year
                ldFrom = CDate(l_FiscalYearStart)
                ldFrom = FormatDateTime(CDate(ldFrom), DateFormat.ShortDate)
                ' add 12 months to it to get the start of the next fiscal year
                ldTo = CDate(DateAdd(DateInterval.Month, 12, l_FiscalYearStart))
                ' go back one day from that to get end date for this year
                ldTo = DateAdd(DateInterval.Day, -1, CDate(ldTo))

            Case "THIS FISCAL QUARTER"
                Dim iMonths As Integer
                Dim l_FiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ldFrom = CDate(l_FiscalYearStart)
                ' DateDiff counts month boundaries crossed, less one while today's day of the month
                ' is before the start day. A negative count falls into the first quarter. A count
                ' above 11 matches no case, which leaves the fiscal year start and the 01/01/2099
                ' default.
                iMonths = gf_WholeMonthsSince(l_FiscalYearStart)
                Select Case iMonths
                    Case Is < 3
                        ldFrom = CDate(l_FiscalYearStart)
                        ' Each block is three months from the fiscal-year start, ending the day
                        ' before the next block begins. With 4 elapsed months, the 3 To 5 case
                        ' gives start + 3 months through start + 6 months - 1 day.
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 3, l_FiscalYearStart)))
                    Case 3 To 5
                        ldFrom = DateAdd(DateInterval.Month, 3, l_FiscalYearStart)
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 6, l_FiscalYearStart)))
                    Case 6 To 8
                        ldFrom = DateAdd(DateInterval.Month, 6, l_FiscalYearStart)
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 9, l_FiscalYearStart)))
                    Case 9 To 11
                        ldFrom = DateAdd(DateInterval.Month, 9, l_FiscalYearStart)
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 12, l_FiscalYearStart)))
                End Select

            Case "LAST FISCAL YEAR"
                Dim l_FiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ldFrom = DateAdd(DateInterval.Year, -1, CDate(l_FiscalYearStart))
                ldFrom = FormatDateTime(CDate(ldFrom), DateFormat.ShortDate)
                ' ldFrom here is already the start moved back one year, so the 12 months - 1 day
                ' land on the day before the current fiscal year begins.
                ldTo = DateAdd(DateInterval.Month, 12, CDate(ldFrom))
                ldTo = DateAdd(DateInterval.Day, -1, CDate(ldTo))

            Case "LAST FISCAL QUARTER"
                Dim iMonths As Integer
                Dim l_FiscalYearStart As Date = CDate(HttpContext.Current.Session("gs_CoFYBeginDate"))
                ldFrom = CDate(l_FiscalYearStart)
                iMonths = gf_WholeMonthsSince(l_FiscalYearStart)
                Select Case iMonths
                    ' While in the first quarter, the previous quarter is the three months just
                    ' before the fiscal-year start. Otherwise it is the block before the current
                    ' one.
                    Case Is < 3
                        ldFrom = DateAdd(DateInterval.Month, -3, CDate(l_FiscalYearStart))
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(l_FiscalYearStart))
                    Case 3 To 5
                        ldFrom = CDate(l_FiscalYearStart)
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 3, l_FiscalYearStart)))
                    Case 6 To 8
                        ldFrom = DateAdd(DateInterval.Month, 3, l_FiscalYearStart)
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 6, l_FiscalYearStart)))
                    Case 9 To 11
                        ldFrom = DateAdd(DateInterval.Month, 6, l_FiscalYearStart)
                        ldTo = DateAdd(DateInterval.Day, -1, CDate(DateAdd(DateInterval.Month, 9, l_FiscalYearStart)))
                End Select

            Case "ALL"
                ' Both branches give the same 1900 to 2099 span. Only the text form differs by
                ' provider.
                Select Case CStr(Session("gs_DataProvider")).ToUpper()
                    Case "SQL"
                        ldFrom = "Jan 01 1900"
                        ldTo = "Jan 01 2099"
                    Case Else
                        ldFrom = "1/1/1900"
                        ldTo = "1/1/2099"
                End Select


            Case "CUSTOM"
                If txtDateFromEL.Text = "" OrElse txtDateToEL.Text = "" Then
                    ldFrom = gf_ConvertDateToString("1", "1", "1970")
                    ldTo = gf_ConvertDateToString("1", "1", "2099")

                Else
                    ' User text is taken as typed. If it is not a date, the CDate calls below
                    ' raise an exception.
                    ldFrom = txtDateFromEL.Text.Trim
                    ldTo = txtDateToEL.Text.Trim

                End If

        End Select

        ' Converting each string to Date and back normalises every case to the current culture's
        ' date text before it is used.
        ldFrom = CDate(ldFrom)
        ldTo = CDate(ldTo)
        ldFrom = CDate(ldFrom)
        ldTo = CDate(ldTo)

        ' SQL gets quoted literals and other providers get hash-delimited ones. In both, the dates
        ' pass through MakeUSDATE.
        If Not RptPrint Then
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    Return "ELDate BETWEEN '" & MakeUSDATE(CDate(ldFrom), False) & "' AND '" & MakeUSDATE(CDate(ldTo), False) & "'"
                Case Else
                    Return "ELDate BETWEEN #" & MakeUSDATE(CDate(ldFrom), False) & "# AND #" & MakeUSDATE(CDate(ldTo), False) & "#"
            End Select

        Else
            If RptPrint Then
                ' In print mode the normalised strings go back through the ByRef parameters, and
                ' the returned filter is empty.
                fromDate = ldFrom
                toDate = ldTo
                Return ""
            Else
                Return String.Empty
            End If
        End If


    End Function

    ''' <summary>
    ''' Refreshes the page through fp_Refresh with 0. No date filter is built here.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh(0)
    End Sub

#End Region

End Class
