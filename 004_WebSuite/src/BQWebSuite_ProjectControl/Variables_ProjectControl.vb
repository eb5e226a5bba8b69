' Holds the filter and paging settings for a project query: project and employee ids, billable and
' assignment filters, from/to and group filters, page position and size, a row cap and the
' database type. Every field is Protected, so derived classes can read values that have no public
' getter, such as the two ShowOnly flags. They can also set _SqlQuery, which callers see only
' through the read-only QueryString. The properties store and return their values unchanged,
' except MaximumRecords, which turns zero into 1000.
Namespace BQWebSuite_ProjectControl
    Public Class Variables_ProjectControl
#Region "Variables"
        Protected _ProjectID As String = String.Empty
        Protected _EmployeeID As String = String.Empty
        Protected _Billable As Short = 0
        Protected _ShowOnlyAssigned As Boolean = False
        Protected _ShowOnlyUnAssigned As Boolean = False
        ''' <summary>
        ''' Stays MSAccess until a caller sets DatabaseType.
        ''' </summary>
        Protected _DatabaseType As WebSuite.BQENUMS.BQWS_DataBaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess
        ''' <summary>
        ''' Paging starts at page 0 with 10 rows per page; no setter checks these ranges.
        ''' </summary>
        Protected _CurrentPage As Short = 0
        Protected _PageSize As Short = 10
        ''' <summary>
        ''' Row cap; the default must stay in step with the zero substitution in MaximumRecords.
        ''' </summary>
        Protected _MaxRecords As Integer = 1000
        Protected _SqlQuery As String = String.Empty
        Protected _GetAllRows As Boolean = True
        Protected _ControlStatus As String = String.Empty
        ''' <summary>
        ''' Defaults to 1 and is exposed under the singular name ViewAllProject.
        ''' </summary>
        Protected _ViewAllProjects As Short = 1
        Protected _EClassification As String = String.Empty
        ''' <summary>
        ''' _chkFromTo and _chkGroup switch on their paired filter texts. The texts are stored
        ''' independently and are kept even when the flag is False.
        ''' </summary>
        Protected _chkFromTo As Boolean = False
        Protected _FromFilterText As String = String.Empty
        Protected _ToFilterText As String = String.Empty
        Protected _chkGroup As Boolean = False
        Protected _GroupFilterText As String = String.Empty
#End Region
        Public Property ControlStatus() As String
            Get
                Return _ControlStatus
            End Get
            Set(ByVal value As String)
                _ControlStatus = value
            End Set
        End Property
        Public Property ViewAllProject() As Short
            Get
                ' Assigning to the property name returns the value, the same as Return.
                ViewAllProject = _ViewAllProjects
            End Get
            Set(ByVal value As Short)
                _ViewAllProjects = value
            End Set
        End Property
        Public Property GetAllRows() As Boolean
            Get
                Return _GetAllRows
            End Get
            Set(ByVal Value As Boolean)
                _GetAllRows = Value
            End Set
        End Property
        Public ReadOnly Property QueryString() As String
            Get
                Return _SqlQuery
            End Get
        End Property
        Public Property CurrentPage() As Short
            Get
                Return _CurrentPage
            End Get
            Set(ByVal Value As Short)
                _CurrentPage = Value
            End Set
        End Property
        Public Property PageSize() As Short
            Get
                Return _PageSize
            End Get
            Set(ByVal Value As Short)
                _PageSize = Value
            End Set
        End Property
        Public Property Billable() As Short
            Get
                Return _Billable
            End Get
            Set(ByVal Value As Short)
                _Billable = Value
            End Set
        End Property
        Public Property MaximumRecords() As Integer
            Get
                Return _MaxRecords
            End Get
            Set(ByVal Value As Integer)
                'Defaulting to 1000 rows ,when user enters zero as a value to fetch
                If (Value = 0) Then
                    Value = 1000
                End If
                _MaxRecords = Value
            End Set
        End Property
        Public Property ProjectID() As String
            Get
                Return Me._ProjectID
            End Get
            Set(ByVal Value As String)
                Me._ProjectID = Value
            End Set
        End Property
        Public Property EClassification() As String
            Get
                Return Me._EClassification
            End Get
            Set(ByVal Value As String)
                Me._EClassification = Value
            End Set
        End Property
        ''' <summary>
        ''' Write-only: callers cannot read these two flags back, and only derived classes see them
        ''' through the fields.
        ''' </summary>
        Public WriteOnly Property ShowOnlyUnAssigned() As Boolean
            Set(ByVal Value As Boolean)
                Me._ShowOnlyUnAssigned = Value
            End Set
        End Property
        Public WriteOnly Property ShowOnlyAssigned() As Boolean
            Set(ByVal Value As Boolean)
                Me._ShowOnlyAssigned = Value
            End Set
        End Property
        Public Property DatabaseType() As WebSuite.BQENUMS.BQWS_DataBaseType
            Get
                Return Me._DatabaseType
            End Get
            Set(ByVal Value As WebSuite.BQENUMS.BQWS_DataBaseType)
                Me._DatabaseType = Value
            End Set
        End Property
        Public Property EmployeeID() As String
            Get
                Return Me._EmployeeID
            End Get
            Set(ByVal Value As String)
                Me._EmployeeID = Value
            End Set
        End Property


        Public Property FromToFilter() As Boolean
            Get
                Return Me._chkFromTo
            End Get
            Set(ByVal Value As Boolean)
                Me._chkFromTo = Value
            End Set
        End Property
        Public Property GroupFilter() As Boolean
            Get
                Return Me._chkGroup
            End Get
            Set(ByVal Value As Boolean)
                Me._chkGroup = Value
            End Set
        End Property
        Public Property FromFilterText() As String
            Get
                Return Me._FromFilterText
            End Get
            Set(ByVal Value As String)
                Me._FromFilterText = Value
            End Set
        End Property
        Public Property ToFilterText() As String
            Get
                Return Me._ToFilterText
            End Get
            Set(ByVal Value As String)
                Me._ToFilterText = Value
            End Set
        End Property
        Public Property GroupFilterText() As String
            Get
                Return Me._GroupFilterText
            End Get
            Set(ByVal Value As String)
                Me._GroupFilterText = Value
            End Set
        End Property

    End Class
End Namespace
