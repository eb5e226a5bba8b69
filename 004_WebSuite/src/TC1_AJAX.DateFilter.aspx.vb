' Turns a period choice into a date range for filtering time entries by TEDate, and colors the
' time-entry grid rows by status. GetDateFilter reads the period from cmbPeriod, the first day of
' the week and fiscal-year start from the session, and the custom range from the two text boxes.
' It returns a BETWEEN clause in the form the session's data provider expects, or in report mode
' hands back the two bounds through its ByRef parameters. fp_ColorCoding runs over the rows
' already bound to gridTE and sets each row's text color from two status cells.
Option Strict Off
Option Explicit On

Imports System.Web.UI.WebControls
Imports Microsoft.Exchange.WebServices.Data

Partial Class TC1_AJAX
    Inherits System.Web.UI.Page

    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        'Function Code Begins here

        Dim DiffByDay As Short = 0
        ' Fallback bounds for a period text that matches no case below; the two quarter cases also
        ' keep the default end date when the month count reaches 12 or more.
        Dim ldFromDate As String = "01/01/1900"
        Dim ldToDate As String = "01/01/2099"
        Dim iDifference As Integer
        Dim ldActualFromDate As Date

        ' The total-hours label is hidden first and shown again only by the day, week, bi-weekly,
        ' bi-monthly and semi-monthly cases.
        lblTotHrs.Visible = False

        ' The period is taken from the combo's visible text, trimmed and upper-cased, so the case
        ' labels must match that text exactly.
        Select Case cmbPeriod.SelectedItem.Text.Trim.ToUpper
            Case "DAY"
                lblTotHrs.Visible = True
                ldFromDate = pDate
                ldToDate = ldFromDate

            Case "WEEK"
                lblTotHrs.Visible = True
                ldFromDate = pDate

                'Moves date to previous Monday
                If Weekday(ldFromDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                    ' Weekday counts Sunday as 1, and the session value uses the same scale. With
                    ' a first day of 2 (Monday), a Wednesday (4) gives -2 and lands on Monday. A
                    ' Sunday (1) gives +1, which would move forward, so the next step takes seven
                    ' days off to land on the Monday before.
                    DiffByDay = -1 * (Weekday(ldFromDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                    ldFromDate = DateAdd(DateInterval.Day, DiffByDay, CDate(ldFromDate))
                    If DiffByDay > 0 Then
                        ldFromDate = DateAdd(DateInterval.Day, -7, CDate(ldFromDate))
                    End If
                End If

                ' Adding six days to the week start gives a seven-day range with both ends
                ' included.
                ldToDate = DateAdd("d", 6, CDate(ldFromDate))

            Case "BI-WEEKLY"
                lblTotHrs.Visible = True
                ldFromDate = pDate

                'Moves date to previous Monday
                If Weekday(ldFromDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                    DiffByDay = -1 * (Weekday(ldFromDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                    ldFromDate = DateAdd(DateInterval.Day, DiffByDay, CDate(ldFromDate))
                    If DiffByDay > 0 Then
                        ldFromDate = DateAdd(DateInterval.Day, -7, CDate(ldFromDate))
                    End If
                End If

                ' Adding thirteen days gives two whole weeks from the adjusted start.
                ldToDate = DateAdd("d", 13, CDate(ldFromDate))

            Case "MONTH"
                ldFromDate = pDate
                ldToDate = pDate

                ' Stepping back by the day of the month less one reaches the 1st. For 17 Feb 2024
                ' that is 16 days back to 1 Feb, and one month on less one day ends the range on
                ' 29 Feb.
                DiffByDay = Val(CStr(DatePart(DateInterval.Day, CDate(ldFromDate)))) - 1
                ldFromDate = DateAdd(DateInterval.Day, -1 * DiffByDay, CDate(ldFromDate))
                ldToDate = DateAdd(DateInterval.Month, 1, CDate(ldFromDate))
                ldToDate = DateAdd(DateInterval.Day, -1, CDate(ldToDate))

            Case "BI-MONTHLY"   'adjusted according to FirstDayOfWeek
                lblTotHrs.Visible = True
                ldFromDate = pDate

                'Moves date to previous Monday
                If Weekday(ldFromDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                    DiffByDay = -1 * (Weekday(ldFromDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                    ldFromDate = DateAdd(DateInterval.Day, DiffByDay, CDate(ldFromDate))
                    If DiffByDay > 0 Then
                        ldFromDate = DateAdd(DateInterval.Day, -7, CDate(ldFromDate))
                    End If
                End If

                ' The end is 59 days after the week-aligned start, giving a 60-day span rather
                ' than a calendar-month split.
                ldToDate = DateAdd("d", 59, CDate(ldFromDate))

            Case "SEMI-MONTHLY"
                lblTotHrs.Visible = True
                ldFromDate = pDate
                ldToDate = pDate

                ' The range is built as text and later parsed with CDate under the current
                ' culture, so day and month must be placed in the order that culture reads.
                Dim DateSeparator As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator

                Dim gssFormatDSysMMDSYYYY As String = "d" & DateSeparator & "MM" & DateSeparator & "yyyy"
                Dim gssFormatDDSysMMDSYYYY As String = "dd" & DateSeparator & "MM" & DateSeparator & "yyyy"
                Dim gssFormatDSysMDSYYYY As String = "d" & DateSeparator & "M" & DateSeparator & "yyyy"

                ' Only these three day-first short-date patterns get day-first strings. Every
                ' other pattern, including year-first ones, gets month-first strings.
                If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = gssFormatDSysMMDSYYYY Or _
                   System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = gssFormatDDSysMMDSYYYY Or _
                   System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = gssFormatDSysMDSYYYY Then
                    ' Days 1 to 15 fall in the first half. From the 16th the range runs to the
                    ' month's real last day, so 20 Apr gives 16 to 30 Apr and 20 Feb 2024 gives 16
                    ' to 29 Feb.
                    If pDate.Day < 16 Then
                        ldFromDate = "1" & DateSeparator & pDate.Month & DateSeparator & Year(CDate(ldFromDate))
                        ldToDate = "15" & DateSeparator & pDate.Month & DateSeparator & Year(CDate(ldFromDate))
                    Else
                        ldFromDate = "16" & DateSeparator & pDate.Month & DateSeparator & Year(CDate(ldFromDate))
                        ldToDate = Date.DaysInMonth(pDate.Year, pDate.Month) & DateSeparator & pDate.Month & DateSeparator & Year(CDate(ldFromDate))
                    End If
                Else
                    If pDate.Day < 16 Then
                        ldFromDate = pDate.Month & DateSeparator & "1" & DateSeparator & Year(CDate(ldFromDate))
                        ldToDate = pDate.Month & DateSeparator & "15" & DateSeparator & Year(CDate(ldFromDate))
                    Else
                        ldFromDate = pDate.Month & DateSeparator & "16" & DateSeparator & Year(CDate(ldFromDate))
                        ldToDate = pDate.Month & DateSeparator & Date.DaysInMonth(pDate.Year, pDate.Month) & DateSeparator & Year(CDate(ldFromDate))
                    End If
                End If

            Case "YEAR"
                ldFromDate = pDate
                ldToDate = pDate

                ' The end's year is read back from the new start string, which parses to the same
                ' year as pDate.
                ldFromDate = "Jan 01 " & Year(CDate(ldFromDate))
                ldToDate = "December 31 " & Year(CDate(ldFromDate))

            Case "THIS FISCAL YEAR TO DATE"
                ' The session holds the fiscal-year start. A missing or non-date value fails at
                ' this assignment.
                ldActualFromDate = System.Web.HttpContext.Current.Session("gs_CoFYBeginDate")
                ldFromDate = ldActualFromDate
                ldFromDate = FormatDateTime(CDate(ldFromDate), DateFormat.ShortDate)
                ' The range ends on today's date from the server clock, not on pDate.
                ldToDate = FormatDateTime(Now, DateFormat.ShortDate)

            Case "THIS FISCAL YEAR"
                ldActualFromDate = System.Web.HttpContext.Current.Session("gs_CoFYBeginDate")
                ldFromDate = ldActualFromDate
                ldFromDate = FormatDateTime(CDate(ldFromDate), DateFormat.ShortDate)
                ' Twelve months on less one day gives the fiscal year's last day, e.g. a 1 Apr
                ' 2024 start ends on 31 Mar 2025.
                ldToDate = DateAdd(DateInterval.Month, 12, CDate(ldActualFromDate))
                ldToDate = DateAdd(DateInterval.Day, -1, CDate(ldToDate))

            Case "THIS FISCAL QUARTER"
                ldActualFromDate = System.Web.HttpContext.Current.Session("gs_CoFYBeginDate")
                ldFromDate = ldActualFromDate
                ' DateDiff by month counts calendar month boundaries, not whole months, so one is
                ' taken off while today's day of the month is before the start day. With a year
                ' starting 15 Jan and today on 2 Apr, the result is 2, which is the first
                ' quarter. Values of 12 or more match no branch and keep the default end date.
                iDifference = gf_WholeMonthsSince(CDate(ldActualFromDate))

                ' Each three-month band picks one quarter. With a 1 Apr start and a count of 4,
                ' the second branch gives 1 Jul to 30 Sep.
                If iDifference < 3 Then
                    ldFromDate = ldActualFromDate
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, CDate(ldActualFromDate)))
                ElseIf iDifference >= 3 AndAlso iDifference < 6 Then
                    ldFromDate = DateAdd(DateInterval.Month, 3, CDate(ldActualFromDate))
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, CDate(ldActualFromDate)))
                ElseIf iDifference >= 6 AndAlso iDifference < 9 Then
                    ldFromDate = DateAdd(DateInterval.Month, 6, CDate(ldActualFromDate))
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, CDate(ldActualFromDate)))
                ElseIf iDifference >= 9 AndAlso iDifference < 12 Then
                    ldFromDate = DateAdd(DateInterval.Month, 9, CDate(ldActualFromDate))
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, CDate(ldActualFromDate)))
                End If

            Case "LAST FISCAL YEAR"
                ldActualFromDate = System.Web.HttpContext.Current.Session("gs_CoFYBeginDate")
                ' The start moves back one year before the twelve-month span is added, so a 1 Apr
                ' 2024 fiscal start yields 1 Apr 2023 to 31 Mar 2024.
                ldFromDate = DateAdd(DateInterval.Year, -1, CDate(ldActualFromDate))
                ldFromDate = FormatDateTime(CDate(ldFromDate), DateFormat.ShortDate)
                ldToDate = DateAdd(DateInterval.Month, 12, CDate(ldFromDate))
                ldToDate = DateAdd(DateInterval.Day, -1, CDate(ldToDate))

            Case "LAST FISCAL QUARTER"
                ldActualFromDate = System.Web.HttpContext.Current.Session("gs_CoFYBeginDate")
                ldFromDate = ldActualFromDate
                iDifference = gf_WholeMonthsSince(CDate(ldActualFromDate))
                ' While still in the first quarter, the previous quarter is the three months
                ' before the fiscal start, ending the day before it. Later bands step back one
                ' quarter from the current one.
                If iDifference < 3 Then
                    ldFromDate = DateAdd(DateInterval.Month, -3, CDate(ldActualFromDate))
                    ldToDate = DateAdd(DateInterval.Day, -1, CDate(ldActualFromDate))
                ElseIf iDifference >= 3 AndAlso iDifference < 6 Then
                    ldFromDate = ldActualFromDate
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, CDate(ldActualFromDate)))
                ElseIf iDifference >= 6 AndAlso iDifference < 9 Then
                    ldFromDate = DateAdd(DateInterval.Month, 3, CDate(ldActualFromDate))
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, CDate(ldActualFromDate)))
                ElseIf iDifference >= 9 AndAlso iDifference < 12 Then
                    ldFromDate = DateAdd(DateInterval.Month, 6, CDate(ldActualFromDate))
                    ldToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, CDate(ldActualFromDate)))
                End If

            Case "ALL"
                ' SQL gets spelled-out month names and other providers get numeric month/day/year
                ' text. Both are parsed again by CDate below.
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        ldFromDate = "Jan 01 1900"
                        ldToDate = "Jan 01 2099"
                    Case Else
                        ldFromDate = "1/1/1900"
                        ldToDate = "1/1/2099"
                End Select
            Case "CUSTOM"
                ' The text boxes are used as typed. Text that CDate cannot read throws at the
                ' conversion below.
                ldFromDate = txtDateFrom.Text
                ldToDate = txtDateTo.Text
        End Select

        ' Converting to Date and back to String makes every branch's bounds the same
        ' current-culture string form before MakeUSDATE receives them.
        ldFromDate = CDate(ldFromDate)
        ldToDate = CDate(ldToDate)
        ldFromDate = CDate(ldFromDate)
        ldToDate = CDate(ldToDate)

        ' BETWEEN includes both bounds. SQL gets quoted literals and every other provider gets
        ' #-delimited ones.
        If RptPrint = False Then
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    Return "TEDate BETWEEN '" & MakeUSDATE(ldFromDate, False) & "' AND '" & MakeUSDATE(ldToDate, False) & "'"
                Case Else
                    Return "TEDate BETWEEN #" & MakeUSDATE(ldFromDate, False) & "# AND #" & MakeUSDATE(ldToDate, False) & "#"
            End Select
        End If

        ' In report mode no clause is built. The caller reads the bounds from fromDate and toDate,
        ' and gets an empty string back.
        If RptPrint = True Then
            fromDate = ldFromDate
            toDate = ldToDate
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Must run after gridTE is bound, since it reads the rendered cell text of each item. Column
    ''' 11 and column 13 hold the two status codes it tests.
    ''' </summary>
    Private Sub fp_ColorCoding()
        'Function Code starts here

        Dim Ctr As Short
        Dim vTEStatus As String
        Dim iTotRows As Integer

        iTotRows = gridTE.Items.Count
        For Ctr = 0 To iTotRows - 1
            vTEStatus = gridTE.Items(Ctr).Cells(11).Text

            ' When column 11 is "N", only a "P" in column 13 changes the row to the billed color.
            ' Any other value there gives the non-billable color.
            If vTEStatus = "N" Then
                If gridTE.Items(Ctr).Cells(13).Text = "P" Then
                    gridTE.Items(Ctr).ForeColor = gColor_BilledGridRowTextColor
                Else
                    gridTE.Items(Ctr).ForeColor = gColor_NonBillableGridRowTextColor
                End If
            Else
                Select Case gridTE.Items(Ctr).Cells(13).Text
                    ' "&nbsp;" is what the DataGrid renders for an empty cell, so a blank status
                    ' counts as billable.
                    Case "N", "&nbsp;"
                        gridTE.Items(Ctr).ForeColor = gColor_DefaultGridRowTextColor 'Billable
                    Case "L"
                        gridTE.Items(Ctr).ForeColor = gColor_LockedGridRowTextColor 'Locked
                    ' Any column-13 value other than N, blank or L, including unexpected codes,
                    ' gets the billed color.
                    Case Else
                        gridTE.Items(Ctr).ForeColor = gColor_BilledGridRowTextColor 'Billed
                End Select

            End If
        Next Ctr

    End Sub

End Class
