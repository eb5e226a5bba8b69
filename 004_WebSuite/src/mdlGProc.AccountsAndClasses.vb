' Shared account-mapping state and helper routines that read accounts, classes and settings
' through the session connection stored under "cnGlobal". Account defaults are set in two steps:
' gp_LoadAccountDefaults reads AccountMapping rows into the cc* copies, then gp_SetDefaultAccounts
' copies those and the tax constants into the c* fields and replaces any value that BQSTable holds
' a non-empty setting for. The list builders filter accounts or classes, relabel account names as
' "Name | Type" and put a blank row first. Class lookups build the ClassID filter from the session
' "gs_DataProvider" value. gp_UpdateProjectIncomeExpenseAccount moves a project's rows from one
' income or expense account to another across several tables. Because these are module fields,
' their values are Shared, so one copy serves every caller in the application.
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls.ListItem
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.DropDownList
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.HtmlControls.HtmlSelect
Imports System.Web.UI.HtmlControls.HtmlInputHidden
Imports System.Web.UI.HtmlControls.HtmlInputButton
Imports System.Web.UI.HtmlControls.HtmlControl
Imports System.IO

Partial Public Module mdlGProc

    '//Fixed Constants for Account Mapping
    Public cAPAccount As String
    Public cARAccount As String
    Public cUnDepositedFundAccount As String
    Public cDefaultIncomeAccount As String

    Public cDefaultExpenseAccount As String
    Public cDefaultIncomeWithOutItemsAccount As String

    Public cDefaultRetainerLiabilityAccount As String
    Public cDefaultClassID As String

    Public cMainServiceTax As String
    Public cMainExpenseTax As String
    Public cServiceTax As String
    Public cExpenseTax As String

    ''' <summary>
    ''' Fixed tax defaults that gp_SetDefaultAccounts copies into the four tax fields whenever
    ''' BQSTable has no non-empty value for them.
    ''' </summary>
    Public Const ccMainServiceTax As String = "25100"
    Public Const ccMainExpenseTax As String = "25200"
    Public Const ccServiceTax As String = "25300"
    Public Const ccExpenseTax As String = "25400"

    '//Copy Of Default Constants for Account Mapping
    Public ccAPAccount As String
    ''' <summary>
    ''' gp_LoadAccountDefaults fills the first five of these from AccountMapping, and
    ''' gp_SetDefaultAccounts copies all six into the matching c* fields, so these keep the mapped
    ''' values while the c* fields may be overridden.
    ''' </summary>
    Public ccARAccount As String
    Public ccUnDepositedFundAccount As String
    Public ccDefaultIncomeAccount As String
    Public ccDefaultExpenseAccount As String
    Public ccDefaultRetainerLiabilityAccount As String

    ''' <summary>
    ''' Turns a two-letter region code into its three-letter form by scanning every specific culture
    ''' and returning the first RegionInfo whose two-letter name matches, e.g. "us" becomes "US",
    ''' which matches en-US and returns "USA". Any other length, e.g. "" or "USA", returns "USA"
    ''' right away. Nothing passes the length test, then fails on ToUpper, and the Catch also
    ''' returns "USA", as does any exception raised while a RegionInfo is built.
    ''' </summary>
    Public Function gf_ConvertISOCountryCodeToUNCode(ByVal name As String) As String
        Try
            If Not name Is Nothing AndAlso name.Length <> 2 Then
                Return "USA"
            End If

            name = name.ToUpper()
            Dim cultures As CultureInfo() = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
            For Each culture As CultureInfo In cultures
                Dim regionInfo = New RegionInfo(culture.Name)
                If (regionInfo.TwoLetterISORegionName.ToUpper() = name) Then
                    Return regionInfo.ThreeLetterISORegionName
                End If
            Next

            Return "USA"
        Catch ex As Exception
            Return "USA"
        End Try
    End Function

    ''' <summary>
    ''' Looks for FileName under each immediate subfolder of RootDir, but not under RootDir itself
    ''' or any deeper level, and returns the first full path that exists, or an empty string.
    ''' FileName is appended with no separator, so it must begin with one, e.g. subfolder
    ''' "C:\Root\A" plus "\x.cfg" gives "C:\Root\A\x.cfg".
    ''' </summary>
    Public Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        GetCorrectPath = ""
        If Directory.Exists(RootDir) Then
            Dim DirStr As String
            Dim Found As Boolean = False
            Dim p() As String = Directory.GetDirectories(RootDir)
            For Each DirStr In p
                ' The function's own return variable doubles as the candidate path, which is why
                ' the Found flag decides what is returned after the loop.
                GetCorrectPath = DirStr & FileName
                Found = File.Exists(GetCorrectPath)
                If Found Then Exit For
            Next

            If Found Then
                Return GetCorrectPath
            Else
                Return String.Empty
            End If

        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Binds the dropdown to active accounts, ordered by gf_SetAccountOrderBy using lb_ExpPriorty.
    ''' pAccountID removes one account from the list, for example the account being edited, and
    ''' pAccountTypeID, when it is not -1, keeps only that type. The query and the row changes must
    ''' match gf_GetAccountsTable, which builds the same list as a table.
    ''' </summary>
    Public Sub gp_fillAccountsCombo(ByRef cmb As DropDownList, Optional ByVal pAccountTypeID As Integer = -1, _
                                    Optional ByRef pAccountID As String = "", Optional ByVal lb_ExpPriorty As Boolean = False, _
                                    Optional ByVal lb_IncomePriority As Boolean = False)


        Dim ds As DataTable
        Dim ls_sql As String


        '//Purpose: Display Name till alone and added Account type in the next line.
        ls_sql = "SELECT AccountName,AccountID,AccountID + ' . ' + AccountName AS Account,AccountTypeName As [Account Type] "

        ls_sql += "FROM AccountList "

        ls_sql += "INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID "
        ls_sql += " WHERE IsInActive=0"
        ls_sql += " AND  AccountList.AccountTypeID<>10"                 '---- For Investment type not to insert in the Dropdown list.

        ' Doubling apostrophes keeps an ID such as O'Brien inside the quoted literal.
        If pAccountID <> "" Then
            ls_sql += " AND AccountID <> '" & Replace(pAccountID, "'", "''") & "'"
        End If

        If pAccountTypeID <> -1 Then
            ls_sql += " AND AccountList.AccountTypeID = " & pAccountTypeID
        End If

        ls_sql += " ORDER BY "
        ls_sql += gf_SetAccountOrderBy(lb_ExpPriorty)

        ls_sql += ";"

        ds = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_sql, True)

        ' Rewrites each row's display name as name, bar and type, e.g. "Rent" of type "Expense"
        ' becomes "Rent | Expense". The Account column keeps the "ID . Name" form.
        For Each rowFarray As DataRow In ds.Rows
            rowFarray("AccountName") = rowFarray("AccountName").ToString() + " | " + rowFarray("Account Type").ToString()
        Next

        ' Inserted after the relabel loop, so the empty row at index 0 is not given a " | " label.
        ' It gives the list a blank first item whose value is empty.
        ds.Rows.InsertAt(ds.NewRow, 0)

        cmb.DataSource = Nothing
        cmb.DataSource = ds

        'modified to save only the AccountID on DB, and not the description
        cmb.DataValueField = "AccountID"
        ' Shows the combined "Name | Type" text while the stored value stays the bare AccountID.
        cmb.DataTextField = "AccountName"
        cmb.DataBind()

    End Sub

    ''' <summary>
    ''' Binds the dropdown to classes with ClassID as value and ClassName as text, behind a blank
    ''' first item. Without ShowInactive, rows whose InActive is NULL also count as active.
    ''' </summary>
    Public Sub gp_FillClassList(ByRef cmb As DropDownList, Optional ShowInactive As Boolean = False)
        Dim ds As DataTable
        Dim ls_Sql As String
        ' Any exception is swallowed, so a failed query leaves the dropdown without new data and
        ' the caller gets no error.
        Try
            ls_Sql = "SELECT *  FROM ClassList ;"
            If ShowInactive Then
                ls_Sql = "SELECT *  FROM ClassList;"
            Else
                ls_Sql = "SELECT *  FROM ClassList WHERE InActive IS NULL OR InActive = 0;"
            End If

            ds = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_Sql, True)

            ds.Rows.InsertAt(ds.NewRow, 0)
            cmb.DataSource = ds
            cmb.DataValueField = "ClassID"
            cmb.DataTextField = "ClassName"
            cmb.DataBind()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the same account list as gp_fillAccountsCombo, with the same filters, ordering, " |
    ''' Type" labels and leading blank row, but returns the table for the caller to bind or read.
    ''' </summary>
    Public Function gf_GetAccountsTable(Optional ByVal pAccountTypeID As Integer = -1, _
                                        Optional ByRef pAccountID As String = "", Optional ByVal lb_ExpPriorty As Boolean = False, _
                                        Optional ByVal lb_IncomePriority As Boolean = False) As DataTable

        Dim ls_sql As String


        '//Purpose: Display Name till alone and added Account type in the next line.
        ls_sql = "SELECT AccountName,AccountID,AccountID + ' . ' + AccountName AS Account,AccountTypeName As [Account Type] "

        ls_sql += "FROM AccountList "

        ls_sql += "INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID "
        ls_sql += " WHERE IsInActive=0"
        ls_sql += " AND  AccountList.AccountTypeID<>10"                 '---- For Investment type not to insert in the Dropdown list.


        If pAccountID <> "" Then
            ls_sql += " AND AccountID <> '" & Replace(pAccountID, "'", "''") & "'"
        End If

        If pAccountTypeID <> -1 Then
            ls_sql += " AND AccountList.AccountTypeID = " & pAccountTypeID
        End If

        ls_sql += " ORDER BY "
        ls_sql += gf_SetAccountOrderBy(lb_ExpPriorty)

        ls_sql += ";"

        Dim dsAccounts As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_sql, True)

        ' A Nothing result is passed straight back, before the relabel and blank-row steps that
        ' would fail on it.
        If dsAccounts Is Nothing Then
            Return dsAccounts
        End If

        For Each rowFarray As DataRow In dsAccounts.Rows
            rowFarray("AccountName") = rowFarray("AccountName").ToString() + " | " + rowFarray("Account Type").ToString()
        Next

        dsAccounts.Rows.InsertAt(dsAccounts.NewRow, 0)

        Return dsAccounts

    End Function

    ''' <summary>
    ''' Returns classes with a blank first row. With IsInactive False only rows where InActive = 0
    ''' are kept, so unlike gp_FillClassList a NULL InActive is left out here.
    ''' </summary>
    Public Function gf_GetClassTable(Optional IsInactive As Boolean = False) As DataTable
        Dim ls_Sql As String
        Dim dt As DataTable = Nothing
        ' If the query yields Nothing, the InsertAt call throws, the Catch swallows it, and
        ' Nothing is returned.
        Try
            ls_Sql = ""

            If IsInactive = True Then 'Get all classes
                ls_Sql = "SELECT *  FROM ClassList;"
            Else 'ELSE get all active classes 
                ls_Sql = "SELECT *  FROM ClassList WHERE (InActive = 0)"
            End If

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_Sql, True)

            dt.Rows.InsertAt(dt.NewRow, 0)

            Return dt
        Catch ex As Exception

        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Checks that classID parses as a GUID, with or without braces, and throws ArgumentException
    ''' if it does not. It then returns it in the ODBC escape form "{guid {...}}" with hyphens,
    ''' which is the form the non-SQL branches below embed.
    ''' </summary>
    Private Function gf_JetGuidLiteral(ByVal classID As String) As String
        Dim parsed As Guid
        If Not Guid.TryParse(classID, parsed) Then
            Throw New ArgumentException("Invalid class ID.", "classID")
        End If
        Return "{guid {" & parsed.ToString("D") & "}}"
    End Function

    ''' <summary>
    ''' For the SQL provider the ID is wrapped in braces inside quotes, so callers pass it without
    ''' braces, e.g. "abc" gives WHERE ClassID = '{abc}'. Only a scalar of exactly "0" returns
    ''' False. Any other text is reported as inactive. On other providers an invalid GUID throws
    ''' from gf_JetGuidLiteral, and nothing here catches it.
    ''' </summary>
    Public Function gf_IsClassInActive(ByVal classID As String) As Boolean
        Dim ds As String, sSQL As String
        sSQL = "SELECT InActive FROM ClassList "
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            sSQL = sSQL & " WHERE ClassID = '{" & Replace(classID, "'", "''") & "}'"
        Else
            sSQL = sSQL & " WHERE ClassID = " & gf_JetGuidLiteral(classID)
        End If

        ds = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        If ds <> "0" Then
            gf_IsClassInActive = True
        Else
            gf_IsClassInActive = False
        End If

    End Function

    ''' <summary>
    ''' Counts rows with this ClassID using the same provider-specific filter as gf_IsClassInActive.
    ''' Any count other than "0" means the class exists.
    ''' </summary>
    Public Function gf_IsClassFound(ByVal classID As String) As Boolean
        Dim ds As String, sSQL As String
        sSQL = "SELECT Count(*) FROM ClassList "
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
            sSQL = sSQL & " WHERE ClassID = '{" & Replace(classID, "'", "''") & "}'"
        Else
            sSQL = sSQL & " WHERE ClassID = " & gf_JetGuidLiteral(classID)
        End If

        ds = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        '//If the Key Already Exists, Return True. Else, Return False.
        If ds <> "0" Then
            gf_IsClassFound = True
        Else
            gf_IsClassFound = False
        End If

    End Function

    ''' <summary>
    ''' Reports a class as in use when any of nine tables references it, or when it is the
    ''' GENERAL_PROJECT_CLASS setting. Unlike the two lookups above, the SQL branch quotes the ID as
    ''' given, without adding braces.
    ''' </summary>
    Public Function gf_ClassIDInUse(ByVal classID As String) As Boolean
        Dim ds As String
        Dim FoundDefault As Boolean = False
        Dim sSQL As String, ls_gii_ID As String
        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
            ls_gii_ID = gf_JetGuidLiteral(classID)
        Else
            ls_gii_ID = "'" & Replace(classID, "'", "''") & "'"
        End If
        ' The outer SUM totals one count per table. UNION merges equal counts, so the total can be
        ' lower than the true number of references, but it is zero only when every table has none,
        ' which is the only thing tested below.
        sSQL = " SELECT SUM(recCount) as Total from ( "
        sSQL &= " SELECT COUNT(*) AS recCount FROM Project WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM Activity WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM Expense WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM TimeEntry WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM ExpenseLog WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM TransactionTable WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM ARTransactionDetails WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM ManInvDetail WHERE ClassID = " & ls_gii_ID
        sSQL &= " UNION SELECT COUNT(*) AS recCount FROM APTransactionDetails WHERE ClassID = " & ls_gii_ID
        sSQL &= " ) as S "

        ' The default-class check is an exact string comparison, so the setting and classID must
        ' match in case and in whether braces are present.
        Dim obj As Object = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", "", False, "")
        If obj.ToString() = classID Then
            FoundDefault = True
        End If

        ds = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        '//If the Key Already Exists, Return True. Else, Return False.
        If ds <> "0" OrElse FoundDefault Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the APAccountID of the employee with this ID, and only when that row has IsSub = -1.
    ''' After an exception has been passed to gp_ExceptionHandler, it returns an empty string.
    ''' </summary>
    Public Function gf_GetAccountsPayableAssociatedWithVendor(ByVal vendorID As String) As String
        Try
            Dim ls_Sql As String = String.Empty

            ls_Sql = "SELECT APAccountID FROM Employee WHERE EmployeeID='" & Replace(vendorID.Trim(), "'", "''") & "' AND IsSub=-1;"
            Return gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Returns the SubmittedBy value of the budget with this ID, or an empty string after an
    ''' exception has been handled.
    ''' </summary>
    Public Function gf_GetBudgetSubmittedID(ByVal BudgetID As String) As String
        Try
            Dim ls_Sql As String = String.Empty

            ls_Sql = "SELECT SubmittedBy FROM Budget WHERE BudgetID='" & Replace(BudgetID.Trim(), "'", "''") & "';"
            Return gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Reads five account mappings into the cc* copies and then calls gp_SetDefaultAccounts, which
    ''' needs them already in place. A mapping read that fails gives "" from
    ''' gf_GetDefaultAccountMapping, so loading continues with the other mappings.
    ''' </summary>
    Public Sub gp_LoadAccountDefaults()
        Try
            ccAPAccount = gf_GetDefaultAccountMapping("ACCOUNTS_PAYABLE")
            ccARAccount = gf_GetDefaultAccountMapping("ACCOUNTS_RECEIVABLE")
            ccUnDepositedFundAccount = gf_GetDefaultAccountMapping("UNDEPOSITED_FUNDS")
            ccDefaultIncomeAccount = gf_GetDefaultAccountMapping("INCOME_ACCOUNT")
            ccDefaultExpenseAccount = gf_GetDefaultAccountMapping("EXPENSE_ACCOUNT")

            gp_SetDefaultAccounts()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the AccountID that AccountMapping holds for one map type, such as
    ''' "ACCOUNTS_PAYABLE", trimmed and quote-escaped, or an empty string after an exception has
    ''' been handled.
    ''' </summary>
    Public Function gf_GetDefaultAccountMapping(ByVal mapTypeId As String) As String
        Try
            Dim ls_Sql As String = String.Empty

            ls_Sql = "SELECT AccountID FROM AccountMapping WHERE MapTypeID='" & Replace(mapTypeId.Trim(), "'", "''") & "';"
            Return gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Resets every c* field from its cc* copy or tax constant, then replaces values with settings
    ''' from BQSTable. Calling it again therefore drops any earlier change to the c* fields.
    ''' cDefaultRetainerLiabilityAccount keeps whatever ccDefaultRetainerLiabilityAccount holds,
    ''' since gp_LoadAccountDefaults does not set it.
    ''' </summary>
    Public Sub gp_SetDefaultAccounts()
        cAPAccount = ccAPAccount
        cARAccount = ccARAccount
        cUnDepositedFundAccount = ccUnDepositedFundAccount
        cDefaultIncomeAccount = ccDefaultIncomeAccount
        cDefaultExpenseAccount = ccDefaultExpenseAccount
        cDefaultRetainerLiabilityAccount = ccDefaultRetainerLiabilityAccount

        cMainServiceTax = ccMainServiceTax
        cMainExpenseTax = ccMainExpenseTax
        cServiceTax = ccServiceTax
        cExpenseTax = ccExpenseTax

        ' The income account for invoices without items starts as the mapped default income
        ' account until its own setting overrides it.
        cDefaultIncomeWithOutItemsAccount = ccDefaultIncomeAccount

        cDefaultClassID = String.Empty

        Dim rstData As DataTable
        Dim sSQL As String
        Dim i As Integer
        ' One query fetches all twelve override settings, and the loop below matches each returned
        ' row to its field by name.
        sSQL = "SELECT ParamName, ParamValue FROM BQSTable WHERE "
        sSQL = sSQL & "(ParamName = 'AP_SYSTEM_DEFAULT_ACC_ACCOUNTSPAYABLE') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_ACCOUNTSRECEIVABLE') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_UNDEPOSITEDFUNDS') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_INCOMEACCOUNT') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_EXPENSEACCOUNT') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_RETAINERANDLIABILITYACCOUNT') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_TAX_MSTP') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_TAX_METP') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_TAX_STP') "
        sSQL = sSQL & "OR (ParamName = 'AP_SYSTEM_DEFAULT_ACC_TAX_ETP') "
        sSQL = sSQL & "OR (ParamName = 'AP_DEFAULT_INCOME_ACCOUNT_INVOICES_WO_ITEMS') "
        sSQL = sSQL & "OR (ParamName = 'GENERAL_PROJECT_CLASS') "
        sSQL = sSQL & ";"

        rstData = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL, True)

        ' If no table comes back, the fields keep the defaults assigned above.
        If rstData Is Nothing Then Exit Sub

        If rstData.Rows.Count > 0 Then
            For i = 0 To rstData.Rows.Count - 1
                ' A NULL or empty ParamValue becomes "" after concatenation and is skipped, so a
                ' blank setting leaves the default in place. For example, a row for
                ' AP_SYSTEM_DEFAULT_ACC_TAX_STP holding a value replaces the ccServiceTax constant
                ' in cServiceTax.
                If rstData.Rows(i)("ParamValue") & "" <> "" Then
                    Dim paramText As String
                    ' The name is upper-cased before comparison, so the stored letter case of
                    ' ParamName does not affect which field is set.
                    paramText = rstData.Rows(i)("ParamName").ToString.ToUpper
                    If paramText = "AP_SYSTEM_DEFAULT_ACC_ACCOUNTSPAYABLE" Then
                        cAPAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_ACCOUNTSRECEIVABLE" Then
                        cARAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_UNDEPOSITEDFUNDS" Then
                        cUnDepositedFundAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_INCOMEACCOUNT" Then
                        cDefaultIncomeAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_EXPENSEACCOUNT" Then
                        cDefaultExpenseAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_RETAINERANDLIABILITYACCOUNT" Then
                        cDefaultRetainerLiabilityAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_TAX_MSTP" Then
                        cMainServiceTax = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_TAX_METP" Then
                        cMainExpenseTax = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_TAX_STP" Then
                        cServiceTax = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_SYSTEM_DEFAULT_ACC_TAX_ETP" Then
                        cExpenseTax = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "AP_DEFAULT_INCOME_ACCOUNT_INVOICES_WO_ITEMS" Then
                        cDefaultIncomeWithOutItemsAccount = rstData.Rows(i)("ParamValue") & ""
                    ElseIf paramText = "GENERAL_PROJECT_CLASS" Then
                        cDefaultClassID = rstData.Rows(i)("ParamValue") & ""
                    End If
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Moves one project's rows from oldAccountId, or from no account, to AccountID. This applies
    ''' to the income side by default, or to the expense side when ExpenseAccount is True. An empty
    ''' AccountID writes NULL. pBQMsgResult "Billed" or "Un-Billed" limits only the TimeEntry and
    ''' ExpenseLog updates by bill status, and any other value updates rows in every status.
    ''' </summary>
    Public Sub gp_UpdateProjectIncomeExpenseAccount(ByRef projectID As String, ByVal AccountID As String, ByVal pBQMsgResult As String _
                                                , ByVal oldAccountId As String, Optional ByVal ExpenseAccount As Boolean = False)
        ' Each UPDATE runs as a separate call, so an exception in a later statement leaves the
        ' earlier tables already changed before gp_ExceptionHandler runs.
        Try
            Dim strSQl As String, strAcct As String, strProjSQL As String
            AccountID = Replace(AccountID, "'", "''")
            oldAccountId = Replace(oldAccountId, "'", "''")
            Dim ls_ProjectID As String = Replace(projectID, "'", "''")
            strProjSQL = "UPDATE TimeEntry SET "
            ' LastUpdated is stamped with the current UTC time from MakeUSDATE, quoted for SQL
            ' Server and wrapped in # for the other provider.
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                strAcct = " , LastUpdated ='" & MakeUSDATE(Now.ToUniversalTime, True) & "' "
            Else
                strAcct = " , LastUpdated = #" & MakeUSDATE(Now.ToUniversalTime, True) & "# "
            End If


            If ExpenseAccount Then
                ' A blank old account falls back to the current default expense account, so rows
                ' still on that default, or on none, are the ones moved.
                If String.IsNullOrWhiteSpace(oldAccountId) Then
                    oldAccountId = cDefaultExpenseAccount
                End If


                If (AccountID = String.Empty) Then
                    strSQl = " ExpenseAccountID = NULL "
                Else
                    strSQl = " ExpenseAccountID = '" & AccountID & "'"
                End If

            Else
                If String.IsNullOrWhiteSpace(oldAccountId) Then
                    oldAccountId = cDefaultIncomeAccount
                End If

                If (AccountID = String.Empty) Then
                    strSQl = " IncomeAccountID = NULL "
                Else
                    strSQl = " IncomeAccountID = '" & AccountID & "'"
                End If

            End If


            ' strSQl holds only the assignment, so the same text is reused in the SET clause of
            ' every table below.
            strProjSQL &= strSQl & strAcct & " WHERE ProjectID = '" & ls_ProjectID & "'"

            strProjSQL = strProjSQL + " AND  " + If(ExpenseAccount, " (ExpenseAccountID='" & oldAccountId & "'  OR ExpenseAccountID IS NULL) ", " (IncomeAccountID='" & oldAccountId & "'  OR IncomeAccountID IS NULL)")


            ' TimeEntry bill status 'P' counts as billed, while 'N' or NULL counts as unbilled.
            If pBQMsgResult = "Billed" Then
                strProjSQL = strProjSQL + " AND   TEBillStatus='P' "
            ElseIf pBQMsgResult = "Un-Billed" Then
                strProjSQL = strProjSQL + " AND   (TEBillStatus='N' OR  TEBillStatus IS NULL)"
            End If

            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strProjSQL)

            ' ExpenseLog gets the same change, with its ELBilled column used for the billed or
            ' unbilled filter.
            strProjSQL = "UPDATE ExpenseLog SET " & strSQl & strAcct & " WHERE ProjectID = '" & ls_ProjectID & "' AND  " _
                        & If(ExpenseAccount, " (ExpenseAccountID='" & oldAccountId & "'  OR ExpenseAccountID IS NULL) ", " (IncomeAccountID='" & oldAccountId & "'  OR IncomeAccountID IS NULL)")

            If pBQMsgResult = "Billed" Then
                strProjSQL = strProjSQL + " AND   ELBilled='P' "
            ElseIf pBQMsgResult = "Un-Billed" Then
                strProjSQL = strProjSQL + " AND   (ELBilled='N' OR  ELBilled IS NULL)"
            End If

            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strProjSQL)

            ' TransactionTable is updated only for income changes. The expense case leaves it
            ' unchanged.
            If ExpenseAccount = False Then

                If String.IsNullOrWhiteSpace(oldAccountId) Then
                    oldAccountId = cDefaultIncomeAccount
                End If

                strProjSQL = " UPDATE TransactionTable SET " & strSQl & strAcct &
                    " WHERE ProjectID='" & ls_ProjectID & "' AND (IncomeAccountID ='" & oldAccountId & "' OR IncomeAccountID IS NULL) "
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strProjSQL)
            End If

            ' ManInvDetail has no ProjectID here, so it is reached through its TransactionTable
            ' row. SQL Server uses UPDATE ... FROM with the alias m, and the other provider uses
            ' Jet's UPDATE-with-JOIN form. The trimmed assignment is prefixed with the table name,
            ' e.g. "m.IncomeAccountID = 'X'". No bill-status filter applies to these rows.
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                strProjSQL = " UPDATE m SET m." & strSQl.Trim() & " , m.LastUpdated ='" & MakeUSDATE(Now.ToUniversalTime, True) & "' "
                strProjSQL &= " FROM ManInvDetail m INNER JOIN TransactionTable t on m.TransactionID = t.TransactionID "
                strProjSQL = strProjSQL & " WHERE t.ProjectID='" & ls_ProjectID & "' AND  "
                strProjSQL &= If(ExpenseAccount, "(m.ExpenseAccountID ='" & oldAccountId & "' OR m.ExpenseAccountID IS NULL)", " (m.IncomeAccountID ='" & oldAccountId & "' OR m.IncomeAccountID IS NULL) ")
            Else
                strProjSQL = " UPDATE ManInvDetail INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID SET ManInvDetail." & strSQl.Trim() _
                    & ", ManInvDetail.LastUpdated = #" & MakeUSDATE(Now.ToUniversalTime, True) & "#"
                strProjSQL = strProjSQL & " WHERE TransactionTable.ProjectID ='" & ls_ProjectID & "' AND "
                strProjSQL &= If(ExpenseAccount, "(ManInvDetail.ExpenseAccountID ='" & oldAccountId & "' OR ManInvDetail.ExpenseAccountID IS NULL)", " (ManInvDetail.IncomeAccountID ='" & oldAccountId & "' OR ManInvDetail.IncomeAccountID IS NULL) ")
            End If

            ' Runs whichever ManInvDetail statement the provider branch built, on the same session
            ' connection as the earlier updates.
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), strProjSQL)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try

    End Sub

End Module
