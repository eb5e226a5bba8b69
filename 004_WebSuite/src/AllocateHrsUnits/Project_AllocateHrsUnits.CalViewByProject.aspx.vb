' Fills the project calendar grid with one parent row per project and one child row per employee
' and activity inside it. The parent row holds the project's scheduled hours or amounts, split
' over fi_NumberofIntervals week or month intervals. fp_fillCalViewByProject reads the period,
' interval, mode and view from the page controls and builds the interval boundary arrays. It
' copies the fee schedule and, in some modes, the plan source into ticks-named work tables. It
' then assembles SQL Server or Jet SQL that resolves a bill rate per plan row and sums each
' interval into MYCOL columns. Both results go into fds_Allocation, linked from project ID to EID,
' and the parent table is bound to gridCalview. Work tables are dropped after binding or, on
' failure, in the Catch before the exception reaches gp_ExceptionHandler.
#Region "Imports Statements"
Imports System
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports WebSpecs
Imports BQTimeLock2015Netx64.mdlGeneralProcedures
#End Region

Namespace AllocateHrsUnits
Partial Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

#Region "Private Procedures 3"

    ''' <summary>
    ''' Every query here runs against Session("cnGlobal"), and three controls pick the branches.
    ''' ddMode picks the plan source and the per-interval formula. ddInterval picks week or month
    ''' columns. A ddViewByCalView text ending in "Amounts" multiplies hours by a resolved bill
    ''' rate. fs_YearEarlier widens the lower StartDate bound in all four queries.
    ''' </summary>
    Private Sub fp_fillCalViewByProject()
        ' Both names start empty so the Catch can tell whether a work table name was ever assigned
        ' before it tries to drop that table.
        Dim ls_PlanningTE As String = ""
        Dim ls_EmployeeSection As String = ""
        Try
            fp_GetDefaults()
            Dim ls_Columns As String
            Dim ls_Columns1 As String
            Dim ldt_FromDate As DateTime
            Dim ls_DateFilter As String
            Dim ldt_ToDate As DateTime

            Dim ls_Period As String
            Dim larrDate() As String
            Dim larrTo() As String
            Dim lstr_SummaryColumn2 As String
            Dim lstr_SummaryColumn1 As String
            Dim ls_ltable As String
            Dim ls_HourEntry1 As String
            Dim li_WeekL As Integer

            Dim li_Col As Integer

            Dim li_WeekDay As Int16

            ' Trimmed before the empty test, so a text of only spaces counts as empty.
            Dim ls_PeriodIncluding As String = txtPeriodIncluding.Text.Trim

            ' Only a non-empty text that IsDate accepts is passed to fp_GetDateFilter. Otherwise
            ' ldt_FromDate keeps DateTime's default value, and the interval arrays below are built
            ' from that value.
            If ls_PeriodIncluding <> "" AndAlso IsDate(ls_PeriodIncluding) Then
                ls_DateFilter = fp_GetDateFilter(CDate(ls_PeriodIncluding), ldt_FromDate, ldt_ToDate, True)
            End If
            ' Stores the range start in the fs_FromDateString field as text, rewritten by
            ' MakeUSDATE with False.
            fs_FromDateString = CStr(ldt_FromDate)
            fs_FromDateString = MakeUSDATE(fs_FromDateString, False)
            ' ls_Period keeps the interval text. Later tests compare it, upper-cased, to WEEK and
            ' treat every other value as month.
            ls_Period = ddInterval.SelectedItem.Text
            ' Sized to fi_NumberofIntervals, which gives indexes 0 to N. The queries read only 1
            ' to N, where larrDate(i) and larrTo(i) are the first and last date of interval i,
            ' spliced into SQL between quotes or # signs.
            ReDim larrDate(fi_NumberofIntervals)
            ReDim larrTo(fi_NumberofIntervals)
            ' SET DATEFIRST takes 1 for Monday through 7 for Sunday. The value is shifted down by
            ' one, with 1 wrapping to 7: 1 gives 7 and 2 gives 1. That fits a source numbering in
            ' which Sunday is 1.
            li_WeekDay = gf_GetDefaultWeekBeginDay()

            If li_WeekDay = 1 Then
                li_WeekDay = 7
            Else
                li_WeekDay = li_WeekDay - 1
            End If

            ' Fills both arrays for intervals 1 to fi_NumberofIntervals from ldt_FromDate and
            ' ls_Period. Every range test in the queries below uses these strings with inclusive
            ' >= and <= comparisons.
            fp_FillDateRangeArrays(larrDate, larrTo, ldt_FromDate, ls_Period, True)

            ls_ltable = ""
            ' Naming the copy with Now.Ticks gives each request its own table. It is dropped at
            ' the end of the Try. An exception before that point goes to the Catch, which drops this
            ' table and any ticks-named table made below.
            ls_PlanningTE = "FeeScheduleRates" & Now.Ticks
            ' SELECT INTO creates the table and fills it in one statement, so the name must not
            ' exist yet. The SQL Server rate lookup built below reads from this copy.
            gf_ExecuteQuery(Session.Item("cnGlobal"), "SELECT *  INTO " & ls_PlanningTE & "  FROM FeeScheduleRates")

            ' ls_EmployeeSection names the plan rows that every query reads as E. Start Week View
            ' reads EmployeeProjectData in place. Smart View always copies into a ticks-named
            ' table. The remaining mode copies on Jet and reads EPDWeekDetails or EPDMonthDetails
            ' in place on SQL Server.
            If ddMode.SelectedItem.Text = "Start Week View" Then
                ls_EmployeeSection = "EmployeeProjectData"
            ElseIf ddMode.SelectedItem.Text = "Smart View" Then
                ls_EmployeeSection = "EPDSmartFinal" & Now.Ticks
                If ddInterval.SelectedItem.Text = "Week" Then
                    ' SET DATEFIRST runs in the same batch as the copy, so EPDSmartFinal is
                    ' evaluated with the configured first weekday. OPTION (maxrecursion 10000)
                    ' lifts SQL Server's default limit of 100 recursion levels, which matters when
                    ' the view's query recurses.
                    ls_HourEntry1 = "SET DATEFIRST " & CStr(li_WeekDay) & "; "
                    ls_HourEntry1 = ls_HourEntry1 & "SELECT * INTO " & ls_EmployeeSection & " FROM EPDSmartFinal"
                    ls_HourEntry1 = ls_HourEntry1 & " OPTION (maxrecursion 10000);"
                Else
                    ' Month intervals copy EPDMonthSmartFinal instead. The rest of the statement
                    ' matches the week branch.
                    ls_HourEntry1 = "SET DATEFIRST " & CStr(li_WeekDay) & "; "
                    ls_HourEntry1 = ls_HourEntry1 & "SELECT * INTO " & ls_EmployeeSection &
                                    " FROM EPDMonthSmartFinal"
                    ls_HourEntry1 = ls_HourEntry1 & " OPTION (maxrecursion 10000);"
                End If
                gf_ExecuteQuery(Session("cnGlobal"), ls_HourEntry1)
            Else
                ' On Jet the week or month detail query is copied into a ticks-named table. On SQL
                ' Server it is read in place, which is why the drop test after binding skips it.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ls_EmployeeSection = "EPDDetails" & Now.Ticks
                    If ddInterval.SelectedItem.Text = "Week" Then
                        ls_HourEntry1 = "SELECT * INTO " & ls_EmployeeSection & " FROM EPDWeekDetails;"
                    Else
                        ls_HourEntry1 = "SELECT * INTO " & ls_EmployeeSection & "  FROM EPDMonthDetails;"
                    End If
                    ' The Jet copy is sent without SET DATEFIRST, a statement Jet does not have.
                    gf_ExecuteQuery(Session("cnGlobal"), ls_HourEntry1)
                Else
                    If ddInterval.SelectedItem.Text = "Week" Then
                        ls_EmployeeSection = "EPDWeekDetails"
                    Else
                        ls_EmployeeSection = "EPDMonthDetails"
                    End If
                End If
            End If

            ' Builds four column lists for the outer selects. With three intervals in an hours
            ' view, ls_Columns and lstr_SummaryColumn1 become "MyCOL1 + MyCOL2 + MyCOL3", and
            ' ls_Columns1 and lstr_SummaryColumn2 become "MYCOL1 AS WEEK1,MYCOL2 AS WEEK2,MYCOL3
            ' AS WEEK3". fi_NumberofIntervals must be at least 1; otherwise all four stay Nothing
            ' and the SQL text is incomplete.
            For li_Col = 1 To fi_NumberofIntervals
                ' In Amounts views, only ls_Columns and ls_Columns1 multiply each term by
                ' SFSBillRate. Those two lists feed the child query, whose MYCOL values are always
                ' hours. The summary lists feed the parent query, whose MYCOL values already
                ' include BillRate in Amounts views.
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    If li_Col = 1 Then
                        ls_Columns = "MYCOL" & li_Col & "*SFSBillRate"
                        ls_Columns1 = "MYCOL" & li_Col & "*SFSBillRate" & " AS WEEK" & li_Col
                        lstr_SummaryColumn1 = "MyCOL" & li_Col
                        lstr_SummaryColumn2 = "MYCOL" & li_Col & " AS WEEK" & li_Col
                    Else
                        ls_Columns = ls_Columns & " + MyCOL" & li_Col & "*SFSBillRate"
                        ls_Columns1 = ls_Columns1 & ", MYCOL" & li_Col & "*SFSBillRate" & " AS WEEK" & li_Col
                        lstr_SummaryColumn1 = lstr_SummaryColumn1 & " + MyCOL" & li_Col
                        lstr_SummaryColumn2 = lstr_SummaryColumn2 & ", MYCOL" & li_Col & " AS WEEK" & li_Col
                    End If
                Else
                    If li_Col = 1 Then
                        ls_Columns = "MyCOL" & li_Col
                        ls_Columns1 = "MYCOL" & li_Col & " AS WEEK" & li_Col
                        lstr_SummaryColumn1 = "MyCOL" & li_Col
                        lstr_SummaryColumn2 = "MYCOL" & li_Col & " AS WEEK" & li_Col
                    Else
                        ls_Columns = ls_Columns & " + MyCOL" & li_Col
                        ls_Columns1 = ls_Columns1 & ",MYCOL" & li_Col & " AS WEEK" & li_Col
                        lstr_SummaryColumn1 = lstr_SummaryColumn1 & " + MyCOL" & li_Col
                        lstr_SummaryColumn2 = lstr_SummaryColumn2 & ",MYCOL" & li_Col & " AS WEEK" & li_Col
                    End If
                End If
            Next

            ' SQL Server dialect: dates are quoted text, CASE stands where Jet uses IIF, and each
            ' query starts with SET DATEFIRST.
            If Session.Item("gs_DataProvider").ToUpper = "SQL" Then
                ' ls_ltable is a derived table over ls_EmployeeSection that adds a BillRate to
                ' every plan row. E2 adds EmpRate from Employee.EmpBillRate and computes EID and
                ' AID. Where IsEmployeeGroup or IsItemGroup is -1, the first member found in
                ' EmployeeGroupDetail or ActivityGroupDetail stands in for the group; otherwise
                ' the row's own EmployeeID or ID is used.
                ls_ltable =
                    "(SELECT (CASE WHEN MAINFSR.BillRate IS NULL THEN E2.EmpRate ELSE MAINFSR.BillRate END) AS BillRate,E2.* FROM"
                ls_ltable = ls_ltable &
                            " (SELECT E.*, EMP.EmpRate,(CASE WHEN E.IsEmployeeGroup = -1 THEN (SELECT TOP 1 EmployeeID "
                ls_ltable = ls_ltable & " FROM EmployeeGroupDetail WHERE EGID=E.EmployeeID) ELSE E.EmployeeID END) AS EID,(CASE WHEN E.IsItemGroup = -1 THEN "
                ls_ltable = ls_ltable &
                            " (SELECT TOP 1 ActivityID FROM ActivityGroupDetail WHERE AGID=E.ID) ELSE E.ID END) AS AID FROM " &
                            ls_EmployeeSection & " E "
                ls_ltable = ls_ltable &
                            " LEFT JOIN (SELECT Employee.EmpBillRate AS EmpRate, Employee.EmployeeID FROM EMPLOYEE) EMP ON E.EmployeeID=EMP.EmployeeID"
                ' MAINFSR keeps, for each ProjectID, FSID, calcEmployeeID and calcActivityID, only
                ' the fee schedule rows at the lowest PriorityNumber in that group, so priority 1
                ' wins over 2. It is matched to each plan row on project, EID and AID. The left
                ' join leaves BillRate NULL when nothing matches, and the outer CASE then takes
                ' EmpRate.
                ls_ltable = ls_ltable & " ) E2 LEFT JOIN ( SELECT FSR.* FROM " & ls_PlanningTE &
                            " FSR INNER JOIN (SELECT [ProjectID],[FSID],[calcEmployeeID],"
                ls_ltable = ls_ltable & " [calcActivityID],MIN([PriorityNumber]) as PNumber FROM " & ls_PlanningTE &
                            "    group by  ProjectID  ,[FSID],"
                ls_ltable = ls_ltable & " [calcEmployeeID] ,[calcActivityID]) FSR2 ON FSR.ProjectID = FSR2.ProjectID AND FSR.FSID = FSR2.FSID AND"
                ls_ltable = ls_ltable & "  FSR.[calcEmployeeID]=FSR2.[calcEmployeeID] AND FSR.[calcActivityID]=FSR2.[calcActivityID] "
                ls_ltable = ls_ltable &
                            " AND FSR.PriorityNumber = FSR2.PNumber) MAINFSR ON  E2.ProjectID=MAINFSR.ProjectID AND "
                ls_ltable = ls_ltable & " e2.eid = mainfsr.calcemployeeid and e2.aid = mainfsr.calcactivityid )"

                ' The parent query yields one row per project. ID is the project ID that the
                ' relation links child rows to, and SchHours is the sum of all interval columns.
                ls_HourEntry1 = "SET DATEFIRST " & CStr(li_WeekDay) & "; "
                ' The constant '' and 0 columns give parent rows EmpName and StandardHours fields
                ' that this view has no data for.
                ls_HourEntry1 = ls_HourEntry1 &
                                "SELECT ProjData.ProjectID AS ID,ProjectName AS EmpTitle,'' AS EmpName,  0 AS StandardHours, [Actual Hours],"
                ls_HourEntry1 = ls_HourEntry1 & "IsItemGroup, IsEmployeeGroup, "
                ls_HourEntry1 = ls_HourEntry1 & lstr_SummaryColumn1 & " AS  SchHours, "
                ls_HourEntry1 = ls_HourEntry1 & lstr_SummaryColumn2 & " FROM "
                ' ProjData groups plan rows by project. Every plan row of a project joins the same
                ' per-project time entry total, so MAX collapses those repeats to one value
                ' instead of adding them; ISNULL gives 0 when no time was entered. SFSBillRate
                ' takes the largest resolved rate.
                ls_HourEntry1 = ls_HourEntry1 &
                                "(Select EmpProjData.ProjectID,MAX(ISnull(actHrs,0)) AS [Actual Hours],MAX(EmpProjData.BillRate) AS SFSBillRate,"
                ' With -1 marking a group, MIN returns -1 when any plan row of the project is a
                ' group row. It returns the other value only when none is.
                ls_HourEntry1 = ls_HourEntry1 &
                                "MIN(EmpProjData.IsItemGroup) as IsItemGroup, MIN(EmpProjData.IsEmployeeGroup) as IsEmployeeGroup, "

                ' Appends one SUM per interval, named MYCOL1 to MYCOLn to match the column lists
                ' built above. The formula depends on the mode, on Amounts versus hours, and on
                ' week versus month.
                For li_WeekL = 1 To fi_NumberofIntervals
                    ' Start Week View puts a plan row wholly into the interval that contains its
                    ' StartDate, counting Units, or Units times BillRate in Amounts views.
                    If ddMode.SelectedItem.Text = "Start Week View" Then
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            ls_HourEntry1 = ls_HourEntry1 & _
                            "SUM(CASE WHEN StartDate>='" & larrDate(li_WeekL) & "' AND StartDate<='" & _
                            larrTo(li_WeekL) & "'  THEN  Units*BillRate  ELSE 0  END)   as MYCOL" & li_WeekL
                        Else
                            ls_HourEntry1 = ls_HourEntry1 & _
                            "SUM(CASE WHEN StartDate>='" & larrDate(li_WeekL) & "' AND StartDate<='" & _
                            larrTo(li_WeekL) & "'  THEN  Units  ELSE 0  END)   as MYCOL" & li_WeekL
                        End If
                    ElseIf ddMode.SelectedItem.Text = "Smart View" Then

                        ' Smart View spreads one plan row over its ActualStartDate to
                        ' ActualEndDate span. A row adds 0 to an interval it does not overlap. If
                        ' it starts inside the interval it adds W1Hours; else, if it ends inside,
                        ' W3Hours; else it covers the whole interval and adds NumberOfWorkingDays
                        ' times HoursPerDay. A row starting and ending in one interval gets only
                        ' W1Hours, because the start test runs first.
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            If ls_Period.ToUpper = "WEEK" Then
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                    " SUM((CASE WHEN (ActualStartDate > '" & CStr(larrTo(li_WeekL)) & _
                                                    "' OR ActualEndDate< '" & CStr(larrDate(li_WeekL)) & "') THEN 0 ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualStartDate >= '" & CStr(larrDate(li_WeekL)) & _
                                                "' AND ActualStartDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN W1Hours*BillRate ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualEndDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN W3Hours*BillRate ELSE "
                                ' The current value of NumberOfWorkingDays is written into the SQL
                                ' text as a literal, so every row and interval uses the same
                                ' number.
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate > '" & CStr(larrDate(li_WeekL)) & _
                                                "' THEN " & NumberOfWorkingDays & "*HoursPerDay*BillRate ELSE 0 END END END END)) AS MYCOL" &
                                                li_WeekL
                            Else
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                    " SUM((CASE WHEN (ActualStartDate > '" & CStr(larrTo(li_WeekL)) & _
                                                    "' OR ActualEndDate< '" & CStr(larrDate(li_WeekL)) & "') THEN 0 ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualStartDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualStartDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN M1Hours*BillRate ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualEndDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN M3Hours*BillRate ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate > '" & CStr(larrDate(li_WeekL)) &
                                                "' THEN M2Hours*BillRate ELSE 0 END END END END)) AS MYCOL" & li_WeekL
                            End If
                        Else
                            ' Hours view: the same Smart View tests, without multiplying by
                            ' BillRate.
                            If ls_Period.ToUpper = "WEEK" Then
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                    " SUM((CASE WHEN (ActualStartDate > '" & CStr(larrTo(li_WeekL)) & _
                                                    "' OR ActualEndDate< '" & CStr(larrDate(li_WeekL)) & "') THEN 0 ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualStartDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualStartDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN W1Hours ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualEndDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN W3Hours ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate > '" & CStr(larrDate(li_WeekL)) & _
                                                "' THEN " & NumberOfWorkingDays & "*HoursPerDay ELSE 0 END END END END)) AS MYCOL" & li_WeekL
                            Else
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                    " SUM((CASE WHEN (ActualStartDate > '" & CStr(larrTo(li_WeekL)) & _
                                                    "' OR ActualEndDate< '" & CStr(larrDate(li_WeekL)) & "') THEN 0 ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualStartDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualStartDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN M1Hours ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate >= '" & CStr(larrDate(li_WeekL)) &
                                                "' AND ActualEndDate <= '" & CStr(larrTo(li_WeekL)) &
                                                "' THEN M3Hours ELSE "
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                " CASE WHEN ActualEndDate > '" & CStr(larrDate(li_WeekL)) &
                                                "' THEN M2Hours ELSE 0 END END END END)) AS MYCOL" & li_WeekL
                            End If
                        End If
                    Else
                        ' The detail views hold up to three spans per plan row. Span 1 and span 3
                        ' hours count only where that span lies entirely inside the interval. Span
                        ' 2 is spread evenly: each interval wholly inside it gets HoursWeek2 /
                        ' WeeksWeek2, so 120 hours over 3 weeks gives 40 per week. A NULL BillRate
                        ' falls back to the employee's EmpBillRate.
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then

                            If ls_Period.ToUpper = "WEEK" Then
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((CASE WHEN Week1StartDate >= '" & larrDate(li_WeekL) & _
                                                "' AND Week1EndDate <= '" & _
                                                larrTo(li_WeekL) & "' THEN HoursWeek1*ISNULL(BillRate,EmpBillRate) ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "+ (CASE WHEN Week3StartDate >= '" &
                                    CStr(larrDate(li_WeekL)) &
                                    "' AND Week3EndDate <= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN HoursWeek3*ISNULL(BillRate,EmpBillRate) ELSE 0 END)"
                                ' The WeeksWeek2 > 0 test keeps the division from running on a
                                ' zero count; such rows add 0 for span 2.
                                ls_HourEntry1 =
                                    ls_HourEntry1 & "+ (CASE WHEN  WeeksWeek2 > 0 THEN"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "(CASE WHEN Week2StartDate <= '" &
                                    CStr(larrDate(li_WeekL)) &
                                    "' AND Week2EndDate >= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN (HoursWeek2/WeeksWeek2)*ISNULL(BillRate,EmpBillRate) ELSE 0 END)"
                                ls_HourEntry1 = ls_HourEntry1 & "ELSE 0 END))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL

                            Else
                                ' Month form of the same three-span sum, using the Month1 to
                                ' Month3 columns and MonthsMonth2 as the divisor for the middle
                                ' span.
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((CASE WHEN Month1StartDate >= '" & larrDate(li_WeekL) & _
                                                "' AND Month1EndDate <= '" & _
                                                larrTo(li_WeekL) & "' THEN HoursMonth1*ISNULL(BillRate,EmpBillRate) ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "+ (CASE WHEN Month3StartDate >= '" &
                                    CStr(larrDate(li_WeekL)) &
                                    "' AND Month3EndDate <= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN HoursMonth3*ISNULL(BillRate,EmpBillRate) ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 & "+ (CASE WHEN  MonthsMonth2 > 0 THEN"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "(CASE WHEN Month2StartDate <= '" &
                                    CStr(larrDate(li_WeekL)) &
                                    "' AND Month2EndDate >= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN (HoursMonth2/MonthsMonth2)*ISNULL(BillRate,EmpBillRate) ELSE 0 END)"
                                ls_HourEntry1 = ls_HourEntry1 & "ELSE 0 END))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            End If
                        Else
                            If ls_Period.ToUpper = "WEEK" Then
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((CASE WHEN Week1StartDate >= '" & larrDate(li_WeekL) & _
                                                "' AND Week1EndDate <= '" & _
                                                larrTo(li_WeekL) & "' THEN HoursWeek1 ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 & "+ (CASE WHEN Week3StartDate >= '" & CStr(larrDate(li_WeekL)) &
                                    "' AND Week3EndDate <= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN HoursWeek3 ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 & "+ (CASE WHEN  WeeksWeek2 > 0 THEN"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "(CASE WHEN Week2StartDate <= '" &
                                    CStr(larrDate(li_WeekL)) & "' AND Week2EndDate >= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN HoursWeek2/WeeksWeek2 ELSE 0 END)"
                                ls_HourEntry1 = ls_HourEntry1 & "ELSE 0 END))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            Else
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((CASE WHEN Month1StartDate >= '" & larrDate(li_WeekL) & _
                                                "' AND Month1EndDate <= '" & _
                                                larrTo(li_WeekL) & "' THEN HoursMonth1 ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 & "+ (CASE WHEN Month3StartDate >= '" & CStr(larrDate(li_WeekL)) &
                                    "' AND Month3EndDate <= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN HoursMonth3 ELSE 0 END)"
                                ls_HourEntry1 =
                                    ls_HourEntry1 & "+ (CASE WHEN  MonthsMonth2 > 0 THEN"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "(CASE WHEN Month2StartDate <= '" &
                                    CStr(larrDate(li_WeekL)) & "' AND Month2EndDate >= '" & CStr(larrTo(li_WeekL)) &
                                    "' THEN HoursMonth2/MonthsMonth2 ELSE 0 END)"
                                ls_HourEntry1 = ls_HourEntry1 & "ELSE 0 END))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            End If
                        End If
                    End If
                    ' A comma follows every interval expression except the last, so the select
                    ' list ends cleanly before FROM.
                    If li_WeekL < fi_NumberofIntervals Then
                        ls_HourEntry1 = ls_HourEntry1 & ", "
                    Else
                        ls_HourEntry1 = ls_HourEntry1 & " "
                    End If
                Next li_WeekL

                ' ls_ltable is aliased EmpProjData here, and its BillRate column is the resolved
                ' rate used in the sums above.
                ls_HourEntry1 = ls_HourEntry1 & "from " & ls_ltable & "  EmpProjData   "
                ' Only Amounts views read EmpBillRate, so the Employee join that supplies it is
                ' added only for them.
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "Left JOIN Employee E ON E.EmployeeID=EmpProjData.EmployeeID  "
                End If

                ' TE totals time entries from larrDate(1) to larrTo(n), the whole shown range
                ' rather than each interval. Amounts views sum TEHOURS * TEBillRate * WUD and
                ' hours views sum aHOURS, so [Actual Hours] is in the same unit as the scheduled
                ' columns.
                ls_HourEntry1 = ls_HourEntry1 & "LEFT JOIN (SELECT ProjectID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If
                ls_HourEntry1 = ls_HourEntry1 & "FROM TIMEENTRY WHERE TEDATE>='" & larrDate(1) & _
                "' AND TEDATE<='" & larrTo(fi_NumberofIntervals) & "' GROUP BY ProjectID  "

                ' UNION ALL keeps every row of both branches. The second branch totals the time
                ' entries of each employee group's members under the group's EGID.
                ls_HourEntry1 = ls_HourEntry1 & "UNION ALL "
                ls_HourEntry1 = ls_HourEntry1 & " SELECT EG.EGID as EmployeeID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If
                ls_HourEntry1 = ls_HourEntry1 & "FROM EmployeeGroupDetail EG "
                ls_HourEntry1 = ls_HourEntry1 & "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>='" & larrDate(1) & "' "
                ls_HourEntry1 = ls_HourEntry1 & "AND TEDATE<='" & larrTo(fi_NumberofIntervals) & "' GROUP BY EGID  "

                ls_HourEntry1 = ls_HourEntry1 & " ) TE "
                ls_HourEntry1 = ls_HourEntry1 & "ON EmpProjData.ProjectID=TE.ProjectID "
                ' The lower StartDate bound is one year before the first interval. The third
                ' '/'-separated field of larrDate(1) is read as the year Y and replaced by Y-1,
                ' with February 29 moved to February 28, so plan rows that start up to a year earlier
                ' are still read and their spans can land in the range. larrDate(1) must hold the
                ' year as its third '/' field; with fewer fields this line throws.
                ls_HourEntry1 = ls_HourEntry1 & "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>='" & _
                                fs_YearEarlier(larrDate(1)) & _
                "' AND StartDate<='" & _
                                larrTo(fi_NumberofIntervals) & "')"
                ' Grouping closes ProjData at one row per project. Project P is left-joined for
                ' ProjectName, so plan rows without a Project row still reach the filters.
                ls_HourEntry1 = ls_HourEntry1 &
                                " Group BY EmpProjData.ProjectID) ProjData LEFT JOIN Project P ON P.ProjectID=Projdata.ProjectID "
                ' When Allocate_EmployeeControl is False, security is on and the user is not
                ' SUPERVISOR, the inner join keeps only projects listed for this user in
                ' EmployeeControl with ControlType 1. Doubling single quotes keeps the user ID
                ' inside one SQL string literal.
                If Session.Item("Allocate_EmployeeControl") = False And Session.Item("gb_SecurityOn") = True _
                   And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_HourEntry1 = ls_HourEntry1 + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  " &
                                    "ControlType = 1 AND EmployeeControl.EmployeeID = '" &
                                    Replace(CStr(Session.Item("gs_UserID")), "'", "''") &
                                    "') EC "
                    ls_HourEntry1 = ls_HourEntry1 & "ON ProjData.ProjectID = EC.ControlID "
                End If
                ' Drops projects whose intervals sum to zero. The MYCOL names can be used here
                ' because ProjData is a derived table.
                ls_HourEntry1 = ls_HourEntry1 & "WHERE " + lstr_SummaryColumn1 & " <>0 "
                ' A NULL status, which comes from a plan row with no matching Project row, passes
                ' this test.
                ls_HourEntry1 = ls_HourEntry1 & "AND (P.ProjectStatus='Active' OR P.ProjectStatus IS NULL) "
                ' When Allocate_AllowViewAllProjects is False, the list narrows to projects whose
                ' P.EmployeeID is the current user.
                If Session.Item("Allocate_AllowViewAllProjects") = False Then
                    ls_HourEntry1 = ls_HourEntry1 + " AND  (P.EmployeeID='" &
                                    Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "');"
                End If
            Else
                ' Jet form of the same rate lookup, with IIF in place of CASE; it reads
                ' FeeScheduleRates by name.
                ls_ltable =
                        "(SELECT (IIF ( MAINFSR.BillRate IS NULL , E2.EmpRate , MAINFSR.BillRate )) AS BillRate,E2.* FROM"
                ls_ltable = ls_ltable & _
                            " (SELECT E.*, EMP.EmpRate,(IIF ( E.IsEmployeeGroup = -1 , (SELECT TOP 1 EmployeeID "
                ls_ltable = ls_ltable & " FROM EmployeeGroupDetail WHERE EGID=E.EmployeeID) , E.EmployeeID )) AS EID,(IIF ( E.IsItemGroup = -1 , "
                ls_ltable = ls_ltable & _
                            " (SELECT TOP 1 ActivityID FROM ActivityGroupDetail WHERE AGID=E.ID) , E.ID )) AS AID FROM " &
                            ls_EmployeeSection & " E "
                ls_ltable = ls_ltable & _
                            " LEFT JOIN (SELECT Employee.EmpBillRate AS EmpRate, Employee.EmployeeID FROM EMPLOYEE) EMP ON E.EmployeeID=EMP.EmployeeID"
                ls_ltable = ls_ltable & " ) E2 LEFT JOIN ( SELECT FSR.* FROM FeeScheduleRates FSR INNER JOIN (SELECT [ProjectID],[FSID],[calcEmployeeID],"
                ls_ltable = ls_ltable & _
                            " [calcActivityID],MIN([PriorityNumber]) as PNumber FROM [FeeScheduleRates]    group by  ProjectID  ,[FSID],"
                ls_ltable = ls_ltable & " [calcEmployeeID] ,[calcActivityID]) FSR2 ON FSR.ProjectID = FSR2.ProjectID AND FSR.FSID = FSR2.FSID AND"
                ls_ltable = ls_ltable & _
                            "  FSR.[calcEmployeeID]=FSR2.[calcEmployeeID] AND FSR.[calcActivityID]=FSR2.[calcActivityID] "
                ls_ltable = ls_ltable &
                            " AND FSR.PriorityNumber = FSR2.PNumber) MAINFSR ON  E2.ProjectID=MAINFSR.ProjectID AND "
                ls_ltable = ls_ltable & " e2.eid = mainfsr.calcemployeeid and e2.aid = mainfsr.calcactivityid )"

                ' Jet form of the parent query: no SET DATEFIRST, IIF(ISNULL(x),0,x) in place of
                ' ISNULL(x,0), and # around date literals.
                ls_HourEntry1 =
                    "SELECT ProjData.ProjectID AS ID,ProjectName AS EmpTitle,'' AS EmpName,0 AS StandardHours,[Actual Hours],"
                ls_HourEntry1 = ls_HourEntry1 & "IsItemGroup, IsEmployeeGroup, "
                ls_HourEntry1 = ls_HourEntry1 & lstr_SummaryColumn1 & " AS SchHours, "
                ' The ( opened after FROM closes after the Project join, because Jet needs joined
                ' sources wrapped in parentheses when further joins follow.
                ls_HourEntry1 = ls_HourEntry1 & lstr_SummaryColumn2 & " FROM ("
                ls_HourEntry1 = ls_HourEntry1 &
                                "(Select EmpProjData.ProjectID,MAX(IIF(ISNULL(actHrs),0,actHrs)) AS [Actual Hours],MAX(EmpProjData.BillRate) AS SFSBillRate,"
                ls_HourEntry1 = ls_HourEntry1 &
                                "MIN(EmpProjData.IsItemGroup) as IsItemGroup, MIN(EmpProjData.IsEmployeeGroup) as IsEmployeeGroup, "

                For li_WeekL = 1 To fi_NumberofIntervals
                    ' On Jet, Start Week View and Smart View both use the StartDate bucket of
                    ' Units; the remaining mode uses the three-span detail columns.
                    If ddMode.SelectedItem.Text = "Start Week View" Or ddMode.SelectedItem.Text = "Smart View" Then
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "SUM(IIF ( StartDate>=#" & larrDate(li_WeekL) & "# AND StartDate<=#" & _
                                            larrTo(li_WeekL) & "#  ,  Units*BillRate  , 0  ))   as MyCOL" & li_WeekL
                        Else
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "SUM(IIF ( StartDate>=#" & larrDate(li_WeekL) & "# AND StartDate<=#" & _
                                            larrTo(li_WeekL) & "#  ,  Units  , 0  ))   as MyCOL" & li_WeekL
                        End If
                    Else
                        If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                            If ls_Period.ToUpper = "WEEK" Then
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((IIF ( Week1StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                                "# AND Week1EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursWeek1*IIF(ISNULL(BillRate),EmpBillRate,BillRate) , 0 ))"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "+ (IIF ( Week3StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                    "# AND Week3EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                    "# , HoursWeek3*IIF(ISNULL(BillRate),EmpBillRate,BillRate) , 0 ))"
                                ' IIF(WeeksWeek2 > 0, ..., 0) guards the division in the same way
                                ' the CASE does on SQL Server.
                                ls_HourEntry1 = ls_HourEntry1 & "+ (IIF (  WeeksWeek2 > 0 ,"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "(IIF ( Week2StartDate <= #" & CStr(larrDate(li_WeekL)) &
                                    "# AND Week2EndDate >= #" & CStr(larrTo(li_WeekL)) &
                                    "# , (HoursWeek2/WeeksWeek2)*IIF(ISNULL(BillRate),EmpBillRate,BillRate) , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & ", 0 )))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            Else
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((IIF ( Month1StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                                "# AND Month1EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursMonth1*IIF(ISNULL(BillRate),EmpBillRate,BillRate) , 0 ))"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "+ (IIF ( Month3StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                    "# AND Month3EndDate <= #" & larrTo(li_WeekL) & _
                                    "# , HoursMonth3*IIF(ISNULL(BillRate),EmpBillRate,BillRate) , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & "+ (IIF (  MonthsMonth2 > 0 ,"
                                ls_HourEntry1 =
                                    ls_HourEntry1 &
                                    "(IIF ( Month2StartDate <= #" & CStr(larrDate(li_WeekL)) &
                                    "# AND Month2EndDate >= #" & larrTo(li_WeekL) & _
                                    "# , (HoursMonth2/MonthsMonth2)*IIF(ISNULL(BillRate),EmpBillRate,BillRate) , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & ", 0 )))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            End If
                        Else
                            If ls_Period.ToUpper = "WEEK" Then
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((IIF ( Week1StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                                "# AND Week1EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursWeek1 , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & "+ (IIF ( Week3StartDate >= #" &
                                                CStr(larrDate(li_WeekL)) & _
                                                "# AND Week3EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursWeek3 , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & "+ (IIF (  WeeksWeek2 > 0 ,"
                                ls_HourEntry1 = ls_HourEntry1 & "(IIF ( Week2StartDate <= #" & CStr(larrDate(li_WeekL)) & _
                                                "# AND Week2EndDate >= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursWeek2/WeeksWeek2 , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & ", 0 )))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            Else
                                ls_HourEntry1 = ls_HourEntry1 & _
                                                "SUM((IIF ( Month1StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                                "# AND Month1EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursMonth1 , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & "+ (IIF ( Month3StartDate >= #" & _
                                                CStr(larrDate(li_WeekL)) & _
                                                "# AND Month3EndDate <= #" & larrTo(li_WeekL) & "# , HoursMonth3 , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & "+ (IIF (  MonthsMonth2 > 0 ,"
                                ls_HourEntry1 = ls_HourEntry1 & "(IIF ( Month2StartDate <= #" & CStr(larrDate(li_WeekL)) & _
                                                "# AND Month2EndDate >= #" & CStr(larrTo(li_WeekL)) &
                                                "# , HoursMonth2/MonthsMonth2 , 0 ))"
                                ls_HourEntry1 = ls_HourEntry1 & ", 0 )))"
                                ls_HourEntry1 = ls_HourEntry1 & "AS MyCol" & li_WeekL
                            End If
                        End If
                    End If
                    If li_WeekL < fi_NumberofIntervals Then
                        ls_HourEntry1 = ls_HourEntry1 & ", "
                    Else
                        ls_HourEntry1 = ls_HourEntry1 & " "
                    End If
                Next li_WeekL
                ' In Amounts views the Employee join is wrapped with EmpProjData in parentheses,
                ' so the LEFT JOIN to TE that follows is valid Jet syntax.
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "FROM (" & ls_ltable & "  EmpProjData    "
                    ls_HourEntry1 = ls_HourEntry1 & "Left JOIN Employee E ON E.EmployeeID=EmpProjData.EmployeeID)  "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "FROM " & ls_ltable & "  EmpProjData    "
                End If

                ls_HourEntry1 = ls_HourEntry1 & "LEFT JOIN (SELECT ProjectID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If
                ' Jet form of the per-project time entry totals, with # around the range dates.
                ls_HourEntry1 = ls_HourEntry1 & "FROM TIMEENTRY WHERE TEDATE>=#" & larrDate(1) &
                "# AND TEDATE<=#" & larrTo(fi_NumberofIntervals) & "#  GROUP BY ProjectID  "

                ls_HourEntry1 = ls_HourEntry1 & "UNION ALL "
                ls_HourEntry1 = ls_HourEntry1 & " SELECT EG.EGID as EmployeeID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If
                ls_HourEntry1 = ls_HourEntry1 & "FROM EmployeeGroupDetail EG "
                ls_HourEntry1 = ls_HourEntry1 & "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>=#" & larrDate(1) & "# "
                ls_HourEntry1 = ls_HourEntry1 & "AND TEDATE<=#" & larrTo(fi_NumberofIntervals) & "# GROUP BY EGID  "

                ls_HourEntry1 = ls_HourEntry1 & " ) TE "
                ls_HourEntry1 = ls_HourEntry1 & "ON EmpProjData.ProjectID=TE.ProjectID "
                ' The same widened StartDate window as the SQL Server branch, written with #
                ' delimiters.
                ls_HourEntry1 = ls_HourEntry1 & "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>=#" & _
                                fs_YearEarlier(larrDate(1)) & _
                                "# AND StartDate<=#" & larrTo(fi_NumberofIntervals) & "#)"
                ' Closes the parenthesis opened after FROM, leaving the optional EmployeeControl
                ' join as the last join.
                ls_HourEntry1 = ls_HourEntry1 &
                                " Group BY EmpProjData.ProjectID) ProjData   LEFT JOIN Project P ON P.ProjectID=Projdata.ProjectID)  "
                If Session.Item("Allocate_EmployeeControl") = False And Session.Item("gb_SecurityOn") = True _
                   And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' The Jet filters compare against the upper-cased user ID, with single quotes
                    ' doubled.
                    ls_HourEntry1 = ls_HourEntry1 + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  " &
                                    "ControlType = 1 AND EmployeeControl.EmployeeID = '" &
                                    Replace(CStr(Session.Item("gs_UserID").ToUpper), "'", "''") &
                                    "') EC "
                    ls_HourEntry1 = ls_HourEntry1 & "ON ProjData.ProjectID = EC.ControlID "
                End If
                ls_HourEntry1 = ls_HourEntry1 & "WHERE " + lstr_SummaryColumn1 & " <>0 "
                ls_HourEntry1 = ls_HourEntry1 & "AND  (P.ProjectStatus='Active' OR P.ProjectStatus IS NULL)"
                If Session.Item("Allocate_AllowViewAllProjects") = False Then
                    ls_HourEntry1 = ls_HourEntry1 + " AND  (P.EmployeeID='" &
                                    Replace(CStr(Session.Item("gs_UserID").ToUpper), "'", "''") & "');"
                End If
            End If

            ' gf_GetDataTable2 runs the parent query on the session's OleDbConnection, and the
            ' result becomes the parent side of the relation below.
            fdt_ParentTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_HourEntry1, False)
            ' The child query returns one row per project, employee and activity. ProjectID is
            ' renamed EID so each child row links to its parent's ID.
            If Session.Item("gs_DataProvider").ToUpper = "SQL" Then
                ls_HourEntry1 =
                    "SET DATEFIRST " & CStr(li_WeekDay) & "; "
                ' Under SQL Server's default settings, adding NULL to a string yields NULL, so a
                ' missing first or last name falls back to the EmployeeID.
                ls_HourEntry1 = ls_HourEntry1 &
                                "SELECT ProjData.EmployeeID,ISNULL(EmpFName + ' ' + EmpLName,ProjData.EmployeeID) AS Name,ProjectID AS EID,ID,ActivityDescription AS EmployeeTitle,[Actual Hours], "
                ' SchHours and WEEKn come from ls_Columns and ls_Columns1, which multiply by
                ' SFSBillRate in Amounts views because the child MYCOL values are always hours.
                ' For example, MYCOL1 = 8 with SFSBillRate 50 shows WEEK1 = 400.
                ls_HourEntry1 = ls_HourEntry1 & ls_Columns + " AS SchHours, "
                ls_HourEntry1 = ls_HourEntry1 & ls_Columns1 + " FROM "
                ' Grouped by employee, project and activity. MAX over actHrs again collapses the
                ' time entry total that repeats on each plan row of the group.
                ls_HourEntry1 = ls_HourEntry1 &
                                " (Select EmpProjData.EmployeeID,EmpProjData.ProjectID,EmpProjData.ID ,MAX(ISnull(actHrs,0)) AS [Actual Hours],MAX(EmpProjData.BillRate) AS SFSBillRate,"
                ' These interval formulas follow the parent query's hours forms and never apply
                ' BillRate.
                For li_WeekL = 1 To fi_NumberofIntervals
                    If ddMode.SelectedItem.Text = "Start Week View" Then
                        ls_HourEntry1 = ls_HourEntry1 & _
                                        "SUM(CASE WHEN StartDate>='" & larrDate(li_WeekL) & "' AND StartDate<='" & _
                                        larrTo(li_WeekL) & "'  THEN  Units  ELSE 0  END)   as MYCOL" & li_WeekL
                    ElseIf ddMode.SelectedItem.Text = "Smart View" Then
                        If ls_Period.ToUpper = "WEEK" Then
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " SUM((CASE WHEN (ActualStartDate > '" & CStr(larrTo(li_WeekL)) & _
                                            "' OR ActualEndDate< '" & CStr(larrDate(li_WeekL)) & "') THEN 0 ELSE "
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " CASE WHEN ActualStartDate >= '" & CStr(larrDate(li_WeekL)) &
                                            "' AND ActualStartDate <= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN W1Hours ELSE "
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " CASE WHEN ActualEndDate >= '" & CStr(larrDate(li_WeekL)) &
                                            "' AND ActualEndDate <= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN W3Hours ELSE "
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " CASE WHEN ActualEndDate > '" & CStr(larrDate(li_WeekL)) & "' THEN " &
                                            NumberOfWorkingDays & _
                                            "*HoursPerDay ELSE 0 END END END END)) AS MYCOL" & li_WeekL
                        Else
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " SUM((CASE WHEN (ActualStartDate > '" & CStr(larrTo(li_WeekL)) & _
                                            "' OR ActualEndDate< '" & CStr(larrDate(li_WeekL)) & "') THEN 0 ELSE "
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " CASE WHEN ActualStartDate >= '" & CStr(larrDate(li_WeekL)) &
                                            "' AND ActualStartDate <= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN M1Hours ELSE "
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " CASE WHEN ActualEndDate >= '" & CStr(larrDate(li_WeekL)) &
                                            "' AND ActualEndDate <= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN M3Hours ELSE "
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            " CASE WHEN ActualEndDate > '" & CStr(larrDate(li_WeekL)) &
                                            "' THEN M2Hours ELSE 0 END END END END)) AS MYCOL" & li_WeekL
                        End If
                    Else
                        If ls_Period.ToUpper = "WEEK" Then
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "SUM((CASE WHEN Week1StartDate >= '" & larrDate(li_WeekL) & _
                                            "' AND Week1EndDate <= '" & _
                                            larrTo(li_WeekL) & "' THEN HoursWeek1 ELSE 0 END)"
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "+ (CASE WHEN Week3StartDate >= '" & CStr(larrDate(li_WeekL)) & _
                                            "' AND Week3EndDate <= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN HoursWeek3 ELSE 0 END)"
                            ls_HourEntry1 = ls_HourEntry1 & "+ (CASE WHEN  WeeksWeek2 > 0 THEN"
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "(CASE WHEN Week2StartDate <= '" & CStr(larrDate(li_WeekL)) &
                                            "' AND Week2EndDate >= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN HoursWeek2/WeeksWeek2 ELSE 0 END)"
                            ls_HourEntry1 = ls_HourEntry1 & "ELSE 0 END))"
                            ls_HourEntry1 = ls_HourEntry1 & " AS MyCol" & li_WeekL
                        Else
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "SUM((CASE WHEN Month1StartDate >= '" & larrDate(li_WeekL) & _
                                            "' AND Month1EndDate <= '" & _
                                            larrTo(li_WeekL) & "' THEN HoursMonth1 ELSE 0 END)"
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "+ (CASE WHEN Month3StartDate >= '" & CStr(larrDate(li_WeekL)) & _
                                            "' AND Month3EndDate <= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN HoursMonth3 ELSE 0 END)"
                            ls_HourEntry1 = ls_HourEntry1 & "+ (CASE WHEN  MonthsMonth2 > 0 THEN"
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "(CASE WHEN Month2StartDate <= '" & CStr(larrDate(li_WeekL)) &
                                            "' AND Month2EndDate >= '" & CStr(larrTo(li_WeekL)) &
                                            "' THEN HoursMonth2/MonthsMonth2 ELSE 0 END)"
                            ls_HourEntry1 = ls_HourEntry1 & "ELSE 0 END))"
                            ls_HourEntry1 = ls_HourEntry1 & " AS MyCol" & li_WeekL
                        End If
                    End If
                    If li_WeekL < fi_NumberofIntervals Then
                        ls_HourEntry1 = ls_HourEntry1 & ", "
                    Else
                        ls_HourEntry1 = ls_HourEntry1 & " "
                    End If
                Next li_WeekL
                ' TE here is grouped by project, employee and activity to match the child
                ' grouping, and it is joined on all three.
                ls_HourEntry1 = ls_HourEntry1 & "FROM " & ls_ltable & "  EmpProjData     LEFT JOIN "
                ls_HourEntry1 = ls_HourEntry1 & "(SELECT ProjectID,EmployeeID,ACtivityid,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If
                ls_HourEntry1 = ls_HourEntry1 & "FROM TIMEENTRY WHERE TEDATE>='" & larrDate(1) & "' AND TEDATE<='" & _
                                larrTo(fi_NumberofIntervals) & "' "

                ls_HourEntry1 = ls_HourEntry1 & "GROUP BY ProjectID,EmployeeID,ActivityID   "

                ' The group branch credits members' time to the group's EGID, so a plan row
                ' assigned to an employee group sees its members' actual hours.
                ls_HourEntry1 = ls_HourEntry1 & "UNION ALL "
                ls_HourEntry1 = ls_HourEntry1 & " SELECT ProjectID,EG.EGID as EmployeeID,ActivityID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If

                ls_HourEntry1 = ls_HourEntry1 & "FROM EmployeeGroupDetail EG INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>='" & larrDate(1) & "' "
                ls_HourEntry1 = ls_HourEntry1 & "AND TEDATE<='" & larrTo(fi_NumberofIntervals) & "' GROUP BY ProjectID,EGID,ActivityID  "

                ls_HourEntry1 = ls_HourEntry1 & " ) TE "
                ls_HourEntry1 = ls_HourEntry1 & "ON EmpProjData.ProjectID=TE.ProjectID AND te.ActivityID=EmpProjData.id AND EmpProjData.EmployeeID=TE.EmployeeID "
                ls_HourEntry1 = ls_HourEntry1 & "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>='" & _
               fs_YearEarlier(larrDate(1)) & _
               "' AND StartDate<='" & _
                                larrTo(fi_NumberofIntervals) & "')"
                ' Closes ProjData at one row per project, employee and activity ID. Activity
                ' supplies the description and Employee the name.
                ls_HourEntry1 = ls_HourEntry1 &
                                "Group BY EmpProjData.ProjectID,EmpProjData.EmployeeID,EmpProjData.ID) ProjData  "
                ls_HourEntry1 = ls_HourEntry1 & "Left JOIN Activity A ON A.ActivityID=ProjData.ID "
                ls_HourEntry1 = ls_HourEntry1 & " LEFT JOIN  Employee  E ON E.EmployeeID=ProjData.EmployeeID"
                ' Hides child rows whose total across all intervals is zero, using the
                ' rate-weighted sum in Amounts views.
                ls_HourEntry1 = ls_HourEntry1 & " WHERE " + ls_Columns + " <>0"
            Else
                ' Jet form of the child query, using IIF(ISNULL(EmpFName), ...) for the name
                ' fallback and nested parentheses around the joins.
                ls_HourEntry1 =
                    "SELECT ProjData.EmployeeID,IIF(ISNULL(EmpFName),ProjData.EmployeeID,EmpFName+' ' +EmpLName)  AS Name,ProjectID AS EID,ID,ActivityDescription AS EmployeeTitle,[Actual Hours], "
                ls_HourEntry1 = ls_HourEntry1 & ls_Columns + " AS SchHours, "
                ls_HourEntry1 = ls_HourEntry1 & ls_Columns1 + " FROM "
                ls_HourEntry1 = ls_HourEntry1 &
                                " ((Select EmpProjData.EmployeeID,EmpProjData.ProjectID,EmpProjData.ID ,"
                ls_HourEntry1 = ls_HourEntry1 &
                                "MAX(IIF(ISNULL(actHrs),0,actHrs)) AS [Actual Hours],MAX(EmpProjData.BillRate) AS SFSBillRate,"
                For li_WeekL = 1 To fi_NumberofIntervals
                    ' Start Week View uses the StartDate bucket of Units; every other mode uses
                    ' the week or month span columns.
                    If ddMode.SelectedItem.Text = "Start Week View" Then
                        ls_HourEntry1 = ls_HourEntry1 & _
                                        "SUM(IIF ( StartDate>=#" & larrDate(li_WeekL) & "# AND StartDate<=#" & _
                                        larrTo(li_WeekL) & "#  ,  Units  , 0  ))   as MYCOL" & li_WeekL
                    Else
                        If ls_Period.ToUpper = "WEEK" Then
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "SUM((IIF ( Week1StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                            "# AND Week1EndDate <= #" & _
                                            CStr(larrTo(li_WeekL)) & "# , HoursWeek1 , 0 ))"
                            ls_HourEntry1 = ls_HourEntry1 & "+ (IIF ( Week3StartDate >= #" & CStr(larrDate(li_WeekL)) & _
                                            "# AND Week3EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                            "# , HoursWeek3 , 0 ))"
                            ls_HourEntry1 = ls_HourEntry1 & "+ (IIF (  WeeksWeek2 > 0 ,"
                            ls_HourEntry1 = ls_HourEntry1 & "(IIF ( Week2StartDate <= #" & CStr(larrDate(li_WeekL)) & _
                                            "# AND Week2EndDate >= #" & CStr(larrTo(li_WeekL)) &
                                            "# , HoursWeek2/WeeksWeek2 , 0 ))"
                            ls_HourEntry1 = ls_HourEntry1 & ", 0 )))"
                            ls_HourEntry1 = ls_HourEntry1 & " AS MyCol" & li_WeekL
                        Else
                            ls_HourEntry1 = ls_HourEntry1 & _
                                            "SUM((IIF ( Month1StartDate >= #" & CStr(larrDate(li_WeekL)) &
                                            "# AND Month1EndDate <= #" & _
                                            CStr(larrTo(li_WeekL)) & "# , HoursMonth1 , 0 ))"
                            ls_HourEntry1 = ls_HourEntry1 & "+ (IIF ( Month3StartDate >= #" & CStr(larrDate(li_WeekL)) & _
                                            "# AND Month3EndDate <= #" & CStr(larrTo(li_WeekL)) &
                                            "# , HoursMonth3 , 0 ))"
                            ls_HourEntry1 = ls_HourEntry1 & "+ (IIF (  MonthsMonth2 > 0 ,"
                            ls_HourEntry1 = ls_HourEntry1 & "(IIF ( Month2StartDate <= #" & CStr(larrDate(li_WeekL)) & _
                                            "# AND Month2EndDate >= #" & CStr(larrTo(li_WeekL)) &
                                            "# , HoursMonth2/MonthsMonth2 , 0 ))"
                            ls_HourEntry1 = ls_HourEntry1 & ", 0 )))"
                            ls_HourEntry1 = ls_HourEntry1 & " AS MyCol" & li_WeekL
                        End If
                    End If
                    If li_WeekL < fi_NumberofIntervals Then
                        ls_HourEntry1 = ls_HourEntry1 & ", "
                    Else
                        ls_HourEntry1 = ls_HourEntry1 & " "
                    End If
                Next li_WeekL
                ls_HourEntry1 = ls_HourEntry1 & "FROM  " & ls_ltable & "  EmpProjData     LEFT JOIN "
                ' Jet time entry totals, grouped and joined on project, employee and activity as
                ' on SQL Server.
                ls_HourEntry1 = ls_HourEntry1 & "(SELECT ProjectID,EmployeeID,ActivityID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If
                ls_HourEntry1 = ls_HourEntry1 & "FROM TIMEENTRY WHERE TEDATE>=#" & larrDate(1) & "# AND TEDATE<=#" & _
                                larrTo(fi_NumberofIntervals) & "#  GROUP BY ProjectID,EmployeeID,ActivityID "

                ls_HourEntry1 = ls_HourEntry1 & "UNION ALL "
                ls_HourEntry1 = ls_HourEntry1 & " SELECT ProjectID,EG.EGID as EmployeeID,ActivityID,"
                If ddViewByCalView.SelectedItem.Text.EndsWith("Amounts") Then
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(TEHOURS * TEBillRate * WUD) as ActHrs "
                Else
                    ls_HourEntry1 = ls_HourEntry1 & "SUM(aHOURS) as ActHrs "
                End If

                ls_HourEntry1 = ls_HourEntry1 & "FROM EmployeeGroupDetail EG "
                ls_HourEntry1 = ls_HourEntry1 & "INNER JOIN TimeEntry TE ON TE.EmployeeID=EG.EmployeeID WHERE TEDATE>=#" & larrDate(1) & "# "
                ls_HourEntry1 = ls_HourEntry1 & "AND TEDATE<=#" & larrTo(fi_NumberofIntervals) & "# GROUP BY  ProjectID,EGID,ActivityID   "

                ls_HourEntry1 = ls_HourEntry1 & " ) TE "
                ls_HourEntry1 = ls_HourEntry1 & "ON EmpProjData.ProjectID=TE.ProjectID AND te.ActivityID=EmpProjData.id  AND EmpProjData.EmployeeID=TE.EmployeeID "
                ls_HourEntry1 = ls_HourEntry1 & "WHERE EmpProjdata.IsExpense = 0 AND (StartDate>=#" & _
               fs_YearEarlier(larrDate(1)) & _
               "# AND StartDate<=#" & _
                                larrTo(fi_NumberofIntervals) & "#)"
                ls_HourEntry1 = ls_HourEntry1 &
                                "Group BY EmpProjData.ProjectID,EmpProjData.EmployeeID,EmpProjData.ID) ProjData   "

                ' The ) closes the parentheses opened after FROM, so the Employee join comes last.
                ls_HourEntry1 = ls_HourEntry1 & "LEFT JOIN Activity A ON A.ActivityID=ProjData.ID )   "
                ls_HourEntry1 = ls_HourEntry1 & " LEFT JOIN  Employee  E ON E.EmployeeID=ProjData.EmployeeID"
                ls_HourEntry1 = ls_HourEntry1 & " WHERE " + ls_Columns + " <>0"
            End If

            ' Fetched after the parent table. fp_AddMissingRows then receives both tables, with
            ' "Project", before they are added to the DataSet.
            fdt_ChildTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_HourEntry1, False)
            fp_AddMissingRows(fdt_ParentTable, fdt_ChildTable, "Project")
            fds_Allocation.Tables.Add(fdt_ParentTable)
            fds_Allocation.Tables.Add(fdt_ChildTable)
            With fds_Allocation
                ' Relations.Add throws on a name already in the collection, so a relation left
                ' from an earlier fill of fds_Allocation is removed first.
                If Not .Relations("dt_SunTable") Is Nothing Then
                    .Relations.Remove("dt_SunTable")
                End If
                ' Links Table1.ID to Table2.EID, so the tables returned by gf_GetDataTable2 must
                ' carry those names. False skips constraint creation, so a child row whose EID has
                ' no parent row raises no error.
                .Relations.Add("dt_SunTable", .Tables("Table1").Columns("ID"), .Tables("Table2").Columns("EID"), _
                               False)
            End With
            ' Only the parent table is bound; child rows are reachable from each parent row
            ' through dt_SunTable.
            gridCalview.DataSource = fds_Allocation.Tables("Table1")
            Me.gridCalview.DataBind()
            ' Disposed only after DataBind has read the rows.
            fds_Allocation.Dispose()
            fdt_ParentTable.Dispose()
            fdt_ChildTable.Dispose()
            ' The plan source is dropped only when it is a ticks-named copy: any Smart View, or
            ' Jet outside Start Week View. EmployeeProjectData and the SQL Server detail views
            ' stay in place.
            If (Session.Item("gs_DataProvider").ToUpper = "JET" AndAlso ls_EmployeeSection <> "EmployeeProjectData") _
               OrElse ddMode.SelectedItem.Text = "Smart View" Then
                gf_ExecuteQuery(Session.Item("cnGlobal"), "Drop Table " & ls_EmployeeSection & ";")
            End If
            ' The fee schedule copy is made in every mode, so it is always dropped.
            gf_ExecuteQuery(Session.Item("cnGlobal"), "Drop Table " & ls_PlanningTE & ";")
        Catch ex As Exception
            ' Each drop has its own Try with an empty Catch. A table that was never created, or a
            ' failing drop, then neither stops the other drop nor replaces ex. The empty-name test
            ' skips the first drop when the failure came before a source name was chosen.
            Try
                If ls_EmployeeSection <> "" AndAlso ((Session.Item("gs_DataProvider").ToUpper = "JET" AndAlso ls_EmployeeSection <> "EmployeeProjectData") _
                   OrElse ddMode.SelectedItem.Text = "Smart View") Then
                    gf_ExecuteQuery(Session.Item("cnGlobal"), "Drop Table " & ls_EmployeeSection & ";")
                End If
            Catch
            End Try
            Try
                ' ls_PlanningTE is still empty only if the failure came before the copy's name was
                ' set.
                If ls_PlanningTE <> "" Then
                    gf_ExecuteQuery(Session.Item("cnGlobal"), "Drop Table " & ls_PlanningTE & ";")
                End If
            Catch
            End Try
            ' The original exception is reported only after both cleanup attempts have run.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the M/D/YYYY date text (as MakeUSDATE writes it) one year earlier; February 29
    ''' becomes February 28.
    ''' </summary>
    Private Function fs_YearEarlier(ByVal as_Date As String) As String
        ' Splits on '/' and expects month, day and year in that order. Val reads month and day as
        ' numbers, so "02" and "2" both count as February.
        Dim larr_Parts() As String = as_Date.Split("/"c)
        ' Moving February 29 to 28 keeps the result a real date in a year without a leap day:
        ' 2/29/Y becomes 2/28/(Y-1).
        If Val(larr_Parts(0)) = 2 AndAlso Val(larr_Parts(1)) = 29 Then
            larr_Parts(1) = "28"
        End If
        ' CInt throws when the year part is not numeric. Month and day text pass through
        ' unchanged, except in the leap-day case.
        larr_Parts(2) = CStr(CInt(larr_Parts(2)) - 1)
        ' Rejoined with '/', so the month and day keep their input text: 3/15/Y gives 3/15/(Y-1).
        Return String.Join("/", larr_Parts)
    End Function
#End Region

End Class
End Namespace
