Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports BQAccounting

''' <summary>
''' Writes an HTML table of one employee's time (sum of aHours) and expenses (units times cost). The
''' employee is taken from the "path" request value. Rows cover today, the week, two weeks and the
''' calendar month; columns split each by status 'P' and 'N'.
''' </summary>
Public Class GetSummary
    Inherits BasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_GetQuickSummary()
    End Sub

    Private Sub fp_GetQuickSummary()
        Dim strSql As String = ""
        Dim strDateTime As Date = Now
        ' Round-tripping Now through ToShortDateString drops the time, leaving midnight today.
        Dim strDate As Date = strDateTime.ToShortDateString

        'Week
        Dim pdatFromDate As Date
        Dim pdatToDate As Date

        '1. Time Current, Today or Week
        strSql = "<table width='450' align='center' class='quickSummaryTable'><tr >"
        strSql &= "<th colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'>Time Summary</th>"
        strSql &= "<th colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;>Expense Summary</th></tr>"

        ' Today's range runs from 00:00:01 to 23:59:59.
        strSql &= "<tr><td>Today</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(strDate.AddSeconds(1), strDate.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " TEBillStatus='P'", "TimeSummary") & _
            "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(strDate.AddSeconds(1), strDate.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " TEBillStatus='N'", "TimeSummary") & _
            "</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(strDate.AddSeconds(1), strDate.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " ELBilled='P'", "ExpenseSummary") & _
            "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(strDate.AddSeconds(1), strDate.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

        '1. Time Current, Today or Week
        Dim pintNDayOfWeek As Integer

        ' The offset is the begin-day number minus today's Weekday number, where Weekday runs from
        ' 1 for Sunday to 7. For example, Weekday 4 with a begin-day number of 2 moves back 2
        ' days. When the setting is missing, the default is the culture's name for Sunday,
        ' DayNames(0).
        pintNDayOfWeek = -Weekday(strDate)
        pdatFromDate = DateAdd("d", pintNDayOfWeek + gf_ConvertWeekDayToNumber(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")), strDate)
        ' If the computed start falls after today, stepping back one week keeps today inside the
        ' range.
        If pdatFromDate > strDate Then pdatFromDate = pdatFromDate.AddDays(-7)

        ' The week covers seven days from its start. The bi-weekly row reuses this end but starts
        ' 7 days earlier, covering 14 days.
        pdatToDate = pdatFromDate.AddDays(6)

        strSql &= "<tr><td >Weekly</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " TEBillStatus='P'", "TimeSummary") & _
        "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " TEBillStatus='N'", "TimeSummary") & _
            "</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " ELBilled='P'", "ExpenseSummary") & _
            "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"


        '2. Time Current, Today or BiWeekly
        strSql &= "<tr><td>Bi-Weekly</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(pdatFromDate.AddDays(-7), pdatToDate, Request("path"), " TEBillStatus='P'", "TimeSummary") & _
        "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(pdatFromDate.AddDays(-7), pdatToDate, Request("path"), " TEBillStatus='N'", "TimeSummary") & _
            "</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(pdatFromDate.AddDays(-7), pdatToDate, Request("path"), " ELBilled='P'", "ExpenseSummary") & _
            "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(pdatFromDate.AddDays(-7), pdatToDate, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"


        '3. Time Current, Today or Month
        strDate = Now.ToShortDateString

        ' Subtracting the day of the month minus one gives the 1st; the 17th minus 16 days is the
        ' 1st.
        pdatFromDate = DateAdd("D", -1 * DatePart("D", CDate(strDate)) + 1, CDate(strDate))
        ' Adding one month and removing one day gives the month's last day, so the 1st of a 30-day
        ' month ends on the 30th.
        pdatToDate = pdatFromDate.AddMonths(1)
        pdatToDate = pdatToDate.AddDays(-1)

        strSql &= "<tr><td>Month</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " TEBillStatus='P'", "TimeSummary") & _
        "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " TEBillStatus='N'", "TimeSummary") & _
                "</td><td class='Billed' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " ELBilled='P'", "ExpenseSummary") & _
            "</td><td class='UnBilled' align='center'>" & ff_GetQuickSummaryData(pdatFromDate, pdatToDate, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr></table>"

        ' The whole table goes straight into the response as its only content.
        Response.Write(strSql)
    End Sub

    ''' <summary>
    ''' Builds a SUM query for the employee between the two dates, adds pWhereClause after AND, and
    ''' formats the scalar result. Single quotes in the id are doubled. Dates use # delimiters for
    ''' the JET provider and quotes for other providers. On an exception or an unmatched summary
    ''' type, the function returns Nothing, which concatenates as an empty cell.
    ''' </summary>
    Private Function ff_GetQuickSummaryData(ByVal pDateFrom As Date, ByVal pDateTo As Date, ByVal pEmpID As String, ByVal pWhereClause As String, ByVal pSummaryType As String) As String
        Dim lstrResult As String
        Dim lstrSql As String
        Dim lstrEmpID As String = Replace(pEmpID, "'", "''")

        Try

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    lstrSql = "SELECT SUM(aHours) FROM TimeEntry where EmployeeID='" & lstrEmpID & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lstrSql &= "AND TEDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        lstrSql &= "AND TEDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If
                Case "EXPENSESUMMARY"
                    lstrSql = "SELECT SUM (ELUnits * ELCost) as ELCost FROM ExpenseLog where EmployeeID='" & lstrEmpID & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lstrSql &= "AND ELDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        lstrSql &= "AND ELDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If
            End Select
            lstrSql &= " AND " & pWhereClause & ";"
            lstrResult = gf_ExecuteQueryScalar(lstrSql, Session("cnGlobal"))

            ' An empty result becomes zero written with the session's decimal character, such as
            ' "0.0" when it is ".".
            If lstrResult = "" Then
                lstrResult = "0" & gs_decChar & "0"
            End If

            Dim pList As String = pSummaryType.ToUpper
            Select Case pList
                Case "TIMESUMMARY"
                    ' Hours show two decimals; expense totals are formatted as currency.
                    Return FormatNumber(lstrResult, 2)
                Case "EXPENSESUMMARY"
                    Return FormatCurrency(lstrResult, 2)
            End Select
        Catch ex As Exception

        End Try
    End Function
End Class
