' Builds SQL for named dashboard charts, draws one chart's result as a single column series, fills
' a year list, and works out which charts the signed-in user may see. gf_BuildChart asks
' gf_GetChartQuery for a query and runs it through gf_GetDataTable on the session connection. It
' then plots the table's first column against its second. Session("gs_DataProvider") = "SQL"
' selects SQL Server syntax, and any other value selects Access syntax with # date literals and
' IIf. fp_GetDashBoardSecurity fills thread-static flags that fp_GetAllowedChartReportName then
' reads, so the first must run on the same thread before the second. Each gf_getReportFiltersFor
' function runs that pair in order and returns the allowed names for one chart group.
Imports System.Web.UI.DataVisualization.Charting
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

''' <summary>
''' All state here lives in the session and in the two thread-static fields below; the module keeps
''' nothing else between calls.
''' </summary>
Module mdlDashboard

#Region "Chart/Grid Related"

    ''' <summary>
    ''' Indices 0 to 17 make 18 report flags. Each thread has its own, so a request reads the flags
    ''' that its own call to fp_GetDashBoardSecurity made, and not another user's; each call makes
    ''' the array anew.
    ''' </summary>
    <ThreadStatic> Private fb_AllowReport() As Boolean
    ''' <summary>
    ''' Set to True by fp_GetDashBoardSecurity unless a restricted user's string is parsed, in which
    ''' case it is True only when one of flags 0 to 10 is on; it is handed back through pShowCharts.
    ''' </summary>
    <ThreadStatic> Private fb_ShowCharts As Boolean
    ''' <summary>
    ''' Returns SQL text for one chart name, or an empty string when no case matches. ls_Year picks
    ''' the period: "Last 12 Months", "Last 12 Months to Date" and "WEEK" become date ranges, and
    ''' other values are used as a year number. The Top Ten client and project charts also accept
    ''' "All". Param1 carries the project for Earned Value. ID lets a supervisor narrow the hours
    ''' charts to one employee.
    ''' </summary>
    Public Function gf_GetChartQuery(ByVal pChartName As String, ByVal ls_Year As String, Optional ByVal Param1 As String = "",
                                     Optional ByVal ID As String = "") As String
        Dim ls_SQL As String = String.Empty
        Dim ls_date1 As Date
        Dim ls_date2 As Date
        Dim ls_DateString1 As String = String.Empty
        Dim ls_DateString2 As String = String.Empty
        Dim lx_Cn As OleDbConnection
        Dim i_count As Short
        Dim li_DoW As Integer
        Dim s_CurrentDate As Date
        Dim s_FromDate As Date
        Dim iFirstDayOfWeek As String

        ' Escape quotes in values that are placed inside SQL string literals
        Param1 = Replace(Param1, "'", "''")
        ' Doubling each single quote keeps a value inside its quoted literal: AB'C becomes AB''C,
        ' which the database reads back as one quote.
        ID = Replace(ID, "'", "''")

        ' A caller that passes no period gets the rolling 12 whole months ending with last month.
        If ls_Year = "" Then ls_Year = "Last 12 Months"

        ' Any year that is not one of the named ranges is placed into the SQL as a number
        Select Case ls_Year
            Case "Last 12 Months", "Last 12 Months to Date", "WEEK", "All"
            Case Else
                ' CInt then CStr turns a padded or zero-led value into plain digits and throws
                ' InvalidCastException on text that is not a number, so only a number can follow
                ' YEAR(...) = later. Earned Value is exempt because gf_BuildChart passes the
                ' project identifier in this argument as well as in Param1.
                If pChartName <> "Earned Value" Then ls_Year = CStr(CInt(ls_Year))
        End Select

        ' Both range strings start empty so that a branch that builds neither leaves them empty.
        ' ls_DateString1 holds the 12-month ranges and ls_DateString2 the week range.
        ls_DateString1 = String.Empty
        ls_DateString2 = String.Empty

        If ls_Year = "Last 12 Months" Then
            ' Subtracting today's day number lands on the last day of the previous month: from the
            ' 15th of May, 15 days back is April 30. The next line adds a day (May 1) and steps
            ' back 12 months to May 1 of the previous year, so the range covers 12 whole months
            ' and leaves out the current one.
            ls_date1 = Today.AddDays(Today.Day * -1)
            ls_date2 = ls_date1.AddDays(1).AddMonths(-12)
            ' The SQL Server branch wraps each bound in single quotes and the other branch in # as
            ' Access date literals need; both pass the date through mdlGProc.MakeUSDATE. BETWEEN
            ' includes both ends.
            If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                ls_DateString1 = "BETWEEN '" & mdlGProc.MakeUSDATE(ls_date2, False) & "' AND '" & mdlGProc.MakeUSDATE(ls_date1, False) & "'"
            Else
                ls_DateString1 = "BETWEEN #" & mdlGProc.MakeUSDATE(ls_date2, False) & "# AND #" & mdlGProc.MakeUSDATE(ls_date1, False) & "#"
            End If
        ElseIf ls_Year = "Last 12 Months to Date" Then
            '1st day last month
            ls_date2 = Today.AddDays(Today.Day * -1).AddDays(1).AddMonths(-11)

            'current date
            ls_date1 = Today

            ' Here the start is the first of the month 11 months back and the end is today. On the
            ' 15th of May the range runs from June 1 of the previous year to May 15, which is 12
            ' calendar months including the current partial one.
            If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                ls_DateString1 = "BETWEEN '" & mdlGProc.MakeUSDATE(ls_date2, False) & "' AND '" & mdlGProc.MakeUSDATE(ls_date1, False) & "'"
            Else
                ls_DateString1 = "BETWEEN #" & mdlGProc.MakeUSDATE(ls_date2, False) & "# AND #" & mdlGProc.MakeUSDATE(ls_date1, False) & "#"
            End If

        ElseIf ls_Year = "WEEK" Then

            iFirstDayOfWeek = "1"

            ' The week's first day comes from the WEEK_WEEKBEGINDAY setting, with the culture's
            ' name for Sunday as the third argument (DayNames always starts with Sunday).
            ' gf_ConvertWeekDayToNumber turns it into a number, which is cached in the session and
            ' read straight back.
            HttpContext.Current.Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.
                CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

            iFirstDayOfWeek = HttpContext.Current.Session("FirstDayOfWeek")

            Try
                ' Empty or non-numeric values fall back to 1, which Weekday reads as Sunday; the
                ' string converts implicitly to FirstDayOfWeek when passed.
                If iFirstDayOfWeek = "" Then

                    iFirstDayOfWeek = "1"

                Else
                    If Not IsNumeric(iFirstDayOfWeek) Then
                        iFirstDayOfWeek = "1"
                    End If
                End If
            Catch ex As Exception

            End Try

            ' Weekday returns the 1-based position of today in a week that begins on
            ' iFirstDayOfWeek. With Sunday first and today a Wednesday it returns 4, so the next
            ' lines step back 3 days to Sunday and then forward 6 days to Saturday.
            li_DoW = Weekday(Now, iFirstDayOfWeek)
            ' FormatDateTime with ShortDate gives text without the time of day, and assigning it
            ' back to a Date drops the clock, so both week bounds fall at midnight.
            s_CurrentDate = FormatDateTime(Now, DateFormat.ShortDate)
            s_FromDate = FormatDateTime(DateAdd(DateInterval.Day, -li_DoW + 1, s_CurrentDate), DateFormat.ShortDate)
            ls_date2 = FormatDateTime(s_FromDate, DateFormat.ShortDate)
            ls_date1 = FormatDateTime(DateAdd(DateInterval.Day, 6, ls_date2), DateFormat.ShortDate)

            If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                ' ls_DateString2 is read as a range only by the WEEK branches of Billable Hours
                ' and Non-Billable Hours. Its leading and trailing spaces let it sit between other
                ' fragments.
                ls_DateString2 = " BETWEEN '" & mdlGProc.MakeUSDATE(ls_date2, False) & "' AND '" & mdlGProc.MakeUSDATE(ls_date1, False) & "' "
            Else
                ls_DateString2 = " BETWEEN #" & mdlGProc.MakeUSDATE(ls_date2, False) & "# AND #" & mdlGProc.MakeUSDATE(ls_date1, False) & "# "
            End If
        End If

        ' Top Ten case names are built from session labels at call time, so a caller must compose
        ' the same text: a label of Client gives "Top Ten Clients". Select Case takes the first
        ' case that matches, in order.
        Select Case pChartName
            Case "Monthly Cash Flow"
                ' MIN(PayDate) gives each month group a real date, which gf_BuildChart shows as a
                ' short month name. Grouping by MONTH alone suffices for "Last 12 Months" because
                ' that window holds each month number once. ORDER BY MIN(PayDate) then puts the
                ' earlier year's months first.
                ls_SQL = "SELECT MIN(Payment.PayDate) AS PayDateMonth, Sum(TransactionTable.TransactionPayAmtApplied) AS SumOfPayAmt "
                ls_SQL = ls_SQL & "FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
                ' Only "Last 12 Months" uses the date range here; any other ls_Year is written as
                ' the year that YEAR(PayDate) must equal.
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "WHERE (PayDate " & ls_DateString1 & ") "
                Else
                    ls_SQL = ls_SQL & "WHERE YEAR(PayDate) = " & ls_Year & " "
                End If
                ' Payments whose PayMethod is 3, 4 or 6 are left out of the cash-flow totals.
                ls_SQL = ls_SQL & "AND PayMethod NOT IN('3','4','6') "
                ls_SQL = ls_SQL & "GROUP BY MONTH(payment.PayDate) "
                ls_SQL = ls_SQL & "ORDER BY MIN(payment.PayDate); "


            Case "Monthly Billing"
                ' Each row contributes its invoice amount plus its discount column, summed per
                ' calendar month.
                ls_SQL = "SELECT MIN(InvoiceDate) AS thisInvDate, Sum(TransactionInvBillAmt+TransactionInvDiscount) AS AmtBilled "
                ls_SQL = ls_SQL & "FROM TransactionTable "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "WHERE (InvoiceDate " & ls_DateString1 & ") "
                Else
                    ls_SQL = ls_SQL & "WHERE (Year(InvoiceDate) = " & ls_Year & ") "
                End If
                ' Only rows with IsDraft NULL or 0 and with no PayID are counted.
                ls_SQL = ls_SQL & "AND (IsDraft IS NULL OR IsDraft = 0) AND (PAYID IS NULL) "
                ls_SQL = ls_SQL & "GROUP BY MONTH(InvoiceDate) "
                ls_SQL = ls_SQL & "ORDER BY MIN(InvoiceDate);"


            Case "Top Ten " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & "s"
                ' TEBill = -1 keeps billable entries only, -1 being the value Access stores for
                ' True. Rows are grouped by employee and year so HAVING can test a named year; for
                ' "Last 12 Months" the WHERE range filters instead.
                ls_SQL = "SELECT TOP 10 TimeEntry.EmployeeID, Sum(TEHours*TEBillRate) AS Amount "
                ls_SQL = ls_SQL & "FROM TimeEntry "
                ls_SQL = ls_SQL & "WHERE(((TimeEntry.TEBill) = -1)) "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "AND (TimeEntry.TEDate " & ls_DateString1 & ") "
                End If
                ' Year(TEDate) must be in the GROUP BY for the HAVING below to refer to it.
                ls_SQL = ls_SQL & "GROUP BY TimeEntry.EmployeeID, Year(TEDate) "
                If ls_Year <> "Last 12 Months" Then
                    ls_SQL = ls_SQL & "HAVING(((Year(TEDate)) = " & ls_Year & ")) "
                End If
                ls_SQL = ls_SQL & "ORDER BY Sum(TEHours*TEBillRate) DESC; "


            Case "Top Ten " & HttpContext.Current.Session("Activity_CustomLabel")
                ' Same shape as the employee chart, keyed by ActivityID, and its case label gets
                ' no plural s.
                ls_SQL = "SELECT TOP 10 TimeEntry.ActivityID, Sum(TEHours*TEBillRate) AS TEAmount "
                ls_SQL = ls_SQL & "FROM TimeEntry "
                ls_SQL = ls_SQL & "WHERE(((TimeEntry.TEBill) = -1)) "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "AND (TimeEntry.TEDate " & ls_DateString1 & ") "
                End If
                ls_SQL = ls_SQL & "GROUP BY TimeEntry.ActivityID, Year(TEDate) "
                If ls_Year <> "Last 12 Months" Then
                    ls_SQL = ls_SQL & "HAVING((Year(TEDate) = " & ls_Year & "))"
                End If
                ls_SQL = ls_SQL & "ORDER BY Sum(TEHours*TEBillRate) DESC;"

            Case "Top Ten " & HttpContext.Current.Session("EC_CustomLabel")
                ' The sum column has no alias, so the provider names it; gf_BuildChart reads
                ' columns by position and takes whatever name comes back.
                ls_SQL = "SELECT TOP 10 ExpenseLog.ExpID, Sum(ELChgAmt) "
                ls_SQL = ls_SQL & "FROM ExpenseLog "
                ' ELBillable = -1 keeps billable expense lines only.
                ls_SQL = ls_SQL & "WHERE(((ExpenseLog.ELBillable) = -1)) "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "AND (ExpenseLog.ELDate " & ls_DateString1 & ") "
                End If
                ls_SQL = ls_SQL & "GROUP BY ExpenseLog.ExpID, Year(ELDate) "
                If ls_Year <> "Last 12 Months" Then
                    ls_SQL = ls_SQL & "HAVING((Year(ELDate) = " & ls_Year & "))"
                End If
                ls_SQL = ls_SQL & "ORDER BY Sum(ELChgAmt) DESC;"

            Case "Staff Workload"
                ' Ranks employees by hours still to work on allocations whose EndDate is ahead;
                ' ls_Year is not used. AllocatedHrs sums Units per employee, project and line ID,
                ' and UsedHours sums aHours logged before now per employee, project and activity.
                ' With 40 units and 15 hours logged, 25 remain.
                ls_SQL = "SELECT TOP 10 AllocatedHrs.EmployeeID, "
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ls_SQL = ls_SQL & "SUM(CASE WHEN [SumofaHours] IS NULL THEN [Units] ELSE [Units] - [SumofaHours] END) AS HrsLeft "
                Else
                    ls_SQL = ls_SQL & "Sum(IIf(IsNull([SumofaHours]),[Units],[Units]-[SumofaHours])) AS HrsLeft "
                End If
                ls_SQL = ls_SQL & "FROM "
                ls_SQL = ls_SQL & "(SELECT EmployeeProjectData.EmployeeID, EmployeeProjectData.ProjectID, EmployeeProjectData.ID, Sum(EmployeeProjectData.Units) AS Units "
                ls_SQL = ls_SQL & "FROM EmployeeProjectData "
                ' Only allocation rows with IsExpense, IsItemGroup and IsEmployeeGroup all at 0
                ' count.
                ls_SQL = ls_SQL & "WHERE (EmployeeProjectData.IsExpense=0) AND (EmployeeProjectData.IsItemGroup=0) "
                ls_SQL = ls_SQL & "AND (EmployeeProjectData.IsEmployeeGroup=0) "
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ls_SQL = ls_SQL & "AND (EmployeeProjectData.EndDate > GetDate()) "
                Else
                    ls_SQL = ls_SQL & "AND (EmployeeProjectData.EndDate > Now()) "
                End If

                ls_SQL = ls_SQL & "GROUP BY EmployeeProjectData.EmployeeID, EmployeeProjectData.ProjectID, EmployeeProjectData.ID) AllocatedHrs "
                ls_SQL = ls_SQL & "LEFT JOIN "
                ls_SQL = ls_SQL & "(SELECT TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID, Sum(TimeEntry.aHours) AS SumOfaHours "
                ls_SQL = ls_SQL & "FROM TimeEntry "
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ls_SQL = ls_SQL & "WHERE (((TimeEntry.TEDate)<GetDate())) "
                Else
                    ls_SQL = ls_SQL & "WHERE (((TimeEntry.TEDate)<Now())) "
                End If
                ls_SQL = ls_SQL & "GROUP BY TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID) UsedHours "
                ' The LEFT JOIN matches the allocation ID to ActivityID; when no time exists,
                ' SumofaHours is NULL and the full Units count as remaining.
                ls_SQL = ls_SQL & "ON (AllocatedHrs.EmployeeID = UsedHours.EmployeeID) AND (AllocatedHrs.ProjectID = UsedHours.ProjectID) AND (AllocatedHrs.ID = UsedHours.ActivityID) "
                ls_SQL = ls_SQL & "GROUP BY AllocatedHrs.EmployeeID "
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ' ORDER BY repeats the aggregate rather than the HrsLeft alias, so the largest
                    ' remaining workload comes first on both providers.
                    ls_SQL = ls_SQL & "ORDER BY Sum(CASE WHEN [SumofaHours] IS NULL THEN [Units] ELSE [Units] - [SumofaHours] END) DESC;"
                Else
                    ls_SQL = ls_SQL & "ORDER BY Sum(IIf(IsNull([SumofaHours]),[Units],[Units]-[SumofaHours])) DESC;"
                End If

            ' Both names share one query, and the "(With Draft Invoices)" variant omits the
            ' IsDraft test. The text is 12 SELECTs joined by UNION, one per first-of-month point,
            ' each giving the amount owed as of that date.
            Case "Monthly Aging", "Monthly Aging (With Draft Invoices)"
                ls_DateString1 = ls_Year    ' Notice we are reusing this variable to save resources
                If ls_Year = "Last 12 Months" Then
                    ' Last 12 Months starts one month back and steps backwards. Run in May, the
                    ' points are April, March, February, January, then December to May of the
                    ' previous year, 12 in all. Run in January, the first point is December of the
                    ' previous year.
                    ls_Year = Year(Now())
                    ' Month(Now) minus one is last month; the string takes the number by implicit
                    ' conversion, and January's 0 wraps to 12 with the year lowered.
                    ls_DateString2 = Month(Now())
                    ls_DateString2 = CInt(ls_DateString2) - 1
                    If ls_DateString2 = "0" Then
                        ls_DateString2 = "12"
                        ls_Year = CInt(ls_Year) - 1
                    End If
                Else
                    ' A named year starts at month 1, so the points run from the first of January
                    ' to the first of December of that year, with the loop below supplying months
                    ' 2 to 12.
                    ls_DateString2 = "1"
                End If
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ' SET DATEFORMAT MDY makes SQL Server read the "month/1/year" text month first
                    ' for every SELECT in this batch, and the CAST gives the point's date as
                    ' MonthName.
                    ls_SQL = "SET DATEFORMAT MDY; SELECT CAST(('" & ls_DateString2 & "/1/" & ls_Year & "') AS datetime) AS MonthName, "
                    ' When no payment is applied at all, the payment sum is NULL and subtracting
                    ' it would give NULL, so the CASE falls back to the billed sum alone.
                    ls_SQL = ls_SQL & "(CASE WHEN Sum(TransactionPayAmtApplied) IS NULL THEN Sum(TransactionInvBillAmt) "
                    ls_SQL = ls_SQL & "ELSE Sum(TransactionInvBillAmt)-Sum(TransactionPayAmtApplied) END) AS AmtOwed "
                Else
                    ls_SQL = "SELECT DateValue(#" & ls_DateString2 & "/1/" & ls_Year & "#) AS MonthName, "
                    ls_SQL = ls_SQL & "IIF(Sum(TransactionPayAmtApplied) IS NULL,Sum(TransactionInvBillAmt), "
                    ls_SQL = ls_SQL & "Sum(TransactionInvBillAmt)-Sum(TransactionPayAmtApplied)) AS AmtOwed "
                End If
                ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                ' An invoice counts if it is dated before the point and has no payment date, or if
                ' its payment is dated before the point. Rows with TransactionInvNum '0' are
                ' skipped in both parts, and the IsDraft test sits only in the first part.
                ls_SQL = ls_SQL & "WHERE (((TransactionTable.TransactionInvNum)<>'0') AND "
                If pChartName = "Monthly Aging" Then
                    ls_SQL = ls_SQL & "(TransactionTable.IsDraft IS NULL OR TransactionTable.IsDraft = 0) AND "
                End If
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ' The point's date is quoted text here and a # literal in the Access branch;
                    ' the first-of-month bound is exclusive because of the < comparison.
                    ls_SQL = ls_SQL & "((TransactionTable.InvoiceDate)<'" & ls_DateString2 & "/1/" & ls_Year & "' And Payment.PayDate Is Null)) OR "
                    ls_SQL = ls_SQL & "(((TransactionTable.TransactionInvNum)<>'0') AND "
                    ls_SQL = ls_SQL & "((Payment.PayDate)<'" & ls_DateString2 & "/1/" & ls_Year & "')) "
                Else
                    ls_SQL = ls_SQL & "((TransactionTable.InvoiceDate)<#" & ls_DateString2 & "/1/" & ls_Year & "# And Payment.PayDate Is Null)) OR "
                    ls_SQL = ls_SQL & "(((TransactionTable.TransactionInvNum)<>'0') AND "
                    ls_SQL = ls_SQL & "((Payment.PayDate)<#" & ls_DateString2 & "/1/" & ls_Year & "#)) "
                End If
                ' Eleven more points bring the total to 12. For "Last 12 Months" ls_DateString1
                ' still holds that name, and the month steps back one per pass, wrapping from 1 to
                ' 12 with the year lowered.
                For i_count = 2 To 12
                    If ls_DateString1 = "Last 12 Months" Then
                        ls_DateString2 = CInt(ls_DateString2) - 1
                        If ls_DateString2 = "0" Then
                            ls_DateString2 = "12"
                            ls_Year = CInt(ls_Year) - 1
                        End If
                    Else
                        ls_DateString2 = CStr(i_count)
                    End If
                    ' Each SELECT returns one aggregate row with its own MonthName, so UNION's
                    ' removal of identical rows drops nothing.
                    ls_SQL = ls_SQL & "UNION "
                    If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                        ls_SQL = ls_SQL & "SELECT CAST(('" & ls_DateString2 & "/1/" & ls_Year & "') AS datetime) AS MonthName, "
                        ls_SQL = ls_SQL & "(CASE WHEN Sum(TransactionPayAmtApplied) IS NULL THEN Sum(TransactionInvBillAmt) "
                        ls_SQL = ls_SQL & "ELSE Sum(TransactionInvBillAmt)-Sum(TransactionPayAmtApplied) END) AS AmtOwed "
                    Else
                        ls_SQL = ls_SQL & "SELECT DateValue(#" & ls_DateString2 & "/1/" & ls_Year & "#) AS MonthName, "
                        ls_SQL = ls_SQL & "IIF(Sum(TransactionPayAmtApplied) IS NULL,Sum(TransactionInvBillAmt), "
                        ls_SQL = ls_SQL & "Sum(TransactionInvBillAmt)-Sum(TransactionPayAmtApplied)) AS AmtOwed "
                    End If
                    ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                    ls_SQL = ls_SQL & "WHERE (((TransactionTable.TransactionInvNum)<>'0') AND "
                    If pChartName = "Monthly Aging" Then
                        ls_SQL = ls_SQL & "(TransactionTable.IsDraft IS NULL OR TransactionTable.IsDraft = 0) AND "
                    End If
                    If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                        ls_SQL = ls_SQL & "((TransactionTable.InvoiceDate)<'" & ls_DateString2 & "/1/" & ls_Year & "' And Payment.PayDate Is Null)) OR "
                        ls_SQL = ls_SQL & "(((TransactionTable.TransactionInvNum)<>'0') AND "
                        ls_SQL = ls_SQL & "((Payment.PayDate)<'" & ls_DateString2 & "/1/" & ls_Year & "')) "
                    Else
                        ls_SQL = ls_SQL & "((TransactionTable.InvoiceDate)<#" & ls_DateString2 & "/1/" & ls_Year & "# And Payment.PayDate Is Null)) OR "
                        ls_SQL = ls_SQL & "(((TransactionTable.TransactionInvNum)<>'0') AND "
                        ls_SQL = ls_SQL & "((Payment.PayDate)<#" & ls_DateString2 & "/1/" & ls_Year & "#)) "
                    End If
                Next i_count

            Case "Top Ten " & HttpContext.Current.Session("Client_CustomLabel") & "s"
                ' Ranks clients by total payment amount. Retainer payments (PayRetainer -1) and
                ' methods 3, 4 and A are left out.
                ls_SQL = "SELECT TOP 10 Payment.ClientID, Sum(Payment.PayAmt) AS SumOfPayAmt "
                ls_SQL = ls_SQL & "FROM Payment "
                ls_SQL = ls_SQL & "WHERE(((Payment.PayRetainer) <> -1) And ((Payment.PayMethod) <> '3' "
                ls_SQL = ls_SQL & "And (Payment.PayMethod) <> '4' And (Payment.PayMethod) <> 'A')) "
                ' "All" adds no date condition, so every qualifying payment counts; this chart and
                ' the project chart below are the cases that test for "All".
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "AND (Payment.PayDate " & ls_DateString1 & ") "
                End If
                ls_SQL = ls_SQL & "GROUP BY Payment.ClientID "
                ' Year joins the GROUP BY only when a year is named, so HAVING can test it;
                ' otherwise each client is a single row.
                If ls_Year <> "All" And ls_Year <> "Last 12 Months" Then
                    ls_SQL = ls_SQL & ", Year(Payment.PayDate) "
                    ls_SQL = ls_SQL & "HAVING(((Year(Payment.PayDate)) = " & ls_Year & ")) "
                End If
                ls_SQL = ls_SQL & "ORDER BY Sum(Payment.PayAmt) DESC; "

            Case "Top Ten " & HttpContext.Current.Session("gs_Project_CusLabels_0") & "s"
                ' Sums the amounts applied to each project from qualifying payments, joined
                ' through PayID, with the same payment exclusions as the client chart.
                ls_SQL = "SELECT TOP 10 TransactionTable.ProjectID, Sum(TransactionTable.TransactionPayAmtApplied) AS PaymentAmount "
                ls_SQL = ls_SQL & "FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
                ls_SQL = ls_SQL & "WHERE(((Payment.PayRetainer) <> -1) And ((Payment.PayMethod) <> '3' "
                ls_SQL = ls_SQL & "And (Payment.PayMethod) <> '4' And (Payment.PayMethod) <> 'A')) "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "AND (Payment.PayDate " & ls_DateString1 & ") "
                End If
                ls_SQL = ls_SQL & "GROUP BY TransactionTable.ProjectID "
                If ls_Year <> "All" And ls_Year <> "Last 12 Months" Then
                    ls_SQL = ls_SQL & ", Year(Payment.PayDate) "
                    ls_SQL = ls_SQL & "HAVING(((Year(Payment.PayDate)) = " & ls_Year & ")) "
                End If
                ls_SQL = ls_SQL & "ORDER BY Sum(TransactionTable.TransactionPayAmtApplied) DESC;"

            ' Unbilled time per month. Entries with TEBillStatus 'P' are excluded, a NULL status
            ' counts as unbilled, and TEBill must be non-zero.
            Case "UnBilled Time"
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ' The X value is built as "month/1/year" text and cast to a date, giving
                        ' the first of each month; a named year puts that literal year in place of
                        ' Year(TEDate).
                        ls_SQL = "SET DATEFORMAT MDY; SELECT CAST((CAST(Month(TEDate) AS varchar) + '/1/' + CAST(Year(TEDate) as varchar)) AS datetime) AS TEMonth, "   '	SUPERVISOR ONLY
                    Else
                        ls_SQL = "SET DATEFORMAT MDY; SELECT CAST((CAST(Month(TEDate) AS varchar) + '/1/" & ls_Year & "') AS datetime) AS TEMonth, "   '	SUPERVISOR ONLY
                    End If
                Else    '	MS Access
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ' Access builds "month/year" text, and DateValue turns it into the first
                        ' of that month.
                        ls_SQL = "SELECT DateValue(CStr(Month(TEDate)) & '/' & Year(TeDate)) AS TEMonth, "          '	SUPERVISOR ONLY
                    Else
                        ls_SQL = "SELECT DateValue(CStr(Month(TEDate)) & '/" & ls_Year & "') AS TEMonth, "          '	SUPERVISOR ONLY
                    End If
                End If
                If ls_Year = "Last 12 Months to Date" Or ls_Year = "Last 12 Months to Date" Then
                    ' For "Last 12 Months to Date" the column is raw hours; for other periods it
                    ' is hours times bill rate. gf_BuildChart shows a number tooltip instead of
                    ' currency for that same combination.
                    ls_SQL = ls_SQL & "Sum(TEHours) AS TEAmount "
                Else
                    ls_SQL = ls_SQL & "Sum(TEBillRate*TEHours) AS TEAmount "
                End If
                ls_SQL = ls_SQL & "FROM TimeEntry "
                ls_SQL = ls_SQL & "WHERE (TimeEntry.TEBillStatus Is Null OR TimeEntry.TEBillStatus<>'P') "
                ' Anyone but SUPERVISOR sees only their own entries, with their ID quote-escaped
                ' here. A SUPERVISOR sees everyone unless ID names another employee, and ID was
                ' already escaped at the top.
                If HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    'Not a supervisor.  Only display the logged in employee's record.
                    ls_SQL += " AND (TimeEntry.EmployeeID='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "') "
                ElseIf ID <> String.Empty AndAlso ID.ToUpper <> "SUPERVISOR" Then
                    ls_SQL += " AND (TimeEntry.EmployeeID='" & ID & "') "
                End If
                ' Both rolling ranges filter by ls_DateString1; a named year is tested by the
                ' HAVING below.
                If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                    ls_SQL = ls_SQL & "AND (TimeEntry.TEDate " & ls_DateString1 & ") "
                End If
                ls_SQL = ls_SQL & "AND (TimeEntry.TEBill<>0) "
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ' Grouping also by Month and Year lets ORDER BY use them, since a rolling
                        ' window spans two years.
                        ls_SQL = ls_SQL & "GROUP BY CAST((CAST(Month(TEDate) AS varchar) + '/1/' + CAST(Year(TEDate) as varchar)) AS datetime), Month(TEDate), Year(TEDate) "
                    Else
                        ls_SQL = ls_SQL & "GROUP BY CAST((CAST(Month(TEDate) AS varchar) + '/1/" & ls_Year & "') AS datetime), Month(TEDate), Year(TEDate) "
                    End If

                Else    '	MS Access
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = ls_SQL & "GROUP BY DateValue(CStr(Month(TEDate)) & '/' & Year(TEDate) ), Month(TEDate), Year(TEDate) "      '	SUPERVISOR ONLY
                    Else
                        ls_SQL = ls_SQL & "GROUP BY DateValue(CStr(Month(TEDate)) & '/" & ls_Year & "'), Month(TEDate), Year(TEDate) "
                    End If
                End If
                If ls_Year <> "Last 12 Months" And ls_Year <> "Last 12 Months to Date" Then
                    ls_SQL = ls_SQL & "HAVING Year(TEDate) = " & ls_Year & " "
                End If
                ' Ordering by year, then month, keeps a window that crosses the new year in time
                ' order; a single named year needs only the month.
                If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                    'this is following the same example as above, adding the year in the OrderBy exit the 12 month bug in SQL.
                    ls_SQL = ls_SQL & "ORDER BY Year(TEDate),Month(TEDate);"
                Else
                    ls_SQL = ls_SQL & "ORDER BY Month(TEDate);"
                End If

            ' Billable hours (aHours where TEBill = -1) per month, or per day for "WEEK", with the
            ' same employee restriction as UnBilled Time.
            Case "Billable Hours"
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = "SET DATEFORMAT MDY; SELECT CAST((CAST(Month(TEDate) AS varchar) + '/1/' + CAST(Year(TEDate) AS varchar)) AS datetime) AS TEMonthYear, "
                    ElseIf ls_Year = "WEEK" Then
                        ' For "WEEK" the label is the weekday name, and rows are grouped and
                        ' ordered by TEDate, so each day in the range is its own point.
                        ls_SQL = "SET DATEFORMAT MDY; SELECT DATENAME(dw,tedate) AS TEMonthYear, "
                    Else
                        ls_SQL = "SET DATEFORMAT MDY; SELECT CAST((CAST(Month(TEDate) AS varchar) + '/1/" & ls_Year & "') AS datetime) AS TEMonthYear, "
                    End If
                Else
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = "SELECT DateValue(CStr(Month(TEDate)) & '/' & Year(TEDate) ) AS TEMonthYear, "
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = "SELECT CStr(Format(DateSerial(year(TEDate), 1,  weekday(tedate )), 'dddd')) AS TEMonthYear, "
                    Else
                        ls_SQL = "SELECT DateValue(CStr(Month(TEDate)) & '/" & ls_Year & "') AS TEMonthYear, "
                    End If
                End If
                ls_SQL = ls_SQL & "Sum(TimeEntry.aHours) AS SumOfaHours "
                ls_SQL = ls_SQL & "FROM TimeEntry "
                ' The WHERE opens one parenthesis here, and the date condition below closes it
                ' with its second ")".
                ls_SQL = ls_SQL & "WHERE ("
                If HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    'Not a supervisor.  Only display the logged in employee's record.
                    ls_SQL += "((TimeEntry.EmployeeID)='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "') AND "
                ElseIf ID <> String.Empty AndAlso ID.ToUpper <> "SUPERVISOR" Then
                    ls_SQL += "((TimeEntry.EmployeeID)='" & ID & "') AND "
                End If
                ls_SQL = ls_SQL & "((TimeEntry.TEBill)=-1) AND "
                If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                    ls_SQL = ls_SQL & "(TeDate " & ls_DateString1 & ")) "
                ElseIf ls_Year = "WEEK" Then
                    ' WEEK uses the bounds computed from the week-begin setting: the week's first
                    ' day through six days later.
                    ls_SQL = ls_SQL & " ( TEDate " & ls_DateString2 & ")) "
                Else
                    ' A named year matches on Year(TeDate) and closes the WHERE.
                    ls_SQL = ls_SQL & "((Year(TeDate))=" & ls_Year & ")) "
                End If
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = ls_SQL & "GROUP BY CAST((CAST(Month(TEDate) AS varchar) + '/1/' + CAST(Year(TEDate) AS varchar)) AS datetime), Month(TEDate), Year(TEDate) "
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = ls_SQL & "GROUP BY TEDate "
                    Else
                        ls_SQL = ls_SQL & "GROUP BY CAST((CAST(Month(TEDate) AS varchar) + '/1/" & ls_Year & "') AS datetime), Month(TEDate), Year(TEDate) "
                    End If
                Else    '	MS Access
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = ls_SQL & "GROUP BY DateValue(CStr(Month(TEDate)) & '/' & Year(TEDate) ), Month(TEDate), Year(TEDate) "      '	SUPERVISOR ONLY
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = ls_SQL & "GROUP BY TEDate "
                    Else
                        ls_SQL = ls_SQL & "GROUP BY DateValue(CStr(Month(TEDate)) & '/" & ls_Year & "'), Month(TEDate), Year(TEDate) "
                    End If
                End If
                If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                    'this is following the same example as above, adding the year in the OrderBy exit the 12 month bug in SQL.
                    ls_SQL = ls_SQL & "ORDER BY Year(TEDate),Month(TEDate);"
                ElseIf ls_Year = "WEEK" Then
                    ls_SQL = ls_SQL & "ORDER BY TEDate;"
                Else
                    ls_SQL = ls_SQL & "ORDER BY Month(TEDate);"
                End If

            ' Mirrors Billable Hours with TEBill <> -1, so any entry not flagged billable counts.
            Case "Non-Billable Hours"
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = "SET DATEFORMAT MDY; SELECT CAST((CAST(Month(TEDate) AS varchar) + '/1/' + CAST(Year(TEDate) AS varchar)) AS datetime) AS TEMonthYear, "
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = "SET DATEFORMAT MDY; SELECT DATENAME(dw,tedate) AS TEMonthYear, "
                    Else
                        ls_SQL = "SET DATEFORMAT MDY; SELECT CAST((CAST(Month(TEDate) AS varchar) + '/1/" & ls_Year & "') AS datetime) AS TEMonthYear, "
                    End If
                Else
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = "SELECT DateValue(CStr(Month(TEDate)) & '/' & Year(TEDate) ) AS TEMonthYear, "
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = "SELECT CStr(Format(DateSerial(year(TEDate), 1,  weekday(tedate )), 'dddd')) AS TEMonthYear, "
                    Else
                        ls_SQL = "SELECT DateValue(CStr(Month(TEDate)) & '/" & ls_Year & "') AS TEMonthYear, "
                    End If
                End If
                ls_SQL = ls_SQL & "Sum(TimeEntry.aHours) AS SumOfaHours "
                ls_SQL = ls_SQL & "FROM TimeEntry "
                ls_SQL = ls_SQL & "WHERE ("
                If HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    'Not a supervisor.  Only display the logged in employee's record.
                    ls_SQL += "((TimeEntry.EmployeeID)='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "') AND "
                ElseIf ID <> String.Empty AndAlso ID.ToUpper <> "SUPERVISOR" Then
                    ls_SQL += "((TimeEntry.EmployeeID)='" & ID & "') AND "
                End If
                ls_SQL = ls_SQL & "((TimeEntry.TEBill)<>-1) AND "
                If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                    ls_SQL = ls_SQL & "(TeDate " & ls_DateString1 & ")) "
                ElseIf ls_Year = "WEEK" Then
                    ls_SQL = ls_SQL & " ( TEDate " & ls_DateString2 & ")) "
                Else
                    ls_SQL = ls_SQL & "((Year(TeDate))=" & ls_Year & ")) "
                End If
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = ls_SQL & "GROUP BY CAST((CAST(Month(TEDate) AS varchar) + '/1/' + CAST(Year(TEDate) AS varchar)) AS datetime), Month(TEDate), Year(TEDate) "
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = ls_SQL & "GROUP BY TEDate "
                    Else
                        ls_SQL = ls_SQL & "GROUP BY CAST((CAST(Month(TEDate) AS varchar) + '/1/" & ls_Year & "') AS datetime), Month(TEDate), Year(TEDate) "

                    End If
                Else    '	MS Access
                    If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                        ls_SQL = ls_SQL & "GROUP BY DateValue(CStr(Month(TEDate)) & '/' & Year(TEDate) ), Month(TEDate), Year(TEDate) "      '	SUPERVISOR ONLY
                    ElseIf ls_Year = "WEEK" Then
                        ls_SQL = ls_SQL & "GROUP BY TEDate "
                    Else
                        ls_SQL = ls_SQL & "GROUP BY DateValue(CStr(Month(TEDate)) & '/" & ls_Year & "'), Month(TEDate), Year(TEDate) "

                    End If
                End If

                If ls_Year = "Last 12 Months" Or ls_Year = "Last 12 Months to Date" Then
                    'this is following the same example as above, adding the year in the OrderBy exit the 12 month bug in SQL.
                    ls_SQL = ls_SQL & "ORDER BY Year(TEDate),Month(TEDate);"
                ElseIf ls_Year = "WEEK" Then
                    ls_SQL = ls_SQL & "ORDER BY TEDate;"
                Else
                    ls_SQL = ls_SQL & "ORDER BY Month(TEDate);"
                End If

            ' Earned Value for the project in Param1; ls_Year is not used. Actual_Spent adds time
            ' value over the joined TimeExpense rows to the sum of billable rows from DataTbl
            ' 'EL'. Reported is PercentComplete of the contract, so 40 percent of 50000 gives
            ' 20000.
            Case "Earned Value"
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ls_SQL = "SELECT Project.ProjectID, Project.ProjectConAmt AS Contract_Amount, "
                    ls_SQL = ls_SQL & "SUM(TEHours * TEBillRate)+ "
                    ' The subquery count guards against SUM over no rows returning NULL, which
                    ' would make the whole addition NULL; with no billable EL rows the expense
                    ' part is 0.
                    ls_SQL = ls_SQL & "(CASE WHEN(SELECT COUNT(*) FROM TimeExpense WHERE TimeExpense.ProjectID = '" & Param1 & "' "
                    ls_SQL = ls_SQL & "AND TEBill=-1  AND DataTbl = 'EL')=0 THEN 0 ELSE "
                    ls_SQL = ls_SQL & "(SELECT SUM(Amount) FROM TimeExpense WHERE TimeExpense.ProjectID='" & Param1 & "' "
                    ls_SQL = ls_SQL & "AND TEBill=-1  AND DataTbl = 'EL') END) AS Actual_Spent, "
                    ls_SQL = ls_SQL & "(PercentComplete*projectConamt/100) AS Reported "
                    ls_SQL = ls_SQL & "FROM Project INNER JOIN TimeExpense ON Project.ProjectID = TimeExpense.ProjectID "
                    ls_SQL = ls_SQL & "WHERE Project.ProjectID='" & Param1 & "' "
                    ' Grouping by the Reported expression as well lets it appear in the SELECT
                    ' beside the aggregates.
                    ls_SQL = ls_SQL & "GROUP BY  Project.ProjectID,  Project.ProjectConAmt, (PercentComplete*projectConamt/100)"
                Else        'ms access
                    ls_SQL = "SELECT Project.ProjectID, Project.ProjectConAmt AS Contract_Amount, "
                    ls_SQL = ls_SQL & "SUM(TEHours * TEBillRate)+ "
                    ls_SQL = ls_SQL & "IIF((SELECT COUNT(*) FROM TimeExpense WHERE TimeExpense.ProjectID = '" & Param1 & "' "
                    ls_SQL = ls_SQL & "AND TEBill=-1  AND DataTbl = 'EL')=0,0,"
                    ls_SQL = ls_SQL & "(SELECT SUM(Amount) FROM TimeExpense WHERE TimeExpense.ProjectID='" & Param1 & "' "
                    ls_SQL = ls_SQL & "AND TEBill=-1  AND DataTbl = 'EL')) AS Actual_Spent, "
                    ls_SQL = ls_SQL & "(PercentComplete*projectConamt/100) AS Reported "
                    ls_SQL = ls_SQL & "FROM Project INNER JOIN TimeExpense ON Project.ProjectID = TimeExpense.ProjectID "
                    ls_SQL = ls_SQL & "WHERE Project.ProjectID='" & Param1 & "' "
                    ls_SQL = ls_SQL & "GROUP BY  Project.ProjectID,  Project.ProjectConAmt, (PercentComplete*projectConamt/100)"
                End If

            Case "Staff Utilization Rate"
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ' Utilization Rate Formula: Sum of (TEHours where bill=1) / Sum of TEHours
                    ls_SQL = "SELECT TOP 50 TimeEntry.EmployeeID, "
                    ' Billable rows have TEBill -1, so TEHours times TEBill times -1 equals
                    ' TEHours for them and 0 for others. Dividing by all aHours gives the share:
                    ' 30 billable of 40 hours gives 0.75. Only active employees count, and the SQL
                    ' Server list keeps the top 50.
                    ls_SQL = ls_SQL & "Sum([TEHours]*[TEBill]*-1)/Sum([aHours]) AS ur "
                    ls_SQL = ls_SQL & "FROM TimeEntry INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
                    If ls_Year = "Last 12 Months" Then
                        ls_SQL = ls_SQL & "WHERE (TimeEntry.TEDate " & ls_DateString1 & ") "
                    Else
                        ' A named year becomes January 1 through December 31 inclusive, given as
                        ' quoted text here and as # literals in the Access branch.
                        ls_SQL = ls_SQL & "WHERE (((TimeEntry.TEDate)>='1/1/" & ls_Year & "' And (TimeEntry.TEDate)<='12/31/" & ls_Year & "')) "
                    End If
                    ls_SQL = ls_SQL & "AND (Employee.Status = 'Active') "
                    ls_SQL = ls_SQL & "GROUP BY TimeEntry.EmployeeID "
                    ls_SQL = ls_SQL & "ORDER BY ur desc;"
                Else
                    ' Utilization Rate Formula: Sum of (TEHours where bill=1) / Sum of TEHours
                    ls_SQL = "SELECT [TimeEntry].[EmployeeID], "
                    ls_SQL = ls_SQL & "Sum([TEHours]*[TEBill]*-1)/Sum([aHours]) AS ur "
                    ls_SQL = ls_SQL & "FROM TimeEntry INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
                    If ls_Year = "Last 12 Months" Then
                        ls_SQL = ls_SQL & "WHERE (TimeEntry.TEDate " & ls_DateString1 & ") "
                    Else
                        ls_SQL = ls_SQL & "WHERE ((([TimeEntry].[TEDate])>=#1/1/" & ls_Year & "# And ([TimeEntry].[TEDate])<=#12/31/" & ls_Year & "#)) "
                    End If
                    ls_SQL = ls_SQL & "AND (Employee.Status = 'Active') "
                    ls_SQL = ls_SQL & "GROUP BY [TimeEntry].[EmployeeID] "
                    ls_SQL = ls_SQL & "ORDER BY ((Sum((IIf(IsNull([WUD]),[TEHours],[TEHours]*[WUD])*[TEBill]*-1*(IIF(TEBillStatus='P',1,0)))))/(Sum([aHours]))) desc;"
                End If

            Case "Staff Effective Rate"
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ' Rate Realization Formula: (WUD * TEHours * BillRate) / Non-Billable Hours
                    ls_SQL = "SELECT TOP 50 TimeEntry.EmployeeID, "
                    ' A NULL WUD counts as 1, and only billable entries with TEBillStatus 'P'
                    ' contribute; the total is divided by all aHours. Example: 10 hours at rate
                    ' 100 with WUD 0.9 and status P, over 20 hours in total, gives 10 × 0.9 × 100
                    ' / 20 = 45.
                    ls_SQL = ls_SQL & "(Sum((CASE WHEN [WUD] IS NULL THEN 1 ELSE [WUD] END)*[TEHours]*[TEBillRate]*[TEBill]*-1*(CASE WHEN TEBillStatus='P' THEN 1 ELSE 0 END))/(Sum([aHours]))) AS rr "
                    ls_SQL = ls_SQL & "FROM TimeEntry INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
                    If ls_Year = "Last 12 Months" Then
                        ls_SQL = ls_SQL & "WHERE (TimeEntry.TEDate " & ls_DateString1 & ") "
                    Else
                        ls_SQL = ls_SQL & "WHERE (((TimeEntry.TEDate)>='1/1/" & ls_Year & "' And (TimeEntry.TEDate)<='12/31/" & ls_Year & "')) "
                    End If
                    ls_SQL = ls_SQL & "AND (Employee.Status = 'Active') "
                    ls_SQL = ls_SQL & "GROUP BY TimeEntry.EmployeeID "
                    ' Descending rr puts the highest rate first among the 50 kept.
                    ls_SQL = ls_SQL & "ORDER BY rr desc; "
                Else
                    ' Rate Realization Formula: (WUD * TEHours * BillRate) / Non-Billable Hours
                    ls_SQL = "SELECT [TimeEntry].[EmployeeID], "
                    ls_SQL = ls_SQL & "((Sum((IIf(IsNull([WUD]),[TEHours],[TEHours]*[WUD])*[TEBillRate]*[TEBill]*-1*(IIF(TEBillStatus='P',1,0)))))/(Sum([aHours]))) AS rr "
                    ls_SQL = ls_SQL & "FROM TimeEntry INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
                    If ls_Year = "Last 12 Months" Then
                        ls_SQL = ls_SQL & "WHERE (TimeEntry.TEDate " & ls_DateString1 & ") "
                    Else
                        ls_SQL = ls_SQL & "WHERE ((([TimeEntry].[TEDate])>=#1/1/" & ls_Year & "# And ([TimeEntry].[TEDate])<=#12/31/" & ls_Year & "#)) "
                    End If
                    ls_SQL = ls_SQL & "AND (Employee.Status = 'Active') "
                    ls_SQL = ls_SQL & "GROUP BY [TimeEntry].[EmployeeID] "
                    ls_SQL = ls_SQL & "ORDER BY ((Sum((IIf(IsNull([WUD]),[TEHours],[TEHours]*[WUD])*[TEBillRate]*[TEBill]*-1*(IIF(TEBillStatus='P',1,0)))))/(Sum([aHours]))) desc;"
                End If

            Case "Monthly Expenses"
                ' Reads cashexpensepayments, one row per calendar month with its earliest TEDate
                ' as the label.
                ls_SQL = "SELECT MIN(tedate) as TDate, SUM(Payamount) as CA from cashexpensepayments "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "WHERE (TEDate " & ls_DateString1 & ") "
                Else
                    ' The year is compared as quoted text here, so the database converts it for
                    ' the comparison with YEAR(tedate).
                    ls_SQL = ls_SQL & "WHERE YEAR(tedate) = '" & ls_Year & "' "
                End If
                ls_SQL = ls_SQL & "GROUP BY MONTH(tedate) "
                ls_SQL = ls_SQL & "ORDER BY MIN(tedate);"

            Case "Top Ten Expenses by Account"
                ' Ranks AccountName by CostAmount over the period; the item chart below has the
                ' same shape.
                ls_SQL = "SELECT TOP 10 AccountName, SUM(CostAmount) FROM AccrualExpense "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "WHERE (TEDate " & ls_DateString1 & ") "
                Else
                    ls_SQL = ls_SQL & "WHERE YEAR(tedate) = '" & ls_Year & "' "
                End If
                ls_SQL = ls_SQL & "GROUP BY AccountName "
                ls_SQL = ls_SQL & "ORDER BY Sum(CostAmount) DESC;"

            Case "Top Ten Expenses by Item"
                ls_SQL = "SELECT TOP 10 ItemID, SUM(CostAmount) FROM AccrualExpense "
                If ls_Year = "Last 12 Months" Then
                    ls_SQL = ls_SQL & "WHERE (TEDate " & ls_DateString1 & ") "
                Else
                    ls_SQL = ls_SQL & "WHERE YEAR(tedate) = '" & ls_Year & "' "
                End If
                ' Rows without an ItemID are dropped so no blank item takes a top-ten place.
                ls_SQL = ls_SQL & "AND (ItemID IS NOT NULL) "
                ls_SQL = ls_SQL & "GROUP BY ItemID "
                ls_SQL = ls_SQL & "ORDER BY Sum(CostAmount) DESC;"

            Case "Monthly Income"
                ' Check Accrual or Cash Report
                lx_Cn = HttpContext.Current.Session("cnGlobal")
                ' The AP REPORT_BASIS setting picks the source. ACCRUAL reads AccuralIncome by
                ' InvoiceDate, and any other value reads CashIncomePayments by Paydate; both group
                ' by calendar month with the earliest date as the label.
                If gf_GetSettings(lx_Cn, "AP", "REPORT_BASIS", False, "ACCRUAL") = "ACCRUAL" Then
                    ' Doing an Accrual Report
                    ls_SQL = "SELECT MIN(InvoiceDate) as TDate, SUM(Amount) as CA from AccuralIncome "
                    If ls_Year = "Last 12 Months" Then
                        ls_SQL = ls_SQL & "WHERE (InvoiceDate " & ls_DateString1 & ") "
                    Else
                        ls_SQL = ls_SQL & "WHERE YEAR(InvoiceDate) = '" & ls_Year & "' "
                    End If
                    ls_SQL = ls_SQL & "GROUP BY MONTH(InvoiceDate) "
                    ls_SQL = ls_SQL & "ORDER BY MIN(InvoiceDate);"
                Else
                    ' Doing a Cash Report
                    ls_SQL = "SELECT MIN(Paydate) as TDate, SUM(Payamount) as CA from CashIncomePayments "
                    If ls_Year = "Last 12 Months" Then
                        ls_SQL = ls_SQL & "WHERE (Paydate " & ls_DateString1 & ") "
                    Else
                        ls_SQL = ls_SQL & "WHERE YEAR(Paydate) = '" & ls_Year & "' "
                    End If
                    ls_SQL = ls_SQL & "GROUP BY MONTH(Paydate) "
                    ls_SQL = ls_SQL & "ORDER BY MIN(Paydate);"

                End If

        End Select

        ' Empty when pChartName matched no case.
        Return ls_SQL
    End Function


    ''' <summary>
    ''' Runs the chart's query and adds one titled column series to pChart; an empty pReportName or
    ''' pYear leaves the chart untouched. Any exception, such as a failed query or a chart with no
    ''' first ChartArea, goes to gp_ExceptionHandler, and the chart keeps whatever was added before
    ''' it.
    ''' </summary>
    Public Sub gf_BuildChart(ByRef pChart As System.Web.UI.DataVisualization.Charting.Chart, ByVal pReportName As System.String,
                              ByVal pYear As String, ByVal pChartGroup As String, Optional ByVal pID As String = "")
        Dim ls_XValue As String
        Dim ls_yValue As String
        Dim ldt_Data As DataTable
        Dim ls_SQL As String
        Dim ldp_SqlPoint As DataPoint
        Dim ldp_Chart As Series
        Dim lChartlist As List(Of Series)

        Try
            If pReportName = "" Then Exit Sub
            If pYear = "" Then Exit Sub
            ldt_Data = Nothing
            ls_SQL = String.Empty
            ls_XValue = ""
            ls_yValue = ""

            ' For Earned Value the year argument carries the project, so it is passed as both
            ' ls_Year and Param1; other charts pass pID as the employee filter.
            If pReportName = "Earned Value" Then
                ls_SQL = gf_GetChartQuery(pReportName, pYear, pYear)
            Else
                ls_SQL = gf_GetChartQuery(pReportName, pYear, , pID)
            End If
            ldt_Data = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_SQL, 1, 10, 100, True)

            ' Set the XValue equal to the first field in the datatable
            ' Set the Y value equal to the second field in the datatable
            ls_XValue = ldt_Data.Columns(0).ColumnName
            ' Columns are taken by position, so every query must list the label first and the
            ' value second; the names found here are then used to read each row.
            ls_yValue = ldt_Data.Columns(1).ColumnName

            lChartlist = New List(Of Series)

            ' A loop of one pass builds the single series, and Single below retrieves it; Single
            ' throws if the list holds anything but exactly one item.
            For p As Integer = 0 To 0
                ' Declare and define the chart object
                ldp_Chart = New Series ' Create a series for the current scatter chart
                With ldp_Chart
                    .ChartType = SeriesChartType.Column

                    .MarkerSize = 10
                    .BorderColor = Color.FromArgb(103, 83, 79)
                    .BorderWidth = 1

                    ' The chart group sets the gradient colours; any other group keeps the series'
                    ' default colours.
                    Select Case pChartGroup
                        Case "Billing"
                            .Color = Color.FromArgb(100, 216, 255)
                            .BackSecondaryColor = Color.FromArgb(26, 197, 255)
                            .BackGradientStyle = GradientStyle.TopBottom

                        Case "BM"
                            .Color = Color.FromArgb(192, 202, 105)
                            .BackSecondaryColor = Color.FromArgb(148, 164, 4)
                            .BackGradientStyle = GradientStyle.TopBottom

                        Case "TE"
                            .Color = Color.FromArgb(251, 155, 139)
                            .BackSecondaryColor = Color.FromArgb(190, 38, 11)
                            .BackGradientStyle = GradientStyle.TopBottom

                        Case "Company"
                            .Color = Color.FromArgb(230, 197, 116)
                            .BackSecondaryColor = Color.FromArgb(189, 138, 8)
                            .BackGradientStyle = GradientStyle.TopBottom

                    End Select


                End With
                lChartlist.Add(ldp_Chart)
            Next
            ldp_Chart = lChartlist.Single()
            With ldp_Chart
                .ChartType = SeriesChartType.Column
                ' LabelAngle applies to the series' point labels; the axis labels are turned
                ' separately below.
                .LabelAngle = 20 'remove it to get label

            End With
            ' Now add a title to the chart
            pChart.Titles.Add(New Title(pReportName & " - " & pYear, Docking.Top, New System.Drawing.Font("Verdana", 8, System.Drawing.FontStyle.Bold), System.Drawing.Color.FromArgb(128, 128, 128)))
            ' Loop through the data table
            ldp_SqlPoint = Nothing

            ' Rows with a NULL label or value add no point.
            For i As Integer = 0 To ldt_Data.Rows.Count - 1
                ' Ensure that both x and y values are not null before adding the values to the chart
                If TypeOf (ldt_Data.Rows(i).ItemArray(0)) Is DateTime Then
                    If Not IsDBNull(ldt_Data.Rows(i).Item(ls_XValue)) AndAlso Not IsDBNull(ldt_Data.Rows(i).Item(ls_yValue)) Then
                        ' A DateTime first column becomes the culture's abbreviated month name, so
                        ' a June date shows as the short form of June.
                        ldp_Chart.Points.AddXY(MonthName(CType(ldt_Data.Rows(i).Item(ls_XValue), Date).Month, True), ldt_Data.Rows(i).Item(ls_yValue))
                    End If
                Else
                    If Not IsDBNull(ldt_Data.Rows(i).Item(ls_yValue)) AndAlso Not IsDBNull(ldt_Data.Rows(i).Item(ls_XValue)) Then
                        ' Convert.ToInt32 rounds half to even, so 12.5 plots as 12 and 13.5 as 14,
                        ' and a value beyond Int32 range throws into the Catch.
                        ldp_Chart.Points.AddXY(ldt_Data.Rows(i).Item(ls_XValue), Convert.ToInt32(ldt_Data.Rows(i).Item(ls_yValue)))
                    End If
                End If

                ' The tooltip goes on the most recently added point, which is this row's point
                ' when the row was added.
                If ldp_Chart.Points.Count > 0 Then
                    ldp_SqlPoint = ldp_Chart.Points(ldp_Chart.Points.Count - 1)
                End If


                ' Hours charts show a plain number and the rest show currency, both with
                ' gs_DecimalPlaces decimals; the tooltip keeps the unrounded value even when the
                ' plotted one was rounded.
                Select Case pReportName
                    Case "Billable Hours", "Non-Billable Hours"
                        If Not IsDBNull(ldt_Data.Rows(i).Item(ls_yValue)) Then ldp_SqlPoint.ToolTip = FormatNumber(ldt_Data.Rows(i).Item(ls_yValue).ToString, gs_DecimalPlaces)
                    Case Else
                        If Not IsDBNull(ldt_Data.Rows(i).Item(ls_yValue)) Then ldp_SqlPoint.ToolTip = FormatCurrency(ldt_Data.Rows(i).Item(ls_yValue).ToString, gs_DecimalPlaces)
                End Select


                ' Placed after the Select so it overrides the currency tooltip, because UnBilled
                ' Time for "Last 12 Months to Date" sums hours, not amounts.
                If pReportName = "UnBilled Time" And pYear = "Last 12 Months to Date" Then
                    If Not IsDBNull(ldt_Data.Rows(i).Item(ls_yValue)) Then ldp_SqlPoint.ToolTip = FormatNumber(ldt_Data.Rows(i).Item(ls_yValue).ToString, gs_DecimalPlaces)
                End If


            Next
            ' Each call adds one title and one series, so calling twice on the same chart doubles
            ' both.
            pChart.Series.Add(ldp_Chart)


            pChart.ChartAreas(0).AxisX.MajorTickMark.LineColor = System.Drawing.Color.FromArgb(125, 125, 125)
            pChart.ChartAreas(0).AxisX.LabelStyle.ForeColor = System.Drawing.Color.FromArgb(125, 125, 125)
            ' -90 turns the X labels vertical so long names fit; the Top Ten charts also set
            ' interval 1 so each of the ten names is labelled rather than leaving the spacing to
            ' the chart.
            pChart.ChartAreas(0).AxisX.LabelStyle.Angle = -90

            If pReportName.Contains("Top Ten") Then
                pChart.ChartAreas(0).AxisX.LabelStyle.Interval = 1
            End If


            pChart.ChartAreas(0).AxisY.MajorTickMark.LineColor = System.Drawing.Color.FromArgb(125, 125, 125)
            pChart.ChartAreas(0).AxisY.LabelStyle.ForeColor = System.Drawing.Color.FromArgb(125, 125, 125)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the years from this one back to 1995 when pGetOnlyList is True. Otherwise it fills the control,
    ''' preselects the current year and returns Nothing.
    ''' </summary>
    Public Function gf_FillYearDropdown(ByVal pyearDD As System.Web.UI.WebControls.DropDownList, Optional ByVal pGetOnlyList As Boolean = False) As String()
        ' Range(1995, count) with count equal to this year minus 1994 ends at this year, so in
        ' 1995 the list would hold only "1995"; Reverse puts the newest year first.
        Dim rtnlist() As String = Enumerable.Range(1995, Today.Year - 1994).Reverse().Select(Function(y) CStr(y)).ToArray()

        Try

            ' The Return value is taken before Finally runs, so clearing rtnlist there does not
            ' affect the array returned here.
            If pGetOnlyList Then
                ' bypass setting the drop down items.  
                Return rtnlist
            Else
                ' Clearing first means repeated calls replace the items rather than adding to
                ' them.
                pyearDD.Items.Clear()
                pyearDD.DataSource = rtnlist
                pyearDD.DataBind()
                ' The current year is the first item; the Integer converts to text to match it.
                pyearDD.SelectedValue = Today.Year
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            rtnlist = Nothing
        End Try

        ' After an exception, as after filling the control, rtnlist has been cleared in Finally,
        ' so Nothing comes back.
        Return rtnlist
    End Function

    ''' <summary>
    ''' Fills this thread's flags from session security. Every flag starts on, all turn off when
    ''' dashboard security is off, and for users other than SUPERVISOR the stored string then
    ''' decides each one.
    ''' </summary>
    Public Sub fp_GetDashBoardSecurity(Optional ByRef pAllowReport() As Boolean = Nothing, Optional ByRef pShowCharts As Boolean = True)
        'DOC
        '   PURPOSE:    Based on the current user seeting - determine access rights to charts
        'ENDDOC
        Dim li_ReportIndex As Short     ' Index of the report flag being read
        ' Holds the user's Dashboard security string, read as single-digit fields separated by
        ' "|".
        Dim ls_TmpSecuritySettings As String = String.Empty    ' Temporary Security Setting String
        Dim li_LoopCount As Short     ' Loop index

        ' Default security flags to true
        ReDim fb_AllowReport(17)
        ' All 18 flags start True: CByte("1") gives 1, and a non-zero Byte converts to True.
        For li_LoopCount = 0 To 18 - 1
            fb_AllowReport(li_LoopCount) = CByte("1")
        Next li_LoopCount

        ' Unless security is turned on, it is not needed.
        For li_LoopCount = 0 To 18 - 1
            ' This loop sets every flag again from Session("MainSecurity_Dashboard"): all False
            ' when it is False, all True otherwise. Per-user settings below then override them for
            ' restricted users.
            If HttpContext.Current.Session("MainSecurity_Dashboard") = False Then
                fb_AllowReport(li_LoopCount) = CByte("0")
            Else
                fb_AllowReport(li_LoopCount) = CByte("1") 'not looking for subsecurity at this level
            End If
        Next li_LoopCount

        ' Enable Charts
        fb_ShowCharts = True
        ' Per-user flags are read only when security is on and the user ID is not SUPERVISOR,
        ' compared with case here.
        If HttpContext.Current.Session("gb_SecurityOn") = True AndAlso HttpContext.Current.Session("gs_UserID").ToString <> "SUPERVISOR" Then
            ' Get the user's security string out of the database
            ls_TmpSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.Dashboard, HttpContext.Current.Session("gs_UserID").ToString, HttpContext.Current.Session("cnGlobal"), True, False)

            'Remove any non-numeric data.
            ls_TmpSecuritySettings = ls_TmpSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' The Replace calls above turn empty fields into 1, and Mid then drops the first and
            ' last characters. "|1|0||1|" becomes "|1|0|1|1|" and then "1|0|1|1", and flags 0 to 3
            ' become 1, 0, 1, 1. Three Replace passes are needed because one pass does not rescan
            ' its own output: "|||" becomes "|1||".
            If Left(ls_TmpSecuritySettings, 1) = "|" Then
                'Remove the first "|" character as the Mid function doesn't handle it correctly
                ls_TmpSecuritySettings = Mid(ls_TmpSecuritySettings, 2, ls_TmpSecuritySettings.Length - 2)
            End If
            ' From here charts show only if a flag from 0 to 10 is on after parsing.
            fb_ShowCharts = False    ' Cannot show charts

            ' Loop through each number in the string
            For li_LoopCount = 0 To Len(Trim(ls_TmpSecuritySettings)) - 1 Step 2
                Try
                    ' The loop reads every second character from 0, and li_ReportIndex starts at 0
                    ' as a Short's default. A non-digit, or a field past index 17, throws inside
                    ' the Try and is ignored, leaving that flag as set above. "0" converts to
                    ' False.
                    fb_AllowReport(li_ReportIndex) = CByte(ls_TmpSecuritySettings.Substring(li_LoopCount, 1))
                Catch
                End Try

                ' Only indices 0 to 10 count toward fb_ShowCharts; they are the flags
                ' fp_GetAllowedChartReportName reads.
                If li_ReportIndex <= 10 Then  ' only check good data exists
                    If fb_AllowReport(li_ReportIndex) = True Then
                        fb_ShowCharts = True
                    End If
                End If
                li_ReportIndex += 1
            Next li_LoopCount
        End If

        ' Arrays are reference types, so the caller receives the array of this call rather than a
        ' copy. Changes made through it change the flags this thread reads next.
        pAllowReport = fb_AllowReport
        ' The callers in this module pass a local for pShowCharts and rely on the thread-static
        ' flags set above.
        pShowCharts = fb_ShowCharts
    End Sub

    ''' <summary>
    ''' Reads the flags left by this thread's most recent fp_GetDashBoardSecurity call. Names not
    ''' listed here, such as Staff Workload or Monthly Aging (With Draft Invoices), always return an
    ''' empty string.
    ''' </summary>
    Public Function fp_GetAllowedChartReportName(ByVal pReportName As String) As String
        ' Returns an empty string if the user is not 
        ' allowed to see the report.  Returns the 
        ' report name if they can.

        Select Case pReportName

            ' Must follow fp_GetDashBoardSecurity on the same thread: until then fb_AllowReport is
            ' Nothing and any listed name throws NullReferenceException. The flag indices are cash
            ' flow 0, billing 1, aging 2, billable 3, non-billable 4 and unbilled 5. The Top Ten
            ' employees, activities, expenses, clients and projects use 6 to 10.
            Case "Monthly Aging"
                If fb_AllowReport(2) Then Return "Monthly Aging"

            Case "Monthly Billing"
                If fb_AllowReport(1) Then Return "Monthly Billing"

            ' The Top Ten names are rebuilt from the session on each call, so the caller must
            ' compose them from the same session labels.
            Case "Top Ten " & HttpContext.Current.Session("Client_CustomLabel") & "s"
                If fb_AllowReport(9) Then Return "Top Ten " & HttpContext.Current.Session("Client_CustomLabel") & "s"

            Case "Top Ten " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & "s"
                If fb_AllowReport(6) Then Return "Top Ten " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & "s"

            Case "Monthly Cash Flow"
                If fb_AllowReport(0) Then Return "Monthly Cash Flow"

            Case "Top Ten " & HttpContext.Current.Session("Activity_CustomLabel")
                If fb_AllowReport(7) Then Return "Top Ten " & HttpContext.Current.Session("Activity_CustomLabel")

            Case "Top Ten " & HttpContext.Current.Session("EC_CustomLabel")
                If fb_AllowReport(8) Then Return "Top Ten " & HttpContext.Current.Session("EC_CustomLabel")

            Case "Top Ten " & HttpContext.Current.Session("gs_Project_CusLabels_0") & "s"
                If fb_AllowReport(10) Then Return "Top Ten " & HttpContext.Current.Session("gs_Project_CusLabels_0") & "s"

            Case "Billable Hours"
                If fb_AllowReport(3) Then Return "Billable Hours"

            Case "UnBilled Time"
                If fb_AllowReport(5) Then Return "UnBilled Time"

            Case "Non-Billable Hours"
                If fb_AllowReport(4) Then Return "Non-Billable Hours"

        End Select

        ' Also reached when the matching flag is off.
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' Returns the allowed names for the Billing group. It refreshes the flags, checks six names in
    ''' a fixed order, joins the allowed ones with commas and splits them. With none allowed, the
    ''' result is one empty entry; after an exception, gp_ExceptionHandler runs and Nothing comes
    ''' back. A comma inside a custom label would split that name in two.
    ''' </summary>
    Public Function gf_getReportFiltersForBilling() As String()
        Dim av_AllowedReports As String() = Nothing
        Dim as_Report As String = String.Empty
        Dim s_NewReportName As String = String.Empty

        Try
            Dim showCharts As Boolean = True

            ' showCharts is passed only because the parameter is ByRef; its returned value is not
            ' read here.
            Call fp_GetDashBoardSecurity(, showCharts)

            For Each rn As String In New String() {"Monthly Cash Flow", "Monthly Billing", "UnBilled Time", "Top Ten " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & "s", "Billable Hours", "Non-Billable Hours"}
                ' A name becomes the first entry while as_Report is still empty, so disallowed
                ' names before the first allowed one leave no blank entry. If only the two hours
                ' charts are allowed, the result holds just those two.
                If as_Report = String.Empty Then
                    as_Report = fp_GetAllowedChartReportName(rn)
                Else
                    s_NewReportName = fp_GetAllowedChartReportName(rn)
                    If s_NewReportName <> String.Empty Then as_Report = as_Report & "," & s_NewReportName
                End If
            Next rn
            ' Return takes the array before Finally clears av_AllowedReports, so the caller still
            ' receives it.
            av_AllowedReports = as_Report.Split(","c)
            Return av_AllowedReports
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            av_AllowedReports = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The Company group checks cash flow, billing, aging and the two hours charts, with the same
    ''' build, empty and exception rules as the Billing list.
    ''' </summary>
    Public Function gf_getReportFiltersForCompany() As String()
        Dim av_AllowedReports As String() = Nothing
        Dim as_Report As String = String.Empty
        Dim s_NewReportName As String = String.Empty

        Try
            Dim showCharts As Boolean = True

            Call fp_GetDashBoardSecurity(, showCharts)

            For Each rn As String In New String() {"Monthly Cash Flow", "Monthly Billing", "Monthly Aging", "Billable Hours", "Non-Billable Hours"}
                If as_Report = String.Empty Then
                    as_Report = fp_GetAllowedChartReportName(rn)
                Else
                    s_NewReportName = fp_GetAllowedChartReportName(rn)
                    If s_NewReportName <> String.Empty Then as_Report = as_Report & "," & s_NewReportName
                End If
            Next rn
            av_AllowedReports = as_Report.Split(","c)
            Return av_AllowedReports
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            av_AllowedReports = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The time and expense group checks the employee, activity and expense Top Ten labels,
    ''' unbilled time and the two hours charts.
    ''' </summary>
    Public Function gf_getReportFiltersForTimeExpense() As String()
        Dim av_AllowedReports As String() = Nothing
        Dim as_Report As String = String.Empty
        Dim s_NewReportName As String = String.Empty

        Try
            Dim showCharts As Boolean = True

            Call fp_GetDashBoardSecurity(, showCharts)

            ' These labels must compose the same text fp_GetAllowedChartReportName builds, or the
            ' name is treated as not allowed.
            For Each rn As String In New String() {"Top Ten " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & "s", "Top Ten " & HttpContext.Current.Session("Activity_CustomLabel"), "Top Ten " & HttpContext.Current.Session("EC_CustomLabel"), "UnBilled Time", "Billable Hours", "Non-Billable Hours"}
                If as_Report = String.Empty Then
                    as_Report = fp_GetAllowedChartReportName(rn)
                Else
                    s_NewReportName = fp_GetAllowedChartReportName(rn)
                    If s_NewReportName <> String.Empty Then as_Report = as_Report & "," & s_NewReportName
                End If
            Next rn
            av_AllowedReports = as_Report.Split(","c)
            Return av_AllowedReports
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            av_AllowedReports = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The BM group checks the Top Ten clients and projects, unbilled time and the two hours
    ''' charts, with the same rules as the lists above.
    ''' </summary>
    Public Function gf_getReportFiltersForBM() As String()
        Dim av_AllowedReports As String() = Nothing
        Dim as_Report As String = String.Empty
        Dim s_NewReportName As String = String.Empty
        Try
            Dim showCharts As Boolean = True

            Call fp_GetDashBoardSecurity(, showCharts)

            For Each rn As String In New String() {"Top Ten " & HttpContext.Current.Session("Client_CustomLabel") & "s", "Top Ten " & HttpContext.Current.Session("gs_Project_CusLabels_0") & "s", "UnBilled Time", "Billable Hours", "Non-Billable Hours"}
                If as_Report = String.Empty Then
                    as_Report = fp_GetAllowedChartReportName(rn)
                Else
                    s_NewReportName = fp_GetAllowedChartReportName(rn)
                    If s_NewReportName <> String.Empty Then as_Report = as_Report & "," & s_NewReportName
                End If
            Next rn
            ' An empty as_Report gives a one-entry array holding an empty string, so callers must
            ' not treat a length of 1 as one allowed chart.
            av_AllowedReports = as_Report.Split(","c)
            Return av_AllowedReports
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            av_AllowedReports = Nothing
        End Try
    End Function
End Module
