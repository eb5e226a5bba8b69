Imports System.Data.OleDb
Imports System.Math

Partial Public Class br
    Inherits BasePage
    ''' <summary>
    ''' Fills the billing review grid for the current session. Several aggregate queries are loaded
    ''' through one OleDbDataAdapter into one DataSet, as tables PTE, PEL, VTE, VEL, PTran, Pay,
    ''' Transac, Transac2 and ClientRetPaid. The method then walks the PTran rows (one per project)
    ''' and fills the parallel fs_ arrays at index li_CurRow. For each kept row it works out
    ''' amounts, retainers, schedule and tax values, then hands the row to fp_AddData. strFilter is
    ''' spliced into the WHERE of the time, expense and project queries, so it must be a complete
    ''' boolean expression valid in each of those joins.
    ''' </summary>
    Private Sub fp_RetrieveBills(ByVal strFilter As String)

        ' Created once from the time entry query and reused for every later Fill by swapping only
        ' its CommandText, so all result tables come through the same session connection.
        Dim daBillingReview As OleDbDataAdapter 'holds the data from the project table
        ' Each Fill below adds a named table to this DataSet. The per-project loop looks rows up
        ' in those tables with DataTable.Select by ProjectID or ClientID.
        Dim dsBillingReview As New DataSet '    'holds the data set for the project table
        ' Reused for the matches returned by Select on the PTE, VTE, Pay, Transac, Transac2,
        ' ClientRetPaid and PTran tables; only element 0 of each match is read, because every
        ' query groups to one row per key.
        Dim drTEArray() As DataRow
        Dim drELArray() As DataRow
        Dim li_RowCount As Integer
        ' Set to Nothing before the Try so the Finally block can tell whether the adapter was ever
        ' created before disposing it.
        daBillingReview = Nothing

        ' Format mask passed to FORMAT() in the non-SQL queries, with commas replaced by periods,
        ' so a session mask such as 0,00 becomes 0.00. CStr of a missing session value raises
        ' inside the Try and goes to the exception handler.
        Dim numb_format As String = CStr(Session("NumberFormat")).Replace(",", ".")
        Try
            Dim rsBill As String
            Dim rsTimeEntry As String
            Dim strRows_Len As Long

            Dim strProjectID As String
            Dim strClientID As String
            Dim strBill As String
            Dim li_CurRow As Integer
            Dim li_RetTot As Integer
            Dim db_RetAvail As Decimal
            Dim ds_pcent As Double
            Dim ds_wud As Double
            Dim i As Short
            Dim li_index As Integer
            Dim collapserows As Integer

            Dim SQLQuery As String
            Dim sqlTransac As String
            Dim sqlPay As String
            Dim TimeEntry As String
            Dim ExpenseLog As String

            Dim sGrp As String
            ' Row counter and result table are reset first, so a reload never mixes rows from the
            ' previous filter with the new ones.
            fi_Rows = 0

            f_dtBillingReview.Clear()

            ' Both dates are converted once and reused in every date range below. SQL wraps them
            ' in single quotes, other providers in # marks, and Between makes both ends inclusive.
            Dim da_DateFrom As String = MakeUSDATE(txtDateFrom.Text, False)
            Dim da_DateTo As String = MakeUSDATE(txtDateTo.Text, False)

            ' Project time query, one row per project: total hours, billable amount with line
            ' taxes, extra-work amount and its tax, the service amount before tax, and the average
            ' WUD. The extra-work terms multiply by -1 * TEXtraWork, so a row flagged -1 counts in
            ' full and a row with 0 adds nothing.
            TimeEntry = "SELECT TimeEntry.ProjectID, Sum(TimeEntry.TEHours) AS Hrs, "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' SQL branch: each entry is cast to DECIMAL(14,4) and rounded to 2 places
                    ' before SUM, so totals are sums of rounded lines. Example: WUD 1, 2.5 hours,
                    ' rate 40, taxes 5+0+0 gives 2.5*40*1.05 = 105.00 AmtBillable and 100.00
                    ' ServiceAmt.
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & CStr(2) & ")) AS AmtBillable, "
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & CStr(2) & ")) AS ExtraAmount, "
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & CStr(2) & ")) AS ExtraTaxAmount , "
                    TimeEntry = TimeEntry & "MAX(Project.ClientID) AS ClientID, SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*"
                    TimeEntry = TimeEntry & "TimeEntry.TEBillRate AS DECIMAL(14,4))," & CStr(2) & ")) AS ServiceAmt, Avg(TimeEntry.WUD) AS AvgofWUD "
                ' Other providers: each line product goes through FORMAT with the session mask
                ' before SUM, so the total is built from per-line values shaped by that mask
                ' rather than by a fixed 2-place rounding.
                Case Else
                    TimeEntry = TimeEntry & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & numb_format & "')) AS AmtBillable, "
                    TimeEntry = TimeEntry & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" & numb_format & "')) AS ExtraAmount, "
                    TimeEntry = TimeEntry & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & numb_format & "')) AS ExtraTaxAmount, "
                    TimeEntry = TimeEntry & "MAX(Project.ClientID) AS ClientID, SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*"
                    TimeEntry = TimeEntry & "TimeEntry.TEBillRate,'" & numb_format & "')) AS ServiceAmt, Avg(TimeEntry.WUD) AS AvgofWUD "
            End Select
            ' Employee control applies only when it is not skipped, security is on and the user is
            ' not SUPERVISOR. Every query in this method repeats this same test, and the
            ' EmployeeControl join added here is paired with the ControlType=1 / EmployeeID filter
            ' appended after the WHERE group.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And (Session("gs_UserID") & "").ToUpper() <> "SUPERVISOR" Then
                TimeEntry = TimeEntry & " FROM EmployeeControl INNER JOIN (Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID )"
                TimeEntry = TimeEntry & " ON EmployeeControl.ControlID =Project.ProjectID  "
            Else
                TimeEntry = TimeEntry & " FROM Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID "
            End If
            ' WHERE group opens with three parentheses. Rows must be in bill status 'L', stamped
            ' with this session's BR_SessionGUID in BRID, and flagged TEBill -1. The GUID is
            ' written as a {guid {...}} literal for JET and as quoted text in braces otherwise.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    TimeEntry = TimeEntry & "WHERE (((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
                Case Else
                    TimeEntry = TimeEntry & "WHERE (((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    TimeEntry = TimeEntry & "((TimeEntry.TEDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') AND "
                Case Else
                    TimeEntry = TimeEntry & "((TimeEntry.TEDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) AND "
            End Select
            ' strFilter follows a trailing AND, so an empty filter would leave the statement
            ' ending in AND and the Fill would fail into the outer handler.
            TimeEntry = TimeEntry & strFilter
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Only posted entries (TEPosted -1) are counted. The extra closing parenthesis
                    ' ends the group opened right after WHERE, so the employee filter below sits
                    ' outside it and is ANDed with the whole group.
                    TimeEntry = TimeEntry & " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    TimeEntry = TimeEntry & " AND ((TimeEntry.TEPosted)=-1)) "
            End Select
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                TimeEntry += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "')"
            End If
            ' Grouping by ProjectID is what lets the loop treat the first Select match as the
            ' whole project total.
            TimeEntry = TimeEntry & " GROUP BY TimeEntry.ProjectID "
            TimeEntry = TimeEntry & " ORDER BY TimeEntry.ProjectID; "

            ' Fill adds rows to an existing table, so a table of the same name is emptied first to
            ' keep each load from doubling rows.
            If dsBillingReview.Tables("PTE") IsNot Nothing Then
                dsBillingReview.Tables("PTE").Clear()
            End If
            ' The connection object comes from the session and is shared by all later queries;
            ' Fill opens and closes it if it is closed.
            daBillingReview = New OleDbDataAdapter(TimeEntry, CType(Session("cnGlobal"), OleDbConnection))
            daBillingReview.Fill(dsBillingReview, "PTE")

            ' Counts of unposted time and expense rows in the same date and ID range, kept in
            ' fs_UnApprovedTE and fs_UnApprovedEL. A failure here is reported and swallowed so the
            ' review still loads; the count fields are blanked first, so a failed query leaves
            ' them empty.
            Try
                Dim UnApprovedTimeEntryQuery As String
                ' Here the employee restriction is a derived table of the user's ControlType=1 IDs
                ' joined on ProjectID, rather than the outer EmployeeControl join used by the main
                ' queries.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    UnApprovedTimeEntryQuery = " SELECT COUNT(*) FROM (TimeEntry  "
                    UnApprovedTimeEntryQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    UnApprovedTimeEntryQuery += " ON TimeEntry.ProjectID = EC.ControlID) "
                    UnApprovedTimeEntryQuery += "LEFT JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                    UnApprovedTimeEntryQuery += "WHERE "
                Else
                    UnApprovedTimeEntryQuery = "SELECT COUNT(*) FROM TimeEntry "
                    UnApprovedTimeEntryQuery += "LEFT JOIN Project On TimeEntry.ProjectID = Project.ProjectID "
                    UnApprovedTimeEntryQuery += "WHERE "
                End If
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        UnApprovedTimeEntryQuery = UnApprovedTimeEntryQuery & "((TimeEntry.TEDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') "
                    Case Else
                        UnApprovedTimeEntryQuery = UnApprovedTimeEntryQuery & "((TimeEntry.TEDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) "
                End Select

                ' The range field depends on which label cmbViewBy shows: project ID, project
                ' manager (label plus " Manager"), or client ID. Single quotes in the From and To
                ' boxes are doubled. If the text matches none of the labels, no ID range is added.
                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        UnApprovedTimeEntryQuery = UnApprovedTimeEntryQuery & "AND (TimeEntry.ProjectID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        UnApprovedTimeEntryQuery = UnApprovedTimeEntryQuery & "AND (Project.EmployeeID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("Client_CustomLabel")
                        UnApprovedTimeEntryQuery = UnApprovedTimeEntryQuery & "AND (Project.ClientID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                End Select
                ' An entry counts as unapproved when TEPosted is null or 0; the main query above
                ' only takes TEPosted -1.
                UnApprovedTimeEntryQuery = UnApprovedTimeEntryQuery + "AND (TimeEntry.TEPosted IS NULL OR TimeEntry.TEPosted = 0);"
                fs_UnApprovedTE = ""
                fs_UnApprovedTE = gf_ExecuteQueryScalar(UnApprovedTimeEntryQuery, Session("cnGlobal"))

                ' Same count for expense logs, using ELDate and ELPosted in place of the time
                ' entry columns.
                Dim UnApprovedExpenseLogQuery As String
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    UnApprovedExpenseLogQuery = " SELECT COUNT(*) FROM (ExpenseLog  "
                    UnApprovedExpenseLogQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    UnApprovedExpenseLogQuery += " ON ExpenseLog.ProjectID = EC.ControlID) "
                    UnApprovedExpenseLogQuery += "LEFT JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "
                    UnApprovedExpenseLogQuery += "WHERE "
                Else
                    UnApprovedExpenseLogQuery = "SELECT COUNT(*) FROM ExpenseLog "
                    UnApprovedExpenseLogQuery += "LEFT JOIN Project On ExpenseLog.ProjectID = Project.ProjectID "
                    UnApprovedExpenseLogQuery += "WHERE "
                End If
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        UnApprovedExpenseLogQuery = UnApprovedExpenseLogQuery & "((ExpenseLog.ELDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') "
                    Case Else
                        UnApprovedExpenseLogQuery = UnApprovedExpenseLogQuery & "((ExpenseLog.ELDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) "
                End Select

                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        UnApprovedExpenseLogQuery = UnApprovedExpenseLogQuery & "AND (ExpenseLog.ProjectID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        UnApprovedExpenseLogQuery = UnApprovedExpenseLogQuery & "AND (Project.EmployeeID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("Client_CustomLabel")
                        UnApprovedExpenseLogQuery = UnApprovedExpenseLogQuery & "AND (Project.ClientID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                End Select
                UnApprovedExpenseLogQuery = UnApprovedExpenseLogQuery + "AND (ExpenseLog.ELPosted IS NULL OR ExpenseLog.ELPosted = 0);"
                fs_UnApprovedEL = ""
                fs_UnApprovedEL = gf_ExecuteQueryScalar(UnApprovedExpenseLogQuery, Session("cnGlobal"))
            Catch UnApprovedExc As Exception
                gp_ExceptionHandler(UnApprovedExc, False, "")

            End Try

            ' Project expense query, one row per project. Exp is the charged amount including line
            ' taxes. ExpAmt backs the taxes out: 110 charged with taxes 10+0+0 gives 110/1.10 =
            ' 100. The extra-expense amount keeps only rows with ELXtra -1, and its tax is that
            ' net amount times the rate (100*0.10 = 10). Each term is rounded to
            ' gs_DecimalPlacesForAmounts before SUM.
            ExpenseLog = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS Exp, "
            ExpenseLog = ExpenseLog & "MAX(Project.ClientID) AS ClientID, "
            ExpenseLog = ExpenseLog & "Sum(Round(ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))," & CStr(gs_DecimalPlacesForAmounts) & ")) as ExpAmt, "
            ExpenseLog = ExpenseLog & "Sum(Round( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))," & CStr(gs_DecimalPlacesForAmounts) & ")) as ExtraExpAmount, "
            ExpenseLog = ExpenseLog & "Sum(Round(( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)," & CStr(gs_DecimalPlacesForAmounts) & ")) as ExtraExpTaxAmount "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ExpenseLog = ExpenseLog & " FROM EmployeeControl INNER JOIN (Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) "
                ExpenseLog = ExpenseLog & " ON  EmployeeControl.ControlID =Project.ProjectID "
            Else
                ExpenseLog = ExpenseLog & " FROM Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID "
            End If
            ' Expense rows must be billed status 'L', carry this session's GUID in BRID, be posted
            ' (-1) and be billable (-1). The GUID literal follows the same JET rule as the time
            ' query.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ExpenseLog = ExpenseLog & "WHERE (((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)= -1) AND "
                        Case Else
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)= -1) AND "
                    End Select
                Case Else
                    ExpenseLog = ExpenseLog & "WHERE (((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)= -1) AND "
                        Case Else
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)= -1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELBillable)= -1) AND "
                Case Else
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELBillable)= -1) AND "
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') AND "
                Case Else
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) AND "
            End Select
            ' The closing parenthesis ends the WHERE group after strFilter, so the employee
            ' condition added next is ANDed outside it, as in the time query.
            ExpenseLog = ExpenseLog & strFilter & ") "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ExpenseLog = ExpenseLog & " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "')"
            End If
            ExpenseLog = ExpenseLog & " GROUP BY ExpenseLog.ProjectID "
            ExpenseLog = ExpenseLog & " ORDER BY ExpenseLog.ProjectID; "

            If dsBillingReview.Tables("PEL") IsNot Nothing Then
                dsBillingReview.Tables("PEL").Clear()
            End If
            ' Only the command text changes; the adapter keeps the connection it was built with.
            daBillingReview.SelectCommand.CommandText = ExpenseLog
            daBillingReview.Fill(dsBillingReview, "PEL")

            '----------------------- fill vendor time entry table ------------------------
            TimeEntry = "SELECT TimeEntry.ProjectID, "
            ' Vendor time query: the same billable, extra and service sums as the project time
            ' query, limited by a join to Employee and IsSub = -1, so only entries of employees
            ' flagged that way are counted.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & CStr(2) & ")) AS VenAmtBillable, "
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & CStr(2) & ")) AS VenExtraAmount, "
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & CStr(2) & ")) AS VenExtraTaxAmount , "
                    TimeEntry = TimeEntry & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & CStr(2) & ")) AS VenServiceAmt "
                Case Else
                    TimeEntry = TimeEntry & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & numb_format & "')) AS VenAmtBillable, "
                    TimeEntry = TimeEntry & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" & numb_format & "')) AS VenExtraAmount, "
                    TimeEntry = TimeEntry & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    TimeEntry = TimeEntry & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & numb_format & "')) AS VenExtraTaxAmount, "
                    TimeEntry = TimeEntry & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" & numb_format & "')) AS VenServiceAmt "
            End Select
            ' In the vendor queries the employee control condition is placed right after IsSub,
            ' ahead of the status group, instead of after it. Either way it is ANDed with every
            ' other condition.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                TimeEntry = TimeEntry & " FROM EmployeeControl INNER JOIN ((Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID ) INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID)"
                TimeEntry = TimeEntry & " ON  EmployeeControl.ControlID = Project.ProjectID "
                TimeEntry = TimeEntry & " WHERE Employee.IsSub = -1 AND "
            Else
                TimeEntry = TimeEntry & "FROM (Project INNER JOIN TimeEntry on Project.ProjectID = TimeEntry.ProjectID) "
                TimeEntry = TimeEntry & "INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID "
                TimeEntry = TimeEntry & "WHERE Employee.IsSub = -1 AND "
            End If
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                TimeEntry = TimeEntry & "  (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND "
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    TimeEntry = TimeEntry & "(((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
                Case Else
                    TimeEntry = TimeEntry & "(((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            TimeEntry = TimeEntry & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    TimeEntry = TimeEntry & "((TimeEntry.TEDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') AND "
                Case Else
                    TimeEntry = TimeEntry & "((TimeEntry.TEDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) AND "
            End Select
            TimeEntry = TimeEntry & strFilter
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Closes the group opened by "(((" before TEBillStatus, ending the WHERE
                    ' clause before GROUP BY.
                    TimeEntry = TimeEntry & " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    TimeEntry = TimeEntry & " AND ((TimeEntry.TEPosted)=-1)) "
            End Select
            TimeEntry = TimeEntry & " GROUP BY TimeEntry.ProjectID "
            TimeEntry = TimeEntry & " ORDER BY TimeEntry.ProjectID; "

            If dsBillingReview.Tables("VTE") IsNot Nothing Then
                dsBillingReview.Tables("VTE").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = TimeEntry
                .Fill(dsBillingReview, "VTE")
            End With

            '----------------------- fill vendor time entry table ------------------------

            '----------------------- get vendor expenses table ------------------------
            ExpenseLog = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS VenExp, "
            ' Vendor expense sums mirror the project expense query, but these totals are not
            ' rounded per line and no extra-expense tax column is produced.
            ExpenseLog = ExpenseLog & "Sum(ExpenseLog.ElchgAmt/(1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExpAmt, "
            ExpenseLog = ExpenseLog & "Sum( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExtraExpAmount "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ExpenseLog = ExpenseLog & " FROM EmployeeControl INNER JOIN ((Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID )"
                ExpenseLog = ExpenseLog & " ON  EmployeeControl.ControlID = Project.ProjectID "
                ExpenseLog = ExpenseLog & " WHERE Employee.IsSub = -1 AND "
            Else
                ExpenseLog = ExpenseLog & "FROM (Project INNER JOIN ExpenseLog on Project.ProjectID = ExpenseLog.ProjectID) "
                ExpenseLog = ExpenseLog & "INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID "
                ExpenseLog = ExpenseLog & "WHERE Employee.IsSub = -1 AND "
            End If
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ExpenseLog = ExpenseLog & " (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND "
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ExpenseLog = ExpenseLog & "(((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)=-1) AND "
                        Case Else
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)=-1) AND "
                    End Select
                Case Else
                    ExpenseLog = ExpenseLog & "(((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)=-1) AND "
                        Case Else
                            ExpenseLog = ExpenseLog & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)=-1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELBillable)=-1) AND "
                Case Else
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELBillable)=-1) AND "
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') AND "
                Case Else
                    ExpenseLog = ExpenseLog & "((ExpenseLog.ELDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) AND "
            End Select
            ExpenseLog = ExpenseLog & strFilter & ") "
            ExpenseLog = ExpenseLog & " GROUP BY ExpenseLog.ProjectID "
            ExpenseLog = ExpenseLog & " ORDER BY ExpenseLog.ProjectID;"

            If dsBillingReview.Tables("VEL") IsNot Nothing Then
                dsBillingReview.Tables("VEL").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = ExpenseLog
                .Fill(dsBillingReview, "VEL")
            End With
            '----------------------- get vendor expenses table ------------------------

            SQLQuery = "SELECT SUM(TransactionTable.TransactionPayAmtApplied) AS AmtPaid, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.TransactionInvBillAmt) AS AmtBilled, (Sum(TransactionTable.TransactionInvBillAmt))-(Sum(TransactionTable.TransactionPayAmtApplied)) AS AmtOwed, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, SUM(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.FixedFee) AS FixedFeeAmtBilledtoDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.RetainageAmount) AS RetainageAmountToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.FixedFee) AS FixedFeeToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.RetainagePayAmt) AS RetainagePayAmtToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate, "
            SQLQuery = SQLQuery & "SUM(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate, "
            SQLQuery = SQLQuery & "Max(Project.ClientID) AS ClientID, Max(Project.CliConID) as CliConID, Max(Project.EmployeeID) AS ProjMgr, "
            SQLQuery = SQLQuery & "Min(Project.Joint_Invoice) AS Joint_Invoice, Max(Project.PercentComplete) AS PercentComplete, "
            SQLQuery = SQLQuery & "Max(Project.ProjectBillSchedRecurrAmt) AS RecurrAmt, Max(Project.ProjectBillSchedFreq) "
            SQLQuery = SQLQuery & "AS BSFreq, Project.ProjectID AS ProjID, Max(Project.ProjectName) AS Description, Max(Project.ProjectPONum) as ProjectPONum, "
            SQLQuery = SQLQuery & "Max(Project.ProjectConType) AS ConType, Max(Project.ProjectConAmt) AS ConAmt, Max(Project.DueDate) AS DueDate, "
            SQLQuery = SQLQuery & "Max(Project.ParentProjectID) AS ParentProject,"
            SQLQuery = SQLQuery & "Max(Project.PhaseDescription) as PhaseDescription,"
            SQLQuery = SQLQuery & "Max(Project.ProjectStatus) as ProjectStatus,"
            ' Under the SQL provider these ID columns are converted to VARCHAR(40) text before Max
            ' is applied to them; other providers take Max of the raw column.
            Select Case UCase(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    SQLQuery = SQLQuery & "Max(CONVERT(VARCHAR(40),Project.TermID)) as TermID, Max(CONVERT(VARCHAR(40),Project.CurrencyID)) as CurrencyID, "
                    SQLQuery = SQLQuery & "Max(CONVERT(VARCHAR(40),Project.ClassID)) as ClassID,"
                Case Else
                    SQLQuery = SQLQuery & "Max(Project.TermID) as TermID, Max(Project.CurrencyID) as CurrencyID, "
                    SQLQuery = SQLQuery & "MAX(Project.ClassID) As ClassID,"
            End Select
            SQLQuery = SQLQuery & "MAX(Project.ARAccountID) As ARAccountID,"
            SQLQuery = SQLQuery & "MAX(Project.IncomeAccountID) As IncomeAccountID,"
            SQLQuery = SQLQuery & "Max(Project.MainServiceTax) as MainServiceTax, Max(Project.MainExpenseTax) as MainExpenseTax, Max(Project.SelectionFlag) AS SelectionFlag,"
            SQLQuery = SQLQuery & "Max(Project.LinkTEToInvoices) as LinkTEToInvoices, Max(Project.LinkELToInvoices) as LinkELToInvoices "
            ' LEFT JOIN keeps projects with no transactions. Their sums come back null and are
            ' turned into "0" in the loop.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                SQLQuery = SQLQuery & " FROM EmployeeControl INNER JOIN (Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID)"
                SQLQuery = SQLQuery & " ON EmployeeControl.ControlID = Project.ProjectID  "
            Else
                SQLQuery = SQLQuery & " FROM Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID "
            End If
            ' strFilter is wrapped in its own parentheses, so it must reference columns available
            ' from Project or TransactionTable here as well as in the time and expense joins.
            SQLQuery = SQLQuery & " WHERE (" & strFilter & ") "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                SQLQuery += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            ' Late-fee invoices are left out of the to-date totals. The IS NULL branch also keeps
            ' projects with no transactions, whose joined columns are all null.
            SQLQuery = SQLQuery & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            SQLQuery = SQLQuery & " GROUP BY Project.ProjectID "
            SQLQuery = SQLQuery & " ORDER BY Project.ProjectID; "

            If dsBillingReview.Tables("PTran") IsNot Nothing Then
                dsBillingReview.Tables("PTran").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = SQLQuery
                .Fill(dsBillingReview, "PTran")
            End With

            ' Retainer payments (PayRetainer -1) per project, found through
            ' TransactionTable.PayID. RetPayAmt is what the loop reads into fs_RetPaid.
            Select Case UCase(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    sqlPay = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "
                Case Else
                    sqlPay = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End Select
            sqlPay = sqlPay & "AS MaxOfClientID, Sum(Payment.PayAmt) AS RetPayAmt, TransactionTable.ProjectID "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sqlPay = sqlPay & " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                sqlPay = sqlPay & " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                sqlPay = sqlPay & " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If
            sqlPay = sqlPay & "WHERE (Payment.PayRetainer = -1) "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sqlPay = sqlPay & " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            sqlPay = sqlPay & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            sqlPay = sqlPay & " GROUP BY TransactionTable.ProjectID "
            sqlPay = sqlPay & " ORDER BY TransactionTable.ProjectID;"

            If dsBillingReview.Tables("Pay") IsNot Nothing Then
                dsBillingReview.Tables("Pay").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = sqlPay
                .Fill(dsBillingReview, "Pay")
            End With

            ' Per-project sums of PRA and CRA, over transactions where InvRetainerAmtApplied is
            ' not zero; RetAmtApplied feeds fs_RetApply.
            sqlTransac = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.PRA) AS RetAmtApplied, "
            sqlTransac = sqlTransac & "SUM(TransactionTable.CRA) AS ClientRetAmtApplied "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sqlTransac = sqlTransac & " FROM EmployeeControl INNER JOIN TransactionTable ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                sqlTransac = sqlTransac & " FROM TransactionTable "
            End If
            sqlTransac = sqlTransac & " WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sqlTransac = sqlTransac & " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            sqlTransac = sqlTransac & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            sqlTransac = sqlTransac & " GROUP BY TransactionTable.ProjectID "
            sqlTransac = sqlTransac & " ORDER BY TransactionTable.ProjectID; "

            If dsBillingReview.Tables("Transac") IsNot Nothing Then
                dsBillingReview.Tables("Transac").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = sqlTransac
                .Fill(dsBillingReview, "Transac")
            End With

            'Query for the client retainer amount applied to temp table
            sqlTransac = "SELECT TransactionTable.ClientID, Sum(TransactionTable.CRA) AS ClientRetAmtApplied "
            ' Per-client CRA totals over all transactions with a retainer applied, with no
            ' employee control or late-fee filter.
            sqlTransac = sqlTransac & "FROM TransactionTable WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "
            sqlTransac = sqlTransac & "GROUP BY TransactionTable.ClientID "
            sqlTransac = sqlTransac & "ORDER BY TransactionTable.ClientID; "

            If dsBillingReview.Tables("Transac2") IsNot Nothing Then
                dsBillingReview.Tables("Transac2").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = sqlTransac
                .Fill(dsBillingReview, "Transac2")
            End With

            ' Client-level retainer payments: retainer payments whose transaction carries the
            ' ProjectID '{CLIENT RETAINER}', grouped by client. The loop matches on MaxOfClientID
            ' to get the client retainer that can be drawn on.
            Select Case UCase(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    sqlPay = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "
                Case Else
                    sqlPay = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End Select
            sqlPay = sqlPay & "AS MaxOfClientID, Sum(Payment.PayAmt) AS ClientRetPayAmt "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sqlPay = sqlPay & " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                sqlPay = sqlPay & " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                sqlPay = sqlPay & " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If
            sqlPay = sqlPay & "WHERE (((Payment.PayRetainer) = -1) AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sqlPay = sqlPay & " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            sqlPay = sqlPay & " GROUP BY TransactionTable.ClientID "
            sqlPay = sqlPay & " ORDER BY TransactionTable.ClientID;"

            If dsBillingReview.Tables("ClientRetPaid") IsNot Nothing Then
                dsBillingReview.Tables("ClientRetPaid").Clear()
            End If
            With daBillingReview
                .SelectCommand.CommandText = sqlPay
                .Fill(dsBillingReview, "ClientRetPaid")
            End With

            '----- Initialize Arrays -----
            Erase fs_Grp
            ' Every per-row array is released here and reallocated below from the PTran row count,
            ' so no value from a previous load survives in any slot.
            Erase fs_ProjID
            Erase fs_Description
            Erase fs_ConType
            Erase fs_ConAmt
            Erase fs_InvNum
            Erase fs_DueDate
            Erase fs_VenServiceAmt
            Erase fs_VenServiceTaxAmt
            Erase fs_VenExpAmt
            Erase fs_VenExpTaxAmt
            Erase fs_HasRules
            Erase fs_WUD
            Erase fs_ExpMarkup
            Erase fs_ClientRetAvail
            Erase fs_ClientRetApplied
            Erase fs_ActualServiceAmt
            Erase fs_PONum
            Erase fs_Memo2
            Erase fs_TermID
            Erase fs_CurID
            Erase fs_AmtBilled
            Erase fs_AmtPaid
            Erase fs_AmtOwed
            Erase fs_Hrs
            Erase fs_AmtBillable
            Erase fs_Exp
            Erase fs_Retainer
            Erase fs_Discount
            Erase fs_AmtNextDue
            Erase fs_Bill
            Erase fs_Joint
            Erase fs_ClientID
            Erase fs_ProjMgr
            Erase fs_Row
            Erase fs_BillSched
            Erase fs_BSDCounter
            Erase fs_Memo
            Erase fs_RetPaid
            Erase fs_RetApply
            Erase fs_RetAvail
            Erase fs_ExtraAmount
            Erase fs_ExtraAmountBilledToDate
            Erase fs_ServiceAmt
            Erase fs_ExpAmt
            Erase fs_ServiceTaxAmt
            Erase fs_ExpTaxAmt
            Erase fs_ProjJointFlag
            Erase fs_InvDate
            Erase fs_CliConID
            Erase fs_MainServiceTax
            Erase fs_MainExpenseTax
            Erase fs_MainServiceTaxAmt
            Erase fs_MainExpenseTaxAmt
            Erase fs_PercentComplete
            Erase fs_ServiceAmtBilledtoDate
            Erase fs_ExpAmtBilledtoDate
            Erase fs_USEDWUD
            Erase fs_ServiceTaxAmtBilledtoDate
            Erase fs_MSTBilledToDate
            Erase fs_METBilledToDate
            Erase fs_ExpTaxAmtBilledToDate
            Erase fs_RetainageAmt
            Erase fs_retainageTillDate
            Erase fs_fixedFee
            Erase fs_fixedFeeToDate
            Erase fs_ProjectFixedFee
            Erase fs_MaxRetainageAmt
            Erase fs_ExcludeServiceLineTaxes
            Erase fs_ExcludeExpenseLineTaxes
            Erase fs_ExpensesPartOfContract
            Erase fs_SkipCustomInvoiceUpdate
            Erase fs_RetainagePayAmtToDate
            Erase fs_ExtraTaxAmount
            Erase fs_ExtraExpAmount
            Erase fs_ExtraExpTaxAmount
            Erase fs_ExtraTaxAmtBilledToDate
            Erase fs_ExtraExpAmountBilledToDate
            Erase fs_ExtraExpTaxAmtBilledToDate
            Erase gs_LinkTEAttachments
            Erase gs_LinkELAttachments
            Erase fs_ClassID
            Erase fs_ARAccountID
            Erase fs_IncomeAccountID

            strRows_Len = 0
            ' ReDim(n) in VB gives indexes 0 to n, one more slot than PTran has rows. li_CurRow
            ' can reach at most n-1, so every visible row fits.
            strRows_Len = dsBillingReview.Tables("PTran").Rows.Count
            ReDim fs_Grp(strRows_Len)
            ReDim fs_ProjID(strRows_Len)
            ReDim fs_Description(strRows_Len)
            ReDim fs_ConType(strRows_Len)
            ReDim fs_ConAmt(strRows_Len)
            ReDim fs_InvNum(strRows_Len)
            ReDim fs_DueDate(strRows_Len)
            ReDim fs_VenServiceAmt(strRows_Len)
            ReDim fs_VenServiceTaxAmt(strRows_Len)
            ReDim fs_VenExpAmt(strRows_Len)
            ReDim fs_VenExpTaxAmt(strRows_Len)
            ReDim fs_HasRules(strRows_Len)
            ReDim fs_WUD(strRows_Len)
            ReDim fs_ExpMarkup(strRows_Len)
            ReDim fs_ClientRetAvail(strRows_Len)
            ReDim fs_ClientRetApplied(strRows_Len)
            ReDim fs_ActualServiceAmt(strRows_Len)
            ReDim fs_PONum(strRows_Len)
            ReDim fs_Memo2(strRows_Len)
            ReDim fs_TermID(strRows_Len)
            ReDim fs_CurID(strRows_Len)
            ReDim fs_AmtBilled(strRows_Len)
            ReDim fs_AmtPaid(strRows_Len)
            ReDim fs_AmtOwed(strRows_Len)
            ReDim fs_Hrs(strRows_Len)
            ReDim fs_AmtBillable(strRows_Len)
            ReDim fs_Exp(strRows_Len)
            ReDim fs_Retainer(strRows_Len)
            ReDim fs_Discount(strRows_Len)
            ReDim fs_AmtNextDue(strRows_Len)
            ReDim fs_Bill(strRows_Len)
            ReDim fs_Joint(strRows_Len)
            ReDim fs_ClientID(strRows_Len)
            ReDim fs_ParentProject(strRows_Len)
            ReDim fs_PhaseDescription(strRows_Len)
            ReDim fs_ProjectStatus(strRows_Len)
            ReDim fs_ClassID(strRows_Len)
            ReDim fs_ARAccountID(strRows_Len)
            ReDim fs_IncomeAccountID(strRows_Len)
            ReDim fs_ProjMgr(strRows_Len)
            ReDim fs_Row(strRows_Len)
            ReDim fs_BillSched(strRows_Len)
            ReDim fs_BSDCounter(strRows_Len)
            ReDim fs_Memo(strRows_Len)
            ReDim fs_RetPaid(strRows_Len)
            ReDim fs_RetApply(strRows_Len)
            ReDim fs_RetAvail(strRows_Len)
            ReDim fs_ExtraAmount(strRows_Len)
            ReDim fs_ExtraAmountBilledToDate(strRows_Len)
            ReDim fs_ServiceAmt(strRows_Len)
            ReDim fs_ExpAmt(strRows_Len)
            ReDim fs_ServiceTaxAmt(strRows_Len)
            ReDim fs_ExpTaxAmt(strRows_Len)
            ReDim fs_ProjJointFlag(strRows_Len)
            ReDim fs_InvDate(strRows_Len)
            ReDim fs_CliConID(strRows_Len)
            ReDim fs_MainServiceTax(strRows_Len)
            ReDim fs_MainExpenseTax(strRows_Len)
            ReDim fs_MainServiceTaxAmt(strRows_Len)
            ReDim fs_MainExpenseTaxAmt(strRows_Len)
            ReDim fs_PercentComplete(strRows_Len)
            ReDim fs_TotalLabour(strRows_Len)
            ReDim fs_TotalExpense(strRows_Len)
            ReDim fs_ServiceAmtBilledtoDate(strRows_Len)
            ReDim fs_ServiceTaxAmtBilledtoDate(strRows_Len)
            ReDim fs_MSTBilledToDate(strRows_Len)
            ReDim fs_METBilledToDate(strRows_Len)
            ReDim fs_ExpAmtBilledtoDate(strRows_Len)
            ReDim fs_ExpTaxAmtBilledToDate(strRows_Len)
            ReDim fs_USEDWUD(strRows_Len)
            ReDim fs_RetainageAmt(strRows_Len)
            ReDim fs_retainageTillDate(strRows_Len)
            ReDim fs_MaxRetainageAmt(strRows_Len)
            ReDim fs_fixedFee(strRows_Len)
            ReDim fs_fixedFeeToDate(strRows_Len)
            ReDim fs_ProjectFixedFee(strRows_Len)
            ReDim fs_ExcludeServiceLineTaxes(strRows_Len)
            ReDim fs_ExcludeExpenseLineTaxes(strRows_Len)
            ReDim fs_ExpensesPartOfContract(strRows_Len)
            ReDim fs_SkipCustomInvoiceUpdate(strRows_Len)
            ReDim fs_RetainagePayAmtToDate(strRows_Len)
            ReDim fs_ExtraTaxAmount(strRows_Len)
            ReDim fs_ExtraExpAmount(strRows_Len)
            ReDim fs_ExtraExpTaxAmount(strRows_Len)
            ReDim fs_ExtraTaxAmtBilledToDate(strRows_Len)
            ReDim fs_ExtraExpAmountBilledToDate(strRows_Len)
            ReDim fs_ExtraExpTaxAmtBilledToDate(strRows_Len)
            ReDim gs_LinkTEAttachments(strRows_Len)
            ReDim gs_LinkELAttachments(strRows_Len)

            ' li_CurRow is the index of the last kept row: it starts at -1, rises when a project
            ' becomes visible and falls back when a row is dropped for the minimum bill amount, so
            ' the next project reuses that slot. li_RetTot carries a running retainer total from
            ' kept rows into later rows.
            sGrp = ""
            strClientID = ""
            li_CurRow = -1
            li_RowCount = dsBillingReview.Tables("PTran").Rows.Count
            li_RetTot = 0
            For li_index = 0 To li_RowCount - 1
                Dim rowVisible As Boolean
                rowVisible = False
                With dsBillingReview.Tables("PTran")
                    ' Appending "" turns DBNull into an empty string, so projects without an ID or
                    ' client never raise a cast error here.
                    strProjectID = .Rows(li_index).Item("ProjID") & ""
                    strClientID = .Rows(li_index).Item("ClientID") & ""
                    ' A SelectionFlag of -1 later stops the row from being dropped when its amount
                    ' due is below the minimum. A null flag counts as 0.
                    If Not IsDBNull(.Rows(li_index).Item("SelectionFlag")) Then
                        collapserows = CInt(.Rows(li_index).Item("SelectionFlag") & "")
                    Else
                        collapserows = 0
                    End If

                    ' The text box is overwritten for every project that has a fixed-fee total, so
                    ' after the loop it holds the last such value, unless a recurring plus hourly
                    ' project sets it later in the loop.
                    If Not IsDBNull(.Rows(li_index).Item("FixedFeeAmtBilledtoDate")) Then
                        txtFixedFee.Text = .Rows(li_index).Item("FixedFeeAmtBilledtoDate").ToString
                    End If

                    ' Having billable time for this session makes a project visible and claims the
                    ' next slot. Amounts go through FormatNumber, so they are stored as text to
                    ' gs_DecimalPlacesForAmounts places.
                    If dsBillingReview.Tables("PTE").Rows.Count > 0 Then
                        drTEArray = dsBillingReview.Tables("PTE").Select("ProjectID = '" & strProjectID & "'")
                        If drTEArray.Length > 0 Then
                            rowVisible = True
                            li_CurRow = li_CurRow + 1
                            If IsDBNull(drTEArray(0).Item("AmtBillable")) = False Then
                                fs_AmtBillable(li_CurRow) = FormatNumber(drTEArray(0).Item("AmtBillable"), gs_DecimalPlacesForAmounts)
                            Else
                                fs_AmtBillable(li_CurRow) = "0"
                            End If
                            If IsDBNull(drTEArray(0).Item("Hrs")) = False Then
                                fs_Hrs(li_CurRow) = drTEArray(0).Item("Hrs")
                            Else
                                fs_Hrs(li_CurRow) = "0"
                            End If
                            If IsDBNull(drTEArray(0).Item("ServiceAmt")) = False Then
                                fs_ServiceAmt(li_CurRow) = FormatNumber(drTEArray(0).Item("ServiceAmt"), gs_DecimalPlacesForAmounts)
                                fs_ActualServiceAmt(li_CurRow) = fs_ServiceAmt(li_CurRow)
                            Else
                                fs_ServiceAmt(li_CurRow) = "0"
                                fs_ActualServiceAmt(li_CurRow) = "0"
                            End If
                            ' Defaults for a visible time row. WUD and ExpMarkup are only
                            ' recalculated later when a recurring amount or a billing schedule
                            ' replaces the service amount.
                            fs_WUD(li_CurRow) = "1"
                            fs_ExpMarkup(li_CurRow) = "1"
                            ' fs_USEDWUD is -1 when the average WUD is not exactly 1; entries at
                            ' WUD 1 and 0.8 average 0.9 and set it.
                            If IsDBNull(drTEArray(0).Item("AvgofWUD")) = False Then
                                If drTEArray(0).Item("AvgofWUD") <> 1 Then
                                    fs_USEDWUD(li_CurRow) = "-1"
                                Else
                                    fs_USEDWUD(li_CurRow) = "0"
                                End If
                            Else
                                fs_USEDWUD(li_CurRow) = "0"
                            End If
                            If IsDBNull(drTEArray(0).Item("ExtraAmount")) = False Then
                                fs_ExtraAmount(li_CurRow) = drTEArray(0).Item("ExtraAmount")
                            Else
                                fs_ExtraAmount(li_CurRow) = "0"
                            End If
                            If IsDBNull(drTEArray(0).Item("ExtraTaxAmount")) = False Then
                                fs_ExtraTaxAmount(li_CurRow) = drTEArray(0).Item("ExtraTaxAmount")
                            Else
                                fs_ExtraTaxAmount(li_CurRow) = "0"
                            End If
                            ' Service tax is billable minus service: 105.00 - 100.00 gives 5.00.
                            ' CDec parses the formatted text back into numbers using the current
                            ' culture.
                            fs_ServiceTaxAmt(li_CurRow) = CStr(CDec(fs_AmtBillable(li_CurRow)) - CDec(fs_ServiceAmt(li_CurRow)))
                        End If
                    End If

                    If dsBillingReview.Tables("PEL").Rows.Count = 0 Then
                        'Do nothing
                    Else
                        ' Expenses alone also make a project visible; if time entries already
                        ' claimed a slot, the expense values go into that same slot.
                        drELArray = dsBillingReview.Tables("PEL").Select("ProjectID = '" & strProjectID & "'")
                        If drELArray.Length > 0 Then
                            If rowVisible = False Then
                                li_CurRow = li_CurRow + 1
                                rowVisible = True
                            End If
                            If IsDBNull(drELArray(0).Item("Exp")) = False Then
                                fs_Exp(li_CurRow) = drELArray(0).Item("Exp")
                            Else
                                fs_Exp(li_CurRow) = "0"
                            End If
                            If IsDBNull(drELArray(0).Item("ExpAmt")) = False Then
                                fs_ExpAmt(li_CurRow) = drELArray(0).Item("ExpAmt")
                            Else
                                fs_ExpAmt(li_CurRow) = "0"
                            End If
                            If IsDBNull(drELArray(0).Item("ExtraExpAmount")) = False Then
                                fs_ExtraExpAmount(li_CurRow) = drELArray(0).Item("ExtraExpAmount")
                            Else
                                fs_ExtraExpAmount(li_CurRow) = "0"
                            End If
                            If IsDBNull(drELArray(0).Item("ExtraExpTaxAmount")) = False Then
                                fs_ExtraExpTaxAmount(li_CurRow) = drELArray(0).Item("ExtraExpTaxAmount")
                            Else
                                fs_ExtraExpTaxAmount(li_CurRow) = "0"
                            End If
                            ' Expense tax is the charged total less the amount with line taxes
                            ' backed out, e.g. 110 - 100 = 10.
                            fs_ExpTaxAmt(li_CurRow) = CStr(CDec(fs_Exp(li_CurRow)) - CDec(fs_ExpAmt(li_CurRow)))
                        End If
                    End If

                    'vendor forms
                    If dsBillingReview.Tables("VTE").Rows.Count > 0 Then
                        ' Vendor amounts are written to the current slot without claiming one, so
                        ' they only add detail to a row made visible by time or expenses.
                        ' VenServiceTaxAmt is formatted billable minus raw service, e.g. 105 - 100
                        ' = 5.
                        drTEArray = dsBillingReview.Tables("VTE").Select("ProjectID = '" & strProjectID & "'")
                        If drTEArray.Length > 0 Then
                            If IsDBNull(drTEArray(0).Item("VenAmtBillable")) = False Then
                                If IsDBNull(drTEArray(0).Item("VenServiceAmt")) = False Then
                                    fs_VenServiceAmt(li_CurRow) = FormatNumber(drTEArray(0).Item("VenServiceAmt"), gs_DecimalPlacesForAmounts)
                                    fs_VenServiceTaxAmt(li_CurRow) = FormatNumber(drTEArray(0).Item("VenAmtBillable"), gs_DecimalPlacesForAmounts) - drTEArray(0).Item("VenServiceAmt")
                                Else
                                    fs_VenServiceAmt(li_CurRow) = "0"
                                    fs_VenServiceTaxAmt(li_CurRow) = "0"
                                End If
                            Else
                                fs_VenServiceAmt(li_CurRow) = "0"
                                fs_VenServiceTaxAmt(li_CurRow) = "0"
                            End If
                        End If
                    End If
                    If dsBillingReview.Tables("VEL").Rows.Count = 0 Then
                        'Do nothing
                    Else
                        drELArray = dsBillingReview.Tables("VEL").Select("ProjectID = '" & strProjectID & "'")
                        If drELArray.Length > 0 Then
                            If IsDBNull(drELArray(0).Item("VenExp")) = False Then
                                If IsDBNull(drELArray(0).Item("VenExpAmt")) = False Then
                                    fs_VenExpAmt(li_CurRow) = drELArray(0).Item("VenExpAmt")
                                    fs_VenExpTaxAmt(li_CurRow) = drELArray(0).Item("VenExp") - drELArray(0).Item("VenExpAmt")
                                Else
                                    fs_VenExpAmt(li_CurRow) = "0"
                                    fs_VenExpTaxAmt(li_CurRow) = "0"
                                End If
                            Else
                                fs_VenExpAmt(li_CurRow) = "0"
                                fs_VenExpTaxAmt(li_CurRow) = "0"
                            End If
                        End If

                    End If

                    ' A billing schedule can also make a project visible. The first count checks
                    ' for open detail lines (status null, N or L); only then a second count limits
                    ' them to BSDDate on or before today. A project whose open lines are all in
                    ' the future stays hidden through this path.
                    rsBill = "SELECT COUNT(*) FROM BillingScheduleDetail "
                    rsBill = rsBill & "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                    rsBill = rsBill & "(ProjectID='" & strProjectID.Replace("'", "''") & "')"
                    strBill = gf_ExecuteQueryScalar(rsBill, Session("cnGlobal"))
                    If Not (strBill = "") And Not (strBill = "0") Then
                        rsBill = "SELECT Count(*) FROM BillingScheduleDetail "
                        rsBill = rsBill & "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                        rsBill = rsBill & "(ProjectID='" & strProjectID.Replace("'", "''") & "') AND "
                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL"
                                rsBill = rsBill & "(BSDDate <= '" & MakeUSDATE(Today, False) & "')"
                            Case Else
                                rsBill = rsBill & "(BSDDate <= #" & MakeUSDATE(Today, False) & "#)"
                        End Select
                        strBill = gf_ExecuteQueryScalar(rsBill, Session("cnGlobal"))
                        If Not (strBill = "") And Not (strBill = "0") Then
                            If rowVisible = False Then
                                rowVisible = True
                                li_CurRow = li_CurRow + 1
                            End If
                        End If
                    End If

                    If rowVisible Then


                        ' Blank slots become "0" before any arithmetic, because CDbl or CDec of an
                        ' empty string raises a cast error.
                        If fs_AmtBillable(li_CurRow) = "" Then fs_AmtBillable(li_CurRow) = "0"
                        If fs_Hrs(li_CurRow) = "" Then fs_Hrs(li_CurRow) = "0"
                        If fs_Exp(li_CurRow) = "" Then fs_Exp(li_CurRow) = "0"
                        If fs_ExtraAmount(li_CurRow) = "" Then fs_ExtraAmount(li_CurRow) = "0"
                        If fs_ExtraAmountBilledToDate(li_CurRow) = "" Then fs_ExtraAmountBilledToDate(li_CurRow) = "0"
                        If fs_ExtraTaxAmtBilledToDate(li_CurRow) = "" Then fs_ExtraTaxAmtBilledToDate(li_CurRow) = "0"
                        If fs_ExtraExpAmountBilledToDate(li_CurRow) = "" Then fs_ExtraExpAmountBilledToDate(li_CurRow) = "0"
                        If fs_ExtraExpTaxAmtBilledToDate(li_CurRow) = "" Then fs_ExtraExpTaxAmtBilledToDate(li_CurRow) = "0"
                        If fs_ServiceAmt(li_CurRow) = "" Then fs_ServiceAmt(li_CurRow) = "0"
                        If fs_ServiceTaxAmt(li_CurRow) = "" Then fs_ServiceTaxAmt(li_CurRow) = "0"
                        If fs_ActualServiceAmt(li_CurRow) = "" Then fs_ActualServiceAmt(li_CurRow) = "0"
                        If Me.fs_VenServiceAmt(li_CurRow) = "" Then Me.fs_VenServiceAmt(li_CurRow) = "0"
                        If Me.fs_VenServiceTaxAmt(li_CurRow) = "" Then Me.fs_VenServiceTaxAmt(li_CurRow) = "0"
                        If fs_VenExpAmt(li_CurRow) = "" Then fs_VenExpAmt(li_CurRow) = "0"
                        If fs_VenExpTaxAmt(li_CurRow) = "" Then fs_VenExpTaxAmt(li_CurRow) = "0"
                        If fs_ExpAmt(li_CurRow) = "" Then fs_ExpAmt(li_CurRow) = "0"
                        If fs_ExpTaxAmt(li_CurRow) = "" Then fs_ExpTaxAmt(li_CurRow) = "0"
                        If Trim(fs_RetPaid(li_CurRow)) = "" Then fs_RetPaid(li_CurRow) = "0"
                        If Trim(fs_RetApply(li_CurRow)) = "" Then fs_RetApply(li_CurRow) = "0"
                        If fs_ExtraTaxAmount(li_CurRow) = "" Then fs_ExtraTaxAmount(li_CurRow) = "0"
                        If fs_ExtraExpAmount(li_CurRow) = "" Then fs_ExtraExpAmount(li_CurRow) = "0"
                        If fs_ExtraExpTaxAmount(li_CurRow) = "" Then fs_ExtraExpTaxAmount(li_CurRow) = "0"
                        fs_HasRules(li_CurRow) = "0"
                        fs_WUD(li_CurRow) = "1"


                        ' Retainer paid, from the Pay table. When the Pay table is empty the block
                        ' is skipped and the "0" set above stands.
                        If dsBillingReview.Tables("Pay").Rows.Count <> 0 Then
                            drTEArray = dsBillingReview.Tables("Pay").Select("ProjectID = '" & strProjectID & "'")
                            If drTEArray.Length > 0 Then
                                If IsDBNull(drTEArray(0).Item("RetPayAmt")) = False Then
                                    fs_RetPaid(li_CurRow) = drTEArray(0).Item("RetPayAmt")
                                Else
                                    fs_RetPaid(li_CurRow) = "0"
                                End If
                            Else
                                fs_RetPaid(li_CurRow) = "0"
                            End If
                        End If
                        If dsBillingReview.Tables("Transac").Rows.Count <> 0 Then
                            drTEArray = dsBillingReview.Tables("Transac").Select("ProjectID = '" & strProjectID & "'")
                            If drTEArray.Length > 0 Then
                                If IsDBNull(drTEArray(0).Item("RetAmtApplied")) = False Then
                                    fs_RetApply(li_CurRow) = drTEArray(0).Item("RetAmtApplied")
                                Else
                                    fs_RetApply(li_CurRow) = "0"
                                End If
                            Else
                                fs_RetApply(li_CurRow) = "0"
                            End If
                        End If

                        ' Client retainer applied, from the per-client totals. The assignment
                        ' right after this block replaces the value with the running total
                        ' li_RetTot before it is used.
                        If dsBillingReview.Tables("Transac2").Rows.Count <> 0 Then
                            drTEArray = dsBillingReview.Tables("Transac2").Select("ClientID = '" & strClientID & "'")
                            If drTEArray.Length > 0 Then
                                If IsDBNull(drTEArray(0).Item("ClientRetAmtApplied")) = False Then
                                    fs_ClientRetApplied(li_CurRow) = drTEArray(0).Item("ClientRetAmtApplied")
                                Else
                                    fs_ClientRetApplied(li_CurRow) = "0"
                                End If
                            Else
                                fs_ClientRetApplied(li_CurRow) = "0"
                            End If

                        End If
                        ' The client retainer available below is the client's retainer payments
                        ' minus li_RetTot, the retainer consumed by earlier kept rows. Example:
                        ' 1000 paid, 300 used above, gives 700.
                        fs_ClientRetApplied(li_CurRow) = CStr(li_RetTot)
                        If dsBillingReview.Tables("ClientRetPaid").Rows.Count <> 0 Then
                            drTEArray = dsBillingReview.Tables("ClientRetPaid").Select("MaxOfClientID = '" & strClientID & "'")
                            If drTEArray.Length > 0 Then
                                If IsDBNull(drTEArray(0).Item("ClientRetPayAmt")) = False Then
                                    fs_ClientRetAvail(li_CurRow) = drTEArray(0).Item("ClientRetPayAmt") - CDec(fs_ClientRetApplied(li_CurRow))
                                Else
                                    fs_ClientRetAvail(li_CurRow) = "0"
                                End If
                            Else
                                fs_ClientRetAvail(li_CurRow) = "0"
                            End If
                        End If
                        ' Reset after its use above, so only the auto-apply or billing schedule
                        ' steps below record what this row draws from the client retainer.
                        fs_ClientRetApplied(li_CurRow) = "0"
                        fs_Grp(li_CurRow) = ""
                        fs_ProjID(li_CurRow) = .Rows(li_index).Item("ProjID") & ""
                        fs_Description(li_CurRow) = .Rows(li_index).Item("Description") & ""
                        fs_ConType(li_CurRow) = .Rows(li_index).Item("ConType") & ""
                        If Not IsDBNull(.Rows(li_index).Item("TermID")) Then
                            fs_TermID(li_CurRow) = Convert.ToString(.Rows(li_index).Item("TermID"))
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("CurrencyID")) Then
                            fs_CurID(li_CurRow) = Convert.ToString(.Rows(li_index).Item("CurrencyID"))
                        End If
                        fs_PONum(li_CurRow) = .Rows(li_index).Item("ProjectPONum") & ""
                        If IsDBNull(.Rows(li_index).Item("DueDate")) = True Then
                            fs_DueDate(li_CurRow) = ""
                        Else
                            ' Due date is shown in the short date form of the current culture; a
                            ' null date stays blank.
                            fs_DueDate(li_CurRow) = Format(.Rows(li_index).Item("DueDate"), "Short Date")
                        End If
                        ' Joint_Invoice comes from Min in the query, and is assigned without a
                        ' DBNull check.
                        fs_ProjJointFlag(li_CurRow) = .Rows(li_index).Item("Joint_Invoice")
                        fs_PercentComplete(li_CurRow) = .Rows(li_index).Item("PercentComplete") & ""
                        If fs_PercentComplete(li_CurRow) = "" Then fs_PercentComplete(li_CurRow) = "0"
                        fs_MainServiceTax(li_CurRow) = (.Rows(li_index).Item("MainServiceTax") & "")
                        If fs_MainServiceTax(li_CurRow) = "" Then fs_MainServiceTax(li_CurRow) = "0"
                        fs_MainExpenseTax(li_CurRow) = (.Rows(li_index).Item("MainExpenseTax") & "")
                        If fs_MainExpenseTax(li_CurRow) = "" Then fs_MainExpenseTax(li_CurRow) = "0"
                        If Not IsDBNull(.Rows(li_index).Item("ConAmt")) Then
                            fs_ConAmt(li_CurRow) = .Rows(li_index).Item("ConAmt")
                        Else
                            fs_ConAmt(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("AmtBilled")) Then
                            fs_AmtBilled(li_CurRow) = CStr(CDec(.Rows(li_index).Item("AmtBilled")))
                        Else
                            fs_AmtBilled(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("AmtPaid")) Then
                            fs_AmtPaid(li_CurRow) = CStr(CDec(.Rows(li_index).Item("AmtPaid")))
                        Else
                            fs_AmtPaid(li_CurRow) = "0"
                        End If
                        ' Differences under one cent are shown as 0. A null owed amount (no
                        ' transactions) is rebuilt as billed minus paid, which is also 0 in that
                        ' case.
                        If Not IsDBNull(.Rows(li_index).Item("AmtOwed")) Then
                            If Abs(CDbl(.Rows(li_index).Item("AmtOwed"))) < 0.01 Then
                                fs_AmtOwed(li_CurRow) = "0"
                            Else
                                fs_AmtOwed(li_CurRow) = CStr(CDec(.Rows(li_index).Item("AmtOwed")))
                            End If
                        Else
                            fs_AmtOwed(li_CurRow) = CStr(CDec(fs_AmtBilled(li_CurRow)) - CDec(fs_AmtPaid(li_CurRow)))
                            If Abs(CDbl(fs_AmtOwed(li_CurRow))) < 0.01 Then fs_AmtOwed(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ServiceAmtBilledtoDate")) Then
                            fs_ServiceAmtBilledtoDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ServiceAmtBilledtoDate")))
                        Else
                            fs_ServiceAmtBilledtoDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ExpAmtBilledtoDate")) Then
                            fs_ExpAmtBilledtoDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ExpAmtBilledtoDate")))
                        Else
                            fs_ExpAmtBilledtoDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("FixedFeeAmtBilledtoDate")) Then
                            fs_fixedFeeToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("FixedFeeAmtBilledtoDate")))
                        Else
                            fs_fixedFeeToDate(li_CurRow) = "0"
                        End If

                        If Not IsDBNull(.Rows(li_index).Item("ExtraAmountBilledtoDate")) Then
                            fs_ExtraAmountBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ExtraAmountBilledtoDate")))
                        Else
                            fs_ExtraAmountBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ExtraTaxAmtBilledtoDate")) Then
                            fs_ExtraTaxAmtBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ExtraTaxAmtBilledtoDate")))
                        Else
                            fs_ExtraTaxAmtBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ExtraExpAmountBilledtoDate")) Then
                            fs_ExtraExpAmountBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ExtraExpAmountBilledtoDate")))
                        Else
                            fs_ExtraExpAmountBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ExtraExpTaxAmtBilledtoDate")) Then
                            fs_ExtraExpTaxAmtBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ExtraExpTaxAmtBilledtoDate")))
                        Else
                            fs_ExtraExpTaxAmtBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ServiceTaxAmtBilledtoDate")) Then
                            fs_ServiceTaxAmtBilledtoDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ServiceTaxAmtBilledtoDate")))
                        Else
                            fs_ServiceTaxAmtBilledtoDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("MSTBilledToDate")) Then
                            fs_MSTBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("MSTBilledToDate")))
                        Else
                            fs_MSTBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("METBilledToDate")) Then
                            fs_METBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("METBilledToDate")))
                        Else
                            fs_METBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("ExpTaxAmtBilledToDate")) Then
                            fs_ExpTaxAmtBilledToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("ExpTaxAmtBilledToDate")))
                        Else
                            fs_ExpTaxAmtBilledToDate(li_CurRow) = "0"
                        End If
                        If Not IsDBNull(.Rows(li_index).Item("RetainagePayAmtToDate")) Then
                            fs_RetainagePayAmtToDate(li_CurRow) = CStr(CDec(.Rows(li_index).Item("RetainagePayAmtToDate")))
                        Else
                            fs_RetainagePayAmtToDate(li_CurRow) = "0"
                        End If
                        fs_Retainer(li_CurRow) = "0"
                        fs_Discount(li_CurRow) = "0"
                        fs_Bill(li_CurRow) = "0"
                        fs_Joint(li_CurRow) = "0"
                        fs_ClientID(li_CurRow) = (.Rows(li_index).Item("ClientID") & "")

                        fs_ParentProject(li_CurRow) = (.Rows(li_index).Item("ParentProject") & "")

                        fs_PhaseDescription(li_CurRow) = (.Rows(li_index).Item("PhaseDescription") & "")

                        fs_ProjectStatus(li_CurRow) = (.Rows(li_index).Item("ProjectStatus") & "")

                        ' Null class gives an empty ID; null AR or income accounts fall back to
                        ' ccARAccount and ccDefaultIncomeAccount.
                        fs_ClassID(li_CurRow) = If(.Rows(li_index).Item("ClassID") Is DBNull.Value,
                            "",
                            .Rows(li_index).Item("ClassID").ToString())

                        fs_ARAccountID(li_CurRow) = If(.Rows(li_index).Item("ARAccountID") Is DBNull.Value,
                            ccARAccount,
                            .Rows(li_index).Item("ARAccountID").ToString())

                        fs_IncomeAccountID(li_CurRow) = If(.Rows(li_index).Item("IncomeAccountID") Is DBNull.Value,
                            ccDefaultIncomeAccount,
                            .Rows(li_index).Item("IncomeAccountID").ToString())

                        gs_LinkTEAttachments(li_CurRow) = (.Rows(li_index).Item("LinkTEToInvoices") & "")
                        gs_LinkELAttachments(li_CurRow) = (.Rows(li_index).Item("LinkELToInvoices") & "")

                        fs_CliConID(li_CurRow) = (.Rows(li_index).Item("CliConID") & "")
                        fs_ProjMgr(li_CurRow) = (.Rows(li_index).Item("ProjMgr") & "")
                        ' Each row records its own slot index as text for later reference.
                        fs_Row(li_CurRow) = CStr(li_CurRow)
                        fs_Memo(li_CurRow) = ""
                        fs_Memo2(li_CurRow) = ""
                        ' Project retainer available is paid minus applied, never negative: 500
                        ' paid and 200 applied gives 300; 500 paid and 650 applied gives 0.
                        If CDbl(fs_RetPaid(li_CurRow)) - CDbl(fs_RetApply(li_CurRow)) < 0 Then
                            fs_RetAvail(li_CurRow) = "0"
                        Else
                            fs_RetAvail(li_CurRow) = CStr(CDbl(fs_RetPaid(li_CurRow)) - CDbl(fs_RetApply(li_CurRow)))
                        End If
                        ' When retainer payments exist they are taken out of the amount paid and
                        ' the owed amount is rebuilt. Example: billed 1000, paid 800 including a
                        ' 300 retainer, gives paid 500 and owed 500.
                        If fs_RetPaid(li_CurRow) <> "0" Then
                            fs_AmtPaid(li_CurRow) = CStr(CDbl(fs_AmtPaid(li_CurRow)) - CDbl(fs_RetPaid(li_CurRow)))
                            fs_AmtOwed(li_CurRow) = CStr(CDbl(fs_AmtBilled(li_CurRow)) - CDbl(fs_AmtPaid(li_CurRow)))
                        End If
                        ' Starting amount due is time billable with line taxes plus expenses.
                        ' Recurring amounts, retainers, billing schedules and main taxes adjust it
                        ' below.
                        fs_AmtNextDue(li_CurRow) = CStr(CDbl(fs_AmtBillable(li_CurRow)) + CDbl(fs_Exp(li_CurRow)))

                        ' Recurring contract types replace the service split with the project's
                        ' recurring amount. The match is done on the upper-cased type. HasRules
                        ' becomes -1 whenever a recurring amount is set, even one of 0, but no
                        ' amounts change for a 0 or missing amount.
                        If fs_ConType(li_CurRow) <> "" Then
                            Select Case UCase(fs_ConType(li_CurRow))
                                Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE", "RECURRING + HOURLY"
                                    If Not IsDBNull(.Rows(li_index).Item("RecurrAmt")) Then
                                        rsBill = .Rows(li_index).Item("RecurrAmt")
                                        fs_HasRules(li_CurRow) = "-1"
                                    Else
                                        rsBill = ""
                                    End If
                                    If Not (rsBill = "") And Not (rsBill = "0") Then
                                        ' db_RetAvail is reused here as the service tax ratio,
                                        ' e.g. 5 / 100 = 0.05. A zero tax gives ratio 0 without
                                        ' dividing, so a zero service amount is only divided when
                                        ' tax is non-zero.
                                        If CDec(fs_ServiceTaxAmt(li_CurRow)) = 0 Then
                                            db_RetAvail = 0
                                        Else
                                            db_RetAvail = CDec(fs_ServiceTaxAmt(li_CurRow)) / CDec(fs_ServiceAmt(li_CurRow))
                                        End If
                                        ' Outside Recurring + Hourly, the recurring amount is
                                        ' split into service and tax by the ratio: 210 / 1.05 =
                                        ' 200 service and 10 tax.
                                        If fs_ConType(li_CurRow).ToUpper <> "RECURRING + HOURLY" Then
                                            fs_ServiceAmt(li_CurRow) = CStr(CDec(rsBill) / (1 + db_RetAvail))
                                            fs_ServiceTaxAmt(li_CurRow) = CStr(CDec(rsBill) - CDec(fs_ServiceAmt(li_CurRow)))
                                        End If
                                        ' Recurring + Expense bills the recurring amount plus
                                        ' expenses, e.g. 210 + 50 = 260, keeping the 200 / 10
                                        ' split.
                                        If fs_ConType(li_CurRow).ToUpper = "RECURRING + EXPENSE" Then
                                            fs_AmtNextDue(li_CurRow) = CStr(CDbl(rsBill) + CDbl(fs_Exp(li_CurRow)))
                                        ElseIf fs_ConType(li_CurRow).ToUpper = "RECURRING + HOURLY" Then
                                            fs_AmtNextDue(li_CurRow) = CStr(CDbl(CStr(CDbl(rsBill) + CDbl(fs_Exp(li_CurRow)))) + CDbl(fs_ServiceAmt(li_CurRow)) + CDbl(fs_ServiceTaxAmt(li_CurRow)))
                                            fs_ServiceAmt(li_CurRow) = CStr(CDbl(fs_ServiceAmt(li_CurRow)) + CDbl(rsBill))
                                            fs_fixedFee(li_CurRow) = CStr(CDbl(rsBill))
                                            txtFixedFee.Text = fs_fixedFee(li_CurRow).ToString
                                        Else
                                            fs_AmtNextDue(li_CurRow) = rsBill
                                            rsBill = CStr(CDbl(rsBill) - CDbl(fs_Exp(li_CurRow)))
                                            fs_ServiceAmt(li_CurRow) = CStr(CDec(rsBill) / (1 + db_RetAvail))
                                            fs_ServiceTaxAmt(li_CurRow) = CStr(CDec(rsBill) - CDec(fs_ServiceAmt(li_CurRow)))
                                        End If
                                        ' A negative tax share, as when expenses exceed the
                                        ' recurring amount, is cleared. The service then takes the
                                        ' whole remainder: recurring 100 with 150 in expenses
                                        ' gives service -50 and tax 0.
                                        If CDec(fs_ServiceTaxAmt(li_CurRow)) < 0 Then
                                            fs_ServiceTaxAmt(li_CurRow) = "0"
                                            fs_ServiceAmt(li_CurRow) = CDec(rsBill)
                                        End If

                                        ' WUD is recomputed as the new service amount over the
                                        ' service amount from time entries, e.g. 200 / 160 = 1.25.
                                        ' With skipWUDXtraTE set, extra amounts are taken out of
                                        ' both sides first. A zero base or any parse error gives
                                        ' "1".
                                        Try
                                            If ViewState("skipWUDXtraTE") = True Then
                                                If (Decimal.Parse(fs_ActualServiceAmt(li_CurRow) - fs_ExtraAmount(li_CurRow), System.Globalization.NumberStyles.Currency)) > 0 Then
                                                    fs_WUD(li_CurRow) = Convert.ToDouble(Decimal.Divide(Decimal.Parse(fs_ServiceAmt(li_CurRow) - fs_ExtraAmount(li_CurRow), System.Globalization.NumberStyles.Currency), Decimal.Parse(fs_ActualServiceAmt(li_CurRow) - fs_ExtraAmount(li_CurRow), System.Globalization.NumberStyles.Currency))).ToString()
                                                Else
                                                    fs_WUD(li_CurRow) = "1"
                                                End If
                                            Else
                                                If Decimal.Parse(fs_ActualServiceAmt(li_CurRow), System.Globalization.NumberStyles.Currency) > 0 Then
                                                    fs_WUD(li_CurRow) = Convert.ToDouble(Decimal.Divide(Decimal.Parse(fs_ServiceAmt(li_CurRow), System.Globalization.NumberStyles.Currency), Decimal.Parse(fs_ActualServiceAmt(li_CurRow), System.Globalization.NumberStyles.Currency))).ToString()
                                                Else
                                                    fs_WUD(li_CurRow) = "1"
                                                End If
                                            End If
                                        Catch ex As Exception
                                            fs_WUD(li_CurRow) = "1"
                                        End Try

                                        fs_ExpMarkup(li_CurRow) = "1"
                                    End If
                            End Select
                        End If

                        ' With the auto-apply retainer setting on, retainers are taken off a
                        ' non-negative amount due: first the project retainer, then the client
                        ' retainer. Due 1000 with project 300 and client 500 leaves 200 due and
                        ' 800 applied. Due 400 leaves 100 after the project retainer, so 100 of
                        ' the client retainer is used and 400 stays available.
                        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, "") = True Then

                            If CDbl(fs_AmtNextDue(li_CurRow)) >= 0 And (CDbl(fs_RetAvail(li_CurRow)) + CDbl(fs_ClientRetAvail(li_CurRow))) > 0 Then 'check the amounts are correct
                                If CDbl(fs_AmtNextDue(li_CurRow)) >= CDbl(fs_RetAvail(li_CurRow)) Then
                                    fs_AmtNextDue(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow)) - CDbl(fs_RetAvail(li_CurRow))
                                    fs_Retainer(li_CurRow) = CDbl(fs_RetAvail(li_CurRow))

                                    If CDbl(fs_AmtNextDue(li_CurRow)) >= CDbl(fs_ClientRetAvail(li_CurRow)) Then
                                        ' The client retainer used by this row is also stored in
                                        ' Session under a key built from fs_ClientRetApplied plus
                                        ' the row index, so other code can read it per row.
                                        Session("fs_ClientRetApplied" & CStr(li_CurRow)) = CStr(CDbl(fs_ClientRetAvail(li_CurRow)))
                                        fs_AmtNextDue(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow)) - CDbl(fs_ClientRetAvail(li_CurRow))
                                        fs_Retainer(li_CurRow) += CDbl(fs_ClientRetAvail(li_CurRow))
                                    Else
                                        fs_ClientRetAvail(li_CurRow) = CDbl(fs_ClientRetAvail(li_CurRow)) - CDbl(fs_AmtNextDue(li_CurRow))
                                        fs_ClientRetApplied(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow))
                                        Session("fs_ClientRetApplied" & CStr(li_CurRow)) = CStr(CDbl(fs_AmtNextDue(li_CurRow)))
                                        fs_Retainer(li_CurRow) += CDbl(fs_AmtNextDue(li_CurRow))
                                        fs_AmtNextDue(li_CurRow) = "0"
                                    End If
                                Else
                                    fs_RetAvail(li_CurRow) = CDbl(fs_RetAvail(li_CurRow)) - CDbl(fs_AmtNextDue(li_CurRow))
                                    fs_Retainer(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow))
                                    fs_AmtNextDue(li_CurRow) = "0"
                                End If
                            End If


                        End If
                        '-------------- Verify ExpPartOfContract for current project --------------
                        SQLQuery = "SELECT ExpPartofContract FROM Project " & " WHERE ProjectID = '" & fs_ProjID(li_CurRow).Replace("'", "''") & "'"
                        If CDbl(gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))) = True Then
                            fs_ExpensesPartOfContract(li_CurRow) = 1
                        Else
                            fs_ExpensesPartOfContract(li_CurRow) = 0
                        End If

                        SQLQuery = "SELECT MSTNoItemTax from Project where ProjectID = '" & fs_ProjID(li_CurRow).Replace("'", "''") & "'"
                        If CDbl(gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))) = True Then
                            fs_ExcludeServiceLineTaxes(li_CurRow) = 1
                        Else
                            fs_ExcludeServiceLineTaxes(li_CurRow) = 0
                        End If

                        SQLQuery = "SELECT METNoItemTax from Project where ProjectID = '" & fs_ProjID(li_CurRow).Replace("'", "''") & "'"
                        If CDbl(gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))) = True Then
                            fs_ExcludeExpenseLineTaxes(li_CurRow) = 1
                        Else
                            fs_ExcludeExpenseLineTaxes(li_CurRow) = 0
                        End If

                        '-------------- Search for Billing Schedule --------------
                        Dim blnBilledByBS As Boolean = False

                        ' Defaults for a project without a schedule. Slot 0 of
                        ' fd_ClientRetainerMinus is zeroed for every row, because it is the
                        ' fallback slot when this row's client is not yet in the tracking array.
                        fs_BillSched(li_CurRow) = "0"
                        fs_BSDCounter(li_CurRow) = Nothing 'set to null as default
                        fd_ClientRetainerMinus(0) = New Decimal(0)
                        If fi_BillSchedCount > 0 Then
                            ' Only the first schedule entry whose project matches is used; Exit
                            ' For ends the search once the row has been priced from it.
                            For i = 0 To fi_BillSchedCount - 1
                                If fs_BillSchedProjects(i) = fs_ProjID(li_CurRow) Then

                                    fs_HasRules(li_CurRow) = "-1" 'Code for Billing schedule
                                    fs_BillSched(li_CurRow) = True

                                    ' BinarySearch returns a negative index when the client is
                                    ' absent; that maps to slot 0, which was just zeroed, so
                                    ' nothing is subtracted.
                                    Dim IndexOfCurrentClientInArray As Integer = Array.BinarySearch(fs_ClientRetainerMinusClient, fs_ClientID(li_CurRow))

                                    If IndexOfCurrentClientInArray < 0 Then
                                        IndexOfCurrentClientInArray = 0
                                    End If

                                    ' Client retainer already consumed by earlier scheduled rows
                                    ' of the same client is taken out before this row draws on it.
                                    fs_ClientRetAvail(li_CurRow) = fs_ClientRetAvail(li_CurRow) - Convert.ToDouble(fd_ClientRetainerMinus(IndexOfCurrentClientInArray))

                                    ' If the scheduled retainer exceeds what is available, all
                                    ' available retainer is applied and the shortfall goes back
                                    ' onto the amount due. Scheduled retainer 500, project 100,
                                    ' client 200 gives 300 applied and due = schedule amount 1000
                                    ' + 200 = 1200.
                                    If Convert.ToDecimal(fs_bsRetainer(i)) > Convert.ToDecimal(fs_RetAvail(li_CurRow)) + Convert.ToDecimal(fs_ClientRetAvail(li_CurRow)) Then
                                        fs_Retainer(li_CurRow) = (Convert.ToDecimal(fs_RetAvail(li_CurRow)) + Convert.ToDecimal(fs_ClientRetAvail(li_CurRow))).ToString()
                                        fs_AmtNextDue(li_CurRow) = Convert.ToString(Convert.ToDecimal(fs_BillSchedAmount(i)) + (Convert.ToDecimal(fs_bsRetainer(i)) - Convert.ToDecimal(fs_Retainer(li_CurRow))))

                                        ' A client seen for the first time is appended to the name
                                        ' and amount arrays (ReDim Preserve), and its running
                                        ' total starts at 0 before this row's use is added.
                                        If IndexOfCurrentClientInArray = 0 Then
                                            ReDim Preserve fs_ClientRetainerMinusClient(UBound(fs_ClientRetainerMinusClient) + 1)
                                            fs_ClientRetainerMinusClient(fs_ClientRetainerMinusClient.Length - 1) = fs_ClientID(li_CurRow)
                                            ReDim Preserve fd_ClientRetainerMinus(fd_ClientRetainerMinus.Length)
                                            fd_ClientRetainerMinus(fd_ClientRetainerMinus.Length - 1) = 0
                                            IndexOfCurrentClientInArray = fd_ClientRetainerMinus.Length - 1
                                        End If

                                        fd_ClientRetainerMinus(IndexOfCurrentClientInArray) = fd_ClientRetainerMinus(IndexOfCurrentClientInArray) + CDbl(fs_ClientRetAvail(li_CurRow))
                                        fs_ClientRetApplied(li_CurRow) = fs_ClientRetAvail(li_CurRow)

                                    Else
                                        fs_Retainer(li_CurRow) = fs_bsRetainer(i)

                                        If Convert.ToDecimal(fs_bsRetainer(i)) > Convert.ToDecimal(fs_RetAvail(li_CurRow)) Then
                                            fs_ClientRetApplied(li_CurRow) = Convert.ToDecimal(fs_Retainer(li_CurRow)) - Convert.ToDecimal(fs_RetAvail(li_CurRow))
                                        End If

                                        If IndexOfCurrentClientInArray = 0 Then
                                            ReDim Preserve fs_ClientRetainerMinusClient(UBound(fs_ClientRetainerMinusClient) + 1)
                                            fs_ClientRetainerMinusClient(fs_ClientRetainerMinusClient.Length - 1) = fs_ClientID(li_CurRow)
                                            ReDim Preserve fd_ClientRetainerMinus(fd_ClientRetainerMinus.Length)
                                            fd_ClientRetainerMinus(fd_ClientRetainerMinus.Length - 1) = 0
                                            IndexOfCurrentClientInArray = fd_ClientRetainerMinus.Length - 1
                                        End If

                                        fd_ClientRetainerMinus(IndexOfCurrentClientInArray) = fd_ClientRetainerMinus(IndexOfCurrentClientInArray) + CDbl(fs_ClientRetApplied(li_CurRow))
                                        fs_AmtNextDue(li_CurRow) = fs_BillSchedAmount(i)
                                    End If
                                    ' The schedule line's counter and notes travel with the row,
                                    ' so the line can be tied to the invoice that is produced.
                                    fs_BSDCounter(li_CurRow) = fs_BSDCounterReal(i) 'tfs3533
                                    fs_Memo(li_CurRow) = fs_BSDNotes(i)
                                    ' Expenses are added to the scheduled amount when the line's
                                    ' flag is anything other than -1.
                                    If fi_BSDInclExp(i) <> -1 Then
                                        fs_AmtNextDue(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow)) + CDbl(fs_Exp(li_CurRow))
                                    End If
                                    ' Under the same flag test, extra-work time for this project
                                    ' and session is summed with line taxes, rounded to 2 places,
                                    ' and added only if positive. An empty result counts as 0.
                                    If fi_BSDInclExtra(i) <> -1 Then
                                        SQLQuery = "SELECT SUM(ROUND((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                                        SQLQuery = SQLQuery + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))," & CStr(2) & ")) AS AmtXtraBillable FROM TimeEntry "
                                        Select Case UCase(Session("gs_DataProvider"))
                                            Case "SQL"
                                                SQLQuery = SQLQuery + "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.BRID)='{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1)  AND ((TimeEntry.TEXtraWork)=-1) AND "
                                            Case Else
                                                SQLQuery = SQLQuery + "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1)  AND ((TimeEntry.TEXtraWork)=-1) AND "
                                        End Select
                                        Select Case UCase(Session("gs_DataProvider"))
                                            Case "SQL"
                                                SQLQuery = SQLQuery & "((TimeEntry.TEDate) Between '" & da_DateFrom & "' And '" & da_DateTo & "') AND "
                                            Case Else
                                                SQLQuery = SQLQuery & "((TimeEntry.TEDate) Between #" & da_DateFrom & "# And #" & da_DateTo & "#) AND "
                                        End Select
                                        SQLQuery = SQLQuery & " TimeEntry.ProjectID = '" & fs_ProjID(li_CurRow).Replace("'", "''") & "' "
                                        Select Case UCase(Session("gs_DataProvider"))
                                            Case "SQL"
                                                SQLQuery = SQLQuery & " AND ((TimeEntry.TEPosted)=-1)) "
                                            Case Else
                                                SQLQuery = SQLQuery & " AND ((TimeEntry.TEPosted)=-1)) "
                                        End Select
                                        rsTimeEntry = gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))
                                        If rsTimeEntry = "" Then
                                            rsTimeEntry = "0"
                                        End If
                                        If CDbl(rsTimeEntry) > 0 Then
                                            fs_AmtNextDue(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow)) + CDbl(rsTimeEntry)
                                        End If
                                    End If
                                    ' The pre-retainer, tax-inclusive service portion is rebuilt
                                    ' as due minus expenses plus retainer, then split using the
                                    ' time-entry tax ratio. 1050 at ratio 0.05 gives tax 1050 -
                                    ' 1000 = 50 and service 1000; a negative tax becomes 0.
                                    ds_wud = CDbl(fs_AmtNextDue(li_CurRow)) - CDbl(fs_Exp(li_CurRow)) + CDbl(fs_Retainer(li_CurRow))
                                    If CDbl(fs_ServiceAmt(li_CurRow)) <> 0 Then
                                        ds_pcent = CDbl(fs_ServiceTaxAmt(li_CurRow)) / CDbl(fs_ServiceAmt(li_CurRow))
                                    Else
                                        ds_pcent = 0
                                    End If
                                    fs_ServiceTaxAmt(li_CurRow) = CStr((ds_wud) - (ds_wud) / (1 + ds_pcent))
                                    If CDec(fs_ServiceTaxAmt(li_CurRow)) < 0 Then
                                        fs_ServiceTaxAmt(li_CurRow) = "0"
                                    End If
                                    fs_ServiceAmt(li_CurRow) = CStr((ds_wud) - CDbl(fs_ServiceTaxAmt(li_CurRow)))
                                    ' WUD is recomputed as in the recurring branch: the new
                                    ' service amount over the time-entry service amount, with
                                    ' extras removed when skipWUDXtraTE is set, and "1" when the
                                    ' base is not positive.
                                    If Me.ViewState("skipWUDXtraTE") = True Then
                                        If Decimal.Parse(fs_ActualServiceAmt(li_CurRow) - fs_ExtraAmount(li_CurRow), System.Globalization.NumberStyles.Currency) > 0 Then
                                            fs_WUD(li_CurRow) = Convert.ToDouble(Decimal.Divide(Decimal.Parse(fs_ServiceAmt(li_CurRow) - fs_ExtraAmount(li_CurRow), System.Globalization.NumberStyles.Currency), Decimal.Parse(fs_ActualServiceAmt(li_CurRow) - fs_ExtraAmount(li_CurRow), System.Globalization.NumberStyles.Currency))).ToString()
                                        Else
                                            fs_WUD(li_CurRow) = "1"
                                        End If
                                    Else
                                        If Decimal.Parse(fs_ActualServiceAmt(li_CurRow), System.Globalization.NumberStyles.Currency) > 0 Then
                                            fs_WUD(li_CurRow) = Convert.ToDouble(Decimal.Divide(Decimal.Parse(fs_ServiceAmt(li_CurRow), System.Globalization.NumberStyles.Currency), Decimal.Parse(fs_ActualServiceAmt(li_CurRow), System.Globalization.NumberStyles.Currency))).ToString()
                                        Else
                                            fs_WUD(li_CurRow) = "1"
                                        End If
                                    End If
                                    fs_ExpMarkup(li_CurRow) = "1"

                                    ' Main service tax is a percentage of the service amount alone
                                    ' when line taxes are excluded, or of service plus line tax
                                    ' otherwise. At 8%, with 1000 service and 50 tax, that gives
                                    ' 80 or 84.
                                    If CBool(fs_ExcludeServiceLineTaxes(li_CurRow)) = True Then
                                        fs_MainServiceTaxAmt(li_CurRow) = CDbl(fs_ServiceAmt(li_CurRow)) * CDbl(fs_MainServiceTax(li_CurRow)) / 100
                                    Else
                                        fs_MainServiceTaxAmt(li_CurRow) = (CDbl(fs_ServiceTaxAmt(li_CurRow)) + CDbl(fs_ServiceAmt(li_CurRow))) * (CDbl(fs_MainServiceTax(li_CurRow)) / 100)
                                    End If

                                    If fs_MainExpenseTaxAmt(li_CurRow) Is Nothing Then
                                        fs_MainExpenseTaxAmt(li_CurRow) = 0
                                    End If

                                    ' Main expense tax follows the same rule, based on the expense
                                    ' amount with or without its line taxes.
                                    If fs_ExcludeExpenseLineTaxes(li_CurRow) = "1" Then
                                        fs_MainExpenseTaxAmt(li_CurRow) = CDec((CDbl(fs_MainExpenseTax(li_CurRow)) / 100) * CDbl(fs_ExpAmt(li_CurRow)))
                                    Else
                                        fs_MainExpenseTaxAmt(li_CurRow) = CDec((CDbl(fs_MainExpenseTax(li_CurRow)) / 100) * (CDec(fs_ExpAmt(li_CurRow)) + CDec(fs_ExpTaxAmt(li_CurRow))))
                                    End If
                                    ' Each main tax is rounded by formatting it as currency to
                                    ' gs_DecimalPlacesForAmounts places and parsing it back with
                                    ' NumberStyles.Currency, so 84.456 at 2 places becomes 84.46.
                                    fs_MainServiceTaxAmt(li_CurRow) = CStr(Double.Parse(FormatCurrency(fs_MainServiceTaxAmt(li_CurRow), gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))
                                    fs_MainExpenseTaxAmt(li_CurRow) = CStr(Double.Parse(FormatCurrency(fs_MainExpenseTaxAmt(li_CurRow), gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))

                                    ' The rounded main taxes are added to the scheduled amount
                                    ' due. Setting blnBilledByBS makes the later main-tax step
                                    ' call fp_CalculateFinalMST instead of recomputing the taxes.
                                    fs_AmtNextDue(li_CurRow) = CDbl(fs_AmtNextDue(li_CurRow)) + CDbl(fs_MainServiceTaxAmt(li_CurRow)) + CDbl(fs_MainExpenseTaxAmt(li_CurRow))
                                    blnBilledByBS = True
                                    Exit For
                                End If
                            Next
                        End If

                        ' The fixed-fee types are matched by exact, case-sensitive text. The
                        ' project's fixed fee and the fixed fee billed to date are loaded before
                        ' fp_calculateFixedFee uses them for this row.
                        If (fs_ConType(li_CurRow) = "Cost + Fixed Fee") Or fs_ConType(li_CurRow) = "Cost + Percentage" Then
                            SQLQuery = "SELECT FixedFee FROM Project WHERE ProjectID = '" & fs_ProjID(li_CurRow).Replace("'", "''") & "'"
                            fs_ProjectFixedFee(li_CurRow) = gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))

                            If dsBillingReview.Tables("PTran").Rows.Count <> 0 Then
                                drTEArray = dsBillingReview.Tables("PTran").Select("ProjID = '" & strProjectID & "'")
                                If drTEArray.Length > 0 Then
                                    If IsDBNull(drTEArray(0).Item("FixedFeeToDate")) = False Then
                                        fs_fixedFeeToDate(li_CurRow) = drTEArray(0).Item("FixedFeeToDate")
                                    Else
                                        fs_fixedFeeToDate(li_CurRow) = "0"
                                    End If
                                Else
                                    fs_fixedFeeToDate(li_CurRow) = "0"
                                End If
                            End If

                            fp_calculateFixedFee(li_CurRow)
                        Else

                            ' Other types clear the fixed fee, except Recurring + Hourly, which
                            ' keeps the value the recurring branch set.
                            If (fs_ConType(li_CurRow) <> "Recurring + Hourly") Then
                                fs_fixedFee(li_CurRow) = "0"
                            End If
                        End If

                        ' The retainage cap and the retainage to date are loaded for
                        ' fp_calculateRetainage below. The to-date value falls back to "0" when
                        ' PTran has no matching row.
                        SQLQuery = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" & fs_ProjID(li_CurRow).Replace("'", "''") & "'"
                        fs_MaxRetainageAmt(li_CurRow) = gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))

                        If dsBillingReview.Tables("PTran").Rows.Count <> 0 Then
                            drTEArray = dsBillingReview.Tables("PTran").Select("ProjID = '" & strProjectID & "'")
                            If drTEArray.Length > 0 Then
                                If IsDBNull(drTEArray(0).Item("RetainageAmountToDate")) = False Then
                                    fs_retainageTillDate(li_CurRow) = drTEArray(0).Item("RetainageAmountToDate")
                                Else
                                    fs_retainageTillDate(li_CurRow) = "0"
                                End If
                            Else
                                fs_retainageTillDate(li_CurRow) = "0"
                            End If
                        End If

                        ' Rows not priced by a schedule get their main taxes here, using the same
                        ' percentage base rules as the schedule branch. Values under one cent
                        ' become 0, the taxes are rounded to gs_DecimalPlacesForAmounts, and both
                        ' are added to the amount due.
                        If Not blnBilledByBS Then
                            Dim servAmt As Decimal
                            Dim expAmt As Decimal
                            Dim mainServCalcAmt As String
                            Dim mainExpCalcAmt As String
                            servAmt = CDec(fs_ServiceAmt(li_CurRow)) + CDec(fs_ServiceTaxAmt(li_CurRow))
                            expAmt = CDec(fs_ExpAmt(li_CurRow)) + CDec(fs_ExpTaxAmt(li_CurRow))

                            If fs_ExcludeServiceLineTaxes(li_CurRow) = "1" Then
                                mainServCalcAmt = CStr(CDec((CDbl(fs_MainServiceTax(li_CurRow)) / 100) * CDbl(fs_ServiceAmt(li_CurRow))))
                            Else
                                mainServCalcAmt = CStr(CDec((CDbl(fs_MainServiceTax(li_CurRow)) / 100) * CDec(servAmt)))
                            End If

                            If fs_ExcludeExpenseLineTaxes(li_CurRow) = "1" Then
                                mainExpCalcAmt = CStr(CDec((CDbl(fs_MainExpenseTax(li_CurRow)) / 100) * CDbl(fs_ExpAmt(li_CurRow))))
                            Else
                                mainExpCalcAmt = CStr(CDec((CDbl(fs_MainExpenseTax(li_CurRow)) / 100) * CDec(expAmt)))
                            End If

                            If Abs(CDbl(mainServCalcAmt)) < 0.01 Then mainServCalcAmt = "0"
                            If Abs(CDbl(mainExpCalcAmt)) < 0.01 Then mainExpCalcAmt = "0"

                            mainServCalcAmt = CStr(Double.Parse(FormatCurrency(mainServCalcAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))
                            mainExpCalcAmt = CStr(Double.Parse(FormatCurrency(mainExpCalcAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))

                            fs_AmtNextDue(li_CurRow) = CDec(fs_AmtNextDue(li_CurRow)) + CDec(mainServCalcAmt) + CDec(mainExpCalcAmt)
                            fs_MainServiceTaxAmt(li_CurRow) = CStr(Double.Parse(FormatCurrency(mainServCalcAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))
                            fs_MainExpenseTaxAmt(li_CurRow) = CStr(Double.Parse(FormatCurrency(mainExpCalcAmt, gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))
                        Else
                            fp_CalculateFinalMST(li_CurRow)
                        End If

                        ' Retainage is worked out after the amount due includes its main taxes.
                        fp_calculateRetainage(li_CurRow)

                        ' Remaining amounts under one cent are shown as 0 so rounding residues
                        ' such as 0.004 do not appear in the grid.
                        If Abs(CDbl(fs_ExtraAmount(li_CurRow))) < 0.01 Then fs_ExtraAmount(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExtraAmountBilledToDate(li_CurRow))) < 0.01 Then fs_ExtraAmountBilledToDate(li_CurRow) = "0"
                        If Abs(CDbl(fs_ServiceAmt(li_CurRow))) < 0.01 Then fs_ServiceAmt(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExpAmt(li_CurRow))) < 0.01 Then fs_ExpAmt(li_CurRow) = "0"
                        If Abs(CDbl(fs_ServiceTaxAmt(li_CurRow))) < 0.01 Then fs_ServiceTaxAmt(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExpTaxAmt(li_CurRow))) < 0.01 Then fs_ExpTaxAmt(li_CurRow) = "0"
                        ' The invoice date defaults to today in short date form.
                        fs_InvDate(li_CurRow) = Format(CDate(Now()), "Short Date")
                        If Abs(CDbl(fs_ExtraTaxAmount(li_CurRow))) < 0.01 Then fs_ExtraTaxAmount(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExtraExpAmount(li_CurRow))) < 0.01 Then fs_ExtraExpAmount(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExtraExpTaxAmount(li_CurRow))) < 0.01 Then fs_ExtraExpTaxAmount(li_CurRow) = "0"

                        If Abs(CDbl(fs_ExtraTaxAmtBilledToDate(li_CurRow))) < 0.01 Then fs_ExtraTaxAmtBilledToDate(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExtraExpAmountBilledToDate(li_CurRow))) < 0.01 Then fs_ExtraExpAmountBilledToDate(li_CurRow) = "0"
                        If Abs(CDbl(fs_ExtraExpTaxAmtBilledToDate(li_CurRow))) < 0.01 Then fs_ExtraExpTaxAmtBilledToDate(li_CurRow) = "0"

                        ' The main tax amounts and the amount due go to subApplyTaxCeiling
                        ' together, after all other tax and due adjustments.
                        subApplyTaxCeiling(fs_MainServiceTaxAmt(li_CurRow), fs_MainExpenseTaxAmt(li_CurRow), fs_AmtNextDue(li_CurRow))

                        ' Percent display only applies to rows without rules; Convert.ToInt16 of
                        ' "0" or "-1" gives the flag that CBool tests.
                        If blnUsePercent And Not CBool(Convert.ToInt16(fs_HasRules(li_CurRow).Trim())) Then
                            PrintAmtPercent(li_CurRow)
                        End If

                        Dim tmpAmtNextDue As String = fs_AmtNextDue(li_CurRow)
                        ' A row is dropped when its amount due is below the GSMinimumBillAmount in
                        ' ViewState, it has no recurring or schedule rule, and its SelectionFlag
                        ' is not -1. With a minimum of 50, 30 due drops it. Every slot is blanked
                        ' and li_CurRow steps back, so the next project overwrites the same index.
                        If (Convert.ToDecimal(fs_AmtNextDue(li_CurRow)) < Decimal.Parse(ViewState("GSMinimumBillAmount"), System.Globalization.NumberStyles.Currency) And fs_HasRules(li_CurRow).Trim() <> "-1") And collapserows <> -1 Then
                            fs_Grp(li_CurRow) = ""
                            fs_ProjID(li_CurRow) = ""
                            fs_Description(li_CurRow) = ""
                            fs_ConType(li_CurRow) = ""
                            fs_ConAmt(li_CurRow) = ""
                            fs_DueDate(li_CurRow) = ""
                            fs_VenServiceAmt(li_CurRow) = ""
                            fs_VenServiceTaxAmt(li_CurRow) = ""
                            fs_VenExpAmt(li_CurRow) = ""
                            fs_VenExpTaxAmt(li_CurRow) = ""
                            fs_HasRules(li_CurRow) = ""
                            fs_WUD(li_CurRow) = ""
                            fs_ExpMarkup(li_CurRow) = ""
                            fs_AmtBilled(li_CurRow) = ""
                            fs_AmtPaid(li_CurRow) = ""
                            fs_AmtOwed(li_CurRow) = ""
                            fs_Hrs(li_CurRow) = ""
                            fs_AmtBillable(li_CurRow) = ""
                            fs_Exp(li_CurRow) = ""
                            fs_Retainer(li_CurRow) = ""
                            fs_Discount(li_CurRow) = ""
                            fs_AmtNextDue(li_CurRow) = ""
                            fs_Bill(li_CurRow) = ""
                            fs_Joint(li_CurRow) = ""
                            fs_ClientID(li_CurRow) = ""
                            fs_ParentProject(li_CurRow) = ""
                            fs_PhaseDescription(li_CurRow) = ""
                            fs_ClassID(li_CurRow) = ""
                            fs_ARAccountID(li_CurRow) = ""
                            fs_IncomeAccountID(li_CurRow) = ""
                            gs_LinkTEAttachments(li_CurRow) = ""
                            gs_LinkELAttachments(li_CurRow) = ""
                            fs_ProjectStatus(li_CurRow) = ""
                            fs_ProjMgr(li_CurRow) = ""
                            fs_Row(li_CurRow) = ""
                            fs_BillSched(li_CurRow) = ""
                            fs_BSDCounter(li_CurRow) = Nothing
                            fs_Memo(li_CurRow) = ""
                            fs_Memo2(li_CurRow) = ""
                            fs_RetPaid(li_CurRow) = ""
                            fs_RetApply(li_CurRow) = ""
                            fs_RetAvail(li_CurRow) = ""
                            fs_ClientRetAvail(li_CurRow) = ""
                            fs_ExtraAmount(li_CurRow) = ""
                            fs_ExtraAmountBilledToDate(li_CurRow) = ""
                            fs_ServiceAmt(li_CurRow) = ""
                            fs_ExpAmt(li_CurRow) = ""
                            fs_ServiceTaxAmt(li_CurRow) = ""
                            fs_ExpTaxAmt(li_CurRow) = ""
                            fs_ProjJointFlag(li_CurRow) = False
                            fs_InvDate(li_CurRow) = ""
                            fs_CliConID(li_CurRow) = ""
                            fs_MainServiceTax(li_CurRow) = ""
                            fs_MainExpenseTax(li_CurRow) = ""
                            fs_MainServiceTaxAmt(li_CurRow) = ""
                            fs_MainExpenseTaxAmt(li_CurRow) = ""
                            fs_PercentComplete(li_CurRow) = ""
                            fs_ServiceAmtBilledtoDate(li_CurRow) = ""
                            fs_ServiceTaxAmtBilledtoDate(li_CurRow) = ""
                            fs_MSTBilledToDate(li_CurRow) = ""
                            fs_METBilledToDate(li_CurRow) = ""
                            fs_ExpAmtBilledtoDate(li_CurRow) = ""
                            fs_ExpTaxAmtBilledToDate(li_CurRow) = ""
                            fs_USEDWUD(li_CurRow) = ""
                            fs_RetainageAmt(li_CurRow) = ""
                            fs_retainageTillDate(li_CurRow) = ""
                            fs_MaxRetainageAmt(li_CurRow) = ""
                            ' The fixed fee is reset to "0" rather than blank, unlike the other
                            ' slots.
                            fs_fixedFee(li_CurRow) = "0"
                            fs_fixedFeeToDate(li_CurRow) = ""
                            fs_ProjectFixedFee(li_CurRow) = ""
                            fs_ExcludeServiceLineTaxes(li_CurRow) = ""
                            fs_ExcludeExpenseLineTaxes(li_CurRow) = ""
                            fs_ExpensesPartOfContract(li_CurRow) = ""
                            fs_SkipCustomInvoiceUpdate(li_CurRow) = ""
                            fs_RetainagePayAmtToDate(li_CurRow) = ""
                            fs_ExtraTaxAmount(li_CurRow) = ""
                            fs_ExtraExpAmount(li_CurRow) = ""
                            fs_ExtraExpTaxAmount(li_CurRow) = ""
                            fs_ExtraTaxAmtBilledToDate(li_CurRow) = ""
                            fs_ExtraExpAmountBilledToDate(li_CurRow) = ""
                            fs_ExtraExpTaxAmtBilledToDate(li_CurRow) = ""
                            li_CurRow = li_CurRow - 1
                        Else
                            ' A kept row is handed to fp_AddData. Its applied retainer is added to
                            ' li_RetTot, the retainer paid is subtracted while the total is
                            ' positive, and the total never goes below 0. Retainer 400 and paid
                            ' 300 give 100; CInt rounds halves to even, so 100.5 becomes 100.
                            fp_AddData(li_CurRow, False)
                            li_RetTot = CInt(li_RetTot + CDbl(fs_Retainer(li_CurRow)))
                            If li_RetTot > 0 Then
                                If CDbl(fs_RetPaid(li_CurRow)) > 0 Then li_RetTot = CInt(li_RetTot - CDbl(fs_RetPaid(li_CurRow)))
                            End If
                            If li_RetTot < 0 Then li_RetTot = 0
                        End If
                    End If 'end row visible
                End With
            Next
        Catch FuncExc As System.Exception
            ' Any failure while querying or in the loop ends the load. Rows already passed to
            ' fp_AddData stay, and the error goes to the shared exception handler.
            gp_ExceptionHandler(FuncExc, False, "")
        Finally
            ' The adapter is disposed only if it was created, and the DataSet is always disposed,
            ' since its tables are not needed once the arrays and fp_AddData hold the results.
            If daBillingReview IsNot Nothing Then
                daBillingReview.Dispose()
            End If
            dsBillingReview.Dispose()
        End Try
    End Sub
End Class
