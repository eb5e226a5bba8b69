Imports System.IO
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.HttpContext
Imports System.Data.OleDb
Imports System.Configuration

Imports WebSuite.TimeLockRegLic

''' <summary>
''' Repairs and normalizes the billing data in the session's database, then rebuilds the scheduling
''' views that are derived from EmployeeProjectData. Most routines take their connection from
''' Session("cnGlobal") and branch on Session("gs_DataProvider"): "SQL" gets T-SQL, and anything
''' else gets Access/Jet SQL or DAO QueryDefs. gp_OptimizeOtherTables, gp_OptimizeTimeEntries and
''' gp_OptimizeExpenseEntries each run a fixed list of UPDATE/DELETE statements in a set order and
''' finish with an Alert. On SQL, gp_OptimizeOtherTables also calls gf_CreateSQLAccounts.
''' gp_OptimizeViews fetches a list of view definitions, applies them, and then calls
''' gp_RebuildEPDViews, which builds its date and hours views from the working-day flags and the
''' default week begin day.
''' </summary>
Public Module mdlOptimize
    ''' <summary>
    ''' Works through accounts, transaction totals, blank or null columns, boolean encodings and
    ''' orphan rows, in that order, and then refreshes the group tables for six entity types. Later
    ''' statements read columns written by earlier ones, so moving a block can change results. One
    ''' example: ExtraAmount must be filled before calcExtraAmountBilledToDate sums it.
    ''' </summary>
    Public Sub gp_OptimizeOtherTables()

        Dim lData As DataTable
        Dim lErrMsg As String = "", lSQLStmt As String = ""
        Dim I As Integer
        ' With Resume Next in force, a failing statement is skipped and the next one still runs.
        ' The routine therefore always reaches the success Alert, even when some updates did not
        ' apply.
        On Error Resume Next

        ' Only child accounts are loaded here. Each one's AccountLevel is set to whatever
        ' gf_GetAccountLevel returns for its own ID, its parent ID and a starting value of 0, with
        ' one UPDATE per row.
        lSQLStmt = "SELECT AccountID, ParentAccountID FROM AccountList WHERE ParentAccountID IS NOT NULL;"
        lData = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lSQLStmt, True)
        If Not lData Is Nothing Then
            If lData.Rows.Count > 0 Then
                For I = 0 To lData.Rows.Count - 1
                    lSQLStmt = "UPDATE AccountList Set AccountLevel = " & gf_GetAccountLevel(lData.Rows(I).Item("AccountID"), lData.Rows(I).Item("ParentAccountID"), 0) & " "
                    ' Single quotes inside the account ID are doubled so that the value stays one
                    ' SQL string literal. For example, O'Neil becomes 'O''Neil'.
                    lSQLStmt += "WHERE AccountID = '" & CStr(lData.Rows(I).Item("AccountID") & "").Replace("'", "''") & "';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
                Next
            End If
        End If
        lData = Nothing

        'Set the all Parents to zero
        lSQLStmt = "UPDATE AccountList SET AccountLevel = 0 WHERE ParentAccountID IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        On Error Resume Next

        ' The comparison upper-cases the session value, so "sql" and "Sql" also take the T-SQL
        ' branch.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            ' ExtraAmount is the sum of hours × bill rate × WUD over the transaction's time
            ' entries that are flagged both extra work and billable. Those flags use -1 as true. A
            ' transaction with no such entries gets NULL, because SUM over no rows is NULL.
            lSQLStmt = "UPDATE TransactionTable SET ExtraAmount = (SELECT SUM(TEHours*TEBillRate*WUD) FROM TimeEntry "
            lSQLStmt += "WHERE(TimeEntry.TransactionID = TransactionTable.TransactionID) "
            lSQLStmt += "AND  (TEXtraWork = -1) AND (TEBill = -1));"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' For each unpaid transaction, every calc...BilledtoDate column is the sum of that
            ' amount over unpaid transactions of the same project with a strictly earlier
            ' TransactionDate. Example: one project with ServiceAmt 100, 50 and 30 on days 1, 5
            ' and 9 gives NULL, 100 and 150. Rows sharing a date do not count each other.
            lSQLStmt = "UPDATE TransactionTable "
            lSQLStmt += "SET TransactionTable.calcServiceAmtBilledtoDate = "
            lSQLStmt += "(SELECT SUM(ServiceAmt) FROM TransactionTable b "
            lSQLStmt += "WHERE (b.TransactionDate < TransactionTable.TransactionDate) AND "
            lSQLStmt += "(b.ProjectID = TransactionTable.ProjectID) AND (b.PayID IS NULL)), "
            lSQLStmt += "TransactionTable.calcExpAmtBilledtoDate = "
            lSQLStmt += "(SELECT SUM(ExpAmt) FROM TransactionTable c "
            lSQLStmt += "WHERE (c.TransactionDate < TransactionTable.TransactionDate) "
            lSQLStmt += "AND (c.ProjectID = TransactionTable.ProjectID) AND (c.PayID IS NULL)), "
            lSQLStmt += "TransactionTable.calcServiceTaxAmtBilledtoDate = "
            lSQLStmt += "(SELECT SUM(ServiceTaxAmt) FROM TransactionTable d "
            lSQLStmt += "WHERE (d.TransactionDate < TransactionTable.TransactionDate) "
            lSQLStmt += "AND (d.ProjectID = TransactionTable.ProjectID) AND (d.PayID IS NULL)), "
            lSQLStmt += "TransactionTable.calcExpTaxAmtBilledtoDate = "
            lSQLStmt += "(SELECT SUM(ExpTaxAmt) FROM TransactionTable e "
            lSQLStmt += "WHERE (e.TransactionDate < TransactionTable.TransactionDate) "
            lSQLStmt += "AND (e.ProjectID = TransactionTable.ProjectID) AND (e.PayID IS NULL)), "
            lSQLStmt += "TransactionTable.calcMSTBilledToDate = "
            lSQLStmt += "(SELECT SUM(MainServiceTaxAmt) FROM TransactionTable f "
            lSQLStmt += "WHERE (f.TransactionDate < TransactionTable.TransactionDate) "
            lSQLStmt += "AND (f.ProjectID = TransactionTable.ProjectID) AND (f.PayID IS NULL)), "
            lSQLStmt += "TransactionTable.calcMETBilledToDate = "
            lSQLStmt += "(SELECT SUM(MainExpenseTaxAmt) FROM TransactionTable g "
            lSQLStmt += "WHERE (g.TransactionDate < TransactionTable.TransactionDate) "
            lSQLStmt += "AND (g.ProjectID = TransactionTable.ProjectID) AND (g.PayID IS NULL)), "
            lSQLStmt += "TransactionTable.calcExtraAmountBilledToDate = "
            lSQLStmt += "(SELECT SUM(ExtraAmount) FROM TransactionTable h "
            lSQLStmt += "WHERE(h.TransactionDate < TransactionTable.TransactionDate) "
            lSQLStmt += "AND (h.ProjectID = TransactionTable.ProjectID) AND (h.PayID IS NULL)) "
            ' Only rows without a PayID are recalculated, so payment rows keep their stored
            ' to-date values.
            lSQLStmt += "WHERE (((TransactionTable.PayID) Is Null));"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' ExtraTaxAmount is hours × rate × the summed tax percentages / 100 × WUD. Example: 2
            ' h × 50 × (5 + 3 + 0) / 100 × 1 = 8. Only extra-work, billable entries take part.
            lSQLStmt = "UPDATE TT "
            lSQLStmt &= " SET TT.ExtraTaxAmount = TE.[TEHours]*TE.[TEBillRate]*((TE.[TETax1]+TE.[TETax2]+Te.[TETax3])/100)*TE.[WUD] "
            lSQLStmt &= " FROM TransactionTable TT "
            lSQLStmt &= " INNER JOIN TimeEntry TE ON TT.TransactionID = TE.TransactionID "
            lSQLStmt &= " WHERE (((TE.TEXtraWork)=-1) AND ((TE.TEBill)=-1)); "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Must run after the ExtraTaxAmount update above, because it sums that column over the
            ' same earlier-dated, same-project, unpaid rows.
            lSQLStmt = "UPDATE TransactionTable SET TransactionTable.calcExtraTaxAmtBilledToDate = (SELECT SUM(ExtraTaxAmount) FROM TransactionTable b "
            lSQLStmt += "WHERE (b.TransactionDate < TransactionTable.TransactionDate) AND  "
            lSQLStmt += "(b.ProjectID = TransactionTable.ProjectID) AND (b.PayID IS NULL));"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
            ' An empty password makes gf_CreateSQLAccounts read and decrypt the stored one from
            ' the settings file.
            gf_CreateSQLAccounts(HttpContext.Current.Session("cnGlobal"), "")

        End If

        ' The key columns of Employee, Client, Activity and Project are trimmed in place. The join
        ' updates that follow can then copy the trimmed keys onto rows that reference them.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
            lSQLStmt = "UPDATE Employee "
            lSQLStmt += "SET Employee.EmployeeID = TRIM(Employee.EmployeeID);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE Client "
            lSQLStmt += "SET Client.ClientID = TRIM(Client.ClientID);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE Activity "
            lSQLStmt += "SET Activity.ActivityCode = TRIM(Activity.ActivityCode);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE Activity "
            lSQLStmt += "SET Activity.ActivitySub = TRIM(Activity.ActivitySub);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE Project "
            lSQLStmt += "SET Project.ProjectCode = TRIM(Project.ProjectCode);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE Project "
            lSQLStmt += "SET Project.ProjectPhase = TRIM(Project.ProjectPhase);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Joining on EmployeeID and writing Employee.EmployeeID back into TimeEntry gives
            ' every matched time row the exact stored text of the employee key. The same is then
            ' done for ExpenseLog.
            lSQLStmt = "UPDATE Employee INNER JOIN TimeEntry ON Employee.EmployeeID = TimeEntry.EmployeeID "
            lSQLStmt += "SET TimeEntry.EmployeeID = Employee.EmployeeID;"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE Employee INNER JOIN ExpenseLog ON Employee.EmployeeID = ExpenseLog.EmployeeID "
            lSQLStmt += "SET ExpenseLog.EmployeeID = Employee.EmployeeID;"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Jet has no correlated SUM in UPDATE, so DSum is evaluated once per row. The criteria
            ' string is built from that row's TransactionID and carries the same extra-work and
            ' billable filters as the SQL branch.
            lSQLStmt = "UPDATE TransactionTable SET ExtraAmount = "
            lSQLStmt += "DSum('TEHours*TEBillRate*WUD','TimeEntry','([TransactionID] = ' & [TransactionID] & ') AND (TEBill = -1) AND (TEXtraWork = -1)');"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Jet version of the running totals. Each row's date is wrapped in # to form a Jet
            ' date literal, and its ProjectID in doubled quotes to form a text literal inside the
            ' DSum criteria. Only unpaid rows with an earlier date add to the total.
            lSQLStmt = "UPDATE TransactionTable SET TransactionTable.calcServiceAmtBilledtoDate = "
            lSQLStmt += "DSum('ServiceAmt','TransactionTable','([TransactionDate] < #' & [TransactionDate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)'), "
            lSQLStmt += "TransactionTable.calcExpAmtBilledtoDate = "
            lSQLStmt += "DSum('ExpAmt', 'TransactionTable', '([TransactionDate] < #' & [Transactiondate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)'), "
            lSQLStmt += "TransactionTable.calcServiceTaxAmtBilledToDate = "
            lSQLStmt += "DSum('ServiceTaxAmt', 'TransactionTable', '([TransactionDate] < #' & [Transactiondate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)'), "
            lSQLStmt += "TransactionTable.calcExpTaxAmtBilledToDate = "
            lSQLStmt += "DSum('ExpTaxAmt', 'TransactionTable', '([TransactionDate] < #' & [Transactiondate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)'), "
            lSQLStmt += "TransactionTable.calcMSTBilledToDate = "
            lSQLStmt += "DSum('MainServiceTaxAmt', 'TransactionTable', '([TransactionDate] < #' & [Transactiondate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)'), "
            lSQLStmt += "TransactionTable.calcMETBilledToDate = "
            lSQLStmt += "DSum('MainExpenseTaxAmt', 'TransactionTable', '([TransactionDate] < #' & [Transactiondate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)'), "
            lSQLStmt += "TransactionTable.calcExtraAmountBilledToDate = "
            lSQLStmt += "DSum('ExtraAmount','TransactionTable','([TransactionDate] < #' & [TransactionDate] & '#) AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)') "
            lSQLStmt += "WHERE (((TransactionTable.PayID) Is Null));"

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Jet form of the ExtraTaxAmount formula. It uses Jet's UPDATE … INNER JOIN … SET
            ' syntax in place of UPDATE … FROM.
            lSQLStmt = "UPDATE TransactionTable INNER JOIN TimeEntry ON TransactionTable.TransactionID = TimeEntry.TransactionID "
            lSQLStmt += "SET TransactionTable.ExtraTaxAmount = [TEHours]*[TEBillRate]*(([TETax1]+[TETax2]+[TETax3])/100)*[WUD] "
            lSQLStmt += "WHERE (((TimeEntry.TEXtraWork)=-1) AND ((TimeEntry.TEBill)=-1));"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Runs after the ExtraTaxAmount update for the same reason as in the SQL branch: it
            ' sums the values just written.
            lSQLStmt = "UPDATE TransactionTable SET TransactionTable.calcExtraTaxAmtBilledToDate = "
            lSQLStmt += "DSum('ExtraTaxAmount','TransactionTable','([TransactionDate] < #' & [TransactionDate] & '#)   "
            lSQLStmt += "AND (ProjectID = ''' & [ProjectID] & ''') AND ([PayID] IS NULL)');"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
        End If

        ' Invoiced transactions are those whose TransactionInvNum is not '0'. Any of them without
        ' an InvoiceDate gets its TransactionDate as the invoice date.
        lSQLStmt = "UPDATE TransactionTable SET TransactionTable.InvoiceDate = TransactionTable.TransactionDate "
        lSQLStmt += "WHERE (((TransactionTable.InvoiceDate) IS NULL) AND ((TransactionTable.TransactionInvNum)<>'0'));"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' This and the statements that follow turn a single-space value into NULL for optional
        ' codes and link IDs. After them, an "absent" value is always NULL, never ' '.
        lSQLStmt = "UPDATE Project SET FSID2 = NULL "
        lSQLStmt += "WHERE FSID2 = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Project SET ProjectPhase = NULL "
        lSQLStmt += "WHERE ProjectPhase = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Project SET QBLinkID = NULL "
        lSQLStmt += "WHERE QBLinkID = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Client SET QBLinkID = NULL "
        lSQLStmt += "WHERE QBLinkID = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Employee SET QBLinkID = NULL "
        lSQLStmt += "WHERE QBLinkID = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET QBClassID = NULL "
        lSQLStmt += "WHERE QBClassID = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET ActivitySub = NULL "
        lSQLStmt += "WHERE ActivitySub = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET QBLinkID = NULL "
        lSQLStmt += "WHERE QBLinkID = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Expense SET ExpSub = NULL "
        lSQLStmt += "WHERE ExpSub = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Expense SET QBLinkID = NULL "
        lSQLStmt += "WHERE QBLinkID = ' ';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' BRID is cleared on every time and expense row that has one, whatever its value.
        lSQLStmt = "UPDATE TimeEntry SET BRID = NULL "
        lSQLStmt += "WHERE BRID IS NOT NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE ExpenseLog SET BRID = NULL "
        lSQLStmt += "WHERE BRID IS NOT NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' A time row with status 'L' is returned to 'N', and the next statement does the same for
        ' expense rows.
        lSQLStmt = "UPDATE TimeEntry SET TEBillStatus = 'N' "
        lSQLStmt += "WHERE TEBillStatus ='L';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE ExpenseLog SET ELBilled = 'N' "
        lSQLStmt += "WHERE ELBilled = 'L';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Jet joins strings with &, SQL Server with +. The statement gives a project that names
        ' itself as its parent the parent value ProjectCode followed by a colon.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
            lSQLStmt = "UPDATE Project SET ParentProjectID = ProjectCode & ':' WHERE ParentProjectID = ProjectID;"
        Else
            lSQLStmt = "UPDATE Project SET ParentProjectID = ProjectCode + ':' WHERE ParentProjectID = ProjectID;"
        End If
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Any ParentProjectID that matches no ProjectID is nulled. This includes a value just
        ' rewritten above, which survives only if some project has that exact ID.
        lSQLStmt = "UPDATE Project SET ParentProjectID = NULL WHERE ParentProjectID NOT IN(SELECT ProjectID FROM PROJECT);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Stored true values of 1 are converted to -1, the true value the other statements in this
        ' module test for.
        lSQLStmt = "UPDATE Project SET ProjectIsPhase = -1 WHERE ProjectIsPhase = 1;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Null control and rate columns default to 0, so the arithmetic elsewhere never meets
        ' NULL.
        lSQLStmt = "UPDATE Project SET StopatCtrlHrs = 0 WHERE StopatCtrlHrs IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Project SET StopatCtrlExp = 0 WHERE StopatCtrlExp IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET AC_BillRate = 0 WHERE AC_BillRate IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET AC_CostRate = 0 WHERE AC_CostRate IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET Tax1_Rate = 0 WHERE Tax1_Rate IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)


        lSQLStmt = "UPDATE Activity SET Tax2_Rate = 0 WHERE Tax2_Rate IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET Tax3_Rate = 0 WHERE Tax3_Rate IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Activity SET AC_MinHours = 0 WHERE AC_MinHours IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Done in two steps. First the client's ClientSince is copied in, then any client still
        ' null, because ClientSince was null too, gets the current date.
        lSQLStmt = "UPDATE Client SET Client.LastUpdated= Client.ClientSince WHERE Client.LastUpdated IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' SQL Server receives an ISO-formatted date string. Jet receives today as an OLE
        ' Automation date number, which Jet reads as a date value.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            lSQLStmt = "UPDATE Client SET Client.LastUpdated= '" & gf_ConvertDateToISOFormat(Now()) & "' WHERE Client.LastUpdated IS NULL;"
        Else
            lSQLStmt = "UPDATE Client SET Client.LastUpdated= " & Today.ToOADate & " WHERE Client.LastUpdated IS NULL;"
        End If
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' When CRA is 0 but a retainer amount was applied, PRA takes that applied amount.
        lSQLStmt = "UPDATE TransactionTable SET PRA= InvRetainerAmtApplied "
        lSQLStmt += " WHERE CRA=0 AND InvRetainerAmtApplied <> 0"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Employee SET EmpAutoDeposit = 0 "
        lSQLStmt += " WHERE EmpAutoDeposit IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Employee SET OverheadFactor = 1 "
        lSQLStmt += " WHERE OverheadFactor IS NULL;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE Payment SET PayMethod = '1' WHERE PayMethod = 'C';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Removes ProjectControl rows of ControlType 1 whose ControlID matches no EmployeeID. The
        ' LEFT JOIN with an "EmployeeID Is Null" test selects exactly those unmatched IDs.
        lSQLStmt = "DELETE "
        lSQLStmt += "FROM ProjectControl "
        lSQLStmt += "WHERE (((ProjectControl.ControlID) IN (SELECT ControlID "
        lSQLStmt += "FROM (SELECT ProjectControl.* FROM ProjectControl WHERE ControlType = 1) dProjectControl "
        lSQLStmt += "LEFT JOIN Employee ON dProjectControl.ControlID = Employee.EmployeeID "
        lSQLStmt += "WHERE (Employee.EmployeeID Is Null))));"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)


        ' Converts 1 to -1 in the Billable flag of both control tables, matching the boolean
        ' encoding used above.
        lSQLStmt = "UPDATE ProjectControl "
        lSQLStmt += "SET Billable = -1 "
        lSQLStmt += "WHERE Billable = 1;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        lSQLStmt = "UPDATE EmployeeControl "
        lSQLStmt += "SET Billable = -1 "
        lSQLStmt += "WHERE Billable = 1;"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

        ' Refreshes the group tables for Activity, Expense, Client, Project, Employee and Vendor,
        ' passing the upper-cased provider name so that gp_UpdateGroupTables can choose its SQL
        ' dialect.
        gp_UpdateGroupTables(HttpContext.Current.Session("cnGlobal"), "", "Activity", HttpContext.Current.Session("gs_DataProvider").ToUpper, "")

        gp_UpdateGroupTables(HttpContext.Current.Session("cnGlobal"), "", "Expense", HttpContext.Current.Session("gs_DataProvider").ToUpper, "")

        gp_UpdateGroupTables(HttpContext.Current.Session("cnGlobal"), "", "Client", HttpContext.Current.Session("gs_DataProvider").ToUpper, "")

        gp_UpdateGroupTables(HttpContext.Current.Session("cnGlobal"), "", "Project", HttpContext.Current.Session("gs_DataProvider").ToUpper, "")

        gp_UpdateGroupTables(HttpContext.Current.Session("cnGlobal"), "", "Employee", HttpContext.Current.Session("gs_DataProvider").ToUpper, "")

        gp_UpdateGroupTables(HttpContext.Current.Session("cnGlobal"), "", "Vendor", HttpContext.Current.Session("gs_DataProvider").ToUpper, "")

        ' Shown whenever execution reaches this point. Because of Resume Next, that includes runs
        ' where some statements failed.
        Alert.Show("Optimization process was completed successfully", "alert", False, "MID", "Alert Panel")
        Exit Sub

PROC_ERR:
        lErrMsg = "An unknown Error occurred in gp_RepairOtherTables." & vbCrLf _
            & "Please contact software vendor.  Error Num: " & Err.Number & ""
        lErrMsg += " " & vbCrLf & Err.Description
        Resume PROC_EXIT
PROC_EXIT:
302:
        Alert.Show(lErrMsg, "alert", False, "MID", "Alert Panel")
        On Error Resume Next

    End Sub

    ''' <summary>
    ''' Normalizes time entries. It forces the billing status to 'N' or 'P', detaches links to
    ''' missing transactions and vendor bills, and fills null rates, taxes and flags. The first
    ''' exception that reaches the Catch ends the remaining statements and goes to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Public Sub gp_OptimizeTimeEntries()
        Dim lSQLStmt As String
        Try


            ' Any status other than 'N' or 'P', null included, becomes 'N'. Afterwards
            ' TEBillStatus holds only those two values.
            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEBillStatus = 'N' "
            lSQLStmt += " WHERE (((TimeEntry.TEBillStatus) Is Null)) OR "
            lSQLStmt += "(((Not (TimeEntry.TEBillStatus)='N' And Not (TimeEntry.TEBillStatus)='P')));"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' The RIGHT OUTER JOIN keeps every time entry. A non-null TransactionID with no
            ' matching TransactionTable row marks an orphan, and only those entries have the link
            ' cleared. VendorBillID is handled the same way below.
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                lSQLStmt = "UPDATE TimeEntry "
                lSQLStmt += "SET TimeEntry.TransactionID = NULL "
                lSQLStmt += "WHERE TimeEntry.TEID IN( "
                lSQLStmt += "SELECT TimeEntry.TEID "
                lSQLStmt += "FROM TransactionTable RIGHT OUTER JOIN "
                lSQLStmt += "TimeEntry ON TransactionTable.TransactionID = TimeEntry.TransactionID "
                lSQLStmt += "WHERE (TimeEntry.TransactionID IS NOT NULL) AND (TransactionTable.TransactionID IS NULL)) "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

                lSQLStmt = "UPDATE TimeEntry "
                lSQLStmt += "SET TimeEntry.VendorBillID = NULL "
                lSQLStmt += "WHERE TimeEntry.TEID IN( "
                lSQLStmt += "SELECT TimeEntry.TEID "
                lSQLStmt += "FROM VendorBill RIGHT OUTER JOIN "
                lSQLStmt += "TimeEntry ON VendorBill.VendorBillID = TimeEntry.VendorBillID "
                lSQLStmt += "WHERE (TimeEntry.VendorBillID IS NOT NULL) AND (VendorBill.VendorBillID IS NULL)) "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
            Else
                ' Jet allows a join directly in UPDATE, so orphans are cleared without the IN
                ' subquery. The second OR branch adds rows whose ID compares greater, as text,
                ' than the literal shown.
                lSQLStmt = "UPDATE TransactionTable RIGHT JOIN TimeEntry ON "
                lSQLStmt += "TransactionTable.TransactionID = TimeEntry.TransactionID "
                lSQLStmt += "SET TimeEntry.TransactionID = NULL "
                lSQLStmt += "WHERE (((TimeEntry.TransactionID) Is Not Null) AND "
                lSQLStmt += "((TransactionTable.TransactionID) Is Null)) OR "
                lSQLStmt += "(((TimeEntry.TransactionID)>'{00000000-0000-0000-0000-000000000000}') AND ((TransactionTable.TransactionID) Is Null));"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

                lSQLStmt = "UPDATE VendorBill RIGHT JOIN TimeEntry ON "
                lSQLStmt += "VendorBill.VendorBillID = TimeEntry.VendorBillID "
                lSQLStmt += "SET TimeEntry.VendorBillID = NULL "
                lSQLStmt += "WHERE (((TimeEntry.VendorBillID) Is Not Null) AND "
                lSQLStmt += "((VendorBill.VendorBillID) Is Null)) OR "
                lSQLStmt += "(((TimeEntry.VendorBillID)>'{00000000-0000-0000-0000-000000000000}') AND ((VendorBill.VendorBillID) Is Null));"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            End If

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEBillStatus = 'N' "
            lSQLStmt += "WHERE (((TimeEntry.TransactionID)='{00000000-0000-0000-0000-000000000000}')) "
            lSQLStmt += "OR ((TimeEntry.TransactionID IS NULL) AND (TimeEntry.TEBillStatus <> 'P'));"

            ' A time entry with no aHours takes its TEHours value.
            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.aHours = TimeEntry.TEHours "
            lSQLStmt += "WHERE (TimeEntry.aHours is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Null tax percentages, rates and memo flags default to 0. Formulas such as the
            ' ExtraTaxAmount sum would otherwise give NULL for these rows.
            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TETax1 = 0 "
            lSQLStmt += "WHERE (TimeEntry.TETax1 is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TETax2 = 0 "
            lSQLStmt += "WHERE (TimeEntry.TETax2 is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TETax3 = 0 "
            lSQLStmt += "WHERE (TimeEntry.TETax3 is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEBillRate = 0 "
            lSQLStmt += "WHERE (TimeEntry.TEBillRate is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TECostRate = 0 "
            lSQLStmt += "WHERE (TimeEntry.TECostRate is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEMemoExists = 0 "
            lSQLStmt += "WHERE (TimeEntry.TEMemoExists is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Converts the 1 = true encoding to -1 for the bill, extra-work and posted flags.
            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEBill = -1 "
            lSQLStmt += "WHERE (TimeEntry.TEBill = 1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEXtraWork = -1 "
            lSQLStmt += "WHERE (TimeEntry.TEXtraWork = 1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE TimeEntry SET TimeEntry.TEPosted = -1 "
            lSQLStmt += "WHERE (TimeEntry.TEPosted = 1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            Alert.Show("Time Entry data was optimized successfully", "alert", False, "MID", "Alert Panel")
        Catch ex As Exception
            ' The False argument and empty string are passed unchanged to the shared handler.
            ' Statements after the one that failed are not run.
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

    ''' <summary>
    ''' Expense counterpart of gp_OptimizeTimeEntries. It normalizes ELBilled, detaches orphan
    ''' transaction and vendor-bill links, fills nulls, converts 1 to -1 in the flags, and derives
    ''' the foreign cost. Any exception stops the sequence and goes to gp_ExceptionHandler.
    ''' </summary>
    Public Sub gp_OptimizeExpenseEntries()
        Dim lSQLStmt As String = ""
        Try


            ' As for time entries, only 'N' and 'P' survive, and null or any other value becomes
            ' 'N'.
            lSQLStmt = "UPDATE Expenselog SET Expenselog.ELBilled = 'N' "
            lSQLStmt += " WHERE (((Expenselog.ELBilled) Is Null)) OR "
            lSQLStmt += "(((Not (Expenselog.ELBilled)='N' And Not (Expenselog.ELBilled)='P')));"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Finds expense rows whose TransactionID or VendorBillID points at no existing row and
            ' clears only that link.
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                lSQLStmt = "UPDATE ExpenseLog "
                lSQLStmt += "SET ExpenseLog.TransactionID = NULL "
                lSQLStmt += "WHERE ExpenseLog.ELID IN( "
                lSQLStmt += "SELECT ExpenseLog.ELID "
                lSQLStmt += "FROM TransactionTable RIGHT OUTER JOIN "
                lSQLStmt += "ExpenseLog ON TransactionTable.TransactionID = ExpenseLog.TransactionID "
                lSQLStmt += "WHERE (ExpenseLog.TransactionID IS NOT NULL) AND (TransactionTable.TransactionID IS NULL)) "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

                lSQLStmt = "UPDATE ExpenseLog "
                lSQLStmt += "SET ExpenseLog.VendorBillID = NULL "
                lSQLStmt += "WHERE ExpenseLog.ELID IN( "
                lSQLStmt += "SELECT ExpenseLog.ELID "
                lSQLStmt += "FROM VendorBill RIGHT OUTER JOIN "
                lSQLStmt += "ExpenseLog ON VendorBill.VendorBillID = ExpenseLog.VendorBillID "
                lSQLStmt += "WHERE (ExpenseLog.VendorBillID IS NOT NULL) AND (VendorBill.VendorBillID IS NULL)) "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
            Else
                ' Jet form of the orphan cleanup, using UPDATE with a RIGHT JOIN in place of the
                ' IN subquery.
                lSQLStmt = "UPDATE TransactionTable RIGHT JOIN Expenselog ON "
                lSQLStmt += "TransactionTable.TransactionID = Expenselog.TransactionID "
                lSQLStmt += "SET Expenselog.TransactionID = NULL "
                lSQLStmt += "WHERE (((Expenselog.TransactionID) Is Not Null) AND "
                lSQLStmt += "((TransactionTable.TransactionID) Is Null)) OR "
                lSQLStmt += "(((Expenselog.TransactionID)>'{00000000-0000-0000-0000-000000000000}') AND ((TransactionTable.TransactionID) Is Null));"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

                lSQLStmt = "UPDATE VendorBill RIGHT JOIN Expenselog ON "
                lSQLStmt += "VendorBill.VendorBillID = Expenselog.VendorBillID "
                lSQLStmt += "SET Expenselog.VendorBillID = NULL "
                lSQLStmt += "WHERE (((Expenselog.VendorBillID) Is Not Null) AND "
                lSQLStmt += "((VendorBill.VendorBillID) Is Null)) OR "
                lSQLStmt += "(((Expenselog.VendorBillID)>'{00000000-0000-0000-0000-000000000000}') AND ((VendorBill.VendorBillID) Is Null));"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            End If

            lSQLStmt = "UPDATE Expenselog SET Expenselog.ELBilled = 'N' "
            lSQLStmt += "WHERE (((Expenselog.TransactionID)='{00000000-0000-0000-0000-000000000000}')) "
            lSQLStmt += "OR ((Expenselog.TransactionID IS NULL) AND (ExpenseLog.ELBilled <> 'P'));"

            ' Null taxes, cost and markup default to 0.
            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELTax1 = 0 "
            lSQLStmt += "WHERE (ExpenseLog.ELTax1 is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELTax2 = 0 "
            lSQLStmt += "WHERE (ExpenseLog.ELTax2 is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELTax3 = 0 "
            lSQLStmt += "WHERE (ExpenseLog.ELTax3 is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELCost = 0 "
            lSQLStmt += "WHERE (ExpenseLog.ELCost is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELMarkup = 0 "
            lSQLStmt += "WHERE (ExpenseLog.ELMarkup is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' Units default to 1 instead of 0, so that a cost × units product keeps the cost.
            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELUnits = 1 "
            lSQLStmt += "WHERE (ExpenseLog.ELUnits is Null);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' ELXtra takes the value of ELBillable, for -1 and for 0. This runs before the 1 to -1
            ' conversion below, so only rows already holding -1 or 0 in ELBillable are filled
            ' here.
            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELXtra = -1 "
            lSQLStmt += "WHERE (ExpenseLog.ELXtra is Null) "
            lSQLStmt += "AND (ELBillable = -1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELXtra = 0 "
            lSQLStmt += "WHERE (ExpenseLog.ELXtra is Null) "
            lSQLStmt += "AND (ELBillable = 0);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELBillable = -1 "
            lSQLStmt += "WHERE (ExpenseLog.ELBillable = 1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELPosted = -1 "
            lSQLStmt += "WHERE (ExpenseLog.ELPosted = 1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELTaxFlag = -1 "
            lSQLStmt += "WHERE (ExpenseLog.ELTaxFlag = 1);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            ' The multiplier must be non-null before the next statement. Foreign cost is then
            ' ELCost × CurrencyMultiplier. For example, a cost of 100 with the default multiplier
            ' of 1 gives 100.
            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.CurrencyMultiplier = 1 "
            lSQLStmt += "WHERE (ExpenseLog.CurrencyMultiplier IS NULL);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "UPDATE ExpenseLog SET ExpenseLog.ELCostForeign = ELCost * CurrencyMultiplier "
            lSQLStmt += "WHERE (ExpenseLog.ELCostForeign IS NULL);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            Alert.Show("Expense Entry data was optimized successfully", "alert", False, "MID", "Alert Panel")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub


    ''' <summary>
    ''' Applies a downloaded or local list of view/query definitions, then rebuilds the EPD views.
    ''' pOptimizeRptViewUpdate switches to the report-view list and its own "last applied" setting.
    ''' pEnforceViewsUpdate reapplies the list even when the stored file name already equals
    ''' gs_LatestViewFile.
    ''' </summary>
    Public Sub gp_OptimizeViews(Optional ByVal pEnforceViewsUpdate As Boolean = False, Optional ByVal pOptimizeRptViewUpdate As Boolean = False)
        Dim lNum As Integer, lUpdated As Boolean
        Dim lNoViewUpdate As Boolean
        Dim l_InstallInfo() As String, lTempStr As String, lLastUbound As String
        Dim lLastInstallDate As String, lLastRebuildDate As String
        Dim lQListFile As String, lList As String
        Dim lQueryCount As Integer
        Dim lLocalFileRead As Boolean

        'Check if Optimize Rpt View is turn OFF
        If pOptimizeRptViewUpdate = True Then
            ' A session value of 0 disables report-view optimization entirely. Otherwise
            ' gp_GetUpdates is called with True as its second argument before the report views are
            ' compared.
            If HttpContext.Current.Session("OptimizeRptViews") = 0 Then
                Exit Sub
            Else
                gp_GetUpdates(False, True)
            End If
        Else

            ' A missing CheckAutomaticUpdates app setting counts the same as "-1", which means
            ' updates are checked. With any other value, the routine continues only when the
            ' caller forces it.
            If ConfigurationManager.AppSettings("CheckAutomaticUpdates") Is Nothing OrElse ConfigurationManager.AppSettings("CheckAutomaticUpdates") = "-1" Then
                gp_GetUpdates(False, False)
            Else

                If pEnforceViewsUpdate Then
                    gp_GetUpdates(False, False)
                Else
                    Exit Sub
                End If
            End If
        End If

        If pOptimizeRptViewUpdate = False Then
            ' The setting holds the name of the last view file applied. When it equals
            ' gs_LatestViewFile and the update is not forced, there is nothing new and the routine
            ' ends.
            lLastInstallDate = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "GENERAL_LastViewFile", "BQ2015Views_1", False, "")

            If lLastInstallDate = gs_LatestViewFile Then
                If pEnforceViewsUpdate = False Then
                    lNoViewUpdate = True
                    Exit Sub
                End If

            End If
        Else
            'Check if already optimized
            lLastInstallDate = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "GENERAL_LastOptimizeRptViewFile", "BQWS2015OptRptViews_1", False, "")

            If lLastInstallDate = gs_LatestViewFile Then
                If pEnforceViewsUpdate = False Then
                    lNoViewUpdate = True
                    Exit Sub
                End If
            End If
        End If

        lQListFile = ""
        lList = ""
        lTempStr = ""
        lUpdated = False
        ' The list name comes from gs_LatestViewFile. The normal view list gets "SQL.txt" or
        ' ".txt" depending on the provider, and the report-view list always uses ".txt". An empty
        ' gs_LatestViewFile leaves lList empty, and nothing is downloaded.
        If pOptimizeRptViewUpdate = False Then
            If gs_LatestViewFile <> "" Then
                If HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then
                    lList = gs_LatestViewFile & "SQL.txt"
                Else
                    lList = gs_LatestViewFile & ".txt"
                End If
            End If
        Else
            lList = gs_LatestViewFile & ".txt"
        End If

        If lNoViewUpdate = False Then
            If lList <> "" Then
                ' The text is fetched from the vendor's web service. If the result is empty, the
                ' code below falls back to a local file.
                lQListFile = gf_GetWebDoc("https://www.vendor.example/UserService/" & lList, False, "", 0, "", "", "", False)
            End If
        End If

        lLastRebuildDate = ""
        ' Physical path of the application root. The fallback list file is read from its Setting
        ' folder.
        lLastUbound = HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath)
        If lQListFile = "" Then
            If pOptimizeRptViewUpdate = False Then
                If HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then

                    ' The fallback is used only for the normal view list. When the file is missing
                    ' the routine exits, so no views are rebuilt and no setting is written.
                    lLastRebuildDate = lLastUbound & "\Setting\" & "BQ2015Views_1" & "SQL.txt"
                Else
                    lLastRebuildDate = lLastUbound & "\Setting\" & "BQ2015Views_1" & ".txt"
                End If


                If System.IO.File.Exists(lLastRebuildDate) = False Then
                    Exit Sub


                Else

                    Dim l_objStreamReader As StreamReader
                    ' The file is read with the system's default ANSI code page, not UTF-8, so the
                    ' fallback file must be saved in that encoding.
                    l_objStreamReader = New StreamReader(lLastRebuildDate, System.Text.Encoding.Default)
                    lQListFile = l_objStreamReader.ReadToEnd()
                    l_objStreamReader.Close()
                    lLocalFileRead = True
                End If

            End If
        End If

        ' Line breaks become spaces, so a definition spanning several lines reaches the database
        ' as one statement. Each break leaves a space and no word is split.
        lQListFile = lQListFile.Replace(vbLf, " ")
        lQListFile = lQListFile.Replace(vbCr, " ")

        ' Definitions are separated by the literal marker <END OF QUERY>. The binary compare makes
        ' the marker case-sensitive.
        l_InstallInfo = Split(lQListFile, "<END OF QUERY>", -1, vbBinaryCompare)


        ' At least one marker is required. Text with no marker gives a single-element array,
        ' nothing is applied, and gp_RebuildEPDViews is not called.
        If UBound(l_InstallInfo) > 0 Then
            If HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then
                ' On SQL Server, each chunk is trimmed, cleared of a stray partial marker, and
                ' executed as one statement. A failure is logged through gp_ExceptionHandler and
                ' the loop moves on to the next chunk.
                For lNum = 0 To l_InstallInfo.Length - 1
                    lTempStr = l_InstallInfo(lNum)
                    lTempStr = lTempStr.Trim
                    lTempStr = lTempStr.Replace("END OF QUERY>", "")

                    If lTempStr <> "" Then
                        Try
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lTempStr)
                            lQueryCount += 1
                            lUpdated = True
                        Catch ex As Exception
                            gp_ExceptionHandler(ex, False, "")
                        End Try
                    End If
                Next lNum
            Else
                ' DAO's engine (CLSID CD7791B9-..., DAO.DBEngine.120) made as its class: COM activation by CLSID ends the process under Mono.
                Dim dbEngine As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine

                Dim db As Microsoft.Office.Interop.Access.Dao.Database = Nothing
                Dim qdf As Microsoft.Office.Interop.Access.Dao.QueryDef = Nothing
                Dim lQName As String = ""
                Dim lSQLArray() As String

                ' On Jet the definitions are saved as named QueryDefs through DAO. The database
                ' path and password come from Session("DBName") and Session("Password").
                db = dbEngine.OpenDatabase(HttpContext.Current.Session("DBName") & "", False, False, ";pwd=" & HttpContext.Current.Session("Password") & "")


                For lNum = 0 To l_InstallInfo.Length - 1
                    lTempStr = l_InstallInfo(lNum)
                    lTempStr = lTempStr.Trim
                    lTempStr = lTempStr.Replace("END OF QUERY>", "")
                    ' Each chunk has the form "SQL text;QueryName". Example: "SELECT * FROM X;
                    ' qryX" gives the SQL "SELECT * FROM X" and the name "qryX". The SQL part
                    ' therefore cannot contain its own semicolon, and a chunk without a name is
                    ' skipped.
                    lSQLArray = lTempStr.Split(";"c)
                    lTempStr = lSQLArray(0)
                    lTempStr = lTempStr.Trim
                    If lTempStr <> "" Then
                        If lSQLArray.Length > 1 Then
                            lQName = lSQLArray(1)
                            lQName = lQName.Trim
                            lQName = lQName.Replace("END OF QUERY>", "")
                            Try
                                ' Deleting first lets CreateQueryDef reuse the name. A failed
                                ' delete, for example because no query had that name yet, is
                                ' ignored.
                                db.QueryDefs.Delete(lQName)
                            Catch ex As Exception

                            End Try
                            Try
                                db.CreateQueryDef(lQName, lTempStr)
                                lQueryCount += 1
                            Catch ex As Exception

                            End Try


                        End If

                    End If
                Next lNum
                ' The Jet branch marks the run as updated even if every CreateQueryDef failed.
                ' lQueryCount decides below whether the setting is written.
                db.Close()
                dbEngine = Nothing
                lUpdated = True

            End If


            ' Runs after the list is applied, whether or not individual definitions succeeded.
            gp_RebuildEPDViews()
            If lUpdated = True Then
                ' The file name is stored only when at least one definition succeeded, so a run in
                ' which all failed will be tried again next time.
                If lQueryCount > 0 Then
                    If pOptimizeRptViewUpdate = False Then
                        gf_WriteSettings(HttpContext.Current.Session("cnGlobal"), "GENERAL_LastViewFile", gs_LatestViewFile, False, "")
                    Else
                        gf_WriteSettings(HttpContext.Current.Session("cnGlobal"), "GENERAL_LastOptimizeRptViewFile", gs_LatestViewFile, False, "")
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs the login setup on cn, then on a companion database whose name is cn.Database followed
    ''' by "ARK". Any error in the companion step, including a failed open, is swallowed without a
    ''' message.
    ''' </summary>
    Public Sub gf_CreateSQLAccounts(ByRef cn As OleDbConnection, Optional ByVal pPassword As String = "")

        gf_CreateSQLAccountsQueries(cn)


        Try
            If cn.Database <> "" Then

                Dim lConnStr As String
                Dim cnArk As OleDbConnection
                If pPassword = "" Then
                    ' Without a caller-supplied password, the stored APPSETTINGS Password is read
                    ' from the session's settings path and decrypted with DoDecrypt.
                    pPassword = DoDecrypt(ff_GetSettings("APPSETTINGS", "Password", HttpContext.Current.Session("gs_SettingPath")))
                End If
                ' The companion catalog is produced by text replacement. Example: "Initial
                ' Catalog=Acme;" becomes "Initial Catalog=AcmeARK;". The segment must appear
                ' exactly in this form, with no spaces and with a trailing semicolon, or the
                ' connection string is left unchanged.
                lConnStr = cn.ConnectionString.Replace("Initial Catalog=" & cn.Database & ";", "Initial Catalog=" & cn.Database & "ARK;")
                ' A password is appended only when the string has none and uses neither of the two
                ' integrated-security spellings tested here. The tests are literal and
                ' case-sensitive.
                If lConnStr.Contains(";Password") = False AndAlso lConnStr.Contains(";Integrated Security = SSPI") = False AndAlso lConnStr.Contains(";Integrated Security = true") = False Then
                    lConnStr = lConnStr & "Password = " + pPassword + ";"
                End If
                cnArk = New OleDbConnection(lConnStr)
                Try
                    cnArk.Open()
                    gf_CreateSQLAccountsQueries(cnArk)
                    cnArk.Close()
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Creates two SQL Server logins and their database users if they do not exist yet. The first
    ''' is added to db_owner and the second is granted SELECT on one table only. Resume Next means a
    ''' failed statement, for example for lack of permission, is skipped silently.
    ''' </summary>
    Private Sub gf_CreateSQLAccountsQueries(ByRef cn As OleDbConnection)
        Dim lSQLStmt As String, lCount As Integer

        On Error Resume Next

        lSQLStmt = "select COUNT(loginname) from master.dbo.syslogins where name = 'BillQuickSQL'"
        ' Counts logins with that name in master.dbo.syslogins, so the block below runs only when
        ' the login is absent and running this again does not duplicate it.
        lCount = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session("cnGlobal"))

        ' Treats an empty scalar result as a count of 0, which means the login is created.
        lCount = IIf(lCount = "", 0, lCount)

        ' Order matters. The login must exist before CREATE USER … FOR LOGIN, and the user must
        ' exist before sp_addrolemember can add it to the role.
        If lCount = 0 Then
            lSQLStmt = "CREATE LOGIN [BillQuickSQL] WITH PASSWORD=N'<SQL_ACCOUNT_PASSWORD>', "
            lSQLStmt += "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "CREATE USER [BillQuickSQL] FOR LOGIN [BillQuickSQL] "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "EXEC sp_addrolemember N'db_owner', N'BillQuickSQL'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
        End If

        lSQLStmt = "select COUNT(loginname) from master.dbo.syslogins where name = 'BillQuickGuest'"
        lCount = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session("cnGlobal"))

        lCount = IIf(lCount = "", 0, lCount)

        ' The second account's user receives SELECT on BQSTable only, with no role membership.
        If lCount = 0 Then
            lSQLStmt = "CREATE LOGIN [BillQuickGuest] WITH PASSWORD=N'<SQL_GUEST_PASSWORD>', "
            lSQLStmt += "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "CREATE USER [BillQuickGuest] FOR LOGIN [BillQuickGuest] "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)

            lSQLStmt = "GRANT SELECT ON [dbo].[BQSTable] TO [BillQuickGuest]"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lSQLStmt)
        End If


    End Sub

    ''' <summary>
    ''' Builds the EmployeeProjectData scheduling views from the global working-day flags. SQL
    ''' Server gets a layered chain: EPDSmartBase, then EPDSmartActual, then EPDSmartFinal and
    ''' EPDMonthSmartFinal, plus EPDWeekDetails and EPDMonthDetails. Jet gets only the week and
    ''' month detail queries, saved as QueryDefs. cnUpsizeedConn, when given, replaces the session
    ''' connection for the SQL statements.
    ''' </summary>
    Public Sub gp_RebuildEPDViews(Optional ByVal cnUpsizeedConn As OleDbConnection = Nothing)
        Dim lSQLStmt As String = String.Empty, lDays() As String
        Dim lNonCol As String = String.Empty
        Dim lWorkDayArray() As String = Nothing, lQSmartbase As String
        Dim lNum2 As Integer, lNum As Integer, lNum3 As Integer, lOverallWeeks As Int16
        Dim lOffSetDays As Int16

        Dim l2ndOffSetWeek As Int16

        ' With no working days configured, nothing is rebuilt and the existing views stay as they
        ' are.
        If NumberOfWorkingDays = 0 Then Exit Sub

        ' gf_GetDefaultWeekBeginDay gives the configured first day of the week (1–7). It decides
        ' how the day numbers are renumbered below and is passed to Jet's DATEPART calls.
        lOverallWeeks = gf_GetDefaultWeekBeginDay
        If lOverallWeeks = 1 Then
            lOffSetDays = 7
        Else
            lOffSetDays = lOverallWeeks - 1
        End If

        'Determine NonWorking Days
        If SunAsWorkingDay = False Then
            ' Day numbers run 1 to 7, with 1 tied to the Sunday flag and 7 to the Saturday flag.
            ' Each non-working day is appended followed by a comma. Example: Saturday and Sunday
            ' off gives "1,7," before the trim.
            lNonCol += "1" & ","
        End If

        If MonAsWorkingDay = False Then
            lNonCol += "2" & ","
        End If
        If TueAsWorkingDay = False Then
            lNonCol += "3" & ","
        End If
        If WedAsWorkingDay = False Then
            lNonCol += "4" & ","
        End If
        If ThuAsWorkingDay = False Then
            lNonCol += "5" & ","
        End If
        If FriAsWorkingDay = False Then
            lNonCol += "6" & ","
        End If
        If SatAsWorkingDay = False Then
            lNonCol += "7" & ","
        End If

        If lNonCol <> "" Then
            lNonCol = lNonCol.Substring(0, lNonCol.Length - 1)
        End If

        If lNonCol <> "" Then
            ' Despite its name, lWorkDayArray holds the non-working day numbers. lDays holds the
            ' same days renumbered from the configured week begin day, so that the generated SQL
            ' compares DATEPART(dw) against them.
            lWorkDayArray = lNonCol.Split(","c)
            ReDim lDays(lWorkDayArray.Length - 1)
            If lOverallWeeks = 1 Then
                lDays = lWorkDayArray

            Else

                l2ndOffSetWeek = lOverallWeeks - 1
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    ' Shift by (week begin − 1), wrapping values ≤ 0 by adding 7. Example: week
                    ' begin 2 gives a shift of 1, so day 1 becomes 7 and day 7 becomes 6.
                    If CDbl(lWorkDayArray(lNum2)) - l2ndOffSetWeek <= 0 Then
                        lDays(lNum2) = 7 + (CDbl(lWorkDayArray(lNum2)) - l2ndOffSetWeek)
                    Else
                        lDays(lNum2) = CDbl(lWorkDayArray(lNum2)) - l2ndOffSetWeek
                    End If

                Next lNum2
            End If
        End If

        Dim l1stWeekD2InSes(6) As Integer
        Dim l1stWeekD3InSes(6) As Integer
        Dim l2nd As Integer, l3rd As Integer

        ' For each non-working day, l1stWeekD3InSes counts the non-working days directly before
        ' it. For day 1 the count wraps to the end of the week. Example "1,7": day 1 counts 1 (day
        ' 7 is off) and day 7 counts 0 (day 6 is on). The single-digit checks work because the
        ' list holds only digits and commas.
        For lNum = 1 To 7
            If lNonCol.Contains(CStr(lNum)) = True Then
                If lNum > 1 Then
                    For l2nd = lNum - 1 To 0 Step -1
                        If lNonCol.Contains(CStr(l2nd)) = False Then
                            Exit For
                        Else
                            l1stWeekD3InSes(lNum - 1) += 1
                            If l2nd = 0 Then
                                For l3rd = 7 To lNum + 1 Step -1
                                    If lNonCol.Contains(CStr(l3rd)) = False Then
                                        Exit For
                                    Else
                                        l1stWeekD3InSes(lNum - 1) += 1
                                    End If
                                Next l3rd
                            End If
                        End If
                    Next l2nd
                Else
                    For l3rd = 7 To lNum + 1 Step -1
                        If lNonCol.Contains(CStr(l3rd)) = False Then
                            Exit For
                        Else
                            l1stWeekD3InSes(lNum - 1) += 1
                        End If
                    Next l3rd
                End If
            End If

        Next lNum

        ' For each non-working day, l1stWeekD2InSes is the length of the non-working run starting
        ' on that day, wrapping from 7 back to 1, which is the number of days to step forward to
        ' reach a working day. Example "1,7": day 1 gives 1 and day 7 gives 2.
        For lNum = 1 To 7
            If lNonCol.Contains(CStr(lNum)) = True Then
                l1stWeekD2InSes(lNum - 1) = 1
                If lNum < 7 Then
                    For l2nd = lNum + 1 To 7
                        If lNonCol.Contains(CStr(l2nd)) = False Then
                            Exit For
                        Else
                            l1stWeekD2InSes(lNum - 1) += 1
                            If l2nd = 7 Then
                                For l3rd = 1 To lNum - 1
                                    If lNonCol.Contains(CStr(l3rd)) = False Then
                                        Exit For
                                    Else
                                        l1stWeekD2InSes(lNum - 1) += 1
                                    End If
                                Next l3rd
                            End If
                        End If
                    Next l2nd

                Else
                    For l3rd = 1 To lNum - 1
                        If lNonCol.Contains(CStr(l3rd)) = False Then
                            Exit For
                        Else
                            l1stWeekD2InSes(lNum - 1) += 1
                        End If
                    Next l3rd

                End If
            End If

        Next lNum

        ' lNum3 is the number of non-working days per week, so 7 − lNum3 is the length of the
        ' working week used throughout the SQL. Example: 2 days off gives 5.
        If Not lWorkDayArray Is Nothing Then
            lNum3 = lWorkDayArray.Length
        Else
            lNum3 = 0
        End If

        ' Each SQL view is dropped and then recreated, because CREATE VIEW fails when the name
        ' already exists. A failed drop, for example when the view is absent, does not stop the
        ' create that follows.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then


            lQSmartbase = "DROP VIEW EPDSmartBase; "
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

            ' EPDSmartBase is built as nested derived tables, innermost first. The first computes
            ' calcStartDate and HoursperDay, the next WorkDays, then RowNumber, then TempEndDate,
            ' then calcEndDate, and the outermost TotalDays as an inclusive day count.
            lQSmartbase = " CREATE VIEW EPDSmartBase AS "
            lQSmartbase += " SELECT EPD6.*, "
            lQSmartbase += " DATEDIFF(dd,calcStartDate-1,calcEndDate) AS TotalDays "
            lQSmartbase += " FROM(SELECT EPD5.*, "
            lQSmartbase += " TempEndDate "
            'This is for Weekends
            If lNum3 > 0 Then
                ' Builds "+ CASE DATEPART(dw,TempEndDate) WHEN d THEN n … ELSE 0 END". An end date
                ' that lands on a non-working day is pushed by the run length after it plus the
                ' run before it.
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If lNum = 0 Then
                        lQSmartbase += " + CASE DATEPART(dw,TempEndDate) "
                    End If
                    ' The push is l1stWeekD2InSes + l1stWeekD3InSes for the raw day number.
                    ' Example "1,7" with week begin 1: an end on day 7 gets 2 + 0 = 2 days and an
                    ' end on day 1 gets 1 + 1 = 2 days.
                    lQSmartbase += " WHEN " & lDays(lNum) & " THEN " & (l1stWeekD2InSes(CDbl(lWorkDayArray(lNum)) - 1) + l1stWeekD3InSes(CDbl(lWorkDayArray(lNum)) - 1))
                    If lNum = lWorkDayArray.Length - 1 Then
                        lQSmartbase += " ELSE 0 END "
                    End If
                Next lNum
            End If
            lQSmartbase += " AS calcEndDate "
            lQSmartbase += " FROM( SELECT EPD4.*, "
            ' Up to a week of work days (WorkDays − 1 < 7) simply adds WorkDays − 1 days to the
            ' start. Longer jobs are scaled to calendar days. Example: 80 units at 8 hours per day
            ' over a 5-day week gives (10 / 5) × 7 = 14 days.
            lQSmartbase += " CASE WHEN WorkDays-1<7 THEN (calcStartDate-1)+ WorkDays "
            lQSmartbase += " ELSE (calcStartDate-1)+ convert(int,(((Units/HoursperDay)/" & 7 - lNum3 & ")*7)) END "
            lQSmartbase += " AS TempEndDate "
            ' Rows are numbered by employee and then start date across the whole table.
            ' EPDSmartActual chains consecutive numbers, so this order decides which job is queued
            ' behind which.
            lQSmartbase += " FROM( SELECT Row_Number() OVER (ORDER BY EmployeeID,StartDate) as RowNumber, "
            lQSmartbase += " EPD3.* "
            lQSmartbase += " FROM(SELECT EPD2.*, "
            ' Rounds Units / HoursPerDay up to whole days when it is not whole. Example: 20 / 8 =
            ' 2.5 gives 3 work days, while 16 / 8 = 2 stays 2.
            lQSmartbase += " CASE WHEN (Convert(smallint,Units/HoursPerDay)) = Units/HoursPerDay THEN "
            lQSmartbase += " (Convert(smallint,Units/HoursPerDay)) ELSE "
            lQSmartbase += " (Convert(smallint,Units/HoursPerDay)+1) END AS WorkDays  "
            lQSmartbase += " FROM ( "
            lQSmartbase += " SELECT EPD.EmployeeID,EPD.ProjectID,EPD.ID,EPD.Units,EPD.IsExpense,EPD.isItemGroup,EPD.IsEmployeeGroup, "
            lQSmartbase += " EPD.StartDate,EPD.EndDate,EPD.[Description], "
            lQSmartbase += " EPD.StartDate "
            'This is for Weekends
            If lNum3 > 0 Then
                ' Builds nested "CASE WHEN DATEPART(dw,StartDate)=d THEN run ELSE … 0 END", closed
                ' by one END per day below. A start on a non-working day moves forward to the next
                ' working day. Example "1,7" with week begin 1: a start on day 7 gets +2 and one
                ' on day 1 gets +1.
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If lNum = 0 Then
                        lQSmartbase += " + "
                    End If
                    lQSmartbase += " CASE WHEN DATEPART(dw,EPD.StartDate) = " & lDays(lNum) & "  THEN " & l1stWeekD2InSes(CDbl(lWorkDayArray(lNum)) - 1) & " ELSE "

                Next lNum
            End If

            If lNum3 > 0 Then
                lQSmartbase += "  0 "
            End If
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    lQSmartbase += " END "
                Next lNum
            End If
            lQSmartbase += " AS calcStartDate, "
            ' Hours per day fall back in order. With no matching employee it is 8. Otherwise a
            ' non-zero StandardDayHours is used. Failing that, a null or zero StandardHours gives
            ' 8, and any other value gives StandardHours / 4, so 40 gives 10.
            lQSmartbase += " (CASE WHEN E.EmployeeID IS NULL THEN 8 ELSE "

            lQSmartbase += " CASE WHEN E.StandardDayHours IS NOT NULL AND E.StandardDayHours <> 0 THEN E.StandardDayHours ELSE "
            lQSmartbase += " CASE WHEN E.StandardHours IS NULL OR E.StandardHours = 0 THEN 8 ELSE  E.StandardHours/4 END END END)" _
          & " AS HoursperDay "
            lQSmartbase += " FROM  EmployeeProjectData EPD  "
            lQSmartbase += " LEFT JOIN Employee E  on EPD.EmployeeID = E.EmployeeID  "
            ' Expense rows and rows without a start date are excluded, so only dated hour
            ' assignments are scheduled.
            lQSmartbase += " WHERE (StartDate IS NOT NULL) AND (EPD.IsExpense=0) "
            lQSmartbase += " ) EPD2 ) EPD3) EPD4) EPD5) EPD6 "

            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

        End If


        If HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then
            lQSmartbase = "DROP VIEW EPDSmartActual; "
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

            ' Recursive CTE. Row 1 keeps its calculated dates, and each later row is joined to the
            ' already computed previous row, so a job can start only after the same employee's
            ' previous job ends.
            lQSmartbase = " CREATE VIEW [EPDSmartActual] AS"
            lQSmartbase += " WITH EPDSmart1 AS (  "
            lQSmartbase += " SELECT t1.*,  t1.calcstartdate as ActualStartDate, t1.calcEndDate as ActualEndDate  "
            lQSmartbase += " FROM EPDSmartBase t1  "
            lQSmartbase += " WHERE t1.RowNumber = 1 "
            lQSmartbase += " UNION ALL  "
            lQSmartbase += " SELECT t2.*, "
            ' When the previous row belongs to the same employee and ends on or after this row's
            ' calculated start, this row starts the day after that end. The start is then pushed
            ' past a non-working day with the same run lengths as in EPDSmartBase.
            lQSmartbase += " (CASE WHEN t2.EmployeeID = c.EmployeeID AND c.ActualEndDate+1>t2.calcstartdate THEN "
            lQSmartbase += " c.ActualEndDate+1 "
            'For weekends
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    lQSmartbase += " + CASE WHEN DATEPART(dw,c.ActualEndDate+1) = " & lDays(lNum) & " THEN "
                    lQSmartbase += l1stWeekD2InSes(CDbl(lWorkDayArray(lNum)) - 1) & " ELSE 0 END "
                Next lNum

            End If
            lQSmartbase += " ELSE t2.calcstartdate END) AS ActualStartDate,  "
            ' End = previous end + WorkDays + the non-working days crossed. Example with 2 days
            ' off: WorkDays 10 gives (10 / 5 − 1) × 2 = 2, which is not negative, so 10 / 5 × 2 =
            ' 4 days are added. WorkDays 3 gives a negative value (integer 3 / 5 = 0), so the week
            ' boundaries crossed × 2 are added instead.
            lQSmartbase += " CASE WHEN t2.EmployeeID = c.EmployeeID AND c.ActualEndDate+1>t2.StartDate THEN  "
            lQSmartbase += " (c.ActualEndDate) + (t2.WorkDays)  "
            If lNum3 > 0 Then
                lQSmartbase += " + CASE WHEN (((t2.WorkDays/" & 7 - lNum3 & ")-1)*" & lNum3 & ")<0 THEN "
                lQSmartbase += " DATEDIFF(wk,c.ActualEndDate, (c.ActualEndDate) + (t2.WorkDays))*" & lNum3 & "  "
                lQSmartbase += " ELSE (((t2.WorkDays/" & 7 - lNum3 & "))*" & lNum3 & ") END "
            End If
            If lNum3 > 0 Then

                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For

                    If lNum = 0 Then
                        lQSmartbase += " + CASE DATEPART(dw,((c.ActualEndDate) + (t2.WorkDays)  "
                        lQSmartbase += " + CASE WHEN (((t2.WorkDays/" & 7 - lNum3 & ")-1)*" & lNum3 & ")<0 THEN "
                        lQSmartbase += " DATEDIFF(wk,c.ActualEndDate, (c.ActualEndDate) + (t2.WorkDays))*" & lNum3 & " "
                        lQSmartbase += " ELSE (((t2.WorkDays/" & 7 - lNum3 & "))*" & lNum3 & ") END)) "

                    End If
                    lQSmartbase += " WHEN " & lDays(lNum) & " THEN " & (l1stWeekD2InSes(CDbl(lWorkDayArray(lNum)) - 1) + l1stWeekD3InSes(CDbl(lWorkDayArray(lNum)) - 1))

                Next lNum
            End If
            If lNum3 > 0 Then
                lQSmartbase += " ELSE 0 END "
            End If
            ' A job not queued behind its predecessor ends WorkDays after its own calculated
            ' start, with the same non-working-day additions.
            lQSmartbase += " ELSE  "
            lQSmartbase += " (t2.calcstartdate-1) + (t2.WorkDays)  "
            If lNum3 > 0 Then
                lQSmartbase += " + CASE WHEN (((t2.WorkDays/" & 7 - lNum3 & ")-1)*" & lNum3 & ")<0 THEN "
                lQSmartbase += " DATEDIFF(wk,t2.calcstartdate-1, (t2.calcstartdate-1) + (t2.WorkDays))*" & lNum3 & " "
                lQSmartbase += " ELSE (((t2.WorkDays/" & 7 - lNum3 & "))*" & lNum3 & ") END "
            End If
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For

                    If lNum = 0 Then
                        lQSmartbase += " + CASE DATEPART(dw,((t2.calcstartdate-1) + (t2.WorkDays)  "
                        lQSmartbase += " + CASE WHEN (((t2.WorkDays/" & 7 - lNum3 & ")-1)*" & lNum3 & ")<0 THEN "
                        lQSmartbase += " DATEDIFF(wk,t2.calcstartdate-1, (t2.calcstartdate-1) + (t2.WorkDays))*" & lNum3 & " "
                        lQSmartbase += " ELSE (((t2.WorkDays/" & 7 - lNum3 & "))*" & lNum3 & ") END)) "

                    End If

                    lQSmartbase += " WHEN " & lDays(lNum) & " THEN " & (l1stWeekD2InSes(CDbl(lWorkDayArray(lNum)) - 1) + l1stWeekD3InSes(CDbl(lWorkDayArray(lNum)) - 1))
                Next lNum
            End If
            If lNum3 > 0 Then
                lQSmartbase += " ELSE 0 END "
            End If
            lQSmartbase += " END AS ActualEndDate  "
            lQSmartbase += " FROM EPDSmartBase t2  "
            lQSmartbase += " INNER JOIN EPDSmart1 c "
            ' Each row joins only to the row numbered one before it, so the recursion walks the
            ' whole table as one chain in RowNumber order.
            lQSmartbase += " ON t2.rownumber-1 = c.rownumber  "
            lQSmartbase += " ) SELECT c.*      FROM EPDSmart1 c "

            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

        End If


        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            lQSmartbase = "DROP VIEW [EPDSmartFinal];"
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

            ' Splits each job's Units into W1Hours (the first, partial week), W2Hours (the full
            ' weeks in between) and W3Hours (the remainder in the last week). It also corrects
            ' ActualEndDate when the remainder does not fit that week.
            lQSmartbase = "CREATE VIEW [EPDSmartFinal] AS"
            lQSmartbase += " SELECT [RowNumber],[EmployeeID],[ProjectID],[ID],[Units],[IsExpense],[isItemGroup],[IsEmployeeGroup], "
            lQSmartbase += " [StartDate],[EndDate],[Description],[HoursperDay],[WorkDays],[calcEndDate],[TotalDays],[ActualStartDate], "

            ' When the remainder exceeds a full week of hours, HoursPerDay × (7 − lNum3), one week
            ' moves from W3 to W2 and the end date moves 7 days later. A negative remainder gives
            ' back one week and ends on the last day of the previous week.
            lQSmartbase += " CASE WHEN TempW3Hours>(HoursPerDay*" & 7 - lNum3 & ") THEN DATEADD(dd,7,E3.ActualEndDate) ELSE "
            lQSmartbase += " CASE WHEN TempW3Hours<0 THEN E3.ActualEndDate - DATEPART(dw,E3.ActualEndDate) ELSE ActualEndDate END "
            lQSmartbase += " END AS ActualEndDate, "

            lQSmartbase += " [W1WorkDays],[W1Hours],  "

            lQSmartbase += " CASE WHEN TempW3Hours>(HoursPerDay*" & 7 - lNum3 & ") THEN TempW2Hours + (HoursPerDay*" & 7 - lNum3 & ") ELSE "
            lQSmartbase += " CASE WHEN TempW3Hours<0 THEN  TempW2Hours - (HoursPerDay*" & 7 - lNum3 & ") ELSE TempW2Hours END "
            lQSmartbase += " END AS W2Hours,  "

            lQSmartbase += " CASE WHEN TempW3Hours>(HoursPerDay*" & 7 - lNum3 & ") THEN TempW3Hours - (HoursPerDay*" & 7 - lNum3 & ") ELSE "
            lQSmartbase += " CASE WHEN TempW3Hours<0 THEN TempW3Hours +  (HoursPerDay*" & 7 - lNum3 & ") ELSE TempW3Hours END "
            lQSmartbase += " END AS W3Hours "
            lQSmartbase += " FROM( "
            lQSmartbase += " SELECT E2.*,    "
            ' First-week hours are capped at Units, so a job shorter than its first week puts
            ' everything in W1 and the later weeks absorb nothing or a negative remainder.
            lQSmartbase += " (CASE WHEN  W1WorkDays*HoursperDay>Units THEN Units ELSE W1WorkDays*HoursperDay END) AS W1Hours,"
            lQSmartbase += " (Units-(CASE WHEN  W1WorkDays*HoursperDay>Units THEN Units ELSE W1WorkDays*HoursperDay END)     "
            lQSmartbase += " - TempW2Hours) AS TempW3Hours "
            lQSmartbase += " FROM(  "
            lQSmartbase += " SELECT E1.*,  "
            ' Days from ActualStartDate to the last day of its week, inclusive. With DATEPART(dw)
            ' = 3 that is 5 days. Each non-working weekday that occurs in the span is then
            ' subtracted.
            lQSmartbase += " ((DATEDIFF(dd,ActualStartDate,ActualStartDate + (7-DATEPART(dw,ActualStartDate)))+1)     "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        ' Each term counts the dates of one non-working weekday in the span as the
                        ' difference of two whole-week counts from shifted base dates. Day 1 uses
                        ' bases −1 and 0, and any other renumbered day d uses −(9 − d) and −(8 −
                        ' d). This pattern repeats in every view below.
                        lQSmartbase += " - (DATEDIFF(day, -1, ActualStartDate + 7-DATEPART(dw,ActualStartDate))/7-DATEDIFF(day, 0, ActualStartDate)/7)  "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", ActualStartDate + 7-DATEPART(dw,ActualStartDate))/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", ActualStartDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += " ) AS W1WorkDays, "
            ' TempW2Hours counts the whole weeks between the end of the start week and the start
            ' of the end week, clamped at 0, then multiplies them by working days per week and by
            ' HoursperDay.
            lQSmartbase += " ((CASE WHEN DATEDIFF(wk, (ActualStartDate + 7 - DATEPART(dw, ActualStartDate)), (ActualEndDate - DATEPART(dw, ActualEndDate))) < 0 "
            lQSmartbase += " THEN 0 ELSE DATEDIFF(wk, (ActualStartDate + 7 - DATEPART(dw, ActualStartDate)), (ActualEndDate - DATEPART(dw, ActualEndDate))) END "
            lQSmartbase += " ) * " & 7 - lNum3 & " * HoursperDay) AS TempW2Hours "
            lQSmartbase += " FROM EPDSmartActual E1) E2) E3 "

            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If
        End If

        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            lQSmartbase = "DROP VIEW EPDMonthSmartFinal; "
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If
            ' Monthly counterpart of EPDSmartFinal. It splits Units into M1Hours (the rest of the
            ' start month), M2Hours per full month in between, and M3Hours (the end month).
            lQSmartbase = "CREATE VIEW [EPDMonthSmartFinal] AS "
            lQSmartbase += " SELECT E4.*, "
            lQSmartbase += " CASE WHEN M3StartDate > M1EndDate THEN "
            lQSmartbase += " (Units - M1Hours - (M2Months*M2Hours)) ELSE 0 END AS M3Hours "
            lQSmartbase += " FROM( "
            lQSmartbase += " SELECT E3.*,"
            lQSmartbase += " (CASE WHEN M2Months>0 THEN"
            ' M2Hours is the middle months' working hours divided evenly by M2Months and rounded
            ' to whole hours. With no middle month it is 0.
            lQSmartbase += " ROUND((Units - M1Hours - TempM3Hours)/M2Months,0) "
            lQSmartbase += " ELSE 0 END) AS M2Hours"
            lQSmartbase += " FROM"
            lQSmartbase += " ( SELECT E2.*,      "
            lQSmartbase += " (CASE WHEN  M1WorkDays*HoursperDay>Units THEN Units ELSE M1WorkDays*HoursperDay END) AS M1Hours,"
            lQSmartbase += " (Units -(CASE WHEN  M1WorkDays*HoursperDay>Units THEN Units ELSE M1WorkDays*HoursperDay END)     "
            ' TempM3Hours is what is left after the first month and the middle months' working
            ' days × HoursperDay. When the end month directly follows the start month, the middle
            ' part is 0.
            lQSmartbase += " - (CASE WHEN M3StartDate-1>M1EndDate+1 "
            lQSmartbase += " THEN"
            lQSmartbase += " ("
            lQSmartbase += " (DATEDIFF(dd,M1EndDate+1,M3StartDate-1)       "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, M3StartDate-1)/7-DATEDIFF(day, 0, M1EndDate+1)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", M3StartDate-1)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", M1EndDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += " )*HoursperDay) ELSE	0 END))"
            lQSmartbase += " AS TempM3Hours,"
            lQSmartbase += " (CASE WHEN M3StartDate > M1EndDate THEN"
            ' Whole months between the day after the start month's end and the first day of the
            ' end month. It is 0 when the job ends in its start month.
            lQSmartbase += " DATEDIFF(mm,M1EndDate+1,M3StartDate) "
            lQSmartbase += " ELSE 0 END) AS M2Months"
            lQSmartbase += " FROM(  SELECT E1.*,"
            lQSmartbase += " ("
            ' Working days from ActualStartDate through the last day of its month, inclusive, less
            ' each non-working weekday that falls in that span.
            lQSmartbase += " DATEDIFF(dd,ActualStartDate-1,DATEADD(dd,-1*(DATEPART(dd,DATEADD(mm,1,ActualStartDate))),DATEADD(mm,1,ActualStartDate))) "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, DATEADD(dd,-1*(DATEPART(dd,DATEADD(mm,1,ActualStartDate))),DATEADD(mm,1,ActualStartDate)))/7-DATEDIFF(day, 0, ActualStartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", DATEADD(dd,-1*(DATEPART(dd,DATEADD(mm,1,ActualStartDate))),DATEADD(mm,1,ActualStartDate)))/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", ActualStartDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += " ) AS M1WorkDays, "
            ' Last day of the start month, found as next month's same day minus that day number. A
            ' start on the 15th gives the 15th of the next month minus 15 days, which is the start
            ' month's final day. A start on day 31 with a following 28-day month gives day 28
            ' minus 28, the same final day.
            lQSmartbase += " DATEADD(dd,-1*(DATEPART(dd,DATEADD(mm,1,ActualStartDate))),DATEADD(mm,1,ActualStartDate)) "
            lQSmartbase += " AS M1EndDate,"
            ' First day of the month containing ActualEndDate. An end on the 20th moves back 19
            ' days to the 1st.
            lQSmartbase += " DATEADD(dd,-1*(DATEPART(dd,ActualEndDate)-1),ActualEndDate) AS M3StartDate"
            lQSmartbase += " FROM EPDSmartActual E1"
            lQSmartbase += " ) E2) E3) E4 "
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If
        End If

        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            lQSmartbase = "DROP VIEW EPDWeekDetails; "
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

            ' Splits each EmployeeProjectData row with both dates set into a first week, the
            ' middle full weeks and a last week, and spreads Units by the working days in each
            ' part.
            lQSmartbase = " CREATE VIEW [EPDWeekDetails] AS"
            lQSmartbase += " SELECT EPD6.*,    (Units - HoursWeek1 - HoursWeek2) AS HoursWeek3 "
            lQSmartbase += " FROM(  "
            lQSmartbase += " SELECT EPD5.*, "
            ' When the whole job fits in the first week, or Units are fewer than that week's
            ' rounded capacity, the first week takes all the Units.
            lQSmartbase += " (CASE WHEN Week1EndDate=EndDate OR Units<ROUND(DAYSWeek1*HoursPerDay,0) THEN Units ELSE ROUND(DAYSWeek1*HoursPerDay,0) END) AS HoursWeek1, "
            ' Middle-week hours are rounded per week and then multiplied back. Example: 10 days ×
            ' 7.5 h over 2 weeks gives ROUND(37.5) = 38, times 2 = 76. HoursWeek3 takes up any
            ' rounding difference.
            lQSmartbase += " (CASE WHEN Week2StartDate=Week1EndDate+1 THEN ROUND((DaysWeek2*HoursPerDay)/WeeksWeek2,0)*WeeksWeek2 ELSE 0 END) As HoursWeek2 "
            lQSmartbase += " FROM "
            lQSmartbase += " (SELECT EPD4.*, "
            lQSmartbase += " ((DATEDIFF(dd,Week1StartDate,Week1EndDate)+1)"
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, Week1EndDate)/7-DATEDIFF(day, 0, Week1StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", Week1EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", Week1StartDate)/7) "
                    End If
                Next lNum
            End If
            lQSmartbase += ") AS DaysWeek1,  "
            ' Middle weeks exist only when EndDate falls more than 7 days after the end of the
            ' first week. Otherwise DaysWeek2 is 0.
            lQSmartbase += " (CASE WHEN EndDate-Week1EndDate>7 THEN  ((DATEDIFF(dd,Week2StartDate,Week2EndDate)+1)"
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, Week2EndDate)/7-DATEDIFF(day, 0, Week2StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", Week2EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", Week2StartDate)/7) "
                    End If
                Next lNum
            End If
            lQSmartbase += ") ELSE 0 END) AS DaysWeek2,  "
            ' Number of middle weeks, found as the days from the first week's end to the day
            ' before EndDate divided by 7 and rounded.
            lQSmartbase += "(CASE WHEN EndDate-Week1EndDate>7 THEN ROUND(DATEDIFF(dd,Week1EndDate,EndDate-1)/7,0) ELSE 0 END) AS WeeksWeek2,  "
            lQSmartbase += "(CASE WHEN Week1EndDate<EndDate THEN  ((DATEDIFF(dd,Week3StartDate,Week3EndDate)+1)"
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, Week3EndDate)/7-DATEDIFF(day, 0, Week3StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", Week3EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", Week3StartDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += ") ELSE 0 END) AS DaysWeek3 "
            lQSmartbase += " FROM( SELECT EPD3.*, "
            ' The middle weeks run from the day after week 1 ends to the day before week 3 starts.
            ' Without a middle span both dates stay NULL.
            lQSmartbase += " (CASE WHEN EndDate-Week1EndDate>7 THEN Week1EndDate+1 ELSE NULL END) AS Week2StartDate,  "
            lQSmartbase += " (CASE WHEN EndDate-Week1EndDate>7 THEN Week3StartDate-1 ELSE NULL END) AS Week2EndDate  	"
            lQSmartbase += " FROM(  "
            lQSmartbase += " SELECT EPD2.*,  "
            ' Week 3 starts on day 1 of the week containing EndDate (EndDate − DATEPART(dw) + 1)
            ' and ends on EndDate. It is set only when the job extends past week 1.
            lQSmartbase += " (CASE WHEN Week1EndDate<EndDate THEN EndDate - DATEPART(dw,EndDate)+1 ELSE NULL END) As Week3StartDate,  "
            lQSmartbase += " (CASE WHEN Week1EndDate<EndDate THEN EndDate ELSE NULL END) AS Week3EndDate   "
            lQSmartbase += " FROM(  "
            lQSmartbase += " SELECT EPD.*, StartDate as Week1StartDate,  "
            ' Week 1 ends on the last day of the start's week (StartDate + 7 − DATEPART(dw)) or on
            ' EndDate, whichever comes first.
            lQSmartbase += " (CASE WHEN StartDate +(7-DATEPART(dw,StartDate))>EndDate THEN "
            lQSmartbase += " EndDate ELSE StartDate +(7-DATEPART(dw,StartDate)) END) AS Week1EndDate "
            lQSmartbase += " FROM(  "
            lQSmartbase += " SELECT EmployeeProjectData.*,  "
            lQSmartbase += " ((DATEDIFF(dd,StartDate,EndDate)+1) "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, EndDate)/7-DATEDIFF(day, 0, StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", StartDate)/7) "
                    End If
                Next lNum
            End If
            lQSmartbase += ") AS WorkDays, "
            ' Hours per working day over the whole span. NULLIF makes a span with no working days
            ' divide by NULL, and ISNULL then turns the result into 0 instead of raising an error.
            lQSmartbase += " ISNULL((Units/NULLIF(((DATEDIFF(dd,StartDate,EndDate)+1) "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, EndDate)/7-DATEDIFF(day, 0, StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", StartDate)/7) "
                    End If
                Next lNum
            End If
            lQSmartbase += "),0)),0) AS HoursPerDay "
            lQSmartbase += " FROM EmployeeProjectData WHERE (StartDate IS NOT NULL) AND (EndDate IS NOT NULL)  "
            lQSmartbase += " ) EPD  	) EPD2 ) EPD3 ) EPD4 ) EPD5 ) EPD6;"
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If

        Else
            ' Jet version of EPDWeekDetails, built from IIF and Jet date functions. It is saved as
            ' a named QueryDef instead of a view.
            lQSmartbase = " SELECT EPD6.*, "
            lQSmartbase += " (Units - HoursWeek1 - HoursWeek2) AS HoursWeek3 "
            lQSmartbase += " FROM (" ' This main query starts from here to calculate all columns
            lQSmartbase += " SELECT EPD5.*, "
            lQSmartbase += " IIF( Week1EndDate=EndDate , Units , ROUND(DAYSWeek1*HoursPerDay,0) ) AS HoursWeek1, "
            lQSmartbase += " IIF( Week2StartDate=Week1EndDate+1 , ROUND((DaysWeek2*HoursPerDay)/WeeksWeek2,0)*WeeksWeek2 , 0 ) As HoursWeek2 "
            lQSmartbase += " FROM "
            lQSmartbase += " ( SELECT EPD4.*, "
            ' DATEDIFF("d", Start−1, End) is the inclusive day count. DATEDIFF("ww", Start−1, End,
            ' d) counts the day-d dates from Start to End, so subtracting it once per non-working
            ' day leaves the working days. Jet takes the raw day numbers, not lDays.
            lQSmartbase += " ((DATEDIFF(""d"",Week1StartDate-1,Week1EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",Week1StartDate-1,Week1EndDate," & lWorkDayArray(lNum2) & ")) "

                Next lNum2
            End If


            lQSmartbase += " ) AS DaysWeek1, "
            lQSmartbase += " IIF(EndDate-Week1EndDate>7, ((DATEDIFF(""d"",Week2StartDate-1,Week2EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",Week2StartDate-1,Week2EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If
            lQSmartbase += " ),0) AS DaysWeek2, "
            lQSmartbase += " IIF(EndDate-Week1EndDate>7 , DATEDIFF(""d"",Week2StartDate-1, Week2EndDate)/7 , 0 ) AS WeeksWeek2, "
            lQSmartbase += " IIF(Week1EndDate<EndDate, ((DATEDIFF(""d"",Week3StartDate-1,Week3EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",Week3StartDate-1,Week3EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If
            lQSmartbase += " ),0) AS DaysWeek3 "
            lQSmartbase += " FROM( SELECT EPD3.*, "
            lQSmartbase += " IIF(EndDate-Week1EndDate>7,Week1EndDate+1,NULL) AS Week2StartDate, "
            lQSmartbase += " IIF(EndDate-Week1EndDate>7 , Week3StartDate-1 , NULL ) AS Week2EndDate "
            lQSmartbase += " FROM( "
            lQSmartbase += " SELECT EPD2.*, "
            ' Jet's DATEPART takes the week begin day directly, so no renumbered day list is
            ' needed for the week boundaries.
            lQSmartbase += " IIF(Week1EndDate<EndDate,EndDate - DATEPART(""w"",EndDate," & lOverallWeeks & ")+1,NULL) as Week3StartDate, "
            lQSmartbase += " IIF(Week1EndDate<EndDate,EndDate,NULL) AS Week3EndDate "
            lQSmartbase += " FROM( "
            lQSmartbase += " SELECT EPD.*, StartDate as Week1StartDate, "
            lQSmartbase += " (IIF(StartDate + (7-DATEPART(""w"",StartDate," & lOverallWeeks & "))>EndDate,EndDate,StartDate + (7-DATEPART(""w"",StartDate," & lOverallWeeks & ")))) AS Week1EndDate "
            lQSmartbase += " FROM( SELECT EmployeeProjectData.*, "  ' Fourth Subquery from here to calculate workdays and Hoursperday column
            lQSmartbase += " ((DATEDIFF(""d"",StartDate-1,EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",StartDate-1,EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If
            lQSmartbase += " ) AS WorkDays, "
            lQSmartbase += " (Units/" _
          & "((DATEDIFF(""d"",StartDate-1,EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",StartDate-1,EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If
            lQSmartbase += " )) as HoursPerDay  "
            lQSmartbase += " FROM EmployeeProjectData "

            lQSmartbase += " WHERE (StartDate IS NOT NULL) AND (EndDate IS NOT NULL)  "
            lQSmartbase += " ) EPD ) EPD2 ) EPD3 ) EPD4 ) EPD5 ) AS EPD6;"


            ' DAO's engine (CLSID CD7791B9-..., DAO.DBEngine.120) made as its class: COM activation by CLSID ends the process under Mono.
            Dim dbEngine As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine
            Dim db As Microsoft.Office.Interop.Access.Dao.Database

            Try
                ' The database is opened only when both DBName and Password are non-empty in the
                ' session. An open failure is logged and the delete and create are still
                ' attempted.
                If Not HttpContext.Current.Session("DBName") Is Nothing AndAlso HttpContext.Current.Session("DBName") <> "" Then
                    If Not HttpContext.Current.Session("Password") Is Nothing AndAlso HttpContext.Current.Session("Password") <> "" Then

                        db = dbEngine.OpenDatabase(HttpContext.Current.Session("DBName"), False, False, ";pwd=" & HttpContext.Current.Session("Password"))
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
            Try
                ' The old QueryDef is removed so that CreateQueryDef can reuse the name. Each
                ' step's failure is logged through gp_ExceptionHandler without stopping the next
                ' step.
                db.QueryDefs.Delete("EPDWeekDetails")
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
            Try
                db.CreateQueryDef("EPDWeekDetails", lQSmartbase)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

            db.Close()
            dbEngine = Nothing
        End If

        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            lQSmartbase = "DROP VIEW EPDMonthDetails; "
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If
            ' Monthly counterpart of EPDWeekDetails. The first month runs to the end of the start
            ' month, the middle months lie between, and the last month runs from the 1st of the
            ' end month to EndDate.
            lQSmartbase = " CREATE VIEW [EPDMonthDetails] AS"
            lQSmartbase += " SELECT EPD6.*,"
            lQSmartbase += " (Units - HoursMonth1 - HoursMonth2) AS HoursMonth3"
            lQSmartbase += " FROM("
            lQSmartbase += " SELECT EPD5.*,"
            ' The first month takes all Units when the job ends within it, or when Units are below
            ' that month's rounded capacity.
            lQSmartbase += " (CASE WHEN Month1EndDate=EndDate OR Units<ROUND(DAYSMonth1*HoursPerDay,0) THEN Units ELSE ROUND(DAYSMonth1*HoursPerDay,0) END) AS HoursMonth1,"
            lQSmartbase += " (CASE WHEN Month2StartDate=Month1EndDate+1 THEN ROUND((DaysMonth2*HoursPerDay)/MonthsMonth2,0)*MonthsMonth2 ELSE 0 END) AS HoursMonth2"
            lQSmartbase += " FROM"
            lQSmartbase += " (SELECT EPD4.*,"
            lQSmartbase += " ((DATEDIFF(dd,Month1StartDate,Month1EndDate)+1) "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, Month1EndDate)/7-DATEDIFF(day, 0, Month1StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", Month1EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", Month1StartDate)/7) "
                    End If
                Next lNum
            End If
            lQSmartbase += " ) AS DaysMonth1,"
            ' Middle months exist only when the start month's end and the end month's first day
            ' are more than one calendar month apart.
            lQSmartbase += " (CASE WHEN DateDiff(mm,Month1EndDate,Month3StartDate)>1 THEN ((DATEDIFF(dd,Month2StartDate,Month2EndDate)+1)"

            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, Month2EndDate)/7-DATEDIFF(day, 0, Month2StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", Month2EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", Month2StartDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += " ) ELSE 0 END) AS DaysMonth2,"
            ' Counts the middle months inclusively, from Month2StartDate's month through
            ' Month2EndDate's month.
            lQSmartbase += " (CASE WHEN DateDiff(mm,Month1EndDate,Month3StartDate)>1 THEN DATEDIFF(mm,Month2StartDate, Month2EndDate)+1 ELSE 0 END) AS MonthsMonth2,"
            lQSmartbase += " (CASE WHEN Month1EndDate<EndDate THEN ((DATEDIFF(dd,Month3StartDate,Month3EndDate)+1)"
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, Month3EndDate)/7-DATEDIFF(day, 0, Month3StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", Month3EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", Month3StartDate)/7) "
                    End If
                Next lNum
            End If
            lQSmartbase += " ) ELSE 0 END) AS DaysMonth3"
            lQSmartbase += " FROM (SELECT EPD3.*,"
            lQSmartbase += " (CASE WHEN DateDiff(mm,Month1EndDate,Month3StartDate) >1 THEN Month1EndDate+1 ELSE NULL END) AS Month2StartDate,"
            lQSmartbase += " (CASE WHEN DateDiff(mm,Month1EndDate,Month3StartDate) >1 THEN Month3StartDate-1 ELSE NULL END) AS Month2EndDate"
            lQSmartbase += " FROM (SELECT EPD2.*,"
            ' First day of the end month (EndDate − day of month + 1). It is set only when the job
            ' runs past the start month.
            lQSmartbase += " (CASE WHEN Month1EndDate<EndDate THEN EndDate - DATEPART(dd,EndDate)+1 ELSE NULL END) AS Month3StartDate,"
            lQSmartbase += " (CASE WHEN Month1EndDate<EndDate THEN EndDate ELSE NULL END) AS Month3EndDate"
            lQSmartbase += " FROM (SELECT EPD.*,StartDate AS Month1StartDate,"
            ' Last day of the start month, derived as in EPDMonthSmartFinal, or EndDate when that
            ' comes first.
            lQSmartbase += " (CASE WHEN DATEADD(mm,1,StartDate) - DATEPART(dd,DATEADD(mm, 1, StartDate))>EndDate THEN"
            lQSmartbase += "  EndDate ELSE DATEADD(mm,1,StartDate) - DATEPART(dd,DATEADD(mm, 1, StartDate)) END) AS Month1EndDate"
            lQSmartbase += " FROM("
            lQSmartbase += " SELECT EmployeeProjectData.*,"
            lQSmartbase += " ((DATEDIFF(dd,StartDate,EndDate)+1) "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, EndDate)/7-DATEDIFF(day, 0, StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", StartDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += " ) AS WorkDays,"
            lQSmartbase += " ISNULL((Units/NULLIF(((DATEDIFF(dd,StartDate,EndDate)+1) "
            If lNum3 > 0 Then
                For lNum = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum) = "" Then Continue For
                    If CDbl(lWorkDayArray(lNum)) = 1 Then
                        lQSmartbase += " - (DATEDIFF(day, -1, EndDate)/7-DATEDIFF(day, 0, StartDate)/7) "
                    Else
                        lQSmartbase += " - (DATEDIFF(day, -" & 9 - lDays(lNum) & ", EndDate)/7" _
                & "-DATEDIFF(day, -" & 8 - lDays(lNum) & ", StartDate)/7) "
                    End If
                Next lNum
            End If

            lQSmartbase += "),0 )),0) AS HoursPerDay"
            lQSmartbase += " FROM EmployeeProjectData WHERE (StartDate IS NOT NULL) AND (EndDate IS NOT NULL)"
            lQSmartbase += " ) EPD) EPD2) EPD3) EPD4) EPD5) EPD6;"
            If cnUpsizeedConn Is Nothing Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lQSmartbase)
            Else
                gf_ExecuteQuery(cnUpsizeedConn, lQSmartbase)
            End If
        Else


            ' Jet version of EPDMonthDetails, using the same "ww" weekday counting as the weekly
            ' Jet query and saved as a QueryDef.
            lQSmartbase = " SELECT EPD6.*, "
            lQSmartbase += " (Units - HoursMonth1 - HoursMonth2) AS HoursMonth3 "
            lQSmartbase += " FROM ("
            lQSmartbase += " SELECT EPD5.*, "
            lQSmartbase += " (IIF ( Month1EndDate=EndDate OR Units<ROUND(DAYSMonth1*HoursPerDay,0) , Units , ROUND(DAYSMonth1*HoursPerDay,0) )) AS HoursMonth1, "
            lQSmartbase += " (IIF ( Month2StartDate=Month1EndDate+1 , ROUND((DaysMonth2*HoursPerDay)/MonthsMonth2,0)*MonthsMonth2 , 0 )) As HoursMonth2     "
            lQSmartbase += " FROM "
            lQSmartbase += " ( SELECT EPD4.*,  "
            lQSmartbase += " ((DATEDIFF(""d"",Month1StartDate-1,Month1EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",Month1StartDate-1,Month1EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If

            lQSmartbase += " ) AS DaysMonth1,    "
            lQSmartbase += " IIF(DateDiff(""m"",Month1EndDate,Month3StartDate) > 1, "
            lQSmartbase += " ((DATEDIFF(""d"",Month2StartDate-1,Month2EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For

                    lQSmartbase += " -(DATEDIFF(""ww"",Month2StartDate-1,Month2EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If

            lQSmartbase += " ),0) AS DaysMonth2,     "
            lQSmartbase += " IIF(DateDiff(""m"",Month1EndDate,Month3StartDate) > 1 , DATEDIFF(""m"",Month2StartDate, Month2EndDate)+1 , 0 ) AS MonthsMonth2,  "
            lQSmartbase += " IIF(Month1EndDate<EndDate, "
            lQSmartbase += " ((DATEDIFF(""d"",Month3StartDate-1,Month3EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For

                    lQSmartbase += " -(DATEDIFF(""ww"",Month3StartDate-1,Month3EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If

            lQSmartbase += " ),0) AS DaysMonth3   	  "

            lQSmartbase += " FROM ( 	 SELECT EPD3.*, 	 "
            lQSmartbase += " IIF ( DateDiff(""m"",Month1EndDate,Month3StartDate) > 1 , Month1EndDate+1 , NULL ) As Month2StartDate, "
            lQSmartbase += " IIF ( DateDiff(""m"",Month1EndDate,Month3StartDate) > 1 , Month3StartDate-1 , NULL )  As Month2EndDate 	 "
            lQSmartbase += " FROM ( 		 SELECT EPD2.*, 		 "
            lQSmartbase += " (IIF ( Month1EndDate<EndDate , EndDate - DATEPART(""d"",EndDate," & lOverallWeeks & ")+1 , NULL )) As Month3StartDate, 	"
            lQSmartbase += " (IIF ( Month1EndDate<EndDate , EndDate , NULL )) AS Month3EndDate  	"
            lQSmartbase += " FROM ( 	"
            lQSmartbase += " SELECT EPD.*, StartDate as Month1StartDate, "
            ' Same next-month-minus-day calculation as the SQL text. The week begin argument does
            ' not change a day-of-month result.
            lQSmartbase += " (IIF ( DATEADD(""m"",1,StartDate) - DATEPART(""d"",DATEADD(""m"",1,StartDate)," & lOverallWeeks & ")>EndDate , EndDate , "
            lQSmartbase += " DATEADD(""m"",1,StartDate) - DATEPART(""d"",DATEADD(""m"",1,StartDate)," & lOverallWeeks & ") )) as Month1EndDate "
            lQSmartbase += " FROM ( "
            lQSmartbase += " SELECT EmployeeProjectData.*,   "
            lQSmartbase += " ((DATEDIFF(""d"",StartDate-1,EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",StartDate-1,EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If
            lQSmartbase += " ) AS WorkDays,  "
            lQSmartbase += " (Units/"
            lQSmartbase += "((DATEDIFF(""d"",StartDate-1,EndDate)) "
            If lNum3 > 0 Then
                For lNum2 = 0 To lWorkDayArray.Length - 1
                    If lWorkDayArray(lNum2) = "" Then Continue For
                    lQSmartbase += " -(DATEDIFF(""ww"",StartDate-1,EndDate," & lWorkDayArray(lNum2) & ")) "
                Next lNum2
            End If
            lQSmartbase += " ) ) as HoursPerDay   "
            lQSmartbase += " FROM EmployeeProjectData "
            lQSmartbase += " WHERE (StartDate IS NOT NULL) AND (EndDate IS NOT NULL) 	"
            lQSmartbase += " ) EPD 				 ) EPD2 		 ) EPD3 	 ) EPD4  ) EPD5  ) AS EPD6;"


            ' DAO's engine (CLSID CD7791B9-..., DAO.DBEngine.120) made as its class: COM activation by CLSID ends the process under Mono.
            Dim dbEngine As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine
            Dim db As Microsoft.Office.Interop.Access.Dao.Database
            Try
                If Not HttpContext.Current.Session("DBName") Is Nothing AndAlso HttpContext.Current.Session("DBName") <> "" Then
                    If Not HttpContext.Current.Session("Password") Is Nothing AndAlso HttpContext.Current.Session("Password") <> "" Then

                        db = dbEngine.OpenDatabase(HttpContext.Current.Session("DBName"), False, False, ";pwd=" & HttpContext.Current.Session("Password"))
                    End If
                End If
            Catch ex As Exception

            End Try

            ' Unlike the weekly QueryDef above, failures to open, delete or create are ignored
            ' silently here.
            Try
                db.QueryDefs.Delete("EPDMonthDetails")
            Catch ex As Exception

            End Try
            Try
                db.CreateQueryDef("EPDMonthDetails", lQSmartbase)
            Catch ex As Exception

            End Try


            db.Close()
            dbEngine = Nothing
        End If

    End Sub
End Module
