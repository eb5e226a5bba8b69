' Recalculates one billing-review row after its time-entry detail grid closes. The detail rows are
' compared with their stored billable flags, edited hours and edited rates, and the row's billable
' amount and hours are adjusted by the difference. Affected TimeEntry records are rewritten in
' batched UPDATE statements on the session's OleDb connection. When the net billable change is
' non-zero, service amount, service tax, the recovery fee, main service tax and amount next due
' are recomputed from the ViewState time table, written back to the row, and row and grid totals
' are refreshed. A separate helper prices an expense line from cost, units, markup and taxes.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Reads the target row from CurrentRowIndex, so that hidden field must already point at the
    ''' row whose details were open. pBillable collects the amount to take off AmtBillable, and
    ''' pNonBillable collects the hours to take off Hrs. A positive value shrinks the row and a
    ''' negative one grows it.
    ''' </summary>
    Private Sub fp_AfterTimeDetailsClose()
        Dim pRowIndex As Integer = CInt(CurrentRowIndex.Value)
        Dim Tax1, Tax2, Tax3 As String
        Dim pBillable, pNonBillable As Decimal
        Dim pSource3 As String = CType(gridBR.Rows(pRowIndex).FindControl("txtAmtNextDue"), TextBox).Text
        Dim pTaxText As String
        Dim pRD As Decimal
        If pSource3 = "" Then pSource3 = "0"

        Dim TotalHrs As String = gp_GetCellText(gridBR.Rows(pRowIndex), "Hrs")
        If TotalHrs = "" Then TotalHrs = "0"

        Dim Billable As String
        ' When the details were opened from the WUD path, the starting billable amount comes from
        ' hdnBillable rather than the grid cell.
        If CBool(hdnFromWUD.Value) Then
            Billable = hdnBillable.Value
        Else
            Billable = gp_GetCellText(gridBR.Rows(pRowIndex), "AmtBillable")
        End If

        If Billable = "" Then Billable = "0"
        Dim ServAmt As String = gp_GetCellText(gridBR.Rows(pRowIndex), "ServiceAmt")
        Dim ExtraExpAmount As String = gp_GetCellText(gridBR.Rows(pRowIndex), "ExtraExpAmount")
        Dim ExtraExpTaxAmount As String = gp_GetCellText(gridBR.Rows(pRowIndex), "ExtraExpTaxAmount")
        Dim ExpAmt As String = gp_GetCellText(gridBR.Rows(pRowIndex), "ExpAmt")
        Dim ExpTaxAmt As String = gp_GetCellText(gridBR.Rows(pRowIndex), "ExpTaxAmt")
        Dim mainExpenseTaxAmt As String = gp_GetCellText(gridBR.Rows(pRowIndex), "MainExpenseTaxAmt")
        Dim ServTaxAmt As String = gp_GetCellText(gridBR.Rows(pRowIndex), "ServiceTaxAmt")
        If ServAmt = "" Then ServAmt = "0"
        If ServTaxAmt = "" Then ServTaxAmt = "0"
        If ExpAmt = "" Then ExpAmt = "0"
        If ExpTaxAmt = "" Then ExpTaxAmt = "0"
        If mainExpenseTaxAmt = "" Then mainExpenseTaxAmt = "0"
        If ExtraExpAmount = "" Then ExtraExpAmount = "0"
        If ExtraExpTaxAmount = "" Then ExtraExpTaxAmount = "0"

        Dim MainServiceTaxAmt As String = gp_GetCellText(gridBR.Rows(pRowIndex), "MainServiceTaxAmt")

        Dim pUpdateSQL, WriteOffClause, MarkLBilledClause, pNextDueClause, pTotalClause As String
        Dim counter As Integer
        Dim TEAmt, pTaxText1, TEID, TEBillable, BRStatus, WUDToBill, WUDBilled, WUDBalance, MultiBillRateWUD, TEBillRate, pSerAmount As String
        Dim pAmount As String
        pAmount = ""
        TEAmt = ""
        pTaxText1 = ""
        pSerAmount = ""
        pTaxText = ""
        WUDToBill = ""
        WUDBilled = ""
        MultiBillRateWUD = ""
        TEBillRate = ""
        WUDBalance = ""
        Tax1 = ""
        Tax2 = ""
        Tax3 = ""

        Dim LineItem As Boolean
        Dim pCol As Integer
        Dim pBill As String


        ' Each detail row is classified once: a billable-flag change, mark-billed, exclude, or an
        ' edit of hours or rate. Its TEID is added to the matching SQL clause.
        For pCol = 0 To gridTEDetails.Rows.Count - 1

            pAmount = gf_ConvertUSNumToGlobalDecimal(gp_GetCellText(gridTEDetails.Rows(pCol), "Amount"))
            If pAmount = "" Then pAmount = "0"

            WUDBilled = gridTEDetails.Rows(pCol).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenTEHours")).Text
            WUDToBill = CStr(CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gridTEDetails.Rows(pCol).FindControl("txtTEHours"), TextBox).Text)))
            TEBillRate = gridTEDetails.Rows(pCol).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenTEBillRate")).Text
            MultiBillRateWUD = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(CType(gridTEDetails.Rows(pCol).FindControl("txtBillRate"), TextBox).Text)))
            WUDBalance = gridTEDetails.Rows(pCol).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenWUD2")).Text
            ' A blank or zero balance factor becomes 1, so the amount computed for the entry is
            ' not zeroed out.
            If WUDBalance = "" OrElse WUDBalance = "0" Then WUDBalance = "1"

            If WUDToBill = "" Then WUDToBill = "0"

            ' Doubles single quotes because the TEID is placed inside a quoted literal in the SQL
            ' text.
            TEID = Replace(gp_GetCellText(gridTEDetails.Rows(pCol), "TEID"), "'", "''")
            counter = counter + 1
            pBill = ""
            TEBillable = ""

            pBill = CStr(CType(gridTEDetails.Rows(pCol).FindControl("chkBillable"), CheckBox).Checked)
            TEBillable = CStr(CBool(gp_GetCellText(gridTEDetails.Rows(pCol), "Billable")))
            Tax1 = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(gp_GetCellText(gridTEDetails.Rows(pCol), "ELTax1"))))
            Tax2 = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(gp_GetCellText(gridTEDetails.Rows(pCol), "ELTax2"))))
            Tax3 = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(gp_GetCellText(gridTEDetails.Rows(pCol), "ELTax3"))))

            ' Stored as billable but now unchecked: the entry's amount and hours leave the row,
            ' and it is queued for TEBill = 0. LineItem records that this row's amount was already
            ' counted.
            If CBool(TEBillable) And Not CBool(pBill) Then
                pBillable = pBillable + CDec(pAmount)
                LineItem = True
                pNonBillable = pNonBillable + CDec(WUDBilled)
                If WriteOffClause = "" Then
                    WriteOffClause = WriteOffClause + "(TEID = '" & "{" & TEID & "}" & "') "
                Else
                    WriteOffClause = WriteOffClause + "OR (TEID = '" & "{" & TEID & "}" & "') "
                End If
            ElseIf Not CBool(TEBillable) And CBool(pBill) Then
                ' Stored as non-billable but now checked: the reverse adjustment, which adds
                ' amount and hours back to the row, and the entry is queued for TEBill = -1.
                pBillable = pBillable - CDec(pAmount)
                pNonBillable = pNonBillable - CDec(WUDBilled)
                LineItem = True
                If MarkLBilledClause = "" Then
                    MarkLBilledClause = MarkLBilledClause + "(TEID = '" & "{" & TEID & "}" & "') "
                Else
                    MarkLBilledClause = MarkLBilledClause + "OR (TEID = '" & "{" & TEID & "}" & "') "
                End If
            End If

            ' Mark-billed takes precedence over exclude. Either one removes the entry's amount and
            ' hours, unless LineItem shows a flag change already did so, and only when the entry
            ' is stored as billable.
            BRStatus = CStr(CType(gridTEDetails.Rows(pCol).FindControl("chkMarkBilled"), CheckBox).Checked)
            Dim pExcude As String = CStr(CType(gridTEDetails.Rows(pCol).FindControl("chkExclude"), CheckBox).Checked)
            If CBool(BRStatus) Then
                If Not LineItem Then
                    If TEBillable Then
                        pBillable = pBillable + CDec(pAmount)
                        pNonBillable = pNonBillable + CDec(WUDBilled)
                    End If
                End If
                If pTotalClause = "" Then
                    pTotalClause = pTotalClause + "(TEID = '" & "{" & TEID & "}" & "') "
                Else
                    pTotalClause = pTotalClause + "OR (TEID = '" & "{" & TEID & "}" & "') "
                End If
            Else
                ' Excluded entries are queued for status 'N' with their BRID cleared, while
                ' mark-billed entries get status 'P'.
                If CBool(pExcude) Then
                    If Not LineItem Then
                        If TEBillable Then
                            pBillable = pBillable + CDec(pAmount)
                            pNonBillable = pNonBillable + CDec(WUDBilled)
                        End If
                    End If
                    If pNextDueClause = "" Then
                        pNextDueClause = pNextDueClause + "(TEID = '" & "{" & TEID & "}" & "') "
                    Else
                        pNextDueClause = pNextDueClause + "OR (TEID = '" & "{" & TEID & "}" & "') "
                    End If
                Else
                    ' Neither marked nor excluded, so the entry is repriced when its hours or rate
                    ' changed. The row is adjusted by the old amount minus the new one. For
                    ' example, an old amount of 100 and a new one of 80 add 20 to pBillable, so
                    ' AmtBillable falls by 20.
                    If CDbl(WUDToBill) > CDbl(WUDBilled) Then
                        If pBill Then
                            TEAmt = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, False)
                            pTaxText1 = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, True)
                            pSerAmount = pSerAmount + TEAmt
                            pTaxText = pTaxText + pTaxText1
                            If CDbl(pAmount) > CDbl(TEAmt) Then
                                pBillable = pBillable + (CDec(pAmount) - CDec(TEAmt))
                            Else
                                pBillable = pBillable - (CDec(TEAmt) - CDec(pAmount))
                            End If
                            ' Billing more hours than stored lowers pNonBillable, which raises the
                            ' row's Hrs. For example, 3 hours billed against 2 stored changes Hrs
                            ' by +1.
                            pNonBillable = pNonBillable - (CDbl(WUDToBill) - CDbl(WUDBilled))
                        End If
                    Else
                        If CDbl(WUDToBill) < CDbl(WUDBilled) Then
                            If pBill Then
                                TEAmt = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, False)
                                pTaxText1 = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, True)
                                pSerAmount = pSerAmount + TEAmt
                                pTaxText = pTaxText + pTaxText1
                                If CDbl(pAmount) > CDbl(TEAmt) Then
                                    pBillable = pBillable + (CDec(pAmount) - CDec(TEAmt))
                                Else
                                    pBillable = pBillable - (CDec(TEAmt) - CDec(pAmount))
                                End If
                                ' Billing fewer hours than stored adds the gap to pNonBillable, so
                                ' Hrs drops by that many hours.
                                pNonBillable = pNonBillable + (CDbl(WUDBilled) - CDbl(WUDToBill))
                            End If
                        Else
                            ' Hours are unchanged here, so only the amount is adjusted for a
                            ' changed rate and pNonBillable is left alone.
                            If CDbl(MultiBillRateWUD) > CDbl(TEBillRate) Then
                                If pBill Then
                                    TEAmt = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, False)
                                    pTaxText1 = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, True)
                                    pSerAmount = pSerAmount + TEAmt
                                    pTaxText = pTaxText + pTaxText1
                                    If CDbl(pAmount) > CDbl(TEAmt) Then
                                        pBillable = pBillable + (CDec(pAmount) - CDec(TEAmt))
                                    Else
                                        pBillable = pBillable - (CDec(TEAmt) - CDec(pAmount))
                                    End If
                                End If
                            Else
                                If CDbl(MultiBillRateWUD) < CDbl(TEBillRate) Then
                                    If pBill Then
                                        TEAmt = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, False)
                                        pTaxText1 = fp_GetTEAmount(MultiBillRateWUD, WUDToBill, Tax1, Tax2, Tax3, WUDBalance, True)
                                        pSerAmount = pSerAmount + TEAmt
                                        pTaxText = pTaxText + pTaxText1
                                        If CDbl(pAmount) > CDbl(TEAmt) Then
                                            pBillable = pBillable + (CDec(pAmount) - CDec(TEAmt))
                                        Else
                                            pBillable = pBillable - (CDec(TEAmt) - CDec(pAmount))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' counter counts rows since the last flush. At 20 rows, or on the last row, each
            ' non-empty clause is run as its own UPDATE and then cleared. This keeps every WHERE
            ' list to at most 20 OR terms.
            If counter > 19 Or pCol = gridTEDetails.Rows.Count - 1 Then
                If WriteOffClause <> "" Then
                    ' Entries unchecked as billable get TEBill = 0.
                    pUpdateSQL = "UPDATE TimeEntry SET TEBill = 0 WHERE "

                    pUpdateSQL = pUpdateSQL + WriteOffClause
                    pUpdateSQL = pUpdateSQL + ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), pUpdateSQL)
                End If

                If MarkLBilledClause <> "" Then
                    ' Entries newly checked as billable get TEBill = -1.
                    pUpdateSQL = "UPDATE TimeEntry SET TEBill = -1 WHERE "

                    pUpdateSQL = pUpdateSQL + MarkLBilledClause
                    pUpdateSQL = pUpdateSQL + ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), pUpdateSQL)
                End If

                If pTotalClause <> "" Then
                    ' Mark-billed entries leave this review through status 'P' and a null BRID.
                    pUpdateSQL = "UPDATE TimeEntry SET TEBillStatus = 'P', BRID = NULL WHERE "
                    pUpdateSQL = pUpdateSQL + pTotalClause
                    pUpdateSQL = pUpdateSQL + ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), pUpdateSQL)

                End If

                If pNextDueClause <> "" Then
                    ' Excluded entries go back to status 'N' with a null BRID.
                    pUpdateSQL = "UPDATE TimeEntry SET TEBillStatus = 'N', BRID = NULL WHERE "
                    pUpdateSQL = pUpdateSQL + pNextDueClause
                    pUpdateSQL = pUpdateSQL + ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), pUpdateSQL)
                End If
                counter = 0
                WriteOffClause = ""
                MarkLBilledClause = ""
                pNextDueClause = ""
                pTotalClause = ""
            End If
            ' Resets to False, because LineItem is declared outside the loop and the next row's
            ' checks must see only that row's own flag change.
            LineItem = Nothing
        Next
        ' A net change of zero leaves the row untouched and keeps hdnFromWUD as it is.
        If pBillable <> 0 Then
            Dim dt As DataTable = CType(ViewState("TimeDetails"), DataTable)

            Dim pTaxPercentage As String = "0"
            Dim pServiceTaxAmount As String = "0"
            Dim pSerServiceAmount As String = "0"
            Dim TaxProjectID2 As String = ""

            Dim pRecoveryRate As Decimal

            Dim col As DataColumn
            ' Computed columns price each time entry as Wud2 × TEHours × TEBillrate plus its tax.
            ' For example, 1 × 2 × 50 = 100 with taxes of 5, 0 and 0 gives SerTaxAmt 5 and
            ' SerAmount 105.
            col = New DataColumn("SerTaxAmt", Type.GetType("System.Decimal"), " ((Wud2 * TEHours * TEBillrate) * ((ELTax1 + ELTax2 + ELTax3) / 100))")
            dt.Columns.Add(col)
            col = New DataColumn("SerAmount", Type.GetType("System.Decimal"), " ((Wud2 * TEHours * TEBillrate) * ( 1+ ((ELTax1 + ELTax2 + ELTax3) / 100)))")
            dt.Columns.Add(col)
            ' Service tax and the taxed service amount are summed only over entries with status
            ' 'L' that are billable (-1). Val turns an empty SUM result into 0.
            pTaxText = Val(dt.Compute("SUM(SerTaxAmt)", "TEBillStatus='L' AND Billable=-1") & "")
            pSerAmount = Val(dt.Compute("SUM(SerAmount)", "TEBillStatus='L' AND Billable=-1") & "")
            ' Hrs and AmtBillable are reduced by the totals gathered in the loop.
            gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "Hrs")).Text = CDec(TotalHrs) - pNonBillable

            gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "AmtBillable")).Text = FormatNumber(CDec(Billable) - pBillable, gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            TaxProjectID2 = gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "ProjectID")).Text.Trim

            ' The project's tax settings and recovery rate are read back into these locals after
            ' the call. The "0" and zero starting values are used if they come back unchanged.
            fp_GetProjectServiceTax(TaxProjectID2, pTaxPercentage, pServiceTaxAmount, pSerServiceAmount, pRecoveryRate)

            ' With a recovery rate, a fee is computed from the service amount. Expenses are
            ' included only when expense plus expense tax differs from the extra-expense pair. For
            ' example, a SerAmount of 1000 at a rate of 0.1 gives 100.
            If pRecoveryRate <> 0 Then

                Dim TaxTotalAmount As Decimal

                If (CDec(ExpAmt) + CDec(ExpTaxAmt)) <> (CDec(ExtraExpAmount) + CDec(ExtraExpTaxAmount)) Then
                    TaxTotalAmount = (CDec(pSerAmount) + CDec(ExpAmt) + CDec(ExpTaxAmt)) * pRecoveryRate
                Else
                    TaxTotalAmount = CDec(pSerAmount) * pRecoveryRate
                End If

                ' A non-zero service cap limits the fee to the cap minus the project's unpaid
                ' FixedFee total. For example, a cap of 500 with 450 already unpaid limits a fee
                ' of 100 to 50.
                If CDec(pSerServiceAmount) <> 0 Then
                    Dim AmountToDate As Decimal = CDec(Val(gf_ExecuteQueryScalar("SELECT SUM(FixedFee) " & _
                     " FROM TransactionTable WHERE PayID IS NULL AND ProjectID='" & Replace(TaxProjectID2, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)) & ""))
                    If TaxTotalAmount > CDec(pSerServiceAmount) - AmountToDate Then
                        TaxTotalAmount = CDec(pSerServiceAmount) - AmountToDate
                    End If
                End If
                ' The fee goes to FixedFeeAmt and is added to the untaxed service amount.
                gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text = TaxTotalAmount
                ServAmt = CDec(pSerAmount) - CDec(pTaxText) + TaxTotalAmount
            Else
                ServAmt = CDec(pSerAmount) - CDec(pTaxText)
            End If

            ' When pTaxPercentage converts to True, main service tax applies to ServAmt alone,
            ' otherwise to ServAmt plus service tax. At a rate of 10 with ServAmt 1000 and tax 50,
            ' that gives 100 or 105.
            If pTaxPercentage Then
                MainServiceTaxAmt = CDec(ServAmt) * (CDec(pServiceTaxAmount) / 100)
            Else
                MainServiceTaxAmt = (CDec(ServAmt) + CDec(pTaxText)) * (CDec(pServiceTaxAmount) / 100)
            End If

            ' Amount next due is service, service tax, expenses, expense tax and both main taxes,
            ' less the discount and retainer typed into the row.
            pRD = CDec(ServAmt) + CDec(pTaxText) + CDec(ExpAmt) + CDec(ExpTaxAmt) + CDec(MainServiceTaxAmt) + CDec(mainExpenseTaxAmt) - CDec(CType(gridBR.Rows(pRowIndex).FindControl("txtDiscount"), TextBox).Text) - CDec(CType(gridBR.Rows(pRowIndex).FindControl("txtRetainer"), TextBox).Text)

            ' Only "Recurring + Hourly" contracts also add FixedFeeAmt, which may be the fee just
            ' written above.
            If gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "ContractType")).Text = "Recurring + Hourly" Then
                If gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text <> "" Then
                    pRD = pRD + CDec(gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text)

                End If
            End If

            ' Amount and tax cells are written before the totals routines run, so those routines
            ' read the new values.
            gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "ServiceAmt")).Text = CDec(ServAmt)

            gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "ServiceTaxAmt")).Text = CDec(pTaxText)
            CType(gridBR.Rows(pRowIndex).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(pRD, gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            gridBR.Rows(pRowIndex).Cells(gp_GetCellIndex(gridBR, "MainServiceTaxAmt")).Text = CDec(MainServiceTaxAmt)

            fp_UpdateRowTotals(pRowIndex, "AmtNextDue", True)
            fp_UpdateGridTotals()

            ' The WUD flag is cleared so a later close reads AmtBillable from the grid again.
            hdnFromWUD.Value = CStr(False)
        End If

    End Sub
    ''' <summary>
    ''' Prices one expense line and returns it as a Double. With pTaxOnly set, only the tax is
    ''' returned, otherwise the marked-up expense plus tax. For example, cost 110, units 2, purchase
    ''' tax 10, markup 10 and taxes 5, 0 and 0 give 200, then 220, then tax 11, so the result is
    ''' 231, or 11 when only tax is asked for.
    ''' </summary>
    Private Function fp_GetELChargeAmount(ByVal pELCost As String, ByVal pELUnits As String, ByVal pELTax1 As String, ByVal pELTax2 As String, ByVal pELTax3 As String, _
      ByVal pELMarkup As String, ByVal pELPurchaseTaxRate As String, ByVal pTaxOnly As Boolean) As Double
        'Return the expense line item amount (expense + tax amount - GG#37013)
        Dim pELCostDec, pELUnitsDec, pELMarkupDec, pELTax1Dec, pELTax2Dec, pELTax3Dec, pELPurchaseTaxRateDec As Decimal

        ' Every text input is converted to Decimal first, and conversion throws if a value is not
        ' numeric.
        pELCostDec = CDec(gf_ConvertUSNumToGlobalDecimal(pELCost))
        pELUnitsDec = CDec(gf_ConvertUSNumToGlobalDecimal(pELUnits))
        pELMarkupDec = CDec(gf_ConvertUSNumToGlobalDecimal(pELMarkup))
        pELTax1Dec = CDec(gf_ConvertUSNumToGlobalDecimal(pELTax1))
        pELTax2Dec = CDec(gf_ConvertUSNumToGlobalDecimal(pELTax2))
        pELTax3Dec = CDec(gf_ConvertUSNumToGlobalDecimal(pELTax3))
        pELPurchaseTaxRateDec = CDec(gf_ConvertUSNumToGlobalDecimal(pELPurchaseTaxRate))

        Dim pELAmount As Double
        Dim pELExpense, pELExpenseMarkup, pELTaxAmount As Decimal
        ' Dividing by 1 + purchase tax / 100 takes out purchase tax already included in the cost
        ' before markup is applied.
        pELExpense = pELCostDec * pELUnitsDec / (1 + (pELPurchaseTaxRateDec / 100))
        pELExpenseMarkup = pELExpense * (1 + (pELMarkupDec / 100))
        pELTaxAmount = pELExpenseMarkup * ((pELTax1Dec + pELTax2Dec + pELTax3Dec) / 100)
        ' The tax is computed from the marked-up amount in both cases, so the two modes always
        ' agree on tax.
        If pTaxOnly = True Then
            pELAmount = CDbl(pELTaxAmount)
        Else
            pELAmount = CDbl(pELExpenseMarkup + pELTaxAmount)
        End If
        Return pELAmount
    End Function


End Class
