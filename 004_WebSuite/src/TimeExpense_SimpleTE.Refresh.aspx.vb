Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports BQTime.mdlGProc
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Math


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Rebuilds the weekly grid from the period date. It loads the employee's time entries into
    ''' f_dtNew, with one row per project, activity and description run and one column set per
    ''' weekday. It then fills in footers, may pad the grid with recent or blank rows, binds it and
    ''' refreshes the totals labels. With pOptionCopyOn, it first loads the week held in
    ''' txtddCopyPasteMonth without entry IDs. It then calls itself once without copy, which appends
    ''' the current week and binds.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal pOptionCopyOn As Boolean = False)
        Dim lrow As DataRow
        Dim ltb As System.Data.DataTable
        Dim ltbRecentActivities As System.Data.DataTable
        Dim lintIndex As Integer
        Dim lintCount As Short
        Dim ldblRowTotal(6) As Double

        Dim lstrHeaderText As String
        Dim lstrMainQuery As String
        Dim lstrCurrentRecentActivityFilter As String
        Dim lstrNewDateFilter As String = ""

        Dim ldt As String = ""
        Dim ldtDate As DateTime
        Dim ex As Exception
        Dim lintRowCount As Integer

        Dim ldblGrandTotal As Double

        Dim lstrTEDate As String
        Dim lstrGrpFld As String
        Dim lstrDayOfWeek As String
        Dim ldtStart As DateTime

        Dim lstrHtmlProjectId As String
        Dim lstrCurrentDate As String
        Dim lclsColorHours As System.Drawing.Color

        ' An empty or non-date period date falls back to today, so the CDate calls below always
        ' get a parsable value.
        If txtPeriodDate.Text.Trim = "" OrElse IsDate(txtPeriodDate.Text.Trim) = False Then
            txtPeriodDate.Text = Today()
            gf_ConvertDateToString(Today().Day, Today().Month, Today().Year)
        End If
        txtBufferState.Value = "0"
        lstrHtmlProjectId = txtEmpProj.Text

        If pOptionCopyOn = True Then
            'So that Paste works even if Filter period is not there and also reset the date
            ldt = gf_ConvertDateToString(CDate(txtddCopyPasteMonth.Text).Day, CDate(txtddCopyPasteMonth.Text).Month, CDate(txtddCopyPasteMonth.Text).Year)
            ViewState("RefreshCallCounter") = 0
        Else
            'So that Paste works even if Filter period is not there
            If txtPeriodDate.Text = "" Then
                txtPeriodDate.Text = Today()
            End If
            ldt = gf_ConvertDateToString(CDate(txtPeriodDate.Text).Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year)
        End If
        lstrTEDate = ""
        ' lstrTEDate is empty before this call and is tested afterwards. When it comes back
        ' non-empty, it is read as the first date of the displayed week.
        lstrNewDateFilter = GetDateFilter(lstrHtmlProjectId, ldt, False, lstrTEDate, "")

        Try

            If lstrTEDate <> "" Then
                ldtDate = CDate(lstrTEDate)
                ' Grid columns 4 to 10 hold the seven days. For a week whose first day is a Monday
                ' the 3rd, column 4 reads "Mon<BR>3" and column 10 reads "Sun<BR>9". Saturday and
                ' Sunday headers turn Firebrick, and their column numbers are kept in ViewState.
                For lintCount = 0 To 6
                    ldtStart = DateAdd(DateInterval.Day, lintCount, ldtDate)
                    gridTESimple.Columns(lintCount + 4).HeaderText = Format(ldtStart, "ddd") & _
                                                                     "<BR>" & DateAdd(DateInterval.Day, lintCount, ldtDate).Day
                    If ldtStart.DayOfWeek = DayOfWeek.Saturday Or ldtStart.DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(lintCount + 4).HeaderStyle.ForeColor = Drawing.Color.Firebrick
                        If ldtStart.DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = (lintCount + 4) 'Storing weekend column number
                        Else
                            ViewState("tempSunday") = (lintCount + 4)
                        End If
                    Else
                        ' Weekday headers take lclsColorHours, which this method leaves at its
                        ' default value, replacing any Firebrick from an earlier week.
                        gridTESimple.Columns(lintCount + 4).HeaderStyle.ForeColor = lclsColorHours
                    End If
                Next lintCount
            End If


        Catch ex
        End Try

        lstrHeaderText = ""
        ' GrpFld joins ProjectID, ActivityID and TEDescription. The loop below relies on the final
        ' ORDER BY (GrpFld, then TEDate) so that entries of one combination arrive together and in
        ' date order.
        lstrHeaderText = "SELECT TimeEntry.ProjectID + ActivityID + TEDescription AS GrpFld, TimeEntry.TEDate, "
        lstrHeaderText = lstrHeaderText & "TimeEntry.ProjectID, TimeEntry.ProjectName, TimeEntry.ActivityID, TimeEntry.TEDescription, "
        lstrHeaderText = lstrHeaderText & "TimeEntry.TEID, TimeEntry.aHours,TimeEntry.TEHours, TimeEntry.TEBill, TimeEntry.TEBillStatus, TimeEntry.TEPosted,TimeEntry.ApprovalStatus, "
        lstrHeaderText = lstrHeaderText & "TimeEntry.TEMemo, TimeEntry.TEOT,TimeEntry.TEXtraWork "
        lstrHeaderText = lstrHeaderText & ",Project.IncomeAccountID,Project.ExpenseAccountID,Project.ClassID "
        lstrHeaderText = lstrHeaderText & ",TimeEntry.ApprovalStatus,TimeEntry.HasLinkedFiles "
        lstrHeaderText = lstrHeaderText & " FROM TimeEntry INNER JOIN Project ON Project.ProjectID=TimeEntry.ProjectID "

        lstrHeaderText = lstrHeaderText & "WHERE " & lstrNewDateFilter & " "
        ' The employee ID has its quotes doubled for the SQL literal, and the approval filter
        ' chosen in ddApplyFilters is appended.
        lstrMainQuery = lstrHeaderText & " AND (TimeEntry.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') " & gf_ApplyApprovalFilters(ddApplyFilters)
        ' For project-manager-only users, entries are limited to the user's own or to those on
        ' projects the user is the employee of.
        If CBool(Session("gi_TEAllow_RUD_ProjMgrOnly")) = True Then
            lstrMainQuery = lstrMainQuery & " AND (TimeEntry.EmployeeID='" & Session("gs_UserID").ToString & "' OR Project.EmployeeID='" & Session("gs_UserID").ToString & "') "
        End If
        lstrMainQuery = lstrMainQuery & "ORDER BY TimeEntry.ProjectID + ActivityID + TEDescription,TimeEntry.TEDate;"

        ' TCST_Where keeps only the date and employee filter, without approval or manager clauses.
        ' The totals queries near the end reuse it.
        Session("TCST_Where") = " WHERE " & lstrNewDateFilter & " AND (TimeEntry.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "
        Session("ItemID") = txtEmpProj.Text


        ltb = New System.Data.DataTable
        ltb.BeginLoadData()
        ' The DataTable created above is replaced by the one gf_GetDataTable returns, and
        ' EndLoadData is called only when a table came back.
        ltb = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrMainQuery, 0, 1000, Session("MaximumRecords"), True)
        If ltb IsNot Nothing Then
            ltb.EndLoadData()
        End If


        ' The 1920 sentinel and the empty group key make the first source row always start a new
        ' grid row.
        lstrCurrentDate = "01/01/1920"
        lstrCurrentRecentActivityFilter = ""
        lstrTEDate = ""
        lstrGrpFld = ""
        lrow = Nothing
        lstrDayOfWeek = ""
        ltbRecentActivities = New System.Data.DataTable
        ' A counter of 1 marks the second pass after a copy. f_dtNew is then kept, so the current
        ' week's rows are appended after the copied ones.
        If ViewState("RefreshCallCounter") & "" <> 1 Then
            If Not f_dtNew Is Nothing Then
                If f_dtNew.Rows.Count > 0 Then f_dtNew.Clear()
            End If
        End If

        If ltb Is Nothing = False Then
            For lintIndex = 0 To ltb.Rows.Count - 1
                lstrTEDate = ltb.Rows(lintIndex).Item("TEDate") & ""
                lstrGrpFld = ltb.Rows(lintIndex).Item("GrpFld") & ""
                ' A row continues the current grid row only when it has the same GrpFld and a
                ' later date. Two entries for one combination on the same day therefore produce
                ' two grid rows.
                If (lstrGrpFld = lstrCurrentRecentActivityFilter) And (CDate(lstrTEDate) > CDate(lstrCurrentDate)) Then
                    ' Day slot = DayOfWeek (Sunday 0) minus FirstDayOfWeek plus 1. With
                    ' FirstDayOfWeek 2, Monday gives 1-2+1 = 0 (H0), and Sunday gives 0-2+1 = -1,
                    ' which is then raised by 7 to 6 (H6).
                    lstrDayOfWeek = CDate(ltb.Rows(lintIndex).Item("TEDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1
                    If CDbl(lstrDayOfWeek) < 0 Then lstrDayOfWeek = CDbl(lstrDayOfWeek) + 7
                    lrow("H" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("aHours")
                    lrow("TEHours" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEHours")
                    ' Copied cells lose their entry ID, bill status, posted, OT, extra-work and
                    ' linked-file values, so they count as new entries. Hours, approval status,
                    ' bill flag and memo are still copied.
                    If pOptionCopyOn = True Then
                        lrow("TEID" & lstrDayOfWeek) = ""
                        lrow("TEBillStatus" & lstrDayOfWeek) = ""
                        lrow("TEPosted" & lstrDayOfWeek) = ""
                        lrow("TEOT" & lstrDayOfWeek) = ""
                        lrow("TEXtraWork" & lstrDayOfWeek) = ""
                        lrow("HasLinkedFiles" & lstrDayOfWeek) = 0
                    Else
                        lrow("TEID" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEID")
                        lrow("TEBillStatus" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEBillStatus")
                        lrow("TEPosted" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEPosted")
                        lrow("TEOT" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEOT")
                        lrow("TEXtraWork" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEXtraWork")
                        lrow("HasLinkedFiles" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("HasLinkedFiles") 'Enable Paste Button of Simple TE when the Row has file attached
                    End If
                    lrow("ApprovalStatus" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("ApprovalStatus")
                    lrow("TEBill" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEBill")
                    ' Stored memos are RTF, and only their plain text goes into the grid cell.
                    If IsDBNull(ltb.Rows(lintIndex).Item("TEMemo")) = False Then
                        lrow("TEMemo" & lstrDayOfWeek) = CRTF2Text(ltb.Rows(lintIndex).Item("TEMemo"))
                    Else
                        lrow("TEMemo" & lstrDayOfWeek) = ""
                    End If
                    lstrCurrentDate = ltb.Rows(lintIndex).Item("TEDate") & ""
                    lstrCurrentRecentActivityFilter = ltb.Rows(lintIndex).Item("GrpFld") & ""
                    ' RowTotal adds up the row's hours, and ldblRowTotal collects each day
                    ' column's total for the footer.
                    lrow("RowTotal") = CDec(lrow("RowTotal")) + ltb.Rows(lintIndex).Item("aHours")
                    ldblRowTotal(lstrDayOfWeek) += ltb.Rows(lintIndex).Item("aHours")

                    ' The last source row has no successor to trigger the add in the Else branch,
                    ' so its grid row is added here.
                    If lintIndex = ltb.Rows.Count - 1 Then
                        f_dtNew.Rows.Add(lrow)
                    End If
                Else

                    ' A new group first stores the row being built, if any, and then starts a
                    ' fresh one.
                    If lrow Is Nothing = False Then f_dtNew.Rows.Add(lrow)


                    lrow = f_dtNew.NewRow

                    lstrCurrentDate = ltb.Rows(lintIndex).Item("TEDate") & ""
                    lstrCurrentRecentActivityFilter = ltb.Rows(lintIndex).Item("GrpFld") & ""
                    lrow("ProjectID") = ltb.Rows(lintIndex).Item("ProjectID") & ""
                    lrow("ProjectName") = ltb.Rows(lintIndex).Item("ProjectName") & ""
                    lrow("ActivityID") = ltb.Rows(lintIndex).Item("ActivityID") & ""
                    lrow("TEDescription") = ltb.Rows(lintIndex).Item("TEDescription") & ""
                    lrow("IncomeAccountID") = ltb.Rows(lintIndex).Item("IncomeAccountID") & ""
                    lrow("ExpenseAccountID") = ltb.Rows(lintIndex).Item("ExpenseAccountID") & ""
                    lrow("ClassID") = ltb.Rows(lintIndex)("ClassID").ToString

                    lstrDayOfWeek = CDate(ltb.Rows(lintIndex).Item("TEDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1
                    If CDbl(lstrDayOfWeek) < 0 Then lstrDayOfWeek = CDbl(lstrDayOfWeek) + 7

                    lrow("H" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("aHours")
                    lrow("TEHours" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEHours")
                    If pOptionCopyOn = True Then
                        lrow("TEID" & lstrDayOfWeek) = ""
                        lrow("TEBillStatus" & lstrDayOfWeek) = ""
                        lrow("TEPosted" & lstrDayOfWeek) = ""
                        lrow("TEOT" & lstrDayOfWeek) = ""
                        lrow("TEXtraWork" & lstrDayOfWeek) = ""
                        lrow("HasLinkedFiles" & lstrDayOfWeek) = 0
                    Else
                        lrow("TEID" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEID")
                        lrow("TEBillStatus" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEBillStatus")
                        lrow("TEPosted" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEPosted")
                        lrow("TEOT" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEOT")
                        lrow("TEXtraWork" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEXtraWork")
                        lrow("HasLinkedFiles" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("HasLinkedFiles") 'Enable Paste Button of Simple TE when the Row has file attached
                    End If
                    lrow("ApprovalStatus" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("ApprovalStatus")

                    lrow("TEBill" & lstrDayOfWeek) = ltb.Rows(lintIndex).Item("TEBill")
                    If IsDBNull(ltb.Rows(lintIndex).Item("TEMemo")) = False Then
                        lrow("TEMemo" & lstrDayOfWeek) = CRTF2Text(ltb.Rows(lintIndex).Item("TEMemo"))
                    Else
                        lrow("TEMemo" & lstrDayOfWeek) = ""
                    End If

                    ' A new row's total starts as this entry's hours, and later entries of the
                    ' same run add to it.
                    lrow("RowTotal") = ltb.Rows(lintIndex).Item("aHours") & ""
                    ldblRowTotal(lstrDayOfWeek) += ltb.Rows(lintIndex).Item("aHours")
                    If lintIndex = ltb.Rows.Count - 1 Then
                        f_dtNew.Rows.Add(lrow)
                    End If

                End If
            Next lintIndex

            ' Day footers use "###0.##", so 7.5 shows "7.5" and 8 shows "8". The grand total in
            ' column 11 uses "###0.00", so 37.5 shows "37.50".
            For lintIndex = 0 To 6
                gridTESimple.Columns(lintIndex + 4).FooterText = Format(ldblRowTotal(lintIndex), "###0.##")
                ldblGrandTotal += ldblRowTotal(lintIndex)
            Next lintIndex
            gridTESimple.Columns(11).FooterText = Format(ldblGrandTotal, "###0.00")
            ' Autofill runs only on a normal refresh. In copy mode it is left to the second pass,
            ' which then counts the copied rows too.
            If Not pOptionCopyOn Then
                If ltb Is Nothing Then
                    lintRowCount = 0
                Else
                    lintRowCount = f_dtNew.Rows.Count
                End If
                ' Padding happens only while the grid has fewer rows than
                ' AUTOFILL_SIMPLE_ROWCOUNT.
                If lintRowCount < CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT")) Then
                    Dim ldtStartDate As Date
                    Dim ldtEndDate As Date
                    ' Recent combinations come from the twelve months ending the day before the
                    ' period date.
                    ldtStartDate = DateAdd(DateInterval.Month, -12, CDate(ldt))
                    ldtEndDate = DateAdd(DateInterval.Day, -1, CDate(ldt))
                    If lintRowCount > 0 Then
                        ' With rows already present and autofill on, recent combinations are
                        ' offered. Otherwise the grid is padded with blank rows.
                        If Session("AUTOFILL_SIMPLE_TC") = True Then
                            'Sort recent project in top
                            lstrMainQuery = ""
                            If Session("SortRecentProjectInSTC") = "True" Then lstrMainQuery = "SELECT * FROM ("

                            ' TOP N picks the N combinations with the latest TEDate, taking only
                            ' active activities and projects. When SortRecentProjectInSTC is
                            ' "True", the outer query re-sorts those N by GrpFld.
                            lstrMainQuery = lstrMainQuery & " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                            lstrMainQuery = lstrMainQuery & " Max(TimeEntry.ProjectName)  as MaxofProjectName, Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate "
                            lstrMainQuery = lstrMainQuery & " FROM (TimeEntry "
                            lstrMainQuery = lstrMainQuery & " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                            lstrMainQuery = lstrMainQuery & " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                            lstrMainQuery = lstrMainQuery & " WHERE TimeEntry.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                            If CBool(Session("gi_TEAllow_RUD_ProjMgrOnly")) = True Then
                                lstrMainQuery = lstrMainQuery & " AND (TimeEntry.EmployeeID='" & Session("gs_UserID").ToString & "' OR Project.EmployeeID='" & Session("gs_UserID").ToString & "') "
                            End If

                            lstrMainQuery = lstrMainQuery & " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "


                            ' The SQL provider takes quoted date literals, and other providers
                            ' take #-delimited ones.
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                lstrMainQuery = lstrMainQuery & " AND (TimeEntry.TEDate BETWEEN '" & MakeUSDate(ldtStartDate, False) & "' AND '" & MakeUSDate(ldtEndDate, False) & "')"
                            Else
                                lstrMainQuery = lstrMainQuery & " AND (TimeEntry.TEDate BETWEEN #" & MakeUSDate(ldtStartDate, False) & "# AND #" & MakeUSDate(ldtEndDate, False) & "#)"
                            End If

                            lstrMainQuery = lstrMainQuery & " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            lstrMainQuery = lstrMainQuery & " ORDER BY MAX(TimeEntry.TEDate) DESC,TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "

                            'Sort recent project in top
                            If Session("SortRecentProjectInSTC") = "True" Then lstrMainQuery = lstrMainQuery & ") p ORDER BY p.GrpFld"
                            lstrMainQuery = lstrMainQuery & ";"
                            Session("ItemID") = txtEmpProj.Text


                            ltbRecentActivities.BeginLoadData()
                            ltbRecentActivities = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrMainQuery, 0, 1000, Session("MaximumRecords"), True)
                            If ltbRecentActivities IsNot Nothing Then
                                ltbRecentActivities.EndLoadData()
                            End If

                            If ltbRecentActivities IsNot Nothing Then
                                If ltbRecentActivities.Rows.Count > 0 Then
                                    For lintIndex = 0 To ltbRecentActivities.Rows.Count - 1
                                        lrow = f_dtNew.NewRow
                                        lrow("ProjectID") = ltbRecentActivities.Rows(lintIndex).Item("MaxofProjectID") & ""
                                        lrow("ProjectName") = ltbRecentActivities.Rows(lintIndex).Item("MaxofProjectName") & ""
                                        lrow("ActivityID") = ltbRecentActivities.Rows(lintIndex).Item("MaxofActivityID") & ""
                                        lrow("TEDescription") = ltbRecentActivities.Rows(lintIndex).Item("MaxofTEDescription") & ""
                                        ' A recent combination is added only if its project and
                                        ' activity are valid and no existing row already has the
                                        ' same project, activity and description.
                                        If IsActivityIDValid(lrow("ActivityID").ToString) And IsProjectIDValid(lrow("ProjectID").ToString) Then
                                            Dim rows() As DataRow

                                            rows = f_dtNew.Select("ProjectID = '" & Replace(lrow("ProjectID").ToString, "'", "''") & "' AND ActivityID = '" & Replace(lrow("ActivityID").ToString, "'", "''") & "' AND TEDescription = '" & gf_CleanString(lrow("TEDescription")) & "'")
                                            If rows.Length = 0 Then
                                                f_dtNew.Rows.Add(lrow)
                                            End If

                                        End If
                                    Next lintIndex
                                Else
                                    ' When no recent combination is found, blank rows fill the gap
                                    ' up to the autofill count.
                                    For lintIndex = lintRowCount + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                                        lrow = f_dtNew.NewRow
                                        f_dtNew.Rows.Add(lrow)
                                    Next lintIndex
                                End If
                            End If
                        Else
                            For lintIndex = lintRowCount + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                                lrow = Nothing
                                lrow = f_dtNew.NewRow
                                f_dtNew.Rows.Add(lrow)
                            Next lintIndex
                        End If
                    ElseIf Session("AUTOFILL_SIMPLE_TC") = True Then
                        'Sort recent project in top
                        lstrMainQuery = ""
                        If Session("SortRecentProjectInSTC") = "True" Then lstrMainQuery = "SELECT * FROM ("

                        lstrMainQuery = lstrMainQuery & " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                        lstrMainQuery = lstrMainQuery & " Max(TimeEntry.ProjectName) as MaxofProjectName, Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate"
                        lstrMainQuery = lstrMainQuery & " FROM (TimeEntry "
                        lstrMainQuery = lstrMainQuery & " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                        lstrMainQuery = lstrMainQuery & " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                        lstrMainQuery = lstrMainQuery & " WHERE TimeEntry.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        If CBool(Session("gi_TEAllow_RUD_ProjMgrOnly")) = True Then
                            lstrMainQuery = lstrMainQuery & " AND (TimeEntry.EmployeeID='" & Session("gs_UserID").ToString & "' OR Project.EmployeeID='" & Session("gs_UserID").ToString & "') "
                        End If
                        lstrMainQuery = lstrMainQuery & " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lstrMainQuery = lstrMainQuery & " AND (TimeEntry.TEDate BETWEEN '" & MakeUSDate(ldtStartDate, False) & "' AND '" & MakeUSDate(ldtEndDate, False) & "')"
                        Else
                            lstrMainQuery = lstrMainQuery & " AND (TimeEntry.TEDate BETWEEN #" & MakeUSDate(ldtStartDate, False) & "# AND #" & MakeUSDate(ldtEndDate, False) & "#)"
                        End If

                        lstrMainQuery = lstrMainQuery & " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                        lstrMainQuery = lstrMainQuery & " ORDER BY MAX(TimeEntry.TEDate) DESC,TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                        'Sort recent project in top
                        If Session("SortRecentProjectInSTC") = "True" Then lstrMainQuery = lstrMainQuery & ") p ORDER BY p.GrpFld"
                        lstrMainQuery = lstrMainQuery & ";"
                        Session("ItemID") = txtEmpProj.Text
                        ltbRecentActivities.BeginLoadData()
                        ltbRecentActivities = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrMainQuery, 0, 1000, Session("MaximumRecords"), True)
                        If ltbRecentActivities IsNot Nothing Then ltbRecentActivities.EndLoadData()

                        If ltbRecentActivities IsNot Nothing Then
                            For lintIndex = 0 To ltbRecentActivities.Rows.Count - 1

                                If IsActivityIDValid(ltbRecentActivities.Rows(lintIndex).Item("MaxofActivityID")) And IsProjectIDValid(ltbRecentActivities.Rows(lintIndex).Item("MaxofProjectID")) Then
                                    lrow = f_dtNew.NewRow
                                    lrow("ProjectID") = ltbRecentActivities.Rows(lintIndex).Item("MaxofProjectID") & ""
                                    lrow("ProjectName") = ltbRecentActivities.Rows(lintIndex).Item("MaxofProjectName") & ""
                                    lrow("ActivityID") = ltbRecentActivities.Rows(lintIndex).Item("MaxofActivityID") & ""
                                    lrow("TEDescription") = ltbRecentActivities.Rows(lintIndex).Item("MaxofTEDescription") & ""
                                    f_dtNew.Rows.Add(lrow)
                                End If
                            Next lintIndex
                        End If
                    End If
                End If
                ' Final padding with blank rows: with a count of 10 and 6 rows, it adds 4. When
                ' rows already meet or exceed the count, the loop does not run.
                If f_dtNew Is Nothing = False Then
                    For lintIndex = f_dtNew.Rows.Count + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                        lrow = Nothing
                        lrow = f_dtNew.NewRow
                        f_dtNew.Rows.Add(lrow)
                    Next lintIndex
                End If
            End If

            ' ldt is recomputed from the period date, because in copy mode it held the copy source
            ' date.
            ldt = gf_ConvertDateToString(CDate(txtPeriodDate.Text).Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year)

            Dim ldtPeriodDate As Date
            ' The week before the period date becomes the source for the next copy.
            ldtPeriodDate = DateAdd(DateInterval.Day, -7, DateValue(ldt))
            txtddCopyPasteMonth.Text = ldtPeriodDate

            ' The copy pass exits here. The nested call appends the current week, autofills, binds
            ' and finishes the rest of this method's work.
            If pOptionCopyOn = True Then
                ViewState("RefreshCallCounter") = 1
                fp_Refresh()
                Exit Sub
            Else
                ' The counter goes back to 0 after binding, so the next refresh clears f_dtNew
                ' again.
                fp_bindGrid(f_dtNew)
                ViewState("RefreshCallCounter") = 0
            End If
        End If
        ltb = Nothing
        ' This step and everything after it run only when no copy pass exits early, including when
        ' no entries table was returned.
        fp_SaveDisplaySettings()

        ' The GUID tracking strings are emptied for the freshly loaded grid.
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""

        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""


        Dim lstrHoursTotal As String
        Dim lstrHoursBillable As String
        Dim lstrBillHoursQuery As String
        ' Totals are recalculated with separate SUM queries over the same date and employee
        ' filter, plus gs_EmpFilter and the manager clause. The grid's approval filter does not
        ' apply to them.
        If Session("DoNotShowTotalsSys") = False Then

            If CBool(Session("gi_TEAllow_RUD_ProjMgrOnly")) = True Then
                Session("TCST_ProjMngr") = " AND (TimeEntry.EmployeeID='" & Session("gs_UserID").ToString.Trim & "' OR Project.EmployeeID='" & Session("gs_UserID").ToString.Trim & "') "
            Else
                Session("TCST_ProjMngr") = ""
            End If

            lstrHoursTotal = gf_ExecuteQueryScalar("SELECT SUM(aHours) FROM TimeEntry INNER JOIN Project on TimeEntry.ProjectID= Project.ProjectID " & Session("TCST_Where") & Session("gs_EmpFilter") & Session("TCST_ProjMngr") & ";", Session("cnGlobal"))

            ' An empty SUM, meaning no matching entries, is shown as 0.
            If lstrHoursTotal = "" Then lstrHoursTotal = "0"
            lblTotHrs.Visible = True
            lblTotHrs.Text = "Total Hours = " & FormatNumber(lstrHoursTotal, Session("No_Decimals"))

            lstrBillHoursQuery = "SELECT SUM(aHours) FROM TimeEntry INNER JOIN Project on TimeEntry.ProjectID= Project.ProjectID " & Session("TCST_Where") & Session("gs_EmpFilter") & Session("TCST_ProjMngr") & " "
            ' Billable hours are those with TEBill = -1.
            lstrBillHoursQuery = lstrBillHoursQuery & "AND (TEBill = -1);"
            lstrHoursBillable = gf_ExecuteQueryScalar(lstrBillHoursQuery, Session("cnGlobal"))

            If lstrHoursBillable = "" Then lstrHoursBillable = "0"
            lblTotHrs.Visible = True
            lblBillablePercentage.Visible = True
            lblBillableHours.Visible = True
            lblNonBillableHours.Visible = True
            ' A zero total avoids dividing by zero. Otherwise, for 40 total and 30 billable hours,
            ' the percentage is 100*30/40 = 75%.
            If lstrHoursTotal = "0" Then
                lblBillablePercentage.Text = "Billable Percentage = 0%"
                lblBillableHours.Text = "Billable Hours = 0"
            Else
                lblBillablePercentage.Text = "Billable Percentage= " & FormatNumber(100 * CDbl(lstrHoursBillable) / lstrHoursTotal, Session("No_Decimals")) & "%"
                lblBillableHours.Text = "Billable Hours = " & lstrHoursBillable
            End If

            lstrBillHoursQuery = "SELECT SUM(aHours) FROM TimeEntry INNER JOIN Project on TimeEntry.ProjectID= Project.ProjectID " & Session("TCST_Where") & Session("gs_EmpFilter") & Session("TCST_ProjMngr") & " "
            ' Non-billable hours are those with TEBill = 0, so entries with other TEBill values
            ' count in neither figure.
            lstrBillHoursQuery = lstrBillHoursQuery & "AND (TEBill = 0);"
            lstrHoursBillable = gf_ExecuteQueryScalar(lstrBillHoursQuery, Session("cnGlobal"))
            If lstrHoursBillable = "0" Or lstrHoursBillable = "" Then
                lblNonBillableHours.Text = "Non Billable Hours = 0"
            Else
                lblNonBillableHours.Text = "Non Billable Hours = " & lstrHoursBillable
            End If
        Else
            lblTotHrs.Visible = False
            lblBillablePercentage.Visible = False
            lblBillableHours.Visible = False
            lblNonBillableHours.Visible = False
        End If
        ' Returning false from these handlers keeps the links from posting back. They only open
        ' the client-side dialogs.
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(2);return false;")
        LnkCopy.Text = "Copy"
        ' Each refresh issues a new edit key and stores it both in Session and in the page's
        ' ViewState.
        Session("SessionEditKey") = Guid.NewGuid.ToString
        ViewState.Add("SessionEditKey", Session("SessionEditKey"))
    End Sub



End Class
