Imports System.Data.OleDb
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits BasePage

    ''' <summary>
    ''' Every gf_GetDataTable call in this file passes this field as its record limit: the timeline
    ''' query and both project-tree lookups.
    ''' </summary>
    Dim fs_MaxRecords As Integer 'maximum records to pull per table for dropdowns. 0=all

    ''' <summary>
    ''' The raw text of these two boxes is wrapped in double quotes and sent as the DateFrom and
    ''' DateTo report formulas in btnPrint_Click.
    ''' </summary>
    Protected WithEvents txtFromDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtToDate As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' fp_GetProjectCustomLabel sets the captions of these two labels, each starting with the
    ''' session's custom project label.
    ''' </summary>
    Protected WithEvents Label64 As System.Web.UI.WebControls.Label
    Protected WithEvents Label71 As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Builds one query with four rows (billing, payments, time entries, expenses) and twelve month
    ''' columns, then writes each value into cht_TimeLine point by point. Any error is caught and
    ''' ignored, so the chart keeps whatever state it had reached.
    ''' </summary>
    Private Sub fp_ProjectTimeLine(ByVal bIsBudgetComparison As Boolean)
        Try
            'Optimized Aug 08 '

            Dim l_dtTimeLine As New DataTable
            Dim la_MonthNumber As New ArrayList
            Dim la_MonthName As New ArrayList
            Dim la_MonthYear As New ArrayList
            Dim l_iMonthDiff As Integer

            ' The width of the timeline window, in months. The loop and the cumulative cutoff
            ' below are both derived from it.
            l_iMonthDiff = 12


            ' DateDiff between Today plus 12 months and Today is 12, so the counter runs from 0 to
            ' 11. The months start 12 months back, so the current month is never included. For
            ' example, if today is in March, the columns run from last March through this
            ' February.
            For l_iCounter As Integer = 0 To Math.Abs(DateDiff(DateInterval.Month, DateAdd(DateInterval.Month, l_iMonthDiff, Today), Today)) - 1
                ' These three lists stay index-aligned: the month number and year filter the SQL,
                ' and the "MMM" name becomes the column alias.
                la_MonthNumber.Add(DateAdd(DateInterval.Month, l_iCounter, DateAdd(DateInterval.Month, -l_iMonthDiff, Today)).Month)
                la_MonthName.Add(DateAdd(DateInterval.Month, l_iCounter, DateAdd(DateInterval.Month, -l_iMonthDiff, Today)).ToString("MMM"))
                la_MonthYear.Add(DateAdd(DateInterval.Month, l_iCounter, DateAdd(DateInterval.Month, -l_iMonthDiff, Today)).Year)
            Next
            Dim ldBudget As Double
            Dim l_sSQL As String
            Dim l_CumulativeValue As String

            ' Jet has no CASE expression, so IIF is used there. Every other provider gets the CASE
            ' form, which sums the same thing.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                l_sSQL = "SELECT SUM(IIF(TimeExpense.DataTbl='TE',TEHours*TEBillRate,Amount)) FROM TimeExpense "
            Else
                l_sSQL = "SELECT SUM(CASE WHEN TimeExpense.DataTbl='TE'THEN (TEHours*TEBillRate) ELSE Amount END) FROM TimeExpense "
            End If

            ' The cutoff is Today moved back 12 months, then back by Today's day number, which
            ' lands on the last day of the month before the window. For example, on the 15th this
            ' is the last day of the month 13 months back. So this sum covers only entries older
            ' than the charted months.
            l_sSQL += "WHERE TEDate <= " & MakeUSDATE(DateAdd(DateInterval.Day, -Today.Day, DateAdd(DateInterval.Month, -l_iMonthDiff, Today)), False) & " AND " & _
                fp_ProjectIDStringInWhereClause("ProjectID")
            l_CumulativeValue = gf_ExecuteQueryScalar(l_sSQL, Session("cnGlobal"))

            ' SUM returns null when no row matches, which arrives as an empty string; ldBudget
            ' then stays at 0.
            If l_CumulativeValue <> "" Then
                ldBudget = CType(l_CumulativeValue, Double)
            End If

            'PREPARE FIRST ROW for tranasction table
            l_sSQL = "SELECT 'Billing',"
            ' Each pass adds one SUM column for one month. That sum keeps only rows whose date
            ' falls in the same month and year, and counts zero for all others.
            For l_iCounter As Integer = 0 To la_MonthNumber.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    l_sSQL += "SUM(IIF(MONTH((InvoiceDate))=" & la_MonthNumber(l_iCounter) & " AND YEAR((InvoiceDate))=" & la_MonthYear(l_iCounter) & ",(TransactionInvBillAmt),0)) AS [" & la_MonthName(l_iCounter) & "], "
                Else
                    l_sSQL += "SUM(CASE WHEN MONTH(InvoiceDate)=" & la_MonthNumber(l_iCounter) & " AND YEAR(InvoiceDate)=" & la_MonthYear(l_iCounter) & " THEN (TransactionInvBillAmt) ELSE 0 END) AS [" & la_MonthName(l_iCounter) & "], "
                End If
            Next
            ' Removes the last comma and everything after it, so the select list ends at the final
            ' month alias before FROM is appended.
            l_sSQL = l_sSQL.Remove(l_sSQL.LastIndexOf(","))
            ' Billing counts only invoiced transactions not yet tied to a payment: PayID is null
            ' and the invoice number is not '0'.
            l_sSQL += "FROM Transactiontable WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND PayID IS NULL AND TransactionInvNum <> '0'  "
            l_sSQL += "UNION ALL "

            'PREPARE SECOND ROW for payment table
            l_sSQL += "SELECT 'Payments',"
            For l_iCounter As Integer = 0 To la_MonthNumber.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    l_sSQL += "SUM(IIF(MONTH((PayDate))=" & la_MonthNumber(l_iCounter) & " AND YEAR((PayDate))=" & la_MonthYear(l_iCounter) & ",(PayAmt),0)) AS [" & la_MonthName(l_iCounter) & "], "
                Else
                    l_sSQL += "SUM(CASE WHEN MONTH(PayDate)=" & la_MonthNumber(l_iCounter) & " AND YEAR(PayDate)=" & la_MonthYear(l_iCounter) & " THEN (PayAmt) ELSE 0 END) AS [" & la_MonthName(l_iCounter) & "], "
                End If
            Next
            l_sSQL = l_sSQL.Remove(l_sSQL.LastIndexOf(","))
            ' Payments are reached through the transaction's PayID, so only payments linked to
            ' this project's transactions are summed.
            l_sSQL += "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID=Payment.PayID WHERE " & _
                fp_ProjectIDStringInWhereClause("ProjectID") & " "
            l_sSQL += "UNION ALL "

            'PREPARE THIRD ROW for time entry table
            l_sSQL += "SELECT 'Time Entries',"
            For l_iCounter As Integer = 0 To la_MonthNumber.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    l_sSQL += "SUM(IIF(MONTH((TEDate))=" & la_MonthNumber(l_iCounter) & " AND YEAR((TEDate))=" & la_MonthYear(l_iCounter) & ",(TEHours*TEBillRate),0)) AS [" & la_MonthName(l_iCounter) & "], "
                Else
                    l_sSQL += "SUM(CASE WHEN MONTH(TEDate)=" & la_MonthNumber(l_iCounter) & " AND YEAR(TEDate)=" & la_MonthYear(l_iCounter) & " THEN (TEHours*TEBillRate) ELSE 0 END) AS [" & la_MonthName(l_iCounter) & "], "
                End If
            Next
            l_sSQL = l_sSQL.Remove(l_sSQL.LastIndexOf(","))
            ' Time entries are the DataTbl 'TE' rows, valued at hours times bill rate.
            l_sSQL += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND DataTbl='TE'  "
            l_sSQL += "UNION ALL "

            'PREPARE FOURTH ROW for time entry table - EXPENSES
            l_sSQL += "SELECT 'Expenses',"
            For l_iCounter As Integer = 0 To la_MonthNumber.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    l_sSQL += "SUM(IIF(MONTH((TEDate))=" & la_MonthNumber(l_iCounter) & " AND YEAR((TEDate))=" & la_MonthYear(l_iCounter) & ",(TEHours*TECostRate),0)) AS [" & la_MonthName(l_iCounter) & "], "
                Else
                    l_sSQL += "SUM(CASE WHEN MONTH(TEDate)=" & la_MonthNumber(l_iCounter) & " AND YEAR(TEDate)=" & la_MonthYear(l_iCounter) & " THEN (TEHours*TECostRate) ELSE 0 END) AS [" & la_MonthName(l_iCounter) & "], "
                End If
            Next
            l_sSQL = l_sSQL.Remove(l_sSQL.LastIndexOf(","))
            ' Expenses are the DataTbl 'EL' rows, valued at hours times cost rate rather than bill
            ' rate.
            l_sSQL += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND DataTbl='EL'  "

            l_dtTimeLine = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sSQL, 1, 10, fs_MaxRecords, True)

            ' A null table hides the chart (see the Else branch) instead of binding it.
            If Not l_dtTimeLine Is Nothing Then

                'remove the titles
                l_dtTimeLine.Columns.Remove(l_dtTimeLine.Columns.Item(0))
                ' Column 0 held the row titles and was removed above. The twelve columns left line
                ' up with point indexes 0 to 11.
                cht_TimeLine.DataSource = l_dtTimeLine
                'hardcode cumulative value
                Dim l_dCumulativeValue As Double = 0
                ' The row index picks the chart series by position. So the four SELECTs, in the
                ' order written, feed series 0 to 3.
                If l_dtTimeLine.Rows.Count > 0 Then
                    For l_CounterRow As Integer = 0 To l_dtTimeLine.Rows.Count - 1
                    ' The column bound is fixed at 11 to match the 12 months built above.
                    For l_CounterColumn As Integer = 0 To 11
                            'Yrly OVER COUNT

                            If l_dtTimeLine.Rows(l_CounterRow).Item(l_CounterColumn) & "" <> "" Then

                                ' Points are indexed rather than added, so each series must
                                ' already hold twelve points. A shortfall throws and is swallowed
                                ' by the outer Catch.
                                cht_TimeLine.Series(l_CounterRow).Points(l_CounterColumn).YValues = {CType(l_dtTimeLine.Rows(l_CounterRow).Item(l_CounterColumn), Double)}

                                cht_TimeLine.Series(l_CounterRow).Points(l_CounterColumn).SetValueXY(l_dtTimeLine.Columns(l_CounterColumn).ToString, {CType(l_dtTimeLine.Rows(l_CounterRow).Item(l_CounterColumn), Double)})
                                cht_TimeLine.Series(l_CounterRow).Points(l_CounterColumn).ToolTip = Format(CType(l_dtTimeLine.Rows(l_CounterRow).Item(l_CounterColumn), Double), "Currency")
                            Else

                                ' l_dCumulativeValue is never changed, so a null month is plotted
                                ' as 0 with a zero currency tooltip.
                                cht_TimeLine.Series(l_CounterRow).Points(l_CounterColumn).YValues = {l_dCumulativeValue}

                                cht_TimeLine.Series(l_CounterRow).Points(l_CounterColumn).SetValueXY(l_dtTimeLine.Columns(l_CounterColumn).ToString, {l_dCumulativeValue})
                                cht_TimeLine.Series(l_CounterRow).Points(l_CounterColumn).ToolTip = Format(l_dCumulativeValue, "Currency")
                            End If

                        Next
                    Next
                End If


                ' The styling is applied only when data was returned, just before the chart is
                ' bound.
                cht_TimeLine.ChartAreas("MainChartArea").AxisX.MajorGrid.Enabled = False
                cht_TimeLine.ChartAreas("MainChartArea").AxisY.MajorGrid.LineColor = Drawing.Color.AntiqueWhite
                cht_TimeLine.DataBind()
            Else
                cht_TimeLine.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This is required so as to call two different functions with the 
    ''' same code in the script of aspx page. otherwise compiler complains.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Linkbutton1_Click(sender As Object, e As EventArgs)
        ' Reuses the print handler with empty arguments, because btnPrint_Click never reads them.
        btnPrint_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Prints the account-tab report for the current project, using the dates typed in txtFromDate
    ''' and txtToDate.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim l_sSelectionFormula, l_sReport As String
        Dim l_iCounter As Short = 0
        Dim l_sFormulas(1) As String
        Dim l_sValues(1) As String
        Dim l_sTitle As String = ""
        l_sReport = ""
        Dim sSQL As String
        Try
            ' Counting direct children decides which field the report selection filters on.
            sSQL = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & hdnprojid.Value.Replace("'", "''") & "'"
            If Integer.Parse(gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))) > 0 Then
                ' A project with children is selected by ParentProjectID, so the report covers its
                ' child projects. Both bounds are the same ID, so the range works as an equality
                ' test.
                l_sSelectionFormula = "({Project.ParentProjectID} >= '" & hdnprojid.Value & "' AND {Project.ParentProjectID} <= '" & hdnprojid.Value & "')"
            Else
                ' With no children, the range on ProjectID matches only the project itself.
                l_sSelectionFormula = "({Project.ProjectID} >= '" & hdnprojid.Value & "' AND {Project.ProjectID} <= '" & hdnprojid.Value & "')"
            End If


            'pass formulae
            l_sReport = Session("ReportsPath") & "\Project\Project Account Tab.rpt"
            l_sFormulas(0) = "DateFrom"
            l_sValues(0) = """" & txtFromDate.Text & """"
            l_sFormulas(1) = "DateTo"
            l_sValues(1) = """" & txtToDate.Text & """"
            ' The count passed to the report call is 2, the length of the formula array.
            l_iCounter = l_sFormulas.Length
            mdlReports.gp_PrintReportNET("PV", l_sReport, l_sSelectionFormula, l_iCounter, l_sFormulas, l_sValues, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")


        Catch ex As Exception
            ' Rethrows the exception with its original stack trace, so the failure reaches the
            ' caller.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns a WHERE fragment for the current project. When the cumulative box is visible and
    ''' checked, it lists the project and all its descendants, skipping main-status ones. For
    ''' example, P with children C1 and C2 gives "(ProjectID='P' OR ProjectID='C1' OR
    ''' ProjectID='C2')". Otherwise it is a single equality on hdnprojid.
    ''' </summary>
    Private Function fp_ProjectIDStringInWhereClause(ByVal pProjectIDField As String)
        Dim string_ProjectID As String = String.Empty
        Try
            If chkCumulateOverView.Visible AndAlso chkCumulateOverView.Checked Then
                Dim strProjectID As String()
                ' fp_GetAllSubProjects joins the IDs with Chr(254), so splitting on it recovers
                ' one ID per element.
                strProjectID = (fp_GetAllSubProjects(hdnprojid.Value)).ToString.Split(Chr(254))
                For intRecord = 0 To strProjectID.Length - 1
                    ' Main-status projects are left out of the list, including the root when it
                    ' has that status.
                    If gf_IsProjectOfMainStatus(strProjectID(intRecord)) Then Continue For
                    string_ProjectID &= pProjectIDField & "='" & strProjectID(intRecord).Replace("'", "''") & "' OR "
                Next
                ' If every project was skipped, LastIndexOf returns -1 and Remove throws. The
                ' Catch then leaves the string empty, which leads to the "(1=2)" result.
                string_ProjectID = "(" & string_ProjectID.Remove(string_ProjectID.LastIndexOf(" OR ")) & ")"
            Else
                string_ProjectID &= pProjectIDField & "='" & hdnprojid.Value.Trim().Replace("'", "''") & "'"
            End If
        Catch ex As Exception
        End Try
        If string_ProjectID = String.Empty Then
            ' "(1=2)" is always false, so the queries built with it return no rows.
            Return "(1=2)"
        Else
            Return string_ProjectID
        End If
    End Function

    ''' <summary>
    ''' Walks the project tree depth-first by ParentProjectID and returns the root followed by every
    ''' descendant, separated by Chr(254). For example, A with child B, and B with child C, gives A,
    ''' B, C.
    ''' </summary>
    Private Function fp_GetAllSubProjects(ByVal strRootProject As String)
        Dim returnString As String = strRootProject
        Dim i As Integer
        Dim sSQL As String = "Select ProjectID from Project where ParentProjectID = '" & strRootProject.Replace("'", "''") & "'"
        Dim dt As New DataTable
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 1, 10, fs_MaxRecords, True)
        Dim totProj As Integer = dt.Rows.Count()
        If totProj > 0 Then
            For i = 0 To totProj - 1
                ' Each child's whole subtree is appended before the next child is read.
                returnString &= Chr(254) & fp_GetAllSubProjects(dt.Rows(i)("ProjectID"))
            Next
        End If

        Return returnString
    End Function

    ''' <summary>
    ''' Returns True when the current project has at least one direct child. The Previous and Next
    ''' handlers use this to show or hide both cumulative checkboxes.
    ''' </summary>
    Private Function fp_GetchildProjects() As Boolean

        Dim totProj As Integer
        Dim sSQL As String = "Select ProjectID from Project where ParentProjectID = '" & hdnprojid.Value.Trim().Replace("'", "''") & "'"
        Dim dt As New DataTable
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 1, 10, fs_MaxRecords, True)
        totProj = dt.Rows.Count()
        If totProj > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the overview chart so it switches between the single project and the cumulative
    ''' project list.
    ''' </summary>
    Protected Sub chkCumulateOverView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCumulateOverView.CheckedChanged
        Call fp_OverviewComparionChart(False)
    End Sub
    Private Sub ddl_type_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddl_type.SelectedIndexChanged

        ' The selected item's text is copied into the label before the totals are refreshed, so
        ' the caption shows the new choice even if the refresh throws.
        lblComparisonType.Text = ddl_type.SelectedItem.Text

        Try
            'optimized here Dec 03,09:
            fp_RefreshComparisonTotals()
        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same selection rule as btnPrint_Click. The report file is chosen by an exact match
    ''' on the dropdown text "Budget Comparison"; any other text prints the contract report.
    ''' </summary>
    Private Sub btnPrintbugeted_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintbugeted.Click
        Dim l_sSelectionFormula, l_sReport As String
        Dim l_iCounter As Short = 0
        Dim l_sFormulas(0) As String
        Dim l_sValues(0) As String
        Dim l_sTitle As String = ""
        l_sReport = ""
        Dim sSQL As String

        Try
            sSQL = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & hdnprojid.Value.Replace("'", "''") & "'"
            If Integer.Parse(gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))) > 0 Then
                l_sSelectionFormula = "({Project.ParentProjectID} >= '" & hdnprojid.Value & "' AND {Project.ParentProjectID} <= '" & hdnprojid.Value & "')"
            Else
                l_sSelectionFormula = "({Project.ProjectID} >= '" & hdnprojid.Value & "' AND {Project.ProjectID} <= '" & hdnprojid.Value & "')"
            End If


            'pass formulae
            If ddl_type.SelectedItem.Text = "Budget Comparison" Then
                l_sReport = Session("ReportsPath") & "\Budget\Budget_Comparison.rpt"
            Else
                'Contract Comparison report which taken from BGT Project.
                l_sReport = Session("ReportsPath") & "\Budget\Contract Comparison Report.rpt"
            End If
            ' l_iCounter is still 0 here, so no formulas are passed even though each array has one
            ' empty slot.
            mdlReports.gp_PrintReportNET("PV", l_sReport, l_sSelectionFormula, l_iCounter, l_sFormulas, l_sValues, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")


        Catch ex As Exception
            Throw
        End Try

    End Sub

    Protected Sub cmdRefreshAmt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefreshAmt.Click
        fp_RefreshComparisonTotals()
    End Sub

    ''' <summary>
    ''' Both captions start with the custom project label kept in the session.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        Label71.Text = Session("gs_Project_CusLabels_0") & " Retainer Paid"
        Label64.Text = Session("gs_Project_CusLabels_0") & " Retainer Avail"
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The display setting is saved before the totals are recomputed.
        fp_SaveAccountDisplaySetting()
        fp_RefreshProjectTotals()
    End Sub


    ''' <summary>
    ''' A shared web method is called from client script with no page instance, so it reaches the
    ''' session through HttpContext.Current.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Sub Updatememo(ByVal projID As String, ByVal txtmemo As String)
        ' Both values are trimmed and their quotes doubled. Each stays a single SQL literal, so a
        ' memo of A'B is stored as A'B.
        Dim query As String = " update project set ProjectMemo = '" & Trim(txtmemo).Replace("'", "''") & "'  where projectID='" & Trim(projID).Replace("'", "''") & "';"
        ' The event log entry is written only when the update changed at least one row.
        If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), query) > 0 Then
            WriteToEventLogFile((System.Web.HttpContext.Current.Session("gs_UserID").ToString()), "Projectcenter", "Updated projectmemo", Trim(projID) & " ")
        End If
    End Sub


    ''' <summary>
    ''' Reads the project ID from the request parameters rather than hdnprojid. It counts direct
    ''' children flagged ProjectIsPhase = -1.
    ''' </summary>
    Private Function fp_HasPhases() As Boolean


        Dim sSQL As String

        Dim l_sPhaseCount As String = String.Empty

        If Not Request.Params("ProjectID") Is Nothing Then
            sSQL = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Request.Params("ProjectID").ToString.Trim.Replace("'", "''") & "' AND ProjectIsPhase = -1;"
            l_sPhaseCount = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        Else
            l_sPhaseCount = "0"
        End If

        ' An empty scalar result is treated as zero, so CInt below does not fail on an empty
        ' string.
        If l_sPhaseCount = String.Empty Then l_sPhaseCount = "0"


        Return CInt(l_sPhaseCount) > 0
    End Function

End Class
