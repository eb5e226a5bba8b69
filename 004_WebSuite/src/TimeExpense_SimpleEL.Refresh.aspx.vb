' Rebuilds the weekly simple expense-log grid for one employee. It labels seven day columns from
' the week's start date, queries that week's ExpenseLog entries, and pivots them into one grid row
' per project, expense item and description, with per-day units, amounts, IDs and flags in columns
' suffixed 0 to 6. Per-day and weekly footer totals are gathered during the same pass. When the
' grid has fewer rows than the session's autofill count, it adds the employee's recent
' combinations from the past twelve months or blank rows, then binds the table. The week's WHERE
' clause is kept in Session and reused for the billable, non-billable, cost and unit summary
' labels, and a new edit key is issued.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Math

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

    ''' <summary>
    ''' Reads the date text box, the employee in txtEmpProj and several Session settings. Writes to
    ''' the shared dtNew table, the grid's headers and footers, the Session keys ELST_Where,
    ''' ELST_ProjMngr, ItemID and SessionEditKey, and the summary labels. The grid needs at least 19
    ''' columns, since indexes 4 to 18 are written.
    ''' </summary>
    Private Sub fp_Refresh()
        Dim drNew As DataRow
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim l_sSQL As String
        Dim ls_StartDate As String
        Dim ls_Filter As String
        Dim l_dtStartDate As Date
        Dim l_iTmp As Integer
        Dim l_iöCounter As Integer
        Dim ls_Value As String
        Dim ls_Units As String
        Dim ls_GrpFld As String
        Dim dtprojects() As DataRow
        Dim drNewAssigned As DataRow
        Dim drCurr As DataRow
        Dim ioCount As Integer
        Dim ls_WhereClause As String = ""
        Dim ls_Date As String = ""
        Dim ls_ProjectID As String = ""

        ' Autofill target row count; it is changed and read only in the autofill branch that runs
        ' when rows already exist, while the padding loops read the Session value directly.
        Dim maxrowcount As Int16 = CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Int16)

        ' An empty or unparsable date falls back to today, so the conversions to DateTime below
        ' always receive a date string; the result of the conversion call inside this block is not
        ' used.
        If txtSimpleELDate.Text.Trim = "" OrElse IsDate(txtSimpleELDate.Text.Trim) = False Then
            txtSimpleELDate.Text = Today
            gf_ConvertDateToString(Today.Day, Today.Month, Today.Year)
        End If
        txtBufferState.Value = "0"

        ' txtEmpProj holds the employee ID here: the same text is matched against
        ' ExpenseLog.EmployeeID below, and this variable only passes it on to GetDateFilter.
        ls_ProjectID = txtEmpProj.Text

        ' The date is split into day, month and year and reformatted by gf_ConvertDateToString;
        ' the result anchors both the week filter and the twelve-month autofill window.
        ls_Date = gf_ConvertDateToString(CType(txtSimpleELDate.Text, DateTime).Day, CType(txtSimpleELDate.Text, DateTime).Month, CType(txtSimpleELDate.Text, DateTime).Year)
        ls_StartDate = ""
        Dim ls_StartDateSaturday As String = ""
        ' GetDateFilter returns the WHERE fragment for the selected week; ls_StartDate is tested
        ' afterwards, and the header loop runs only when it comes back non-empty.
        ls_WhereClause = GetDateFilter(ls_ProjectID, ls_Date, False, ls_StartDate, ls_StartDateSaturday)
        Try
            ' Any exception while labelling headers is swallowed by the empty Catch, so headers
            ' not yet reached keep their old text and the refresh continues.
            If Not ls_StartDate = "" Then
                l_dtStartDate = ls_StartDate
                l_iöCounter = 0
                l_iTmp = 0

                ' Seven passes: l_iTmp steps 0, 2, ..., 12 to address the column pairs 4/5 through
                ' 16/17, while l_iöCounter steps 0 to 6 as the day offset from the start date.
                ' Example: the fourth pass has l_iTmp = 6 and offset 3, so it labels columns 10
                ' and 11 with the start date plus three days.
                Do Until l_iTmp > 12
                    ' The header is the short day name, a line break, then the day of the month;
                    ' the second column of the pair copies the same text.
                    gridELSimple.Columns(l_iTmp + 4).HeaderText = Format(DateAdd(DateInterval.Day, l_iöCounter, l_dtStartDate), "ddd") & "<BR>" & DateAdd(DateInterval.Day, l_iöCounter, l_dtStartDate).Day
                    gridELSimple.Columns(l_iTmp + 5).HeaderText = gridELSimple.Columns(l_iTmp + 4).HeaderText
                    ' Weekend days get red headers on both columns of their pair. The unit-column
                    ' index of Saturday and of Sunday is kept in ViewState so it persists across
                    ' postbacks.
                    If (DateAdd(DateInterval.Day, l_iöCounter, l_dtStartDate)).DayOfWeek = DayOfWeek.Saturday Or (DateAdd(DateInterval.Day, l_iöCounter, l_dtStartDate)).DayOfWeek = DayOfWeek.Sunday Then
                        gridELSimple.Columns(l_iTmp + 4).HeaderStyle.ForeColor = Color.Firebrick
                        gridELSimple.Columns(l_iTmp + 5).HeaderStyle.ForeColor = Color.Firebrick
                        If (DateAdd(DateInterval.Day, l_iöCounter, l_dtStartDate)).DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = l_iTmp + 4
                        Else
                            ViewState("tempSunday") = l_iTmp + 4
                        End If

                    Else
                        ' Weekdays are reset to Color.Empty so a column that held a weekend in
                        ' another week's layout loses the red colour.
                        gridELSimple.Columns(l_iTmp + 4).HeaderStyle.ForeColor = Color.Empty
                        gridELSimple.Columns(l_iTmp + 5).HeaderStyle.ForeColor = Color.Empty
                    End If
                    l_iöCounter = l_iöCounter + 1
                    l_iTmp = l_iTmp + 2
                Loop
            End If
        Catch ex As Exception

        End Try

        '************************************************************************************'
        '************************* Start Defining Query *************************************'
        '************************************************************************************'

        ls_Filter = ""
        'No join with the 'ExpenseLogBill' table here: records with more than one line in
        'that table would be duplicated and lines would get doubled on this grid.
        ls_Filter = "SELECT ExpenseLog.ProjectID + ExpID + ELDescription AS GrpFld, ExpenseLog.ELDate, "
        ' GrpFld concatenates project, expense item and description. The ORDER BY below sorts on
        ' the same three fields and then the date, and the pivot loop relies on this to receive
        ' each combination's entries one after another.
        ls_Filter &= "ExpenseLog.ProjectID, Project.ProjectName As ProjectName, ExpenseLog.ExpID, ExpenseLog.ELDescription, "
        ls_Filter &= "ExpenseLog.ELID, ExpenseLog.ELUnits, ExpenseLog.ELCost, ExpenseLog.ELBillable, "
        ls_Filter &= "ExpenseLog.ELBilled, ExpenseLog.ELPosted, ExpenseLog.ELMemo,"
        ls_Filter &= "Project.IncomeAccountID,Project.ExpenseAccountID,Project.ClassID, "
        ls_Filter &= "ExpenseLog.ApprovalStatus AS ApprovalStatus, ExpenseLog.HasLinkedFiles, "
        ' ELMoreOptions is built in the provider's dialect. Jet uses IIF and & concatenation and
        ' may refer to the [PurchaseTaxFlag] alias within the same SELECT; the other branch uses
        ' CAST, CASE and +. Both produce eight pipe-separated fields: Reimbursable, ELPaid,
        ' ELxtra, ApprovalStatus, ELBillable, ELBilled, the tax flag ('-1' when PurchaseTaxRate is
        ' non-zero, else '0') and the tax rate.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            ls_Filter &= " ExpenseLog.PurchaseTaxRate, IIF( ExpenseLog.PurchaseTaxRate <> 0,'-1','0') AS  [PurchaseTaxFlag],"
            ls_Filter &= " ExpenseLog.Reimbursable & '|'& ExpenseLog.ELPaid & '|' & ExpenseLog.ELxtra & '|' & "
            ls_Filter &= " ExpenseLog.ApprovalStatus & '|'& ExpenseLog.ELBillable & '|'& ExpenseLog.ELBilled & '|'& "
            ls_Filter &= " [PurchaseTaxFlag] & '|'& IIF(isnull(PurchaseTaxRate),'0',PurchaseTaxRate)  AS ELMoreOptions "

        Else
            ' ISNULL substitutes 'N' for a missing ELBilled and '0' for a missing tax rate,
            ' because concatenating a NULL with + would turn the whole string into NULL.
            ls_Filter &= " ExpenseLog.PurchaseTaxRate,"
            ls_Filter &= " cast(ExpenseLog.Reimbursable as varchar) + '|' + cast(ExpenseLog.ELPaid as varchar) + '|' + cast(ExpenseLog.ELxtra as varchar) + '|' + "
            ls_Filter &= " cast(ExpenseLog.ApprovalStatus as varchar)  + '|' + cast(ExpenseLog.ELBillable as varchar) + '|' + cast(isnull(ExpenseLog.ELBilled,'N') as varchar) "
            ls_Filter &= " + '|' + CASE WHEN ExpenseLog.PurchaseTaxRate <> 0 THEN '-1' ELSE '0' END + '|' + cast(isnull(ExpenseLog.PurchaseTaxRate,'0') as varchar)  AS ELMoreOptions "
        End If
        ' The LEFT JOIN keeps expense entries that have no matching project row; their project
        ' columns come back as NULL.
        ls_Filter &= " FROM ExpenseLog LEFT JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "
        ls_Filter &= " WHERE " & ls_WhereClause & " "

        ' Restricts rows to the employee in txtEmpProj, doubling single quotes so the value stays
        ' inside its literal. It then appends whatever approval-status condition
        ' gf_ApplyApprovalFiltersEL builds from the filter dropdown.
        l_sSQL = ls_Filter & "AND (ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') " & gf_ApplyApprovalFiltersEL(ddApplyFilters) & " "

        'If "Project Manager only" is ON, the user has to be the employee of the entry or the PROJECT MANAGER of this project.
        If Session("gi_ELAllow_RUD_ProjMgrOnly").ToString() Then
            ' The Session flag string is turned into a Boolean by the If test, so it must read as
            ' True, False or a number.
            l_sSQL &= " AND (ExpenseLog.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "' OR Project.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "') "
        End If

        ' ELDate is the last sort key, so the entries of one combination arrive in date order
        ' within their group.
        l_sSQL &= "ORDER BY ExpenseLog.ProjectID, ExpID, ELDescription, ExpenseLog.ELDate;"

        ' The summary queries at the end reuse this week-and-employee clause from Session; it
        ' leaves out the approval filter and the manager condition.
        Session("ELST_Where") = "WHERE " & ls_WhereClause & " AND (ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "
        Session("ItemID") = txtEmpProj.Text
        dt = New DataTable
        dt.BeginLoadData()
        ' The query result replaces dt. EndLoadData runs only when a table came back, and a
        ' Nothing result skips the whole grid build below.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sSQL, 0, 1000, CType(Session("MaximumRecords"), Integer), True)
        If Not dt Is Nothing Then dt.EndLoadData()

        ' strDate starts at a sentinel earlier than any entry. strGrpFld starts empty, and a key
        ' always contains two pipes, so the first entry always opens a new grid row.
        Dim strDate As String = "01/01/1920"
        Dim strGrpFld As String = ""
        Dim ls_strDate As String = ""
        ls_GrpFld = ""
        drNew = Nothing
        Dim ls_strDateSaturday As String = ""
        ' Running per-day totals, indexed 0 to 6 like the column suffixes: H holds units and A
        ' holds units times cost.
        Dim dblExpenseH() As Double
        Dim dblExpenseA() As Double
        ReDim dblExpenseH(6)
        ReDim dblExpenseA(6)
        dt2 = New DataTable
        '*******************************************************************
        ' Populate DataTable structure
        '*******************************************************************
        If dtNew IsNot Nothing AndAlso dtNew.Rows.Count > 0 Then
            ' dtNew is shared page state; clearing it drops the rows from the previous refresh but
            ' keeps its columns for NewRow.
            dtNew.Clear()
        End If
        If Not dt Is Nothing Then

            For ioCount = 0 To dt.Rows.Count - 1

                ls_strDate = dt.Rows(ioCount).Item("ELDate") & ""
                ' Grouping key with pipes between its parts; it is built separately from the
                ' query's GrpFld column.
                ls_GrpFld = dt.Rows(ioCount).Item("ProjectID") & "|" & dt.Rows(ioCount).Item("ExpID") & "|" & dt.Rows(ioCount).Item("ELDescription")

                ' An entry joins the current grid row only if it has the same key and a later date
                ' than the last entry placed there. A second entry for the same combination on the
                ' same day fails the date test and starts a new grid row, because each row holds
                ' at most one entry per day slot.
                If ls_GrpFld = strGrpFld And CDate(ls_strDate) > CDate(strDate) Then
                    ' RowTotal adds up ELUnits and RowTotalCost adds up ELCost for every entry
                    ' merged into the row.
                    drNew.Item("RowTotal") = CDec(drNew.Item("RowTotal")) + dt.Rows(ioCount).Item("ELUnits")
                    drNew.Item("RowTotalCost") = CDec(drNew.Item("RowTotalCost")) + dt.Rows(ioCount).Item("ELCost")
                    ' Day slot = DayOfWeek (Sunday = 0) minus Session FirstDayOfWeek plus 1, with
                    ' 7 added when the result is negative. Example: with FirstDayOfWeek = 2, a
                    ' Monday gives 1 - 2 + 1 = 0, and a Sunday gives -1, which wraps to 6. The
                    ' string result serves as both the column-name suffix and the array index.
                    ls_strDateSaturday = (CType(dt.Rows(ioCount).Item("ELDate"), Date).DayOfWeek) - CType(Session("FirstDayOfWeek"), Integer) + 1
                    If ls_strDateSaturday < 0 Then
                        ls_strDateSaturday = ls_strDateSaturday + 7
                    End If

                    ' H<slot> holds the day's units and A<slot> the day's amount, ELCost times
                    ' ELUnits; for example, 3 units at 12.50 give A = 37.5.
                    drNew.Item("H" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELUnits")

                    drNew.Item("A" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELCost") * dt.Rows(ioCount).Item("ELUnits")
                    drNew.Item("ELID" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELID")
                    drNew.Item("ELBillable" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELBillable")
                    drNew.Item("ELBilled" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELBilled")
                    drNew.Item("ELPosted" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELPosted")
                    drNew.Item("HasLinkedFiles" & ls_strDateSaturday) = dt.Rows(ioCount).Item("HasLinkedFiles")
                    ' Memo text is converted by CRTF2Text; a NULL memo becomes an empty string.
                    If Not IsDBNull(dt.Rows(ioCount).Item("ELMemo")) Then
                        drNew.Item("ELMemo" & ls_strDateSaturday) = CRTF2Text(dt.Rows(ioCount).Item("ELMemo"))
                    Else
                        drNew.Item("ELMemo" & ls_strDateSaturday) = ""
                    End If
                    ' Moving strDate forward here is what lets the next entry of this combination
                    ' pass the later-date test.
                    strDate = dt.Rows(ioCount).Item("ELDate") & ""
                    strGrpFld = ls_GrpFld
                    ' The footer totals count every entry, whichever grid row it lands in.
                    dblExpenseH(ls_strDateSaturday) += dt.Rows(ioCount).Item("ELUnits")
                    dblExpenseA(ls_strDateSaturday) += (dt.Rows(ioCount).Item("ELCost") * dt.Rows(ioCount).Item("ELUnits"))
                    drNew.Item("ApprovalStatus" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ApprovalStatus")
                    drNew.Item("ELMoreOptions" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELMoreOptions")

                    ' A row is normally added to dtNew when the next row starts; the final entry
                    ' has no successor, so its row is added here.
                    If ioCount = dt.Rows.Count - 1 Then

                        dtNew.Rows.Add(drNew)
                    End If

                Else
                    ' Closes the previous grid row before starting a new one; drNew is Nothing
                    ' only for the first entry.
                    If Not drNew Is Nothing Then
                        'Avoids a blank line at the end when the same ID has more than one line.
                        dtNew.Rows.Add(drNew)
                    End If
                    ' NewRow gives the row dtNew's schema, but the row stays detached until
                    ' Rows.Add.
                    drNew = dtNew.NewRow

                    strDate = dt.Rows(ioCount).Item("ELDate") & ""
                    strGrpFld = ls_GrpFld


                    ' Identity and account columns are set once per grid row, from its first
                    ' entry; & "" turns NULLs from the left-joined project into empty strings.
                    drNew.Item("ProjectID") = dt.Rows(ioCount).Item("ProjectID") & ""
                    drNew.Item("ProjectName") = dt.Rows(ioCount).Item("ProjectName") & ""
                    drNew.Item("ExpID") = dt.Rows(ioCount).Item("ExpID") & ""
                    drNew.Item("ELDescription") = dt.Rows(ioCount).Item("ELDescription") & ""
                    drNew.Item("IncomeAccountID") = dt.Rows(ioCount).Item("IncomeAccountID") & ""
                    drNew.Item("ExpenseAccountID") = dt.Rows(ioCount).Item("ExpenseAccountID") & ""
                    drNew.Item("ClassID") = dt.Rows(ioCount).Item("ClassID").ToString()
                    ' The totals start as strings holding the first entry's units and cost; the
                    ' merge branch converts them back with CDec before adding.
                    drNew.Item("RowTotal") = dt.Rows(ioCount).Item("ELUnits") & ""
                    drNew.Item("RowTotalCost") = dt.Rows(ioCount).Item("ELCost") & ""
                    ' Same day-slot rule as in the merge branch.
                    ls_strDateSaturday = (CType(dt.Rows(ioCount).Item("ELDate"), Date).DayOfWeek) - CType(Session("FirstDayOfWeek"), Integer) + 1
                    If ls_strDateSaturday < 0 Then
                        ls_strDateSaturday = ls_strDateSaturday + 7
                    End If

                    drNew.Item("H" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELUnits")

                    drNew.Item("A" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELCost") * dt.Rows(ioCount).Item("ELUnits")
                    drNew.Item("ELID" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELID")
                    drNew.Item("ELBillable" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELBillable")
                    drNew.Item("ELBilled" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELBilled")
                    drNew.Item("ELPosted" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELPosted")
                    drNew.Item("HasLinkedFiles" & ls_strDateSaturday) = dt.Rows(ioCount).Item("HasLinkedFiles")
                    If Not IsDBNull(dt.Rows(ioCount).Item("ELMemo")) Then
                        drNew.Item("ELMemo" & ls_strDateSaturday) = CRTF2Text(dt.Rows(ioCount).Item("ELMemo"))
                    Else
                        drNew.Item("ELMemo" & ls_strDateSaturday) = ""
                    End If
                    dblExpenseH(ls_strDateSaturday) += dt.Rows(ioCount).Item("ELUnits")
                    dblExpenseA(ls_strDateSaturday) += (dt.Rows(ioCount).Item("ELCost") * dt.Rows(ioCount).Item("ELUnits"))
                    drNew.Item("ApprovalStatus" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ApprovalStatus")
                    drNew.Item("ELMoreOptions" & ls_strDateSaturday) = dt.Rows(ioCount).Item("ELMoreOptions")

                    ' Same end-of-data addition as in the merge branch.
                    If ioCount = dt.Rows.Count - 1 Then
                        dtNew.Rows.Add(drNew)
                    End If

                End If
            Next
            ' Footer pass: l_iöCounter steps 0, 2, ..., 12 over the column pairs 4/5 to 16/17,
            ' while l_iTmp runs 0 to 6 over the day totals. The format drops trailing zeros, so
            ' 37.50 shows as 37.5.
            l_iTmp = 0
            l_iöCounter = 0
            Dim dblAmount As Double = 0.0
            Dim dblAmountWeek As Double = 0.0
            Do While l_iöCounter <= 12
                gridELSimple.Columns(l_iöCounter + 4).FooterText = Format(dblExpenseH(l_iTmp), "###0.##")
                gridELSimple.Columns(l_iöCounter + 5).FooterText = Format(dblExpenseA(l_iTmp), "###0.##")

                dblAmount += dblExpenseH(l_iTmp)
                dblAmountWeek += dblExpenseA(l_iTmp)
                l_iTmp += 1
                l_iöCounter += 2
            Loop
            ' Column 18 shows the week's grand total of units or of amounts, depending on the
            ' optUnits option.
            If optUnits.Checked Then
                gridELSimple.Columns(18).FooterText = Format(dblAmount, "###0.00")
            Else
                gridELSimple.Columns(18).FooterText = Format(dblAmountWeek, "###0.00")
            End If


            ' iRowCount is the number of grid rows built from this week's entries.
            Dim iRowCount As Integer
            If dt Is Nothing Then
                iRowCount = 0
            Else
                iRowCount = dtNew.Rows.Count
            End If

            ' Autofill applies only when the week has fewer grid rows than
            ' AUTOFILL_SIMPLE_ROWCOUNT. The look-back window runs from the selected date minus
            ' twelve months to the selected date minus one day.
            If iRowCount < CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Integer) Then
                Dim ldtStart As Date = DateAdd(DateInterval.Month, -12, CType(ls_Date, DateTime))
                Dim ldtEnd As Date = DateAdd(DateInterval.Day, -1, CType(ls_Date, DateTime))

                ' When rows already exist, last-entry autofill adds recent combinations not yet on
                ' the grid; when that option is off, blank rows pad the grid.
                If CType(iRowCount, Integer) > 0 Then

                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        'The 'Last entry' loads the previous entries with the same 'ProjectID - ExpId - Expense Desc' combination

                        l_sSQL = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        ' Groups the employee's entries by the concatenated key and keeps the TOP
                        ' N groups by latest date, where N is the autofill count. MAX picks one
                        ' value per column for each group, because only the concatenation is
                        ' grouped.
                        l_sSQL &= " Max(Project.ProjectName) as MaxofProjectName, Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription "
                        l_sSQL &= ", MAX(ExpenseLog.ELDate) AS MaxOfELDate"
                        ' On SQL the account and class IDs are converted to VARCHAR(40) before MAX
                        ' is applied.
                        If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                            l_sSQL &= ",Max(CONVERT(VARCHAR(40),Project.IncomeAccountID)) As MaxIncomeAccountID, Max(CONVERT(VARCHAR(40),Project.ExpenseAccountID)) As MaxExpenseAccountID"
                            l_sSQL &= ",Max(CONVERT(VARCHAR(40),Project.ClassID)) As MaxClassID "
                        Else
                            l_sSQL &= ",Max(Project.IncomeAccountID) As MaxIncomeAccountID ,Max(Project.ExpenseAccountID) As MaxExpenseAccountID,Max(Project.ClassID) As MaxClassID "
                        End If

                        l_sSQL &= " FROM (ExpenseLog"
                        l_sSQL &= " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        l_sSQL &= " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"

                        l_sSQL &= " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        ' Only expense items not marked inactive and projects with status 'Active'
                        ' are offered; the INNER JOINs also drop entries whose item or project row
                        ' is missing.
                        l_sSQL &= " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"
                        If Session("gi_ELAllow_RUD_ProjMgrOnly").ToString() Then
                            l_sSQL &= " AND (ExpenseLog.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "' OR Project.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "') "
                        End If
                        ' Date literals use single quotes for SQL and # delimiters for Jet, with
                        ' MakeUSDATE formatting both bounds.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            l_sSQL &= " AND (ExpenseLog.ELDate BETWEEN '" & MakeUSDATE(ldtStart) & "' AND '" & MakeUSDATE(ldtEnd) & "')"
                        Else
                            l_sSQL &= " AND (ExpenseLog.ELDate BETWEEN #" & MakeUSDATE(ldtStart) & "# AND #" & MakeUSDATE(ldtEnd) & "#)"
                        End If
                        l_sSQL &= " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        l_sSQL &= " ORDER BY MAX(ExpenseLog.ELDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dt.BeginLoadData()
                        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sSQL, 0, 1000, CType(Session("MaximumRecords"), Integer), True)
                        If Not dt Is Nothing Then dt.EndLoadData()

                        ' Each recent combination that passes IsExpenseIDValid and
                        ' IsProjectIDValid is added, unless dtNew already has a row with the same
                        ' project, expense item and cleaned description.
                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                maxrowcount = maxrowcount - dt.Rows.Count - 1
                                For ioCount = 0 To dt.Rows.Count - 1

                                    drNew = dtNew.NewRow
                                    drNew.Item("ProjectID") = dt.Rows(ioCount).Item("MaxofProjectID") & ""
                                    drNew.Item("ProjectName") = dt.Rows(ioCount).Item("MaxofProjectName") & ""
                                    drNew.Item("ExpID") = dt.Rows(ioCount).Item("MaxofExpID") & ""
                                    drNew.Item("ELDescription") = dt.Rows(ioCount).Item("MaxofELDescription") & ""
                                    drNew.Item("IncomeAccountID") = dt.Rows(ioCount).Item("MaxIncomeAccountID") & ""
                                    drNew.Item("ExpenseAccountID") = dt.Rows(ioCount).Item("MaxExpenseAccountID") & ""
                                    drNew.Item("ClassID") = dt.Rows(ioCount).Item("MaxClassID").ToString()
                                    If (IsExpenseIDValid(drNew.Item("ExpID")) And IsProjectIDValid(drNew.Item("ProjectID"))) Then

                                        ' The description goes through gf_CleanString before it is
                                        ' placed in the quoted DataTable.Select filter; the
                                        ' project and expense IDs are inserted unchanged.
                                        dtprojects = dtNew.Select("ProjectID = '" & drNew.Item("ProjectID") & "' AND ExpID = '" & drNew.Item("ExpID") & "' AND ELDescription = '" & gf_CleanString(drNew.Item("ELDescription")) & "'")
                                        If dtprojects.Length = 0 Then
                                            dtNew.Rows.Add(drNew)
                                            maxrowcount = maxrowcount - dt.Rows.Count - 1
                                        End If

                                    End If


                                Next

                            Else
                                ' When no recent combinations are found, maxrowcount blank rows
                                ' are appended here, and the final padding tops up whatever is
                                ' still short of the target.
                                For ioCount = 1 To maxrowcount
                                    drCurr = dtNew.NewRow
                                    dtNew.Rows.Add(drCurr)
                                    maxrowcount = maxrowcount - 1
                                Next
                            End If
                        End If

                    Else
                        ' Without last-entry autofill, blank rows fill the grid up to
                        ' AUTOFILL_SIMPLE_ROWCOUNT.
                        For ioCount = iRowCount + 1 To Session("AUTOFILL_SIMPLE_ROWCOUNT")
                            drNewAssigned = Nothing
                            drNewAssigned = dtNew.NewRow()
                            dtNew.Rows.Add(drNewAssigned)
                        Next
                    End If

                Else
                    ' An empty week with last-entry autofill on runs the same twelve-month query.
                    ' Its rows are added without the duplicate lookup used above, because dtNew
                    ' holds no rows yet.
                    If Session("AUTOFILL_SIMPLE_TC") = True Then

                        l_sSQL = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        l_sSQL &= " Max(Project.ProjectName) as MaxofProjectName, Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription "
                        l_sSQL &= ", MAX(ExpenseLog.ELDate) AS MaxOfELDate"
                        If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                            l_sSQL &= ",Max(CONVERT(VARCHAR(40),Project.IncomeAccountID)) As MaxIncomeAccountID, Max(CONVERT(VARCHAR(40),Project.ExpenseAccountID)) As MaxExpenseAccountID"
                            l_sSQL &= ",Max(CONVERT(VARCHAR(40),Project.ClassID)) As MaxClassID "
                        Else
                            l_sSQL &= ",Max(Project.IncomeAccountID) As MaxIncomeAccountID ,Max(Project.ExpenseAccountID) As MaxExpenseAccountID,Max(Project.ClassID) As MaxClassID "
                        End If

                        l_sSQL &= " FROM (ExpenseLog"
                        l_sSQL &= " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        l_sSQL &= " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"

                        l_sSQL &= " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        l_sSQL &= " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"
                        If Session("gi_ELAllow_RUD_ProjMgrOnly").ToString() Then
                            l_sSQL &= " AND (ExpenseLog.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "' OR Project.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "') "
                        End If
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            l_sSQL &= " AND (ExpenseLog.ELDate BETWEEN '" & MakeUSDATE(ldtStart) & "' AND '" & MakeUSDATE(ldtEnd) & "')"
                        Else
                            l_sSQL &= " AND (ExpenseLog.ELDate BETWEEN #" & MakeUSDATE(ldtStart) & "# AND #" & MakeUSDATE(ldtEnd) & "#)"
                        End If
                        l_sSQL &= " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        l_sSQL &= " ORDER BY MAX(ExpenseLog.ELDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dt2.BeginLoadData()
                        dt2 = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sSQL, 0, 1000, CType(Session("MaximumRecords"), Integer), True)
                        dt2.EndLoadData()
                        If Not dt2 Is Nothing Then
                            For ioCount = 0 To dt2.Rows.Count - 1
                                ' Only combinations whose expense item and project pass the
                                ' validity checks are added.
                                If (IsExpenseIDValid(dt2.Rows(ioCount).Item("MaxofExpID")) And IsProjectIDValid(dt2.Rows(ioCount).Item("MaxofProjectID"))) Then
                                    drNew = dtNew.NewRow

                                    drNew.Item("ProjectID") = dt2.Rows(ioCount).Item("MaxofProjectID") & ""
                                    drNew.Item("ProjectName") = dt2.Rows(ioCount).Item("MaxofProjectName") & ""
                                    drNew.Item("ExpID") = dt2.Rows(ioCount).Item("MaxofExpID") & ""
                                    drNew.Item("ELDescription") = dt2.Rows(ioCount).Item("MaxofELDescription") & ""
                                    drNew.Item("IncomeAccountID") = dt2.Rows(ioCount).Item("MaxIncomeAccountID") & ""
                                    drNew.Item("ExpenseAccountID") = dt2.Rows(ioCount).Item("MaxExpenseAccountID") & ""
                                    drNew.Item("ClassID") = dt2.Rows(ioCount).Item("MaxClassID").ToString()
                                    dtNew.Rows.Add(drNew)

                                End If

                            Next
                        End If
                    End If
                End If
            End If

            ' Final padding: blank rows are appended until dtNew reaches AUTOFILL_SIMPLE_ROWCOUNT,
            ' and the loop does not run once that many rows exist. Example: 3 rows and a count of
            ' 8 add 5 blank rows.
            If Not (dtNew Is Nothing) Then
                For ioCount = dtNew.Rows.Count + 1 To Session("AUTOFILL_SIMPLE_ROWCOUNT")
                    drNewAssigned = Nothing
                    drNewAssigned = dtNew.NewRow()
                    dtNew.Rows.Add(drNewAssigned)
                Next
            End If

            ' fp_bindGrid is called only when the week query returned a table.
            fp_bindGrid(dtNew)
        End If

        dt = Nothing
        ' Display settings are saved and the GUID tracking strings are emptied on every refresh,
        ' including when the query returned nothing.
        fp_SaveDisplaySettings()

        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""

        '*********************************************************
        '*** Update Summary Information
        '*********************************************************
        If Session("DoNotShowTotalsSys") = False Then
            ' The manager-only condition is stored in Session as ELST_ProjMngr, so every summary
            ' query below appends the same condition.
            If Session("gi_ELAllow_RUD_ProjMgrOnly").ToString() Then
                Session("ELST_ProjMngr") = " AND (ExpenseLog.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "' OR Project.EmployeeID='" & Replace(Session("gs_UserID").ToString.Trim(), "'", "''") & "') "
            Else
                Session("ELST_ProjMngr") = ""
            End If

            ' Each summary query joins Project and combines ELST_Where, Session gs_EmpFilter and
            ' ELST_ProjMngr. This one sums ELChgAmt for billable entries (ELBillable = -1); the
            ' next sums it for non-billable ones (ELBillable = 0).
            l_sSQL = "SELECT SUM(ELChgAmt)  as Amount FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID= Project.ProjectID " & Session("ELST_Where") & Session("gs_EmpFilter") & Session("ELST_ProjMngr") & " "
            l_sSQL = l_sSQL & "AND (ELBillable = -1);"

            ls_Value = gf_ExecuteQueryScalar(l_sSQL, Session("cnGlobal"))
            ' An empty result, as from a SUM over no rows, and "0" both display as a zero currency
            ' amount with the culture's currency decimal digits.
            If ls_Value = "0" Or ls_Value = "" Then
                lblTotalBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalBillableAmt.Text = FormatCurrency(ls_Value, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If
            l_sSQL = "SELECT SUM(ELChgAmt) as Amount FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID= Project.ProjectID " & Session("ELST_Where") & Session("gs_EmpFilter") & Session("ELST_ProjMngr") & " "
            l_sSQL = l_sSQL & "AND (ELBillable = 0);"
            ls_Value = gf_ExecuteQueryScalar(l_sSQL, Session("cnGlobal"))
            If ls_Value = "0" Or ls_Value = "" Then
                lblTotalNonBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalNonBillableAmt.Text = FormatCurrency(ls_Value, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)

            End If

            ' Total cost is the sum of ELCost times ELUnits, with no billable condition.
            l_sSQL = "SELECT SUM (ELCost*ELUnits) FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID= Project.ProjectID " & Session("ELST_Where") & Session("gs_EmpFilter") & Session("ELST_ProjMngr") & ";"

            ls_Value = gf_ExecuteQueryScalar(l_sSQL, Session("cnGlobal"))
            If ls_Value = "0" Or ls_Value = "" Then
                lblTotalCostAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalCostAmt.Text = FormatCurrency(ls_Value, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            ' Total units across all entries; ls_Value keeps this value as the denominator for the
            ' billable percentage.
            ls_Value = gf_ExecuteQueryScalar("SELECT SUM(ELUnits) FROM ExpenseLog INNER JOIN Project on ExpenseLog.ProjectID= Project.ProjectID " & Session("ELST_Where") & Session("gs_EmpFilter") & Session("ELST_ProjMngr") & ";", Session("cnGlobal"))
            If ls_Value = "" Then
                ls_Value = "0"
            End If
            lblTotalUnits.Visible = True
            lblTotalUnits.Text = FormatNumber(ls_Value, Session("DecimalPlacesForUnits"))

            l_sSQL = "SELECT SUM(ELUnits) FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID= Project.ProjectID " & Session("ELST_Where") & Session("gs_EmpFilter") & Session("ELST_ProjMngr") & " "
            l_sSQL = l_sSQL & "AND (ELBillable = -1);"
            ls_Units = gf_ExecuteQueryScalar(l_sSQL, Session("cnGlobal"))
            If ls_Units = "" Then
                ls_Units = "0"
            End If
            lblTotalUnits.Visible = True
            lblTotalBillablePerc.Visible = True
            lblBillableUnits.Visible = True
            lblNonBillableUnits.Visible = True
            ' The percentage is 100 times billable units divided by total units, rounded to
            ' Session No_Decimals; for example, 30 of 40 units gives 75%. A total of "0" or empty
            ' shows 0 instead of dividing.
            If ls_Value = "0" Or ls_Value = "" Then
                lblTotalBillablePerc.Text = CType(0, String)
                lblBillableUnits.Text = CType(0, String)
            Else
                lblTotalBillablePerc.Text = FormatNumber(100 * CDbl(ls_Units) / CDbl(ls_Value), Session("No_Decimals")) & "%"
                lblBillableUnits.Text = ls_Units
            End If
            l_sSQL = "SELECT SUM(ELUnits) FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID= Project.ProjectID " & Session("ELST_Where") & Session("gs_EmpFilter") & Session("ELST_ProjMngr") & " "
            l_sSQL = l_sSQL & "AND (ELBillable = 0);"
            ls_Units = gf_ExecuteQueryScalar(l_sSQL, Session("cnGlobal"))
            ' Non-billable units show 0 when the sum is empty or zero.
            If ls_Units = "0" Or ls_Units = "" Then
                lblNonBillableUnits.Text = CType(0, String)
            Else
                lblNonBillableUnits.Text = ls_Units
            End If
        Else
            ' With totals turned off, only the four unit and percentage labels are hidden.
            lblTotalUnits.Visible = False
            lblTotalBillablePerc.Visible = False
            lblBillableUnits.Visible = False
            lblNonBillableUnits.Visible = False
        End If

        ' The link handlers call client-side functions and return false, so a click neither
        ' follows the link nor posts back.
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(1);return false;")

        ' A fresh GUID is stored in Session and copied into ViewState on every refresh, so each
        ' rendered page carries the edit key that is current at render time.
        Session("SessionEditKey") = Guid.NewGuid().ToString()
        Me.ViewState.Add("SessionEditKey", Session("SessionEditKey"))
    End Sub

End Class
