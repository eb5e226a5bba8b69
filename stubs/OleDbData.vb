' Stand-in for System.Data.OleDb's data reader, data adapter and command builder (see OleDb.vb).
' The reader hands on the provider's reader; on SQLite, columns declared GUID or UNIQUEIDENTIFIER
' (kept as '{...}' text) come back as Guid, as they do from Access, and a date column that holds a
' number (Access's days since 1899-12-30, as gf_GetDecimalDate writes it) comes back as that date;
' columns declared REAL, which Mono.Data.Sqlite reads as Single, come back as the Double SQLite stores;
' an expression column whose first value is a date or a GUID in the stored text form comes back as
' dates or Guids (and an empty text in a GUID column as Null); in a result without rows, an expression
' column takes the type that Access gives its expression (AccessSql.ExpressionTypes).
Imports System.Data.Common

Public Class OleDbDataReader
    Inherits DbDataReader

    Private ReadOnly _inner As DbDataReader
    Private ReadOnly _guid As Boolean()
    Private ReadOnly _single As Boolean()
    ' Expression columns (no declared type) whose first value is a date in the stored text form,
    ' such as Access's date + days (StartDate + ProcessCounter): Access hands them back as dates.
    Private ReadOnly _date As Boolean()
    Private ReadOnly _typed As Type()
    ' The connection that Close closes (CommandBehavior.CloseConnection), through OleDbConnection.Close.
    Private ReadOnly _closes As OleDbConnection

    ' Whether the reader was asked for key information (CommandBehavior.KeyInfo, as the command
    ' builder asks): without it OleDb names no key columns, so DataTable.Load sets no primary key.
    Private ReadOnly _keyInfo As Boolean

    Friend Sub New(ByVal inner As DbDataReader, ByVal jet As Boolean, Optional ByVal closes As OleDbConnection = Nothing, Optional ByVal keyInfo As Boolean = True, Optional ByVal sql As String = Nothing)
        _inner = inner
        _closes = closes
        _keyInfo = keyInfo
        ReDim _guid(Math.Max(inner.FieldCount, 1) - 1)
        ReDim _single(Math.Max(inner.FieldCount, 1) - 1)
        ReDim _date(Math.Max(inner.FieldCount, 1) - 1)
        ReDim _typed(Math.Max(inner.FieldCount, 1) - 1)
        If jet Then
            Dim typed = If(sql Is Nothing OrElse inner.HasRows, Nothing, AccessSql.ExpressionTypes(sql))
            For i = 0 To inner.FieldCount - 1
                Dim t As String = If(inner.GetDataTypeName(i), "").ToUpperInvariant()
                ' An expression column (no declared type) whose first value is a GUID in its stored
                ' '{...}' text form, such as IIf(a.TransactionID IS NULL, b.TransactionID,
                ' a.TransactionID), or a date in the stored text form: Access hands back a Guid or a date.
                Dim first As String = If(t = "", FirstText(inner, i), Nothing)
                Dim d As Date
                _guid(i) = t.Contains("GUID") OrElse t.Contains("UNIQUEIDENTIFIER") OrElse (first IsNot Nothing AndAlso Text.RegularExpressions.Regex.IsMatch(first, "^\{[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{12}\}$"))
                _single(i) = inner.GetFieldType(i) Is GetType(Single)
                _date(i) = StoredDate(first, d)
                If typed IsNot Nothing AndAlso t = "" Then typed.TryGetValue(inner.GetName(i), _typed(i))
            Next
        End If
    End Sub

    ' The provider reads the first row before Read, so its value can be looked at here: the text it
    ' holds, or Nothing (no row, or not text).
    Private Shared Function FirstText(ByVal inner As DbDataReader, ByVal i As Integer) As String
        Try
            Return If(inner.HasRows, TryCast(inner.GetValue(i), String), Nothing)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Dim v As Object
        Try
            v = _inner.GetValue(ordinal)
            If _single(ordinal) AndAlso TypeOf v Is Single Then
                Try
                    Return _inner.GetDouble(ordinal)
                Catch ex As InvalidCastException
                    ' A value that a UNION's later part or an expression puts in the column as an
                    ' integer or a text, which GetDouble refuses: the number it reads as.
                    Return Double.Parse(CSng(v).ToString("R", Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture)
                End Try
            End If
        Catch ex As FormatException
            ' A date column holding text the provider can't read, such as '12/14/2026' that an
            ' UPDATE wrote between quotes (MakeUSDATE), or a number (gf_GetDecimalDate's
            ' ToOADate), is read as Access reads it. (No exception filter: Mono, running one that
            ' calls into SQLite while the exception unwinds, crashed the process now and then.)
            If Not _inner.GetDataTypeName(ordinal).ToUpperInvariant().StartsWith("DATE") Then Throw
            Try
                v = Date.Parse(_inner.GetString(ordinal), AccessSql.US)
            Catch exNumber As InvalidCastException
                v = Date.FromOADate(_inner.GetDouble(ordinal))
            End Try
        End Try
        Dim d As Date
        If _date(ordinal) AndAlso StoredDate(TryCast(v, String), d) Then Return d
        If _guid(ordinal) Then
            Dim g As Guid
            If TypeOf v Is String AndAlso Guid.TryParse(CStr(v), g) Then Return g
            If TypeOf v Is Byte() AndAlso CType(v, Byte()).Length = 16 Then Return New Guid(CType(v, Byte()))
            ' Access holds no '' in a GUID column: such an expression's '' (IIf(IsNull(POID),'',POID)
            ' after a first row with a GUID) reads as Null, which the column of Guids can store.
            If TypeOf v Is String AndAlso CStr(v) = "" Then Return DBNull.Value
        End If
        Return v
    End Function

    Public Overrides Function GetValues(ByVal values As Object()) As Integer
        Dim n = Math.Min(values.Length, FieldCount)
        For i = 0 To n - 1 : values(i) = GetValue(i) : Next
        Return n
    End Function

    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        If _typed(ordinal) IsNot Nothing Then Return _typed(ordinal)
        If _guid(ordinal) Then Return GetType(Guid)
        If _single(ordinal) Then Return GetType(Double)
        If _date(ordinal) Then Return GetType(Date)
        Return _inner.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetSchemaTable() As DataTable
        Dim t = _inner.GetSchemaTable()
        If t IsNot Nothing Then
            For Each row As DataRow In t.Rows
                Dim i = CInt(row("ColumnOrdinal"))
                If _guid(i) Then row("DataType") = GetType(Guid)
                If _single(i) Then row("DataType") = GetType(Double)
                If _date(i) Then row("DataType") = GetType(Date)
                If _typed(i) IsNot Nothing Then row("DataType") = _typed(i)
                If Not _keyInfo Then
                    ' A join's rows that share the first table's key were merged into one (the
                    ' manual invoice's lines, loaded with DataTable.Load, kept only the last).
                    If t.Columns.Contains("IsKey") Then row("IsKey") = False
                    If t.Columns.Contains("IsUnique") Then row("IsUnique") = False
                End If
            Next
        End If
        Return t
    End Function

    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return CType(GetValue(ordinal), Guid)
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return GetValue(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return GetValue(GetOrdinal(name))
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return _inner.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return _inner.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return _inner.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return _inner.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return _inner.RecordsAffected
        End Get
    End Property

    Public Overrides Sub Close()
        _inner.Close()
        If _closes IsNot Nothing Then _closes.Close()
    End Sub

    Public Overrides Function Read() As Boolean
        Return _inner.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return _inner.NextResult()
    End Function

    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return Convert.ToBoolean(GetValue(ordinal))
    End Function

    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return Convert.ToByte(GetValue(ordinal))
    End Function

    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return Convert.ToChar(GetValue(ordinal))
    End Function

    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return _inner.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return Convert.ToDateTime(GetValue(ordinal))
    End Function

    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return Convert.ToDecimal(GetValue(ordinal))
    End Function

    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return Convert.ToDouble(GetValue(ordinal))
    End Function

    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return Convert.ToSingle(GetValue(ordinal))
    End Function

    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return Convert.ToInt16(GetValue(ordinal))
    End Function

    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return Convert.ToInt32(GetValue(ordinal))
    End Function

    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return Convert.ToInt64(GetValue(ordinal))
    End Function

    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return _inner.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return _inner.GetOrdinal(name)
    End Function

    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return Convert.ToString(GetValue(ordinal))
    End Function

    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return _inner.IsDBNull(ordinal)
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return New DbEnumerator(Me)
    End Function
End Class

Public Class OleDbRowUpdatingEventArgs
    Inherits RowUpdatingEventArgs
    Public Sub New(ByVal row As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping)
        MyBase.New(row, command, statementType, tableMapping)
    End Sub
End Class

Public Class OleDbRowUpdatedEventArgs
    Inherits RowUpdatedEventArgs
    Public Sub New(ByVal row As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping)
        MyBase.New(row, command, statementType, tableMapping)
    End Sub
End Class

Public Class OleDbDataAdapter
    Inherits DbDataAdapter
    Implements IDbDataAdapter

    Private _select, _insert, _update, _delete As OleDbCommand

    Public Event RowUpdating(ByVal sender As Object, ByVal e As OleDbRowUpdatingEventArgs)
    Public Event RowUpdated(ByVal sender As Object, ByVal e As OleDbRowUpdatedEventArgs)

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectCommand As OleDbCommand)
        _select = selectCommand
    End Sub

    Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
        _select = New OleDbCommand(selectCommandText, selectConnection)
    End Sub

    Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
        _select = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
    End Sub

    Public Shadows Property SelectCommand As OleDbCommand
        Get
            Return _select
        End Get
        Set(ByVal value As OleDbCommand)
            _select = value
        End Set
    End Property

    Public Shadows Property InsertCommand As OleDbCommand
        Get
            Return _insert
        End Get
        Set(ByVal value As OleDbCommand)
            _insert = value
        End Set
    End Property

    Public Shadows Property UpdateCommand As OleDbCommand
        Get
            Return _update
        End Get
        Set(ByVal value As OleDbCommand)
            _update = value
        End Set
    End Property

    Public Shadows Property DeleteCommand As OleDbCommand
        Get
            Return _delete
        End Get
        Set(ByVal value As OleDbCommand)
            _delete = value
        End Set
    End Property

    Private Property IDbSelect As IDbCommand Implements IDbDataAdapter.SelectCommand
        Get
            Return _select
        End Get
        Set(ByVal value As IDbCommand)
            _select = CType(value, OleDbCommand)
        End Set
    End Property

    Private Property IDbInsert As IDbCommand Implements IDbDataAdapter.InsertCommand
        Get
            Return _insert
        End Get
        Set(ByVal value As IDbCommand)
            _insert = CType(value, OleDbCommand)
        End Set
    End Property

    Private Property IDbUpdate As IDbCommand Implements IDbDataAdapter.UpdateCommand
        Get
            Return _update
        End Get
        Set(ByVal value As IDbCommand)
            _update = CType(value, OleDbCommand)
        End Set
    End Property

    Private Property IDbDelete As IDbCommand Implements IDbDataAdapter.DeleteCommand
        Get
            Return _delete
        End Get
        Set(ByVal value As IDbCommand)
            _delete = CType(value, OleDbCommand)
        End Set
    End Property

    Protected Overrides Function CreateRowUpdatingEvent(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping) As RowUpdatingEventArgs
        Return New OleDbRowUpdatingEventArgs(dataRow, command, statementType, tableMapping)
    End Function

    Protected Overrides Function CreateRowUpdatedEvent(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping) As RowUpdatedEventArgs
        Return New OleDbRowUpdatedEventArgs(dataRow, command, statementType, tableMapping)
    End Function

    Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
        RaiseEvent RowUpdating(Me, CType(value, OleDbRowUpdatingEventArgs))
    End Sub

    Protected Overrides Sub OnRowUpdated(ByVal value As RowUpdatedEventArgs)
        RaiseEvent RowUpdated(Me, CType(value, OleDbRowUpdatedEventArgs))
    End Sub
End Class

Public Class OleDbCommandBuilder
    Inherits DbCommandBuilder

    Public Sub New()
        QuotePrefix = "["
        QuoteSuffix = "]"
    End Sub

    Public Sub New(ByVal adapter As OleDbDataAdapter)
        Me.New()
        DataAdapter = adapter
    End Sub

    Public Shadows Property DataAdapter As OleDbDataAdapter
        Get
            Return CType(MyBase.DataAdapter, OleDbDataAdapter)
        End Get
        Set(ByVal value As OleDbDataAdapter)
            MyBase.DataAdapter = value
        End Set
    End Property

    Public Shadows Function GetInsertCommand() As OleDbCommand
        Return CType(MyBase.GetInsertCommand(), OleDbCommand)
    End Function

    Public Shadows Function GetUpdateCommand() As OleDbCommand
        Return CType(MyBase.GetUpdateCommand(), OleDbCommand)
    End Function

    Public Shadows Function GetDeleteCommand() As OleDbCommand
        Return CType(MyBase.GetDeleteCommand(), OleDbCommand)
    End Function

    Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal datarow As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
    End Sub

    Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
        Return "p" & parameterOrdinal
    End Function

    Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
        Return parameterName
    End Function

    Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
        Return "?"
    End Function

    Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
        Dim a = CType(adapter, OleDbDataAdapter)
        If adapter Is MyBase.DataAdapter Then
            RemoveHandler a.RowUpdating, AddressOf OnRowUpdating
        Else
            AddHandler a.RowUpdating, AddressOf OnRowUpdating
        End If
    End Sub

    Private Sub OnRowUpdating(ByVal sender As Object, ByVal e As OleDbRowUpdatingEventArgs)
        RowUpdatingHandler(e)
    End Sub
End Class
