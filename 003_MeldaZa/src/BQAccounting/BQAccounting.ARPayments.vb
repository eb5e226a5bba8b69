' Rebuilds accounts-receivable detail rows in ARTransactionDetails from payment and retainer
' applications stored in TransactionTable. The single method first builds a TransactionID filter
' from one ID, a list of IDs or all records. It then resolves the liability and income accounts
' for the project and composes one provider-specific aggregate query that yields a debit leg and a
' credit leg per transaction: T-SQL when gs_DataProvider is "SQL", Access/Jet syntax otherwise.
' For a single ID on SQL Server it first checks whether the stored rows already equal the query
' result and skips rewriting if they do. Otherwise it deletes and reinserts through an
' OleDbDataAdapter. Runs for all records or an ID list end with UPDATE passes that move debit
' accounts onto project- or transaction-specific accounts.
Imports System.Data.OleDb
Imports System.Text

Namespace BQAccounting

Partial Public Class BQAccounting

    ''' <summary>
    ''' pAllRecords overrides the other scope arguments, and a non-empty pTransactionID overrides
    ''' pTransactionListIDs. Existing detail rows are deleted only when pTransactionID is non-empty
    ''' and pNoDelete is False. The closing UPDATE passes run only when pTransactionID is empty or
    ''' pAllRecords is True.
    ''' </summary>
    Public Sub InsertPaymentsIntoAR(ByVal pTransactionID As String, Optional ByVal pAllRecords As Boolean = False, Optional ByVal pNoDelete As Boolean = False,
        Optional ByVal pTransactionListIDs As ArrayList = Nothing)
        Try
            ' Runs before any SQL is composed, so the cDefault…, cARAccount and
            ' cUnDepositedFundAccount values concatenated into the queries below are read only
            ' after this call.
            SetDefaultAccounts()
            ' With no ID, no list and no all-records flag, no scope is defined, so the method
            ' returns without touching the database.
            If pTransactionID = "" And pAllRecords = False And pTransactionListIDs Is Nothing Then Exit Sub
            Dim strTransactionIDRestriction As String

            ' Precedence follows the If chain. Example: pAllRecords=True with pTransactionID="X"
            ' still yields " AND 1=1", which every row satisfies.
            If pAllRecords Then
                strTransactionIDRestriction = " AND 1=1"
            ElseIf pTransactionID <> "" Then
                ' SQL Server takes the GUID as a quoted string, while the other provider uses the
                ' {guid {...}} literal form; the same split recurs in every query below.
                If gs_DataProvider.ToUpper = "SQL" Then
                    strTransactionIDRestriction = " AND TT.TransactionID='" & pTransactionID & "'"
                Else
                    strTransactionIDRestriction = " AND TT.TransactionID={guid {" & pTransactionID & "}}"
                End If
            ElseIf Not pTransactionListIDs Is Nothing Then
                ' Builds one parenthesised OR group. Example on SQL with IDs A and B: " AND
                ' (TT.TransactionID='A' OR TT.TransactionID='B')". An empty builder marks the
                ' first ID, which opens the group with AND.
                Dim sbIDLists As New StringBuilder
                For Each strTransID As String In pTransactionListIDs
                    If gs_DataProvider.ToUpper = "SQL" Then
                        If sbIDLists.ToString = "" Then
                            sbIDLists.Append(" AND (TT.TransactionID='" & strTransID & "'")
                        Else
                            sbIDLists.Append(" OR TT.TransactionID=")
                            sbIDLists.Append("'" & strTransID & "'")
                        End If
                    Else
                        If sbIDLists.ToString = "" Then
                            sbIDLists.Append(" AND (TT.TransactionID={guid {" & strTransID & "}}")
                        Else
                            sbIDLists.Append(" OR TT.TransactionID=")
                            sbIDLists.Append("{guid {" & strTransID & "}}")
                        End If
                    End If
                Next
                ' The closing parenthesis keeps the ORs grouped, so the earlier WHERE conditions
                ' still apply to every ID in the list.
                sbIDLists.Append(")")
                strTransactionIDRestriction = sbIDLists.ToString
            End If

            ' Defaults used whenever the scope is not exactly one transaction. After the lookup
            ' below this variable holds a liability account ID, not a project ID, and it is
            ' embedded as a literal for every row the query returns.
            Dim objProjectID As Object = cDefaultRetainerLiabilityAccount
            Dim objIncomeAccount As Object = cDefaultIncomeAccount
            ' The project lookup is done only when one transaction is targeted: a single ID, or a
            ' list with exactly one element.
            If pTransactionID <> "" OrElse (Not pTransactionListIDs Is Nothing AndAlso pTransactionListIDs.Count = 1) Then

                objProjectID = gf_ExecuteQueryScalar("SELECT ProjectID " &
                " FROM TransactionTable TT WHERE 1=1 " & strTransactionIDRestriction, , False)

                ' Transactions whose ProjectID is the literal marker "{CLIENT RETAINER}" skip the
                ' Project lookup and keep both default accounts.
                If objProjectID = "{CLIENT RETAINER}" Then
                    objProjectID = cDefaultRetainerLiabilityAccount
                    objIncomeAccount = cDefaultIncomeAccount
                Else

                    ' Single quotes in the ID are doubled so the value stays inside the SQL string
                    ' literal.
                    Dim dtLiability As DataTable = gf_GetDataTable("SELECT LiabilityAccountID,IncomeAccountID FROM " &
                    "Project  WHERE ProjectID='" & objProjectID.ToString.Replace("'", "''") & "'", cnGlobalBQAccounting)
                    If Not dtLiability Is Nothing AndAlso dtLiability.Rows.Count > 0 Then
                        ' Appending "" turns DBNull into an empty string, so a null or empty
                        ' LiabilityAccountID falls back to the default liability account.
                        ' IncomeAccountID is treated the same way below.
                        If dtLiability.Rows(0).Item("LiabilityAccountID") & "" = "" Then
                            objProjectID = cDefaultRetainerLiabilityAccount
                        Else
                            objProjectID = dtLiability.Rows(0).Item("LiabilityAccountID")
                        End If
                        If dtLiability.Rows(0).Item("IncomeAccountID") & "" = "" Then
                            objIncomeAccount = cDefaultIncomeAccount
                        Else
                            objIncomeAccount = dtLiability.Rows(0).Item("IncomeAccountID")
                        End If
                    End If
                End If
            End If

            ' sbAR holds the query that produces the detail rows; sbCompare wraps that same query
            ' for the change check.
            Dim sbAR As New StringBuilder
            Dim sbCompare As New StringBuilder
            ' strCompare1 counts the detail rows already stored for the single transaction.
            Dim strCompare1 As String = "Select COUNT(*) FROM ARTransactionDetails  WHERE LinkedRecordID=" &
             If(gs_DataProvider.ToUpper = "SQL", "'" & pTransactionID & "'", "{guid {" & pTransactionID & "}}")
            ' strCompare2 + query + strCompare3 becomes "SELECT COUNT(*) FROM ARTransactionDetails
            ' t INNER JOIN (query) as d ON ... WHERE t.LinkedRecordID=...". This counts stored
            ' rows that have a computed row equal on type, class, date, both accounts and both
            ' amounts.
            Dim strCompare2 As String = " SELECT COUNT(*) FROM ARTransactionDetails t"
            strCompare2 = strCompare2 & " INNER JOIN ( "
            Dim strCompare3 As String = "  ) as d "
            strCompare3 = strCompare3 & " ON  t.LinkedRecordID = d.actransactionid "
            strCompare3 = strCompare3 & " AND  t.TransactionType = d.TransactionType "
            If gs_DataProvider.ToUpper = "SQL" Then
                ' NULL never equals NULL in SQL, so nullable columns on both sides are mapped to
                ' the same sentinel before comparing. Without this, a stored row with a null
                ' ClassID would never match its recomputed twin, and the table would be rewritten
                ' on every call.
                strCompare3 = strCompare3 & " AND  ISNULL(t.ClassID,'00000000-0000-0000-0000-000000000000') = ISNULL(d.ClassID ,'00000000-0000-0000-0000-000000000000') "
                strCompare3 = strCompare3 & " AND  t.TransactionDate = d.TransactionDate "
                strCompare3 = strCompare3 & " AND  ISNULL(t.Debitaccountid,'') = ISNULL(d.DebitaccountID ,'') "
                strCompare3 = strCompare3 & " AND  ISNULL(t.CreditAccountID,'') =  ISNULL(d.CreditAccountID,'') "
                strCompare3 = strCompare3 & " AND ISNULL(t.DebitAmount,0) = ISNULL(d.DebitAmount,0) "
                strCompare3 = strCompare3 & " AND ISNULL(t.CreditAmount,0) = ISNULL(d.CreditAmount,0) "
                strCompare3 = strCompare3 & " WHERE t.LinkedRecordID ='" & pTransactionID & "'"
            Else
                ' Access form of the same null-to-sentinel matching, using IIF(ISNULL(x),
                ' sentinel, x) in place of ISNULL(x, sentinel).
                strCompare3 = strCompare3 & " AND  IIF(ISNULL(t.ClassID),'00000000-0000-0000-0000-000000000000',t.ClassID) =  IIF(ISNULL(d.ClassID),'00000000-0000-0000-0000-000000000000',d.ClassID) "
                strCompare3 = strCompare3 & " AND  t.TransactionDate = d.TransactionDate "
                strCompare3 = strCompare3 & " AND  IIF(ISNULL(t.DebitAccountID),'',t.DebitAccountID) =  IIF(ISNULL(d.DebitAccountID),'',d.DebitAccountID) "
                strCompare3 = strCompare3 & " AND  IIF(ISNULL(t.CreditAccountID),'',t.CreditAccountID) =  IIF(ISNULL(d.CreditAccountID),'',d.CreditAccountID) "
                strCompare3 = strCompare3 & " AND  IIF(ISNULL(t.DebitAmount),0,t.DebitAmount) =  IIF(ISNULL(d.DebitAmount),0,d.DebitAmount) "
                strCompare3 = strCompare3 & " AND  IIF(ISNULL(t.CreditAmount),0,t.CreditAmount) =  IIF(ISNULL(d.CreditAmount),0,d.CreditAmount) "
                strCompare3 = strCompare3 & " WHERE t.LinkedRecordID ={guid {" & pTransactionID & "}}"
            End If

            ' Shape of the SQL Server query: an inner UNION ALL of a debit leg (one row per
            ' qualifying TransactionTable row) and a credit leg (BB, collapsed per
            ' AcTransactionID). The outer SELECT then groups by transaction, account and entry
            ' type.
            If gs_DataProvider.ToUpper = "SQL" Then
                sbAR.Append("  SELECT ")
                ' A constant placeholder for the detail ID; each inserted row gets a new GUID from
                ' Guid.NewGuid in the copy loop.
                sbAR.Append(" '00000000-0000-0000-0000-000000000000' AS TransactionDetailID, AcTransactionID, ")
                ' GUID columns are converted to nvarchar so that MAX can be applied to them in the
                ' grouped select.
                sbAR.Append("  MAX(convert(nvarchar(MAX),MasterRecordID)) AS MasterRecordID,")
                sbAR.Append("  MAX(EntryType ) AS [TransactionType],")
                sbAR.Append("  MAX(IsParent) AS IsParent,")
                sbAR.Append("  MAX(convert(nvarchar(MAX),ClassID)) AS ClassID, MAX([Date]) AS TransactionDate, ")
                ' Which account column gets filled depends on which amount exists. In a group made
                ' only of credit-leg rows, DebitAmount is all NULL, so MAX is NULL, the CASE
                ' yields NULL and only CreditAccountID is set.
                sbAR.Append("  CASE WHEN MAX(DebitAmount) <>0 THEN AccountID END AS DebitAccountID,")
                sbAR.Append("  CASE WHEN MAX(CreditAmount) <>0 THEN AccountID END AS CreditAccountID,")
                sbAR.Append("  SUM(DebitAmount) AS DebitAmount,")
                sbAR.Append("  SUM(CreditAmount) AS CreditAmount, ")
                ' ISNULL(...,'') keeps a missing side from nulling the concatenation. Example: a
                ' debit group on account X gives DebitAccountID X, CreditAccountID NULL and
                ' ThisAccountID X.
                sbAR.Append("   ISNULL(CASE WHEN MAX(DebitAmount) <>0 THEN AccountID END,'')  + ISNULL(CASE WHEN MAX(CreditAmount) <>0 THEN AccountID END,'')  AS ThisAccountID,")
                sbAR.Append("  GETDATE() AS LastUpdated ")
                sbAR.Append("  FROM")
                sbAR.Append("  (")
                ' Debit leg: one row per qualifying TransactionTable row, keyed by its own
                ' TransactionID.
                sbAR.Append("  SELECT  TT.ClassID AS ClassID,TT.TransactionID, TT.TransactionID AS AcTransactionID,   ")
                sbAR.Append("TT2.TransactionID AS MasterRecordID,")
                ' Entry type rules, in order. A nonzero PayRetainer gives 23. Otherwise, with no
                ' retainer applied, PaymentMethod '3'→34, '4'→33, '11'→30, '6'→31, and any other
                ' method gives 16 (IsLegacy 0 or null) or 32. A nonzero InvRetainerAmtApplied
                ' gives 24. Example: method '4' with no retainer → 33.
                sbAR.Append(" CASE WHEN  ")
                sbAR.Append(" isnull(Payment.PayRetainer,0)<>0  ")
                sbAR.Append(" THEN  ")
                sbAR.Append(" 23  ")
                sbAR.Append(" ELSE  ")
                sbAR.Append(" CASE WHEN ")
                sbAR.Append(" isnull(TT.InvRetainerAmtApplied,0)=0  ")
                sbAR.Append(" THEN ")
                sbAR.Append(" (CASE TT.PaymentMethod  when '3' THEN 34   WHEN '4' THEN 33    WHEN '11' THEN 30  WHEN '6' THEN 31 ELSE CASE WHEN isnull(payment.IsLegacy, 0)=0 THEN 16 ELSE 32 END  END) ")
                sbAR.Append(" ELSE	 ")
                sbAR.Append(" 24 ")
                sbAR.Append(" END ")
                sbAR.Append(" END  ")
                sbAR.Append(" AS EntryType,    ")
                ' The date falls back from PayDate to InvoiceDate to TransactionDate, taking the
                ' first one that is not null.
                sbAR.Append("   ISNULL(ISNULL(PayDate,TT.InvoiceDate),TT.TransactionDate) AS [Date], ")
                ' Debit account when a retainer is applied: objProjectID if the row has no PayID,
                ' else TT.IncomeAccountID or the default retainer liability account. With no
                ' retainer: methods 3, 4 and 6 use objIncomeAccount, other non-legacy payments use
                ' cUnDepositedFundAccount, and legacy ones use '12010'.
                sbAR.Append("  CASE WHEN ")
                sbAR.Append("  (TT.InvRetainerAmtApplied <> 0) ")
                sbAR.Append("  THEN ")
                sbAR.Append("  Case WHEN TT.PayID IS NULL THEN   '" & objProjectID.ToString & "' ELSE            ISNULL(TT.IncomeAccountID,'" & cDefaultRetainerLiabilityAccount & "'  )      END                                          ")
                sbAR.Append("  ELSE       ")
                sbAR.Append("  CASE WHEN TT.PaymentMethod ='3' OR TT.PaymentMethod ='4' OR TT.PaymentMethod ='6' THEN")
                sbAR.Append("  '" & objIncomeAccount & "' ")
                sbAR.Append("  ELSE ")
                sbAR.Append("	CASE WHEN isnull(payment.IsLegacy, 0)=0 THEN")
                sbAR.Append("  '" & cUnDepositedFundAccount & "' ELSE ")
                sbAR.Append("'12010' END ")
                sbAR.Append("  END  ")
                sbAR.Append("  End")
                sbAR.Append("  AS AccountID,    ")
                ' The debit amount is TransactionPayAmtApplied unless that is zero or null, in
                ' which case it is InvRetainerAmtApplied. Example: pay 0 and retainer 150 → 150;
                ' pay 200 and retainer 150 → 200.
                sbAR.Append("  CASE WHEN isnull(TT.TransactionPayAmtApplied,0)=0 THEN isnull(TT.InvRetainerAmtApplied,0) ELSE isnull(TT.TransactionPayAmtApplied,0) END as DebitAmount,  NULL as CreditAmount,  ")
                ' IsParent 0 marks debit-leg rows; the credit leg uses -1.
                sbAR.Append("  (TT.TransactionPayAmtApplied-0) as Amount , 0 AS IsParent   ")
                sbAR.Append("  FROM TransactionTable TT ")
                sbAR.Append("  LEFT JOIN Payment on TT.PayID=Payment.PayID ")
                ' TT2 takes, for each invoice number and project, the greatest TransactionID among
                ' rows without a PayID. That value becomes MasterRecordID on the debit rows.
                sbAR.Append("  LEFT JOIN (Select MAX(Convert(VARCHAR(50), TransactionID)) AS TransactionID,TransactionInvNum, ProjectID from TransactionTable Where PayID is null Group by TransactionInvNum, ProjectID) TT2 on TT.TransactionInvNum=TT2.TransactionInvNum and TT.ProjectID=TT2.ProjectID")
                ' Rows qualify when some amount is applied, the row is not a draft (IsDraft -1
                ' excluded) and the payment has no APTransactionID. The LEFT JOIN lets rows with
                ' no Payment record pass this last test. The scope restriction is appended last.
                sbAR.Append("  WHERE isnull(TT.TransactionPayAmtApplied,0)+isnull(TT.InvRetainerAmtApplied,0)<>0  AND (ISNULL(TT.IsDraft, 0)<>-1)   AND Payment.APTransactionID IS NULL    " & strTransactionIDRestriction)
                ' UNION ALL matches columns by position, so the credit select below must keep the
                ' same eleven-column order as the debit leg. The column names come from the debit
                ' leg.
                sbAR.Append("  UNION ALL")
                ' Credit leg: BB collapses every credit row of a transaction into one, summing
                ' CreditAmount and taking MAX for class, type, date and account. Its
                ' MasterRecordID is null and IsParent is -1.
                sbAR.Append("  SELECT   MAX(convert(nvarchar(MAX),ClassID)) As ClassID,null, AcTransactionID, Null AS MasterRecordID, MAX(EntryType),  MAX([Date]),  MAX(AccountID), NULL, sum(CreditAmount),   null ,-1")
                sbAR.Append("  FROM")
                sbAR.Append("  (   ")
                sbAR.Append("  SELECT TT.ClassID, TT.TransactionID,  TT.TransactionID AS AcTransactionID,		TT2.TransactionID AS MasterRecordID,   ")

                sbAR.Append("  CASE WHEN  ")
                sbAR.Append("  isnull(Payment.PayRetainer,0)<>0  ")
                sbAR.Append("  THEN  ")
                sbAR.Append("  23  ")
                sbAR.Append("  ELSE  ")
                sbAR.Append("  CASE WHEN ")
                sbAR.Append("  isnull(TT.InvRetainerAmtApplied,0)=0  ")
                sbAR.Append("  THEN ")
                sbAR.Append("  (CASE TT.PaymentMethod  when '3' THEN 34   WHEN '4' THEN 33    WHEN '11' THEN 30  WHEN '6' THEN 31 ELSE CASE WHEN isnull(payment.IsLegacy, 0)=0 THEN 16 ELSE 32 END  END) ")
                sbAR.Append("  ELSE	 ")
                sbAR.Append("  24 ")
                sbAR.Append("  END ")
                sbAR.Append("  END  ")
                sbAR.Append("  AS EntryType,     ")
                sbAR.Append("   ISNULL(ISNULL(PayDate,TT.InvoiceDate),TT.TransactionDate) AS [Date],     ")
                ' Credit account: retainer payments (PayRetainer nonzero) use the same liability
                ' logic as the debit leg; all others use TT.ARAccountID or cARAccount when that is
                ' null.
                sbAR.Append("  Case when isnull(Payment.PayRetainer,0)<>0 then   Case WHEN TT.PayID IS NULL THEN   '" & objProjectID.ToString & "' ELSE            ISNULL(TT.IncomeAccountID,'" & cDefaultRetainerLiabilityAccount & "'  )      END       ")


                sbAR.Append("  ELSE ISNULL(TT.ARAccountID,'" & cARAccount & "') END  AS AccountID,  ")
                sbAR.Append("  NULL as DebitAmount,  CASE WHEN isnull(TT.TransactionPayAmtApplied,0)=0 THEN TT.InvRetainerAmtApplied ELSE TT.TransactionPayAmtApplied END as CreditAmount,  ")
                sbAR.Append("  (TT.TransactionPayAmtApplied-0) as Amount    ")

                sbAR.Append("  from TransactionTable  TT")
                sbAR.Append("  LEFT JOIN Payment on TT.PayID=Payment.PayID  ")
                sbAR.Append("  LEFT JOIN (Select MAX(Convert(Varchar(50), TransactionID)) AS TransactionID,TransactionInvNum, ProjectID from TransactionTable Where PayID is null Group by TransactionInvNum, ProjectID) TT2 on TT.TransactionInvNum=TT2.TransactionInvNum and TT.ProjectID=TT2.ProjectID")
                sbAR.Append(" 	WHERE isnull(TT.TransactionPayAmtApplied,0)+isnull(TT.InvRetainerAmtApplied,0)<>0   AND (ISNULL(TT.IsDraft, 0)<>-1)   AND Payment.APTransactionID IS NULL " & strTransactionIDRestriction)
                ' Grouping BB by AcTransactionID gives one credit row per transaction even when
                ' several rows of a list or all-records run are processed together.
                sbAR.Append("  ) BB Group by AcTransactionID")
                sbAR.Append("  ) AA")
                ' The outer grouping merges rows sharing transaction, account and entry type, so
                ' duplicate legs become one detail row with summed amounts.
                sbAR.Append("  Group By AA.AcTransactionID, AA.AccountID, EntryType")
            Else
                sbAR.Append("  SELECT  '00000000-0000-0000-0000-000000000000' AS TransactionDetailID,")
                ' CSTR turns the GUID into text before MAX; IIF keeps a null MasterRecordID null
                ' instead of converting it.
                sbAR.Append("  AcTransactionID, MAX(IIF(ISNULL(AA.MasterRecordID),NULL,CSTR(AA.MasterRecordID))) AS MasterRecordID, ")
                sbAR.Append("  MAX(EntryType) AS [TransactionType] , ")
                sbAR.Append("  MAX(AA.IsParent) AS IsParent, ")
                sbAR.Append(" AA.ClassID AS ClassID, MAX([Date]) As TransactionDate,  ")
                sbAR.Append("  IIF(MAX(AA.DebitAmount) <>0, AccountID, NULL) AS DebitAccountID, ")
                sbAR.Append("  IIF(MAX(AA.CreditAmount) <>0, AccountID, NULL) AS CreditAccountID, ")
                sbAR.Append("  SUM(AA.DebitAmount) AS DebitAmount, ")
                sbAR.Append("  SUM(AA.CreditAmount) AS CreditAmount,  ")
                ' Access has no two-argument ISNULL, so each side is written out as
                ' IIF(ISNULL(x),'',x) before the + concatenation.
                sbAR.Append("  IIF(ISNULL(IIF(MAX(AA.DebitAmount) <>0, AccountID, NULL)),'',IIF(MAX(AA.DebitAmount) <>0, AccountID, NULL))  + ")
                sbAR.Append("  IIF(ISNULL(IIF(MAX(AA.CreditAmount) <>0, AccountID, NULL)),'',IIF(MAX(AA.CreditAmount) <>0, AccountID, NULL))  AS ThisAccountID, ")
                sbAR.Append("  Now() AS LastUpdated  ")
                sbAR.Append("  FROM  ")
                sbAR.Append("  ( ")
                sbAR.Append("  SELECT TT.ClassID, TT.TransactionID,  ")
                sbAR.Append("  TT.TransactionID AS AcTransactionID, ")
                sbAR.Append("  TT2.aTransactionID AS MasterRecordID, ")
                sbAR.Append("  IIF( ")
                sbAR.Append(" IIF(ISNULL(Payment.PayRetainer),0,Payment.PayRetainer)<>0  ")
                sbAR.Append(" ,  ")
                sbAR.Append(" 23  ")
                sbAR.Append("  ,  ")
                sbAR.Append(" IIF( ")
                sbAR.Append(" IIF(ISNULL(TT.InvRetainerAmtApplied),0,TT.InvRetainerAmtApplied)=0  ")
                sbAR.Append(" , ")
                ' SWITCH tests its condition/value pairs in order; the final True pair acts as the
                ' ELSE of the SQL CASE.
                sbAR.Append(" SWITCH(TT.PaymentMethod = '3', 34,TT.PaymentMethod = '4', 33,TT.PaymentMethod = '11', 30,TT.PaymentMethod = '6', 31 ,True,  IIF(IIF(ISNULL(payment.IsLegacy), 0,payment.IsLegacy)=0, 16, 32)) ")
                sbAR.Append(" ,	 ")
                sbAR.Append(" 24 ")
                sbAR.Append(" ) ")
                sbAR.Append(" )  ")
                sbAR.Append(" AS EntryType,    ")
                sbAR.Append("  IIF(ISNULL(IIF(ISNULL(PayDate),TT.InvoiceDate,PayDate)), TT.TransactionDate,IIF(ISNULL(PayDate),TT.InvoiceDate,PayDate)) as [Date],  ")
                sbAR.Append("  IIF( ")
                sbAR.Append("  		(TT.InvRetainerAmtApplied <> 0)  ")
                sbAR.Append("  ,  ")
                sbAR.Append("  		IIF(ISNULL(TT.PayID),  '" & objProjectID.ToString & "' ,  IIF(ISNULL(TT.IncomeAccountID),'" & cDefaultRetainerLiabilityAccount & "' ,TT.IncomeAccountID) )  ")
                sbAR.Append("  ,        ")
                sbAR.Append("  		(")
                sbAR.Append("  				IIF(TT.PaymentMethod ='3' OR TT.PaymentMethod ='4'  OR TT.PaymentMethod ='6', ")
                sbAR.Append("  						'" & objIncomeAccount & "'  ")
                sbAR.Append("  			,  ")
                sbAR.Append(" 						IIF(IIF(ISNULL(payment.IsLegacy), 0,payment.IsLegacy)=0, ")
                sbAR.Append("  						'" & cUnDepositedFundAccount & "' ,'12010')")
                sbAR.Append("  			) ")
                sbAR.Append("  	)   ")
                sbAR.Append("  ) ")
                sbAR.Append("  AS AccountID,     ")
                sbAR.Append("  IIF(IIF(ISNULL(TT.TransactionPayAmtApplied),0,TT.TransactionPayAmtApplied)=0, IIF(ISNULL(TT.InvRetainerAmtApplied),0,TT.InvRetainerAmtApplied), IIF(ISNULL(TT.TransactionPayAmtApplied),0,TT.TransactionPayAmtApplied)) as DebitAmount,  NULL as CreditAmount,   ")
                sbAR.Append("  (TT.TransactionPayAmtApplied-0) as Amount , 0 AS IsParent ")
                ' Jet requires each join pair to be parenthesised when a FROM clause has more than
                ' one join.
                sbAR.Append("  FROM ((TransactionTable TT  ")
                sbAR.Append("  LEFT JOIN Payment on TT.PayID=Payment.PayID)  ")
                sbAR.Append("  LEFT JOIN (Select MAX(TransactionID) AS aTransactionID,TransactionInvNum, ProjectID from TransactionTable Where PayID is null Group by TransactionInvNum, ProjectID) TT2 on TT.TransactionInvNum=TT2.TransactionInvNum and TT.ProjectID=TT2.ProjectID) ")
                sbAR.Append("  WHERE IIF(ISNULL(TT.TransactionPayAmtApplied),0,TT.TransactionPayAmtApplied)+IIF(ISNULL(TT.InvRetainerAmtApplied),0,TT.InvRetainerAmtApplied)<>0  AND (IIF(ISNULL(TT.IsDraft), 0,TT.IsDraft)<>-1)     AND Payment.APTransactionID IS NULL " & strTransactionIDRestriction)
                sbAR.Append("  UNION ALL ")
                ' ClassID appears here without MAX because it is part of BB's GROUP BY.
                sbAR.Append("  SELECT ClassID  ,null, AcTransactionID, Null AS MasterRecordID, MAX(EntryType), MAX([Date]), MAX(AccountID), Null, sum(CreditAmount), null, -1 ")
                sbAR.Append("  FROM ")
                sbAR.Append("  		(    ")
                sbAR.Append("  		SELECT  TT.ClassID,TT.TransactionID,  ")
                sbAR.Append("  		TT.TransactionID AS AcTransactionID,   ")
                sbAR.Append("  		TT2.aTransactionID AS MasterRecordID, ")

                sbAR.Append("  	IIF( ")
                sbAR.Append("  	IIF(ISNULL(Payment.PayRetainer),0,Payment.PayRetainer)<>0  ")
                sbAR.Append("  	,  ")
                sbAR.Append("  	23  ")
                sbAR.Append("  	,  ")
                sbAR.Append("  	IIF( ")
                sbAR.Append("  	IIF(ISNULL(TT.InvRetainerAmtApplied),0,TT.InvRetainerAmtApplied)=0  ")
                sbAR.Append("  	, ")
                sbAR.Append("  	SWITCH(TT.PaymentMethod = '3', 34,TT.PaymentMethod = '4', 33,TT.PaymentMethod = '11', 30,TT.PaymentMethod = '6', 31 ,True,  IIF(IIF(ISNULL(payment.IsLegacy), 0,payment.IsLegacy)=0, 16, 32)) ")
                sbAR.Append("  	,	 ")
                sbAR.Append("  	24 ")
                sbAR.Append("  	) ")
                sbAR.Append("  	)  ")
                sbAR.Append("  	AS EntryType,     ")

                sbAR.Append("  		IIF(ISNULL(IIF(ISNULL(PayDate),TT.InvoiceDate,PayDate)), TT.TransactionDate,IIF(ISNULL(PayDate),TT.InvoiceDate,PayDate)) As [Date],        ")
                sbAR.Append("  		IIF(IIF(ISNULL(Payment.PayRetainer),0,Payment.PayRetainer)<>0,  	IIF(ISNULL(TT.PayID),  '" & objProjectID.ToString & "' ,  IIF(ISNULL(TT.IncomeAccountID),'" & cDefaultRetainerLiabilityAccount & "' ,TT.IncomeAccountID) )  ")
                sbAR.Append("  	, IIF(ISNULL(TT.ARAccountID),'" & cARAccount & "',TT.ARAccountID))  AS AccountID,   ")

                ' Unlike the SQL credit leg, a null retainer amount becomes 0 here.
                sbAR.Append("  		NULL as DebitAmount,  IIF(IIF(ISNULL(TT.TransactionPayAmtApplied),0,TT.TransactionPayAmtApplied)=0, IIF(ISNULL(TT.InvRetainerAmtApplied),0,TT.InvRetainerAmtApplied), IIF(ISNULL(TT.TransactionPayAmtApplied),0,TT.TransactionPayAmtApplied)) as CreditAmount,   ")
                sbAR.Append("  		(TT.TransactionPayAmtApplied-0) as Amount ")
                sbAR.Append("  		from ((TransactionTable  TT ")
                sbAR.Append("  		LEFT JOIN Payment on TT.PayID=Payment.PayID)   ")
                sbAR.Append("  		LEFT JOIN (Select MAX(TransactionID) AS aTransactionID,TransactionInvNum, ProjectID from TransactionTable Where PayID is null Group by TransactionInvNum, ProjectID) TT2 on TT.TransactionInvNum=TT2.TransactionInvNum and TT.ProjectID=TT2.ProjectID) ")
                sbAR.Append("  		WHERE IIF(ISNULL(TT.TransactionPayAmtApplied),0,TT.TransactionPayAmtApplied)+IIF(ISNULL(TT.InvRetainerAmtApplied),0,TT.InvRetainerAmtApplied)<>0  " &
                            " AND (IIF(ISNULL(TT.IsDraft), 0,TT.IsDraft)<>-1)     " & "  AND Payment.APTransactionID IS NULL " & strTransactionIDRestriction)
                ' BB is grouped by transaction and class, matching the outer grouping that
                ' follows.
                sbAR.Append("  		) BB Group by AcTransactionID,ClassID ")
                sbAR.Append("  ) AA ")
                sbAR.Append("  Group By AA.AcTransactionID, AA.AccountID, EntryType,ClassID ")
            End If

            ' The query is appended first and strCompare2 is then inserted at position 0, leaving
            ' the query between the two wrapper parts.
            sbCompare.Append(sbAR)
            sbCompare.Insert(0, strCompare2)
            sbCompare.Append(strCompare3)

            ' Both counts start at 0. When the check below is skipped, intYes stays 0, which
            ' forces the rewrite condition further down to be true.
            Dim intNo As Integer = 0
            Dim intYes As Integer = 0
            ' The check runs only on SQL Server for a single ID. The match count is queried only
            ' if stored rows exist, since with none a rewrite happens anyway.
            If gs_DataProvider.ToUpper = "SQL" AndAlso Not pAllRecords AndAlso pTransactionID <> "" Then
                intYes = Convert.ToInt32(gf_ExecuteQueryScalar(strCompare1, , False))
                If intYes > 0 Then
                    intNo = Convert.ToInt32(gf_ExecuteQueryScalar(sbCompare.ToString, , False))
                End If
            End If

            sbCompare.Clear()
            sbCompare.Append(sbAR)
            Dim dt As DataTable
            ' The same query text is now executed to get the rows to insert.
            dt = gf_GetDataTable(sbAR.ToString, cnGlobalBQAccounting)
            Dim intNoOfRecords As Integer = 0
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                intNoOfRecords = dt.Rows.Count
            End If

            ' Rows are rewritten when a stored row lacks an exact match, when nothing is stored,
            ' or when the computed row count differs from the stored count. Example: 2 stored and
            ' 2 matched with 2 computed → skip; 2 stored and 2 matched with 3 computed → rewrite.
            If Not dt Is Nothing AndAlso ((Not intNo = intYes) Or intYes = 0 Or (Not intNoOfRecords = intYes)) Then
                If Not pNoDelete Then
                    If pTransactionID <> "" Then
                        ' Old rows for the single transaction are removed before inserting, so the
                        ' computed set replaces them instead of being added beside them.
                        DeleteARTransactionDetail(pTransactionID, Nothing)
                    End If
                End If
                ' WHERE 1=2 returns no rows but loads the ARTransactionDetails schema. The
                ' DataTable gets the right columns and OleDbCommandBuilder can derive the INSERT
                ' command from it.
                Dim strSQLCategoryTrans As String = "SELECT *  FROM ARTransactionDetails WHERE 1=2;"
                Dim dta As OleDbDataAdapter
                Dim dtb As OleDbCommandBuilder
                dta = New OleDbDataAdapter(strSQLCategoryTrans, cnGlobalBQAccounting)
                dtb = New OleDbCommandBuilder(dta)
                ' The table only ever receives added rows, so Update issues INSERTs.
                dtb.ConflictOption = ConflictOption.OverwriteChanges
                Dim dtARCaseTransaction As New DataTable
                dta.Fill(dtARCaseTransaction)
                dtARCaseTransaction.AcceptChanges()
                Dim drInvoicePayments As DataRow
                ' Copies each computed row into a new detail row, adding a fresh GUID and the
                ' fixed values IsAdjustment 0, IsTopRow 0 and CashRatio 1.
                For Each drPayment As DataRow In dt.Rows
                    drInvoicePayments = dtARCaseTransaction.NewRow
                    drInvoicePayments("TransactionDetailID") = Guid.NewGuid
                    drInvoicePayments("LinkedRecordID") = drPayment.Item("AcTransactionID")
                    drInvoicePayments("TransactionType") = drPayment.Item("TransactionType")
                    ' A null IsParent is stored as 0.
                    drInvoicePayments("IsParent") = IIf(IsDBNull(drPayment.Item("IsParent")), 0, drPayment.Item("IsParent"))
                    drInvoicePayments("MasterRecordID") = drPayment.Item("MasterRecordID")
                    drInvoicePayments("ClassID") = drPayment.Item("ClassID")
                    ' DataRow column lookup by name falls back to a case-insensitive match, so
                    ' this spelling still finds TransactionDate.
                    drInvoicePayments("TransactionDate") = drPayment.Item("TransacTionDate")
                    drInvoicePayments("DebitAccountID") = drPayment.Item("DebitAccountID")
                    drInvoicePayments("CreditAccountID") = drPayment.Item("CreditAccountID")
                    drInvoicePayments("DebitAmount") = drPayment.Item("DebitAmount")
                    drInvoicePayments("CreditAmount") = drPayment.Item("CreditAmount")
                    drInvoicePayments("ThisAccountID") = drPayment.Item("ThisAccountID")
                    drInvoicePayments("LastUpdated") = drPayment.Item("LastUpdated")
                    drInvoicePayments("IsAdjustment") = 0
                    drInvoicePayments("IsTopRow") = 0
                    drInvoicePayments("CashRatio") = 1
                    dtARCaseTransaction.Rows.Add(drInvoicePayments)
                Next
                ' Sends one INSERT for each added row through the command builder.
                dta.Update(dtARCaseTransaction)
            End If

            ' These passes run for all-records and ID-list calls. For a list, the TransactionID
            ' restriction confines each UPDATE to the listed transactions.
            If pAllRecords OrElse pTransactionID = "" Then
                sbAR.Clear()
                If gs_DataProvider.ToUpper = "SQL" Then
                    ' Debit lines on the default liability account for retainer applications (no
                    ' PayID) move to the project's LiabilityAccountID, or stay on the default when
                    ' that is null.
                    sbAR.Append("UPDATE AR SET AR.DebitAccountID=ISNULL(P.LiabilityAccountID,'" & cDefaultRetainerLiabilityAccount & "'),AR.ThisAccountID=ISNULL(P.LiabilityAccountID,'" & cDefaultRetainerLiabilityAccount & "') ")
                    sbAR.Append(" FROM ((TransactionTable TT INNER JOIN Project P  ON TT.ProjectID=P.ProjectID) INNER JOIN ARTransactionDetails AR ON AR.LinkedRecordID=TT.TransactionID) WHERE TT.PayID IS NULL AND TT.InvRetainerAmtApplied<>0 AND TT.InvRetainerAmtApplied IS NOT NULL  " &
                 " AND AR.DebitAccountID='" & cDefaultRetainerLiabilityAccount & "'  " & " ")
                    ' For all-records runs the restriction would only add " AND 1=1", so it is
                    ' left off.
                    If Not pAllRecords Then
                        sbAR.Append(strTransactionIDRestriction)
                    End If
                    gf_ExecuteQuery(sbAR.ToString, , 90)
                    sbAR.Clear()
                    ' Payment rows (PayID set) with PaymentMethod 3 whose debit account is the
                    ' literal '40000' move to the project's IncomeAccountID, or to
                    ' cDefaultIncomeAccount when that is null.
                    sbAR.Append("UPDATE AR SET AR.DebitAccountID=ISNULL(P.IncomeAccountID,'" & cDefaultIncomeAccount & "'),AR.ThisAccountID=ISNULL(P.IncomeAccountID,'" & cDefaultIncomeAccount & "') ")
                    sbAR.Append(" FROM ((TransactionTable TT INNER JOIN Project P  ON TT.ProjectID=P.ProjectID) INNER JOIN ARTransactionDetails AR ON AR.LinkedRecordID=TT.TransactionID) WHERE TT.PayID IS NOT NULL " &
                 "  AND AR.DebitAccountID='40000' " & " AND TT.PaymentMethod=3  " & " ")
                    If Not pAllRecords Then
                        sbAR.Append(strTransactionIDRestriction)
                    End If
                    gf_ExecuteQuery(sbAR.ToString, , 90)
                    sbAR.Clear()
                    ' Detail rows of type 30 (PaymentMethod '11' in the entry-type rules) on the
                    ' debit side (IsParent 0) take the transaction's own IncomeAccountID when it
                    ' has one.
                    sbAR.Append("UPDATE ARTD SET ARTD.DebitAccountID=TT.IncomeAccountID, ARTD.ThisAccountID=TT.IncomeAccountID ")
                    sbAR.Append("FROM ARTransactionDetails ARTD INNER JOIN TransactionTable TT ON ARTD.LinkedRecordID=TT.TransactionID ")
                    sbAR.Append("WHERE ARTD.TransactionType=30 AND IsParent=0 AND TT.IncomeAccountID IS NOT NULL ")
                    If Not pAllRecords Then
                        sbAR.Append(strTransactionIDRestriction)
                    End If
                    gf_ExecuteQuery(sbAR.ToString, , 90)
                Else
                    ' Jet places the joined tables directly after UPDATE and the SET clause after
                    ' them. This pass moves retainer-application debits from the default liability
                    ' account to the project's liability account.
                    sbAR.Append("UPDATE    ((TransactionTable TT INNER JOIN Project P  ON TT.ProjectID=P.ProjectID) INNER JOIN ARTransactionDetails AR ON AR.LinkedRecordID=TT.TransactionID)  SET AR.DebitAccountID=IIF(ISNULL(P.LiabilityAccountID),'" & cDefaultRetainerLiabilityAccount & "',P.LiabilityAccountID),AR.ThisAccountID=IIF(ISNULL(P.LiabilityAccountID),'" & cDefaultRetainerLiabilityAccount & "',P.LiabilityAccountID) ")
                    sbAR.Append(" WHERE TT.PayID IS NULL AND TT.InvRetainerAmtApplied<>0 AND TT.InvRetainerAmtApplied IS NOT NULL " &
                 " AND AR.DebitAccountID='" & cDefaultRetainerLiabilityAccount & "' ")
                    If Not pAllRecords Then
                        sbAR.Append(strTransactionIDRestriction)
                    End If
                    gf_ExecuteQuery(sbAR.ToString, , 90)
                    sbAR.Clear()

                    ' Same as the SQL pass for method-3 payments, except that the rows matched
                    ' here are those whose debit account equals cDefaultIncomeAccount.
                    sbAR.Append("UPDATE    ((TransactionTable TT INNER JOIN Project P  ON TT.ProjectID=P.ProjectID) INNER JOIN ARTransactionDetails AR ON AR.LinkedRecordID=TT.TransactionID)  SET AR.DebitAccountID=IIF(ISNULL(P.IncomeAccountID),'" & cDefaultIncomeAccount & "',P.IncomeAccountID),AR.ThisAccountID=IIF(ISNULL(P.IncomeAccountID),'" & cDefaultIncomeAccount & "',P.IncomeAccountID) ")

                    sbAR.Append(" WHERE TT.PayID IS NOT NULL " &
                 " AND AR.DebitAccountID='" & cDefaultIncomeAccount & "' " & " AND TT.PaymentMethod=3 " & "")
                    If Not pAllRecords Then
                        sbAR.Append(strTransactionIDRestriction)
                    End If
                    gf_ExecuteQuery(sbAR.ToString, , 90)
                    sbAR.Clear()

                    sbAR.Clear()
                    ' Access form of the type-30 pass: debit rows take TT.IncomeAccountID when it
                    ' is set.
                    sbAR.Append("UPDATE ARTransactionDetails ARTD INNER JOIN TransactionTable TT ON ARTD.LinkedRecordID=TT.TransactionID ")
                    sbAR.Append("SET ARTD.DebitAccountID=TT.IncomeAccountID, ARTD.ThisAccountID=TT.IncomeAccountID ")
                    sbAR.Append("WHERE ARTD.TransactionType=30 AND IsParent=0 AND TT.IncomeAccountID IS NOT NULL ")
                    If Not pAllRecords Then
                        sbAR.Append(strTransactionIDRestriction)
                    End If
                    gf_ExecuteQuery(sbAR.ToString, , 90)
                End If
            End If

        Catch ex As Exception
            ' A bare Throw keeps the original stack trace. Deletes, inserts or updates completed
            ' before the failure are not undone here.
            Throw
        End Try

    End Sub

End Class
End Namespace
