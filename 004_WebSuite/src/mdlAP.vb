' Helper routines for the accounts-payable pages. They classify account types read from
' AccountList and AccountTypeList, and pick the numeric transaction type saved with an accounting
' row. They also run SQL statements and scalar queries inside a caller's OleDb transaction and
' write APTransactionDetails rows. Most database work uses the session's "cnGlobal"
' OleDbConnection unless a caller passes its own, and SQL literals are shaped by the session value
' gs_DataProvider ("JET", "SQL" or other). Each gp_ wrapper at the end builds an accounting object
' through fp_IntializeAccountingDll, makes one call on it and disposes it.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports MeldaZa.BQAccounting.BQAccounting
Public Module mdlAP
    ''' <summary>
    ''' Builds the accounting object that every gp_ wrapper below uses. It is handed the session's
    ''' "cnGlobal" connection rather than a new one, so its work runs on the same connection as this
    ''' module's queries. The connection is opened here only when its State is Closed; any other
    ''' state is passed on as is. UserID and DataProvider come from session values gs_UserID and
    ''' gs_DataProvider, so the session must already hold all three.
    ''' </summary>
    Public Function fp_IntializeAccountingDll() As MeldaZa.BQAccounting.BQAccounting
        Dim _conn As OleDbConnection = Current.Session("cnGlobal")
        If _conn.State = ConnectionState.Closed Then
            _conn.Open()
        End If

        Dim accountingClass As New MeldaZa.BQAccounting.BQAccounting

        accountingClass.Connection = _conn
        accountingClass.UserID = Current.Session("gs_UserID")
        accountingClass.DataProvider = Current.Session("gs_DataProvider")
        Return accountingClass
    End Function
    ''' <summary>
    ''' Int16 codes stored as the transaction type of accounting rows. The numbers, not the names,
    ''' are what count: gf_GetTransactionType returns bare literals such as 3, 5, 9 and 10 that must
    ''' keep matching Deposit, GENJRNL, CCCHARGE and CCCREDIT. Renumbering a member therefore
    ''' changes what is saved. The values are not contiguous: one is negative, ServiceTaxBilled is
    ''' listed after ExpTaxBilled, and several numbers are skipped. Code must not treat them as a
    ''' dense range.
    ''' </summary>
    Public Enum TransactionType As Int16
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
        IncoiceCredit = 34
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
    ''' Int16 payee codes; gp_InsertVBIntoAPTables forwards one of these to the accounting object.
    ''' </summary>
    Public Enum PayeeType As Int16
        VENDOR = 0
        EMPLOYEE = 1
        CLIENT = 2
    End Enum

    ''' <summary>
    ''' Says whether an account type is a balance-sheet type. When pTypeKnown is False, the type
    ''' name is first looked up from pAccountID, and because pAccountType is ByRef the caller's
    ''' variable receives that looked-up name. Matching is case-insensitive through ToUpper, so
    ''' "Other Current Asset" and "OTHER CURRENT ASSET" both give True, while "Income" or "Expense"
    ''' give False.
    ''' </summary>
    Public Function gf_IsBalanceSheetAccount(ByRef pAccountType As String, Optional ByVal pTypeKnown As Boolean = True, Optional ByVal pAccountID As String = "") As Boolean
        If Not pTypeKnown Then
            ' Single quotes in the account ID are doubled before it goes into the literal, so an
            ' ID written O'Neil becomes O''Neil in the SQL text.
            pAccountType = gf_ExecuteQueryScalar("SELECT AccountTypeName FROM AccountList INNER JOIN AccountTypeList ON AccountTypeList.AccountTypeID=AccountList.AccountTypeID WHERE AccountID='" & Replace(pAccountID, "'", "''") & "'", Current.Session("cnGlobal"))
        End If

        Select Case pAccountType.ToUpper
            Case "BANK", _
                "ACCOUNTS RECEIVABLE", _
                "ACCOUNTS PAYABLE", _
                "FIXED ASSET", _
                "OTHER ASSET", _
                "OTHER CURRENT ASSET", _
                "OTHER CURRENT LIABILITY", _
                "LONG TERM LIABILITY", _
                "CREDIT CARD", _
                "EQUITY"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Gives the normal balance side of an account type as the string "CREDIT" or "DEBIT", with the
    ''' same optional ByRef lookup as gf_IsBalanceSheetAccount. Matching is case-insensitive.
    ''' Example: "Cost of Goods Sold" gives "DEBIT" and "Other Income" gives "CREDIT".
    ''' </summary>
    Public Function gf_IsCreditOrDebitAccount(ByRef pAccountType As String, Optional ByVal pTypeKnown As Boolean = True, Optional ByVal pAccountID As String = "") As String
        If Not pTypeKnown Then
            pAccountType = gf_ExecuteQueryScalar("SELECT AccountTypeName FROM AccountList INNER JOIN AccountTypeList ON AccountTypeList.AccountTypeID=AccountList.AccountTypeID WHERE AccountID='" & Replace(pAccountID, "'", "''") & "'", Current.Session("cnGlobal"))
        End If

        Select Case pAccountType.ToUpper
            Case "ACCOUNTS PAYABLE", _
                "CREDIT CARD", _
                "EQUITY", _
                "INCOME", _
                "LONG TERM LIABILITY", _
                "NON-POSTING", _
                "OTHER CURRENT LIABILITY", _
                "OTHER INCOME"
                Return "CREDIT"
            Case "ACCOUNTS RECEIVABLE", _
                "BANK", _
                "COST OF GOODS SOLD", _
                "EXPENSE", _
                "FIXED ASSET", _
                "OTHER ASSET", _
                "OTHER CURRENT ASSET", _
                "OTHER EXPENSE"
                Return "DEBIT"
            ' Any type not listed, including an empty string, is treated as a credit account, so
            ' callers never receive a third value.
            Case Else
                Return "CREDIT"
        End Select
    End Function

    'Detects Trantype for a Transaction to be saved in Acct table
    'If savstate = true, then Indicator whether to display details for NextCheckNo calc IF TransactionType=0
    '**2012.02.09, trantype value to insert into database is based on 2 accts (parent & child)
    Public Function gf_GetTransactionType(ByVal parentAcctID As String, ByVal childAcctID As String, ByVal x_TransactionType As String, ByVal payment As String _
                                          , ByVal deposit As String, Optional ByVal savestate As Boolean = False, Optional ByVal IsSplit As Boolean = False _
                                          , Optional ByVal HasPayee As Boolean = False, Optional ByVal IsReverse As Boolean = False, Optional ByVal sRefNo As String = "") As Integer

        ' Both account type names are read up front; appending "" turns a Nothing result into an
        ' empty string for the Select Case below. The parent type picks the outer branch and the
        ' child type the inner one. Names are compared case-sensitively, exactly as spelled here,
        ' so "bank" matches no branch. A parent type that no Case lists, such as "Income" or
        ' "Accounts Receivable", reaches End Function without a Return, and the function then
        ' yields 0, the Check code.
        Dim parentAcctType As String = gf_ExecuteQueryScalar("SELECT AccountTypeName FROM AccountList INNER JOIN AccountTypeList ON AccountTypeList.AccountTypeID=AccountList.AccountTypeID WHERE AccountID='" & Replace(parentAcctID, "'", "''") & "'", Current.Session("cnGlobal")) & ""
        Dim childAcctType As String = gf_ExecuteQueryScalar("SELECT AccountTypeName FROM AccountList INNER JOIN AccountTypeList ON AccountTypeList.AccountTypeID=AccountList.AccountTypeID WHERE AccountID='" & Replace(childAcctID, "'", "''") & "'", Current.Session("cnGlobal")) & ""

        '2008.06.23; For transaction with <> 2 lines in the split (non-posting)
        If payment.Trim = "" Then payment = 0
        ' The CDbl(deposit) tests below need numeric text, and CDbl of a blank string throws. A
        ' blank deposit is therefore replaced with "0", so it counts as zero and selects the
        ' payment side.
        If deposit.Trim = "" Then deposit = 0

        'select the child account type to be the "opposite" of the parent
        If IsSplit = True Then childAcctType = "Split"

        ' This runs after the child type was chosen. A reference number therefore turns IsSplit on
        ' only for the later IsSplit tests, which then skip the Transfer result, and not for the
        ' child-type match. It applies only when savestate is False.
        If sRefNo.Trim <> "" And savestate = False Then IsSplit = True

        ' A general-journal code given by the caller is returned unchanged before any account rule
        ' is applied. The comparison is on text against the enum's numeric string, so
        ' x_TransactionType "5" matches while "05" does not.
        If x_TransactionType & "" = CStr(TransactionType.GENJRNL) Then Return x_TransactionType

        Select Case parentAcctType
            ' For an Other Current Asset parent, only a nonzero deposit yields Deposit (3);
            ' everything else is posted as a general journal (5). When saving, the caller's type
            ' must also already be Deposit, so a saved Check against this account becomes 5 even
            ' with a deposit amount.
            Case "Other Current Asset" 'a/c 1301
                If savestate = False Then
                    If CDbl(deposit) <> 0 Then
                        Return 3 'deposit
                    Else
                        Return 5 'genjrnl
                    End If
                Else
                    ' With savestate True, x_TransactionType must parse as a number here and in
                    ' every branch below that compares it, or CDbl throws.
                    If CDbl(x_TransactionType) = TransactionType.Deposit Then 'deposit
                        If CDbl(deposit) <> 0 Then
                            Return 3 'deposit
                        Else
                            Return 5 'genjrnl
                        End If
                    Else
                        Return 5 'genjrnl
                    End If
                End If

            ' These balance-sheet parents always give GENJRNL, whatever the child, the amounts or
            ' savestate.
            Case "Other Current Liability", "Fixed Asset", "Other Asset", "Long Term Liability", "Equity"
                Return 5 'genjrnl
            Case "Bank"
                'childAcctType = uncheck to retrieve "Split" AccountType
                Select Case childAcctType
                    Case "Bank", "Other Current Asset", "Other Current Liability", "Fixed Asset", "Other Asset", "Credit Card", "Long Term Liability", "Equity", "Split"
                        ' Before saving, a plain bank-to-bank or bank-to-balance-sheet entry with
                        ' no split and no payee is a Transfer (2). A split or a payee makes it a
                        ' Deposit (3) when deposit is nonzero, otherwise a Check (0). Example:
                        ' deposit "250" with HasPayee True gives 3; deposit "0" with IsSplit and
                        ' HasPayee both False gives 2.
                        If savestate = False Then
                            'items below should work
                            'bank > othercurrentasset > bank > deposit
                            'bank > othercurrentliability > bank > bill pay /deposit
                            'bank > fixedasset > bank > deposit/bill pay
                            'bank > otherasset > bank > deposit/bill pay
                            'bank > longtermliability > bank > deposit/bill pay
                            'bank > equity > bank > deposit/bill pay
                            'bank > creditcard > bank > deposit/bill pay
                            If IsSplit = False And HasPayee = False Then
                                Return 2 'deposit/billpay
                            Else
                                If CDbl(deposit) <> 0 Then
                                    Return 3 'deposit
                                Else
                                    Return 0 ' payment
                                End If
                            End If
                        Else
                            ' When saving a non-split entry, only a caller type of Check or
                            ' Deposit is recomputed from the deposit amount. Any other saved type,
                            ' such as Transfer, is returned as given, converted to Integer.
                            If IsSplit = False Then
                                If CDbl(x_TransactionType) = TransactionType.Check Or CDbl(x_TransactionType) = TransactionType.Deposit Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 3 'deposit
                                    Else
                                        Return 0 ' payment/checkprinting
                                    End If
                                Else
                                    Return x_TransactionType
                                End If
                            Else
                                If CDbl(deposit) <> 0 Then
                                    Return 3 'deposit
                                Else
                                    Return 0 ' payment
                                End If
                            End If
                        End If

                    Case "Accounts Receivable"
                        ' Before saving, a receivable child is decided by the deposit amount
                        ' alone: nonzero gives Deposit (3), zero gives Check (0).
                        If savestate = False Then
                            If CDbl(deposit) <> 0 Then
                                Return 3 'deposit
                            Else
                                Return 0 ' payment
                            End If
                        Else

                            ' When saving a Transfer against a receivable, the deposit side and
                            ' IsReverse decide together. Normally a nonzero deposit gives 8
                            ' (CREDMEMO) and a zero deposit gives -1; IsReverse swaps the two. -1
                            ' is not a TransactionType member. Example: deposit "40" with
                            ' IsReverse False gives 8; the same with IsReverse True gives -1.
                            If CDbl(x_TransactionType) = TransactionType.Transfer Then
                                If Not IsReverse Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 8 'creditmemo
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If CDbl(deposit) <> 0 Then
                                        Return -1
                                    Else
                                        Return 8 'creditmemo
                                    End If

                                End If
                            ElseIf CDbl(x_TransactionType) = TransactionType.Check Or CDbl(x_TransactionType) = TransactionType.Deposit Then
                                If CDbl(deposit) <> 0 Then
                                    Return 3 'deposit
                                Else
                                    Return 0 ' payment/checkprinting
                                End If
                            Else
                                Return x_TransactionType
                            End If
                        End If
                    Case "Accounts Payable"
                        If savestate = False Then
                            If CDbl(deposit) <> 0 Then
                                Return 3 'deposit
                            Else
                                Return 0 ' payment
                            End If
                        Else
                            ' Same Transfer rule as for receivables, but the code returned is 6,
                            ' which is the enum's Bill value.
                            If CDbl(x_TransactionType) = TransactionType.Transfer Then
                                If Not IsReverse Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 6 'billcredit
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If CDbl(deposit) <> 0 Then
                                        Return -1
                                    Else
                                        Return 6 'billcredit
                                    End If

                                End If

                            ElseIf CDbl(x_TransactionType) = TransactionType.Check Or CDbl(x_TransactionType) = TransactionType.Deposit Then
                                If CDbl(deposit) <> 0 Then
                                    Return 3 'deposit
                                Else
                                    Return 0 'payment/checkprinting
                                End If
                            Else
                                Return x_TransactionType
                            End If
                        End If

                    ' Income and expense children follow the same pattern. Before saving, the
                    ' deposit amount picks 3 or 0; a saved Transfer becomes GENJRNL (5) or -1 by
                    ' deposit side and IsReverse.
                    Case "Income", "Other Income", "Other Expense", "Expense", "Cost of Goods Sold"
                        If savestate = False Then
                            If CDbl(deposit) <> 0 Then
                                Return 3 'deposit
                            Else
                                Return 0 ' payment
                            End If
                        Else
                            If CDbl(x_TransactionType) = TransactionType.Transfer Then
                                If Not IsReverse Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 5 'genjrnl
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If CDbl(deposit) <> 0 Then
                                        Return -1
                                    Else
                                        Return 5 'genjrnl
                                    End If

                                End If
                            ElseIf CDbl(x_TransactionType) = TransactionType.Check Or CDbl(x_TransactionType) = TransactionType.Deposit Then
                                If CDbl(deposit) <> 0 Then
                                    Return 3 'deposit
                                Else
                                    Return 0 ' payment/checkprinting
                                End If
                            Else
                                Return x_TransactionType
                            End If
                        End If
                    ' A non-posting child returns -1 only before saving. With savestate True no
                    ' Return runs here, the Select ends, and the function returns 0.
                    Case "Non-Posting"
                        If savestate = False Then
                            Return -1 'non-posting
                        End If
                    ' Any other child type, including "" when the lookup found nothing, is decided
                    ' on the deposit amount alone, ignoring savestate and the caller's type.
                    Case Else
                        If CDbl(deposit) <> 0 Then
                            Return TransactionType.Deposit 'deposit
                        Else
                            Return TransactionType.Check  'check printing
                        End If
                End Select

            ' The Credit Card parent mirrors Bank. CCCREDIT (10) takes the place of Deposit and
            ' CCCHARGE (9) the place of Check, so a nonzero deposit reads as a credit to the card.
            ' Example: savestate False, child Expense, deposit "0" gives 9.
            Case "Credit Card"
                'childAcctType = uncheck to retrieve "Split" AccountType
                Select Case childAcctType
                    Case "Bank", "Other Current Asset", "Other Current Liability", "Fixed Asset", "Other Asset", "Credit Card", "Long Term Liability", "Equity", "Split"
                        ' Before saving, a card-to-balance-sheet entry with no split and no payee
                        ' is a Transfer (2), as in the Bank branch.
                        If savestate = False Then
                            'items below should work
                            'crcard > othercurrentasset > creditcard > ccharge
                            'crcard > othercurrentliability > creditcard > ccredit
                            'crcard > fixedasset > creditcard > charge / ccredit
                            'crcard > otherasset > creditcard > charge / ccredit
                            'crcard > longtermliability > creditcard > charge / ccredit
                            'crcard > equity > creditcard > charge / ccredit
                            'crcard > crcard > creditcard > ccharge / ccredit
                            If IsSplit = False And HasPayee = False Then
                                Return 2 'Transfer
                            Else
                                If CDbl(deposit) <> 0 Then
                                    Return 10 'cccredit
                                Else
                                    Return 9 'ccharge
                                End If
                            End If
                        Else
                            ' When saving a non-split entry, only a caller type of CCCHARGE or
                            ' CCCREDIT is recomputed from the deposit amount; the Bank branch
                            ' tests Check and Deposit here instead.
                            If IsSplit = False Then
                                If CDbl(x_TransactionType) = TransactionType.CCCHARGE Or CDbl(x_TransactionType) = TransactionType.CCCREDIT Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 10 'cccredit
                                    Else
                                        Return 9 'ccharge
                                    End If
                                Else
                                    Return x_TransactionType
                                End If

                            Else
                                If CDbl(deposit) <> 0 Then
                                    Return 10 'CCCREDIT
                                Else
                                    Return 9 'CCCHARGE
                                End If
                            End If
                        End If
                    ' A receivable child under a card gives card codes by deposit amount before
                    ' saving; when saving, a Transfer follows the same 8 or -1 rule as under Bank.
                    Case "Accounts Receivable"
                        If savestate = False Then
                            If CDbl(deposit) <> 0 Then
                                Return 10 'cccredit
                            Else
                                Return 9 'ccharge
                            End If
                        Else
                            If CDbl(x_TransactionType) = TransactionType.Transfer Then
                                If Not IsReverse Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 8 'creditmemo
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If CDbl(deposit) <> 0 Then
                                        Return -1
                                    Else
                                        Return 8 'creditmemo
                                    End If

                                End If
                            ElseIf CDbl(x_TransactionType) = TransactionType.CCCHARGE Or CDbl(x_TransactionType) = TransactionType.CCCREDIT Then
                                If CDbl(deposit) <> 0 Then
                                    Return 10 'cccredit
                                Else
                                    Return 9 'ccharge
                                End If
                            Else
                                Return x_TransactionType
                            End If
                        End If

                    Case "Accounts Payable"
                        If savestate = False Then
                            If CDbl(deposit) <> 0 Then
                                Return 10 'cccredit
                            Else
                                Return 9 'ccharge
                            End If
                        Else
                            If CDbl(x_TransactionType) = TransactionType.Transfer Then
                                If Not IsReverse Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 6 'billcredit
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If CDbl(deposit) <> 0 Then
                                        Return -1
                                    Else
                                        Return 6 'billcredit
                                    End If

                                End If
                            ElseIf CDbl(x_TransactionType) = TransactionType.CCCHARGE Or CDbl(x_TransactionType) = TransactionType.CCCREDIT Then
                                If CDbl(deposit) <> 0 Then
                                    Return 10 'cccredit
                                Else
                                    Return 9 'ccharge
                                End If
                            Else
                                Return x_TransactionType
                            End If
                        End If
                    ' For income and expense children under a card, a saved Transfer becomes 5 or
                    ' -1 exactly as under Bank, and other cases use the card codes.
                    Case "Income", "Other Income", "Other Expense", "Expense", "Cost of Goods Sold"
                        If savestate = False Then
                            If CDbl(deposit) <> 0 Then
                                Return 10 'cccredit
                            Else
                                Return 9 'ccharge
                            End If
                        Else
                            If CDbl(x_TransactionType) = TransactionType.Transfer Then
                                If Not IsReverse Then
                                    If CDbl(deposit) <> 0 Then
                                        Return 5 'genjrnl
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If CDbl(deposit) <> 0 Then
                                        Return -1
                                    Else
                                        Return 5 'genjrnl
                                    End If

                                End If
                            ElseIf CDbl(x_TransactionType) = TransactionType.CCCHARGE Or CDbl(x_TransactionType) = TransactionType.CCCREDIT Then
                                If CDbl(deposit) <> 0 Then
                                    Return 10 'cccredit
                                Else
                                    Return 9 'ccharge
                                End If
                            Else
                                Return x_TransactionType
                            End If
                        End If
                    ' As under Bank, this gives -1 before saving and 0 when saving, because no
                    ' Return runs in the latter case.
                    Case "Non-Posting"
                        If savestate = False Then
                            Return -1 'non-posting
                        End If
                    ' Unlisted child types get CCCREDIT or CCCHARGE from the deposit amount alone.
                    Case Else
                        If CDbl(deposit) <> 0 Then
                            Return 10  'ccredit
                        Else
                            Return 9 'ccharge
                        End If
                End Select

            ' An Accounts Payable parent ignores the child, savestate and the caller's type: a
            ' nonzero deposit gives 6 (Bill in the enum), otherwise 7 (BillCredit).
            Case "Accounts Payable"
                If CDbl(deposit) <> 0 Then
                    Return 6
                Else
                    Return 7
                End If

        End Select

    End Function

    ''' <summary>
    ''' Runs a non-query statement and returns the row count from ExecuteNonQuery; a blank statement
    ''' returns -1 without touching the database. Exceptions from the command are not caught here,
    ''' so they reach the caller that owns pTransaction. When pCN is given, the command runs on it.
    ''' Otherwise gp_cnGlobal(True) is called first and the session's "cnGlobal" connection is used.
    ''' </summary>
    Public Function ff_ExecuteQueryTransaction(ByVal pString As String, ByRef pTransaction As OleDbTransaction, Optional ByRef pCN As OleDbConnection = Nothing) As Integer
        Dim _num As Integer = -1 'return -1 if record(s) not affected (ie, error) 

        If pString.Trim = "" Then
            Return _num
        End If

        'use for batch execution (pCN will be used instead of cnGlobal) 
        If pCN Is Nothing Then gp_cnGlobal(True)

        Dim cmd As New OleDbCommand

        With cmd
            If pCN Is Nothing Then
                .Connection = Current.Session("cnGlobal")
                ' pTransaction must belong to the chosen connection. OleDb rejects a command whose
                ' Transaction was begun on another connection, and also one with no Transaction
                ' while its connection has a pending local transaction.
                .Transaction = pTransaction
            Else
                .Connection = pCN
                .Transaction = pTransaction
            End If

            .CommandType = CommandType.Text

            'validate if a session variable BQCommandTimeOut is set   
            If Not Current.Session("BQCommandTimeOut") Is Nothing Then
                cmd.CommandTimeout = Current.Session("BQCommandTimeOut")
            End If

            .CommandText = pString
            .Transaction = pTransaction
        End With

        _num = cmd.ExecuteNonQuery()
        cmd = Nothing

        Return _num

    End Function
    ''' <summary>
    ''' Inserts one APTransactionDetails row. The SQL text is built here and run through
    ''' ff_ExecuteQueryTransaction on the session connection, inside pTransaction when one is
    ''' passed. The eighteen column names and the eighteen values appended below must stay in the
    ''' same order. Returns the affected-row count; a failing statement raises.
    ''' </summary>
    Public Function fp_InsertIntoAPTransactionDetail(ByVal pAPTransDetailID As String, ByVal pAPTransactionID As String, ByVal pTransactionDate As Date, ByVal pTransactionType As Integer, _
                            ByVal pRef As String, ByVal pPayeeType As String, ByVal pPayeeID As String, _
                            ByVal pIsCleared As Integer, ByVal pDebitAccountID As String, ByVal pCreditAccountID As String, ByVal pTransactionMemo As String, _
                            ByVal pDueDate As Nullable(Of Date), ByVal pDebitAmount As Nullable(Of Decimal), ByVal pCreditAmount As Nullable(Of Decimal), _
                            ByVal pLastUpdated As Date, ByVal pLastUpdatedBy As String, Optional ByRef pTransaction As OleDbTransaction = Nothing) As Integer
        Dim _sql As String = ""

        _sql = "INSERT INTO APTransactionDetails (APTransDetailID,APTransactionID,TransactionDate,TransactionType,"
        _sql &= "Ref,PayeeType,PayeeID,isCleared,DebitAccountID,CreditAccountID,TransactionMemo,DueDate,DebitAmount,CreditAmount,"
        _sql &= "LastUpdated,LastUpdatedBy,CreatedOn,ThisAccountID) VALUES ("

        ' For JET the ID is parsed and written as a {guid {...}} literal, so a malformed ID throws
        ' FormatException before any SQL runs. Other providers get the text wrapped in braces and
        ' quotes, with single quotes doubled, and no format check.
        If UCase(Current.Session("gs_DataProvider")) = "JET" Then
            _sql &= " {guid {" & Guid.Parse(pAPTransDetailID).ToString("D") & "}},"
        Else
            _sql &= " '{" & Replace(pAPTransDetailID, "'", "''") & "}',"
        End If

        If UCase(Current.Session("gs_DataProvider")) = "JET" Then
            _sql &= " {guid {" & Guid.Parse(pAPTransactionID).ToString("D") & "}},"
        Else
            _sql &= " '{" & Replace(pAPTransactionID, "'", "''") & "}',"
        End If

        ' Dates use quoted ISO text for the SQL provider and gf_GetDecimalDate's form for every
        ' other provider, JET included. The same switch repeats for the due date and both
        ' timestamps.
        If UCase(Current.Session("gs_DataProvider")) = "SQL" Then
            _sql &= "'" & gf_ConvertDateToISOFormat(pTransactionDate) & "',"
        Else
            _sql &= gf_GetDecimalDate(pTransactionDate) & ","
        End If

        _sql &= CStr(pTransactionType) & ","
        ' Ref and PayeeType are trimmed before the empty test, so whitespace-only values are
        ' stored as NULL. They must not be Nothing, because Trim is called on them first. PayeeID,
        ' the account IDs and the memo are not trimmed.
        If Not String.IsNullOrEmpty(pRef.Trim) Then
            _sql &= "'" & Replace(pRef.Trim, "'", "''") & "',"
        Else
            _sql &= " NULL ,"
        End If

        If Not String.IsNullOrEmpty(pPayeeType.Trim) Then
            _sql &= "'" & Replace(pPayeeType.Trim, "'", "''") & "',"
        Else
            _sql &= " NULL ,"
        End If

        If Not String.IsNullOrEmpty(pPayeeID) Then
            _sql &= "'" & Replace(pPayeeID, "'", "''") & "',"
        Else
            _sql &= "NULL,"
        End If

        ' pIsCleared is written as a bare number with no quotes.
        _sql &= pIsCleared.ToString & ","

        If Not String.IsNullOrEmpty(pDebitAccountID) Then
            _sql &= "'" & Replace(pDebitAccountID, "'", "''") & "',"
        Else
            _sql &= " NULL ,"
        End If

        If Not String.IsNullOrEmpty(pCreditAccountID) Then
            _sql &= "'" & Replace(pCreditAccountID, "'", "''") & "',"
        Else
            _sql &= " NULL ,"
        End If

        If Not String.IsNullOrEmpty(pTransactionMemo) Then
            _sql &= "'" & Replace(pTransactionMemo, "'", "''") & "',"
        Else
            _sql &= " NULL ,"
        End If

        ' A missing due date, or an amount without a value, is written as NULL. Present amounts
        ' pass through CDbl and gf_CleanNumber before being appended.
        If Not pDueDate.HasValue Then
            _sql &= "NULL ,"
        Else
            If UCase(Current.Session("gs_DataProvider")) = "SQL" Then
                _sql &= "'" & gf_ConvertDateToISOFormat(CDate(pDueDate.Value.ToString)) & "',"
            Else
                _sql &= gf_GetDecimalDate(CDate(pDueDate.Value.ToString)) & ","
            End If
        End If

        If pDebitAmount.HasValue Then
            _sql &= gf_CleanNumber(CDbl(pDebitAmount.Value)) & ","
        Else
            _sql &= "NULL,"
        End If

        If pCreditAmount.HasValue Then
            _sql &= gf_CleanNumber(CDbl(pCreditAmount.Value)) & ","
        Else
            _sql &= " NULL,"
        End If


        ' LastUpdated is converted from the server's local time to UTC, and that one UTC value
        ' fills both the LastUpdated and CreatedOn columns.
        If UCase(Current.Session("gs_DataProvider")) = "SQL" Then
            _sql &= "'" & gf_ConvertDateToISOFormat(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(pLastUpdated))) & "',"
        Else
            _sql &= gf_GetDecimalDate(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(pLastUpdated))) & ","
        End If

        ' pLastUpdatedBy is always quoted, so it is never written as NULL.
        _sql &= "'" & Replace(pLastUpdatedBy, "'", "''") & "'"
        _sql &= ","

        If UCase(Current.Session("gs_DataProvider")) = "SQL" Then
            _sql &= "'" & gf_ConvertDateToISOFormat(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(pLastUpdated))) & "'"
        Else
            _sql &= gf_GetDecimalDate(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(pLastUpdated)))
        End If

        _sql &= ","
        ' ThisAccountID takes the debit account, or the credit account when the debit ID is empty.
        ' In VB, Nothing = "" is True, so a Nothing debit ID also picks the credit one. IIf
        ' evaluates both branches, so Replace runs on both IDs either way.
        _sql &= IIf(pDebitAccountID = "", "'" & Replace(pCreditAccountID, "'", "''") & "'", "'" & Replace(pDebitAccountID, "'", "''") & "'")

        _sql &= ")"
        _sql &= ";"

        ' Passing the session connection explicitly makes ff_ExecuteQueryTransaction skip its
        ' gp_cnGlobal call and run on this connection with pTransaction.
        Return ff_ExecuteQueryTransaction(_sql, pTransaction, CType(Current.Session("cnGlobal"), OleDbConnection))
    End Function
    ''' <summary>
    ''' Scalar counterpart of ff_ExecuteQueryTransaction, with the same choice of connection and
    ''' timeout; a blank query returns "" without running. The first column of the first row is
    ''' returned as text, and both no row (Nothing) and a database NULL give "".
    ''' </summary>
    Public Function gf_ExecuteQueryScalarTransaction(ByVal pString As String, ByRef pCN As OleDbConnection, ByRef pTransaction As OleDbTransaction, Optional ByVal returnNumber As Boolean = False) As String
        Dim Value As Object
        Dim ReturnValue As String = ""

        If pString.Trim = "" Then
            Return ReturnValue
        End If

        ' A failed or timed-out query raises to the caller, which rolls its transaction back.
        On Error GoTo 0

        'use for batch execution (pCN will be used instead of cnGlobal)
        If pCN Is Nothing Then gp_cnGlobal(True)

        Dim cmd As New OleDbCommand

        With cmd
            If pCN Is Nothing Then
                .Connection = Current.Session("cnGlobal")
                .Transaction = pTransaction
            Else
                .Connection = pCN
                .Transaction = pTransaction
            End If

            .CommandType = CommandType.Text

            'validate if a session variable BQCommandTimeOut is set   
            If Not Current.Session("BQCommandTimeOut") Is Nothing Then
                cmd.CommandTimeout = Current.Session("BQCommandTimeOut")
            End If

            .CommandText = pString
            .Transaction = pTransaction
        End With

        Value = cmd.ExecuteScalar
        If Value Is DBNull.Value OrElse Value Is Nothing Then
            ReturnValue = ""
        Else
            ReturnValue = Value.ToString()
        End If
        ' With returnNumber, no row and NULL come back as "0".
        If returnNumber And ReturnValue = "" Then ReturnValue = "0"
        cmd = Nothing
        Return ReturnValue

    End Function

    'AR
    Public Sub gp_InsertPaymentsIntoAR(ByVal pTransactionID As String, Optional ByVal pAllRecords As Boolean = False, Optional ByVal pNoDelete As Boolean = False, Optional ByVal pTransactionListIDs As ArrayList = Nothing)
        ' Each wrapper below follows the same steps: build the accounting object on the session
        ' connection, make one call, then Dispose it. No object is kept between calls, so each
        ' call gets a new one carrying the current session values.
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        accountingClass.InsertPaymentsIntoAR(pTransactionID, pAllRecords, pNoDelete, pTransactionListIDs)
        accountingClass.Dispose()
    End Sub

    Public Sub gp_InsertInvoicesIntoAR(ByVal pTransactionID As String, Optional ByVal pAllRecords As Boolean = False, Optional ByVal pTransactionListIDs As ArrayList = Nothing)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        accountingClass.InsertInvoicesIntoAR(pTransactionID, pAllRecords, pTransactionListIDs)
        accountingClass.Dispose()
    End Sub

    Public Sub gp_DeleteARTransactionDetail(ByVal pTransactionID As String)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        ' DeleteARTransactionDetail receives Nothing as its second argument.
        accountingClass.DeleteARTransactionDetail(pTransactionID, Nothing)
        accountingClass.Dispose()
    End Sub
    ''' <summary>Deletes the AR transaction details of each transaction that the query lists.</summary>
    Public Sub gp_DeleteARTransactionDetails(ByVal psSQL As String)
        ' The query runs through gf_GetDataTable2 on the session connection and must return a
        ' TransactionID column. Each row then goes through gp_DeleteARTransactionDetail, so one
        ' accounting object is built and disposed per transaction. A Nothing table deletes
        ' nothing.
        Dim dtTrans As DataTable = gf_GetDataTable2(Current.Session("cnGlobal"), psSQL, True)
        If dtTrans IsNot Nothing Then
            For Each drTrans As DataRow In dtTrans.Rows
                gp_DeleteARTransactionDetail(drTrans("TransactionID").ToString)
            Next
        End If
    End Sub
    Public Sub gp_InsertReimbursableVB(ByVal pELID As ArrayList, Optional IsDeletedEntry As Boolean = False)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        ' IsDeletedEntry is forwarded unchanged with the list of IDs.
        accountingClass.InsertReimbursableVB(pELID, IsDeletedEntry)
        accountingClass.Dispose()
    End Sub
    Public Sub gp_DeleteReimbursableVB(ByVal pVBID As String)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        accountingClass.DeleteReimbursableVB(pVBID)
        accountingClass.Dispose()

    End Sub
    Public Sub gp_InsertVBIntoAPTables(ByVal pVBID As String, ByVal pPayeeType As PayeeType)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        ' The PayeeType value is forwarded as given; this routine does not check it.
        accountingClass.InsertVBIntoAPTables(pVBID, pPayeeType)
        accountingClass.Dispose()
    End Sub
    Public Sub gp_DeleteVBFromAPTables(ByVal pVBID As String)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        accountingClass.DeleteVBFromAPTables(pVBID)
        accountingClass.Dispose()
    End Sub
    Public Sub gp_UPDatePaymentAPID(ByVal pAPID As String)
        Dim accountingClass As MeldaZa.BQAccounting.BQAccounting = fp_IntializeAccountingDll()
        accountingClass.UPDatePaymentAPID(pAPID)
        accountingClass.Dispose()
    End Sub

End Module
