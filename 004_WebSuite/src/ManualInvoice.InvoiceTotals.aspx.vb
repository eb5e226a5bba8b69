' Keeps a manual invoice's project bookkeeping in step when it is saved: it links a pending
' billing schedule entry, recomputes project-to-date totals, and looks up currency display
' settings. fp_AssocBillSched and fp_CalcInvTotals both take the new transaction's GUID and run
' their queries on the shared connection in Session("cnGlobal"). fp_CalcInvTotals sums every other
' invoiced transaction of the project and the time and expense rows tied to this transaction. It
' writes the figures into the matching row of the caller's table and saves them through the
' page-level l_daTransaction adapter, which it then disposes. fp_subGetCurMF stands apart and
' returns a multiplier and a pipe-delimited format string through its ByRef arguments.
Imports System.Data.OleDb
Partial Public Class ManualInvoice
    Inherits BasePage
    ''' <summary>
    ''' Links the project's first open billing schedule entry, lowest BSDBillNum with a null
    ''' TransactionID, to the given transaction by stamping it with the transaction GUID and status
    ''' 'P'.
    ''' </summary>
    Private Sub fp_AssocBillSched(ByRef transaction As System.Guid)
        'Purpose: check for and, if exists, process any unprocessed billing
        '    schedule entries associated with the project.
        'Inputs: transaction
        'Assumes: this is part of the new transaction save.  This is called for
        '     new transactions only.  Transaction doesn't exist unless a BS entry is
        '     associated with the project.       
        Dim daBSD As OleDbDataAdapter
        Dim strQuery As String
        Dim strBSDCtr As String
        Dim strMessage As String
        Dim int_MsgBoxResult As Short
        Dim cbAssocBSD As OleDbCommandBuilder
        cbAssocBSD = New OleDbCommandBuilder(daBSD)
        Try
            strQuery = "SELECT TOP 1 BSDCounter FROM BillingScheduleDetail "
            ' The project ID is trimmed and its single quotes doubled before it is spliced into
            ' the SQL text.
            strQuery = strQuery & "WHERE ProjectID = '" & Replace(Trim(txtProjectID.Text.Trim()), "'", "''") & _
                "' AND (TransactionID IS NULL ) "
            strQuery = strQuery & "ORDER BY BSDBillNum;"
            ' The counter comes back as a string, and an empty result means the project has no
            ' open schedule entry.
            strBSDCtr = gf_ExecuteQueryScalar(strQuery, Session("cnGlobal"))
            ' The block is entered when an open entry exists or when fi_CurrBSProcessed is exactly
            ' -1.
            If strBSDCtr <> "" _
                Or fi_CurrBSProcessed = -1 Then
                strMessage = "There are unprocessed billing schedule entries associated with this " & Chr(10)
                strMessage = strMessage & "project. Would you like to associate this manual invoice with your " & Chr(10)
                strMessage = strMessage & "billing schedule?  WARNING: The amount specified in the manual invoice " & Chr(10)
                strMessage = strMessage & "takes precedent over the amount entered in the Billing Schedule. " & Chr(10)
                strMessage = strMessage & "This could effect fixed contract projects which are associated with " & Chr(10)
                strMessage = strMessage & "a billing schedule." & Chr(10) & Chr(10)
                ' int_MsgBoxResult starts at 0, so the update runs only when fi_CurrBSProcessed is
                ' nonzero. Resetting the flag to 0 stops that earlier answer from applying to a
                ' later save.
                If fi_CurrBSProcessed Then
                    int_MsgBoxResult = MsgBoxResult.Yes 'user already said "yes"
                    fi_CurrBSProcessed = 0
                End If

                If int_MsgBoxResult = MsgBoxResult.Yes Then
                    ' Both the transaction GUID and the counter are written as quoted,
                    ' brace-wrapped literals.
                    strQuery = "UPDATE BillingScheduleDetail SET TransactionID = '{" & _
                        transaction.ToString & "}', "
                    strQuery = strQuery & "BSDStatus = 'P' WHERE BSDCounter = '{" & _
                        strBSDCtr & "}';"
                    gf_ExecuteQuery(Session("cnGlobal"), strQuery)
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, True, "")
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Computes project-to-date billing, payment, retainage and last-bill figures from the
    ''' project's other invoiced transactions, plus hours and billable amounts for this transaction.
    ''' It stores all of them in the matching row of rsTrans2 and saves that table. pPaidToday is
    ''' removed from the paid total so today's payment is not counted.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef transaction As System.Guid, ByRef project As String, ByRef rsTrans2 As DataTable, pPaidToday As Decimal)
        Dim rsTotals As New DataSet
        Dim daTotals As OleDbDataAdapter = Nothing
        Dim cmd As OleDbCommand
        Dim strSQL As String
        Dim int_Cntr As Integer
        Dim arrPayRows() As DataRow
        Dim rowsT() As DataRow
        cmd = New OleDbCommand()
        Try
            Dim dblAmtBilledtoDate As Double
            Dim dblAmtPaidtoDate As Double
            Dim dblAmtCreditedtoDate As Double
            Dim dblAmtWriteOfftoDate As Double
            Dim dblServiceAmtBilledtoDate As Double
            Dim dblExpAmtBilledtoDate As Double
            Dim dblServiceTaxAmtBilledtoDate As Double
            Dim dblMSTBilledToDate As Double
            Dim dblMETBilledToDate As Double
            Dim dblExpTaxAmtBilledToDate As Double
            Dim dblTotRetAmtApplied As Double
            Dim dblAmtOwedToDate As Double
            Dim dblHoursWorked As Double
            Dim dblAmtBillabletoDate As Double
            Dim dblLastBillAmt As Double
            Dim dblLastBillPayAmt As Double
            Dim dblRetainageAmttoDate As Double
            Dim dblRetainagePayAmtToDate As Double
            dblAmtBilledtoDate = 0
            dblAmtPaidtoDate = 0
            dblServiceAmtBilledtoDate = 0
            dblExpAmtBilledtoDate = 0
            dblServiceTaxAmtBilledtoDate = 0
            dblMSTBilledToDate = 0
            dblMETBilledToDate = 0
            dblExpTaxAmtBilledToDate = 0
            dblAmtCreditedtoDate = 0
            dblAmtWriteOfftoDate = 0
            dblAmtOwedToDate = 0
            dblHoursWorked = 0
            dblLastBillAmt = 0
            dblLastBillPayAmt = 0
            Dim strTempLastBillDate As String
            strTempLastBillDate = 0
            dblTotRetAmtApplied = 0
            dblAmtBillabletoDate = 0
            Dim strLastBillInvNum As String
            strLastBillInvNum = 0
            Dim strInvCatg As String = ""
            dblRetainageAmttoDate = 0
            dblRetainagePayAmtToDate = 0
            Dim int_ActualProjID As Integer
            Dim strPayID As String
            Dim guidRowPayID As System.Guid
            Dim curAmt As String
            Dim int_PMeth As String
            Dim datPayDate As String
            Dim datMaxPayDate As String
            Dim datLastBillDate As String
            Dim guidPayID As System.Guid = Nothing
            With cmd
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With
            'Set up payment data adapter and DataSet
            int_ActualProjID = -1
            ' Method "5" is the fallback for payments whose Payment row gives no method, and it
            ' falls in the paid group below.
            int_PMeth = "5"
            strLastBillInvNum = 0
            ' The 1800 sentinel is earlier than any real date, so the first invoice row and the
            ' first payment row found always replace it.
            datMaxPayDate = "1/1/1800"
            datLastBillDate = "1/1/1800"
            strTempLastBillDate = ""
            'Bring in all data from Payment table
            strSQL = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            daTotals = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            daTotals.Fill(rsTotals, "Payment")
            'Bring in all data from transaction table
            strSQL = "SELECT * FROM TransactionTable"
            strSQL = strSQL & " WHERE ProjectID = '" & Replace(project, "'", "''") & "' And "
            ' The transaction being saved and rows with invoice number '0' are left out, so the
            ' loop totals only the project's other invoiced transactions.
            strSQL = strSQL & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"
            cmd.CommandText = strSQL
            daTotals.SelectCommand = cmd
            ' daTotals is reused with the new command, and Fill adds a second table, "Trans", to
            ' the same DataSet.
            daTotals.Fill(rsTotals, "Trans")
            With rsTotals.Tables("Trans")
                'loop through RS to calc invoice, retainage and receipt amounts
                For int_Cntr = 0 To rsTotals.Tables("Trans").Rows.Count - 1
                    If IsDBNull(.Rows(int_Cntr)("PayID")) Then
                        strPayID = ""
                    Else
                        guidRowPayID = .Rows(int_Cntr)("PayID")
                        strPayID = guidRowPayID.ToString
                    End If
                    
                    Select Case strPayID
                        Case "", "0"  'invoice or retainage
                            'claculate billing amount
                            curAmt = CType(.Rows(int_Cntr)("TransactionInvBillAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblAmtBilledtoDate = dblAmtBilledtoDate + CDbl(curAmt)
                            'calculate service amount
                            curAmt = CType(.Rows(int_Cntr)("ServiceAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblServiceAmtBilledtoDate = dblServiceAmtBilledtoDate + CDbl(curAmt)
                            'calculate expense amount
                            curAmt = CType(.Rows(int_Cntr)("ExpAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblExpAmtBilledtoDate = dblExpAmtBilledtoDate + CDbl(curAmt)
                            'calculate service tax amount
                            curAmt = CType(.Rows(int_Cntr)("ServiceTaxAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblServiceTaxAmtBilledtoDate = dblServiceTaxAmtBilledtoDate + CDbl(curAmt)
                            'calculate MST amount
                            curAmt = CType(.Rows(int_Cntr)("MainServiceTaxAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblMSTBilledToDate = dblMSTBilledToDate + CDbl(curAmt)
                            'calculate MET amount
                            curAmt = CType(.Rows(int_Cntr)("MainExpenseTaxAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblMETBilledToDate = dblMETBilledToDate + CDbl(curAmt)
                            'calculate Exp tax amount
                            curAmt = CType(.Rows(int_Cntr)("ExpTaxAmt") & "", String)
                            If curAmt = "" Then curAmt = "0"
                            dblExpTaxAmtBilledToDate = dblExpTaxAmtBilledToDate + CDbl(curAmt)

                            ' Keeps the latest invoice. A later InvoiceDate wins. On an equal
                            ' date, compared by string form, the row wins when its upper-cased
                            ' invoice number is greater than or equal to the stored one. For
                            ' example, stored "a-1" and row "A-2" compare as "A-1" <= "A-2", so
                            ' the row wins. This is a string comparison, so "INV10" sorts before
                            ' "INV9".
                            If CDate(datLastBillDate) < rsTotals.Tables("Trans").Rows(int_Cntr)("InvoiceDate") _
                                Or (datLastBillDate = CStr(rsTotals.Tables("Trans").Rows(int_Cntr)("InvoiceDate")) _
                                And UCase(strLastBillInvNum) <= UCase(rsTotals.Tables("Trans").Rows(int_Cntr)("TransactionInvNum"))) _
                                Then
                                strLastBillInvNum = .Rows(int_Cntr)("TransactionInvNum")
                                datLastBillDate = .Rows(int_Cntr)("InvoiceDate")
                                curAmt = CStr(.Rows(int_Cntr)("TransactionInvBillAmt")) & ""
                                If curAmt = "" Then curAmt = "0"
                                ' The last bill amount is this single row's billed amount and is
                                ' not added to a running sum.
                                dblLastBillAmt = CDbl(curAmt)
                                strTempLastBillDate = datLastBillDate
                            End If

                            curAmt = .Rows(int_Cntr)("RetainageAmount") & ""
                            If curAmt = "" Then curAmt = "0"
                            ' Retainage is summed over the invoice rows only.
                            dblRetainageAmttoDate = dblRetainageAmttoDate + CDbl(curAmt)
                        Case Else
                            curAmt = .Rows(int_Cntr)("InvRetainerAmtApplied") & ""
                            If curAmt = "" Then curAmt = "0"
                            ' InvRetainerAmtApplied is summed over every row that carries a PayID.
                            dblTotRetAmtApplied = dblTotRetAmtApplied + CDbl(curAmt)
                            ' guidPayID remembers the last payment looked up, so consecutive rows
                            ' of the same payment skip the Select. When no Payment row matches,
                            ' int_PMeth and datPayDate keep the values of the previous payment, or
                            ' the defaults.
                            If Not guidPayID.Equals(.Rows(int_Cntr)("PayID")) Then
                                guidPayID = .Rows(int_Cntr)("PayID")
                                arrPayRows = rsTotals.Tables("Payment").Select("PayID = '" & guidPayID.ToString() & "'")
                                If arrPayRows.Length > 0 Then
                                    int_PMeth = arrPayRows(0)("PayMethod") & ""
                                    If int_PMeth = "" Then int_PMeth = "5"
                                    datPayDate = arrPayRows(0)("PayDate")
                                End If
                            End If
                            ' The test uses <=, so a later row with the same pay date replaces the
                            ' earlier one. dblLastBillPayAmt holds that one row's applied amount,
                            ' not the payment's total.
                            If CDate(datMaxPayDate) <= CDate(datPayDate) Then
                                datMaxPayDate = datPayDate
                                guidPayID = .Rows(int_Cntr)("PayID")
                                dblLastBillPayAmt = .Rows(int_Cntr)("TransactionPayAmtApplied")
                            End If
                            curAmt = .Rows(int_Cntr)("TransactionPayAmtApplied") & ""
                            If curAmt = "" Then curAmt = "0"
                            ' Methods 1, 2, 5, 7, 8, 9, A and 6 count as paid, 3 as credited and 4
                            ' as written off. An amount with any other method code is added to
                            ' none of the totals.
                            Select Case int_PMeth
                                Case "1", "2", "5", "7", "8", "9", "A"
                                    dblAmtPaidtoDate = dblAmtPaidtoDate + CDbl(curAmt)
                                Case "3"
                                    dblAmtCreditedtoDate = dblAmtCreditedtoDate + CDbl(curAmt)
                                Case "4"
                                    dblAmtWriteOfftoDate = dblAmtWriteOfftoDate + CDbl(curAmt)
                                Case "6" 'retainage release
                                    dblAmtPaidtoDate = dblAmtPaidtoDate + CDbl(curAmt)
                            End Select
                    End Select
                Next int_Cntr
            End With
            ' Example: billed 1000, paid 600 including today's 100, credited 50 and written off 0.
            ' Paid becomes 500, and owed is 1000 - (500 + 50 + 0) = 450.
            dblAmtPaidtoDate = dblAmtPaidtoDate - pPaidToday
            dblAmtOwedToDate = dblAmtBilledtoDate - (dblAmtPaidtoDate + dblAmtCreditedtoDate + dblAmtWriteOfftoDate)

            'compute total hours worked
            strSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            strSQL = strSQL & "From Timeentry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString() & _
                "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"
            ' Hours are summed for this transaction's time entries with status 'P', whereas the
            ' loop above excluded this transaction.
            Dim int_Amt As Double = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            dblHoursWorked = 0
            If Not IsDBNull(int_Amt) Then
                dblHoursWorked = int_Amt
            Else
                dblHoursWorked = 0
            End If
            'compute amounts billable to date
            strSQL = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            strSQL = strSQL & "From TimeEntry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString() & _
                "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"
            int_Amt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If int_Amt <> 0 Then
                dblAmtBillabletoDate = int_Amt
            Else
                dblAmtBillabletoDate = 0
            End If
            'add expense amount
            strSQL = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            strSQL = strSQL & "From ExpenseLog "
            strSQL = strSQL & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString() & "') AND "
            strSQL = strSQL & "((ExpenseLog.ElBilled)='P'));"
            int_Amt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If int_Amt <> 0 Then
                dblAmtBillabletoDate += int_Amt
            End If
            'Use this operation for a transaction which was created with blank fields, or created by a different user and you want to make sure that your values are updated
            'Select just the one transaction
            rowsT = rsTrans2.Select("TransactionID = '" & transaction.ToString() & "'")
            If rowsT.Length > 0 Then
                rowsT(0).BeginEdit()
                rowsT(0)("calcAmtBilledtoDate") = dblAmtBilledtoDate
                rowsT(0)("calcAmtPaidtoDate") = dblAmtPaidtoDate
                rowsT(0)("calcAmtCreditedtoDate") = dblAmtCreditedtoDate
                rowsT(0)("calcAmtWriteOfftoDate") = dblAmtWriteOfftoDate
                rowsT(0)("calcAmtOwedToDate") = dblAmtOwedToDate
                rowsT(0)("calcHoursWorked") = dblHoursWorked
                rowsT(0)("calcLastBillAmt") = dblLastBillAmt
                rowsT(0)("calcLastBillPayAmt") = dblLastBillPayAmt
                ' The last bill date is set only when some invoice row was found, so otherwise the
                ' column keeps its current value.
                If strTempLastBillDate <> "" Then
                        rowsT(0)("calcLastBillDate") = CDate(strTempLastBillDate)
                    End If
                rowsT(0)("calcTotRetAmtApplied") = dblTotRetAmtApplied
                rowsT(0)("calcLastBillInvNum") = strLastBillInvNum
                rowsT(0)("calcServiceAmtBilledtoDate") = dblServiceAmtBilledtoDate
                rowsT(0)("calcExpAmtBilledtoDate") = dblExpAmtBilledtoDate
                rowsT(0)("calcServiceTaxAmtBilledtoDate") = dblServiceTaxAmtBilledtoDate
                rowsT(0)("calcMSTBilledToDate") = dblMSTBilledToDate
                rowsT(0)("calcMETBilledToDate") = dblMETBilledToDate
                rowsT(0)("calcExpTaxAmtBilledToDate") = dblExpTaxAmtBilledToDate
                rowsT(0)("CalcRetainageAmtToDate") = dblRetainageAmttoDate
                rowsT(0)("CalcRetainagePayAmtToDate") = dblRetainagePayAmtToDate
                rowsT(0).EndEdit()
                fb_flag = True

                ' Update sends the edited row back to the database through l_daTransaction.
                l_daTransaction.Update(rsTrans2)

            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, True, "")
        Finally
            arrPayRows = Nothing
            rowsT = Nothing
            'close connections/recordsets
            rsTotals.Dispose()
            daTotals.Dispose()
            ' l_daTransaction is disposed here too, so it must be set up again before any later
            ' Update uses it.
            l_daTransaction.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the currency multiplier and a "symbol|separator|decimal" format string for a
    ''' currency. Both outputs start from defaults, so a blank ID or a failed lookup still yields
    ''' usable values.
    ''' </summary>
    Private Sub fp_subGetCurMF(ByVal guidCurID As String, ByRef sngCurMultiplier As Single, ByRef strCurFormat As String)
        'get currency multiplier and format
        'INPUTS: guidCurID: the currency guid
        'OUTPUTS: sngCurMultiplier: the current multiplier
        '         strCurFormat: the format to use when displaying currency
        Dim dr As IDataReader
        Dim strSQL As String
        Dim strTemp As String

        ' The defaults are multiplier 1 and the session's symbol, group separator and decimal
        ' separator. A blank currency ID keeps them.
        sngCurMultiplier = 1 'current multiplier
        'format is [symbol]|[separator]|[decimal]
        strCurFormat = Session("CurrencySymbol").ToString & "|" & Session("CurrencyGroupSeparator").ToString & _
            "|" & Session("currencyDecimalSeparator")
        If guidCurID.ToString.Trim <> "" Then
            'get currency multiplier and format
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar " & _
                    "FROM CurrencyMultiplier WHERE CurrencyID = '{" & guidCurID.ToString & "}'"
            Else
                strSQL = "SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar " & _
                    "FROM CurrencyMultiplier WHERE CurrencyID = {" & guidCurID.ToString & "}"
            End If

            dr = Nothing
            Try
                'open connection and recordset
                dr = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                strTemp = ""
                'load the multiplier and format
                Do While dr.Read
                    sngCurMultiplier = IIf(IsDBNull(dr("CurrentMultiplier")), 1, dr("CurrentMultiplier"))

                    ' Empty or null parts fall back to "$", "," and ".". For example, symbol "£"
                    ' with null separator and decimal characters gives "£|,|.".
                    strTemp = IIf(dr("CurrencySymbol") & "" = "", "$", dr("CurrencySymbol")) & "|"
                    strTemp = strTemp & (IIf(dr("SeparatorChar") & "" = "", ",", dr("SeparatorChar")) & _
                        "|")
                    strTemp = strTemp & IIf(dr("DecimalChar") & "" = "", ".", dr("DecimalChar"))
                    strCurFormat = strTemp
                Loop
            Catch Exception As Exception
                ' A failure here keeps the defaults, or whatever the last fully read row set.
                gp_ExceptionHandler(Exception, False, "")
            Finally
                ' The reader is closed whether or not the read succeeded.
                gp_CloseReader(dr)
            End Try
        End If
    End Sub

End Class
