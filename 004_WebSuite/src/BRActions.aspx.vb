' Recalculates one billing row's expense, tax and amount-due figures once the expense details grid
' closes, and saves changed billable and billed flags to ExpenseLog. The row index comes from
' CurrentRowIndex. Each gridTEDetails row's check boxes and text boxes are compared with its
' hidden as-loaded values, which builds a signed adjustment, charge totals and lists of ELID
' conditions. Those lists run as UPDATE statements in batches. If the adjustment ends non-zero,
' totals are rebuilt from the ExpenseDetails table in ViewState, the project expense rate and cap
' are applied, and the results go back into gridBR before fp_UpdateRowTotals and
' fp_UpdateGridTotals run.
Imports System.Web.UI.WebControls

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Works on the gridBR row whose index is in CurrentRowIndex, so both grids must already hold
    ''' that row's data. Everything sits in one Try, and a failed conversion stops processing where
    ''' it happens.
    ''' </summary>
    Private Sub fp_AfterExpenseDetailsClose()
        Try

            Dim lngIndex As Integer
            Dim intTotalCount As Integer
            Dim intCtr As Integer
            Dim strExpAmt, strExpTaxAmt, strFFAmt, strServiceAmt, strExtraExpAmt As String
            Dim strExtraExpTaxAmt, strServiceTaxAmt, strMainTaxAmt, strMainExpTaxAmt As String
            Dim curAnyChargeAmount As Decimal
            Dim strAdvanceBilled As String
            Dim curAmtDue As Decimal
            ' Signed running adjustment across all detail rows. Its only use is the non-zero test
            ' after the loop that decides whether the row is recalculated at all.
            Dim curNonBillableExpAmt As Decimal = 0
            ' Accumulates hour differences (stored units versus edited hours) for marked, excluded
            ' or re-houred rows.
            Dim curNonBillableExpAmt2 As Decimal = 0
            ' The loop adds billed charges into these two. When the recalculation block runs, both
            ' are overwritten from the ViewState table before anything is displayed.
            Dim dblExpAmount As Double
            Dim dblExpTaxAmount As Double
            Dim strELID, strMark, strExclude, strChecked, strBillable, strLaborTimeTotal As String
            Dim strBilledELChargeAmount, strBilledELChargeTax As String
            Dim strTEHours As String
            Dim strTermTEs, strTerm, strRTermTEs, strXTerm, strSQL As String
            Dim blnBillable As Boolean = False
            Dim strCostRate, strBillRate As String
            Dim strTempCostRate, strTempELTax1, strTempELTax2, strTempELTax3, strTemp, strMarkup As String
            Dim strTempBillRate, strTempBillableValue As String
            Dim strSIRT As String
            Dim strTEColumn As String
            Dim strProjectID As String
            Dim strMainTaxRate As String
            Dim curProjectExpenseTax As Decimal = 0
            Dim curProjectExpenseRate As Decimal = 0
            Dim curExpenseTaxTotal As Decimal
            Dim curExtraExpAmount As Decimal
            Dim curExtraExpTaxAmount As Decimal
            Dim dtExpenseDetails As DataTable
            Dim colExpTaxAmt, colExpAmount As DataColumn

            ' CurrentRowIndex holds the gridBR row index as text; a non-numeric value makes CInt
            ' throw into the handler below.
            lngIndex = CInt(CurrentRowIndex.Value)

            strTempBillableValue = CType(gridBR.Rows(lngIndex).FindControl("txtAmtNextDue"), TextBox).Text
            If strTempBillableValue = "" Then
                strTempBillableValue = "0"
            End If

            'Get Current Values
            strExpAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "ExpAmt")
            strExpTaxAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "ExpTaxAmt")
            strMainExpTaxAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "MainExpenseTaxAmt")
            ' Blank cells become "0" here and in the next lines so the later CDec calls have a
            ' number to read.
            If strExpAmt = "" Then
                strExpAmt = "0"
            End If
            strFFAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "FixedFeeAmt")
            strServiceAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "ServiceAmt")
            strExtraExpAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "ExtraExpAmount")
            strExtraExpTaxAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "ExtraExpTaxAmount")
            strServiceTaxAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "ServiceTaxAmt")
            strMainTaxAmt = mdlWebUI.gp_GetCellText(gridBR.Rows(lngIndex), "MainServiceTaxAmt")

            If strServiceAmt = "" Then strServiceAmt = "0"
            If strServiceTaxAmt = "" Then strServiceTaxAmt = "0"
            If strFFAmt = "" Then strFFAmt = "0"
            ' Reset the per-row working values so the first iteration starts from known values.
            strLaborTimeTotal = ""
            strBilledELChargeAmount = ""
            strBilledELChargeTax = ""
            strTEHours = ""
            strTEColumn = ""
            strCostRate = ""
            strTempCostRate = ""
            strBillRate = ""
            strMarkup = ""
            strSIRT = ""
            strTempELTax1 = ""
            strTempELTax2 = ""
            strTempELTax3 = ""
            strTemp = ""
            strTempBillRate = "0"

            'Get total for the labor expenses
            For intCtr = 0 To gridTEDetails.Rows.Count - 1

                ' A blank Amount counts as zero, so a row without an amount adds nothing to the
                ' adjustment.
                strLaborTimeTotal = mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlWebUI.gp_GetCellText(gridTEDetails.Rows(intCtr), "Amount"))
                If strLaborTimeTotal = "" Then
                    strLaborTimeTotal = "0"
                End If
                ' HiddenELUnits, HiddenELCost and HiddenELMarkup carry the stored hours, cost rate
                ' and markup. They are compared with txtTEHours, txtCostRate and txtBillRate to
                ' detect edits.
                strTEColumn = gridTEDetails.Rows(intCtr).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenELUnits")).Text
                ' The CDbl/CStr round trip normalises the text so the later CDbl comparisons work
                ' on a plain number.
                strTEHours = CStr(CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(gridTEDetails.Rows(intCtr).FindControl("txtTEHours"), TextBox).Text)))
                strTempCostRate = gridTEDetails.Rows(intCtr).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenELCost")).Text
                strCostRate = CStr(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(gridTEDetails.Rows(intCtr).FindControl("txtCostRate"), TextBox).Text)))

                strMarkup = gridTEDetails.Rows(intCtr).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenELMarkup")).Text
                ' A blank bill rate text box is treated as 0 before conversion.
                If CType(gridTEDetails.Rows(intCtr).FindControl("txtBillRate"), TextBox).Text = "" Then
                    strTempBillRate = "0"
                Else
                    strTempBillRate = CType(gridTEDetails.Rows(intCtr).FindControl("txtBillRate"), TextBox).Text

                End If
                strBillRate = CStr(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(strTempBillRate)))

                ' HiddenWUD2 defaults to "0" when blank and is passed on to fp_GetELChargeAmount.
                strSIRT = gridTEDetails.Rows(intCtr).Cells(GetIndexByHeaderText(gridTEDetails, "HiddenWUD2")).Text
                If strSIRT = "" Then
                    strSIRT = "0"
                End If
                ' Single quotes are doubled because the TEID is embedded inside a quoted SQL
                ' literal in the ELID conditions.
                strELID = Replace(mdlWebUI.gp_GetCellText(gridTEDetails.Rows(intCtr), "TEID"), "'", "''")

                ' Counts rows since the last flush; the flush condition below fires once this
                ' passes 19.
                intTotalCount = intTotalCount + 1

                strChecked = ""
                strBillable = ""
                ' strChecked is the current check box state and strBillable the stored Billable
                ' flag. Both are Boolean text, so the equality test near the end of the chain
                ' compares like with like.
                strChecked = CStr(CType(gridTEDetails.Rows(intCtr).FindControl("chkBillable"), CheckBox).Checked)
                strBillable = CStr(CBool(mdlWebUI.gp_GetCellText(gridTEDetails.Rows(intCtr), "Billable")))

                strTempELTax1 = CStr(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlWebUI.gp_GetCellText(gridTEDetails.Rows(intCtr), "ELTax1"))))
                strTempELTax2 = CStr(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlWebUI.gp_GetCellText(gridTEDetails.Rows(intCtr), "ELTax2"))))
                strTempELTax3 = CStr(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlWebUI.gp_GetCellText(gridTEDetails.Rows(intCtr), "ELTax3"))))
                ' The row was billable and is now unchecked. Its amount joins the adjustment and
                ' its ELID is queued for ELBillable = 0. blnBillable records that this row was
                ' already counted, so the mark and exclude branches do not add it a second time.
                If CBool(strBillable) And Not CBool(strChecked) Then
                    curNonBillableExpAmt = curNonBillableExpAmt + CDec(strLaborTimeTotal)
                    blnBillable = True

                    If strTermTEs = "" Then
                        strTermTEs = strTermTEs & "(ELID = '{" & strELID & "}') "
                    Else
                        strTermTEs = strTermTEs & "OR (ELID = '{" & strELID & "}') "
                    End If
                ElseIf Not CBool(strBillable) And CBool(strChecked) Then
                    'Changed from unbillable to billable
                    curNonBillableExpAmt = curNonBillableExpAmt - CDec(strLaborTimeTotal)
                    blnBillable = True

                    strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                    strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                    dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                    dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                    If strRTermTEs = "" Then
                        strRTermTEs = strRTermTEs & "(ELID = '{" & strELID & "}') "
                    Else
                        strRTermTEs = strRTermTEs & "OR (ELID = '{" & strELID & "}') "
                    End If

                End If

                ' Mark Billed is checked before Exclude, and both come before the edit
                ' comparisons, so only one branch of the chain runs per row.
                strMark = CStr(CType(gridTEDetails.Rows(intCtr).FindControl("chkMarkBilled"), CheckBox).Checked)
                strExclude = CStr(CType(gridTEDetails.Rows(intCtr).FindControl("chkExclude"), CheckBox).Checked)

                If CBool(strMark) Then
                    ' Adds the amount and stored units only for a row stored as billable that was
                    ' not handled above, i.e. still checked. An unchecked billable row was already
                    ' added at the first branch.
                    If Not blnBillable AndAlso CBool(strBillable) Then
                        curNonBillableExpAmt = curNonBillableExpAmt + CDec(strLaborTimeTotal)
                        curNonBillableExpAmt2 = curNonBillableExpAmt2 + CDec(strTEColumn)
                    End If

                    ' Queued rows are later set to ELBilled 'P' with BRID cleared.
                    If strTerm = "" Then
                        strTerm = strTerm & "(ELID = '{" & strELID & "}') "
                    Else
                        strTerm = strTerm & "OR (ELID = '{" & strELID & "}') "
                    End If
                ElseIf CBool(strExclude) Then
                    If Not blnBillable AndAlso CBool(strBillable) Then
                        curNonBillableExpAmt = curNonBillableExpAmt + CDec(strLaborTimeTotal)
                        curNonBillableExpAmt2 = curNonBillableExpAmt2 + CDec(strTEColumn)
                    End If

                    ' Queued rows are later set to ELBilled 'N' with BRID cleared.
                    If strXTerm = "" Then
                        strXTerm = strXTerm & "(ELID = '{" & strELID & "}') "
                    Else
                        strXTerm = strXTerm & "OR (ELID = '{" & strELID & "}') "
                    End If
                ElseIf CDbl(strTEHours) > CDbl(strTEColumn) Then
                    If CBool(strChecked) Then
                        'Use the hours and cost rate for Amount calculations
                        strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                        strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                        If CDbl(strLaborTimeTotal) > CDbl(strBilledELChargeAmount) Then
                            curNonBillableExpAmt = curNonBillableExpAmt + (CDec(strLaborTimeTotal) - CDec(strBilledELChargeAmount))
                        Else
                            curNonBillableExpAmt = curNonBillableExpAmt - (CDec(strBilledELChargeAmount) - CDec(strLaborTimeTotal))
                        End If
                        dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                        dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                        ' Example: 10 hours against 8 stored units lowers this accumulator by 2.
                        curNonBillableExpAmt2 = curNonBillableExpAmt2 - (CDbl(strTEHours) - CDbl(strTEColumn))
                    End If
                ElseIf CDbl(strTEHours) < CDbl(strTEColumn) Then
                    If CBool(strChecked) Then
                        'Use the hours and cost rate for Amount calculations
                        strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                        strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                        If CDbl(strLaborTimeTotal) > CDbl(strBilledELChargeAmount) Then
                            curNonBillableExpAmt = curNonBillableExpAmt + (CDec(strLaborTimeTotal) - CDec(strBilledELChargeAmount))
                        Else
                            curNonBillableExpAmt = curNonBillableExpAmt - (CDec(strBilledELChargeAmount) - CDec(strLaborTimeTotal))
                        End If

                        curNonBillableExpAmt2 = curNonBillableExpAmt2 + (CDbl(strTEColumn) - CDbl(strTEHours))

                        dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                        dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                    End If
                ElseIf CDbl(strCostRate) > CDbl(strTempCostRate) Then
                    If CBool(strChecked) Then
                        'Use the hours and cost rate for Amount calculations
                        strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                        strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                        If CDbl(strLaborTimeTotal) > CDbl(strBilledELChargeAmount) Then
                            curNonBillableExpAmt = curNonBillableExpAmt + (CDec(strLaborTimeTotal) - CDec(strBilledELChargeAmount))
                        Else
                            curNonBillableExpAmt = curNonBillableExpAmt - (CDec(strBilledELChargeAmount) - CDec(strLaborTimeTotal))
                        End If

                        dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                        dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                    End If
                ElseIf CDbl(strCostRate) < CDbl(strTempCostRate) Then
                    If CBool(strChecked) Then
                        'Use the hours and cost rate for Amount calculations
                        strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                        strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                        If CDbl(strLaborTimeTotal) > CDbl(strBilledELChargeAmount) Then
                            curNonBillableExpAmt = curNonBillableExpAmt + (CDec(strLaborTimeTotal) - CDec(strBilledELChargeAmount))
                        Else
                            curNonBillableExpAmt = curNonBillableExpAmt - (CDec(strBilledELChargeAmount) - CDec(strLaborTimeTotal))
                        End If
                        dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                        dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                    End If
                ElseIf CDbl(strBillRate) > CDbl(strMarkup) Then
                    If CBool(strChecked) Then
                        'Use the hours and cost rate for Amount calculations
                        strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                        strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                        If CDbl(strLaborTimeTotal) > CDbl(strBilledELChargeAmount) Then
                            curNonBillableExpAmt = curNonBillableExpAmt + (CDec(strLaborTimeTotal) - CDec(strBilledELChargeAmount))
                        Else
                            curNonBillableExpAmt = curNonBillableExpAmt - (CDec(strBilledELChargeAmount) - CDec(strLaborTimeTotal))
                        End If

                        dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                        dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                    End If
                ElseIf CDbl(strBillRate) < CDbl(strMarkup) Then
                    If CBool(strChecked) Then
                        'Use the hours and cost rate for Amount calculations
                        strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                        strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                        If CDbl(strLaborTimeTotal) > CDbl(strBilledELChargeAmount) Then
                            curNonBillableExpAmt = curNonBillableExpAmt + (CDec(strLaborTimeTotal) - CDec(strBilledELChargeAmount))
                        Else
                            curNonBillableExpAmt = curNonBillableExpAmt - (CDec(strBilledELChargeAmount) - CDec(strLaborTimeTotal))
                        End If

                        dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                        dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                    End If
                ElseIf (strBillable = strChecked) And CBool(strChecked) Then
                    'Use the hours and cost rate for Amount calculations
                    strBilledELChargeAmount = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, False))
                    strBilledELChargeTax = CStr(fp_GetELChargeAmount(strCostRate, strTEHours, strTempELTax1, strTempELTax2, strTempELTax3, strBillRate, strSIRT, True))
                    dblExpAmount = dblExpAmount + CDec(strBilledELChargeAmount)
                    dblExpTaxAmount = dblExpTaxAmount + CDec(strBilledELChargeTax)

                End If
                ' Flushes after 20 counted rows or at the last row, which bounds the size of each
                ' OR-joined WHERE clause. Example: 45 rows flush after indexes 19, 39 and 44. Each
                ' non-empty list becomes one UPDATE, and then the lists and counter are cleared.
                If intTotalCount > 19 Or intCtr = gridTEDetails.Rows.Count - 1 Then
                    If strTermTEs <> "" Then
                        ' Rows switched from billable to unbillable.
                        strSQL = "UPDATE ExpenseLog SET ELBillable = 0 WHERE "
                        strSQL = strSQL & strTermTEs
                        strSQL = strSQL & ";"
                        gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                    End If
                    If strRTermTEs <> "" Then
                        ' Rows switched from unbillable to billable.
                        strSQL = "UPDATE ExpenseLog SET ELBillable = -1 WHERE "
                        strSQL = strSQL & strRTermTEs
                        strSQL = strSQL & ";"
                        gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                    End If
                    If strTerm <> "" Then
                        strSQL = "UPDATE ExpenseLog SET ELBilled = 'P', BRID = NULL WHERE "
                        strSQL = strSQL & strTerm
                        strSQL = strSQL & ";"
                        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

                    End If
                    If strXTerm <> "" Then
                        strSQL = "UPDATE ExpenseLog SET ELBilled = 'N', BRID = NULL WHERE "
                        strSQL = strSQL & strXTerm
                        strSQL = strSQL & ";"
                        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

                    End If
                    ' Clearing here keeps the next batch from repeating ELIDs that were already
                    ' updated.
                    intTotalCount = 0
                    strTermTEs = ""
                    strRTermTEs = ""
                    strXTerm = ""
                    strTerm = ""
                End If

                ' Reset so the next row's mark and exclude checks see only their own toggle.
                blnBillable = False
            Next

            ' Recalculates only when the adjustment is non-zero, so edits whose effects cancel out
            ' leave the row's displayed figures as they were.
            If curNonBillableExpAmt <> 0 Then
                dtExpenseDetails = CType(ViewState("ExpenseDetails"), DataTable)
                ' Adds expression columns to the ViewState table. Example: 10 hours at cost 50,
                ' WUD2 0 and TEbillRate 20 give (500 / 1) × 1.2 = 600; with taxes of 5, 0 and 0
                ' the tax is 600 × 0.05 = 30.
                colExpTaxAmt = New DataColumn("ExpTaxAmt", System.Type.GetType("System.Decimal"), "(((TEHours * TECostRate) / (1 + WUD2 / 100))*(1 + (TEbillRate / 100)))* ((ELTax1 + ELTax2 + ELTax3) / 100)")
                dtExpenseDetails.Columns.Add(colExpTaxAmt)
                colExpAmount = New DataColumn("ExpAmount", System.Type.GetType("System.Decimal"), "((TEHours * TECostRate) / (1 + WUD2 / 100))*(1 + (TEbillRate / 100))")
                dtExpenseDetails.Columns.Add(colExpAmount)
                ' Compute returns DBNull when no row matches the filter. Convert.ToString turns that
                ' into an empty string, which Val reads as 0. Only rows with TEBillStatus 'L' and
                ' Billable -1 count.
                dblExpTaxAmount = Val(Convert.ToString(dtExpenseDetails.Compute("SUM(ExpTaxAmt)", "TEBillStatus='L' AND Billable=-1"), System.Globalization.CultureInfo.InvariantCulture))
                ' The expense total includes tax: 600 + 30 = 630. The ExpAmt cell later shows it
                ' net of tax (600).
                dblExpAmount = Val(Convert.ToString(dtExpenseDetails.Compute("SUM(ExpAmount)", "TEBillStatus='L' AND Billable=-1"), System.Globalization.CultureInfo.InvariantCulture)) + dblExpTaxAmount
                ' Same sums restricted to rows with TEOT = -1, again tax-inclusive for the amount.
                curExtraExpTaxAmount = Val(Convert.ToString(dtExpenseDetails.Compute("SUM(ExpTaxAmt)", "TEBillStatus='L' AND Billable=-1 AND TEOT=-1"), System.Globalization.CultureInfo.InvariantCulture))
                curExtraExpAmount = Val(Convert.ToString(dtExpenseDetails.Compute("SUM(ExpAmount)", "TEBillStatus='L' AND Billable=-1 AND TEOT=-1"), System.Globalization.CultureInfo.InvariantCulture)) + curExtraExpTaxAmount

                ' Defaults set before fp_GetProjectExpenseTax; the values held by these variables
                ' after the call are used below.
                strAdvanceBilled = "0"
                strMainTaxRate = "0"
                strProjectID = ""

                strProjectID = gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ProjectID")).Text
                Call fp_GetProjectExpenseTax(strProjectID, strAdvanceBilled, strMainTaxRate, curProjectExpenseTax, curProjectExpenseRate)

                ' The project charge applies only when the rate is non-zero and the row currently
                ' shows no extra expense. Example: (service 1000 − fixed fee 100) + service tax 50
                ' + expenses 630 = 1580, and 1580 × 0.1 = 158.
                If curProjectExpenseRate <> 0 AndAlso CDec(strExtraExpAmt) + CDec(strExtraExpTaxAmt) = 0 Then
                    curAnyChargeAmount = ((CDec(strServiceAmt) - CDec(strFFAmt)) + CDbl(strServiceTaxAmt) + dblExpAmount) * curProjectExpenseRate
                    If curProjectExpenseTax <> 0 Then
                        ' The cap is the project expense tax minus the FixedFee already on
                        ' TransactionTable rows with no PayID; appending "" lets Val read a null
                        ' sum as 0. Example: cap 500 and 400 already recorded limit 158 to 100.
                        curExpenseTaxTotal = Val(gf_ExecuteQueryScalar("SELECT SUM(FixedFee)  FROM TransactionTable WHERE PayID IS NULL AND ProjectID='" & Replace(strProjectID, "'", "''") & "'", Session("cnGlobal")) & "")
                        If curAnyChargeAmount > (curProjectExpenseTax - curExpenseTaxTotal) Then
                            curAnyChargeAmount = curProjectExpenseTax - curExpenseTaxTotal
                        End If
                    End If
                    gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text = CStr(curAnyChargeAmount)
                    ' Swaps the old fixed fee for the new charge in the service amount. Example:
                    ' 1000 + 100 − 100 = 1000.
                    strServiceAmt = CStr(CDec(strServiceAmt) + curAnyChargeAmount - CDec(strFFAmt))
                    ' When advance billed, the main tax base leaves out service tax; otherwise it
                    ' includes it. At 10%: 1000 gives 100, while 1000 + 50 gives 105.
                    If CBool(strAdvanceBilled) Then
                        strMainTaxAmt = CStr(CDec(strServiceAmt) * (CDec(strMainTaxRate) / 100))
                    Else
                        strMainTaxAmt = CStr((CDec(strServiceAmt) + CDec(strServiceTaxAmt)) * (CDec(strMainTaxRate) / 100))
                    End If
                End If

                ' The same split applies to expense tax. Advance billed uses expenses net of tax,
                ' (630 − 30) × 0.1 = 60; otherwise 630 × 0.1 = 63.
                If CBool(strAdvanceBilled) Then
                    strMainExpTaxAmt = CStr((CDec(dblExpAmount) - CDec(dblExpTaxAmount)) * (CDec(strMainTaxRate) / 100))
                Else
                    strMainExpTaxAmt = CStr(CDec(dblExpAmount) * (CDec(strMainTaxRate) / 100))
                End If

                ' Adds service, service tax, expenses and both main taxes, then subtracts discount
                ' and retainer. Example with the figures above, no discount or retainer, not
                ' advance billed: 1000 + 50 + 630 + 105 + 63 = 1848.
                curAmtDue = CDec(strServiceAmt) + CDec(strServiceTaxAmt) + CDec(dblExpAmount) + CDec(strMainTaxAmt) + CDec(strMainExpTaxAmt) - CDec(CType(gridBR.Rows(lngIndex).FindControl("txtDiscount"), TextBox).Text) - CDec(CType(gridBR.Rows(lngIndex).FindControl("txtRetainer"), TextBox).Text)
                ' For "Recurring + Hourly" contracts, the FixedFeeAmt cell, possibly set just
                ' above, is added on top of the amount due.
                If gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ContractType")).Text = "Recurring + Hourly" Then
                    If gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text <> "" Then
                        curAmtDue = curAmtDue + CDec(gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text)
                    End If
                End If
                ' Values are written back through CDec so the cells show plain decimal text.
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ServiceAmt")).Text = CStr(CDec(strServiceAmt))
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ServiceTaxAmt")).Text = CStr(CDec(strServiceTaxAmt))
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "MainServiceTaxAmt")).Text = CStr(CDec(strMainTaxAmt))
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "MainExpenseTaxAmt")).Text = CStr(CDec(strMainExpTaxAmt))
                CType(gridBR.Rows(lngIndex).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(curAmtDue, gs_DecimalPlacesForAmounts)
                ' ExpAmt is shown net of tax, dblExpAmount minus dblExpTaxAmount, because
                ' dblExpAmount already includes tax.
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ExpAmt")).Text = FormatNumber(dblExpAmount - dblExpTaxAmount, gs_DecimalPlacesForAmounts)
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ExpTaxAmt")).Text = FormatNumber(dblExpTaxAmount, gs_DecimalPlacesForAmounts)
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ExtraExpAmount")).Text = FormatNumber(curExtraExpAmount - curExtraExpTaxAmount, gs_DecimalPlacesForAmounts)
                gridBR.Rows(lngIndex).Cells(gp_GetCellIndex(gridBR, "ExtraExpTaxAmount")).Text = FormatNumber(curExtraExpTaxAmount, gs_DecimalPlacesForAmounts)

                'Change display Amounts

                CType(gridBR.Rows(lngIndex).FindControl("txtExpenses"), TextBox).Text = FormatNumber(dblExpAmount, gs_DecimalPlacesForAmounts)
                CType(gridBR.Rows(lngIndex).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(curAmtDue, gs_DecimalPlacesForAmounts)


                ' The row's own totals are refreshed before the grid-wide totals.
                fp_UpdateRowTotals(lngIndex, "AmtNextDue", True)
                fp_UpdateGridTotals()
            End If
        Catch ex As Exception
            ' Any failure in the method lands here. UPDATEs already executed in earlier batches
            ' stay applied, because this method opens no transaction around them.
            gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

End Class
