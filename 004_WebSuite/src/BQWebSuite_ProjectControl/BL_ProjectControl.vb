' Builds and runs the grid queries for assigning employees, activities and expenses to a project,
' and projects, activities and expenses to an employee. It then writes the user's checkbox choices
' back to the ProjectControl and EmployeeControl tables. A caller sets the inherited IDs, paging
' and filter settings plus ShowActive and ShowVendors, then calls FillGrid, which picks one of the
' private query builders by grid kind and runs its SQL on the connection held in session state.
' Each builder writes Access IIf syntax or CASE syntax, according to the database type given to
' the constructor, and leaves its text in the shared _SqlQuery field. On save, SaveProjectControl
' or SaveEmployeeControl reads the grid cells into arrays and passes them to a Save method, which
' deletes rows for unchecked items that already have a control row and then inserts one row per
' checked item.
Imports System
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.HttpServerUtility
Imports System.Web

Namespace BQWebSuite_ProjectControl
''' <summary>
''' Business layer over the project and employee control tables. Settings such as _ProjectID,
''' _EmployeeID, _CurrentPage, _PageSize, _GetAllRows, ControlStatus and the filter properties come
''' from the inherited Variables_ProjectControl and must be set before FillGrid or a save.
''' </summary>
Public Class BL_ProjectControl : Inherits Variables_ProjectControl

#Region "Declarations"

    ' Added for purpose of bl
    Private strItemToAdd() As String
    ''' <summary>
    ''' Scratch list of IDs to delete, shared by the six Save methods. Each one first sizes it to
    ''' the unchecked list, fills it with the unchecked IDs that already have a control row, then
    ''' trims it to that count, so no value carries over between saves.
    ''' </summary>
    Private strItemToRemove() As String
