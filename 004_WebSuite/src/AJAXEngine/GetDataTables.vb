Imports System.Data
Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Namespace AJAXEngine

    ''' <summary>
    ''' Builds the list tables that the time, expense, timer, task and project control pages keep in
    ''' Session for their type-ahead boxes (Session("TcSVProjectTableAJAX") and the like). Each table
    ''' has one column, ID, whose text joins the fields with " |. ": the ID first, so the engines'
    ''' "ID Like 'x%'" filters find it, then the names. Activities carry "B" or "NB" in the third
    ''' field; expenses carry "B" or "NB", the cost, the markup and "R" or "NR". Set the filter and
    ''' security properties first, then call GetDataTable once for each list.
    ''' </summary>
    Public Class GetDataTables

        Private _Connection As OleDbConnection = Nothing
        Private _DatabaseType As BQWS_DataBaseType = BQWS_DataBaseType.MSAccess
        ''' <summary>
        ''' Callers hand this the AllowViewAllProjects right, so False keeps the project lists to
        ''' the projects whose manager (Project.EmployeeID) is CurrentUserLoggedIn.
        ''' </summary>
        Private _AllowViewAllProjects As Boolean = True

        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As BQWS_DataBaseType)
            _Connection = Connection
            _DatabaseType = DatabaseType
        End Sub

        Public Property CurrentEmployeeID() As String = String.Empty
        Public Property CurrentProjectID() As String = String.Empty
        Public Property CurrentUserLoggedIn() As String = String.Empty
        ''' <summary>The session's time entry filter (gs_EmpFilter). The employee lists apply the same rule through GetAllEmployeeData and EmployeeManagerSecurity.</summary>
        Public Property EmpFilter() As String = String.Empty
        ''' <summary>Applies the user's saved EMP_, PROJ_, ACTIVITY_ and EXPENSE_FILTERS lists.</summary>
        Public Property FiltersONOFF() As Boolean = False
        ''' <summary>0 returns every row.</summary>
        Public Property MaximumRecords() As Integer = 0
        ''' <summary>Project control is on for CurrentProjectID: its assigned employees, activities and expenses limit the lists.</summary>
        Public Property ProjectControl() As Boolean = False
        ''' <summary>The ID expression of the project list, e.g. "ProjectID + ' |. ' + ProjectName"; an expression on EmployeeID serves the employee lists.</summary>
        Public Property ProjectFieldNames() As String = String.Empty
        ''' <summary>False keeps the employee lists to the user (and, with EmployeeManagerSecurity, the employees the user manages).</summary>
        Public Property GetAllEmployeeData() As Boolean = True
        ''' <summary>False applies the user's EmployeeControl rows (1 projects, 2 activities, 3 expenses); SUPERVISOR is never limited.</summary>
        Public Property SkipEmployeeControl() As Boolean = True
        Public Property EmployeeManagerSecurity() As Boolean = False
        ''' <summary>A user listing projects for another employee sees only the projects he manages.</summary>
        Public Property ProjectManagerSecurity() As Boolean = False
        ''' <summary>Under employee control, also keep the activities and expenses assigned to the project.</summary>
        Public Property ProjectControlOnEmployeeControl() As Boolean = False
        ''' <summary>The employee lists also show the vendors that are contract employees or consultants (VendorType not 0).</summary>
        Public Property showConsultants() As Boolean = False

        Public Property RestrictToManager() As Boolean
            Get
                Return _AllowViewAllProjects
            End Get
            Set(ByVal value As Boolean)
                _AllowViewAllProjects = value
            End Set
        End Property

        Public Property Allow_View_all_proj() As String
            Get
                Return _AllowViewAllProjects.ToString
            End Get
            Set(ByVal value As String)
                _AllowViewAllProjects = CBool(value)
            End Set
        End Property

        ''' <summary>
        ''' The status given as a check box: True lists the active rows only, False every row.
        ''' </summary>
        Public Function GetDataTable(ByVal pTableName As BQWS_TableName, ByVal pActiveOnly As Boolean, ByVal pCallingPage As BQWS_CallingPage, _
                                     Optional ByVal pSortMode As String = "", Optional ByVal pViewBy As Integer = 999) As DataTable
            Return GetDataTable(pTableName, If(pActiveOnly, BQWS_Status.Active, BQWS_Status.All), pCallingPage, pSortMode, pViewBy)
        End Function

        ''' <summary>
        ''' pViewBy is the page's view (0 employee, 1 project, 2 vendor; 999 none): in the employee
        ''' and vendor views the EmpVen list holds only that kind, and in the project view the
        ''' project list is not narrowed by the current employee. pSortMode "ByProjectName" orders
        ''' the project list by name. A table with no list here comes back empty.
        ''' </summary>
        Public Function GetDataTable(ByVal pTableName As BQWS_TableName, ByVal pStatus As BQWS_Status, ByVal pCallingPage As BQWS_CallingPage, _
                                     Optional ByVal pSortMode As String = "", Optional ByVal pViewBy As Integer = 999) As DataTable
            Dim lo_Values As New List(Of Object)
            Dim ls_SQL As String

            Select Case pTableName
                Case BQWS_TableName.Employees
                    ls_SQL = ff_EmployeeSQL(pStatus, "EMP", lo_Values)
                Case BQWS_TableName.Vendors
                    ls_SQL = ff_EmployeeSQL(pStatus, "VEN", lo_Values)
                Case BQWS_TableName.EmpVen
                    ls_SQL = ff_EmployeeSQL(pStatus, If(pViewBy = es_TimeExpVendor.EMPLOYEE, "EMP", If(pViewBy = es_TimeExpVendor.VENDOR, "VEN", "")), lo_Values)
                Case BQWS_TableName.EmpGroup
                    ls_SQL = ff_EmployeeSQL(pStatus, "EMP", lo_Values) & " UNION " & ff_EmployeeGroupSQL(pStatus, False)
                Case BQWS_TableName.EmpVenGroup
                    ls_SQL = ff_EmployeeSQL(pStatus, "", lo_Values) & " UNION " & ff_EmployeeGroupSQL(pStatus, True)
                Case BQWS_TableName.Projects, BQWS_TableName.ControlProject
                    ls_SQL = ff_ProjectSQL(pStatus, pTableName = BQWS_TableName.ControlProject, pViewBy, lo_Values)
                    If pSortMode = "ByProjectName" Then
                        ls_SQL &= " ORDER BY ProjectName"
                    Else
                        ls_SQL &= " ORDER BY ProjectID"
                    End If
                    Return ff_Fill(ls_SQL, lo_Values)
                Case BQWS_TableName.Activities, BQWS_TableName.ControlActivity
                    ls_SQL = ff_ItemSQL(BQWS_EmployeeControlType.Activity, pStatus, pTableName = BQWS_TableName.ControlActivity, False, lo_Values)
                Case BQWS_TableName.Expenses, BQWS_TableName.ControlExpenses
                    ls_SQL = ff_ItemSQL(BQWS_EmployeeControlType.Expense, pStatus, pTableName = BQWS_TableName.ControlExpenses, False, lo_Values)
                Case BQWS_TableName.Items
                    ls_SQL = ff_ItemSQL(BQWS_EmployeeControlType.Activity, pStatus, False, True, lo_Values) & " UNION " & ff_ItemSQL(BQWS_EmployeeControlType.Expense, pStatus, False, True, lo_Values)
                Case Else
                    Return New DataTable
            End Select
            Return ff_Fill(ls_SQL & " ORDER BY ID", lo_Values)
        End Function

        ''' <summary>
        ''' pKind "EMP" is employees (with the consultants when showConsultants is set), "VEN" the
        ''' vendors, "" both, each tagged EMP or VEN.
        ''' </summary>
        Private Function ff_EmployeeSQL(ByVal pStatus As BQWS_Status, ByVal pKind As String, ByVal pValues As List(Of Object)) As String
            Dim ls_SQL As String
            Dim ls_Where As New List(Of String)
            Dim ls_Filter As String

            If ProjectFieldNames.Contains("EmployeeID") Then
                ls_SQL = "SELECT " & ProjectFieldNames & " AS ID FROM Employee"
            ElseIf pKind = "" Then
                ls_SQL = "SELECT " & ff_Join("EmployeeID", "EmpLName", "EmpFName", ff_IIf("Employee.IsSub=-1", "'VEN'", "'EMP'")) & " AS ID FROM Employee"
            Else
                ls_SQL = "SELECT " & ff_Join("EmployeeID", "EmpLName", "EmpFName") & " AS ID FROM Employee"
            End If

            If pStatus = BQWS_Status.Active Then
                ls_Where.Add("Employee.Status='Active'")
            ElseIf pStatus = BQWS_Status.InActive Then
                ls_Where.Add("Employee.Status<>'Active'")
            End If
            If pKind = "EMP" Then
                ls_Where.Add("((Employee.IsSub = 0 OR Employee.IsSub IS NULL)" & If(showConsultants, " OR (Employee.VendorType <> 0)", "") & ")")
            ElseIf pKind = "VEN" Then
                ls_Where.Add("(Employee.IsSub <> 0)")
            End If
            ' The same rule as the time entry filter the pages build for gs_EmpFilter.
            If Not GetAllEmployeeData Then
                If EmployeeManagerSecurity Then
                    ls_Where.Add("(Employee.EmployeeID = ? OR Employee.EmpManager = ?)")
                    pValues.Add(CurrentUserLoggedIn)
                Else
                    ls_Where.Add("(Employee.EmployeeID = ?)")
                End If
                pValues.Add(CurrentUserLoggedIn)
            End If
            If ProjectControl AndAlso CurrentProjectID <> "" AndAlso mdlTimeExpense.gf_GetProjectCtrlItems(BQWS_ProjectControlType.Employee, CurrentProjectID, _Connection) <> "" Then
                ls_Where.Add("Employee.EmployeeID IN (SELECT ControlID FROM ProjectControl WHERE ProjectID = ? AND ControlType = 1)")
                pValues.Add(CurrentProjectID)
            End If
            ls_Filter = ff_UserFilter("EMP_FILTERS")
            If ls_Filter <> "" Then ls_Where.Add("Employee.EmployeeID IN(" & ls_Filter & ")")

            Return ls_SQL & ff_Where(ls_Where)
        End Function

        Private Function ff_EmployeeGroupSQL(ByVal pStatus As BQWS_Status, ByVal pWithVendorGroups As Boolean) As String
            Dim ls_Where As New List(Of String)
            If pStatus = BQWS_Status.Active Then
                ls_Where.Add("(EmployeeGroup.isInactive = 0 OR EmployeeGroup.isInactive IS NULL)")
            ElseIf pStatus = BQWS_Status.InActive Then
                ls_Where.Add("EmployeeGroup.isInactive <> 0")
            End If
            If Not pWithVendorGroups Then ls_Where.Add("(EmployeeGroup.IsVendorGroup = 0 OR EmployeeGroup.IsVendorGroup IS NULL)")
            Return "SELECT " & ff_Join("EGID", "EGName") & " AS ID FROM EmployeeGroup" & ff_Where(ls_Where)
        End Function

        ''' <summary>
        ''' ControlProject lists the projects that CurrentEmployeeID is assigned to in ProjectControl.
        ''' </summary>
        Private Function ff_ProjectSQL(ByVal pStatus As BQWS_Status, ByVal pControlled As Boolean, ByVal pViewBy As Integer, ByVal pValues As List(Of Object)) As String
            Dim ls_SQL As String
            Dim ls_Where As New List(Of String)
            Dim ls_Filter As String

            If ProjectFieldNames.Contains("ProjectID") OrElse ProjectFieldNames.Contains("ProjectName") Then
                ls_SQL = "SELECT " & ProjectFieldNames & " AS ID FROM Project"
            Else
                ls_SQL = "SELECT " & ff_Join("ProjectID", "ProjectName") & " AS ID FROM Project"
            End If

            If pStatus = BQWS_Status.Active Then
                ls_Where.Add("Project.ProjectStatus='Active'")
            ElseIf pStatus = BQWS_Status.InActive Then
                ls_Where.Add("Project.ProjectStatus<>'Active'")
            End If
            If pControlled AndAlso CurrentEmployeeID <> "" Then
                ls_Where.Add("Project.ProjectID IN (SELECT ProjectID FROM ProjectControl WHERE ControlType = 1 AND ControlID = ?)")
                pValues.Add(CurrentEmployeeID)
            End If
            If ff_EmployeeControlOn() Then
                ls_Where.Add("Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = ?)")
                pValues.Add(CurrentUserLoggedIn)
            End If
            If Not _AllowViewAllProjects OrElse (ProjectManagerSecurity AndAlso pViewBy <> es_TimeExpVendor.PROJECT AndAlso CurrentEmployeeID <> "" _
                                                AndAlso CurrentEmployeeID.ToUpper <> CurrentUserLoggedIn.ToUpper) Then
                ls_Where.Add("Project.EmployeeID = ?")
                pValues.Add(CurrentUserLoggedIn)
            End If
            ls_Filter = ff_UserFilter("PROJ_FILTERS")
            If ls_Filter <> "" Then ls_Where.Add("Project.ProjectID IN(" & ls_Filter & ")")

            Return ls_SQL & ff_Where(ls_Where)
        End Function

        ''' <summary>
        ''' pType 2 is activities, 3 expenses (the ControlType numbers). Under employee control the
        ''' project's own assignments count only with ProjectControlOnEmployeeControl; the Control
        ''' lists always take both.
        ''' </summary>
        Private Function ff_ItemSQL(ByVal pType As Short, ByVal pStatus As BQWS_Status, ByVal pControlled As Boolean, ByVal pTagged As Boolean, ByVal pValues As List(Of Object)) As String
            Dim ls_Table As String = If(pType = BQWS_EmployeeControlType.Activity, "Activity", "Expense")
            Dim ls_Key As String = If(pType = BQWS_EmployeeControlType.Activity, "Activity.ActivityID", "Expense.ExpID")
            Dim ls_SQL As String
            Dim ls_Where As New List(Of String)
            Dim ls_Filter As String
            Dim lb_ProjectItems As Boolean = False

            If pTagged Then
                ls_SQL = ff_Join(ls_Key, ls_Table & If(pType = BQWS_EmployeeControlType.Activity, ".ActivityDescription", ".ExpDescription"), "'" & ls_Table & "'")
            ElseIf pType = BQWS_EmployeeControlType.Activity Then
                ls_SQL = ff_Join(ls_Key, "Activity.ActivityDescription", ff_IIf("Activity.ActivityBillable=0", "'NB'", "'B'"))
            Else
                ls_SQL = ff_Join(ls_Key, "Expense.ExpDescription", ff_IIf("Expense.ExpBillable=0", "'NB'", "'B'"), _
                                 ff_Number("Expense.ExpCost"), ff_Number("Expense.ExpMarkup"), ff_IIf("Expense.Reimbursable=0", "'NR'", "'R'"))
            End If
            ls_SQL = "SELECT " & ls_SQL & " AS ID FROM " & ls_Table

            If pStatus = BQWS_Status.Active Then
                ls_Where.Add("(" & ls_Table & ".IsInActive <> -1)")
            ElseIf pStatus = BQWS_Status.InActive Then
                ls_Where.Add("(" & ls_Table & ".IsInActive = -1)")
            End If
            If CurrentProjectID <> "" AndAlso (pControlled OrElse ProjectControl) Then
                lb_ProjectItems = mdlTimeExpense.gf_GetProjectCtrlItems(pType, CurrentProjectID, _Connection) <> ""
            End If
            If ff_EmployeeControlOn() Then
                ls_Where.Add(ls_Key & " IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = " & pType & " AND EmployeeID = ?)")
                pValues.Add(CurrentUserLoggedIn)
                If Not (pControlled OrElse ProjectControlOnEmployeeControl) Then lb_ProjectItems = False
            End If
            If lb_ProjectItems Then
                ls_Where.Add(ls_Key & " IN (SELECT ControlID FROM ProjectControl WHERE ControlType = " & pType & " AND ProjectID = ?)")
                pValues.Add(CurrentProjectID)
            End If
            ls_Filter = ff_UserFilter(If(pType = BQWS_EmployeeControlType.Activity, "ACTIVITY_FILTERS", "EXPENSE_FILTERS"))
            If ls_Filter <> "" Then ls_Where.Add(ls_Key & " IN (" & ls_Filter & ")")

            Return ls_SQL & ff_Where(ls_Where)
        End Function

        Private Function ff_EmployeeControlOn() As Boolean
            Return Not SkipEmployeeControl AndAlso CurrentUserLoggedIn <> "" AndAlso CurrentUserLoggedIn.ToUpper <> "SUPERVISOR"
        End Function

        ''' <summary>The user's saved list (quoted IDs joined by commas) when FiltersONOFF is set, else "".</summary>
        Private Function ff_UserFilter(ByVal pKeyName As String) As String
            Dim ls_List As String
            If Not FiltersONOFF Then Return ""
            ls_List = mdlGProc.gf_GetSettings(_Connection, pKeyName, "", True, UCase(CurrentUserLoggedIn))
            If ls_List.EndsWith(",") Then ls_List = ls_List.Substring(0, ls_List.Length - 1)
            Return ls_List
        End Function

        ''' <summary>Fields joined with " |. ", a missing value reading as "".</summary>
        Private Function ff_Join(ByVal ParamArray pFields() As String) As String
            Dim ls_Parts As New List(Of String)
            For Each ls_Field As String In pFields
                If _DatabaseType = BQWS_DataBaseType.MSAccess Then
                    ls_Parts.Add(ls_Field)
                ElseIf ls_Field.StartsWith("'") OrElse ls_Field.StartsWith("(") OrElse ls_Field.StartsWith("CONVERT") Then
                    ls_Parts.Add(ls_Field)
                Else
                    ls_Parts.Add("ISNULL(" & ls_Field & ",'')")
                End If
            Next
            ' Access's & treats Null as "".
            Return String.Join(If(_DatabaseType = BQWS_DataBaseType.MSAccess, " & ' |. ' & ", " + ' |. ' + "), ls_Parts)
        End Function

        Private Function ff_IIf(ByVal pCondition As String, ByVal pTrue As String, ByVal pFalse As String) As String
            If _DatabaseType = BQWS_DataBaseType.MSAccess Then
                Return "IIF(" & pCondition & "," & pTrue & "," & pFalse & ")"
            End If
            Return "(CASE WHEN " & pCondition & " THEN " & pTrue & " ELSE " & pFalse & " END)"
        End Function

        Private Function ff_Number(ByVal pField As String) As String
            If _DatabaseType = BQWS_DataBaseType.MSAccess Then
                Return "IIF(ISNULL(" & pField & "),'0'," & pField & ")"
            End If
            Return "CONVERT(VARCHAR(40),ISNULL(" & pField & ",0))"
        End Function

        Private Shared Function ff_Where(ByVal pConditions As List(Of String)) As String
            If pConditions.Count = 0 Then Return ""
            Return " WHERE " & String.Join(" AND ", pConditions)
        End Function

        Private Function ff_Fill(ByVal pSQL As String, ByVal pValues As List(Of Object)) As DataTable
            Dim lo_Command As New OleDbCommand(pSQL, _Connection)
            Dim lo_DataSet As New DataSet
            For Each lo_Value As Object In pValues
                lo_Command.Parameters.AddWithValue("?", lo_Value)
            Next
            Using lo_Adapter As New OleDbDataAdapter(lo_Command)
                lo_DataSet.EnforceConstraints = False
                If MaximumRecords > 0 Then
                    lo_Adapter.Fill(lo_DataSet, 0, MaximumRecords, "WS")
                Else
                    lo_Adapter.Fill(lo_DataSet, "WS")
                End If
            End Using
            Return lo_DataSet.Tables("WS")
        End Function

    End Class

End Namespace
