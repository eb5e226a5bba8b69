#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing

#End Region

Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits BasePage
#Region "Subs for Updating Files"

    ''' <summary>
    ''' Recalculates the totals of the project in hdnprojid for the inclusive range txtFromDate to
    ''' txtToDate. Each figure goes to a label, to the cached row in f_dtProject, or to both. Saved
    ''' figures are collected into one UPDATE statement that runs only at the end, so an error
    ''' caught by the outer handler saves nothing even though the cached row may already be changed.
    ''' </summary>
    Private Sub fp_RefreshProjectTotals()
        '/* DESCRIPTION:     Using the Project ID as input, calculates totals to be sent to Project Table */
        Dim strSQL As String  'SQL Statement
        Dim strMsg As String
        Dim strCPrID As String
        Dim strProjID As String
        ' One reader variable is reused by every reader query in this Sub, and each block closes
        ' it before the variable is assigned again.
        Dim rsLocalLaborBudget_Reader As System.Data.IDataReader

        ' Each Double starts at 0. The query blocks overwrite one only on a non-NULL or nonzero
        ' result, so a figure with no matching rows is saved and shown as 0.
        Dim dSumLaborCost As Double
        Dim dSumExtraLaborCost As Double
        Dim dTotProjectCost As Double
        Dim dSumNetLaborBillAmt As Double
        Dim dSumExtraLaborBillAmt As Double
        Dim dFee As Double
        Dim dSumNonReimbExpCost As Double
        Dim dSumReimbExpCost As Double
        Dim dTotProjectBillAmt As Double
        Dim dProjectCost As Double
        Dim dSumTicketBillAmt As Double
        Dim dEarnedValueTotal As Double
        Dim dSumAmtPaid As Double
        Dim dSumAmtRetainerPaid As Double
        Dim dTotAmtBilled As Double
        Dim SumLaborHours As Double
        Dim SumActualHours As Double
        Dim dRetUsed As Double
        Dim dNetLbrBillAmt As Double
        Dim dServiceAmtBilledToDate As Double
        Dim dExpAmtBilledToDate As Double
        Dim dRetAmtApplied As Double
        Dim dBilledAmtInTRansTable As Double
        Dim dSumTicketAmt As Double
        Dim dRollOverAmount As Double
        Dim dTotUnBilledLabBillAmt As Double
        Dim dTotExpCostAmt As Double
        Dim dTotLbrCostAmt As Double
        Dim iNoOfDecimals As Short
        Dim iNoOfDecimalsHrs As Short
        Dim iNoOfDecimalsAmt As Short
        Dim iDecimalPlaces As Short
        Dim iNumRowsProcessed As Integer
        Dim iRowCount As Integer
        Dim sDataValue As Object
        Dim oProjRow As Object
        Dim oTemp1 As Object
        Dim oTemp2 As Object
        Dim oTemp3 As Object
        Dim oTemp4 As Object
        Dim oTemp5 As Object
        Dim sNetLbrBillAmt As String
        Dim sProjCostTtlForEVPercent As String
        Dim strTemp As String

        ' These Decimals hold the invoice-based and unbilled totals. Results of untyped scalar
        ' calls are parsed from text, and results of "Double" scalar calls are converted from
        ' Double on assignment.
        Dim sng_Reimb_Exp_Cost As Decimal
        Dim sng_extra_services_billed As Decimal 'holds calculated value of total of extra services billed
        Dim sng_services_billed As Decimal
        Dim sng_extra_exp_billed As Decimal
        Dim sng_extra_nonbillable_exp_billed As Decimal 'holds calculated value of total extra nonbillable expense billed
        Dim sng_nonbillable_exp_billed As Decimal
        Dim sng_Tot_Proj_Revenue_Adj As Decimal
        Dim sng_Extra_Services_UnBilled As Decimal 'holds calculated value of total Extra services unbilled
        Dim sng_Extra_Exp_UnBilled As Decimal 'holds calculated value of total Extra expenses unbilled
        Dim sng_Expense_UnBilled As Decimal 'holds calculated value of total expenses unbilled
        Dim sng_Total_Services_unbilled As Decimal 'holds the calculated total of unbilled services
        Dim sng_Total_Exp_Billed As Decimal 'holds calculated value of total expense billed
        Dim sng_Total_Exp_Billable As Decimal 'holds calculated value of total expense billable

        ' MakeUSDATE formats these once from the two text boxes, and they are reused as the
        ' inclusive bounds of every date filter below.
        Dim strFmtDtFromDate As String
        Dim strFmtDtToDate As String

        ' The hidden field supplies the ID for the filters, the row lookup and the final WHERE.
        ' fp_PopulateProjectDataTable loads its row from Session("ProjectID_projcenter") instead,
        ' so if the two differ the lookup finds no row and the Sub exits.
        strCPrID = hdnprojid.Value

        ' A setting of 0 falls back to 2 places. The session value is set before the empty-ID
        ' check, so it is stored even when no project is selected. Every FormatCurrency below
        ' reads it.
        iDecimalPlaces = CShort(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, ""))
        ' Any nonzero value, including a negative one, is stored unchanged. If CShort cannot
        ' convert the setting, the exception is raised before the Try and propagates to the
        ' caller.
        If iDecimalPlaces <> 0 Then
            Session("Decimal_Places") = iDecimalPlaces
        Else
            Session("Decimal_Places") = 2
        End If

        ' With no project selected, labels and the Project row are left unchanged.
        If strCPrID = "" Then
            ' This exit comes before the Try, so the Finally clean-up does not run; no reader has
            ' been opened at this point.
            Exit Sub
        End If

        strMsg = ""
        ' Initialised so that the outer Finally can pass it to gp_CloseReader even when a failure
        ' happens before the first reader opens.
        rsLocalLaborBudget_Reader = Nothing
        strProjID = String.Empty

        'Division by zero if Labor Hours and Total amount = 0
        '(Cost Rate * Actual Hours) is NULL, if Cost Rate or Actual Hours = blank
        ' Workaround: check if NULL and assign zero if true

        Try
            ' CDate reads the text box in the current culture. An empty or unparseable date throws
            ' to the outer Catch before any label, cached value or SQL is touched.
            strFmtDtFromDate = MakeUSDATE(CDate(txtFromDate.Text), False)
            strFmtDtToDate = MakeUSDATE(CDate(txtToDate.Text), False)
            ' ff_GetAllChildNodes must return a ready-made list of quoted IDs, because its result
            ' goes directly into every IN (...) below.
            If chkCumulativeData.Checked = True Then
                ' ff_GetAllChildNodes walks ParentProjectID breadth-first and returns the selected
                ' ID followed by all its descendants, e.g. 'P1','P2','P3'. If a lookup fails, it
                ' returns the IDs collected so far, and the totals then cover only part of the
                ' tree.
                strProjID = ff_GetAllChildNodes(strCPrID)

            Else
                ' Builds a one-item list in the same form. An apostrophe is doubled, so O'Neil
                ' becomes 'O''Neil'.
                strProjID = "'" & strCPrID.Replace("'", "''") & "'"
            End If


            ' This placeholder text stays in the label if processing stops before 560.
            lblNetLaborCost.Text = String.Format("Currency")

            '   Labor Cost  '''''''''''''''''''''''''''''''''''''''''''''''''
            fp_PopulateProjectDataTable(False)
            ' Apostrophes are doubled for the DataTable filter syntax. If the project is not in
            ' f_dtProject, nothing is calculated or saved, and lblNetLaborCost keeps the text set
            ' at 119.
            Dim rowAjoin() As DataRow = f_dtProject.Select("ProjectID = '" & strCPrID.Replace("'", "''") & "'")
            ' DataTable.Select returns an empty array, not Nothing, when no row matches. This exit
            ' is inside the Try, so the Finally clean-up still runs.
            If rowAjoin.Length < 1 Then
                Exit Sub
            End If

            ' Built up clause by clause. Only the first assignment at 162 has no leading comma, so
            ' every later column must be appended as ",Column=value". The WHERE clause must stay
            ' last.
            Dim strProjTableUpdate As String = ""

            'sngHrsBilled calc
            strSQL = "SELECT Sum(TimeEntry.TECostRate*TimeEntry.aHours) AS qResult, " & _
                "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours " & _
                "FROM timeentry " & _
                "WHERE (((TimeEntry.ProjectID)IN (" & strProjID & ") " & _
                ") AND ((TimeEntry.TEXtraWork)=0)) "
            ' Any provider value other than "SQL" gets Jet-style #...# date literals. Both bounds
            ' are inclusive.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TimeEntry.TEDate >= '" & strFmtDtFromDate & "' AND TimeEntry.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (TimeEntry.TEDate >= #" & strFmtDtFromDate & "# AND TimeEntry.TEDate <=#" & strFmtDtToDate & "#)"
            End If
            ' This is the only reader block whose Catch rethrows. A failure here reaches the outer
            ' Catch and nothing is saved. The later reader blocks log their error and carry on
            ' with 0.
            Try
                ' Reads one aggregate row. qResult values cost as TECostRate times actual hours
                ' (aHours), while qTEHours sums TEHours. Labour cost therefore follows actual
                ' hours, and the B-hours total follows TEHours.
                rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                '-----------------------------------------------------------
                If rsLocalLaborBudget_Reader.Read() Then
                    ' SUM over no rows returns NULL. The IsDBNull checks keep the default of 0 in
                    ' that case.
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qResult")) Then
                        dSumLaborCost = rsLocalLaborBudget_Reader.Item("qResult")
                    End If
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qTEHours")) Then
                        SumLaborHours = rsLocalLaborBudget_Reader.Item("qTEHours")
                    End If
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qaHours")) Then
                        SumActualHours = rsLocalLaborBudget_Reader.Item("qaHours")
                    End If
                End If
            Catch ex As Exception
                ' A bare Throw keeps the original stack trace. The inner Finally closes the reader
                ' before the outer Catch runs.
                Throw
            Finally
                ' Closing here, before the next gf_ExecuteReader reassigns the variable, keeps
                ' only one reader open on the session connection at a time.
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try

            rowAjoin(0)("calc_TotLaborCostWOExtra") = CDec(dSumLaborCost)
            strProjTableUpdate = "UPDATE Project Set "
            ' The value reaches SQL as text. It is rounded by FormatNumber and passed through
            ' gf_ConvertNumToUSDecimal before it is concatenated.
            strProjTableUpdate = strProjTableUpdate & "calc_TotLaborCostWOExtra=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumLaborCost), gs_DecimalPlacesForAmounts))
            'sngExHrsBilled calc
            strSQL = "SELECT Sum(TimeEntry.TECostRate*TimeEntry.aHours) AS qResult, " & _
            "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours " & _
            "From TimeEntry " & _
            "WHERE (((TimeEntry.ProjectID) IN(" & strProjID & ") " & _
            ") AND ((TimeEntry.TEXtraWork)=-1)) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TimeEntry.TEDate >= '" & strFmtDtFromDate & "' AND TimeEntry.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TimeEntry.TEDate >= #" & strFmtDtFromDate & "# AND TimeEntry.TEDate <=#" & strFmtDtToDate & "#)"
            End If
            Try
                rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                '-----------------------------------------------------------
                If rsLocalLaborBudget_Reader.Read() Then
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qResult")) Then
                        dSumExtraLaborCost = rsLocalLaborBudget_Reader.Item("qResult")
                    End If
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qTEHours")) Then
                        ' Hours are totals over both queries. Example: 30 normal hours + 5 extra
                        ' hours = 35.
                        SumLaborHours = SumLaborHours + CDbl(rsLocalLaborBudget_Reader.Item("qTEHours"))
                    End If
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qaHours")) Then
                        SumActualHours = SumActualHours + CDbl(rsLocalLaborBudget_Reader.Item("qaHours"))
                    End If
                End If
            Catch ex As Exception
                ' Only logged. The extra cost stays 0, the hour totals keep the normal-work
                ' values, and processing continues through to the save.
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try



            ' Extra-work cost counts only TEXtraWork=-1 rows, and normal cost counts only
            ' TEXtraWork=0 rows. Rows with any other flag value fall in neither labour cost total.
            rowAjoin(0)("calc_TotLaborCostExtra") = CDec(dSumExtraLaborCost)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotLaborCostExtra=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumExtraLaborCost), gs_DecimalPlacesForAmounts))

            ' Hours are rounded to gs_DecimalPlacesForAmounts, the same precision used for money
            ' columns.
            rowAjoin(0)("Calc_Total_BHours") = CDec(SumLaborHours)
            strProjTableUpdate = strProjTableUpdate & _
            ",Calc_Total_BHours=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(SumLaborHours), gs_DecimalPlacesForAmounts))

            ' Calc_Total_AHours sums aHours and Calc_Total_BHours sums TEHours, each over the
            ' normal plus the extra rows.
            rowAjoin(0)("Calc_Total_AHours") = CDec(SumActualHours)
            strProjTableUpdate = strProjTableUpdate & _
                ",Calc_Total_AHours=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(SumActualHours), gs_DecimalPlacesForAmounts))
            ' Update Bill Amounts   ''''''''''''''''''''''''''''''''''''''''
            strSQL = "SELECT Sum(([TEBillRate]*(1+((TETax1+TETax2+TETax3)/100)))*[TEHours]) AS qResult " & _
            "From TimeEntry " & _
            "WHERE (((TimeEntry.ProjectID)IN(" & strProjID & ") " & _
            ") AND ((TimeEntry.TEXtraWork)=0)) AND (TimeEntry.TEBill=-1) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TimeEntry.TEDate >= '" & strFmtDtFromDate & "' AND TimeEntry.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (TimeEntry.TEDate >= #" & strFmtDtFromDate & "# AND TimeEntry.TEDate <=#" & strFmtDtToDate & "#)"
            End If
            Try
                ' The bill amount per row is TEBillRate grossed up by the three tax percentages,
                ' times TEHours, for TEBill=-1 rows only. Example: rate 100 with taxes 5+3+0 gives
                ' 108 an hour, and 10 hours give 1,080. A NULL tax makes that row NULL, and SUM
                ' leaves it out.
                rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                '-----------------------------------------------------------
                If rsLocalLaborBudget_Reader.Read() Then
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qResult")) Then
                        dSumNetLaborBillAmt = rsLocalLaborBudget_Reader.Item("qResult")
                    End If
                End If
            Catch ex As Exception
                ' Logged and skipped. The normal bill amount stays 0, and the extra bill query
                ' below still runs.
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try

            rowAjoin(0)("calc_TotalLaborBillAmtWOExtra") = CDec(dSumNetLaborBillAmt)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalLaborBillAmtWOExtra=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumNetLaborBillAmt), gs_DecimalPlacesForAmounts))

            ' Uses the same bill formula for billable extra-work rows. This query and the scalar
            ' queries after it have no inner Try, so a failure in any of them goes to the outer
            ' Catch and skips the save.
            strSQL = "SELECT Sum(([TEBillRate]*(1+((TETax1+TETax2+TETax3)/100)))*[TEHours]) AS qResult " & _
            "From TimeEntry " & _
            "WHERE (((TimeEntry.ProjectID)IN(" & strProjID & ") " & _
            ") AND ((TimeEntry.TEXtraWork)=-1) AND ((TimeEntry.TEBill)=-1)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TimeEntry.TEDate >= '" & strFmtDtFromDate & "' AND TimeEntry.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (TimeEntry.TEDate >= #" & strFmtDtFromDate & "# AND TimeEntry.TEDate <=#" & strFmtDtToDate & "#)"
            End If
            ' dTotUnBilledLabBillAmt is used as a scratch holder for every scalar query from here
            ' on, whatever the query measures. Copy each result into its own variable before the
            ' next query overwrites it. A zero result leaves the target at its default of 0.
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If dTotUnBilledLabBillAmt <> 0 Then
                dSumExtraLaborBillAmt = dTotUnBilledLabBillAmt
            End If
            rowAjoin(0)("calc_TotalExtraLaborBillAmt") = CDec(dSumExtraLaborBillAmt)
            strProjTableUpdate = strProjTableUpdate & _
                ",calc_TotalExtraLaborBillAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumExtraLaborBillAmt), gs_DecimalPlacesForAmounts))
            '   Update Nonlabor Amounts  '''''''''''''''''''''''''''''''''''''''''''
            dSumNonReimbExpCost = 0
            dSumReimbExpCost = 0
            dSumTicketBillAmt = 0
            ' The split into the two expense totals is by ELXtra alone. ELXtra=0 rows feed
            ' calc_TotNonReimbExpCost and ELXtra=-1 rows feed calc_TotReimbExpCost.
            strSQL = "SELECT Sum(ELCost*ELUnits) AS qResult " & _
            "From ExpenseLog " & _
            "WHERE (((ExpenseLog.ProjectID)IN (" & strProjID & ") " & _
            ") AND ((ExpenseLog.ELXtra)=0)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If
            ' Expense cost is ELCost times ELUnits with no tax factor, unlike the labour bill
            ' amounts above.
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If dTotUnBilledLabBillAmt <> 0 Then
                dSumNonReimbExpCost = dTotUnBilledLabBillAmt
            End If
            rowAjoin(0)("calc_TotNonReimbExpCost") = CDec(dSumNonReimbExpCost)
            strProjTableUpdate = strProjTableUpdate & _
                ",calc_TotNonReimbExpCost=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumNonReimbExpCost), gs_DecimalPlacesForAmounts))

            'Reimb Exp Cost
            strSQL = "SELECT Sum(ELCost*ELUnits) AS qResult " & _
            "From ExpenseLog " & _
            "WHERE (((ExpenseLog.ProjectID)IN(" & strProjID & ") " & _
            ") AND ((ExpenseLog.ELXtra)=-1)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If dTotUnBilledLabBillAmt <> 0 Then
                dSumReimbExpCost = dTotUnBilledLabBillAmt
            End If
            rowAjoin(0)("calc_TotReimbExpCost") = CDec(dSumReimbExpCost)
            strProjTableUpdate = strProjTableUpdate & _
                ",calc_TotReimbExpCost=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumReimbExpCost), gs_DecimalPlacesForAmounts))

            ' This total has no ELXtra filter, so it covers billable expenses of both kinds,
            ' valued at ELChgAmt.
            strSQL = "SELECT Sum(ExpenseLog.ELChgAmt) AS qResult " & _
            "From ExpenseLog " & _
            "WHERE (((ExpenseLog.ProjectID)IN(" & strProjID & ") " & _
            ") AND ((ExpenseLog.ELBillable)=-1)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If
            ' Valued at ELChgAmt, the charge amount, rather than ELCost*ELUnits. This figure is
            ' the expense part of earned value below.
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If dTotUnBilledLabBillAmt <> 0 Then
                dSumTicketBillAmt = dTotUnBilledLabBillAmt
            End If
            rowAjoin(0)("calc_TotalExpBillAmt") = CDec(dSumTicketBillAmt)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalExpBillAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumTicketBillAmt), gs_DecimalPlacesForAmounts))

            '   Calculate Combined/Total values and update database  '''''''''''''''''''''
            'Bill and Paid Amts
            strTemp = ""
            dBilledAmtInTRansTable = 0
            dTotAmtBilled = 0
            dSumAmtPaid = 0
            ' Only invoice rows are counted. TransactionInvNum must be neither '0' nor an empty
            ' string, and a NULL number is left out by the comparisons. Late-fee invoices are also
            ' left out. NetBillAmt removes both tax sums. Example: 1,100 - (80 + 20) = 1,000. If
            ' either tax sum is NULL, NetBillAmt is NULL and stays 0.
            strSQL = "SELECT Sum(TransactionTable.TransactionPayAmtApplied) AS amtPaid, " & _
            "Sum(TransactionTable.TransactionInvBillAmt) AS amtBilled, Sum(TransactionInvBillAmt) -(Sum(MainServiceTaxAmt) + Sum(MainExpenseTaxAmt)) AS NetBillAmt, " & _
            "Sum(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, Sum(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate " & _
            "From TransactionTable " & _
            "WHERE (((TransactionTable.ProjectID)IN (" & strProjID & ") " & _
            ") AND ((TransactionTable.TransactionInvNum) <>'0'AND (TransactionTable.IsLateFeeInvoice IS NULL Or TransactionTable.IsLateFeeInvoice=0) " & _
            " AND (TransactionTable.TransactionInvNum) <>'')) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"

            Else
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"

            End If

            ' This call is outside the inner Try. A failure here goes to the outer Catch, which
            ' skips the save at 858.
            rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
            '-----------------------------------------------------------
            Try
                ' Read inside its own Try. A failing column read is logged, the columns already
                ' read keep their values, and the rest stay 0.
                If rsLocalLaborBudget_Reader.Read() Then
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("amtBilled")) Then
                        dTotAmtBilled = rsLocalLaborBudget_Reader.Item("amtBilled")
                    End If

                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("amtPaid")) Then
                        dSumAmtPaid = rsLocalLaborBudget_Reader.Item("amtPaid")
                    End If

                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("NetBillAmt")) Then
                        dNetLbrBillAmt = Convert.ToDouble(rsLocalLaborBudget_Reader.Item("NetBillAmt"))
                    End If
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("ServiceAmtBilledtoDate")) Then
                        dServiceAmtBilledToDate = Convert.ToDouble(rsLocalLaborBudget_Reader.Item("ServiceAmtBilledtoDate"))
                    End If
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("ExpAmtBilledtoDate")) Then
                        dExpAmtBilledToDate = Convert.ToDouble(rsLocalLaborBudget_Reader.Item("ExpAmtBilledtoDate"))
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try

            ' The label shows the net amount, without tax. calc_TotalAmtBilled at 362 saves the
            ' gross amtBilled.
            lblBillAmt.Text = FormatCurrency(CDec(dNetLbrBillAmt), Session("Decimal_Places"))

            'Update Total Amt Billed from TransactionTable to Project table field calc_TotalAmtBilled

            rowAjoin(0)("calc_TotalAmtBilled") = CDec(dTotAmtBilled)
            ' Saves the gross amtBilled, tax included. The same value is the base of the owed and
            ' gross billed labels further down.
            strProjTableUpdate = strProjTableUpdate & _
                ",calc_TotalAmtBilled=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dTotAmtBilled), gs_DecimalPlacesForAmounts))


            'Update Total Amt Paid from TransactionTable to Project table field calc_TotalAmtPaid
            rowAjoin(0)("calc_TotalAmtPaid") = CDec(dSumAmtPaid)
            ' Paid is TransactionPayAmtApplied from the same invoice rows and InvoiceDate range as
            ' the billed total. Their difference is the owed amount shown further down.
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalAmtPaid=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumAmtPaid), gs_DecimalPlacesForAmounts))

            'Retainer ''''''''''''''''''''''''''''''''''''''''' 
            strSQL = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt " & _
            "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID " & _
            "WHERE (((TransactionTable.ProjectID)IN(" & strProjID & ") " & _
            ") AND ((Payment.PayRetainer)=-1)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (Payment.PayDate >= '" & strFmtDtFromDate & "' AND Payment.PayDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (Payment.PayDate >= #" & strFmtDtFromDate & "# AND Payment.PayDate <=#" & strFmtDtToDate & "#)"
            End If
            ' Sums PayAmt of retainer payments (PayRetainer=-1) joined to this project's
            ' transactions, filtered by PayDate. Each joined transaction row contributes its
            ' payment's amount.
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If dTotUnBilledLabBillAmt <> 0 Then
                dSumAmtRetainerPaid = dTotUnBilledLabBillAmt
            End If
            rowAjoin(0)("calc_RetainerPaid") = CDec(dSumAmtRetainerPaid)
            strProjTableUpdate = strProjTableUpdate & _
                ",calc_RetainerPaid=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dSumAmtRetainerPaid), gs_DecimalPlacesForAmounts))

            'Retainer used from transaction table
            strSQL = "SELECT Sum(TransactionTable.PRA) AS RetAmtApplied " & _
            "From TransactionTable " & _
            "Where (TransactionTable.InvRetainerAmtApplied <> 0) " & _
            "AND (TransactionTable.ProjectID IN(" & strProjID & ") " & _
            ") "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If
            ' Sums PRA over transactions that applied any retainer, filtered by InvoiceDate.
            ' dRetUsed drives only the retainer labels and is not part of the UPDATE.
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If dTotUnBilledLabBillAmt <> 0 Then
                dRetUsed = dTotUnBilledLabBillAmt
            End If

            ' Only displayed. The same dRetUsed is subtracted from retainer paid in the next
            ' label.
            lblRetUsed.Text = FormatCurrency(CDec(dRetUsed), Session("Decimal_Places"))

            ' Project retainer available is retainer paid less retainer used. Example: 5,000 -
            ' 1,200 = 3,800. Paid is filtered by PayDate and used by InvoiceDate.
            lblProjRetainerAvl.Text = FormatCurrency(CDec(dSumAmtRetainerPaid) - CDec(dRetUsed), Session("Decimal_Places"))

            'Retainer used YTD
            dRetAmtApplied = 0
            ' Sums InvRetainerAmtApplied for transactions whose payment has PayMethod 'A',
            ' filtered by PayDate. dRetAmtApplied is used only as the amount subtracted in the
            ' gross billed label.
            strSQL = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied " & _
            "FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID " & _
            "WHERE (((TransactionTable.ProjectID)IN(" & strProjID & ") " & _
            ") AND ((Payment.PayMethod)='A') " & _
            "AND ((TransactionTable.InvRetainerAmtApplied)<>0)) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (Payment.PayDate >= '" & strFmtDtFromDate & "' AND Payment.PayDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (Payment.PayDate >= #" & strFmtDtFromDate & "# AND Payment.PayDate <=#" & strFmtDtToDate & "#)"
            End If

            strSQL = strSQL & ";"
            dTotUnBilledLabBillAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")

            If dTotUnBilledLabBillAmt <> 0 Then
                dRetAmtApplied = dTotUnBilledLabBillAmt
            End If

            'Client Retainer Avail
            'Get the Total Retainer Amount in Transaction Table that is balance forward for a client...
            strSQL = "SELECT SUM(Payment.PayAmt) as qResult " & _
                  "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID " & _
                  "WHERE (TransactionTable.ClientID = '" & txtClientAjax.Value.Trim.Replace("'", "''") & "' AND TransactionTable.ProjectID = '{CLIENT RETAINER}') " & _
                  "AND (Payment.PayRetainer=-1) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (Payment.PayDate >= '" & strFmtDtFromDate & "' AND Payment.PayDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (Payment.PayDate >= #" & strFmtDtFromDate & "# AND Payment.PayDate <=#" & strFmtDtToDate & "#)"
            End If

            ' Client retainer paid covers retainer payments booked to the literal '{CLIENT
            ' RETAINER}' project of the client in txtClientAjax. This query and the next ignore
            ' strProjID, so the cumulative checkbox does not change them.
            Dim sngTotalRetPaid As Double = 0

            ' A failure is logged and leaves paid at 0, so the available figure then shows as
            ' minus the used amount.
            Try
                rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                If rsLocalLaborBudget_Reader.Read() Then
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qResult")) Then
                        sngTotalRetPaid = rsLocalLaborBudget_Reader.Item("qResult")
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try

            'Get the Total Retainer Amont in Transaction Table that is used for a client
            strSQL = "SELECT SUM(TransactionTable.CRA) as qResult " & _
                  "From TransactionTable " & _
                  "WHERE (TransactionTable.ClientID = '" & txtClientAjax.Value.Trim.Replace("'", "''") & "') " & _
                  "AND (TransactionTable.InvRetainerAmtApplied <> 0) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            ' Client retainer used is CRA summed over all of the client's transactions that
            ' applied a retainer, across every project, filtered by InvoiceDate.
            Dim sngRetTransAmt As Double = 0
            Try
                rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                If rsLocalLaborBudget_Reader.Read() Then
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qResult")) Then
                        sngRetTransAmt = rsLocalLaborBudget_Reader.Item("qResult")
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try


            ' Computed only from the two client-wide sums. The project-level CRA query that
            ' follows does not feed it.
            Dim sngClientRetainerAvailable As Double 'Holds the value of ClientRetainerAvailable
            'FIRST: Current Client Retainer Amount Paid
            'SECOND: The Retainer Amount that the client has used
            'Current Client Retainer Avail = Client Retainer Paid - Client Retainer Used
            strSQL = "SELECT SUM(TransactionTable.CRA) as qResult " & _
                "From TransactionTable " & _
                "WHERE (TransactionTable.ProjectID)IN(" & strProjID & ") " & _
                " AND (TransactionTable.InvRetainerAmtApplied <> 0) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & " AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            ' The same CRA sum, limited to strProjID. It goes only into the gross billed label.
            Dim sngRetTransAmt2 As Double = 0
            Try
                rsLocalLaborBudget_Reader = gf_ExecuteReader(strSQL, Session("cnGlobal"))
                If rsLocalLaborBudget_Reader.Read() Then
                    If Not IsDBNull(rsLocalLaborBudget_Reader.Item("qResult")) Then
                        sngRetTransAmt2 = rsLocalLaborBudget_Reader.Item("qResult")
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(rsLocalLaborBudget_Reader)
            End Try

            'Then the available retainer amount for a client is:
            sngClientRetainerAvailable = sngTotalRetPaid - sngRetTransAmt

            ' Example: a client retainer paid of 6,000 and used of 2,500 shows 3,500 available.
            lblCliRetainerAvl.Text = FormatCurrency(CDec(sngClientRetainerAvailable), Session("Decimal_Places"))


            ' Example of the derived totals: labour 4,000 + 500 extra = 4,500, expenses 300 + 200
            ' = 500, so ProjectCost = 5,000.
            dTotProjectCost = dSumLaborCost + dSumExtraLaborCost
            ' dTotProjectCost holds labour cost only, normal plus extra. The cost including
            ' expenses is dProjectCost.
            rowAjoin(0)("calc_TotalLaborCostAmt") = CDec(dTotProjectCost)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalLaborCostAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dTotProjectCost), gs_DecimalPlacesForAmounts))

            ' dTotProjectBillAmt likewise holds expense cost, non-reimbursable plus reimbursable,
            ' not a bill amount. It is saved as calc_TotalExpCostAmt.
            dTotProjectBillAmt = dSumNonReimbExpCost + dSumReimbExpCost
            rowAjoin(0)("calc_TotalExpCostAmt") = CDec(dTotProjectBillAmt)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalExpCostAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dTotProjectBillAmt), gs_DecimalPlacesForAmounts))

            dProjectCost = dTotProjectCost + dTotProjectBillAmt
            rowAjoin(0)("ProjectCost") = CDec(dProjectCost)
            strProjTableUpdate = strProjTableUpdate & _
            ",ProjectCost=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dProjectCost), gs_DecimalPlacesForAmounts))

            ' dFee is the full labour bill amount, normal plus extra work, and is the labour part
            ' of earned value.
            dFee = dSumExtraLaborBillAmt + dSumNetLaborBillAmt
            rowAjoin(0)("calc_TotalLaborBillAmt") = CDec(dFee)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalLaborBillAmt=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dFee), gs_DecimalPlacesForAmounts))

            ' Earned value is labour bill amount plus expense bill amount. Example: 7,000 + 500 =
            ' 7,500.
            dEarnedValueTotal = dFee + dSumTicketBillAmt
            ' The saved calc_TotalAmtBillable is this time-and-expense figure, whatever
            ' lblTotAmtBillable ends up showing.
            rowAjoin(0)("calc_TotalAmtBillable") = CDec(dEarnedValueTotal)
            strProjTableUpdate = strProjTableUpdate & _
            ",calc_TotalAmtBillable=" & gf_ConvertNumToUSDecimal(FormatNumber(CDec(dEarnedValueTotal), gs_DecimalPlacesForAmounts))

            ' lblEarnedValue and lblTotalBillable both show the time-and-expense figure.
            ' lblTotAmtBillable also gets it further down but is later replaced by an
            ' invoice-based total.
            lblEarnedValue.Text = FormatCurrency(CDec(dEarnedValueTotal), Session("Decimal_Places"))
            lblTotalBillable.Text = FormatCurrency(CDec(dEarnedValueTotal), Session("Decimal_Places"))

            ' A NULL contract amount leaves the label unchanged, and zero or less shows 0%.
            ' Example: 7,500 / 30,000 gives 25%. FormatNumber with -1 uses the regional default
            ' number of decimals.
            If Not IsDBNull(rowAjoin(0)("ProjectConAmt")) Then
                If rowAjoin(0)("ProjectConAmt") > 0 Then
                    lblEarnedValuePercent.Text = FormatNumber(CDec(dEarnedValueTotal * 100) / rowAjoin(0)("ProjectConAmt"), -1) & "%"
                Else
                    lblEarnedValuePercent.Text = FormatNumber(0D, -1) & "%"
                End If
            End If

            ' Gross billed is invoice total plus client retainer applied to this project's
            ' invoices, less retainer applied through 'A' payments. Example: 10,000 + 500 - 300 =
            ' 10,200.
            lblGrossBilled.Text = FormatCurrency(CDec((dTotAmtBilled + sngRetTransAmt2) - dRetAmtApplied), Session("Decimal_Places"))

            ' Labels use Session("Decimal_Places"), while the saved columns were rounded to
            ' gs_DecimalPlacesForAmounts. A label and its stored column can therefore differ when
            ' the two settings differ.
            lblNetLaborCost.Text = FormatCurrency(CDec(dSumLaborCost), Session("Decimal_Places"))
            lblExtraLaborCost.Text = FormatCurrency(CDec(dSumExtraLaborCost), Session("Decimal_Places"))
            lblTotLbrCostAmt.Text = FormatCurrency(CDec(dTotProjectCost), Session("Decimal_Places"))

            lblNetLaborBillAmt.Text = FormatCurrency(CDec(dSumNetLaborBillAmt), Session("Decimal_Places"))
            lblExtraLaborAmt.Text = FormatCurrency(CDec(dSumExtraLaborBillAmt), Session("Decimal_Places"))
            lblTotLbrBillAmt.Text = FormatCurrency(CDec(dFee), Session("Decimal_Places"))

            lblNonReimbExpCost.Text = FormatCurrency(CDec(dSumNonReimbExpCost), Session("Decimal_Places"))
            lblReimbExpCost.Text = FormatCurrency(CDec(dSumReimbExpCost), Session("Decimal_Places"))
            lblTotExpCostAmt.Text = FormatCurrency(CDec(dTotProjectBillAmt), Session("Decimal_Places"))

            ' Replaced further down by a total rebuilt from the label texts, so only that later
            ' value stays on the page.
            lblTotalCost.Text = FormatCurrency(CDec(dProjectCost), Session("Decimal_Places"))

            lblTotExpBillAmt.Text = FormatCurrency(CDec(dSumTicketBillAmt), Session("Decimal_Places"))

            lblTotAmtBillable.Text = FormatCurrency(CDec(dEarnedValueTotal), Session("Decimal_Places"))
            lblTotAmtBilled.Text = FormatCurrency(CDec(dTotAmtBilled), Session("Decimal_Places"))


            ' Hours use FormatNumber with -1, so their decimals follow the regional default rather
            ' than Decimal_Places.
            LblTotalAHours.Text = FormatNumber(CDec(SumActualHours), -1)
            LblTotalBHours.Text = FormatNumber(CDec(SumLaborHours), -1)

            lblTotAmtPaid.Text = FormatCurrency(CDec(dSumAmtPaid), Session("Decimal_Places"))
            lblRetainerPaid.Text = FormatCurrency(CDec(dSumAmtRetainerPaid), Session("Decimal_Places"))

            ' The result is negative when payments exceed billing.
            lblTotalAmtOwed.Text = FormatCurrency(CDec(dTotAmtBilled) - CDec(dSumAmtPaid), Session("Decimal_Places"))


            ' PayID IS NULL selects the invoice rows of TransactionTable, not the payment rows.
            ' Without a type, gf_ExecuteQueryScalar returns text, and an empty result is read as
            ' 0.
            strSQL = "SELECT SUM(ExtraAmount) FROM TransactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN(" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If
            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            ' CType parses the text in the current culture. Text it cannot read as a number throws
            ' to the outer Catch, which skips the UPDATE.
            sng_extra_services_billed = CType(strTemp, Decimal)

            strSQL = "SELECT SUM(ExtraTaxAmount) FROM TRansactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN(" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If
            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            ' Extra services billed is ExtraAmount plus ExtraTaxAmount, the extra portion together
            ' with its tax. Example: 1,000 + 50 = 1,050.
            sng_extra_services_billed += CType(strTemp, Decimal)

            lblExtraServicesBilled.Text = FormatCurrency(sng_extra_services_billed, Session("Decimal_Places"))

            strSQL = "SELECT SUM(ServiceAmt) FROM TransactionTable "
            strSQL = strSQL & "WHERE (TransactionTable.ProjectID) IN(" & strProjID & ") "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            sng_services_billed = CType(strTemp, Decimal)

            strSQL = "SELECT SUM(ServiceTaxAmt) FROM TransactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN(" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If
            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            ' ServiceAmt and ServiceTaxAmt already include the extra portion, so the extra figure
            ' from 611 is taken out here. That query must therefore run first. Example: 8,000
            ' service + 400 tax - 1,050 extra = 7,350.
            sng_services_billed = sng_services_billed + CType(strTemp, Decimal) - sng_extra_services_billed


            ' The three TriState.True arguments turn on the leading digit, parentheses for
            ' negative values and digit grouping. A negative result therefore shows in parentheses
            ' rather than with a minus sign.
            lblServiceAmtBilledToDt.Text = FormatCurrency(sng_services_billed, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            ' Adds the extra portion back, so this total equals ServiceAmt + ServiceTaxAmt.
            ' Example: 7,350 + 1,050 = 8,400.
            sng_Tot_Proj_Revenue_Adj = sng_services_billed + sng_extra_services_billed
            lblTotalServicesBilled.Text = FormatCurrency(sng_Tot_Proj_Revenue_Adj, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            '   Expenses excluding extra
            strSQL = "SELECT Sum(ELCost*ELUnits) AS qResult " & _
                "From ExpenseLog " & _
                "WHERE (((ExpenseLog.ProjectID) IN(" & strProjID & ")) " & _
                "AND (ELXtra = 0)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If
            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            ' Queried again with the same ELXtra = 0 filter and date range used for
            ' calc_TotNonReimbExpCost, and written to the non-reimbursable label.
            sng_Reimb_Exp_Cost = CType(strTemp, Decimal)
            lblNonReimbExpCost.Text = FormatCurrency(sng_Reimb_Exp_Cost, Session("Decimal_Places"))


            'Extra Expenses - Billable
            strSQL = "SELECT SUM( (ELCost*ELUnits) / (1+(PurchaseTaxRate/100)) ) AS qResult " & _
                "From ExpenseLog " & _
                "WHERE (((ExpenseLog.ProjectID) IN(" & strProjID & ")) " & _
                "AND ((ExpenseLog.ELBillable)=-1) AND (ELXtra = -1)) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If

            ' Each row's cost is brought back to its pre-tax value. Example: a cost of 113 at
            ' PurchaseTaxRate 13 gives 100. A NULL PurchaseTaxRate makes that row NULL, and SUM
            ' leaves it out.
            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            sng_extra_exp_billed = CType(strTemp, Decimal)
            ' Shows the pre-tax extra billable expense. The same value is subtracted from the
            ' expense bill label text just below.
            lblExtraExpBillable.Text = FormatCurrency(sng_extra_exp_billed, Session("Decimal_Places"))

            sng_Total_Exp_Billable = sng_extra_exp_billed + CDec(dSumTicketBillAmt)
            ' Shows the billable ELChgAmt total computed earlier for calc_TotalExpBillAmt.
            lblTotalExpBillable.Text = FormatCurrency(dSumTicketBillAmt, Session("Decimal_Places"))
            ' Parses the text written to this label at 574, so that line must run first. Both
            ' lines use the same culture. Example: 2,000 billable - 1,500 pre-tax cost = 500.
            lblTotExpBillAmt.Text = FormatCurrency(CDbl(lblTotExpBillAmt.Text) - CDbl(sng_extra_exp_billed), Session("Decimal_Places"))


            strSQL = "SELECT SUM(ExtraExpAmount) FROM TransactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN(" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

            If strTemp = "" Then strTemp = "0"
            sng_extra_nonbillable_exp_billed = CType(strTemp, Decimal)

            strSQL = "SELECT SUM(ExtraExpTaxAmount) FROM TransactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN(" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            ' Extra expenses billed is ExtraExpAmount plus ExtraExpTaxAmount from invoice rows.
            ' Example: 600 + 30 = 630.
            sng_extra_nonbillable_exp_billed = sng_extra_nonbillable_exp_billed + CType(strTemp, Decimal)

            lblExtraExpBIlled.Text = FormatCurrency(sng_extra_nonbillable_exp_billed, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            strSQL = "SELECT SUM(ExpAmt) FROM TransactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN(" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            sng_nonbillable_exp_billed = CType(strTemp, Decimal)

            strSQL = "SELECT SUM(ExpTaxAmt) FROM TransactionTable "
            strSQL = strSQL & "WHERE ((TransactionTable.ProjectID) IN (" & strProjID & ")) "
            strSQL = strSQL & "AND (TransactionTable.PayID IS NULL) "


            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= '" & strFmtDtFromDate & "' AND TransactionTable.InvoiceDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TransactionTable.InvoiceDate >= #" & strFmtDtFromDate & "# AND TransactionTable.InvoiceDate <=#" & strFmtDtToDate & "#)"
            End If

            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp = "" Then strTemp = "0"
            ' As with services, ExpAmt plus ExpTaxAmt minus the extra part leaves regular expenses
            ' only, so the extra query must run first. Example: 2,000 + 100 - 630 = 1,470.
            sng_nonbillable_exp_billed = sng_nonbillable_exp_billed + CType(strTemp, Decimal) - sng_extra_nonbillable_exp_billed

            lblExpBilled.Text = FormatCurrency(sng_nonbillable_exp_billed, Session("Decimal_Places"))

            ' Adds the extra part back, giving ExpAmt + ExpTaxAmt. Example: 1,470 + 630 = 2,100.
            sng_Total_Exp_Billed = sng_nonbillable_exp_billed + sng_extra_nonbillable_exp_billed

            ' Shows negatives in parentheses. The same sum is added to services billed for
            ' lblTotAmtBillable next.
            lblExpenseAmtBilledToDt.Text = FormatCurrency(sng_Total_Exp_Billed, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)

            ' Replaces the earned value written to this label at 576. The last assignment wins.
            lblTotAmtBillable.Text = FormatCurrency(sng_Tot_Proj_Revenue_Adj + sng_Total_Exp_Billed, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)

            ' Sums the displayed label texts, not the variables. Each part is already rounded to
            ' Decimal_Places: 123.456 shows as 123.46 and is added as 123.46. lblNonReimbExpCost
            ' holds the value from 661, not from 568.
            lblTotExpCostAmt.Text = FormatCurrency(CDec(lblNonReimbExpCost.Text) + CDec(lblReimbExpCost.Text), Session("Decimal_Places"))
            ' Parses the label text back to Double in the current culture, the same culture
            ' FormatCurrency used to write it. lblTotLbrCostAmt must already hold the labour total
            ' at this point.
            dTotExpCostAmt = CDbl(lblTotExpCostAmt.Text)
            dTotLbrCostAmt = CDbl(lblTotLbrCostAmt.Text)
            ' Example: 4,500.00 labour + 500.00 expense shows 5,000.00.
            lblTotalCost.Text = FormatCurrency(dTotExpCostAmt + dTotLbrCostAmt, Session("Decimal_Places"))


            'Labor Services  UnBilled
            strSQL = "SELECT Sum((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours) AS qResult " & _
            "From TimeEntry " & _
            "WHERE (((TimeEntry.ProjectID) IN(" & strProjID & ")) " & _
            " AND (TEBillStatus IS NULL OR TEBillStatus = 'N' OR TEBillStatus = 'L' ) " & _
            "AND ((TimeEntry.TEXtraWork)<>-1)) AND (TimeEntry.TEBill=-1) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TimeEntry.TEDate >= '" & strFmtDtFromDate & "' AND TimeEntry.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TimeEntry.TEDate >= #" & strFmtDtFromDate & "# AND TimeEntry.TEDate <=#" & strFmtDtToDate & "#)"
            End If

            ' Unbilled means billable rows whose TEBillStatus is NULL, 'N' or 'L'. TEXtraWork<>-1
            ' also takes flag values other than 0, unlike the =0 filter of the billed queries. The
            ' Double result is converted to Decimal on assignment.
            sng_Total_Services_unbilled = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")

            lblServicesUnBilled.Text = FormatCurrency(sng_Total_Services_unbilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            '   Extra Services UnBilled

            strSQL = "SELECT Sum((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours) AS qResult " & _
            "From TimeEntry " & _
            "WHERE (((TimeEntry.ProjectID) IN(" & strProjID & ")) " & _
            " AND (TEBillStatus IS NULL OR TEBillStatus = 'N' OR TEBillStatus = 'L' ) " & _
            "AND ((TimeEntry.TEXtraWork)=-1)) AND (TimeEntry.TEBill=-1) "
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TimeEntry.TEDate >= '" & strFmtDtFromDate & "' AND TimeEntry.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TimeEntry.TEDate >= #" & strFmtDtFromDate & "# AND TimeEntry.TEDate <=#" & strFmtDtToDate & "#)"
            End If

            sng_Extra_Services_UnBilled = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")


            lblExtraServicesUnBilled.Text = FormatCurrency(sng_Extra_Services_UnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            ' Example: 3,000 normal + 400 extra unbilled shows 3,400.
            lblTotalServicesUnBilled.Text = FormatCurrency(CType(sng_Total_Services_unbilled + sng_Extra_Services_UnBilled, Decimal), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)

            'Select Expense UnBilled

            strSQL = "SELECT Sum(ELChgAmt) AS qResult " & _
            "From ExpenseLog " & _
            "WHERE (ExpenseLog.ProjectID IN(" & strProjID & ")) " & _
            "AND (ELBilled IS NULL OR ELBilled = 'N' OR ELBilled = 'L') " & _
            "AND (ELBillable = -1) " & _
            "AND (ELXtra <> -1) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If

            ' Unbilled expenses use ELChgAmt on billable rows whose ELBilled is NULL, 'N' or 'L'.
            ' ELXtra<>-1 here and ELXtra=-1 in the next query split them into regular and extra.
            sng_Expense_UnBilled = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")

            lblExpUnBilled.Text = FormatCurrency(sng_Expense_UnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            strSQL = "SELECT Sum(ELChgAmt) AS qResult " & _
            "From ExpenseLog " & _
            "WHERE (ExpenseLog.ProjectID IN(" & strProjID & ")) " & _
            "AND (ELBilled IS NULL OR ELBilled = 'N' OR ELBilled = 'L') " & _
            "AND (ELBillable = -1) " & _
            "AND (ELXtra = -1) "

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= '" & strFmtDtFromDate & "' AND ExpenseLog.ELDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (ExpenseLog.ELDate >= #" & strFmtDtFromDate & "# AND ExpenseLog.ELDate <=#" & strFmtDtToDate & "#)"
            End If

            sng_Extra_Exp_UnBilled = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")

            lblExtraExpUnBilled.Text = FormatCurrency(sng_Extra_Exp_UnBilled, Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)


            lblTotalExpUnBilled.Text = FormatCurrency(CType(sng_Expense_UnBilled + sng_Extra_Exp_UnBilled, Decimal), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)

            ' The grand unbilled total of the four figures. Example: 3,000 + 400 + 250 + 50 =
            ' 3,700.
            lblTotalUnBilled.Text = FormatCurrency(CType(sng_Total_Services_unbilled + sng_Extra_Services_UnBilled + sng_Expense_UnBilled + sng_Extra_Exp_UnBilled, Decimal), Session("Decimal_Places"), TriState.True, TriState.True, TriState.True)

            'Labor Direct Cost for Entire Project
            If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                ' This branch tests for JET, while the date filters test for SQL. A provider that
                ' is neither gets the CASE form here and #-delimited dates below.
                strSQL = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
            Else
                strSQL = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
            End If
            ' In TimeExpense, 'TE' rows are valued at bill rate and all others at cost rate. The
            ' flag column here is named TExtraWork. The result is shown only and is not saved.
            strSQL = strSQL & "FROM TimeExpense WHERE ProjectID IN(" & strProjID & ") AND TExtraWork=0 "

            ' TimeExpense rows use the same inclusive TEDate bounds as the TimeEntry queries.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = strSQL & "AND (TimeExpense.TEDate >= '" & strFmtDtFromDate & "' AND TimeExpense.TEDate <='" & strFmtDtToDate & "')"
            Else
                strSQL = strSQL & "AND (TimeExpense.TEDate >= #" & strFmtDtFromDate & "# AND TimeExpense.TEDate <=#" & strFmtDtToDate & "#)"
            End If

            Dim decProjectLaborDirectCost As Double
            decProjectLaborDirectCost = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")

            ' Uses gs_DecimalPlacesForAmounts, not Session("Decimal_Places") like the other
            ' labels.
            txtTotalSpent.Text = FormatCurrency(decProjectLaborDirectCost, gs_DecimalPlacesForAmounts, TriState.True, TriState.True, TriState.True)


            ' The WHERE clause names only the selected project, even when strProjID lists child
            ' projects. In cumulative mode the saved calc_ columns of this one project therefore
            ' hold the combined figures of the whole subtree.
            strProjTableUpdate = strProjTableUpdate & " WHERE ProjectID='" & strCPrID.Replace("'", "''") & "';"
            ' Runs the accumulated statement once and sets 17 columns. The unbilled, retainer-used
            ' and invoice-split figures shown on the page are not stored.
            gf_ExecuteQuery(Session("cnGlobal"), strProjTableUpdate)

        Catch ex As Exception
            ' Passes True, where every inner handler passes False. Handling the error here lets
            ' the Finally clean-up run before the Sub returns.
            gp_ExceptionHandler(ex, True, "")
        Finally
            ' Also reached through the Exit Sub at 125, when the reader is still Nothing. It also
            ' runs after the inner blocks have already closed the reader.
            gp_CloseReader(rsLocalLaborBudget_Reader)
            ' These lines reset locals that go out of scope when the Sub returns. Assigning
            ' Nothing to a Double, Short or Integer sets it to 0.
            strCPrID = Nothing
            strSQL = Nothing
            strMsg = Nothing
            dBilledAmtInTRansTable = Nothing
            dSumTicketAmt = Nothing
            sDataValue = Nothing
            sNetLbrBillAmt = Nothing
            strTemp = Nothing
            dSumLaborCost = Nothing
            dSumExtraLaborCost = Nothing
            dTotProjectCost = Nothing
            dSumNetLaborBillAmt = Nothing
            dSumExtraLaborBillAmt = Nothing
            dFee = Nothing
            dSumNonReimbExpCost = Nothing
            dSumReimbExpCost = Nothing
            dTotProjectBillAmt = Nothing
            dProjectCost = Nothing
            dSumTicketBillAmt = Nothing
            dEarnedValueTotal = Nothing
            dSumAmtPaid = Nothing
            dSumAmtRetainerPaid = Nothing
            dTotAmtBilled = Nothing
            SumLaborHours = Nothing
            SumActualHours = Nothing
            dRetUsed = Nothing
            dNetLbrBillAmt = Nothing
            dServiceAmtBilledToDate = Nothing
            dExpAmtBilledToDate = Nothing
            dRetAmtApplied = Nothing
            iNoOfDecimals = Nothing
            oProjRow = Nothing
            iNoOfDecimalsHrs = Nothing
            iNoOfDecimalsAmt = Nothing
            dRollOverAmount = Nothing
            iNumRowsProcessed = Nothing
            iRowCount = Nothing
            oTemp1 = Nothing
            oTemp2 = Nothing
            oTemp3 = Nothing
            oTemp4 = Nothing
            oTemp5 = Nothing
            sProjCostTtlForEVPercent = Nothing

        End Try



    End Sub 'fp_RefreshProjectTotals







#End Region

End Class