#End Region
    ''' <summary>
    ''' Read only by EmployeeQuery. False keeps employees whose IsSub is 0 or NULL, or whose
    ''' VendorType is not 0; True keeps IsSub values -1 and 0.
    ''' </summary>
    Private m_ShowVendors As Boolean = False
    ''' <summary>
    ''' When True, every query builder adds an active-only condition: Status 'Active' for employees,
    ''' ProjectStatus 'Active' for projects, IsInActive=0 for activities and expenses. When False, a
    ''' neutral (1=1) is added instead.
    ''' </summary>
    Private m_ShowActive As Boolean = False
    Private _obj_DL_ProjCtrl As DL_ProjectControl
    Private _obj_DL_EmpCtrl As DL_ProjectControl
    ''' <summary>
    ''' Stores the database type that every query builder checks to choose between Access IIf syntax
    ''' and CASE syntax. Each Save method also copies it onto its own data-layer object.
    ''' </summary>
    Public Sub New(ByVal DataBaseType As WebSuite.BQENUMS.BQWS_DataBaseType)
        MyBase.New()
        _DatabaseType = DataBaseType
        _obj_DL_ProjCtrl = New DL_ProjectControl
        _obj_DL_EmpCtrl = New DL_ProjectControl
    End Sub
    ''' <summary>
    ''' Write-only switch read when EmployeeQuery builds its vendor condition, so it must be set
    ''' before FillGrid for it to affect the employee grid.
    ''' </summary>
    Public WriteOnly Property ShowVendors() As Boolean
        Set(ByVal value As Boolean)
            m_ShowVendors = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only switch read by every query builder; it has effect only if set before FillGrid
    ''' builds the query.
    ''' </summary>
    Public WriteOnly Property ShowActive() As Boolean
        Set(ByVal value As Boolean)
            m_ShowActive = value
        End Set
    End Property
    ''' <summary>
    ''' Doubles each single quote so that a value can sit inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil and the literal reads 'O''Neil'. CStr runs first, so session items
    ''' and properties of any type can be passed in.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function
    ''' <summary>
    ''' Returns one page of rows for the requested grid kind. The chosen builder's SQL goes to
    ''' gf_GetDataTable together with the current page, page size, the session's MaximumRecords
    ''' value and the get-all flag. A kind not handled by these four branches leaves the result
    ''' Nothing.
    ''' </summary>
    Public Function FillGrid(ByVal Fg As WebSuite.BQENUMS.BQWS_FillGridAS) As DataTable
        Dim DtGrid As DataTable = Nothing

        Dim i As Short
        Dim j As Short

        If Fg = WebSuite.BQENUMS.BQWS_FillGridAS.Employee Then
            ' The shared connection is read from session state under "cnGlobal" on every call, so
            ' a session without it passes Nothing to the data-access call.
            Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
            ' The employee and project results are returned as the data call gives them, without
            ' the NULL clean-up applied to the activity and expense grids.
            DtGrid = mdlGDataAccess.gf_GetDataTable(cnn, EmployeeQuery(), _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        ElseIf Fg = WebSuite.BQENUMS.BQWS_FillGridAS.Project Then
            Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
            DtGrid = mdlGDataAccess.gf_GetDataTable(cnn, ProjectQuery(), _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        ElseIf Fg = WebSuite.BQENUMS.BQWS_FillGridAS.Activity Then
            Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
            DtGrid = mdlGDataAccess.gf_GetDataTable(cnn, ActivityQuery(), _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)

            Try
                ' In both query shapes for activities, column 4 of the result is ControlBillable.
                ' The loop replaces any NULL there with 0, so later readers of that column see a
                ' number.
                For i = 0 To DtGrid.Rows.Count - 1
                    If IsDBNull(DtGrid.Rows(i).Item(4)) Then
                        DtGrid.Rows(i).Item(4) = 0
                    End If
                Next
            Catch ex As Exception
                ' Any exception in the clean-up, including a Nothing table from the data call,
                ' goes to gp_ExceptionHandler, and the table is still returned as it stands.
                mdlGProc.gp_ExceptionHandler(ex, False, "")
            End Try
        ElseIf Fg = WebSuite.BQENUMS.BQWS_FillGridAS.Expense Then
            Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
            ' For expenses, column 4 is also ControlBillable, so the same NULL-to-0 pass follows.
            DtGrid = mdlGDataAccess.gf_GetDataTable(cnn, ExpenseQuery(), _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
            Try
                For j = 0 To DtGrid.Rows.Count - 1
                    If IsDBNull(DtGrid.Rows(j).Item(4)) Then
                        DtGrid.Rows(j).Item(4) = 0
                    End If
                Next
            Catch ex As Exception
                mdlGProc.gp_ExceptionHandler(ex, False, "")
            End Try
        End If
        Return DtGrid

    End Function
    ''' <summary>
    ''' Reads each row of the edited grid, splits it into checked and unchecked items, then saves
    ''' them for the project as employee, activity or expense assignments. Fixed cell positions are
    ''' expected: 0 holds the item ID text, 2 and 4 hold a checkbox at Controls(1) for assigned and
    ''' billable, 7 holds the classification text box, and 8 holds the stored control row ID.
    ''' Returns True once the chosen save returns without throwing.
    ''' </summary>
    Public Function SaveProjectControl(ByRef Grid As DataGrid, ByVal ControlType As WebSuite.BQENUMS.BQWS_ProjectControlType) As Boolean
        Dim Chk As CheckBox
        Dim CountAssToProject As Integer
        Dim DgItem As DataGridItem
        Dim CountUnAssToProject As Integer
        ' One slot block per grid row: (k,0,0) item ID, (k,0,1) billable flag, (k,1,0)
        ' classification, (k,1,1) stored row ID. Checked rows fill blocks from 0 upward, so with 5
        ' rows and 3 checked, blocks 3 and 4 stay Nothing.
        Dim SaveGridControl(Grid.Items.Count - 1, 1, 1) As String
        ' Sized for the case where every row is unchecked, and trimmed after the loop.
        Dim UnAssignedItems(Grid.Items.Count - 1) As String
        Dim Successful As Boolean
        For Each DgItem In Grid.Items
            Chk = DgItem.Cells(2).Controls(1)
            '========================================================
            If Chk.Checked = True Then
                ' The item ID comes from cell 0's text, the same value the Save methods later
                ' compare with ControlID.
                SaveGridControl(CountAssToProject, 0, 0) = DgItem.Cells(0).Text
                Chk = DgItem.Cells(4).Controls(1)
                ' CInt(True) is -1 and CInt(False) is 0, stored as the strings "-1" and "0". The
                ' SQL Server queries compare ProjectControl.Billable with that same '-1'.
                SaveGridControl(CountAssToProject, 0, 1) = CInt(Chk.Checked)
                ' Only the project side reads this classification box; SaveEmployeeControl skips
                ' cell 7.
                Dim TxtBoxClassification As TextBox = CType(DgItem.Cells(7).Controls(1), TextBox)
                SaveGridControl(CountAssToProject, 1, 0) = TxtBoxClassification.Text
                ' This cell's text can be "&nbsp;" when the row had no stored ID; the activity and
                ' expense project saves test for that text.
                SaveGridControl(CountAssToProject, 1, 1) = DgItem.Cells(8).Text
                CountAssToProject = CountAssToProject + 1
            ElseIf Chk.Checked = False Then

                ' For an unchecked row only the ID is kept, since deleting needs nothing else.
                UnAssignedItems(CountUnAssToProject) = DgItem.Cells(0).Text
                CountUnAssToProject = CountUnAssToProject + 1

            End If
        Next
        ' Keeps the same bounds, so unfilled trailing blocks stay Nothing and the Save methods
        ' skip them by their Nothing ControlID.
        ReDim Preserve SaveGridControl(Grid.Items.Count - 1, 1, 1)
        ' Trims to the unchecked count. With no unchecked rows this becomes a zero-length array,
        ' and the Save method then deletes nothing.
        ReDim Preserve UnAssignedItems(CountUnAssToProject - 1)

        ' A ControlType other than these three saves nothing, but the method still returns True.
        If ControlType = WebSuite.BQENUMS.BQWS_ProjectControlType.Employee Then
            SaveEmployeeIntoProjectControl(SaveGridControl, UnAssignedItems)
        ElseIf ControlType = WebSuite.BQENUMS.BQWS_ProjectControlType.Activity Then
            SaveActivitiesIntoProjectControl(SaveGridControl, UnAssignedItems)
        ElseIf ControlType = WebSuite.BQENUMS.BQWS_ProjectControlType.Expense Then
            SaveExpensesIntoProjectControl(SaveGridControl, UnAssignedItems)
        End If
        Successful = True
        Return Successful
    End Function
    ''' <summary>
    ''' Employee-side counterpart of SaveProjectControl with the same cell layout, except that cell
    ''' 7 is not read. The cell 8 row ID goes into slot (k,1,0), which is where the three employee
    ''' Save methods read it.
    ''' </summary>
    Public Function SaveEmployeeControl(ByRef Grid As DataGrid, ByVal ControlType As WebSuite.BQENUMS.BQWS_EmployeeControlType) As Boolean
        Dim Chk As CheckBox
        Dim CountAssToEmployee As Integer
        Dim DgItem As DataGridItem
        Dim CountUnAssToEmployee As Integer
        Dim SaveGridControl(Grid.Items.Count - 1, 1, 1) As String
        Dim UnAssignedItems(Grid.Items.Count - 1) As String
        Dim Successful As Boolean
        For Each DgItem In Grid.Items
            Chk = DgItem.Cells(2).Controls(1)
            '========================================================
            If Chk.Checked = True Then
                ' The item ID from cell 0, later matched against EmployeeControl.ControlID.
                SaveGridControl(CountAssToEmployee, 0, 0) = DgItem.Cells(0).Text
                Chk = DgItem.Cells(4).Controls(1)
                SaveGridControl(CountAssToEmployee, 0, 1) = CInt(Chk.Checked)
                ' Slot (k,1,1) stays Nothing on this side.
                SaveGridControl(CountAssToEmployee, 1, 0) = DgItem.Cells(8).Text
                CountAssToEmployee = CountAssToEmployee + 1
            ElseIf Chk.Checked = False Then

                ' Unchecked rows keep only their ID for the delete pass.
                UnAssignedItems(CountUnAssToEmployee) = DgItem.Cells(0).Text
                CountUnAssToEmployee = CountUnAssToEmployee + 1
            End If
        Next
        ReDim Preserve SaveGridControl(Grid.Items.Count - 1, 1, 1)
        ' Same trim as on the project side; zero unchecked rows gives an empty list and so no
        ' deletes.
        ReDim Preserve UnAssignedItems(CountUnAssToEmployee - 1)

        ' Dispatches by employee control type; any other value saves nothing.
        If ControlType = WebSuite.BQENUMS.BQWS_EmployeeControlType.Project Then
            SaveProjectIntoEmployeeControl(SaveGridControl, UnAssignedItems)
        ElseIf ControlType = WebSuite.BQENUMS.BQWS_EmployeeControlType.Activity Then
            SaveActivitiesIntoEmployeeControl(SaveGridControl, UnAssignedItems)
        ElseIf ControlType = WebSuite.BQENUMS.BQWS_EmployeeControlType.Expense Then
            SaveExpensesIntoEmployeeControl(SaveGridControl, UnAssignedItems)
        End If
        Return Successful
    End Function
    ''' <summary>
    ''' Builds the SQL for one project's employee grid. The assigned half comes from ProjectControl
    ''' right-joined to Employee; the unassigned half comes from Employee rows with no ControlType 1
    ''' row for the project. Both halves select the same eight columns in the same order, which lets
    ''' them be joined with UNION.
    ''' </summary>
    Private Function EmployeeQuery() As String
        Dim QueryAssigned As String = ""
        Dim QueryNotAssigned As String = ""
        Dim strHaving As String = ""

        ' The range filter takes precedence over the group filter when both are on, and a range
        ' needs both ends. For example, 'E100' and 'E199' give EmployeeID BETWEEN 'E100' AND
        ' 'E199', a text comparison that includes both ends. The group filter keeps IDs listed in
        ' EmployeeGroupDetail for the given group, and each fragment starts with AND so it can be
        ' appended last.
        If Me.FromToFilter = True And FromFilterText <> "" And ToFilterText <> "" Then
            strHaving = " AND  (Employee.EmployeeID BETWEEN '" & SqlText(Me.FromFilterText) & "' AND '" & SqlText(Me.ToFilterText) & "')"
        ElseIf Me.GroupFilter = True And GroupFilterText <> "" Then
            strHaving = " AND (Employee.EmployeeID IN (SELECT EmployeeGroupDetail.EmployeeID FROM EmployeeGroupDetail "
            strHaving += " WHERE EmployeeGroupDetail.EGID='" & SqlText(GroupFilterText) & "'))"
        End If
        ' Access branch: IIf with True/False literals.
        If _DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess Then
            ''Add if condition for Show active records check
            '''Add -1 in order to show checkbox selected for isAssigned
            QueryAssigned = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1,"
            ' IsAssigned is True only for a joined row of this project with ControlType 1. Access
            ' stores True as -1, matching the -1 that the CASE branch returns.
            QueryAssigned += " IIf(Employee.Status='Active',-1,0) AS IsActive, IIf((ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=1 ),True,False) AS IsAssigned,"
            ' A subquery per employee that returns the Classification stored on this project's
            ' control row for that employee.
            QueryAssigned += " (SELECT Classification From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND Employee.EmployeeID=ProjectControl.ControlID ) AS EClassification,"
            QueryAssigned += " ProjectControl.ProjectControlID AS EcPcID FROM ProjectControl RIGHT JOIN Employee ON ProjectControl.ControlID=Employee.EmployeeID "
            ' AND binds tighter than OR, so this reads as ProjectID equals the project OR
            ' (ProjectID IS NULL AND ControlType = 1).
            QueryAssigned += " WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' OR ProjectControl.ProjectID IS NULL AND ProjectControl.ControlType=1) "

            If m_ShowActive Then
                QueryAssigned += " AND (Employee.STATUS='Active') "
            ElseIf m_ShowActive = False Then
                ' (1=1) changes nothing; it keeps each optional fragment in the same AND-prefixed
                ' shape.
                QueryAssigned += " AND (1=1) "
            End If
            If m_ShowVendors = False Then
                ' The & 0 & only joins the digit 0 into the text, giving VendorType <>0.
                QueryAssigned += " AND ((Employee.IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & ")) "
            Else
                QueryAssigned += " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If
            QueryAssigned += strHaving

            QueryNotAssigned = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1,"
            ' Both IIf arms are False, so every unassigned row shows IsAssigned False.
            ' EClassification falls back to the employee's EmpTitle, and EcPcID is NULL because no
            ' control row exists.
            QueryNotAssigned += " IIf(Employee.Status='Active',-1,0) AS IsActive,IIf( Employee.Status='Active',false,False) AS IsAssigned,Employee.EmpTitle as EClassification, "
            QueryNotAssigned += " NULL as EcPcID FROM  Employee WHERE (Employee.EmployeeID  NOT IN (SELECT  ProjectControl.ControlID from ProjectControl WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=1 ))) "

            If m_ShowActive Then
                QueryNotAssigned += " AND (Employee.STATUS='Active') "
            ElseIf m_ShowActive = False Then
                QueryNotAssigned += " AND (1=1) "
            End If
            If m_ShowVendors = False Then
                QueryNotAssigned += " AND ((Employee.IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & ")) "
            Else
                QueryNotAssigned += " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If
            QueryNotAssigned += strHaving

            ' _ShowOnlyAssigned wins if both flags are set. With neither flag set, the two halves
            ' are joined, and UNION also drops rows that come out identical.
            If _ShowOnlyAssigned Then
                _SqlQuery = QueryAssigned

            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = QueryNotAssigned

            Else
                _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
            End If
        Else
            ' CASE branch for the other database type. It returns -1 and 0 in place of True and
            ' False, so both branches give the grid the same values.
            QueryAssigned = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1,"
            QueryAssigned += " (CASE WHEN (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=1 ) THEN -1 ELSE 0 END) AS IsAssigned,"
            QueryAssigned += " (CASE WHEN (Employee.Status='Active')THEN -1 ELSE 0 END) AS IsActive,"
            QueryAssigned += " (SELECT Classification From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND Employee.EmployeeID=ProjectControl.ControlID ) AS EClassification,"
            ' In this branch the control row ID is returned as nvarchar(50) text.
            QueryAssigned += " CONVERT(nvarchar(50),ProjectControl.ProjectControlID) AS EcPcID FROM ProjectControl"
            QueryAssigned += " RIGHT JOIN Employee ON ProjectControl.ControlID=Employee.EmployeeID WHERE  (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' OR ProjectControl.ProjectID IS NULL AND ProjectControl.ControlType=1) "

            If m_ShowActive Then
                QueryAssigned += " AND (Employee.STATUS='Active') "
            ElseIf m_ShowActive = False Then
                QueryAssigned += " AND (1=1) "
            End If
            If m_ShowVendors = False Then
                QueryAssigned += " AND ((Employee.IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & ")) "
            Else
                QueryAssigned += " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If
            QueryAssigned += strHaving

            QueryNotAssigned = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1,"
            QueryNotAssigned += " (CASE WHEN (Employee.Status='Active')THEN 0 ELSE 0 END) AS IsAssigned, (CASE WHEN (Employee.Status='Active')THEN -1 ELSE 0 END) AS IsActive,"
            QueryNotAssigned += " Employee.EmpTitle as EClassification , NULL as EcPcID  FROM  Employee"
            QueryNotAssigned += " WHERE (Employee.EmployeeID  NOT IN (SELECT  ProjectControl.ControlID from ProjectControl WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=1 )))  "

            If m_ShowActive Then
                QueryNotAssigned += " AND (Employee.STATUS='Active') "
            ElseIf m_ShowActive = False Then
                QueryNotAssigned += " AND (1=1) "
            End If
            If m_ShowVendors = False Then
                QueryNotAssigned += " AND ((Employee.IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & ")) "
            Else
                QueryNotAssigned += " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If
            QueryNotAssigned += strHaving

            If _ShowOnlyAssigned Then
                _SqlQuery = QueryAssigned

            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = QueryNotAssigned

            Else
                _SqlQuery = QueryAssigned & " UNION " & QueryNotAssigned
            End If
        End If

        Return _SqlQuery
    End Function
    ''' <summary>
    ''' Builds the activities grid SQL for either a project or an employee, chosen by ControlStatus.
    ''' Both halves use ControlType 2 and the same eight columns in the same order. If ControlStatus
    ''' is neither "Project" nor "Employee", no branch runs and the method returns whatever
    ''' _SqlQuery already held.
    ''' </summary>
    Private Function ActivityQuery() As String
        Dim QueryAssigned As String = ""
        Dim QueryNotAssigned As String = ""
        Dim strHaving As String = ""

        If Me.FromToFilter = True And FromFilterText <> "" And ToFilterText <> "" Then
            ' Same range-or-group rule as EmployeeQuery, here over ActivityID and
            ' ActivityGroupDetail.AGID.
            strHaving = " AND  (Activity.ActivityID BETWEEN '" & SqlText(Me.FromFilterText) & "' AND '" & SqlText(Me.ToFilterText) & "')"
        ElseIf Me.GroupFilter = True And GroupFilterText <> "" Then
            strHaving = " AND (Activity.ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM ActivityGroupDetail "
            strHaving += " WHERE ActivityGroupDetail.AGID='" & SqlText(GroupFilterText) & "'))"
        End If
        If _DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess Then
            If ControlStatus = "Project" Then

                QueryAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                ' IsAssigned and ControlBillable come from the joined control row; a Billable
                ' stored as True gives -1, and any other value gives 0.
                QueryAssigned += " IIf(ProjectControl.ProjectID='" & SqlText(_ProjectID) & "',True,False) AS IsAssigned, IIf(ProjectControl.Billable=True,-1,0) as ControlBillable,"
                QueryAssigned += " IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification,ProjectControl.ProjectControlID AS EcPcID "
                QueryAssigned += " FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID=Activity.ActivityID "
                ' This WHERE has no IS NULL alternative, so the assigned half holds only this
                ' project's activity rows; activities without such a row come from the unassigned
                ' half.
                QueryAssigned += " WHERE  (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=2) "

                If m_ShowActive Then
                    QueryAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving
                QueryNotAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                ' IsAssigned is False on both IIf arms, and ControlBillable is the text '0' for
                ' rows without a control row.
                QueryNotAssigned += " IIf( ACTIVITY.IsInActive=0,false,False) AS IsAssigned,'0'as ControlBillable,IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification , "
                QueryNotAssigned += " NULL as EcPcID  FROM  Activity where Activity.ActivityID  NOT IN (SELECT  ProjectControl.ControlID from ProjectControl "
                QueryNotAssigned += " WHERE ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=2 )"

                If m_ShowActive Then
                    QueryNotAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                ' Same choice of halves as in EmployeeQuery.
                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If


            ElseIf ControlStatus = "Employee" Then

                ' Employee variant: the same columns read from EmployeeControl, matched on
                ' _EmployeeID.
                QueryAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                QueryAssigned += " IIf(EmployeeCOntrol.EmployeeID='" & SqlText(_EmployeeID) & "',True,False) AS IsAssigned, IIf(EmployeeCOntrol.Billable=True,-1,0) as ControlBillable,"
                QueryAssigned += " IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID "
                QueryAssigned += " FROM EmployeeControl  RIGHT JOIN Activity ON EmployeeControl.ControlID=Activity.ActivityID "
                QueryAssigned += " WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2) "
                If m_ShowActive Then
                    QueryAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                QueryNotAssigned += " IIf( ACTIVITY.IsInActive=0,false,False) AS IsAssigned,'0'as ControlBillable, IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification, "
                QueryNotAssigned += " NULL as EcPcID  FROM  Activity where Activity.ActivityID  NOT IN "
                QueryNotAssigned += " (SELECT  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2 ) "
                If m_ShowActive Then
                    QueryNotAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If

            End If
        Else
            ' CASE branch for the other database type.
            If ControlStatus = "Project" Then

                QueryAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                QueryAssigned += " (CASE WHEN ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' THEN -1 ELSE 0 END) AS IsAssigned,"
                ' Billable is compared with the text '-1', the value SaveProjectControl stores for
                ' a checked billable box.
                QueryAssigned += " (CASE WHEN ProjectControl.Billable='-1' THEN -1 ELSE 0 END) AS ControlBillable,"
                QueryAssigned += " (CASE WHEN (ACTIVITY.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive,'' as EClassification,ProjectControl.ProjectControlID AS EcPcID "
                QueryAssigned += " FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID=Activity.ActivityID "
                ' This branch does have the OR IS NULL alternative, and AND binds tighter than OR
                ' as in EmployeeQuery.
                QueryAssigned += " WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' OR ProjectControl.ProjectID IS NULL AND ProjectControl.ControlType=2) "
                If m_ShowActive Then
                    QueryAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                QueryNotAssigned += " (CASE WHEN ACTIVITY.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable,(CASE WHEN (ACTIVITY.IsInActive=0) THEN -1 ELSE 0 END) AS IsActive,"
                QueryNotAssigned += " '' as EClassification , NULL as EcPcID  FROM  Activity where Activity.ActivityID  NOT IN "
                QueryNotAssigned += " (SELECT  ProjectControl.ControlID from ProjectControl WHERE ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=2 )"

                If m_ShowActive Then
                    QueryNotAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If

            ElseIf ControlStatus = "Employee" Then

                QueryAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                ' CASE branch for the employee side, still restricted to ControlType 2.
                QueryAssigned += " (CASE WHEN EmployeeCOntrol.EmployeeID='" & SqlText(_EmployeeID) & "'THEN -1 ELSE 0 END) AS IsAssigned,"
                QueryAssigned += " (CASE WHEN EmployeeCOntrol.Billable='-1' THEN -1 ELSE 0 END) as ControlBillable,(CASE WHEN (ACTIVITY.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ,"
                QueryAssigned += " '' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID  FROM EmployeeControl RIGHT JOIN Activity ON EmployeeControl.ControlID=Activity.ActivityID "
                QueryAssigned += " WHERE  (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2) "
                If m_ShowActive Then
                    QueryAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, "
                QueryNotAssigned += " (CASE WHEN ACTIVITY.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0'as ControlBillable,(CASE WHEN (ACTIVITY.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ,"
                QueryNotAssigned += " '' as EClassification, NULL as EcPcID   FROM  Activity where Activity.ActivityID  NOT IN "
                QueryNotAssigned += " (SELECT  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2 ) "
                If m_ShowActive Then
                    QueryNotAssigned += " AND (ACTIVITY.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If
            End If
        End If
        Return _SqlQuery
    End Function
    ''' <summary>
    ''' Expense counterpart of ActivityQuery, using Expense, ExpID, ExpenseGroupDetail.XGID and
    ''' ControlType 3. The same rule applies when ControlStatus matches neither branch: _SqlQuery is
    ''' returned unchanged.
    ''' </summary>
    Private Function ExpenseQuery() As String
        Dim QueryAssigned As String = ""
        Dim QueryNotAssigned As String = ""
        Dim strHaving As String = ""

        If Me.FromToFilter = True And FromFilterText <> "" And ToFilterText <> "" Then
            strHaving = " AND  (Expense.ExpID BETWEEN '" & SqlText(Me.FromFilterText) & "' AND '" & SqlText(Me.ToFilterText) & "')"
        ElseIf Me.GroupFilter = True And GroupFilterText <> "" Then
            strHaving = " AND (Expense.ExpID IN (SELECT ExpenseGroupDetail.ExpID FROM ExpenseGroupDetail "
            strHaving += " WHERE ExpenseGroupDetail.XGID='" & SqlText(GroupFilterText) & "'))"
        End If
        If _DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess Then
            If ControlStatus = "Project" Then

                QueryAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryAssigned += "IIf(ProjectControl.ProjectID='" & SqlText(_ProjectID) & "',True,False)  AS IsAssigned,IIf(ProjectControl.Billable=True,-1,0) as ControlBillable,"
                QueryAssigned += " IIf(Expense.IsInActive=0,-1,0) AS IsActive ,'' as EClassification,ProjectControl.ProjectControlID AS EcPcID "
                QueryAssigned += " FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID=Expense.ExpID "
                ' The assigned half is limited to this project's ControlType 3 rows, with no IS
                ' NULL alternative.
                QueryAssigned += " WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3) "
                If m_ShowActive Then
                    QueryAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                ' IsAssigned is forced False and EcPcID is NULL, since these expenses have no
                ' control row for the project.
                QueryNotAssigned += " IIf( Expense.IsInActive=0,false,False) AS IsAssigned,'0' as ControlBillable ,IIf(Expense.IsInActive=0,-1,0) AS IsActive ,"
                QueryNotAssigned += " '' as EClassification , NULL as EcPcID  FROM  Expense where Expense.ExpID  NOT IN "
                QueryNotAssigned += " (SELECT ProjectControl.ControlID FROM ProjectControl WHERE  ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3 ) "
                If m_ShowActive Then
                    QueryNotAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If

            ElseIf ControlStatus = "Employee" Then

                ' Employee variant, matched on _EmployeeID in EmployeeControl.
                QueryAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryAssigned += " IIf(EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "',True,False)  AS IsAssigned,IIf(EmployeeControl.Billable=True,-1,0) as ControlBillable,"
                QueryAssigned += " IIf(Expense.IsInActive=0,-1,0) AS IsActive,'' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID FROM EmployeeControl "
                QueryAssigned += " RIGHT JOIN Expense ON EmployeeControl.ControlID=Expense.ExpID WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3) "
                If m_ShowActive Then
                    QueryAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryNotAssigned += " IIf( Expense.IsInActive=0,false,False) AS IsAssigned, '0' as ControlBillable, IIf(Expense.IsInActive=0,-1,0) AS IsActive,"
                QueryNotAssigned += " '' as EClassification , NULL as EcPcID  FROM  Expense where Expense.ExpID  NOT IN "
                QueryNotAssigned += " (SELECT  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3 ) "
                If m_ShowActive Then
                    QueryNotAssigned += " AND (Expense.IsInActive=0)"
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If

            End If
        Else
            If ControlStatus = "Project" Then

                ' CASE branch; the assigned WHERE again has no IS NULL alternative.
                QueryAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryAssigned += " (CASE WHEN ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' THEN -1 ELSE 0 END)  AS IsAssigned,"
                QueryAssigned += " (CASE WHEN ProjectControl.Billable='-1' THEN -1 ELSE 0 END)  AS ControlBillable,"
                QueryAssigned += " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ,'' as EClassification,"
                QueryAssigned += " ProjectControl.ProjectControlID AS EcPcID FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID=Expense.ExpID "
                QueryAssigned += " WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3) "
                If m_ShowActive Then
                    QueryAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryNotAssigned += " (CASE WHEN Expense.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable,"
                QueryNotAssigned += " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ,'' as EClassification, NULL as EcPcID "
                QueryNotAssigned += " FROM  Expense where Expense.ExpID  NOT IN (SELECT  ProjectControl.ControlID FROM ProjectControl "
                QueryNotAssigned += " WHERE  ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3 ) "
                If m_ShowActive Then
                    QueryNotAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If

            ElseIf ControlStatus = "Employee" Then

                QueryAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryAssigned += " (CASE WHEN EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' THEN -1 ELSE 0 END)  AS IsAssigned,"
                ' THEN - 1 is unary minus, which still gives -1.
                QueryAssigned += " (CASE WHEN EmployeeControl.Billable='-1' THEN - 1 ELSE 0 END)  AS ControlBillable,"
                QueryAssigned += " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive,"
                QueryAssigned += " '' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID "
                QueryAssigned += " FROM EmployeeControl RIGHT JOIN Expense ON EmployeeControl.ControlID=Expense.ExpID "
                QueryAssigned += " WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3) "
                If m_ShowActive Then
                    QueryAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryAssigned += " AND (1=1) "
                End If
                QueryAssigned += strHaving

                QueryNotAssigned = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, "
                QueryNotAssigned += " (CASE WHEN Expense.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable,"
                QueryNotAssigned += " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive,'' as EClassification , NULL as EcPcID "
                QueryNotAssigned += " FROM  Expense WHERE Expense.ExpID  NOT IN (SELECT  EmployeeControl.ControlID FROM EmployeeControl "
                QueryNotAssigned += " WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3 ) "
                If m_ShowActive Then
                    QueryNotAssigned += " AND (Expense.IsInActive=0) "
                ElseIf m_ShowActive = False Then
                    QueryNotAssigned += " AND (1=1) "
                End If
                QueryNotAssigned += strHaving

                If _ShowOnlyAssigned Then
                    _SqlQuery = QueryAssigned

                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = QueryNotAssigned

                Else
                    _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned
                End If

            End If
        End If

        Return _SqlQuery
    End Function
    ''' <summary>
    ''' Applies the grid's employee choices for one project. It reads the project's existing
    ''' ControlType 1 rows, collects the unchecked employee IDs found among them, and deletes those
    ''' through DeletePCItem. It then calls InsertPCItem for each checked employee with its
    ''' classification. Exceptions from the data calls are not caught here and reach the caller.
    ''' </summary>
    Private Sub SaveEmployeeIntoProjectControl(ByVal AssignedEmp(,,) As String, ByVal UnAssignedEmp() As String)

        Dim dr As DataRow
        Dim CountForRemove As Integer
        Dim i As Integer
        Dim obj_DL_ProjectControl As DL_ProjectControl
        Dim dt As New DataTable

        ' Sized so that every unchecked ID could match; trimmed after the scan.
        ReDim strItemToRemove(UnAssignedEmp.Length - 1)
        '=========================================================================
        Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
        ' Read with the same paging inputs as the grid, so the set of existing rows compared below
        ' depends on _CurrentPage, _PageSize and _GetAllRows.
        dt = mdlGDataAccess.gf_GetDataTable(cnn, "SELECT * FROM ProjectControl WHERE (ControlType=1 AND ProjectID='" & SqlText(_ProjectID) & "')", _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        For Each dr In dt.Rows
            For i = 0 To UnAssignedEmp.Length - 1
                ' Exit For stops at the first hit, so each matching existing row adds its ID once.
                ' Example: existing rows E1 and E2 with unchecked E2 and E3 give a remove list of
                ' E2 only, because E3 has no row to delete.
                If UnAssignedEmp(i) = dr("ControlID") Then
                    strItemToRemove(CountForRemove) = UnAssignedEmp(i)
                    CountForRemove = CountForRemove + 1
                    Exit For
                End If
            Next i
        Next dr

        '=========================================================================
        ReDim Preserve strItemToRemove(CountForRemove - 1)

        ' A fresh data-layer object per save, carrying the project, database type and control type
        ' that the delete and insert calls use.
        obj_DL_ProjectControl = New DL_ProjectControl
        obj_DL_ProjectControl.DatabaseType = Me._DatabaseType
        obj_DL_ProjectControl.ProjectID = _ProjectID
        obj_DL_ProjectControl.ControlType = WebSuite.BQENUMS.BQWS_ProjectControlType.Employee
        ' The condition reduces to a length of exactly 1, which deletes that single ID. A longer
        ' list is deleted one ID at a time in the loop, and an empty list deletes nothing.
        If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
            obj_DL_ProjectControl.ControlID = strItemToRemove(0)
            obj_DL_ProjectControl.DeletePCItem()
        ElseIf strItemToRemove.Length <> 0 Then
            For i = 0 To strItemToRemove.Length - 1
                ' Each removed ID is also appended to _SqlQuery as a quoted, comma-terminated
                ' item.
                _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                obj_DL_ProjectControl.ControlID = strItemToRemove(i)
                obj_DL_ProjectControl.DeletePCItem()
            Next i
        End If

        'Now Insert Record into the database. Loop through the dataset
        For i = 0 To AssignedEmp.Length / 4 - 1
            ' The loop runs Length / 4 times because each grid row owns 2 x 2 slots: 5 rows give
            ' 20 / 4 = 5 passes, i from 0 to 4.
            obj_DL_ProjectControl.ControlID = AssignedEmp(i, 0, 0)
            ' Slot (i,1,0) holds the classification text read from grid cell 7.
            obj_DL_ProjectControl.EClassification = AssignedEmp(i, 1, 0)
            ' Blocks past the checked count hold Nothing and are skipped, so only checked
            ' employees are inserted.
            If obj_DL_ProjectControl.ControlID IsNot Nothing Then
                ' The employee save passes an empty string as the ID argument, while the activity
                ' and expense project saves pass the stored or looked-up row ID.
                obj_DL_ProjectControl.InsertPCItem("")
            End If
        Next
        ' Releases the local reference before the method ends.
        If Not obj_DL_ProjectControl Is Nothing Then
            obj_DL_ProjectControl = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Employee-side mirror for projects. It reads the employee's ControlType 1 rows in
    ''' EmployeeControl, deletes unchecked projects that have one through DeleteECItem, and calls
    ''' InsertECItem for each checked project. Errors are not caught here.
    ''' </summary>
    Private Sub SaveProjectIntoEmployeeControl(ByVal AssignedEmp(,,) As String, ByVal UnAssignedEmp() As String)
        Dim dr As DataRow
        Dim CountForRemove As Integer
        Dim i As Integer
        Dim obj_DL_ProjectControl As DL_ProjectControl
        Dim dt As New DataTable

        ReDim strItemToRemove(UnAssignedEmp.Length - 1)
        '=========================================================================
        Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
        dt = mdlGDataAccess.gf_GetDataTable(cnn, "SELECT * FROM EmployeeControl WHERE (ControlType=1 AND EmployeeID='" & SqlText(_EmployeeID) & "')", _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        For Each dr In dt.Rows
            For i = 0 To UnAssignedEmp.Length - 1
                ' Same first-hit scan as the project-side employee save, run against this
                ' employee's project rows.
                If UnAssignedEmp(i) = dr("ControlID") Then
                    strItemToRemove(CountForRemove) = UnAssignedEmp(i)
                    CountForRemove = CountForRemove + 1
                    Exit For
                End If
            Next i
        Next dr

        '=========================================================================
        ReDim Preserve strItemToRemove(CountForRemove - 1)

        obj_DL_ProjectControl = New DL_ProjectControl
        obj_DL_ProjectControl.DatabaseType = Me._DatabaseType
        obj_DL_ProjectControl.EmployeeID = _EmployeeID
        ' EControlType, not ControlType, carries the type for the EmployeeControl calls.
        obj_DL_ProjectControl.EControlType = WebSuite.BQENUMS.BQWS_EmployeeControlType.Project
        If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
            obj_DL_ProjectControl.ControlID = strItemToRemove(0)
            obj_DL_ProjectControl.DeleteECItem()
        ElseIf strItemToRemove.Length <> 0 Then
            For i = 0 To strItemToRemove.Length - 1
                _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                obj_DL_ProjectControl.ControlID = strItemToRemove(i)
                obj_DL_ProjectControl.DeleteECItem()
            Next i
        End If

        'Now Insert Record into the database. Loop through the dataset
        For i = 0 To AssignedEmp.Length / 4 - 1
            obj_DL_ProjectControl.ControlID = AssignedEmp(i, 0, 0)
            ' Slot (i,1,0) holds the cell 8 row ID stored by SaveEmployeeControl, passed on as the
            ' argument of InsertECItem.
            obj_DL_ProjectControl.EmployeeControlID = AssignedEmp(i, 1, 0)
            If obj_DL_ProjectControl.ControlID IsNot Nothing Then
                obj_DL_ProjectControl.InsertECItem(obj_DL_ProjectControl.EmployeeControlID)
            End If
        Next
        If Not obj_DL_ProjectControl Is Nothing Then
            obj_DL_ProjectControl = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Applies activity choices for one project against its ControlType 2 rows. Unlike the other
    ''' saves, the scan, deletes and inserts run inside a Try. A failure goes to
    ''' gp_ExceptionHandler, and the steps after it are skipped.
    ''' </summary>
    Private Sub SaveActivitiesIntoProjectControl(ByVal AssignedActivities(,,) As String, ByVal UnAssignedActivities() As String)
        Dim dr As DataRow
        Dim CountForRemove As Integer
        Dim i As Integer
        Dim dt As New DataTable

        ' Sized before the Try; the trim inside the Try shrinks it to the matches found.
        ReDim strItemToRemove(UnAssignedActivities.Length - 1)
        '=========================================================================
        Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
        ' The project's existing ControlType 2 rows, read with the grid's paging inputs.
        dt = mdlGDataAccess.gf_GetDataTable(cnn, "SELECT * FROM ProjectControl WHERE (ControlType=2 AND ProjectID='" & SqlText(_ProjectID) & "')", _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        Try
            For Each dr In dt.Rows
                For i = 0 To UnAssignedActivities.Length - 1
                    If UnAssignedActivities(i) = dr("ControlID") Then
                        strItemToRemove(CountForRemove) = UnAssignedActivities(i)
                        CountForRemove = CountForRemove + 1
                        Exit For
                    End If
                Next i
            Next dr

            '=========================================================================
            ReDim Preserve strItemToRemove(CountForRemove - 1)

            Dim obj_DL_ProjectControl As DL_ProjectControl
            obj_DL_ProjectControl = New DL_ProjectControl
            obj_DL_ProjectControl.DatabaseType = Me._DatabaseType
            obj_DL_ProjectControl.ProjectID = _ProjectID
            ' The activity control type is carried to both DeletePCItem and InsertPCItem.
            obj_DL_ProjectControl.ControlType = WebSuite.BQENUMS.BQWS_ProjectControlType.Activity
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                obj_DL_ProjectControl.ControlID = strItemToRemove(0)
                obj_DL_ProjectControl.DeletePCItem()
            ElseIf strItemToRemove.Length <> 0 Then
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                    obj_DL_ProjectControl.ControlID = strItemToRemove(i)
                    obj_DL_ProjectControl.DeletePCItem()
                Next i
            End If

            'Now Insert Record into the database. Loop through the dataset
            For i = 0 To AssignedActivities.Length / 4 - 1
                obj_DL_ProjectControl.ControlID = AssignedActivities(i, 0, 0)
                ' The "-1" or "0" billable text taken from the grid's cell 4 checkbox.
                obj_DL_ProjectControl.Billable = AssignedActivities(i, 0, 1)
                ' Slot (i,1,1) holds the cell 8 text stored by SaveProjectControl.
                obj_DL_ProjectControl.ProjectControlID = AssignedActivities(i, 1, 1)
                ' A DataGrid cell bound to an empty or NULL value shows "&nbsp;" as its Text, so
                ' both values mean the grid carried no stored row ID. In that case
                ' gf_IsControlExistsInPC is called with the control, project and type. A non-empty
                ' answer becomes the ProjectControlID passed to InsertPCItem; an empty one leaves
                ' the ID blank.
                If obj_DL_ProjectControl.ProjectControlID = "" Or obj_DL_ProjectControl.ProjectControlID = "&nbsp;" Then
                    Dim strSqlQuery As String = mdlGProc.gf_IsControlExistsInPC(obj_DL_ProjectControl.ControlID, obj_DL_ProjectControl.ProjectID, WebSuite.BQENUMS.BQWS_ProjectControlType.Activity)
                    If strSqlQuery <> "" Then
                        obj_DL_ProjectControl.ProjectControlID = strSqlQuery
                    End If
                End If
                If obj_DL_ProjectControl.ControlID IsNot Nothing Then
                    obj_DL_ProjectControl.InsertPCItem(obj_DL_ProjectControl.ProjectControlID)
                End If
            Next
            If Not obj_DL_ProjectControl Is Nothing Then
                obj_DL_ProjectControl = Nothing
            End If
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Activity choices for one employee, against EmployeeControl rows with ControlType 2. There is
    ''' no Try here, so data errors reach the caller.
    ''' </summary>
    Private Sub SaveActivitiesIntoEmployeeControl(ByVal AssignedActivities(,,) As String, ByVal UnAssignedActivities() As String)
        Dim dr As DataRow
        Dim CountForRemove As Integer
        Dim i As Integer
        Dim obj_DL_ProjectControl As DL_ProjectControl
        Dim dt As New DataTable

        ReDim strItemToRemove(UnAssignedActivities.Length - 1)
        '=========================================================================
        Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
        ' The employee's existing activity rows, read with the grid's paging inputs.
        dt = mdlGDataAccess.gf_GetDataTable(cnn, "SELECT * FROM EmployeeControl WHERE (ControlType=2 AND EmployeeID='" & SqlText(_EmployeeID) & "')", _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        For Each dr In dt.Rows
            For i = 0 To UnAssignedActivities.Length - 1
                If UnAssignedActivities(i) = dr("ControlID") Then
                    strItemToRemove(CountForRemove) = UnAssignedActivities(i)
                    CountForRemove = CountForRemove + 1
                    Exit For
                End If
            Next i
        Next dr

        '=========================================================================
        ReDim Preserve strItemToRemove(CountForRemove - 1)

        obj_DL_ProjectControl = New DL_ProjectControl
        obj_DL_ProjectControl.DatabaseType = Me._DatabaseType
        obj_DL_ProjectControl.EmployeeID = _EmployeeID
        ' Activity type for the EmployeeControl delete and insert calls.
        obj_DL_ProjectControl.EControlType = WebSuite.BQENUMS.BQWS_EmployeeControlType.Activity
        If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
            obj_DL_ProjectControl.ControlID = strItemToRemove(0)
            obj_DL_ProjectControl.DeleteECItem()
        ElseIf strItemToRemove.Length <> 0 Then
            For i = 0 To strItemToRemove.Length - 1
                _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                obj_DL_ProjectControl.ControlID = strItemToRemove(i)
                obj_DL_ProjectControl.DeleteECItem()
            Next i
        End If

        'Now Insert Record into the database. Loop through the dataset
        For i = 0 To AssignedActivities.Length / 4 - 1
            obj_DL_ProjectControl.ControlID = AssignedActivities(i, 0, 0)
            ' Billable flag "-1" or "0" from the grid's cell 4 checkbox.
            obj_DL_ProjectControl.Billable = AssignedActivities(i, 0, 1)
            ' Slot (i,1,0) is the cell 8 row ID, passed to InsertECItem without the &nbsp; check
            ' used on the project side.
            obj_DL_ProjectControl.EmployeeControlID = AssignedActivities(i, 1, 0)
            If obj_DL_ProjectControl.ControlID IsNot Nothing Then
                obj_DL_ProjectControl.InsertECItem(obj_DL_ProjectControl.EmployeeControlID)
            End If
        Next
        If Not obj_DL_ProjectControl Is Nothing Then
            obj_DL_ProjectControl = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Expense choices for one project against its ControlType 3 rows. It follows the same
    ''' delete-then-insert order as the other saves, with no Try around it.
    ''' </summary>
    Private Sub SaveExpensesIntoProjectControl(ByVal AssignedExp(,,) As String, ByVal UnAssignedExp() As String)
        Dim dr As DataRow
        Dim CountForRemove As Integer
        Dim i As Integer
        Dim obj_DL_ProjectControl As DL_ProjectControl
        Dim dt As New DataTable

        ReDim strItemToRemove(UnAssignedExp.Length - 1)
        '=========================================================================
        Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
        ' The project's existing expense rows, read with the grid's paging inputs.
        dt = mdlGDataAccess.gf_GetDataTable(cnn, "SELECT * FROM ProjectControl WHERE (ControlType=3 AND ProjectID='" & SqlText(_ProjectID) & "')", _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        For Each dr In dt.Rows
            For i = 0 To UnAssignedExp.Length - 1
                If UnAssignedExp(i) = dr("ControlID") Then
                    strItemToRemove(CountForRemove) = UnAssignedExp(i)
                    CountForRemove = CountForRemove + 1
                    Exit For
                End If
            Next i
        Next dr

        '=========================================================================
        ReDim Preserve strItemToRemove(CountForRemove - 1)

        obj_DL_ProjectControl = New DL_ProjectControl
        obj_DL_ProjectControl.DatabaseType = Me._DatabaseType
        obj_DL_ProjectControl.ProjectID = _ProjectID
        ' Expense type for DeletePCItem and InsertPCItem.
        obj_DL_ProjectControl.ControlType = WebSuite.BQENUMS.BQWS_ProjectControlType.Expense

        ' Exactly one ID takes the single delete; a longer list is deleted in the loop, here
        ' without adding anything to _SqlQuery.
        If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
            obj_DL_ProjectControl.ControlID = strItemToRemove(0)
            obj_DL_ProjectControl.DeletePCItem()
        ElseIf strItemToRemove.Length <> 0 Then
            For i = 0 To strItemToRemove.Length - 1
                obj_DL_ProjectControl.ControlID = strItemToRemove(i)
                obj_DL_ProjectControl.DeletePCItem()
            Next i
        End If

        'Now Insert Record into the database. Loop through the dataset
        For i = 0 To CInt(AssignedExp.Length / 4) - 1
            ' CInt rounds the quotient, which is always whole because the length is rows times 4;
            ' 3 rows give CInt(12 / 4) - 1 = 2.
            obj_DL_ProjectControl.ControlID = AssignedExp(i, 0, 0)
            obj_DL_ProjectControl.Billable = AssignedExp(i, 0, 1)
            obj_DL_ProjectControl.ProjectControlID = AssignedExp(i, 1, 1)
            ' Same empty-or-&nbsp; fallback as the activity save, looked up with the Expense
            ' control type.
            If obj_DL_ProjectControl.ProjectControlID = "" Or obj_DL_ProjectControl.ProjectControlID = "&nbsp;" Then
                Dim strSqlquery As String = mdlGProc.gf_IsControlExistsInPC(obj_DL_ProjectControl.ControlID, obj_DL_ProjectControl.ProjectID, WebSuite.BQENUMS.BQWS_ProjectControlType.Expense)
                If strSqlquery <> "" Then
                    obj_DL_ProjectControl.ProjectControlID = strSqlquery
                End If
            End If
            If obj_DL_ProjectControl.ControlID IsNot Nothing Then
                ' The resolved or original ProjectControlID is passed as InsertPCItem's argument.
                obj_DL_ProjectControl.InsertPCItem(obj_DL_ProjectControl.ProjectControlID)
            End If
        Next
        If Not obj_DL_ProjectControl Is Nothing Then
            obj_DL_ProjectControl = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Expense choices for one employee against EmployeeControl ControlType 3 rows, with no Try.
    ''' </summary>
    Private Sub SaveExpensesIntoEmployeeControl(ByVal AssignedExp(,,) As String, ByVal UnAssignedExp() As String)
        Dim dr As DataRow
        Dim CountForRemove As Integer
        Dim i As Integer
        Dim obj_DL_ProjectControl As DL_ProjectControl
        Dim dt As New DataTable

        ReDim strItemToRemove(UnAssignedExp.Length - 1)
        '=========================================================================
        Dim cnn As OleDbConnection = HttpContext.Current.Session.Item("cnGlobal")
        ' The employee's existing expense rows, read with the grid's paging inputs.
        dt = mdlGDataAccess.gf_GetDataTable(cnn, "SELECT * FROM EmployeeControl WHERE (ControlType=3 AND EmployeeID='" & SqlText(_EmployeeID) & "')", _CurrentPage, _PageSize, HttpContext.Current.Session.Item("MaximumRecords"), _GetAllRows)
        For Each dr In dt.Rows
            For i = 0 To UnAssignedExp.Length - 1
                If UnAssignedExp(i) = dr("ControlID") Then
                    strItemToRemove(CountForRemove) = UnAssignedExp(i)
                    CountForRemove = CountForRemove + 1
                    Exit For
                End If
            Next i
        Next dr

        '=========================================================================

        ReDim Preserve strItemToRemove(CountForRemove - 1)

        obj_DL_ProjectControl = New DL_ProjectControl
        obj_DL_ProjectControl.DatabaseType = Me._DatabaseType
        obj_DL_ProjectControl.EmployeeID = _EmployeeID
        ' Expense type for DeleteECItem and InsertECItem.
        obj_DL_ProjectControl.EControlType = WebSuite.BQENUMS.BQWS_EmployeeControlType.Expense

        If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
            obj_DL_ProjectControl.ControlID = strItemToRemove(0)
            obj_DL_ProjectControl.DeleteECItem()
        ElseIf strItemToRemove.Length <> 0 Then
            For i = 0 To strItemToRemove.Length - 1

                obj_DL_ProjectControl.ControlID = strItemToRemove(i)
                obj_DL_ProjectControl.DeleteECItem()
            Next i
        End If

        'Now Insert Record into the database. Loop through the dataset
        For i = 0 To (AssignedExp.Length / 4) - 1
            ' The bound (Length / 4) - 1 is the grid row count minus one, the same count the other
            ' saves use.
            obj_DL_ProjectControl.ControlID = AssignedExp(i, 0, 0)
            obj_DL_ProjectControl.Billable = AssignedExp(i, 0, 1)
            ' Slot (i,1,0) is the cell 8 row ID, passed to InsertECItem.
            obj_DL_ProjectControl.EmployeeControlID = AssignedExp(i, 1, 0)
            If obj_DL_ProjectControl.ControlID IsNot Nothing Then
                obj_DL_ProjectControl.InsertECItem(obj_DL_ProjectControl.EmployeeControlID)
            End If
        Next
        If Not obj_DL_ProjectControl Is Nothing Then
            obj_DL_ProjectControl = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Builds one employee's projects grid SQL. The assigned half right-joins EmployeeControl to
    ''' Project on ControlType 1, the unassigned half takes projects with no such row, and both
    ''' share eight columns in one order. Unlike the other builders, every result here ends with an
    ''' ORDER BY.
    ''' </summary>
    Private Function ProjectQuery() As String
        Dim QueryAssigned As String = ""
        Dim QueryNotAssigned As String = ""
        Dim strHaving As String = ""

        If Me.FromToFilter = True And FromFilterText <> "" And ToFilterText <> "" Then
            ' Range-or-group filter over ProjectID and ProjectGroupDetail.PGID; the range takes
            ' precedence when both filters are on.
            strHaving = " AND  (Project.ProjectID BETWEEN '" & SqlText(Me.FromFilterText) & "' AND '" & SqlText(Me.ToFilterText) & "')"
        ElseIf Me.GroupFilter = True And GroupFilterText <> "" Then
            strHaving = " AND (Project.ProjectID IN (SELECT ProjectGroupDetail.ProjectID FROM ProjectGroupDetail "
            strHaving += " WHERE ProjectGroupDetail.PGID='" & SqlText(GroupFilterText) & "'))"
        End If
        If _DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess Then
            ''Added IIf Condition for Checkbox where checkbox should be checked if it is assigned 
            QueryAssigned = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,"
            QueryAssigned += " IIf(Project.ProjectStatus='Active',-1,0) AS IsActive,'' as EClassification ,"
            ' IsAssigned is True only for this employee's ControlType 1 row.
            QueryAssigned += " IIf((EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1 ),True,False) AS IsAssigned,"
            QueryAssigned += " EmployeeControl.EmployeeControlID AS EcPcID FROM  EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID "
            ' AND binds tighter than OR here too: EmployeeID matches OR (EmployeeID IS NULL AND
            ' ControlType = 1).
            QueryAssigned += " WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' OR EmployeeControl.EmployeeID IS NULL AND EmployeeControl.ControlType=1) "
            If m_ShowActive Then
                QueryAssigned += " AND (Project.ProjectStatus='Active') "
            ElseIf m_ShowActive = False Then
                QueryAssigned += " AND (1=1) "
            End If
            '' code for project
            If _ViewAllProjects = 0 Then
                ' When _ViewAllProjects is 0, only projects whose Project.EmployeeID equals the
                ' session's gs_UserID are listed. The same condition is added to both halves, so
                ' the union is limited in the same way.
                QueryAssigned += " AND (Project.EmployeeID ='" & SqlText(HttpContext.Current.Session.Item("gs_UserID")) & "')"
            End If
            QueryAssigned += strHaving
            QueryNotAssigned = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,"
            QueryNotAssigned += " IIf(Project.ProjectStatus='Active',-1,0)AS IsActive,'' as EClassification ,"
            ' IsAssigned is forced False and EcPcID is NULL for projects with no control row for
            ' this employee.
            QueryNotAssigned += " IIf(Project.ProjectStatus='Active',false,False) AS IsAssigned, NULL AS EcPcID FROM Project WHERE (Project.ProjectID NOT IN "
            QueryNotAssigned += " (SELECT  EmployeeControl.ControlID FROM EmployeeControl WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'AND EmployeeControl.ControlType=1 ))) "

            If m_ShowActive Then
                QueryNotAssigned += " AND (Project.ProjectStatus='Active') "
            ElseIf m_ShowActive = False Then
                QueryNotAssigned += " AND (1=1) "
            End If
            '' code for project
            If _ViewAllProjects = 0 Then
                QueryNotAssigned += " AND (Project.EmployeeID ='" & SqlText(HttpContext.Current.Session.Item("gs_UserID")) & "')"
            End If

            QueryNotAssigned += strHaving

            If _ShowOnlyAssigned Then
                ' A single half can be ordered by its table column.
                _SqlQuery = QueryAssigned & " ORDER BY Project.ProjectID ASC "
            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = QueryNotAssigned & " ORDER BY Project.ProjectID ASC "
            Else
                ' After a UNION, the ORDER BY names the output alias ITEMID, which both halves
                ' share.
                _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned & " ORDER BY ITEMID ASC "
            End If
        Else
            ''Added CASE Condition for Checkbox where checkbox should be checked if it is assigned 
            QueryAssigned = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,"
            ' THEN - 1 is unary minus giving -1, matching Access True.
            QueryAssigned += " (CASE WHEN (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1 ) THEN - 1 ELSE 0 END) AS IsAssigned,"
            QueryAssigned += " (CASE WHEN (Project.ProjectStatus='Active')THEN -1 ELSE 0 END) AS IsActive ,'' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID "
            QueryAssigned += " FROM  EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID WHERE  "
            ' This branch's assigned WHERE has no IS NULL alternative, so it holds only this
            ' employee's project rows.
            QueryAssigned += " (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=1) "

            If m_ShowActive Then
                QueryAssigned += " AND (Project.ProjectStatus='Active') "
            ElseIf m_ShowActive = False Then
                QueryAssigned += " AND (1=1) "
            End If
            ' code for project 
            If _ViewAllProjects = 0 Then
                QueryAssigned += " AND (Project.EmployeeID ='" & SqlText(HttpContext.Current.Session.Item("gs_UserID")) & "')"
            End If
            QueryAssigned += strHaving

            QueryNotAssigned = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1, "
            QueryNotAssigned += " (CASE WHEN (Project.ProjectStatus='Active')THEN 0 ELSE 0 END) AS IsAssigned, "
            QueryNotAssigned += " (CASE WHEN (Project.ProjectStatus='Active')THEN -1 ELSE 0 END) AS IsActive,'' as EClassification, "
            QueryNotAssigned += " NULL AS EcPcID  FROM Project WHERE(Project.ProjectID NOT IN (SELECT  EmployeeControl.ControlID FROM EmployeeControl "
            QueryNotAssigned += " WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'AND EmployeeControl.ControlType=1 ))) "

            If m_ShowActive Then
                QueryNotAssigned += " AND (Project.ProjectStatus='Active' ) "
            ElseIf m_ShowActive = False Then
                QueryNotAssigned += " AND (1=1 ) "
            End If
            '' code for Project
            If _ViewAllProjects = 0 Then
                QueryNotAssigned += " AND (Project.EmployeeID ='" & SqlText(HttpContext.Current.Session.Item("gs_UserID")) & "')"
            End If
            QueryNotAssigned += strHaving

            If _ShowOnlyAssigned Then
                _SqlQuery = QueryAssigned & " ORDER BY Project.ProjectID ASC "

            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = QueryNotAssigned & " ORDER BY Project.ProjectID ASC "

            Else
                ' Same UNION ordering by the shared ITEMID alias as in the Access branch.
                _SqlQuery = QueryAssigned & "UNION " & QueryNotAssigned & " ORDER BY ITEMID ASC "
            End If
        End If
        ' Returns the text, which also stays in _SqlQuery.
        Return _SqlQuery
    End Function
End Class
End Namespace
