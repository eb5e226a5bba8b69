' Stand-in for System.Data.OleDb (Mono's own throws NotImplementedException, even from its finalizer).
' Global namespace, so the files' plain names find it before their Imports System.Data.OleDb.
' A JET/ACE connection string (Provider=Microsoft.Jet/ACE...;Data Source=file;Jet OLEDB:Database
' Password=...) opens the SQLite file at that path through Mono.Data.Sqlite, and the Access SQL sent
' to it goes through AccessSql.Translate. SQLite files carry no password, so that key is not used.
' Any other provider (SQLOLEDB) is handed on to SqlClient, its ? parameters named @p1, @p2, ...
' Data and reader classes: OleDbData.vb.
Imports System.Data.Common
Imports System.Text
Imports Mono.Data.Sqlite

Public Enum OleDbType
    [Integer] = 3
    Guid = 72
    VarWChar = 202
    LongVarWChar = 203
End Enum

Public Class OleDbException
    Inherits DbException
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class

Public Class OleDbConnectionStringBuilder
    Inherits DbConnectionStringBuilder
    Public Sub New(ByVal connectionString As String)
        MyBase.ConnectionString = connectionString
    End Sub
    Public ReadOnly Property DataSource As String
        Get
            Return Value("Data Source")
        End Get
    End Property
    Public ReadOnly Property Provider As String
        Get
            Return Value("Provider")
        End Get
    End Property
    Private Function Value(ByVal key As String) As String
        Dim v As Object = Nothing
        If TryGetValue(key, v) Then Return CStr(v)
        Return ""
    End Function
    ' A provider keyword that the string leaves out (or gives no value, such as an empty
    ' "Jet OLEDB:Database Password=") reads as the provider's default, "", as OLE DB's builder does.
    Default Public Overrides Property Item(ByVal keyword As String) As Object
        Get
            Return Value(keyword)
        End Get
        Set(ByVal value As Object)
            MyBase.Item(keyword) = value
        End Set
    End Property
End Class

