' Works out whether a project caps the hours (time) or units (expense) one employee or vendor may
' log against one activity or expense item on a given date, and how much of that cap is already
' used. It tries four EmployeeProjectData lookups in a fixed order: direct employee with direct
' item, direct employee with an item group, an employee group with the direct item, then an
' employee group with an item group. The first lookup whose summed Units is positive wins. Each
' lookup builds SQL text in the literal syntax of the session's data provider, reads the cap and
' its date span, then sums TimeEntry.aHours or ExpenseLog.ELUnits over that span, leaving out the
' entry named by strTEELID. Results come back only through the ByRef arguments.
Imports System.Web

Partial Public Module mdlTimeExpense

    '*******************************************************************************************
    'Page:          Module mdlTimeExpense
    '
    'Description:   This module contains the public functions common to the Time and Expense pages
    '*******************************************************************************************
    Public Sub gp_CheckControlHoursUnits(ByVal session As System.Web.SessionState.HttpSessionState,
                                         ByVal strProjectID As String,
                                         ByVal strEmpVendID As String,
                                         ByVal strID As String,
                                         ByVal IsExpense As Integer,
                                         ByRef HoursUnitsAlreadyLogged As Double,
                                         ByRef ControlHoursUnits As Double,
                                         ByRef ControlHoursUnitsPresent As Boolean,
                                         ByVal strTEELID As String,
                                         ByVal pDate As String)
        ' Any exception is handed to the Catch and the outputs keep whatever values they had
        ' reached, so ControlHoursUnitsPresent is not set on that path. This covers a
        ' NullReferenceException from calling Trim on a Nothing ID, an InvalidCastException from
        ' CDate on text it cannot read, and database errors.
        Try
            Dim strSQLQuery As String
            ' Holds the cap result of the current lookup. It is reassigned for each of the four
            ' lookups, and only row 0 is ever read.
            Dim oRs As DataTable = Nothing
            ' ExpDate and StartDate hold the latest EndDate and earliest StartDate of the matched
            ' cap rows. Together they bound the window in which already logged hours or units are
            ' summed.
            Dim ExpDate As String
            Dim StartDate As String
            ' The summed cap is kept as text. The row value is converted to String on assignment
            ' and back to Double with CDbl.
            Dim Hours As String
            ' Text returned by gf_ExecuteQueryScalar for the consumption sum; an empty string is
            ' read as zero.
            Dim SumHoursUnits As String
            ' EGID, XGID and AGID are taken from the cap row's MAX(...) columns. Each narrows a
            ' consumption query to the members of one employee group, activity group or expense
            ' group.
            Dim EGID As String
            Dim XGID As String
            Dim AGID As String
            ' This check reads the provider from the session passed in, while every later check
            ' reads HttpContext.Current.Session. Both read the gs_DataProvider key and compare it
            ' in upper case with "SQL". For that provider an empty strTEELID is replaced, so the
            ' TEID and ELID exclusion clauses below are always appended. For any other provider an
            ' empty value skips them.
            If session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" AndAlso
                    strTEELID = "" Then
                strTEELID = "00000000-0000-0000-0000-000000000000"
            End If
            ' With no date given, the check runs for today. Today.ToString uses the current
            ' culture and CDate parses it back the same way, so any text a caller passes must also
            ' be readable by CDate under that culture.
            If pDate = "" Then pDate = Today.ToString

            ' Escape quotes in values placed in the SQL text
            If strProjectID IsNot Nothing Then strProjectID = strProjectID.Replace("'", "''")
            If strEmpVendID IsNot Nothing Then strEmpVendID = strEmpVendID.Replace("'", "''")
            If strID IsNot Nothing Then strID = strID.Replace("'", "''")
            If strTEELID IsNot Nothing Then strTEELID = strTEELID.Replace("'", "''")

            ' Tier 1 looks for cap rows set directly for this employee or vendor and this activity
            ' or expense ID. SUM(Units) adds every row valid on pDate, so rows of 40 and 10 give a
            ' cap of 50. MIN and MAX give the widest date span across those rows.
            strSQLQuery = "SELECT SUM(Units) as Hours, Min(StartDate) as mStartDate, " & _
                "Max(EndDate) as mEndDate FROM EmployeeProjectData "
            ' IsExpense is written into the SQL as a bare number. The usage branches below test
            ' for 0 (time) and -1 (expense).
            strSQLQuery = strSQLQuery & "WHERE ((IsExpense=" & IsExpense & ") AND (ProjectID='" & strProjectID.Trim _
                & "') "

            ' For "SQL", dates are quoted as string literals and GUIDs as '{...}' strings.
            ' Otherwise dates are wrapped in # delimiters and GUIDs use the {guid {...}} form. The
            ' same switch repeats before every date or GUID literal in the method.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                ' A cap row applies when pDate falls inside its StartDate-to-EndDate range, with
                ' both ends inclusive. A NULL on either side leaves that side open, so a row with
                ' no dates at all applies on every date.
                strSQLQuery = strSQLQuery & "AND (StartDate <= '" & _
                    MakeUSDATE(CDate(pDate), False) & "' OR StartDate IS NULL) "
                strSQLQuery = strSQLQuery & "AND (EndDate >= '" & _
                    MakeUSDATE(CDate(pDate), False) & "' OR EndDate IS NULL) "
            Else
                strSQLQuery = strSQLQuery & "AND (StartDate <= #" & _
                    MakeUSDATE(CDate(pDate), False) & "# OR StartDate IS NULL) "
                strSQLQuery = strSQLQuery & "AND (EndDate >= #" & _
           MakeUSDATE(CDate(pDate), False) & "# OR EndDate IS NULL) "
            End If

            ' The employee and item filters close the parenthesis opened after WHERE, before
            ' HAVING is added.
            strSQLQuery = strSQLQuery & "AND (EmployeeID='" & strEmpVendID.Trim & _
                "') AND (ID='" & strID.Trim & "')) "
            ' HAVING on aggregates with no GROUP BY drops the single summary row when nothing
            ' matches or the total is not positive. A miss therefore arrives as an empty table,
            ' not as a row of NULLs.
            strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            ' The cap query runs on the OleDbConnection kept in session("cnGlobal"). All four
            ' lookups pass the same argument list.
            oRs = gf_GetDataTable(CType(session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 0, 0, True)
            ' Nothing, or zero rows, means there is no cap at this tier, and control falls through
            ' to the next lookup.
            If Not oRs Is Nothing Then
                If oRs.Rows.Count > 0 Then
                    ' These guards supply defaults for the three aggregates, so the CDbl and CDate
                    ' conversions below never see DBNull.
                    If Not IsDBNull(oRs.Rows(0)("Hours")) Then
                        Hours = oRs.Rows(0)("Hours")
                    Else
                        Hours = "0"
                    End If
                    ' MIN ignores NULL StartDates. When some matched rows have a start date and
                    ' others do not, the window starts at the earliest real date. The wide
                    ' fallback below applies only when none of them has one.
                    If Not IsDBNull(oRs.Rows(0)("mStartDate")) Then
                        StartDate = oRs.Rows(0)("mStartDate")
                    Else
                        ' This lower bound is used when every matched row is open at the start.
                        StartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mEndDate")) Then
                        ExpDate = oRs.Rows(0)("mEndDate")
                    Else
                        ' This upper bound is used when every matched row is open at the end. With
                        ' the start fallback, the window then spans every entry dated between the
                        ' two bounds.
                        ExpDate = "01/01/2090"
                    End If
                    ' A positive total ends the search at this tier. The cap is reported, usage is
                    ' measured over the window, and Exit Sub skips the group tiers even if they
                    ' also hold caps.
                    If CDbl(Hours) > 0 Then
                        ' Control hours exists for project
                        ControlHoursUnitsPresent = True
                        ' Reported cap; 50 in the example above.
                        ControlHoursUnits = CDbl(Hours)
                        ' Determine hours already used
                        If IsExpense = 0 Then ' Time
                            ' Time usage at tier 1 comes from this employee's TimeEntry rows on
                            ' the same project and activity, with TEDate inside the window and
                            ' inclusive at both ends.
                            strSQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry "
                            strSQLQuery = strSQLQuery & "WHERE ((ProjectID='" & strProjectID.Trim & "') " & _
                                "AND (EmployeeID='" & strEmpVendID.Trim & "') "

                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                ' The window comes from the cap rows' dates, not from pDate, so
                                ' entries logged on other days of the cap's span also count.
                                strSQLQuery = strSQLQuery & "AND (TEDate >= '" & _
                                    MakeUSDATE(CDate(StartDate), False) & "') "
                                strSQLQuery = strSQLQuery & "AND (TEDate <= '" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "') "
                            Else
                                strSQLQuery = strSQLQuery & "AND (TEDate >= #" & _
                                    MakeUSDATE(CDate(StartDate), False) & "#) "
                                strSQLQuery = strSQLQuery & "AND (TEDate <= #" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "#) "
                            End If

                            ' TimeEntry.ActivityID is matched against the same strID that was
                            ' compared with EmployeeProjectData.ID in the cap query.
                            strSQLQuery = strSQLQuery & "AND ActivityID='" & strID.Trim & "' "
                            ' This excludes the time entry whose TEID equals strTEELID, so the
                            ' total counts every other matching entry but not that one.
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND TEID <> '{" & strTEELID.Trim & "}' "
                                Else
                                    strSQLQuery = strSQLQuery & "AND TEID <> {guid {" & strTEELID.Trim & "}} "
                                End If
                            End If
                            strSQLQuery = strSQLQuery & ");"
                        Else
                            If IsExpense = -1 Then ' Expense
                                ' Expense usage at tier 1 is ExpenseLog.ELUnits for this employee
                                ' or vendor, project and expense item, dated inside the window.
                                strSQLQuery = "SELECT SUM(ExpenseLog.ELUnits) FROM ExpenseLog "
                                strSQLQuery = strSQLQuery & "WHERE (ProjectID='" & strProjectID.Trim & "' "

                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (ELDate >= '" & _
                                        MakeUSDATE(CDate(StartDate), False) & "') "
                                    strSQLQuery = strSQLQuery & "AND (ELDate <= '" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (ELDate >= #" & _
                                        MakeUSDATE(CDate(StartDate), False) & "#) "
                                    strSQLQuery = strSQLQuery & "AND (ELDate <= #" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "#) "
                                End If

                                ' The two branches differ only in the GUID syntax of the ELID
                                ' exclusion. Each closes the WHERE parenthesis itself.
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND EmployeeID='" & strEmpVendID.Trim & _
                                        "' AND ExpID='" & strID.Trim & "' "
                                    If strTEELID <> "" Then
                                        strSQLQuery = strSQLQuery & "AND ELID <> '{" & strTEELID.Trim & "}' "
                                    End If
                                    strSQLQuery = strSQLQuery & ");"
                                Else
                                    strSQLQuery = strSQLQuery & "AND EmployeeID='" & strEmpVendID.Trim & _
                                        "' AND ExpID='" & strID.Trim & "' "
                                    If strTEELID <> "" Then
                                        strSQLQuery = strSQLQuery & "AND ELID <> {guid {" & strTEELID.Trim & "}}"
                                    End If
                                    strSQLQuery = strSQLQuery & ");"
                                End If
                            End If
                        End If
                        ' Runs whichever usage query was built on the shared session connection.
                        SumHoursUnits = gf_ExecuteQueryScalar(strSQLQuery, session("cnGlobal"))
                        ' Empty text counts as zero; anything else is converted with CDbl. For
                        ' example, a cap of 50 with 32 hours in other entries gives
                        ' ControlHoursUnits 50 and HoursUnitsAlreadyLogged 32.
                        If SumHoursUnits <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(SumHoursUnits)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        ' Returning here keeps a direct cap ahead of any group cap.
                        Exit Sub
                    End If
                End If
            End If
            ' Tier 2 looks for the employee's own cap row whose ID names an activity group
            ' containing strID through ActivityGroupDetail. That row has IsItemGroup nonzero and
            ' IsEmployeeGroup zero.
            If IsExpense = 0 Then ' Time
                strSQLQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                ' MAX(ID) AS AGXGID picks one group ID to scope usage. If several groups
                ' containing the activity match, Hours sums all their caps, but usage is measured
                ' only for the group with the largest ID.
                strSQLQuery = strSQLQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "
                strSQLQuery = strSQLQuery & "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "
                strSQLQuery = strSQLQuery & "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EmployeeID='" & strEmpVendID.Trim & "') "

                ' Same date rule as tier 1, with the columns qualified because of the join.
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If

                ' The flag tests keep tier 1 rows (no group) and employee-group rows out of this
                ' sum.
                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.IsEmployeeGroup = 0) " & _
                    "AND (EmployeeProjectData.IsItemGroup <> 0) AND (ActivityGroupDetail.ActivityID = '" & strID.Trim & "')) "
                strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            Else
                ' This is the expense counterpart of tier 2: the cap row's ID is an expense group
                ' that lists strID in ExpenseGroupDetail. Every nonzero IsExpense reaches this
                ' branch, which filters on IsExpense = -1.
                strSQLQuery = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQLQuery = strSQLQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "
                strSQLQuery = strSQLQuery & "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "
                strSQLQuery = strSQLQuery & "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                strSQLQuery = strSQLQuery & "AND (EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.IsEmployeeGroup = 0) " & _
                    "AND (EmployeeProjectData.IsItemGroup <> 0) AND (ExpenseGroupDetail.ExpID = '" & strID.Trim & "')) "
                strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            End If
            oRs = Nothing
            ' Result handling matches tier 1: defaults for NULL aggregates, and a positive Hours
            ' ends the search.
            oRs = gf_GetDataTable(CType(session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 0, 0, True)
            If Not oRs Is Nothing Then
                If oRs.Rows.Count > 0 Then
                    If Not IsDBNull(oRs.Rows(0)("Hours")) Then
                        Hours = oRs.Rows(0)("Hours")
                    Else
                        Hours = "0"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mStartDate")) Then
                        StartDate = oRs.Rows(0)("mStartDate")
                    Else
                        ' Same open-start fallback as tier 1.
                        StartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mEndDate")) Then
                        ExpDate = oRs.Rows(0)("mEndDate")
                    Else
                        ExpDate = "01/01/2090"
                    End If
                    ' A positive group cap stops the search before the employee-group tiers.
                    If CDbl(Hours) > 0 Then
                        ' Control hours exists for project
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(Hours)
                        ' Determine hours already used
                        If IsExpense = 0 Then ' Time
                            ' AGID is the group chosen by MAX(ID). Appending an empty string turns
                            ' a DBNull into an empty string instead of throwing.
                            AGID = oRs.Rows(0)("AGXGID") & ""
                            ' Group time usage covers every TimeEntry of this employee on the
                            ' project whose activity belongs to group AGID, inside the window.
                            ' Hours on any activity of the group therefore count toward the shared
                            ' cap.
                            strSQLQuery = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                            strSQLQuery = strSQLQuery & "FROM TimeEntry INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                            strSQLQuery = strSQLQuery & "WHERE (ActivityGroupDetail.AGID='" & AGID & "') "

                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate >= '" & _
                                    MakeUSDATE(CDate(StartDate), False) & "') "
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate <= '" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "') "
                            Else
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate >= #" & _
                                    MakeUSDATE(CDate(StartDate), False) & "#) "
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate <= #" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "#) "
                            End If

                            ' This excludes the time entry whose TEID equals strTEELID, as in tier
                            ' 1.
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim & "}') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            ' Unlike tier 1 there is no ActivityID filter, because the group join
                            ' already selects the activities.
                            strSQLQuery = strSQLQuery & "AND (TimeEntry.ProjectID='" & strProjectID.Trim & "') AND (TimeEntry.EmployeeID='" & strEmpVendID.Trim & "');"
                        Else
                            If IsExpense = -1 Then ' Expense
                                ' XGID is the expense group chosen by MAX(ID), read the same way
                                ' as AGID.
                                XGID = oRs.Rows(0)("AGXGID") & ""
                                ' Group expense usage is ExpenseLog units on any expense item of
                                ' group XGID, for this employee or vendor and project, inside the
                                ' window.
                                strSQLQuery = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                                strSQLQuery = strSQLQuery & "FROM ExpenseLog INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                                strSQLQuery = strSQLQuery & "WHERE ((ExpenseGroupDetail.XGID='" & XGID & "') "

                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate >= '" & _
                                        MakeUSDATE(CDate(StartDate), False) & "') "
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate <= '" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate >= #" & _
                                        MakeUSDATE(CDate(StartDate), False) & "#) "
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate <= #" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "#) "
                                End If

                                ' This excludes the expense log entry whose ELID equals strTEELID.
                                If strTEELID <> "" Then
                                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                        strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim & "}') "
                                    Else
                                        strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                                    End If
                                End If

                                strSQLQuery = strSQLQuery & "AND (ExpenseLog.ProjectID='" & strProjectID.Trim & "') AND (ExpenseLog.EmployeeID='" & strEmpVendID.Trim & "'));"
                            End If
                        End If
                        ' Same conversion as tier 1: empty text gives zero.
                        SumHoursUnits = gf_ExecuteQueryScalar(strSQLQuery, session("cnGlobal"))
                        If SumHoursUnits <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(SumHoursUnits)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        Exit Sub
                    End If
                End If
            End If
            ' Tier 3 looks for a cap set for an employee group that has strEmpVendID as a member,
            ' on the item strID itself. Here EmployeeProjectData.EmployeeID holds the group ID,
            ' matched to EmployeeGroupDetail.EGID. The member check uses
            ' EmployeeGroupDetail.EmployeeID.
            If IsExpense = 0 Then ' Time
                strSQLQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                ' MAX(EmployeeID) AS EGID picks one group to scope usage when the member belongs
                ' to several capped groups.
                strSQLQuery = strSQLQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "
                strSQLQuery = strSQLQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "
                strSQLQuery = strSQLQuery & "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                strSQLQuery = strSQLQuery & "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "

                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If

                ' IsEmployeeGroup nonzero with IsItemGroup zero keeps only group-employee,
                ' single-item rows, so rows matched by tiers 1 and 2 are not summed again.
                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) " & _
                    "AND (EmployeeProjectData.IsItemGroup = 0) AND (EmployeeProjectData.ID = '" & strID.Trim & "')) "
                strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            Else
                ' Expense form of tier 3, with the same joins and flag tests.
                strSQLQuery = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQLQuery = strSQLQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "
                strSQLQuery = strSQLQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "
                strSQLQuery = strSQLQuery & "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                strSQLQuery = strSQLQuery & "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "

                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If

                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) " & _
                    "AND (EmployeeProjectData.IsItemGroup = 0) AND (EmployeeProjectData.ID = '" & strID.Trim & "')) "
                strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            End If
            oRs = Nothing
            ' Result handling repeats the pattern of the earlier tiers.
            oRs = gf_GetDataTable(CType(session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 0, 0, True)
            If Not oRs Is Nothing Then
                If oRs.Rows.Count > 0 Then
                    If Not IsDBNull(oRs.Rows(0)("Hours")) Then
                        Hours = oRs.Rows(0)("Hours")
                    Else
                        Hours = "0"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mStartDate")) Then
                        StartDate = oRs.Rows(0)("mStartDate")
                    Else
                        StartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mEndDate")) Then
                        ExpDate = oRs.Rows(0)("mEndDate")
                    Else
                        ExpDate = "01/01/2090"
                    End If
                    ' A positive cap here is shared by the whole employee group.
                    If CDbl(Hours) > 0 Then
                        ' Control hours exists for project
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(Hours)
                        ' Determine hours already used
                        If IsExpense = 0 Then ' Time
                            ' EGID names the employee group whose members' entries are summed.
                            EGID = oRs.Rows(0)("EGID") & ""
                            ' Group time usage covers TimeEntry rows of every member of group EGID
                            ' on this project and activity. One member's check therefore includes
                            ' hours logged by the other members.
                            strSQLQuery = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                            strSQLQuery = strSQLQuery & "FROM TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID "
                            strSQLQuery = strSQLQuery & "WHERE (EmployeeGroupDetail.EGID='" & EGID & "') "

                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate >= '" & _
                                    MakeUSDATE(CDate(StartDate), False) & "') "
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate <= '" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "') "
                            Else
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate >= #" & _
                                    MakeUSDATE(CDate(StartDate), False) & "#) "
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate <= #" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "#) "
                            End If

                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim & "}') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If

                            ' Project and activity filters finish the query; the employee side
                            ' comes from the group join, not from strEmpVendID.
                            strSQLQuery = strSQLQuery & "AND (TimeEntry.ProjectID='" & strProjectID.Trim & "') AND (TimeEntry.ActivityID='" & strID.Trim & "');"
                        Else
                            If IsExpense = -1 Then ' Expense
                                EGID = oRs.Rows(0)("EGID") & ""
                                ' Expense usage is ExpenseLog units of every member of group EGID
                                ' on this project and expense item, inside the window.
                                strSQLQuery = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                                strSQLQuery = strSQLQuery & "FROM ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID "
                                strSQLQuery = strSQLQuery & "WHERE ((EmployeeGroupDetail.EGID='" & EGID & "') "

                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate >= '" & _
                                        MakeUSDATE(CDate(StartDate), False) & "') "
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate <= '" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate >= #" & _
                                        MakeUSDATE(CDate(StartDate), False) & "#) "
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate <= #" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "#) "
                                End If

                                If strTEELID <> "" Then
                                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                        strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim & "}') "
                                    Else
                                        strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                                    End If
                                End If

                                ' The expense item is fixed to strID, and the members come from
                                ' the group join.
                                strSQLQuery = strSQLQuery & "AND (ExpenseLog.ProjectID='" & strProjectID.Trim & "') AND (ExpenseLog.ExpID ='" & strID.Trim & "'));"
                            End If
                        End If
                        SumHoursUnits = gf_ExecuteQueryScalar(strSQLQuery, session("cnGlobal"))
                        If SumHoursUnits <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(SumHoursUnits)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        Exit Sub
                    End If
                End If
            End If
            ' Tier 4 looks for a cap set for an employee group containing this employee together
            ' with an activity group containing strID. The first join is parenthesised so that a
            ' second INNER JOIN can follow in the same FROM clause.
            If IsExpense = 0 Then ' Time
                strSQLQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                ' EGID and AGXGID each take the maximum ID across matched rows, so usage is
                ' measured for one employee group and one item group.
                strSQLQuery = strSQLQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "
                strSQLQuery = strSQLQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                strSQLQuery = strSQLQuery & "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "
                strSQLQuery = strSQLQuery & "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                strSQLQuery = strSQLQuery & "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "

                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If

                ' Both flags must be nonzero: only rows whose EmployeeID is a group and whose ID
                ' is an activity group.
                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) " & _
                    "AND (EmployeeProjectData.IsItemGroup <> 0) AND (ActivityGroupDetail.ActivityID = '" & strID.Trim & "')) "
                strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            Else
                ' Expense form of tier 4, joining ExpenseGroupDetail in place of
                ' ActivityGroupDetail.
                strSQLQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQLQuery = strSQLQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "
                strSQLQuery = strSQLQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                strSQLQuery = strSQLQuery & "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "
                strSQLQuery = strSQLQuery & "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                strSQLQuery = strSQLQuery & "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "

                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                        MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                        MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If

                ' The expense branch compares both flags with -1 rather than testing for nonzero,
                ' so only rows storing exactly -1 match.
                strSQLQuery = strSQLQuery & "AND (EmployeeProjectData.IsEmployeeGroup = -1) " & _
                    "AND (EmployeeProjectData.IsItemGroup = -1) AND (ExpenseGroupDetail.ExpID = '" & strID.Trim & "')) "
                strSQLQuery = strSQLQuery & "HAVING (Sum(Units) > 0);"
            End If
            oRs = Nothing
            ' Last lookup. If it misses, the method falls through to report that no cap is
            ' present.
            oRs = gf_GetDataTable(CType(session("cnGlobal"), OleDbConnection), strSQLQuery, 0, 0, 0, True)
            If Not oRs Is Nothing Then
                If oRs.Rows.Count > 0 Then
                    If Not IsDBNull(oRs.Rows(0)("Hours")) Then
                        Hours = oRs.Rows(0)("Hours")
                    Else
                        Hours = "0"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mStartDate")) Then
                        StartDate = oRs.Rows(0)("mStartDate")
                    Else
                        StartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(oRs.Rows(0)("mEndDate")) Then
                        ExpDate = oRs.Rows(0)("mEndDate")
                    Else
                        ExpDate = "01/01/2090"
                    End If
                    ' A positive total here is a cap shared by a group of employees across a group
                    ' of items.
                    If CDbl(Hours) > 0 Then
                        ' Control hours exists for project
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(Hours)
                        ' Determine hours already used
                        If IsExpense = 0 Then ' Time
                            ' EGID and AGID are read as text, with DBNull becoming an empty
                            ' string.
                            EGID = oRs.Rows(0)("EGID") & ""
                            AGID = oRs.Rows(0)("AGXGID") & ""
                            ' Usage counts time entries by any member of group EGID on any
                            ' activity of group AGID, on this project, inside the window.
                            strSQLQuery = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                            strSQLQuery = strSQLQuery & "FROM (TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                            strSQLQuery = strSQLQuery & "INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                            strSQLQuery = strSQLQuery & "WHERE (EmployeeGroupDetail.EGID='" & EGID & "') "
                            strSQLQuery = strSQLQuery & "AND (ActivityGroupDetail.AGID='" & AGID & "') "

                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate >= '" & _
                                    MakeUSDATE(CDate(StartDate), False) & "') "
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate <= '" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "') "
                            Else
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate >= #" & _
                                    MakeUSDATE(CDate(StartDate), False) & "#) "
                                strSQLQuery = strSQLQuery & "AND (TimeEntry.TEDate <= #" & _
                                    MakeUSDATE(CDate(ExpDate), False) & "#) "
                            End If

                            ' This excludes the time entry whose TEID equals strTEELID.
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim & "}') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If

                            ' Only the project filter remains; the employee and the activity are
                            ' both fixed by the two group joins.
                            strSQLQuery = strSQLQuery & "AND (TimeEntry.ProjectID='" & strProjectID.Trim & "');"
                        Else
                            If IsExpense = -1 Then ' Expense
                                ' EGID and XGID select the employee group and the expense group.
                                EGID = oRs.Rows(0)("EGID") & ""
                                XGID = oRs.Rows(0)("AGXGID") & ""
                                ' Usage counts expense log units by any member of group EGID on
                                ' any item of group XGID, on this project, inside the window.
                                strSQLQuery = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                                strSQLQuery = strSQLQuery & "FROM (ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                                strSQLQuery = strSQLQuery & "INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                                strSQLQuery = strSQLQuery & "WHERE ((EmployeeGroupDetail.EGID='" & EGID & "') "
                                strSQLQuery = strSQLQuery & "AND (ExpenseGroupDetail.XGID='" & XGID & "') "

                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate >= '" & _
                                        MakeUSDATE(CDate(StartDate), False) & "') "
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate <= '" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "') "
                                Else
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate >= #" & _
                                        MakeUSDATE(CDate(StartDate), False) & "#) "
                                    strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELDate <= #" & _
                                        MakeUSDATE(CDate(ExpDate), False) & "#) "
                                End If

                                ' This excludes the expense log entry whose ELID equals strTEELID.
                                If strTEELID <> "" Then
                                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                        strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim & "}') "
                                    Else
                                        strSQLQuery = strSQLQuery & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                                    End If
                                End If

                                ' The project filter closes both parentheses opened after WHERE.
                                strSQLQuery = strSQLQuery & "AND (ExpenseLog.ProjectID='" & strProjectID.Trim & "'));"
                            End If
                        End If
                        ' Same conversion as the earlier tiers: empty text gives zero.
                        SumHoursUnits = gf_ExecuteQueryScalar(strSQLQuery, session("cnGlobal"))
                        If SumHoursUnits <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(SumHoursUnits)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        Exit Sub
                    End If
                End If
            End If
            ' Reached only when all four lookups return no row or a non-positive total.
            ' ControlHoursUnits and HoursUnitsAlreadyLogged are left as the caller passed them.
            ControlHoursUnitsPresent = False
        Catch ex As Exception
            ' gp_ExceptionHandler receives the exception with False and an empty string as its
            ' other arguments.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
End Module
