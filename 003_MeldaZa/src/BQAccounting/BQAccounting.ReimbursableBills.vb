' Links approved reimbursable expense-log entries to system-generated vendor bills, reusing a
' system bill for the same employee, AP account and month when one is open, and removes such bills
' once no entries remain. InsertReimbursableVB reads the given entries together with their current
' bill. It either files an unbilled entry on a matching or newly inserted bill, or re-checks an
' already billed entry and detaches it when its status, payee, payment or month no longer fits. A
' detached entry that still qualifies is passed back into the same method, and each touched bill
' id is then handed to InsertVBIntoAPTables with a payee type. DeleteReimbursableVB logs the
' removal in ChangeIDHistory, calls DeleteVBFromAPTables and then deletes the bill row. All SQL is
' built as text: GUIDs are quoted strings when gs_DataProvider is "SQL" and {guid {...}} literals
' otherwise, and text values pass through EscapeSqlText.
Imports System.Data.OleDb
Imports System.Text

Namespace BQAccounting
Partial Public Class BQAccounting
    Implements IDisposable


#Region "Reimbursable Vendor Bills"

    ''' <summary>
    ''' pELID holds entry ids as GUID strings. When IsDeletedEntry is True, each entry that already
    ''' sits on a system bill is detached from it and, unless it is also flagged for a move, is not
    ''' re-attached.
    ''' </summary>
    Public Sub InsertReimbursableVB(ByVal pELID As ArrayList, Optional ByVal IsDeletedEntry As Boolean = False)

        SetDefaultAccounts()

        Dim cVBID As String
        Dim strELID As String
        Dim sSQL As String
        Dim cTerm As Integer
        Dim cBillDueDate As Date
        Dim i As Integer
        Dim rsAP2 As DataTable = Nothing
        Dim rsEL As DataTable = Nothing
        Dim bDeleteVB As Boolean
        Dim bUpdateInfo As Boolean
        Dim bMoveEL As Boolean


        Try
            If pELID Is Nothing Then Exit Sub


            ' Builds an OR chain such as ELID='a' OR ELID='b', or ELID={guid {a}} OR ... for other
            ' providers. One entry that does not parse as a GUID ends the call before any query
            ' runs, so no entry in the list is processed.
            Dim sWhere As New StringBuilder
            Dim gELID As Guid
            For Each strELID In pELID

                If Not Guid.TryParse(strELID, gELID) Then Exit Sub

                If gs_DataProvider.ToUpper = "SQL" Then
                    If sWhere.ToString = "" Then
                        sWhere.Append("ELID=" & "'" & strELID & "'")
                    Else
                        sWhere.Append(" OR ELID=")
                        sWhere.Append("'" & strELID & "'")
                    End If
                Else
                    If sWhere.ToString = "" Then
                        sWhere.Append("ELID=" & "{guid {" & strELID & "}}")
                    Else
                        sWhere.Append(" OR ELID=")
                        sWhere.Append("{guid {" & strELID & "}}")
                    End If
                End If
            Next

            ' The left join brings the bill's columns alongside each entry; for an unbilled entry,
            ' VendorBillID, IsSystem, VendorID and BillDate come back as DBNull.
            sSQL = "SELECT ELID,ELDate,EmployeeID,EL.ApprovalStatus,Reimbursable,ELPaid,EL.VendorBillID,IsSystem,IsSub,APTransactionID,VendorID,BillDate" _
                        & " FROM ExpenseLog EL LEFT JOIN VendorBill VB ON VB.VendorBillID=EL.VendorBillID" _
                        & " WHERE " & sWhere.ToString & ";"

            rsEL = gf_GetDataTable(sSQL, cnGlobalBQAccounting)
            If rsEL Is Nothing OrElse rsEL.Rows.Count = 0 Then Exit Sub

            ' The rows are read once before any update, so every later check in this loop sees the
            ' entry and bill as they were at the start, even after earlier iterations have changed
            ' the database.
            For i = 0 To rsEL.Rows.Count - 1
                bDeleteVB = False
                bUpdateInfo = False
                bMoveEL = False

                If rsEL.Rows(i).Item("VendorBillID") Is DBNull.Value Then
                    ' An unbilled entry is filed only when ApprovalStatus is 2, ELPaid is 0 and
                    ' Reimbursable is non-zero; otherwise it is left untouched.
                    If rsEL.Rows(i).Item("ApprovalStatus") = 2 AndAlso rsEL.Rows(i).Item("ELPaid") = 0 AndAlso rsEL.Rows(i).Item("Reimbursable") <> 0 Then

                        Dim rs As DataTable
                        Dim cAPAccount As String
                        ' Rows(0) is read directly, so an EmployeeID with no Employee row raises
                        ' an exception that ends the whole call. A blank or null APAccountID falls
                        ' back to the class field cAPAccount.
                        rs = gf_GetDataTable("Select TermID,APAccountID FROM Employee WHERE EmployeeID='" & EscapeSqlText(rsEL.Rows(i).Item("EmployeeID")) & "'", cnGlobalBQAccounting)

                        If (rs.Rows(0).Item("APAccountID") & "").ToString.Trim = "" Then
                            cAPAccount = Me.cAPAccount
                        Else
                            cAPAccount = rs.Rows(0).Item("APAccountID")
                        End If

                        Dim sSQL2 As New StringBuilder

                        ' Candidates are system bills (IsSystem=-1) holding this employee's
                        ' entries under the chosen AP account, one row per bill with its latest
                        ' BillDate and that date's month and year.
                        sSQL2.Append("SELECT  EL.VendorBillID,EL.VBDate,Month(EL.VBDate) As VBDateMonth,Year(EL.VBDate) as VBDateYear" _
                            & vbTab & "FROM ")


                        sSQL2.Append("(SELECT MAX(VendorBill.BillDate) AS VBDate,VendorBill.VendorBillID, SUM(ELCOST*ELUnits) AS ELAmt  FROM  " _
                            & "ExpenseLog INNER JOIN VendorBill ON ExpenseLog.VendorBillID=VendorBill.VendorBillID   " _
                            & "WHERE EmployeeID='" & EscapeSqlText(rsEL.Rows(i).Item("EmployeeID")) & "' " _
                            & " AND VendorBill.IsSystem=-1 " _
                            & " AND VendorBill.APAccountID='" & EscapeSqlText(cAPAccount) _
                            & "' GROUP BY VendorBill.VendorBillID  " _
                            & ") EL ")

                        ' Only bills with no AP detail row of a type other than 6, 35 or 20
                        ' survive the left join, so such a bill is never reused. The non-SQL
                        ' branch applies the same type filter inside a derived table instead of in
                        ' the ON clause.
                        If gs_DataProvider.ToUpper = "SQL" Then
                            sSQL2.Append("LEFT JOIN APTransactionDetails AD ON EL.VendorBillID=AD.VendorBillID " _
                                & " AND AD.TransactionType<>" & 6 _
                                & "  AND AD.TransactionType<>" & 35 _
                                & "  AND AD.TransactionType<>" & 20 _
                                & "   WHERE AD.VendorBillID IS NULL ORDER BY EL.VBDate  DESC;")
                        Else
                            sSQL2.Append("LEFT JOIN (SELECT * " _
                                         & " FROM APTransactionDetails WHERE TransactionType<>" & 6 _
                                         & "  AND  TransactionType<>" & 35 _
                                         & "  AND TransactionType<>" & 20 _
                                         & " ) AD ON EL.VendorBillID=AD.VendorBillID  " _
                                         & "  WHERE AD.VendorBillID IS NULL ORDER BY EL.VBDate  DESC ;")
                        End If

                        rsAP2 = gf_GetDataTable(sSQL2.ToString, cnGlobalBQAccounting)

                        ' A candidate is reused only when its month and year equal those of
                        ' ELDate. For an entry in month 3, a bill whose latest date falls in month
                        ' 3 of the same year qualifies, but one in month 4 does not. The first
                        ' matching row is taken.
                        If Not rsAP2 Is Nothing AndAlso rsAP2.Select("VBDateMonth=" & (rsEL.Rows(i).Item("ELDate").Month & "  AND VBDateYear =" & rsEL.Rows(i).Item("ELDate").Year())).Length Then
                            cVBID = rsAP2.Select("VBDateMonth=" & (rsEL.Rows(i).Item("ELDate").Month & "  AND VBDateYear =" & rsEL.Rows(i).Item("ELDate").Year()))(0).Item("VendorBillID").ToString
                        Else
                            cVBID = ""
                        End If


                        If cVBID = "" Then

                            cVBID = Guid.NewGuid().ToString()

                            ' The due date is ELDate plus the term's GraceDays, or plus 30 days
                            ' when the employee has no term. For example, GraceDays 15 and an
                            ' entry on day 1 give a due date on day 16.
                            If rs.Rows(0).Item("TermID") Is DBNull.Value Then
                                cBillDueDate = DateAdd(DateInterval.Day, 30, CDate(rsEL.Rows(i).Item("ELDate")))
                            Else
                                cTerm = CInt(Val(gf_ExecuteQueryScalar("SELECT GraceDays  FROM TermsTable WHERE TermID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rs.Rows(0).Item("TermID").ToString & "'", "{guid {" & rs.Rows(0).Item("TermID").ToString & "}}"), Nothing, False) & ""))

                                cBillDueDate = DateAdd(DateInterval.Day, cTerm, CDate(rsEL.Rows(i).Item("ELDate")))
                            End If

                            Dim sbInsert As New StringBuilder
                            sbInsert.Append("INSERT INTO VendorBill")
                            sbInsert.Append(" ([VendorBillID],[BillNumber],[BillDate],[VendorID],[BillMemo],[BillDueDate],[BillRef],[LastUpdated],[QBLinkID],[SBALinkID],[PTLinkID],[MYOBLinkID],[HasLinkedFiles],[ApprovalStatus],[SubmittedBy],[ApprovedBy],[TermID], [IsSystem],APAccountID,CreatedOn)")
                            ' BillNumber is 'Reimb ', then at most 38 characters of EmployeeID,
                            ' then the month and two-digit year of ELDate; month 3 of a year
                            ' ending in 24 gives '3/24'. VendorID is set to the EmployeeID, which
                            ' the VendorID check on billed entries relies on.
                            sbInsert.Append(" Select " & "'" & cVBID & "'" _
                                & " ,'Reimb " & EscapeSqlText(Left(rsEL.Rows(i).Item("EmployeeID"), 38)) & " " & rsEL.Rows(i).Item("ELDate").Month & "/" & Right(rsEL.Rows(i).Item("ELDate").Year(), 2) & "'" _
                                & " ," & If(gs_DataProvider.ToUpper = "SQL", "'" & MakeUSDATE(CDate(rsEL.Rows(i).Item("ELDate")), False) & "'", "#" & MakeUSDATE(CDate(rsEL.Rows(i).Item("ELDate")), False) & "#") _
                                & ",'" & EscapeSqlText(rsEL.Rows(i).Item("EmployeeID")) & "',NULL," & If(gs_DataProvider.ToUpper = "SQL", "'" & MakeUSDATE(cBillDueDate, False) & "'", "#" & MakeUSDATE(cBillDueDate, False) & "#") _
                                & ",'Reimbursable Expense'")
                            ' Then, in order: LastUpdated in UTC, four link ids NULL,
                            ' HasLinkedFiles 0, ApprovalStatus 0, SubmittedBy the current user,
                            ' ApprovedBy and TermID NULL, IsSystem -1 (which makes the bill a
                            ' reuse candidate above), the AP account, and CreatedOn in UTC.
                            sbInsert.Append("," & If(gs_DataProvider.ToUpper = "SQL", "'" & MakeUSDATE(Date.UtcNow, True) & "'", "#" & MakeUSDATE(Date.UtcNow, True) & "#") _
                                            & ",NULL,NULL,NULL,NULL,0,0,'" _
                                            & EscapeSqlText(gs_UserID) & "',NULL,NULL,-1,'" & EscapeSqlText(cAPAccount) & "'," _
                                            & If(gs_DataProvider.ToUpper = "SQL", "'" & MakeUSDATE(Date.UtcNow, True) & "'", "#" & MakeUSDATE(Date.UtcNow, True) & "#"))

                            gf_ExecuteQuery(sbInsert.ToString, Nothing, 90)

                        End If

                        rs.Dispose()

                        ' Runs for both reused and new bills. BillDate is then reset to the latest
                        ' ELDate among all entries now on the bill, so adding an earlier entry
                        ' does not move the date back.
                        gf_ExecuteQuery("UPDATE ExpenseLog SET VendorBillID='" & cVBID & "' WHERE ELID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("ELID").ToString & "';", "{guid {" & rsEL.Rows(i).Item("ELID").ToString & "}};"), Nothing, 90)

                        gf_ExecuteQuery("UPDATE VendorBill SET BillDate= (SELECT  MAX(ELDATE) FROM ExpenseLog WHERE VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & cVBID.ToString & "')", "{guid {" & cVBID.ToString & "}})") _
                    & "  WHERE  VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & cVBID.ToString & "'", "{guid {" & cVBID.ToString & "}}"), Nothing, 90)

                        ' An IsSub of -1 hands the bill over with the vendor payee type; any other
                        ' value uses the employee type.
                        If rsEL.Rows(i).Item("IsSub") = -1 Then
                            InsertVBIntoAPTables(cVBID, PayeeType.VENDOR)
                        Else
                            InsertVBIntoAPTables(cVBID, PayeeType.EMPLOYEE)
                        End If

                    End If
                Else

                    ' A bill the user created is only reposted, and the loop moves on to the next
                    ' entry in pELID.
                    If rsEL.Rows(i).Item("IsSystem") Is DBNull.Value OrElse rsEL.Rows(i).Item("IsSystem") = 0 Then
                        InsertVBIntoAPTables(rsEL.Rows(i).Item("VendorBillID").ToString, PayeeType.VENDOR)
                        Continue For
                    Else

                        ' A system bill whose entry is marked paid (-1 or 1) but has no AP detail
                        ' row outside types 6, 35 and 20 is flagged for detaching.
                        If rsEL.Rows(i).Item("ELPaid") = -1 OrElse rsEL.Rows(i).Item("ELPaid") = 1 Then
                            If Val(gf_ExecuteQueryScalar("Select Count(APTransactionID) FROM APTransactionDetails WHERE TransactionType<>" & 6 _
                                                         & " AND TransactionType<>" & 35 _
                                                         & " AND TransactionType<>" & 20 _
                                                         & "  AND  VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("VendorBillID").ToString & "';", "{guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}};"), Nothing, False) & "") = 0 Then
                                bDeleteVB = True
                            End If
                        End If

                        ' When the bill's VendorID no longer equals the entry's employee, the
                        ' entry must move to a bill for its current employee.
                        If rsEL.Rows(i).Item("EmployeeID") <> rsEL.Rows(i).Item("VendorID") Then bMoveEL = True

                        ' A change of month or year flags the entry to be detached and filed
                        ' again. It also skips the same-month date sync below.
                        If rsEL.Rows(i).Item("ELDate") <> rsEL.Rows(i).Item("BillDate") Then

                            If (rsEL.Rows(i).Item("ELDate")).Year <> (rsEL.Rows(i).Item("BillDate")).Year OrElse (rsEL.Rows(i).Item("ELDate")).Month <> (rsEL.Rows(i).Item("BillDate")).Month Then
                                'Move VB into different period

                                bUpdateInfo = True
                                GoTo nextrecord

                            End If
                        End If

                        ' Same month but a different date: the bill takes the latest ELDate of its
                        ' entries. If the bill has a type 6 AP transaction, that transaction gets
                        ' the same date in both its header and detail rows.
                        If rsEL.Rows(i).Item("ELDate") <> rsEL.Rows(i).Item("BillDate") Then

                            Dim d As Date
                            d = CDate(gf_ExecuteQueryScalar("SELECT  MAX(ELDATE) FROM ExpenseLog WHERE VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("VendorBillID").ToString & "'", "{guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}}"), Nothing, False))

                            If gs_DataProvider.ToUpper = "SQL" Then
                                gf_ExecuteQuery("UPDATE VendorBill SET BillDate ='" & MakeUSDATE(d, False) & "' WHERE VendorBillID = '" & rsEL.Rows(i).Item("VendorBillID").ToString & "'", Nothing, 90)
                            Else
                                gf_ExecuteQuery("UPDATE VendorBill SET BillDate =#" & MakeUSDATE(d, False) & "# WHERE VendorBillID = {guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}}", Nothing, 90)
                            End If

                            Dim VBCr As Object
                            VBCr = gf_ExecuteQueryScalar("SELECT Distinct APTransactionID FROM APTransactionDetails WHERE  TransactionType=" & 6 & " AND  VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("VendorBillID").ToString & "'", "{guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}}"), Nothing, False)
                            If VBCr IsNot DBNull.Value Then
                                ' An empty id jumps straight to nextrecord. A DBNull result skips
                                ' the AP date update as well.
                                If VBCr = "" Then GoTo nextrecord
                                If gs_DataProvider.ToUpper = "SQL" Then
                                    gf_ExecuteQuery("UPDATE APTransactionTable SET TransactionDate ='" & MakeUSDATE(d, False) & "' WHERE APTransactionID = '" & VBCr & "'", Nothing, 90)
                                    gf_ExecuteQuery("UPDATE APTransactionDetails SET TransactionDate ='" & MakeUSDATE(d, False) & "' WHERE APTransactionID = '" & VBCr & "'", Nothing, 90)
                                Else
                                    gf_ExecuteQuery("UPDATE APTransactionTable SET TransactionDate =#" & MakeUSDATE(d, False) & "#  WHERE APTransactionID = {guid {" & VBCr & "}}", Nothing, 90)
                                    gf_ExecuteQuery("UPDATE APTransactionDetails SET TransactionDate =#" & MakeUSDATE(d, False) & "#  WHERE APTransactionID = {guid {" & VBCr & "}}", Nothing, 90)
                                End If
                            End If


                        End If
nextrecord:
                        ' The entry is detached when it is no longer approved (2) or reimbursable,
                        ' is being deleted, or has one of the three flags set. Without any of
                        ' these it stays on its bill.
                        If rsEL.Rows(i).Item("ApprovalStatus") <> 2 OrElse rsEL.Rows(i).Item("Reimbursable") = 0 OrElse IsDeletedEntry OrElse bMoveEL OrElse bDeleteVB OrElse bUpdateInfo Then
                            gf_ExecuteQuery("UPDATE ExpenseLog SET VendorBillID=NULL,APTransactionID=NULL WHERE ELID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("ELID").ToString & "';", "{guid {" & rsEL.Rows(i).Item("ELID").ToString & "}};"), Nothing, 90)

                            ' After the entry's link is cleared, the old bill's BillDate is
                            ' recomputed from the entries still on it.
                            gf_ExecuteQuery("UPDATE VendorBill SET BillDate= (SELECT  MAX(ELDATE) FROM ExpenseLog WHERE VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("VendorBillID").ToString & "')", "{guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}})") _
                                & "  WHERE  VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("VendorBillID").ToString & "'", "{guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}}"), Nothing, 90)

                            ' A bill with no entries left is removed through DeleteReimbursableVB.
                            If gf_ExecuteQueryScalar("SELECT Count(ELID)  FROM ExpenseLog WHERE VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & rsEL.Rows(i).Item("VendorBillID").ToString & "';", "{guid {" & rsEL.Rows(i).Item("VendorBillID").ToString & "}};"), Nothing, False) = 0 Then

                                DeleteReimbursableVB(rsEL.Rows(i).Item("VendorBillID").ToString)
                                'Delete VB
                            End If

                            ' The detached entry now has no VendorBillID, so the recursive call
                            ' takes the unbilled branch. If it still qualifies, it is filed on a
                            ' bill for its current employee and month.
                            If bMoveEL OrElse bUpdateInfo Then
                                Dim aEL As New ArrayList
                                aEL.Add(rsEL.Rows(i).Item("ELID").ToString)
                                InsertReimbursableVB(aEL, False)
                            End If

                        End If

                        ' Runs whether or not the entry was detached, always with the bill id read
                        ' at the start. The old bill is therefore handed over again after it loses
                        ' an entry.
                        If rsEL.Rows(i).Item("IsSub") = -1 Then
                            InsertVBIntoAPTables(rsEL.Rows(i).Item("VendorBillID").ToString, PayeeType.VENDOR)
                        Else
                            InsertVBIntoAPTables(rsEL.Rows(i).Item("VendorBillID").ToString, PayeeType.EMPLOYEE)
                        End If

                    End If
                End If

            Next

        Catch ex As Exception
            ' Any exception ends the call and is passed on to the caller. Statements already
            ' executed stay written.
            Throw
        Finally
            ' Runs on success and on failure. Only the tables held at this point are disposed.
            If Not rsEL Is Nothing Then rsEL.Dispose()
            If Not rsAP2 Is Nothing Then rsAP2.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Blank or non-GUID ids are ignored. The removal is logged first, with the id in two columns,
    ''' the user and the UTC time. DeleteVBFromAPTables then runs before the VendorBill row is
    ''' deleted, and any exception is passed to the caller with earlier statements already written.
    ''' </summary>
    Public Sub DeleteReimbursableVB(ByVal pVBID As String)

        Dim sSQL As String
        Try

            'Delete VB
            If pVBID = "" Then Exit Sub

            Dim gVBID As Guid
            If Not Guid.TryParse(pVBID, gVBID) Then Exit Sub

            If gs_DataProvider.ToUpper = "SQL" Then
                sSQL = "INSERT INTO ChangeIDHistory VALUES ('VendorBill','" & pVBID & "','" & pVBID & "','" & EscapeSqlText(gs_UserID) & "','" & MakeUSDATE(Date.UtcNow, True) & "',1) "
            Else
                sSQL = "INSERT INTO ChangeIDHistory VALUES ('VendorBill','" & pVBID & "','" & pVBID & "','" & EscapeSqlText(gs_UserID) & "',#" & MakeUSDATE(Date.UtcNow, True) & "#,1) "
            End If

            gf_ExecuteQuery(sSQL, Nothing, 90)

            DeleteVBFromAPTables(pVBID)


            gf_ExecuteQuery("DELETE FROM VendorBill WHERE  VendorBillID=" & If(gs_DataProvider.ToUpper = "SQL", "'" & pVBID & "';", "{guid {" & pVBID & "}};"), Nothing, 90)

        Catch ex As Exception

            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a '...' SQL literal; for example, it's
    ''' becomes it''s. Nothing and DBNull become an empty string.
    ''' </summary>
    Private Shared Function EscapeSqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
#End Region

End Class
End Namespace