Public Class OleDbConnection
    Inherits DbConnection

    Private _connectionString As String = ""
    Friend Inner As DbConnection
    Friend Pending As OleDbTransaction
    Friend ReadOnly Readers As New List(Of DbDataReader)
    Private _path As String
    Private Shared ReadOnly _idle As New Dictionary(Of String, Stack(Of DbConnection))

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(AccessFunction))
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(ByVal connectionString As String)
        _connectionString = connectionString
    End Sub

    Public Overrides Property ConnectionString As String
        Get
            Return _connectionString
        End Get
        Set(ByVal value As String)
            _connectionString = If(value, "")
        End Set
    End Property

    Public ReadOnly Property Provider As String
        Get
            Return New OleDbConnectionStringBuilder(_connectionString).Provider
        End Get
    End Property

    Friend ReadOnly Property IsJet As Boolean
        Get
            Return Not Provider.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return New OleDbConnectionStringBuilder(_connectionString).DataSource
        End Get
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            If Inner IsNot Nothing AndAlso Not IsJet Then Return Inner.Database
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("Invalid operation. The connection is closed.")
            ' For JET this is a fixed string, not read from the SQLite file; the OleDb class
            ' reports the version that the provider gives.
            If IsJet Then Return "04.00.0000"
            Return Inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            If Inner Is Nothing Then Return ConnectionState.Closed
            Return Inner.State
        End Get
    End Property

    Public Overrides Sub Open()
        If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
        Dim b As New OleDbConnectionStringBuilder(_connectionString)
        Try
            If IsJet Then
                _path = b.DataSource.Replace("\"c, "/"c)
                If Not IO.File.Exists(_path) Then Throw New IO.FileNotFoundException("Could not find file '" & b.DataSource & "'.")
                SyncLock _idle
                    If _idle.ContainsKey(_path) AndAlso _idle(_path).Count > 0 Then Inner = _idle(_path).Pop() : Return
                End SyncLock
                ' Journal Mode=Wal: Access lets one connection write while another still reads (a
                ' reader left open, then an UPDATE through the session's connection); SQLite does
                ' so in WAL mode.
                Inner = New SqliteConnection("Data Source=" & _path & ";FailIfMissing=True;Default Timeout=30;Journal Mode=Wal")
            Else
                b.Remove("Provider")
                Inner = New SqlClient.SqlConnection(b.ConnectionString)
            End If
            Inner.Open()
        Catch ex As Exception When Not TypeOf ex Is OleDbException
            Inner = Nothing
            Throw New OleDbException(ex.Message, ex)
        End Try
    End Sub

    ' A JET connection's SQLite connection, with no transaction of this connection left open, waits
    ' open (its readers closed) for the next Open of the same file: Mono aborts now and then when Mono.Data.Sqlite binds
    ' AccessFunction to a new SQLite connection while the delegates of closed ones are finalized.
    Public Overrides Sub Close()
        If Inner Is Nothing Then Return
        If IsJet AndAlso Inner.State = ConnectionState.Open AndAlso Pending Is Nothing Then
            For Each r As DbDataReader In Readers
                If Not r.IsClosed Then r.Close()
            Next
            Readers.Clear()
            SyncLock _idle
                If Not _idle.ContainsKey(_path) Then _idle(_path) = New Stack(Of DbConnection)
                _idle(_path).Push(Inner)
            End SyncLock
            Inner = Nothing
        Else
            Inner.Close()
            Pending = Nothing
        End If
    End Sub

    Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
        Inner.ChangeDatabase(databaseName)
    End Sub

    Public Shadows Function BeginTransaction() As OleDbTransaction
        Return CType(BeginDbTransaction(IsolationLevel.Unspecified), OleDbTransaction)
    End Function

    Public Shadows Function BeginTransaction(ByVal isolationLevel As IsolationLevel) As OleDbTransaction
        Return CType(BeginDbTransaction(isolationLevel), OleDbTransaction)
    End Function

    Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
        ' For JET the isolation level is dropped and SQLite's own transaction is begun, where
        ' OleDb hands the level to the provider. The transaction is kept in Pending so that Close
        ' closes the SQLite connection instead of pooling it.
        If IsJet Then Pending = New OleDbTransaction(Me, Inner.BeginTransaction()) : Return Pending
        Return New OleDbTransaction(Me, Inner.BeginTransaction(isolationLevel))
    End Function

    Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
        Return Inner.GetSchema(collectionName)
    End Function

    Public Shadows Function CreateCommand() As OleDbCommand
        Return New OleDbCommand("", Me)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return CreateCommand()
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Close() : Inner = Nothing
        MyBase.Dispose(disposing)
    End Sub
End Class

Public Class OleDbTransaction
    Inherits DbTransaction
    Private ReadOnly _connection As OleDbConnection
    Friend ReadOnly Inner As DbTransaction

    Friend Sub New(ByVal connection As OleDbConnection, ByVal inner As DbTransaction)
        _connection = connection
        Me.Inner = inner
    End Sub

    Public Shadows ReadOnly Property Connection As OleDbConnection
        Get
            Return _connection
        End Get
    End Property

    Protected Overrides ReadOnly Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
    End Property

    Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
        Get
            Return Inner.IsolationLevel
        End Get
    End Property

    Public Overrides Sub Commit()
        Inner.Commit()
        _connection.Pending = Nothing
    End Sub

    Public Overrides Sub Rollback()
        Inner.Rollback()
        _connection.Pending = Nothing
    End Sub
End Class

