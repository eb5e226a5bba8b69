' Compares a project's planned amounts (a budget or a contract, picked by the comparison label)
' with the amounts spent, writes those totals and their remainders into page labels, and then
' fills the profit, billability, efficiency and twelve-month earned-value charts. Each figure
' comes from SQL built as text. There is one form for a JET provider (IIF, FORMAT) and another for
' other providers (CASE, ROUND), chosen by the session's data provider. Project scope for every
' query comes from fp_ProjectIDStringInWhereClause, and rows are read through gf_GetDataTable or
' gf_ExecuteQueryScalar on the session connection. The method also sets one of fb_HasBudgetNumbers
' or fb_HasContractNumbers and calls fp_ProjectTimeLine with the same budget-or-contract choice.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Math

Imports System.Security

Imports System.Drawing
Imports System.Drawing.Color

Partial Class ProjectCenter_frmProjectCenterDetailsView
    Inherits BasePage

    ' Whether the project's budget, or its contract, has amounts (set by the comparison below).
    Private fb_HasBudgetNumbers, fb_HasContractNumbers As Boolean

#Region " functions "

    ''' <summary>
    ''' Runs straight through in this order: planned and spent amounts, then labels and their
    ''' colours, then the timeline, then the three billing charts, and last the earned-value chart.
    ''' The chart code writes into existing points by index (up to Points(3), Series(0) to Series(2)
    ''' with twelve points each), so the chart controls must already hold those points. Any
    ''' exception is traced and swallowed by the Catch, and the labels and charts set before it stay
    ''' as they were.
    ''' </summary>
    Private Sub fp_OverviewComparionChart(ByRef pIsToggle As Boolean)
        Try
            Dim ls_SQL As String = ""
            Dim ldt_Budget As DataTable = New DataTable
            Dim lb_BudgetComparison As Boolean
            ' In contract mode these Budget variables hold the contract amounts, so one display
            ' block below serves both modes. Each amount stays 0 unless a query returns a
            ' non-empty value for it.
            Dim ldec_BudgetServiceAmount As Double = 0
            Dim ldec_BudgetExpenseAmount As Double = 0
            Dim ldec_SpentServiceAmount As Double = 0
            Dim ldec_SpentExpenseAmount As Double = 0
            Dim ldec_ContractServiceAmount As Double = 0
            Dim ldec_ContractExpenseAmount As Double = 0
            Dim ldec_BAHours As Double = 0
            ' Only the budget branch sets this. In contract mode both the comparison hours and the
            ' remaining hours therefore show "-".
            Dim ldec_BudgetHours As Double = 0
            Dim ldec_SpentHours As Double = 0

            Dim ldr_row As DataRow
            ' The mode depends on this exact label text; any other text selects the contract
            ' comparison.
            If lblComparisonType.Text = "BUDGET COMPARISON" Then
                lb_BudgetComparison = True '"BUDGETED"
                lblComparisonType_Cost.Text = "Budgeted"
                lbl_cost.Text = Session("Budget_CustomLabel") & " Vs Spent"
            Else
                lblComparisonType_Cost.Text = "Contract"
                lbl_cost.Text = "Contract Vs Spent"
            End If
            If lb_BudgetComparison = True Then
                ' Service budget is the sum of hours times rate over the project's budget
                ' activities. For example, 40 h at 75 plus 10 h at 100 gives 4000. The LEFT JOIN
                ' keeps the project row even when it has no activities; SUM is then NULL, and the
                ' reads below turn that into 0.
                ls_SQL = "SELECT SUM(BudgetActivity.BAHours*BudgetActivity.BARate) AS [Budget Service],SUM(BudgetActivity.BAHours) AS [BudgetUnits] "
                ls_SQL += "FROM Project LEFT JOIN BudgetActivity ON Project.BudgetID=BudgetActivity.BudgetID "

                ls_SQL += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID")
                ldt_Budget = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 1, 10, fs_MaxRecords, True)

                If ldt_Budget IsNot Nothing Then
                    If ldt_Budget.Rows.Count > 0 Then
                        ldr_row = ldt_Budget.Rows(0)
                        ' Concatenating with "" turns a DBNull into an empty string, so a NULL sum
                        ' becomes 0 instead of reaching CDbl.
                        ldec_BudgetServiceAmount = CDbl(If(ldr_row("Budget Service") & "" <> "", ldr_row("Budget Service"), 0))
                        ldec_BudgetHours = CDbl(If(ldr_row("BudgetUnits") & "" <> "", ldr_row("BudgetUnits"), 0))
                    End If
                End If
                ' Cleared before the table variable is reused for the spent query.
                ldt_Budget = Nothing
                ' The JET form uses IIF and FORMAT to two decimals, and the other form uses CASE
                ' and ROUND. Both round each time row's hours times bill rate before summing, and
                ' both return three sums: service from TE rows, expense from the Amount of EL
                ' rows, and hours from TE rows.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ls_SQL = "SELECT SUM(IIF(DataTbl='TE',FORMAT(TEHours*TEBillRate,'0.00'),0)) AS [Service Spent], SUM(IIF(DataTbl='EL',Amount,0)) AS [Expense Spent], SUM(IIF(DataTbl='TE',TEHours,0)) AS [SPENT_HOURS] "
                Else
                    ls_SQL = "SELECT SUM(CASE WHEN DataTbl='TE' THEN ROUND(TEHours*TEBillRate,2) ELSE 0 END) AS [Service Spent], SUM(CASE WHEN DataTbl='EL' THEN Amount ELSE 0 END) AS [Expense Spent],SUM(CASE WHEN DataTbl='TE' THEN TEHours ELSE 0 END) AS [SPENT_HOURS] "
                End If

                ' A LEFT JOIN on ProjectID keeps a row for projects with no time or expense
                ' entries; their NULL sums read as 0.
                ls_SQL += "FROM Project LEFT JOIN TimeExpense ON Project.ProjectID=TimeExpense.ProjectID "

                ls_SQL += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID")
                ldt_Budget = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 1, 10, fs_MaxRecords, True)

                If ldt_Budget IsNot Nothing Then
                    If ldt_Budget.Rows.Count > 0 Then
                        ldr_row = ldt_Budget.Rows(0)
                        ldec_SpentServiceAmount = CDbl(If(ldr_row("Service Spent") & "" <> "", ldr_row("Service Spent"), 0))
                        ldec_SpentExpenseAmount = CDbl(If(ldr_row("Expense Spent") & "" <> "", ldr_row("Expense Spent"), 0))
                        ldec_SpentHours = CDbl(If(ldr_row("SPENT_HOURS") & "" <> "", ldr_row("SPENT_HOURS"), 0))
                    End If
                End If

                'GET BUDGETED EXPENSE AMOUNTS 
                ls_SQL = "SELECT SUM(BudgetExpense.BEUnits*BudgetExpense.BEAmt*(1+(BEMarkup/100))) AS [Budget Expense],SUM(BudgetExpense.BEUnits) AS [BudgetUnits] "
                ' Budget expense applies the markup percentage. For example, 10 units at 50 with
                ' BEMarkup 20 gives 10*50*1.2 = 600.
                ls_SQL += "FROM Project LEFT JOIN BudgetExpense ON Project.BudgetID=BudgetExpense.BudgetID "
                ls_SQL += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID")

                Dim ldt_BAEE As DataTable = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 1, 10, fs_MaxRecords, True)

                If ldt_BAEE IsNot Nothing Then
                    If ldt_BAEE.Rows.Count > 0 Then
                        ldr_row = ldt_BAEE.Rows(0)
                        ldec_BudgetExpenseAmount = CDbl(If(ldr_row("Budget Expense") & "" <> "", ldr_row("Budget Expense"), 0))

                    End If
                End If
            Else
                ' Contract amounts come straight from the project's contract columns, and spent
                ' amounts come from a TimeExpense subquery joined back on ProjectID. In this
                ' branch, spent service and expense skip rows with TEXtraWork set, and expense is
                ' priced as hours times cost rate. Spent hours still count every TE row.
                ls_SQL = "SELECT SUM(Project.ContractLaborAmount) AS [PROJECT_SERVICE_CONTRACT],SUM(Project.ContractExpAmount) AS [PROJECT_EXPENSE_CONTRACT],"
                ' The subquery has no GROUP BY, so it yields one row of totals across all matched
                ' projects, tagged with the largest ProjectID. MAX carries those single values
                ' into the aggregated outer row next to the summed contract columns.
                ls_SQL += "MAX(TEQuery.SERVICE_SPENT_AMOUNT) AS [SERVICE_SPENT_AMOUNT],MAX(TEQuery.EXPENSE_SPENT_AMOUNT) AS [EXPENSE_SPENT_AMOUNT],MAX(TEQuery.SPENT_HOURS) AS [SPENT_HOURS] "
                ls_SQL += "FROM Project "
                ls_SQL += "LEFT JOIN "
                ls_SQL += "("
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ls_SQL += "SELECT MAX(TimeExpense.ProjectID) AS ProjectID,SUM(IIF(DataTbl='TE' AND TEXtraWork=0,FORMAT(TEHours*TEBillRate,'0.00'),0)) AS [SERVICE_SPENT_AMOUNT],SUM(IIF(DataTbl='EL' AND TEXtraWork=0,FORMAT(TEHours*TECostRate,'0.00'),0)) AS [EXPENSE_SPENT_AMOUNT], SUM(IIF(DataTbl='TE',TEHours,0)) AS [SPENT_HOURS] "
                Else
                    ls_SQL += "SELECT MAX(TimeExpense.ProjectID) AS ProjectID,SUM(CASE WHEN DataTbl='TE' AND TEXtraWork=0 THEN ROUND(TEHours*TEBillRate,2) ELSE 0 END) AS [SERVICE_SPENT_AMOUNT],SUM(CASE WHEN DataTbl='EL' AND TEXtraWork=0 THEN ROUND(TEHours*TECostRate,2) ELSE 0 END) AS [EXPENSE_SPENT_AMOUNT],SUM(CASE WHEN DataTbl='TE' THEN TEHours ELSE 0 END) AS [SPENT_HOURS] "
                End If

                ls_SQL += "FROM TimeExpense "
                ls_SQL += "WHERE " & fp_ProjectIDStringInWhereClause("TimeExpense.ProjectID") & " "
                ls_SQL += ") TEQuery "
                ls_SQL += "ON Project.ProjectID=TEQuery.ProjectID "
                ls_SQL += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID") & " "

                ldt_Budget = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 1, 10, fs_MaxRecords, True)

                If ldt_Budget IsNot Nothing Then
                    If ldt_Budget.Rows.Count > 0 Then
                        ldr_row = ldt_Budget.Rows(0)
                        ' Same NULL-to-0 reading as in the budget branch. Contract service and
                        ' expense fill the same variables used for the budget figures.
                        ldec_BudgetServiceAmount = CDbl(If(ldr_row("PROJECT_SERVICE_CONTRACT") & "" <> "", ldr_row("PROJECT_SERVICE_CONTRACT"), 0))
                        ldec_BudgetExpenseAmount = CDbl(If(ldr_row("PROJECT_EXPENSE_CONTRACT") & "" <> "", ldr_row("PROJECT_EXPENSE_CONTRACT"), 0))

                        ldec_SpentServiceAmount = CDbl(If(ldr_row("SERVICE_SPENT_AMOUNT") & "" <> "", ldr_row("SERVICE_SPENT_AMOUNT"), 0))
                        ldec_SpentExpenseAmount = CDbl(If(ldr_row("EXPENSE_SPENT_AMOUNT") & "" <> "", ldr_row("EXPENSE_SPENT_AMOUNT"), 0))
                        ldec_SpentHours = CDbl(If(ldr_row("SPENT_HOURS") & "" <> "", ldr_row("SPENT_HOURS"), 0))

                    End If
                End If
            End If
            'check if HasBudgetnumbers or Has COntract Numbers
            If lb_BudgetComparison = True Then
                ' The flag is true only when planned service plus expense is positive; for
                ' example, 1000 and -1000 total 0 and leave it false. Only the flag for the
                ' current mode is assigned, and the other keeps whatever value it already had.
                fb_HasBudgetNumbers = ldec_BudgetServiceAmount + ldec_BudgetExpenseAmount > 0
            Else
                fb_HasContractNumbers = ldec_BudgetServiceAmount + ldec_BudgetExpenseAmount > 0
            End If


            ' Planned figures show "-" when zero, so a missing budget or contract is not shown as
            ' an amount. Spent figures below are shown even when zero.
            lblCompServiceAmount.Text = If(ldec_BudgetServiceAmount <> 0, FormatCurrency(CDec(ldec_BudgetServiceAmount), gs_DecimalPlacesForAmounts), "-")

            lblCompExpenseAmount.Text = If(ldec_BudgetExpenseAmount <> 0, FormatCurrency(CDec(ldec_BudgetExpenseAmount), gs_DecimalPlacesForAmounts), "-")
            lblCompTotalAmount.Text = If((ldec_BudgetServiceAmount + ldec_BudgetExpenseAmount) <> 0, FormatCurrency(CDec(ldec_BudgetServiceAmount + ldec_BudgetExpenseAmount), gs_DecimalPlacesForAmounts), "-")
            lblServiceSpentAmount.Text = FormatCurrency(CDec(ldec_SpentServiceAmount), gs_DecimalPlacesForAmounts)
            lblExpenseSpentAmount.Text = FormatCurrency(CDec(ldec_SpentExpenseAmount), gs_DecimalPlacesForAmounts)
            lblTotalSpentAmount.Text = FormatCurrency(CDec(ldec_SpentServiceAmount + ldec_SpentExpenseAmount), gs_DecimalPlacesForAmounts)
            ' Remaining is planned minus spent and is shown only when planned is nonzero. For
            ' example, planned service 1000 and spent 1200 gives -200, which the colour checks
            ' below paint red.
            lblServiceRemainingAmount.Text = If(ldec_BudgetServiceAmount <> 0, FormatCurrency(CDec(ldec_BudgetServiceAmount - ldec_SpentServiceAmount), gs_DecimalPlacesForAmounts), "-")
            lblExpenseRemainingAmount.Text = If(ldec_BudgetExpenseAmount <> 0, FormatCurrency(CDec(ldec_BudgetExpenseAmount - ldec_SpentExpenseAmount), gs_DecimalPlacesForAmounts), "-")
            lblTotalRemainingAmount.Text = If((ldec_BudgetServiceAmount + ldec_BudgetExpenseAmount) <> 0, FormatCurrency(((ldec_BudgetServiceAmount + ldec_BudgetExpenseAmount) - (ldec_SpentServiceAmount + ldec_SpentExpenseAmount)), gs_DecimalPlacesForAmounts), "-")

            ' Hours use the units decimal setting instead of the amount setting and have no
            ' currency symbol.
            lblComparisonHours.Text = If(ldec_BudgetHours <> 0, FormatNumber(CDec(ldec_BudgetHours), gs_DecimalPlacesForUnits), "-")
            lblSpentHours.Text = FormatNumber(CDec(ldec_SpentHours), gs_DecimalPlacesForUnits)
            lblRemainingHours.Text = If(ldec_BudgetHours <> 0, FormatNumber(CDec(ldec_BudgetHours - ldec_SpentHours), gs_DecimalPlacesForUnits), "-")

            ' All three charts drop vertical grid lines and draw horizontal ones in a light
            ' colour.
            Me.cht_ProfitAnalysis.ChartAreas("ChartArea1").AxisX.MajorGrid.Enabled = False
            Me.cht_ProfitAnalysis.ChartAreas("ChartArea1").AxisY.MajorGrid.LineColor = Drawing.Color.AntiqueWhite

            Me.cht_BillabilityAnalysis.ChartAreas("ChartArea1").AxisX.MajorGrid.Enabled = False
            Me.cht_BillabilityAnalysis.ChartAreas("ChartArea1").AxisY.MajorGrid.LineColor = Drawing.Color.AntiqueWhite

            Me.cht_EVGridProjects.ChartAreas("MainChartArea").AxisX.MajorGrid.Enabled = False
            Me.cht_EVGridProjects.ChartAreas("MainChartArea").AxisY.MajorGrid.LineColor = Drawing.Color.AntiqueWhite

            ' The colour is decided from the label text, not from the number, so it depends on the
            ' formatted text converting back to a number. The "-" placeholder fails IsNumeric and
            ' stays black.
            If IsNumeric(lblServiceRemainingAmount.Text) Then
                If CDec(lblServiceRemainingAmount.Text) < 0 Then
                    lblServiceRemainingAmount.ForeColor = Red
                Else
                    lblServiceRemainingAmount.ForeColor = Black
                End If
            Else
                lblServiceRemainingAmount.ForeColor = Black
            End If
            If IsNumeric(lblExpenseRemainingAmount.Text) Then
                If CDec(lblExpenseRemainingAmount.Text) < 0 Then
                    lblExpenseRemainingAmount.ForeColor = Red
                Else
                    lblExpenseRemainingAmount.ForeColor = Black
                End If
            Else
                lblExpenseRemainingAmount.ForeColor = Black
            End If
            If IsNumeric(lblTotalRemainingAmount.Text) Then
                If CDec(lblTotalRemainingAmount.Text) < 0 Then
                    lblTotalRemainingAmount.ForeColor = Red
                Else
                    lblTotalRemainingAmount.ForeColor = Black
                End If
            Else
                lblTotalRemainingAmount.ForeColor = Black
            End If
            ' Same rule for hours. In contract mode this label is always "-" and so always black.
            If IsNumeric(lblRemainingHours.Text) Then
                If CDec(lblRemainingHours.Text) < 0 Then
                    lblRemainingHours.ForeColor = Red
                Else
                    lblRemainingHours.ForeColor = Black
                End If
            Else
                lblRemainingHours.ForeColor = Black
            End If

            ' Called after the comparison labels are filled, with the same budget-or-contract
            ' choice.
            Call fp_ProjectTimeLine(lb_BudgetComparison)
            'Billabiltiy Analysis & Profit Analysis
            Dim ldt_BillabiltiyAnalysis As DataTable
            Dim ldt_BillabiltiyAnalysisTbl As DataTable
            Dim ldt_BudgetBillabilityAnalysis As DataTable
            Dim ldt_EfficiencyAnalysisTbl As DataTable
            Dim lsng_TotalTEInvAmt As Double

            If Session("gs_DataProvider").ToUpper = "JET" Then
                ' Billable covers TEBill rows. Expense lines count at cost plus ELMarkUp percent,
                ' and time lines count at hours times bill rate, scaled by WUD when TEBillStatus
                ' is 'P'. For example, 2 at cost 100 with markup 10 gives 200+20 = 220, and 8 h at
                ' 50 with status 'P' and WUD 0.9 gives 360.
                ls_SQL = "SELECT SUM(IIF(TimeExpense.TEBill <> 0,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),(TEHours*TEBillRate* IIF(TEBillStatus='P',WUD,1))),0)) AS Billable,"
                ' Billed is a 0.00 placeholder column that keeps the table's shape; it is
                ' overwritten below with the invoiced total.
                ls_SQL += "0.00 AS Billed,"
                ' Un-Billed counts billable rows whose status is not 'P' (or is NULL), at full
                ' rate without WUD.
                ls_SQL += "SUM(IIF(TimeExpense.TEBill <> 0 AND (TimeExpense.TEBillStatus <> 'P' OR TimeExpense.TEBillStatus IS NULL) ,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),TEHours*TEBillRate),0)) AS [Un-Billed],"
                ' Non Billable counts TEBill = 0 rows, priced the same way as billable rows.
                ls_SQL += "SUM(IIF(TimeExpense.TEBill = 0 ,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),TEHours*TEBillRate),0)) AS [Non Billable],"

                ' Cost is expense hours times cost rate, or aHours times cost rate for time rows.
                ' Profit, on the next line, is the Billable sum minus this Cost sum.
                ls_SQL += "SUM(IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate),aHours*TECostRate)) AS Cost,"

                ls_SQL += "SUM(IIF(TimeExpense.TEBill <> 0,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),(TEHours*TEBillRate*IIF(TEBillStatus='P',WUD,1))),0)) - SUM(IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate),aHours*TECostRate))  AS Profit "
            Else
                ls_SQL = "SELECT SUM(CASE  WHEN TimeExpense.TEBill <>  0 THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate* CASE WHEN TEBillStatus='P' THEN WUD ELSE 1 END) END ELSE 0 END) AS Billable,"
                ls_SQL += "0.00 AS Billed,"
                ls_SQL += "SUM(CASE  WHEN TimeExpense.TEBill <>  0 AND (TimeExpense.TEBillStatus <> 'P' OR TimeExpense.TEBillStatus IS NULL) THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate) END ELSE 0 END) AS [Un-Billed],"
                ls_SQL += "SUM(CASE  WHEN TimeExpense.TEBill =  0  THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100)  ELSE (TEHours*TEBillRate) END ELSE 0 END) AS [Non Billable],"

                ls_SQL += "SUM(CASE  WHEN TimeExpense.DataTbl='EL' THEN (TEHours*TECostRate) ELSE (aHours*TECostRate) END) AS Cost,"

                ls_SQL += "SUM(CASE  WHEN TimeExpense.TEBill <>  0 THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate * CASE WHEN TEBillStatus='P' THEN WUD ELSE 1 END) END ELSE 0 END)- SUM(CASE  WHEN TimeExpense.DataTbl='EL' THEN (TEHours*TECostRate) ELSE (aHours*TECostRate) END) AS Profit "
            End If
            ' The INNER JOIN limits the totals to entries whose project exists.
            ls_SQL += "FROM TimeExpense INNER JOIN Project ON Project.ProjectID=TimeExpense.ProjectID WHERE " & fp_ProjectIDStringInWhereClause("TimeExpense.ProjectID")
            ldt_BillabiltiyAnalysis = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 1, 10, fs_MaxRecords, True)

            ''GET BILLED AMOUNT
            ls_SQL = "SELECT (SUM(ServiceAmt)+ SUM(ServiceTaxAmt)+ SUM(ExpAmt)+ SUM(ExpTaxAmt)) AS Billed  FROM TransactionTable "
            ' Only transactions with no PayID count toward Billed; it adds service, service tax,
            ' expense and expense tax.
            ls_SQL += "WHERE " & fp_ProjectIDStringInWhereClause("TransactionTable.ProjectID") & " "
            ls_SQL += "AND (TransactionTable.PayID IS NULL);"

            ' This total replaces the placeholder Billed value of the first row.
            lsng_TotalTEInvAmt = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"), "Double")
            If Not ldt_BillabiltiyAnalysis Is Nothing Then
                If ldt_BillabiltiyAnalysis.Rows.Count > 0 Then
                    ' Both paths leave Billed equal to this total. When the total is 0, either arm
                    ' of the nested test writes 0.
                    If lsng_TotalTEInvAmt <> 0 Then
                        ldt_BillabiltiyAnalysis.Rows(0)("Billed") = lsng_TotalTEInvAmt
                    Else
                        If ldt_BillabiltiyAnalysis.Rows(0)("Billed") = 0 Then
                            ldt_BillabiltiyAnalysis.Rows(0)("Billed") = 0
                        Else
                            ldt_BillabiltiyAnalysis.Rows(0)("Billed") = lsng_TotalTEInvAmt
                        End If
                    End If
                End If
                ' Three views of the same row are built, one per chart, each keeping only the
                ' columns that chart plots.
                ldt_BillabiltiyAnalysisTbl = New DataTable
                ldt_BudgetBillabilityAnalysis = New DataTable
                ldt_EfficiencyAnalysisTbl = New DataTable
                ' Copy gives each chart its own table, so removing columns from one leaves the
                ' others whole. The profit view keeps Billable, Cost and Profit at indexes 0 to 2.
                ldt_BillabiltiyAnalysisTbl = ldt_BillabiltiyAnalysis.Copy
                ldt_BillabiltiyAnalysisTbl.Columns.Remove(ldt_BillabiltiyAnalysisTbl.Columns("Billed"))
                ldt_BillabiltiyAnalysisTbl.Columns.Remove(ldt_BillabiltiyAnalysisTbl.Columns("Un-Billed"))
                ldt_BillabiltiyAnalysisTbl.Columns.Remove(ldt_BillabiltiyAnalysisTbl.Columns("Non Billable"))

                ' The billability view keeps Billable, Billed, Un-Billed and Non Billable at
                ' indexes 0 to 3, matching points 0 to 3 below.
                ldt_BudgetBillabilityAnalysis = ldt_BillabiltiyAnalysis.Copy
                ldt_BudgetBillabilityAnalysis.Columns.Remove(ldt_BudgetBillabilityAnalysis.Columns("Cost"))
                ldt_BudgetBillabilityAnalysis.Columns.Remove(ldt_BudgetBillabilityAnalysis.Columns("Profit"))

                ' The efficiency view keeps only Billable and Non Billable.
                ldt_EfficiencyAnalysisTbl = ldt_BillabiltiyAnalysis.Copy
                ldt_EfficiencyAnalysisTbl.Columns.Remove(ldt_EfficiencyAnalysisTbl.Columns("Billed"))
                ldt_EfficiencyAnalysisTbl.Columns.Remove(ldt_EfficiencyAnalysisTbl.Columns("Un-Billed"))
                ldt_EfficiencyAnalysisTbl.Columns.Remove(ldt_EfficiencyAnalysisTbl.Columns("Cost"))
                ldt_EfficiencyAnalysisTbl.Columns.Remove(ldt_EfficiencyAnalysisTbl.Columns("Profit"))


                ''CHECK IF PROFIT ANALYSIS HAS AN ACCESS RIGHT 
                If Session("AllowAccess_ProfitAnalysis") = True Then
                    ' Lookups such as "BILLABLE" find "Billable" because DataTable resolves column
                    ' names case-insensitively when no exact-case match exists.
                    Me.cht_ProfitAnalysis.DataSource = ldt_BillabiltiyAnalysisTbl
                    ' SetValueXY below sets Y again and also sets the column name as X. Both paths
                    ' read NULL as 0.
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(0).YValues = {IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)("BILLABLE") & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)("BILLABLE"), 0)}
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(1).YValues = {IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)("COST") & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)("COST"), 0)}
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(2).YValues = {IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)("PROFIT") & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)("PROFIT"), 0)}

                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(0).SetValueXY(ldt_BillabiltiyAnalysisTbl.Columns(0).ToString(), CDbl(IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)(0) & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)(0), 0)))
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(1).SetValueXY(ldt_BillabiltiyAnalysisTbl.Columns(1).ToString(), CDbl(IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)(1) & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)(1), 0)))
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(2).SetValueXY(ldt_BillabiltiyAnalysisTbl.Columns(2).ToString(), CDbl(IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)(2) & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)(2), 0)))

                    ' The point labels show the same values formatted as currency.
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(0).Label = Format(CDbl(IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)(0) & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)(0), 0)), "Currency")
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(1).Label = Format(CDbl(IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)(1) & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)(1), 0)), "Currency")
                    Me.cht_ProfitAnalysis.Series("BILLABLE").Points(2).Label = Format(CDbl(IIf(ldt_BillabiltiyAnalysisTbl.Rows(0)(2) & "" <> "", ldt_BillabiltiyAnalysisTbl.Rows(0)(2), 0)), "Currency")
                    Me.cht_ProfitAnalysis.DataBind()
                Else
                    ' Without profit access, the chart is hidden and the field released, and the
                    ' billability chart is widened to take its space.
                    Me.cht_ProfitAnalysis.Attributes.CssStyle("display") = "none" 'set profit analysis to invisible
                    Me.cht_ProfitAnalysis = Nothing

                    'expand the Billablity Analysis chart
                    Me.cht_BillabilityAnalysis.Attributes.CssStyle("margin-left") = "65px"
                    Me.cht_BillabilityAnalysis.Attributes.CssStyle("width") = "700px"

                End If

                ' Points 0 to 3 take Billable, Billed, Un-Billed and Non Billable, in the column
                ' order left by the copy above.
                Me.cht_BillabilityAnalysis.DataSource = ldt_BudgetBillabilityAnalysis
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(0).YValues = {IIf(ldt_BudgetBillabilityAnalysis.Rows(0)("BILLABLE") & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)("BILLABLE"), 0)}
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(1).YValues = {IIf(ldt_BudgetBillabilityAnalysis.Rows(0)("BILLED") & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)("BILLED"), 0)}
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(2).YValues = {IIf(ldt_BudgetBillabilityAnalysis.Rows(0)("UN-BILLED") & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)("UN-BILLED"), 0)}
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(3).YValues = {IIf(ldt_BudgetBillabilityAnalysis.Rows(0)("NON BILLABLE") & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)("NON BILLABLE"), 0)}

                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(0).SetValueXY(ldt_BudgetBillabilityAnalysis.Columns(0).ToString(), CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(0) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(0), 0)))
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(1).SetValueXY(ldt_BudgetBillabilityAnalysis.Columns(1).ToString(), CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(1) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(1), 0)))
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(2).SetValueXY(ldt_BudgetBillabilityAnalysis.Columns(2).ToString(), CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(2) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(2), 0)))
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(3).SetValueXY(ldt_BudgetBillabilityAnalysis.Columns(3).ToString(), CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(3) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(3), 0)))

                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(0).Label = Format(CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(0) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(0), 0)), "Currency")
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(1).Label = Format(CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(1) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(1), 0)), "Currency")
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(2).Label = Format(CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(2) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(2), 0)), "Currency")
                Me.cht_BillabilityAnalysis.Series("BILLABLE").Points(3).Label = Format(CDbl(IIf(ldt_BudgetBillabilityAnalysis.Rows(0)(3) & "" <> "", ldt_BudgetBillabilityAnalysis.Rows(0)(3), 0)), "Currency")

                ''efficiency
                Me.cht_Efficiency.DataSource = ldt_EfficiencyAnalysisTbl
                ' The efficiency chart gets Billable and Non Billable as points 0 and 1, with
                ' currency tooltips.
                If ldt_EfficiencyAnalysisTbl.Rows.Count > 0 Then
                    'CHECK IF BILLABLE OR NONBILLABLE IS NULL OR EMPTY
                    Me.cht_Efficiency.Series("BILLABLE").Points(0).ToolTip = Format(IIf(ldt_EfficiencyAnalysisTbl.Rows(0)("BILLABLE").ToString & "" <> "", ldt_EfficiencyAnalysisTbl.Rows(0)("BILLABLE").ToString, ""), "currency")
                    Me.cht_Efficiency.Series("BILLABLE").Points(1).ToolTip = Format(IIf(ldt_EfficiencyAnalysisTbl.Rows(0)("NON BILLABLE").ToString & "" <> "", ldt_EfficiencyAnalysisTbl.Rows(0)("NON BILLABLE").ToString, ""), "currency")
                    ' The Y values are passed as the cells' text, with 0 when the text is empty.
                    Me.cht_Efficiency.Series("BILLABLE").Points(0).YValues = {IIf(ldt_EfficiencyAnalysisTbl.Rows(0)("BILLABLE").ToString & "" <> "", ldt_EfficiencyAnalysisTbl.Rows(0)("BILLABLE").ToString, 0)}
                    Me.cht_Efficiency.Series("BILLABLE").Points(1).YValues = {IIf(ldt_EfficiencyAnalysisTbl.Rows(0)("NON BILLABLE").ToString & "" <> "", ldt_EfficiencyAnalysisTbl.Rows(0)("NON BILLABLE").ToString, 0)}
                    ' At most one label is cleared: Billable's if its text is "0", otherwise Non
                    ' Billable's if its text is "0". The test compares text, so it matches only a
                    ' value that renders exactly as "0".
                    If ldt_EfficiencyAnalysisTbl.Rows(0)("BILLABLE").ToString = "0" Then
                        Me.cht_Efficiency.Series("BILLABLE").Points(0).IsValueShownAsLabel = False
                        Me.cht_Efficiency.Series("BILLABLE").Points(0).Label = ""
                    ElseIf ldt_EfficiencyAnalysisTbl.Rows(0)("NON BILLABLE").ToString = "0" Then
                        Me.cht_Efficiency.Series("BILLABLE").Points(1).IsValueShownAsLabel = False
                        Me.cht_Efficiency.Series("BILLABLE").Points(1).Label = ""
                    End If
                End If
                Me.cht_Efficiency.DataBind()
            Else
                ' Reached only when the billability query returns no table; all three billing
                ' charts are hidden.
                Me.cht_BillabilityAnalysis.Visible = False
                Me.cht_Efficiency.Visible = False
                Me.cht_ProfitAnalysis.Visible = False
            End If

            ''Earned Value
            Dim ldt_EVGridProjects As DataTable = New DataTable
            ls_SQL = String.Empty
            Dim alID = New ArrayList
            Dim alText = New ArrayList
            Dim alYear = New ArrayList

            ' Length of the earned-value window in months.
            Dim li_Month As Integer = 12
            'set the beginning month
            For l As Integer = 0 To CInt(Abs(DateDiff(DateInterval.Month, DateAdd(DateInterval.Month, li_Month, Today), Today)) - 1)
                ' Three parallel lists share one index: month number, month abbreviation and year,
                ' all used to build matching SQL columns.
                alID.Add(DateAdd(DateInterval.Month, l, DateAdd(DateInterval.Month, -li_Month, Today)).Month)
                alText.Add(DateAdd(DateInterval.Month, l, DateAdd(DateInterval.Month, -li_Month, Today)).ToString("MMM"))
                alYear.Add(DateAdd(DateInterval.Month, l, DateAdd(DateInterval.Month, -li_Month, Today)).Year)
            Next
            ' Three rows are joined with UNION ALL in this order: Actual Cost, Earned Value Actual
            ' and Earned Value. Each row is a text label followed by one column per month, named
            ' by the month abbreviation, so all three SELECTs share the same column list.
            ls_SQL = "SELECT 'Actual Cost',"
            For i As Integer = 0 To alID.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Actual cost per month uses aHours times cost rate for TE rows and hours
                    ' times cost rate for the others, filtered on TEDate's month and year.
                    ls_SQL += "SUM(IIF(MONTH((TEDate))=" & alID(i) & " AND YEAR((TEDate))=" & alYear(i) & ",IIF(DataTbl='TE',(aHours*TECostRate),(TEHours*TeCostRate)),0)) AS '" & alText(i) & "', "
                Else
                    ls_SQL += "SUM(CASE WHEN MONTH(TEDate)=" & alID(i) & " AND YEAR(TEDate)=" & alYear(i) & " THEN CASE WHEN DataTbl='TE' THEN (aHours*TECostRate) ELSE (TEHours*TeCostRate) END ELSE 0 END) AS '" & alText(i) & "', "
                End If
            Next
            ' Each month column is written with a trailing ", ", so cutting at the last comma
            ' removes the final separator before FROM.
            ls_SQL = ls_SQL.Remove(ls_SQL.LastIndexOf(","))
            ls_SQL += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " "
            ls_SQL += "UNION ALL "
            ls_SQL += "SELECT 'Earned Value Actual',"
            For i As Integer = 0 To alID.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Earned Value Actual counts billable rows only: TE rows at hours times bill
                    ' rate, other rows at their Amount.
                    ls_SQL += "SUM(IIF(MONTH((TEDate))=" & alID(i) & " AND YEAR((TEDate))=" & alYear(i) & " AND TEBill <> 0,IIF(DataTbl='TE',(TEHours*TEBillRate),(Amount)),0)) AS '" & alText(i) & "', "
                Else
                    ls_SQL += "SUM(CASE WHEN MONTH(TEDate)=" & alID(i) & " AND YEAR(TEDate)=" & alYear(i) & " AND TEBill <> 0 THEN CASE WHEN DataTbl='TE' THEN (TEHours*TEBillRate) ELSE (Amount) END ELSE 0 END) AS '" & alText(i) & "', "
                End If
            Next
            ls_SQL = ls_SQL.Remove(ls_SQL.LastIndexOf(","))
            ls_SQL += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " "
            ls_SQL += "UNION ALL "

            ls_SQL += "SELECT 'Earned Value',"
            For i As Integer = 0 To alID.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Earned Value sums invoice amounts by the invoice date's month and year.
                    ls_SQL += "SUM(IIF(MONTH((InvoiceDate))=" & alID(i) & " AND YEAR((InvoiceDate))=" & alYear(i) & ",(TransactionInvBillAmt),0)) AS '" & alText(i) & "', "
                Else
                    ls_SQL += "SUM(CASE WHEN MONTH(InvoiceDate)=" & alID(i) & " AND YEAR(InvoiceDate)=" & alYear(i) & " THEN (TransactionInvBillAmt) ELSE 0 END) AS '" & alText(i) & "', "
                End If
            Next
            ls_SQL = ls_SQL.Remove(ls_SQL.LastIndexOf(","))
            ' Only invoiced, unpaid transactions count: the invoice number is not '0' and PayID is
            ' NULL.
            ls_SQL += "FROM Transactiontable WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND PayID IS NULL AND TransactionInvNum <> '0'  "

            ldt_EVGridProjects = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 1, 10, fs_MaxRecords, True)
            If Not ldt_EVGridProjects Is Nothing Then


                ' Dropping the label column leaves the twelve month columns at indexes 0 to 11.
                ldt_EVGridProjects.Columns.Remove(ldt_EVGridProjects.Columns(0))
                Me.cht_EVGridProjects.DataSource = ldt_EVGridProjects
                Dim ldec_ev2 As Double = 0

                If ldt_EVGridProjects.Rows.Count > 0 Then
                    ' Row i feeds series i, so the chart's series order must follow the UNION
                    ' order. Column j feeds point j, and a NULL month plots as 0 through ldec_ev2.
                    For i As Integer = 0 To ldt_EVGridProjects.Rows.Count - 1
                        For j As Integer = 0 To 11
                            If ldt_EVGridProjects.Rows(i)(j) & "" <> "" Then
                                Me.cht_EVGridProjects.Series(i).Points(j).YValues = {CDbl(ldt_EVGridProjects.Rows(i)(j))}
                                Me.cht_EVGridProjects.Series(i).Points(j).SetValueXY(ldt_EVGridProjects.Columns(j).ToString(), CDbl(ldt_EVGridProjects.Rows(i)(j)))
                                Me.cht_EVGridProjects.Series(i).Points(j).ToolTip = Format(CDbl(ldt_EVGridProjects.Rows(i)(j)), "Currency")
                            Else
                                Me.cht_EVGridProjects.Series(i).Points(j).YValues = {CDbl(ldec_ev2)}
                                Me.cht_EVGridProjects.Series(i).Points(j).SetValueXY(ldt_EVGridProjects.Columns(j).ToString(), CDbl(ldec_ev2))
                                Me.cht_EVGridProjects.Series(i).Points(j).ToolTip = Format(CDbl(ldec_ev2), "Currency")
                            End If
                        Next

                    Next ''i
                End If
                Me.cht_EVGridProjects.DataBind()
            Else
                ' With no table returned, the earned-value chart is hidden.
                Me.cht_EVGridProjects.Visible = False
            End If

        Catch ex As Exception
            ' The error is only traced; the page still renders whatever was set before it.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try


    End Sub

#End Region

End Class
