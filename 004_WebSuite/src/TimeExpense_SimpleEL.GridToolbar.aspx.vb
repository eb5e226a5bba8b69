' Code-behind for a weekly expense-log grid page. It sets the day-of-week headers on paired grid
' columns for the week around the chosen date, and rebinds the grid after blank rows are cleared
' or the grid is sorted. It also builds a date- and employee-restricted selection formula for
' printed reports. Expense and project codes are checked against tables held in Session, and
' fee-schedule costs are read through the shared connection in Session("cnGlobal"). dtNew is the
' working row table, and Session and ViewState keys carry focus, formula and weekend-column state
' between requests.
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

    ''' <summary>
    ''' Labels seven day pairs of columns, indexes 4 to 17. The week starts at the date that
    ''' GetDateFilter returns for the date in txtSimpleELDate. If that start date comes back empty,
    ''' no header changes.
    ''' </summary>
    Private Sub fp_FloodDateInGrid()
        Dim lintRowNo As Short
        Dim lstrDateFrom As String
        Dim ldteDateFrom As Date
        Dim lsraDateFrom As Date
        Dim lintIncr As Integer
        Dim lstrDateFilter As String
        Dim lstrSingleDate As String

        Dim lclsrDateFrom As Date

        Dim lclrOriginalHeaderColor As System.Drawing.Color

        Dim ex As Exception

        lclsrDateFrom = CDate(txtSimpleELDate.Text)
        lstrSingleDate = gf_ConvertDateToString(lclsrDateFrom.Day, CDate(txtSimpleELDate.Text).Month, CDate(txtSimpleELDate.Text).Year)

        lstrDateFrom = ""

        lstrDateFilter = GetDateFilter("", CDate(lstrSingleDate), False, lstrDateFrom, "")
        Try

            If lstrDateFrom <> "" Then

                ldteDateFrom = CDate(lstrDateFrom)

                lintIncr = 0

                ' Each pass fills two adjacent columns for one day. For example, if the start date
                ' is a Saturday the 5th, pass 0 labels columns 4 and 5 "Sat<BR>5" and sets
                ' tempSaturday to 4. The next pass labels columns 6 and 7 "Sun<BR>6" and sets
                ' tempSunday to 6.
                For lintRowNo = 0 To 12 Step 2

                    lsraDateFrom = DateAdd(DateInterval.Day, lintIncr, ldteDateFrom)
                    gridELSimple.Columns(lintRowNo + 4).HeaderText = Format(lsraDateFrom, "ddd") & "<BR>" & CStr(DateAdd(DateInterval.Day, lintIncr, ldteDateFrom).Day)
                    gridELSimple.Columns(lintRowNo + 5).HeaderText = gridELSimple.Columns(lintRowNo + 4).HeaderText

                    If (lsraDateFrom.DayOfWeek = DayOfWeek.Saturday) Or (lsraDateFrom.DayOfWeek = DayOfWeek.Sunday) Then
                        gridELSimple.Columns(lintRowNo + 4).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                        gridELSimple.Columns(lintRowNo + 5).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                        If lsraDateFrom.DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = lintRowNo + 4
                        Else
                            ViewState("tempSunday") = lintRowNo + 4
                        End If

                    Else
                        ' lclrOriginalHeaderColor is never assigned, so it holds Color.Empty. This
                        ' clears any Firebrick left on these columns by an earlier week.
                        gridELSimple.Columns(lintRowNo + 4).HeaderStyle.ForeColor = lclrOriginalHeaderColor
                        gridELSimple.Columns(lintRowNo + 5).HeaderStyle.ForeColor = lclrOriginalHeaderColor
                    End If

                    lintIncr = lintIncr + 1

                Next lintRowNo

            End If

        Catch ex

        End Try

    End Sub


    ''' <summary>
    ''' Returns the name of the data column that holds the row total. The name depends on whether
    ''' units or amounts are selected.
    ''' </summary>
    Public Function ff_BindTotal() As String
        If optUnits.Checked = True Then
            Return "RowTotal"
        Else
            Return "RowTotalCost"
        End If
    End Function

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Builds a control ID for the same grid row and stores it in Session("gs_STFocusID"). The
    ''' first 19 characters of the ClientID are kept, and H0 (units) or A0 (amounts) is appended.
    ''' For example, gridELSimple_ctl05_txtExpID becomes gridELSimple_ctl05_H0.
    ''' </summary>
    Protected Sub txtExpID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim txtEmp As TextBox
        Dim c As String
        Dim strID As String = ""
        txtEmp = CType(sender, TextBox)
        c = txtEmp.ClientID
        If c.StartsWith("gridELSimple_ctl") Then
            Dim [partial] As String = c.Substring(0, 19)
            If optUnits.Checked Then
                strID = [partial].Insert(19, "H0")
            Else
                strID = [partial].Insert(19, "A0")
            End If


            Session("gs_STFocusID") = strID.ToString()
        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string for DBNull or an empty value. Otherwise the value is formatted as
    ''' currency with the decimal places held in Session("DecimalPlacesForAmounts").
    ''' </summary>
    Protected Function formatAmount(ByVal data As Object) As String
        Dim data1 As String = ""
        If data IsNot DBNull.Value Then
            If data <> "" Then
                data1 = FormatCurrency(data, CInt(Session("DecimalPlacesForAmounts")))
            End If
        End If
        Return data1
    End Function

    Protected Sub lnkClearBlankRows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClearBlankRows.Click
        fp_ClearBlankRows()
    End Sub

    Private Sub fp_ClearBlankRows()
        Dim dtrNew As DataRow = Nothing
        Dim iRows As Integer
        Dim i As Integer
        Dim dataRowCount As Integer

        ' Only rows with a non-empty RowTotal are counted. Blank rows are removed wherever they
        ' stand, and the same number of new rows is appended at the end.
        dataRowCount = CInt(dtNew.Compute("COUNT(RowTotal)", "RowTotal<>''"))
        ' iRows is the number of blank rows, which is how many rows are added back after removal.
        iRows = dtNew.Rows.Count - dataRowCount

        ' The loop runs backward so that RemoveAt does not shift rows that have not been checked
        ' yet.
        For i = dtNew.Rows.Count - 1 To 0 Step -1
            If dtNew.Rows.Item(i)("RowTotal").ToString() = "" Then dtNew.Rows.RemoveAt(i)
        Next

        For i = 0 To iRows - 1
            ' With 10 rows and 6 totals, four blank rows are removed and four new rows are
            ' appended, leaving the count at 10.
            dtrNew = dtNew.NewRow
            dtNew.Rows.Add(dtrNew)
        Next

        ' Rebinding shows the compacted table at once.
        fp_bindGrid(dtNew)

    End Sub

    ''' <summary>
    ''' Each print link passes a report path relative to Session("ReportsPath").
    ''' </summary>
    Protected Sub lnkPrintEL1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL1.Click
        fp_PrintReport("Employee\Employee Expenses.rpt")
    End Sub

    Protected Sub lnkPrintEL3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL3.Click
        fp_PrintReport("Project\Project Expense.rpt")
    End Sub

    Protected Sub lnkPrintEL4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL4.Click
        fp_PrintReport("Project\Project Expense(with memo).rpt")
    End Sub

    Protected Sub lnkPrintEL5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL5.Click
        fp_PrintReport("Project\Project Expense by Expense Code.rpt")
    End Sub

    ''' <summary>
    ''' Does nothing when no report name is given. Otherwise it selects rows whose EmployeeID equals
    ''' the trimmed txtEmpProj text and whose ELDate falls within the week that GetDateFilter
    ''' returns. Single quotes are doubled, so an ID like O'Neil becomes O''Neil in the formula.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim lintCount As Short
        Dim ldttDateFrom As String
        Dim ldttDateTo As String
        Dim lstrDate1() As String
        Dim lstrDate2() As String
        Dim lstrSingleDate As String
        Dim lstrReport As String
        Dim lstrDateFilter As String

        Dim lstrSelFormula As String = ""
        Dim ex As Exception

        lstrSingleDate = gf_ConvertDateToString(CDate(txtSimpleELDate.Text).Day, CDate(txtSimpleELDate.Text).Month, CDate(txtSimpleELDate.Text).Year)

        ldttDateFrom = ""
        ldttDateTo = ""
        lintCount = 0

        lstrDate1 = Nothing
        lstrDate2 = Nothing
        lstrReport = ""
        Dim lstrParam As String = "{?PARAM"
        lstrDateFilter = ""

        If ls_report <> "" Then
            lstrSelFormula = "({ExpenseLog.EmployeeID} >= '" & txtEmpProj.Text.Trim().Replace("'", "''") & "' AND {ExpenseLog.EmployeeID} <= '" & txtEmpProj.Text.Trim().Replace("'", "''") & "')"

            GetDateFilter("Week", CDate(lstrSingleDate), True, ldttDateFrom, ldttDateTo)

            lstrSelFormula = lstrSelFormula & " AND ("
            ' Bounds are written as Date(year, month, day) calls in the report formula, so they do
            ' not depend on the server's date format.
            lstrSelFormula = lstrSelFormula & "{ExpenseLog.ELDate} >= Date(" & CDate(ldttDateFrom).Year & ", " & CDate(ldttDateFrom).Month & ", " & CDate(ldttDateFrom).Day & ") "
            lstrSelFormula = lstrSelFormula & " AND {ExpenseLog.ELDate} <= Date(" & CDate(ldttDateTo).Year & ", " & CDate(ldttDateTo).Month & ", " & CDate(ldttDateTo).Day & ") "

            lstrSelFormula = lstrSelFormula & ")"

            ' The formula is never empty at this point, so it is always stored in
            ' Session("ls_SelFormula") before printing.
            If lstrSelFormula <> "" Then
                Session("ls_SelFormula") = lstrSelFormula
            End If
            Try

                lstrReport = Session("ReportsPath") & "\" & ls_report
                ' Any error while printing goes to gp_ExceptionHandler instead of ending the
                ' request.
                gp_PrintReportNET("PV", lstrReport, lstrSelFormula, lintCount, lstrDate1, lstrDate2, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

            Catch ex
                gp_ExceptionHandler(ex, False, "")
            End Try

            Session("gs_STFocusID") = "DoNotFocus" 'This needs to be done to avoid the focus jumping back to the first textbox
        End If

    End Sub

    ''' <summary>
    ''' Matches by prefix with LIKE 'x%'. "AB" is valid if any ID in Session("ExpenseTableAJAX")
    ''' starts with AB. If the table is missing or the filter throws, the code is treated as valid.
    ''' </summary>
    Protected Function IsExpenseIDValid(ByVal pExpID As String) As Boolean
        Dim row() As DataRow = Nothing
        Try
            row = CType(Session("ExpenseTableAJAX"), DataTable).Select("ID LIKE '" & Replace(pExpID, "'", "''") & "%'")
            If row IsNot Nothing AndAlso row.Length > 0 Then Return True Else Return False
        Catch ex As Exception
            Return True
        Finally
            row = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same prefix rule as IsExpenseIDValid, but against Session("ELSTProjectTableAJAX").
    ''' Any error also returns True.
    ''' </summary>
    Protected Function IsProjectIDValid(ByVal pProjID As String) As Boolean
        Dim row() As DataRow = Nothing
        Try
            row = CType(Session("ELSTProjectTableAJAX"), DataTable).Select("ID LIKE '" & Replace(pProjID, "'", "''") & "%'")
            If row IsNot Nothing AndAlso row.Length > 0 Then Return True Else Return False
        Catch ex As Exception
            Return True
        Finally
            row = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the ExpCost for an employee, project and expense code from the project's expense fee
    ''' schedule. The project's FSExpID is read first. A detail row matches when its expense code is
    ''' pExpID directly or through its expense group, and its employee is pEmployeeID directly or
    ''' through its employee group. The result is -1 when nothing matches or the lookup throws.
    ''' </summary>
    Private Function ff_GetEfsCost(ByVal pEmployeeID As String, ByVal pProjectID As String, ByVal pExpID As String) As Double

        Dim dr As IDataReader = Nothing
        Dim strSQL As String = ""
        Dim lFound As Double = -1
        Dim strFSExpID As String = gf_ExecuteQueryScalar("SELECT FSExpID FROM PROJECT WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        Try
            strSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
            strSQL = strSQL & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
            strSQL = strSQL & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
            strSQL = strSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            strSQL = strSQL & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            strSQL = strSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            strSQL = strSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            strSQL = strSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "


            strSQL = strSQL & " WHERE ((FSExpID = '" & Replace(strFSExpID, "'", "''") & "') "
            strSQL = strSQL & " AND ((fsd.ExpID = '" & Replace(Trim(pExpID), "'", "''") & "' OR "
            strSQL = strSQL & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(pExpID), "'", "''") & "') AND "
            strSQL = strSQL & "(fsd.EmployeeID = '" & Replace(Trim(pEmployeeID), "'", "''") & "' OR "
            strSQL = strSQL & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(pEmployeeID), "'", "''") & "')));"

            dr = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))

            ' Only the first row read is used. The query has no ORDER BY, so when several rows
            ' match, the query does not decide which one wins.
            If dr.Read Then
                lFound = CDbl(dr!ExpCost)
            Else
                lFound = -1
            End If
            gp_CloseReader(dr)
            Return lFound


        Catch ex As Exception
            Return -1

        Finally
            gp_CloseReader(dr)
        End Try
    End Function

    ''' <summary>
    ''' Saves the weekend checkbox as a per-user setting, "1" or "0", keyed by the upper-cased user
    ''' ID. The page then refreshes.
    ''' </summary>
    Private Sub chkShowWeekends_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowWeekends.CheckedChanged
        If chkShowWeekends.Checked Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SEL_SHOW_WEEKENDS", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SEL_SHOW_WEEKENDS", "0", True, UCase(Session("gs_UserID")))
        End If

        fp_Refresh()
    End Sub

    Private Sub gridELSimple_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridELSimple.Sorting

        ' The sort field is set before rebinding, so the new sort is in place when the grid binds.
        fs_SortField = e.SortExpression

        fp_bindGrid(dtNew)

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        fp_Save()

    End Sub

    ''' <summary>
    ''' An empty box becomes today's date. The date is round-tripped through gf_ConvertDateToString
    ''' to normalise it. Years outside 1980 to 2090 leave the text as typed and skip the refresh; a
    ''' year of 2095, for example, exits here.
    ''' </summary>
    Private Sub txtSimpleELDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSimpleELDate.TextChanged
        Dim lclsrDateFrom As Date

        If txtSimpleELDate.Text = "" Then txtSimpleELDate.Text = Date.Now.Date

        lclsrDateFrom = CDate(gf_ConvertDateToString(CDate(txtSimpleELDate.Text).Day, CDate(txtSimpleELDate.Text).Month, CDate(txtSimpleELDate.Text).Year))

        If (Year(lclsrDateFrom) > 2090) Or (Year(lclsrDateFrom) < 1980) Then
            Exit Sub
        Else
            txtSimpleELDate.Text = lclsrDateFrom
        End If

        ' Refreshes only when an employee or project is entered.
        If txtEmpProj.Text <> "" Then
            fp_Refresh()
        End If

    End Sub


End Class
