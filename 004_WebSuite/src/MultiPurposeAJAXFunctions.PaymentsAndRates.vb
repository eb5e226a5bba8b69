' Answers small requests from the suite's pages with short plain-text replies built from the
' session's database connection (Session "cnGlobal", or "CnGlobal" in some methods) and written
' with Response.Write. The payment-details method gathers timing and value averages for an invoice
' and writes labels and values as two parallel lists. The other methods reply with a single value
' or flag: planned hours over a date range, whether an employee has fee schedule details, time
' entry rates and an expense cost. The last two read their rows through ff_RowsOf, which passes
' the request value as a query parameter and returns Nothing for no rows.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.BaseClass
Imports bqct = BQConstantTable2015
Imports WebSuite.BQENUMS
Imports WebSuite.BQWS_Payments
Imports WebSuite.BQWS_Clients

Imports WebSuite.BQWS_Employees
Imports WebSuite.BQWS_TimeEntry

Imports WebSuite.BQWS_Transaction

Imports WebSuite.BQWS_TransactionActivity


Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage

#Region " Class Private Methods "

    ''' <summary>
    ''' Writes "label,label,...,###value:value:..." where the Nth label names the Nth value, in the
    ''' order AHRate, DToBill, DToPAY, DFWToPAY, RetAvlable, AvgInvValue. The reply is written only
    ''' after every query has succeeded, so any exception, such as a bad date or GUID in the
    ''' request, leaves the response empty.
    ''' </summary>
    Private Sub fp_CalculateAvgValuesForPayDetails()
        Dim lo_dt As DataTable
        Dim ls_InvDate As String
        Dim ls_InvNum As String
        Dim ls_ProjID As String
        Dim ls_ClientID As String
        Dim ls_pIsJointInv As String
        Dim ls_TransactionID As String
        Dim ls_sql As String
        Dim ll_InvTotal As Double
        Dim ll_DToPay As Long
        Dim ll_DToBill As Long
        Dim ls_PayDate As String
        Dim lo_BusRule As BQENUMS.BL_Payments
        Dim lo_DLRule As BQWS_Payments.DL_Payments
        Dim ls_AmtRetainerPaid As String
        Dim ls_RetAvail As String
        Dim ls_ZeroAmt As String

        Try
            ls_sql = ""
            ' This is a format pattern for JET's FORMAT. Its "." is the decimal placeholder, which
            ' FORMAT shows with the current culture's decimal separator.
            ls_ZeroAmt = "0.00"

            ls_InvDate = Request.Params("InvDate")
            ls_TransactionID = Request.Params("TransactionID")
            ls_InvNum = Request.Params("InvNum")
            ls_ProjID = Request.Params("ProjectID")
            ls_ClientID = Request.Params("ClientID")
            ls_pIsJointInv = Request.Params("pIsJointInv")


            ls_sql = "SELECT "
            ' Session "gs_DataProvider" picks the dialect: "SQL" gets SQL Server syntax, and any
            ' other value gets JET syntax with #-delimited dates and a 'd' interval.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL" 'For MS SQL
                    ' DaysToBill sums, over the selected time entries, the days from each entry's
                    ' date to the invoice date; it is later divided by TECount to give an average.
                    ls_sql = ls_sql & "Sum(DateDiff(day, TimeEntry.TEDate,'" & MakeUSDATE(CDate(ls_InvDate), False) & "')) AS DaysToBill"
                Case Else 'JET
                    ls_sql = ls_sql & "Sum(DateDiff('d', TimeEntry.TEDate,#" & MakeUSDATE(CDate(ls_InvDate), False) & "#)) AS DaysToBill"
            End Select

            ls_sql = ls_sql & ",Count(*) AS TECount,Sum(TimeEntry.aHours) AS Hrs, "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL" 'For MS SQL
                    ' SQL Server rounds each entry's amount to gs_DecimalPlacesForRates places
                    ' before summing, so ServiceAmt is a sum of rounded amounts.
                    ls_sql = ls_sql & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*"
                    ls_sql = ls_sql & "TimeEntry.TEBillRate AS DECIMAL(14,4))," & gs_DecimalPlacesForRates & ")) AS ServiceAmt"
                Case Else 'JET
                    ls_sql = ls_sql & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*"
                    ls_sql = ls_sql & "TimeEntry.TEBillRate,'" & ls_ZeroAmt & "')) AS ServiceAmt"
            End Select
            ls_sql = ls_sql & " FROM TimeEntry "

            ' A joint invoice ("-1") matches every transaction carrying the invoice number;
            ' otherwise only the single transaction given by TransactionID is used.
            If ls_pIsJointInv = "-1" Then 'InvoiceID is used for Joint Inv
                ls_sql = ls_sql & " WHERE TransactionID" _
                & " IN(SELECT TransactionID From TransactionTable Where TransactionTable.TransactionInvNum='" & Replace(ls_InvNum, "'", "''") & "') "
            Else
                ' Guid.Parse accepts the ID with or without braces and throws on malformed text;
                ' "D" gives the bare hyphenated form that both dialects then wrap in braces.
                Dim ls_TransactionGuid As String = Guid.Parse(ls_TransactionID.Trim()).ToString("D")
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL" 'For MS SQL
                        ls_sql = ls_sql & " WHERE TransactionID = '{" & ls_TransactionGuid & "}';"
                    Case Else 'JET
                        ls_sql = ls_sql & " WHERE TransactionID = {guid {" & ls_TransactionGuid & "}};"
                End Select
            End If

            Dim lsTotalFeeAmount As String = String.Empty
            Dim lsTotalFeeLabels As String = String.Empty

            lo_dt = gf_GetDataTable2(Session("cnGlobal"), ls_sql, True)
            ll_DToBill = 0
            ' Every branch below adds one AHRate label and one DToBill label with matching values,
            ' so the two lists stay aligned even when there are no time entries.
            If lo_dt.Rows.Count > 0 AndAlso lo_dt.Rows(0).Item("TECount") > 0 Then
                If Not IsDBNull(lo_dt.Rows(0).Item("ServiceAmt")) AndAlso Not IsDBNull(lo_dt.Rows(0).Item("Hrs")) Then
                    If lo_dt.Rows(0).Item("Hrs") > 0 Then
                        lsTotalFeeLabels = "AHRate,"
                        ' Average hourly rate is the service amount divided by hours, for example
                        ' 1200 over 10 hours gives 120 formatted as currency.
                        lsTotalFeeAmount = FormatCurrency(((lo_dt.Rows(0).Item("ServiceAmt") / lo_dt.Rows(0).Item("Hrs")).ToString), gs_DecimalPlacesForRates) & ":"
                    Else
                        lsTotalFeeLabels = "AHRate,"
                        lsTotalFeeAmount = FormatCurrency("0", gs_DecimalPlacesForRates) & ":"
                    End If 'lo_dt.Rows(0).Item("Hrs") > 0
                Else
                    lsTotalFeeLabels = "AHRate,"
                    lsTotalFeeAmount = FormatCurrency("0", gs_DecimalPlacesForRates) & ":"
                End If

                If Not IsDBNull(ls_InvDate) AndAlso Not IsDBNull(lo_dt.Rows(0).Item("DaysToBill")) Then
                    If Not IsDBNull(lo_dt.Rows(0).Item("TECount")) AndAlso lo_dt.Rows(0).Item("TECount") > 0 Then
                        ' The Double quotient is stored in a Long, so VB rounds to the nearest
                        ' whole day, with ties going to the even number: 25 days over 2 entries is
                        ' 12.5, which stores 12.
                        ll_DToBill = lo_dt.Rows(0).Item("DaysToBill") / lo_dt.Rows(0).Item("TECount")
                        lsTotalFeeLabels = lsTotalFeeLabels & "DToBill,"
                        lsTotalFeeAmount = lsTotalFeeAmount & ll_DToBill.ToString & " days:"
                    Else
                        lsTotalFeeLabels = lsTotalFeeLabels & "DToBill,"
                        lsTotalFeeAmount = lsTotalFeeAmount & "0 days:"
                    End If
                Else
                    lsTotalFeeLabels = lsTotalFeeLabels & "DToBill,"
                    lsTotalFeeAmount = lsTotalFeeAmount & "0 days:"
                End If
            Else
                lsTotalFeeLabels = "AHRate,"
                lsTotalFeeAmount = lsTotalFeeAmount & FormatCurrency("0", gs_DecimalPlacesForRates) & ":"
                lsTotalFeeLabels = lsTotalFeeLabels & "DToBill,"
                lsTotalFeeAmount = lsTotalFeeAmount & "0 days:"
            End If 'lo_dt.Rows.Count > 0
            ll_DToPay = 0
            ' Takes the latest PayDate among payments linked to any transaction with this invoice
            ' number, so partial payments count up to the last one.
            ls_sql = "SELECT Max(PayDate) As PayDate from Payment WHERE PayId IN("
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ls_sql = ls_sql & "SELECT PayID FROM " _
                        & " TransactionTable " _
                        & " WHERE TransactionTable.TransactionInvNum = '" & Replace(ls_InvNum, "'", "''") & "' " _
                        & " AND PayID IS NOT Null)"
                Case Else 'SQL
                    ls_sql = ls_sql & "SELECT PayID FROM " _
                        & " TransactionTable " _
                        & " WHERE TransactionTable.TransactionInvNum = '" & Replace(ls_InvNum, "'", "''") & "' " _
                        & " AND PayID IS NOT Null)"
            End Select
            ls_PayDate = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
            ' An empty scalar result is treated as unpaid, and ll_DToPay stays 0 for the total
            ' below.
            If ls_PayDate <> "" Then
                ' For example, a payment 15 days after the invoice date gives 15.
                ll_DToPay = DateDiff(DateInterval.Day, CDate(ls_InvDate), CDate(ls_PayDate))
                lsTotalFeeLabels = lsTotalFeeLabels & "DToPAY,"
                lsTotalFeeAmount = lsTotalFeeAmount & ll_DToPay.ToString & " days:"
            Else
                lsTotalFeeLabels = lsTotalFeeLabels & "DToPAY,"
                lsTotalFeeAmount = lsTotalFeeAmount & "Un Paid:"
            End If

            lsTotalFeeLabels = lsTotalFeeLabels & "DFWToPAY,"
            ' Total days from work to payment: 10 days to bill plus 15 to pay gives 25; for an
            ' unpaid invoice this equals the days to bill.
            lsTotalFeeAmount = lsTotalFeeAmount & (ll_DToBill + ll_DToPay).ToString & " days:"

            lo_DLRule = New BQWS_Payments.DL_Payments(Session("cnGlobal"), False)
            lo_BusRule = New BQENUMS.BL_Payments(Session("cnGlobal"), False)
            Dim ls_SQLCmd As String = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
            ls_SQLCmd = ls_SQLCmd & " From TransactionTable "
            ' Sums TransactionPayAmtApplied on rows whose invoice number is '0' and keeps only the
            ' group for this project, which leaves a single RetPaid value.
            ls_SQLCmd = ls_SQLCmd & " WHERE TransactionTable.TransactionInvNum = '0' " _
                    & "GROUP BY TransactionTable.ProjectID"
            ls_SQLCmd = ls_SQLCmd & " HAVING (((TransactionTable.ProjectID)= " _
                & "'" & Replace(ls_ProjID, "'", "''") & "'))"

            ls_AmtRetainerPaid = gf_ExecuteQueryScalar(ls_SQLCmd, Session("cnGlobal"))
            ' No matching group yields an empty result, which is replaced with 0 so CDbl below
            ' does not fail.
            If ls_AmtRetainerPaid = "" Then
                ls_AmtRetainerPaid = 0
            End If
            lo_BusRule.ProjectID = ls_ProjID
            ' Subtracts the business object's ProjectRetainerApplied for the project from the
            ' retainer paid: 500 paid less 200 applied gives 300. The Double result is stored as
            ' text.
            ls_RetAvail = CDbl(ls_AmtRetainerPaid) - lo_BusRule.ProjectRetainerApplied
            If ls_RetAvail <> "" Then
                lsTotalFeeLabels = lsTotalFeeLabels & "RetAvlable,"
                lsTotalFeeAmount = lsTotalFeeAmount & FormatCurrency(ls_RetAvail, gs_DecimalPlacesForAmounts) & ":"
            Else
                lsTotalFeeLabels = lsTotalFeeLabels & "RetAvlable,"
                lsTotalFeeAmount = lsTotalFeeAmount & FormatCurrency("0", gs_DecimalPlacesForAmounts) & ":"
            End If

            'Get Client Invoice Value
            ls_sql = "SELECT SUM(u.cAmount) AS cAmount,COUNT(*) As InvCount  from ("
            ' The inner query totals bill amount plus applied retainer per invoice number for the
            ' client's unpaid, non-draft, non-late-fee rows. The outer query sums those totals and
            ' counts the invoices.
            ls_sql = ls_sql & " SELECT  SUM(TransactionTable.TransactionInvBillAmt+InvRetainerAmtApplied) AS cAmount,MAX(ClientID) AS Client,TransactionInvNum from TransactionTable "
            ls_sql = ls_sql & " WHERE TransactionTable.ClientID='" & Replace(ls_ClientID, "'", "''") & "' AND TransactionTable.PayID IS NULL AND IsDraft=0 AND isLateFeeInvoice=0 "
            ls_sql = ls_sql & " Group by TransactionInvNum ) u  group by Client;"
            lo_dt = gf_GetDataTable2(Session("cnGlobal"), ls_sql, True)

            If lo_dt.Rows.Count > 0 AndAlso lo_dt.Rows(0).Item("InvCount") > 0 Then
                If Not IsDBNull(lo_dt.Rows(0).Item("cAmount")) Then
                    ll_InvTotal = lo_dt.Rows(0).Item("cAmount")
                End If
                lsTotalFeeLabels = lsTotalFeeLabels & "AvgInvValue,"
                ' Average invoice value is the total over the invoice count, for example invoices
                ' of 300 and 500 give 800 / 2 = 400.
                lsTotalFeeAmount = lsTotalFeeAmount & FormatCurrency(ll_InvTotal / lo_dt.Rows(0).Item("InvCount"), gs_DecimalPlacesForAmounts) & ":"
            Else
                lsTotalFeeLabels = lsTotalFeeLabels & "AvgInvValue,"
                lsTotalFeeAmount = lsTotalFeeAmount & FormatCurrency("0", gs_DecimalPlacesForAmounts) & ":"
            End If 'lo_dt.Rows.Count > 0

            lo_dt.Dispose()
            Response.Write(lsTotalFeeLabels & "###" & lsTotalFeeAmount)
        Catch ex As Exception

        End Try
    End Sub 'fp_CalculateAvgValuesForPayDetails

    Protected Sub getPTOHours()
        ' An empty employee ID answers 0 without querying.
        If Request.QueryString("employeeID").Trim() = "" Then
            Response.Write("0")
        Else

            Dim employeeStandardDayHours As String = gf_ExecuteQueryScalar("SELECT SUM(StandardDayHours) FROM Employee WHERE EmployeeID='" + Replace(Request.QueryString("employeeID").Trim(), "'", "''") + "'", Session("CnGlobal"))

            If employeeStandardDayHours.Trim() = String.Empty Then
                employeeStandardDayHours = "0"
            End If

            ' A missing or zero standard day falls back to 8 hours.
            If Convert.ToDouble(employeeStandardDayHours) = 0 Then
                employeeStandardDayHours = "8"
            End If

            Dim todayDate As Date
            Dim toDate As Date

            ' Each date arrives as three "$"-separated parts, which are passed in order to
            ' gf_ConvertDateToString.
            Dim dateFromStringArray As Array = Request.QueryString("dateFrom").ToString().Trim().Split("$")
            Dim dateToStringArray As Array = Request.QueryString("dateTo").ToString().Trim().Split("$")

            todayDate = gf_ConvertDateToString(dateFromStringArray(0), dateFromStringArray(1), dateFromStringArray(2))
            toDate = gf_ConvertDateToString(dateToStringArray(0), dateToStringArray(1), dateToStringArray(2))

            Dim workdays As Long = 0
            ' Counts Monday to Friday days with both ends included. A Monday through the next
            ' Monday gives 6 weekdays, or 48 hours at 8 hours per day. A start date after the end
            ' date gives 0.
            While todayDate.Date <= toDate.Date
                If Not todayDate.DayOfWeek = DayOfWeek.Saturday AndAlso Not todayDate.DayOfWeek = DayOfWeek.Sunday Then
                    workdays = workdays + 1
                End If
                todayDate = todayDate.AddDays(1)
            End While
            Response.Write(workdays * Convert.ToDouble(employeeStandardDayHours))
        End If
    End Sub
    Protected Sub getFeeScheduleDetail()
        ' Counts only the employee's fee schedule detail rows that have FSDirectMulti set.
        Dim resultString As String = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM FeeScheduleDetail WHERE EmployeeID='" + Replace(Request.QueryString("employeeID").Trim(), "'", "''") + "' AND FSDirectMulti IS NOT NULL", Session("CnGlobal"))

        ' Writes "true" when the count is at least one, and "false" when it is 0 or empty.
        If resultString.Trim() = String.Empty Or resultString.Trim() = "0" Then
            resultString = "false"
        Else
            resultString = "true"
        End If

        Response.Write(resultString)
    End Sub

    ''' <summary>
    ''' Writes "bill|cost": the rates that a time entry's own lookup (RatesForTimeEntry, as the time
    ''' card and the Timer save with it) gives for the employee, project and activity, overtime when
    ''' OT is "true"; nothing while one of the three is unknown. The time card's and the Timer's
    ''' script fill their rate boxes with them.
    ''' </summary>
    Protected Sub getTimeEntryRates()
        Dim lo_Rates As New RatesForTimeEntry(Session("cnGlobal"))
        ' Each table holds the matching row, or Nothing when the ID has no row, which is what the
        ' check below relies on.
        lo_Rates.EmployeeTable = ff_RowsOf("SELECT * FROM Employee WHERE EmployeeID = ?", Request.QueryString("EmployeeID"))
        lo_Rates.ProjectTable = ff_RowsOf("SELECT * FROM Project WHERE ProjectID = ?", Request.QueryString("ProjectID"))
        lo_Rates.ActivityTable = ff_RowsOf("SELECT * FROM Activity WHERE ActivityID = ?", Request.QueryString("ActivityID"))
        If lo_Rates.EmployeeTable Is Nothing OrElse lo_Rates.ProjectTable Is Nothing OrElse lo_Rates.ActivityTable Is Nothing Then Exit Sub
        lo_Rates.IsOverTime = (Request.QueryString("OT") = "true")
        lo_Rates.GetRates()
        Response.Write(CStr(lo_Rates.BillRate) & "|" & CStr(lo_Rates.CostRate))
    End Sub

    ''' <summary>
    ''' Writes the expense code's cost (Expense.ExpCost), which the expense log's script puts in its
    ''' cost box; nothing for an unknown code.
    ''' </summary>
    Protected Sub getExpenseCost()
        Dim ldt_Expense As DataTable = ff_RowsOf("SELECT ExpCost FROM Expense WHERE ExpID = ?", Request.QueryString("ExpID"))
        ' Only the first row is read, and a null ExpCost is written as 0.
        If ldt_Expense IsNot Nothing Then Response.Write(CStr(If(IsDBNull(ldt_Expense.Rows(0)("ExpCost")), 0, ldt_Expense.Rows(0)("ExpCost"))))
    End Sub

    ' The rows that a query with one value gives, or Nothing when it gives none.
    Private Function ff_RowsOf(ByVal pSQL As String, ByVal pValue As String) As DataTable
        Dim ldt As New DataTable
        ' Uses the session's connection cast to OleDbConnection. Fill opens it when it is closed
        ' and closes it again afterwards.
        Using lo_Adapter As New OleDbDataAdapter(pSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' OleDb binds "?" parameters by position. Appending "" turns a missing query-string
            ' value (Nothing) into an empty string, so the parameter always has a value.
            lo_Adapter.SelectCommand.Parameters.AddWithValue("?", pValue & "")
            lo_Adapter.Fill(ldt)
        End Using
        ' Returning Nothing for no rows lets callers test a single condition instead of checking
        ' row counts.
        Return If(ldt.Rows.Count > 0, ldt, Nothing)
    End Function

#End Region

End Class 'MultiPurposeAJAXFunctions
