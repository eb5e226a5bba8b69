' Maintains the accounting postings for vendor bills and for customer invoices and payments.
' Vendor bills are posted into APTransactionTable and APTransactionDetails by deleting any earlier
' posting and writing fresh header and detail rows. Invoices and payments get missing AR and
' income account IDs back-filled, then are re-posted to AR in batches through the delete and
' insert routines on the rest of the class. Most statements branch on gs_DataProvider: SQL Server
' gets quoted text IDs, the other provider gets {guid {...}} literals. All commands run on the
' shared connection cnGlobalBQAccounting.
Imports System.Data.OleDb

Imports System.Text.RegularExpressions

Namespace BQAccounting
Partial Public Class BQAccounting
    Implements IDisposable

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil; Nothing gives an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal pValue As Object) As String
        If pValue Is Nothing Then Return ""
        Return Replace(pValue.ToString, "'", "''")
    End Function

    ''' <summary>
    ''' Keeps only hex digits and hyphens, e.g. "{ab12-cd}" becomes "ab12-cd", so the result fits
    ''' inside the {guid {...}} wrapper without extra braces.
    ''' </summary>
    Private Shared Function SqlGuid(ByVal pValue As Object) As String
        If pValue Is Nothing Then Return ""
        Return Regex.Replace(pValue.ToString, "[^0-9A-Fa-f-]", "")
    End Function

    ''' <summary>
    ''' Undoes a vendor bill's AP posting: it finds the bill's AP transaction, unlinks time and
    ''' expense entries from it, then deletes its detail rows and finally its header.
    ''' </summary>
    Public Sub DeleteVBFromAPTables(ByVal pVBID As String)
        Try
            ' An empty ID means there is nothing to look up, so the method returns before any
            ' query runs.
            If pVBID = "" Then Return
            Dim lAPTransactionID As Object
            ' Finds the AP transaction through the bill's type 6 detail rows; ExecuteScalar-style
            ' calls yield only the first value returned.
            lAPTransactionID = ExecuteScalarOrRaise("SELECT Distinct APTransactionID FROM APTransactionDetails WHERE  TransactionType=" & 6 & " AND  VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & SqlText(pVBID) & "'", "{guid {" & SqlGuid(pVBID) & "}}"))
            ' With no posting found, no rows are unlinked or deleted.
            If lAPTransactionID Is DBNull.Value OrElse lAPTransactionID = "" Then Return
            ' Entries are unlinked before the rows they point at are removed, so no entry keeps an
            ' ID for a deleted transaction.
            APCommand("UPDATE TimeEntry SET APTransactionID=NULL WHERE VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & SqlText(pVBID) & "'", "{guid {" & SqlGuid(pVBID) & "}}")).ExecuteNonQuery()
            APCommand("UPDATE ExpenseLog SET APTransactionID=NULL WHERE VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & SqlText(pVBID) & "'", "{guid {" & SqlGuid(pVBID) & "}}")).ExecuteNonQuery()
            ' Detail rows go before the header row they belong to.
            APCommand("DELETE FROM APTransactionDetails WHERE APTransactionID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & SqlText(lAPTransactionID) & "';", "{guid {" & SqlGuid(lAPTransactionID) & "}};")).ExecuteNonQuery()
            APCommand("Delete FROM APTransactionTable WHERE APTransactionID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & SqlText(lAPTransactionID) & "';", "{guid {" & SqlGuid(lAPTransactionID) & "}};")).ExecuteNonQuery()
        Catch ex As Exception
            ' Rethrows with the original stack, so callers see the database error unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Posts one vendor bill to the AP tables in place of its earlier posting: a Bill header in
    ''' APTransactionTable for pPayeeType, a parent row (type 20) crediting the bill's AP account
    ''' with the total, and a Bill row (type 6) per time or expense entry on the bill debiting the
    ''' entry's expense account with its cost, TECostRate × aHours or ELCost × ELUnits. The entries
    ''' then carry the new APTransactionID. A bill with no entries is left unposted.
    ''' </summary>
    Public Sub InsertVBIntoAPTables(ByVal pVBID As String, ByVal pPayeeType As PayeeType)
        Dim lVBID As Guid
        ' A value that does not parse as a GUID returns silently and posts nothing.
        If Not Guid.TryParse(pVBID, lVBID) Then Return
        Try
            ' Runs before any fallback account such as cAPAccount or cDefaultExpenseAccount is
            ' read below.
            SetDefaultAccounts()
            ' Clears the previous posting first, so posting again replaces it rather than
            ' duplicating it. This runs before the empty-bill check, so a bill that lost all its
            ' entries also loses its old posting.
            DeleteVBFromAPTables(lVBID.ToString)
            Dim lBill As New DataTable, lLines As New DataTable
            ' OleDb binds ? markers by position, so the GUID is passed as a typed parameter here
            ' instead of being spliced into the text.
            Call New OleDbDataAdapter(APCommand("SELECT BillNumber,BillDate,BillDueDate,BillMemo,VendorID,APAccountID FROM VendorBill WHERE VendorBillID=?", lVBID)).Fill(lBill)
            ' The UNION has two ? markers, so lVBID is passed twice, once for each SELECT in
            ' order.
            Call New OleDbDataAdapter(APCommand("SELECT TECostRate*aHours AS Amount,ExpenseAccountID,ClassID FROM TimeEntry WHERE VendorBillID=?" &
                " UNION ALL SELECT ELCost*ELUnits,ExpenseAccountID,ClassID FROM ExpenseLog WHERE VendorBillID=?", lVBID, lVBID)).Fill(lLines)
            If lBill.Rows.Count = 0 OrElse lLines.Rows.Count = 0 Then Return
            Dim lVB As DataRow = lBill.Rows(0)
            ' Concatenating with "" turns DBNull into "", so a null or blank bill account falls
            ' back to cAPAccount.
            Dim lAPAccount As String = If(lVB("APAccountID") & "" = "", cAPAccount, lVB("APAccountID").ToString)
            Dim lTotal As Decimal = 0
            For Each lLine As DataRow In lLines.Rows
                ' Null amounts, from a null rate, hours, cost or units, are skipped. For example,
                ' 2.5 hours at 80 (200) plus 3 units at 15 (45) gives a total of 245.
                If Not IsDBNull(lLine("Amount")) Then lTotal += CDec(lLine("Amount"))
            Next
            ' A single new ID is shared by the header, every detail row and the entry links
            ' written at the end.
            Dim lAPID As Guid = Guid.NewGuid
            ' One timestamp serves as both CreatedOn and LastUpdated on every row written in this
            ' call.
            Dim lNow As Date = Date.UtcNow

            Dim lHead As New DataTable
            ' WHERE 1=2 returns no rows but loads the table's schema, so NewRow has every column
            ' and the command builder can derive an INSERT.
            Dim lHeadDA As New OleDbDataAdapter("SELECT * FROM APTransactionTable WHERE 1=2;", cnGlobalBQAccounting)
            ' The builder hooks onto the adapter and supplies the INSERT that Update uses. Without
            ' it, Update would have no command for added rows.
            Dim lHeadCB As New OleDbCommandBuilder(lHeadDA)
            lHeadDA.Fill(lHead)
            Dim lRow As DataRow = lHead.NewRow
            lRow("APTransactionID") = lAPID
            lRow("TransactionType") = TRANS_TYPE.APT_Bill
            lRow("Ref") = lVB("BillNumber")
            lRow("PayeeID") = lVB("VendorID")
            lRow("PayeeType") = CShort(pPayeeType)
            lRow("TransactionDate") = lVB("BillDate")
            lRow("TransactionMemo") = lVB("BillMemo")
            lRow("TransactionAmount") = lTotal
            lRow("ParentAccountID") = lAPAccount
            lRow("CreatedOn") = lNow
            lRow("LastUpdated") = lNow
            lRow("LastUpdatedBy") = gs_UserID
            lHead.Rows.Add(lRow)
            ' The header is saved before any detail row that carries its APTransactionID.
            lHeadDA.Update(lHead)

            Dim lDetails As New DataTable
            Dim lDetailDA As New OleDbDataAdapter("SELECT * FROM APTransactionDetails WHERE 1=2;", cnGlobalBQAccounting)
            Dim lDetailCB As New OleDbCommandBuilder(lDetailDA)
            lDetailDA.Fill(lDetails)
            ' The parent row first (i = -1), then one debit row per entry.
            For i As Integer = -1 To lLines.Rows.Count - 1
                lRow = lDetails.NewRow
                lRow("APTransDetailID") = Guid.NewGuid
                lRow("APTransactionID") = lAPID
                lRow("VendorBillID") = lVBID
                lRow("TransactionDate") = lVB("BillDate")
                lRow("DueDate") = lVB("BillDueDate")
                lRow("Ref") = lVB("BillNumber")
                lRow("PayeeID") = lVB("VendorID")
                lRow("PayeeType") = CShort(pPayeeType)
                lRow("CreatedOn") = lNow
                lRow("LastUpdated") = lNow
                lRow("LastUpdatedBy") = gs_UserID
                If i < 0 Then
                    lRow("TransactionType") = TRANS_TYPE.APT_Recld_RC_CC_Paid
                    ' The parent credit row is stored with isCleared -1, the VB/Access True value,
                    ' while entry rows use 0.
                    lRow("isCleared") = -1
                    lRow("TransactionMemo") = lVB("BillMemo")
                    lRow("CreditAccountID") = lAPAccount
                    ' Crediting the total here balances the entry debits below, since both treat
                    ' null amounts as zero.
                    lRow("CreditAmount") = lTotal
                    lRow("ThisAccountID") = lAPAccount
                Else
                    Dim lLine As DataRow = lLines.Rows(i)
                    ' A blank or null expense account falls back to cDefaultExpenseAccount, just
                    ' as the AP account did above.
                    Dim lAccount As String = If(lLine("ExpenseAccountID") & "" = "", cDefaultExpenseAccount, lLine("ExpenseAccountID").ToString)
                    lRow("TransactionType") = TRANS_TYPE.APT_Bill
                    lRow("isCleared") = 0
                    lRow("ClassID") = lLine("ClassID")
                    lRow("DebitAccountID") = lAccount
                    ' A null amount debits 0, matching its exclusion from lTotal, so debits still
                    ' sum to the credit.
                    lRow("DebitAmount") = If(IsDBNull(lLine("Amount")), 0D, CDec(lLine("Amount")))
                    lRow("ThisAccountID") = lAccount
                End If
                lDetails.Rows.Add(lRow)
            Next
            ' A single Update inserts the parent row and all entry rows.
            lDetailDA.Update(lDetails)

            ' Linking the entries last means they point only at a transaction whose rows already
            ' exist. DeleteVBFromAPTables later clears these links.
            APCommand("UPDATE TimeEntry SET APTransactionID=? WHERE VendorBillID=?", lAPID, lVBID).ExecuteNonQuery()
            APCommand("UPDATE ExpenseLog SET APTransactionID=? WHERE VendorBillID=?", lAPID, lVBID).ExecuteNonQuery()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A command on the class's connection whose ? markers take pValues in order.
    ''' </summary>
    Private Function APCommand(ByVal pSQL As String, ByVal ParamArray pValues() As Object) As OleDbCommand
        Dim lCmd As New OleDbCommand(pSQL, cnGlobalBQAccounting)
        ' A 90-second timeout, the same value the gf_ExecuteQuery calls in this class pass.
        lCmd.CommandTimeout = 90
        For Each lValue As Object In pValues
            ' The "?" name has no effect under OleDb; only the order of the values matters.
            lCmd.Parameters.AddWithValue("?", lValue)
        Next
        Return lCmd
    End Function

    ''' <summary>
    ''' Detaches every payment from the given AP transaction by setting its APTransactionID to NULL.
    ''' </summary>
    Public Sub UPDatePaymentAPID(ByVal pAPID As String)
        Dim lstrSql As String = "UPDATE Payment SET APTransactionID=NULL WHERE APTransactionID = "
        ' This test is on "JET", so any provider other than JET gets a quoted text ID, whereas the
        ' other methods quote only for "SQL".
        If UCase(gs_DataProvider) = "JET" Then
            lstrSql &= " {guid {" & SqlGuid(pAPID) & "}}"
        Else
            lstrSql &= " '" & SqlText(pAPID) & "'"
        End If
        lstrSql &= ";"
        gf_ExecuteQuery(lstrSql, cnGlobalBQAccounting, 90)
    End Sub
    ''' <summary>
    ''' Re-posts invoices and payments to AR. With a project ID, it takes that project's
    ''' transactions as they are. Without one, it first back-fills blank account IDs across
    ''' TransactionTable and then takes only transactions that have no ARTransactionDetails row.
    ''' </summary>
    Public Sub CreateAccountInforForOrphanInvoicesPayments(Optional ByVal pProjectID As String = "", Optional ByVal pSetDefaults As Boolean = False)
        Dim table As DataTable = Nothing
        Try
            SetDefaultAccounts()
            Dim lstrSql As String
            ' The project path skips both the account back-fill and the
            ' SetDefaultProjectandItemAccounts call in the batch loops.
            If pProjectID <> "" Then
                lstrSql = "SELECT  TransactionID,PayID  FROM TransactionTable WHERE ProjectID='" & SqlText(pProjectID) & "';"
            Else
                If gs_DataProvider.ToUpper = "SQL" Then
                    ' A missing AR account takes the project's AR account, or cARAccount when the
                    ' project has none or no project matches.
                    lstrSql = "UPDATE TT SET TT.ARAccountID=ISNull(P.ARAccountID,'" & cARAccount & "')  FROM TransactionTable TT LEFT JOIN  Project P ON TT.ProjectID=P.ProjectID WHERE TT.ARAccountID IS NULL  OR  TT.ARAccountID='' ;"
                    gf_ExecuteQuery(lstrSql, Nothing, 90)
                    ' Rows with no PayID get the project's income account or
                    ' cDefaultIncomeAccount.
                    lstrSql = "UPDATE TT SET TT.IncomeAccountID=ISNull(P.IncomeAccountID,'" & cDefaultIncomeAccount & "')  FROM TransactionTable TT LEFT JOIN  Project P ON TT.ProjectID=P.ProjectID WHERE (TT.IncomeAccountID IS NULL OR TT.IncomeAccountID ='' ) AND PayID IS NULL;"
                    gf_ExecuteQuery(lstrSql, Nothing, 90)
                    ' Rows with a PayID get the project's liability account, or
                    ' cDefaultRetainerLiabilityAccount, in IncomeAccountID.
                    lstrSql = "UPDATE TT SET TT.IncomeAccountID=ISNull(P.LiabilityAccountID,'" & cDefaultRetainerLiabilityAccount & "')  FROM TransactionTable TT LEFT JOIN  Project P ON TT.ProjectID=P.ProjectID WHERE  (TT.IncomeAccountID IS NULL OR TT.IncomeAccountID ='' )  AND PayID IS NOT NULL;"
                    gf_ExecuteQuery(lstrSql, Nothing, 90)
                Else
                    ' The same three back-fills in Access syntax: UPDATE with JOIN, and
                    ' IIF(ISNull(...)) in place of ISNull(a,b).
                    lstrSql = "UPDATE TransactionTable  LEFT JOIN  Project  ON TransactionTable.ProjectID=Project.ProjectID SET TransactionTable.ARAccountID=IIF(ISNull(Project.ARAccountID),'" & cARAccount & "',Project.ARAccountID)    WHERE TransactionTable.ARAccountID IS NULL  or TransactionTable.ARAccountID='' ;"
                    gf_ExecuteQuery(lstrSql, Nothing, 90)
                    lstrSql = "UPDATE TransactionTable  LEFT JOIN  Project  ON TransactionTable.ProjectID=Project.ProjectID SET TransactionTable.IncomeAccountID=IIF(ISNull(Project.IncomeAccountID),'" & cDefaultIncomeAccount & "',Project.IncomeAccountID)    WHERE (TransactionTable.IncomeAccountID IS NULL OR TransactionTable.IncomeAccountID='' ) AND PayID IS NULL;"
                    gf_ExecuteQuery(lstrSql, Nothing, 90)
                    lstrSql = "UPDATE TransactionTable  LEFT JOIN  Project  ON TransactionTable.ProjectID=Project.ProjectID SET TransactionTable.IncomeAccountID=IIF(ISNull(Project.LiabilityAccountID),'" & cDefaultRetainerLiabilityAccount & "',Project.LiabilityAccountID)    WHERE (TransactionTable.IncomeAccountID IS NULL OR TransactionTable.IncomeAccountID='' )  AND PayID IS NOT NULL;"
                    gf_ExecuteQuery(lstrSql, Nothing, 90)
                End If
                ' The LEFT JOIN with AR.TransactionDetailID IS NULL keeps only transactions that
                ' have no AR detail row yet.
                lstrSql = "SELECT  TransactionID,PayID  FROM TransactionTable TT LEFT JOIN ARTransactionDetails AR ON TT.TransactionID=AR.LinkedRecordID WHERE AR.TransactionDetailID IS NULL;"
            End If
            table = gf_GetDataTable(lstrSql, cnGlobalBQAccounting)
            Dim lTransactionListIDNoPayments As New ArrayList
            Dim lTransactionListIDPayments As New ArrayList
            For Each lRow As DataRow In table.Rows
                ' A null PayID sends the ID to the invoice list; any other value sends it to the
                ' payment list.
                If lRow.Item("PayID") Is DBNull.Value Then
                    lTransactionListIDNoPayments.Add(lRow.Item("TransactionID").ToString)
                Else
                    lTransactionListIDPayments.Add(lRow.Item("TransactionID").ToString)
                End If

            Next
            Dim lTempTransactionList As New ArrayList
            Dim lBatchSize As Integer = 100
            ' Walks the list in steps of 100. With 250 IDs, the batches start at 0, 100 and 200;
            ' at 200, 300 is not below 250, so the last batch takes 250 - 200 = 50. With exactly
            ' 100 IDs, the else branch takes all 100.
            For lBatch As Integer = 0 To lTransactionListIDNoPayments.Count - 1 Step lBatchSize
                If lBatch + lBatchSize < lTransactionListIDNoPayments.Count Then
                    lTempTransactionList.InsertRange(0, lTransactionListIDNoPayments.GetRange(lBatch, lBatchSize))
                Else
                    lTempTransactionList.InsertRange(0, lTransactionListIDNoPayments.GetRange(lBatch, lTransactionListIDNoPayments.Count - lBatch))

                End If
                If pProjectID = "" Then
                    If pSetDefaults Then SetDefaultProjectandItemAccounts(lTempTransactionList)
                End If
                ' A one-item batch uses the single-ID overloads with a null list. Larger batches
                ' pass "" and the list.
                If lTempTransactionList.Count = 1 Then
                    ' The existing AR detail is deleted before inserting, so re-posting does not
                    ' leave duplicate rows.
                    DeleteARTransactionDetail(lTempTransactionList(0).ToString, Nothing)
                    InsertInvoicesIntoAR(lTempTransactionList(0).ToString, False, Nothing)
                Else
                    DeleteARTransactionDetail("", lTempTransactionList)
                    InsertInvoicesIntoAR("", False, lTempTransactionList)
                End If
                ' The list is cleared after each batch because InsertRange adds to whatever the
                ' list still holds.
                lTempTransactionList.Clear()
            Next
            lTempTransactionList.Clear()
            lTempTransactionList = Nothing
            lTempTransactionList = New ArrayList

            ' The same batching as above, applied to transactions that carry a PayID, posted
            ' through InsertPaymentsIntoAR.
            For lBatch As Integer = 0 To lTransactionListIDPayments.Count - 1 Step lBatchSize
                If lBatch + lBatchSize < lTransactionListIDPayments.Count Then
                    lTempTransactionList.InsertRange(0, lTransactionListIDPayments.GetRange(lBatch, lBatchSize))
                Else
                    lTempTransactionList.InsertRange(0, lTransactionListIDPayments.GetRange(lBatch, lTransactionListIDPayments.Count - lBatch))
                End If
                If pProjectID = "" Then
                    If pSetDefaults Then SetDefaultProjectandItemAccounts(lTempTransactionList)
                End If
                If lTempTransactionList.Count = 1 Then
                    DeleteARTransactionDetail(lTempTransactionList(0).ToString, Nothing)
                    InsertPaymentsIntoAR(lTempTransactionList(0).ToString, False, False, Nothing)
                Else
                    DeleteARTransactionDetail("", lTempTransactionList)
                    InsertPaymentsIntoAR("", False, False, lTempTransactionList)
                End If
                lTempTransactionList.Clear()
            Next
            lTempTransactionList.Clear()
            lTempTransactionList = Nothing

        Catch ex As Exception
            Throw
        Finally
            ' The table is disposed whether the method succeeds or throws.
            If table IsNot Nothing Then table.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Back-fills the same three account columns as the method above, but only for the given
    ''' transaction IDs, then sets project and item defaults for them. A Nothing list does nothing.
    ''' </summary>
    Public Sub SetDefaultsForInvoiceAndPayment(ByVal pTransactionListIDs As ArrayList)
        Dim lWhereCondition As New System.Text.StringBuilder
        If pTransactionListIDs IsNot Nothing Then
            SetDefaultAccounts()

            ' For a non-empty list this builds one clause such as " AND (TransactionID='a' OR
            ' TransactionID='b')", closed by the ")" appended after the loop.
            For Each lTransactionID As String In pTransactionListIDs
                If gs_DataProvider.ToUpper = "SQL" Then
                    If lWhereCondition.ToString = "" Then
                        lWhereCondition.Append(" AND (TransactionID='" & SqlText(lTransactionID) & "'")
                    Else
                        lWhereCondition.Append(" OR TransactionID=")
                        lWhereCondition.Append("'" & SqlText(lTransactionID) & "'")
                    End If
                Else
                    If lWhereCondition.ToString = "" Then
                        lWhereCondition.Append(" AND (TransactionID={guid {" & SqlGuid(lTransactionID) & "}}")
                    Else
                        lWhereCondition.Append(" OR TransactionID=")
                        lWhereCondition.Append("{guid {" & SqlGuid(lTransactionID) & "}}")
                    End If
                End If
            Next
            lWhereCondition.Append(")")
            Dim lstrSql As String
            If gs_DataProvider.ToUpper = "SQL" Then
                ' Each statement keeps its original blank-account and PayID conditions, and the
                ' appended clause limits it to the listed IDs.
                lstrSql = "UPDATE TT SET TT.ARAccountID=ISNull(P.ARAccountID,'" & cARAccount & "')  FROM TransactionTable TT LEFT JOIN  Project P ON TT.ProjectID=P.ProjectID WHERE (TT.ARAccountID IS NULL  OR  TT.ARAccountID='') " & lWhereCondition.ToString & ";"
                gf_ExecuteQuery(lstrSql, Nothing, 90)
                lstrSql = "UPDATE TT SET TT.IncomeAccountID=ISNull(P.IncomeAccountID,'" & cDefaultIncomeAccount & "')  FROM TransactionTable TT LEFT JOIN  Project P ON TT.ProjectID=P.ProjectID WHERE (TT.IncomeAccountID IS NULL OR TT.IncomeAccountID ='' ) AND PayID IS NULL  " & lWhereCondition.ToString & ";"
                gf_ExecuteQuery(lstrSql, Nothing, 90)
                lstrSql = "UPDATE TT SET TT.IncomeAccountID=ISNull(P.LiabilityAccountID,'" & cDefaultRetainerLiabilityAccount & "')  FROM TransactionTable TT LEFT JOIN  Project P ON TT.ProjectID=P.ProjectID WHERE  (TT.IncomeAccountID IS NULL OR TT.IncomeAccountID ='' )  AND PayID IS NOT NULL " & lWhereCondition.ToString & ";"
                gf_ExecuteQuery(lstrSql, Nothing, 90)
            Else
                lstrSql = "UPDATE TransactionTable  LEFT JOIN  Project  ON TransactionTable.ProjectID=Project.ProjectID SET TransactionTable.ARAccountID=IIF(ISNull(Project.ARAccountID),'" & cARAccount & "',Project.ARAccountID)    WHERE (TransactionTable.ARAccountID IS NULL  or TransactionTable.ARAccountID='') " & lWhereCondition.ToString & ";"
                gf_ExecuteQuery(lstrSql, Nothing, 90)
                lstrSql = "UPDATE TransactionTable  LEFT JOIN  Project  ON TransactionTable.ProjectID=Project.ProjectID SET TransactionTable.IncomeAccountID=IIF(ISNull(Project.IncomeAccountID),'" & cDefaultIncomeAccount & "',Project.IncomeAccountID)    WHERE (TransactionTable.IncomeAccountID IS NULL OR TransactionTable.IncomeAccountID='' ) AND PayID IS NULL  " & lWhereCondition.ToString & ";"
                gf_ExecuteQuery(lstrSql, Nothing, 90)
                lstrSql = "UPDATE TransactionTable  LEFT JOIN  Project  ON TransactionTable.ProjectID=Project.ProjectID SET TransactionTable.IncomeAccountID=IIF(ISNull(Project.LiabilityAccountID),'" & cDefaultRetainerLiabilityAccount & "',Project.LiabilityAccountID)    WHERE (TransactionTable.IncomeAccountID IS NULL OR TransactionTable.IncomeAccountID='' )  AND PayID IS NOT NULL  " & lWhereCondition.ToString & ";"
                gf_ExecuteQuery(lstrSql, Nothing, 90)

            End If
            ' Runs after the account back-fill, once for the whole list rather than per batch.
            SetDefaultProjectandItemAccounts(pTransactionListIDs)


        End If
    End Sub


End Class
End Namespace