Public Class OleDbCommand
    Inherits DbCommand

    Private _connection As OleDbConnection
    Private _transaction As OleDbTransaction
    Private ReadOnly _parameters As New OleDbParameterCollection
    Private _text As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal cmdText As String)
        _text = cmdText
    End Sub

    Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
        _text = cmdText
        _connection = connection
    End Sub

    Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction)
        Me.New(cmdText, connection)
        _transaction = transaction
    End Sub

    Public Overrides Property CommandText As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = If(value, "")
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer = 30
    Public Overrides Property CommandType As CommandType = CommandType.Text
    Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both
    Public Overrides Property DesignTimeVisible As Boolean

    Public Shadows Property Connection As OleDbConnection
        Get
            Return _connection
        End Get
        Set(ByVal value As OleDbConnection)
            _connection = value
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
        Set(ByVal value As DbConnection)
            _connection = CType(value, OleDbConnection)
        End Set
    End Property

    Public Shadows Property Transaction As OleDbTransaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As OleDbTransaction)
            _transaction = value
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As DbTransaction)
            _transaction = CType(value, OleDbTransaction)
        End Set
    End Property

    Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
        Get
            Return _parameters
        End Get
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return _parameters
        End Get
    End Property

    ''' <summary>
    ''' Empty body: nothing is cancelled, where OleDbCommand.Cancel asks the provider to stop the
    ''' running command.
    ''' </summary>
    Public Overrides Sub Cancel()
    End Sub

    ''' <summary>
    ''' Empty body: the text is sent as it stands on each run, where OleDbCommand.Prepare has the
    ''' provider compile it first.
    ''' </summary>
    Public Overrides Sub Prepare()
    End Sub

    Public Shadows Function CreateParameter() As OleDbParameter
        Return New OleDbParameter
    End Function

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return New OleDbParameter
    End Function

    ''' <summary>The command for the connection's own provider, with the text and parameters.</summary>
    Private Function Build() As DbCommand
        If _connection Is Nothing Then Throw New InvalidOperationException("Connection property has not been initialized.")
        If _connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("Command requires an open and available Connection. The connection's current state is Closed.")
        Dim cmd As DbCommand = _connection.Inner.CreateCommand()
        cmd.CommandTimeout = CommandTimeout
        Dim text As String = _text
        If CommandType = CommandType.TableDirect Then text = "SELECT * FROM [" & text & "]"
        ' For JET, any CommandType other than TableDirect is not applied, and the Transaction
        ' property is neither checked nor passed on. OleDb throws InvalidOperationException when a
        ' command lacks the connection's pending transaction; here no such error comes, and the
        ' SQLite command runs inside that connection's transaction anyway.
        If _connection.IsJet Then
            cmd.CommandText = AccessSql.Translate(text)
            ' Only each Value goes across, by position; OleDbType, DbType, Size and Direction are
            ' not copied, so output and return parameters are never filled, unlike OleDb.
            For Each p As OleDbParameter In _parameters
                Dim sp As New SqliteParameter
                sp.Value = AccessSql.ToStored(p.Value)
                cmd.Parameters.Add(sp)
            Next
        Else
            If _transaction IsNot Nothing Then cmd.Transaction = _transaction.Inner
            cmd.CommandType = CommandType
            cmd.CommandText = NameMarkers(text)
            Dim k As Integer = 0
            For Each p As OleDbParameter In _parameters
                k += 1
                Dim sp As DbParameter = cmd.CreateParameter()
                sp.ParameterName = "@p" & k
                sp.Value = If(p.Value, DBNull.Value)
                cmd.Parameters.Add(sp)
            Next
        End If
        Return cmd
    End Function

    ''' <summary>Each ? outside quotes becomes @p1, @p2, ... for SqlClient.</summary>
    Private Shared Function NameMarkers(ByVal text As String) As String
        Dim sb As New StringBuilder, quote As Char = Nothing, k As Integer = 0
        For Each c As Char In text
            If quote <> Nothing Then
                If c = quote Then quote = Nothing
                sb.Append(c)
            ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
                quote = If(c = "["c, "]"c, c)
                sb.Append(c)
            ElseIf c = "?"c Then
                k += 1
                sb.Append("@p").Append(k)
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Shared Function Fail(ByVal ex As Exception) As Exception
        If TypeOf ex Is DbException AndAlso Not TypeOf ex Is OleDbException Then Return New OleDbException(ex.Message, ex)
        Return ex
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Try
            Using cmd = Build()
                ExecuteNonQuery = cmd.ExecuteNonQuery()
                If _connection.IsJet Then StoreNumbersAsDates(cmd)
            End Using
        Catch ex As Exception When Fail(ex) IsNot ex
            Throw Fail(ex)
        End Try
    End Function

    ''' <summary>Access stores a number written to a Date/Time column (gf_GetDecimalDate's
    ''' ToOADate), or a date's text written between quotes (MakeUSDATE's 1/15/2027), as that date:
    ''' after an INSERT or UPDATE, the table's date columns that hold either take the date's text
    ''' form.</summary>
    Private Shared Sub StoreNumbersAsDates(ByVal cmd As DbCommand)
        Dim m = RegularExpressions.Regex.Match(cmd.CommandText, "^\s*(?:INSERT\s+INTO|UPDATE)\s+""?(\w+)", RegularExpressions.RegexOptions.IgnoreCase)
        If Not m.Success Then Return
        Dim cols As New List(Of String)
        Using q = cmd.Connection.CreateCommand()
            q.CommandText = "SELECT name FROM pragma_table_info('" & m.Groups(1).Value & "') WHERE type LIKE 'DATE%'"
            Using r = q.ExecuteReader()
                While r.Read() : cols.Add("""" & r.GetString(0) & """") : End While
            End Using
            If cols.Count = 0 Then Return
            ' A number is taken as an OLE Automation day count. Adding 2415018.5 turns it into the
            ' Julian day number that strftime reads, with the fraction as the time of day, so 1.5
            ' comes out one day and twelve hours after that count's zero, with time part 12:00:00.
            ' Text with slashes goes through the acc CDATE function instead.
            q.CommandText = "UPDATE """ & m.Groups(1).Value & """ SET " &
                String.Join(", ", cols.Select(Function(c) c & " = CASE WHEN typeof(" & c & ") IN ('real', 'integer') THEN strftime('%Y-%m-%d %H:%M:%S', " & c & " + 2415018.5) WHEN " & c & " GLOB '[0-9]*/[0-9]*/[0-9]*' THEN acc('CDATE', " & c & ") ELSE " & c & " END")) &
                " WHERE " & String.Join(" OR ", cols.Select(Function(c) "typeof(" & c & ") IN ('real', 'integer') OR " & c & " GLOB '[0-9]*/[0-9]*/[0-9]*'"))
            q.ExecuteNonQuery()
        End Using
    End Sub

    Public Overrides Function ExecuteScalar() As Object
        Using r = ExecuteReader()
            If r.Read() AndAlso r.FieldCount > 0 Then Return r.GetValue(0)
            Return Nothing
        End Using
    End Function

    Public Shadows Function ExecuteReader() As OleDbDataReader
        Return ExecuteReader(CommandBehavior.Default)
    End Function

    Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
        Try
            If Not _connection.IsJet Then Return New OleDbDataReader(Build().ExecuteReader(behavior), False)
            Dim r As DbDataReader = Build().ExecuteReader(behavior And Not CommandBehavior.CloseConnection)
            _connection.Readers.RemoveAll(Function(o) o.IsClosed)
            _connection.Readers.Add(r)
            Return New OleDbDataReader(r, True, If(behavior.HasFlag(CommandBehavior.CloseConnection), _connection, Nothing), behavior.HasFlag(CommandBehavior.KeyInfo), _text)
        Catch ex As Exception When Fail(ex) IsNot ex
            Throw Fail(ex)
        End Try
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Return ExecuteReader(behavior)
    End Function
End Class

Public Class OleDbParameter
    Inherits DbParameter

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Object)
        ParameterName = name
        Me.Value = value
    End Sub

    Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
        ParameterName = name
        OleDbType = dataType
    End Sub

    Public Property OleDbType As OleDbType = OleDbType.VarWChar
    Public Overrides Property DbType As DbType = DbType.String
    Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
    Public Overrides Property IsNullable As Boolean
    Public Overrides Property ParameterName As String = ""
    Public Overrides Property Size As Integer
    Public Overrides Property SourceColumn As String = ""
    Public Overrides Property SourceColumnNullMapping As Boolean
    Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
    ''' <summary>
    ''' Setting Value leaves OleDbType at VarWChar and DbType at String; OleDbParameter infers both
    ''' from the value's type when they were not set.
    ''' </summary>
    Public Overrides Property Value As Object

    Public Overrides Sub ResetDbType()
        DbType = DbType.String
    End Sub
End Class

Public Class OleDbParameterCollection
    Inherits DbParameterCollection

    Private ReadOnly _list As New List(Of OleDbParameter)

    Public Overloads Function Add(ByVal value As OleDbParameter) As OleDbParameter
        _list.Add(value)
        Return value
    End Function

    Public Overloads Function Add(ByVal name As String, ByVal dataType As OleDbType) As OleDbParameter
        Return Add(New OleDbParameter(name, dataType))
    End Function

    Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
        Return Add(New OleDbParameter(name, value))
    End Function

    Public Overloads Overrides Function Add(ByVal value As Object) As Integer
        _list.Add(CType(value, OleDbParameter))
        Return _list.Count - 1
    End Function

    Public Overrides Sub AddRange(ByVal values As Array)
        For Each v In values : Add(v) : Next
    End Sub

    Public Overrides Sub Clear()
        _list.Clear()
    End Sub

    Public Overrides Function Contains(ByVal value As Object) As Boolean
        Return _list.Contains(TryCast(value, OleDbParameter))
    End Function

    Public Overrides Function Contains(ByVal value As String) As Boolean
        Return IndexOf(value) >= 0
    End Function

    Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
        CType(_list, ICollection).CopyTo(array, index)
    End Sub

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return _list.Count
        End Get
    End Property

    Public Overrides Function GetEnumerator() As IEnumerator
        Return _list.GetEnumerator()
    End Function

    Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
        Return _list(index)
    End Function

    Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
        Return _list(IndexOf(parameterName))
    End Function

    Public Overrides Function IndexOf(ByVal value As Object) As Integer
        Return _list.IndexOf(TryCast(value, OleDbParameter))
    End Function

    Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
        Return _list.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
        _list.Insert(index, CType(value, OleDbParameter))
    End Sub

    Public Overrides ReadOnly Property IsFixedSize As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsSynchronized As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SyncRoot As Object
        Get
            Return _list
        End Get
    End Property

    Public Overrides Sub Remove(ByVal value As Object)
        _list.Remove(CType(value, OleDbParameter))
    End Sub

    Public Overrides Sub RemoveAt(ByVal index As Integer)
        _list.RemoveAt(index)
    End Sub

    Public Overrides Sub RemoveAt(ByVal parameterName As String)
        _list.RemoveAt(IndexOf(parameterName))
    End Sub

    Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
        _list(index) = CType(value, OleDbParameter)
    End Sub

    Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
        _list(IndexOf(parameterName)) = CType(value, OleDbParameter)
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As OleDbParameter
        Get
            Return _list(index)
        End Get
        Set(ByVal value As OleDbParameter)
            _list(index) = value
        End Set
    End Property

    Default Public Shadows Property Item(ByVal parameterName As String) As OleDbParameter
        Get
            ' A name not in the collection makes IndexOf return -1 and List throw
            ' ArgumentOutOfRangeException, where OleDb throws IndexOutOfRangeException. The same
            ' holds for this setter and for GetParameter, SetParameter and RemoveAt by name.
            Return _list(IndexOf(parameterName))
        End Get
        Set(ByVal value As OleDbParameter)
            _list(IndexOf(parameterName)) = value
        End Set
    End Property
End Class
