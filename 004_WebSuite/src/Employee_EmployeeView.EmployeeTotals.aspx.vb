' Builds an employee's totals for time, billing, cost, profit, leave and comp time, and writes
' them to the page's labels. One aggregate query joins Employee to TimeEntry for the ID in
' txtEmpID and, unless the date shortcut is "ALL DATES", limits it to the start and end date
' boxes. The query uses IIF for the JET provider and CASE WHEN for any other provider. The single
' result row is read into local doubles, and any null column leaves its value at zero. Derived
' figures are then formatted, and some labels are computed by parsing the text of labels set just
' before them, so the order of the assignments matters.
Imports System.Data.OleDb
Imports System.Web
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports BQTimeLock2015Netx64
Imports BigOptr
Imports HTMLToPDF
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.Mail

Partial Public Class Employee_EmployeeView
    Inherits BasePage

    ''' <summary>
    ''' Refreshes every total label from one aggregate query for the current employee and date
    ''' range. Any failure, such as unparsable date text or a database error, goes to
    ''' gp_ExceptionHandler. Labels set before the failure keep their new text, and later labels
    ''' keep whatever they showed before.
    ''' </summary>
    Private Sub fp_RefreshEmployeeTotals()
        'This function will provide totals for all control on the page
        'The control data is based on filtering criteria on employee and dates
        Dim qs As String
        ' Holds the result of gf_ExecuteReader and is closed with gp_CloseReader once the row has
        ' been read.
        Dim dr As IDataReader
        Dim dblBillableHrs As Double
        Dim dblNONBillableHrs As Double
        Dim dblTotalHrs As Double
        Dim dblBillableAmt As Double
        Dim dblBilledHrs As Double
        Dim dblBilledAmt As Double
        Dim dblBilledAmt1 As Double
        Dim dblGrossBillableValue As Double
        Dim dblNetBillable As Double
        Dim dblBillableAmt_Cost As Double
        Dim dblCompEarnedHrs As Double
        Dim dblCompUsedHrs As Double
        Dim dblAllowedHrs_HOL As Double
        Dim dblAllowedHrs_VAC As Double
        Dim dblAllowedHrs_SICK As Double
        Dim dblAllowedHrs_TOTAL As Double
        Dim dblUsedHrs_HOL As Double
        Dim dblUsedHrs_SICK As Double
        Dim dblUsedHrs_VAC As Double
        Dim dblUsedHrs_TOTAL As Double
        Dim dblPerHrsRem_HOL As Double
        Dim dblPerHrsRem_SICK As Double
        Dim dblPerHrsRem_VAC As Double
        Dim dblPerHrsRem_TOTAL As Double
        Dim dblBilledAmt1_Cost As Double
        Dim dblBillableAmt_Profit As Double
        Dim dblBilledAmt1_Profit As Double
        Dim dtStartDate As DateTime
        Dim dtEndDate As DateTime
        ' Stays False when the "ALL DATES" shortcut is chosen, so the query then has no date
        ' condition at all.
        Dim b_UseDate As Boolean

        Try
            ' Each total below starts at zero so that a column returning NULL shows as 0 rather
            ' than failing the CDbl conversion.
            dr = Nothing
            '--Initialize the values
            dblBillableHrs = 0
            dblNONBillableHrs = 0
            dblTotalHrs = 0
            dblBilledHrs = 0
            dblBilledAmt = 0
            dblGrossBillableValue = 0
            dblNetBillable = 0
            dblBillableAmt = 0
            dblBillableAmt_Cost = 0
            dblBilledAmt1 = 0
            dblCompEarnedHrs = 0
            dblCompUsedHrs = 0
            dblAllowedHrs_HOL = 0
            dblAllowedHrs_VAC = 0
            dblAllowedHrs_SICK = 0
            dblAllowedHrs_TOTAL = 0
            dblUsedHrs_HOL = 0
            dblUsedHrs_SICK = 0
            dblUsedHrs_VAC = 0
            dblUsedHrs_TOTAL = 0
            dblPerHrsRem_HOL = 0
            dblPerHrsRem_SICK = 0
            dblPerHrsRem_VAC = 0
            dblPerHrsRem_TOTAL = 0
            dblBilledAmt1_Cost = 0
            dblBillableAmt_Profit = 0
            dblBilledAmt1_Profit = 0

            ' The comparison is case-insensitive because of ToUpper. CDate throws on empty or
            ' unparsable box text, which sends control straight to the Catch block.
            If cmbDateShortCuts.Text.ToUpper <> "ALL DATES" Then
                dtStartDate = CDate(txtStartDate.Text)
                dtEndDate = CDate(txtEndDate.Text)
                b_UseDate = True
            End If

            '--Get Totals
            qs = "SELECT "

            ' The JET branch and the other branch produce the same column aliases, so the reading
            ' loop below does not depend on the provider.
            If Session("gs_DataProvider").ToUpper = "JET" Then  'if using Access database
                'Provides Billable Hours
                qs = qs & "SUM(IIF(TEBill <> 0,TEHours,0)) AS [BILLABLEHOURS],"
                'Provides NON Billable Hours
                qs = qs & "SUM(IIF(TEBill = 0,TEHours,0)) AS [NONBILLABLEHOURS],"
                'Provides Total Hours
                qs = qs & "SUM(aHours) AS [TOTALHOURS],"
                'Provides Billed Hours
                qs = qs & "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*WUD*TEBill*-1,0)) AS [BILLEDHOURS],"
                'Provides Billed Amount which is the calculated amount for hours billed
                qs = qs & "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*TEBillRate*WUD*TEBill*-1,0)) AS [BILLEDAMOUNT],"
                'Provides Gross Billable Value
                qs = qs & "SUM(IIF(TEBill <> 0,TEHours*TEBillRate,0)) AS [GBV],"
                'Provides Net Billable
                qs = qs & "SUM(IIF(TEBill <> 0,TEHours*TEBillRate*WUD,0)) AS [NETBILLABLE],"
                'Provides Billable Amt
                qs = qs & "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*TEBillRate,0)) AS [BILLABLEAMT],"
                'Provides Billable Cost
                qs = qs & "SUM(IIF(TimeEntry.TEBillStatus='P',aHours*TECostRate,0)) AS [BILLABLECOST],"
                'Provides Billed Cost
                qs = qs & "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*TECostRate,0)) AS [BILLEDCOST],"
                'Provides Leave Allowed
                qs = qs & "MAX(EmpVac) AS [VACALLOWED],"
                ' MAX is used because the employee's allowance columns repeat on every joined
                ' time-entry row. SUM would multiply an allowance by the number of entries, while
                ' MAX returns the single per-employee value.
                qs = qs & "MAX(EmpSick) AS [SICKALLOWED],"
                qs = qs & "MAX(EmpHol) AS [HOLALLOWED],"
                'Provides Leave Used
                qs += "SUM(IIF(ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENVAC")), "'", "''") & "',TEHours,0)) AS [VACUSED],"
                qs += "SUM(IIF(ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENSICK")), "'", "''") & "',TEHours,0) )AS [SICKUSED],"
                qs += "SUM(IIF(ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENHOL")), "'", "''") & "',TEHours,0)) AS [HOLUSED],"
                'Provides Comp earned and Comp Used
                qs = qs & "SUM(IIF(TimeEntry.TECompTime <> 0,aHours,0)) AS [COMPEARNED],"
                ' The comp-used column ends the select list with no trailing comma, so the FROM
                ' clause can follow it directly.
                qs += "SUM(IIF(ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENCOMP")), "'", "''") & "',TEHours,0)) AS [COMPUSED]"
            Else
                'Provides Billable Hours
                qs = qs & "SUM(CASE WHEN TEBill <> 0 THEN TEHours ELSE 0 END) AS [BILLABLEHOURS],"
                'Provides NON Billable Hours
                qs = qs & "SUM(CASE WHEN TEBill = 0 THEN TEHours ELSE 0 END) AS [NONBILLABLEHOURS],"
                'Provides Total Hours
                qs = qs & "SUM(aHours) AS [TOTALHOURS],"
                'Provides Billed Hours
                qs = qs & "SUM(CASE WHEN TimeEntry.TEBillStatus='P'THEN TEHours*WUD*TEBill*-1 ELSE 0 END) AS [BILLEDHOURS],"
                'Provides Billed Amount which is the calculated amount for hours billed
                qs = qs & "SUM(CASE WHEN TimeEntry.TEBillStatus='P'THEN TEHours*TEBillRate*WUD*TEBill*-1 ELSE 0 END) AS [BILLEDAMOUNT],"
                'Provides Gross Billable Value
                qs = qs & "SUM(CASE WHEN TEBill <> 0 THEN TEHours*TEBillRate ELSE 0 END) AS [GBV],"
                'Provides Net Billable
                qs = qs & "SUM(CASE WHEN TEBill <> 0 THEN TEHours*TEBillRate*WUD ELSE 0 END) AS [NETBILLABLE],"
                'Provides Billable Amt
                qs = qs & "SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN TEHours*TEBillRate ELSE 0 END) AS [BILLABLEAMT],"
                'Provides Billable Cost
                qs = qs & "SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN aHours*TECostRate ELSE 0 END) AS [BILLABLECOST],"
                'Provides Billed Cost
                qs = qs & "SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN TEHours*TECostRate ELSE 0 END) AS [BILLEDCOST],"
                'Provides Leave Allowed
                qs = qs & "MAX(EmpVac) AS [VACALLOWED],"
                qs = qs & "MAX(EmpSick) AS [SICKALLOWED],"
                qs = qs & "MAX(EmpHol) AS [HOLALLOWED],"
                'Provides Leave Used
                qs += "SUM(CASE WHEN ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENVAC")), "'", "''") & "'THEN TEHours ELSE 0 END) AS [VACUSED],"
                qs += "SUM(CASE WHEN ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENSICK")), "'", "''") & "'THEN TEHours ELSE 0 END )AS [SICKUSED],"
                qs += "SUM(CASE WHEN ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENHOL")), "'", "''") & "'THEN TEHours ELSE 0 END) AS [HOLUSED],"
                'Provides Comp earned and Comp Used
                qs = qs & "SUM(CASE WHEN TimeEntry.TECompTime <> 0 THEN aHours ELSE 0 END) AS [COMPEARNED],"
                qs += "SUM(CASE WHEN ActivityID ='" & Replace(CStr(HttpContext.Current.Session("gs_DefaultGENCOMP")), "'", "''") & "'THEN TEHours ELSE 0 END) AS [COMPUSED]"
            End If

            ' With an inner join, an employee who has no time entries in range gives one row of
            ' NULL aggregates. The null checks below then leave those totals at zero.
            qs = qs & "FROM Employee INNER JOIN TimeEntry ON Employee.EmployeeID=TimeEntry.EmployeeID "
            ' The trimmed employee ID is embedded as a quoted literal, with apostrophes doubled
            ' for the same reason as the activity IDs.
            qs = qs & "WHERE Employee.EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "' "
            If b_UseDate Then
                'If Provider is SQL then convert the date to US format, since VB format is system driven. If DB is SQL then it will consider VB date in its own Date format (mostly UK). To avoid this Convert the date to US format string and use it in the Query
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    ' The dates are parsed again from the text boxes rather than taken from
                    ' dtStartDate and dtEndDate. Both bounds are inclusive. The SQL provider
                    ' quotes the dates as strings, and every other provider wraps them in #
                    ' delimiters.
                    qs = qs & "AND TimeEntry.TEDate >= '" & MakeUSDATE(CDate(txtStartDate.Text), False) & "' AND TimeEntry.TEDate <='" & MakeUSDATE(CDate(txtEndDate.Text), False) & "'"
                Else
                    qs = qs & "AND TimeEntry.TEDate >= #" & MakeUSDATE(CDate(txtStartDate.Text), False) & "# AND TimeEntry.TEDate <=#" & MakeUSDATE(CDate(txtEndDate.Text), False) & "#"
                End If
            End If

            qs = qs & ";"

            ' The query runs on the connection object kept in Session("cnGlobal").
            dr = gf_ExecuteReader(qs, Session("cnGlobal"))

            ' An aggregate query without GROUP BY returns exactly one row, so the loop body runs
            ' once.
            While dr.Read
                If dr("BILLABLEHOURS") IsNot DBNull.Value Then dblBillableHrs = CDbl(dr("BILLABLEHOURS"))
                If dr("NONBILLABLEHOURS") IsNot DBNull.Value Then dblNONBillableHrs = CDbl(dr("NONBILLABLEHOURS"))
                If dr("TOTALHOURS") IsNot DBNull.Value Then dblTotalHrs = CDbl(dr("TOTALHOURS"))
                If dr("BILLEDHOURS") IsNot DBNull.Value Then dblBilledHrs = CDbl(dr("BILLEDHOURS"))
                If dr("BILLEDAMOUNT") IsNot DBNull.Value Then dblBilledAmt = CDbl(dr("BILLEDAMOUNT"))
                If dr("GBV") IsNot DBNull.Value Then dblGrossBillableValue = CDbl(dr("GBV"))
                If dr("NETBILLABLE") IsNot DBNull.Value Then dblNetBillable = CDbl(dr("NETBILLABLE"))
                If dr("BILLABLEAMT") IsNot DBNull.Value Then dblBillableAmt = CDbl(dr("BILLABLEAMT"))
                If dr("BILLABLECOST") IsNot DBNull.Value Then dblBillableAmt_Cost = CDbl(dr("BILLABLECOST"))
                If dr("BILLEDCOST") IsNot DBNull.Value Then dblBilledAmt1_Cost = CDbl(dr("BILLEDCOST"))
                If dr("VACALLOWED") IsNot DBNull.Value Then dblAllowedHrs_VAC = CDbl(dr("VACALLOWED"))
                If dr("SICKALLOWED") IsNot DBNull.Value Then dblAllowedHrs_SICK = CDbl(dr("SICKALLOWED"))
                If dr("HOLALLOWED") IsNot DBNull.Value Then dblAllowedHrs_HOL = CDbl(dr("HOLALLOWED"))
                If dr("VACUSED") IsNot DBNull.Value Then dblUsedHrs_VAC = CDbl(dr("VACUSED"))
                If dr("SICKUSED") IsNot DBNull.Value Then dblUsedHrs_SICK = CDbl(dr("SICKUSED"))
                If dr("HOLUSED") IsNot DBNull.Value Then dblUsedHrs_HOL = CDbl(dr("HOLUSED"))
                If dr("COMPEARNED") IsNot DBNull.Value Then dblCompEarnedHrs = CDbl(dr("COMPEARNED"))
                If dr("COMPUSED") IsNot DBNull.Value Then dblCompUsedHrs = CDbl(dr("COMPUSED"))
            End While

            ' The reader is closed before any formatting, so a later formatting error does not
            ' leave it open.
            gp_CloseReader(dr)

            ' Hour figures use the digit count from gs_BQNumberFormatInfo. Most other figures use
            ' gs_DecimalPlacesForAmounts.
            lblBillableHrs.Text = FormatNumber(CDec(dblBillableHrs), gs_BQNumberFormatInfo.NumberDecimalDigits)
            lblNonBillableHrs.Text = FormatNumber(CDec(dblNONBillableHrs), gs_BQNumberFormatInfo.NumberDecimalDigits)
            lblTotalHrs.Text = FormatNumber(CDec(dblTotalHrs), gs_BQNumberFormatInfo.NumberDecimalDigits)
            'Utilization = Billable Hrs/ Total Hrs
            If dblTotalHrs <> 0 Then
                ' Utilization example: 30 billable hours out of 40 total gives 30*100/40 = 75.00%.
                ' When there are no hours, a "-" is shown instead of dividing by zero.
                lblUtilPercent.Text = FormatNumber(CDec(dblBillableHrs * 100) / CDec(dblTotalHrs), gs_DecimalPlacesForAmounts) & "%"
            Else
                'Until we fix the text color for this make it '-' but ideally it should be infinity
                lblUtilPercent.Text = "-"
            End If

            lblBilledHrs.Text = FormatNumber(CDec(dblBilledHrs), gs_DecimalPlacesForAmounts)
            lblBilledAmt.Text = FormatCurrency(CDec(dblBilledAmt), gs_DecimalPlacesForAmounts)
            'Realization = Billed Amt/ Total Hrs (Rate);Rate can never be 0 it will always be company default or user configured rate
            If dblTotalHrs <> 0 Then
                ' Gives the billed amount per hour worked. For example, 1200 billed over 40 total
                ' hours shows 30.00 in currency format.
                lblRealizationRate.Text = FormatCurrency(CDec(dblBilledAmt) / CDec(dblTotalHrs), gs_DecimalPlacesForAmounts)
            Else
                'Until we fix the text color for this make it '-' but ideally it should be infinity
                lblRealizationRate.Text = "-"
            End If

            'TimeLock4.0.14 Realization %= Billed Amt/ Billable Amt 
            If dblBillableAmt <> 0 Then
                ' Example: 900 billed against 1000 billable amount gives 90.00%. When the billable
                ' amount is zero, "-" is shown.
                lblRealizationPercent.Text = FormatNumber(CDec(dblBilledAmt * 100) / CDec(dblBillableAmt), gs_DecimalPlacesForAmounts) & "%"
            Else
                'Until we fix the text color for this make it '-' but ideally it should be infinity
                lblRealizationPercent.Text = "-"
            End If

            lblGrossBillableValue.Text = FormatNumber(CDec(dblGrossBillableValue), gs_DecimalPlacesForAmounts)
            ' dblNetBillable is passed as a double here, unlike the CDec conversions on the
            ' neighbouring lines.
            lblNetBillable.Text = FormatCurrency(dblNetBillable, gs_DecimalPlacesForAmounts)
            'WUD = Net Billable Value - Gross Billable Value
            lblWUD.Text = FormatCurrency(CDec(dblNetBillable) - CDec(dblGrossBillableValue), gs_DecimalPlacesForAmounts)
            If dblNetBillable <> 0 Then
                ' Shows net as a percentage of gross, so 950 net against 1000 gross gives 95.00%.
                lblNetBillablePercent.Text = FormatNumber(CDec(dblNetBillable) * 100 / CDec(dblGrossBillableValue), gs_DecimalPlacesForAmounts) & "%"
            Else
                'Until we fix the text color for this make it '-' but ideally it should be infinity
                lblNetBillablePercent.Text = "-"
            End If
            '----------------------------------

            lblBillableAmt.Text = FormatCurrency(CDec(dblBillableAmt), gs_DecimalPlacesForAmounts)
            'Cost Label
            lblBillableAmt_Cost.Text = FormatCurrency(CDec(dblBillableAmt_Cost), gs_DecimalPlaces)
            'Profit Label 
            lblBillableAmt_Profit.Text = FormatCurrency((CDec(lblBillableAmt.Text)) - (CDec(lblBillableAmt_Cost.Text)), gs_DecimalPlacesForAmounts)
            'Margin Label
            If dblBillableAmt <> 0 Then
                ' The margin divides the parsed profit label by the parsed billable label. For
                ' example, profit 400 on billable 1000 gives 40.00%. The check on dblBillableAmt
                ' avoids dividing by zero.
                lblBillableAmt_Profit_Percent.Text = FormatNumber((CDec(lblBillableAmt_Profit.Text) * 100) / CDec(lblBillableAmt.Text), gs_DecimalPlacesForAmounts) & "%"
            Else
                lblBillableAmt_Profit_Percent.Text = "-"
            End If
            '----------------------------------

            lblBilledAmt_1.Text = FormatCurrency(CDec(dblBilledAmt), gs_DecimalPlacesForAmounts)
            'Cost Label
            lblBilledAmt1_Cost.Text = FormatCurrency(CDec(dblBilledAmt1_Cost), gs_DecimalPlacesForAmounts)
            'Profit Label
            lblBilledAmt1_Profit.Text = FormatCurrency(CDec(dblBilledAmt) - CDec(dblBilledAmt1_Cost), gs_DecimalPlacesForAmounts)
            'Margin Label
            If dblBilledAmt <> 0 Then
                ' The numerator comes from the profit label text, while the denominator is the raw
                ' billed amount. For example, 300 profit on 900 billed gives 33.33%.
                lblBilledAmt1_Profit_Percent.Text = FormatNumber((CDec(lblBilledAmt1_Profit.Text) * 100) / CDec(dblBilledAmt), gs_DecimalPlacesForAmounts) & "%"
            Else
                lblBilledAmt1_Profit_Percent.Text = "-"
            End If
            '----------------------------------

            lblAllowedHrs_VAC.Text = FormatNumber(CDec(dblAllowedHrs_VAC), gs_DecimalPlacesForAmounts)
            lblUsedHrs_VAC.Text = FormatNumber(CDec(dblUsedHrs_VAC), gs_DecimalPlacesForAmounts)
            ' Remaining leave is allowed minus used and goes negative when more was used than
            ' allowed. For example, 80 allowed and 24 used gives 56.
            lblPerHrsRem_VAC.Text = FormatNumber(CDec(dblAllowedHrs_VAC) - CDec(dblUsedHrs_VAC), gs_DecimalPlacesForAmounts)
            lblAllowedHrs_HOL.Text = FormatNumber(CDec(dblAllowedHrs_HOL), gs_DecimalPlacesForAmounts)
            ' Used holiday hours, and used sick hours below, are formatted with gs_DecimalPlaces.
            lblUsedHrs_HOL.Text = FormatNumber(CDec(dblUsedHrs_HOL), gs_DecimalPlaces)
            lblPerHrsRem_HOL.Text = FormatNumber(CDec(dblAllowedHrs_HOL) - CDec(dblUsedHrs_HOL), gs_DecimalPlacesForAmounts)
            lblAllowedHrs_SICK.Text = FormatNumber(CDec(dblAllowedHrs_SICK), gs_DecimalPlacesForAmounts)
            lblUsedHrs_SICK.Text = FormatNumber(CDec(dblUsedHrs_SICK), gs_DecimalPlaces)
            lblPerHrsRem_SICK.Text = FormatNumber(CDec(dblAllowedHrs_SICK) - CDec(dblUsedHrs_SICK), gs_DecimalPlacesForAmounts)
            ' Total allowance is the plain sum of the vacation, holiday and sick allowances.
            lblAllowedHrs_TOTAL.Text = FormatNumber(CDec(dblAllowedHrs_VAC) + CDec(dblAllowedHrs_HOL) + CDec(dblAllowedHrs_SICK), gs_DecimalPlacesForAmounts)
            lblUsedHrs_TOTAL.Text = FormatNumber(CDec(dblUsedHrs_VAC) + CDec(dblUsedHrs_HOL) + CDec(dblUsedHrs_SICK), gs_DecimalPlacesForAmounts)
            ' Total remaining is summed from the three remaining-hours label texts, so it must run
            ' after those labels are set, and it adds their rounded values.
            lblPerHrsRem_TOTAL.Text = FormatNumber(CDec(lblPerHrsRem_HOL.Text) + CDec(lblPerHrsRem_VAC.Text) + CDec(lblPerHrsRem_SICK.Text), gs_DecimalPlacesForAmounts)
            '-----------------------------------
            lblCompEarnedHrs.Text = FormatNumber(CDec(dblCompEarnedHrs), gs_DecimalPlacesForAmounts)
            lblCompUsedHrs.Text = FormatNumber(CDec(dblCompUsedHrs), gs_DecimalPlacesForAmounts)
            ' Comp remaining is earned minus used. It is negative when more comp time was used
            ' than earned.
            lblCompRemHrs.Text = FormatNumber(CDec(dblCompEarnedHrs) - CDec(dblCompUsedHrs), gs_DecimalPlacesForAmounts)
            ' Column captions take the currency symbol from gs_decCurrSym.
            Label54.Text = "Amount " & gs_decCurrSym
            Label58.Text = "Margin " & gs_decCurrSym
        Catch ex As Exception
            ' The True argument and the empty string are passed through to the shared handler
            ' unchanged.
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub

End Class
