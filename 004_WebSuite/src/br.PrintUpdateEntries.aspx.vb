Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQNetAccounting
Partial Public Class br
    Inherits BasePage

#Region "Code added by developer"


    ''' <summary>
    ''' Two modes share the date handling and the final print call. With pShowUnapprovedMessage set,
    ''' the caller's pReport is printed with the formula from ff_getFilters. Otherwise the fixed
    ''' bill review report is printed with a formula built from gridBR's project IDs. That formula
    ''' is kept in Session and in BQSTable, and only its settings key is handed to
    ''' gp_PrintReportNET.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal pReport As String = "", Optional ByVal pShowUnapprovedMessage As Boolean = False)
        Dim lf_SelFormula As String = ""
        Dim as_DateFrom As String = txtDateFrom.Text
        Dim as_DateTo As String = txtDateTo.Text
        Dim ai_Numfields As Short = 2
        ' With an upper bound of 2 each array has three slots, but only indices 0 and 1 are
        ' filled; that matches the literal field count 2 passed to gp_PrintReportNET.
        Dim as_FieldNames(2) As String
        Dim as_TextFields(2) As String
        Dim ls_PeriodFrom As String = ""
        Dim ls_PeriodTo As String = ""
        Dim ls_Report As String = ""
        Dim ls_SelFormulaFieldName As String = "{?PARAM"
        Dim ls_SelFormulaFieldValue As String = ""
        Dim ls_ReportName As String = ""

        If pShowUnapprovedMessage Then
            ls_ReportName = pReport
        Else
            ls_ReportName = "Billing\bill review details.rpl"
        End If

        ls_PeriodFrom = "Date(" & Format(CDate(as_DateFrom) & Chr(0), "yyyy,MM,dd") & ")" & Chr(0)
        ' This assignment is the one that takes effect, giving text of the form Date(yyyy,MM,dd)
        ' with zero-padded month and day, so day 5 of month 3 becomes Date(yyyy,03,05). CDate runs
        ' before the Try, so a date box that cannot be parsed raises out of this method.
        ls_PeriodFrom = "Date(" & Format(CDate(as_DateFrom), "yyyy,MM,dd") & ")"
        ' The names periodfrom and periodto pair with the {@periodfrom} and {@periodto} references
        ' that both formula builders compare TEDate against.
        as_FieldNames(0) = "periodfrom"
        as_TextFields(0) = ls_PeriodFrom

        ls_PeriodTo = "Date(" & Format(CDate(as_DateTo) & Chr(0), "yyyy,MM,dd") & ")" & Chr(0)
        ls_PeriodTo = "Date(" & Format(CDate(as_DateTo), "yyyy,MM,dd") & ")"
        as_FieldNames(1) = "periodto"
        as_TextFields(1) = ls_PeriodTo

        If ls_ReportName <> "" Then
            Dim li_RowIdx As Integer
            Dim li_Index As Integer
            If pShowUnapprovedMessage Then
            Else
                ' With exactly one grid row, that row's project ID (cell 2) is used whether or not
                ' its chkBill box is ticked.
                If gridBR.Rows.Count = 1 Then
                    If lf_SelFormula = "" Then
                        lf_SelFormula = "({Project.ProjectID}='" & ff_FormulaText(gridBR.Rows(0).Cells(2).Text) & "')"
                    Else
                        lf_SelFormula = lf_SelFormula & " OR ({Project.ProjectID}='" & ff_FormulaText(gridBR.Rows(0).Cells(2).Text) & "')"
                    End If
                Else
                    ' With several rows, each row whose chkBill box exists and is ticked adds an
                    ' OR term. Rows without the checkbox are skipped.
                    Dim lb_Checked As Boolean = False
                    For li_RowIdx = 0 To gridBR.Rows.Count - 1
                        If Not CType(gridBR.Rows(li_RowIdx).FindControl("chkBill"), CheckBox) Is Nothing Then
                            If CType(gridBR.Rows(li_RowIdx).FindControl("chkBill"), CheckBox).Checked Then
                                lb_Checked = True
                                If lf_SelFormula = "" Then
                                    lf_SelFormula = "({Project.ProjectID}='" & ff_FormulaText(gridBR.Rows(li_RowIdx).Cells(2).Text) & "')"
                                Else
                                    lf_SelFormula = lf_SelFormula & " OR ({Project.ProjectID}='" & ff_FormulaText(gridBR.Rows(li_RowIdx).Cells(2).Text) & "')"
                                End If
                            End If
                        End If

                    Next
                    ' If nothing was ticked, every row is included, so three unticked rows A, B
                    ' and C give ({Project.ProjectID}='A') OR ({Project.ProjectID}='B') OR
                    ' ({Project.ProjectID}='C'). With zero rows neither loop runs and the formula
                    ' stays empty.
                    If Not lb_Checked And gridBR.Rows.Count > 1 Then
                        For li_Index = 0 To gridBR.Rows.Count - 1
                            If lf_SelFormula = "" Then
                                lf_SelFormula = "({Project.ProjectID}='" & ff_FormulaText(gridBR.Rows(li_Index).Cells(2).Text) & "')"
                            Else
                                lf_SelFormula = lf_SelFormula & " OR ({Project.ProjectID}='" & ff_FormulaText(gridBR.Rows(li_Index).Cells(2).Text) & "')"
                            End If
                        Next
                    End If
                End If
                ' The project terms are parenthesised so the OR chain binds before the AND. The
                ' appended conditional admits records with a TimeExpense project only if they are
                ' at status L, carry this session's BRID and fall inside the period, or if the
                ' project's contract type is one of the Recurring kinds. Records with no
                ' TimeExpense project pass through the else true branch.
                If lf_SelFormula <> "" Then
                    lf_SelFormula = "(" & lf_SelFormula & ")"
                    lf_SelFormula = lf_SelFormula & " AND (if not isnull({TimeExpense.ProjectID}) then ({TimeExpense.TEBillStatus} = 'L' "
                Else
                    lf_SelFormula = lf_SelFormula & "(if not isnull({TimeExpense.ProjectID}) then ({TimeExpense.TEBillStatus} = 'L' "
                End If
                ' The BRID tested here is the session GUID that fp_UpdateTimeEntries and
                ' fp_UpdateExpenseEntries write onto entries they leave at status L, so only
                ' entries prepared in this session match.
                lf_SelFormula = lf_SelFormula & "  AND {TimeExpense.BRID} = '{" & Session("BR_SessionGUID").ToString & "}'"
                lf_SelFormula = lf_SelFormula & " AND {TimeExpense.TEDate}>={@periodfrom} "
                lf_SelFormula = lf_SelFormula & " AND {TimeExpense.TEDate}<={@periodto}) "
                lf_SelFormula = lf_SelFormula & " OR {Project.ProjectConType} = 'Recurring' OR {Project.ProjectConType} = 'Recurring With Cap' OR {Project.ProjectConType} = 'Recurring + Expense' OR {Project.ProjectConType} = 'Recurring + Hourly' else true )"
                If lf_SelFormula <> "" Then Session("ls_SelFormula") = lf_SelFormula

            End If
            ' The unapproved mode takes its formula from the view-by filters and does not store it
            ' in Session or BQSTable.
            If pShowUnapprovedMessage Then
                lf_SelFormula = ff_getFilters()
            Else
                ' Each saved formula gets a key BR_SELFOR_<user>_<n>. The highest existing key for
                ' the user is read, and its last character plus one becomes n; for example, a last
                ' key ending in _3 yields _4.
                Dim ls_SQL As String
                'Save the sel formula
                If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                    ls_SQL = "SELECT TOP 1 ParamName FROM BQSTable WHERE ParamName LIKE 'BR_SELFOR_" & Replace(CStr(Session("gs_UserID")), "'", "''") & "_%' ORDER BY ParamName DESC"
                Else
                    ls_SQL = "SELECT TOP 1 ParamName FROM BQSTable WHERE ParamName LIKE 'BR_SELFOR_" & Replace(CStr(Session("gs_UserID")), "'", "''") & "_%' ORDER BY ParamName DESC"
                End If

                ls_SQL = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
                ' No earlier key, or a non-digit final character, restarts numbering at 1; the
                ' integer is converted implicitly to the string "1".
                If ls_SQL = String.Empty Then
                    ls_SQL = 1
                Else
                    ls_SQL = ls_SQL.Substring(ls_SQL.Length - 1)
                    If IsNumeric(ls_SQL) Then
                        ls_SQL = Val(ls_SQL) + 1
                    Else
                        ls_SQL = 1
                    End If
                End If
                ls_SQL = "BR_SELFOR_" & Session("gs_UserID") & "_" & ls_SQL
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, lf_SelFormula, False, "")
                ' From here the formula variable holds the settings key name rather than the
                ' formula text, and that key is what the print call receives.
                lf_SelFormula = ls_SQL
            End If
            ' Only path building and printing are inside the Try; an error in the settings query
            ' or write reaches the caller instead of gp_ExceptionHandler.
            Try

                ls_Report = Session("ReportsPath") & "\" & ls_ReportName

                gp_PrintReportNET("PV", ls_Report, lf_SelFormula, 2, as_FieldNames, as_TextFields, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")

            End Try
        End If

    End Sub
    ''' <summary>
    ''' The formula is chosen by the View By text, which matches either the built-in label or the
    ''' session's custom label. Every branch keeps only entries with TEPosted=0 inside the period.
    ''' The Client and Project branches also add an inclusive ID range. That range compares text, so
    ''' a range from A1 to A2 also takes in A10.
    ''' </summary>
    Private Function ff_getFilters() As String
        Dim ls_ViewBy As String = cmbViewBy.SelectedItem.Text
        If ls_ViewBy = "Client" OrElse ls_ViewBy = Session("Client_CustomLabel") Then
            Return "{TimeExpense.TEPosted}=0 AND ({Project.ClientID} >='" & ff_FormulaText(txtIDFrom.Text.Trim()) & "' and {Project.ClientID} <='" & ff_FormulaText(txtIDTo.Text.Trim()) & "') AND {TimeExpense.TEDate}>={@periodfrom} AND {TimeExpense.TEDate}<={@periodto} "
        ElseIf ls_ViewBy = "Project" OrElse ls_ViewBy = Session("gs_Project_CusLabels_0") Then
            Return "{TimeExpense.TEPosted}=0 AND ({TimeExpense.ProjectID} >='" & ff_FormulaText(txtIDFrom.Text.Trim()) & "' and {TimeExpense.ProjectID} <='" & ff_FormulaText(txtIDTo.Text.Trim()) & "') AND {TimeExpense.TEDate}>={@periodfrom} AND {TimeExpense.TEDate}<={@periodto} "
        Else
            Return "{TimeExpense.TEPosted}=0 AND {TimeExpense.TEDate}>={@periodfrom} AND {TimeExpense.TEDate}<={@periodto} "
        End If
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted formula literal, e.g. A'B becomes
    ''' A''B; Nothing returns an empty string.
    ''' </summary>
    Private Function ff_FormulaText(ByVal pValue As String) As String
        If pValue Is Nothing Then Return String.Empty
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Fills the date boxes for the project in the ID query-string value. The To date is always the
    ''' ScheduledDate query-string value. The From date is 1970-01-01 when the project has no unpaid
    ''' invoice dated before now. Otherwise it is the earlier of that last invoice date and the
    ''' earliest matching time entry date.
    ''' </summary>
    Private Sub fp_SetDateForAutoBilling()
        Dim ls_SQLQuery As String
        Dim ls_MaxLastInvoiceDate As String
        Dim ls_MinTEDate As String
        Dim ls_FromDate As String

        'Get MAX(InvoiceDate) from TransactionTable
        '----------------------------------------------
        ls_SQLQuery = "SELECT MAX(InvoiceDate) From TransactionTable WHERE "
        ls_SQLQuery = ls_SQLQuery & "(PayID IS NULL) and (ProjectID = '" & gf_CleanString(Request.QueryString("ID")) & "') "
        ' Date literals are written with quotes for the SQL provider and with # delimiters
        ' otherwise, which is the Access/Jet date syntax.
        If Session("gs_DataProvider").ToUpper = "SQL" Then
            ls_SQLQuery = ls_SQLQuery & "AND (InvoiceDate < '" & MakeUSDATE(Now(), False) & "');"

        Else
            ls_SQLQuery = ls_SQLQuery & "AND (InvoiceDate < #" & MakeUSDATE(Now(), False) & "#);"

        End If

        ls_MaxLastInvoiceDate = gf_ExecuteQueryScalar(ls_SQLQuery, Session("CnGlobal"))

        'If there is no max last Invoice date in transaction table then
        'set FROM date as (01-01-1970) and To date as Scheduled date 
        '------------------------------------------------------------
        If ls_MaxLastInvoiceDate = "" Then
            txtDateFrom.Text = gf_ConvertDateToString("1", "1", "1970")
            txtDateTo.Text = Request.QueryString("ScheduledDate")

        Else
            'Get Min(TEDate) from TimeExpense
            '--------------------------------
            ls_SQLQuery = "SELECT MIN(TEDate) FROM TimeExpense WHERE "
            ' Time entries count here whether TEPosted is -1 or 0, provided their bill status is
            ' null or N.
            ls_SQLQuery = ls_SQLQuery & "(TEPosted = -1 OR TEPosted = 0) "
            ls_SQLQuery = ls_SQLQuery & "AND (TEBillStatus IS NULL OR TEBillStatus = 'N') "
            ls_SQLQuery = ls_SQLQuery & "AND (ProjectID = '" & gf_CleanString(Request.QueryString("ID")) & "') "


            ls_MinTEDate = gf_ExecuteQueryScalar(ls_SQLQuery, Session("CnGlobal"))
            If ls_MinTEDate = "" Then
                ls_FromDate = ls_MaxLastInvoiceDate

            Else
                'Compare Max LastInvoiceDate from TransactionTable 
                'and Min TEDate from TimeExpense and assign min date to
                'From date .and Scheduled date to To date
                '---------------------------------------------------------------
                If CDate(ls_MinTEDate) > CDate(ls_MaxLastInvoiceDate) Then
                    ls_FromDate = ls_MaxLastInvoiceDate
                Else
                    ls_FromDate = ls_MinTEDate
                End If
            End If


            ' Converting with CDate and back through CStr rewrites the From date in the server
            ' culture's date format.
            txtDateFrom.Text = CStr(CDate(ls_FromDate))
            txtDateTo.Text = Request.QueryString("ScheduledDate")

        End If


    End Sub
    ''' <summary>
    ''' For each row of gridTEDetails, the TimeEntry record keyed by the TEID in cell 12 is
    ''' reloaded. The row's checkbox and textbox values are applied to it and it is saved. The same
    ''' values are mirrored into the matching row of the TimeDetails table in ViewState, so the
    ''' page's data reflects the edits.
    ''' </summary>
    Private Sub fp_UpdateTimeEntries()

        Dim ldt_Billing As DataTable = ViewState("TimeDetails")
        Dim li_Index As Integer
        Dim lstr_Selectclause As New System.Text.StringBuilder
        Dim la_TimeEntry As OleDbDataAdapter = Nothing
        Dim la_TimeEntryCommand As OleDbCommandBuilder = Nothing
        Dim ls_TEID As String
        Dim ldr_TemplateRow() As DataRow
        Dim ldt_TimeEntry As DataTable
        Dim lb_ExcludeTEFromBilling As Boolean
        Dim lb_MarkAsTEBilled As Boolean
        Dim lb_MakeTEBillable As Boolean
        Try
            ' The WHERE 1=2 query returns no rows, only the schema the command builder needs to
            ' generate the UPDATE. OverwriteChanges makes that UPDATE match on the primary key
            ' alone, so it overwrites the row whatever its current values.
            lstr_Selectclause.Append("SELECT * FROM TimeEntry WHERE 1=2;")
            la_TimeEntry = New OleDbDataAdapter(lstr_Selectclause.ToString, CType(Session("cnGlobal"), OleDbConnection))
            la_TimeEntryCommand = New OleDbCommandBuilder(la_TimeEntry)
            la_TimeEntryCommand.ConflictOption = ConflictOption.OverwriteChanges
            For li_Index = 0 To gridTEDetails.Rows.Count - 1
                ls_TEID = gridTEDetails.Rows(li_Index).Cells(12).Text
                lstr_Selectclause.Clear()
                lstr_Selectclause.Append("SELECT * FROM TimeEntry WHERE TEID='" & ls_TEID.Replace("'", "''") & "';")
                ldr_TemplateRow = CType(ViewState("TimeDetails"), DataTable).Select("TEID='" & ls_TEID & "'")
                ldt_TimeEntry = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lstr_Selectclause.ToString, True)
                ' The grid index is passed plus one because ff_GetTemplateCellValue adds two more
                ' to build the control suffix; grid row 0 maps to ctl03.
                lb_ExcludeTEFromBilling = CBool(ff_GetTemplateCellValue(li_Index + 1, "chkExclude", False))
                lb_MarkAsTEBilled = CBool(ff_GetTemplateCellValue(li_Index + 1, "chkMarkBilled", False))
                lb_MakeTEBillable = CBool(ff_GetTemplateCellValue(li_Index + 1, "chkBillable", False))

                ldt_TimeEntry.Rows(0).BeginEdit()
                ' Exclude takes priority over Mark Billed. An excluded entry is set to N with its
                ' BRID cleared, a Mark Billed entry is set to P with its BRID left as it was, and
                ' any other entry is set to L and tagged with this session's GUID.
                If lb_ExcludeTEFromBilling Then
                    ldt_TimeEntry.Rows(0).Item("TEBillStatus") = "N"
                    ldt_TimeEntry.Rows(0).Item("BRID") = DBNull.Value
                    ldr_TemplateRow(0).Item("TEBillStatus") = "N"

                Else
                    If lb_MarkAsTEBilled Then
                        ldt_TimeEntry.Rows(0).Item("TEBillStatus") = "P"
                        ldr_TemplateRow(0).Item("TEBillStatus") = "P"
                    Else
                        ldt_TimeEntry.Rows(0).Item("TEBillStatus") = "L"
                        ldt_TimeEntry.Rows(0).Item("BRID") = Session("BR_SessionGUID").ToString
                        ldr_TemplateRow(0).Item("TEBillStatus") = "L"
                    End If
                End If
                ' Billable is stored as -1 for true and 0 for false, in both the database row and
                ' the ViewState copy.
                If lb_MakeTEBillable Then
                    ldt_TimeEntry.Rows(0).Item("TEBill") = -1
                    ldr_TemplateRow(0).Item("Billable") = -1
                Else
                    ldt_TimeEntry.Rows(0).Item("TEBill") = 0
                    ldr_TemplateRow(0).Item("Billable") = 0
                End If
                ' A missing textbox yields "0" and so 0. Text that CDbl cannot parse throws,
                ' sending control to the handler and skipping the remaining rows.
                ldt_TimeEntry.Rows(0).Item("TEHours") = CDbl(ff_GetTemplateCellValue(li_Index + 1, "txtTEHours", True))
                ldt_TimeEntry.Rows(0).Item("TEBillRate") = CDbl(ff_GetTemplateCellValue(li_Index + 1, "txtBillRate", True))

                ldr_TemplateRow(0).Item("TEHours") = ldt_TimeEntry.Rows(0).Item("TEHours")
                ldr_TemplateRow(0).Item("TEBillRate") = ldt_TimeEntry.Rows(0).Item("TEBillRate")

                ldt_TimeEntry.Rows(0).Item("TEMemo") = ff_GetTemplateCellValue(li_Index + 1, "TextMemo", True)
                ' Appending an empty string makes a DBNull memo compare as empty, so the
                ' memo-exists flag is 0 for a blank or null memo and -1 otherwise.
                If ldt_TimeEntry.Rows(0).Item("TEMemo") & "" = "" Then
                    ldt_TimeEntry.Rows(0).Item("TEMemoExists") = 0
                Else
                    ldt_TimeEntry.Rows(0).Item("TEMemoExists") = -1
                End If
                ldt_TimeEntry.Rows(0).EndEdit()
                ' Each entry is saved by its own Update call, so when a later row fails the
                ' earlier rows stay saved.
                la_TimeEntry.Update(ldt_TimeEntry)

            Next

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            ldt_Billing.Dispose()
            la_TimeEntry.Dispose()
            la_TimeEntryCommand.Dispose()
            lstr_Selectclause = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Follows the same per-row pattern as fp_UpdateTimeEntries, but for ExpenseLog records keyed
    ''' by the ID in cell 12. The matching row of the ExpenseDetails table in ViewState is found
    ''' through its TEID column. Beyond the status and billable flags, units, cost and markup come
    ''' from the textboxes. The charge amount and the foreign cost are recomputed before each record
    ''' is saved.
    ''' </summary>
    Private Sub fp_UpdateExpenseEntries()
        Dim ldt_Billing As DataTable = ViewState("ExpenseDetails")
        Dim li_Index As Integer
        Dim lstr_Selectclause As New System.Text.StringBuilder
        Dim la_ExpenseLog As OleDbDataAdapter = Nothing
        Dim la_ExpenseLogCommand As OleDbCommandBuilder = Nothing
        Dim ls_ELID As String
        Dim ldr_TemplateRow() As DataRow
        Dim ldt_ExpenseLog As DataTable
        Dim lb_ExcludeELFromBilling As Boolean
        Dim lb_MarkAsELBilled As Boolean
        Dim ldec_ELCost, ldec_ELMarkup, ldec_PurchaseTaxRate, ldec_ELTax1Rate, _
        ldec_ELTax2Rate, ldec_ELTax3Rate, lsdec_ELUnits As Decimal

        Try
            lstr_Selectclause.Append("SELECT * FROM ExpenseLog WHERE 1=2;")
            la_ExpenseLog = New OleDbDataAdapter(lstr_Selectclause.ToString, CType(Session("cnGlobal"), OleDbConnection))
            la_ExpenseLogCommand = New OleDbCommandBuilder(la_ExpenseLog)
            la_ExpenseLogCommand.ConflictOption = ConflictOption.OverwriteChanges
            For li_Index = 0 To gridTEDetails.Rows.Count - 1
                ls_ELID = gridTEDetails.Rows(li_Index).Cells(12).Text
                lstr_Selectclause.Clear()
                lstr_Selectclause.Append("SELECT * FROM ExpenseLog WHERE ELID='" & ls_ELID.Replace("'", "''") & "';")

                'Get BR result set
                '------------------
                ldt_ExpenseLog = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lstr_Selectclause.ToString, True)
                ldr_TemplateRow = CType(ViewState("ExpenseDetails"), DataTable).Select("TEID='" & ls_ELID & "'")
                'Get BR selected values from template
                lb_ExcludeELFromBilling = CBool(ff_GetTemplateCellValue(li_Index + 1, "chkExclude", False))
                lb_MarkAsELBilled = CBool(ff_GetTemplateCellValue(li_Index + 1, "chkMarkBilled", False))

                ldt_ExpenseLog.Rows(0).BeginEdit()
                If lb_ExcludeELFromBilling Then
                    ' The status letters and BRID handling match the time-entry path, but they are
                    ' written to ELBilled, while the ViewState copy still uses TEBillStatus.
                    ldt_ExpenseLog.Rows(0).Item("ELBilled") = "N"
                    ldt_ExpenseLog.Rows(0).Item("BRID") = DBNull.Value
                    ldr_TemplateRow(0).Item("TEBillStatus") = "N"
                Else
                    If lb_MarkAsELBilled Then
                        ldt_ExpenseLog.Rows(0).Item("ELBilled") = "P"
                        ldr_TemplateRow(0).Item("TEBillStatus") = "P"
                    Else
                        ldt_ExpenseLog.Rows(0).Item("ELBilled") = "L"
                        ldt_ExpenseLog.Rows(0).Item("BRID") = Session("BR_SessionGUID").ToString
                        ldr_TemplateRow(0).Item("TEBillStatus") = "L"
                    End If
                End If
                If CBool(ff_GetTemplateCellValue(li_Index + 1, "chkBillable", False)) Then
                    ldt_ExpenseLog.Rows(0).Item("ELBillable") = -1
                    ldr_TemplateRow(0).Item("Billable") = -1
                Else
                    ldt_ExpenseLog.Rows(0).Item("ELBillable") = 0
                    ldr_TemplateRow(0).Item("Billable") = 0
                End If

                ' Each value is rounded to its configured decimal places by formatting and then
                ' parsed back, so units of 2.3456 with two unit decimals are stored as 2.35.
                ldt_ExpenseLog.Rows(0).Item("ELUnits") = CDbl(FormatNumber(ff_GetTemplateCellValue(li_Index + 1, "txtTEHours", True), gs_DecimalPlacesForUnits))
                ldt_ExpenseLog.Rows(0).Item("ELCost") = CDec(FormatCurrency(ff_GetTemplateCellValue(li_Index + 1, "txtCostRate", True), gs_DecimalPlacesForRates))
                ldt_ExpenseLog.Rows(0).Item("ELMarkup") = CDbl(FormatNumber(ff_GetTemplateCellValue(li_Index + 1, "txtBillRate", True), gs_DecimalPlacesForAmounts))
                ' The ViewState row takes the stored, rounded values, so the grid shows what was
                ' saved rather than what was typed.
                ldr_TemplateRow(0).Item("TECostRate") = ldt_ExpenseLog.Rows(0).Item("ELCost")
                ldr_TemplateRow(0).Item("TEHours") = ldt_ExpenseLog.Rows(0).Item("ELUnits")
                ldr_TemplateRow(0).Item("TEBillRate") = ldt_ExpenseLog.Rows(0).Item("ELMarkup")
                ' Each rate feeding the charge calculation is read only when the column is
                ' non-empty; a DBNull becomes an empty string and is skipped.
                If ldt_ExpenseLog.Rows(0).Item("PurchaseTaxRate") & "" <> "" Then
                    ldec_PurchaseTaxRate = CDec(ldt_ExpenseLog.Rows(0).Item("PurchaseTaxRate"))

                End If
                If ldt_ExpenseLog.Rows(0).Item("ELUnits").ToString <> "" Then
                    lsdec_ELUnits = CDec(ldt_ExpenseLog.Rows(0).Item("ELUnits"))

                End If
                If ldt_ExpenseLog.Rows(0).Item("ELCost").ToString <> "" Then
                    ldec_ELCost = CDec(ldt_ExpenseLog.Rows(0).Item("ELCost"))

                End If
                If ldt_ExpenseLog.Rows(0).Item("ELMarkup").ToString <> "" Then
                    ldec_ELMarkup = CDec(ldt_ExpenseLog.Rows(0).Item("ELMarkup"))

                End If
                ldt_ExpenseLog.Rows(0).Item("ELMemo") = ff_GetTemplateCellValue(li_Index + 1, "TextMemo", True)

                If ldt_ExpenseLog.Rows(0).Item("ELMemo") & "" = "" Then
                    ldt_ExpenseLog.Rows(0).Item("ELMemoFlag") = 0

                Else
                    ldt_ExpenseLog.Rows(0).Item("ELMemoFlag") = -1
                End If
                If ldt_ExpenseLog.Rows(0).Item("ELTax1").ToString <> "" Then
                    ldec_ELTax1Rate = CDec(ldt_ExpenseLog.Rows(0).Item("ELTax1"))

                End If
                If ldt_ExpenseLog.Rows(0).Item("ELTax2").ToString <> "" Then
                    ldec_ELTax2Rate = CDec(ldt_ExpenseLog.Rows(0).Item("ELTax2"))
                End If
                If ldt_ExpenseLog.Rows(0).Item("ELTax3").ToString <> "" Then
                    ldec_ELTax3Rate = CDec(ldt_ExpenseLog.Rows(0).Item("ELTax3"))
                End If

                ' ELChgAmt is recomputed from cost, units, the three tax rates, markup and the
                ' purchase tax rate, so edits to units, cost or markup change the charge.
                ldt_ExpenseLog.Rows(0).Item("ELChgAmt") = CDec(fp_GetELChargeAmount(ldec_ELCost, lsdec_ELUnits, _
                ldec_ELTax1Rate, ldec_ELTax2Rate, ldec_ELTax3Rate, ldec_ELMarkup, ldec_PurchaseTaxRate, False))

                ' The foreign cost is the record's CurrencyMultiplier times the newly saved
                ' ELCost.
                ldt_ExpenseLog.Rows(0).Item("ELCostForeign") = ldt_ExpenseLog.Rows(0).Item("CurrencyMultiplier") * ldt_ExpenseLog.Rows(0).Item("ELCost")

                ldt_ExpenseLog.Rows(0).EndEdit()
                la_ExpenseLog.Update(ldt_ExpenseLog)
            Next
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            ldt_Billing.Dispose()
            la_ExpenseLog.Dispose()
            la_ExpenseLogCommand.Dispose()
            lstr_Selectclause = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Finds a control in gridTEDetails by its generated unique ID,
    ''' gridTEDetails$ctlNN$controlName. NN is rowID + 2 padded to two digits: rowID 1 gives ctl03,
    ''' 7 gives ctl09 and 8 gives ctl10. A found checkbox yields a Boolean and a found textbox
    ''' yields its text. A missing control yields the string "0", which CBool reads as False and
    ''' CDbl as 0. An exception yields Nothing after being passed to the handler.
    ''' </summary>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, Optional ByVal IsTextBox As Boolean = False) As Object
        Try
            Dim CellValue As Object = "0"
            Dim RowSuffix As String
            If rowID <= 7 Then
                RowSuffix = "0" & CStr(rowID + 2)
            Else
                RowSuffix = CStr(rowID + 2)
            End If

            If Not IsTextBox Then
                Dim Chk As CheckBox = FindControl("gridTEDetails$ctl" & RowSuffix & "$" & controlName)
                If Not Chk Is Nothing Then
                    CellValue = Chk.Checked
                End If
            Else
                Dim Txt As TextBox = FindControl("gridTEDetails$ctl" & RowSuffix & "$" & controlName)
                If Not Txt Is Nothing Then
                    CellValue = Txt.Text
                End If
            End If

            Return CellValue

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return Nothing

        End Try
    End Function
#End Region
End Class
