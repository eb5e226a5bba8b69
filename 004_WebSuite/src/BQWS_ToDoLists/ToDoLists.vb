Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Namespace BQWS_ToDoLists
Public Class ToDoLists

  Private _ToDoID As String
  Private _EntryType As Int16
  Private _LinkedRecordID As String
  Private _Subject As String
  Private _StartDate As Nullable(Of Date)
  Private _EndDate As Nullable(Of Date)
  Private _Priority As Int16
  Private _Status As String
  Private _PercentComplete As Double
  Private _RemindOn As Nullable(Of Date)
  Private _Notes As String
  Private _OwnerID As String
  Private _DateCompleted As Nullable(Of Date)
  Private _AssignedTo As String
  ''' <summary>
  ''' Nothing for a Date is Date.MinValue. Both InsertNewEntry and UpdateExistingEntry write this
  ''' field unconditionally, so an unset LastUpdated reaches the row as that value.
  ''' </summary>
  Private _LastUpdated As Date = Nothing
  Private _Connection As OleDbConnection = Nothing
  Private _databaseType As DataBaseType = DataBaseType.MSAccess

  Public Sub New(ByVal pConnection As OleDbConnection, ByVal pDatabaseType As DataBaseType)
    _Connection = pConnection
    _databaseType = pDatabaseType
    _ds_TODO = New DataSet()
    _dt_TODO = New DataTable()

    ' WHERE 1=2 matches no row, so Fill brings only the columns. InsertNewEntry relies on this for
    ' a NewRow that has every column and for an adapter that can generate the INSERT.
    Get_ToDoTable_Schema("SELECT * FROM ToDoTable WHERE 1=2")

  End Sub

  Private _da_TODO As OleDbDataAdapter = Nothing
  Private _ds_TODO As DataSet = Nothing
  Private _dt_TODO As DataTable = Nothing
  Private _cb_TODO As OleDbCommandBuilder = Nothing

  ''' <summary>
  ''' Replaces the adapter and command builder. The rows already in _dt_TODO are cleared before
  ''' Fill, since UpdateExistingEntry edits Rows(0) and relies on the table holding only the row
  ''' loaded here.
  ''' </summary>
  Private Sub Get_ToDoTable_Schema(ByVal sql As String)
    _da_TODO = New OleDbDataAdapter(sql, _Connection)
    _dt_TODO.Clear()
    _da_TODO.Fill(_dt_TODO)
    ' The builder derives INSERT, UPDATE and DELETE commands from the adapter's SELECT, so a new
    ' one is needed each time the adapter is replaced.
    _cb_TODO = New OleDbCommandBuilder(_da_TODO)
    ' With OverwriteChanges, the generated UPDATE matches the row by key only, so it writes even
    ' if the row changed in the database after loading.
    _cb_TODO.ConflictOption = ConflictOption.OverwriteChanges
  End Sub

  ''' <summary>
  ''' Parsing through Guid normalizes the text. Input such as
  ''' {0F8FAD5B-D9CB-469F-A165-70867728950E}, with or without braces, comes out as
  ''' 0f8fad5b-d9cb-469f-a165-70867728950e, so callers can add their own braces. Empty or non-GUID
  ''' text throws FormatException.
  ''' </summary>
  Private Shared Function ToGuidText(ByVal pValue As Object) As String
    Return New Guid(CStr(pValue)).ToString()
  End Function

#Region " Properties "

  Public Property ToDoID() As String
    Get
      Return _ToDoID
    End Get
    Set(ByVal value As String)
      _ToDoID = value
    End Set
  End Property

  Public Property EntryType() As Int16
    Get
      Return _EntryType
    End Get
    Set(ByVal value As Int16)
      _EntryType = value
    End Set
  End Property

  Public Property LinkedRecordID() As String
    Get
      Return _LinkedRecordID
    End Get
    Set(ByVal value As String)
      _LinkedRecordID = value
    End Set
  End Property

  Public Property Subject() As String
    Get
      Return _Subject
    End Get
    Set(ByVal value As String)
      _Subject = value
    End Set
  End Property

  Public Property StartDate() As Nullable(Of Date)
    Get
      Return _StartDate
    End Get
    Set(ByVal value As Nullable(Of Date))
      _StartDate = value
    End Set
  End Property

  Public Property EndDate() As Nullable(Of Date)
    Get
      Return _EndDate
    End Get
    Set(ByVal value As Nullable(Of Date))
      _EndDate = value
    End Set
  End Property

  Public Property Priority() As Int16
    Get
      Return _Priority
    End Get
    Set(ByVal value As Int16)
      _Priority = value
    End Set
  End Property

  Public Property Status() As String
    Get
      Return _Status
    End Get
    Set(ByVal value As String)
      _Status = value
    End Set
  End Property

  Public Property PercentComplete() As Double
    Get
      Return _PercentComplete
    End Get
    Set(ByVal value As Double)
      _PercentComplete = value
    End Set
  End Property

  Public Property RemindOn() As Nullable(Of Date)
    Get
      Return _RemindOn
    End Get
    Set(ByVal value As Nullable(Of Date))
      _RemindOn = value
    End Set
  End Property

  Public Property OwnerID() As String
    Get
      Return _OwnerID
    End Get
    Set(ByVal value As String)
      _OwnerID = value
    End Set
  End Property

  Public Property Notes() As String
    Get
      Return _Notes
    End Get
    Set(ByVal value As String)
      _Notes = value
    End Set
  End Property

  Public Property DateCompleted() As Nullable(Of Date)
    Get
      Return _DateCompleted
    End Get
    Set(ByVal value As Nullable(Of Date))
      _DateCompleted = value
    End Set
  End Property

  Public Property AssignedTo() As String
    Get
      Return _AssignedTo
    End Get
    Set(ByVal value As String)
      _AssignedTo = value
    End Set
  End Property

  Public Property LastUpdated() As Date
    Get
      Return _LastUpdated
    End Get
    Set(ByVal value As Date)
      _LastUpdated = value
    End Set
  End Property

#End Region

#Region " Functions "

  ''' <summary>
  ''' Uses its own temporary adapter and table, leaving _dt_TODO and _da_TODO untouched, and returns
  ''' True when at least one row matches. Only SQL gets the quoted-string form; every other type
  ''' uses the Access GUID literal.
  ''' </summary>
  Public Function CheckExisting(ByVal pToDoID As String) As Boolean
    Dim ldt_Temp As DataTable
    Dim lda_Temp As OleDbDataAdapter = Nothing

    If _databaseType = DataBaseType.SQL Then
      lda_Temp = New OleDbDataAdapter("SELECT * FROM ToDoTable WHERE ToDoID='{" & ToGuidText(pToDoID) & "}'", _Connection)
    Else
      lda_Temp = New OleDbDataAdapter("SELECT * FROM ToDoTable WHERE ToDoID={guid {" & ToGuidText(pToDoID) & "}}", _Connection)
    End If


    ldt_Temp = New DataTable()
    lda_Temp.Fill(ldt_Temp)

    If ldt_Temp.Rows.Count <= 0 Then
      ldt_Temp = Nothing

      Return False
    End If

    ldt_Temp = Nothing

    Return True

  End Function

  ''' <summary>
  ''' Only updates. When CheckExisting finds no row, the function ends without a Return, yields
  ''' False, and inserts nothing. With the default empty argument, ToGuidText throws, and nothing
  ''' here catches it.
  ''' </summary>
  Public Function SaveRecord(Optional ByVal pExistingToDoID As String = "") As Boolean

    If CheckExisting(pExistingToDoID) Then
      If _databaseType = DataBaseType.MSAccess Then
        ' Reloading with only this row is what lets UpdateExistingEntry take Rows(0) as the record
        ' to change.
        Get_ToDoTable_Schema("SELECT * FROM ToDoTable WHERE ToDoID = {guid {" & ToGuidText(pExistingToDoID) & "}};")
      ElseIf _databaseType = DataBaseType.SQL Then
        Get_ToDoTable_Schema("SELECT * FROM ToDoTable WHERE ToDoID = '{" & ToGuidText(pExistingToDoID) & "}';")
      End If
      If UpdateExistingEntry(pExistingToDoID) Then
        Return True

      End If
      Return False
    End If
  End Function

  ''' <summary>
  ''' Appends to whatever _dt_TODO holds at the time, either the empty schema table or a row loaded
  ''' by an earlier SaveRecord, and posts it through the current adapter. Any error is swallowed and
  ''' reported only as False.
  ''' </summary>
  Public Function InsertNewEntry(ByVal pGUID As String) As Boolean
    Dim lr_ToDo As DataRow

    lr_ToDo = _dt_TODO.NewRow()

    Try
      ' Stored exactly as passed, without the normalization ToGuidText applies in the queries.
      lr_ToDo.Item("ToDoID") = pGUID.ToString()
      lr_ToDo.Item("EntryType") = _EntryType
      lr_ToDo.Item("LinkedRecordID") = _LinkedRecordID
      lr_ToDo.Item("Subject") = _Subject
      ' Each nullable date without a value is written as DBNull, so unset dates become NULL
      ' columns.
      If _StartDate.HasValue Then
        lr_ToDo.Item("StartDate") = _StartDate
      Else
        lr_ToDo.Item("StartDate") = DBNull.Value
      End If
      If _EndDate.HasValue Then
        lr_ToDo.Item("EndDate") = _EndDate
      Else
        lr_ToDo.Item("EndDate") = DBNull.Value
      End If
      lr_ToDo.Item("Priority") = _Priority
      lr_ToDo.Item("Status") = _Status
      lr_ToDo.Item("PercentComplete") = _PercentComplete
      If _RemindOn.HasValue Then
        lr_ToDo.Item("RemindOn") = _RemindOn
      Else
        lr_ToDo.Item("RemindOn") = DBNull.Value
      End If
      lr_ToDo.Item("OwnerId") = _OwnerID
      lr_ToDo.Item("Notes") = _Notes
      If _DateCompleted.HasValue Then
        lr_ToDo.Item("DateCompleted") = _DateCompleted
      Else
        lr_ToDo.Item("DateCompleted") = DBNull.Value
      End If
      lr_ToDo.Item("AssignedTo") = _AssignedTo
      lr_ToDo.Item("LastUpdated") = _LastUpdated


      _dt_TODO.Rows.Add(lr_ToDo)
      ' Update sends an INSERT for the Added row and, on success, accepts it, leaving it in
      ' _dt_TODO as Unchanged. If the INSERT fails, the row stays Added, and a later Update on
      ' this instance sends it again unless SaveRecord reloads the table first.
      _da_TODO.Update(_dt_TODO)

      Return True
    Catch ex As Exception
      Return False
    End Try

  End Function

  Public Function UpdateExistingEntry(ByVal pGuid As String) As Boolean
    Dim lr_ToDo As DataRow

    ' Rows(0) is read before the Try, so an empty _dt_TODO throws to the caller instead of
    ' returning False.
    lr_ToDo = _dt_TODO.Rows(0)

    Try
      lr_ToDo.Item("Subject") = _Subject
      If _StartDate.HasValue Then
        lr_ToDo.Item("StartDate") = _StartDate
      Else
        lr_ToDo.Item("StartDate") = DBNull.Value
      End If
      If _EndDate.HasValue Then
        lr_ToDo.Item("EndDate") = _EndDate
      Else
        lr_ToDo.Item("EndDate") = DBNull.Value
      End If
      lr_ToDo.Item("Priority") = _Priority
      lr_ToDo.Item("Status") = _Status
      lr_ToDo.Item("PercentComplete") = _PercentComplete
      If _RemindOn.HasValue Then
        lr_ToDo.Item("RemindOn") = _RemindOn
      Else
        lr_ToDo.Item("RemindOn") = DBNull.Value
      End If
      lr_ToDo.Item("OwnerId") = _OwnerID
      lr_ToDo.Item("Notes") = _Notes
      If _DateCompleted.HasValue Then
        lr_ToDo.Item("DateCompleted") = _DateCompleted
      Else
        lr_ToDo.Item("DateCompleted") = DBNull.Value
      End If
      lr_ToDo.Item("AssignedTo") = _AssignedTo
      lr_ToDo.Item("LastUpdated") = _LastUpdated
      _da_TODO.Update(_dt_TODO)

      Return True
    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
      Return False
    End Try

  End Function
  Public Function DeleteEntry(ByVal pToDoID) As Boolean
    Dim ls_Sql As String = ""
    Try
      If _databaseType = DataBaseType.MSAccess Then
        ls_Sql = "DELETE FROM ToDoTable WHERE ToDoID={guid {" & ToGuidText(pToDoID) & "}};"
      ElseIf _databaseType = DataBaseType.SQL Then
        ls_Sql = "DELETE FROM ToDoTable WHERE ToDoID='{" & ToGuidText(pToDoID) & "}'"
      End If
      ' History is recorded only when the result is above zero, yet the function returns True even
      ' when no row matched.
      Dim lv_Result As Integer = gf_ExecuteQuery(_Connection, ls_Sql)

      If lv_Result > 0 Then
        ' The session's gs_UserID is read after the DELETE has run. Without it, the handler
        ' returns False although the row is already gone.
        gp_ChangeIDHistoryAddRecord(1, "ToDoTable", pToDoID, pToDoID, HttpContext.Current.Session("gs_UserID").ToString)
      End If
      Return True
    Catch ex As Exception
      gp_ExceptionHandler(ex, False, "")
      Return False
    End Try
  End Function

#End Region

End Class
End Namespace
