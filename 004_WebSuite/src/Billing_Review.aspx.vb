Imports System.Data.OleDb

Partial Public Class br
    Inherits BasePage

#Region " Fill Projects "

    ''' <summary>
    ''' Loads each project that qualifies for billing review under the caller's filter and gives it
    ''' one slot in the many parallel fs_ arrays. For each slot it works out what is due now, either
    ''' from the last invoice date and the billing frequency or from the next unbilled schedule
    ''' line, then adds main taxes. It then calls fp_calculateRetainage, subApplyTaxCeiling and
    ''' fp_AddData for that slot, and after the loop it assigns joint-invoice group numbers.
    ''' strFilter is appended as raw SQL after a trailing AND, so it must be a complete, non-empty
    ''' condition.
    ''' </summary>
    Private Sub fp_AddRecurringProjects(ByVal strFilter As String)
        ' Reused for each per-project aggregate query; each use is closed in its own Finally
        ' through gp_CloseReader before the next query reuses it.
        Dim drGlobal As IDataReader

        ' These indexes are Short, so they can only address slots up to 32767; iProjRow is both
        ' the array slot and the intended row of f_dtBillingReview.
        Dim iProjRow As Short
        Dim iBillRow As Short
        Dim iBillNum As Short

        ' The adapter built for the project query is kept, and its SelectCommand text is swapped
        ' later for the last-invoice-date query so that query runs on the same connection; it is
        ' disposed in the outer Finally.
        Dim da As OleDbDataAdapter = Nothing
        ' Holds two tables: "Temp" keeps the qualifying project rows for the whole loop, and
        ' "Recurring" is refilled for each project with that project's last invoice date.
        Dim dsTemp As DataSet = New DataSet
        Dim drTemp As DataRow

        ' Initialize flags
        Dim bGoToNextRecord As Boolean = False

        ' An exception not caught by the inner blocks ends the whole run at the outer Catch, so
        ' projects after the failing one are neither loaded nor grouped.
        Try
            Dim strPeriod As String
            Dim iSelFlag As Integer ' Keeps the selection flag from
            Dim iDaysBet As Short 'Holds the days between the calculated date
            Dim iMonthsBet As Short
            Dim iYrsBet As Short
            Dim iGrpRow As Short
            Dim strAmount As String
            Dim strExpense As String
            Dim strFromID As String
            Dim strToID As String
            Dim strFromProjID As String
            Dim strToEmpID As String
            Dim strProjID As String
            Dim strEmpID As String
            Dim strFromDesc As String
            Dim strToDesc As String
            Dim strTranSql As String
            Dim strSql As String

            strEmpID = ""
            strAmount = ""
            strProjID = ""
            strExpense = ""
            iSelFlag = 0

            strFromID = txtIDFrom.Text & ""
            strToID = txtIDTo.Text & ""
            strFromDesc = txtIDFrom.Text & ""
            strToDesc = txtIDTo.Text & ""
            strFromProjID = txtIDFrom.Text & ""
            strToEmpID = txtIDTo.Text & ""

            ' Whole project rows are selected because many columns are read below by name, such as
            ' DueDate, Joint_Invoice, AlwaysInBR and FixedFee; a missing column would throw and
            ' end the run.
            strSql = "SELECT Project.* "

            strSql = strSql & "FROM Project "

            ' Restricts the list to projects the current user controls, unless the skip setting is
            ' on, security is off, or the user ID is SUPERVISOR in any letter case. Single quotes
            ' in the user ID are doubled so the SQL literal stays intact.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSql = strSql + ("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC ")
                strSql = strSql + "ON Project.ProjectID = EC.ControlID "
            End If

            ' A project qualifies when it has one of the four recurring contract types, is
            ' manually selected (SelectionFlag = -1) or is flagged AlwaysInBR. It must also be
            ' Active unless it is manually selected.
            strSql = strSql + "WHERE  (ProjectConType = 'Recurring' OR ProjectConType = 'Recurring With Cap' OR ProjectConType = 'Recurring + Expense' OR ProjectConType='Recurring + Hourly' OR SelectionFlag = -1 OR AlwaysInBR <> 0) " & _
             "AND (ProjectStatus = 'Active' OR SelectionFlag = -1) AND "
            strSql = strSql + strFilter

            da = New OleDbDataAdapter(strSql, CType(Session("cnGlobal"), OleDbConnection))
            If Not dsTemp.Tables("Temp") Is Nothing Then
                dsTemp.Tables("Temp").Clear()
            End If
            ' Fill creates the "Temp" table on first use; the later reads of dsTemp.Tables("Temp")
            ' in this method rely on it existing.
            da.Fill(dsTemp, "Temp")

            Dim i As Integer
            For i = 0 To dsTemp.Tables("Temp").Rows.Count - 1
                drTemp = dsTemp.Tables("Temp").Rows(i)

                ' A project whose ID already sits in fs_ProjID, whether from an earlier call or an
                ' earlier row, is skipped so that each project gets only one slot.
                strProjID = CStr(drTemp("ProjectID") & "")
                'Add Project if not exists
                If Array.IndexOf(fs_ProjID, strProjID) >= 0 Then
                    GoTo NextRecord
                End If
                ' The new slot index is the current row count of the review table, so slot n lines
                ' up with the row index the table will get next. If a project jumps to NextRecord
                ' without reaching fp_AddData, the count stays the same and the next project
                ' resets and reuses that slot.
                iProjRow = f_dtBillingReview.Rows.Count

                ' ReDim Preserve with an upper bound of iProjRow makes each array iProjRow + 1
                ' long and keeps the values of the earlier slots.
                ReDim Preserve fs_Grp(iProjRow)
                ReDim Preserve fs_ProjID(iProjRow)
                ReDim Preserve fs_Description(iProjRow)
                ReDim Preserve fs_ConType(iProjRow)
                ReDim Preserve fs_ConAmt(iProjRow)
                ReDim Preserve fs_InvNum(iProjRow)
                ReDim Preserve fs_DueDate(iProjRow)
                ReDim Preserve fs_VenServiceAmt(iProjRow)
                ReDim Preserve fs_VenServiceTaxAmt(iProjRow)
                ReDim Preserve fs_VenExpAmt(iProjRow)
                ReDim Preserve fs_VenExpTaxAmt(iProjRow)
                ReDim Preserve fs_HasRules(iProjRow)
                ReDim Preserve fs_WUD(iProjRow)
                ReDim Preserve fs_ExpMarkup(iProjRow)
                ReDim Preserve fs_ActualServiceAmt(iProjRow)
                ReDim Preserve fs_Memo2(iProjRow)
                ReDim Preserve fs_PONum(iProjRow)
                ReDim Preserve fs_TermID(iProjRow)
                ReDim Preserve fs_CurID(iProjRow)
                ReDim Preserve fs_AmtBilled(iProjRow)
                ReDim Preserve fs_AmtPaid(iProjRow)
                ReDim Preserve fs_AmtOwed(iProjRow)
                ReDim Preserve fs_Hrs(iProjRow)
                ReDim Preserve fs_AmtBillable(iProjRow)
                ReDim Preserve fs_Exp(iProjRow)
                ReDim Preserve fs_Retainer(iProjRow)
                ReDim Preserve fs_Discount(iProjRow)
                ReDim Preserve fs_AmtNextDue(iProjRow)
                ReDim Preserve fs_Bill(iProjRow)
                ReDim Preserve fs_Joint(iProjRow)
                ReDim Preserve fs_ClientID(iProjRow)
                ReDim Preserve fs_ParentProject(iProjRow)
                ReDim Preserve fs_PhaseDescription(iProjRow)
                ReDim Preserve fs_ProjectStatus(iProjRow)
                ReDim Preserve fs_ProjMgr(iProjRow)
                ReDim Preserve fs_Row(iProjRow)
                ReDim Preserve fs_BillSched(iProjRow)
                ReDim Preserve fs_BSDCounter(iProjRow)
                ReDim Preserve fs_Memo(iProjRow)
                ReDim Preserve fs_RetPaid(iProjRow)
                ReDim Preserve fs_RetApply(iProjRow)
                ReDim Preserve fs_RetAvail(iProjRow)
                ReDim Preserve fs_ClientRetAvail(iProjRow)
                ReDim Preserve fs_ExtraAmount(iProjRow)
                ReDim Preserve fs_ExtraAmountBilledToDate(iProjRow)
                ReDim Preserve fs_ServiceAmt(iProjRow)
                ReDim Preserve fs_ExpAmt(iProjRow)
                ReDim Preserve fs_ServiceTaxAmt(iProjRow)
                ReDim Preserve fs_ExpTaxAmt(iProjRow)
                ReDim Preserve fs_ProjJointFlag(iProjRow)
                ReDim Preserve fs_InvDate(iProjRow)
                ReDim Preserve fs_CliConID(iProjRow)
                ReDim Preserve fs_MainServiceTax(iProjRow)
                ReDim Preserve fs_MainExpenseTax(iProjRow)
                ReDim Preserve fs_MainServiceTaxAmt(iProjRow)
                ReDim Preserve fs_MainExpenseTaxAmt(iProjRow)
                ReDim Preserve fs_PercentComplete(iProjRow)
                ReDim Preserve fs_RetainageAmt(iProjRow)
                ReDim Preserve fs_retainageTillDate(iProjRow)
                ReDim Preserve fs_MaxRetainageAmt(iProjRow)
                'fix bug on project level RA
                ReDim Preserve fs_fixedFee(iProjRow)
                ReDim Preserve fs_fixedFeeToDate(iProjRow)
                ReDim Preserve fs_ProjectFixedFee(iProjRow)
                ReDim Preserve fs_ExcludeServiceLineTaxes(iProjRow)
                ReDim Preserve fs_ExcludeExpenseLineTaxes(iProjRow)
                ReDim Preserve fs_ExpensesPartOfContract(iProjRow)
                ReDim Preserve fs_SkipCustomInvoiceUpdate(iProjRow)
                ReDim Preserve fs_RetainagePayAmtToDate(iProjRow)
                ReDim Preserve gs_LinkTEAttachments(iProjRow)
                ReDim Preserve gs_LinkELAttachments(iProjRow)
                ReDim Preserve fs_ExtraTaxAmount(iProjRow)
                ReDim Preserve fs_ExtraExpAmount(iProjRow)
                ReDim Preserve fs_ExtraExpTaxAmount(iProjRow)
                ReDim Preserve fs_ExtraTaxAmtBilledToDate(iProjRow)
                ReDim Preserve fs_ExtraExpAmountBilledToDate(iProjRow)
                ReDim Preserve fs_ExtraExpTaxAmtBilledToDate(iProjRow)

                ReDim Preserve fs_ClassID(iProjRow)
                ReDim Preserve fs_ARAccountID(iProjRow)
                ReDim Preserve fs_IncomeAccountID(iProjRow)

                ' Resets the slot to defaults so a reused slot carries nothing over. Amounts
                ' default to "0" rather than "" because they are later passed to CDec, which
                ' cannot convert an empty string.
                fs_Grp(iProjRow) = ""
                fs_ProjID(iProjRow) = ""
                fs_Description(iProjRow) = ""
                fs_ConType(iProjRow) = ""
                fs_ConAmt(iProjRow) = ""
                ' A null due date gives an empty string; otherwise the date is shown in the system
                ' short date format.
                If IsDBNull(drTemp("DueDate")) Then
                    fs_DueDate(iProjRow) = ""
                Else
                    fs_DueDate(iProjRow) = Format(drTemp("DueDate"), "Short Date")
                End If
                fs_VenServiceAmt(iProjRow) = "0"
                fs_VenServiceTaxAmt(iProjRow) = "0"
                fs_VenExpAmt(iProjRow) = "0"
                fs_VenExpTaxAmt(iProjRow) = "0"
                ' HasRules starts at "-1", the same value that is set when a billing schedule line
                ' is found below.
                fs_HasRules(iProjRow) = "-1"
                fs_WUD(iProjRow) = "1"
                fs_ExpMarkup(iProjRow) = "1"
                fs_ActualServiceAmt(iProjRow) = "0"
                fs_Memo2(iProjRow) = ""
                fs_PONum(iProjRow) = ""
                fs_TermID(iProjRow) = ""
                fs_CurID(iProjRow) = ""
                fs_AmtBilled(iProjRow) = "0"
                fs_AmtPaid(iProjRow) = "0"
                fs_AmtOwed(iProjRow) = "0"
                fs_Hrs(iProjRow) = ""
                fs_AmtBillable(iProjRow) = ""
                fs_Exp(iProjRow) = ""
                fs_Discount(iProjRow) = "0"
                fs_Retainer(iProjRow) = "0"
                fs_AmtNextDue(iProjRow) = ""
                fs_Bill(iProjRow) = "0"
                fs_Joint(iProjRow) = ""
                fs_ClientID(iProjRow) = ""
                fs_ProjMgr(iProjRow) = ""
                fs_Row(iProjRow) = ""
                fs_BillSched(iProjRow) = "0"
                ' Guid.Empty marks that no billing schedule detail row is tied to this slot; it is
                ' replaced only when an unbilled schedule line is found.
                fs_BSDCounter(iProjRow) = Guid.Empty
                fs_Memo(iProjRow) = ""
                fs_RetPaid(iProjRow) = "0"
                fs_RetApply(iProjRow) = "0"
                fs_RetAvail(iProjRow) = "0"
                fs_ClientRetAvail(iProjRow) = "0"
                fs_ExtraAmount(iProjRow) = "0"
                fs_ExtraAmountBilledToDate(iProjRow) = "0"
                fs_ParentProject(iProjRow) = ""
                fs_PhaseDescription(iProjRow) = ""
                fs_ProjectStatus(iProjRow) = ""
                fs_ServiceAmt(iProjRow) = "0"
                fs_ExpAmt(iProjRow) = "0"
                fs_ServiceTaxAmt(iProjRow) = "0"
                fs_ExpTaxAmt(iProjRow) = "0"
                fs_ProjJointFlag(iProjRow) = False
                ' The invoice date defaults to today's date in short date form.
                fs_InvDate(iProjRow) = FormatDateTime(Now, DateFormat.ShortDate)
                fs_CliConID(iProjRow) = ""
                fs_RetainageAmt(iProjRow) = "0"
                fs_retainageTillDate(iProjRow) = "0"
                fs_MaxRetainageAmt(iProjRow) = "0"
                fs_fixedFee(iProjRow) = "0"
                fs_fixedFeeToDate(iProjRow) = "0"
                fs_ProjectFixedFee(iProjRow) = "0"
                fs_ExcludeServiceLineTaxes(iProjRow) = "0"
                fs_ExcludeExpenseLineTaxes(iProjRow) = "0"
                fs_ExpensesPartOfContract(iProjRow) = "0"
                fs_SkipCustomInvoiceUpdate(iProjRow) = "0"
                fs_RetainagePayAmtToDate(iProjRow) = "0"
                fs_ExtraTaxAmount(iProjRow) = "0"
                fs_ExtraExpAmount(iProjRow) = "0"
                fs_ExtraExpTaxAmount(iProjRow) = "0"
                fs_ExtraTaxAmtBilledToDate(iProjRow) = "0"
                fs_ExtraExpAmountBilledToDate(iProjRow) = "0"
                fs_ExtraExpTaxAmtBilledToDate(iProjRow) = "0"
                gs_LinkTEAttachments(iProjRow) = ""
                gs_LinkELAttachments(iProjRow) = ""
                fs_ClassID(iProjRow) = ""
                fs_ARAccountID(iProjRow) = ""
                fs_IncomeAccountID(iProjRow) = ""

                ' A project with no billing frequency is treated as Monthly for the elapsed-time
                ' check below.
                strPeriod = CStr(drTemp("ProjectBillSchedFreq") & "")
                If strPeriod = "" Then strPeriod = "Monthly"

                ' SelectionFlag -1 marks a manually selected project. It is checked at NextRecord
                ' to force such a project through even when the period check finds it not yet due.
                If Not IsDBNull(drTemp("SelectionFlag")) Then
                    iSelFlag = CInt(drTemp("SelectionFlag") & "")
                Else
                    iSelFlag = 0
                End If

                fs_ProjID(iProjRow) = strProjID
                ' CBool is applied without a null check, so Joint_Invoice must hold a value for
                ' every qualifying project; this flag later decides whether the slot keeps a group
                ' number.
                fs_ProjJointFlag(iProjRow) = CBool(drTemp("Joint_Invoice"))
                fs_Description(iProjRow) = CStr(drTemp("ProjectName") & "")
                fs_ConType(iProjRow) = CStr(drTemp("ProjectConType") & "")
                fs_PONum(iProjRow) = CStr(drTemp("ProjectPONum") & "")
                If IsDBNull(drTemp("TermID")) = False Then
                    fs_TermID(iProjRow) = Convert.ToString(drTemp("TermID"))
                End If
                If IsDBNull(drTemp("CurrencyID")) = False Then
                    fs_CurID(iProjRow) = Convert.ToString(drTemp("CurrencyID"))
                End If
                ' Percent complete, main service tax and main expense tax fall back to "0" when
                ' null, so the later numeric conversions succeed.
                fs_PercentComplete(iProjRow) = CStr(drTemp("PercentComplete") & "")
                If fs_PercentComplete(iProjRow) = "" Then
                    fs_PercentComplete(iProjRow) = "0"
                End If

                If Not IsDBNull(drTemp("ProjectConAmt")) Then
                    ' Passing the amount through CDbl normalises its text, so for example 1500.00
                    ' becomes "1500"; a null contract amount leaves the empty default.
                    fs_ConAmt(iProjRow) = CStr(CDbl(drTemp("ProjectConAmt") & ""))
                End If

                fs_MainServiceTax(iProjRow) = CStr(drTemp("MainServiceTax") & "")
                If fs_MainServiceTax(iProjRow) = "" Then
                    fs_MainServiceTax(iProjRow) = "0"
                End If

                fs_MainExpenseTax(iProjRow) = CStr(drTemp("MainExpenseTax") & "")
                If fs_MainExpenseTax(iProjRow) = "" Then
                    fs_MainExpenseTax(iProjRow) = "0"
                End If

                fs_Hrs(iProjRow) = "0"
                fs_AmtBillable(iProjRow) = "0"
                fs_Exp(iProjRow) = "0"
                ' The recurring amount is the charge for one billing period and is multiplied
                ' below when several periods have passed; a null amount gives "0".
                If Not IsDBNull(drTemp("ProjectBillSchedRecurrAmt")) Then
                    fs_AmtNextDue(iProjRow) = CStr(CDbl(drTemp("ProjectBillSchedRecurrAmt") & ""))
                    If fs_AmtNextDue(iProjRow) = "" Then
                        fs_AmtNextDue(iProjRow) = "0"
                    End If
                Else
                    fs_AmtNextDue(iProjRow) = "0"
                End If
                fs_ClientID(iProjRow) = CStr(drTemp("ClientID") & "")
                fs_ParentProject(iProjRow) = CStr(drTemp("ParentProjectID") & "")
                fs_PhaseDescription(iProjRow) = CStr(drTemp("PhaseDescription") & "")
                fs_ProjectStatus(iProjRow) = CStr(drTemp("ProjectStatus") & "")
                fs_CliConID(iProjRow) = CStr(drTemp("CliConID") & "")
                fs_ProjMgr(iProjRow) = CStr(drTemp("EmployeeID") & "")
                ' fs_Row stores the slot index as text.
                fs_Row(iProjRow) = CStr(iProjRow)
                ' FixedFee keeps its "0" default when the column is null.
                If Not IsDBNull(drTemp("FixedFee")) Then fs_ProjectFixedFee(iProjRow) = CStr(drTemp("FixedFee"))
                fs_ClassID(iProjRow) = If(drTemp("ClassID") Is DBNull.Value, "", drTemp("ClassID").ToString)
                ' A missing account ID falls back to ccARAccount or ccDefaultIncomeAccount, and a
                ' missing class ID becomes an empty string.
                fs_ARAccountID(iProjRow) = If(drTemp("ARAccountID") Is DBNull.Value, ccARAccount, drTemp("ARAccountID").ToString)
                fs_IncomeAccountID(iProjRow) = If(drTemp("IncomeAccountID") Is DBNull.Value, ccDefaultIncomeAccount, drTemp("IncomeAccountID").ToString)
                ' Totals this project's invoiced transactions: billed, paid, service, taxes, fixed
                ' fee, retainer applied, retainage and extra amounts. Rows with invoice number '0'
                ' are left out here and summed separately below into fs_RetPaid, and late-fee
                ' invoices are excluded. Grouping by ProjectID with the HAVING filter yields at
                ' most one row.
                strTranSql = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.TransactionInvBillAmt)"
                strTranSql = strTranSql & " AS SumOfTransactionInvBillAmt, Sum(TransactionPayAmtApplied) AS AmtPaid, "
                strTranSql = strTranSql & " SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, "
                strTranSql = strTranSql & " SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
                strTranSql = strTranSql & "SUM(TransactionTable.FixedFee) AS FixedFeeAmtBilledtoDate, "
                strTranSql = strTranSql & " SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
                strTranSql = strTranSql & " SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
                strTranSql = strTranSql & " SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
                strTranSql = strTranSql & " Sum(TransactionTable.PRA) AS SumOfInvRetainerAmtApplied,"
                strTranSql = strTranSql & " Sum(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate,"
                strTranSql = strTranSql & " Sum(TransactionTable.RetainageAmount) AS SumRetainageAmountToDate,"
                strTranSql = strTranSql & " Sum(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate,"
                strTranSql = strTranSql & " Sum(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate,"
                strTranSql = strTranSql & " Sum(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate,"
                strTranSql = strTranSql & " Sum (TransactionTable.ExpAmt) As ExpAmtBilledToDate "
                strTranSql = strTranSql & " From TransactionTable "
                strTranSql = strTranSql & " WHERE TransactionTable.TransactionInvNum <> '0' "
                strTranSql = strTranSql & " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0)"
                strTranSql = strTranSql & " GROUP BY TransactionTable.ProjectID"
                strTranSql = strTranSql & " HAVING (((TransactionTable.ProjectID)= '" & Replace(strProjID, "'", "''") & "'));"

                Try
                    ' A failed query is reported through gp_ExceptionHandler and the project keeps
                    ' its default totals; loading continues with the next query.
                    drGlobal = gf_ExecuteReader(strTranSql, CType(Session("cnGlobal"), OleDbConnection))
                    Do While drGlobal.Read
                        'AmtBilled: this is new as of 6/27/02
                        If Not IsDBNull(drGlobal("SumOfTransactionInvBillAmt")) Then
                            ' Each total is copied only when it is non-null, so a project with no
                            ' invoices keeps "0" for billed and paid.
                            fs_AmtBilled(iProjRow) = CStr(drGlobal("sumoftransactionInvBillAmt" & "")) & ""
                        End If
                        If Not IsDBNull(drGlobal("ServiceAmtBilledtoDate")) Then
                            fs_ServiceAmtBilledtoDate(iProjRow) = CStr(drGlobal("ServiceAmtBilledtoDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("ServiceTaxAmtBilledtoDate")) Then
                            fs_ServiceTaxAmtBilledtoDate(iProjRow) = CStr(drGlobal("ServiceTaxAmtBilledtoDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("FixedFeeAmtBilledtoDate")) Then
                            fs_fixedFeeToDate(iProjRow) = CStr(drGlobal("FixedFeeAmtBilledtoDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("ExpTaxAmtBilledToDate")) Then
                            fs_ExpTaxAmtBilledToDate(iProjRow) = CStr(drGlobal("ExpTaxAmtBilledToDate")) & ""
                        End If
                        ' Expense tax billed to date, and further down expense amount billed to
                        ' date, get "0" if they are still empty after their null checks.
                        If fs_ExpTaxAmtBilledToDate(iProjRow) = "" Then
                            fs_ExpTaxAmtBilledToDate(iProjRow) = "0"
                        End If
                        If Not IsDBNull(drGlobal("ExtraAmountBilledToDate")) Then
                            fs_ExtraAmountBilledToDate(iProjRow) = CStr(drGlobal("ExtraAmountBilledToDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("ExtraTaxAmtBilledToDate")) Then
                            fs_ExtraTaxAmtBilledToDate(iProjRow) = CStr(drGlobal("ExtraTaxAmtBilledToDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("ExtraExpAmountBilledToDate")) Then
                            fs_ExtraExpAmountBilledToDate(iProjRow) = CStr(drGlobal("ExtraExpAmountBilledToDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("ExtraExpTaxAmtBilledToDate")) Then
                            fs_ExtraExpTaxAmtBilledToDate(iProjRow) = CStr(drGlobal("ExtraExpTaxAmtBilledToDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("MSTBilledToDate")) Then
                            fs_MSTBilledToDate(iProjRow) = CStr(drGlobal("MSTBilledToDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("METBilledToDate")) Then
                            fs_METBilledToDate(iProjRow) = CStr(drGlobal("METBilledToDate")) & ""
                        End If
                        If Not IsDBNull(drGlobal("AmtPaid")) Then
                            fs_AmtPaid(iProjRow) = CStr(drGlobal("AmtPaid") & "")
                        End If
                        If Not IsDBNull(drGlobal("sumofInvRetainerAmtApplied")) Then
                            fs_RetApply(iProjRow) = CStr(drGlobal("sumofInvRetainerAmtApplied") & "")
                        End If
                        ' Retainage to date is set to "0" on null instead of being left at its
                        ' default.
                        If Not IsDBNull(drGlobal("SumRetainageAmountToDate")) Then
                            fs_retainageTillDate(iProjRow) = CStr(drGlobal("SumRetainageAmountToDate") & "")
                        Else
                            fs_retainageTillDate(iProjRow) = "0"
                        End If
                        If Not IsDBNull(drGlobal("ExpAmtBilledToDate")) Then
                            fs_ExpAmtBilledtoDate(iProjRow) = CStr(drGlobal("ExpAmtBilledToDate")) & ""
                        End If
                        If fs_ExpAmtBilledtoDate(iProjRow) = "" Then
                            fs_ExpAmtBilledtoDate(iProjRow) = "0"
                        End If
                        ' Amount owed is billed minus paid; for example, 1200 billed and 800 paid
                        ' gives 400. The Decimal result is stored back as text.
                        fs_AmtOwed(iProjRow) = CDec(fs_AmtBilled(iProjRow)) - CDec(fs_AmtPaid(iProjRow))
                    Loop
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    'Close the datareader
                    gp_CloseReader(drGlobal)
                End Try

                ' Sums the payments on this project's transactions with invoice number '0'; the
                ' result feeds the available project retainer.
                strTranSql = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid From TransactionTable "
                strTranSql = strTranSql & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                strTranSql = strTranSql & " HAVING (((TransactionTable.ProjectID)= '" & Replace(strProjID, "'", "''") & "'));"

                Try
                    drGlobal = gf_ExecuteReader(strTranSql, CType(Session("cnGlobal"), OleDbConnection))
                    ' Set before reading so a project with no such transactions ends with "0"; a
                    ' null sum gives "", which is reset just below.
                    fs_RetPaid(iProjRow) = "0"
                    Do While drGlobal.Read
                        fs_RetPaid(iProjRow) = CStr(drGlobal("RetPaid") & "")
                    Loop
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    'Close the datareader
                    gp_CloseReader(drGlobal)
                End Try

                If fs_RetPaid(iProjRow) = "" Then
                    fs_RetPaid(iProjRow) = "0"
                End If

                ' Project retainer available is paid minus applied; for example, 500 paid and 200
                ' applied leaves 300.
                fs_RetAvail(iProjRow) = CDec(fs_RetPaid(iProjRow)) - CDec(fs_RetApply(iProjRow))

                'Client Retainer
                fs_ClientRetAvail(iProjRow) = (gf_GetClientRetainerPaid(fs_ClientID(iProjRow)) - gf_GetClientRetainerApplied(fs_ClientID(iProjRow))).ToString

                ' Finds this project's latest invoice date among non-late-fee transactions that
                ' billed a positive amount or applied a retainer; that date is the starting point
                ' of the elapsed-time check.
                strTranSql = "SELECT Max(TransactionTable.InvoiceDate) AS TDate, TransactionTable.ProjectID"
                strTranSql = strTranSql & " From TransactionTable Where ((((TransactionTable.TransactionInvBillAmt) > 0))" 'Use a positive 0 because it can be . 0 or .00 or...
                strTranSql = strTranSql & " OR (TransactionTable.InvRetainerAmtApplied > 0))"    'To add scheduled retainer amounts applied.
                strTranSql = strTranSql & " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
                strTranSql = strTranSql & " GROUP BY TransactionTable.ProjectID HAVING (((TransactionTable.ProjectID)='" & Replace(strProjID, "'", "''") & "'));"


                ' Fill appends rows, so the previous project's date row is cleared before
                ' refilling; otherwise it would be read again for this project.
                If Not dsTemp.Tables("Recurring") Is Nothing Then
                    dsTemp.Tables("Recurring").Clear()
                End If
                ' The adapter from the project query is reused here; only its command text
                ' changes.
                With da
                    .SelectCommand.CommandText = strTranSql
                    .Fill(dsTemp, "Recurring")
                End With

                'Since it is also working with AlwaysInBR projects with no Recurring trans at all
                'avoids the error
                If dsTemp.Tables("Temp").Rows(i)("AlwaysInBR") = "0" Then
                    ' A project with a non-zero AlwaysInBR skips the due-date check entirely and
                    ' goes on with a single period's amount.
                    Dim intDays As Integer

                    ' With no earlier qualifying invoice, the table has no rows and the loop is
                    ' skipped, so a project never billed before is treated as due with one
                    ' period's amount. The grouped query yields at most one row.
                    For intDays = 0 To dsTemp.Tables("Recurring").Rows.Count - 1

                        'Get the date from the table
                        drTemp = dsTemp.Tables("Recurring").Rows(intDays)

                        ' DateDiff counts calendar boundaries crossed, not whole spans: 31 January
                        ' to 1 February is 1 month, and any December date to any January date is 1
                        ' year. The results are stored in Short variables.
                        If Not IsDBNull(drTemp("TDate")) Then
                            'Calculate the days between from selected date to today
                            iDaysBet = DateDiff(DateInterval.Day, CDate(drTemp("TDate")), Now)
                            iMonthsBet = DateDiff(DateInterval.Month, CDate(drTemp("TDate")), Now)
                            iYrsBet = DateDiff(DateInterval.Year, CDate(drTemp("TDate")), Now)
                        End If

                        ' Each frequency has two thresholds. Under one period since the last
                        ' invoice, the project is not due and jumps to NextRecord. From two
                        ' periods on, the per-period amount is multiplied by the whole periods
                        ' elapsed. In between, one period's amount is kept.
                        Select Case strPeriod
                            ' Weekly: 5 days is not due, 10 days bills one period, and 20 days
                            ' gives Int(20 / 7) = 2 times the amount. The multiplication starts
                            ' only above 14 days, so exactly 14 days bills once.
                            Case "Weekly"
                                If iDaysBet < 7 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iDaysBet > 14 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iDaysBet / 7) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Biweekly: 30 days gives Int(30 / 14) = 2 periods, while anything
                            ' from 14 to 28 days bills one.
                            Case "Biweekly"
                                If iDaysBet < 14 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iDaysBet > 28 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iDaysBet / 14) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Semimonthly uses days for the not-due test but calendar months for
                            ' the multiple: 3 months gives 3 * 2 = 6 periods. Once a month
                            ' boundary is crossed with at least 15 days elapsed, for example 20
                            ' January to 5 February, the amount is doubled.
                            Case "Semimonthly"
                                If iDaysBet < 15 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iMonthsBet >= 1 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iMonthsBet * 2) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Monthly: 5 calendar months gives 5 times the amount, and exactly 1
                            ' month bills once.
                            Case "Monthly"
                                If iMonthsBet < 1 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iMonthsBet >= 2 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iMonthsBet) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Bimonthly and the longer frequencies divide months by the period
                            ' length and drop the fraction; for example, 7 months bimonthly gives
                            ' Int(7 / 2) = 3 periods.
                            Case "Bimonthly"
                                If iMonthsBet < 2 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iMonthsBet >= 4 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iMonthsBet / 2) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Quarterly: 8 months gives Int(8 / 3) = 2 periods.
                            Case "Quarterly"
                                If iMonthsBet < 3 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iMonthsBet >= 6 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iMonthsBet / 3) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Semi-annual: 13 months gives Int(13 / 6) = 2 periods.
                            Case "Semi-Annually"
                                If iMonthsBet < 6 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord

                                ElseIf iMonthsBet >= 12 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iMonthsBet / 6) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Annual: 30 months gives Int(30 / 12) = 2 periods.
                            Case "Annually"
                                If iMonthsBet < 12 Then
                                    bGoToNextRecord = True
                                    GoTo NextRecord
                                ElseIf iMonthsBet >= 24 Then
                                    'Calculate Amounts
                                    fs_AmtNextDue(iProjRow) = Int(iMonthsBet / 12) * CDec(fs_AmtNextDue(iProjRow))
                                End If
                            ' Any other frequency text, including differently spelled variants, is
                            ' treated as not due.
                            Case Else
                                bGoToNextRecord = True
                                GoTo NextRecord
                        End Select
                    Next
                End If

                Try
                    ' Projects with other contract types reach this list only through
                    ' SelectionFlag or AlwaysInBR; for them, the amount due comes from the first
                    ' unbilled billing schedule line instead of the recurring amount.
                    If fs_ConType(iProjRow) <> "Recurring" And _
                     fs_ConType(iProjRow) <> "Recurring With Cap" And _
                        fs_ConType(iProjRow) <> "Recurring + Expense" And _
                        fs_ConType(iProjRow) <> "Recurring + Hourly" Then
                        ' Unbilled lines are those without a TransactionID, and ordering by
                        ' BSDBillNum makes row 0 the next line to bill.
                        strSql = "SELECT BSDCounter, BSDAmount, BSDInclExp, BSDRetainerAppliedAmt,BSShowNotesonInv, BSDNotes, calc_BSDNetBill "
                        strSql = strSql & "FROM BillingScheduleDetail "
                        strSql = strSql & "WHERE (ProjectID = '" & Replace(fs_ProjID(iProjRow), "'", "''") & "') "
                        strSql = strSql & "AND (TransactionID IS NULL) "
                        strSql = strSql & "ORDER BY BSDBillNum;"
                        Dim dtBillSchedDetail As DataTable = New DataTable
                        dtBillSchedDetail = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 1, 10, CInt(Session("MaximumRecords")), True)
                        ' With no schedule line, the slot keeps the recurring amount read earlier,
                        ' or "0".
                        If Not dtBillSchedDetail Is Nothing AndAlso dtBillSchedDetail.Rows.Count > 0 Then
                            fs_HasRules(iProjRow) = "-1"
                            fs_BillSched(iProjRow) = CStr(True)

                            Dim dcPRA As Decimal
                            Dim dcAmtNetBill As Decimal
                            dcPRA = Convert.ToDecimal(IIf(dtBillSchedDetail.Rows(0)("BSDRetainerAppliedAmt") & "" = "", "0", dtBillSchedDetail.Rows(0)("BSDRetainerAppliedAmt") & ""))
                            dcAmtNetBill = Convert.ToDecimal(IIf(dtBillSchedDetail.Rows(0)("calc_BSDNetBill") & "" = "", "0", dtBillSchedDetail.Rows(0)("calc_BSDNetBill") & ""))
                            ' A planned retainer application larger than project plus client
                            ' retainer available is cut down to what is available, and the
                            ' shortfall goes back onto the amount due. Example: planned 300,
                            ' available 100 + 50 = 150, net bill 700 gives retainer 150 and amount
                            ' due 700 + 150 = 850.
                            If dcPRA > (Convert.ToDecimal(fs_RetAvail(iProjRow)) + Convert.ToDecimal(fs_ClientRetAvail(iProjRow))) Then
                                fs_Retainer(iProjRow) = (Convert.ToDecimal(fs_RetAvail(iProjRow)) + Convert.ToDecimal(fs_ClientRetAvail(iProjRow))).ToString
                                fs_AmtNextDue(iProjRow) = (dcAmtNetBill + (dcPRA - Convert.ToDecimal(fs_Retainer(iProjRow)))).ToString
                            Else
                                fs_Retainer(iProjRow) = dcPRA.ToString
                                fs_AmtNextDue(iProjRow) = dcAmtNetBill.ToString
                            End If

                            ' The schedule line's key is kept in the slot in place of Guid.Empty.
                            fs_BSDCounter(iProjRow) = CType(dtBillSchedDetail.Rows(0)("BSDCounter"), Guid)
                            ' Notes go to the memo only when the line is marked to show notes,
                            ' which is stored as -1.
                            If Not IsDBNull(dtBillSchedDetail.Rows(0)("BSShowNotesonInv")) AndAlso dtBillSchedDetail.Rows(0)("BSShowNotesonInv") = -1 Then
                                fs_Memo(iProjRow) = CStr(dtBillSchedDetail.Rows(0)("BSDNotes") & "")
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try

                'bug ID: 1110 10/02/08 Billing Review gives error for certain projects
ProcessRecord:
                ' ProcessRecord is reached either in order or by the jump back from NextRecord for
                ' a manually selected project that was not yet due; clearing the flag here stops a
                ' second jump for the same project.
                bGoToNextRecord = False

                ' For a capped contract, the amount due is trimmed so that billed plus due never
                ' exceeds the contract amount. Example: contract 10000, billed 9500, due 1000
                ' becomes 500. If billed has already reached 10000, due becomes 0 and the project
                ' is skipped without being added.
                If fs_ConType(iProjRow) = "Recurring With Cap" Then
                    If (CDec(fs_AmtNextDue(iProjRow)) + CDec(fs_AmtBilled(iProjRow))) > CDec(fs_ConAmt(iProjRow)) Then
                        If CDec(fs_AmtBilled(iProjRow)) >= CDec(fs_ConAmt(iProjRow)) Then
                            fs_AmtNextDue(iProjRow) = 0
                            GoTo NextRecord
                        Else
                            fs_AmtNextDue(iProjRow) = CDec(fs_ConAmt(iProjRow)) - CDec(fs_AmtBilled(iProjRow))
                        End If
                    End If

                    'Added feature 1450 10/09/2008
                ElseIf fs_ConType(iProjRow) = "Recurring + Hourly" Then
                    ' For Recurring + Hourly, the pre-tax recurring amount is also recorded as the
                    ' fixed fee.
                    fs_fixedFee(iProjRow) = fs_AmtNextDue(iProjRow)
                End If

                ' ServiceAmt keeps the pre-tax amount, while AmtNextDue gains the main taxes a few
                ' lines below.
                fs_ServiceAmt(iProjRow) = fs_AmtNextDue(iProjRow)

                ' Each tax base adds line tax to the amount. In this method, the service tax,
                ' expense and expense tax amounts are still the "0" set when the slot was reset,
                ' so the expense base is 0 here.
                Dim decBaseAmt As Decimal = CDec(fs_ServiceAmt(iProjRow)) + CDec(fs_ServiceTaxAmt(iProjRow))
                Dim decExpBaseAmt As Decimal = CDec(fs_ExpAmt(iProjRow)) + CDec(fs_ExpTaxAmt(iProjRow))
                ' Main tax is the percentage divided by 100 times the base: 8.25 on a 1000 base
                ' gives 82.5.
                Dim strMainServiceTaxAmt As String = CDec(CDbl(fs_MainServiceTax(iProjRow)) / 100 * decBaseAmt)
                Dim strMainExpenseTaxAmt As String = CDec(CDbl(fs_MainExpenseTax(iProjRow)) / 100 * decExpBaseAmt)
                ' A result under one cent in either direction is set to zero.
                If Math.Abs(CDbl(strMainServiceTaxAmt)) < 0.01 Then strMainServiceTaxAmt = "0"
                If Math.Abs(CDbl(strMainExpenseTaxAmt)) < 0.01 Then strMainExpenseTaxAmt = "0"

                ' FormatCurrency rounds to gs_DecimalPlacesForAmounts places, and Double.Parse
                ' with NumberStyles.Currency reads the formatted text back, including any symbol,
                ' grouping or parentheses. The result is a rounded number stored as text.
                strMainServiceTaxAmt = Double.Parse(FormatCurrency(strMainServiceTaxAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                strMainExpenseTaxAmt = Double.Parse(FormatCurrency(strMainExpenseTaxAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)

                ' The amount due becomes the pre-tax amount plus both rounded main taxes; for
                ' example, 1000 + 82.5 + 0 = 1082.5.
                fs_AmtNextDue(iProjRow) = CDec(fs_AmtNextDue(iProjRow)) + CDec(strMainServiceTaxAmt) + CDec(strMainExpenseTaxAmt)
                ' The stored tax amounts go through the same rounding round trip as above.
                fs_MainServiceTaxAmt(iProjRow) = Double.Parse(FormatCurrency(strMainServiceTaxAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                fs_MainExpenseTaxAmt(iProjRow) = Double.Parse(FormatCurrency(strMainExpenseTaxAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)

                'Retainage
                strSql = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(iProjRow), "'", "''") & "'"
                ' The project's maximum retainage is read by a separate scalar query before
                ' fp_calculateRetainage runs for this slot.
                fs_MaxRetainageAmt(iProjRow) = gf_ExecuteQueryScalar(strSql, CType(Session("cnGlobal"), OleDbConnection))

                ' The order matters: retainage and the tax ceiling work on the slot's
                ' tax-inclusive amount before fp_AddData is called with the slot index and True.
                Call fp_calculateRetainage(iProjRow)
                subApplyTaxCeiling(fs_MainServiceTaxAmt(iProjRow), fs_MainExpenseTaxAmt(iProjRow), fs_AmtNextDue(iProjRow))
                fp_AddData(iProjRow, True)

NextRecord:
                ' Only a period check sets bGoToNextRecord, so only a manually selected project
                ' that is not yet due jumps back to ProcessRecord. It is then still billed, with
                ' its single-period amount and without the schedule lookup. Projects skipped for
                ' other reasons fall through to the next row.
                If iSelFlag = -1 And bGoToNextRecord Then
                    bGoToNextRecord = False
                    GoTo ProcessRecord
                End If
            Next i

            'Calculate B/R groups
            iBillNum = 1
            ' Grouping runs only when fi_Rows is above 1. Each row without a group takes the next
            ' group number and pulls in later rows that have the same client and the same
            ' non-blank parent project. Example: rows 0 and 2 with client C and parent P, plus an
            ' unrelated row 1, give groups 1, 2, 1.
            If fi_Rows > 1 Then
                For iBillRow = 0 To CShort(fi_Rows - 1)
                    If fs_Grp(iBillRow) = "" Then
                        fs_Grp(iBillRow) = CStr(iBillNum)
                        For iGrpRow = CShort(iBillRow + 1) To CShort(fi_Rows - 1)
                            If fs_ClientID(iGrpRow) = fs_ClientID(iBillRow) Then
                                ' A blank parent never matches, so projects without a parent stay
                                ' in groups of their own.
                                If fs_ParentProject(iGrpRow).Trim <> "" AndAlso fs_ParentProject(iGrpRow) = fs_ParentProject(iBillRow) Then
                                    fs_Grp(iGrpRow) = CStr(iBillNum)
                                End If
                            End If
                        Next
                        iBillNum = iBillNum + 1
                    End If
                Next
                'update the 'G' column
                For iBillRow = 0 To fi_Rows - 1
                    ' Non-joint rows lose their number, so the numbers on the remaining rows need
                    ' not be consecutive. Only joint rows write their number into the "G" column,
                    ' and only when that column exists.
                    If fs_ProjJointFlag(iBillRow) = False Then
                        fs_Grp(iBillRow) = ""
                    Else
                        If f_dtBillingReview.Columns.Contains("G") Then
                            ' BeginEdit and EndEdit wrap the change to the row's "G" value.
                            f_dtBillingReview.Rows(iBillRow).BeginEdit()
                            f_dtBillingReview.Rows(iBillRow)("G") = fs_Grp(iBillRow)
                            f_dtBillingReview.Rows(iBillRow).EndEdit()
                        End If
                    End If
                Next
            End If
            'THE END

        Catch ex As Exception
            ' The error is reported through gp_ExceptionHandler and not rethrown, so the caller
            ' gets no sign that loading stopped part way.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Disposes the data set and the adapter and clears the jump flag, whether or not the
            ' run finished.
            dsTemp.Dispose()
            If da IsNot Nothing Then da.Dispose()
            bGoToNextRecord = False
        End Try
    End Sub

#End Region

End Class
