' Copies a project's budget into its project control list. It reads the budget recorded on the
' project, finds the active employees, activities and expenses that budget references (directly or
' through group detail tables), and inserts one control item for each through the inherited
' InsertPCItem. Every query runs on the OleDbConnection kept in the web session under "cnGlobal",
' so a current HTTP request is required. Each public Assign method calls IsBudgetAssigned first,
' which stores the budget ID in m_BudgetID, then IsBudgetIDExisting and one Get method, which read
' that field; this order matters because m_BudgetID is shared state. A private routine also writes
' budgeted hours and units per employee into EmployeeProjectData.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb

Namespace BQWebSuite_ProjectControl

    ''' <summary>
    ''' Relies on the inherited fields _ProjectID, _ControlType, _ControlID, _EClassification and
    ''' _Billable as the inputs of InsertPCItem; each Assign method fills them for one row before
    ''' each insert.
    ''' </summary>
    Public Class ProjectControl_FromBudget
        Inherits DL_ProjectControl

#Region "Private members"
        ''' <summary>
        ''' Budget ID read from the project by IsBudgetAssigned; it is empty until that runs and
        ''' keeps the last value read between calls.
        ''' </summary>
        Private m_BudgetID As String = String.Empty
        ''' <summary>
        ''' Scratch SQL text shared by all private query methods; each one overwrites it, and the
        ''' Get methods clear it on exit.
        ''' </summary>
        Private m_Query As String = String.Empty
        ''' <summary>
        ''' Row count from a Count query, used to size the result array before the matching SELECT
        ''' fills it; each Get method resets it to 0 when it finishes.
        ''' </summary>
        Private m_RecordCount As Integer = 0
#End Region


#Region "Public members"
        Public Sub New(ByVal ConnectionString As String)
            MyBase.New()
            'Can be used later to set a connection string for the class to work with
        End Sub

        ''' <summary>
        ''' Sets the inherited DatabaseType; queries still go through the session connection, not a
        ''' connection string.
        ''' </summary>
        Public Sub New(ByVal ConnectionString As String, ByVal DatabaseType As BQENUMS.BQWS_DataBaseType)
            MyBase.New()
            Me.DatabaseType = DatabaseType
        End Sub

        ''' <summary>
        ''' Returns m_BudgetID as last set by IsBudgetAssigned, so it is empty before any Assign
        ''' method has run or when the project has no budget.
        ''' </summary>
        Public ReadOnly Property BudgetIDAssignedToProject() As String
            Get
                Return m_BudgetID
            End Get
        End Property

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Looks up the inherited _ProjectID, doubling single quotes so the ID stays one SQL
        ''' literal, and stores the project's BudgetID in m_BudgetID. Returns True only for a
        ''' non-empty ID; an empty result or an exception (logged by gp_ExceptionHandler) falls off
        ''' the end of the function, which in Visual Basic returns False.
        ''' </summary>
        Private Function IsBudgetAssigned() As Boolean
            m_Query = "SELECT BudgetID FROM PROJECT WHERE PROJECTID='" & Replace(_ProjectID, "'", "''") & "'"
            Try
                m_BudgetID = gf_ExecuteQueryScalar(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                If m_BudgetID <> String.Empty Then
                    Return True
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Checks that m_BudgetID names a row in Budget. The scalar is the first column of the
        ''' first row, so an empty string means no match; an exception is logged and the function
        ''' returns False by default.
        ''' </summary>
        Private Function IsBudgetIDExisting() As Boolean
            m_Query = "SELECT * FROM Budget WHERE BudgetID='" & Replace(m_BudgetID, "'", "''") & "'"
            Try
                If gf_ExecuteQueryScalar(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection)) = String.Empty Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Returns an N-by-2 array of (EmployeeID, EmpTitle) for active employees tied to the
        ''' budget in any of four ways: named on a budget activity or expense line, or a member of
        ''' an employee group (EGID) on one. Returns Nothing when the count is zero or the reader
        ''' fails.
        ''' </summary>
        Private Function GetBudgetEmployees() As String(,)
            Dim Result(,) As String
            Dim temp(,) As String
            Dim rd As System.Data.IDataReader = Nothing
            Dim i As Integer = 0
            ' The count query and the row query below share the same WHERE clause, so the count
            ' sizes the array to the rows the reader returns. The filter tests each Employee row
            ' once, so matching several subqueries does not repeat a row.
            m_Query = "SELECT Count(EmployeeID) FROM Employee WHERE Status = 'Active' AND (" & _
                        "(EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN " & _
                        "EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN " & _
                        "EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')))"
            ' The count query sits outside the Try, so a failure here reaches the caller instead
            ' of gp_ExceptionHandler.
            m_RecordCount = CType(gf_ExecuteQueryScalar(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection)), Integer)
            If m_RecordCount <= 0 Then
                m_Query = String.Empty
                m_RecordCount = 0
                Return Nothing
            Else
                ' ReDim takes upper bounds, hence m_RecordCount - 1: a count of 3 gives Result(2,
                ' 1), which is three rows of two columns.
                ReDim Result(m_RecordCount - 1, 1)
            End If
            m_Query = "SELECT EmployeeID,EmpTitle FROM Employee WHERE Status = 'Active' AND (" & _
                        "(EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN " & _
                        "EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN " & _
                        "EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')))"
            Try
                rd = gf_ExecuteReader(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                While rd.Read = True
                    Result(i, 0) = rd("EmployeeID")
                    ' Concatenating with an empty string turns a DBNull title into an empty string
                    ' before it is stored.
                    Result(i, 1) = rd("EmpTitle") & ""
                    i = i + 1
                End While
                temp = Result
                Return temp
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                Return Nothing
            Finally
                ' Runs on every exit from the Try, including the normal Return, so the reader is
                ' closed and the shared fields are reset before the caller gets the array.
                gp_CloseReader(rd)
                m_Query = String.Empty
                m_RecordCount = 0
            End Try
        End Function

        ''' <summary>
        ''' Uses the same count-then-read pattern as GetBudgetEmployees. It selects activities not
        ''' marked inactive (isInActive 0 or NULL) that appear on the budget directly or through an
        ''' activity group (AGID), and column 1 holds ActivityBillable.
        ''' </summary>
        Private Function GetBudgetActivities() As String(,)
            Dim Result(,) As String
            Dim temp(,) As String
            Dim rd As System.Data.IDataReader = Nothing
            Dim i As Integer = 0
            m_Query = "SELECT Count(ActivityID) FROM Activity " & _
                        " WHERE (isInActive = 0 or isInActive Is NULL) AND ( " & _
                        " (ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN " & _
                        "ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')))"
            m_RecordCount = CType(gf_ExecuteQueryScalar(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection)), Integer)
            If m_RecordCount <= 0 Then
                m_Query = String.Empty
                m_RecordCount = 0
                Return Nothing
            Else
                ReDim Result(m_RecordCount - 1, 1)
            End If
            m_Query = "SELECT ActivityID,ActivityBillable FROM Activity " & _
                        " WHERE (isInActive = 0 or isInActive Is NULL) AND (" & _
                        " (ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')) OR " & _
                        "(ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN " & _
                        "ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')))"
            Try
                rd = gf_ExecuteReader(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                While rd.Read = True
                    Result(i, 0) = rd("ActivityID")
                    Result(i, 1) = rd("ActivityBillable")
                    i = i + 1
                End While
                temp = Result
                Return temp
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                Return Nothing
            Finally
                gp_CloseReader(rd)
                m_Query = String.Empty
                m_RecordCount = 0
            End Try
        End Function

        ''' <summary>
        ''' Uses the same pattern for expenses not marked inactive that appear on BudgetExpense
        ''' lines directly or through an expense group (XGID). Only ExpID and ExpBillable go into
        ''' the two columns.
        ''' </summary>
        Private Function GetBudgetExpenses() As String(,)
            Dim Result(,) As String
            Dim rd As System.Data.IDataReader = Nothing
            Dim temp(,) As String
            Dim i As Integer = 0
            m_Query = " SELECT Count(ExpID) FROM Expense " & _
                        " WHERE (isInActive = 0 or isInActive Is NULL) AND (" & _
                        " (ExpID IN(SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "'))" & _
                        "OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN " & _
                        "ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')))"
            m_RecordCount = CType(gf_ExecuteQueryScalar(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection)), Integer)
            If m_RecordCount <= 0 Then
                m_Query = String.Empty
                m_RecordCount = 0
                Return Nothing
            Else
                ReDim Result(m_RecordCount - 1, 1)
            End If
            m_Query = " SELECT ExpID, ExpDescription, ExpBillable FROM Expense " & _
                        " WHERE (isInActive = 0 or isInActive Is NULL) AND (" & _
                        " (ExpID IN(SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "'))" & _
                        "OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN " & _
                        "ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID ='" & _
                        Replace(m_BudgetID, "'", "''") & "')))"
            Try
                rd = gf_ExecuteReader(m_Query, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                While rd.Read = True
                    Result(i, 0) = rd("ExpID")
                    Result(i, 1) = rd("ExpBillable")
                    i = i + 1
                End While
                temp = Result
                Return temp
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                Return Nothing
            Finally
                gp_CloseReader(rd)
                m_Query = String.Empty
                m_RecordCount = 0
            End Try
        End Function
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Returns False only when the project has no budget ID. Once an ID is found it returns
        ''' True even if the budget row is missing or no employees match, and in that case nothing
        ''' is inserted.
        ''' </summary>
        Public Function AssignEmployeesToProjectControl() As Boolean
            Dim lEmployeeList As String(,)
            Dim lrowCount As Integer = 0
            Dim lItemCount As Integer = 0

            If IsBudgetAssigned() Then
                If IsBudgetIDExisting() Then

                    lEmployeeList = GetBudgetEmployees()
                    If Not lEmployeeList Is Nothing Then
                        ' Length counts every element of the two-column array, so halving it gives
                        ' the row count: 4 employees give Length 8 and lrowCount 4. When the list
                        ' is Nothing, lrowCount stays 0 and the loop body never runs.
                        lrowCount = lEmployeeList.Length / 2
                    End If

                    For lItemCount = 0 To lrowCount - 1

                        _ProjectID = _ProjectID
                        ' Control type 1 marks employee items, while activities use 2 and expenses
                        ' 3. The EmpTitle text is passed as the classification.
                        _ControlType = 1
                        _ControlID = lEmployeeList(lItemCount, 0)
                        _EClassification = lEmployeeList(lItemCount, 1)
                        ' Each call inserts one control row from the fields set just above, so all
                        ' of them must be set before every call.
                        InsertPCItem("")
                    Next
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Follows the same flow as AssignEmployeesToProjectControl with control type 2, carrying
        ''' each activity's billable flag instead of a classification.
        ''' </summary>
        Public Function AssignActivitiesToProjectControl() As Boolean
            Dim lActivityList As String(,)

            Dim lrowCount As Integer = 0
            Dim lItemCount As Integer = 0

            If IsBudgetAssigned() Then
                If IsBudgetIDExisting() Then

                    lActivityList = GetBudgetActivities()
                    If Not lActivityList Is Nothing Then
                        lrowCount = lActivityList.Length / 2
                    End If

                    For lItemCount = 0 To lrowCount - 1

                        _ProjectID = _ProjectID
                        _ControlType = 2
                        _ControlID = lActivityList(lItemCount, 0)
                        ' The billable value comes back as the text of a Yes/No field ("True" or
                        ' "False"), so it goes through CBool to the -1 or 0 stored for the insert.
                        _Billable = CShort(CBool(lActivityList(lItemCount, 1)))
                        InsertPCItem("")
                    Next
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Follows the same flow with control type 3; the expense billable text goes through CBool
        ''' like the activity flag.
        ''' </summary>
        Public Function AssignExpensesToProjectControl() As Boolean

            Dim lExpenseList As String(,)

            Dim lrowCount As Integer = 0
            Dim lItemCount As Integer = 0

            If IsBudgetAssigned() Then
                If IsBudgetIDExisting() Then

                    lExpenseList = GetBudgetExpenses()
                    If Not lExpenseList Is Nothing Then
                        lrowCount = lExpenseList.Length / 2
                    End If

                    For lItemCount = 0 To lrowCount - 1

                        _ProjectID = _ProjectID
                        _ControlType = 3
                        _ControlID = lExpenseList(lItemCount, 0)
                        _Billable = CShort(CBool(lExpenseList(lItemCount, 1)))
                        InsertPCItem("")
                    Next
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Writes one EmployeeProjectData row per budget line that names an employee, copying the
        ''' budgeted hours or units of both activity and expense lines of lsBudgetID for project
        ''' strprojectID.
        ''' </summary>
        Private Sub fp_getBudgetedHrsToEmpProjData(ByVal strprojectID As String, ByVal lsBudgetID As String)
            Dim rstBud As System.Data.IDataReader = Nothing
            Dim lbEmpGDefined As Boolean = False
            Dim lbDuplicateRecords As Boolean = False
            Dim lbRecordExists As Boolean = False
            Dim lsError As String = ""
            Dim dsProjEmpData As DataSet = Nothing
            Dim dAdptEmpProjData As OleDbDataAdapter = Nothing
            Try
                Dim lsSQL As String
                Dim liTotalRecs As Integer = 0
                Dim drProjEmp As DataRow
                Dim cbEmpProjData As OleDbCommandBuilder
                ' Filling the whole table gives the DataSet the schema that NewRow needs, and the
                ' OleDbCommandBuilder derives the INSERT command that Update uses for added rows.
                dAdptEmpProjData = New OleDbDataAdapter("SELECT EmployeeProjectData.* FROM EmployeeProjectData", CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                cbEmpProjData = New OleDbCommandBuilder(dAdptEmpProjData)
                dsProjEmpData = New DataSet()
                dAdptEmpProjData.Fill(dsProjEmpData, "EmpProjData")
                'extract all employee from budget
                lsSQL = "SELECT BudgetExpense.BEUnits AS Units, "
                ' Expense lines are tagged IsExpense '-1' and activity lines '0', and UNION merges
                ' both into one Units/EmployeeID/ID/EG/GID shape; UNION also drops rows that are
                ' identical in every column.
                lsSQL &= "BudgetExpense.EmployeeID AS EmployeeID, "
                lsSQL &= "BudgetExpense.ExpID AS ID, "
                lsSQL &= " '-1' AS IsExpense,  BudgetExpense.EGID  as EG, BudgetExpense.XGID as GID FROM Budget INNER "
                lsSQL &= " JOIN BudgetExpense ON Budget.BudgetID = BudgetExpense.BudgetID where  BudgetExpense.BudgetID='" & Replace(lsBudgetID, "'", "''") & "'"
                lsSQL &= " UNION SELECT BudgetActivity.BAHours AS Units, BudgetActivity.EmployeeID AS EmployeeID, BudgetActivity.ActivityID AS ID, "
                lsSQL &= " '0' AS IsExpense, BudgetActivity.EGID as EG, BudgetActivity.AGID as GID  FROM Budget INNER JOIN BudgetActivity ON Budget.BudgetID =  BudgetActivity.BudgetID where BudgetActivity.BudgetID='" & Replace(lsBudgetID, "'", "''") & "';"
                liTotalRecs = 0
                rstBud = gf_ExecuteReader(lsSQL, CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                While rstBud.Read()
                    ' Lines without an employee are not written; they only set lbEmpGDefined.
                    If rstBud.Item("EmployeeID").ToString.Trim <> String.Empty Then
                        drProjEmp = dsProjEmpData.Tables("EmpProjData").NewRow
                        drProjEmp.Item("LineID") = Guid.NewGuid
                        drProjEmp.Item("EmployeeID") = rstBud("EmployeeID")
                        drProjEmp.Item("ProjectID") = strprojectID
                        ' A line with no item ID refers to a group: it uses EG when that is
                        ' non-empty, otherwise GID, and sets IsItemGroup to -1. A line with an
                        ' item ID stores that ID with IsItemGroup 0.
                        If (rstBud("ID") & "") = "" Then
                            If (rstBud("EG") & "") <> "" Then
                                drProjEmp.Item("ID") = rstBud("EG")
                            Else
                                drProjEmp.Item("ID") = rstBud("GID")
                            End If
                            drProjEmp.Item("IsItemGroup") = -1
                        Else
                            drProjEmp.Item("ID") = rstBud("ID")
                            drProjEmp.Item("IsItemGroup") = 0
                        End If
                        drProjEmp.Item("Units") = rstBud("Units")
                        drProjEmp.Item("IsExpense") = rstBud("IsExpense")
                        dsProjEmpData.Tables("EmpProjData").Rows.Add(drProjEmp)
                        ' Only rows in the Added state are sent, so each call inserts just the new
                        ' row. Once Update accepts it, the row is no longer Added and is not
                        ' inserted again on the next pass.
                        dAdptEmpProjData.Update(dsProjEmpData.Tables("EmpProjData").Select(Nothing, Nothing, DataViewRowState.Added))
                    Else
                        lbEmpGDefined = True
                    End If
                End While
                gp_CloseReader(rstBud)
                If lbEmpGDefined Then
                    lsError = "Budget with Employee groups were found one or more times."
                    lsError &= " Cannot Allocate hours/units to such groups."
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                ' Closing again here covers an exception thrown while reading, which skips the
                ' close inside the Try.
                gp_CloseReader(rstBud)
                If dsProjEmpData IsNot Nothing Then
                    dsProjEmpData.Dispose()
                End If
                If dAdptEmpProjData IsNot Nothing Then
                    dAdptEmpProjData.Dispose()
                End If
            End Try

        End Sub

#End Region

    End Class


End Namespace
