Imports System.Data.OleDb

Partial Public Class Project_ProjectEdit
    Inherits BasePage

    ''' <summary>
    ''' Recomputes a project's cost, billing, retainer and unbilled totals for the date range in
    ''' txtFromDate and txtToDate. It covers either the project in lblID alone or, when
    ''' chkCumulativeData is checked, the list of projects from ff_GetAllChildNodes. Each total is
    ''' kept three ways: in the matching f_dtProject row, in an UPDATE statement built up in Paid
    ''' and run near the end, and in the page labels. Several labels are assigned twice, and the
    ''' later value is the one that renders.
    ''' </summary>
    Private Sub fp_RefreshProjectTotals()
        Dim qsql As String
        Dim rsql As String
        Dim ssql As String
        Dim ProjID As String
        Dim ProjectID As String
        Dim SpentAmt As Double
        Dim dblAmtRemaining As Double
        Dim TxtSpent As Double
        Dim txtRemHours As Double
        Dim txtRemAmt As Double
        Dim GridVal As Object
        Dim rw As Object
        Dim clmID As Short
        Dim colHours As Short
        Dim colUnits As Short
        Dim rowIndex As Integer
        Dim rowCount As Integer
        Dim EnteredVals As Object
        Dim BalAmtRem As Object
        Dim SumPaid As Object
        Dim totExpCost As Object
        Dim allocAmt As Object
        Dim dblTotalLaborCost As Double
        Dim dblTotalExpCost As Double
        Dim dblTotalLaborBill As Double
        Dim dblExtraExpBilled As Double
        Dim dblExpBilled As Double
        Dim dr As IDataReader
        Dim sql As String
        Dim dblTotalAmtBilled As Double
        Dim dblTotalAmtPaid As Double
        Dim dblTotalRetainerPaid As Double
        Dim dblRetAmtApplied As Double
        Dim dblRetainerPaidAmtApplied As Double
        'Field Variables
        Dim dblTotalLaborCostAmt As Double
        Dim dblTotalExpCostAmt As Double
        Dim total As Double
        Dim dblNetLaborBillAmt As Double
        Dim dblTotalLaborBillAmt As Double
        Dim dblTotalExpBillAmt As Double
        Dim dblTotalExpBillable As Double
        Dim dblTotNonReimbExpCost As Double
        Dim dblTotReimbExpCost As Double
        Dim dblTotalAmtBillable As Double
        Dim CliRetainerAvl As Double
        Dim Decimal_Places As Short

        Dim MinDate As String
        Dim MaxDate As String
        ' The project ID is read from lblID rather than from the request. An empty label ends the
        ' method before any query runs.
        ProjID = lblID.Text
        'Check if Decimal_Places set for this module
        Decimal_Places = CShort(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, ""))
        ' A stored 0 is replaced by 2, so Session("Decimal_Places") is never zero after this step.
        ' A setting of "0" yields 2 and "3" yields 3. This runs before the ID check, so the
        ' session value is updated even when the method then exits. The setting must parse with
        ' CShort, and this conversion sits outside the Try.
        If Decimal_Places <> 0 Then
            Session("Decimal_Places") = Decimal_Places
        Else
            Session("Decimal_Places") = 2
        End If
        ' nformat is the FORMAT pattern used by the non-SQL branch of the queries. Every comma in
        ' the session's NumberFormat becomes a dot.
        Dim nformat As String = CStr(Session("NumberFormat")).Replace(",", ".")

        ' Exits before the Try, so for an empty ID neither the Finally block nor
        ' fp_ImplementProjectSecurity runs.
        If ProjID = "" Then Exit Sub
        'Initialize
        ProjectID = ""
        ' Cleared before the Try, so the Finally block's gp_CloseReader receives Nothing if a
        ' failure happens before the first reader opens.
        dr = Nothing
        Dim strProjList As String = String.Empty

        Try
            ' Both dates go through CDate, then MakeUSDATE. Text that CDate cannot read throws
            ' into the outer handler, so nothing is queried or saved. The resulting strings are
            ' inclusive bounds in every query: quoted for the SQL provider and wrapped in # for
            ' the other branch.
            MinDate = MakeUSDATE(CDate(txtFromDate.Text), False)
            MaxDate = MakeUSDATE(CDate(txtToDate.Text), False)
            If chkCumulativeData.Checked Then
                ' The returned text goes straight inside each IN (...) clause, so it has to be in
                ' the same quoted, comma-separated form as the single-ID case below.
                strProjList = ff_GetAllChildNodes(ProjID)
            Else
                ' Single quotes are doubled for the SQL literal, so an ID of AB'1 becomes 'AB''1'.
                strProjList = "'" & ProjID.Replace("'", "''") & "'"
            End If

            ' Placeholder text that the formatted net labor cost replaces further down. If an
            ' exception ends the method first, this text is what shows.
            lblNetLaborCost.Text = String.Format("Currency")
            'Get Labor Totals from Time Entry Table
            fp_PopulateProjectDataTable(False)
            ' The ID is quote-doubled the same way for the DataTable filter expression. If no row
            ' matches, the method leaves through the Finally block without running the UPDATE or
            ' fp_ImplementProjectSecurity.
            Dim rowProject() As DataRow = f_dtProject.Select("ProjectID = '" & ProjID.Replace("'", "''") & "'")
            If rowProject.Length < 1 Then
                Exit Sub
            End If
            Dim Paid As String
            Paid = ""
            ''''''''''Get net cost amounts
            'Applies formatted currency string result to SQL statements based upon Provider
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ' The provider decides how each row's cost is rounded before summing. The SQL
                ' provider casts to DECIMAL(14,4) and rounds to Session("Decimal_Places"), while
                ' the other branch formats with nformat. Rounding happens per row, so a cost rate
                ' of 33.333 for 1.5 hours contributes 50.00 at two places, not 49.9995.
                sql = "SELECT Sum(ROUND(CAST(TimeEntry.TECostRate*TimeEntry.aHours AS DECIMAL(14,4))," & Session("Decimal_Places") & ")) AS qResult, "
            Else : sql = "SELECT Sum(FORMAT(TimeEntry.TECostRate*TimeEntry.aHours,'" & nformat & "')) AS qResult, "
            End If
            sql = sql & "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours "
            sql = sql & "FROM timeentry "
            ' TEXtraWork=0 selects regular entries, and the next query uses -1 for extra work.
            ' Between them the two queries cover only entries flagged 0 or -1.
            sql = sql & "WHERE (((TimeEntry.ProjectID)IN(" & strProjList & ") "
            sql = sql & ")AND ((TimeEntry.TEXtraWork)=0)) "
            ' The SQL provider gets date literals in single quotes; every other provider gets #
            ' delimiters. Both bounds are inclusive, so an entry dated on MaxDate counts.
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeEntry.TEDate >= '" & MinDate & "' AND TimeEntry.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeEntry.TEDate >= #" & MinDate & "# AND TimeEntry.TEDate <=#" & MaxDate & "#)"
            End Select
            Try
                dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
                If dr.Read Then
                    ' dblTotalLaborBill collects summed TEHours and dblAmtRemaining collects
                    ' summed aHours. They become Calc_Total_BHours and Calc_Total_AHours. A NULL
                    ' sum, which a query matching no rows returns, leaves the variable at 0.
                    If Not IsDBNull(dr.Item("qResult")) Then dblTotalLaborCost = dr.Item("qResult")
                    If Not IsDBNull(dr.Item("qTEHours")) Then dblTotalLaborBill = dr.Item("qTEHours")
                    If Not IsDBNull(dr.Item("qaHours")) Then dblAmtRemaining = dr.Item("qaHours")
                End If
                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                ' Only this first reader block rethrows. A failure here reaches the outer handler
                ' and the UPDATE never runs. The later reader blocks log the error and continue
                ' with zero for the failed total.
                Throw
            Finally
                gp_CloseReader(dr)
            End Try
            ' The in-memory row and the UPDATE text are kept in step: each total is stored in the
            ' row and appended to Paid as column=value.
            rowProject(0).Item("calc_TotLaborCostWOExtra") = CDec(dblTotalLaborCost)
            'Prepare Data UpdateString
            Paid = "UPDATE Project SET "
            ' Paid holds the UPDATE statement, starting with this first assignment. Later totals
            ' are appended with a leading comma, and the WHERE clause is added last. This first
            ' value is converted with CStr only, while the later ones pass through FormatNumber
            ' with gs_DecimalPlacesForAmounts first.
            Paid = Paid & "calc_TotLaborCostWOExtra=" & gf_ConvertNumToUSDecimal(CStr(dblTotalLaborCost))
            ''''''''''Get net cost amounts from extras
            If Session("gs_DataProvider") = "SQL" Then
                sql = "SELECT Sum(ROUND(CAST(TimeEntry.TECostRate*TimeEntry.aHours AS DECIMAL(14,4))," & Session("Decimal_Places") & ")) AS qResult, "
            Else : sql = "SELECT Sum(FORMAT(TimeEntry.TECostRate*TimeEntry.aHours,'" & nformat & "')) AS qResult, "
            End If
            sql = sql & "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours "
            sql = sql & "From TimeEntry "
            sql = sql & "WHERE (((TimeEntry.ProjectID) IN(" & strProjList & ") "
            sql = sql & ")AND ((TimeEntry.TEXtraWork)=-1)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeEntry.TEDate >= '" & MinDate & "' AND TimeEntry.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeEntry.TEDate >= #" & MinDate & "# AND TimeEntry.TEDate <=#" & MaxDate & "#)"
            End Select
            Try
                dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
                If dr.Read Then
                    If Not IsDBNull(dr.Item("qResult")) Then dblTotalExpCost = dr.Item("qResult")
                    ' Extra-work hours are added to the regular hours from the first query, so
                    ' Calc_Total_BHours covers both. For example, 40 regular and 5 extra hours
                    ' give 45.
                    If Not IsDBNull(dr.Item("qTEHours")) Then dblTotalLaborBill += dr.Item("qTEHours")
                    If Not IsDBNull(dr.Item("qaHours")) Then dblAmtRemaining += dr.Item("qaHours")
                End If
                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try
            ' dblTotalExpCost holds the extra-work labor cost here. It feeds
            ' calc_TotLaborCostExtra and later the total labor cost.
            rowProject(0).Item("calc_TotLaborCostExtra") = CDec(dblTotalExpCost)
            Paid = Paid & ",calc_TotLaborCostExtra=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalExpCost), gs_DecimalPlacesForAmounts))
            rowProject(0).Item("Calc_Total_BHours") = CDec(dblTotalLaborBill)
            Paid = Paid & ",Calc_Total_BHours=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalLaborBill), gs_DecimalPlacesForAmounts))
            rowProject(0).Item("Calc_Total_AHours") = CDec(dblAmtRemaining)
            Paid = Paid & ",Calc_Total_AHours=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblAmtRemaining), gs_DecimalPlacesForAmounts))
            '''Get Amount Billable from Time Entry Table
            If Session("gs_DataProvider") = "SQL" Then
                ' The billable amount per entry is the bill rate raised by the three tax
                ' percentages, times TEHours. For example, a rate of 100 with taxes 5, 2 and 0
                ' gives 107 per hour, and 3 hours give 321. Only entries with TEBill=-1 count.
                sql = "SELECT Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("Decimal_Places") & ")) AS qResult "
            Else : sql = "SELECT Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & nformat & "')) AS qResult "
            End If
            sql = sql & "FROM TimeEntry "
            sql = sql & "WHERE (((TimeEntry.ProjectID)IN(" & strProjList & ") "
            sql = sql & ")AND ((TimeEntry.TEXtraWork)=0)) AND (TimeEntry.TEBill=-1) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeEntry.TEDate >= '" & MinDate & "' AND TimeEntry.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeEntry.TEDate >= #" & MinDate & "# AND TimeEntry.TEDate <=#" & MaxDate & "#)"
            End Select
            Try
                dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
                If dr.Read Then
                    If Not IsDBNull(dr.Item("qResult")) Then dblNetLaborBillAmt = dr.Item("qResult")
                End If
                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try
            rowProject(0).Item("calc_TotalLaborBillAmtWOExtra") = CDec(dblNetLaborBillAmt)
            Paid = Paid & ",calc_TotalLaborBillAmtWOExtra=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblNetLaborBillAmt), gs_DecimalPlacesForAmounts))
            '''''''''''Get Amount Billable from Time Entry Extras
            If Session("gs_DataProvider") = "SQL" Then
                sql = "SELECT Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("Decimal_Places") & ")) AS qResult "
            Else : sql = "SELECT Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & nformat & "')) AS qResult "
            End If
            sql = sql & "From TimeEntry "
            sql = sql & "WHERE (((TimeEntry.ProjectID)IN(" & strProjList & ") "
            ' Same taxed formula, restricted to billable extra-work entries. The result is read as
            ' a scalar rather than through a reader and becomes calc_TotalExtraLaborBillAmt.
            sql = sql & ") AND ((TimeEntry.TEXtraWork)=-1) AND ((TimeEntry.TEBill)=-1)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeEntry.TEDate >= '" & MinDate & "' AND TimeEntry.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeEntry.TEDate >= #" & MinDate & "# AND TimeEntry.TEDate <=#" & MaxDate & "#)"
            End Select
            Dim dblScalarResult As Double = 0.0
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            If Not IsDBNull(dblScalarResult) Then dblTotalExpBillAmt = dblScalarResult
            'Save extra labor bill amount
            rowProject(0).Item("calc_TotalExtraLaborBillAmt") = CDec(dblTotalExpBillAmt)
            Paid = Paid & ",calc_TotalExtraLaborBillAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalExpBillAmt), gs_DecimalPlacesForAmounts))
            ''''''''''Get Non-Reimbursable Expense Costs from Expense Table
            dblTotNonReimbExpCost = 0
            dblTotReimbExpCost = 0
            dblTotalExpBillable = 0
            ' Sums cost times units for expense rows with ELXtra=0, and the next query sums rows
            ' with ELXtra=-1. These sums become calc_TotNonReimbExpCost and calc_TotReimbExpCost
            ' respectively.
            sql = "SELECT Sum(ELCost*ELUnits) AS qResult "
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (((ExpenseLog.ProjectID)IN(" & strProjList & ") "
            sql = sql & ")AND ((ExpenseLog.ELXtra)=0)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            If Not IsDBNull(dblScalarResult) Then
                dblTotNonReimbExpCost = dblScalarResult
            End If
            rowProject(0).Item("calc_TotNonReimbExpCost") = CDec(dblTotNonReimbExpCost)
            Paid = Paid & ",calc_TotNonReimbExpCost=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotNonReimbExpCost), gs_DecimalPlacesForAmounts))
            sql = "SELECT Sum(ELCost*ELUnits) AS qResult "
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (((ExpenseLog.ProjectID)IN(" & strProjList & ") "
            sql = sql & ")AND ((ExpenseLog.ELXtra)=-1)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            If Not IsDBNull(dblScalarResult) Then dblTotReimbExpCost = dblScalarResult
            rowProject(0).Item("calc_TotReimbExpCost") = CDec(dblTotReimbExpCost)
            Paid = Paid & ",calc_TotReimbExpCost=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotReimbExpCost), gs_DecimalPlacesForAmounts))
            'Get Billable Expense Amount from Expense Table
            sql = "SELECT Sum(ExpenseLog.ELChgAmt) AS qResult "
            ' Sums the charge amount of billable expenses whatever their ELXtra value. The result
            ' becomes calc_TotalExpBillAmt and later feeds total billable.
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (((ExpenseLog.ProjectID)IN(" & strProjList & ") "
            sql = sql & ")AND ((ExpenseLog.ELBillable)=-1)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            dblTotalExpBillable = dblScalarResult
            rowProject(0).Item("calc_TotalExpBillAmt") = CDec(dblTotalExpBillable)
            Paid = Paid & ",calc_TotalExpBillAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalExpBillable), gs_DecimalPlacesForAmounts))
            ssql = ""
            TxtSpent = 0
            dblTotalAmtBilled = 0
            dblTotalAmtPaid = 0
            ''''''''''Get Amount Billed (Compiled from Invoices on the Project.  Invoice must have be
            'Get totals from Transaction Table
            sql = "SELECT Sum(TransactionTable.TransactionPayAmtApplied) AS amtPaid, "
            ' Invoice totals come from transactions whose invoice number is neither '0' nor empty,
            ' dated by InvoiceDate. Late-fee invoices are left out: only rows with
            ' IsLateFeeInvoice NULL or 0 are kept. NetBillAmt removes service and expense tax, so
            ' billed 1,100 with service tax 60 and expense tax 40 gives 1,000.
            sql = sql & "Sum(TransactionTable.TransactionInvBillAmt) AS amtBilled, Sum(TransactionInvBillAmt) -(Sum(MainServiceTaxAmt) + Sum(MainExpenseTaxAmt)) AS NetBillAmt, "
            ' ServiceAmtBilledtoDate and ExpAmtBilledtoDate sum ServiceAmt and ExpAmt for these
            ' invoices.
            sql = sql & "Sum(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, Sum(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate "
            sql = sql & "From TransactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID)IN (" & strProjList & ") "
            sql = sql & ") AND ((TransactionTable.TransactionInvNum)<>'0'AND (TransactionTable.IsLateFeeInvoice IS NULL Or TransactionTable.IsLateFeeInvoice=0) "
            sql = sql & "And (TransactionTable.TransactionInvNum)<>'')"
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            Try
                dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
                If dr.Read Then
                    If Not IsDBNull(dr.Item("amtBilled")) Then dblTotalAmtBilled = dr.Item("amtBilled")
                    If Not IsDBNull(dr.Item("amtPaid")) Then dblTotalAmtPaid = dr.Item("amtPaid")
                    If Not IsDBNull(dr.Item("NetBillAmt")) Then SpentAmt = Convert.ToDouble(dr.Item("NetBillAmt"))
                    If Not IsDBNull(dr.Item("ServiceAmtBilledtoDate")) Then dblExtraExpBilled = Convert.ToDouble(dr.Item("ServiceAmtBilledtoDate"))
                    If Not IsDBNull(dr.Item("ExpAmtBilledtoDate")) Then dblExpBilled = Convert.ToDouble(dr.Item("ExpAmtBilledtoDate"))
                End If

                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try
            ' lblBillAmt shows the invoice total net of service and expense tax.
            lblBillAmt.Text = FormatCurrency(SpentAmt, gs_DecimalPlacesForAmounts)
            ' This label and lblExpenseAmtBilledToDt are assigned again from the PayID IS NULL
            ' queries below. Those later values render unless a step in between throws.
            lblServiceAmtBilledToDt.Text = FormatCurrency(dblExtraExpBilled, gs_DecimalPlacesForAmounts)
            lblExpenseAmtBilledToDt.Text = FormatCurrency(dblExpBilled, gs_DecimalPlacesForAmounts)
            rowProject(0).Item("calc_TotalAmtBilled") = CDec(dblTotalAmtBilled)
            Paid = Paid & ",calc_TotalAmtBilled=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalAmtBilled), gs_DecimalPlacesForAmounts))
            ''''''''''Get Cash Received
            rowProject(0).Item("calc_TotalAmtPaid") = CDec(dblTotalAmtPaid)
            Paid = Paid & ",calc_TotalAmtPaid=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalAmtPaid), gs_DecimalPlacesForAmounts))
            ''''''''''''''''''''Get Retainer Paid
            sql = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
            ' Retainer payments are found through the payment joined to each transaction. The
            ' filter is PayRetainer=-1 and PayDate, not InvoiceDate.
            sql = sql & "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            sql = sql & "WHERE (((TransactionTable.ProjectID)IN (" & strProjList & ") "
            sql = sql & ")AND ((Payment.PayRetainer)=-1)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (Payment.PayDate >= '" & MinDate & "' AND Payment.PayDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (Payment.PayDate >= #" & MinDate & "# AND Payment.PayDate <=#" & MaxDate & "#)"
            End Select
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            If dblScalarResult <> 0 Then
                dblTotalRetainerPaid = dblScalarResult
            End If
            rowProject(0).Item("calc_RetainerPaid") = CDec(dblTotalRetainerPaid)
            Paid = Paid & ",calc_RetainerPaid=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalRetainerPaid), gs_DecimalPlacesForAmounts))
            ''''''''''''''''''''Get Retainer Used
            sql = "SELECT Sum(TransactionTable.PRA) AS RetAmtApplied "
            ' Retainer used is the PRA column summed over transactions that applied a nonzero
            ' retainer amount.
            sql = sql & "From TransactionTable "
            sql = sql & "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            sql = sql & "AND (TransactionTable.ProjectID IN (" & strProjList & ") "
            sql = sql & ") "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            If dblScalarResult <> 0 Then
                dblRetAmtApplied = dblScalarResult
            End If
            ' Retainer labels use Session("Decimal_Places") set at the top, while the values in
            ' the UPDATE text use gs_DecimalPlacesForAmounts.
            lblRetUsed.Text = FormatCurrency(CDec(dblRetAmtApplied), Session("Decimal_Places"))
            ' Project retainer available is retainer paid minus retainer used. For example, 5,000
            ' paid and 1,200 used show 3,800.
            lblProjRetainerAvl.Text = FormatCurrency(Decimal.Subtract(CDec(dblTotalRetainerPaid), CDec(dblRetAmtApplied)), Session("Decimal_Places"))
            '''''''''''''''Get Paid Retainer Amount Applied to Project
            dblRetainerPaidAmtApplied = 0
            ' Sums the retainer amount applied on transactions whose payment has PayMethod 'A',
            ' dated by PayDate. This value is subtracted in the gross billed figure below.
            sql = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            sql = sql & "FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            sql = sql & "WHERE (((TransactionTable.ProjectID)IN(" & strProjList & ") "
            sql = sql & ")AND ((Payment.PayMethod)='A') "
            sql = sql & "AND ((TransactionTable.InvRetainerAmtApplied)<>0)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (Payment.PayDate >= '" & MinDate & "' AND Payment.PayDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (Payment.PayDate >= #" & MinDate & "# AND Payment.PayDate <=#" & MaxDate & "#)"
            End Select
            sql = sql & ";"
            dblScalarResult = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double")
            If dblScalarResult <> 0 Then
                dblRetainerPaidAmtApplied = dblScalarResult
            End If
            'Calculate Client Retainer Available
            '''Get Client Retainer Amount Paid
            sql = "SELECT SUM(Payment.PayAmt) as qResult "
            sql = sql & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' The client retainer paid is looked up by the client text currently in txtClientAjax.
            ' It counts retainer payments recorded against the literal project ID '{CLIENT
            ' RETAINER}'. It ignores strProjList, so the cumulative checkbox does not change it.
            sql = sql & "WHERE (TransactionTable.ClientID = '" & txtClientAjax.Text.Trim.Replace("'", "''") & "' AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
            sql = sql & "AND (Payment.PayRetainer=-1) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (Payment.PayDate >= '" & MinDate & "' AND Payment.PayDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (Payment.PayDate >= #" & MinDate & "# AND Payment.PayDate <=#" & MaxDate & "#)"
            End Select
            Dim decCliRetainerPaid As Double = 0
            Try
                dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
                If dr.Read Then
                    If Not IsDBNull(dr.Item("qResult")) Then decCliRetainerPaid = dr.Item("qResult")
                End If
                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try
            '''Get Client Retainer Amount Applied from Retainer to this Project and Other Projects for this Client
            sql = "SELECT SUM(TransactionTable.CRA) as qResult "
            ' Sums CRA across every project of the client, not only this project list, for
            ' transactions that applied a nonzero retainer amount.
            sql = sql & "From TransactionTable "
            sql = sql & "WHERE (TransactionTable.ClientID = '" & txtClientAjax.Text.Trim.Replace("'", "''") & "') "
            sql = sql & "AND (TransactionTable.InvRetainerAmtApplied <> 0) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            Dim decClientRetainerAmtApplied As Double = 0
            Try
                dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
                If dr.Read Then
                    If Not IsDBNull(dr.Item("qResult")) Then decClientRetainerAmtApplied = dr.Item("qResult")
                End If
                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try
            '''Get Client Retainer Amount Applied to this Project
            sql = "SELECT SUM(TransactionTable.CRA) as qResult "
            ' Same CRA sum, but limited to strProjList. RetainerAppliedToOtherProjects therefore
            ' holds the amount applied to these projects.
            sql = sql & "From TransactionTable "
            sql = sql & "WHERE (TransactionTable.ProjectID)IN(" & strProjList & ") "
            sql = sql & "AND (TransactionTable.InvRetainerAmtApplied <> 0) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            Dim RetainerAppliedToOtherProjects As Double = 0
            ' The reader is opened before the Try, so a failure here goes straight to the outer
            ' handler and skips the UPDATE.
            dr = gf_ExecuteReader(sql, CType(Session("cnGlobal"), OleDbConnection))
            Try
                If dr.Read Then
                    If Not IsDBNull(dr.Item("qResult")) Then RetainerAppliedToOtherProjects = dr.Item("qResult")
                End If

                gp_CloseReader(dr)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
            End Try
            ' Client retainer available is the client retainer paid minus the client retainer
            ' applied across all the client's projects. For example, 2,000 paid and 750 applied
            ' show 1,250.
            CliRetainerAvl = decCliRetainerPaid - decClientRetainerAmtApplied
            lblCliRetainerAvl.Text = FormatCurrency(CDec(CliRetainerAvl), Session("Decimal_Places"))
            ' Total labor cost adds regular and extra-work labor cost.
            dblTotalLaborCostAmt = dblTotalLaborCost + dblTotalExpCost
            rowProject(0).Item("calc_TotalLaborCostAmt") = CDec(dblTotalLaborCostAmt)
            Paid = Paid & ",calc_TotalLaborCostAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalLaborCostAmt), gs_DecimalPlacesForAmounts))
            ' Total expense cost adds the ELXtra=0 and ELXtra=-1 cost sums.
            dblTotalExpCostAmt = dblTotNonReimbExpCost + dblTotReimbExpCost
            rowProject(0).Item("calc_TotalExpCostAmt") = CDec(dblTotalExpCostAmt)
            Paid = Paid & ",calc_TotalExpCostAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalExpCostAmt), gs_DecimalPlacesForAmounts))
            ' ProjectCost is labor cost plus expense cost. With labor 2,000 + 300 and expenses 450
            ' + 150 it is 2,900.
            total = dblTotalLaborCostAmt + dblTotalExpCostAmt
            rowProject(0).Item("ProjectCost") = CDec(total)
            Paid = Paid & ",ProjectCost=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(total), gs_DecimalPlacesForAmounts))
            ' Total labor billable adds the extra-work billable amount to the regular billable
            ' amount.
            dblTotalLaborBillAmt = dblTotalExpBillAmt + dblNetLaborBillAmt
            rowProject(0).Item("calc_TotalLaborBillAmt") = CDec(dblTotalLaborBillAmt)
            Paid = Paid & ",calc_TotalLaborBillAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalLaborBillAmt), gs_DecimalPlacesForAmounts))
            ' Total billable adds billable expense charges to total labor billable. Earned value
            ' below shows the same figure.
            dblTotalAmtBillable = dblTotalLaborBillAmt + dblTotalExpBillable
            rowProject(0).Item("calc_TotalAmtBillable") = CDec(dblTotalAmtBillable)
            Paid = Paid & ",calc_TotalAmtBillable=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dblTotalAmtBillable), gs_DecimalPlacesForAmounts))
            lblEarnedValue.Text = FormatCurrency(CDec(dblTotalAmtBillable), Session("Decimal_Places"))
            lblTotalBillable.Text = FormatCurrency(CDec(dblTotalAmtBillable), Session("Decimal_Places"))
            'Calculates label for Percent Complete
            If Not IsDBNull(rowProject(0).Item("ProjectConAmt")) Then
                ' Percent complete is shown only when the project row has a contract amount. A
                ' positive amount gives billable×100÷contract, so 2,500 of 10,000 shows 25.00% at
                ' two places. Zero or a negative amount shows 0%, and NULL leaves the label as it
                ' was.
                If rowProject(0).Item("ProjectConAmt") > 0 Then
                    lblEarnedValuePercent.Text = FormatNumber(CDec(dblTotalAmtBillable * 100) / rowProject(0).Item("ProjectConAmt"), Session("Decimal_Places")) & "%"
                Else : lblEarnedValuePercent.Text = FormatNumber(0D, Session("Decimal_Places")) & "%"
                End If
            End If
            ' Gross billed adds retainer used (PRA) and the CRA applied to these projects to the
            ' invoice total, then subtracts the retainer applied through PayMethod 'A' payments.
            ' For example, 10,000 + 1,200 + 500 − 300 gives 11,400.
            lblGrossBilled.Text = FormatCurrency(CDec(dblTotalAmtBilled + dblRetAmtApplied + RetainerAppliedToOtherProjects - dblRetainerPaidAmtApplied), Session("Decimal_Places"))
            lblTotAmtBilled.Text = FormatCurrency(CDec(dblTotalAmtBilled), Session("Decimal_Places"))
            ' Amount owed is billed minus paid. It is stored in the in-memory row only, and Paid
            ' gets no calc_TotalAmtOwed column.
            rowProject(0).Item("calc_TotalAmtOwed") = Decimal.Subtract(CDec(dblTotalAmtBilled), CDec(dblTotalAmtPaid))
            lblNetLaborCost.Text = FormatCurrency(CDec(dblTotalLaborCost), Session("Decimal_Places"))
            lblExtraLaborCost.Text = FormatCurrency(CDec(dblTotalExpCost), Session("Decimal_Places"))
            lblTotLbrCostAmt.Text = FormatCurrency(CDec(dblTotalLaborCostAmt), Session("Decimal_Places"))
            lblNetLaborBillAmt.Text = FormatCurrency(CDec(dblNetLaborBillAmt), Session("Decimal_Places"))
            lblExtraLaborAmt.Text = FormatCurrency(CDec(dblTotalExpBillAmt), Session("Decimal_Places"))
            lblTotLbrBillAmt.Text = FormatCurrency(CDec(dblTotalLaborBillAmt), Session("Decimal_Places"))
            lblNonReimbExpCost.Text = FormatCurrency(CDec(dblTotNonReimbExpCost), Session("Decimal_Places"))
            lblReimbExpCost.Text = FormatCurrency(CDec(dblTotReimbExpCost), Session("Decimal_Places"))
            lblTotExpCostAmt.Text = FormatCurrency(CDec(dblTotalExpCostAmt), Session("Decimal_Places"))
            lblTotalCost.Text = FormatCurrency(CDec(total), Session("Decimal_Places"))
            lblTotExpBillAmt.Text = FormatCurrency(CDec(dblTotalExpBillable), Session("Decimal_Places"))
            lblTotAmtBillable.Text = FormatCurrency(CDec(dblTotalAmtBillable), Session("Decimal_Places"))
            lblTotAmtBilled.Text = FormatCurrency(CDec(dblTotalAmtBilled), Session("Decimal_Places"))
            ' Hour totals use gs_DecimalPlacesForUnits instead of the session decimal places used
            ' for currency.
            LblTotalAHours.Text = FormatNumber(CDec(dblAmtRemaining), gs_DecimalPlacesForUnits)
            LblTotalBHours.Text = FormatNumber(CDec(dblTotalLaborBill), gs_DecimalPlacesForUnits)
            lblTotAmtPaid.Text = FormatCurrency(CDec(dblTotalAmtPaid), Session("Decimal_Places"))
            lblRetainerPaid.Text = FormatCurrency(CDec(dblTotalRetainerPaid), Session("Decimal_Places"))
            lblTotalAmtOwed.Text = FormatCurrency(Decimal.Subtract(CDec(dblTotalAmtBilled), CDec(dblTotalAmtPaid)), Session("Decimal_Places"))
            ''''''''''''Get Number for Extra Services Billed
            sql = "SELECT SUM(ExtraAmount) FROM TransactionTable "
            ' From here on, the billed figures come from transactions with no PayID, dated by
            ' InvoiceDate. Extras billed is ExtraAmount plus ExtraTaxAmount.
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ' The ExtraAmount sum comes from the scalar call with "Double" and goes straight into
            ' CDec. The tax part below is read as a string and guarded.
            Dim decExtrasBilledSubTotal As Decimal = CDec(gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), "Double"))
            sql = "SELECT SUM(ExtraTaxAmount) FROM TRansactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            ' An empty scalar result is turned into "0" so that CDec does not throw. The same
            ' guard follows each string scalar below.
            If ssql = "" Then ssql = "0"
            decExtrasBilledSubTotal = Decimal.Add(decExtrasBilledSubTotal, CDec(ssql))
            lblExtraServicesBilled.Text = FormatCurrency(decExtrasBilledSubTotal, Session("Decimal_Places"))
            ''''''''''''Get Number for Services Billed
            sql = "SELECT SUM(ServiceAmt) FROM TransactionTable "
            sql = sql & "WHERE (TransactionTable.ProjectID) IN(" & strProjList & ") "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            Dim decSrvcsBilledSubTotal As Decimal = CDec(ssql)
            sql = "SELECT SUM(ServiceTaxAmt) FROM TransactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            ' Services billed is ServiceAmt plus ServiceTaxAmt minus extras billed. The total adds
            ' the extras back, so it equals ServiceAmt plus ServiceTaxAmt. For example, 1,000 +
            ' 100 − 150 shows 950 and a total of 1,100.
            decSrvcsBilledSubTotal = Decimal.Subtract(Decimal.Add(decSrvcsBilledSubTotal, CDec(ssql)), decExtrasBilledSubTotal)
            ' The three TriState.True arguments give a leading zero, parentheses for negatives and
            ' digit grouping. Extras larger than services therefore show as a bracketed amount.
            lblServiceAmtBilledToDt.Text = FormatCurrency(decSrvcsBilledSubTotal, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            Dim decServicesBilledTotal As Decimal = Decimal.Add(decSrvcsBilledSubTotal, decExtrasBilledSubTotal)
            lblTotalServicesBilled.Text = FormatCurrency(decServicesBilledTotal, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ''Get Number for Expense Costs Non-Reimbursable
            sql = "SELECT Sum(ELCost*ELUnits) AS qResult "
            ' Same regular-expense cost sum as calc_TotNonReimbExpCost. This result replaces the
            ' label text set earlier and feeds the cost total rebuilt from labels below.
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (((ExpenseLog.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (ELXtra = 0)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            Dim decNonReimbBillSubTotal As Decimal = CDec(ssql)
            lblNonReimbExpCost.Text = FormatCurrency(decNonReimbBillSubTotal, Session("Decimal_Places"))
            ''''''''''''Get Number for Expenses Billable
            sql = "SELECT SUM( (ELCost*ELUnits) / (1+(PurchaseTaxRate/100)) ) AS qResult "
            ' Billable regular expense cost with purchase tax taken out: cost times units divided
            ' by 1 plus the rate over 100. A cost of 113 for 1 unit at 13% counts as 100.
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (((ExpenseLog.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND ((ExpenseLog.ELBillable)=-1) AND (ELXtra = 0)) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            Dim decNonExtraExpBillSubTotal As Decimal = CDec(ssql)
            ' lblExtraExpBillable receives this regular-expense (ELXtra = 0) figure.
            lblExtraExpBillable.Text = FormatCurrency(decNonExtraExpBillSubTotal, Session("Decimal_Places"))
            Dim decExpBillableTotal As Decimal = Decimal.Add(decNonExtraExpBillSubTotal, CDec(dblTotalExpBillable))
            lblTotalExpBillable.Text = FormatCurrency(dblTotalExpBillable, Session("Decimal_Places"))
            ' Reads back the currency text set on lblTotExpBillAmt earlier and subtracts the
            ' pre-tax billable expense cost. For example, $900.00 minus 100 shows $800.00. This
            ' depends on the earlier assignment having run and on CDbl accepting the text
            ' FormatCurrency produced under the same culture.
            lblTotExpBillAmt.Text = FormatCurrency(CDbl(lblTotExpBillAmt.Text) - CDbl(decNonExtraExpBillSubTotal), Session("Decimal_Places"))
            ''''''''''''Get Number for Expenses Billed
            sql = "SELECT SUM(ExtraExpAmount) FROM TransactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            Dim decExtraExpBilledSubTotal As Decimal = CDec(ssql)
            sql = "SELECT SUM(ExtraExpTaxAmount) FROM TransactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            ' Extra expenses billed is ExtraExpAmount plus ExtraExpTaxAmount.
            decExtraExpBilledSubTotal = Decimal.Add(decExtraExpBilledSubTotal, CDec(ssql))
            lblExtraExpBIlled.Text = FormatCurrency(decExtraExpBilledSubTotal, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            sql = "SELECT SUM(ExpAmt) FROM TransactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            Dim decExpBilledSubTotal As Decimal = CDec(ssql)
            sql = "SELECT SUM(ExpTaxAmt) FROM TransactionTable "
            sql = sql & "WHERE ((TransactionTable.ProjectID) IN (" & strProjList & ")) "
            sql = sql & "AND (TransactionTable.PayID IS NULL) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TransactionTable.InvoiceDate >= '" & MinDate & "' AND TransactionTable.InvoiceDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TransactionTable.InvoiceDate >= #" & MinDate & "# AND TransactionTable.InvoiceDate <=#" & MaxDate & "#)"
            End Select
            ssql = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
            If ssql = "" Then ssql = "0"
            ' Expenses billed is ExpAmt plus ExpTaxAmt minus extra expenses billed. The total adds
            ' the extras back, mirroring the services calculation.
            decExpBilledSubTotal = Decimal.Subtract(Decimal.Add(decExpBilledSubTotal, CDec(ssql)), decExtraExpBilledSubTotal)
            lblExpBilled.Text = FormatCurrency(decExpBilledSubTotal, Session("Decimal_Places"))
            Dim decExpensesBilledTotal As Decimal = Decimal.Add(decExpBilledSubTotal, decExtraExpBilledSubTotal)
            lblExpenseAmtBilledToDt.Text = FormatCurrency(decExpensesBilledTotal, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ' Replaces the earlier lblTotAmtBillable text with services billed plus expenses
            ' billed from the PayID IS NULL rows.
            lblTotAmtBillable.Text = FormatCurrency(Decimal.Add(decServicesBilledTotal, decExpensesBilledTotal), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ' Rebuilds the expense and overall cost totals from label text, so it depends on the
            ' label assignments above. lblNonReimbExpCost comes from the repeated query, while
            ' lblReimbExpCost and lblTotLbrCostAmt come from the earlier totals. Each label must
            ' parse back with CDec or CDbl.
            lblTotExpCostAmt.Text = FormatCurrency(Decimal.Add(CDec(lblNonReimbExpCost.Text), CDec(lblReimbExpCost.Text)), Session("Decimal_Places"))
            Dim TotalExpCostAmtD As Double = CDbl(lblTotExpCostAmt.Text)
            Dim TotalLbrCostAmtD As Double = CDbl(lblTotLbrCostAmt.Text)
            lblTotalCost.Text = FormatCurrency(TotalExpCostAmtD + TotalLbrCostAmtD, Session("Decimal_Places"))
            ''''''''''''Get Number for Services UnBilled
            If Session("gs_DataProvider") = "SQL" Then
                sql = "SELECT Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("Decimal_Places") & ")) AS qResult "
            Else : sql = "SELECT Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & nformat & "')) AS qResult "
            End If
            sql = sql & "From TimeEntry "
            sql = sql & "WHERE (((TimeEntry.ProjectID) IN(" & strProjList & ")) "
            ' Unbilled services are billable, non-extra entries whose TEBillStatus is NULL or 'N'.
            ' They are valued with the same taxed billable formula as above.
            sql = sql & "AND (TEBillStatus IS NULL OR TEBillStatus = 'N') "
            sql = sql & "AND ((TimeEntry.TEXtraWork)<>-1)) AND (TimeEntry.TEBill=-1) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeEntry.TEDate >= '" & MinDate & "' AND TimeEntry.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeEntry.TEDate >= #" & MinDate & "# AND TimeEntry.TEDate <=#" & MaxDate & "#)"
            End Select
            Dim decSrvcsUnBilled As Decimal = CDec(gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), True))
            lblServicesUnBilled.Text = FormatCurrency(decSrvcsUnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ''''''''''''Get Number for Extra Services UnBilled
            If Session("gs_DataProvider") = "SQL" Then
                sql = "SELECT Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("Decimal_Places") & ")) AS qResult "
            Else : sql = "SELECT Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & nformat & "')) AS qResult "
            End If
            sql = sql & "From TimeEntry "
            sql = sql & "WHERE (((TimeEntry.ProjectID) IN(" & strProjList & ")) "
            sql = sql & "AND (TEBillStatus IS NULL OR TEBillStatus = 'N') "
            ' Same filter for extra-work entries. The total unbilled services adds both figures.
            sql = sql & "AND ((TimeEntry.TEXtraWork)=-1)) AND (TimeEntry.TEBill=-1) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeEntry.TEDate >= '" & MinDate & "' AND TimeEntry.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeEntry.TEDate >= #" & MinDate & "# AND TimeEntry.TEDate <=#" & MaxDate & "#)"
            End Select
            Dim decExtraSrvcsUnBilled As Decimal = CDec(gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), True))
            lblExtraServicesUnBilled.Text = FormatCurrency(decExtraSrvcsUnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            lblTotalServicesUnBilled.Text = FormatCurrency(Decimal.Add(decSrvcsUnBilled, decExtraSrvcsUnBilled), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ''''''''''''Get Number for Expenses UnBilled
            sql = "SELECT Sum(ELChgAmt) AS qResult "
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (ExpenseLog.ProjectID IN(" & strProjList & ")) "
            ' Unbilled expenses are billable charges whose ELBilled is NULL or 'N'. This query
            ' takes ELXtra other than -1, and the next takes ELXtra = -1.
            sql = sql & "AND (ELBilled IS NULL OR ELBilled = 'N' )"
            sql = sql & "AND (ELBillable = -1) "
            sql = sql & "AND (ELXtra <> -1) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            Dim decExpUnBilled As Decimal = CDec(gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), True))
            lblExpUnBilled.Text = FormatCurrency(decExpUnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ''''''''''''Get Number for Extra Expenses UnBilled
            sql = "SELECT Sum(ELChgAmt) AS qResult "
            sql = sql & "From ExpenseLog "
            sql = sql & "WHERE (ExpenseLog.ProjectID IN(" & strProjList & ")) "
            sql = sql & "AND (ELBilled IS NULL OR ELBilled = 'N' )"
            sql = sql & "AND (ELBillable = -1) "
            sql = sql & "AND (ELXtra = -1) "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (ExpenseLog.ELDate >= '" & MinDate & "' AND ExpenseLog.ELDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (ExpenseLog.ELDate >= #" & MinDate & "# AND ExpenseLog.ELDate <=#" & MaxDate & "#)"
            End Select
            Dim decExtraExpUnBilled As Decimal = CDec(gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), True))
            lblExtraExpUnBilled.Text = FormatCurrency(decExtraExpUnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            lblTotalExpUnBilled.Text = FormatCurrency(Decimal.Add(decExpUnBilled, decExtraExpUnBilled), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ' Total unbilled sums the four unbilled figures. For example, 400 + 100 + 50 + 25
            ' gives 575.
            lblTotalUnBilled.Text = FormatCurrency(Decimal.Add(Decimal.Add(Decimal.Add(decSrvcsUnBilled, decExtraSrvcsUnBilled), decExpUnBilled), decExtraExpUnBilled), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)
            ' This test is on "JET" rather than "SQL", so any provider value other than JET takes
            ' the CASE form. Rows with DataTbl 'TE' are valued at bill rate and all other rows at
            ' cost rate, over TimeExpense rows with TExtraWork=0 in the date range.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                'Jet
                sql = "SELECT SUM(IIF(DataTbl='TE',FORMAT(TEHours*TEBillRate,'" & nformat & "'),FORMAT(TEHours*TECostRate,'" & nformat & "')))"
            Else
                'SQL
                sql = "SELECT SUM(CASE WHEN DataTbl='TE' THEN ROUND(TEHours*TEBillRate," & Session("Decimal_Places") & ") ELSE  ROUND(TEHours*TECostRate," & Session("Decimal_Places") & ") END) "
            End If
            sql = sql & "FROM TimeExpense WHERE ProjectID IN(" & strProjList & ") AND TExtraWork=0 "
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    sql = sql & "AND (TimeExpense.TEDate >= '" & MinDate & "' AND TimeExpense.TEDate <='" & MaxDate & "')"
                Case Else
                    sql = sql & "AND (TimeExpense.TEDate >= #" & MinDate & "# AND TimeExpense.TEDate <=#" & MaxDate & "#)"
            End Select
            Dim dblAmtSpent As Double = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection), True)
            ' txtTotalSpent uses gs_DecimalPlacesForAmounts instead of the session decimal places.
            txtTotalSpent.Text = FormatCurrency(dblAmtSpent, gs_DecimalPlacesForAmounts, TriState.True, TriState.True, TriState.True)
            ' The WHERE clause closes the UPDATE. Every column appended above is written in this
            ' single statement, and only when no exception has reached the outer handler before
            ' this point.
            Paid = Paid & " WHERE ProjectID='" & ProjID.Replace("'", "''") & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Paid)
            ' Runs only after the UPDATE has been sent without throwing.
            fp_CopySessionVariables()
        Catch ex As Exception
            ' The outer handler receives True as its second argument, while the inner blocks pass
            ' False.
            gp_ExceptionHandler(ex, True, "")
        Finally
            ' Closes any reader still open when an exception interrupted one of the reader blocks.
            gp_CloseReader(dr)
            'Set Objects and Strings to nothing
            ProjID = Nothing
            sql = Nothing
            ProjectID = Nothing
            TxtSpent = Nothing
            txtRemAmt = Nothing
            GridVal = Nothing
            qsql = Nothing
            ssql = Nothing
            dblTotalLaborCost = Nothing
            dblTotalExpCost = Nothing
            dblTotalLaborCostAmt = Nothing
            dblNetLaborBillAmt = Nothing
            dblTotalExpBillAmt = Nothing
            dblTotalLaborBillAmt = Nothing
            dblTotNonReimbExpCost = Nothing
            dblTotReimbExpCost = Nothing
            dblTotalExpCostAmt = Nothing
            total = Nothing
            dblTotalExpBillable = Nothing
            dblTotalAmtBillable = Nothing
            dblTotalAmtPaid = Nothing
            dblTotalRetainerPaid = Nothing
            dblTotalAmtBilled = Nothing
            dblTotalLaborBill = Nothing
            dblAmtRemaining = Nothing
            dblRetAmtApplied = Nothing
            SpentAmt = Nothing
            dblExtraExpBilled = Nothing
            dblExpBilled = Nothing
            dblRetainerPaidAmtApplied = Nothing
            clmID = Nothing
            rw = Nothing
            colUnits = Nothing
            colHours = Nothing
            txtRemHours = Nothing
            rowIndex = Nothing
            rowCount = Nothing
            EnteredVals = Nothing
            BalAmtRem = Nothing
            SumPaid = Nothing
            totExpCost = Nothing
            allocAmt = Nothing
            rsql = Nothing
        End Try

        ' Runs after the Try both on success and after a handled failure. It is skipped after the
        ' early exits for an empty ID or a missing project row.
        fp_ImplementProjectSecurity()
    End Sub

End Class
