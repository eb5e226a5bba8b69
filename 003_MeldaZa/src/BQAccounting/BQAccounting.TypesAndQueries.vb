' Defines the numbering for transaction types, AR entry types, AP detail types and payee types,
' plus query helpers that run raw SQL text over the shared OleDb connection cnGlobalBQAccounting.
' Most statements are written twice: SQL Server syntax when gs_DataProvider is "SQL", and Jet
' syntax otherwise, with GUIDs written either as quoted text or as {guid {...}} literals.
' IsLinkedToPaidAP and UpdateAccountClassForOrphanVB are built on gf_ExecuteQueryScalar,
' ExecuteScalarOrRaise and gf_ExecuteQuery. The gf_ helpers swallow errors and return "" or -1,
' while ExecuteScalarOrRaise lets errors reach the caller. Settings lookups, table loading,
' US-style date text and a minimal dispose pattern make up the rest of this class part.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Globalization

Namespace BQAccounting

    ''' <summary>
    ''' Values are stored and compared as numbers. Concatenating a member into SQL text with &amp;
    ''' writes its number, so TransactionType.Bill becomes 6. The numbers are not in declaration
    ''' order, leave gaps and include one negative value, so each member must be read by its own
    ''' value, not its position.
    ''' </summary>
    Public Enum TransactionType As Short  'And the transactiontype, codes are from checking account
        Check = 0
        EFT = 1
        Transfer = 2
        Deposit = 3
        BillPay = 4
        GENJRNL = 5
        Bill = 6
        BillCredit = 7
        CREDMEMO = 8
        CCCHARGE = 9
        CCCREDIT = 10
        Discount = 11
        Invoice = 12
        ITEMRCPT = 13
        LIABCHK = 14
        PAYCHK = 15
        Payment = 16
        STMTCHG = 17
        RCPT = 18
        TAXPMT = 19
        JRNL_PARENT_ENTRY = 20
        OTHER = 21
        MNLINV = 22
        Retainer = 23
        Retainer_Applied = 24
        PayExpense = -4
        ExpTaxBilled = 26
        ServiceTaxBilled = 25
        MST = 27
        MET = 29
        InvoiceCredit = 34
        WriteOff = 33
        NSF = 30
        Debit = 31
        LegacyPayment = 32
        FixedFee = 42
        Service = 43
        Expense = 44
        PurchaseTax = 35
    End Enum

    ''' <summary>
    ''' The entry types InsertInvoicesIntoAR writes to ARTransactionDetails, as the TransactionType
    ''' numbers the payment rows beside them use. No code here writes a retention release; its
    ''' value is one that TransactionType leaves free, so the filters that leave it out keep every
    ''' row written here.
    ''' </summary>
    Friend Enum Types As Short
        ''' <summary>
        ''' Every member except the retention release takes its number straight from
        ''' TransactionType. A Types value therefore equals the TransactionType number stored in the
        ''' same column.
        ''' </summary>
        AR_ACTIVITY_TIME = TransactionType.Invoice
        AR_ACTIVITY_DISCOUNT = TransactionType.Discount
        AR_ACTIVITY_SERVICE_TAX = TransactionType.ServiceTaxBilled
        AR_ACTIVITY_EXPENSE_TAX = TransactionType.ExpTaxBilled
        AR_ACTIVITY_GST_SERVICE_TAX = TransactionType.MST
        AR_ACTIVITY_GST_EXPENSE_TAX = TransactionType.MET
        AR_ACTIVITY_FIXED_FEE = TransactionType.FixedFee
        AR_ACTIVITY_ITEM_FROM_ITEMS = TransactionType.Service
        AR_ACTIVITY_EXPENSE_FROM_ITEMS = TransactionType.Expense
        AR_ACTIVITY_RETENTION_RELEASE = 28
    End Enum

    ''' <summary>
    ''' AP detail types: the bill's own rows (6), and the two others that every AP query here
    ''' leaves out of a bill's payments, 20 (parent rows, the ones reconciled) and 35.
    ''' </summary>
    Friend Enum TRANS_TYPE As Short
        APT_Bill = TransactionType.Bill
        ''' <summary>
        ''' Same number as JRNL_PARENT_ENTRY, so the IsLinkedToPaidAP filters, which name
        ''' TransactionType directly, exclude these rows as well.
        ''' </summary>
        APT_Recld_RC_CC_Paid = TransactionType.JRNL_PARENT_ENTRY
        APT_UnAppliedCredit = TransactionType.PurchaseTax
    End Enum

    ''' <summary>
    ''' Payee kinds numbered from 0. Like the enums above it is a Short, so each member converts to
    ''' a 16-bit integer.
    ''' </summary>
    Public Enum PayeeType As Short

        VENDOR = 0
        EMPLOYEE = 1
        CLIENT = 2

    End Enum


    Partial Public Class BQAccounting : Implements IDisposable

        ''' <summary>
        ''' Check to see if the time or expense entry in question has been locked by being related to an AP check, if so, then return true and furnish the check number.
        ''' </summary>
        ''' <param name="pTEELID">can be either time or expense ID</param>
        ''' <param name="pBillNO">Referenced value (bill no) for the vendor bill concerned is returned in this var if the passed in ELID||TEID is linked to a billid, else empty string is returned</param>
        ''' <param name="pCheckNo">Referenced Value (Check No) for the check to which it is linked. If the passed in ELID||TEID is linked to a checkNo return value in this var, else empty string is returned</param>
        ''' <returns> A value of TRUE is returned if the check is linked to a bill or another check. If the check is not linked to another bill/check, false is returned.</returns>
        Public Function IsLinkedToPaidAP(ByVal pTEELID As String, ByRef pBillNO As String, ByRef pCheckNo As String) As Boolean
            ' Any exception inside reaches the Catch and reports the entry as linked; this
            ' includes the one Trim raises for a Nothing id, so a failure leans toward locking.
            ' Neither ByRef output is cleared here. On False, or when a lookup finds no number,
            ' both keep whatever the caller passed in.
            Try
                Dim lcSQL As String
                ' A blank or whitespace-only id has no entry to check, so it is reported as not
                ' linked.
                If pTEELID.Trim() = "" Then Return False

                Dim lcGuid As Guid
                ' Text that is not a GUID is reported as linked before any query runs, so only
                ' GUID text reaches the SQL below. For example, "12" returns True with neither
                ' output set.
                If Not Guid.TryParse(pTEELID, lcGuid) Then Return True

                ' First check: is the entry attached, through TimeExpense, to a vendor bill that
                ' has at least one AP detail row of a type other than Bill (6), PurchaseTax (35)
                ' or JRNL_PARENT_ENTRY (20)?
                lcSQL = "Select MAX(VB.BillNumber) AS BillNumber " & _
                  " FROM ((VendorBill VB INNER JOIN " & _
                  " TimeExpense TE ON TE.VendorBillID=VB.VendorBillID) INNER JOIN APTransactionDetails AD ON "

                ' The three exclusions concatenate as their numbers, giving "<>6 ... <>35 ...
                ' <>20". The id is quoted for SQL Server and written as a {guid {...}} literal for
                ' other providers.
                lcSQL += " AD.VendorBillID=VB.VendorBillID) WHERE AD.TransactionType<>" & _
                           TransactionType.Bill & _
                            "  AND AD.TransactionType<>" & _
                                  TransactionType.PurchaseTax & _
                                  "  AND AD.TransactionType<>" & _
                                          TransactionType.JRNL_PARENT_ENTRY & _
                                                               " AND TEID=" & IIf(gs_DataProvider.ToUpper() = "SQL", "'" & pTEELID & "'", "{guid {" & pTEELID & "}};")

                ' MAX reduces several matching bills to one bill number. A NULL result becomes ""
                ' through the & "" concatenation. A failing lookup here (the company file's TimeExpense
                ' has no TEID) falls through to the counts below, whose errors count as linked.
                lcSQL = gf_ExecuteQueryScalar(lcSQL, cnGlobalBQAccounting) & ""

                ' A bill number ends the check at once, and pCheckNo is left untouched in that
                ' case.
                If lcSQL <> "" Then

                    pBillNO = lcSQL
                    Return True

                End If

                ' Next the id is tried as a TimeEntry TEID: count AP detail rows, excluding the
                ' same three types, on the AP transaction that the time entry points to.
                ' ExecuteScalarOrRaise is used so a failing count throws into the Catch (reported
                ' as linked) instead of reading as zero. Val turns "" into 0.
                If Val(ExecuteScalarOrRaise("SELECT Count(*) " & _
                                " FROM APTransactionDetails AD INNER JOIN TimeEntry TE ON AD.APTransactionID=TE.APTransactionID" & _
                                " WHERE   TransactionType<>" & _
                                       TransactionType.Bill & _
                                       "  AND   TransactionType<>" & _
                                                TransactionType.PurchaseTax & _
                                               "  AND  TransactionType<>" & _
                                                TransactionType.JRNL_PARENT_ENTRY & _
                                               " AND   TEID=" & IIf(gs_DataProvider.ToUpper() = "SQL", _
                                                                    "'" & pTEELID & "'", "{guid {" & pTEELID & "}}")) & "") = 0 Then

                    ' The id is tried as an ExpenseLog ELID only when the time-entry count is 0. A
                    ' nonzero time count skips this query and goes straight to the check-number
                    ' lookup.
                    If Val(ExecuteScalarOrRaise("SELECT Count(*) " & _
                                   " FROM APTransactionDetails AD INNER JOIN ExpenseLog TE ON AD.APTransactionID=TE.APTransactionID" & _
                                   " WHERE  TransactionType<>" & _
                                       TransactionType.Bill & _
                                       "  AND  TransactionType<>" & _
                                                TransactionType.PurchaseTax & _
                                               "  AND  TransactionType<>" & _
                                                TransactionType.JRNL_PARENT_ENTRY & _
                                               " AND ELID=" & IIf(gs_DataProvider.ToUpper() = "SQL", _
                                                                   "'" & pTEELID & "'", "{guid {" & pTEELID & "}}")) & "") = 0 Then

                        ' Both counts are 0, so no AP transaction of a counted type references the
                        ' entry and it is reported as unlocked.
                        Return False
                    End If


                End If

                ' At least one count was nonzero. The UNION ALL collects the APTransactionID from
                ' whichever table holds the id, and MAX(Ref) picks a single reference when several
                ' transactions match.
                lcSQL = "Select MAX(Ref) FROM APTransactionTable AT INNER JOIN " & _
                        "(SELECT APTransactionID FROM TimeEntry   WHERE TEID=" & IIf(gs_DataProvider.ToUpper() = "SQL", "'" & pTEELID & "'", "{guid {" & pTEELID & "}}") & _
                        "   UNION ALL SELECT APTransactionID FROM ExpenseLog   WHERE ELID=" & IIf(gs_DataProvider.ToUpper() = "SQL", "'" & pTEELID & "'", "{guid {" & pTEELID & "}}") & _
                        ") TE ON TE.APTransactionID=AT.APTransactionID"

                ' gf_ExecuteQueryScalar hides errors and returns "" for them, so a failed lookup
                ' looks the same as a transaction with no Ref.
                lcSQL = gf_ExecuteQueryScalar(lcSQL, cnGlobalBQAccounting) & ""

                ' An empty Ref leaves pCheckNo as it was but still returns True, because the
                ' counts already showed a link.
                If lcSQL = "" Then
                Else
                    pCheckNo = lcSQL
                End If
                Return True
            Catch ex As Exception
                Return True
            Finally

            End Try

        End Function

        ''' <summary>
        ''' Returns the first column of the first row as text, or "" for NULL. Errors are raised to
        ''' the caller.
        ''' </summary>
        Private Function ExecuteScalarOrRaise(ByVal pString As String) As String
            ' Always runs on cnGlobalBQAccounting, with the same 90-second timeout as
            ' gf_ExecuteQueryScalar. The Using block disposes the command even when ExecuteScalar
            ' throws.
            Using lcCmd As New OleDbCommand(pString, cnGlobalBQAccounting)
                lcCmd.CommandType = CommandType.Text
                lcCmd.CommandTimeout = 90
                Dim lcValue As Object = lcCmd.ExecuteScalar()
                ' No row (Nothing) and a NULL value (DBNull) both give "", so callers cannot tell
                ' the two apart.
                If lcValue Is Nothing OrElse lcValue Is Convert.DBNull Then Return ""
                Return lcValue.ToString()
            End Using
        End Function

        ''' <summary>
        ''' Fills blank account and class fields on every TimeEntry and ExpenseLog row tied to the
        ''' vendor bill, using twelve UPDATEs: Project then Activity for TimeEntry, Project then
        ''' Expense for ExpenseLog. Each UPDATE touches only fields that are still blank, so Project
        ''' values win and the second source fills only what the project left empty. Example: a
        ''' TimeEntry with no ExpenseAccountID, whose Project has account P and whose Activity has
        ''' A, ends with P. If the Project's account is NULL, the first UPDATE writes NULL and the
        ''' Activity UPDATE then writes A.
        ''' </summary>
        Public Sub UpdateAccountClassForOrphanVB(ByVal vendorBillID As String)
            Try
                Dim strWhere As String
                Dim sqlString As String

                Dim lcGuid As Guid
                ' A vendorBillID that is not a GUID changes nothing, and non-GUID text never
                ' reaches the WHERE clause built next.
                If Not Guid.TryParse(vendorBillID, lcGuid) Then Exit Sub

                ' strWhere is built once and appended to every statement after a "T." or "EL."
                ' prefix, so it must stay a bare VendorBillID comparison.
                If gs_DataProvider.ToUpper() = "SQL" Then
                    strWhere = "VendorBillID = '" + vendorBillID + "'"
                Else
                    strWhere = "VendorBillID = {guid {" + vendorBillID + "}}"
                End If

                'update expense account ID
                If gs_DataProvider.ToUpper() = "SQL" Then
                    ' The SQL Server branch uses the UPDATE alias ... FROM join form, and the Else
                    ' branch uses Jet's UPDATE join ... SET form. Both carry the same WHERE, so
                    ' the two providers change the same rows.
                    sqlString = "UPDATE T SET  T.ExpenseAccountID = P.ExpenseAccountID  "
                    sqlString += " FROM   TimeEntry T  INNER JOIN Project P on P.ProjectID = T.ProjectID"
                    sqlString += " WHERE "
                    ' An account field counts as blank when it is NULL or an empty string.
                    sqlString += " (T.ExpenseAccountID IS NULL OR T.ExpenseAccountID = '')"
                    sqlString += " AND T." + strWhere
                Else
                    sqlString = "UPDATE TimeEntry T  INNER JOIN Project P on P.ProjectID = T.ProjectID "
                    sqlString += " SET  T.ExpenseAccountID = P.ExpenseAccountID "
                    sqlString += " WHERE "
                    sqlString += " (T.ExpenseAccountID IS NULL OR T.ExpenseAccountID = '') "
                    sqlString += " AND T." + strWhere
                End If
                ' gf_ExecuteQuery swallows its own errors and returns -1, so a failing step does
                ' not stop the later ones. Passing Nothing makes it use cnGlobalBQAccounting.
                gf_ExecuteQuery(sqlString, Nothing, 90)


                'update income account ID
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE T SET  T.IncomeAccountID = P.IncomeAccountID  "
                    sqlString += " FROM   TimeEntry T  INNER JOIN Project P on P.ProjectID = T.ProjectID"
                    sqlString += " WHERE "
                    sqlString += " (T.IncomeAccountID IS NULL OR T.IncomeAccountID = '')"
                    sqlString += " AND T." + strWhere
                Else
                    sqlString = "UPDATE TimeEntry T  INNER JOIN Project P on P.ProjectID = T.ProjectID "
                    sqlString += " SET  T.IncomeAccountID = P.IncomeAccountID "
                    sqlString += " WHERE "
                    sqlString += " (T.IncomeAccountID IS NULL OR T.IncomeAccountID = '') "
                    sqlString += " AND T." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update class ID
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE T SET  T.ClassID = P.ClassID  "
                    sqlString += " FROM   TimeEntry T  INNER JOIN Project P on P.ProjectID = T.ProjectID"
                    sqlString += " WHERE "
                    ' ClassID is tested only for NULL, so any non-NULL class already on the row is
                    ' never overwritten.
                    sqlString += " T.ClassID IS NULL "
                    sqlString += " AND T." + strWhere
                Else
                    sqlString = "UPDATE TimeEntry T  INNER JOIN Project P on P.ProjectID = T.ProjectID "
                    sqlString += " SET  T.ClassID = P.ClassID  "
                    sqlString += " WHERE "
                    sqlString += " T.ClassID IS NULL "
                    sqlString += " AND T." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update expense account ID
                sqlString = String.Empty
                ' Second pass for TimeEntry: Activity values fill only what the Project pass above
                ' left blank, including where the Project's own value was NULL or empty.
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE T SET T.ExpenseAccountID = A.ExpenseAccountID "
                    sqlString += " FROM TimeEntry T   INNER JOIN Activity A  on T.ActivityID = A.ActivityID "
                    sqlString += " WHERE "
                    sqlString += " (T.ExpenseAccountID IS NULL OR T.ExpenseAccountID = '') "
                    sqlString += " AND T." + strWhere
                Else
                    sqlString = "UPDATE TimeEntry T  INNER JOIN Activity A  on T.ActivityID = A.ActivityID "
                    sqlString += " SET T.ExpenseAccountID = A.ExpenseAccountID "
                    sqlString += " WHERE "
                    sqlString += " (T.ExpenseAccountID IS NULL OR T.ExpenseAccountID = '') "
                    sqlString += " AND T." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update income account ID
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE T SET T.IncomeAccountID = A.IncomeAccountID "
                    sqlString += " FROM TimeEntry T   INNER JOIN Activity A  on T.ActivityID = A.ActivityID "
                    sqlString += " WHERE "
                    sqlString += " (T.IncomeAccountID IS NULL OR T.IncomeAccountID = '') "
                    sqlString += " AND T." + strWhere
                Else
                    sqlString = "UPDATE TimeEntry T  INNER JOIN Activity A  on T.ActivityID = A.ActivityID "
                    sqlString += " SET T.IncomeAccountID = A.IncomeAccountID "
                    sqlString += " WHERE "
                    sqlString += " (T.IncomeAccountID IS NULL OR T.IncomeAccountID = '') "
                    sqlString += " AND T." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update class ID 
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE T SET T.ClassID = A.ClassID "
                    sqlString += " FROM TimeEntry T   INNER JOIN Activity A  on T.ActivityID = A.ActivityID "
                    sqlString += " WHERE "
                    sqlString += " T.ClassID IS NULL "
                    sqlString += " AND T." + strWhere
                Else
                    sqlString = "UPDATE TimeEntry T  INNER JOIN Activity A  on T.ActivityID = A.ActivityID "
                    sqlString += " SET T.ClassID = A.ClassID "
                    sqlString += " WHERE "
                    sqlString += " T.ClassID IS NULL "
                    sqlString += " AND T." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                sqlString = String.Empty
                'expense log 
                'update expense account ID
                If gs_DataProvider.ToUpper() = "SQL" Then
                    ' ExpenseLog gets the same two-pass treatment: Project first, then Expense
                    ' matched on ExpID.
                    sqlString = "UPDATE EL set EL.ExpenseAccountID = P.ExpenseAccountID "
                    sqlString += " FROM ExpenseLog EL INNER JOIN Project P on EL.ProjectID = P.ProjectID "
                    sqlString += " WHERE "
                    sqlString += " (EL.ExpenseAccountID IS NULL OR EL.ExpenseAccountID = '') "
                    sqlString += " AND EL." + strWhere
                Else
                    sqlString = "UPDATE ExpenseLog EL  INNER JOIN Project P on EL.ProjectID = P.ProjectID "
                    sqlString += " SET EL.ExpenseAccountID =  P.ExpenseAccountID "
                    sqlString += " WHERE "
                    sqlString += " (EL.ExpenseAccountID IS NULL OR EL.ExpenseAccountID = '') "
                    sqlString += " AND EL." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update income account ID
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE EL set EL.IncomeAccountID = P.IncomeAccountID "
                    sqlString += " FROM ExpenseLog EL INNER JOIN Project P on EL.ProjectID = P.ProjectID "
                    sqlString += " WHERE "
                    sqlString += " (EL.IncomeAccountID IS NULL OR EL.IncomeAccountID = '') "
                    sqlString += " AND EL." + strWhere
                Else
                    sqlString = "UPDATE ExpenseLog EL  INNER JOIN Project P on EL.ProjectID = P.ProjectID "
                    sqlString += " SET EL.IncomeAccountID =  P.IncomeAccountID "
                    sqlString += " WHERE "
                    sqlString += " (EL.IncomeAccountID IS NULL OR EL.IncomeAccountID = '') "
                    sqlString += " AND EL." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update class ID 
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE EL set EL.ClassID = P.ClassID "
                    sqlString += " FROM ExpenseLog EL INNER JOIN Project P on EL.ProjectID = P.ProjectID "
                    sqlString += " WHERE "
                    sqlString += " EL.ClassID IS NULL  "
                    sqlString += " AND EL." + strWhere
                Else
                    sqlString = "UPDATE ExpenseLog EL  INNER JOIN Project P on EL.ProjectID = P.ProjectID "
                    sqlString += " SET EL.ClassID =  P.ClassID "
                    sqlString += " WHERE "
                    sqlString += " EL.ClassID IS NULL "
                    sqlString += " AND EL." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update account ID 
                sqlString = String.Empty
                ' Runs after the ExpenseLog Project passes, so Expense accounts apply only where
                ' the project supplied none.
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE EL SET EL.ExpenseAccountID = E.ExpenseAccountID "
                    sqlString += " FROM ExpenseLog EL   INNER JOIN Expense E  on EL.ExpID = E.ExpID "
                    sqlString += " WHERE "
                    sqlString += " (EL.ExpenseAccountID IS NULL OR EL.ExpenseAccountID = '') "
                    sqlString += " AND EL." + strWhere
                Else
                    sqlString = "UPDATE  ExpenseLog EL   INNER JOIN Expense E  on EL.ExpID = E.ExpID"
                    sqlString += " SET EL.ExpenseAccountID = E.ExpenseAccountID "
                    sqlString += " WHERE "
                    sqlString += " (EL.ExpenseAccountID IS NULL OR EL.ExpenseAccountID = '') "
                    sqlString += " AND EL." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update income account ID
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE EL SET EL.IncomeAccountID = E.IncomeAccountID "
                    sqlString += " FROM ExpenseLog EL   INNER JOIN Expense E  on EL.ExpID = E.ExpID "
                    sqlString += " WHERE "
                    sqlString += " (EL.IncomeAccountID IS NULL OR EL.IncomeAccountID = '') "
                    sqlString += " AND EL." + strWhere
                Else
                    sqlString = "UPDATE  ExpenseLog EL   INNER JOIN Expense E  on EL.ExpID = E.ExpID"
                    sqlString += " SET EL.IncomeAccountID = E.IncomeAccountID "
                    sqlString += " WHERE "
                    sqlString += " (EL.IncomeAccountID IS NULL OR EL.IncomeAccountID = '') "
                    sqlString += " AND EL." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                'update class ID
                sqlString = String.Empty
                If gs_DataProvider.ToUpper() = "SQL" Then
                    sqlString = "UPDATE EL SET EL.ClassID = E.ClassID "
                    sqlString += " FROM ExpenseLog EL   INNER JOIN Expense E  on EL.ExpID = E.ExpID "
                    sqlString += " WHERE "
                    sqlString += " (EL.ClassID IS NULL ) "
                    sqlString += " AND EL." + strWhere
                Else
                    sqlString = "UPDATE  ExpenseLog EL   INNER JOIN Expense E  on EL.ExpID = E.ExpID"
                    sqlString += " SET EL.ClassID = E.ClassID "
                    sqlString += " WHERE "
                    sqlString += " (EL.ClassID IS NULL ) "
                    sqlString += " AND EL." + strWhere
                End If
                gf_ExecuteQuery(sqlString, Nothing, 90)

                sqlString = String.Empty
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Copies each account type's DisplayOrder onto every account of that type. There is no
        ''' WHERE clause, so each call rewrites all AccountList rows and rerunning it gives the same
        ''' result.
        ''' </summary>
        Public Sub SetDisplayOrder()

            Try

                ' This test is for "JET", not "SQL". Any provider string other than JET gets the
                ' UPDATE ... FROM form, whereas the other methods give every provider other than
                ' SQL the Jet form.
                Dim pSQL = If(gs_DataProvider.ToUpper() = "JET", _
                                  "UPDATE AccountList AL INNER JOIN AccountTypeList ATL ON AL.AccountTypeID=ATL.AccountTypeID SET AL.DisplayOrder=ATL.DisplayOrder;", _
                                  "UPDATE AL SET AL.DisplayOrder=ATL.DisplayOrder FROM  AccountList AL INNER JOIN AccountTypeList ATL ON AL.AccountTypeID=ATL.AccountTypeID;")
                ' Errors in the update are swallowed by gf_ExecuteQuery, and the Catch around it
                ' ignores anything else.
                gf_ExecuteQuery(pSQL)

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Runs a SELECT and returns the first column of the first row as text, on pCN or, when pCN
        ''' is Nothing, on cnGlobalBQAccounting. Errors never reach the caller. Under On Error
        ''' Resume Next a failing ExecuteScalar leaves lcValue as Nothing, so the result is "" (or
        ''' "0" with returnNumber), the same as for no row or NULL.
        ''' </summary>
        Function gf_ExecuteQueryScalar(ByVal pString As String, Optional ByRef pCN As OleDbConnection = Nothing, Optional ByVal returnNumber As Boolean = False) As String
            Dim lcScalar As String = ""
            Dim lcValue As Object
            Dim lcCmd As OleDbCommand

            ' Blank text returns "" before any command is built, even when returnNumber is True. A
            ' Nothing string throws here, because the error handler is switched on only after this
            ' check.
            If pString.Trim = "" Then
                Return lcScalar
            End If
            On Error Resume Next
            lcCmd = New OleDbCommand

            With lcCmd
                If pCN Is Nothing Then
                    .Connection = cnGlobalBQAccounting
                Else
                    .Connection = pCN
                End If
                .CommandType = CommandType.Text
                .CommandTimeout = 90
                .CommandText = pString
            End With

            lcValue = lcCmd.ExecuteScalar()
            If lcValue Is Convert.DBNull Or lcValue Is Nothing Then
                lcScalar = ""
            Else
                lcScalar = lcValue.ToString
            End If

            ' returnNumber turns an empty result into "0" for numeric callers. A non-empty value
            ' is returned unchanged, whether or not it is numeric.
            If returnNumber And lcScalar = "" Then lcScalar = "0"

            lcCmd = Nothing

            Return lcScalar
        End Function

        ''' <summary>
        ''' Runs a non-query and returns ExecuteNonQuery's affected-row count. It returns -1 for
        ''' blank or Nothing text, and also when the command fails, because under On Error Resume
        ''' Next the failed call never assigns retVal. A result of 0 means the statement ran and
        ''' changed no rows.
        ''' </summary>
        Function gf_ExecuteQuery(ByVal pString As String, Optional ByRef pCN As OleDbConnection = Nothing, Optional ByVal cmdTimeOut As Integer = 90) As Integer
            Dim retVal As Integer = -1
            Dim lcCmd As OleDbCommand

            If pString Is Nothing OrElse pString.Trim = "" Then
                Return retVal
            End If

            On Error Resume Next
            lcCmd = New OleDbCommand

            With lcCmd
                If pCN Is Nothing Then
                    .Connection = cnGlobalBQAccounting
                Else
                    .Connection = pCN
                End If
                .CommandType = CommandType.Text
                ' Uses the caller's cmdTimeOut, unlike the fixed 90 seconds of the scalar helpers.
                .CommandTimeout = cmdTimeOut
                .CommandText = pString
            End With

            retVal = lcCmd.ExecuteNonQuery()

            lcCmd = Nothing

            Return retVal
        End Function

        ''' <summary>
        '''gf_GetDataTable.
        ''' </summary>
        ''' <param name="pSQL">String containing the sql query/ non-stored procedure command</param>
        ''' <remarks>refer to connections of Global pConn</remarks>
        Public Function gf_GetDataTable(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable
            ' Fills a new DataTable from pSQL over pConn. BeginLoadData and EndLoadData turn off
            ' notifications, index upkeep and constraint checks while Fill runs. When loading
            ' throws, the empty Catch lets the function end without a Return, so the caller gets
            ' Nothing rather than a partial table.
            Dim lcAdapter As OleDbDataAdapter = Nothing
            Try
                Dim lcTable As DataTable = New DataTable()
                lcAdapter = New OleDbDataAdapter(pSQL, pConn)
                lcTable.BeginLoadData()
                lcAdapter.Fill(lcTable)
                lcTable.EndLoadData()
                Return lcTable
            Catch ex As Exception
            Finally
                ' The adapter is disposed on both paths, and the returned table does not depend on
                ' it.
                lcAdapter.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Reads one ParamValue from BQSTable and returns it trimmed. The parameter name is
        ''' AppName, "_", KeyName; for example, AppName "Report" and KeyName "Path" look up
        ''' "Report_Path". BQDBPASSWORD, and any key with an empty AppName, are looked up by KeyName
        ''' alone. Single quotes are doubled so a name containing ' stays inside the SQL literal.
        ''' </summary>
        Public Function gf_GetSettings(ByRef AppName As String, ByRef KeyName As String, Optional ByVal pType As String = "String", Optional ByVal pDefault As String = "") As String
            On Error Resume Next

            Dim lcCmd As OleDbCommand
            Dim lcTempSQL As String

            If KeyName = "BQDBPASSWORD" Or AppName = "" Then
                lcTempSQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(KeyName, "'", "''") & "';"
            Else
                lcTempSQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(AppName, "'", "''") & "_" & Replace(KeyName, "'", "''") & "';"
            End If

            lcCmd = New OleDbCommand(lcTempSQL, cnGlobalBQAccounting)

            ' No matching row yields Nothing, which & "" turns into "".
            lcTempSQL = lcCmd.ExecuteScalar & ""

            ' pDefault replaces only an empty value, and an empty pDefault leaves the result as
            ' "".
            If lcTempSQL = "" And pDefault <> "" Then
                lcTempSQL = pDefault
            End If

            lcCmd.Dispose()
            gf_GetSettings = Trim(lcTempSQL)

        End Function

        ''' <summary>
        ''' Builds month/day/year text with no zero padding and no culture formatting; month 3 and
        ''' day 5 give "3/5/" followed by the year. With IsLongDate the time of day is appended as
        ''' hours:minutes:seconds with fractional seconds dropped, so 14:07:09.5 becomes "14:07:09".
        ''' </summary>
        Public Function MakeUSDATE(ByVal inDate As DateTime, Optional ByVal IsLongDate As Boolean = False) As String
            On Error Resume Next
            Dim lcDateString As String
            Dim lcTime As TimeSpan

            lcDateString = inDate.Month & "/" & inDate.Day & "/" & inDate.Year

            If Err.Number Then lcDateString = "01/01/100"

            MakeUSDATE = lcDateString

            If IsLongDate Then
                lcTime = inDate.TimeOfDay
                'This will not influence data stored in the table. Server datatype saves date in internal format

                If lcTime.ToString.Contains(".") Then
                    ' TimeSpan.ToString writes any fraction after a '.', which is cut off here. A
                    ' time with whole seconds has no '.' and is used as it is.
                    MakeUSDATE = lcDateString & " " & lcTime.ToString.Substring(0, lcTime.ToString.IndexOf("."))
                Else
                    MakeUSDATE = lcDateString & " " & lcTime.ToString
                End If

                ' When the current culture's time separator is not ':', each occurrence of it is
                ' replaced with ':' so the appended time keeps colons.
                If DateTimeFormatInfo.CurrentInfo.TimeSeparator <> ":" Then
                    MakeUSDATE = MakeUSDATE.Replace(DateTimeFormatInfo.CurrentInfo.TimeSeparator, ":")
                End If

            End If

        End Function

        ''' <summary>
        ''' Public entry point of the dispose pattern. Dispose(Boolean) only records that the object
        ''' is disposed and releases nothing itself.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            'Calls Dispose method, and prevents the garbage collection (destruction code).
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

        'Overload Method to dispose class variables.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' Once disposed is set, later calls return immediately.
            If Me.disposed Then
                Return
            End If

            Me.disposed = True

        End Sub

    End Class

End Namespace
