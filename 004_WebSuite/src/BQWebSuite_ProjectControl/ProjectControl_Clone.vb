' Copies the control entries of one source project or employee onto other projects or employees.
' The targets are either every other member of a group or one given target. Clone and EClone drive
' the work: they save the source ID, fill m_ProjectGroupItems with target IDs, then handle control
' types 1, 2 and 3 in turn. For each type they count the source's rows, load them into the m_Pc
' arrays and call an insert once per target per item. The inherited fields _ProjectID,
' _EmployeeID, _ControlType, _EControlType, _ControlID and _Billable are shared state: every
' helper builds its query from them, so the type must be set before a count or load, and the
' source ID must be restored between sections. All queries run on the session's cnGlobal
' connection, with single quotes in ID values doubled.
Imports System.Web

Namespace BQWebSuite_ProjectControl
Public Class ProjectControl_Clone

    Inherits BQWebSuite_ProjectControl.DL_ProjectControl

#Region "Properties"
    ''' <summary>
    ''' Scratch SQL shared by every helper; each one assigns it just before executing and clears it
    ''' in its Finally block, so no text carries over between calls.
    ''' </summary>
    Private m_Query As String = String.Empty
    ''' <summary>
    ''' In Clone group mode this names the group whose projects receive the copy; with lb_IsGroup
    ''' False it is used directly as the single target project ID.
    ''' </summary>
    Private m_ProjectGroupID As String = String.Empty

    ''' <summary>
    ''' In EClone group mode this names the employee group to copy to; with lb_IsGroup False it is
    ''' used directly as the single target employee ID.
    ''' </summary>
    Private _EmployeeGroupID As String = String.Empty

    ''' <summary>
    ''' Source project ID saved by Clone, used to reset _ProjectID after an insert loop has moved it
    ''' onto a target.
    ''' </summary>
    Private m_ProjID As String = String.Empty
    ''' <summary>
    ''' Source employee ID saved by EClone, used the same way for _EmployeeID.
    ''' </summary>
    Private m_EmployeeID As String = String.Empty

    ''' <summary>
    ''' Type 1 control IDs of the source, one per element.
    ''' </summary>
    Private m_PcEmployees As String()
    ''' <summary>
    ''' Both arrays are n-by-2, with ControlID in column 0 and Billable in column 1; Length is 2n,
    ''' which is why callers divide it by 2.
    ''' </summary>
    Private m_PcActivities As String(,)
    Private m_PcExpences As String(,)
    ''' <summary>
    ''' Target IDs for the current clone, filled by both group helpers and by the single-target
    ''' branches, so it holds project IDs during Clone and employee IDs during EClone.
    ''' </summary>
    Private m_ProjectGroupItems As String()

    Public Property ProjectGroupID() As String
        Get
            Return m_ProjectGroupID
        End Get
        Set(ByVal value As String)
            m_ProjectGroupID = value
        End Set
    End Property

    Public Property EmployeeGroupID() As String
        Get
            Return _EmployeeGroupID
        End Get
        Set(ByVal value As String)
            _EmployeeGroupID = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The connection string argument is not stored; every query here takes its connection from the
    ''' session instead.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
    End Sub

    Sub New(ByVal ConnectionString As String, ByVal DatabaseType As WebSuite.BQENUMS.BQWS_DataBaseType)
        MyBase.DatabaseType = DatabaseType
    End Sub

#End Region

    'Helper Fucntions
    Private Function GetProjectsFromProjectGroup() As Integer

        ' Fills m_ProjectGroupItems with the project IDs of group m_ProjectGroupID other than the
        ' source _ProjectID and returns how many were kept, or 0 when there are none.
        Dim li_ProjectGroup As Integer
        Dim li_Projects As Integer
        Dim dr As IDataReader = Nothing

        m_Query = "SELECT DISTINCT Count(ProjectID) FROM ProjectGroupDetail WHERE PGID='" & Replace(m_ProjectGroupID, "'", "''") & "'"

        ' Count covers every matching row, so the buffer is sized for duplicates too; the trim
        ' after the loop drops the unused slots.
        li_Projects = gf_ExecuteQueryScalar(m_Query, HttpContext.Current.Session("cnGlobal"), "Number")

        If li_Projects > 0 Then
            ReDim m_ProjectGroupItems(li_Projects - 1)
            li_ProjectGroup = 0

            m_Query = "SELECT DISTINCT ProjectID FROM ProjectGroupDetail WHERE PGID='" & Replace(m_ProjectGroupID, "'", "''") & "'"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    ' Skipping the source keeps Clone from copying a project's controls back onto
                    ' itself.
                    If dr("ProjectID") <> _ProjectID Then
                        m_ProjectGroupItems(li_ProjectGroup) = dr("ProjectID")
                        li_ProjectGroup = li_ProjectGroup + 1
                    End If
                End While
                ' Example: a 4-project group that includes the source sizes the array to 4, keeps
                ' 3 and trims to indexes 0 to 2. A group holding only the source trims to an empty
                ' array and returns 0, which makes Clone exit.
                ReDim Preserve m_ProjectGroupItems(li_ProjectGroup - 1)
                Return li_ProjectGroup
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                ' The Return value is fixed before Finally runs, so this reset does not change the
                ' result; after a handled exception the function ends without a Return and yields
                ' 0.
                li_ProjectGroup = 0
            End Try
        End If

    End Function

    ''' <summary>
    ''' Same steps as GetProjectsFromProjectGroup for employee group _EmployeeGroupID, skipping the
    ''' source _EmployeeID and writing into the same m_ProjectGroupItems array.
    ''' </summary>
    Private Function GetEmployeeFromEmployeeGroup() As Integer

        Dim li_EmployeeGroup As Integer
        Dim li_Employees As Integer
        Dim dr As IDataReader = Nothing

        m_Query = "SELECT DISTINCT Count(EmployeeID) FROM EmployeeGroupDetail WHERE EGID='" & Replace(_EmployeeGroupID, "'", "''") & "'"

        li_Employees = gf_ExecuteQueryScalar(m_Query, HttpContext.Current.Session("cnGlobal"), "Number")

        If li_Employees > 0 Then
            ReDim m_ProjectGroupItems(li_Employees - 1)
            li_EmployeeGroup = 0

            m_Query = "SELECT DISTINCT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & Replace(_EmployeeGroupID, "'", "''") & "'"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    If dr("EmployeeID") <> _EmployeeID Then
                        m_ProjectGroupItems(li_EmployeeGroup) = dr("EmployeeID")
                        li_EmployeeGroup = li_EmployeeGroup + 1
                    End If
                End While
                ReDim Preserve m_ProjectGroupItems(li_EmployeeGroup - 1)
                Return li_EmployeeGroup
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_EmployeeGroup = 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Counts the source employee's rows of type _EControlType, so callers set that type first; a
    ''' zero count falls through to the default 0, so the result is never negative.
    ''' </summary>
    Private Function EmployeeHasEmployeeControlItems() As Integer
        Dim li_PC As Integer
        m_Query = "SELECT COUNT(*) FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")"
        li_PC = gf_ExecuteQueryScalar(m_Query, HttpContext.Current.Session("cnGlobal"), "Number")
        If li_PC > 0 Then
            Return li_PC
        End If
    End Function

    ''' <summary>
    ''' Loads the source employee's type 1 control IDs into m_PcEmployees, sized by the count.
    ''' Returns True after reading, and False when there are no rows or the read fails.
    ''' </summary>
    Private Function GetEmployeeControlEmployees() As Boolean

        Dim li_Projects As Integer
        Dim li_Employees As Integer
        Dim dr As IDataReader = Nothing
        _EControlType = 1
        li_Projects = EmployeeHasEmployeeControlItems()

        If li_Projects > 0 Then
            ReDim m_PcEmployees(li_Projects - 1)
            li_Employees = 0
            m_Query = "SELECT ControlID FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    ' If more rows arrive than were counted, the index overflows and the Catch
                    ' turns that into a False result.
                    m_PcEmployees(li_Employees) = dr("ControlID")
                    li_Employees = li_Employees + 1
                End While
                Return True
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_Projects = 0
                li_Employees = 0
            End Try
        End If

    End Function

    ''' <summary>
    ''' Counts the source project's rows of type _ControlType; when none exist the function ends
    ''' without a Return and yields 0.
    ''' </summary>
    Private Function ProjectHasProjectControlItems() As Integer

        Dim li_PC As Integer

        m_Query = "Select Count(*) FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")"

        li_PC = gf_ExecuteQueryScalar(m_Query, HttpContext.Current.Session("cnGlobal"), "Number")

        If li_PC > 0 Then Return li_PC

    End Function

    ''' <summary>
    ''' Project counterpart of GetEmployeeControlEmployees: the type 1 ControlIDs of _ProjectID go
    ''' into m_PcEmployees, with the same True/False rules.
    ''' </summary>
    Private Function GetProjectControlEmployees() As Boolean

        Dim li_Projects As Integer
        Dim li_Employees As Integer
        Dim dr As IDataReader = Nothing
        _ControlType = 1
        li_Projects = ProjectHasProjectControlItems()

        If li_Projects > 0 Then
            ReDim m_PcEmployees(li_Projects - 1)
            li_Employees = 0
            m_Query = "SELECT ControlID FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    m_PcEmployees(li_Employees) = dr("ControlID")
                    li_Employees = li_Employees + 1
                End While
                Return True
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_Projects = 0
                li_Employees = 0
            End Try
        End If

    End Function

    ''' <summary>
    ''' Loads the source project's type 2 rows into m_PcActivities, with the same True/False rules
    ''' as the other loaders.
    ''' </summary>
    Private Function GetProjectControlActivities() As Boolean

        Dim li_Employees As Integer
        Dim li_Activities As Integer
        Dim dr As IDataReader = Nothing
        _ControlType = 2
        li_Employees = ProjectHasProjectControlItems()

        If li_Employees > 0 Then
            ReDim m_PcActivities(li_Employees - 1, 1)
            li_Activities = 0
            m_Query = "SELECT ControlID,Billable FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    m_PcActivities(li_Activities, 0) = dr("ControlID")
                    m_PcActivities(li_Activities, 1) = dr("Billable")
                    li_Activities = li_Activities + 1
                End While
                Return True
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_Activities = 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Employee counterpart of GetProjectControlActivities, reading type 2 rows of _EmployeeID.
    ''' </summary>
    Private Function GetEmployeeControlActivities() As Boolean

        Dim li_Employees As Integer
        Dim li_Activities As Integer
        Dim dr As IDataReader = Nothing
        _EControlType = 2
        li_Employees = EmployeeHasEmployeeControlItems()

        If li_Employees > 0 Then
            ReDim m_PcActivities(li_Employees - 1, 1)
            li_Activities = 0
            m_Query = "SELECT ControlID,Billable FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    ' Appending an empty string turns a database null into empty text, which
                    ' EClone then stores as a Billable of 0.
                    m_PcActivities(li_Activities, 0) = dr("ControlID") & ""
                    m_PcActivities(li_Activities, 1) = dr("Billable") & ""
                    li_Activities = li_Activities + 1
                End While
                Return True
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_Activities = 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Loads the source project's type 3 rows into m_PcExpences in the same two-column layout.
    ''' </summary>
    Private Function GetProjectControlExpenses() As Boolean

        Dim li_Projects As Integer
        Dim li_Expences As Integer
        Dim dr As IDataReader = Nothing
        _ControlType = 3
        li_Projects = ProjectHasProjectControlItems()

        If li_Projects > 0 Then
            ReDim m_PcExpences(li_Projects - 1, 1)
            li_Expences = 0
            m_Query = "SELECT ControlID,Billable FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    m_PcExpences(li_Expences, 0) = dr("ControlID")
                    m_PcExpences(li_Expences, 1) = dr("Billable")
                    li_Expences = li_Expences + 1
                End While
                Return True
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_Projects = 0
                li_Expences = 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Employee counterpart for type 3 rows; only the Billable column gets the empty-string
    ''' conversion.
    ''' </summary>
    Private Function GetEmployeeControlExpenses() As Boolean

        Dim li_Employees As Integer
        Dim li_Expences As Integer
        Dim dr As IDataReader = Nothing
        _EControlType = 3
        li_Employees = EmployeeHasEmployeeControlItems()

        If li_Employees > 0 Then
            ReDim m_PcExpences(li_Employees - 1, 1)
            li_Expences = 0
            m_Query = "SELECT ControlID,Billable FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")"

            Try
                dr = gf_ExecuteReader(m_Query, HttpContext.Current.Session("cnGlobal"))
                While dr.Read()
                    m_PcExpences(li_Expences, 0) = dr("ControlID")
                    m_PcExpences(li_Expences, 1) = dr("Billable") & ""
                    li_Expences = li_Expences + 1
                End While
                Return True
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(dr)
                m_Query = Nothing
                li_Employees = 0
                li_Expences = 0
            End Try
        End If
    End Function

#Region "Public Methods"

    ''' <summary>
    ''' Copies the controls of source _ProjectID to each target. With lb_IsGroup the targets are the
    ''' other projects in ProjectGroupID; otherwise ProjectGroupID itself is the one target.
    ''' lb_IsOverwrite makes each target's entries get deleted before any insert.
    ''' </summary>
    Public Sub Clone(Optional ByVal lb_IsGroup As Boolean = True, Optional ByVal lb_IsOverwrite As Boolean = False)

        Dim li_Projects As Integer
        Dim li_ProjectGroup As Integer
        Dim li_Employees As Integer
        Dim li_PCVariable As Integer
        Dim li_Exists As Integer

        ' The insert loops overwrite _ProjectID with target IDs, so the source is saved here and
        ' restored before each later section.
        m_ProjID = _ProjectID

        If lb_IsGroup Then
            li_Projects = GetProjectsFromProjectGroup()

            ' Nothing to copy to: the group is empty, holds only the source, or its read failed.
            If li_Projects <= 0 Then
                Exit Sub
            End If
        Else
            li_Projects = 1
            ReDim m_ProjectGroupItems(0)
            m_ProjectGroupItems(0) = m_ProjectGroupID.ToString
        End If

        'Employees
        _ControlType = 1
        li_Exists = ProjectHasProjectControlItems()

        ' Overwrite deletes happen only here, before any insert of any type. They also run when
        ' the source has no employee controls, so target entries are always cleared on overwrite.
        If li_Exists > 0 OrElse lb_IsOverwrite Then
            If lb_IsOverwrite Then
                For li_ProjectGroup = 0 To m_ProjectGroupItems.Length - 1
                    DeletePCGroupItem(m_ProjectGroupItems(li_ProjectGroup))
                Next

            Else
            End If

            If GetProjectControlEmployees() Then
                ' The nested loops make targets × items inserts; for example, 3 targets and 2
                ' employee controls give 6 InsertPCItem calls.
                li_PCVariable = m_PcEmployees.Length
                For li_ProjectGroup = 0 To li_Projects - 1
                    For li_Employees = 0 To li_PCVariable - 1
                        ' _ProjectID is pointed at the target before each insert, so after the
                        ' loop it holds the last target rather than the source.
                        _ProjectID = m_ProjectGroupItems(li_ProjectGroup)
                        _ControlID = m_PcEmployees(li_Employees)
                        InsertPCItem("")
                    Next
                Next
            End If
        End If

        'Activities
        _ProjectID = m_ProjID
        ' _ProjectID was just reset to the source, so this count and the load below read the
        ' source's type 2 rows, not the last target's.
        _ControlType = 2
        li_Exists = ProjectHasProjectControlItems()

        If li_Exists > 0 Then
            If GetProjectControlActivities() Then
                ' Length of the n-by-2 array is 2n; for example, 3 activities give Length 6 and 3
                ' rows to copy.
                li_PCVariable = m_PcActivities.Length / 2
                For li_ProjectGroup = 0 To li_Projects - 1
                    For li_Employees = 0 To li_PCVariable - 1
                        _ProjectID = m_ProjectGroupItems(li_ProjectGroup)
                        _ControlID = m_PcActivities(li_Employees, 0)
                        ' The stored Billable text is used as is here, while EClone maps empty
                        ' text to 0.
                        _Billable = m_PcActivities(li_Employees, 1)
                        InsertPCItem("")
                    Next
                Next
            End If
        End If

        'Expences
        _ProjectID = m_ProjID
        ' As for activities, the source ID is restored before the type 3 count and load.
        _ControlType = 3
        li_Exists = ProjectHasProjectControlItems()

        If li_Exists > 0 Then
            If GetProjectControlExpenses() Then
                li_PCVariable = m_PcExpences.Length / 2
                For li_ProjectGroup = 0 To li_Projects - 1
                    For li_Employees = 0 To li_PCVariable - 1
                        _ProjectID = m_ProjectGroupItems(li_ProjectGroup)
                        _ControlID = m_PcExpences(li_Employees, 0)
                        _Billable = m_PcExpences(li_Employees, 1)
                        InsertPCItem("")
                    Next
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the controls of source _EmployeeID to each target employee, either the other members
    ''' of EmployeeGroupID or EmployeeGroupID itself as the one target, with optional deletion of
    ''' the targets' entries first.
    ''' </summary>
    Public Sub EClone(Optional ByVal lb_IsGroup As Boolean = True, Optional ByVal lb_IsOverwrite As Boolean = False)

        Dim li_Employees As Integer
        Dim li_EmployeeGroup As Integer
        Dim li_Activities As Integer
        Dim li_PCVariable As Integer
        Dim li_Exists As Integer

        ' Saved because the insert loops overwrite _EmployeeID with target IDs.
        m_EmployeeID = _EmployeeID

        If lb_IsGroup Then
            li_Employees = GetEmployeeFromEmployeeGroup()

            If li_Employees <= 0 Then
                Exit Sub
            End If
        Else
            li_Employees = 1
            ReDim m_ProjectGroupItems(0)
            ' With lb_IsGroup False, EmployeeGroupID holds the single target employee ID.
            m_ProjectGroupItems(0) = _EmployeeGroupID.ToString
        End If

        'Employees
        _EControlType = 1
        li_Exists = EmployeeHasEmployeeControlItems()
        ' EmployeeHasEmployeeControlItems never returns below 0, so this branch is always entered.
        ' Overwrite deletes therefore run whenever lb_IsOverwrite is set, and
        ' GetEmployeeControlEmployees alone decides whether anything is inserted.
        If li_Exists >= 0 Then
            If lb_IsOverwrite Then
                For li_EmployeeGroup = 0 To m_ProjectGroupItems.Length - 1
                    DeleteECGroupItem(m_ProjectGroupItems(li_EmployeeGroup))
                Next

            Else
            End If

            If GetEmployeeControlEmployees() Then
                li_PCVariable = m_PcEmployees.Length
                For li_EmployeeGroup = 0 To li_Employees - 1
                    For li_Activities = 0 To li_PCVariable - 1
                        _EmployeeID = m_ProjectGroupItems(li_EmployeeGroup)
                        _ControlID = m_PcEmployees(li_Activities)
                        InsertECItem("")
                    Next
                Next
            End If
        End If

        'Activities
        _EmployeeID = m_EmployeeID
        _EControlType = 2
        li_Exists = EmployeeHasEmployeeControlItems()
        ' Same always-true test as the type 1 section; an empty source is handled by
        ' GetEmployeeControlActivities returning False.
        If li_Exists >= 0 Then
            If GetEmployeeControlActivities() Then
                li_PCVariable = m_PcActivities.Length / 2
                For li_EmployeeGroup = 0 To li_Employees - 1
                    For li_Activities = 0 To li_PCVariable - 1
                        _EmployeeID = m_ProjectGroupItems(li_EmployeeGroup)
                        _ControlID = m_PcActivities(li_Activities, 0)
                        ' Empty Billable text, including a null converted by the loader, is stored
                        ' as 0; a row whose Billable text is 1 inserts 1.
                        If m_PcActivities(li_Activities, 1) = "" Then
                            _Billable = 0
                        Else
                            _Billable = m_PcActivities(li_Activities, 1)
                        End If
                        InsertECItem("")
                    Next
                Next
            End If
        End If

        'Expences
        _EmployeeID = m_EmployeeID
        _EControlType = 3
        li_Exists = EmployeeHasEmployeeControlItems()

        ' Unlike the two sections above, expenses are loaded only when the source count is
        ' positive.
        If li_Exists > 0 Then
            If GetEmployeeControlExpenses() Then
                li_PCVariable = m_PcExpences.Length / 2
                For li_EmployeeGroup = 0 To li_Employees - 1
                    For li_Activities = 0 To li_PCVariable - 1
                        _EmployeeID = m_ProjectGroupItems(li_EmployeeGroup)
                        _ControlID = m_PcExpences(li_Activities, 0)
                        ' Same empty-to-0 rule as for activities.
                        If m_PcExpences(li_Activities, 1) = "" Then
                            _Billable = 0
                        Else
                            _Billable = m_PcExpences(li_Activities, 1)
                        End If
                        InsertECItem("")
                    Next
                Next
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
