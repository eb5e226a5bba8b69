' Recalculates a client's financial summary for the date range on the page and writes each figure
' into labels as formatted currency. A single routine runs a fixed sequence of queries on the
' session's shared OleDb connection, each filtered by the client ID text box and the from/to
' dates: time cost, time entries, expense log rows, invoice transactions, retainer payments,
' retainer applications and advances. Each reader loop adds into local accumulators, and a closing
' block combines them. The retainer queries must therefore finish before the billed and owed
' figures are derived. The SQL text changes with the provider name held in session, switching date
' delimiters and some syntax.
Option Strict Off
Option Explicit On

Partial Public Class Client_Edit
    Inherits BasePage

#Region " Frame Proc "
    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are txtCliID, txtDateFrom, txtDateTo and
    ''' the session entries gs_DataProvider and cnGlobal. Its outputs are label text plus a final
    ''' call to fp_CopySessionVariables.
    ''' </summary>
    Private Sub fp_CalcClientTotals()
        'Calculate or Recalculate the totals.
        '**********************************************************************************
        '*                     fp_CalcClientTotals 
        '*
        '* Description:  Recalculates the totals for all of the Summary Fields.
        '*
        '**********************************************************************************

        '----------------------------------------
        'VARIABLE DESCRIPTION
        '----------------------------------------
        Dim cur_UnbilledExp As Decimal
        ' These Decimal accumulators are never explicitly reset. They still start at zero on each
        ' call because VB initializes numeric locals to zero, and the unbilled sums depend on
        ' that.
        Dim cur_UnbilledExtraExp As Decimal
        Dim cur_UnbilledNetLbrAmt As Decimal
        Dim cur_UnbilledNetExpAmt As Decimal
        Dim cur_TotUnbilledLbrAmt As Decimal
        Dim cur_TotUnbilledExp As Decimal
        Dim cur_TotUnbilledSpent As Decimal

        ' These are filled only from invoice rows in TransactionTable and include the tax columns.
        ' The extra portions are kept apart so that the regular figures can be shown as total
        ' minus extra.
        Dim cur_TotalServicesBilled As Decimal
        Dim cur_ExtraServicesBilled As Decimal
        Dim cur_TotalExpBilled As Decimal
        Dim cur_ExtraExpBilled As Decimal

        ' This is the split of billable expense charges. Rows flagged ELXtra = -1 add to
        ' cur_ReimbExpCost, and every other billable row adds to cur_NonReimbExpCost.
        Dim cur_ReimbExpCost As Double
        Dim cur_NonReimbExpCost As Double

        Dim dw_RetainerPaid As Double   'Holds value last amount of money paid toward client Retainer.
        Dim dw_RetainerAvail As Double  'Amount Paid as Retainer minus what has been Spent.
        Dim cur_BilledNetLbrAmt As Double 'Cost of regular labor
        Dim cur_BilledNetExpAmt As Double 'Cost of extra labor
        Dim dw_LbrBillAmt As Double
        Dim dw_ExtraLbrBillAmt As Double
        Dim dw_TotLbrCost As Double
        Dim dw_TotLbrBillAmt As Double
        Dim dw_ExpCost As Double
        Dim dw_ExtraExpCost As Double
        Dim dw_TotExpCost As Double
        Dim dw_TotalCost As Double
        ' This is the sum of ELChgAmt over every billable expense row, regular and extra alike.
        Dim dw_ExpBillAmt As Double
        Dim dw_TotAmtBillable As Double
        ' This holds the invoice bill amounts. Near the end the retainer used is added to it, and
        ' the label formula subtracts that amount again.
        Dim dw_NetAmtBilled As Double
        Dim dw_TotAmtPaid As Double
        Dim dw_TotHours As Double
        ' This is the sum of non-null aHours. It is shown in lblaHours only when it is above zero.
        Dim dw_ActualHours As Double
        ' This holds the unit count that multiplies ELCost for one expense row, or 1 when ELUnits
        ' is empty. It is set to 0 before each use.
        Dim dw_UnitPrice As Double
        ' These are invoice-level tax amounts subtracted from TransactionInvBillAmt to get the
        ' pre-tax figure. A null column counts as 0.
        Dim dw_MainServiceTax As Double
        Dim dw_MainExpenseTax As Double

        Dim strSQL As String            'Holds complete SQL statement.
        ' This is reused for two things: the text form of ELUnits while reading expenses, and
        ' later the text result of the advances scalar query.
        Dim strTmpField As String
        ' This is the invoice number as text. Rows whose number is blank or "0" add nothing to the
        ' billed or paid sums.
        Dim strInvNum As String
        '----------------------------------------
        'BEGIN PROC
        '----------------------------------------
        Dim rtnDataReader As IDataReader = Nothing

        ' These are the date bounds as text from MakeUSDATE, spliced into every query's BETWEEN
        ' clause below.
        Dim dtmFrom As String
        Dim dtmTo As String
        ' This is the running pre-tax invoice total. Like dw_NetAmtBilled, it gets the retainer
        ' used added near the end.
        Dim cur_TmpPreTaxBilled As Double
        Dim dw_TimeSpent As Double

        ' This receives the scalar query result as text. An empty string is treated as a zero
        ' total.
        Dim rtnValue As String = ""

        ' CDate runs before any Try block, so date text that cannot be parsed raises out of this
        ' method instead of reaching gp_ExceptionHandler.
        dtmFrom = MakeUSDATE(CDate(Me.txtDateFrom.Text), False)
        dtmTo = MakeUSDATE(CDate(Me.txtDateTo.Text), False)
        dw_RetainerAvail = 0
        cur_TmpPreTaxBilled = 0
        dw_TimeSpent = 0

        ' Every summary label starts at a zero currency value, so if a later step aborts, these
        ' labels show zero rather than a previous client's figures.
        lbl_TotalSpents.Text = Format("0", "Currency")
        lblRetainerAvail.Text = Format("0", "Currency")
        lblPreTaxBilled.Text = Format("0", "Currency")
        lblNetLaborCost.Text = Format("0", "Currency")
        lblExtraLaborCost.Text = Format("0", "Currency")
        lblTotLbrCostAmt.Text = Format("0", "Currency")
        lblNonReimbExpCost.Text = Format("0", "Currency")
        lblReimbExpCost.Text = Format("0", "Currency")
        lblTotExpCostAmt.Text = Format("0", "Currency")
        lblTotalCost.Text = Format("0", "Currency")
        lblNetLaborBillAmt.Text = Format("0", "Currency")
        lblExtraLaborAmt.Text = Format("0", "Currency")
        lblTotLbrBillAmt.Text = Format("0", "Currency")
        lblTotExpBillAmt.Text = Format("0", "Currency")
        lblTotAmtBillable.Text = Format("0", "Currency")
        lblNetAmtBilled.Text = Format("0", "Currency")
        lblRetainerPaid.Text = Format("0", "Currency")
        lblTotAmtPaid.Text = Format("0", "Currency")
        lblTotalAmtOwed.Text = Format("0", "Currency")
        ' Hours use plain number text, not currency. This value stays if no positive actual hours
        ' are found.
        lblaHours.Text = "0.00"

        lblServicesBilled.Text = Format("0", "Currency")
        lblExtraServicesBilled.Text = Format("0", "Currency")
        lblTotalServicesBilled.Text = Format("0", "Currency")

        lblExpBilled.Text = Format("0", "Currency")
        lblExtraExpBilled.Text = Format("0", "Currency")
        lblTotalExpBilled.Text = Format("0", "Currency")

        lblTotalBilled.Text = Format("0", "Currency")

        'Get Time Spent -- not billable amounts
        If Session("gs_DataProvider").ToUpper = "JET" Then
            ' For the Jet provider, IIF picks the bill rate for rows whose DataTbl is 'TE' and the
            ' cost rate for every other row before summing hours × rate.
            strSQL = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
        Else
            ' Other providers get the equivalent CASE expression, because IIF is Jet syntax.
            strSQL = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
        End If

        ' Single quotes in the client ID are doubled so the value stays inside its SQL string
        ' literal. TExtraWork=0 limits the sum to regular work.
        strSQL += "FROM TimeExpense INNER JOIN Project ON " &
                 "TimeExpense.ProjectID=Project.ProjectID " &
                 "WHERE Project.ClientID='" & Replace(Me.txtCliID.Text.Trim, "'", "''") & "' AND TExtraWork=0 "

        ' The statement is assembled from scratch here, replacing the text built above. This
        ' version is the one that gets the date clause appended and is executed.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            strSQL = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
        Else
            strSQL = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
        End If

        strSQL += "FROM TimeExpense INNER JOIN Project ON " &
                 "TimeExpense.ProjectID=Project.ProjectID " &
                 "WHERE Project.ClientID='" & Replace(Trim(Me.txtCliID.Text), "'", "''") & "' AND TExtraWork=0 "

        ' The "SQL" provider takes dates as quoted strings. Any other provider value gets
        ' Jet-style #date# delimiters.
        Select Case Session("gs_DataProvider").ToUpper
            Case "SQL"
                strSQL += "AND TimeExpense.TEDate BETWEEN '" & dtmFrom & "' AND "
                strSQL += "'" & dtmTo & "';"
            Case Else
                strSQL += "AND TimeExpense.TEDate BETWEEN #" & dtmFrom & "# AND "
                strSQL += "#" & dtmTo & "#;"
        End Select

        ' gf_ExecuteQueryScalar returns text, and an empty result, such as a SUM over no matching
        ' rows, is mapped to zero below.
        rtnValue = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        If rtnValue = "" Then
            dw_TimeSpent = 0
        Else
            ' CDbl parses the text with the current culture's number format.
            dw_TimeSpent = CDbl(rtnValue)
        End If
        '-----------------------------------------------------------
        ' Get total amount billed -- amounts that are billable
        ' These are not broken down by invoice so as to get the 
        ' exact amount that the client has been billed.
        '-----------------------------------------------------------
        strSQL = "SELECT TimeEntry.TEXtraWork,TimeEntry.TEBillRate,"
        strSQL += "TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3,"
        ' Unlike the time-spent query, this one does not filter TExtraWork, because the loop below
        ' separates regular (0) and extra (-1) rows itself. TEBillStatus drives the unbilled test.
        strSQL += "TimeEntry.TEBillRate,TEHours,aHours, TECostRate, TEBill,TEBillStatus FROM TimeEntry"
        strSQL += " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID"
        ' The join through Project limits rows to that client's projects. Quote doubling protects
        ' the literal.
        strSQL += " WHERE (Project.ClientID = '" & Replace(Trim(Me.txtCliID.Text), "'", "''") & "') "
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL += "AND TimeEntry.TEDate BETWEEN '" & dtmFrom & "' AND "
                strSQL += "'" & dtmTo & "';"
            Case Else
                strSQL += "AND TimeEntry.TEDate BETWEEN #" & dtmFrom & "# AND "
                strSQL += "#" & dtmTo & "#;"
        End Select
        ' These accumulators are zeroed before the time-entry loop. The later loops reset their
        ' own ones again before reading.
        cur_BilledNetLbrAmt = 0
        cur_BilledNetExpAmt = 0
        dw_LbrBillAmt = 0
        dw_ExtraLbrBillAmt = 0
        dw_ExpCost = 0
        dw_ExtraExpCost = 0
        dw_TotExpCost = 0
        dw_TotalCost = 0
        dw_ExpBillAmt = 0
        dw_TotAmtBillable = 0
        dw_TotAmtPaid = 0
        dw_RetainerPaid = 0
        dw_TotHours = 0
        dw_ActualHours = 0
        ' The outer Try catches failures not handled by the inner blocks, such as a CDec on label
        ' text or the advances query. Any such failure skips all remaining label assignments and
        ' fp_CopySessionVariables.
        Try
            ' Option Strict Off lets reader items be compared directly to 0, -1 and "N" and added
            ' to numbers through late binding. -1 is the stored True value for the flag columns.
            Try
                ' The same rtnDataReader variable is reused by every query. Each block closes it
                ' in Finally before the next assignment.
                rtnDataReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                ' One row can feed several sums. The cost is TECostRate × aHours. When TEBill is
                ' -1, the billed amount is TEBillRate × TEHours × (1 +
                ' (TETax1+TETax2+TETax3)/100). For rate 100, 2 hours and taxes 5, 0, 0, that is
                ' 200 × 1.05 = 210. Rows with a TEXtraWork value other than 0 or -1 match no
                ' branch.
                While rtnDataReader.Read
                    '============================================================================
                    '  Because some clients may have both regular and extra work (Prospects?)
                    '  it's necessary to separate them in the loop
                    '============================================================================
                    '----------------------------------------
                    '  TEXtraWork IS 0
                    '----------------------------------------
                    If rtnDataReader.Item("TEXtraWork") = 0 AndAlso IsDBNull(rtnDataReader.Item("aHours")) = False Then
                        'Total Cost of Service Work
                        cur_BilledNetLbrAmt = cur_BilledNetLbrAmt + CDbl(rtnDataReader.Item("TECostRate")) * CDbl(rtnDataReader.Item("aHours"))
                    End If
                    '----------------------------------------
                    '  TEXtraWork IS TRUE
                    '----------------------------------------
                    If rtnDataReader.Item("TEXtraWork") = -1 Then
                        'Total Cost of Extra Work
                        cur_BilledNetExpAmt = cur_BilledNetExpAmt + CDbl(rtnDataReader.Item("TECostRate")) * CDbl(rtnDataReader.Item("aHours"))
                    End If
                    '----------------------------------------
                    '  TEXtraWork IS 0 AND TEBill IS TRUE
                    '----------------------------------------
                    If rtnDataReader.Item("TEXtraWork") = 0 AndAlso
                            rtnDataReader.Item("TEBill") = -1 Then
                        'Total Billed Amount
                        dw_LbrBillAmt = dw_LbrBillAmt +
                                (CDbl(rtnDataReader.Item("TEBillRate")) * CDbl(rtnDataReader.Item("TEHours"))) *
                                    (1 + (rtnDataReader.Item("TETax1") + rtnDataReader.Item("TETax2") + rtnDataReader.Item("TETax3")) / 100)
                    End If
                    '----------------------------------------
                    '  TEXtraWork IS TRUE AND TEBill IS TRUE
                    '----------------------------------------
                    If rtnDataReader.Item("TEXtraWork") = -1 AndAlso rtnDataReader.Item("TEBill") = -1 Then
                        'Extra Billed Amount
                        dw_ExtraLbrBillAmt = dw_ExtraLbrBillAmt +
                             (CDbl(rtnDataReader.Item("TEBillRate")) * CDbl(rtnDataReader.Item("TEHours"))) *
                            (1 + (rtnDataReader.Item("TETax1") + rtnDataReader.Item("TETax2") + rtnDataReader.Item("TETax3")) / 100)
                    End If

                    '-----------------CALCULATE TIME SPENT ONLY --------------------
                    If IsDBNull(rtnDataReader.Item("TEHours")) = False Then
                        dw_TotHours = dw_TotHours + CDbl(rtnDataReader.Item("TEHours"))
                    End If
                    ' aHours can be null, so only non-null values are added to the actual-hours
                    ' total that feeds lblaHours.
                    If IsDBNull(rtnDataReader.Item("aHours")) = False Then
                        dw_ActualHours = dw_ActualHours + CDbl(rtnDataReader.Item("aHours"))
                    End If
                    '-------------CALCULATE TIME AND Expense UNBILLED AMOUNT-------------
                    Dim blnIsUnBilled As Boolean = False
                    ' A null TEBillStatus counts as unbilled.
                    If IsDBNull(rtnDataReader.Item("TEBillStatus")) Then blnIsUnBilled = True
                    ' AndAlso stops the "N" comparison from ever seeing DBNull. Any status other
                    ' than null or "N" counts as billed.
                    If Not IsDBNull(rtnDataReader.Item("TEBillStatus")) AndAlso rtnDataReader.Item("TEBillStatus") = "N" Then blnIsUnBilled = True
                    ' The unbilled branches repeat the billed-amount formula on the same TEBill =
                    ' -1 rows. The unbilled labor sums are therefore always part of dw_LbrBillAmt
                    ' and dw_ExtraLbrBillAmt.
                    If blnIsUnBilled Then
                        '----------------------------------------
                        '  TEXtraWork IS 0 AND TEBill IS TRUE
                        '----------------------------------------
                        If rtnDataReader.Item("TEXtraWork") = 0 AndAlso rtnDataReader.Item("TEBill") = -1 Then
                            'Total Unbilled Amount
                            cur_UnbilledNetLbrAmt = cur_UnbilledNetLbrAmt +
                                    (CDbl(rtnDataReader.Item("TEBillRate")) * CDbl(rtnDataReader.Item("TEHours"))) *
                                        (1 + (rtnDataReader.Item("TETax1") + rtnDataReader.Item("TETax2") + rtnDataReader.Item("TETax3")) / 100)
                        End If
                        '----------------------------------------
                        '  TEXtraWork IS TRUE AND TEBill IS TRUE
                        '----------------------------------------
                        If rtnDataReader.Item("TEXtraWork") = -1 AndAlso rtnDataReader.Item("TEBill") = -1 Then
                            'Extra Unbilled Amount
                            cur_UnbilledNetExpAmt = cur_UnbilledNetExpAmt +
                                    (CDbl(rtnDataReader.Item("TEBillRate")) * CDbl(rtnDataReader.Item("TEHours"))) *
                                        (1 + (rtnDataReader.Item("TETax1") + rtnDataReader.Item("TETax2") + rtnDataReader.Item("TETax3")) / 100)
                        End If
                    End If
                End While 'rtnDataReader.Read
            Catch ex As Exception
                ' After a failure is handed to gp_ExceptionHandler, the method carries on with
                ' whatever this loop had summed before the error.
                gp_ExceptionHandler(ex, False, "")
            Finally
                ' Closing here frees the reader before the expense query reuses the variable.
                gp_CloseReader(rtnDataReader)
            End Try
            'Total up unbilled Labor
            cur_TotUnbilledLbrAmt = cur_UnbilledNetLbrAmt + cur_UnbilledNetExpAmt

            '-----------------------------------------------------------------------
            ' Units*UnitPrice
            ' Get the total unit cost incurred
            '-----------------------------------------------------------------------
            strSQL = "SELECT ExpenseLog.ELBillable,ExpenseLog.ELUnits,"
            ' ELCost times units gives the cost side. ELChgAmt is the amount charged to the client
            ' and feeds the billable and unbilled sums.
            strSQL += " ExpenseLog.ELCost,ExpenseLog.ELChgAmt,ExpenseLog.ELXtra,ELBilled"
            strSQL += " FROM ExpenseLog"
            strSQL += " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"
            ' As with time entries, expenses are tied to the client through their project.
            strSQL += " WHERE (Project.ClientID = '" & Replace(Trim(Me.txtCliID.Text), "'", "''") & "') "

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL += "AND ExpenseLog.ELDate BETWEEN '" & dtmFrom & "' AND "
                    strSQL += "'" & dtmTo & "';"
                Case Else
                    strSQL += "AND ExpenseLog.ELDate BETWEEN #" & dtmFrom & "# AND "
                    strSQL += "#" & dtmTo & "#;"
            End Select
            ' These sums are reset before the expense loop. cur_ReimbExpCost, cur_NonReimbExpCost
            ' and the unbilled expense sums rely on their zero start instead.
            dw_ExpCost = 0
            dw_ExtraExpCost = 0
            dw_ExpBillAmt = 0

            Try
                ' Same connection and date filter as before, here applied to ELDate.
                rtnDataReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                While rtnDataReader.Read
                    'the more condition upto the end is added to 
                    '             get the correct number of units
                    strTmpField = ""
                    ' dw_UnitPrice is cleared for each row. For example, ELCost 12.5 with ELUnits
                    ' 4 adds 50, while ELCost 12.5 with empty ELUnits adds 12.5 × 1.
                    dw_UnitPrice = 0
                    '----------------------------------------
                    '  ELXtra IS 0
                    '----------------------------------------
                    If rtnDataReader.Item("ELXtra") = 0 Then
                        ' Concatenating with "" turns a null ELUnits into an empty string, so the
                        ' next line can test for it without IsDBNull.
                        strTmpField = rtnDataReader.Item("ELUnits") & ""
                        If strTmpField = "" Then dw_UnitPrice = 1 Else dw_UnitPrice = rtnDataReader.Item("ELUnits")
                        ' A row with null ELCost adds nothing to the cost total but can still
                        ' count in the billable sums below.
                        If IsDBNull(rtnDataReader.Item("ELCost")) = False Then dw_ExpCost += CDbl(rtnDataReader.Item("ELCost")) * dw_UnitPrice
                    End If
                    ' The same unit logic is repeated for extra expenses, with a fresh reset so a
                    ' regular row's units cannot carry over.
                    strTmpField = ""
                    dw_UnitPrice = 0
                    '----------------------------------------
                    '  ELXtra IS TRUE
                    '----------------------------------------
                    If rtnDataReader.Item("ELXtra") = -1 Then
                        strTmpField = rtnDataReader.Item("ELUnits") & ""
                        If strTmpField = "" Then dw_UnitPrice = 1 Else dw_UnitPrice = rtnDataReader.Item("ELUnits")
                        If IsDBNull(rtnDataReader.Item("ELCost")) = False Then
                            'Total Cost of Extra Expense
                            dw_ExtraExpCost += CDbl(rtnDataReader.Item("ELCost")) * dw_UnitPrice
                        End If
                    End If
                    ' Every billable row adds its full ELChgAmt here, whether extra or not.
                    ' Regular and extra expense rows share this single total.
                    If rtnDataReader.Item("ELBillable") = -1 Then
                        dw_ExpBillAmt += CDbl(rtnDataReader.Item("ELChgAmt"))
                    End If

                    '----------------------------------------
                    '  ELBillable IS TRUE
                    '----------------------------------------
                    If rtnDataReader.Item("ELBillable") = -1 Then
                        ' The extra flag decides which of the two charge labels the amount goes
                        ' to. The two together equal dw_ExpBillAmt.
                        If rtnDataReader.Item("ELXtra") = -1 Then
                            'This Extra Expense Reimbursement Cost
                            cur_ReimbExpCost = cur_ReimbExpCost + rtnDataReader.Item("ELChgAmt")
                        Else
                            'This Expense Reimbursement Cost
                            cur_NonReimbExpCost = cur_NonReimbExpCost + rtnDataReader.Item("ELChgAmt")
                        End If
                    End If

                    ' An ELBilled value that is null or "N" marks the expense as not yet billed,
                    ' following the same rule as TEBillStatus for time.
                    Dim blnIsUnBilled As Boolean = False
                    If IsDBNull(rtnDataReader.Item("ELBilled")) Then blnIsUnBilled = True
                    If Not IsDBNull(rtnDataReader.Item("ELBilled")) AndAlso rtnDataReader.Item("ELBilled") = "N" Then blnIsUnBilled = True
                    If blnIsUnBilled Then
                        '----------------------------------------
                        '  ELBillable IS TRUE
                        '----------------------------------------
                        If rtnDataReader.Item("ELBillable") = -1 Then
                            '  .ELChgAmt is actual charge for bill.
                            If rtnDataReader.Item("ELXtra") = -1 Then
                                ' Only billable charges count toward the unbilled expense figures.
                                ' Non-billable rows are skipped even when unbilled.
                                cur_UnbilledExtraExp = cur_UnbilledExtraExp + rtnDataReader.Item("ELChgAmt")
                            Else
                                cur_UnbilledExp = cur_UnbilledExp + rtnDataReader.Item("ELChgAmt")
                            End If
                        End If
                    End If
                End While 'rtnDataReader.Read
            Catch ex As Exception
                ' After a failure, the expense totals keep whatever was summed before the error.
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rtnDataReader)
            End Try

            ' Unbilled expenses plus unbilled labor give the overall unbilled figure shown in
            ' lblTotalUnbilled.
            cur_TotUnbilledExp = cur_UnbilledExp + cur_UnbilledExtraExp
            cur_TotUnbilledSpent = cur_TotUnbilledLbrAmt + cur_TotUnbilledExp

            '-----------------------------------------------------------------------
            ' Get the invoiced amounts and the payments applied to them.
            '-----------------------------------------------------------------------
            strSQL = "SELECT TransactionInvNum, TransactionInvBillAmt, MainServiceTaxAmt, MainExpenseTaxAmt,"
            ' The invoice rows carry both the total bill amount and its breakdown into service,
            ' expense and extra parts, each with its own tax column.
            strSQL += " ServiceAmt, ServiceTaxAmt, ExpAmt, ExpTaxAmt, ExtraAmount, ExtraTaxAmount, ExtraExpAmount, ExtraExpTaxAmount,"
            strSQL += " PayID, TransactionPayAmtApplied"
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL += " FROM TransactionTable"
                Case Else
                    ' For providers other than "SQL", the table name is wrapped in brackets in the
                    ' FROM clause.
                    strSQL += " FROM [TransactionTable]"
            End Select
            strSQL += " INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE ("
            ' Draft invoices are excluded, whether isDraft is null or 0 counts as final.
            strSQL += " Project.ClientID = '" & Replace(Trim(Me.txtCliID.Text), "'", "''") & "') AND (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft = 0) "
            ' Late-fee invoices are left out, so late fees never count as billed amounts.
            strSQL += "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Invoices are selected by InvoiceDate within the same range used for the
                    ' activity queries.
                    strSQL += "AND TransactionTable.InvoiceDate BETWEEN '" & dtmFrom & "' AND "
                    strSQL += "'" & dtmTo & "';"
                Case Else
                    strSQL += "AND TransactionTable.InvoiceDate BETWEEN #" & dtmFrom & "# AND "
                    strSQL += "#" & dtmTo & "#;"
            End Select
            ' These are reset before the invoice loop so the billed totals start from zero.
            strTmpField = ""
            dw_UnitPrice = 0
            dw_NetAmtBilled = 0
            cur_TmpPreTaxBilled = 0
            Try
                rtnDataReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                While rtnDataReader.Read
                    ' Concatenation turns a null invoice number into "", which the tests below
                    ' treat as no invoice.
                    strInvNum = rtnDataReader.Item("TransactionInvNum") & ""
                    ' Only rows with a real invoice number count toward the billed and pre-tax
                    ' totals.
                    If Not strInvNum.Trim = "" And Not strInvNum = "0" Then
                        ' IIf evaluates both branches. Here that only reads the column twice, and
                        ' a null bill amount adds 0.
                        dw_NetAmtBilled += Convert.ToDouble(IIf(IsDBNull(rtnDataReader.Item("TransactionInvBillAmt")), 0, rtnDataReader.Item("TransactionInvBillAmt")))
                        If IsDBNull(rtnDataReader.Item("TransactionInvBillAmt")) Then
                            ' A null bill amount adds nothing to the pre-tax total, even if its
                            ' tax columns hold values.
                            cur_TmpPreTaxBilled += 0
                        Else
                            If IsDBNull(rtnDataReader.Item("MainServiceTaxAmt")) Then
                                dw_MainServiceTax = 0
                            Else
                                dw_MainServiceTax = rtnDataReader.Item("MainServiceTaxAmt")
                            End If
                            If IsDBNull(rtnDataReader.Item("MainExpenseTaxAmt")) Then
                                dw_MainExpenseTax = 0
                            Else
                                dw_MainExpenseTax = rtnDataReader.Item("MainExpenseTaxAmt")
                            End If
                            ' The pre-tax share is the bill amount minus the two main tax amounts.
                            ' For example, 1100 − (80 + 20) = 1000.
                            cur_TmpPreTaxBilled += Convert.ToDouble(rtnDataReader.Item("TransactionInvBillAmt") - (dw_MainServiceTax + dw_MainExpenseTax))
                        End If
                    End If
                    ' Payments applied count only for rows with an invoice number. A null applied
                    ' amount is skipped.
                    If Not strInvNum = "" And Not strInvNum = "0" AndAlso Not IsDBNull(rtnDataReader.Item("TransactionPayAmtApplied")) Then
                        dw_TotAmtPaid += CDbl(rtnDataReader.Item("TransactionPayAmtApplied"))
                    End If
                    ' The extra, service and expense breakdown columns are summed for every
                    ' selected row, including rows with no invoice number.
                    If Not IsDBNull(rtnDataReader.Item("ExtraAmount")) Then
                        cur_ExtraServicesBilled = cur_ExtraServicesBilled + rtnDataReader.Item("ExtraAmount")
                    End If
                    If Not IsDBNull(rtnDataReader.Item("ExtraTaxAmount")) Then
                        cur_ExtraServicesBilled = cur_ExtraServicesBilled + rtnDataReader.Item("ExtraTaxAmount")
                    End If
                    ' The service total includes its tax. Extra services are subtracted from it
                    ' later to show the regular part.
                    If Not IsDBNull(rtnDataReader.Item("ServiceAmt")) Then
                        cur_TotalServicesBilled = cur_TotalServicesBilled + rtnDataReader.Item("ServiceAmt")
                    End If
                    If Not IsDBNull(rtnDataReader.Item("ServiceTaxAmt")) Then
                        cur_TotalServicesBilled = cur_TotalServicesBilled + rtnDataReader.Item("ServiceTaxAmt")
                    End If
                    If Not IsDBNull(rtnDataReader.Item("ExtraExpAmount")) Then
                        cur_ExtraExpBilled = cur_ExtraExpBilled + rtnDataReader.Item("ExtraExpAmount")
                    End If
                    If Not IsDBNull(rtnDataReader.Item("ExtraExpTaxAmount")) Then
                        cur_ExtraExpBilled = cur_ExtraExpBilled + rtnDataReader.Item("ExtraExpTaxAmount")
                    End If
                    ' The expense total includes its tax. Extra expenses are subtracted from it
                    ' later in the same way.
                    If Not IsDBNull(rtnDataReader.Item("ExpAmt")) Then
                        cur_TotalExpBilled = cur_TotalExpBilled + rtnDataReader.Item("ExpAmt")
                    End If
                    If Not IsDBNull(rtnDataReader.Item("ExpTaxAmt")) Then
                        cur_TotalExpBilled = cur_TotalExpBilled + rtnDataReader.Item("ExpTaxAmt")
                    End If
                End While
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rtnDataReader)
            End Try

            '-----------------------------------------------------------------------
            ' Get Retainer Paid - find Client Retainer Payments,
            '  limiting records to the specified Date Range.
            '-----------------------------------------------------------------------
            Dim dw_RetainerPaidForRemainingProject As Double
            dw_RetainerPaidForRemainingProject = 0
            ' ProjectID is read along with PayAmt so that retainer payments can be inspected per
            ' project.
            strSQL = "SELECT Payment.PayAmt,  TransactionTable.ProjectID "
            ' Retainer payments are found through the transaction rows that reference them by
            ' PayID.
            strSQL += "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' Here the client filter uses TransactionTable.ClientID directly, not the Project join
            ' used by the earlier queries.
            strSQL += "WHERE (TransactionTable.ClientID = '" & Replace(Me.txtCliID.Text.Trim, "'", "''") & "') "
            ' PayRetainer = -1 selects only payments flagged as retainer.
            strSQL += "AND (Payment.PayRetainer=-1) "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL += "AND Payment.PayDate BETWEEN '" & dtmFrom & "' AND "
                    strSQL += "'" & dtmTo & "';"
                Case Else
                    strSQL += "AND Payment.PayDate BETWEEN #" & dtmFrom & "# AND "
                    strSQL += "#" & dtmTo & "#;"
            End Select

            Try
                rtnDataReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                While rtnDataReader.Read
                    If Not IsDBNull(rtnDataReader.Item("PayAmt")) Then
                        ' Each joined row with a non-null PayAmt adds to the total retainer paid
                        ' for the period.
                        dw_RetainerPaid = dw_RetainerPaid + CDbl(rtnDataReader.Item("PayAmt"))
                        'Retainer paid for invoices generated without
                        'an assigned project for a client.
                        If Not IsDBNull(rtnDataReader.Item("ProjectID")) Then
                            If rtnDataReader.Item("ProjectID") = "{CLIENT RETAINER}" Then
                                dw_RetainerPaidForRemainingProject += CDbl(rtnDataReader.Item("PayAmt"))
                            End If
                        End If
                    End If
                End While
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rtnDataReader)
            End Try


            '-----------------------------------------------------------------------
            ' Calculate Retainer Available.
            '  Add the amount paid to the retainer amount applied,
            '  this gives you the last amount of the last payment available.
            ' Take this last payment amount and subtract the invoice
            '  retainer amount.
            ' This gives you the remaining amount of the last payment.
            '-----------------------------------------------------------------------
            strSQL = "SELECT TransactionTable.InvRetainerAmtApplied "
            ' This sums the retainer amounts that invoices in the range drew down.
            strSQL += "From TransactionTable "
            strSQL += "WHERE (TransactionTable.ClientID = '" & Replace(Me.txtCliID.Text.Trim, "'", "''") & "') "
            ' Invoices that applied no retainer are excluded by the non-zero filter.
            strSQL += "AND (TransactionTable.InvRetainerAmtApplied <> 0) "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL += "AND TransactionTable.InvoiceDate BETWEEN '" & dtmFrom & "' AND "
                    strSQL += "'" & dtmTo & "';"
                Case Else
                    strSQL += "AND TransactionTable.InvoiceDate BETWEEN #" & dtmFrom & "# AND "
                    strSQL += "#" & dtmTo & "#;"
            End Select

            Try
                rtnDataReader = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                Dim dw_InvRetainerAmtApplied As Double 'Gross amount of Retainer Applied.
                ' This accumulator is local to the Try block. Only its difference from the
                ' retainer paid survives the block.
                dw_InvRetainerAmtApplied = 0

                'INVOICES -Next
                While rtnDataReader.Read
                    ' Null applied amounts are skipped, as rows with 0 are already excluded by the
                    ' query.
                    If Not IsDBNull(rtnDataReader.Item("InvRetainerAmtApplied")) Then
                        dw_InvRetainerAmtApplied += CDbl(rtnDataReader.Item("InvRetainerAmtApplied"))
                    End If
                End While

                ' The retainer available is the retainer paid minus the retainer applied. For
                ' example, 500 paid with 300 and 150 applied leaves 50. If the reader fails before
                ' this line, dw_RetainerAvail keeps its initial 0, so all of the retainer paid
                ' counts as used.
                dw_RetainerAvail = dw_RetainerPaid - dw_InvRetainerAmtApplied

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rtnDataReader)
            End Try

            '-----------------------------------------------------------------------
            ' Get advances given to the client during the period.  If we gave the
            '  client a check and put it into advance, we would expect to see a
            '  credit of the amount many weeks before the invoice is given to the
            '  client.
            ' Advances given but very soon to the actual invoice would seem
            ' to be part of the invoice.
            '-----------------------------------------------------------------------
            Dim cur_Advances As Decimal
            cur_Advances = 0
            ' This sums payments made with PayMethod 'A' for the client within the PayDate range.
            ' The result is subtracted in lblTotAmtBilled.
            strSQL = "SELECT SUM(PayAmt) FROM Payment "
            strSQL += "WHERE (PayMethod = 'A') AND (ClientID = '" & Replace(Me.txtCliID.Text.Trim, "'", "''") & "') "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL += "AND Payment.PayDate BETWEEN '" & dtmFrom & "' AND "
                    strSQL += "'" & dtmTo & "';"
                Case Else
                    strSQL += "AND Payment.PayDate BETWEEN #" & dtmFrom & "# AND "
                    strSQL += "#" & dtmTo & "#;"
            End Select
            ' The scalar result is text. An empty result becomes "0" so CDec does not fail on it.
            strTmpField = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            If strTmpField = "" Then
                strTmpField = "0"
            End If
            cur_Advances = CDec(strTmpField)

            '----------------------------------------------------------------------------
            ' BEGIN ASSIGNING VALUES TO SHOW ON SCREEN
            '----------------------------------------------------------------------------
            dw_TotLbrCost = cur_BilledNetLbrAmt + cur_BilledNetExpAmt
            dw_TotExpCost = dw_ExpCost + dw_ExtraExpCost
            dw_TotalCost = dw_TotLbrCost + dw_TotExpCost
            ' Total billable is taxed labor billing plus billable expense charges.
            dw_TotLbrBillAmt = dw_ExtraLbrBillAmt + dw_LbrBillAmt
            dw_TotAmtBillable = dw_TotLbrBillAmt + dw_ExpBillAmt

            'Cost segment
            lblNetLaborCost.Text = FormatCurrency(CDec(cur_BilledNetLbrAmt), gs_DecimalPlacesForAmounts)
            ' Each Double is converted to Decimal before formatting with the configured number of
            ' decimal places.
            lblExtraLaborCost.Text = FormatCurrency(CDec(cur_BilledNetExpAmt), gs_DecimalPlacesForAmounts)
            lblTotLbrCostAmt.Text = FormatCurrency(CDec(cur_BilledNetLbrAmt) + CDec(cur_BilledNetExpAmt), gs_DecimalPlacesForAmounts)
            lblExpCost.Text = FormatCurrency(CDec(dw_ExpCost), gs_DecimalPlacesForAmounts)
            lblExtraExpCost.Text = FormatCurrency(CDec(dw_ExtraExpCost), gs_DecimalPlacesForAmounts)
            lblTotExpCostAmt.Text = FormatCurrency(CDec(dw_ExpCost) + CDec(dw_ExtraExpCost), gs_DecimalPlacesForAmounts)
            ' The total cost is summed from the two label texts parsed back by CDec. It therefore
            ' adds the rounded displayed values, and it depends on the current culture being able
            ' to read its own currency format.
            lblTotalCost.Text = FormatCurrency(CDec(lblTotLbrCostAmt.Text) + CDec(lblTotExpCostAmt.Text), gs_DecimalPlacesForAmounts)

            'Services and Expenses Segment:
            lblNetLaborBillAmt.Text = FormatCurrency(CDec(dw_LbrBillAmt), gs_DecimalPlacesForAmounts)
            lblExtraLaborAmt.Text = FormatCurrency(CDec(dw_ExtraLbrBillAmt), gs_DecimalPlacesForAmounts)
            lblTotLbrBillAmt.Text = FormatCurrency(CDec(dw_LbrBillAmt) + CDec(dw_ExtraLbrBillAmt), gs_DecimalPlacesForAmounts)
            ' These two are already Double and are passed to FormatCurrency without a Decimal
            ' conversion.
            lblNonReimbExpCost.Text = FormatCurrency(cur_NonReimbExpCost, gs_DecimalPlacesForAmounts)
            lblReimbExpCost.Text = FormatCurrency(cur_ReimbExpCost, gs_DecimalPlacesForAmounts)
            lblTotExpBillAmt.Text = FormatCurrency(CDec(dw_ExpBillAmt), gs_DecimalPlacesForAmounts)
            lblTotAmtBillable.Text = FormatCurrency(CDec(dw_TotAmtBillable), gs_DecimalPlacesForAmounts)

            ' The retainer used (paid minus available) is added to both billed totals here. The
            ' label formulas below subtract it again where it should not appear.
            dw_NetAmtBilled += dw_RetainerPaid - dw_RetainerAvail
            cur_TmpPreTaxBilled += dw_RetainerPaid - dw_RetainerAvail

            '-----------------------------------------------------------------------
            ' Display formatted Summary Totals to the screen.
            '-----------------------------------------------------------------------
            lbl_TotalSpents.Text = FormatCurrency(CDec(dw_TimeSpent), gs_DecimalPlacesForAmounts)

            ' When no positive actual hours exist, lblaHours keeps the "0.00" set at the start.
            If dw_ActualHours > 0 Then
                lblaHours.Text = FormatNumber(CDec(dw_ActualHours), gs_BQNumberFormatInfo.NumberDecimalDigits)
            End If
            ' The retainer used is subtracted back out, so this label shows the plain invoice
            ' total. For example, invoices 1000, retainer paid 500 and available 50 give 1000 +
            ' 450 − 450 = 1000.
            lblNetAmtBilled.Text = FormatCurrency(CDec(dw_NetAmtBilled) - (CDec(dw_RetainerPaid) - CDec(dw_RetainerAvail)), gs_DecimalPlacesForAmounts)
            lblTotAmtPaid.Text = FormatCurrency(CDec(dw_TotAmtPaid), gs_DecimalPlacesForAmounts)
            lblRetainerPaid.Text = FormatCurrency(CDec(dw_RetainerPaid), gs_DecimalPlacesForAmounts)
            lblRetainerAvail.Text = FormatCurrency(dw_RetainerAvail, gs_DecimalPlacesForAmounts)
            ' The retainer used is shown separately as paid minus available, 450 in the example
            ' above.
            lblRetainerUsed.Text = FormatCurrency(CDec(dw_RetainerPaid) - CDec(dw_RetainerAvail), gs_DecimalPlacesForAmounts)
            ' The -1 digits argument asks FormatCurrency for the regional default decimal places
            ' instead of gs_DecimalPlacesForAmounts.
            lblPreTaxBilled.Text = FormatCurrency(cur_TmpPreTaxBilled - (CDec(dw_RetainerPaid) - CDec(dw_RetainerAvail)), -1)
            ' The amount owed is billed minus paid, after the retainer-used adjustment is removed.
            ' With 1450 billed including retainer, 300 paid and 450 retainer used, it shows 1450 −
            ' 300 − 450 = 700.
            lblTotalAmtOwed.Text = FormatCurrency((CDec(dw_NetAmtBilled) - CDec(dw_TotAmtPaid)) - (dw_RetainerPaid - dw_RetainerAvail), gs_DecimalPlacesForAmounts)
            ' The regular services figure is total minus extra. For example, 800 total with 150
            ' extra shows 650.
            lblServicesBilled.Text = FormatCurrency(cur_TotalServicesBilled - cur_ExtraServicesBilled, gs_DecimalPlacesForAmounts)
            lblExtraServicesBilled.Text = FormatCurrency(cur_ExtraServicesBilled, gs_DecimalPlacesForAmounts)
            lblTotalServicesBilled.Text = FormatCurrency(cur_TotalServicesBilled, gs_DecimalPlacesForAmounts)
            ' Regular expenses billed are derived the same way: total expense billed minus the
            ' extra expense part.
            lblExpBilled.Text = FormatCurrency(cur_TotalExpBilled - cur_ExtraExpBilled, gs_DecimalPlacesForAmounts)
            lblExtraExpBilled.Text = FormatCurrency(cur_ExtraExpBilled, gs_DecimalPlacesForAmounts)
            lblTotalExpBilled.Text = FormatCurrency(cur_TotalExpBilled, gs_DecimalPlacesForAmounts)
            ' The billed total combines services and expenses, each including its tax columns.
            lblTotalBilled.Text = FormatCurrency(cur_TotalServicesBilled + cur_TotalExpBilled, gs_DecimalPlacesForAmounts)
            ' This reads lblNetAmtBilled and lblRetainerAvail back as text, adds the retainer used
            ' and subtracts advances. For example, 1000 + (500 − 50) − 200 = 1250.
            lblTotAmtBilled.Text = FormatCurrency(CDec(lblNetAmtBilled.Text) + (CDec(dw_RetainerPaid) - CDec(lblRetainerAvail.Text)) - cur_Advances, gs_DecimalPlacesForAmounts)

            'Unbilled charges
            lblServicesUnbilled.Text = FormatCurrency(cur_UnbilledNetLbrAmt, gs_DecimalPlacesForAmounts)
            ' The extra labor unbilled figure comes from time rows with TEXtraWork = -1, TEBill =
            ' -1 and an unbilled status.
            lblExtraServicesUnbilled.Text = FormatCurrency(cur_UnbilledNetExpAmt, gs_DecimalPlacesForAmounts)
            ' Unbilled labor is regular plus extra, summed before the expense query ran.
            lblTotalServicesUnbilled.Text = FormatCurrency(cur_TotUnbilledLbrAmt, gs_DecimalPlacesForAmounts)
            ' Unbilled expense figures come from billable ExpenseLog rows with a null or "N"
            ' ELBilled.
            lblExpUnbilled.Text = FormatCurrency(cur_UnbilledExp, gs_DecimalPlacesForAmounts)
            lblExtraExpUnbilled.Text = FormatCurrency(cur_UnbilledExtraExp, gs_DecimalPlacesForAmounts)
            lblTotalExpUnbilled.Text = FormatCurrency(cur_TotUnbilledExp, gs_DecimalPlacesForAmounts)
            ' This is the last label assigned. fp_CopySessionVariables runs only after every
            ' summary label holds its final text.
            lblTotalUnbilled.Text = FormatCurrency(cur_TotUnbilledSpent, gs_DecimalPlacesForAmounts)

            '-------------------------------------------------------------------------------
            ' Save Client Totals to Session Variables for future reference.
            '-------------------------------------------------------------------------------
            fp_CopySessionVariables()

        Catch ex As Exception
            ' Reached only for failures outside the inner Try blocks. Labels not yet assigned keep
            ' their zeroed or earlier text.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closes the reader once more in case the failure happened while a reader was still
            ' open.
            gp_CloseReader(rtnDataReader)
        End Try
    End Sub

#End Region 'Frame Proc

End Class
