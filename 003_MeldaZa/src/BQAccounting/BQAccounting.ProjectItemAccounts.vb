' Fills in missing class, income-account and expense-account references on transaction,
' time-entry, expense-log and manual-invoice-detail rows by copying them from linked project,
' activity and expense records. It also creates accounts-payable entries for vendor bills that
' have none, and clears the paid state of expense-log rows when a bill's payment is no longer
' backed by any other transaction. Every method builds its SQL text in one of two dialects chosen
' by gs_DataProvider: for "SQL" it uses UPDATE ... FROM with quoted string ids, and otherwise it
' uses Jet UPDATE-with-JOIN syntax with GUID literals from JetGuidLiteral. Each update touches
' only columns that are still NULL, so values already present are never overwritten.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports System.Security.Cryptography



Namespace BQAccounting
Partial Public Class BQAccounting
    Implements IDisposable

#Region "Variable Declaration"
#End Region


    ''' <summary>
    ''' Runs a fixed series of updates that fill only NULL ClassID, IncomeAccountID and
    ''' ExpenseAccountID columns, each from one linked source. In both dialects, a table's
    ''' project-based updates run before its activity-based or expense-based ones. Because later
    ''' updates skip columns that are already set, the project value wins whenever both sources
    ''' apply; reordering the statements would change which source wins. The optional id list limits
    ''' every statement to those transactions, and a Nothing or empty list leaves the updates
    ''' unfiltered.
    ''' </summary>
    Public Sub SetDefaultProjectandItemAccounts(pTransactionListIDs As ArrayList)
        Try

            Dim ls_SQL As String
            ' Collects one shared WHERE fragment that is appended to every statement below. For
            ' ids a and b in the SQL dialect, it becomes " AND (TransactionID='a' OR
            ' TransactionID='b')".
            Dim lTransactionIDs As New StringBuilder
            ' When the list is Nothing, the fragment stays empty and every update applies to all
            ' rows with NULL columns in the table.
            If (Not pTransactionListIDs Is Nothing) Then
                For Each lTransactionID As String In pTransactionListIDs
                    ' The provider check runs for each id; it picks quote-escaped strings for the
                    ' SQL dialect and GUID literals for every other provider.
                    If (gs_DataProvider.ToUpper = "SQL") Then
                        If lTransactionIDs.ToString = "" Then
                            ' The first id opens the parenthesis, and each later id adds an OR
                            ' term. This keeps the ORed ids grouped so that they combine correctly
                            ' with the preceding "IS NULL" condition.
                            lTransactionIDs.Append(" AND (TransactionID='" & Replace(lTransactionID, "'", "''") & "'")
                        Else
                            lTransactionIDs.Append(" OR TransactionID=")
                            lTransactionIDs.Append("'" & Replace(lTransactionID, "'", "''") & "'")
                        End If
                    Else
                        If lTransactionIDs.ToString = "" Then
                            ' JetGuidLiteral calls Guid.Parse, so a list entry that is not a valid
                            ' GUID throws here before any statement runs.
                            lTransactionIDs.Append(" AND (TransactionID=" & JetGuidLiteral(lTransactionID))
                        Else
                            lTransactionIDs.Append(" OR TransactionID=")
                            lTransactionIDs.Append(JetGuidLiteral(lTransactionID))
                        End If
                    End If
                Next

                ' Closes the parenthesis opened by the first id, but only when at least one id was
                ' appended. An empty, non-Nothing list therefore adds nothing.
                If lTransactionIDs.Length > 0 Then lTransactionIDs.Append(")")
            End If

            ' Each gf_ExecuteQuery call runs on its own, with Nothing as the connection argument
            ' and 90 as the third argument. A failure partway through leaves the earlier updates
            ' in place, because this method undoes none of them.
            If (gs_DataProvider.ToUpper = "SQL") Then
                ls_SQL = "UPDATE TT SET TT.ClassID=P.ClassID " _
                    & " FROM TransactionTable TT INNER JOIN " _
                    & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.ClassID IS NULL   " _
                    & lTransactionIDs.ToString & " ;"

                ' TransactionTable gets only its ClassID from the project. The later TimeEntry and
                ' ExpenseLog updates also fill both account columns.
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.IncomeAccountID=P.IncomeAccountID " _
                          & " FROM TimeEntry TT INNER JOIN " _
                          & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.IncomeAccountID IS NULL  " _
                          & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ExpenseAccountID=P.ExpenseAccountID " _
                       & " FROM TimeEntry TT INNER JOIN " _
                       & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.ExpenseAccountID IS NULL  " _
                       & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ClassID=P.ClassID " _
                       & " FROM TimeEntry TT INNER JOIN " _
                       & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.ClassID IS NULL  " _
                       & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.IncomeAccountID=P.IncomeAccountID " _
                        & " FROM ExpenseLog TT INNER JOIN " _
                        & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.IncomeAccountID IS NULL  " _
                        & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ExpenseAccountID=P.ExpenseAccountID " _
                      & " FROM ExpenseLog TT INNER JOIN " _
                      & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.ExpenseAccountID IS NULL  " _
                      & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ClassID=P.ClassID " _
                     & " FROM ExpenseLog TT INNER JOIN " _
                     & " Project P ON TT.ProjectID=P.ProjectID WHERE TT.ClassID IS NULL  " _
                     & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ' These activity-based TimeEntry updates only reach rows whose project did not
                ' supply a value, or that have no matching project, because the project-based pass
                ' ran first.
                ls_SQL = "UPDATE TT SET TT.IncomeAccountID=P.IncomeAccountID " _
                                & " FROM TimeEntry TT INNER JOIN " _
                                & " Activity P ON TT.ActivityID=P.ActivityID WHERE TT.IncomeAccountID IS NULL  " _
                                & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ExpenseAccountID=P.ExpenseAccountID " _
                             & " FROM TimeEntry TT INNER JOIN " _
                             & " Activity P ON TT.ActivityID=P.ActivityID WHERE TT.ExpenseAccountID IS NULL  " _
                             & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ClassID=P.ClassID " _
                             & " FROM TimeEntry TT INNER JOIN " _
                             & " Activity P ON TT.ActivityID=P.ActivityID WHERE TT.ClassID IS NULL  " _
                             & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ' The expense-type lookup joins on ExpID and acts as the fallback for ExpenseLog
                ' rows, after the project-based pass has run.
                ls_SQL = "UPDATE TT SET TT.IncomeAccountID=P.IncomeAccountID " _
                                & " FROM ExpenseLog TT INNER JOIN " _
                                & " Expense P ON TT.ExpID=P.ExpID WHERE TT.IncomeAccountID IS NULL  " _
                                & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ExpenseAccountID=P.ExpenseAccountID " _
                             & " FROM ExpenseLog TT INNER JOIN " _
                             & " Expense P ON TT.ExpID=P.ExpID WHERE TT.ExpenseAccountID IS NULL  " _
                             & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TT SET TT.ClassID=P.ClassID " _
                               & " FROM ExpenseLog TT INNER JOIN " _
                               & " Expense P ON TT.ExpID=P.ExpID WHERE TT.ClassID IS NULL  " _
                               & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ' ManInvDetail has no ProjectID join used here; it reaches the project through its
                ' TransactionTable row. Both tables carry TransactionID, so the shared filter is
                ' rewritten to name M.TransactionID. For example, " AND (TransactionID='a')"
                ' becomes " AND (M.TransactionID='a')".
                ls_SQL = " Update M SET M.ClassID=P.ClassID  " _
                    & " FROM  (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Project P ON   P.ProjectID=T.ProjectID " _
                    & "WHERE M.ClassID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update  M SET M.IncomeAccountID=P.IncomeAccountID " _
                    & "FROM  (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Project P ON   P.ProjectID=T.ProjectID " _
                    & " WHERE M.IncomeAccountID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update M  SET M.ExpenseAccountID=P.ExpenseAccountID " _
                              & "FROM  (ManInvDetail M INNER JOIN " _
                              & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                              & "Project P ON   P.ProjectID=T.ProjectID " _
                              & "WHERE M.ExpenseAccountID IS NULL  " _
                              & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)


                ' Here the detail's ManInvItemID is matched against ActivityID. The next group
                ' matches the same column against ExpID, so one detail column can resolve to
                ' either lookup table.
                ls_SQL = " Update  M   SET M.ClassID=P.ClassID " _
                    & " FROM  (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Activity P ON   P.ActivityID=M.ManInvItemID " _
                    & " WHERE M.ClassID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update  M SET M.IncomeAccountID=P.IncomeAccountID " _
                      & " FROM (ManInvDetail M INNER JOIN " _
                      & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                      & "Activity P ON   P.ActivityID=M.ManInvItemID " _
                      & " WHERE M.IncomeAccountID IS NULL  " _
                      & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update M   SET M.ExpenseAccountID=P.ExpenseAccountID " _
                    & "FROM (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Activity P ON   P.ActivityID=M.ManInvItemID" _
                    & " WHERE M.ExpenseAccountID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ' The expense-based ManInvDetail updates come last, so they only fill what neither
                ' the project pass nor the activity pass set.
                ls_SQL = " Update M SET M.ClassID=P.ClassID" _
                     & " FROM (ManInvDetail M INNER JOIN " _
                     & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                     & "Expense P ON   P.ExpID=M.ManInvItemID" _
                     & " WHERE M.ClassID IS NULL  " _
                     & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update M SET M.IncomeAccountID=P.IncomeAccountID" _
                              & " FROM  (ManInvDetail M INNER JOIN " _
                              & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                              & "Expense P ON   P.ExpID=M.ManInvItemID " _
                              & " WHERE M.IncomeAccountID IS NULL  " _
                              & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update M SET M.ExpenseAccountID=P.ExpenseAccountID" _
                    & " FROM  (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Expense P ON   P.ExpID=M.ManInvItemID " _
                    & " WHERE M.ExpenseAccountID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)


            Else
                ' The Jet branch runs the same kinds of fills, with JOIN placed before SET as Jet
                ' requires. It groups TimeEntry's project and activity passes together before
                ' ExpenseLog's, which still keeps project values ahead within each table.
                ls_SQL = "UPDATE TransactionTable TT INNER JOIN " _
                    & " Project P ON TT.ProjectID=P.ProjectID " _
                    & " SET TT.ClassID=P.ClassID  " _
                    & " WHERE TT.ClassID IS NULL  " _
                    & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TimeEntry TT INNER JOIN " _
                        & " Project P ON TT.ProjectID=P.ProjectID " _
                        & " SET TT.IncomeAccountID=P.IncomeAccountID  " _
                        & " WHERE TT.IncomeAccountID IS NULL " _
                        & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TimeEntry TT INNER JOIN " _
                        & " Project P ON TT.ProjectID=P.ProjectID " _
                        & " SET TT.ExpenseAccountID=P.ExpenseAccountID  " _
                        & " WHERE TT.ExpenseAccountID IS NULL   " _
                        & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)


                ls_SQL = "UPDATE TimeEntry TT INNER JOIN " _
                       & " Project P ON TT.ProjectID=P.ProjectID " _
                       & " SET TT.ClassID=P.ClassID  " _
                       & " WHERE TT.ClassID IS NULL   " _
                       & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ' As in the SQL branch, the activity updates only see TimeEntry columns that are
                ' still NULL after the project updates above.
                ls_SQL = "UPDATE TimeEntry TT INNER JOIN " _
                              & " Activity P ON TT.ActivityID=P.ActivityID " _
                              & " SET TT.IncomeAccountID=P.IncomeAccountID  " _
                              & " WHERE TT.IncomeAccountID IS NULL   " _
                              & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TimeEntry TT INNER JOIN " _
                            & " Activity P ON TT.ActivityID=P.ActivityID " _
                            & " SET TT.ExpenseAccountID=P.ExpenseAccountID  " _
                            & " WHERE TT.ExpenseAccountID IS NULL   " _
                            & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE TimeEntry TT INNER JOIN " _
                          & " Activity P ON TT.ActivityID=P.ActivityID " _
                          & " SET TT.ClassID=P.ClassID  " _
                          & " WHERE TT.ClassID IS NULL  " _
                          & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE ExpenseLog TT INNER JOIN " _
                       & " Project P ON TT.ProjectID=P.ProjectID " _
                       & " SET TT.IncomeAccountID=P.IncomeAccountID  " _
                       & " WHERE TT.IncomeAccountID IS NULL   " _
                       & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE ExpenseLog TT INNER JOIN " _
                       & " Project P ON TT.ProjectID=P.ProjectID " _
                       & " SET TT.ExpenseAccountID=P.ExpenseAccountID  " _
                       & " WHERE TT.ExpenseAccountID IS NULL  " _
                       & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE ExpenseLog TT INNER JOIN " _
                 & " Project P ON TT.ProjectID=P.ProjectID " _
                 & " SET TT.ClassID=P.ClassID  " _
                 & " WHERE TT.ClassID IS NULL  " _
                 & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE ExpenseLog TT INNER JOIN " _
             & " Expense P ON TT.ExpID=P.ExpID " _
             & " SET TT.IncomeAccountID=P.IncomeAccountID  " _
             & " WHERE TT.IncomeAccountID IS NULL  " _
             & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE ExpenseLog TT INNER JOIN " _
                 & " Expense P ON TT.ExpID=P.ExpID " _
                 & " SET TT.ExpenseAccountID=P.ExpenseAccountID  " _
                 & " WHERE TT.ExpenseAccountID IS NULL  " _
                 & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = "UPDATE ExpenseLog TT INNER JOIN " _
                    & " Expense P ON TT.ExpID=P.ExpID " _
                    & " SET TT.ClassID=P.ClassID  " _
                    & " WHERE TT.ClassID IS NULL   " _
                    & lTransactionIDs.ToString & " ;"

                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ' The Jet dialect needs the parenthesised join chain to update ManInvDetail
                ' through TransactionTable to Project. The filter is qualified with M. for the
                ' same ambiguity reason as in the SQL branch.
                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                     & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                     & "Project P ON   P.ProjectID=T.ProjectID " _
                     & "SET M.ClassID=P.ClassID " _
                     & "WHERE M.ClassID IS NULL  " _
                     & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Project P ON   P.ProjectID=T.ProjectID " _
                    & "SET M.IncomeAccountID=P.IncomeAccountID " _
                    & "WHERE M.IncomeAccountID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                            & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                              & "Project P ON   P.ProjectID=T.ProjectID " _
                              & "SET M.ExpenseAccountID=P.ExpenseAccountID " _
                              & "WHERE M.ExpenseAccountID IS NULL  " _
                              & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)


                ' ManInvItemID is matched against ActivityID here and against ExpID in the group
                ' below, mirroring the SQL branch's order.
                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                   & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                   & "Activity P ON   P.ActivityID=M.ManInvItemID " _
                   & "SET M.ClassID=P.ClassID" _
                   & " WHERE M.ClassID IS NULL  " _
                   & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                      & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                      & "Activity P ON   P.ActivityID=M.ManInvItemID " _
                      & "SET M.IncomeAccountID=P.IncomeAccountID" _
                      & " WHERE M.IncomeAccountID IS NULL  " _
                      & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Activity P ON   P.ActivityID=M.ManInvItemID " _
                    & "SET M.ExpenseAccountID=P.ExpenseAccountID" _
                    & " WHERE M.ExpenseAccountID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)


                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                              & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                              & "Expense P ON   P.ExpID=M.ManInvItemID " _
                              & "SET M.ClassID=P.ClassID" _
                              & " WHERE M.ClassID IS NULL  " _
                              & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
                    & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
                    & "Expense P ON   P.ExpID=M.ManInvItemID " _
                    & "SET M.IncomeAccountID=P.IncomeAccountID" _
                    & " WHERE M.IncomeAccountID IS NULL  " _
                    & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

                ls_SQL = " Update (ManInvDetail M INNER JOIN " _
   & " TransactionTable T ON T.TransactionID=M.TransactionID)  INNER JOIN " _
   & "Expense P ON   P.ExpID=M.ManInvItemID " _
   & "SET M.ExpenseAccountID=P.ExpenseAccountID" _
   & " WHERE M.ExpenseAccountID IS NULL  " _
   & lTransactionIDs.ToString.Replace("TransactionID", "M.TransactionID") & ";"
                gf_ExecuteQuery(ls_SQL, Nothing, 90)

            End If

        Catch ex As Exception
            ' Rethrows the original exception with its stack, so callers see the failing
            ' statement's error.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Gives vendor bills their AP entries. With no project id, it first fills missing AP accounts
    ''' and then processes every bill lacking an APTransactionDetails row. With a project id, it
    ''' processes each distinct bill referenced by that project's time entries or expense logs,
    ''' whether or not it already has AP rows. In the project case, it skips the AP-account fill and
    ''' the call to UpdateAccountClassForOrphanVB.
    ''' </summary>
    Public Sub CreateAccountInforForOrphanVBs(Optional ByVal pProjectID As String = "")
        Dim lSQLString As String
        Dim lDT As DataTable = Nothing
        Dim lDR As DataRow
        Try
            ' Runs before the statements below, which read cAPAccount as the fallback AP account.
            SetDefaultAccounts()
            If pProjectID = "" Then
                ' Copies the vendor's own APAccountID, taken from the Employee row whose
                ' EmployeeID equals VendorID, onto bills that have none. When the employee's value
                ' is NULL, it falls back to cAPAccount. Bills without a matching Employee row are
                ' left NULL by the inner join.
                If gs_DataProvider.ToUpper() = "SQL" Then
                    lSQLString = "UPDATE VB  SET " _
                        & "VB.APAccountID=ISNULL(E.APAccountID,'" & Replace(cAPAccount, "'", "''") & "')" _
                        & " FROM VendorBill VB INNER JOIN Employee E ON VB.VendorID=E.EmployeeID" _
                        & " WHERE VB.APAccountID IS NULL"
                    gf_ExecuteQuery(lSQLString, Nothing, 90)
                Else
                    ' Jet has no two-argument ISNULL, so the same fallback is written as
                    ' IIF(ISNULL(x), default, x).
                    lSQLString = "UPDATE  " _
                        & " VendorBill VB INNER JOIN Employee E ON VB.VendorID=E.EmployeeID" _
                        & " SET VB.APAccountID=IIF(ISNULL(E.APAccountID),'" & Replace(cAPAccount, "'", "''") & "',E.APAccountID) " _
                        & " WHERE VB.APAccountID IS NULL"
                    gf_ExecuteQuery(lSQLString, Nothing, 90)
                End If

                ' The LEFT JOIN keeps bills with no AP detail rows, and those rows show a NULL
                ' APTransDetailID, which selects exactly the bills not yet posted.
                lSQLString = "SELECT  VB.VendorBillID " _
                                    & " FROM VendorBill VB LEFT JOIN APTransactionDetails AP ON VB.VendorBillID=AP.VendorBillID" _
                                    & " WHERE AP.APTransDetailID IS NULL;"

            Else
                ' Each inner SELECT is distinct only within its own table, and UNION ALL can
                ' repeat a bill found in both tables. The outer DISTINCT removes those repeats, so
                ' each bill is processed once.
                lSQLString = "SELECT Distinct VendorBillID FROM (SELECT Distinct VendorBillID " _
                      & " FROM TimeEntry WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'"
                ' The derived table is aliased Q to close the subquery opened by the outer SELECT.
                lSQLString += " UNION ALL "
                lSQLString = lSQLString & "SELECT Distinct VendorBillID " _
                & " FROM ExpenseLog WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "') Q"
            End If

            ' Both query forms return a single VendorBillID column, which the loop reads by name.
            lDT = gf_GetDataTable(lSQLString, cnGlobalBQAccounting)

            For Each lDR In lDT.Rows
                ' The account and class update for each bill runs only in the no-project mode,
                ' before its AP rows are inserted.
                If pProjectID = "" Then
                    UpdateAccountClassForOrphanVB(lDR("VendorBillID").ToString)
                End If
                ' Every selected bill is posted with payee type VENDOR, whichever mode built the
                ' list.
                InsertVBIntoAPTables(lDR("VendorBillID").ToString, PayeeType.VENDOR)
            Next

        Catch ex As Exception
            Throw
        Finally
            ' The DataTable is released even when a statement or an insert throws.
            If lDT IsNot Nothing Then
                lDT.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Works out whether the bill paid by the given AP transaction is still covered by any other
    ''' qualifying AP transaction. If it is not, the method marks that bill's expense-log rows as
    ''' unpaid.
    ''' </summary>
    Public Sub UpdateReimbPayExpenses(APTransactionID As String)
        Dim lVBillID As String
        Dim lVBExistsSameOto As Object
        Dim lSQLString As String

        Try
            ' Finds the bill behind this AP transaction and ignores its APT_Recld_RC_CC_Paid rows.
            ' The first value returned becomes lVBillID.
            lSQLString = "SELECT Distinct VendorBillID FROM APTransactionDetails" _
                      & " WHERE  TransactionType<>" & TRANS_TYPE.APT_Recld_RC_CC_Paid _
                      & "  AND "

            lSQLString = lSQLString & " APTransactionID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & Replace(APTransactionID, "'", "''") & "'", JetGuidLiteral(APTransactionID))
            ' lVBillID is a String filled from an Object result, which Option Strict Off allows
            ' without an explicit conversion.
            lVBillID = Me.gf_ExecuteQueryScalar(lSQLString, Nothing, False)


            ' Looks for any other transaction on the same bill that is not an unapplied credit,
            ' not the bill itself and not an APT_Recld_RC_CC_Paid row. Any such row counts as
            ' another payment.
            lSQLString = "SELECT VendorBillID FROM APTransactionDetails" _
                    & " WHERE  TransactionType<>" & TRANS_TYPE.APT_UnAppliedCredit _
                    & "  AND  TransactionType<>" & TRANS_TYPE.APT_Bill _
                    & "  AND TransactionType<>" & TRANS_TYPE.APT_Recld_RC_CC_Paid _
                    & "  AND "
            lSQLString = lSQLString & " VendorBillID =" _
                                & If(gs_DataProvider.ToUpper = "SQL", "'" & Replace(lVBillID, "'", "''") & "'", JetGuidLiteral(lVBillID))
            ' Excluding the current APTransactionID means the transaction under examination never
            ' counts as its own other payment.
            lSQLString = lSQLString & " AND APTransactionID<>" & If(gs_DataProvider.ToUpper = "SQL", "'" & Replace(APTransactionID, "'", "''") & "'", JetGuidLiteral(APTransactionID))


            lVBExistsSameOto = Me.gf_ExecuteQueryScalar(lSQLString, Nothing, False)

            ' A DBNull or empty result means no other payment exists. Under Option Strict Off,
            ' comparing the Object with "" is late bound, and Nothing also compares equal to "".
            If IsDBNull(lVBExistsSameOto) OrElse
                lVBExistsSameOto = "" Then

                ' Resets ELPaid to 0 and clears DatePaid on every expense-log row linked to the
                ' bill.
                lSQLString = "UPDATE ExpenseLog Set  " _
                                        & "  ELPaid=0, DatePaid=null Where VendorBillID = "

                ' This check tests for "JET", unlike the others, which test for "SQL". Any
                ' provider other than JET takes the quoted form with braces, such as '{id}'.
                If UCase(gs_DataProvider) = "JET" Then
                    lSQLString = lSQLString & " " & JetGuidLiteral(lVBillID)
                Else
                    lSQLString = lSQLString & " '{" & Replace(lVBillID, "'", "''") & "}'"
                End If

                gf_ExecuteQuery(lSQLString, cnGlobalBQAccounting, 90)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns a GUID string into the Jet literal form {guid {...}}, using the "D" format of 32 hex
    ''' digits grouped by hyphens without braces. Guid.Parse accepts input with or without braces
    ''' and throws FormatException on text that is not a GUID.
    ''' </summary>
    Private Shared Function JetGuidLiteral(ByVal pValue As String) As String
        Return "{guid {" & Guid.Parse(pValue).ToString("D") & "}}"
    End Function

End Class
End Namespace
