' Stores and edits rows of the EmployeeProjectData table. Each row links an employee to an
' activity or expense ID on a project, with a quantity, optional dates and scheduling fields. It
' also works out how much of such a quantity is already logged. An instance keeps a load query, a
' cached DataTable and an OleDb adapter whose command builder turns row edits into SQL. The
' constructor sets up both, and property setters stage values. InsertRecord and UpdateRecord then
' push those values through the adapter, while DeleteRecord runs a direct statement, and results
' come back as a Boolean plus ConfirmationMessage text. GetControlHoursUnits works apart from the
' cache, querying allocations and the TimeEntry or ExpenseLog totals inside their date window.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports WebSuite.BQENUMS

Namespace BQWS_EmployeeProjectData

  ''' <summary>
  ''' Holds one staged record in its private fields and one cached table. Callers set the
  ''' properties, call InsertRecord, UpdateRecord or DeleteRecord, and then read
  ''' ConfirmationMessage. Which rows are cached depends on the filter setter that ran last before a
  ''' load.
  ''' </summary>
  Public Class EmployeeProjectData
    ''' <summary>
    ''' Key of the row to update or delete. InsertRecord overwrites it with the GUID it makes for
    ''' each new row, so after an insert that adds two rows it holds the expense row's key.
    ''' </summary>
    Private _LineID As Object = Nothing
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _TEELDate As String = String.Empty
    Private _ActivityID As String = String.Empty
    Private _ExpenseID As String = String.Empty
    ''' <summary>
    ''' Prefix for DeleteRecord. The key literal is appended straight after it, so the text has to
    ''' keep ending with the equals sign.
    ''' </summary>
    Private _DelQuery As String = "DELETE FROM EmployeeProjectData WHERE LineID="
    Private Const _TableName As String = "EmployeeProjectData"
    ''' <summary>
    ''' Query behind the cached table. It starts unfiltered, is replaced outright by the EmployeeID
    ''' and ProjectID setters, and is extended in place by CheckSecurityAccessToAllEmp.
    ''' </summary>
    Private _GetEmployeeProjectDataQuery As String = "SELECT * FROM EmployeeProjectData "
    ''' <summary>
    ''' Result text exposed by ConfirmationMessage. The insert, update and delete methods set it on
    ''' their normal and caught-error paths, and it keeps its last value until another call changes
    ''' it.
    ''' </summary>
    Private _RtnMessage As String = "Data Saved Successfully"
    ''' <summary>
    ''' Hours written to the Units column of activity rows; the ControlHours setter stores the
    ''' absolute value.
    ''' </summary>
    Private _AUnits As Double = 0
    ''' <summary>
    ''' Units written to the Units column of expense rows, likewise stored as an absolute value by
    ''' ControlUnits.
    ''' </summary>
    Private _EUnits As Double = 0
    ''' <summary>
    ''' 0 marks an activity row and -1 an expense row. Insert and update set it to match the branch
    ''' they run before writing it, so a value set by a caller is replaced.
    ''' </summary>
    Private _IsExpense As Short = 0
    ''' <summary>
    ''' Goes to IsItemGroup on activity rows, while IsExpGroup feeds the same column on expense
    ''' rows. GetControlHoursUnits joins rows with a nonzero flag to the group detail tables by ID.
    ''' </summary>
    Private _IsGroup As Short = 0
    Private _IsExpGroup As Short = 0
    ''' <summary>
    ''' A zero priority is written as NULL by both the insert and the update paths.
    ''' </summary>
    Private _Priority As Int32 = 0
    Private _Delay As Double = 0
    ''' <summary>
    ''' Nothing is written as DBNull; any other value goes into PredecessorTask as given.
    ''' </summary>
    Private _PredecessorTask As Object = Nothing
    Private _PercentComplete As Int32 = 0
    Private _HasNotification As Int32 = 0
    Private _CreatedOn As String = String.Empty
    Private _AllocateMemo As String = String.Empty
    Private _lastUpdated As Date = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
    ''' <summary>
    ''' Shared by the adapter, the command builder and the mdlGDataAccess helpers; no method here
    ''' opens or closes it.
    ''' </summary>
    Private _Connection As OleDbConnection = Nothing
    ''' <summary>
    ''' Chooses the literal syntax for GUIDs and dates. DeleteRecord uses the Access form only for
    ''' MSAccess and the SQL Server form otherwise. GetControlHoursUnits uses the SQL Server form
    ''' only for SQL and the Access form otherwise.
    ''' </summary>
    Private _DatabaseType As BQENUMS.BQWS_DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess
    ''' <summary>
    ''' Cached rows from the last load. The adapter sends its pending inserts and edits back to the
    ''' database.
    ''' </summary>
    Private _dt_EmployeeProjectData As DataTable = Nothing
    ''' <summary>
    ''' Adapter built on a SELECT that matches no rows. It serves only as the source for the command
    ''' builder and for Update.
    ''' </summary>
    Private _da_EmployeeProjectData As OleDbDataAdapter = Nothing
    ''' <summary>
    ''' Supplies the INSERT, UPDATE and DELETE commands the adapter runs. It is created once per
    ''' instance.
    ''' </summary>
    Private _cb_Transaction As OleDbCommandBuilder
    Private _SortString As String = String.Empty
    ''' <summary>
    ''' An empty start or end date is written as NULL. The filters in GetControlHoursUnits treat
    ''' NULL as open-ended on that side.
    ''' </summary>
    Private _StartDate As String = String.Empty   'April2018
    Private _EndDate As String = String.Empty     'April2018
    ''' <summary>
    ''' Written to IsEmployeeGroup for both kinds of row. GetControlHoursUnits joins rows with a
    ''' nonzero value to EmployeeGroupDetail through EmployeeID.
    ''' </summary>
    Private _IsEmpGroup As Short = 0              'April2019

    ''' <summary>
    ''' Loads the cache with the unfiltered query before any filter setter can run, then prepares
    ''' the adapter for writes. If the schema step fails twice, its exception leaves the
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal connection As OleDbConnection, ByVal databaseType As BQENUMS.BQWS_DataBaseType)
      _Connection = connection
      _DatabaseType = databaseType
      _dt_EmployeeProjectData = New DataTable

      _getEmployeeProjectData()

      ' Runs after the load, so the adapter is tied to the table that Insert and Update later hand
      ' back to it.
      GetEmployeeProjectDataTableSchema()

    End Sub
    Public Property LineID() As Object
      Get
        Return _LineID
      End Get
      Set(ByVal value As Object)
        _LineID = value
      End Set
    End Property

    ''' <summary>
    ''' Setting this filters later loads to one employee. It replaces any project filter or text
    ''' appended by CheckSecurityAccessToAllEmp.
    ''' </summary>
    Public Property EmployeeID() As String
      Get
        Return _EmployeeID
      End Get
      Set(ByVal Value As String)
        _EmployeeID = Value
        ' Quotes are doubled by SqlQuote, so O'Neil yields EMPLOYEEID='O''Neil'. Nothing is
        ' reloaded here; the next GetEmployeeProjectData read, or an UpdateRecord on an empty
        ' cache, runs the new query.
        _GetEmployeeProjectDataQuery = "SELECT * FROM EmployeeProjectData WHERE EmployeeProjectData.EMPLOYEEID='" & SqlQuote(_EmployeeID) & "'"
      End Set
    End Property

    Public Property SortString() As String
      Get
        Return _SortString
      End Get
      Set(ByVal value As String)
        _SortString = value
      End Set
    End Property

    ''' <summary>
    ''' Works like EmployeeID but filters by project. Whichever of the two setters runs last decides
    ''' the filter, so setting both does not combine them.
    ''' </summary>
    Public Property ProjectID() As String
      Get
        Return _ProjectID
      End Get
      Set(ByVal Value As String)
        _ProjectID = Value
        _GetEmployeeProjectDataQuery = "SELECT * FROM EmployeeProjectData WHERE EmployeeProjectData.PROJECTID='" & SqlQuote(_ProjectID) & "'"
      End Set

    End Property

    Public WriteOnly Property TEELDate() As String
      Set(ByVal value As String)
        _TEELDate = value
      End Set
    End Property

    ''' <summary>
    ''' A nonempty value makes InsertRecord add an activity row and UpdateRecord run its activity
    ''' branch. On insert, any text from the ' |. ' marker onward is cut off.
    ''' </summary>
    Public Property ActivityID() As String
      Get
        Return _ActivityID
      End Get
      Set(ByVal value As String)
        _ActivityID = value
      End Set
    End Property

    Public Property StartDate() As String
      Get
        Return _StartDate
      End Get
      Set(ByVal value As String)
        _StartDate = value
      End Set
    End Property

    Public Property EndDate() As String
      Get
        Return _EndDate
      End Get
      Set(ByVal value As String)
        _EndDate = value
      End Set
    End Property
    ''' <summary>
    ''' A nonempty value makes InsertRecord add an expense row and UpdateRecord run its expense
    ''' branch. The same ' |. ' trimming applies on insert.
    ''' </summary>
    Public Property ExpenseID() As String
      Get
        Return _ExpenseID
      End Get
      Set(ByVal value As String)
        _ExpenseID = value
      End Set
    End Property

    Public Property ControlHours() As Double
      Get
        Return _AUnits
      End Get
      Set(ByVal Value As Double)
        ' A negative entry is flipped, not rejected: -7.5 is stored as 7.5.
        If Value < 0 Then
          _AUnits = -1 * Value
        Else
          _AUnits = Value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Expense-side counterpart of ControlHours with the same sign flip. GetUnits also sets it from
    ''' the cached row.
    ''' </summary>
    Public Property ControlUnits() As Double
      Get
        Return _EUnits
      End Get
      Set(ByVal Value As Double)
        If Value < 0 Then
          _EUnits = -1 * Value
        Else
          _EUnits = Value
        End If
      End Set
    End Property

    Public Property IsExpense() As Short
      Get
        Return _IsExpense
      End Get
      Set(ByVal Value As Short)
        _IsExpense = Value
      End Set
    End Property

    Public Property IsGroup() As Short
      Get
        Return _IsGroup
      End Get
      Set(ByVal Value As Short)
        _IsGroup = Value
      End Set
    End Property
    Public Property IsExpGroup() As Short
      Get
        Return _IsExpGroup
      End Get
      Set(ByVal Value As Short)
        _IsExpGroup = Value
      End Set
    End Property

    Public Property IsEmpGroup() As Short     'April2019
      Get
        Return _IsEmpGroup
      End Get
      Set(ByVal Value As Short)
        _IsEmpGroup = Value
      End Set
    End Property

    Public Property Priority() As Int32
      Get
        Return _Priority
      End Get
      Set(ByVal Value As Int32)
        _Priority = Value
      End Set
    End Property

    Public Property Delay() As Int32
      Get
        Return _Delay
      End Get
      Set(ByVal Value As Int32)
        _Delay = Value
      End Set
    End Property

    Public Property PredecessorTask() As Object
      Get
        Return _PredecessorTask
      End Get
      Set(ByVal Value As Object)
        _PredecessorTask = Value
      End Set
    End Property

    Public Property [PercentComplete]() As Int32
      Get
        Return _PercentComplete
      End Get
      Set(ByVal Value As Int32)
        _PercentComplete = Value
      End Set
    End Property

    Public Property HasNotification() As Int32
      Get
        Return _HasNotification
      End Get
      Set(ByVal Value As Int32)
        _HasNotification = Value
      End Set
    End Property

    Public Property CreatedOn() As String
      Get
        Return _CreatedOn
      End Get
      Set(ByVal Value As String)
        _CreatedOn = Value
      End Set
    End Property

    Public Property AllocateMemo() As String
      Get
        Return _AllocateMemo
      End Get
      Set(ByVal Value As String)
        _AllocateMemo = Value
      End Set
    End Property

    ''' <summary>
    ''' Write-only. Changing it after construction affects only the literal syntax used by later
    ''' DeleteRecord and GetControlHoursUnits calls.
    ''' </summary>
    Public WriteOnly Property DatabaseType() As BQENUMS.BQWS_DataBaseType
      Set(ByVal Value As BQENUMS.BQWS_DataBaseType)
        _DatabaseType = Value
      End Set
    End Property

    ''' <summary>
    ''' Text left by the last insert, update, delete or duplicate check. Before any of them it holds
    ''' the initial success text.
    ''' </summary>
    Public ReadOnly Property ConfirmationMessage() As String
      Get
        Return _RtnMessage
      End Get
    End Property

    ''' <summary>
    ''' Each read runs the current query again and returns the fresh table. Rows added or edited in
    ''' the old cache but not yet saved are lost.
    ''' </summary>
    Public ReadOnly Property GetEmployeeProjectData() As DataTable
      Get
        _getEmployeeProjectData()
        Return _dt_EmployeeProjectData
      End Get

    End Property


    ''' <summary>
    ''' Runs the stored query through mdlGDataAccess.gf_GetDataTable and makes the returned table
    ''' the cache.
    ''' </summary>
    Private Function _getEmployeeProjectData() As DataTable
      ' The old table is emptied before the swap. Any other code still holding that reference sees
      ' no rows.
      If _dt_EmployeeProjectData IsNot Nothing Then
        _dt_EmployeeProjectData.Clear()
      End If
      _dt_EmployeeProjectData = mdlGDataAccess.gf_GetDataTable(_Connection, _GetEmployeeProjectDataQuery, 0, 10, 100000, True)

      Return _dt_EmployeeProjectData

    End Function

    ''' <summary>
    ''' The WHERE 1=2 query matches no row, so Fill adds no data to the loaded table. Its role is to
    ''' give the command builder the SELECT it derives the write commands from.
    ''' </summary>
    Private Sub GetEmployeeProjectDataTableSchema()
      'to get the table schema for EmployeeProjectData
      _da_EmployeeProjectData = New OleDbDataAdapter("SELECT * FROM EmployeeProjectData WHERE 1=2;", _Connection)
      ' A failed first Fill is retried once after a one-second pause. A second failure is not
      ' caught here.
      Try
        _da_EmployeeProjectData.Fill(_dt_EmployeeProjectData)
      Catch ex As Exception
        'To handle error "Exception has been thrown by the target of an invocation"
        'First time application performs initialisation and here
        'it shows connection; due to which it says target of
        'invocation
        System.Threading.Thread.Sleep(1000)
        _da_EmployeeProjectData.Fill(_dt_EmployeeProjectData)
      End Try

      ' The guard keeps to one builder per instance, so calling this again does not attach a
      ' second builder to the adapter.
      If _cb_Transaction Is Nothing Then
        _cb_Transaction = New OleDbCommandBuilder(_da_EmployeeProjectData)
        ' With OverwriteChanges, the generated UPDATE and DELETE find rows by primary key alone. A
        ' row changed elsewhere since loading is overwritten instead of raising a concurrency
        ' error.
        _cb_Transaction.ConflictOption = ConflictOption.OverwriteChanges
      End If

    End Sub


    ''' <summary>
    ''' Returns True when no cached row has the current project, employee and the given ID, and
    ''' callers treat True as permission to write. Returns False with a message when such a row
    ''' exists, or when project or employee is empty. Only rows in the cache are searched, so the
    ''' answer depends on the filter used for the last load.
    ''' </summary>
    Private Function CheckForDuplicateRecord(ByVal ID As String) As Boolean
      'It is assumed that the caller of this function has previously but not now validated
      'that the selected projectid and employeeid combination is not a duplicate of any
      'other combination. This is going to be an ad-hoc check more than anything else
      If _ProjectID.Equals(String.Empty) Or _EmployeeID.Equals(String.Empty) Then
        _RtnMessage = "Please enter all the required fields."
        Return False
      End If

      ' Goes through the public property, which reloads using the current query.
      If _dt_EmployeeProjectData Is Nothing Then
        _dt_EmployeeProjectData = GetEmployeeProjectData
      End If
      ' Values pass through SqlQuote because DataTable filter expressions also delimit strings
      ' with single quotes. Project P1, employee E1 and ID A1 give ProjectID='P1' AND
      ' EmployeeID='E1' AND ID='A1'.
      Dim rowsTmp() As DataRow = _dt_EmployeeProjectData.Select("ProjectID='" & SqlQuote(_ProjectID) & "' AND EmployeeID='" & SqlQuote(_EmployeeID) & "' AND ID='" & SqlQuote(ID) & "'")

      If rowsTmp.Length() = 0 Then
        Return True
      Else
        _RtnMessage = "Duplicate records not allowed."
        Return False
      End If

    End Function

    ''' <summary>
    ''' Adds up to two rows in one call: an activity row when ActivityID is set, then an expense row
    ''' when ExpenseID is set. Each row gets a fresh GUID and is saved by its own adapter Update.
    ''' Both share the staged project, employee, dates, priority, delay, predecessor, progress,
    ''' notification and memo.
    ''' </summary>
    Public Function InsertRecord() As Boolean
      Dim dataRow As DataRow
      Dim stringToCheck As String = String.Empty
      ' Checked before any load or write, so nothing changes when project or employee is empty.
      If _ProjectID.Length() = 0 Or _EmployeeID.Length() = 0 Then
        _RtnMessage = "Please enter all the required fields."
        Return False
      End If

      ' Loads only when no cache exists; an empty cache is used as it is.
      If _dt_EmployeeProjectData Is Nothing Then
        _dt_EmployeeProjectData = _getEmployeeProjectData()
      End If
      Dim rtnValue As Boolean = False
      Try

        If _ActivityID.Length > 0 Then
          _IsExpense = 0  'for activities
          dataRow = _dt_EmployeeProjectData.NewRow()
          ' Reading the key back from the row gives _LineID the value actually stored. A caller
          ' can use it for a later update or delete.
          dataRow("LineID") = Guid.NewGuid
          _LineID = dataRow("LineID")
          ' Text from ' |. ' onward is dropped, so 'P100 |. Main office' is stored as 'P100'. The
          ' marker must sit past index 0; a value that starts with it is kept whole. The field
          ' itself is shortened, so later reads of ProjectID return the short form.
          If _ProjectID.IndexOf(" |. ") > 0 Then
            _ProjectID = _ProjectID.Substring(0, _ProjectID.IndexOf(" |. "))
          End If
          dataRow("ProjectID") = _ProjectID
          If _EmployeeID.IndexOf(" |. ") > 0 Then
            _EmployeeID = _EmployeeID.Substring(0, _EmployeeID.IndexOf(" |. "))
          End If
          dataRow("EmployeeID") = _EmployeeID
          dataRow("IsExpense") = _IsExpense
          dataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
          ' Activity rows take their quantity from ControlHours; the expense branch uses
          ' ControlUnits.
          dataRow("Units") = _AUnits
          If _ActivityID.IndexOf(" |. ") > 0 Then
            _ActivityID = _ActivityID.Substring(0, _ActivityID.IndexOf(" |. "))
          End If
          dataRow("ID") = _ActivityID

          ' Activity rows take the item-group flag from IsGroup; expense rows use IsExpGroup.
          dataRow("IsItemGroup") = _IsGroup

          '----------------------APr2019------------------------------
          dataRow("IsEmployeeGroup") = _IsEmpGroup
          '-----------------------APr2019-----------------------------

          If _StartDate <> "" Then   'April2018
            dataRow("StartDate") = _StartDate
          Else
            dataRow("StartDate") = DBNull.Value
          End If
          If _EndDate <> "" Then
            dataRow("EndDate") = _EndDate
          Else
            dataRow("EndDate") = DBNull.Value
          End If

          ' Empty dates, a zero priority and a Nothing predecessor are all stored as NULL, never
          ' as an empty string or zero.
          If _Priority <> 0 Then
            dataRow("Priority") = _Priority
          Else
            dataRow("Priority") = DBNull.Value
          End If

          dataRow("Delay") = _Delay
          If _PredecessorTask IsNot Nothing Then
            dataRow("PredecessorTask") = _PredecessorTask
          Else
            dataRow("PredecessorTask") = DBNull.Value
          End If

          dataRow("PercentComplete") = _PercentComplete
          dataRow("HasNotification") = _HasNotification
          ' AllocateMemo is stored as it is; an empty memo stays an empty string, not NULL.
          dataRow("TextMemo") = _AllocateMemo

          ' Update sends every pending change in the cached table, not just this new row. Other
          ' unsaved edits in the cache are written here too.
          _dt_EmployeeProjectData.Rows.Add(dataRow)
          _da_EmployeeProjectData.Update(_dt_EmployeeProjectData)
          ' Any nonempty marker lets the outcome check below report success.
          stringToCheck = "3"       'concatenation for return message
        End If

        ' Runs whether or not the activity branch ran, so setting both IDs yields two rows.
        ' _IsExpense is switched to -1 before the row is built.
        If _ExpenseID.Length > 0 Then
          _IsExpense = -1 'for expenses
          dataRow = _dt_EmployeeProjectData.NewRow()
          dataRow("LineID") = Guid.NewGuid
          _LineID = dataRow("LineID")
          If _ProjectID.IndexOf(" |. ") > 0 Then
            _ProjectID = _ProjectID.Substring(0, _ProjectID.IndexOf(" |. "))
          End If
          dataRow("ProjectID") = _ProjectID
          If _EmployeeID.IndexOf(" |. ") > 0 Then
            _EmployeeID = _EmployeeID.Substring(0, _EmployeeID.IndexOf(" |. "))
          End If
          dataRow("EmployeeID") = _EmployeeID
          dataRow("IsExpense") = _IsExpense
          dataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
          ' Expense rows take their quantity from ControlUnits and, below, their item-group flag
          ' from IsExpGroup.
          dataRow("Units") = _EUnits
          If _ExpenseID.IndexOf(" |. ") > 0 Then
            _ExpenseID = _ExpenseID.Substring(0, _ExpenseID.IndexOf(" |. "))
          End If
          dataRow("ID") = _ExpenseID

          dataRow("IsItemGroup") = _IsExpGroup

          '----------------------APr2019------------------------------
          dataRow("IsEmployeeGroup") = _IsEmpGroup
          '-----------------------APr2019-----------------------------


          If _StartDate <> "" Then    'April2018
            dataRow("StartDate") = _StartDate
          Else
            dataRow("StartDate") = DBNull.Value
          End If
          If _EndDate <> "" Then
            dataRow("EndDate") = _EndDate
          Else
            dataRow("EndDate") = DBNull.Value
          End If

          If _Priority <> 0 Then
            dataRow("Priority") = _Priority
          Else
            dataRow("Priority") = DBNull.Value
          End If
          dataRow("Delay") = _Delay
          If _PredecessorTask IsNot Nothing Then
            dataRow("PredecessorTask") = _PredecessorTask
          Else
            dataRow("PredecessorTask") = DBNull.Value
          End If

          dataRow("PercentComplete") = _PercentComplete
          dataRow("HasNotification") = _HasNotification
          dataRow("TextMemo") = _AllocateMemo

          _dt_EmployeeProjectData.Rows.Add(dataRow)
          _da_EmployeeProjectData.Update(_dt_EmployeeProjectData)
          stringToCheck = "3"
        End If
        'If success then return true else return false
        If stringToCheck = "1" Or stringToCheck = "2" Or stringToCheck = "12" Then
          _RtnMessage = "Some of the entries were not successfully saved as they would create duplicate entries."
          Return False
        ElseIf stringToCheck = "" Then
          ' Reached when neither ActivityID nor ExpenseID is set: the required fields passed but
          ' no row was written.
          _RtnMessage = "Incomplete entry."
          Return False
        End If
        _RtnMessage = "Data saved successfully."
        rtnValue = True
        Return rtnValue
      Catch ex As Exception
        ' On an exception, the provider's text becomes the message and unsaved rows are discarded.
        ' An activity row saved before the failure stays saved.
        _dt_EmployeeProjectData.RejectChanges()
        _RtnMessage = ex.Message
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Deletes the row whose LineID equals the staged key by running a built DELETE directly on the
    ''' connection, bypassing the adapter. The cached table keeps the row until the next load.
    ''' </summary>
    Public Function DeleteRecord() As Boolean
      ' LineID must be set. This line runs before the Try, so ToString on Nothing throws to the
      ' caller instead of becoming a message.
      Dim lineIdValue As String = _LineID.ToString()
      Dim lineDelQuery As String = _DelQuery
      Try
        If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
          ' Access takes the key as a guid literal, SQL Server as quoted text. A LineID
          ' that is not a GUID throws inside GuidText and is reported as a delete error.
          lineDelQuery += "{guid {" + GuidText(lineIdValue) + "}}"
        Else
          lineDelQuery += "'{" + GuidText(lineIdValue) + "}'"
        End If
        ' Success here means only that gf_ExecuteQuery returned without throwing; its result is
        ' not read.
        mdlGDataAccess.gf_ExecuteQuery(_Connection, lineDelQuery)
        _RtnMessage = "Data deleted successfully."
        Return True
      Catch ex As Exception
        ' The provider's error text is not kept. Any caught failure, including a LineID that is
        ' not a GUID, gives this fixed message.
        _RtnMessage = "An Error Occurred while deleting an entry."
        Return False
      Finally

      End Try
    End Function

    ''' <summary>
    ''' Edits the cached row whose LineID matches the staged key, then saves the whole table through
    ''' the adapter. With lb_UpdateBasicData True, it also rewrites the project, employee, ID,
    ''' expense flag and group flags in branches that would otherwise leave them alone.
    ''' </summary>
    Public Function UpdateRecord(Optional ByVal lb_UpdateBasicData As Boolean = False) As Boolean
      Dim ldr_Rows() As DataRow
      Dim lb_Success As Boolean = False
      Dim lstr_stringToCheck As String = String.Empty

      If _ProjectID.Equals(String.Empty) Or _EmployeeID.Equals(String.Empty) Then
        _RtnMessage = "Please enter all the required fields."
        Return False
      End If

      ' Reloads with the current query when the cache is missing or empty, so a filter set by
      ' EmployeeID or ProjectID takes effect here.
      If (_dt_EmployeeProjectData Is Nothing) OrElse (_dt_EmployeeProjectData.Rows.Count = 0) Then
        _dt_EmployeeProjectData = _getEmployeeProjectData()
      End If

      ldr_Rows = Nothing
      ' The match uses the string form of _LineID without quoting. A Nothing key throws here,
      ' outside any Try.
      ldr_Rows = _dt_EmployeeProjectData.Select("LineID='" & _LineID.ToString() & "'")

      ' When no row matches, nothing is edited. The Update below still runs, and the method
      ' returns True with the required-fields message.
      If ldr_Rows.Length > 0 Then
        ' BeginEdit holds off change events and constraint checks until EndEdit, so the column
        ' writes count as one edit of the row.
        ldr_Rows(0).BeginEdit()
        'to update the activity part
        If _ActivityID.Trim.Length > 0 Then
          ' True means no cached row has this project, employee and activity, as when one of them
          ' is being changed. Moving a row from A1 to an unused A2 rewrites the identity columns
          ' but leaves StartDate and EndDate as they were. When the row keeps its own values, it
          ' matches itself, the check returns False, and the Else branch updates quantity and
          ' dates instead.
          If CheckForDuplicateRecord(_ActivityID) Then
            _IsExpense = 0    'for activities
            ldr_Rows(0)("ProjectID") = _ProjectID
            ldr_Rows(0)("EmployeeID") = _EmployeeID
            ldr_Rows(0)("ID") = _ActivityID
            ldr_Rows(0)("IsExpense") = _IsExpense
            ldr_Rows(0)("Units") = _AUnits


            ' Group flags change only for basic-data callers; other callers keep the flags already
            ' on the row.
            If lb_UpdateBasicData = True Then  'Cases where this call is from Basic Team Member Info &
              ldr_Rows(0)("IsItemGroup") = _IsGroup
              ldr_Rows(0)("IsEmployeeGroup") = _IsEmpGroup 'AP2019
            End If

            If _Priority <> 0 Then
              ldr_Rows(0)("Priority") = _Priority
            Else
              ldr_Rows(0)("Priority") = DBNull.Value
            End If


            ldr_Rows(0)("Delay") = _Delay
            If _PredecessorTask IsNot Nothing Then
              ldr_Rows(0)("PredecessorTask") = _PredecessorTask
            Else
              ldr_Rows(0)("PredecessorTask") = DBNull.Value
            End If

            ldr_Rows(0)("PercentComplete") = _PercentComplete
            ldr_Rows(0)("HasNotification") = _HasNotification
            ldr_Rows(0)("TextMemo") = _AllocateMemo

            lb_Success = True
          Else
            ' Identity columns are rewritten only for basic-data calls; other callers change just
            ' the quantity, dates and scheduling fields. The duplicate message set by the check is
            ' replaced at the end of the method.
            If lb_UpdateBasicData = True Then  'Cases where this call is from Basic Team Member Info &
              _IsExpense = 0    'for activities
              ldr_Rows(0)("ProjectID") = _ProjectID
              ldr_Rows(0)("EmployeeID") = _EmployeeID
              ldr_Rows(0)("ID") = _ActivityID
              ldr_Rows(0)("IsExpense") = _IsExpense
              ldr_Rows(0)("IsItemGroup") = _IsGroup
              ldr_Rows(0)("IsEmployeeGroup") = _IsEmpGroup  'AP2019
            End If
            ' Units are rewritten on this path whatever lb_UpdateBasicData is.
            ldr_Rows(0)("Units") = _AUnits
            '-------------------APR2018-------------------
            If _StartDate <> "" Then   'April2018
              ldr_Rows(0)("StartDate") = _StartDate
            Else
              ldr_Rows(0)("StartDate") = DBNull.Value
            End If
            If _EndDate <> "" Then
              ldr_Rows(0)("EndDate") = _EndDate
            Else
              ldr_Rows(0)("EndDate") = DBNull.Value
            End If
            '----------------APR2018--------------------

            If _Priority <> 0 Then
              ldr_Rows(0)("Priority") = _Priority
            Else
              ldr_Rows(0)("Priority") = DBNull.Value
            End If


            ldr_Rows(0)("Delay") = _Delay
            If _PredecessorTask IsNot Nothing Then
              ldr_Rows(0)("PredecessorTask") = _PredecessorTask
            Else
              ldr_Rows(0)("PredecessorTask") = DBNull.Value
            End If

            ldr_Rows(0)("PercentComplete") = _PercentComplete
            ldr_Rows(0)("HasNotification") = _HasNotification
            ldr_Rows(0)("TextMemo") = _AllocateMemo

            lb_Success = True
          End If
        End If
        'to update the expense part
        If _ExpenseID.Trim.Length > 0 Then
          ' Writes to the same row as the activity branch, and its values land last. ActivityID A1
          ' with ExpenseID E1 leaves ID E1, IsExpense -1 and Units from ControlUnits.
          If CheckForDuplicateRecord(_ExpenseID) Then
            _IsExpense = -1   'for expense
            ldr_Rows(0)("ProjectID") = _ProjectID
            ldr_Rows(0)("EmployeeID") = _EmployeeID
            ldr_Rows(0)("ID") = _ExpenseID
            ldr_Rows(0)("IsExpense") = _IsExpense
            ldr_Rows(0)("Units") = _EUnits

            If lb_UpdateBasicData = True Then  'Cases where this call is from Basic Team Member Info & Skill
              ldr_Rows(0)("IsItemGroup") = _IsExpGroup
              ldr_Rows(0)("IsEmployeeGroup") = _IsEmpGroup  'AP2019
            End If
            If _Priority <> 0 Then
              ldr_Rows(0)("Priority") = _Priority
            Else
              ldr_Rows(0)("Priority") = DBNull.Value
            End If
            ldr_Rows(0)("Delay") = _Delay
            If _PredecessorTask IsNot Nothing Then
              ldr_Rows(0)("PredecessorTask") = _PredecessorTask
            Else
              ldr_Rows(0)("PredecessorTask") = DBNull.Value
            End If

            ldr_Rows(0)("PercentComplete") = _PercentComplete
            ldr_Rows(0)("HasNotification") = _HasNotification
            ldr_Rows(0)("TextMemo") = _AllocateMemo

            lb_Success = True
          Else
            If lb_UpdateBasicData = True Then  'Cases where this call is from Basic Team Member Info & Skill
              _IsExpense = -1   'for expense
              ldr_Rows(0)("ProjectID") = _ProjectID
              ldr_Rows(0)("EmployeeID") = _EmployeeID
              ldr_Rows(0)("ID") = _ExpenseID
              ldr_Rows(0)("IsExpense") = _IsExpense
              ldr_Rows(0)("IsItemGroup") = _IsExpGroup
              ldr_Rows(0)("IsEmployeeGroup") = _IsEmpGroup  'AP2019
            End If
            ldr_Rows(0)("Units") = _EUnits

            '-------------------APR2018-------------------
            If _StartDate <> "" Then   'April2018
              ldr_Rows(0)("StartDate") = _StartDate
            Else
              ldr_Rows(0)("StartDate") = DBNull.Value
            End If
            If _EndDate <> "" Then
              ldr_Rows(0)("EndDate") = _EndDate
            Else
              ldr_Rows(0)("EndDate") = DBNull.Value
            End If
            '----------------APR2018--------------------
            If _Priority <> 0 Then
              ldr_Rows(0)("Priority") = _Priority
            Else
              ldr_Rows(0)("Priority") = DBNull.Value
            End If
            ldr_Rows(0)("Delay") = _Delay
            If _PredecessorTask IsNot Nothing Then
              ldr_Rows(0)("PredecessorTask") = _PredecessorTask
            Else
              ldr_Rows(0)("PredecessorTask") = DBNull.Value
            End If

            ldr_Rows(0)("PercentComplete") = _PercentComplete
            ldr_Rows(0)("HasNotification") = _HasNotification
            ldr_Rows(0)("TextMemo") = _AllocateMemo

            lb_Success = True
          End If
        End If

        ' Stamped whenever a matching row was found, even if neither branch ran, so a call with no
        ' IDs still updates the row's UTC time.
        ldr_Rows(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
        ldr_Rows(0).EndEdit()

      End If
      Try

        ' Sends every pending change in the cache, including edits made before this call.
        _da_EmployeeProjectData.Update(_dt_EmployeeProjectData)
        ' lb_Success picks only the message; the return value is True whenever Update does not
        ' throw.
        If lb_Success = True Then
          _RtnMessage = " Data Updated successfully."
        Else
          _RtnMessage = "Please enter all the required fields."
        End If

        UpdateRecord = True
      Catch ex As Exception
        _RtnMessage = ex.Message
        UpdateRecord = False
      End Try

    End Function

    ''' <summary>
    ''' Returns the Units of the cached row for the current project, employee and the given ID, and
    ''' copies it into both ControlHours and ControlUnits. A False from CheckForDuplicateRecord is
    ''' taken to mean that row exists. With no match, the function ends without a Return and yields
    ''' 0.
    ''' </summary>
    Public Function GetUnits(ByVal ID As String) As Double
      Dim ldrEmployeeProjectData() As DataRow
      If Not CheckForDuplicateRecord(ID) Then
        ldrEmployeeProjectData = _dt_EmployeeProjectData.Select("ProjectID='" & SqlQuote(_ProjectID) & "' AND EmployeeID='" & SqlQuote(_EmployeeID) & "' AND ID='" & SqlQuote(ID) & "'")
        If ldrEmployeeProjectData.Length > 0 Then
          ' Both staged quantities are overwritten, whichever kind of row it is.
          _EUnits = ldrEmployeeProjectData(0)("Units")
          _AUnits = ldrEmployeeProjectData(0)("Units")
          Return ldrEmployeeProjectData(0)("Units")
        End If
      End If
    End Function

    ''' <summary>
    ''' Finds the quantity allocated to an employee for one activity (IsExpense 0) or expense
    ''' (IsExpense -1) on a project as of pDate, and how much is already logged. It tries four
    ''' shapes in turn: direct employee and item, employee with an item group, employee group with
    ''' the item, then both groups. The first stage whose active Units sum is positive fills the
    ''' ByRef outputs and ends the call.
    ''' </summary>
    Public Sub GetControlHoursUnits(ByVal strProjectID As String, ByVal strEmpVendID As String, ByVal strID As String, ByVal IsExpense As Integer, ByRef HoursUnitsAlreadyLogged As Double, ByRef ControlHoursUnits As Double, ByRef ControlHoursUnitsPresent As Boolean, ByVal strTEELID As String, ByVal pDate As String)
      ' Fallback bounds for the logged-total window, used when every matched allocation has a NULL
      ' start or end date.
      Const BadDate As String = "01/01/1970"
      Const BadEndDate As String = "01/01/2090"
      Dim DT1 As DataTable
      Dim LowerLimit As String
      Dim UpperLimit As String
      Dim ActualHours As String
      Dim AGID As String
      Dim EGID As String
      Dim AGXGID As String
      Dim SQL As String
      Dim lstr_XG As String

      'April2018
      Try
        ' An empty pDate becomes today, as text in the current culture, before MakeUSDATE formats
        ' it.
        If pDate = "" Then
          pDate = Today.ToString()
        End If

        '----------------------------------check if the employee is assigned individually to do the activity at the level of Employee Project Data itself
        SQL = "SELECT SUM(Units) as Hours, Min(StartDate) as mStartDate, Max(EndDate) as mEndDate FROM EmployeeProjectData "
        ' Stage one: allocations made directly to this employee for this exact ID and active on
        ' pDate. Active means the start is on or before pDate and the end on or after it, with
        ' NULL counting as open on that side.
        SQL = SQL & "WHERE ((IsExpense=" & IsExpense & ") AND (ProjectID='" & SqlQuote(strProjectID.Trim()) & "') "


        If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
          ' SQL Server gets the date as a quoted string; Access gets it as a #...# date literal.
          SQL = SQL & "AND (StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR StartDate IS NULL) "  'April2018
          SQL = SQL & "AND (EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EndDate IS NULL) "  'April2018
        Else
          SQL = SQL & "AND (StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR StartDate IS NULL) "  'April2018
          SQL = SQL & "AND (EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EndDate IS NULL) "  'April2018
        End If

        SQL = SQL & "AND (EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "') AND (ID='" & SqlQuote(strID.Trim()) & _
                                           "')) "

        ' With no GROUP BY the aggregate returns one row, and HAVING removes it when the sum is
        ' not positive or nothing matched. An empty result sends control on to the next stage.
        SQL = SQL & "HAVING (Sum(Units) > 0);"

        '---------------------------AP2019
        DT1 = mdlGDataAccess.gf_GetDataTable(_Connection, SQL, 0, 0, 0, True)

        If DT1 IsNot Nothing Then

          If DT1.Rows.Count > 0 Then
            If IsDBNull(DT1.Rows(0).Item("Hours")) = False Then
              ActualHours = DT1.Rows(0).Item("Hours")
            Else
              ActualHours = "0"
            End If
            If IsDBNull(DT1.Rows(0).Item("mStartDate")) = False Then
              LowerLimit = DT1.Rows(0).Item("mStartDate")
            Else
              LowerLimit = BadDate
            End If
            If IsDBNull(DT1.Rows(0).Item("mEndDate")) = False Then    'Apr2018
              UpperLimit = DT1.Rows(0).Item("mEndDate")
            Else
              UpperLimit = BadEndDate
            End If
            ' ActualHours holds the sum as text and is converted for this comparison; a sum of 40
            ' makes this stage win.
            If ActualHours > 0 Then
              ControlHoursUnitsPresent = True
              ControlHoursUnits = ActualHours


              ' The window runs from the earliest start to the latest end of the matched
              ' allocations. Starts on day 1 and day 10 with ends on day 31 and day 60 give a
              ' window from day 1 to day 60.
              If IsExpense = 0 Then
                SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry "
                SQL = SQL & "WHERE ((ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "') "
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (TEDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (TEDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (TEDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (TEDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If

                SQL = SQL & "AND ActivityID='" & SqlQuote(strID.Trim()) & "' "

                ' strTEELID names one entry to leave out of the total. On Access it must parse as
                ' a GUID, or GuidText throws and the handler at the end takes over.
                If strTEELID <> "" Then

                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND TEID <> '{" & SqlQuote(strTEELID.Trim()) & "}' "
                  Else
                    SQL = SQL & "AND TEID <> {guid {" & GuidText(strTEELID) & "}} "
                  End If
                End If
                SQL = SQL & ");"

              ElseIf IsExpense = -1 Then
                SQL = "SELECT SUM(ExpenseLog.ELUnits) FROM ExpenseLog "
                SQL = SQL & "WHERE (ProjectID='" & SqlQuote(strProjectID.Trim()) & "' "
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (ELDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (ELDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (ELDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (ELDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "' AND ExpID='" & SqlQuote(strID.Trim()) & "' "
                  If strTEELID <> "" Then
                    SQL = SQL & "AND ELID <> '{" & SqlQuote(strTEELID.Trim()) & "}' "
                  End If
                  SQL = SQL & ");"
                Else
                  SQL = SQL & "AND EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "' AND ExpID='" & SqlQuote(strID.Trim()) & "' "
                  If strTEELID <> "" Then
                    SQL = SQL & "AND ELID <> {guid {" & GuidText(strTEELID) & "}} "
                  End If
                  SQL = SQL & ");"
                End If
              End If
              ' The scalar comes back as text; an empty result counts as 0.
              lstr_XG = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, _Connection)
              If lstr_XG <> "" Then
                HoursUnitsAlreadyLogged = lstr_XG
              Else
                HoursUnitsAlreadyLogged = 0
              End If
              ' The first stage that qualifies ends the call; later stages run only when this one
              ' found no positive sum.
              Exit Sub
            End If
          End If
        End If

        '---------------------------AP2019
        'Add code to check group here
        If IsExpense = 0 Then
          ' Stage two: allocations to this employee whose ID is a group. The join keeps only
          ' groups whose detail lists this activity in ActivityGroupDetail, or this expense in
          ' ExpenseGroupDetail in the Else branch.
          SQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, " & _
                             "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData " & _
          "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID " & _
            "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (EmployeeProjectData.EmployeeID='" & _
            SqlQuote(strEmpVendID.Trim()) & "') "
          '----------------------------April2018
          If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          Else
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          End If

          ' IsEmployeeGroup = 0 with IsItemGroup <> 0 limits this stage to an individual employee
          ' assigned to an item group.
          SQL = SQL & "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) " & _
                     "AND (ActivityGroupDetail.ActivityID = '" & SqlQuote(strID.Trim()) & "')) " & _
                     "HAVING (Sum(Units) > 0);"

        Else

          SQL = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, " & _
                               "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData " & _
            "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID " & _
            "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (EmployeeID='" & _
                     SqlQuote(strEmpVendID.Trim()) & "') "
          '----------------------------April2018
          If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          Else
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          End If

          SQL = SQL & "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) " & _
                     "AND (ExpenseGroupDetail.ExpID = '" & SqlQuote(strID.Trim()) & "')) " & _
                     "HAVING (Sum(Units) > 0);"

        End If

        DT1 = Nothing
        'AP2019
        DT1 = mdlGDataAccess.gf_GetDataTable(_Connection, SQL, 0, 0, 0, True)

        If DT1 IsNot Nothing Then
          If DT1.Rows.Count > 0 Then
            If IsDBNull(DT1.Rows(0).Item("Hours")) = False Then
              ActualHours = DT1.Rows(0).Item("Hours")
            Else
              ActualHours = "0"
            End If
            If IsDBNull(DT1.Rows(0).Item("mStartDate")) = False Then
              LowerLimit = DT1.Rows(0).Item("mStartDate")
            Else
              LowerLimit = BadDate
            End If
            If IsDBNull(DT1.Rows(0).Item("mEndDate")) = False Then      'ApR2018
              UpperLimit = DT1.Rows(0).Item("mEndDate")
            Else
              UpperLimit = BadEndDate
            End If
            If ActualHours > 0 Then

              ControlHoursUnitsPresent = True
              ControlHoursUnits = ActualHours

              If IsExpense = 0 Then
                ' When several groups match, Hours sums all of them, while MAX keeps only the
                ' greatest group ID, and the logged total uses that one group.
                AGID = DT1.Rows(0).Item("AGXGID") & ""    'Check if aggrgate time must be displayed

                SQL = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                ' The logged total covers every activity in the group for this employee and
                ' project, not only strID. A group holding A1 and A2 counts time on both.
                SQL = SQL & "FROM TimeEntry INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                SQL = SQL & "WHERE (ActivityGroupDetail.AGID='" & SqlQuote(AGID) & "') "
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (TimeEntry.TEDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (TimeEntry.TEDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (TimeEntry.TEDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (TimeEntry.TEDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If
                If strTEELID <> "" Then
                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND (TimeEntry.TEID <> '{" & SqlQuote(strTEELID.Trim()) & "}') "
                  Else
                    SQL = SQL & "AND (TimeEntry.TEID <> {guid {" & GuidText(strTEELID) & "}}) "
                  End If
                End If
                SQL = SQL & "AND (TimeEntry.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (TimeEntry.EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "');"

              ElseIf IsExpense = -1 Then
                AGXGID = DT1.Rows(0).Item("AGXGID") & ""    'Check if aggrgate time must be displayed

                SQL = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                ' Expense counterpart: units on every expense in group AGXGID for this employee
                ' and project inside the window.
                SQL = SQL & "FROM ExpenseLog INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                SQL = SQL & "WHERE ((ExpenseGroupDetail.XGID='" & SqlQuote(AGXGID) & "') "
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (ExpenseLog.ELDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (ExpenseLog.ELDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (ExpenseLog.ELDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (ExpenseLog.ELDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If
                If strTEELID <> "" Then
                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND (ExpenseLog.ELID <> '{" & SqlQuote(strTEELID.Trim()) & "}') "
                  Else
                    SQL = SQL & "AND (ExpenseLog.ELID <> {guid {" & GuidText(strTEELID) & "}}) "
                  End If
                End If
                SQL = SQL & "AND (ExpenseLog.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (ExpenseLog.EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "'));"
              End If

              lstr_XG = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, _Connection)
              If lstr_XG <> "" Then
                HoursUnitsAlreadyLogged = lstr_XG
              Else
                HoursUnitsAlreadyLogged = 0
              End If
              Exit Sub
            End If
          End If
        End If
        'Add code to check group here
        If IsExpense = 0 Then
          '----------------------------------------April2018
          SQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, " & _
                                 "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData " & _
             "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID " & _
             "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') " & _
                     "AND (EmployeeGroupDetail.EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "') "

          '----------------------------April2018
          If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          Else
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          End If

          ' Stage three: allocations to an employee group that contains this employee, for this
          ' exact ID. The join maps EmployeeProjectData.EmployeeID to the group and
          ' EmployeeGroupDetail.EmployeeID to its member.
          SQL = SQL & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) " & _
                              "AND (EmployeeProjectData.ID = '" & SqlQuote(strID.Trim()) & "')) " & _
                              "HAVING (Sum(Units) > 0);"

        Else
          '----------------------------------------April2018
          SQL = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, " & _
                                 "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData " & _
             "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID " & _
             "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') " & _
                     "AND (EmployeeGroupDetail.EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "') "

          '----------------------------April2018
          If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          Else
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          End If

          SQL = SQL & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) " & _
                              "AND (EmployeeProjectData.ID = '" & SqlQuote(strID.Trim()) & "')) " & _
                              "HAVING (Sum(Units) > 0);"
        End If

        DT1 = Nothing
        'AP2019
        DT1 = mdlGDataAccess.gf_GetDataTable(_Connection, SQL, 0, 0, 0, True)

        If DT1 IsNot Nothing Then
          If DT1.Rows.Count > 0 Then
            If IsDBNull(DT1.Rows(0).Item("Hours")) = False Then
              ActualHours = DT1.Rows(0).Item("Hours")
            Else
              ActualHours = "0"
            End If
            If IsDBNull(DT1.Rows(0).Item("mStartDate")) = False Then
              LowerLimit = DT1.Rows(0).Item("mStartDate")
            Else
              LowerLimit = BadDate
            End If
            If IsDBNull(DT1.Rows(0).Item("mEndDate")) = False Then
              UpperLimit = DT1.Rows(0).Item("mEndDate")
            Else
              UpperLimit = BadEndDate
            End If
            If ActualHours > 0 Then

              ControlHoursUnitsPresent = True
              ControlHoursUnits = ActualHours

              If IsExpense = 0 Then
                EGID = DT1.Rows(0).Item("EGID") & ""    'Check if aggrgate time must be displayed

                SQL = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                ' Logged time here is summed over every member of group EGID for this activity and
                ' project, so the total includes time logged by the other members.
                SQL = SQL & "FROM TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID "
                SQL = SQL & "WHERE (EmployeeGroupDetail.EGID='" & SqlQuote(EGID) & "') "
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (TimeEntry.TEDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (TimeEntry.TEDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (TimeEntry.TEDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (TimeEntry.TEDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If
                If strTEELID <> "" Then

                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND (TimeEntry.TEID <> '{" & SqlQuote(strTEELID.Trim()) & "}') "
                  Else
                    SQL = SQL & "AND (TimeEntry.TEID <> {guid {" & GuidText(strTEELID) & "}}) "
                  End If
                End If
                SQL = SQL & "AND (TimeEntry.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (TimeEntry.ActivityID='" & SqlQuote(strID.Trim()) & "');"

              ElseIf IsExpense = -1 Then
                EGID = DT1.Rows(0).Item("EGID") & ""    'Check if aggrgate time must be displayed

                SQL = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                ' Expense counterpart: units logged by every member of EGID for this expense and
                ' project inside the window.
                SQL = SQL & "FROM ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID "
                SQL = SQL & "WHERE ((EmployeeGroupDetail.EGID='" & SqlQuote(EGID) & "') "
                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (ExpenseLog.ELDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (ExpenseLog.ELDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (ExpenseLog.ELDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (ExpenseLog.ELDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If
                If strTEELID <> "" Then

                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND (ExpenseLog.ELID <> '{" & SqlQuote(strTEELID.Trim()) & "}') "
                  Else
                    SQL = SQL & "AND (ExpenseLog.ELID <> {guid {" & GuidText(strTEELID) & "}}) "
                  End If
                End If
                SQL = SQL & "AND (ExpenseLog.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') AND (ExpenseLog.ExpID ='" & SqlQuote(strID.Trim()) & "'));"
              End If

              lstr_XG = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, _Connection)
              If lstr_XG <> "" Then
                HoursUnitsAlreadyLogged = lstr_XG
              Else
                HoursUnitsAlreadyLogged = 0
              End If
              Exit Sub
            End If
          End If
        End If

        'Add code to check if Groups of groups have the relevant item or not
        If IsExpense = 0 Then
          ' Stage four: an employee group assigned to an item group. One join requires this
          ' employee in the employee group, the other this item in the item group.
          SQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, " & _
                               "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData " & _
           "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) " & _
           "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID " & _
           "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') " & _
                   "AND (EmployeeGroupDetail.EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "') "

          If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          Else
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          End If

          SQL = SQL & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup <> 0) " & _
                     "AND (ActivityGroupDetail.ActivityID = '" & SqlQuote(strID.Trim()) & "')) " & _
                     "HAVING (Sum(Units) > 0);"
        Else
          '----------------------------------------------April2018
          SQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, " & _
                               "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData " & _
           "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) " & _
           "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID " & _
           "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & SqlQuote(strProjectID.Trim()) & "') " & _
                   "AND (EmployeeGroupDetail.EmployeeID='" & SqlQuote(strEmpVendID.Trim()) & "') "

          If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= '" & mdlGProc.MakeUSDATE(pDate, False) & "' OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          Else
            SQL = SQL & "AND (EmployeeProjectData.StartDate <= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.StartDate IS NULL) "  'April2018
            SQL = SQL & "AND (EmployeeProjectData.EndDate >= #" & mdlGProc.MakeUSDATE(pDate, False) & "# OR EmployeeProjectData.EndDate IS NULL) "  'April2018
          End If

          ' This expense variant requires both flags to equal -1, while the activity variant
          ' accepts any nonzero flag.
          SQL = SQL & "AND (EmployeeProjectData.IsEmployeeGroup = -1) AND (EmployeeProjectData.IsItemGroup = -1) " & _
                     "AND (ExpenseGroupDetail.ExpID = '" & SqlQuote(strID.Trim()) & "')) " & _
                     "HAVING (Sum(Units) > 0);"
        End If

        DT1 = Nothing
        'AP2019
        DT1 = mdlGDataAccess.gf_GetDataTable(_Connection, SQL, 0, 0, 0, True)

        If DT1 IsNot Nothing Then
          If DT1.Rows.Count > 0 Then
            If IsDBNull(DT1.Rows(0).Item("Hours")) = False Then
              ActualHours = DT1.Rows(0).Item("Hours")
            Else
              ActualHours = "0"
            End If
            If IsDBNull(DT1.Rows(0).Item("mStartDate")) = False Then
              LowerLimit = DT1.Rows(0).Item("mStartDate")
            Else
              LowerLimit = BadDate
            End If
            If IsDBNull(DT1.Rows(0).Item("mEndDate")) = False Then
              UpperLimit = DT1.Rows(0).Item("mEndDate")
            Else
              UpperLimit = BadEndDate
            End If
            If ActualHours > 0 Then

              ControlHoursUnitsPresent = True
              ControlHoursUnits = ActualHours

              If IsExpense = 0 Then
                EGID = DT1.Rows(0).Item("EGID") & ""    'Check if Employee aggrgate time must be displayed
                AGID = DT1.Rows(0).Item("AGXGID") & ""    'Check if Actviity aggrgate time must be displayed

                SQL = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                ' The logged total spans every member of EGID and every activity of AGID on this
                ' project.
                SQL = SQL & "FROM (TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                SQL = SQL & "INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                SQL = SQL & "WHERE (EmployeeGroupDetail.EGID='" & SqlQuote(EGID) & "') "
                SQL = SQL & "AND (ActivityGroupDetail.AGID='" & SqlQuote(AGID) & "') "

                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (TimeEntry.TEDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (TimeEntry.TEDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (TimeEntry.TEDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (TimeEntry.TEDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If
                If strTEELID <> "" Then

                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND (TimeEntry.TEID <> '{" & SqlQuote(strTEELID.Trim()) & "}') "
                  Else
                    SQL = SQL & "AND (TimeEntry.TEID <> {guid {" & GuidText(strTEELID) & "}}) "
                  End If
                End If
                SQL = SQL & "AND (TimeEntry.ProjectID='" & SqlQuote(strProjectID.Trim()) & "');"

              ElseIf IsExpense = -1 Then
                EGID = DT1.Rows(0).Item("EGID") & ""    'Check if Employee aggrgate time must be displayed
                AGXGID = DT1.Rows(0).Item("AGXGID") & ""    'Check if Activity aggrgate time must be displayed

                SQL = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                SQL = SQL & "FROM (ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                SQL = SQL & "INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                SQL = SQL & "WHERE ((EmployeeGroupDetail.EGID='" & SqlQuote(EGID) & "') "
                SQL = SQL & "AND (ExpenseGroupDetail.XGID='" & SqlQuote(AGXGID) & "') "

                If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                  SQL = SQL & "AND (ExpenseLog.ELDate >= '" & mdlGProc.MakeUSDATE(LowerLimit, False) & "') "
                  SQL = SQL & "AND (ExpenseLog.ELDate <= '" & mdlGProc.MakeUSDATE(UpperLimit, False) & "') "
                Else
                  SQL = SQL & "AND (ExpenseLog.ELDate >= #" & mdlGProc.MakeUSDATE(LowerLimit, False) & "#) "
                  SQL = SQL & "AND (ExpenseLog.ELDate <= #" & mdlGProc.MakeUSDATE(UpperLimit, False) & "#) "
                End If

                If strTEELID <> "" Then
                  If _DatabaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    SQL = SQL & "AND (ExpenseLog.ELID <> '{" & SqlQuote(strTEELID.Trim()) & "}') "
                  Else
                    SQL = SQL & "AND (ExpenseLog.ELID <> {guid {" & GuidText(strTEELID) & "}}) "
                  End If
                End If
                SQL = SQL & "AND (ExpenseLog.ProjectID='" & SqlQuote(strProjectID.Trim()) & "'));"
              End If

              lstr_XG = mdlGDataAccess.gf_ExecuteQueryScalar(SQL, _Connection)
              If lstr_XG <> "" Then
                HoursUnitsAlreadyLogged = lstr_XG
              Else
                HoursUnitsAlreadyLogged = 0
              End If
              Exit Sub
            End If
          End If
        End If
        ' Reached only when no stage found a positive sum. ControlHoursUnits and
        ' HoursUnitsAlreadyLogged keep the values the caller passed in.
        ControlHoursUnitsPresent = False

      Catch ex As Exception
        ' Failures go to mdlGProc.gp_ExceptionHandler and are not rethrown. The outputs keep
        ' whatever was assigned before the failure, and ControlHoursUnitsPresent is not reset.
        mdlGProc.gp_ExceptionHandler(ex, False, "")
      End Try
    End Sub

    ''' <summary>
    ''' Appends the text directly to the current load query, so it needs its own leading space and
    ''' connective, such as ' AND ...' after an EmployeeID filter. Call it after the filter setters,
    ''' which would discard it. It has no effect until the next load.
    ''' </summary>
    Public Sub CheckSecurityAccessToAllEmp(ByVal strQuery As String)
      _GetEmployeeProjectDataQuery &= strQuery
    End Sub

    ''' <summary>
    ''' Parses the value as a GUID and returns the 36-character hyphenated form without braces, so a
    ''' key given with or without braces comes out the same. Text that is not a GUID throws
    ''' FormatException, and Nothing throws on Trim.
    ''' </summary>
    Private Shared Function GuidText(ByVal value As String) As String
      Return New Guid(value.Trim()).ToString("D")
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted literal: O'Neil becomes
    ''' O''Neil. Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function SqlQuote(ByVal value As String) As String
      If value Is Nothing Then
        Return value
      End If
      Return value.Replace("'", "''")
    End Function

  End Class

End Namespace
