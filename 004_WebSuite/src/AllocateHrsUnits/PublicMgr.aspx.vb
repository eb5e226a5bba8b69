' Builds the calendar grid of scheduled hours or billing amounts per employee over a run of week
' or month intervals, with one child row per project and activity under each employee. The
' procedure reads the period, interval and view choices from the page, fills begin and end date
' arrays, and picks or copies an allocation source table. It then builds one query for the parent
' rows and one for the child rows, in SQL Server or JET syntax depending on
' Session("gs_DataProvider"). Both queries use the same date arrays and the same column fragments
' from the first loop, so the MYCOLn and WEEKn columns line up between the two tables. The tables
' are linked by a DataRelation from employee ID to child EID and bound to gridCalview, and the
' tables named with Now.Ticks are then dropped, on the error path as well.
#Region "Imports statements"
Imports System
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataGrid
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls.DataControlField
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.Control
Imports WebSuite.MarketingMgr
Imports System.Data.SqlClient
#End Region


Namespace AllocateHrsUnits
Partial Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Fills gridCalview for the "by employee" calendar view. It reads fi_NumberofIntervals and the
    ''' non-working day settings that fp_GetDefaults prepares. It writes fs_FromDateString,
    ''' fdt_ParentTable, fdt_ChildTable and fds_Allocation, and reads the shared connection from
    ''' Session("cnGlobal"). Every query here runs on that one connection.
    ''' </summary>
    Private Sub fp_fillCalViewByEmployee()

        ' Both names start empty so the Catch block can tell whether a per-call table name was
        ' ever assigned before it tries to drop anything.
        Dim strFSRData As String = ""
        Dim strLineType As String = ""

        Try


            ' get defaults from form
            fp_GetDefaults()
            ' NonWorking days are protected variables

            '------------------------------------------------------------------
            ' DETERMINE DATE RANGES
            '------------------------------------------------------------------

            '' get beginning range date
            Dim strPeriodRangeFilter As String
            Dim strPeriodRangeFilterDisplay As String
            Dim dtBeginDate As Date
            Dim dtEndDate As Date
            Dim strInterval As String
            Dim strBeginDate() As String
            Dim strEndDate() As String
            Dim strQuery As String
            Dim intCounter As Integer
            Dim intMaxCounter As Integer
            ' temp1 and temp2 hold the child query's total expression and interval column list.
            ' strBillRates1 and strBillRates2 hold the same two fragments for the parent query.
            ' They differ only in whether each MYCOLn is multiplied by SFSBillRate.
            Dim temp1 As String
            Dim temp2 As String
            Dim strBillRates1 As String
            Dim strBillRates2 As String
            Dim strBillRates As String
            ' Holds the week start in SQL Server SET DATEFIRST numbering, not in the VB
            ' FirstDayOfWeek numbering returned by gf_GetDefaultWeekBeginDay.
            Dim intDefaultWeekBeginDay As Short


            ' get the period string
            strPeriodRangeFilter = txtPeriodIncluding.Text.Trim()

            ' The comparisons evaluate left to right as (text = "") = False, so this is true only
            ' when the trimmed period box is not empty.
            If strPeriodRangeFilter = "" = False Then
                ' get date range
                If IsDate(strPeriodRangeFilter) Then
                    ' dtBeginDate is passed to this call and assigned nowhere else here. When the
                    ' box is empty or does not parse as a date, it keeps the default Date value,
                    ' and that default then drives the interval arrays below.
                    strPeriodRangeFilterDisplay = fp_GetDateFilter(CType(strPeriodRangeFilter, System.DateTime), dtBeginDate, dtEndDate, True)
                End If
            End If

            ' Set the global variables fs_FromDateString to the new date format.
            fs_FromDateString = dtBeginDate
            ' The first assignment stores the begin date. This line converts the stored value back
            ' to Date and passes it through MakeUSDATE with False, so the field ends up in that
            ' helper's text format.
            fs_FromDateString = MakeUSDATE(CType(fs_FromDateString, System.DateTime), False)

            ' get interval from dropdownlist - "Week", "Month", etc.
            strInterval = ddInterval.SelectedItem.Text
            '------------------------------------------------------------------
            ' COLUMNS
            '------------------------------------------------------------------

            ' array declaration

            ReDim strBeginDate(fi_NumberofIntervals)
            ' Both arrays get slots 0 to fi_NumberofIntervals. The loops below read only slots 1
            ' to N, and the queries read slot 1 and slot N directly, so N must be at least 1
            ' before this point.
            ReDim strEndDate(fi_NumberofIntervals)

            ' resolve 0 defined weekdays =0;sun=1;mon=2;tue=3;wed=4;thu=5;fri=6;sat=7;
            intDefaultWeekBeginDay = gf_GetDefaultWeekBeginDay
            ' VB numbers Sunday as 1 and Saturday as 7, while SQL Server DATEFIRST numbers Monday
            ' as 1 and Sunday as 7. Sunday (1) therefore becomes 7, and every other day moves down
            ' one, e.g. Monday 2 becomes 1 and Saturday 7 becomes 6.
            If intDefaultWeekBeginDay = FirstDayOfWeek.Sunday Then
                intDefaultWeekBeginDay = FirstDayOfWeek.Saturday
            Else
                intDefaultWeekBeginDay = intDefaultWeekBeginDay - 1
            End If
            ' Fills slots 1..N of both arrays from dtBeginDate and the interval text. The strings
            ' are spliced into the SQL as quoted literals on SQL Server and as #-delimited
            ' literals on JET, so their format has to parse in both.
            fp_FillDateRangeArrays(strBeginDate, strEndDate, dtBeginDate, strInterval, True)


            '' Create temp tables using a time-stamp unique to this user.
            ''  In this procedure, temporary tables are created for the Fee Schedule Rates query table.
            ''  Later in the procedure these tables are deleted to clean up after the operation.

            ' for creating the temporary table.
            strFSRData = "FeeScheduleRates" & Now.Ticks

            ' Copy the FeeScheduleRates table
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "SELECT *  INTO " & strFSRData & "  FROM FeeScheduleRates")


            ' for starting from beginning of data.  Irregardless.
            strBillRates = ""

            ' for different selections of the "View of:" dropdown list.  Not values
            If ddMode.SelectedItem.Value = "Start Week View" Then
                ' The allocation source depends on the mode. Start Week View reads
                ' EmployeeProjectData directly. Smart View gets a per-call copy of a smart view.
                ' JET in any other mode gets a per-call copy of a detail query. SQL Server in any
                ' other mode reads the week or month detail view directly.
                strLineType = "EmployeeProjectData"
            ElseIf ddMode.SelectedItem.Value = "Smart View" Then
                ' Smart View builds the copy statement but does not run it here. On SQL Server the
                ' parent query is appended to this same strQuery with &=, so SET DATEFIRST and the
                ' SELECT INTO run in one batch, just before the parent select.
                strLineType = "EPDSmartFinal" & Now.Ticks
                ' If week selected
                If ddInterval.SelectedItem.Text = "Week" Then
                    ' SET DATEFIRST sets the first day of the week for the rest of the batch, so
                    ' any weekday arithmetic in the copied view follows the site's configured week
                    ' start.
                    strQuery = "SET DATEFIRST " & intDefaultWeekBeginDay & "; "
                    strQuery &= "SELECT * INTO " & strLineType & " FROM EPDSmartFinal"
                    ' OPTION (MAXRECURSION 10000) raises SQL Server's recursion cap for recursive
                    ' common table expressions in this statement above the default of 100.
                    strQuery &= " OPTION (maxrecursion 10000);"
                Else
                    strQuery = "SET DATEFIRST " & intDefaultWeekBeginDay & "; "
                    ' Any interval other than "Week" takes the month form of the smart view.
                    strQuery &= "SELECT * INTO " & strLineType & " FROM EPDMonthSmartFinal "
                    strQuery &= " OPTION (maxrecursion 10000);"
                End If
            ElseIf Session("gs_DataProvider").ToUpper = "JET" Then
                ' JET runs its copy immediately, giving later queries a physical table with a
                ' per-call name. The success path drops it afterwards.
                strLineType = "EPDDetails" & Now.Ticks
                ' If week selected
                If ddInterval.SelectedItem.Text = "Week" Then
                    strQuery = "SELECT * INTO " & strLineType & " FROM EPDWeekDetails;"
                Else
                    strQuery = "SELECT * INTO " & strLineType & "  FROM EPDMonthDetails;"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strQuery)
            Else
                ' If week selected
                If ddInterval.SelectedItem.Text = "Week" Then
                    ' On SQL Server these views are read in place. Nothing is created, and the
                    ' cleanup at the end skips them.
                    strLineType = "EPDWeekDetails"
                Else
                    strLineType = "EPDMonthDetails"
                End If
            End If

            '' build query partials
            ' for the columns of the display table
            ' for the column headings
            intMaxCounter = fi_NumberofIntervals
            ' Builds the four column-list fragments once, so both queries total and name the
            ' interval columns in the same way. For N = 2 in hours mode, temp1 becomes " MyCOL1 +
            ' MyCOL2" and temp2 becomes "  MYCOL1 AS WEEK1,MYCOL2 AS WEEK2". The WEEKn names are
            ' used even when the interval is a month.
            For intCounter = 1 To intMaxCounter
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ' for sch hours
                    If intCounter = 1 Then
                        ' In Amounts views the parent MYCOLn columns already include BillRate, so
                        ' strBillRates1/2 stay bare. Some child MYCOLn columns hold raw units or
                        ' hours, so temp1/temp2 multiply each one by SFSBillRate, the largest
                        ' BillRate in that child group.
                        temp1 = "MYCOL" & intCounter & " *SFSBillRate"
                        temp2 = " MYCOL" & intCounter & "*SFSBillRate AS WEEK" & intCounter
                        strBillRates1 = "MYCOL" & intCounter
                        strBillRates2 = "MYCOL" & intCounter & " AS WEEK" & intCounter
                    Else
                        temp1 = temp1 & " + MYCOL" & intCounter & "*SFSBillRate"
                        temp2 = temp2 & ", MYCOL" & intCounter & "*SFSBillRate AS WEEK" & intCounter
                        strBillRates1 = strBillRates1 & " + MyCOL" & intCounter
                        strBillRates2 = strBillRates2 & ", MYCOL" & intCounter & " AS WEEK" & intCounter
                    End If
                Else
                    ' for sch hours
                    If intCounter = 1 Then
                        ' Hours views never multiply by a rate, so the temp and strBillRates
                        ' fragments are identical apart from spacing.
                        temp1 = " MyCOL" & intCounter
                        temp2 = "  MYCOL" & intCounter & " AS WEEK" & intCounter

                        strBillRates1 = "MyCOL" & intCounter
                        strBillRates2 = " MYCOL" & intCounter & " AS WEEK" & intCounter
                    Else
                        temp1 = temp1 & " + MyCOL" & intCounter
                        temp2 = temp2 & ",MYCOL" & intCounter & " AS WEEK" & intCounter

                        strBillRates1 = strBillRates1 & " + MyCOL" & intCounter
                        strBillRates2 = strBillRates2 & ", MYCOL" & intCounter & " AS WEEK" & intCounter
                    End If
                End If

            Next intCounter


            ' build query based on the current projects selected
            '   in the dropdown list
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ' Builds a derived table over the allocation source that attaches a BillRate to
                ' every row. It uses the fee schedule rate when one matches and falls back to the
                ' employee's EmpBillRate, so BillRate is NULL only when both are missing.
                strBillRates = "(SELECT (CASE WHEN MAINFSR.BillRate IS NULL THEN E2.EmpRate ELSE MAINFSR.BillRate END) AS BillRate,E2.* FROM"
                strBillRates = strBillRates & " (SELECT E.*, EMP.EmpRate,(CASE WHEN E.IsEmployeeGroup = -1 THEN (SELECT TOP 1 EmployeeID "
                ' When a row's EmployeeID is an employee group (-1 is true here), EID becomes the
                ' EmployeeID of one row from EmployeeGroupDetail for that group. AID resolves an
                ' activity group to one of its activities in the same way. Rate lookup then uses a
                ' real employee and activity.
                strBillRates = strBillRates & " FROM EmployeeGroupDetail WHERE EGID=E.EmployeeID) ELSE E.EmployeeID END) AS EID,(CASE WHEN E.IsItemGroup = -1 THEN "
                strBillRates = strBillRates & " (SELECT TOP 1 ActivityID FROM ActivityGroupDetail WHERE AGID=E.ID) ELSE E.ID END) AS AID FROM " & strLineType & " E "
                strBillRates = strBillRates & " LEFT JOIN (SELECT Employee.EmpBillRate AS EmpRate, Employee.EmployeeID FROM EMPLOYEE) EMP ON E.EmployeeID=EMP.EmployeeID"
                ' FSR2 keeps the lowest PriorityNumber per project, fee schedule, employee and
                ' activity. Joining back on that number keeps only the rate rows at the highest
                ' priority, e.g. priorities 1 and 3 for the same key leave only the row with 1.
                strBillRates = strBillRates & " ) E2 LEFT JOIN ( SELECT FSR.* FROM " & strFSRData & " FSR INNER JOIN (SELECT [ProjectID],[FSID],[calcEmployeeID],"
                strBillRates = strBillRates & " [calcActivityID],MIN([PriorityNumber]) as PNumber FROM  " & strFSRData & "    group by  ProjectID  ,[FSID],"
                strBillRates = strBillRates & " [calcEmployeeID] ,[calcActivityID]) FSR2 ON FSR.ProjectID = FSR2.ProjectID AND FSR.FSID = FSR2.FSID AND"
                strBillRates = strBillRates & "  FSR.[calcEmployeeID]=FSR2.[calcEmployeeID] AND FSR.[calcActivityID]=FSR2.[calcActivityID] "
                ' The fee schedule is matched on project, resolved employee and resolved activity.
                ' It is a LEFT JOIN, so rows without a rate stay in the result and take EmpRate
                ' through the CASE above.
                strBillRates = strBillRates & " AND FSR.PriorityNumber = FSR2.PNumber) MAINFSR ON  E2.ProjectID=MAINFSR.ProjectID AND "
                strBillRates = strBillRates & " e2.eid = mainfsr.calcemployeeid and e2.aid = mainfsr.calcactivityid )"


                ' construct query
                strQuery &= "SELECT EmpData.EmployeeID AS ID,(CASE WHEN EmpTitle IS NULL THEN EmpData.EmployeeID ELSE EmpTitle END) AS EmpTitle,  "
                ' When either name part is NULL, the concatenation is NULL under SQL Server's
                ' default null handling, so EmpName falls back to the employee ID. Group rows with
                ' no Employee record show their ID as both title and name.
                strQuery &= "ISNULL(EmpFName+ ' ' +EmpLName,EmpData.EmployeeID) AS EmpName,"
                strQuery &= "StandardHours,[Actual Hours], "
                strQuery &= "IsItemGroup, IsEmployeeGroup,"
                ' SchHours is the sum of all interval columns for the employee, and the WEEKn
                ' columns are the grid's interval cells.
                strQuery &= strBillRates1 & " AS SchHours, "
                strQuery &= strBillRates2 & " FROM "

                ' select totalunits clause
                strQuery &= "(Select EmpProjdata.EmployeeID,MAX(ISnull(actHrs,0)) AS [Actual Hours],MAX(EmpProjdata.BillRate) AS SFSBillRate,  "
                ' The time-entry total for an employee repeats on every one of that employee's
                ' allocation rows after the join. MAX returns it once instead of multiplying it by
                ' the row count, and ISNULL turns "no time entries" into 0.
                strQuery &= "MIN(EmpProjdata.IsItemGroup) as IsItemGroup, MIN(EmpProjdata.IsEmployeeGroup) as IsEmployeeGroup, " & vbTab
                ' Emits one aggregated column per interval, MYCOL1 to MYCOLN, using slots 1..N of
                ' the date arrays.
                For intCounter = 1 To fi_NumberofIntervals
                    If ddMode.SelectedItem.Value = "Start Week View" Then
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            ' Start Week View counts an allocation's whole Units (or
                            ' Units*BillRate) in the one interval whose range contains its
                            ' StartDate. For example, a row starting on the third day of interval
                            ' 2 adds all its units to MYCOL2 and nothing to MYCOL1 or MYCOL3.
                            strQuery &= "SUM(CASE WHEN StartDate>='" & strBeginDate(intCounter) & "' AND StartDate<='" & strEndDate(intCounter) & "'  THEN " & " Units*BillRate " & " ELSE 0  END)   as MYCOL" & intCounter
                        Else
                            strQuery &= "SUM(CASE WHEN StartDate>='" & strBeginDate(intCounter) & "' AND StartDate<='" & strEndDate(intCounter) & "'  THEN " & " Units " & " ELSE 0  END)   as MYCOL" & intCounter
                        End If
                    ElseIf ddMode.SelectedItem.Value = "Smart View" Then
                        ' Hours 
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            If strInterval.ToUpper = "WEEK" Then
                                ' The Smart View week cascade runs as follows. An allocation that
                                ' does not overlap the interval gives 0. If it starts inside the
                                ' interval it gives W1Hours, else if it ends inside it gives
                                ' W3Hours. Otherwise, if it ends after the interval begins, the
                                ' interval is fully covered and gets a full week of hours.
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN W1Hours*BillRate ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN W3Hours*BillRate ELSE "
                                ' NumberOfWorkingDays is evaluated in VB and spliced into the SQL
                                ' as a literal. A fully covered week is therefore that many days
                                ' times the row's HoursPerDay, e.g. 5 days at 8 hours give 40.
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN " & NumberOfWorkingDays & "*HoursPerDay*BillRate ELSE 0 END END END END)) AS MYCOL" & intCounter
                            Else
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN M1Hours*BillRate ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN M3Hours*BillRate ELSE "
                                ' The monthly cascade has the same shape, using M1Hours for the
                                ' starting month, M3Hours for the ending month and M2Hours for
                                ' each month fully covered between them.
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN M2Hours*BillRate ELSE 0 END END END END)) AS MYCOL" & intCounter
                            End If
                        Else
                            If strInterval.ToUpper = "WEEK" Then
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN W1Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN W3Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN " & NumberOfWorkingDays & "*HoursPerDay ELSE 0 END END END END)) AS MYCOL" & intCounter
                            Else
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN M1Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN M3Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN M2Hours ELSE 0 END END END END)) AS MYCOL" & intCounter
                            End If
                        End If
                    Else
                        ' Hours 
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            If strInterval.ToUpper = "WEEK" Then
                                ' In detail views the first and last segments count only in an
                                ' interval that contains the whole segment. The middle segment is
                                ' spread evenly over every interval inside its range, e.g.
                                ' HoursWeek2 = 40 over WeeksWeek2 = 4 adds 10 to each covered
                                ' week.
                                strQuery &= "SUM((CASE WHEN Week1StartDate >= '" & strBeginDate(intCounter) & "' AND Week1EndDate <= '" & strEndDate(intCounter) & "' THEN HoursWeek1*BillRate ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN Week3StartDate >= '" & strBeginDate(intCounter) & "' AND Week3EndDate <= '" & strEndDate(intCounter) & "' THEN HoursWeek3*BillRate ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN  WeeksWeek2 > 0 THEN"
                                ' The WeeksWeek2 > 0 test guards the division, so a row with no
                                ' middle weeks adds 0 instead of dividing by zero.
                                strQuery &= "(CASE WHEN Week2StartDate <= '" & strBeginDate(intCounter) & "' AND Week2EndDate >= '" & strEndDate(intCounter) & "' THEN (HoursWeek2/WeeksWeek2)*BillRate ELSE 0 END)"
                                strQuery &= "ELSE 0 END))"
                                strQuery &= "AS MYCol" & intCounter
                            Else
                                ' The monthly detail columns follow the same rule with Month1,
                                ' Month3 and the MonthsMonth2 spread.
                                strQuery &= "SUM((CASE WHEN Month1StartDate >= '" & strBeginDate(intCounter) & "' AND Month1EndDate <= '" & strEndDate(intCounter) & "' THEN HoursMonth1*BillRate ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN Month3StartDate >= '" & strBeginDate(intCounter) & "' AND Month3EndDate <= '" & strEndDate(intCounter) & "' THEN HoursMonth3*BillRate ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN  MonthsMonth2 > 0 THEN"
                                strQuery &= "(CASE WHEN Month2StartDate <= '" & strBeginDate(intCounter) & "' AND Month2EndDate >= '" & strEndDate(intCounter) & "' THEN (HoursMonth2/MonthsMonth2)*BillRate ELSE 0 END)"
                                strQuery &= "ELSE 0 END))"
                                strQuery &= "AS MYCol" & intCounter
                            End If
                        Else
                            If strInterval.ToUpper = "WEEK" Then
                                strQuery &= "SUM((CASE WHEN Week1StartDate >= '" & strBeginDate(intCounter) & "' AND Week1EndDate <= '" & strEndDate(intCounter) & "' THEN HoursWeek1 ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN Week3StartDate >= '" & strBeginDate(intCounter) & "' AND Week3EndDate <= '" & strEndDate(intCounter) & "' THEN HoursWeek3 ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN  WeeksWeek2 > 0 THEN"
                                strQuery &= "(CASE WHEN Week2StartDate <= '" & strBeginDate(intCounter) & "' AND Week2EndDate >= '" & strEndDate(intCounter) & "' THEN HoursWeek2/WeeksWeek2 ELSE 0 END)"
                                strQuery &= "ELSE 0 END))"
                                strQuery &= "AS MYCol" & intCounter
                            Else
                                strQuery &= "SUM((CASE WHEN Month1StartDate >= '" & strBeginDate(intCounter) & "' AND Month1EndDate <= '" & strEndDate(intCounter) & "' THEN HoursMonth1 ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN Month3StartDate >= '" & strBeginDate(intCounter) & "' AND Month3EndDate <= '" & strEndDate(intCounter) & "' THEN HoursMonth3 ELSE 0 END)"
                                strQuery &= "+ (CASE WHEN  MonthsMonth2 > 0 THEN"
                                strQuery &= "(CASE WHEN Month2StartDate <= '" & strBeginDate(intCounter) & "' AND Month2EndDate >= '" & strEndDate(intCounter) & "' THEN HoursMonth2/MonthsMonth2 ELSE 0 END)"
                                strQuery &= "ELSE 0 END))"
                                strQuery &= "AS MYCol" & intCounter
                            End If
                        End If

                    End If
                    ' Only the last interval column is left without a trailing comma, so the FROM
                    ' clause can follow directly.
                    If intCounter < fi_NumberofIntervals Then
                        strQuery &= ", "
                    Else
                        strQuery &= " "
                    End If

                Next intCounter

                ' The bill-rate derived table becomes EmpProjdata, so every BillRate used in the
                ' interval sums comes from the fee schedule or employee-rate fallback.
                strQuery &= "from " & strBillRates & "  EmpProjdata  LEFT JOIN "

                ' Actual Hours from time entries
                strQuery &= "(SELECT EMPLOYEEID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ' Amounts views total time-entry value as hours times entry rate times WUD,
                    ' while hours views total aHOURS.
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                ' Time entries are limited to the whole grid span, from the first interval's begin
                ' date to the last interval's end date.
                strQuery &= "FROM TIMEENTRY WHERE TEDATE>='" & strBeginDate(1) & "' "
                strQuery &= "AND TEDATE<='" & strEndDate(fi_NumberofIntervals) & "'  GROUP BY EmployeeID  "
                strQuery &= "UNION ALL "
                ' The second half of the union sums group members' time entries under the group's
                ' EGID. An allocation row whose EmployeeID is a group therefore joins to its
                ' members' combined actuals.
                strQuery &= " SELECT EG.EGID as EmployeeID, "
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                strQuery &= "FROM EmployeeGroupDetail EG "
                strQuery &= "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>='" & strBeginDate(1) & "' "
                strQuery &= "AND TEDATE<='" & strEndDate(fi_NumberofIntervals) & "' GROUP BY EGID  "
                strQuery &= " ) TE "
                strQuery &= "ON EmpProjdata.EmployeeID=TE.EmployeeID "

                ' The lower bound for StartDate is the first interval's begin date with its year
                ' text lowered by one: a begin date in year Y, written MM/DD/YYYY, becomes the
                ' same month and day in Y-1, with February 29 becoming February 28. Allocations
                ' that start up to a year before the grid
                ' but run into it are still read, so the spread columns can count their later
                ' segments.
                strQuery &= "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>='" & fs_YearEarlier(strBeginDate(1)) & "' AND StartDate<='" & strEndDate(fi_NumberofIntervals) & "')"
                ' Collapses all allocation rows to one row per EmployeeID, and this row becomes
                ' the grid's parent row.
                strQuery &= " Group BY EmpProjdata.EmployeeID) EmpData "
                strQuery &= "Left JOIN Employee E ON E.EmployeeID=EmpData.EmployeeID  "

                ' Rows whose interval columns sum to zero are left out. The Status test keeps
                ' active employees and IDs with no Employee record, such as groups, because the
                ' LEFT JOIN gives them a NULL Status.
                strQuery &= "WHERE " & strBillRates1 & " <>0 AND  "
                strQuery &= "(E.Status='Active' OR E.Status IS NULL)"
            Else
                ' This is the JET form of the bill-rate table, written with IIF in place of CASE
                ' and with the same group resolution, priority pick and EmpRate fallback. This
                ' form reads FeeScheduleRates itself rather than the per-call copy.
                strBillRates = "(SELECT (IIF ( MAINFSR.BillRate IS NULL , E2.EmpRate , MAINFSR.BillRate )) AS BillRate,E2.* FROM"
                strBillRates = strBillRates & " (SELECT E.*, EMP.EmpRate,(IIF ( E.IsEmployeeGroup = -1 , (SELECT TOP 1 EmployeeID "
                strBillRates = strBillRates & " FROM EmployeeGroupDetail WHERE EGID=E.EmployeeID) , E.EmployeeID )) AS EID,(IIF ( E.IsItemGroup = -1 , "
                strBillRates = strBillRates & " (SELECT TOP 1 ActivityID FROM ActivityGroupDetail WHERE AGID=E.ID) , E.ID )) AS AID FROM " & strLineType & " E "
                strBillRates = strBillRates & " LEFT JOIN (SELECT Employee.EmpBillRate AS EmpRate, Employee.EmployeeID FROM EMPLOYEE) EMP ON E.EmployeeID=EMP.EmployeeID"
                strBillRates = strBillRates & " ) E2 LEFT JOIN ( SELECT FSR.* FROM FeeScheduleRates FSR INNER JOIN (SELECT [ProjectID],[FSID],[calcEmployeeID],"
                strBillRates = strBillRates & " [calcActivityID],MIN([PriorityNumber]) as PNumber FROM [FeeScheduleRates]    group by  ProjectID  ,[FSID],"
                strBillRates = strBillRates & " [calcEmployeeID] ,[calcActivityID]) FSR2 ON FSR.ProjectID = FSR2.ProjectID AND FSR.FSID = FSR2.FSID AND"
                strBillRates = strBillRates & "  FSR.[calcEmployeeID]=FSR2.[calcEmployeeID] AND FSR.[calcActivityID]=FSR2.[calcActivityID] "
                strBillRates = strBillRates & " AND FSR.PriorityNumber = FSR2.PNumber) MAINFSR ON  E2.ProjectID=MAINFSR.ProjectID AND "
                strBillRates = strBillRates & " e2.eid = mainfsr.calcemployeeid and e2.aid = mainfsr.calcactivityid )"

                ' construct query
                strQuery = "SELECT  EmpData.EmployeeID AS ID,IIF(ISNull(EmpTitle), EmpData.EmployeeID,EmpTitle) AS EmpTitle,"
                ' In JET the Null test looks only at EmpFName, so a row with a first name always
                ' shows the concatenation.
                strQuery &= "IIF(ISNULL(EmpFName),EmpData.EmployeeID,EmpFName+' ' +EmpLName) AS EmpName,StandardHours,[Actual Hours],"
                strQuery &= "IsItemGroup, IsEmployeeGroup, "
                strQuery &= strBillRates1 & " AS SchHours, "
                strQuery &= strBillRates2 & " FROM "


                ' select totalunits clause
                strQuery &= "(Select EmpProjData.EmployeeID,MAX(IIF(ISNULL(actHrs),0,actHrs)) AS [Actual Hours],MAX(EmpProjdata.BillRate) AS SFSBillRate,  "
                strQuery &= "MIN(EmpProjData.IsItemGroup) as IsItemGroup, MIN(EmpProjData.IsEmployeeGroup) as IsEmployeeGroup, "
                ' JET has two column shapes: Start Week View uses StartDate placement, and every
                ' other mode uses the detail segment and spread columns.
                For intCounter = 1 To fi_NumberofIntervals
                    If ddMode.SelectedItem.Value = "Start Week View" Then
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            ' JET date literals are delimited with # rather than quotes, so the
                            ' array strings must be in a form JET reads as dates.
                            strQuery &= "SUM(IIF ( StartDate>=#" & strBeginDate(intCounter) & "# AND StartDate<= #" & strEndDate(intCounter) & "#  ,  Units*BillRate  , 0  ))   as MYCOL" & intCounter
                        Else
                            strQuery &= "SUM(IIF ( StartDate>=#" & strBeginDate(intCounter) & "# AND StartDate<= #" & strEndDate(intCounter) & "#  ,  Units  , 0  ))   as MYCOL" & intCounter
                        End If
                    Else
                        ' Hours 
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            If strInterval.ToUpper = "WEEK" Then
                                ' The JET detail columns follow the same rules as the SQL Server
                                ' ones: whole first and last segments inside the interval, plus
                                ' the guarded middle spread.
                                strQuery &= "SUM((IIF ( Week1StartDate >= #" & strBeginDate(intCounter) & "# AND Week1EndDate <= #" & strEndDate(intCounter) & "# , HoursWeek1*BillRate , 0 ))"
                                strQuery &= "+ (IIF ( Week3StartDate >= #" & strBeginDate(intCounter) & "# AND Week3EndDate <= #" & strEndDate(intCounter) & "# , HoursWeek3*BillRate , 0 ))"
                                strQuery &= "+ (IIF (  WeeksWeek2 > 0 ,"
                                strQuery &= "(IIF ( Week2StartDate <= #" & strBeginDate(intCounter) & "# AND Week2EndDate >= #" & strEndDate(intCounter) & "# , (HoursWeek2/WeeksWeek2)*BillRate , 0 ))"
                                strQuery &= ", 0 )))"
                                strQuery &= " AS MyCol" & intCounter
                            Else
                                strQuery &= "SUM((IIF ( Month1StartDate >= #" & strBeginDate(intCounter) & "# AND Month1EndDate <= #" & strEndDate(intCounter) & "# , HoursMonth1*BillRate , 0 ))"
                                strQuery &= "+ (IIF ( Month3StartDate >= #" & strBeginDate(intCounter) & "# AND Month3EndDate <= #" & strEndDate(intCounter) & "# , HoursMonth3*BillRate , 0 ))"
                                strQuery &= "+ (IIF (  MonthsMonth2 > 0 ,"
                                strQuery &= "(IIF ( Month2StartDate <= #" & strBeginDate(intCounter) & "# AND Month2EndDate >= #" & strEndDate(intCounter) & "# , (HoursMonth2/MonthsMonth2)*BillRate , 0 ))"
                                strQuery &= ", 0 )))"
                                strQuery &= " AS MyCol" & intCounter
                            End If
                        Else
                            If strInterval.ToUpper = "WEEK" Then
                                strQuery &= "SUM((IIF ( Week1StartDate >= #" & strBeginDate(intCounter) & "# AND Week1EndDate <= #" & strEndDate(intCounter) & "# , HoursWeek1 , 0 ))"
                                strQuery &= "+ (IIF ( Week3StartDate >= #" & strBeginDate(intCounter) & "# AND Week3EndDate <= #" & strEndDate(intCounter) & "# , HoursWeek3 , 0 ))"
                                strQuery &= "+ (IIF (  WeeksWeek2 > 0 ,"
                                strQuery &= "(IIF ( Week2StartDate <= #" & strBeginDate(intCounter) & "# AND Week2EndDate >= #" & strEndDate(intCounter) & "# , HoursWeek2/WeeksWeek2 , 0 ))"
                                strQuery &= ", 0 )))"
                                strQuery &= " AS MyCol" & intCounter
                            Else
                                strQuery &= "SUM((IIF ( Month1StartDate >= #" & strBeginDate(intCounter) & "# AND Month1EndDate <= #" & strEndDate(intCounter) & "# , HoursMonth1 , 0 ))"
                                strQuery &= "+ (IIF ( Month3StartDate >= #" & strBeginDate(intCounter) & "# AND Month3EndDate <= #" & strEndDate(intCounter) & "# , HoursMonth3 , 0 ))"
                                strQuery &= "+ (IIF (  MonthsMonth2 > 0 ,"
                                strQuery &= "(IIF ( Month2StartDate <= #" & strBeginDate(intCounter) & "# AND Month2EndDate >= #" & strEndDate(intCounter) & "# , HoursMonth2/MonthsMonth2 , 0 ))"
                                strQuery &= ", 0 )))"
                                strQuery &= " AS MyCol" & intCounter
                            End If
                        End If
                    End If
                    ' As in the SQL text, only the final interval column skips the comma before
                    ' FROM.
                    If intCounter < fi_NumberofIntervals Then
                        strQuery &= ", "
                    Else
                        strQuery &= " "
                    End If

                Next intCounter
                ' The JET parent query takes its rows from the same bill-rate derived table,
                ' aliased EmpProjData.
                strQuery &= "FROM  " & strBillRates & "  EmpProjData   LEFT JOIN "

                ' Actual Hours from time entries
                strQuery &= "(SELECT EMPLOYEEID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                ' The JET time-entry subquery covers the same span and uses the same union of
                ' individual and group totals as the SQL version.
                strQuery &= "FROM TIMEENTRY WHERE TEDATE>=#" & strBeginDate(1) & "# "
                strQuery &= "AND TEDATE<=#" & strEndDate(fi_NumberofIntervals) & "#  GROUP BY EmployeeID  "
                strQuery &= "UNION ALL "
                strQuery &= " SELECT EG.EGID as EmployeeID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                strQuery &= "FROM EmployeeGroupDetail EG "
                strQuery &= "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>=#" & strBeginDate(1) & "# "
                strQuery &= "AND TEDATE<=#" & strEndDate(fi_NumberofIntervals) & "# GROUP BY EGID  "
                strQuery &= " ) TE "
                strQuery &= "ON EmpProjData.EmployeeID=TE.EmployeeID "


                ' JET gets the same year-earlier StartDate window as the SQL text, so allocations
                ' that begin before the grid but run into it still contribute.
                strQuery &= "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>=#" & fs_YearEarlier(strBeginDate(1)) & "#  AND StartDate<=#" & strEndDate(fi_NumberofIntervals) & "# )"
                strQuery &= "Group BY EmpProjData.EmployeeID) EmpData "
                strQuery &= "LEFT JOIN Employee E ON E.EmployeeID=EmpData.EmployeeID  "

                ' As in the SQL text, employees with all-zero interval columns and inactive
                ' employees are dropped.
                strQuery &= "WHERE " & strBillRates1 & " <>0 AND  "
                strQuery &= "(E.Status='Active' OR E.Status IS NULL)"
            End If

            ' The relation below looks the tables up in the dataset as "Table1" and "Table2", so
            ' the parent table must carry the first of those names.
            fdt_ParentTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strQuery, False)

            ' build level 2 query
            '   this query builds total hours and amounts for each calendar interval
            '   in adherence with current scroll on screen
            If Session("gs_DataProvider").ToUpper = "SQL" Then

                ' The child query needs its own SET DATEFIRST because it runs as a separate batch.
                ' Any date function in the source then sees the same week start as the parent.
                strQuery = "SET DATEFIRST " & intDefaultWeekBeginDay & "; "
                strQuery &= "SELECT AD.* FROM (("
                strQuery &= "SELECT "
                ' Name carries the ProjectID and EID carries the employee key that the relation
                ' matches. The activity description is exposed as EmployeeTitle, which becomes the
                ' child row's label.
                strQuery &= " " & "ProjectID AS Name,EmpData.EmployeeID AS EID,ID,ActivityDescription AS EmployeeTitle,[Actual Hours], "
                ' The child total and interval columns come from temp1/temp2, so in Amounts views
                ' the raw per-activity hours or units are multiplied by SFSBillRate here.
                strQuery &= temp1 & " AS SchHours,"
                strQuery &= temp2 & " FROM "


                strQuery &= " ((Select  "
                ' The child rows are grouped per employee, project and activity, giving one grid
                ' sub-row for each combination that has non-zero time in the window.
                strQuery &= " EmpProjdata.ProjectID,EmpProjdata.EmployeeID ,EmpProjdata.ID , MAX(ISNULL(actHrs,0)) AS [Actual Hours],MAX(EmpProjdata.BillRate) AS SFSBillRate, SUM(Units) as SchHours, "
                For intCounter = 1 To fi_NumberofIntervals
                    ' get units
                    If ddMode.SelectedItem.Value = "Start Week View" Then
                        ' Start Week View child columns always sum raw Units, whatever the view,
                        ' because the rate is applied later through temp1/temp2.
                        strQuery &= "SUM(CASE WHEN StartDate>='" & strBeginDate(intCounter) & "' AND StartDate<='" & strEndDate(intCounter) & "'  THEN " & " Units " & " ELSE 0  END)   as MYCOL" & intCounter
                    ElseIf ddMode.SelectedItem.Value = "Smart View" Then
                        ' Hours

                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            ' Both Smart View branches emit hours without a rate in the child
                            ' query, so the Amounts view prices them only through the temp1/temp2
                            ' multiplication.
                            If strInterval.ToUpper = "WEEK" Then
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN W1Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN W3Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN " & NumberOfWorkingDays & "*HoursPerDay ELSE 0 END END END END)) AS MYCOL" & intCounter
                            Else
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN M1Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN M3Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN M2Hours ELSE 0 END END END END)) AS MYCOL" & intCounter
                            End If
                        Else
                            If strInterval.ToUpper = "WEEK" Then
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN W1Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN W3Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN " & NumberOfWorkingDays & "*HoursPerDay ELSE 0 END END END END)) AS MYCOL" & intCounter
                            Else
                                strQuery &= " SUM((CASE WHEN (ActualStartDate > '" & strEndDate(intCounter) & "' OR ActualEndDate< '" & strBeginDate(intCounter) & "') THEN 0 ELSE "
                                strQuery &= " CASE WHEN ActualStartDate >= '" & strBeginDate(intCounter) & "' AND ActualStartDate <= '" & strEndDate(intCounter) & "' THEN M1Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate >= '" & strBeginDate(intCounter) & "' AND ActualEndDate <= '" & strEndDate(intCounter) & "' THEN M3Hours ELSE "
                                strQuery &= " CASE WHEN ActualEndDate > '" & strBeginDate(intCounter) & "' THEN M2Hours ELSE 0 END END END END)) AS MYCOL" & intCounter
                            End If

                        End If
                    Else
                        ' Hours 
                        If strInterval.ToUpper = "WEEK" Then
                            ' Detail-mode child columns sum hours with the same segment and spread
                            ' rules as the parent, and rates again come from temp1/temp2.
                            strQuery &= "SUM((CASE WHEN Week1StartDate >= '" & strBeginDate(intCounter) & "' AND Week1EndDate <= '" & strEndDate(intCounter) & "' THEN HoursWeek1 ELSE 0 END)"
                            strQuery &= "+ (CASE WHEN Week3StartDate >= '" & strBeginDate(intCounter) & "' AND Week3EndDate <= '" & strEndDate(intCounter) & "' THEN HoursWeek3 ELSE 0 END)"
                            strQuery &= "+ (CASE WHEN  WeeksWeek2 > 0 THEN"
                            strQuery &= "(CASE WHEN Week2StartDate <= '" & strBeginDate(intCounter) & "' AND Week2EndDate >= '" & strEndDate(intCounter) & "' THEN HoursWeek2/WeeksWeek2 ELSE 0 END)"
                            strQuery &= "ELSE 0 END))"
                            strQuery &= "AS MyCol" & intCounter
                        Else
                            strQuery &= "SUM((CASE WHEN Month1StartDate >= '" & strBeginDate(intCounter) & "' AND Month1EndDate <= '" & strEndDate(intCounter) & "' THEN HoursMonth1 ELSE 0 END)"
                            strQuery &= "+ (CASE WHEN Month3StartDate >= '" & strBeginDate(intCounter) & "' AND Month3EndDate <= '" & strEndDate(intCounter) & "' THEN HoursMonth3 ELSE 0 END)"
                            strQuery &= "+ (CASE WHEN  MonthsMonth2 > 0 THEN"
                            strQuery &= "(CASE WHEN Month2StartDate <= '" & strBeginDate(intCounter) & "' AND Month2EndDate >= '" & strEndDate(intCounter) & "' THEN HoursMonth2/MonthsMonth2 ELSE 0 END)"
                            strQuery &= "ELSE 0 END))"
                            strQuery &= "AS MYCol" & intCounter
                        End If

                    End If
                    If intCounter < fi_NumberofIntervals Then
                        strQuery &= ", "
                    Else
                        strQuery &= " "
                    End If

                Next intCounter

                ' The child rows read the same bill-rate derived table as the parent, so
                ' SFSBillRate reflects the same priority pick.
                strQuery &= "FROM " & strBillRates & "  EmpProjData   LEFT JOIN "

                ' Actual Hours from time entries
                strQuery &= "(SELECT EMPLOYEEID,ProjectID, ActivityID, "
                ' Unlike the parent, actuals here are grouped by project and activity too, so each
                ' child row shows only the time booked against it.
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                strQuery &= "FROM TIMEENTRY WHERE TEDATE>='" & strBeginDate(1) & "' "
                strQuery &= "AND TEDATE<='" & strEndDate(fi_NumberofIntervals) & "' GROUP BY EmployeeID,ProjectID,ActivityID  "
                strQuery &= "UNION ALL "
                strQuery &= " SELECT EG.EGID as EmployeeID,ProjectID,ActivityID,"

                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs  "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                strQuery &= "FROM EmployeeGroupDetail EG "
                strQuery &= "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>='" & strBeginDate(1) & "' "
                strQuery &= "AND TEDATE<='" & strEndDate(fi_NumberofIntervals) & "' GROUP BY EGID,ProjectID,ActivityID  "
                strQuery &= " ) TE "
                ' The join matches employee, activity and project. The activity column in the
                ' allocation rows is named ID.
                strQuery &= "ON EmpProjdata.EmployeeID=TE.EmployeeID AND te.ActivityID=EmpProjdata.id  AND EmpProjdata.ProjectID=TE.ProjectID "

                ' The same year-earlier StartDate window as the parent keeps spread segments
                ' consistent between parent and child totals.
                strQuery &= "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>='" & fs_YearEarlier(strBeginDate(1)) & "'  AND StartDate<='" & strEndDate(fi_NumberofIntervals) & "' )"
                strQuery &= "Group BY EmpProjdata.EmployeeID,EmpProjdata.ProjectID,EmpProjdata.ID) EmpData "
                ' Activity supplies ActivityDescription. The join is a LEFT JOIN, so rows with an
                ' unknown activity remain, with a NULL title.
                strQuery &= "LEFT JOIN Activity A ON A.ActivityID=EmpData.ID)  "
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "LEFT JOIN Employee E ON E.EmployeeID=EmpData.EmployeeID "
                End If
                ' Child rows with a zero total are dropped. In Amounts views this test uses the
                ' rate-multiplied total.
                strQuery &= "WHERE " & temp1 & " <>0 "
                ' The inner join to Project drops rows whose ProjectID has no project record. It
                ' also exposes Project columns for the access filters that follow.
                strQuery &= ") AD INNER JOIN Project ON AD.Name = Project.ProjectID) "

                ' for Allow View All Projects = False
                If Session("Allocate_EmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' When employee control is off for this page, security is on and the user is
                    ' not SUPERVISOR, only projects listed for the user in EmployeeControl with
                    ' ControlType 1 are kept. Quotes in the user ID are doubled for the SQL
                    ' literal.
                    strQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID").ToUpper, "'", "''") & "') EC "
                    strQuery += "ON Project.ProjectID = EC.ControlID "
                End If

                ' PART 3, for Smart View Projects: Is AllowViewAllProjects set to true?
                If Session("Allocate_AllowViewAllProjects") = False Then

                    ' When viewing all projects is not allowed, only projects whose
                    ' Project.EmployeeID equals the user ID in upper case are kept. This WHERE
                    ' comes after any EmployeeControl join, as the SQL grammar requires.
                    strQuery += " WHERE " & " (Project.EmployeeID='" & Replace(Session("gs_UserID").ToUpper, "'", "''") & "');"
                End If


            Else
                ' construct query
                strQuery = "SELECT AD.* FROM (("
                ' The JET child query has the same shape: per employee, project and activity
                ' columns, Activity and Project joins, then the same access filters.
                strQuery &= "SELECT "
                strQuery &= "ProjectID AS Name,EmpData.EmployeeID AS EID,ID,ActivityDescription AS EmployeeTitle,[Actual Hours],   "
                strQuery &= temp1 & " AS SchHours, "
                strQuery &= temp2 & " FROM "


                strQuery &= " ((Select EmpProjData.ProjectID ,EmpProjData.EmployeeID,EmpProjData.ID, "
                strQuery &= "MAX(IIF(ISNULL(actHrs),0,actHrs)) AS [Actual Hours],MAX(EmpProjdata.BillRate) AS SFSBillRate,"
                For intCounter = 1 To fi_NumberofIntervals
                    ' The JET child query also uses raw Units for Start Week View and detail
                    ' segments for every other mode, with rates applied through temp1/temp2.
                    If ddMode.SelectedItem.Text = "Start Week View" Then
                        ' get units
                        strQuery &= "SUM(IIF ( StartDate>=#" & strBeginDate(intCounter) & "# AND StartDate<= #" & strEndDate(intCounter) & "#  ,  Units  , 0  ))   as MYCOL" & intCounter
                    Else
                        ' get hours
                        If strInterval.ToUpper = "WEEK" Then
                            strQuery &= "SUM((IIF ( Week1StartDate >= #" & strBeginDate(intCounter) & "# AND Week1EndDate <= #" & strEndDate(intCounter) & "# , HoursWeek1 , 0 ))"
                            strQuery &= "+ (IIF ( Week3StartDate >= #" & strBeginDate(intCounter) & "# AND Week3EndDate <= #" & strEndDate(intCounter) & "# , HoursWeek3 , 0 ))"
                            strQuery &= "+ (IIF (  WeeksWeek2 > 0 ,"
                            strQuery &= "(IIF ( Week2StartDate <= #" & strBeginDate(intCounter) & "# AND Week2EndDate >= #" & strEndDate(intCounter) & "# , HoursWeek2/WeeksWeek2 , 0 ))"
                            strQuery &= ", 0 )))"
                            strQuery &= "AS MyCol" & intCounter
                        Else
                            strQuery &= "SUM((IIF ( Month1StartDate >= #" & strBeginDate(intCounter) & "# AND Month1EndDate <= #" & strEndDate(intCounter) & "# , HoursMonth1 , 0 ))"
                            strQuery &= "+ (IIF ( Month3StartDate >= #" & strBeginDate(intCounter) & "# AND Month3EndDate <= #" & strEndDate(intCounter) & "# , HoursMonth3 , 0 ))"
                            strQuery &= "+ (IIF (  MonthsMonth2 > 0 ,"
                            strQuery &= "(IIF ( Month2StartDate <= #" & strBeginDate(intCounter) & "# AND Month2EndDate >= #" & strEndDate(intCounter) & "# , HoursMonth2/MonthsMonth2 , 0 ))"
                            strQuery &= ", 0 )))"
                            strQuery &= "AS MyCol" & intCounter
                        End If
                    End If
                    If intCounter < fi_NumberofIntervals Then
                        strQuery &= ", "
                    Else
                        strQuery &= " "
                    End If

                Next intCounter

                ' The JET child query reads the same JET bill-rate derived table under the alias
                ' EmpProjData.
                strQuery &= "FROM " & strBillRates & " AS EmpProjData    LEFT JOIN "

                ' Actual Hours from time entries
                strQuery &= "(SELECT EMPLOYEEID,ProjectID, ActivityID, "
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                strQuery &= "FROM TIMEENTRY WHERE TEDATE>=#" & strBeginDate(1) & "# "
                strQuery &= "AND TEDATE<=#" & strEndDate(fi_NumberofIntervals) & "#  GROUP BY EmployeeID,ProjectID,ActivityID  "
                strQuery &= "UNION ALL "
                strQuery &= " SELECT EG.EGID as EmployeeID,ProjectID,ActivityID,"

                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    strQuery &= "SUM(aHOURS) as ActHrs "
                End If
                strQuery &= "FROM EmployeeGroupDetail EG "
                strQuery &= "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>=#" & strBeginDate(1) & "# "
                strQuery &= "AND TEDATE<=#" & strEndDate(fi_NumberofIntervals) & "# GROUP BY EGID,ProjectID,ActivityID  "
                strQuery &= " ) TE "
                ' As in the SQL child query, actuals are matched on employee, activity and
                ' project.
                strQuery &= "ON EmpProjData.EmployeeID=TE.EmployeeID AND te.ActivityID=EmpProjData.id  "
                strQuery &= "AND EmpProjData.ProjectID=TE.ProjectID "
                ' The JET child query keeps the same year-earlier window on StartDate as its
                ' parent query.
                strQuery &= "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>=#" & fs_YearEarlier(strBeginDate(1)) & "#  AND StartDate<=#" & strEndDate(fi_NumberofIntervals) & "# )"
                strQuery &= "Group BY EmpProjData.EmployeeID,EmpProjData.ProjectID,EmpProjData.ID)  EmpData  "
                strQuery &= "LEFT JOIN Activity A ON A.ActivityID=EmpData.ID)   "
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    strQuery &= "LEFT JOIN Employee E ON E.EmployeeID=EmpData.EmployeeID "
                End If
                ' Zero-total child rows are removed before the Project join and the access
                ' filters.
                strQuery &= "WHERE " & temp1 & " <>0 "
                strQuery &= ") AD INNER JOIN Project ON AD.Name = Project.ProjectID) "

                ' for Allow View All Projects = False
                If Session("Allocate_EmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' The JET access filter keeps the same rule: an EmployeeControl join when
                    ' security is on, the user is not SUPERVISOR and employee control is off.
                    strQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID").ToUpper, "'", "''") & "') EC "
                    strQuery += "ON Project.ProjectID = EC.ControlID "
                End If

                ' PART 3, for Smart View Projects: Is AllowViewAllProjects set to true?
                If Session("Allocate_AllowViewAllProjects") = False Then

                    ' The JET query applies the same owner-only filter when viewing all projects
                    ' is off.
                    strQuery += " WHERE " & " (Project.EmployeeID='" & Replace(Session("gs_UserID").ToUpper, "'", "''") & "');"
                End If
            End If

            ' The child table must end up named "Table2" for the relation, and fp_AddMissingRows
            ' receives both tables before they join the dataset.
            fdt_ChildTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strQuery, False)

            ' add rows for all employees
            fp_AddMissingRows(fdt_ParentTable, fdt_ChildTable, "Employee")


            'add tables to dataset
            fds_Allocation.Tables.Add(fdt_ParentTable)
            ' The tables are added to fds_Allocation only after fp_AddMissingRows has run, so
            ' whatever it adds to either table is included when the grid binds.
            fds_Allocation.Tables.Add(fdt_ChildTable)

            With fds_Allocation
                ' Relations.Add fails on a name already in use. Any relation left with this name
                ' is removed first, and the string indexer returns Nothing when none exists.
                If Not .Relations("fdt_ChildTable") Is Nothing Then
                    .Relations.Remove("fdt_ChildTable")
                End If
                ' Links parent ID to child EID with createConstraints False. Child rows whose EID
                ' has no parent row do not raise a constraint error.
                .Relations.Add("fdt_ChildTable", .Tables("Table1").Columns("ID"), .Tables("Table2").Columns("EID"), False)
            End With
            ' Clearing DataSource before assigning it again makes the grid take the new parent
            ' table even if the same object reference comes back.
            gridCalview.DataSource = Nothing
            gridCalview.DataSource = fds_Allocation.Tables("Table1")
            gridCalview.DataBind()
            ' Disposal happens after DataBind, so the grid has already built its items from the
            ' tables.
            fds_Allocation.Dispose()
            fdt_ParentTable.Dispose()
            fdt_ChildTable.Dispose()

            ' This is the cleanup decision. On JET, any source other than EmployeeProjectData is a
            ' per-call copy and is dropped. Otherwise only Smart View made a copy, so the SQL
            ' Server detail views and EmployeeProjectData skip straight to End_Sub and are kept.
            If Session("gs_DataProvider").ToUpper = "JET" AndAlso Not strLineType = "EmployeeProjectData" Then
                ' the temporary JET table is dropped below
            ElseIf Not ddMode.SelectedItem.Text = "Smart View" Then
                ' GoTo jumps over the Drop Table below, leaving only the fee schedule copy to
                ' remove.
                GoTo End_Sub
            End If
            ' Drops the per-call allocation table, either the JET detail copy or the Smart View
            ' copy.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Drop Table " & strLineType & ";")
            '------------------------------------------------------------------
            '   EXIT SUB
            '------------------------------------------------------------------
End_Sub:
            ' Every path that reaches this label drops the fee schedule copy made at the start of
            ' the call.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Drop Table " & strFSRData & ";")

            ' Leaves the procedure before the Catch block, so the error handler runs only for
            ' exceptions.
            Exit Sub

        Catch ex As Exception
            ' remove the per-request temporary tables, if they were created
            If strLineType <> "" AndAlso strLineType <> "EmployeeProjectData" AndAlso strLineType <> "EPDWeekDetails" AndAlso strLineType <> "EPDMonthDetails" Then
                ' Each drop is wrapped in its own Try. A table that was never created, or was
                ' already dropped, cannot stop the second drop or the error handler.
                Try
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Drop Table " & strLineType & ";")
                Catch
                End Try
            End If
            ' strFSRData is set just before the copy, so an exception thrown earlier, e.g. in
            ' fp_GetDefaults, leaves it empty and nothing is dropped.
            If strFSRData <> "" Then
                Try
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Drop Table " & strFSRData & ";")
                Catch
                End Try
            End If
            ' The original exception is reported only after the cleanup attempts, so a failure
            ' while dropping a table does not replace it.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

End Class
End Namespace
