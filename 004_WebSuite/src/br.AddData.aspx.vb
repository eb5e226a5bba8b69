' Builds the billing-review grid one project at a time and recalculates that project's amounts.
' The per-project values live in parallel arrays (fs_*) that share one index. fp_AddData copies
' the values at one index into a new row of f_dtBillingReview, after optionally querying labour
' and expense totals and the project memo. fp_CalculateFinalMST, fp_calculateFixedFee and
' fp_calculateRetainage change those same array entries using percentages read from the Project
' table. Because fp_AddData copies the values at the moment it is called, a recalculation reaches
' the grid only if it runs before fp_AddData for that index. subApplyTaxCeiling caps the main
' service and expense taxes and takes the excess off the bill amount.
Imports System.Data.OleDb
Partial Public Class br
    Inherits BasePage

    ' Store the grouping info from query

#Region "Methods"

    ''' <summary>
    ''' ai_Index selects the project in the fs_* arrays. When pSkipRecalc is True, both totals are
    ''' set to zero instead of being queried.
    ''' </summary>
    Private Sub fp_AddData(ByVal ai_Index As Int16, Optional ByVal pSkipRecalc As Boolean = False)
        ' With Resume Next at L_ERROR, any statement that fails is skipped and execution carries
        ' on. A bad value therefore leaves its column unset, but the row is still added and
        ' counted.
        On Error GoTo L_ERROR

        Dim lr_Row As DataRow

        Dim ls_SQL As String
        Dim ldbl_Amount As Double

        Dim lbl_UseMemo2 As Boolean

        Dim ls_UseProjMemo As String

        Dim ls_NumberFormat As String = CType(Session.Item("NumberFormat"), String)
        ' Any comma in the session number format becomes a period before the format is embedded in
        ' the FORMAT expression of the non-SQL query.
        ls_NumberFormat = ls_NumberFormat.Replace(",", ".")

        If pSkipRecalc = False Then

            'Calculating Total Labour Amount
            Select Case UCase(CType(Session.Item("gs_DataProvider"), String))
                ' For SQL Server, each line's WUD*hours*rate is cast to four decimals and rounded
                ' to two before summing. For example, 1 × 1.5 × 33.333 = 49.9995, which becomes
                ' 50.00.
                Case "SQL"
                    ls_SQL = _
                        "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS DECIMAL(14,4))," & 2 & ")) " & _
                        "FROM TimeEntry " & _
                        "WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                ' For any other provider, each product is formatted with the session number format
                ' and then summed.
                Case Else
                    ls_SQL = _
                        "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & ls_NumberFormat & "')) " & _
                        "FROM TimeEntry " & _
                        "WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
            End Select

            ldbl_Amount = gf_ExecuteQueryScalar(ls_SQL, Session.Item("CnGlobal"), "Double")

            ' The total is formatted to gs_DecimalPlacesForAmounts, and the & "" makes the stored
            ' value a string.
            fs_TotalLabour(ai_Index) = FormatNumber(ldbl_Amount, gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ""

            'Clacluating Total Expense Amount
            Select Case UCase(CType(Session.Item("gs_DataProvider"), String))
                Case "SQL"
                    ls_SQL = _
                        "SELECT SUM(ROUND(CAST(ELCost*ELUnits AS DECIMAL(14,4))," & 2 & ")) " & _
                        "FROM ExpenseLog " & _
                        "WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                Case Else
                    ls_SQL = _
                        "SELECT SUM(FORMAT(ELCost*ELUnits,'" & ls_NumberFormat & "')) " & _
                        "FROM ExpenseLog " & _
                        "WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
            End Select

            ' Resetting to zero means that if the expense query fails and is skipped, the expense
            ' total is 0 rather than the labour amount.
            ldbl_Amount = 0
            ldbl_Amount = gf_ExecuteQueryScalar(ls_SQL, Session.Item("CnGlobal"), "Double")

            fs_TotalExpense(ai_Index) = FormatNumber(ldbl_Amount, gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ""
        Else
            fs_TotalLabour(ai_Index) = 0
            fs_TotalExpense(ai_Index) = 0
        End If

        lr_Row = f_dtBillingReview.NewRow()

        ' --- Put the values in the dataset and add the row
        lr_Row("ProjectID") = fs_ProjID(ai_Index)

        ' Each call appends the project ID in double quotes plus a comma to the session string. P1
        ' then P2 gives "P1","P2", with a trailing comma.
        Session("BR_TEDProjectID") = Session("BR_TEDProjectID") + """" & fs_ProjID(ai_Index) & """" & ","

        lr_Row("Description") = fs_Description(ai_Index)
        lr_Row("ContractType") = fs_ConType(ai_Index)
        lr_Row("ContractAmount") = fs_ConAmt(ai_Index)
        lr_Row("ProjectPONum") = fs_PONum(ai_Index)
        ' The due date is assigned only when present, so an empty date leaves the column at its
        ' default value.
        If fs_DueDate(ai_Index) <> "" Then
            lr_Row("DueDate") = fs_DueDate(ai_Index)
        End If

        ' An empty value is normalised to "0" in the array itself, not only in the row.
        If fs_ClientRetAvail(ai_Index) = "" Then
            fs_ClientRetAvail(ai_Index) = "0"
        End If
        lr_Row("ClientRetAvail") = fs_ClientRetAvail(ai_Index)
        lr_Row("AmtBilled") = fs_AmtBilled(ai_Index)
        lr_Row("AmtPaid") = fs_AmtPaid(ai_Index)
        lr_Row("AmtOwed") = fs_AmtOwed(ai_Index)
        lr_Row("Hrs") = fs_Hrs(ai_Index)
        lr_Row("AmtBillable") = fs_AmtBillable(ai_Index)
        lr_Row("Exp") = fs_Exp(ai_Index)
        lr_Row("Discount") = fs_Discount(ai_Index)
        lr_Row("Retainer") = fs_Retainer(ai_Index)
        lr_Row("RetainageAmt") = fs_RetainageAmt(ai_Index)
        lr_Row("RetainageTillDate") = fs_retainageTillDate(ai_Index)
        lr_Row("MaxRetainageAmt") = fs_MaxRetainageAmt(ai_Index)
        lr_Row("FixedFeeAmt") = fs_fixedFee(ai_Index)
        ' Formatting as currency and parsing back rounds the amount to gs_DecimalPlacesForAmounts.
        ' For example, 12.3456 with two places becomes 12.35.
        lr_Row("AmtNextDue") = Double.Parse(FormatCurrency(fs_AmtNextDue(ai_Index), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), System.Globalization.NumberStyles.Currency) & ""
        ' Bill, Joint, BillSched and ProjJointFlag are all written only when fs_Bill is non-empty.
        ' Otherwise their columns keep their defaults.
        If fs_Bill(ai_Index) <> "" Then
            lr_Row("Bill") = CType(fs_Bill(ai_Index), Boolean)
        End If
        If fs_Bill(ai_Index) <> "" Then
            lr_Row("Joint") = CType(fs_Joint(ai_Index), Boolean)
        End If
        lr_Row("ClientID") = fs_ClientID(ai_Index)
        lr_Row("ParentProject") = fs_ParentProject(ai_Index)
        lr_Row("PhaseDescription") = fs_PhaseDescription(ai_Index)
        lr_Row("ProjectStatus") = fs_ProjectStatus(ai_Index)
        lr_Row("ProjMgr") = fs_ProjMgr(ai_Index)
        lr_Row("Row") = fs_Row(ai_Index)

        lr_Row("ClassID") = fs_ClassID(ai_Index)
        lr_Row("ARAccountID") = fs_ARAccountID(ai_Index)
        lr_Row("IncomeAccountID") = fs_IncomeAccountID(ai_Index)

        If fs_Bill(ai_Index) <> "" Then
            lr_Row("BillSched") = CType(fs_BillSched(ai_Index), Boolean)
        End If
        lr_Row("BSDCounter") = fs_BSDCounter(ai_Index)

        ' The FRMBILLREV_USEMEMO2 setting, which defaults to "0", decides whether the project memo
        ' goes into Memo2 instead of Memo.
        lbl_UseMemo2 = gf_GetSettings(Session("cnGlobal"), "FRMBILLREV_USEMEMO2", "0", False)

        'Added to Content Bill Rate Memo From Project in Memo Fields
        'Start 
        ls_UseProjMemo = ""
        ls_SQL = _
            "SELECT UseProjectMemoOnInv From Project " & _
            "Where ProjectID='" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
        ls_UseProjMemo = gf_ExecuteQueryScalar(ls_SQL, Session.Item("cnGlobal"))

        ' The project memo is loaded when the project's UseProjectMemoOnInv is not "0" or the
        ' setting is on. ls_SQL is reused to hold the memo text.
        If ls_UseProjMemo <> "0" OrElse lbl_UseMemo2 Then
            ls_SQL = _
                "SELECT ProjectMemo From Project " & _
                "Where ProjectID='" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
            ls_SQL = gf_ExecuteQueryScalar(ls_SQL, Session.Item("cnGlobal"))

            ' An empty memo leaves the existing fs_Memo and fs_Memo2 values untouched. A non-empty
            ' memo fills one field and clears the other.
            If ls_SQL <> "" Then
                If lbl_UseMemo2 Then
                    fs_Memo2(ai_Index) = ls_SQL
                    fs_Memo(ai_Index) = ""
                Else
                    fs_Memo2(ai_Index) = ""
                    fs_Memo(ai_Index) = ls_SQL
                End If
            End If
        End If
        'End Added to Content Bill Rate Memo From Project in Memo Fields

        lr_Row("Memo") = fs_Memo(ai_Index)
        lr_Row("Memo2") = fs_Memo2(ai_Index)

        lr_Row("RetPaid") = fs_RetPaid(ai_Index)
        lr_Row("RetApply") = fs_RetApply(ai_Index)
        lr_Row("RetAvail") = fs_RetAvail(ai_Index)

        lr_Row("ExtraAmount") = fs_ExtraAmount(ai_Index)
        lr_Row("ExtraAmountBilledToDate") = fs_ExtraAmountBilledToDate(ai_Index)
        lr_Row("ExtraTaxAmtBilledToDate") = fs_ExtraTaxAmtBilledToDate(ai_Index)
        lr_Row("ExtraExpAmountBilledToDate") = fs_ExtraExpAmountBilledToDate(ai_Index)
        lr_Row("ExtraExpTaxAmtBilledToDate") = fs_ExtraExpTaxAmtBilledToDate(ai_Index)
        lr_Row("ServiceAmt") = fs_ServiceAmt(ai_Index)
        lr_Row("ExpAmt") = fs_ExpAmt(ai_Index)
        lr_Row("ServiceTaxAmt") = fs_ServiceTaxAmt(ai_Index)
        lr_Row("ExpTaxAmt") = fs_ExpTaxAmt(ai_Index)
        If fs_Bill(ai_Index) <> "" Then
            lr_Row("ProjJointFlag") = fs_ProjJointFlag(ai_Index)
        End If
        lr_Row("InvDate") = fs_InvDate(ai_Index)
        lr_Row("CliConID") = fs_CliConID(ai_Index)
        lr_Row("MainServiceTaxAmt") = fs_MainServiceTaxAmt(ai_Index)
        lr_Row("MainExpenseTaxAmt") = fs_MainExpenseTaxAmt(ai_Index)
        lr_Row("MST") = fs_MainServiceTax(ai_Index)
        lr_Row("MET") = fs_MainExpenseTax(ai_Index)
        ' The percentage is parsed and rounded to gs_DecimalPlaces. If the parse fails, the
        ' statement is skipped under Resume Next.
        lr_Row("PercentComplete") = Math.Round(Double.Parse(fs_PercentComplete(ai_Index)), gs_DecimalPlaces)
        lr_Row("TotalLabour") = fs_TotalLabour(ai_Index)
        lr_Row("TotalExpense") = fs_TotalExpense(ai_Index)
        lr_Row("ServiceAmtBilledtoDate") = fs_ServiceAmtBilledtoDate(ai_Index)
        lr_Row("FixedFeeAmtBilledtoDate") = fs_fixedFeeToDate(ai_Index)
        lr_Row("ServiceTaxAmtBilledtoDate") = fs_ServiceTaxAmtBilledtoDate(ai_Index)
        lr_Row("MSTBilledToDate") = fs_MSTBilledToDate(ai_Index)
        lr_Row("METBilledToDate") = fs_METBilledToDate(ai_Index)
        lr_Row("ExpTaxAmtBilledToDate") = fs_ExpTaxAmtBilledToDate(ai_Index)
        lr_Row("ExpAmtBilledtoDate") = fs_ExpAmtBilledtoDate(ai_Index)
        lr_Row("WUD") = fs_WUD(ai_Index)
        lr_Row("ExtraTaxAmount") = fs_ExtraTaxAmount(ai_Index)
        lr_Row("ExtraExpAmount") = fs_ExtraExpAmount(ai_Index)
        lr_Row("ExtraExpTaxAmount") = fs_ExtraExpTaxAmount(ai_Index)
        lr_Row("TermID") = fs_TermID(ai_Index)
        lr_Row("CurrencyID") = fs_CurID(ai_Index)

        ' fi_Rows counts the rows added, including rows where some assignments were skipped.
        f_dtBillingReview.Rows.Add(lr_Row)
        fi_Rows = fi_Rows + 1
        lr_Row = Nothing
        Exit Sub
L_ERROR:
        Resume Next
        lr_Row = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Recomputes the main service tax as a percentage of the service amount. It includes the
    ''' service line taxes when fs_ExcludeServiceLineTaxes is "0", and then swaps the old tax out of
    ''' the amount due.
    ''' </summary>
    Friend Sub fp_CalculateFinalMST(i As Integer)
        Dim ls_sql As String
        Dim strMainServiceTax As String
        Dim ldb_final As Double

        ls_sql = "Select MainServiceTax from Project where ProjectID = '" + Replace(fs_ProjID(i), "'", "''") + "'"
        strMainServiceTax = gf_ExecuteQueryScalar(ls_sql, Session.Item("CnGlobal"))
        ' Appending "" turns a missing result into an empty string, which is then treated as a 0%
        ' rate.
        strMainServiceTax = strMainServiceTax & ""
        If strMainServiceTax = "" Then
            strMainServiceTax = "0"
        End If
        If fs_ExcludeServiceLineTaxes(i) = "0" Then
            ' Example: service 1000, line tax 50, rate 10% gives (1000+50)*10/100 = 105.
            ldb_final = (CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i))) * CDec(strMainServiceTax) / 100
        Else
            ldb_final = CDbl(fs_ServiceAmt(i)) * CDec(strMainServiceTax) / 100
        End If
        Try
            ' The old tax is removed before it is overwritten. With 1200 due and an old tax of
            ' 100, the new amount due is 1200−100+105 = 1205. If the conversion fails, both values
            ' stay as they were.
            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) - CDbl(fs_MainServiceTaxAmt(i)) + ldb_final
            fs_MainServiceTaxAmt(i) = ldb_final
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the fixed fee for cost-plus contracts. Other contract types are left unchanged.
    ''' </summary>
    Friend Sub fp_calculateFixedFee(i As Integer)
        Dim ls_sql As String
        Dim ls_fixedFeePercentage As String
        Dim ldb_fixedFeePreBilled As Double

        ls_sql = ""

        ' The fee already in the array is subtracted from the base and later swapped out of
        ' AmtNextDue and ServiceAmt, so calling this again does not stack fees.
        ldb_fixedFeePreBilled = CDbl(fs_fixedFee(i))

        If fs_ConType(i) = "Cost + Fixed Fee" Then
            If fs_ExpensesPartOfContract(i) = "1" Then
                ' Added Expense tax to calculate fixed fee
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) + CDbl(fs_ExpAmt(i)) + CDbl(fs_ExpTaxAmt(i)) - ldb_fixedFeePreBilled) * CDbl(fs_ProjectFixedFee(i))) / CDbl(fs_ConAmt(i))
            Else
                ' Example: service 800, tax 0, previous fee 0, project fee 1000 and contract 10000
                ' gives 800*1000/10000 = 80.
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) - ldb_fixedFeePreBilled) * CDbl(fs_ProjectFixedFee(i))) / CDbl(fs_ConAmt(i))
            End If

            ' The fee is capped at what remains of the project fee. If 950 has already been
            ' billed, the 80 becomes 50.
            If CDbl(fs_fixedFee(i)) > (CDbl(fs_ProjectFixedFee(i)) - CDbl(fs_fixedFeeToDate(i))) Then
                fs_fixedFee(i) = CDbl(fs_ProjectFixedFee(i)) - CDbl(fs_fixedFeeToDate(i))
            End If

            If CDbl(fs_fixedFee(i)) < 0 Then
                fs_fixedFee(i) = "0" + gs_decChar + "00"
            End If

            ' The amount due and the service amount both gain the new fee and lose the previous
            ' one.
            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) + CDbl(fs_fixedFee(i)) - ldb_fixedFeePreBilled
            fs_ServiceAmt(i) = CDbl(fs_ServiceAmt(i)) + CDbl(fs_fixedFee(i)) - ldb_fixedFeePreBilled
        ElseIf fs_ConType(i) = "Cost + Percentage" Then
            ' Cost + Percentage uses the project's FixedFeePercentage and has no cap against the
            ' amount billed to date.
            ls_sql = "SELECT FixedFeePercentage FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
            ls_fixedFeePercentage = gf_ExecuteQueryScalar(ls_sql, Session.Item("cnGlobal"))

            If fs_ExpensesPartOfContract(i) = "1" Then
                ' Added Expense tax to calculate fixed fee
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) + CDbl(fs_ExpAmt(i)) + CDbl(fs_ExpTaxAmt(i)) - ldb_fixedFeePreBilled) * CDbl(ls_fixedFeePercentage)) / 100
            Else
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) - ldb_fixedFeePreBilled) * CDbl(ls_fixedFeePercentage)) / 100
            End If

            If CDbl(fs_fixedFee(i)) < 0 Then
                fs_fixedFee(i) = "0.00"
            End If

            ' The fee is rounded away from zero. For example, 333.33 at 15% = 49.9995, which
            ' becomes 50.00 at two places.
            fs_fixedFee(i) = Decimal.Round(Decimal.Parse(fs_fixedFee(i), System.Globalization.NumberStyles.Currency), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)

            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) + CDbl(fs_fixedFee(i)) - ldb_fixedFeePreBilled
            fs_ServiceAmt(i) = CDbl(fs_ServiceAmt(i)) + CDbl(fs_fixedFee(i)) - ldb_fixedFeePreBilled
        End If
    End Sub

    ''' <summary>
    ''' Sets the retainage to the project's RetainagePercent of the current amount due. It reads
    ''' fs_AmtNextDue as it stands, so changes made to it later are not reflected, and it never
    ''' changes the amount due itself.
    ''' </summary>
    Friend Sub fp_calculateRetainage(i As Integer)
        Dim ls_sql As String
        Dim ls_retainagePercentage As String

        ls_sql = ""

        ls_sql = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
        ls_retainagePercentage = gf_ExecuteQueryScalar(ls_sql, Session.Item("cnGlobal"))

        fs_RetainageAmt(i) = CDbl(fs_AmtNextDue(i)) * CDbl(ls_retainagePercentage) / 100

        ' A maximum of zero means no cap. Otherwise the retainage is limited to the maximum minus
        ' the amount held to date. Example: 5% of 2000 = 100, but with a maximum of 500 and 450
        ' held, it becomes 50.
        If CDbl(fs_MaxRetainageAmt(i)) <> 0 Then
            If CDbl(fs_RetainageAmt(i)) > (CDbl(fs_MaxRetainageAmt(i)) - CDbl(fs_retainageTillDate(i))) Then
                fs_RetainageAmt(i) = CDbl(fs_MaxRetainageAmt(i)) - CDbl(fs_retainageTillDate(i))
            End If
        End If

        ' A negative result, such as when more than the maximum is already held, is floored to
        ' zero and written using gs_decChar.
        If CDbl(fs_RetainageAmt(i)) < 0 Then
            fs_RetainageAmt(i) = "0" + gs_decChar + "00"
        End If
    End Sub

#Region "Tax Calculation"

    ''' <summary>
    ''' All three arguments are ByRef, and a ceiling of zero or less disables its check. Example:
    ''' MST 150 with a ceiling of 100 and a bill amount of 1150 gives a bill amount of 1100 and MST
    ''' 100.
    ''' </summary>
    Private Sub subApplyTaxCeiling(ByRef strMST As String, ByRef strMET As String, ByRef strBillAmt As String)
        If decMSTCeil > 0 Then
            If Convert.ToDecimal(strMST) > decMSTCeil Then
                strBillAmt = (Convert.ToDecimal(strBillAmt) - Convert.ToDecimal(strMST) + decMSTCeil).ToString
                strMST = decMSTCeil.ToString
            End If
        End If

        If decMETCeil > 0 Then
            If Convert.ToDecimal(strMET) > decMETCeil Then
                strBillAmt = (Convert.ToDecimal(strBillAmt) - Convert.ToDecimal(strMET) + decMETCeil).ToString
                strMET = decMETCeil.ToString
            End If
        End If

    End Sub

#End Region
End Class
