Imports System.Data
Imports System.Data.OleDb
Imports System.Web

' The list window's rows (TimeExpense/frmList.aspx) and the list handler's (ListHandler.ashx,
' JAY_List.ashx): one list, by name, with ID and Name columns.
Partial Public Module mdlGProc

    '-----------------------------------------------------------------------------------------------
    ' Procedure:	ff_Build_ddTables
    ' Purpose:	The rows of one list for the list window: ID (what the link hands back) and Name,
    '           the active rows only while status is on, the user's saved filters while FiltersOn,
    '           the project's (or employee's) assigned rows under project control (where the
    '           project has such rows and its control is on: gf_GetProjectCtrlItems), at most
    '           MaxRecords rows (0 for all). The query is kept in Session("lstsSQL") for the
    '           grid's and the handler's paging and sorting when it takes no values (a query with
    '           values can't be run again from its text, and is then not kept).
    '-----------------------------------------------------------------------------------------------
    Public Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean,
                                      ByVal pUserID As String, ByVal MaxRecords As Integer,
                                      ByVal pDataProvider As String, ByRef CN As OleDbConnection,
                                      ByVal pProjectID As String, ByVal pEmployeeID As String,
                                      Optional ByVal ShowVndrs As Boolean = False) As DataTable
        ' The list window's switches, from the query string that the list window and the list
        ' handler both read (same keys, the list window's defaults).
        Dim RUD_EmpMNGR As Boolean = fb_ListSwitch("EmpMNGR", False)
        ' The employees one manages only for a user who may not read all employees' data (as the time
        ' card's filter reads the two rights); unsaid, the handler's default: may (JAY_List.ashx.vb).
        Dim TERUDNUrTEs As Boolean = fb_ListSwitch("TERUDNUrTEs", True)
        ' Defaults to on. Each case that reads it adds its own active-row condition, and
        ' PARENTPROJECT asks for ProjectStatus 'Main' instead of 'Active'.
        Dim status As Boolean = fb_ListSwitch("status", True)
        ' The third argument makes a PC key that is present but blank count as on, while a missing
        ' PC key keeps the default of off.
        Dim projectcontrol As Boolean = fb_ListSwitch("PC", False, True)
        Dim clientRule As Boolean = fb_ListSwitch("CRul", False)
        Dim ClientProjects As Boolean = fb_ListSwitch("CLPS", False)
        Dim SkipEmployeeControl As Boolean = fb_ListSwitch("SkipEmployeeControl", True)
        Dim ProjMngr As Boolean = fb_ListSwitch("ProjMngr", False)
        ' A caller passing ShowVndrs as True turns consultants on even when the query string says
        ' false, since the two are ORed.
        Dim ShowConsultants As Boolean = fb_ListSwitch("showConsultants", False) OrElse ShowVndrs
        ' Concatenating with "" turns a missing key (Nothing) into "", so the later ClntID <> ""
        ' tests hold for both missing and blank.
        Dim ClntID As String = String.Concat(HttpContext.Current.Request.QueryString("ClntID"), "")
        ' ls_Order is never changed below, so every list is sorted by the ID alias of the outer
        ' SELECT.
        Dim ls_ID As String = "", ls_Name As String = "", ls_From As String = "", ls_Order As String = "ID"
        ' Conditions are joined with AND in the order they are added. Each "?" in them must have
        ' its value appended to lo_Values in the same order, because OleDb binds parameters by
        ' position.
        Dim ls_Where As New List(Of String)
        Dim lo_Values As New List(Of Object)
        ' The name expression for the provider: "SQL" gets ISNULL with +, and any other provider
        ' gets the & form (see fs_Join).
        Dim ls_EmpName As String = fs_Join("EmpLName", "EmpFName", pDataProvider)
        ' The settings key of the user's saved filter list. It stays empty for lists that have no
        ' saved filters, which skips the filter step below.
        Dim ls_Filter As String = ""

        ' Each case sets the ID and Name expressions and the FROM source. Case Else returns
        ' Nothing before Session("lstsSQL") is touched, so an unknown name leaves the previous
        ' query in place.
        Select Case pTableName
            Case "Employee", "Vendor", "EmpVen", "TimeEntryEmployeeVendor", "WebUsers"
                ls_ID = "Employee.EmployeeID" : ls_Name = ls_EmpName : ls_From = "Employee"
                If pTableName = "Employee" Then
                    ' With consultants shown, rows with IsSub set still appear when their
                    ' VendorType is non-zero.
                    ls_Where.Add(If(ShowConsultants, "(IsSub = 0 OR VendorType <> 0)", "IsSub = 0"))
                ElseIf pTableName = "Vendor" Then
                    ' Vendors are listed by company rather than by the joined last and first name.
                    ls_Where.Add("IsSub <> 0") : ls_Name = "EmpCompany"
                ElseIf pTableName = "WebUsers" Then
                    ls_Where.Add("Employee.EmployeeID IN (SELECT EmployeeID FROM WebUsers)")
                End If
                If status Then ls_Where.Add("Status = 'Active'")
                If RUD_EmpMNGR AndAlso Not TERUDNUrTEs Then
                    ' Two values are added because the condition has two "?" marks, both bound to
                    ' the user's ID.
                    ls_Where.Add("(EmpManager = ? OR Employee.EmployeeID = ?)") : lo_Values.Add(pUserID) : lo_Values.Add(pUserID)
                End If
                ' gf_GetProjectCtrlItems is called with the same number as the ControlType in the
                ' subquery. A project with no such rows gets no restriction, so all employees stay
                ' listed.
                If projectcontrol AndAlso pProjectID <> "" AndAlso gf_GetProjectCtrlItems(1, pProjectID, CN) <> "" Then
                    ls_Where.Add("Employee.EmployeeID IN (SELECT ControlID FROM ProjectControl WHERE ProjectID = ? AND ControlType = 1)") : lo_Values.Add(pProjectID)
                End If
                ls_Filter = "EMP_FILTERS"
            Case "Assigned Employee"
                ls_ID = "Employee.EmployeeID" : ls_Name = ls_EmpName : ls_From = "Employee"
                ' The condition is added even when pProjectID is empty, and is then compared
                ' against an empty value. This list applies no status check and no saved filters.
                ls_Where.Add("Employee.EmployeeID IN (SELECT ControlID FROM ProjectControl WHERE ProjectID = ? AND ControlType = 1)") : lo_Values.Add(pProjectID)
            Case "Project", "PARENTPROJECT", "Billing Schedule Project", "ControlProjects"
                ls_ID = "ProjectID" : ls_Name = "ProjectName" : ls_From = "Project"
                If status Then ls_Where.Add(If(pTableName = "PARENTPROJECT", "ProjectStatus = 'Main'", "ProjectStatus = 'Active'"))
                ' Or (not OrElse) only combines two Booleans here, so it behaves like OrElse. The
                ' client restriction needs a non-blank ClntID.
                If (ClientProjects Or clientRule) AndAlso ClntID <> "" Then
                    ls_Where.Add("ClientID = ?") : lo_Values.Add(ClntID)
                End If
                If ProjMngr Then
                    ls_Where.Add("EmployeeID = ?") : lo_Values.Add(pUserID)
                End If
                ' ControlProjects always restricts to the employee's assigned projects when an
                ' employee is given. Other project lists do so only when SkipEmployeeControl is
                ' off, and it defaults to on.
                If (pTableName = "ControlProjects" OrElse Not SkipEmployeeControl) AndAlso pEmployeeID <> "" Then
                    ls_Where.Add("ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE EmployeeID = ? AND ControlType = 1)") : lo_Values.Add(pEmployeeID)
                End If
                ls_Filter = "PROJ_FILTERS"
            Case "Activity", "TimeEntryActivity", "Items", "ControlActivity"
                ls_ID = "ActivityID" : ls_Name = "ActivityDescription" : ls_From = "Activity"
                If status Then ls_Where.Add("IsInActive = 0")
                ' gf_GetProjectCtrlItems runs before the pProjectID <> "" test, because that test
                ' is the outer AndAlso's right side. ControlActivity restricts without checking
                ' whether the project has any assigned activities.
                If (pTableName = "ControlActivity" OrElse (projectcontrol AndAlso gf_GetProjectCtrlItems(2, pProjectID, CN) <> "")) AndAlso pProjectID <> "" Then
                    ls_Where.Add("ActivityID IN (SELECT ControlID FROM ProjectControl WHERE ProjectID = ? AND ControlType = 2)") : lo_Values.Add(pProjectID)
                End If
                ls_Filter = "ACTIVITY_FILTERS"
            Case "Expense", "ControlExpenses"
                ls_ID = "ExpID" : ls_Name = "ExpDescription" : ls_From = "Expense"
                If status Then ls_Where.Add("IsInActive = 0")
                If (pTableName = "ControlExpenses" OrElse (projectcontrol AndAlso gf_GetProjectCtrlItems(3, pProjectID, CN) <> "")) AndAlso pProjectID <> "" Then
                    ls_Where.Add("ExpID IN (SELECT ControlID FROM ProjectControl WHERE ProjectID = ? AND ControlType = 3)") : lo_Values.Add(pProjectID)
                End If
                ls_Filter = "EXPENSE_FILTERS"
            Case "POActExp"
                ' UNION merges activities and expenses into one ID/Name set and drops rows that
                ' are identical in all three columns. IsInActive is carried through so the status
                ' condition can apply to the derived table.
                ls_From = "(SELECT ActivityID AS ID, ActivityDescription AS Name, IsInActive FROM Activity UNION SELECT ExpID, ExpDescription, IsInActive FROM Expense) AS AE"
                ls_ID = "ID" : ls_Name = "Name"
                If status Then ls_Where.Add("IsInActive = 0")
            Case "Client"
                ls_ID = "ClientID" : ls_Name = "ClientCompany" : ls_From = "Client"
                If status Then ls_Where.Add("Status = 'Active'")
                ls_Filter = "CLIENT_FILTERS"
            Case "Client Contact"
                ls_ID = "CliConID" : ls_Name = fs_Join("CliConLName", "CliConFName", pDataProvider) : ls_From = "ClientContact"
                If ClntID <> "" Then ls_Where.Add("ClientID = ?") : lo_Values.Add(ClntID)
            Case "EG", "VG", "Employee Vendor Group"
                ls_ID = "EGID" : ls_Name = "EGName" : ls_From = "EmployeeGroup"
                If pTableName = "EG" Then ls_Where.Add("IsVendorGroup = 0")
                If pTableName = "VG" Then ls_Where.Add("IsVendorGroup <> 0")
                If status Then ls_Where.Add("isInactive = 0")
            Case "AG"
                ls_ID = "AGID" : ls_Name = "AGDesc" : ls_From = "ActivityGroup"
                If status Then ls_Where.Add("IsInActive = 0")
            Case "ExG"
                ls_ID = "XGID" : ls_Name = "XGName" : ls_From = "ExpenseGroup"
                If status Then ls_Where.Add("IsInActive = 0")
            Case "PG"
                ls_ID = "PGID" : ls_Name = "PGName" : ls_From = "ProjectGroup"
                If status Then ls_Where.Add("isInactive = 0")
            Case "CG"
                ls_ID = "CGID" : ls_Name = "CGName" : ls_From = "ClientGroup"
                If status Then ls_Where.Add("IsInActive = 0")
            Case "Employee and Groups", "Vendor and Groups"
                ' The same "=" or "<>" is used for both IsSub and IsVendorGroup. Employees are
                ' therefore paired with employee groups, and vendors with vendor groups. No status
                ' condition applies.
                ls_From = "(SELECT EmployeeID AS ID, " & ls_EmpName & " AS Name FROM Employee WHERE IsSub " & If(pTableName = "Employee and Groups", "=", "<>") & " 0 " &
                          "UNION SELECT EGID, EGName FROM EmployeeGroup WHERE IsVendorGroup " & If(pTableName = "Employee and Groups", "=", "<>") & " 0) AS EG"
                ls_ID = "ID" : ls_Name = "Name"
            Case "Client and Groups"
                ls_From = "(SELECT ClientID AS ID, ClientCompany AS Name FROM Client UNION SELECT CGID, CGName FROM ClientGroup) AS CG"
                ls_ID = "ID" : ls_Name = "Name"
            Case "Project and Groups"
                ls_From = "(SELECT ProjectID AS ID, ProjectName AS Name FROM Project UNION SELECT PGID, PGName FROM ProjectGroup) AS PG"
                ls_ID = "ID" : ls_Name = "Name"
            Case "Activity and Groups"
                ls_From = "(SELECT ActivityID AS ID, ActivityDescription AS Name FROM Activity UNION SELECT AGID, AGDesc FROM ActivityGroup) AS AG"
                ls_ID = "ID" : ls_Name = "Name"
            Case "Expense and Groups"
                ls_From = "(SELECT ExpID AS ID, ExpDescription AS Name FROM Expense UNION SELECT XGID, XGName FROM ExpenseGroup) AS XG"
                ls_ID = "ID" : ls_Name = "Name"
            Case "INVNUM"
                ' The Name column carries the ProjectID. Without DISTINCT, an invoice number
                ' appears once per transaction row.
                ls_ID = "TransactionInvNum" : ls_Name = "ProjectID" : ls_From = "TransactionTable"
                ls_Where.Add("TransactionInvNum IS NOT NULL")
                If pProjectID <> "" Then ls_Where.Add("ProjectID = ?") : lo_Values.Add(pProjectID)
            Case "REFNUM"
                ' Params searches the query string, form, cookies and server variables. Only
                ' "RFNUMBER" (any case) selects RFNumber, and any other or missing value selects
                ' ReferenceNum.
                Dim ls_Field As String = If(String.Concat(HttpContext.Current.Request.Params("pReferenceField"), "").ToUpper = "RFNUMBER", "RFNumber", "ReferenceNum")
                ' DISTINCT is prefixed to the ID expression, giving "SELECT DISTINCT RFNumber AS
                ' ID, RFNumber AS Name". The filter step strips the prefix again before using the
                ' column in WHERE.
                ls_ID = "DISTINCT " & ls_Field : ls_Name = ls_Field : ls_From = "TransactionTable"
                ls_Where.Add(ls_Field & " IS NOT NULL") : ls_Where.Add(ls_Field & " <> ''")
            Case "SFS"
                ls_ID = "FSID" : ls_Name = "FSName" : ls_From = "FeeSchedule"
            Case "EFS"
                ls_ID = "FSExpID" : ls_Name = "FSName" : ls_From = "FeeScheduleExp"
            Case "Budget", "Estimate"
                ls_ID = "BudgetID" : ls_Name = "BudgetGroupDesc" : ls_From = "Budget"
                ls_Where.Add(If(pTableName = "Budget", "IsEstimate = 0", "IsEstimate <> 0"))
                If pProjectID <> "" Then ls_Where.Add("BudgetID IN (SELECT BudgetID FROM Project WHERE ProjectID = ?)") : lo_Values.Add(pProjectID)
            Case "PONumbers"
                ls_ID = "PONumber" : ls_Name = "VendorID" : ls_From = "PurchaseOrder"
                If status Then ls_Where.Add("IsInActive = 0")
            Case "VBNumbers"
                ls_ID = "BillNumber" : ls_Name = "VendorID" : ls_From = "VendorBill"
            Case "Classifications"
                ' A single-column UNION of every classification source plus employee titles. The
                ' same column serves as both ID and Name.
                ls_From = "(SELECT Classification AS ID FROM FeeScheduleDetail UNION SELECT Classification FROM FeeScheduleDetailExp " &
                          "UNION SELECT Classification FROM ProjectControl UNION SELECT EmpTitle FROM Employee) AS CL"
                ls_ID = "ID" : ls_Name = "ID"
                ls_Where.Add("ID IS NOT NULL")
            Case "SecurityProfiles"
                ls_ID = "DISTINCT ProfileId" : ls_Name = "ProfileId" : ls_From = "ProfileTable"
            Case "TEELClass"
                ' The picker puts the ID column in its box (the class's name, as the entry shows it) and
                ' the second column in the hidden field that the entry stores (hdnClassID).
                ls_ID = "ClassName" : ls_Name = "ClassID" : ls_From = "ClassList"
                ' A NULL InActive counts as active here.
                If status Then ls_Where.Add("(InActive IS NULL OR InActive = 0)")
            Case "PONumbersWithID"
                ' As with the classes: the PO number for the box, the POID for HiddenFieldPOID.
                ls_ID = "PONumber" : ls_Name = "POID" : ls_From = "PurchaseOrder"
            Case "PROJECTINVOICES"
                ls_ID = "DISTINCT TransactionInvNum" : ls_Name = "TransactionInvNum" : ls_From = "TransactionTable"
                ls_Where.Add("TransactionInvNum IS NOT NULL") : ls_Where.Add("(isDraft IS NULL OR isDraft = 0)")
                If pProjectID <> "" Then ls_Where.Add("ProjectID = ?") : lo_Values.Add(pProjectID)
            Case "AccountList", "TEELIncomeExpenseAccountID"
                ls_ID = "AccountID" : ls_Name = "AccountName" : ls_From = "AccountList"
                If status Then ls_Where.Add("IsInactive <> -1")
            Case Else
                Return Nothing
        End Select

        ' The user's saved filter list (quoted IDs, comma-separated, as the filter pages write it),
        ' applied while the filters are on.
        If FiltersOn AndAlso ls_Filter <> "" Then
            Dim ls_List As String = gf_GetSettings(CN, ls_Filter, "", True, pUserID)
            If ls_List <> "" Then
                Dim ls_Marks As New List(Of String)
                For Each ls_One As String In ls_List.Split(","c)
                    ' Each item is trimmed of spaces and then of single quotes. "'E01', 'E02'"
                    ' gives E01 and E02 with two "?" marks, while blank items from ",," or a
                    ' trailing comma are skipped.
                    If ls_One.Trim <> "" Then ls_Marks.Add("?") : lo_Values.Add(ls_One.Trim.Trim("'"c))
                Next
                ' "DISTINCT " is removed because it cannot appear in a WHERE operand. The count
                ' check keeps a list made only of commas from producing "IN ()".
                If ls_Marks.Count > 0 Then ls_Where.Add(ls_ID.Replace("DISTINCT ", "") & " IN (" & String.Join(",", ls_Marks) & ")")
            End If
        End If

        ' For example, Client with status on and no filter gives "SELECT ClientID AS ID,
        ' ClientCompany AS Name FROM Client WHERE Status = 'Active' ORDER BY ID".
        Dim ls_SQL As String = "SELECT " & ls_ID & " AS ID, " & ls_Name & " AS Name FROM " & ls_From
        If ls_Where.Count > 0 Then ls_SQL &= " WHERE " & String.Join(" AND ", ls_Where)
        ls_SQL &= " ORDER BY " & ls_Order

        ' Any parameterised query stores "", which overwrites a previous list's query rather than
        ' leaving it to be re-run.
        HttpContext.Current.Session("lstsSQL") = If(lo_Values.Count = 0, ls_SQL, "")

        Dim ldt As New DataTable
        Using lo_Adapter As New OleDbDataAdapter(ls_SQL, CN)
            For Each lo_Value As Object In lo_Values
                ' The "?" name is not used for binding. Values attach in the order of lo_Values,
                ' matching the "?" marks left to right.
                lo_Adapter.SelectCommand.Parameters.AddWithValue("?", lo_Value)
            Next
            ' Fill loads every matching row, and the MaxRecords limit is applied afterwards in
            ' memory.
            lo_Adapter.Fill(ldt)
        End Using
        If MaxRecords > 0 Then
            ' Rows are removed from the end, so the first MaxRecords rows in ID order are kept.
            ' With 250 rows and MaxRecords 100, 150 rows are removed, while 0 or a negative limit
            ' keeps all.
            While ldt.Rows.Count > MaxRecords
                ldt.Rows.RemoveAt(ldt.Rows.Count - 1)
            End While
        End If
        Return ldt
    End Function

    ' Last name, first name, in the join each provider takes.
    Private Function fs_Join(ByVal pLast As String, ByVal pFirst As String, ByVal pDataProvider As String) As String
        If pDataProvider = "SQL" Then
            ' ISNULL keeps one missing part from making the whole name NULL. Last "Lee" with a
            ' NULL first name gives "Lee, ".
            Return "ISNULL(" & pLast & ",'') + ', ' + ISNULL(" & pFirst & ",'')"
        End If
        ' Produces an expression such as "EmpLName & ', ' & EmpFName" for providers whose SQL
        ' joins text with &.
        Return pLast & " & ', ' & " & pFirst
    End Function

    ' One switch of the list window's query string: blank or missing keeps the default; PC given
    ' blank turns project control on.
    Private Function fb_ListSwitch(ByVal pKey As String, ByVal pDefault As Boolean, Optional ByVal pBlank As Object = Nothing) As Boolean
        ' QueryString returns Nothing for a key that is absent, which is told apart from a blank
        ' value on the next lines.
        Dim ls_Value As String = HttpContext.Current.Request.QueryString(pKey)
        If ls_Value Is Nothing Then Return pDefault
        ' A blank value keeps the default unless pBlank is given, in which case CBool(pBlank)
        ' decides. Only PC passes pBlank.
        If ls_Value = "" Then Return If(pBlank Is Nothing, pDefault, CBool(pBlank))
        ' CBool accepts "True", "False" and numeric text such as "1" or "0". Other text throws an
        ' InvalidCastException, which is not caught here and reaches ff_Build_ddTables' caller.
        Return CBool(ls_Value)
    End Function

End Module
