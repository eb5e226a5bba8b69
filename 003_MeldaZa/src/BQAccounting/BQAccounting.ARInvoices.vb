' Rebuilds the ARTransactionDetails rows of invoice transactions in a SQL Server or a Jet
' database, chosen by gs_DataProvider. One large UNION ALL query gathers the billable amounts from
' TimeEntry, ExpenseLog, ManInvDetail and TransactionTable. It adds a parent row, built from
' stored totals, for each transaction that has amount rows, and groups everything into debit and
' credit rows. For a single transaction the stored rows are first compared with these computed
' rows, and nothing is rewritten when they all match. Otherwise the rows are inserted through a
' DataAdapter, and follow-up statements add a balancing row, compute CashRatio shares, mark a top
' row and move rounding leftovers onto it.
#Region " Imports "
Imports System.Data.OleDb
Imports System.Text
Imports System.Convert

#End Region

Namespace BQAccounting
Partial Public Class BQAccounting
    Implements IDisposable

#Region " InsertInvoicesintoAR"

    ''' <summary>
    ''' Rebuilds rows for one transaction (pTransactionID), for a list of IDs (pTransactionListIDs),
    ''' or for all transactions (pAllRecords = True). When several are given, pAllRecords wins, then
    ''' pTransactionID, then the list. The chosen scope becomes an " AND ..." fragment appended to
    ''' every statement. Old rows are deleted here only when pTransactionID is non-empty, and
    ''' payments are inserted only when pAllRecords is False.
    ''' </summary>
    Public Sub InsertInvoicesIntoAR(ByVal pTransactionID As String, Optional ByVal pAllRecords As Boolean = False, Optional ByVal pTransactionListIDs As ArrayList = Nothing)
        Try
            Dim lQuery As StringBuilder
            ' Counts all stored detail rows of pTransactionID. It is built in every mode but
            ' executed only in single-ID mode, where its result becomes lLineCount.
            Dim lCountCheckQuery As String
            ' Head of a COUNT query that joins stored rows to the freshly computed rows. lQuery
            ' goes inside its open parenthesis and lWhere closes it.
            Dim lCountTDQuery As String
            ' Validations.

            SetDefaultAccounts()

            ' Collects the full comparison query, lCountTDQuery + lQuery + lWhere, whose scalar
            ' result becomes lTDCount.
            Dim lSQLQuery As New System.Text.StringBuilder
            ' With no ID, no list and pAllRecords False, nothing could scope the queries, so the
            ' method returns before touching the database. A Nothing pTransactionID compares equal
            ' to "" in Visual Basic, so it counts as empty here.
            If pTransactionID = "" AndAlso pAllRecords = False AndAlso pTransactionListIDs Is Nothing Then Exit Sub

            ' Scope filter shared by all later statements. It always starts with " AND", so it can
            ' follow any existing WHERE condition. It names TransactionTable.TransactionID so that
            ' later statements can Replace that text with their own key column, such as
            ' t.LinkedRecordID, ARTD.LinkedRecordID or TT.TransactionID.
            Dim lTransactionIDCondition As String
            ' Closing half of the comparison query. It ends the derived table d and lists every
            ' column a stored row must equal to count as unchanged.
            Dim lWhere As String
            ' SQL Server gets the ID as a quoted string with each ' doubled. Jet gets a {guid
            ' {...}} literal, which is how Jet compares a GUID column.
            lCountCheckQuery = "Select COUNT(*) FROM ARTransactionDetails WHERE LinkedRecordID=" & If(gs_DataProvider.ToUpper() = "SQL", "'" & Replace(pTransactionID, "'", "''") & "'", "{guid {" & pTransactionID & "}}")

            ' " AND 1=1" keeps the fragment valid SQL while filtering nothing, and the later
            ' Replace calls leave it unchanged.
            If pAllRecords = True Then
                lTransactionIDCondition = " AND 1=1"
            ElseIf pTransactionID <> "" Then
                If gs_DataProvider.ToUpper() = "SQL" Then
                    ' Doubling single quotes keeps an apostrophe inside the ID from ending the SQL
                    ' string literal early.
                    lTransactionIDCondition = " AND TransactionTable.TransactionID='" & Replace(pTransactionID, "'", "''") & "' "
                Else
                    ' Jet matches GUID columns against a {guid {...}} literal rather than a quoted
                    ' string, so no quote escaping applies here.
                    lTransactionIDCondition = " AND TransactionTable.TransactionID={guid {" & pTransactionID & "}} "
                End If
            ElseIf pTransactionListIDs IsNot Nothing Then
                ' Joins the IDs into one parenthesised OR group. Example with IDs A and B on SQL
                ' Server: " AND (TransactionTable.TransactionID='A' OR
                ' TransactionTable.TransactionID='B')".
                Dim lTransactionBuilder As New Text.StringBuilder
                For Each lTransactionID As String In pTransactionListIDs
                    If gs_DataProvider.ToUpper() = "SQL" Then
                        ' An empty builder marks the first ID, which opens the parenthesis
                        ' together with the AND. Later IDs only add OR terms.
                        If lTransactionBuilder.ToString() = "" Then
                            lTransactionBuilder.Append(" AND (TransactionTable.TransactionID='" & Replace(lTransactionID, "'", "''") & "'")
                        Else
                            lTransactionBuilder.Append(" OR TransactionTable.TransactionID=")
                            lTransactionBuilder.Append("'" & Replace(lTransactionID, "'", "''") & "'")
                        End If
                    Else
                        If lTransactionBuilder.ToString() = "" Then
                            lTransactionBuilder.Append(" AND (TransactionTable.TransactionID={guid {" & lTransactionID & "}}")
                        Else
                            lTransactionBuilder.Append(" OR TransactionTable.TransactionID=")
                            lTransactionBuilder.Append("{guid {" & lTransactionID & "}}")
                        End If

                    End If
                Next
                ' Closes the OR group opened by the first ID, so the whole list acts as one AND
                ' term after the Replace calls too.
                lTransactionBuilder.Append(")")
                lTransactionIDCondition = lTransactionBuilder.ToString()
            End If
            ' lQuery first holds the main query. After the rebuild decision it is cleared and
            ' reused for each follow-up statement.
            lQuery = New System.Text.StringBuilder
            ' t is a stored ARTransactionDetails row and d is a row of lQuery. The count is how
            ' many stored rows have an exact computed twin.
            lCountTDQuery = " SELECT COUNT(*) FROM ARTransactionDetails t"
            lCountTDQuery += " INNER JOIN ( "
            lWhere = "  ) as d "
            ' A stored row matches only when it belongs to the same transaction and has the same
            ' type, class, date, accounts and amounts as a computed row.
            lWhere += " ON  t.LinkedRecordID = d.actransactionid "
            lWhere += " AND  t.TransactionType = d.TransactionType "
            If gs_DataProvider = "SQL" Then
                ' ISNULL turns a null on both sides into the same constant, because a plain =
                ' between two nulls is not true and would make an unchanged row look changed.
                ' TransactionDate is compared without this, so a null date never matches.
                lWhere += " AND  ISNULL(t.ClassID,'00000000-0000-0000-0000-000000000000') = ISNULL(d.ClassID ,'00000000-0000-0000-0000-000000000000') "
                lWhere += " AND  t.TransactionDate = d.TransactionDate "
                lWhere += " AND  ISNULL(t.Debitaccountid,'') = ISNULL(d.DebitaccountID ,'') "
                lWhere += " AND  ISNULL(t.CreditAccountID,'') =  ISNULL(d.CreditAccountID,'') "
                lWhere += " AND ISNULL(t.DebitAmount,0) = ISNULL(d.DebitAmount,0) "
                lWhere += " AND ISNULL(t.CreditAmount,0) = ISNULL(d.CreditAmount,0) "
                ' Restricts the stored rows t to the scope of the computed rows by pointing the
                ' scope filter at t.LinkedRecordID.
                lWhere += " WHERE 1=1 " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "t.LinkedRecordID")

            Else
                ' Jet form of the same comparison: IIF(ISNULL(x), default, x) takes the place of
                ' SQL Server's ISNULL(x, default).
                lWhere += " AND  IIF(ISNULL(t.ClassID),'00000000-0000-0000-0000-000000000000',t.ClassID) =  IIF(ISNULL(d.ClassID),'00000000-0000-0000-0000-000000000000',d.ClassID) "
                lWhere += " AND  t.TransactionDate = d.TransactionDate "
                lWhere += " AND  IIF(ISNULL(t.DebitAccountID),'',t.DebitAccountID) =  IIF(ISNULL(d.DebitAccountID),'',d.DebitAccountID) "
                lWhere += " AND  IIF(ISNULL(t.CreditAccountID),'',t.CreditAccountID) =  IIF(ISNULL(d.CreditAccountID),'',d.CreditAccountID) "
                lWhere += " AND  IIF(ISNULL(t.DebitAmount),0,t.DebitAmount) =  IIF(ISNULL(d.DebitAmount),0,d.DebitAmount) "
                lWhere += " AND  IIF(ISNULL(t.CreditAmount),0,t.CreditAmount) =  IIF(ISNULL(d.CreditAmount),0,d.CreditAmount) "
                lWhere += " WHERE 1=1 " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "t.LinkedRecordID")
            End If
            ' Main query. Derived table AA is a UNION ALL of the amount sources, with each row
            ' tagged by an EntryType and IsParent = 0, plus parent rows with IsParent = -1. The
            ' outer SELECT groups AA by transaction, account, class, EntryType and IsParent. For
            ' example, two time entries of 200 and 100 on the same income account and class become
            ' one credit row of 300. Its column aliases must match the names the copy loop reads
            ' from lDT.
            If gs_DataProvider.ToUpper() = "SQL" Then
                lQuery.Append(" SELECT ")

                ' Constant column. The copy loop gives each inserted row its own Guid.NewGuid and
                ' never reads this value.
                lQuery.Append("'00000000-0000-0000-0000-000000000000' AS TransactionDetailID, ")
                lQuery.Append("  AcTransactionID, ")
                ' EntryType is a grouping column, so MAX simply returns it. The aggregate form
                ' keeps the select list valid under GROUP BY.
                lQuery.Append("MAX(EntryType) AS [TransactionType],")

                ' IsParent is also a grouping column and needs no aggregate: -1 for the parent
                ' row, 0 for amount rows.
                lQuery.Append("(IsParent) AS ParentEntry,")

                ' When grouped rows carry different invoice dates, the latest one becomes
                ' TransactionDate.
                lQuery.Append(" AA.ClassID AS ClassID, MAX([InvoiceDate]) AS TransactionDate, ")

                ' Discount rows debit the fixed account '40199'. The parent row debits its
                ' AccountID, which is MAX(TT.ARAccountID), or cARAccount when that is null. Other
                ' rows match no CASE branch and get a null debit account.
                lQuery.Append(" Case EntryType")
                lQuery.Append(" WHEN " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " THEN  '40199' ELSE")
                lQuery.Append(" CASE WHEN MAX(IsParent) =-1 THEN ISNull(AccountID,'" & cARAccount & "') END  ")
                lQuery.Append(" End")
                lQuery.Append(" AS DebitAccountID,")
                ' Discount and parent rows have no credit side. All remaining rows credit the
                ' account they were gathered under.
                lQuery.Append("                 Case ")
                lQuery.Append(" WHEN EntryType= " & CInt(Types.AR_ACTIVITY_DISCOUNT) & "  OR   MAX(IsParent) =-1  THEN  null ELSE")
                lQuery.Append(" AccountID END")
                lQuery.Append(" AS CreditAccountID,")
                ' A debit amount exists only for discount and parent rows, and it is the group's
                ' summed Amount.
                lQuery.Append("     Case EntryType")
                lQuery.Append(" WHEN  " & CInt(Types.AR_ACTIVITY_DISCOUNT) & "  THEN SUM(Amount)")
                lQuery.Append(" ELSE ")
                lQuery.Append(" CASE WHEN MAX(IsParent) =-1 THEN SUM(Amount) END ")
                lQuery.Append(" END AS DebitAmount,")
                ' Remaining rows put their summed Amount on the credit side, but only when
                ' AccountID is not null. A row with null AccountID therefore has neither amount
                ' and is removed by the final DELETE.
                lQuery.Append("     Case ")
                lQuery.Append(" WHEN  EntryType= " & CInt(Types.AR_ACTIVITY_DISCOUNT) & "  OR   MAX(IsParent) =-1  THEN null")
                lQuery.Append(" ELSE ")
                lQuery.Append(" CASE WHEN NOT AccountID IS NULL THEN SUM(Amount) END ")
                lQuery.Append(" END AS CreditAmount, ")
                ' Concatenates the debit-side and credit-side account texts, with nulls turned
                ' into ''. The result is '40199' for a discount row, AccountID when it is not
                ' null, and cARAccount otherwise.
                lQuery.Append("ISNULL(CASE EntryType WHEN  " & CInt(Types.AR_ACTIVITY_DISCOUNT) & "  THEN  '40199' ELSE CASE WHEN AccountID IS NULL THEN '" & cARAccount & "' END  END,'') + ISNULL(CASE EntryType")
                lQuery.Append(" WHEN  " & CInt(Types.AR_ACTIVITY_DISCOUNT) & "  THEN  null ELSE AccountID END,'') AS ThisAccount,")
                ' Server time of the rebuild, copied into LastUpdated for each row.
                lQuery.Append(" GETDATE() AS LastUpdated ")

                lQuery.Append("             FROM ")
                ' Every branch of this UNION ALL must list the same seven columns in the same
                ' order, because UNION matches columns by position and takes their names from the
                ' first branch: AcTransactionID, AccountID, Amount, InvoiceDate, EntryType,
                ' IsParent, ClassID.
                lQuery.Append("(")

                ' Time entries of invoices with TransactionManInv = 0. A blank or null
                ' IncomeAccountID falls back to cDefaultIncomeAccount. Amount is TEBillRate ×
                ' TEHours × WUD × TEBill × -1, rounded to two decimals. Example: rate 100, hours
                ' 2.5, WUD 1 and TEBill -1 give 100 × 2.5 × 1 × -1 × -1 = 250. Entries with TEBill
                ' = 0 and drafts (IsDraft = -1) are left out.
                lQuery.Append(" SELECT  TimeEntry.TransactionID AS AcTransactionID,  (CASE WHEN (TimeEntry.IncomeAccountID IS NULL OR TimeEntry.IncomeAccountID = '') " & _
                                " THEN   '" & cDefaultIncomeAccount & "'  ELSE TimeEntry.IncomeAccountID END) AS AccountID," & _
                                " ROUND((TEBillRate*TEHours*WUD*TEBill*-1),2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "  AS EntryType, 0 AS IsParent,TimeEntry.ClassID   " & _
                                " FROM TimeEntry    " & _
                                " INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID " & _
                                " WHERE (TimeEntry.TEBill <> 0) AND (TransactionManInv = 0)  AND (TimeEntry.TransactionID IS NOT NULL) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)   " & _
                                lTransactionIDCondition)
                ' UNION ALL, not UNION, so two identical amount rows both survive. Plain UNION
                ' would collapse them into one and lose money in the later SUM.
                lQuery.Append("             UNION ALL")
                ' Expense rows: the charged amount is divided by one plus the three tax
                ' percentages, then multiplied by ELBillable and -1, and rounded. Example:
                ' ElchgAmt 115 with taxes 10, 5 and 0 gives 115 / 1.15 = 100, and with ELBillable
                ' -1 the result is 100.
                lQuery.Append(" SELECT  ExpenseLog.TransactionID AS AcTransactionID,   " & _
                                " (CASE WHEN (ExpenseLog.IncomeAccountID IS NULL OR ExpenseLog.IncomeAccountID = '') " & _
                                " THEN   '" & cDefaultIncomeAccount & "' ELSE ExpenseLog.IncomeAccountID END) AS AccountID,   " & _
                                " Round((ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*ELBillable*-1,2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType ,0,ExpenseLog.ClassID " & _
                                " FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID = TransactionTable.TransactionID " & _
                                " WHERE (ExpenseLog.ELBillable <> 0) AND (ExpenseLog.TransactionID IS NOT NULL) AND (TransactionManInv = 0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)  " & _
                                 lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Transactions with no time entries at all (the LEFT JOIN finds no match, so
                ' TimeEntry.TransactionID is null) and no PayID. Their amount is ServiceAmt minus
                ' FixedFee, with nulls as 0. FixedFee gets its own AR_ACTIVITY_FIXED_FEE row
                ' below, so it is not credited twice.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,    " & _
                                  " (ISNULL(ServiceAmt,0)-ISNULL(FixedFee,0)) AS Amount,      InvoiceDate," & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & " AS EntryType,0,TransactionTable.ClassID  " & _
                                " FROM (TransactionTable LEFT JOIN TimeEntry " & _
                                "    ON TransactionTable.TransactionID = TimeEntry.TransactionID)    ")
                ' lTransactionIDCondition is repeated inside each OR group. Written once after the
                ' OR, it would bind only to the second group and leave the first unscoped.
                lQuery.Append(" WHERE ((TimeEntry.TransactionID IS NULL)  AND (TransactionTable.PayID IS NULL) " & lTransactionIDCondition & "  AND (TransactionManInv = 0)  " & _
                                "  AND (isnull(ServiceAmt,0)<>0 OR isnull(ExpAmt,0)<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)  " & _
                                " AND (ISNULL(ServiceAmt,0)-ISNULL(FixedFee,0)) <> 0   ) ")
                ' The second group admits a transaction whose ServiceAmt, ExpAmt and ServiceAmt -
                ' FixedFee are all 0. Such a transaction still yields a zero-amount row and,
                ' through the same test in SS, a parent row.
                lQuery.Append(" OR ")
                lQuery.Append(" ((TimeEntry.TransactionID IS NULL)  AND (TransactionTable.PayID IS NULL) " & lTransactionIDCondition & "  AND (TransactionManInv = 0)  " & _
                                "  AND (isnull(ServiceAmt,0)=0) AND isnull(ExpAmt,0)=0  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)  " & _
                                " AND (ISNULL(ServiceAmt,0)-ISNULL(FixedFee,0)) = 0 )   ")

                lQuery.Append(" UNION ALL")
                ' Transactions with no expense log rows: a non-zero ExpAmt becomes one
                ' AR_ACTIVITY_EXPENSE_FROM_ITEMS row.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,    " & _
                                  " ISNULL(ExpAmt,0) AS Amount,      InvoiceDate, " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & "   AS EntryType, 0,TransactionTable.ClassID  " & _
                                  " FROM (TransactionTable LEFT JOIN ExpenseLog    " & _
                                  " ON TransactionTable.TransactionID = ExpenseLog.TransactionID)   " & _
                                  " WHERE (ExpenseLog.TransactionID IS NULL)  AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                  "  AND isnull(ExpAmt,0)<>0  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)         " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Covers transactions that have time entries with TEBillStatus 'P'
                ' (TransactionCount > 0) whose TEBill sums to 0. These get their whole ServiceAmt
                ' as one row. The inner GROUP BY gives one row per transaction, so the join cannot
                ' duplicate the amount. The NOT ... IS NULL test makes the LEFT JOIN behave as an
                ' inner join.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,  " & _
                                  "(ISNULL(ServiceAmt,0))  AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType,0,TransactionTable.ClassID    " & _
                                  " FROM   (  TransactionTable   LEFT JOIN   " & _
                                  "	(	  " & _
                                  "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(TEBill) as TEBillx 	  " & _
                                  "	FROM TimeEntry 	  " & _
                                  "	WHERE " & _
                                  "	NOT TransactionID IS NULL AND TEBillStatus='P'  " & _
                                  "	GROUP BY TransactionID 	  " & _
                                  "	) TimeEntry   ON TransactionTable.TransactionID = TimeEntry.TransactionID  )    " & _
                                  " WHERE (NOT TimeEntry.TransactionID IS NULL)  AND TimeEntry.TEBillx=0 AND TimeEntry.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                  "AND (isnull(ServiceAmt,0)<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Same rule for expenses: rows with ELBilled 'P' exist but ELBillable sums to 0,
                ' so the whole ExpAmt becomes one row.
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID, " & _
                                 "    (ISNULL(ExpAmt,0))  AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType, 0,TransactionTable.ClassID    " & _
                                 " FROM   (  TransactionTable   LEFT JOIN   " & _
                                  "	(	  " & _
                                  "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(ELBillable) as TEBillx 	  " & _
                                  "	FROM ExpenseLog 	  " & _
                                  "	WHERE " & _
                                  "	NOT TransactionID IS NULL AND ELBilled='P'  " & _
                                  "	GROUP BY TransactionID 	  " & _
                                  "	) ExpenseLog   ON TransactionTable.TransactionID = ExpenseLog.TransactionID  )    " & _
                                  " WHERE (NOT ExpenseLog.TransactionID IS NULL)  AND ExpenseLog.TEBillx=0 AND ExpenseLog.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                  "AND (isnull(ExpAmt,0)<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)        " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Manual invoices (TransactionManInv <> 0), taking rows with ManInvItemType 1, or
                ' no type and ExpFlag 0. A non-zero PercentComplete scales the amount: 1000 at 25
                ' gives 250, while null or 0 keeps 1000. Rows whose rounded amount is 0 are
                ' dropped. The missing AccountID alias is harmless, since column names come from
                ' the first branch.
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID,   (CASE WHEN (ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '') " & _
                                  " THEN    '" & cDefaultIncomeAccount & "' ELSE ManInvDetail.IncomeAccountID END)  ,    " & _
                                  "  Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType,0,ManInvDetail.ClassID " & _
                                  " FROM ManInvDetail INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID  " & _
                                  " WHERE (ManInvDetail.ManInvItemType = 1 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=0)) AND (TransactionManInv <> 0)  " & _
                                  "AND (Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) <> 0) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)        " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Manual invoice rows with ManInvItemType 0, or no type and ExpFlag 1. They use
                ' the same scaling, zero filter and EntryType as the branch above.
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID, " & _
                                 "(CASE WHEN (ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '') " & _
                                 "     THEN '" & cDefaultIncomeAccount & "' ELSE ManInvDetail.IncomeAccountID END) AS AccountID,  " & _
                                 "      Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType, 0,ManInvDetail.ClassID  " & _
                                 "  FROM ManInvDetail  INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID  " & _
                                 " WHERE (ManInvDetail.ManInvItemType = 0 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=1)) AND (TransactionManInv <> 0)  AND (Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) <> 0) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)        " & lTransactionIDCondition)
                lQuery.Append(" UNION ALL")
                ' Invoice discount as a positive amount, which the outer CASE turns into a debit
                ' to '40199'. This branch and the tax, misc and fixed-fee branches read
                ' TransactionTable alone and test neither PayID nor TransactionManInv.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,  '40199' As AccountID,   " & _
                                 " (CASE WHEN TransactionInvDiscount IS NOT  NULL THEN TransactionInvDiscount ELSE 0 END) AS Amount,   " & _
                                 "InvoiceDate,  " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " AS EntryType,0,TransactionTable.ClassID  FROM TransactionTable " & _
                                 " WHERE (TransactionInvDiscount IS NOT NULL AND TransactionInvDiscount<>0) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Non-zero ServiceTaxAmt is credited to cServiceTax.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,  '" & cServiceTax & "' As AccountID,   " & _
                                "isnull(ServiceTaxAmt,0) AS Amount,   InvoiceDate,  " & CInt(Types.AR_ACTIVITY_SERVICE_TAX) & " AS EntryType,0,TransactionTable.ClassID  FROM TransactionTable " & _
                                " WHERE ISNULL(ServiceTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Non-zero ExpTaxAmt is credited to cExpenseTax.
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID,   '" & cExpenseTax & "'  As AccountID,    " & _
                                "isnull(ExpTaxAmt,0) AS Amount,   InvoiceDate,  " & CInt(Types.AR_ACTIVITY_EXPENSE_TAX) & " AS EntryType,0,TransactionTable.ClassID  FROM TransactionTable " & _
                                " WHERE ISNULL(ExpTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Non-zero TransactionManInvMiscAmt is credited to the transaction's
                ' IncomeAccountID, or to cDefaultIncomeAccount when that is null.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID, '" & cDefaultIncomeAccount & "') " & _
                            "As AccountID,   (CASE WHEN TransactionManInvMiscAmt IS NOT  NULL THEN TransactionManInvMiscAmt ELSE 0 END) AS " & _
                            "Amount,  InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType, 0,TransactionTable.ClassID   " & _
                             " FROM TransactionTable  WHERE (TransactionManInvMiscAmt IS NOT NULL AND TransactionManInvMiscAmt<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)        " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Fixed fee as its own AR_ACTIVITY_FIXED_FEE row. It is the same amount that the
                ' item branch above subtracts from ServiceAmt.
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,   ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeAccount & "') As AccountID,   " & _
                    "(CASE WHEN FixedFee IS NOT  NULL THEN FixedFee ELSE 0 END) AS Amount,  InvoiceDate,  " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & "   AS EntryType,0,TransactionTable.ClassID    FROM TransactionTable  " & _
                     "WHERE (FixedFee IS NOT NULL AND FixedFee<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Non-zero MainServiceTaxAmt is credited to cMainServiceTax with type
                ' AR_ACTIVITY_GST_SERVICE_TAX.
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID,   '" & cMainServiceTax & "' As AccountID,  " & _
                    "ISNULL(mainservicetaxamt,0) AS Amount, InvoiceDate,  " & CInt(Types.AR_ACTIVITY_GST_SERVICE_TAX) & " AS EntryType," & _
                     "   0,TransactionTable.ClassID  FROM TransactionTable  WHERE ISNULL(MainServiceTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & _
                     lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                ' Non-zero MainExpenseTaxAmt is credited to cMainExpenseTax with type
                ' AR_ACTIVITY_GST_EXPENSE_TAX.
                lQuery.Append(" SELECT  TransactionTable.TransactionID AS AcTransactionID,    '" & cMainExpenseTax & "' As AccountID,  " & _
                    "isnull(mainexpensetaxamt, 0) AS Amount,   InvoiceDate,  " & CInt(Types.AR_ACTIVITY_GST_EXPENSE_TAX) & " AS EntryType,  " & _
                    "0,TransactionTable.ClassID  FROM TransactionTable  WHERE ISNULL(MainExpenseTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                '--Insert the Parent Row ----
                lQuery.Append("  SELECT AcTransactionID, MAX(TT.ARAccountID),")
                ' The parent amount comes from the transaction's stored totals, not from the
                ' amount rows: TransactionInvBillAmt + TransactionPayAmtApplied +
                ' InvRetainerAmtApplied, with nulls as 0. Example: 1000 + 0 + 200 = 1200. MAX only
                ' satisfies GROUP BY. Any gap between this debit and the credited rows is closed
                ' later by the balancing row.
                lQuery.Append(" ( ISNULL(MAX(TT.TransactionInvBillAmt), 0) + ISNULL(MAX(TT.TransactionPayAmtApplied), 0)  + ISNULL(MAX(TT.InvRetainerAmtApplied), 0) ),")
                ' The parent row gets AR_ACTIVITY_TIME as its type, IsParent -1 and the
                ' transaction's own ClassID. Its date is the latest InvoiceDate among the
                ' transaction's SS rows.
                lQuery.Append(" MAX(SS.InvoiceDate), " & CInt(Types.AR_ACTIVITY_TIME) & ",-1,TT.ClassID")
                lQuery.Append(" FROM")
                ' SS repeats the amount branches but with six columns, having no IsParent. It only
                ' decides which transactions get a parent row and which InvoiceDate that row
                ' carries. A transaction with no row in SS gets no parent row.
                lQuery.Append(" (")
                lQuery.Append(" SELECT  TimeEntry.TransactionID AS AcTransactionID , (CASE WHEN (TimeEntry.IncomeAccountID IS NULL OR TimeEntry.IncomeAccountID = '') " & _
                                   " THEN '" & cDefaultIncomeAccount & "'  ELSE TimeEntry.IncomeAccountID END) AS AccountID,   ")
                lQuery.Append(" ROUND((TEBillRate*TEHours*WUD*TEBill*-1),2) AS Amount, InvoiceDate," & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType ,TransactionTable.ClassID  " & _
                                 " FROM TimeEntry " & _
                                 " INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID " & _
                                   " WHERE (TimeEntry.TEBill <> 0) AND (TransactionManInv = 0)  AND (TimeEntry.TransactionID IS NOT NULL) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)    " & lTransactionIDCondition)
                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT  ExpenseLog.TransactionID AS AcTransactionID,  (CASE WHEN (ExpenseLog.IncomeAccountID IS NULL OR ExpenseLog.IncomeAccountID = '')  " & _
                                 "    THEN '" & cDefaultIncomeAccount & "'  ELSE ExpenseLog.IncomeAccountID END) AS AccountID,   " & _
                                 "  Round((ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*ELBillable*-1,2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType,  TransactionTable.ClassID  " & _
                                 " FROM ExpenseLog INNER JOIN  TransactionTable ON ExpenseLog.TransactionID = TransactionTable.TransactionID " & _
                                 " WHERE (ExpenseLog.ELBillable <> 0) AND (ExpenseLog.TransactionID IS NOT NULL) AND (TransactionManInv = 0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)      " & lTransactionIDCondition)
                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT  TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,   " & _
                                  " (ISNULL(ServiceAmt,0)-ISNULL(FixedFee,0)) AS Amount,      InvoiceDate," & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & " AS EntryType, TransactionTable.ClassID  " & _
                                 " FROM TransactionTable LEFT JOIN TimeEntry " & _
                                 "    ON TransactionTable.TransactionID = TimeEntry.TransactionID    ")
                lQuery.Append(" WHERE ((TimeEntry.TransactionID Is NULL) " & lTransactionIDCondition & " And (TransactionTable.PayID Is NULL) " & _
                                 "And (TransactionManInv = 0) And (isnull(ServiceAmt, 0) <> 0 Or isnull(ExpAmt, 0) <> 0) And " & _
                                 "(ISNULL(TransactionTable.IsDraft, 0) <> -1) And (ISNULL(ServiceAmt, 0) - ISNULL(FixedFee, 0)) <> 0)")
                lQuery.Append(" OR ")
                lQuery.Append(" ((TimeEntry.TransactionID IS NULL)  " & lTransactionIDCondition & " AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                  "  AND (isnull(ServiceAmt,0)=0) AND isnull(ExpAmt,0)=0  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)  " & _
                                  " AND (ISNULL(ServiceAmt,0)-ISNULL(FixedFee,0)) = 0 )   ")
                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,    " & _
                                     " ISNULL(ExpAmt,0) AS Amount,      InvoiceDate, " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & "   AS EntryType, TransactionTable.ClassID  " & _
                                   " FROM (TransactionTable LEFT JOIN ExpenseLog    " & _
                                   " ON TransactionTable.TransactionID = ExpenseLog.TransactionID)   " & _
                                   " WHERE (ExpenseLog.TransactionID IS NULL)  AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                   "  AND isnull(ExpAmt,0)<>0  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)       " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,  " & _
                                    "    (ISNULL(ServiceAmt,0))  AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType,TransactionTable.ClassID    " & _
                                  " FROM   (  TransactionTable   LEFT JOIN   " & _
                                  "	(	  " & _
                                  "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(TEBill) as TEBillx 	  " & _
                                  "	FROM TimeEntry 	  " & _
                                  "	WHERE " & _
                                  "	NOT TransactionID IS NULL AND TEBillStatus='P'  " & _
                                  "	GROUP BY TransactionID 	  " & _
                                  "	) TimeEntry   ON TransactionTable.TransactionID = TimeEntry.TransactionID  )    " & _
                                  " WHERE (NOT TimeEntry.TransactionID IS NULL)  AND TimeEntry.TEBillx=0 AND TimeEntry.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                  "AND (isnull(ServiceAmt,0)<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID, ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeWithOutItemsAccount & "') As AccountID,   " & _
                                    " (ISNULL(ExpAmt,0))  AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType, TransactionTable.ClassID    " & _
                                  " FROM   (  TransactionTable   LEFT JOIN   " & _
                                  "	(	  " & _
                                  "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(ELBillable) as TEBillx 	  " & _
                                  "	FROM ExpenseLog 	  " & _
                                  "	WHERE " & _
                                  "	NOT TransactionID IS NULL AND ELBilled='P'  " & _
                                  "	GROUP BY TransactionID 	  " & _
                                  "	) ExpenseLog   ON TransactionTable.TransactionID = ExpenseLog.TransactionID  )    " & _
                                  " WHERE (NOT ExpenseLog.TransactionID IS NULL)  AND ExpenseLog.TEBillx=0 AND ExpenseLog.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                                  "AND (isnull(ExpAmt,0)<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)      " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,   (CASE WHEN (ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '') " & _
                                 " THEN '" & cDefaultIncomeAccount & "' ELSE ManInvDetail.IncomeAccountID END) AS AccountID, " & _
                                 " Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType,TransactionTable.ClassID " & _
                                " FROM ManInvDetail  INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID  " & _
                                " WHERE (ManInvDetail.ManInvItemType = 1 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=0)) AND (TransactionManInv <> 0) " & _
                                " AND (Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) <> 0) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)      " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID,  (CASE WHEN (ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '') " & _
                                 " THEN '" & cDefaultIncomeAccount & "'  ELSE ManInvDetail.IncomeAccountID END) AS AccountID,   " & _
                                 " Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType, TransactionTable.ClassID   " & _
                                 " FROM ManInvDetail   INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID  " & _
                                 " WHERE (ManInvDetail.ManInvItemType = 0 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=1)) AND (TransactionManInv <> 0) " & _
                                 " AND (Round(ManInvDetailAmt * (CASE WHEN (isnull(ManInvDetail.PercentComplete,0)<>0) THEN (ManInvDetail.PercentComplete/100) ELSE 1 END),2) <> 0) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)      " & lTransactionIDCondition)
                lQuery.Append(" UNION ALL")
                ' In SS the discount is negated. The parent SELECT reads only AcTransactionID and
                ' InvoiceDate from SS, so the sign affects no output value.
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID ,  '40199' As AccountID,    " & _
                    "(CASE WHEN TransactionInvDiscount IS NOT  NULL THEN -TransactionInvDiscount ELSE 0 END) AS Amount,   " & _
                    "InvoiceDate, " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " AS EntryType,ClassID  FROM TransactionTable  " & _
                    "WHERE (TransactionInvDiscount IS NOT NULL AND TransactionInvDiscount<>0) AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,    '" & cServiceTax & "' As AccountID, isnull(ServiceTaxAmt,0) AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_SERVICE_TAX) & " AS EntryType, ClassID  FROM TransactionTable  WHERE ISNULL(ServiceTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT  TransactionTable.TransactionID AS AcTransactionID,  '" & cExpenseTax & "' As AccountID,   isnull(ExpTaxAmt,0) AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_EXPENSE_TAX) & " AS EntryType,  ClassID  FROM TransactionTable  WHERE ISNULL(ExpTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID ,  ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeAccount & "') As AccountID,   " & _
                        "(CASE WHEN TransactionManInvMiscAmt IS NOT  NULL THEN TransactionManInvMiscAmt ELSE 0 END) AS Amount,  " & _
                        "InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & "   AS EntryType, ClassID     FROM TransactionTable  WHERE (TransactionManInvMiscAmt IS NOT NULL AND TransactionManInvMiscAmt<>0)  " & _
                        "AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)      " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT    TransactionTable.TransactionID AS AcTransactionID ,  ISNULL(TransactionTable.IncomeAccountID,'" & cDefaultIncomeAccount & "') As AccountID,  " & _
                        "(CASE WHEN FixedFee IS NOT  NULL THEN FixedFee ELSE 0 END) AS Amount,  InvoiceDate,  " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & "   AS EntryType, ClassID     FROM TransactionTable  " & _
                        "WHERE (FixedFee IS NOT NULL AND FixedFee<>0)  AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)


                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,   '" & cMainServiceTax & "' As AccountID,   ISNULL(mainservicetaxamt,0) AS Amount, InvoiceDate,   " & CInt(Types.AR_ACTIVITY_GST_SERVICE_TAX) & " AS EntryType,ClassID  FROM TransactionTable  WHERE ISNULL(MainServiceTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)

                lQuery.Append(" UNION ALL")
                lQuery.Append(" SELECT   TransactionTable.TransactionID AS AcTransactionID,   '" & cMainExpenseTax & "' As AccountID,    isnull(mainexpensetaxamt, 0) AS Amount,   InvoiceDate,   " & CInt(Types.AR_ACTIVITY_GST_EXPENSE_TAX) & " AS EntryType,ClassID  FROM TransactionTable  WHERE ISNULL(MainExpenseTaxAmt,0)<>0 AND (ISNULL(TransactionTable.IsDraft, 0)<>-1)     " & lTransactionIDCondition)

                ' Grouping by AcTransactionID and TT.ClassID collapses all SS rows of a
                ' transaction into one parent row.
                lQuery.Append(" ) SS INNER JOIN TransactionTable TT ON SS.AcTransactionID=TT.TransactionID Group By AcTransactionID,TT.ClassID ")
                lQuery.Append(" ) AA")
                ' IsParent is part of the grouping key, so a parent row never merges with an
                ' amount row that happens to share its account.
                lQuery.Append(" Group By AA.AcTransactionID, AA.AccountID,AA.ClassID, EntryType,IsParent")
            Else
                ' Jet version of the same query. Jet has no CASE and no two-argument ISNULL, so
                ' SWITCH and IIF(ISNULL(...)) replace them, and FORMAT(..., "0.00") takes the
                ' place of ROUND for computed amounts. Column names and positions match the SQL
                ' Server branch.
                lQuery.Append(" SELECT   '00000000-0000-0000-0000-000000000000' AS TransactionDetailID,")
                lQuery.Append("  AcTransactionID,  ")
                'LinkedRecordID ,
                lQuery.Append("  NULL AS [MasterRecordID], ")

                lQuery.Append("  MAX(EntryType) AS [TransactionType], ")

                'parentEntry
                lQuery.Append("  (IsParent) AS ParentEntry, ")

                lQuery.Append("  AA.ClassID AS ClassID, MAX([InvoiceDate]) AS TransactionDate,  ")
                'debitaccountID ,
                lQuery.Append("  SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & ", '40199' ,MAX(IsParent) =-1,  ")
                lQuery.Append("  	IIF( ISNULL(AccountID),'" & cARAccount & "',AccountID)) ")
                lQuery.Append("  AS DebitAccountID, ")
                'creditaccountID ,
                lQuery.Append("  SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " OR   MAX(IsParent) =-1, null ,True,  ")
                lQuery.Append("  AccountID) ")
                lQuery.Append("  AS CreditAccountID, ")
                'debitAmount ,
                lQuery.Append("  SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & ", SUM(Amount) ")
                lQuery.Append("  ,MAX(IsParent) =-1,   ")
                lQuery.Append("  	 SUM(Amount)) AS DebitAmount, ")
                'creditamount ,
                lQuery.Append("  IIF(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " OR   MAX(IsParent) =-1, null ")
                lQuery.Append("  ,   ")
                lQuery.Append("  	IIF( ISNULL(AccountID), NULL,SUM(Amount))) AS CreditAmount,  ")

                ' Same ThisAccount rule as the SQL Server branch. Each SWITCH result is tested for
                ' null and replaced by '' before the + concatenation, because + with a null
                ' operand yields null in Jet.
                lQuery.Append("  IIF(ISNULL(SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & ", '40199' ,True,  ")
                lQuery.Append("  	IIF(  ISNULL(AccountID), '" & cARAccount & "', NULL))),'',SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & ", '40199' ,True,  ")
                lQuery.Append("  	IIF( ISNULL(AccountID), '" & cARAccount & "', NULL)))+IIF(ISNULL(SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & ", null ,True,  ")
                lQuery.Append("  AccountID)),'',SWITCH(EntryType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & ", null ,True,  ")
                lQuery.Append("  AccountID)) AS ThisAccount, ")

                ' Now() is Jet's counterpart of GETDATE().
                lQuery.Append("  Now() AS LastUpdated  ")
                lQuery.Append("  FROM  ")
                lQuery.Append("  ( ")
                ' A null product is replaced by 0 before FORMAT renders the amount with two
                ' decimals.
                lQuery.Append("  SELECT  TimeEntry.TransactionID AS AcTransactionID,IIF((TimeEntry.IncomeAccountID IS NULL OR TimeEntry.IncomeAccountID = '') , " & _
                                    "  '" & cDefaultIncomeAccount & "', TimeEntry.IncomeAccountID) AS AccountID,  " & _
                                    " FORMAT(IIF(ISNULL((TEBillRate*TEHours*WUD*TEBill*-1)),0,(TEBillRate*TEHours*WUD*TEBill*-1)),""0.00"") AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType, 0 AS IsParent,TimeEntry.ClassID  " & _
                                    " FROM TimeEntry" & _
                                    " INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID " & _
                                    " WHERE (TimeEntry.TEBill <> 0) AND (TransactionManInv = 0)  AND (TimeEntry.TransactionID IS NOT NULL) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL       ")

                lQuery.Append("  SELECT  ExpenseLog.TransactionID AS AcTransactionID,IIF((ExpenseLog.IncomeAccountID IS NULL OR ExpenseLog.IncomeAccountID = '') , " & _
                       "  '" & cDefaultIncomeAccount & "',  ExpenseLog.IncomeAccountID) AS AccountID,  " & _
                       " FORMAT(IIF(ISNULL((ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*ELBillable*-1),0,((ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*ELBillable*-1)),""0.00"") AS Amount, " & _
                       " InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType,  0,ExpenseLog.ClassID  " & _
                       " FROM ExpenseLog  " & _
                       " INNER JOIN TransactionTable ON ExpenseLog.TransactionID = TransactionTable.TransactionID " & _
                       " WHERE (ExpenseLog.ELBillable <> 0) AND (ExpenseLog.TransactionID IS NOT NULL) AND (TransactionManInv = 0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL           ")

                ' Same no-time-entry item rule as the SQL Server branch. A null
                ' TransactionTable.IncomeAccountID falls back to cDefaultIncomeWithOutItemsAccount
                ' through IIF.
                lQuery.Append("  SELECT   TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID, (IIF(ISNULL(ServiceAmt),0,ServiceAmt)-IIF(ISNULL(FixedFee),0,FixedFee)) AS Amount,      InvoiceDate, " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & " AS EntryType, 0,TransactionTable.ClassID  " & _
                       " FROM (TransactionTable LEFT JOIN TimeEntry " & _
                       "    ON TransactionTable.TransactionID = TimeEntry.TransactionID)     ")
                lQuery.Append("  WHERE  ")
                lQuery.Append("  ((TimeEntry.TransactionID IS NULL) " & lTransactionIDCondition & "  AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0) " & _
                       "   AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)<>0 OR IIF(ISNULL(ExpAmt),0,ExpAmt)<>0) " & _
                       " AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1) " & _
                       "  AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)-IIF(ISNULL(FixedFee),0,FixedFee)) <> 0   )  ")
                lQuery.Append("  OR  ")
                lQuery.Append("  ((TimeEntry.TransactionID IS NULL)  " & lTransactionIDCondition & "   AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0) " & _
                       "   AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)=0) AND IIF(ISNULL(ExpAmt),0,ExpAmt)=0  " & _
                       "AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)  " & _
                       " AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)-IIF(ISNULL(FixedFee),0,FixedFee)) = 0 )    ")

                lQuery.Append("  UNION ALL           ")
                lQuery.Append("  SELECT  TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,   " & _
                       "IIF(ISNULL(ExpAmt),0,ExpAmt) AS Amount,      InvoiceDate, " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & " AS EntryType,  " & _
                       "0,TransactionTable.ClassID   FROM (TransactionTable LEFT JOIN ExpenseLog     " & _
                       "ON TransactionTable.TransactionID = ExpenseLog.TransactionID)    WHERE (ExpenseLog.TransactionID IS NULL) " & _
                       " AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)    AND IIF(ISNULL(ExpAmt),0,ExpAmt)<>0  " & _
                       "AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)        " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL           ")
                lQuery.Append("  SELECT   TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,  " & _
                       "(IIF(ISNULL(ServiceAmt),0,ServiceAmt))  AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType, 0,TransactionTable.ClassID     FROM   (  " & _
                       "TransactionTable   LEFT JOIN   " & _
                       "	(	  " & _
                       "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(TEBill) as TEBillx 	  " & _
                       "	FROM TimeEntry 	  " & _
                       "	WHERE " & _
                       "	NOT TransactionID IS NULL AND TEBillStatus='P'  " & _
                       "	GROUP BY TransactionID 	  " & _
                       "	) TimeEntry   ON TransactionTable.TransactionID = TimeEntry.TransactionID  )    " & _
                       " WHERE (NOT TimeEntry.TransactionID IS NULL)  AND TimeEntry.TEBillx=0 AND TimeEntry.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                       "AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL           ")
                lQuery.Append("  SELECT   TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,   " & _
                       "(IIF(ISNULL(ExpAmt),0,ExpAmt))  AS Amount,   InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType,  0,TransactionTable.ClassID    " & _
                       " FROM   (  TransactionTable   LEFT JOIN   " & _
                       "	(	  " & _
                       "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(ELBillable) as TEBillx 	  " & _
                       "	FROM ExpenseLog 	  " & _
                       "	WHERE " & _
                       "	NOT TransactionID IS NULL AND ELBilled='P'  " & _
                       "	GROUP BY TransactionID 	  " & _
                       "	) ExpenseLog   ON TransactionTable.TransactionID = ExpenseLog.TransactionID  )    " & _
                       " WHERE (NOT ExpenseLog.TransactionID IS NULL)  AND ExpenseLog.TEBillx=0 AND ExpenseLog.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                       "AND (IIF(ISNULL(ExpAmt),0,ExpAmt)<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL       ")
                ' The Amount is produced with FORMAT, but the WHERE test uses Round(...,2), so a
                ' row is kept only when its rounded amount is non-zero.
                lQuery.Append("  SELECT    TransactionTable.TransactionID AS AcTransactionID,  " & _
                       "(IIF((ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '') , " & _
                       "    '" & cDefaultIncomeAccount & "', ManInvDetail.IncomeAccountID)) AS AccountID,  " & _
                       "FORMAT(IIF(ISNULL((ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),0,(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),""0.00"") AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType, 0,ManInvDetail.ClassID  " & _
                       "FROM ManInvDetail  INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID   " & _
                       "WHERE (ManInvDetail.ManInvItemType = 1 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=0)) AND (TransactionManInv <> 0) " & _
                       " AND (Round(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)),2) <> 0) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL       ")
                lQuery.Append("  SELECT   TransactionTable.TransactionID AS AcTransactionID,  " & _
                       "(IIF((ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '') , " & _
                       "  '" & cDefaultIncomeAccount & "',  ManInvDetail.IncomeAccountID)) AS AccountID,  " & _
                       "FORMAT(IIF(ISNULL((ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),0,(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),""0.00"") AS Amount, InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType, 0,ManInvDetail.ClassID    " & _
                       "FROM ManInvDetail  INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID   " & _
                       "WHERE (ManInvDetail.ManInvItemType = 0 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=1)) AND (TransactionManInv <> 0) " & _
                       " AND (Round(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)),2) <> 0) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL       ")

                lQuery.Append("  SELECT  TransactionTable.TransactionID AS AcTransactionID, '40199' As AccountID,  " & _
                       "(IIF(TransactionInvDiscount IS NOT  NULL, TransactionInvDiscount, 0)) AS Amount,   " & _
                       "InvoiceDate,  " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " AS EntryType, 0,TransactionTable.ClassID " & _
                       " FROM TransactionTable  WHERE (TransactionInvDiscount IS NOT NULL AND TransactionInvDiscount<>0) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL       ")
                lQuery.Append("  SELECT    TransactionTable.TransactionID AS AcTransactionID,  '" & cServiceTax & "' As AccountID,  " & _
                       "IIF(ISNULL(ServiceTaxAmt),0,ServiceTaxAmt) AS Amount,   InvoiceDate,  " & CInt(Types.AR_ACTIVITY_SERVICE_TAX) & " AS EntryType,  0,TransactionTable.ClassID  FROM TransactionTable  WHERE IIF(ISNULL(ServiceTaxAmt),0,ServiceTaxAmt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL       ")
                lQuery.Append("  SELECT    TransactionTable.TransactionID AS AcTransactionID,  '" & cExpenseTax & "' As AccountID,   IIF(ISNULL(ExpTaxAmt),0,ExpTaxAmt) AS Amount,   InvoiceDate,  " & CInt(Types.AR_ACTIVITY_EXPENSE_TAX) & " AS EntryType, 0,TransactionTable.ClassID  FROM TransactionTable  WHERE IIF(ISNULL(ExpTaxAmt),0,ExpTaxAmt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL        ")
                lQuery.Append("  SELECT    TransactionTable.TransactionID AS AcTransactionID,   IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeAccount & "',TransactionTable.IncomeAccountID) As AccountID,   " & _
                       "(IIF(TransactionManInvMiscAmt IS NOT  NULL, TransactionManInvMiscAmt, 0)) AS Amount,  InvoiceDate, " & CInt(Types.AR_ACTIVITY_TIME) & " AS EntryType, 0,TransactionTable.ClassID     " & _
                       "FROM TransactionTable  WHERE (TransactionManInvMiscAmt IS NOT NULL AND TransactionManInvMiscAmt<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL        ")
                lQuery.Append("  SELECT    TransactionTable.TransactionID AS AcTransactionID,  IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeAccount & "',TransactionTable.IncomeAccountID)  As AccountID,    " & _
                       "(IIF(FixedFee IS NOT  NULL, FixedFee, 0)) AS Amount,  InvoiceDate, " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & " AS EntryType, 0,TransactionTable.ClassID     " & _
                       "FROM TransactionTable  WHERE (FixedFee IS NOT NULL AND FixedFee<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  UNION ALL       ")

                lQuery.Append("  SELECT    TransactionTable.TransactionID AS AcTransactionID, '25100' As AccountID,  IIF(ISNULL(mainservicetaxamt),0,mainservicetaxamt) AS Amount, InvoiceDate,  " & CInt(Types.AR_ACTIVITY_GST_SERVICE_TAX) & " AS EntryType,    0,TransactionTable.ClassID  FROM TransactionTable  WHERE IIF(ISNULL(mainservicetaxamt),0,mainservicetaxamt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)


                lQuery.Append("  UNION ALL       ")
                lQuery.Append("  SELECT   TransactionTable.TransactionID AS AcTransactionID,  '25200' As AccountID,  IIF(ISNULL(mainexpensetaxamt), 0,mainexpensetaxamt) AS Amount,   InvoiceDate,  " & CInt(Types.AR_ACTIVITY_GST_EXPENSE_TAX) & " AS EntryType, 0,TransactionTable.ClassID  FROM TransactionTable  WHERE IIF(ISNULL(MainExpenseTaxAmt),0,MainExpenseTaxAmt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)

                lQuery.Append("  UNION ALL ")
                '--Insert the Parent Row ----
                lQuery.Append("  SELECT  AcTransactionID, MAX(TT.ARAccountID),( IIF(ISNULL(MAX(TT.TransactionInvBillAmt)), 0,MAX(TT.TransactionInvBillAmt)) + IIF(ISNULL(MAX(TT.TransactionPayAmtApplied)), 0,MAX(TT.TransactionPayAmtApplied))  + IIF(ISNULL(MAX(TT.InvRetainerAmtApplied)), 0,MAX(TT.InvRetainerAmtApplied)) ), ")
                lQuery.Append("  MAX(SS.InvoiceDate), " & CInt(Types.AR_ACTIVITY_TIME) & ",  -1,TT.ClassID ")
                lQuery.Append("  FROM ( ")

                ' These SS branches carry literal EntryType numbers instead of Types members. The
                ' parent SELECT reads no EntryType from SS, so those values never reach the
                ' result.
                lQuery.Append("  		SELECT TimeEntry.TransactionID AS AcTransactionID, (IIF((TimeEntry.IncomeAccountID IS NULL OR TimeEntry.IncomeAccountID = '') , '" & cDefaultIncomeAccount & "',TimeEntry.IncomeAccountID)) AS AccountID,  FORMAT(IIF(ISNULL(TEBillRate*TEHours*WUD*TEBill*-1),0,(TEBillRate*TEHours*WUD*TEBill*-1)),""0.00"") AS Amount, InvoiceDate,12 AS EntryType,TimeEntry.ClassID   FROM TimeEntry  INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID  WHERE (TimeEntry.TEBill <> 0) AND (TransactionManInv = 0)  AND (TimeEntry.TransactionID IS NOT NULL) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT  ExpenseLog.TransactionID AS AcTransactionID,  (IIF((ExpenseLog.IncomeAccountID IS NULL OR ExpenseLog.IncomeAccountID = '') ,   '" & cDefaultIncomeAccount & "', ExpenseLog.IncomeAccountID)) AS AccountID,FORMAT(IIF(ISNULL(((ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*ELBillable*-1)),0,((ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*ELBillable*-1)),""0.00"") AS Amount,  InvoiceDate,12 AS EntryType,ExpenseLog.ClassID FROM ExpenseLog  INNER JOIN TransactionTable ON ExpenseLog.TransactionID = TransactionTable.TransactionID  WHERE (ExpenseLog.ELBillable <> 0) AND (ExpenseLog.TransactionID IS NOT NULL) AND (TransactionManInv = 0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL           ")
                lQuery.Append("  		SELECT   TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,  (IIF(ISNULL(ServiceAmt),0,ServiceAmt)-IIF(ISNULL(FixedFee),0,FixedFee)) AS Amount,      InvoiceDate," & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & " AS EntryType,TransactionTable.ClassID" & _
                       " FROM (TransactionTable LEFT JOIN TimeEntry     ON TransactionTable.TransactionID = TimeEntry.TransactionID)     ")
                lQuery.Append("  		WHERE  ")
                lQuery.Append("  		((TimeEntry.TransactionID IS NULL) " & lTransactionIDCondition & "  AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)    AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)<>0 OR IIF(ISNULL(ExpAmt),0,ExpAmt)<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)   AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)-IIF(ISNULL(FixedFee),0,FixedFee)) <> 0   )  ")
                lQuery.Append("  		OR  ")
                lQuery.Append("  		((TimeEntry.TransactionID IS NULL) " & lTransactionIDCondition & " AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)    AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)=0) AND IIF(ISNULL(ExpAmt),0,ExpAmt)=0  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)   AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)-IIF(ISNULL(FixedFee),0,FixedFee)) = 0 )    ")
                lQuery.Append("  		UNION ALL           ")
                lQuery.Append("  		SELECT   TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,  IIF(ISNULL(ExpAmt),0,ExpAmt) AS Amount,      InvoiceDate," & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & " AS EntryType,TransactionTable.ClassID  FROM (TransactionTable LEFT JOIN ExpenseLog     ON TransactionTable.TransactionID = ExpenseLog.TransactionID)    WHERE (ExpenseLog.TransactionID IS NULL)  AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)    AND IIF(ISNULL(ExpAmt),0,ExpAmt)<>0  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)        " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL           ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,   (IIF(ISNULL(ServiceAmt),0,ServiceAmt))  AS Amount,   InvoiceDate, 12 AS EntryType,TransactionTable.ClassID FROM   (  TransactionTable   LEFT JOIN   " & _
                       "	(	  " & _
                       "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(TEBill) as TEBillx 	  " & _
                       "	FROM TimeEntry 	  " & _
                       "	WHERE " & _
                       "	NOT TransactionID IS NULL AND TEBillStatus='P'  " & _
                       "	GROUP BY TransactionID 	  " & _
                       "	) TimeEntry   ON TransactionTable.TransactionID = TimeEntry.TransactionID  )    " & _
                       " WHERE (NOT TimeEntry.TransactionID IS NULL)  AND TimeEntry.TEBillx=0 AND TimeEntry.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                       "AND (IIF(ISNULL(ServiceAmt),0,ServiceAmt)<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL           ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID, IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeWithOutItemsAccount & "',TransactionTable.IncomeAccountID) As AccountID,   (IIF(ISNULL(ExpAmt),0,ExpAmt))  AS Amount,   InvoiceDate,12 AS EntryType,TransactionTable.ClassID    FROM   (  TransactionTable   LEFT JOIN   " & _
                       "	(	  " & _
                       "	SELECT TransactionID, count(TransactionID) as TransactionCount, sum(ELBillable) as TEBillx 	  " & _
                       "	FROM ExpenseLog 	  " & _
                       "	WHERE " & _
                       "	NOT TransactionID IS NULL AND ELBilled='P'  " & _
                       "	GROUP BY TransactionID 	  " & _
                       "	) ExpenseLog   ON TransactionTable.TransactionID = ExpenseLog.TransactionID  )    " & _
                       " WHERE (NOT ExpenseLog.TransactionID IS NULL)  AND ExpenseLog.TEBillx=0 AND ExpenseLog.TransactionCount>0 AND (TransactionTable.PayID IS NULL)  AND (TransactionManInv = 0)  " & _
                       "AND (IIF(ISNULL(ExpAmt),0,ExpAmt)<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID,   (IIF((ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '')  , '" & cDefaultIncomeAccount & "', ManInvDetail.IncomeAccountID)) AS AccountID,  FORMAT(IIF(ISNULL((ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),0,(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),""0.00"") AS Amount, InvoiceDate,12 AS EntryType,ManInvDetail.ClassID FROM ManInvDetail INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID   WHERE (ManInvDetail.ManInvItemType = 1 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=0)) AND (TransactionManInv <> 0)  AND (Round(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)),2) <> 0) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID,  (IIF((ManInvDetail.IncomeAccountID IS NULL OR ManInvDetail.IncomeAccountID = '')     , '" & cDefaultIncomeAccount & "', ManInvDetail.IncomeAccountID)) AS AccountID,  FORMAT(IIF(ISNULL((ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),0,(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)))),""0.00"") AS Amount, InvoiceDate,12 AS EntryType,ManInvDetail.ClassID  FROM ManInvDetail INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID   WHERE (ManInvDetail.ManInvItemType = 0 or (ManInvDetail.ManInvItemType is null and ManInvDetail.ExpFlag=1)) AND (TransactionManInv <> 0)  AND (Round(ManInvDetailAmt * (IIF((IIF(ISNULL(ManInvDetail.PercentComplete),0,ManInvDetail.PercentComplete)<>0), (ManInvDetail.PercentComplete/100), 1)),2) <> 0) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID, '40199'  As AccountID, (IIF(TransactionInvDiscount IS NOT  NULL, -TransactionInvDiscount, 0)) AS Amount,   InvoiceDate, 11 AS EntryType,TransactionTable.ClassID FROM TransactionTable  WHERE (TransactionInvDiscount IS NOT NULL AND TransactionInvDiscount<>0) AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID,  '" & cServiceTax & "' As AccountID, IIF(ISNULL(ServiceTaxAmt),0,ServiceTaxAmt) AS Amount,   InvoiceDate, 25 AS EntryType,TransactionTable.ClassID FROM TransactionTable  WHERE IIF(ISNULL(ServiceTaxAmt),0,ServiceTaxAmt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT   TransactionTable.TransactionID AS AcTransactionID,  '" & cExpenseTax & "' As AccountID,  IIF(ISNULL(ExpTaxAmt),0,ExpTaxAmt) AS Amount,   InvoiceDate, 26 AS EntryType,TransactionTable.ClassID FROM TransactionTable  WHERE IIF(ISNULL(ExpTaxAmt),0,ExpTaxAmt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL        ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID,  IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeAccount & "',TransactionTable.IncomeAccountID)  As AccountID, (IIF(TransactionManInvMiscAmt IS NOT  NULL, TransactionManInvMiscAmt, 0)) AS Amount,  InvoiceDate,12 AS EntryType,TransactionTable.ClassID  FROM TransactionTable  WHERE (TransactionManInvMiscAmt IS NOT NULL AND TransactionManInvMiscAmt<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)       " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL        ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID,  IIF(ISNULL(TransactionTable.IncomeAccountID ),'" & cDefaultIncomeAccount & "',TransactionTable.IncomeAccountID)  As AccountID, (IIF(FixedFee IS NOT  NULL, FixedFee, 0)) AS Amount,  InvoiceDate, 42 AS EntryType,TransactionTable.ClassID FROM TransactionTable  WHERE (FixedFee IS NOT NULL AND FixedFee<>0)  AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1) " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID,  '25100' As AccountID, IIF(ISNULL(mainservicetaxamt),0,mainservicetaxamt) AS Amount, InvoiceDate,  27 AS EntryType,TransactionTable.ClassID FROM TransactionTable  WHERE IIF(ISNULL(mainservicetaxamt),0,mainservicetaxamt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  		UNION ALL       ")
                lQuery.Append("  		SELECT    TransactionTable.TransactionID AS AcTransactionID, '25200' As AccountID, IIF(ISNULL(mainexpensetaxamt), 0,mainexpensetaxamt) AS Amount,   InvoiceDate,  29 AS EntryType,TransactionTable.ClassID FROM TransactionTable  WHERE IIF(ISNULL(MainExpenseTaxAmt),0,MainExpenseTaxAmt)<>0 AND (IIF(ISNULL(TransactionTable.IsDraft), 0,TransactionTable.IsDraft)<>-1)      " & lTransactionIDCondition)
                lQuery.Append("  		) SS  ")
                lQuery.Append("  		INNER JOIN TransactionTable TT ON SS.AcTransactionID=TT.TransactionID ")
                ' Gives one parent row per transaction and TT class, as in the SQL Server branch.
                lQuery.Append("  		Group By AcTransactionID,TT.ClassID ")
                lQuery.Append("  ) AA ")
                lQuery.Append("  Group By AA.AcTransactionID, AA.AccountID, AA.ClassID,EntryType,IsParent ")

            End If
            ' Builds SELECT COUNT(*) FROM ARTransactionDetails t INNER JOIN ( main query ) as d ON
            ' ... WHERE 1=1 plus the scope. Insert puts the head in front of the body already
            ' appended, and lWhere closes it.
            lSQLQuery.Append(lQuery)
            lSQLQuery.Insert(0, lCountTDQuery)
            lSQLQuery.Append(lWhere)
            ' lTDCount counts stored rows that equal a computed row, and lLineCount counts all
            ' stored rows of the transaction. Both stay 0 outside single-ID mode.
            Dim lTDCount As Integer = 0
            Dim lLineCount As Integer = 0
            ' The unchanged-check works for a single transaction only. In list or all-records mode
            ' lLineCount stays 0, so the rebuild always runs.
            If Not pAllRecords AndAlso pTransactionID <> "" Then
                lLineCount = ToInt32(gf_ExecuteQueryScalar(lCountCheckQuery, Nothing, False))
                ' The heavier comparison query runs only when the transaction already has stored
                ' rows.
                If lLineCount > 0 Then lTDCount = ToInt32(gf_ExecuteQueryScalar(lSQLQuery.ToString(), Nothing, False))

            End If
            lSQLQuery.Clear()
            lSQLQuery.Append(lQuery)
            ' Runs the main query once. lDT supplies both the row count for the comparison and the
            ' rows the copy loop inserts.
            Dim lDT As DataTable = gf_GetDataTable(lQuery.ToString(), cnGlobalBQAccounting)
            Dim lReaderCount As Integer = 0
            ' A null table or an empty result leaves lReaderCount at 0.
            If lDT IsNot Nothing AndAlso lDT.Rows.Count > 0 Then
                lReaderCount = lDT.Rows.Count
            End If
            ' Stored rows are kept only when lLineCount > 0 and all three counts are equal.
            ' Example: 6 stored rows, 6 computed rows and 6 exact matches skip everything below,
            ' payments included. Editing one amount drops the matches to 5 and forces the rebuild.
            If lTDCount <> lLineCount Or lLineCount = 0 Or lReaderCount <> lLineCount Then
                If pTransactionID <> "" Then
                    ' Old rows are removed through DeleteARTransactionDetail only when an ID is
                    ' given. List and all-records modes insert without deleting here.
                    DeleteARTransactionDetail(pTransactionID, Nothing)
                End If
                ' WHERE 1=2 returns the table's columns but no rows, giving an empty DataTable
                ' with the right schema to add rows to.
                Dim lFillQuery As String = "SELECT *  FROM ARTransactionDetails WHERE 1=2;"
                Dim lDA As New OleDbDataAdapter(lFillQuery, cnGlobalBQAccounting)
                ' The command builder derives an INSERT command from the SELECT, which lDA.Update
                ' uses for the added rows.
                Dim lDB As New OleDbCommandBuilder(lDA)
                ' OverwriteChanges limits the WHERE of generated UPDATE and DELETE commands to key
                ' columns. Here every row is in Added state, so only the INSERT command runs.
                lDB.ConflictOption = ConflictOption.OverwriteChanges
                Dim lDTTD As New DataTable
                lDA.Fill(lDTTD)
                ' The table is still empty, so nothing is pending afterwards. Each row added below
                ' stays in Added state and becomes an INSERT.
                lDTTD.AcceptChanges()
                Dim lDR As DataRow
                ' Copies each computed row into the schema table and renames columns on the way:
                ' AcTransactionID becomes LinkedRecordID, ParentEntry becomes IsParent, and
                ' ThisAccount becomes ThisAccountID.
                For Each lDR1 As DataRow In lDT.Rows
                    lDR = lDTTD.NewRow()
                    ' A fresh GUID per row, so repeated rebuilds never collide with earlier keys.
                    lDR("TransactionDetailID") = Guid.NewGuid
                    lDR("LinkedRecordID") = lDR1("AcTransactionID")
                    lDR("TransactionType") = lDR1("TransactionType")
                    ' A null ParentEntry becomes 0, so the inserted IsParent is never null.
                    lDR("IsParent") = IIf(IsDBNull(lDR1("ParentEntry")), 0, lDR1("ParentEntry"))
                    lDR("ClassID") = lDR1("ClassID")
                    lDR("TransactionDate") = lDR1("TransactionDate")
                    lDR("DebitAccountID") = lDR1("DebitAccountID")
                    lDR("CreditAccountID") = lDR1("CreditAccountID")
                    lDR("DebitAmount") = lDR1("DebitAmount")
                    lDR("CreditAmount") = lDR1("CreditAmount")
                    lDR("ThisAccountID") = lDR1("ThisAccount")
                    lDR("LastUpdated") = lDR1("LastUpdated")
                    ' Every inserted row starts with these defaults: not an adjustment, not a top
                    ' row, CashRatio 1. Steps 3 to 6 below then replace CashRatio and IsTopRow on
                    ' the child rows they select.
                    lDR("IsAdjustment") = 0
                    lDR("IsTopRow") = 0
                    lDR("CashRatio") = 1

                    lDTTD.Rows.Add(lDR)

                Next
                ' One Update call inserts all added rows through the generated INSERT command.
                lDA.Update(lDTTD)

                ' Payments are inserted only in single-ID and list modes. This happens after the
                ' invoice rows exist and before the balancing row, whose debit-minus-credit sum
                ' covers all detail rows linked to the transaction.
                If Not pAllRecords Then

                    ' Insert payments into AR Table
                    InsertPaymentsIntoAR(pTransactionID, False, True, pTransactionListIDs)

                End If

                'Create the temp Table
                If gs_DataProvider = "JET" Then
                    ' ARTDTemp gets the column layout of ARTransactionDetails but no rows. SELECT
                    ' INTO creates the table, so it must not exist yet.
                    gf_ExecuteQuery("SELECT * INTO ARTDTemp FROM ArTransactionDetails WHERE 1=2;", Nothing, 90)
                    ' The Jet insert below leaves out TransactionDetailID, so the staging table
                    ' must generate it itself through the GenGUID() default.
                    gf_ExecuteQuery("ALTER TABLE ARTDTemp Alter COLUMN TransactionDetailID GUID NOT NULL DEFAULT GenGUID()", Nothing, 90)
                End If
                'step1:insert the just inserted invoices into temp table
                lQuery.Clear()
                ' Jet stages the balancing rows in ARTDTemp while reading ARTransactionDetails.
                ' SQL Server inserts straight into ARTransactionDetails and supplies NewID() as
                ' the key.
                If gs_DataProvider = "JET" Then
                    lQuery.Append(" INSERT INTO ARTDTemp ")
                    lQuery.Append(" ( ")
                Else
                    lQuery.Append(" INSERT INTO ARTransactionDetails ")

                    lQuery.Append(" ([TransactionDetailID], ")

                End If
                ' Column order matters, because the SELECT below fills these columns by position.
                ' The balancing row ends with IsAdjustment -1, isParent 0, CashRatio 1 and
                ' isTopRow 0.
                lQuery.Append(" [LinkedRecordID],[MasterRecordID],[TransactionType],[ClassID],[TransactionDate],[DebitAccountID],[CreditAccountID],[DebitAmount],[CreditAmount], " & _
                                                        "[ThisAccountID],[LastUpdated],[IsAdjustment],[isParent],[CashRatio],[isTopRow])")

                lQuery.Append(" SELECT ")

                ' Both branches append NewID() for SQL Server, so pAllRecords changes nothing in
                ' this statement.
                If pAllRecords Then
                    If gs_DataProvider = "SQL" Then lQuery.Append(" NewID(), ")
                Else
                    If gs_DataProvider = "SQL" Then lQuery.Append(" NewID(), ")
                End If
                If gs_DataProvider.ToUpper() = "SQL" Then
                    ' SQL Server does not apply MAX to uniqueidentifier values, so both IDs are
                    ' converted to text first. LinkedRecordID is a grouping column, so its MAX is
                    ' its single value.
                    lQuery.Append(" MAX(CONVERT(VARCHAR(MAX), [LinkedRecordID])),MAX(CONVERT(VARCHAR(40), [MasterRecordID]))")
                Else
                    ' Jet uses CSTR, after turning null into '' with IIF.
                    lQuery.Append(" MAX(CSTR(IIF(ISNULL(LinkedRecordID),'', LinkedRecordID))),MAX(CSTR(IIF(ISNULL(MasterRecordID),'', MasterRecordID)))")
                End If
                ' The balancing row has type AR_ACTIVITY_TIME, the transaction's ClassID and the
                ' latest TransactionDate among its rows. DebitAccountID is NULL.
                lQuery.Append("," & CInt(Types.AR_ACTIVITY_TIME) & ",TT.ClassID,MAX(ARTD.[TransactionDate]),NULL,")
                If gs_DataProvider.ToUpper() = "SQL" Then
                    ' The credit account and ThisAccountID are the transaction's IncomeAccountID,
                    ' or cDefaultIncomeAccount when that is null. DebitAmount is NULL and
                    ' CreditAmount is debits minus credits. Example: parent debit 1200 and rows
                    ' credited 900 give a credit of 300, after which both sides total 1200.
                    lQuery.Append("ISNULL( TT.IncomeAccountID, '" & cDefaultIncomeAccount & "'),NULL,SUM(DebitAmount)- SUM(CreditAmount),ISNULL( TT.IncomeAccountID, '" & cDefaultIncomeAccount & "'),MAX(ARTD.[LastUpdated]),-1,0,1,0")
                Else
                    lQuery.Append("IIF(ISNULL( TT.IncomeAccountID), '" & cDefaultIncomeAccount & "',TT.IncomeAccountID),NULL,SUM(DebitAmount)- SUM(CreditAmount),IIF(ISNULL( TT.IncomeAccountID), '" & cDefaultIncomeAccount & "',TT.IncomeAccountID),MAX(ARTD.[LastUpdated]),-1,0,1,0")
                End If
                lQuery.Append(" FROM ARTransactionDetails ARTD ")
                ' Only transactions without a PayID get a balancing row. The scope fragment is
                ' rewritten from TransactionTable. to the TT alias.
                lQuery.Append(" INNER JOIN TransactionTable TT ON ARTD.LinkedRecordID=TT.TransactionID WHERE  TT.PayID IS NULL " & lTransactionIDCondition.Replace("TransactionTable.", "TT."))
                lQuery.Append(" GROUP BY LinkedRecordID,TT.ClassID,TT.IncomeAccountID")
                ' Balanced transactions get no row. If every CreditAmount in a group is null, SUM
                ' returns null and the HAVING test drops that group too.
                lQuery.Append(" HAVING SUM(DebitAmount)- SUM(CreditAmount)<>0;")
                gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)
                'step2:insert temp table to ar Transations details
                If gs_DataProvider = "JET" Then
                    ' SELECT * copies columns by position, which lines up because ARTDTemp was
                    ' created from ARTransactionDetails.
                    gf_ExecuteQuery("INSERT INTO ARTransactionDetails SELECT * FROM ARTDTemp;", Nothing, 90)
                    ' Dropping the staging table lets the next run create it again with SELECT
                    ' INTO.
                    gf_ExecuteQuery("DROP TABLE ARTDTemp;", Nothing, 90)
                End If
                If gs_DataProvider.ToUpper() = "SQL" Then
                    'step3:calculate the cash ratio and update the main table
                    lQuery.Clear()
                    ' Step 3 gives each child row its share of the invoice: CashRatio =
                    ' CreditAmount / InvAmount. Example: parent debit 1000 and discount debit 100
                    ' give InvAmount 1100, so a row crediting 550 gets 0.5.
                    lQuery.Append(" UPDATE ARTransactionDetails SET CashRatio = Ratio ")

                    lQuery.Append("  FROM ARTransactionDetails ")
                    lQuery.Append("  INNER JOIN ")
                    lQuery.Append("  ( ")
                    lQuery.Append("  SELECT   ")
                    ' CreditAmount is converted to DECIMAL(18,6) so the division keeps six
                    ' decimals. An InvAmount of 0 is divided as 1 to avoid a division by zero.
                    lQuery.Append("  ARTDInv.InvAmount,CONVERT(DECIMAL(18,6),ARTD.CreditAmount)/(CASE WHEN ARTDInv.InvAmount=0 THEN 1 ELSE ARTDInv.InvAmount END) as Ratio, ")
                    lQuery.Append("  ARTD.TransactionDetailID, ARTD.LinkedRecordID ")
                    lQuery.Append("  FROM ARTransactionDetails ARTD ")
                    lQuery.Append("  INNER JOIN ")
                    lQuery.Append("  ( ")
                    ' InvAmount per transaction sums DebitAmount over parent rows of the time,
                    ' fixed-fee, item and expense-from-items types, plus discount rows that have a
                    ' debit account.
                    lQuery.Append("  SELECT LinkedRecordID,  ")
                    lQuery.Append("  SUM(ISNULL(DebitAmount,0)) as InvAmount  ")
                    lQuery.Append("  FROM ARTransactiondetails  ")
                    lQuery.Append("  WHERE ((isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_TIME) & ") OR (TransactionType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " and DebitAccountID IS NOT NULL)  OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & ") ")
                    lQuery.Append("  OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & ") OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & ")) ")
                    lQuery.Append("  GROUP BY LinkedRecordID ")
                    lQuery.Append("  )  ARTDInv ")
                    lQuery.Append("  ON ARTD.LinkedRecordID = ARTDInv.LinkedRecordID ")
                    lQuery.Append("   ")
                    ' Ratios are set only on child rows (isParent = 0) in scope, excluding
                    ' retention-release and discount rows.
                    lQuery.Append("  WHERE ARTD.isParent = 0 and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G ")
                    ' UPDATE ... FROM joins on TransactionDetailID, so each computed ratio lands
                    ' on its own row.
                    lQuery.Append("  ON ARTransactionDetails.TransactionDetailID = G.TransactionDetailID;")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    'step4:update the top rows
                    lQuery.Clear()
                    ' Step 4 marks one child row per transaction as the top row. Among child rows
                    ' of the time, fixed-fee, item and expense-from-items types, it picks the one
                    ' whose TransactionDetailID sorts lowest as text. Since the keys are new
                    ' GUIDs, the winner depends only on GUID order, not on amount or insertion
                    ' order.
                    lQuery.Append("UPDATE ARTransactionDetails SET IsTopRow = TopRow ")
                    lQuery.Append("  FROM ARTransactionDetails ")
                    lQuery.Append("  INNER JOIN ")
                    lQuery.Append("  ( ")
                    lQuery.Append("  SELECT   ")
                    lQuery.Append("  -1 AS TopRow, ")
                    lQuery.Append("  ARTD.TransactionDetailID, ARTD.LinkedRecordID ")
                    lQuery.Append("  FROM ARTransactionDetails ARTD ")
                    lQuery.Append("  INNER JOIN ")
                    lQuery.Append("  ( ")
                    ' MIN is taken over NVARCHAR text, and the join back compares that text with
                    ' the GUID column.
                    lQuery.Append("  SELECT MIN(CONVERT(NVARCHAR(40),TransactionDetailID)) as minTransactionDetailID ")
                    lQuery.Append(" FROM ARTransactionDetails WHERE (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_TIME) & ") OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & ")")
                    lQuery.Append(" OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & ") OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & ") ")
                    lQuery.Append("  GROUP BY LinkedRecordID ")
                    lQuery.Append("  ) FR ")
                    lQuery.Append("  ON ARTD.TransactionDetailID = FR.minTransactionDetailID ")
                    ' FR is computed over all transactions, but the outer filter limits the
                    ' marking to the scope.
                    lQuery.Append("  WHERE ARTD.isParent = 0 and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G ")
                    lQuery.Append("  ON ARTransactionDetails.TransactionDetailID = G.TransactionDetailID;")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()

                    'step5:set the null values to 0
                    lQuery.Append(" UPDATE ARTransactionDetails SET isTopRow = 0 WHERE IsTopRow IS NULL and isParent = 0 and TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "LinkedRecordID"))
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    'step6:getrid off rounding errors
                    lQuery.Clear()
                    ' Step 6 adds each transaction's leftover, 1 - SUM(CashRatio), to its top row
                    ' so the child ratios add up to exactly 1. Example: three rows of 0.333333 sum
                    ' to 0.999999, so the top row becomes 0.333334. A transaction without a top
                    ' row keeps its leftover.
                    lQuery.Append(" UPDATE ARTransactionDetails SET CashRatio = CalcRatio ")
                    lQuery.Append("  FROM ARTransactionDetails  ")
                    lQuery.Append("  INNER JOIN ")
                    lQuery.Append("  ( ")
                    lQuery.Append("  SELECT TransactionDetailID, isTopRow, ")
                    lQuery.Append("  CashRatio + ISNULL(CashRatioDiff,0) as CalcRatio ")
                    lQuery.Append("  FROM ArTransactionDetails ARTD ")
                    lQuery.Append("  INNER JOIN ")
                    ' The leftover is summed over the same kinds of child rows that step 3
                    ' updates.
                    lQuery.Append("  (SELECT LinkedRecordID, 1-SUM(CashRatio) as CashRatioDiff ")
                    lQuery.Append("  FROM ARTransactionDetails ")
                    lQuery.Append("  WHERE isParent = 0 and ARTransactionDetails.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTransactionDetails.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT))
                    lQuery.Append("  GROUP BY LinkedRecordID) R ")
                    lQuery.Append("  ON ARTD.LinkedRecordID = R.LinkedRecordID ")
                    ' Only top rows in scope with a non-zero leftover are changed.
                    lQuery.Append("  WHERE isTopRow = -1 and CashRatioDiff<>0  " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G ")
                    lQuery.Append("  On ARTransactionDetails.TransactionDetailID = G.TransactionDetailID;")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)
                Else
                    'step3:calculate the cash ratio and update the main table
                    lQuery.Clear()
                    ' Jet cannot run SQL Server's UPDATE ... FROM form, so each Jet step goes
                    ' through ARTransactionDetailsTemp1. SELECT INTO with WHERE 1=2 creates the
                    ' table with the result's columns but no rows, INSERT fills it, UPDATE with
                    ' INNER JOIN copies the values, and DROP TABLE removes it. The table must not
                    ' exist when a step starts.
                    lQuery.Append("  SELECT TransactionDetailID, Ratio INTO ARTransactionDetailsTemp1 FROM ( ")
                    lQuery.Append("  	SELECT   ")
                    ' CDBL and IIF take the roles of CONVERT and the CASE guard. A null
                    ' CreditAmount counts as 0, and an InvAmount of 0 is divided as 1.
                    lQuery.Append("  	ARTDInv.InvAmount,CDBL(IIF(ISNULL(ARTD.CreditAmount),0,ARTD.CreditAmount))/(IIF(ARTDInv.InvAmount=0, 1, ARTDInv.InvAmount)) as Ratio, ")
                    lQuery.Append("  	ARTD.TransactionDetailID, ARTD.LinkedRecordID ")
                    lQuery.Append("  	FROM ARTransactionDetails ARTD ")
                    lQuery.Append("  	INNER JOIN ")
                    lQuery.Append("  	( ")
                    lQuery.Append("  	SELECT LinkedRecordID,  ")
                    lQuery.Append("  	SUM(IIF(ISNULL(debitamount),0,debitamount)) as InvAmount  ")
                    lQuery.Append("  	FROM ARTransactiondetails  ")
                    lQuery.Append("	WHERE ((isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_TIME) & ") OR (TransactionType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " and DebitAccountID IS NOT NULL) OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & ") ")
                    lQuery.Append("   OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & ") OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & ")) ")
                    lQuery.Append("  	GROUP BY LinkedRecordID ")
                    lQuery.Append("  	)  ARTDInv ")
                    lQuery.Append("  	ON ARTD.LinkedRecordID = ARTDInv.LinkedRecordID ")
                    lQuery.Append("  	WHERE ARTD.isParent = 0 and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & "  " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G WHERE 1=2")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Fills the staging table with the same ratio query, this time including the
                    ' scope filter.
                    lQuery.Append("  INSERT INTO [ARTransactionDetailsTemp1] ")
                    lQuery.Append("  ([TransactionDetailID], [Ratio]) ")
                    lQuery.Append("   ")
                    lQuery.Append("  SELECT TransactionDetailID, Ratio  FROM ( ")
                    lQuery.Append("  	SELECT   ")
                    lQuery.Append("  	ARTDInv.InvAmount,CDBL(IIF(ISNULL(ARTD.CreditAmount),0,ARTD.CreditAmount))/(IIF(ARTDInv.InvAmount=0, 1, ARTDInv.InvAmount)) as Ratio, ")
                    lQuery.Append("  	ARTD.TransactionDetailID, ARTD.LinkedRecordID ")
                    lQuery.Append("  	FROM ARTransactionDetails ARTD ")
                    lQuery.Append("  	INNER JOIN ")
                    lQuery.Append("  	( ")
                    lQuery.Append("  	SELECT LinkedRecordID,  ")
                    lQuery.Append("  	SUM(IIF(ISNULL(debitamount),0,debitamount)) as InvAmount  ")
                    lQuery.Append("  	FROM ARTransactiondetails  ")
                    lQuery.Append("  	WHERE ((isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_TIME) & ") OR (TransactionType = " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " and DebitAccountID IS NOT NULL) OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & ") ")
                    lQuery.Append("   OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & ") OR (isParent = -1 and TransactionType = " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & ")) ")
                    lQuery.Append("  	GROUP BY LinkedRecordID ")
                    lQuery.Append("  	)  ARTDInv ")
                    lQuery.Append("  	ON ARTD.LinkedRecordID = ARTDInv.LinkedRecordID ")
                    lQuery.Append("  	WHERE ARTD.isParent = 0 and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G ")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Jet's UPDATE with INNER JOIN writes each staged ratio to the row with the
                    ' same TransactionDetailID, within the scope.
                    lQuery.Append("  UPDATE ARTransactionDetails ")
                    lQuery.Append("  INNER JOIN ARTransactionDetailsTemp1 G ")
                    lQuery.Append("  ON ARTransactionDetails.TransactionDetailID = G.TransactionDetailID ")
                    lQuery.Append("  SET ARTransactionDetails.CashRatio = G.Ratio WHERE 1=1 " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTransactionDetails.LinkedRecordID"))
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Dropped right away so step 4 can create a table of the same name with a
                    ' different column.
                    lQuery.Append(" DROP TABLE ARTransactionDetailsTemp1")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)
                    'step4:update the top rows
                    lQuery.Clear()
                    ' Step 4 for Jet, staged the same way. CSTR turns the GUID into text for MIN.
                    lQuery.Append("  SELECT TransactionDetailID, TopRow INTO ARTransactionDetailsTemp1 FROM ( ")
                    lQuery.Append("  	SELECT   ")
                    lQuery.Append("  	-1 AS TopRow, ")
                    lQuery.Append("  	ARTD.TransactionDetailID, ARTD.LinkedRecordID ")
                    lQuery.Append("  	FROM ARTransactionDetails ARTD ")
                    lQuery.Append("  	INNER JOIN ")
                    lQuery.Append("  	( ")
                    lQuery.Append("  	SELECT MIN(CSTR(TransactionDetailID)) as minTransactionDetailID ")
                    lQuery.Append(" FROM ARTransactionDetails WHERE (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_TIME) & ") OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & ") ")
                    lQuery.Append(" OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & ") OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & ") ")
                    lQuery.Append("  	GROUP BY LinkedRecordID ")
                    lQuery.Append("  	) FR ")
                    lQuery.Append("  	ON ARTD.TransactionDetailID = FR.minTransactionDetailID ")
                    lQuery.Append("  	WHERE ARTD.isParent = 0 and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " ")
                    lQuery.Append("  ) G WHERE 1=2")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    lQuery.Append("  INSERT INTO [ARTransactionDetailsTemp1] ")
                    lQuery.Append("  ([TransactionDetailID], [TopRow]) ")
                    lQuery.Append("   ")
                    lQuery.Append("  SELECT TransactionDetailID, TopRow  FROM ( ")
                    lQuery.Append("  	SELECT   ")
                    lQuery.Append("  	-1 AS TopRow, ")
                    lQuery.Append("  	ARTD.TransactionDetailID, ARTD.LinkedRecordID ")
                    lQuery.Append("  	FROM ARTransactionDetails ARTD ")
                    lQuery.Append("  	INNER JOIN ")
                    lQuery.Append("  	( ")
                    lQuery.Append("  	SELECT MIN(CSTR(TransactionDetailID)) as minTransactionDetailID ")
                    lQuery.Append("  	FROM ARTransactionDetails WHERE (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_TIME) & ") OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_FIXED_FEE) & ") ")
                    lQuery.Append(" OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_ITEM_FROM_ITEMS) & ") OR (isParent = 0 and TransactionType = " & CInt(Types.AR_ACTIVITY_EXPENSE_FROM_ITEMS) & ") ")
                    lQuery.Append("  	GROUP BY LinkedRecordID ")
                    lQuery.Append("  	) FR ")
                    lQuery.Append("  	ON ARTD.TransactionDetailID = FR.minTransactionDetailID ")
                    lQuery.Append("  	WHERE ARTD.isParent = 0 and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTD.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G ")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Sets IsTopRow to -1 only on the staged rows. Unstaged rows keep their value
                    ' until step 5.
                    lQuery.Append("  UPDATE ARTransactionDetails ")
                    lQuery.Append("  INNER JOIN ARTransactionDetailsTemp1 G ")
                    lQuery.Append("  ON ARTransactionDetails.TransactionDetailID = G.TransactionDetailID ")
                    lQuery.Append("  SET ARTransactionDetails.IsTopRow = G.TopRow WHERE 1=1 " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTransactionDetails.LinkedRecordID"))
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    lQuery.Append("DROP TABLE ARTransactionDetailsTemp1")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()

                    'step5:set the null values to 0
                    lQuery.Append("UPDATE ARTransactionDetails SET isTopRow = 0 WHERE IsTopRow IS NULL and isParent = 0 and TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTransactionDetails.LinkedRecordID"))
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    'step6:getrid off rounding errors
                    lQuery.Clear()

                    ' Step 6 for Jet: CalcRatio is the row's ratio plus its transaction's
                    ' leftover, 1 - SUM(CashRatio).
                    lQuery.Append(" SELECT TransactionDetailID, CalcRatio INTO ARTransactionDetailsTemp1 FROM ( ")
                    lQuery.Append("  	SELECT TransactionDetailID, isTopRow, ")
                    lQuery.Append("  	CashRatio + IIF(ISNULL(CashRatioDiff),0,CashRatioDiff) as CalcRatio ")
                    lQuery.Append("  	FROM ArTransactionDetails ARTD ")
                    lQuery.Append("  	INNER JOIN ")
                    lQuery.Append("  	(SELECT LinkedRecordID, 1-SUM(CashRatio) as CashRatioDiff ")
                    lQuery.Append("  	FROM ARTransactionDetails ")
                    lQuery.Append("  	WHERE isParent = 0 and ARTransactionDetails.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTransactionDetails.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " ")
                    lQuery.Append("  	GROUP BY LinkedRecordID) R ")
                    lQuery.Append("  	ON ARTD.LinkedRecordID = R.LinkedRecordID ")
                    lQuery.Append("  	WHERE isTopRow = -1 and CashRatioDiff<>0   ")
                    lQuery.Append("  ) G WHERE 1=2")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Stores CalcRatio for in-scope top rows with a non-zero leftover.
                    lQuery.Append(" INSERT INTO [ARTransactionDetailsTemp1] ")
                    lQuery.Append("  ([TransactionDetailID], [CalcRatio]) ")
                    lQuery.Append("  SELECT TransactionDetailID, CalcRatio  FROM ( ")
                    lQuery.Append("  	SELECT TransactionDetailID, isTopRow, ")
                    lQuery.Append("  	CashRatio + IIF(ISNULL(CashRatioDiff),0,CashRatioDiff) as CalcRatio ")
                    lQuery.Append("  	FROM ArTransactionDetails ARTD ")
                    lQuery.Append("  	INNER JOIN ")
                    lQuery.Append("  	(SELECT LinkedRecordID, 1-SUM(CashRatio) as CashRatioDiff ")
                    lQuery.Append("  	FROM ARTransactionDetails ")
                    lQuery.Append("  	WHERE isParent = 0 and ARTransactionDetails.TransactionType <> " & CInt(Types.AR_ACTIVITY_RETENTION_RELEASE) & " and ARTransactionDetails.TransactionType <> " & CInt(Types.AR_ACTIVITY_DISCOUNT) & " ")
                    lQuery.Append("  	GROUP BY LinkedRecordID) R ")
                    lQuery.Append("  	ON ARTD.LinkedRecordID = R.LinkedRecordID ")
                    lQuery.Append("  	WHERE isTopRow = -1 and CashRatioDiff<>0 " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTD.LinkedRecordID"))
                    lQuery.Append("  ) G ")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Writes the staged CalcRatio into CashRatio.
                    lQuery.Append("  UPDATE ARTransactionDetails ")
                    lQuery.Append("  INNER JOIN ARTransactionDetailsTemp1 G ")
                    lQuery.Append("  ON ARTransactionDetails.TransactionDetailID = G.TransactionDetailID ")
                    lQuery.Append("  SET ARTransactionDetails.CashRatio = G.CalcRatio  WHERE 1=1 " & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "ARTransactionDetails.LinkedRecordID"))
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)

                    lQuery.Clear()
                    ' Removes the last staging table, so no ARTransactionDetailsTemp1 is left for
                    ' the next run.
                    lQuery.Append("   DROP TABLE ARTransactionDetailsTemp1")
                    gf_ExecuteQuery(lQuery.ToString(), Nothing, 90)


                End If
                ' Removes in-scope rows that carry neither a debit nor a credit amount, such as
                ' grouped rows whose AccountID was null.
                gf_ExecuteQuery("DELETE FROM ARTransactionDetails WHERE DebitAmount IS NULL AND CreditAmount IS NULL" & lTransactionIDCondition.Replace("TransactionTable.TransactionID", "LinkedRecordID"), Nothing, 90)
            End If
        Catch ex As Exception
            ' Rethrows with the original stack. The method opens no transaction, so statements
            ' that already ran stay applied when a later one fails. A Jet staging table left
            ' behind by such a failure makes the next SELECT INTO on that name fail.
            Throw
        End Try
    End Sub
#End Region

End Class

End Namespace
