' Rebuilds the expense log grid for the chosen employee or project and period. It assembles the
' SQL from pieces kept in session state, counts the matching rows for custom paging, fetches one
' page and refreshes the totals panel. The WHERE text is stored in Session("EL_Where") and reused
' by the count query and every totals query, so they all apply the grid's filters. One-shot
' session values such as ShowSubmitted, ApprovedBy, ShowOnlyEmployee and SelectSubmittedFilter are
' read and then cleared here. A query-string mode lists one invoice's expense entries, using an
' explicit date range and invoice number in place of the period filter.
Imports System.Data
Imports System.Data.OleDb

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Hosting


Partial Public Class EL1
    Inherits BasePage

    
    
    ''' <summary>
    ''' PageNumber serves as both the grid's page index and the page passed to the data fetch; the
    ''' default 0 shows the first page.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0)
        Dim strDateFilterFrom As String
        Dim strDateFilter As String
        Dim strItemID As String

        Dim rowIndex As Integer
        Dim strTotCostBillQuery As String
        Dim strTotUnitsQuery As String
        Dim strTotBillableUnitsQuery As String

        Dim strProjID As String

        Dim StrELDateFrom As String
        Dim StrELDateTo As String
        Dim toDate As String
        Dim strInvNum As String


        Dim strTotBill As String
        Dim strTotBillQuery As String

        Dim strTotNonBill As String

        Dim strTotCostAmt As String
        Dim strTotCostQuery As String

        Dim dtEL_Subm As DataTable

        ' An empty or unparseable period date is replaced by today, so the CDate call on this
        ' field further down cannot fail.
        If Me.periodIncludingDate.Text.Trim = "" OrElse Not IsDate(Me.periodIncludingDate.Text.Trim) Then
            Me.periodIncludingDate.Text = Today
            mdlGProc.gf_ConvertDateToString(Today.Day, Today.Month, Today.Year)
        End If
        fp_SaveDisplaySettings()
        txtBufferState.Value = "0"


        ' In New view mode nothing is loaded, although the display settings above have already
        ' been saved.
        If Session("ViewMode") = "New" Then
            Exit Sub
        End If

        ' Without the invoice-details query string, and unless the page was reached from
        ' InvoiceDetails.aspx, an empty employee/project box leaves nothing to list, so the grid
        ' and totals are hidden and the message is shown.
        If Request.QueryString("ShowExpenseEntryDetails") Is Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") = "" Then
            If Me.Page.Request.UrlReferrer IsNot Nothing AndAlso Me.Page.Request.UrlReferrer.ToString().Contains("InvoiceDetails.aspx") Then
            Else
                If txtEmpProj.Text = String.Empty Then
                    gridEL.Visible = False
                    gridEL.Style.Add("display", "none")
                    gridEL.Style.Add("top", "640px")
                    txtMsg.Style.Add("display", "block")
                    pnlTotal.Style("visibility") = "hidden"
                    pnlTotal.Style("display") = "none"
                    chkShowTotals.Checked = False
                    Exit Sub
                End If
            End If
        End If


        If PageNumber = 0 Then
            gridEL.CurrentPageIndex = 0
        Else
            gridEL.CurrentPageIndex = PageNumber
        End If

        ' The rows dropdown must hold an integer; the same value is passed again as the page size
        ' when the page of data is fetched.
        gridEL.PageSize = CInt(ddRows.SelectedValue)

        strItemID = txtEmpProj.Text

        ' Set selected employee ID into a session variable
        Session("ItemID") = strItemID

        ' The returned condition is appended after an AND, so it must be a complete SQL predicate
        ' for the period that contains the chosen date.
        strDateFilter = GetDateFilter(strItemID, CDate(Me.periodIncludingDate.Text), False, strDateFilterFrom, toDate)

        ' View-by indexes 0 and 2 filter on the employee and show column 4; any other index
        ' filters on the project and shows column 5. Single quotes are doubled so the ID stays
        ' inside its SQL string literal.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            Session("EL_Where") = " WHERE ExpenseLog.EmployeeID = '" & Replace(strItemID, "'", "''") & "' AND " & strDateFilter & " "
            gridEL.Columns(4).Visible = True
            gridEL.Columns(5).Visible = False
            fp_GetCurrentIDs()
        Else
            ' Invoice-details mode takes the project, the date range and the invoice number from
            ' the query string and does not use the period filter built above.
            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                strProjID = ""
                StrELDateFrom = ""
                StrELDateTo = ""
                strInvNum = ""
                strProjID = Server.UrlDecode(Request.QueryString("ShowExpenseEntryDetails"))

                Session("ItemID") = strProjID

                ' CDate raises an error if DateFrom or DateTo is missing or not a date; MakeUSDATE
                ' produces the text placed between the date delimiters below.
                StrELDateFrom = mdlGProc.MakeUSDATE(CDate(Request.QueryString("DateFrom")), False)
                StrELDateTo = mdlGProc.MakeUSDATE(CDate(Request.QueryString("DateTo")), False)

                strInvNum = Request.QueryString("InvoiceNo")

                txtEmpProj.Text = strProjID

                gridEL.Columns(4).Visible = False
                gridEL.Columns(5).Visible = True

                fp_GetCurrentIDs()


                Session("EL_Select") = ff_GetSelectQueryPart("EXPENSEDETAILS")
                Session("EL_Where") = " WHERE ExpenseLog.ProjectID = '" & Replace(strProjID, "'", "''") & "'"

                ' SQL Server receives the dates in quotes; any other provider gets #date#
                ' delimiters.
                Select Case Session("gs_DataProvider").ToUpper
                    Case "SQL"
                        Session("EL_Where") += " AND ExpenseLog.ELDate BETWEEN '" & StrELDateFrom & "' AND "
                        Session("EL_Where") += "'" & StrELDateTo & "'"
                    Case Else
                        Session("EL_Where") += " AND ExpenseLog.ELDate BETWEEN #" & StrELDateFrom & "# AND "
                        Session("EL_Where") += "#" & StrELDateTo & "#"
                End Select
                ' This condition references TransactionTable, which is why the count and totals
                ' queries in this mode join that table.
                Session("EL_Where") += " AND TransactionTable.TransactionInvNum='" & Replace(strInvNum, "'", "''") & "'"
            Else

                Session("EL_Where") = " WHERE ExpenseLog.ProjectID = '" & Replace(strItemID, "'", "''") & "' AND " & strDateFilter & " "
                gridEL.Columns(4).Visible = False
                gridEL.Columns(5).Visible = True
                fp_GetCurrentIDs()
            End If

        End If


        ' The flag is reset before the branch below, so the alternative row count is used only on
        ' the request that consumes ShowSubmitted.
        ViewState("CalculateVirtualCountSubmitWorkflow") = False

        ' ShowSubmitted acts as a one-shot switch: the submitted-items SELECT and its filters are
        ' built once, and the flag and its companion session values are cleared at the end of this
        ' block.
        If Session("ShowSubmitted") = True Then

            Session("EL_Select") = ff_GetSelectQueryPart("SUBMIT")


            Dim strApprovalWorkflow As String
            strApprovalWorkflow = ff_GetELSubmittalWorkflow()
            Session("EL_Select") += strApprovalWorkflow
            ' The ApprovedBy fragment is skipped for the SUPERVISOR user and when the Rejected
            ' filter is selected. It is appended directly after the existing conditions, so it
            ' must carry its own connector.
            If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" And Session("SelectSubmittedFilter") <> "Rejected" Then
                Session("EL_Where") += Session("ApprovedBy")
            End If

            If Session("ShowOnlyEmployee") <> "" Then
                Session("EL_Where") += " AND (ExpenseLog.EmployeeID = '" & Replace(Session("ShowOnlyEmployee"), "'", "''") & "') "
            End If

            ViewState("CalculateVirtualCountSubmitWorkflow") = True

            hdnFromHome.Value = "True"
            Session("ShowSubmitted") = False
            Session("ApprovedBy") = ""
            Session("ShowOnlyEmployee") = ""
            Session("SelectSubmittedFilter") = Nothing
        Else
            ' On the normal path, the approval filters chosen in the dropdown are appended,
            ' followed by the employee/manager filter step.
            Session("EL_Where") = Session("EL_Where") & mdlTimeExpense.gf_ApplyApprovalFiltersEL(ddApplyFilters) & " "
            fp_BuildEmpMgrFilterString()
        End If


        ' Clear resets the SELECT part to the default listing. ForeignAmount removes purchase tax,
        ' then applies markup and the three taxes. Example: 2 units at 50 gives CostAmt 100;
        ' PurchaseTaxRate 10 gives 100/1.1 = 90.91; markup 10 brings it back to 100.00; taxes
        ' 5+0+0 give 105.00.
        If hdnFromHome.Value = "Clear" Then
            Session("EL_Select") = _
                "SELECT ELID, ELDate, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpID, ELUnits, ELCostForeign, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled,ExpenseLog.TransactionID, "
            Session("EL_Select") += "ELMemoFlag, VendorBillID, CreatedOn,TransactionTable.TransactionInvNum AS TransactionInvNum, Classification, ExpenseLog.CurrencyID AS CurrencyID, "
            Session("EL_Select") += "((ELunits*ELCostForeign)/(1+PurchaseTaxRate/100)) * (1 + (ELMarkup/100)) * (1 + ((ELTax1 + ELTax2 + ELTax3)/100)) AS ForeignAmount,(ELunits*ELCostForeign) AS CostAmt, "
            Session("EL_Select") += " CurrencyMultiplier.CurrencySymbol,ExpenseLog.HasLinkedFiles FROM (((ExpenseLog "
            Session("EL_Select") += " INNER JOIN Project ON ExpenseLog.ProjectID=Project.ProjectID) LEFT JOIN TransactionTable ON TransactionTable.TransactionID = ExpenseLog.TransactionID)" & _
                " LEFT JOIN CurrencyMultiplier ON ExpenseLog.CurrencyID = CurrencyMultiplier.CurrencyID) "

            hdnFromHome.Value = "false"
        End If


        'Changes for Customer project level security
        If obj_GetDataTable.ProjectManagerSecurity = True Then
            ' Rows are limited to entries the user logged or projects whose EmployeeID is the
            ' user. The value lives in session, so it stays applied on later refreshes.
            Session("gs_ProjManagerFilter") = " AND (Expenselog.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' OR Project.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "')"
        End If

        ' The parts join in a fixed order: SELECT, WHERE, employee filter, project manager filter,
        ' ORDER BY. Each filter fragment must begin with its own AND.
        Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("gs_EmpFilter") & Session("gs_ProjManagerFilter") &
        Session("EL_OrderByEL") & ";"

        ' Declare the variables that will hold the SQL and value of
        ' the SELECT statements

        Dim strSelectSQL As String
        Dim strSelectSQLForeign As String
        strSelectSQL = ""
        strSelectSQLForeign = ""

        ' The COUNT queries repeat only the FROM clause and the filters, not the SELECT list; in
        ' invoice-details mode TransactionTable is joined because EL_Where tests
        ' TransactionInvNum.
        If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then
            strSelectSQL = _
           "SELECT COUNT(ExpenseLog.ExpID) FROM (ExpenseLog INNER JOIN Project ON  ExpenseLog.ProjectID = Project.ProjectID) INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & Session("gs_ProjManagerFilter") & ";"
        Else
            strSelectSQL = "SELECT COUNT(ExpID) FROM ExpenseLog INNER JOIN Project ON  ExpenseLog.ProjectID = Project.ProjectID " & Session("EL_Where") & Session("gs_EmpFilter") & Session("gs_ProjManagerFilter") & ";"
        End If

        ' For the submitted workflow, the count comes from running the full listing query and
        ' counting its rows, because the workflow text appended to EL_Select is not part of the
        ' COUNT query. The flag is then cleared.
        If ViewState("CalculateVirtualCountSubmitWorkflow") = True Then
            dtEL_Subm = gf_GetDataTable2((Session("cnGlobal")), Session("EL_sSQL"), True)
            If dtEL_Subm IsNot Nothing AndAlso dtEL_Subm.Rows.Count > 0 Then
                rowIndex = dtEL_Subm.Rows.Count
            End If
            ViewState("CalculateVirtualCountSubmitWorkflow") = False
        Else
            rowIndex = mdlGDataAccess.gf_ExecuteQueryScalar(strSelectSQL, Session("cnGlobal"), "Double")
        End If


        ' A zero count is raised to 1 so the grid's custom paging still gets a positive
        ' VirtualItemCount; the empty result is then handled by the row check below.
        If rowIndex = 0 Then
            rowIndex = 1
        End If
        gridEL.VirtualItemCount = rowIndex
        ' Only the requested page is fetched, selected by PageNumber and the rows-per-page value,
        ' with the MaximumRecords session setting also passed. The result goes into the page-level
        ' dt.
        dt = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), Session("EL_sSQL"), PageNumber, CShort(ddRows.SelectedValue), _
                                               Session("MaximumRecords"), False)

        BindGrid(gridEL, dt)

        fp_Bind_VendorBillImage()

        ' A Nothing table falls into the Else branch and leaves the grid shown; only a table with
        ' zero rows switches to the message.
        If dt IsNot Nothing AndAlso dt.Rows.Count <= 0 Then
            txtMsg.Style.Add("display", "block")
            gridEL.Visible = False
            gridEL.Style.Add("display", "none")
            gridEL.Style.Add("top", "640px")
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            chkShowTotals.Checked = False
        Else
            txtMsg.Style.Add("display", "none")
            gridEL.Visible = True
            gridEL.Style.Add("display", "block")
            gridEL.Style.Add("top", "80px")

            If chkShowTotals.Enabled = True And chkShowTotals.Checked = True Then
                pnlTotal.Style("visibility") = "visible"
                pnlTotal.Style("display") = "block"
            End If
        End If
        ' Initialize controls' security
        On Error Resume Next
        ' The On Error Resume Next above stays in force for the rest of the method. A failing call
        ' or conversion here or in the totals below is skipped, and execution continues with the
        ' next statement.
        fp_SetSecurity()


        ' ------------------------------------------------------------------------------------------
        ' Retrieve total cost and bill amounts and populate label controls
        ' ------------------------------------------------------------------------------------------
        Dim strTotCostBill As String
        Dim strTotBilledUnits As String

        strTotCostBill = ""
        strTotCostBillQuery = ""
        ' Totals are built unless they are switched off system-wide. Every totals query reuses
        ' EL_Where and gs_EmpFilter, and the invoice-details variants add the TransactionTable
        ' join.
        If Session("DoNotShowTotalsSys") = False Then
            If chkShowTotals.Checked Then
                pnlTotal.Style("visibility") = "visible"
                pnlTotal.Style("display") = "block"
            End If
            strTotBill = ""
            strTotNonBill = ""
            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then

                strTotBillQuery = "SELECT SUM(ELChgAmt)  as Amount FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & " "

            Else

                strTotBillQuery = "SELECT SUM(ELChgAmt)  as Amount FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & " "
            End If

            ' The same base query runs twice, once with this billable suffix and once with
            ' ELBillable = 0. The suffix can begin with AND because every path above sets EL_Where
            ' to start with WHERE.
            strTotCostBillQuery = "AND (ELBillable = -1);"

            strTotBill = mdlGDataAccess.gf_ExecuteQueryScalar(strTotBillQuery + strTotCostBillQuery, Session("cnGlobal"))

            ' An empty or zero result is shown as zero currency, using the current culture's
            ' number of currency decimal digits.
            If strTotBill = "0" Or strTotBill = "" Then
                lblTotalBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalBillableAmt.Text = FormatCurrency(strTotBill, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            strTotCostBillQuery = "AND (ELBillable = 0);"
            strTotNonBill = mdlGDataAccess.gf_ExecuteQueryScalar(strTotBillQuery + strTotCostBillQuery, Session("cnGlobal"))
            If strTotNonBill = "0" Or strTotNonBill = "" Then
                lblTotalNonBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalNonBillableAmt.Text = FormatCurrency(strTotNonBill, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then

                ' The cost total multiplies ELCost by ELUnits per row before summing.
                strTotCostQuery = "SELECT SUM(ELCost*ELUnits) FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & ";"

            Else

                strTotCostQuery = "SELECT SUM(ELCost*ELUnits) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
            End If

            strTotCostAmt = mdlGDataAccess.gf_ExecuteQueryScalar(strTotCostQuery, Session("cnGlobal"))
            If strTotCostAmt = "0" Or strTotCostAmt = "" Then
                lblTotalCostAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalCostAmt.Text = FormatCurrency(strTotCostAmt, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If


            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                strTotUnitsQuery = "SELECT SUM(ELUnits) FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
            Else
                strTotUnitsQuery = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
            End If



            ' strTotCostBill holds the total units here, not a cost; it becomes the denominator of
            ' the billable percentage below.
            strTotCostBill = mdlGDataAccess.gf_ExecuteQueryScalar(strTotUnitsQuery, Session("cnGlobal"))
            If strTotCostBill = "" Then
                strTotCostBill = "0"
            End If

            lblTotalUnits.Visible = True
            lblTotalUnits.Text = FormatNumber(strTotCostBill, CInt(Session("DecimalPlacesForUnits")))


            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                strTotBillableUnitsQuery = "SELECT SUM(ELUnits) FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & " "
            Else
                strTotBillableUnitsQuery = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & " "
            End If

            strTotCostQuery = "AND (ELBillable = -1);"


            strTotBilledUnits = mdlGDataAccess.gf_ExecuteQueryScalar(strTotBillableUnitsQuery & strTotCostQuery, _
                                                                     Session("cnGlobal"))

            If strTotBilledUnits = "" Then
                strTotBilledUnits = "0"
            End If

            lblTotalUnits.Visible = True
            lblTotalBillablePerc.Visible = True
            lblBillableUnits.Visible = True
            lblNonBillableUnits.Visible = True

            ' A zero total skips the division. Example: 8 total units with 6 billable gives
            ' 100*6/8 = 75, shown with No_Decimals digits as 75%. The billable units label gets
            ' the raw query text without number formatting.
            If strTotCostBill = "0" Or strTotCostBill = "" Then
                lblTotalBillablePerc.Text = 0
                lblBillableUnits.Text = 0
            Else
                lblTotalBillablePerc.Text = FormatNumber((100 * CDbl(strTotBilledUnits) / CDbl(strTotCostBill)), Session("No_Decimals")) & "%"
                lblBillableUnits.Text = strTotBilledUnits
            End If

            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                strTotBillableUnitsQuery = "SELECT SUM(ELUnits) FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & " "
            Else
                strTotBillableUnitsQuery = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & " "
            End If

            ' Non-billable units reuse the same base query with ELBillable = 0, and the result
            ' goes to its label unformatted.
            strTotCostQuery = "AND (ELBillable = 0);"


            strTotBilledUnits = mdlGDataAccess.gf_ExecuteQueryScalar(strTotBillableUnitsQuery & strTotCostQuery, _
                                                                     Session("cnGlobal"))

            If strTotBilledUnits = "0" Or strTotBilledUnits = "" Then
                lblNonBillableUnits.Text = CStr(0)
            Else
                lblNonBillableUnits.Text = strTotBilledUnits
            End If
        Else
            ' With totals switched off system-wide, every totals label and the panel are hidden
            ' and the checkbox is cleared.
            lblTotalUnits.Visible = False
            lblTotalBillablePerc.Visible = False
            lblBillableUnits.Visible = False
            lblNonBillableUnits.Visible = False
            lblTotalCostAmt.Visible = False
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            chkShowTotals.Checked = False

        End If

        ' Called with True once the grid and totals have been refreshed; the early exits above
        ' return before reaching this call.
        fp_HideEditPanel(True)

    End Sub

End Class
