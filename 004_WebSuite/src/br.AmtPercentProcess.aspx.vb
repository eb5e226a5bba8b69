' Code-behind for the billing page that turns each grid row's percent-complete entry into billing
' amounts, reads client retainer totals from the transaction table, and drives invoice processing.
' Invoice processing gets the next invoice number, builds the bills, stops if they are not valid,
' marks the client buffer dirty, relinks journal entries to the new invoice numbers, and then
' generates the bills. PrintAmtPercent reads and rewrites the shared per-row arrays (fs_*) at
' index i, so those arrays must be filled for that row first.
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.Mail

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Works out row i's next billed amount from its percent complete, splits it into service and
    ''' tax parts, and updates the write-up/down ratio. Nothing is changed when the percent is zero
    ''' or the computed amount is not positive.
    ''' </summary>
    Private Sub PrintAmtPercent(ByVal i As Integer)
        Dim ldecAmt As Decimal
        Dim decurAmount As Decimal
        Dim dblConval As Double
        Try

            dblConval = Convert.ToDouble(fs_PercentComplete(i))
            If dblConval = 0 Then Exit Sub

            ' Earned share of the contract minus what was already billed for service (billed to
            ' date less expenses and extra). Example: 50% of 1000, billed 300, expenses 50, extra
            ' 0 gives 500 - 250 = 250.
            decurAmount = (dblConval / 100) * Convert.ToDecimal(fs_ConAmt(i)) - (Convert.ToDecimal(fs_ServiceAmtBilledtoDate(i)) - Convert.ToDecimal(fs_Exp(i)) - Convert.ToDecimal(fs_ExtraAmount(i)))

            If decurAmount > 0 Then
                Dim ldecServiceAmount As Decimal
                Dim ldecServiceTotal As Decimal
                ldecServiceAmount = Decimal.Parse(fs_ServiceAmt(i), System.Globalization.NumberStyles.Currency)
                ' When the contract amount already includes tax, the taxes are backed out of the
                ' total; otherwise they are added on top in the Else branch.
                If blnConAmtIncTax Then

                    fs_AmtNextDue(i) = decurAmount.ToString
                    ldecServiceTotal = decurAmount + Convert.ToDecimal(fs_Retainer(i)) + Convert.ToDecimal(fs_Discount(i))

                    Dim decExpenseTotal, decExpenseTotalWithTax, decExpenseTax, decServiceTax, decServiceTotal As Decimal
                    decExpenseTotal = Convert.ToDecimal(fs_ExpAmt(i)) + Convert.ToDecimal(fs_ExpTaxAmt(i))
                    ' Expense tax is a percentage of expenses. Example: expenses 100 at 10% gives
                    ' 110, so the tax is 10.
                    decExpenseTotalWithTax = decExpenseTotal + (decExpenseTotal * (Convert.ToDecimal(fs_MainExpenseTax(i)) / 100))
                    decExpenseTax = decExpenseTotalWithTax - decExpenseTotal

                    'Taxed ceiling amount
                    If decMETCeil > 0 AndAlso decExpenseTax > decMETCeil Then
                        ' Caps the expense tax at the ceiling and lowers the taxed total to match.
                        ' Example: tax 10 with ceiling 6 gives a total of 106.
                        decExpenseTotalWithTax = decExpenseTotalWithTax - decExpenseTax + decMETCeil
                        decExpenseTax = decMETCeil.ToString
                    End If

                    decServiceTotal = ldecServiceTotal - decExpenseTotalWithTax
                    ' Despite its name, decServiceTax holds the pre-tax service portion. Example:
                    ' total 220 at 10% gives 200, leaving 20 as tax.
                    decServiceTax = decServiceTotal / (1 + (Convert.ToDecimal(fs_MainServiceTax(i)) / 100))
                    Dim decServiceRemainingTax As Decimal
                    decServiceRemainingTax = decServiceTotal - decServiceTax


                    'Taxed ceiling amount
                    If decMSTCeil > 0 AndAlso decServiceRemainingTax > decMSTCeil Then
                        ' Tax above the ceiling is moved back into the pre-tax portion. Example:
                        ' tax 20 with ceiling 15 gives 205 and 15.
                        decServiceTax = decServiceTax + (decServiceRemainingTax - decMSTCeil)
                        decServiceRemainingTax = decMSTCeil.ToString
                    End If

                    fs_MainExpenseTaxAmt(i) = (FormatNumber(decExpenseTax, CInt(mdlGProc.gs_DecimalPlacesForAmounts)).ToString)
                    fs_MainServiceTaxAmt(i) = (FormatNumber(decServiceRemainingTax, CInt(mdlGProc.gs_DecimalPlacesForAmounts)).ToString)

                    'Avoid dividing by zero
                    Dim dblMultiplier As Double
                    ' Service amounts under one cent use a multiplier of 1, so the division below
                    ' never uses a zero base.
                    If CDbl(fs_ServiceAmt(i)) < 0.01 Then
                        dblMultiplier = 1
                    Else
                        ' The multiplier is the row's current (service + service tax) / service.
                        ' Example: 100 and 5 give 1.05.
                        dblMultiplier = Convert.ToDouble((Convert.ToDecimal(fs_ServiceAmt(i)) + Convert.ToDecimal(fs_ServiceTaxAmt(i))) / Convert.ToDecimal(fs_ServiceAmt(i)))
                    End If
                    ' Divides by the multiplier so the new amount splits in the same
                    ' service-to-tax proportion. Example: 210 / 1.05 gives service 200 and tax 10.
                    fs_ServiceAmt(i) = Convert.ToString(Convert.ToDouble(decServiceTax) / dblMultiplier)
                    fs_ServiceTaxAmt(i) = Convert.ToString(decServiceTax - Convert.ToDecimal(fs_ServiceAmt(i)))
                Else
                    'Work Under Dollar amount = (Service Charge + Service Tax + Internal Expense Tax) / Labor Amount (Service Charge + Service Tax)
                    'The below code calculates the Labor Amount Billed for the WUD(Work Under Dollar) calculation
                    Dim ldecServiceTotal2, ldecServiceAmount2, decExpenseTotal, decinternal_ExpenseTotal, decExpenseTax, decServiceTax As Decimal
                    ' In this branch the taxes are added on top of the earned amount instead of
                    ' being taken out of it.
                    ldecServiceTotal = decurAmount + Convert.ToDecimal(fs_Retainer(i)) + Convert.ToDecimal(fs_Discount(i))   'ServiceChargeTotal = Labor amount
                    decExpenseTotal = Convert.ToDecimal(fs_ExpAmt(i)) + Convert.ToDecimal(fs_ExpTaxAmt(i))

                    'decinternal_ExpenseTotal calculates the internal Expense Amount Billed (if not in aggregate style)
                    decinternal_ExpenseTotal = decExpenseTotal + (decExpenseTotal * (Convert.ToDecimal(fs_MainExpenseTax(i)) / 100))
                    decExpenseTax = decinternal_ExpenseTotal - decExpenseTotal

                    ldecServiceTotal2 = ldecServiceTotal - decExpenseTotal ' ServiceTotal2 = amount billed not containing internal expenses
                    ' Service tax is added as a percentage of the service total without expenses.
                    ' Example: 500 at 8% gives 540, so the tax is 40.
                    ldecServiceAmount2 = ldecServiceTotal2 + (ldecServiceTotal2 * (Convert.ToDecimal(fs_MainServiceTax(i)) / 100))   'ServiceAmount2 = amount billed that contains service taxes

                    decServiceTax = ldecServiceAmount2 - ldecServiceTotal2

                    'Taxed ceiling amounts
                    If decMSTCeil > 0 AndAlso decServiceTax > decMSTCeil Then decServiceTax = decMSTCeil
                    ' Each tax is capped at its own ceiling, but only when that ceiling is
                    ' positive.
                    If decMETCeil > 0 AndAlso decExpenseTax > decMETCeil Then decExpenseTax = decMETCeil

                    fs_MainExpenseTaxAmt(i) = (FormatNumber(decExpenseTax, CInt(mdlGProc.gs_DecimalPlacesForAmounts)).ToString)
                    fs_MainServiceTaxAmt(i) = (FormatNumber(decServiceTax, CInt(mdlGProc.gs_DecimalPlacesForAmounts)).ToString)
                    ' The next amount due here is the earned amount plus both taxes, rounded to
                    ' the configured decimal places.
                    fs_AmtNextDue(i) = (FormatNumber(decurAmount + decExpenseTax + decServiceTax, CInt(mdlGProc.gs_DecimalPlacesForAmounts)).ToString)

                    'Avoid dividing by zero
                    Dim dblMultiplier As Double

                    If CDbl(fs_ServiceAmt(i)) < 0.01 Then
                        dblMultiplier = 1
                    Else
                        dblMultiplier = Convert.ToDouble((Convert.ToDecimal(fs_ServiceAmt(i)) + Convert.ToDecimal(fs_ServiceTaxAmt(i))) / Convert.ToDecimal(fs_ServiceAmt(i)))
                    End If
                    ' Splits the service total without expenses using the same proportion method
                    ' as the first branch.
                    fs_ServiceAmt(i) = Convert.ToString(Convert.ToDouble(ldecServiceTotal2) / dblMultiplier)
                    fs_ServiceTaxAmt(i) = Convert.ToString(ldecServiceTotal2 - Convert.ToDecimal(fs_ServiceAmt(i)))
                End If

                'If Insert WUD Xtra TE enabled then we need to populate the WUD to match the Amount Extra TE.
                If fs_ActualServiceAmt(i) IsNot Nothing Then
                    'Don't take into account Amount Extra WIP
                    If ViewState("skipWUDXtraTE") = True Then
                        ' Extra amounts are taken out of both sides of the ratio. Example: service
                        ' 900, extra 100, actual 1100 gives 800 / 1000 = 0.8.
                        If (Decimal.Parse(CDbl(fs_ActualServiceAmt(i)) - CDbl(fs_ExtraAmount(i)), System.Globalization.NumberStyles.Currency) > 0) Then
                            fs_WUD(i) = Convert.ToDouble(Decimal.Parse(CDbl(fs_ServiceAmt(i)) - CDbl(fs_ExtraAmount(i)), System.Globalization.NumberStyles.Currency) / Decimal.Parse(CDbl(fs_ActualServiceAmt(i)) - CDbl(fs_ExtraAmount(i)), System.Globalization.NumberStyles.Currency)).ToString
                        Else
                            ' A ratio of 1 is used when the denominator is not positive, so no
                            ' division by zero happens.
                            fs_WUD(i) = "1"
                        End If
                    Else
                        ' Ratio of the billed service amount to the actual service amount.
                        If Decimal.Parse(fs_ActualServiceAmt(i), System.Globalization.NumberStyles.Currency) > 0 Then
                            fs_WUD(i) = Convert.ToDouble(Decimal.Parse(fs_ServiceAmt(i), System.Globalization.NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(i), System.Globalization.NumberStyles.Currency)).ToString
                        Else
                            fs_WUD(i) = "1"
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any parse or conversion failure on this row goes to the shared handler instead of
            ' stopping the caller.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sums the retainer payments for the client: rows with invoice number '0' under the '{CLIENT
    ''' RETAINER}' project. Single quotes in the ID are doubled to fit the SQL string literal.
    ''' </summary>
    Public Function gf_GetClientRetainerPaid(ByVal pClientID As String) As Decimal
        'Get the amount paid to the Retainer
        Dim mstrComm As String = ""
        Dim mstrRetPaid As String

        mstrRetPaid = ""
        mstrComm = "SELECT  Sum(TransactionPayAmtApplied) " &
        "AS RetPaid "
        mstrComm = mstrComm & "FROM TransactionTable " &
        "WHERE (TransactionTable.TransactionInvNum = '0') "
        mstrComm = mstrComm & "AND (TransactionTable.ClientID = '" & Replace(pClientID, "'", "''") & "') "
        mstrComm = mstrComm & "AND (ProjectID = '{CLIENT RETAINER}');"

        mstrRetPaid = gf_ExecuteQueryScalar(mstrComm, Session("CnGlobal"))

        ' An empty scalar result is treated as zero, so CDec does not fail on an empty string.
        If mstrRetPaid = "" Then mstrRetPaid = "0"

        gf_GetClientRetainerPaid = CDec(mstrRetPaid)

    End Function

    ''' <summary>
    ''' Sums the CRA column over all of the client's transactions, whatever the invoice or project.
    ''' </summary>
    Public Function gf_GetClientRetainerApplied(ByVal pClientID As String) As Decimal
        'Get the amount APPLIED TO INVOICE FROM Retainer
        Dim mstrComm As String = ""
        Dim mstrRetAmtApplied As String

        mstrRetAmtApplied = ""
        mstrComm = "SELECT Sum(TransactionTable.CRA) "
        mstrComm = mstrComm & "AS RetAmtApplied From TransactionTable "
        mstrComm = mstrComm & "WHERE "
        mstrComm = mstrComm & " (((TransactionTable.ClientID)= '" & Replace(pClientID, "'", "''") & "'));"

        mstrRetAmtApplied = gf_ExecuteQueryScalar(mstrComm, Session("CnGlobal"))

        If mstrRetAmtApplied = "" Then mstrRetAmtApplied = "0"

        gf_GetClientRetainerApplied = CDec(mstrRetAmtApplied)

    End Function

    Protected Sub lnkProcess_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkProcess.Click
        fp_ProcessInvoices()
        ' The grid is refreshed after processing, using the message state kept in the session.
        cmdBegin_Click(Session("MessageDisplayed"))
    End Sub

    Protected Sub lnkProcessDraft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkProcessDraft.Click
        ' The draft flag is set only while processing runs and is cleared afterwards, so later
        ' processing on this page instance is not treated as a draft.
        fb_DraftInvoice = True
        fp_ProcessInvoices()
        cmdBegin_Click(Session("MessageDisplayed"))
        fb_DraftInvoice = False
    End Sub

    ''' <summary>
    ''' Rebuilds the unrounded percent-complete array from the grid and stores it in ViewState.
    ''' </summary>
    Protected Sub fp_ReFillPercentCompleteArray()
        'This procedure is used for UnitTest//Since THE Code Challenger cannot date stamp and store the user entered data in the session variable or view state or page control like textbox
        'This procedure is not used in this module
        Dim i As Integer
        Dim l_percentComplete As String
        Dim dblConval As Double


        Dim lngMaxLMIndex As Long = 0
        lngMaxLMIndex = gridBR.Rows.Count - 1

        Erase fs_PercentCompleteValueWithoutRounding
        ReDim fs_PercentCompleteValueWithoutRounding(lngMaxLMIndex)
        ' fi_Rows is set to the grid's row count.
        fi_Rows = lngMaxLMIndex + 1

        For i = 0 To lngMaxLMIndex
            Try
                l_percentComplete = mdlWebUI.gp_GetCellText(gridBR.Rows(i), "ContractAmount")
                ' A currency symbol means the user typed an amount, not a percent. It is converted
                ' to a percent of cell 16's value. Example: 250 against 1000 gives 25.
                If CType(gridBR.Rows(i).FindControl("txtPercentComplete"), System.Web.UI.WebControls.TextBox).Text.Contains(gs_decCurrSym) Then
                    ' The text is matched to remove the &#160; that the grid puts in empty cells.
                    dblConval = FormatNumber(CDbl(gridBR.Rows(i).Cells(16).Text.Replace("&#160;", "")), gs_BQNumberFormatInfo.NumberDecimalDigits)

                    If dblConval > 0 Then
                        fs_PercentCompleteValueWithoutRounding(i) = FormatNumber((gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(i).FindControl("txtPercentComplete"), System.Web.UI.WebControls.TextBox).Text.Replace(gs_decCurrSym, "")) / dblConval) * 100, 10)
                    Else
                        fs_PercentCompleteValueWithoutRounding(i) = 0
                    End If
                Else
                    ' Otherwise the text is taken as a percent, and a zero percent is stored when
                    ' the ContractAmount cell is not positive.
                    If l_percentComplete > 0 Then
                        fs_PercentCompleteValueWithoutRounding(i) = FormatNumber(CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(i).FindControl("txtPercentComplete"), System.Web.UI.WebControls.TextBox).Text)), 10)
                    Else
                        fs_PercentCompleteValueWithoutRounding(i) = 0
                    End If
                End If
            Catch ex As Exception
                ' A failure on one row is handled and the loop goes on with the next row.
                gp_ExceptionHandler(ex, False, "")
            End Try
        Next
        ViewState("PercentCompleteArrayWithoutRounding") = fs_PercentCompleteValueWithoutRounding

    End Sub
    ''' <summary>
    ''' Runs invoice processing for every grid row in the order the steps below require.
    ''' </summary>
    Private Sub fp_ProcessInvoices()

        Dim lstrComm As String
        Dim i As Integer

        ' An empty grid has nothing to bill.
        If gridBR.Rows.Count = 0 Then
            Exit Sub
        End If

        'Get the Next Invoice Number
        gp_GetLastInvNum(System.Web.HttpContext.Current.Session, -1)
        ' The invoice-number step writes its result to the session, and it is read back from
        ' there.
        gs_LastInvNum = Session("LastInvNum")

        'Create Client Invoice at top of Screen
        fp_ProcessBills()

        ' Stops when bill creation has marked the run as not valid, so journals are neither
        ' relinked nor billed.
        If Not fb_validProcess Then Exit Sub

        txtBufferState.Value = "-1"
        ' Sets the hidden field and the client script flag so the browser treats the page as
        ' having unsaved changes.
        Me.Page.ClientScript.RegisterStartupScript(GetType(br), "MakeBRBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 2; </script>")


        If fb_DeleteJournalEntries Then
            For i = 0 To gridBR.Rows.Count - 1
                ' Journal entries linked to a row by its ID followed by "{}" are relinked to that
                ' row's new invoice number.
                lstrComm = "UPDATE ProjectJournal " &
                    "SET LinkID='" & Replace(fs_InvNum(i), "'", "''") & "' " &
                    "WHERE LinkID='" & Replace(fs_Row(i), "'", "''") & "{}'"

                ' The audit event is written only when at least one journal row was updated.
                If gf_ExecuteQuery(Session("cnGlobal"), lstrComm) > 0 Then
                    'Update AuditTrail Table If Successful
                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", fs_InvNum(i))

                End If
            Next

        End If

        'Update Hour Journal Lateron Populate Write Up Down Data 
        fp_GenerateBills()

    End Sub

End Class
