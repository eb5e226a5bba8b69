Imports System.Web

Module clsSearch
    ''' <summary>
    ''' Each member picks both the SQL branch in GetSearchSQL and, through ToString(), the table
    ''' prefix that GetWhereClause and the ORDER BY put before column names. So for the modules
    ''' searched that way, the member name must match a real table name.
    ''' </summary>
    Public Enum enModule
        Activity
        Expense
        Employee
        Vendor
        Client
        Project
        ProjectCenter
        TimeEntry
        ExpenseLog
        Reviewer
        WorkFlow
        TODO 'this value is used to to differentiate TODO from workflow
        MemorizedInvoices
        RetainerHistory
        CurrencyManager
        ReceiveItems
        ReceiveItemsCreateBills
        InvoiceReview
        Payment
        ''' <summary>
        ''' TransactionTable has no branch of its own in GetSearchSQL. GetWhereClause switches
        ''' InvoiceReview and Payment to it so that their search columns are written as
        ''' TransactionTable.&lt;field&gt;.
        ''' </summary>
        TransactionTable
        Collection
        PTORequests
        VendorBill
        None
    End Enum

    ''' <summary>
    ''' A class to build simple sql statements for search global search
    '''  includes internal database
    '''   implements whole search only
    '''   suggestion: can be extended to  implement partial searching, by word, full string ..etc
    ''' </summary>
    ''' <remarks></remarks>
    Public Class WSSearch
        ''' <summary>
        ''' Set by the constructor, but GetWhereClause and the Reviewer path of GetFullSearchSQL
        ''' reassign it. After one of those calls, the instance may no longer report the module it
        ''' was created with.
        ''' </summary>
        Private Property WSModule As enModule
        ''' <summary>
        ''' Column names joined with OR in the search condition. The first entry is the ORDER BY
        ''' column in the default path of GetFullSearchSQL. FillFieldList rebuilds it from WSModule.
        ''' </summary>
        Private Property FieldList As List(Of String)
        ''' <summary>
        ''' True when the session data provider is "SQL". The query text then uses ISNULL and
        ''' CHARINDEX; otherwise it uses IIF(... IS NULL ...) and INSTR.
        ''' </summary>
        Private Property IsBackendSQL As Boolean
        ''' <summary>
        ''' Employee control, security and the non-supervisor flag must all be true before an
        ''' EmployeeControl join is added.
        ''' </summary>
        Private Property IsEmployeeControlOn As Boolean
        Private Property IsSecurityOn As Boolean
        Private Property IsSecurityApplicable As Boolean 'user is not supervisor
        Private Property UserID As String

        ''' <summary>
        ''' Reads every setting from the current HttpContext session, so it needs a live request
        ''' with the session keys in place. A missing gs_DataProvider or gs_UserID makes the
        ''' ToString/ToUpper calls fail.
        ''' </summary>
        Public Sub New(pModule As enModule)
            WSModule = pModule
            ' Runs before the session reads. It depends only on WSModule, which is already
            ' assigned.
            FillFieldList()
            IsBackendSQL = IIf(HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL", True, False)
            ' Employee control counts as on only when the skip flag is present and false. A
            ' missing key or a true value both turn it off.
            IsEmployeeControlOn = IIf(HttpContext.Current.Session("giProject_SkipEmployeeControl") Is Nothing OrElse HttpContext.Current.Session("giProject_SkipEmployeeControl"), False, True)
            IsSecurityOn = HttpContext.Current.Session("gb_SecurityOn")
            ' The user ID is upper-cased once here. The supervisor test below and the literal IDs
            ' spliced into later filters all use this upper-case form.
            UserID = HttpContext.Current.Session("gs_UserID").ToUpper()
            IsSecurityApplicable = IIf(UserID <> "SUPERVISOR", True, False)
        End Sub

        ''' <summary>
        ''' Builds the base SELECT (TOP 50) for the module, with nulls turned into empty strings in
        ''' the dialect IsBackendSQL picks, plus any row restriction for the user. It returns an
        ''' empty string when the module's session permission flag is off or the module has no case.
        ''' GetFullSearchSQL and the Reviewer case treat that empty string as "no query".
        ''' </summary>
        Public Function GetSearchSQL() As String
            Dim strSQL As String
            Select Case WSModule
                Case enModule.Activity
                    ' Permission gate: the empty string stops both callers from adding a WHERE
                    ' clause or a UNION part.
                    If Not HttpContext.Current.Session("giAC_AllowRead") Then Return String.Empty
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 Activity.ActivityID As UID, Activity.ActivityID AS ID , " & _
                            "ISNULL(Activity.ActivityCode, '') AS Code, ISNULL(Activity.ActivitySub, '') as Sub FROM Activity "
                    Else
                        strSQL = "SELECT TOP 50 Activity.ActivityID As UID, Activity.ActivityID AS ID , " & _
                            "IIF(Activity.ActivityCode IS NULL,'', Activity.ActivityCode) AS Code, " & _
                            "IIF(Activity.ActivitySub IS NULL,'', Activity.ActivitySub) as Sub FROM Activity "
                    End If
                    ' Non-supervisors under employee control see only activities linked to them in
                    ' EmployeeControl with ControlType 2. The inner join drops every other
                    ' activity.
                    If IsEmployeeControlOn And IsSecurityOn And IsSecurityApplicable Then
                        strSQL = strSQL & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & UserID & "') EC "
                        strSQL = strSQL & "ON Activity.ActivityID = EC.ControlID "
                    End If
                Case enModule.Expense
                    If Not HttpContext.Current.Session("AllowToUse_Exp") Then Return String.Empty
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 Expense.ExpID As UID, Expense.ExpID AS ID , " & _
                            "ISNULL(Expense.ExpCode, '') AS Code , ISNULL(Expense.ExpSub, '') as Sub FROM Expense "
                    Else
                        strSQL = "SELECT TOP 50 Expense.ExpID As UID, Expense.ExpID AS ID , " & _
                            "IIF(Expense.ExpCode IS NULL,'',Expense.ExpCode) AS Code , " & _
                            "IIF(Expense.ExpSub IS NULL,'',Expense.ExpSub) as Sub FROM Expense "
                    End If
                    ' The same restriction as Activity, but with ControlType 3 for expense items.
                    If IsEmployeeControlOn And IsSecurityOn And IsSecurityApplicable Then
                        strSQL = strSQL & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & UserID & "') EC "
                        strSQL = strSQL & " ON Expense.ExpID = EC.ControlID "
                    End If
                ' Employee and Vendor both read the Employee table and are told apart only by
                ' isSub. Null or 0 marks an employee here; -1 marks a vendor below.
                Case enModule.Employee
                    If Not HttpContext.Current.Session("AllowToUse_Emp") Then Return String.Empty
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 Employee.EmployeeID As UID, Employee.EmployeeID  AS ID, " & _
                            "ISNULL(Employee.EmpLName, '') + ' ' + ISNULL(Employee.EmpFName, '')  AS Name, " & _
                            " ISNULL(Employee.EmpTitle, '') AS EmpTitle, ISNULL(Employee.EmpManager, '') as EmpManager FROM Employee WHERE (Employee.isSub IS NULL OR Employee.isSub = 0) "
                    Else
                        strSQL = "SELECT TOP 50 Employee.EmployeeID As UID, Employee.EmployeeID  AS ID, " & _
                            "IIF(Employee.EmpLName IS NULL,'',Employee.EmpLName) + ' ' + IIF(Employee.EmpFName IS NULL,'',Employee.EmpFName)  AS Name, " & _
                            " IIF(Employee.EmpTitle IS NULL,'',Employee.EmpTitle) AS Title, IIF(Employee.EmpManager IS NULL,'',Employee.EmpManager) as Manager FROM Employee WHERE (Employee.isSub IS NULL OR Employee.isSub = 0)"
                    End If
                    ' Without the read-all right, the user can find only their own employee row.
                    ' The base query already ends in a WHERE, so AND is used.
                    If HttpContext.Current.Session("AllowReadUpdateDeleteAll_Emp") = False Then
                        strSQL = strSQL & " AND Employee.EmployeeID= '" & UserID & "'"
                    End If
                Case enModule.Vendor
                    If Not HttpContext.Current.Session("AllowRead_Vendor") Then Return String.Empty
                    If IsBackendSQL = True Then
                        ' Vendor rows are Employee rows with isSub = -1. The result columns keep
                        ' the Employee aliases.
                        strSQL = "SELECT TOP 50 Employee.EmployeeID As UID, Employee.EmployeeID  AS ID, " & _
                            "ISNULL(Employee.EmpLName, '') + ' ' + ISNULL(Employee.EmpFName, '')  AS Name, " & _
                            " ISNULL(Employee.EmpTitle, '') AS EmpTitle, ISNULL(Employee.EmpManager, '') as EmpManager FROM Employee WHERE Employee.isSub = -1 "
                    Else
                        strSQL = "SELECT TOP 50 Employee.EmployeeID As UID, Employee.EmployeeID  AS ID, " & _
                            "IIF(Employee.EmpLName IS NULL,'',Employee.EmpLName) + ' ' + IIF(Employee.EmpFName IS NULL,'',Employee.EmpFName)  AS Name, " & _
                            " IIF(Employee.EmpTitle IS NULL,'',Employee.EmpTitle) AS EmpTitle, IIF(Employee.EmpManager IS NULL,'',Employee.EmpManager) as EmpManager FROM Employee WHERE Employee.isSub = -1"
                    End If
                    ' A user without this right is limited to the row whose EmployeeID equals
                    ' their own ID.
                    If HttpContext.Current.Session("AllowReadUpdateDel_For_Emp") = False Then
                        strSQL = strSQL & " AND Employee.EmployeeID= '" & UserID & "'"
                    End If
                Case enModule.Client
                    If Not HttpContext.Current.Session("AllowToUse_Client") Then Return String.Empty
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 Client.ClientID As UID, Client.ClientID  AS ID, " & _
                            "ISNULL(Client.ClientLName, '') + ' ' + ISNULL(Client.ClientFName, '')  AS Name, " & _
                            " ISNULL(Client.ClientCompany, '') AS Company, ISNULL(Client.EmployeeID, '') as Manager FROM Client "
                    Else
                        strSQL = "SELECT TOP 50 Client.ClientID As UID, Client.ClientID  AS ID, " & _
                            "IIF(Client.ClientLName IS NULL,'',Client.ClientLName) + ' ' + IIF(Client.ClientFName IS NULL,'',Client.ClientFName)  AS Name, " & _
                            " IIF(Client.ClientCompany IS NULL,'',Client.ClientCompany) AS Company, IIF(Client.EmployeeID IS NULL,'',Client.EmployeeID) as Manager FROM Client "
                    End If
                    ' Clients have no EmployeeControl entries of their own. A client shows up only
                    ' if at least one of its projects is controlled by the user (ControlType 1).
                    ' DISTINCT keeps a client with several such projects from being repeated.
                    If IsEmployeeControlOn And IsSecurityOn And IsSecurityApplicable Then
                        strSQL = strSQL & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                        strSQL = strSQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        strSQL = strSQL & "EmployeeControl.EmployeeID = '" & UserID & "') EC2 "
                        strSQL = strSQL & "ON Project.ProjectID = EC2.ControlID) EC "
                        strSQL = strSQL & "ON Client.ClientID = EC.ClientID "
                    End If
                Case enModule.Project
                    If Not HttpContext.Current.Session("AllowToUse_Proj") Then Return String.Empty
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 Project.ProjectID As UID, Project.ProjectID  AS ID, " & _
                            "ISNULL(Project.ProjectCode, '') AS Code, ISNULL(Project.ProjectName, '') AS Name, " & _
                            " ISNULL(Project.ClientID, '') AS Client, ISNULL(Project.EmployeeID, '') as Manager FROM Project "
                    Else
                        strSQL = "SELECT TOP 50 Project.ProjectID As UID, Project.ProjectID  AS ID, " & _
                            "IIF(Project.ProjectCode IS NULL,'',Project.ProjectCode) AS Code, IIF(Project.ProjectName IS NULL,'',Project.ProjectName) AS Name, " & _
                            " IIF(Project.ClientID IS NULL,'',Project.ClientID) AS Client, IIF(Project.EmployeeID IS NULL,'',Project.EmployeeID) as Manager FROM Project "
                    End If
                    ' Either the EmployeeControl join or the manager filter is applied, never
                    ' both. The manager filter (projects where the user is EmployeeID) applies
                    ' only when control is off and the user lacks the read-all right.
                    If IsEmployeeControlOn And IsSecurityOn And IsSecurityApplicable Then
                        strSQL = strSQL & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & UserID & "') EC "
                        strSQL = strSQL & " ON Project.ProjectID = EC.ControlID "
                    ElseIf HttpContext.Current.Session("AllowReadUpdateDeleteAll_Proj") = False Then
                        strSQL = strSQL & " WHERE Project.EmployeeID= '" & UserID & "'"
                    End If
                Case enModule.ProjectCenter
                    ' ProjectCenter shares Project's permission flag and SELECT, but uses its own
                    ' manager filtering below.
                    If Not HttpContext.Current.Session("AllowToUse_Proj") Then Return String.Empty
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 Project.ProjectID As UID, Project.ProjectID  AS ID, " & _
                            "ISNULL(Project.ProjectCode, '') AS Code, ISNULL(Project.ProjectName, '') AS Name, " & _
                            " ISNULL(Project.ClientID, '') AS Client, ISNULL(Project.EmployeeID, '') as Manager FROM Project "
                    Else
                        strSQL = "SELECT TOP 50 Project.ProjectID As UID, Project.ProjectID  AS ID, " & _
                            "IIF(Project.ProjectCode IS NULL,'',Project.ProjectCode) AS Code, IIF(Project.ProjectName IS NULL,'',Project.ProjectName) AS Name, " & _
                            " IIF(Project.ClientID IS NULL,'',Project.ClientID) AS Client, IIF(Project.EmployeeID IS NULL,'',Project.EmployeeID) as Manager FROM Project "
                    End If
                    If IsEmployeeControlOn And IsSecurityOn And IsSecurityApplicable Then
                        strSQL = strSQL & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & UserID & "') EC "
                        strSQL = strSQL & " ON Project.ProjectID = EC.ControlID "
                    End If
                    ' A stored project-manager filter list takes precedence. Without one, the
                    ' non-supervisor fallback in the Else branch applies.
                    If HttpContext.Current.Session("PROJECTMANAGERS_filters") <> Nothing Then
                        Dim strPM As String = HttpContext.Current.Session("PROJECTMANAGERS_filters")
                        ' The last comma in the stored list is removed, so a stored value like
                        ' 'A','B', becomes 'A','B' inside the IN (...) list.
                        Dim ind As Integer = strPM.LastIndexOf(",")
                        strPM = strPM.Remove(ind, 1)
                        ' Both provider branches apply the manager list under the same conditions.
                        ' These are: employee control skipped, or control not skipped and the user
                        ' lacking the read-all project right.
                        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                            If HttpContext.Current.Session("giProject_SkipEmployeeControl") = False Then
                                If HttpContext.Current.Session("AllowReadUpdateDeleteAll_Proj") = False Then
                                    ' Contains("WHERE") is case-sensitive. It picks AND versus
                                    ' WHERE, because the base SQL may already carry a WHERE from
                                    ' earlier steps.
                                    strSQL += IIf(strSQL.Contains("WHERE"), " AND project.EmployeeID IN (" & strPM & ")", " WHERE project.EmployeeID in (" & strPM & ")")
                                End If
                            Else
                                strSQL += IIf(strSQL.Contains("WHERE"), " AND project.EmployeeID IN (" & strPM & ")", " WHERE project.EmployeeID in (" & strPM & ")")
                            End If
                        Else
                            If HttpContext.Current.Session("giProject_SkipEmployeeControl") = False Then
                                If HttpContext.Current.Session("AllowReadUpdateDeleteAll_Proj") = False Then
                                    strSQL += IIf(strSQL.Contains("WHERE"), " AND project.EmployeeID IN (" & strPM & ")", " WHERE project.EmployeeID in (" & strPM & ")")
                                End If
                            Else
                                strSQL += IIf(strSQL.Contains("WHERE"), " AND project.EmployeeID IN (" & strPM & ")", " WHERE project.EmployeeID in(" & strPM & ")")
                            End If
                        End If
                    Else
                        ' Supervisors get no manager filter at all. Others are limited to projects
                        ' where they are the manager.
                        If IsSecurityApplicable Then 'this is for non supervisor only
                            If IsEmployeeControlOn Then
                                If HttpContext.Current.Session("AllowReadUpdateDeleteAll_Proj") = False Then
                                    strSQL = strSQL & " WHERE Project.EmployeeID= '" & UserID & "'"
                                End If
                            Else
                                ' With employee control off, the raw session user ID is compared
                                ' to Project.EmployeeID. The IIf chooses AND or WHERE depending on
                                ' text already present.
                                strSQL += IIf(strSQL.Contains("WHERE"), " AND project.EmployeeID " & "='" & HttpContext.Current.Session("gs_UserID") & "'", " WHERE project.EmployeeID " & "='" & HttpContext.Current.Session("gs_UserID") & "'")
                            End If
                        End If
                    End If

                ' No row restriction is added here. GetFullSearchSQL appends session WHERE
                ' fragments and the user filters for this module.
                Case enModule.TimeEntry
                    If Not HttpContext.Current.Session("giAllowToUseTC") Then Return String.Empty
                    If IsBackendSQL = True Then
                        ' The inner join keeps only time entries whose ProjectID matches a Project
                        ' row. The five columns (UID, EmpID, ProjID, ACTID, Decr) line up
                        ' one-for-one with the ExpenseLog select, which the Reviewer UNION ALL
                        ' needs.
                        strSQL = "SELECT TOP 50 TimeEntry.TEID As UID, ISNULL(TimeEntry.EmployeeID, '') as EmpID, ISNULL(TimeEntry.ProjectID, '') as ProjID, ISNULL(TimeEntry.ActivityID, '') as ACTID, ISNULL(TimeEntry.TEDescription, '') as Decr FROM TimeEntry INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID "
                    Else
                        strSQL = "SELECT TOP 50 TimeEntry.TEID As UID, IIF(TimeEntry.EmployeeID IS NULL,'',TimeEntry.EmployeeID) as EmpID, IIF(TimeEntry.ProjectID IS NULL,'',TimeEntry.ProjectID) as ProjID, IIF(TimeEntry.ActivityID IS NULL,'',TimeEntry.ActivityID) as ACTID, IIF(TimeEntry.TEDescription IS NULL,'',TimeEntry.TEDescription) as Decr FROM TimeEntry INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID "
                    End If
                Case enModule.ExpenseLog
                    If Not HttpContext.Current.Session("Module_AllowToUse_EL_Only") Then Return String.Empty
                    If IsBackendSQL = True Then
                        ' Five columns in the same order as TimeEntry, so the two selects can be
                        ' stacked by UNION ALL.
                        strSQL = "SELECT TOP 50 ExpenseLog.ELID As UID,ISNULL(ExpenseLog.EmployeeID, '') as EmpID, ISNULL(ExpenseLog.ProjectID, '') as ProjID, ISNULL(ExpenseLog.ExpID, '') as ExpID, ISNULL(ExpenseLog.ELDescription, '') as Decr FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID=Project.ProjectID "
                    Else
                        strSQL = "SELECT TOP 50 ExpenseLog.ELID As UID, IIF(ExpenseLog.EmployeeID IS NULL,'',ExpenseLog.EmployeeID) as EmpID, IIF(ExpenseLog.ProjectID IS NULL,'',ExpenseLog.ProjectID) as ProjID, IIF(ExpenseLog.ExpID IS NULL,'',ExpenseLog.ExpID) as ExpID, IIF(ExpenseLog.ELDescription IS NULL,'',ExpenseLog.ELDescription) as Decr FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID=Project.ProjectID "
                    End If

                ' Invoices are TransactionTable rows with an invoice number other than '0' and no
                ' PayID. Payment below takes the opposite PayID condition.
                Case enModule.InvoiceReview
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 TRANSACTIONTABLE.TRANSACTIONID As UID, ISNULL(TRANSACTIONTABLE.TransactionInvNum, '') as Num, ISNULL(TRANSACTIONTABLE.ProjectID, '') as ProjID, ISNULL(TRANSACTIONTABLE.EmployeeID, '') as EmpID " & _
                            "FROM TRANSACTIONTABLE " & _
                            "WHERE (TRANSACTIONTABLE.TransactionInvNum<>'0' AND TRANSACTIONTABLE.PAYID IS NULL)"
                    Else
                        strSQL = "SELECT TOP 50 TRANSACTIONTABLE.TRANSACTIONID As UID, IIF(TRANSACTIONTABLE.TransactionInvNum IS NULL,'',TRANSACTIONTABLE.TransactionInvNum) as Num, IIF(TRANSACTIONTABLE.ProjectID IS NULL,'',TRANSACTIONTABLE.ProjectID) as ProjID, IIF(TRANSACTIONTABLE.EmployeeID IS NULL,'',TRANSACTIONTABLE.EmployeeID) as EmpID " & _
                            "FROM TRANSACTIONTABLE " & _
                            "WHERE (TRANSACTIONTABLE.TransactionInvNum<>'0' AND TRANSACTIONTABLE.PAYID IS NULL)"
                    End If

                Case enModule.Payment
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 TRANSACTIONTABLE.TRANSACTIONID As UID, ISNULL(TRANSACTIONTABLE.TransactionInvNum, '') as Num, ISNULL(TRANSACTIONTABLE.ProjectID, '') as ProjID, ISNULL(TRANSACTIONTABLE.EmployeeID, '') as EmpID " & _
                            "FROM TRANSACTIONTABLE " & _
                            "WHERE (TRANSACTIONTABLE.PAYID IS NOT NULL)"
                    Else
                        strSQL = "SELECT TOP 50 TRANSACTIONTABLE.TRANSACTIONID As UID, IIF(TRANSACTIONTABLE.TransactionInvNum IS NULL,'',TRANSACTIONTABLE.TransactionInvNum) as Num, IIF(TRANSACTIONTABLE.ProjectID IS NULL,'',TRANSACTIONTABLE.ProjectID) as ProjID, IIF(TRANSACTIONTABLE.EmployeeID IS NULL,'',TRANSACTIONTABLE.EmployeeID) as EmpID " & _
                                            "FROM TRANSACTIONTABLE " & _
                                            "WHERE (TRANSACTIONTABLE.PAYID IS NOT NULL)"
                    End If
                ' Collection has no FillFieldList case, so the default path of GetFullSearchSQL
                ' returns this query without any search condition or ORDER BY.
                Case enModule.Collection

                    If IsBackendSQL = True Then
                        ' Results are grouped by invoice number. The joins bring in Project and an
                        ' optional Payment for each transaction row.
                        strSQL = "SELECT TOP 50 TRANSACTIONTABLE.TRANSACTIONID As UID, ISNULL(TRANSACTIONTABLE.TransactionInvNum, '') as Num, ISNULL(TRANSACTIONTABLE.ProjectID, '') as ProjID, TransactionInvNum FROM Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) ON Project.ProjectID = TransactionTable.ProjectID WHERE ((TransactionTable.IsDraft = 0 OR TransactionTable.IsDraft Is Null)  AND (TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice is null)  AND (TransactionTable.TransactionInvNum<>'0'))  GROUP BY TransactionTable.TransactionInvNum"
                    Else
                        strSQL = "SELECT TOP 50 TRANSACTIONTABLE.TRANSACTIONID As UID, IIF(TRANSACTIONTABLE.TransactionInvNum IS NULL,'',TRANSACTIONTABLE.TransactionInvNum) as Num, IIF(TRANSACTIONTABLE.ProjectID IS NULL,'',TRANSACTIONTABLE.ProjectID) as ProjID, TransactionInvNum FROM Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) ON Project.ProjectID = TransactionTable.ProjectID WHERE ((TransactionTable.IsDraft = 0 OR TransactionTable.IsDraft Is Null)  AND (TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice is null)  AND (TransactionTable.TransactionInvNum<>'0'))  GROUP BY TransactionTable.TransactionInvNum"
                    End If
                Case enModule.Reviewer
                    ' Two child searchers are created, so each part passes its own permission
                    ' gate. A user allowed only one of the two modules gets just that part.
                    Dim strTE As String = (New WSSearch(enModule.TimeEntry)).GetSearchSQL()
                    Dim strEL As String = (New WSSearch(enModule.ExpenseLog)).GetSearchSQL()
                    ' If either part is empty, simple concatenation gives the other part (or
                    ' nothing). Example: TimeEntry allowed, ExpenseLog not, so strUnion is just
                    ' the TimeEntry select with no UNION ALL.
                    Dim strUnion As String = IIf(strTE = String.Empty Or strEL = String.Empty, strTE & strEL, strTE & " UNION ALL " & strEL)
                    ' Wrapping the union in a derived table named TEEL gives one row source.
                    ' Column names come from the first select, so the fourth column is ACTID.
                    strSQL = IIf(strUnion = String.Empty, String.Empty, "SELECT * FROM (" & strUnion & ") TEEL")
                Case enModule.PTORequests
                    If IsBackendSQL = True Then
                        strSQL = "SELECT TOP 50 PTORequests.PTOID AS UID, ISNULL(PTORequests.EmployeeID, '') AS EmpID, ISNULL(PTORequests.ApprovedBy, '') AS ApprID FROM PTORequests"
                    Else
                        strSQL = "SELECT TOP 50 PTORequests.PTOID AS UID, IIF(PTORequests.EmployeeID IS NULL, '', PTORequests.EmployeeID) AS EmpID, IIF(PTORequests.ApprovedBy IS NULL, '', PTORequests.ApprovedBy) AS ApprID FROM PTORequests"
                    End If
                Case enModule.VendorBill
                    ' Bill numbers serve as both UID and display number. No null handling or
                    ' dialect switch is applied.
                    strSQL = "SELECT TOP 50  VendorBill.BillNumber AS UID,VendorBill.BillNumber AS Billno, VendorBill.VendorID AS VenID "
                    strSQL += " FROM VendorBill "
                ' Enum members without a branch produce an empty query, which callers read as
                ' nothing to search.
                Case Else
                    strSQL = String.Empty
            End Select
            Return strSQL
        End Function

        ''' <summary>
        ''' Combines the base query, module-specific WHERE fragments kept in session, and the search
        ''' condition. For the modules with no special branch it also adds ORDER BY on the first
        ''' search field, unless pExcludeOrder is set.
        ''' </summary>
        Public Function GetFullSearchSQL(pSearchString As String, Optional pExcludeOrder As Boolean = False)
            Dim strSQL As String = String.Empty
            Dim strSQLEL As String
            With HttpContext.Current
                If WSModule = enModule.TimeEntry Then
                    ' Session fragments are appended as raw text right after the base SELECT/FROM.
                    ' They must supply their own leading WHERE or AND and fit what GetSearchSQL
                    ' produced. AddWhereClause then joins the search with AND if a WHERE is
                    ' present.
                    strSQL = (GetSearchSQL() & _
                              IIf(.Session("TCSV_Where") = Nothing, String.Empty, .Session("TCSV_Where")) & _
                              IIf(.Session("gs_EmpFilter") = Nothing, String.Empty, .Session("gs_EmpFilter")) & _
                              IIf(.Session("gs_ProjManagerFilter") = Nothing, String.Empty, .Session("gs_ProjManagerFilter")))
                    strSQL = AddWhereClause(strSQL, pSearchString)
                ElseIf WSModule = enModule.ExpenseLog Then
                    strSQL = (GetSearchSQL() & _
                              IIf(.Session("EL_Where") = Nothing, String.Empty, .Session("EL_Where")) & _
                              IIf(.Session("gs_EmpFilter") = Nothing, String.Empty, .Session("gs_EmpFilter")) & _
                              IIf(.Session("gs_ProjManagerFilter") = Nothing, String.Empty, .Session("gs_ProjManagerFilter")))
                    strSQL = AddWhereClause(strSQL, pSearchString)
                ElseIf WSModule = enModule.Reviewer Then
                    ' WSModule and FieldList are switched to TimeEntry before building the first
                    ' half, so its search condition uses TimeEntry columns.
                    WSModule = enModule.TimeEntry
                    FillFieldList()
                    strSQL = GetSearchSQL()
                    If strSQL <> String.Empty Then strSQL = AddWhereClause(strSQL & IIf(.Session("TERevSqlWhere") = Nothing, String.Empty, .Session("TERevSqlWhere")), pSearchString)
                    ' Switching to ExpenseLog before AddWhereClause makes the second half's
                    ' condition use TimeEntry-free column names. This instance then stays in
                    ' ExpenseLog mode.
                    WSModule = enModule.ExpenseLog
                    FillFieldList()
                    ' The base SQL comes from a fresh ExpenseLog searcher. The where clause,
                    ' however, uses this instance's now-ExpenseLog FieldList and prefix.
                    strSQLEL = (New WSSearch(enModule.ExpenseLog)).GetSearchSQL()
                    If strSQLEL <> String.Empty Then strSQLEL = AddWhereClause(strSQLEL & IIf(.Session("ELRevSqlWhere") = Nothing, String.Empty, .Session("ELRevSqlWhere")), pSearchString)
                    ' This is the same empty-part rule as the Reviewer case of GetSearchSQL.
                    ' Unlike that case, the halves are not wrapped in a derived table and no ORDER
                    ' BY is added.
                    strSQL = IIf(strSQL = String.Empty Or strSQLEL = String.Empty, strSQL & strSQLEL, strSQL & " UNION ALL " & strSQLEL)

                ElseIf WSModule = enModule.PTORequests Then
                    ' The PTO review WHERE fragment kept in session is appended before the search
                    ' condition.
                    strSQL = (GetSearchSQL() & IIf(.Session("PTOReview_SQL_WHERE") = Nothing, String.Empty, .Session("PTOReview_SQL_WHERE")))
                    strSQL = AddWhereClause(strSQL, pSearchString)
                ElseIf WSModule = enModule.VendorBill Then
                    strSQL = (GetSearchSQL() & IIf(.Session("PreviousVBs_WHERE") = Nothing, String.Empty, .Session("PreviousVBs_WHERE")))
                    strSQL = AddWhereClause(strSQL, pSearchString)
                Else
                    ' Default path for modules without session WHERE fragments.
                    strSQL = GetSearchSQL()
                    ' Returns early when there is no query, no search text, or no search fields
                    ' (Collection, for example). No WHERE and no ORDER BY is added in that case.
                    If strSQL = String.Empty Or pSearchString = String.Empty Or FieldList.Count = 0 Then Return strSQL
                    strSQL = AddWhereClause(strSQL, pSearchString)
                    If Not pExcludeOrder Then
                        ' WSModule is read after AddWhereClause, which may have remapped it.
                        ' Example: Vendor with search "ab" ends with "ORDER BY
                        ' Employee.EmployeeID", and ProjectCenter ends with "ORDER BY
                        ' Project.ProjectID".
                        strSQL = strSQL & " ORDER BY " & WSModule.ToString() & "." & FieldList(0)
                    End If
                End If
            End With
            Return strSQL
        End Function

        ''' <summary>
        ''' Appends the search condition with AND when the SQL already contains WHERE in any letter
        ''' case, and with WHERE otherwise. Passing pCheckWhere False always forces WHERE.
        ''' </summary>
        Public Function AddWhereClause(pOriginalSQL As String, pSearchString As String, Optional pCheckWhere As Boolean = True)
            ' Empty SQL or empty search text is returned unchanged, so a failed permission gate
            ' stays an empty string.
            If pOriginalSQL = String.Empty Or pSearchString = String.Empty Then Return pOriginalSQL
            ' Example: "... FROM Employee WHERE (Employee.isSub IS NULL OR Employee.isSub = 0) "
            ' becomes "... = 0)  AND " followed by the condition.
            pOriginalSQL = pOriginalSQL + IIf(pOriginalSQL.ToUpper().Contains("WHERE") And pCheckWhere, " AND ", " WHERE ")
            pOriginalSQL = pOriginalSQL + GetWhereClause(pSearchString)
            Return pOriginalSQL
        End Function

        ''' <summary>
        ''' Builds one parenthesised condition that matches when the search text appears anywhere in
        ''' any FieldList column. It uses CHARINDEX for SQL and INSTR otherwise, and returns an
        ''' empty string for empty input.
        ''' </summary>
        Public Function GetWhereClause(pSearchString As String)
            If pSearchString = String.Empty Then
                Return String.Empty
            Else
                ' The remapping persists on the instance. Vendor, InvoiceReview, Payment and
                ' ProjectCenter become the table names that actually hold their columns, and later
                ' calls use the new value.
                If WSModule = enModule.Vendor Then
                    WSModule = enModule.Employee
                ElseIf WSModule = enModule.InvoiceReview Or WSModule = enModule.Payment Then
                    WSModule = enModule.TransactionTable
                ElseIf WSModule = enModule.ProjectCenter Then
                    WSModule = enModule.Project
                End If
            End If
            ' Single quotes are doubled so the text stays inside the SQL literal. For example,
            ' O'Neil becomes O''Neil.
            Dim strSearch As String = pSearchString.Replace("'", "''")
            Dim strWhere As String = String.Empty
            ' Example with the SQL dialect and module Expense: "(CHARINDEX('ab',Expense.ExpID) > 0
            ' OR CHARINDEX('ab',Expense.ExpCode) > 0 ..." continues over the six fields.
            For Each field As String In FieldList
                If strWhere = String.Empty Then
                    If IsBackendSQL = True Then
                        strWhere = strWhere & "(CHARINDEX('" & strSearch & "'," & WSModule.ToString() & "." & field & ") > 0"
                    Else
                        strWhere = strWhere & "(INSTR(" & WSModule.ToString() & "." & field & ", '" & strSearch & "') > 0"
                    End If
                Else
                    If IsBackendSQL = True Then
                        strWhere = strWhere & " OR CHARINDEX('" & strSearch & "'," & WSModule.ToString() & "." & field & ") > 0"
                    Else
                        strWhere = strWhere & " OR INSTR(" & WSModule.ToString() & "." & field & ",'" & strSearch & "') > 0"
                    End If
                End If
            Next
            ' The closing parenthesis is added only if at least one field produced text. An empty
            ' FieldList therefore returns an empty string.
            If strWhere <> String.Empty Then strWhere = strWhere + ")"
            Return strWhere
        End Function

        ''' <summary>
        ''' Replaces FieldList with the search columns for the current module. Modules without a
        ''' case, such as Collection, leave it empty.
        ''' </summary>
        Private Sub FillFieldList(Optional pModule As enModule = enModule.None)
            FieldList = New List(Of String)
            If pModule = enModule.None Then pModule = WSModule
            ' The branch is chosen from WSModule, not the pModule parameter. Callers therefore
            ' switch modules by setting WSModule first, as the Reviewer path of GetFullSearchSQL
            ' does.
            Select Case WSModule
                Case enModule.Activity
                    FieldList.AddRange(New String() {"ActivityID", "ActivityCode", "ActivityDescription", "IncomeAccountID", "IncomeAccountID"})
                Case enModule.Expense
                    FieldList.AddRange(New String() {"ExpID", "ExpCode", "ExpSub", "ExpDescription", "IncomeAccountID", "ExpenseAccountID"})
                Case enModule.Employee
                    FieldList.AddRange(New String() {"EmployeeID", "EmpLName", "EmpFName", "EmpTitle", "EmpCity", "EmpState", "EmpManager", "EmpDepartment"})
                Case enModule.Vendor
                    FieldList.AddRange(New String() {"EmployeeID", "EmpLName", "EmpFName", "EmpTitle", "EmpCity", "EmpState", "EmpManager"})
                Case enModule.Client
                    FieldList.AddRange(New String() {"ClientID", "ClientCompany", "ClientState", "ClientLName", "ClientFName", "EmployeeID", "ClientCity"})
                ' Project and ProjectCenter search the same columns. ProjectCenter's prefix
                ' becomes Project in GetWhereClause.
                Case enModule.Project, enModule.ProjectCenter
                    FieldList.AddRange(New String() {"ProjectID", "ProjectCode", "ProjectPhase", "ProjectName", "ClientID", "EmployeeID", "ProjectConType"})
                Case enModule.TimeEntry
                    FieldList.AddRange(New String() {"EmployeeID", "ProjectID", "ActivityID", "TEDescription"}) 'includes the description field
                Case enModule.ExpenseLog
                    FieldList.AddRange(New String() {"EmployeeID", "ProjectID", "ExpID", "ELDescription"}) 'includes the description field
                Case enModule.InvoiceReview
                    ' These column names are prefixed with TransactionTable in GetWhereClause,
                    ' because InvoiceReview and Payment are remapped there.
                    FieldList.AddRange(New String() {"EmployeeID", "ProjectID", "ClientID", "TransactionInvNum"})
                Case enModule.Payment
                    FieldList.AddRange(New String() {"EmployeeID", "ProjectID", "ClientID", "TransactionInvNum", "TransactionPayAmtApplied"})
                Case enModule.PTORequests
                    ' PTO requests can be searched only by the requesting employee and the
                    ' approver.
                    FieldList.AddRange(New String() {"EmployeeID", "ApprovedBy"})
                Case enModule.VendorBill
                    ' BillNumber comes first but is never used for ordering, since VendorBill
                    ' takes its own path in GetFullSearchSQL.
                    FieldList.AddRange(New String() {"BillNumber", "VendorID"})
            End Select
        End Sub

    End Class

End Module
