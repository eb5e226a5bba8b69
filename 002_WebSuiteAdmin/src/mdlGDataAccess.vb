' Runs SQL statements and builds or closes the per-session database connections for a web app,
' choosing between OLE DB and SqlClient by Session("gs_DataProvider"). When that value is "SQL" in
' any letter case, each OLE DB entry point hands its work to the matching SQLNative function,
' which opens its own SqlConnection from Session("gs_ConnectStringSQLNative"). Any other value
' stays on OLE DB with the given connection or the one held in Session("cnGlobal"). gp_cnGlobal
' and gp_cnGlobalSQLNative read settings through mdlGProc.ff_GetSettings into session keys and
' build the connection strings the other helpers read. If configuration or opening fails, they
' write an HTML error page and end the response. All query helpers take their command timeout from
' Session("BQCommandTimeOut") when it is set.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web

Public Module mdlGDataAccess

    ''' <summary>
    ''' Returns the affected-row count from ExecuteNonQuery, or -1 when the statement is blank or
    ''' execution throws. pString must not be Nothing, because Trim is called on it before anything
    ''' else.
    ''' </summary>
    Public Function gf_ExecuteQuery(ByVal pCN As OleDbConnection, _
                               ByVal pString As String) As Integer
        Dim lo_Cmd As OleDbCommand
        Dim lo_Exception As Exception

        ' The -1 default is set first, so the early exit and a caught exception both return it
        ' without a separate assignment.
        gf_ExecuteQuery = -1
        If pString.Trim = "" Then
            Exit Function
        End If
        ' The provider is read on every call, so a change made to the session by gp_cnGlobal or
        ' gp_cnGlobalSQLNative takes effect on the next statement. A missing or unrecognised value
        ' falls to the OLE DB branch.
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "SQL"
                ' On the "SQL" path, pCN is not passed on. The native function opens and closes
                ' its own connection built from the session connection string.
                gf_ExecuteQuery = gf_ExecuteQuerySQLNative(HttpContext.Current.Session("cnGlobalSQLNative"), pString)
            Case Else
                ' A passed connection is opened if it is closed and then left open for the caller.
                ' With no connection, gp_cnGlobal rebuilds the session connection and that object
                ' is used. pCN is ByVal, so the caller's variable is not replaced.
                If pCN IsNot Nothing Then
                    If pCN.State = ConnectionState.Closed Then
                        pCN.Open()
                    End If
                Else
                    gp_cnGlobal()
                    pCN = HttpContext.Current.Session("cnGlobal")
                End If

                lo_Cmd = New OleDbCommand(pString, pCN)
                ' The session timeout is applied only when the key exists. Otherwise the command
                ' keeps its library default of 30 seconds.
                If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                    lo_Cmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                End If

                Try
                    gf_ExecuteQuery = lo_Cmd.ExecuteNonQuery
                Catch lo_Exception
                Finally
                    ' Only the command reference is cleared. The connection stays in whatever
                    ' state it was in, so ownership remains with the caller or the session.
                    lo_Cmd = Nothing
                End Try
        End Select

    End Function

    ''' <summary>
    ''' Opens a fresh SqlConnection for each statement from Session("gs_ConnectStringSQLNative") and
    ''' closes it in Finally. The pCN argument is not consulted. Returns rows affected, or -1 for a
    ''' blank statement or any exception.
    ''' </summary>
    Public Function gf_ExecuteQuerySQLNative(ByVal pCN As System.Data.SqlClient.SqlConnection, _
                           ByVal pString As String) As Integer
        Dim lo_Cmd As System.Data.SqlClient.SqlCommand
        Dim lo_Exception As Exception
        Dim locnGlobal As System.Data.SqlClient.SqlConnection
        gf_ExecuteQuerySQLNative = -1
        If pString.Trim = "" Then
            Exit Function
        End If

        ' The connection is created empty and its string is assigned inside the Try. A missing or
        ' malformed session string then makes Open throw into the Catch and return -1, while
        ' Finally still runs Close and Dispose.
        locnGlobal = New System.Data.SqlClient.SqlConnection
        lo_Cmd = New System.Data.SqlClient.SqlCommand(pString, locnGlobal)
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            lo_Cmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If

        Try
            locnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            locnGlobal.Open()
            gf_ExecuteQuerySQLNative = lo_Cmd.ExecuteNonQuery
        Catch lo_Exception
        Finally
            lo_Cmd = Nothing

            ' Close on a connection that never opened does nothing, so this cleanup is reached on
            ' both the success and failure paths.
            locnGlobal.Close()
            locnGlobal.Dispose()
            locnGlobal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. DBNull, no row, a blank statement and any
    ''' exception all give an empty string. For example, "SELECT COUNT(*) ..." with 5 rows gives
    ''' "5". The argument order is statement then connection, the reverse of gf_ExecuteQuery.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As OleDbConnection) As String
        Dim lo_Cmd As OleDbCommand
        Dim lo_Obj As Object
        Dim lo_Exception As Exception

        If pString.Trim = String.Empty Then
            gf_ExecuteQueryScalar = String.Empty
            Exit Function
        End If
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "SQL"
                ' With "SQL" the session SqlConnection is passed along, but the native function
                ' builds its own connection from the session string.
                gf_ExecuteQueryScalar = gf_ExecuteQueryScalarSQLNative(pString, HttpContext.Current.Session("cnGlobalSQLNative"))
            Case Else
                ' Same connection handling as gf_ExecuteQuery: a closed connection is opened and
                ' left open, and a missing one is replaced by the session connection from
                ' gp_cnGlobal.
                If pCN IsNot Nothing Then
                    If pCN.State = ConnectionState.Closed Then
                        pCN.Open()
                    End If
                Else
                    gp_cnGlobal()
                    pCN = HttpContext.Current.Session("cnGlobal")
                End If

                lo_Cmd = New OleDbCommand(pString, pCN)
                If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                    lo_Cmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                End If

                Try
                    lo_Obj = lo_Cmd.ExecuteScalar()
                    ' IsDBNull(Nothing) is False, so the non-short-circuit Or is harmless here.
                    ' Replacing both cases with "" lets the ToString below run on every result.
                    If IsDBNull(lo_Obj) Or lo_Obj Is Nothing Then lo_Obj = ""
                    ' ToString uses the current culture for numbers and dates. A decimal 1.5 can
                    ' come back as "1,5" under a culture with a comma separator, so callers that
                    ' parse the text must use the same culture.
                    gf_ExecuteQueryScalar = lo_Obj.ToString
                Catch lo_Exception
                    ' An empty string here cannot be told apart from a NULL result or a blank
                    ' statement.
                    gf_ExecuteQueryScalar = String.Empty
                Finally
                    lo_Cmd = Nothing
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Native counterpart of the string scalar: a new connection per call, the same empty-string
    ''' rules, and the connection is closed in Finally whether the query succeeds or not.
    ''' </summary>
    Public Function gf_ExecuteQueryScalarSQLNative(ByVal pString As String, ByVal pCN As System.Data.SqlClient.SqlConnection) As String
        Dim lo_Cmd As System.Data.SqlClient.SqlCommand
        Dim lo_Obj As Object
        Dim lo_Exception As Exception
        Dim locnGlobal As System.Data.SqlClient.SqlConnection

        If pString.Trim = String.Empty Then
            gf_ExecuteQueryScalarSQLNative = String.Empty
            Exit Function
        End If

        locnGlobal = New System.Data.SqlClient.SqlConnection
        lo_Cmd = New System.Data.SqlClient.SqlCommand(pString, locnGlobal)
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            lo_Cmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If

        Try
            ' The string is assigned inside the Try, so a missing session value surfaces as an
            ' exception from Open and yields an empty string.
            locnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            locnGlobal.Open()
            lo_Obj = lo_Cmd.ExecuteScalar()
            If IsDBNull(lo_Obj) Or lo_Obj Is Nothing Then lo_Obj = ""
            gf_ExecuteQueryScalarSQLNative = lo_Obj.ToString
        Catch lo_Exception
            gf_ExecuteQueryScalarSQLNative = String.Empty
        Finally
            lo_Cmd = Nothing

            locnGlobal.Close()
            locnGlobal.Dispose()
            locnGlobal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passing a third argument selects this overload, which returns a Double. A blank statement,
    ''' DBNull, no row and any failure all return 0.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, _
                                          ByVal pCN As OleDbConnection, _
                                          ByVal pdataType As String) As Double
        Dim lo_Cmd As OleDbCommand
        Dim lo_Obj As Object
        Dim lo_Exception As Exception

        If pString.Trim = String.Empty Then
            gf_ExecuteQueryScalar = 0
            Exit Function
        End If
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "SQL"
                ' On the "SQL" path the work goes to the native Double overload, which opens its
                ' own connection.
                gf_ExecuteQueryScalar = gf_ExecuteQueryScalarSQLNative(pString, HttpContext.Current.Session("cnGlobalSQLNative"), pdataType)
            Case Else
                ' A closed connection passed in is opened and left open. When none is given,
                ' gp_cnGlobal supplies the session connection.
                If pCN IsNot Nothing Then
                    If pCN.State = ConnectionState.Closed Then
                        pCN.Open()
                    End If
                Else
                    gp_cnGlobal()
                    pCN = HttpContext.Current.Session("cnGlobal")
                End If

                lo_Cmd = New OleDbCommand(pString, pCN)
                If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                    lo_Cmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                End If

                Try
                    lo_Obj = lo_Cmd.ExecuteScalar()
                    If IsDBNull(lo_Obj) Or lo_Obj Is Nothing Then
                        gf_ExecuteQueryScalar = 0
                    Else
                        gf_ExecuteQueryScalar = Convert.ToDouble(lo_Obj)
                    End If
                Catch lo_Exception
                    gf_ExecuteQueryScalar = 0
                Finally
                    lo_Cmd = Nothing
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Native Double scalar: a new SqlConnection per call, the same zero rules as the OLE DB
    ''' overload, and the connection is closed in Finally.
    ''' </summary>
    Public Function gf_ExecuteQueryScalarSQLNative(ByVal pString As String, _
                                      ByVal pCN As System.Data.SqlClient.SqlConnection, _
                                      ByVal pdataType As String) As Double
        Dim lo_Cmd As System.Data.SqlClient.SqlCommand
        Dim lo_Obj As Object
        Dim lo_Exception As Exception
        Dim locnGlobal As System.Data.SqlClient.SqlConnection

        If pString.Trim = "" Then
            gf_ExecuteQueryScalarSQLNative = 0
            Exit Function
        End If

        locnGlobal = New System.Data.SqlClient.SqlConnection
        lo_Cmd = New System.Data.SqlClient.SqlCommand(pString, locnGlobal)
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            lo_Cmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If

        Try
            locnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            locnGlobal.Open()
            lo_Obj = lo_Cmd.ExecuteScalar()
            If IsDBNull(lo_Obj) Or lo_Obj Is Nothing Then
                gf_ExecuteQueryScalarSQLNative = 0
            Else
                ' A numeric column of any size becomes a Double. A text column must parse under
                ' the current culture, or the Catch returns 0.
                gf_ExecuteQueryScalarSQLNative = Convert.ToDouble(lo_Obj)
            End If
        Catch lo_Exception
            gf_ExecuteQueryScalarSQLNative = 0
        Finally
            lo_Cmd = Nothing

            locnGlobal.Close()
            locnGlobal.Dispose()
            locnGlobal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one page of rows, or up to maxRecords rows, or all rows, in a table named "WS".
    ''' Returns Nothing for a blank statement or when filling fails twice. Pages are zero-based:
    ''' page 2 with size 25 skips 50 rows and returns rows 51 to 75.
    ''' </summary>
    Function gf_GetDataTable(ByRef pcnGlobal As OleDbConnection, _
               ByVal pSQL As String, _
               ByVal pCurrentPage As Short, _
               ByVal pPageSize As Short, _
               ByVal maxRecords As Integer, _
               Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim locmd2 As OleDbCommand
        Dim ladpt As OleDbDataAdapter
        Dim ldst As DataSet
        Dim ldtb As DataTable
        Dim StartNumber As Integer

        If pSQL.Trim = "" Then
            Return Nothing
        End If
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "SQL"
                ' The session SqlConnection is cast and passed by reference. The native function
                ' overwrites its ConnectionString before filling.
                Return gf_GetDataTableSQLNative(CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection), _
                                                pSQL, pCurrentPage, pPageSize, maxRecords, GetAllRows)
            Case Else
                locmd2 = New OleDbCommand

                locmd2.CommandText = pSQL
                ' The adapter uses the passed connection as is. Fill opens a closed connection and
                ' closes it again afterwards, and leaves an already open one open.
                locmd2.Connection = pcnGlobal
                If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                    locmd2.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                End If
                ladpt = New OleDbDataAdapter(locmd2)
                ldst = New DataSet
                ldtb = New DataTable

                Try
                    ldtb = Nothing
                    ' Both factors are Short, so the product is computed as Short. Under default
                    ' overflow checking, page 200 with size 200 (40000) throws here and the outer
                    ' Catch returns Nothing.
                    StartNumber = pCurrentPage * pPageSize
                    ' Turning constraint checking off keeps the DataSet from raising constraint
                    ' errors while Fill loads rows.
                    ldst.EnforceConstraints = False
                    ' When GetAllRows is True, the page arguments are ignored. maxRecords greater
                    ' than 0 caps the result at that many rows from the start, and 0 or less loads
                    ' everything.
                    If GetAllRows Then 'if we need all the rows from the table.
                        If maxRecords > 0 Then 'if we need only the max records to be fetched
                            Try
                                ' Each Fill is tried once more after a one-second pause. A second
                                ' failure escapes to the outer Catch, which returns Nothing.
                                ladpt.Fill(ldst, 0, maxRecords, "WS")
                            Catch EX As Exception
                                Threading.Thread.Sleep(1000)
                                ladpt.Fill(ldst, 0, maxRecords, "WS")
                            End Try
                        Else
                            Try
                                ladpt.Fill(ldst, "WS")
                            Catch EX As Exception
                                Threading.Thread.Sleep(1000)
                                ladpt.Fill(ldst, "WS")
                            End Try
                        End If
                        ' The table is returned after the DataSet is disposed in Finally. The
                        ' table keeps its rows but still belongs to that DataSet, so adding it to
                        ' another DataSet raises an error.
                        ldtb = ldst.Tables("WS")
                    Else 'if we need a limited number of records.
                        Try
                            ' The adapter reads and discards the first StartNumber rows on the
                            ' client before keeping pPageSize rows. Later pages therefore cost
                            ' more to read than earlier ones.
                            ladpt.Fill(ldst, StartNumber, pPageSize, "WS")
                        Catch EX As Exception
                            Threading.Thread.Sleep(1000)
                            ladpt.Fill(ldst, StartNumber, pPageSize, "WS")
                        End Try
                        ldtb = ldst.Tables("WS")
                    End If
                    ' Return inside Try still runs the Finally block before control leaves the
                    ' function.
                    Return ldtb
                Catch ex As Exception
                    Return Nothing
                Finally
                    ldst.Dispose()
                    ladpt.Dispose()
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Loads the whole result into one table, with no paging and no retry. Returns Nothing for a
    ''' blank statement or any failure.
    ''' </summary>
    Function gf_GetDataTable2(ByRef pcnGlobal As OleDbConnection, _
                            ByVal pSQL As String, _
                            Optional ByVal pAddToDataset As Boolean = True) As DataTable


        Dim locmd2 As OleDbCommand
        Dim ladpt As OleDbDataAdapter
        Dim ldst As DataSet
        Dim ldtb As DataTable

        If pSQL.Trim = "" Then
            Return Nothing
        End If
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "SQL"
                ' On the "SQL" path the session SqlConnection goes to the native version, which
                ' resets its connection string first.
                Return gf_GetDataTable2SQLNative(CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection), pSQL, pAddToDataset)
            Case Else
                locmd2 = New OleDbCommand

                locmd2.CommandText = pSQL
                locmd2.Connection = pcnGlobal
                If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                    locmd2.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                End If
                ladpt = New OleDbDataAdapter(locmd2)
                ldst = New DataSet
                ldtb = New DataTable

                Try
                    ldst.EnforceConstraints = False

                    ' When True, rows load through the DataSet into a table named "WS" that stays
                    ' attached to the disposed DataSet. When False, they fill the standalone table
                    ' created above, which has no name and belongs to no DataSet.
                    If pAddToDataset Then
                        ladpt.Fill(ldst, "WS")
                        ldtb = ldst.Tables("WS")
                    Else
                        ladpt.Fill(ldtb)
                    End If
                    Return ldtb
                Catch ex As Exception
                    ' Any failure from Fill, such as a bad statement or connection, ends in
                    ' Nothing, so callers must check before reading rows.
                    Return Nothing
                Finally
                    ldst.Dispose()
                    ladpt.Dispose()
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Native paging fill with the same page, maxRecords and GetAllRows rules as gf_GetDataTable,
    ''' but without the one-second retry.
    ''' </summary>
    Function gf_GetDataTableSQLNative(ByRef pcnGlobalSQLNative As System.Data.SqlClient.SqlConnection, _
            ByVal pSQL As String, _
            ByVal pCurrentPage As Short, _
            ByVal pPageSize As Short, _
            ByVal maxRecords As Integer, _
            Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim locmd2 As System.Data.SqlClient.SqlCommand
        Dim ladpt As System.Data.SqlClient.SqlDataAdapter
        Dim ldst As DataSet
        Dim ldtb As DataTable
        Dim StartNumber As Integer

        If pSQL.Trim = "" Then
            gf_GetDataTableSQLNative = Nothing
            Exit Function
        End If
        locmd2 = New System.Data.SqlClient.SqlCommand

        locmd2.CommandText = pSQL
        locmd2.Connection = pcnGlobalSQLNative
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            locmd2.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        ladpt = New System.Data.SqlClient.SqlDataAdapter(locmd2)

        ldst = New DataSet
        ldtb = New DataTable
        ' Unlike the OLE DB version, the Short product is computed before the Try. An overflow
        ' here therefore reaches the caller as an exception instead of returning Nothing.
        StartNumber = pCurrentPage * pPageSize

        Try
            ' The passed connection's string is replaced on every call. ConnectionString can only
            ' be set on a closed SqlConnection, so an open one, or a Nothing argument, throws into
            ' the Catch and returns Nothing.
            pcnGlobalSQLNative.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            ldst.EnforceConstraints = False
            If GetAllRows Then 'if we need all the rows from the table.
                If maxRecords > 0 Then  'if we need only the max records to be fetched
                    ' Fill opens the closed connection for the duration of the read and closes it
                    ' again afterwards.
                    ladpt.Fill(ldst, 0, maxRecords, "WS")
                Else
                    ladpt.Fill(ldst, "WS")
                End If
                ldtb = ldst.Tables("WS")
            Else 'if we need a limited number of records.
                ' As with OLE DB, the adapter skips StartNumber rows on the client before it keeps
                ' a page.
                ladpt.Fill(ldst, StartNumber, pPageSize, "WS")
                ldtb = ldst.Tables("WS")
            End If
            gf_GetDataTableSQLNative = ldtb
        Catch ex As Exception
            gf_GetDataTableSQLNative = Nothing
        Finally
            ldst.Dispose()
            ladpt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills the whole result through SqlClient after resetting the passed connection's string from
    ''' the session. There is no blank-statement check here: an empty command makes Fill throw, and
    ''' the Catch returns Nothing.
    ''' </summary>
    Function gf_GetDataTable2SQLNative(ByRef pcnGlobalSQLNative As System.Data.SqlClient.SqlConnection, _
                            ByVal SQL As String, _
                            Optional ByVal pAddToDataset As Boolean = True) As DataTable
        Dim locmd2 As System.Data.SqlClient.SqlCommand
        Dim ladpt As System.Data.SqlClient.SqlDataAdapter
        Dim ldst As DataSet
        Dim ldtb As DataTable

        locmd2 = New System.Data.SqlClient.SqlCommand

        locmd2.CommandText = SQL
        locmd2.Connection = pcnGlobalSQLNative
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            locmd2.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        ladpt = New System.Data.SqlClient.SqlDataAdapter(locmd2)

        ldst = New DataSet
        ldtb = New DataTable

        Try
            ' This assignment needs the connection to be closed. An open or Nothing connection
            ' lands in the Catch and the result is Nothing.
            pcnGlobalSQLNative.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            ldst.EnforceConstraints = False
            ' True gives a table named "WS" attached to the disposed DataSet. False gives an
            ' unnamed standalone table.
            If pAddToDataset Then
                ladpt.Fill(ldst, "WS")
                ldtb = ldst.Tables("WS")
            Else
                ladpt.Fill(ldtb)
            End If
            gf_GetDataTable2SQLNative = ldtb
        Catch ex As Exception
            gf_GetDataTable2SQLNative = Nothing
        Finally
            ldst.Dispose()
            ladpt.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Opens a new OLE DB connection from Session("gs_ConnectString") for each reader, and pCN is
    ''' not used. Failures are not swallowed: an Open error or an execute error reaches the caller.
    ''' </summary>
    Function gf_ExecuteReader(ByVal sSQL As String, ByVal pCN As OleDbConnection) As IDataReader
        Dim iObjCmd As OleDbCommand
        Dim cn As OleDbConnection

        If sSQL.Trim = "" Then
            Return Nothing
        End If
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "SQL"
                ' The "SQL" path returns a SqlDataReader from the native version behind the same
                ' IDataReader type.
                Return gf_ExecuteReaderSQLNative(sSQL, HttpContext.Current.Session("cnGlobalSQLNative"))
            Case Else

                ' gs_ConnectString is the full string that gp_cnGlobal builds, including any
                ' password. If it is missing or invalid, Open throws before the Try, and no
                ' connection is left open.
                cn = New OleDbConnection()
                cn.ConnectionString = HttpContext.Current.Session("gs_ConnectString")
                cn.Open()

                iObjCmd = New OleDbCommand()
                iObjCmd.CommandText = sSQL
                iObjCmd.Connection = cn
                If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                    iObjCmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                End If

                Try
                    ' CloseConnection ties the connection's lifetime to the reader. The caller
                    ' must close the reader, for example with gp_CloseReader, or the connection
                    ' stays open.
                    Return iObjCmd.ExecuteReader(CommandBehavior.CloseConnection)
                Catch
                    ' If ExecuteReader fails, no reader exists to close the connection, so it is
                    ' closed here before the original exception is rethrown unchanged.
                    cn.Close()
                    Throw
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Native reader: a fresh SqlConnection from Session("gs_ConnectStringSQLNative"), returned as
    ''' an IDataReader that closes the connection when it is closed. Errors from opening or
    ''' executing reach the caller.
    ''' </summary>
    Function gf_ExecuteReaderSQLNative(ByVal pSQL As String, _
                                ByVal pCN As System.Data.SqlClient.SqlConnection) As IDataReader
        Dim iObjCmd As System.Data.SqlClient.SqlCommand
        Dim cn As System.Data.SqlClient.SqlConnection

        If pSQL.Trim = "" Then
            Return Nothing
        End If
        cn = New System.Data.SqlClient.SqlConnection()
        cn.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
        cn.Open()

        iObjCmd = New System.Data.SqlClient.SqlCommand()
        iObjCmd.CommandText = pSQL
        iObjCmd.Connection = cn
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            iObjCmd.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If

        Try
            Return iObjCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            ' The connection is closed on a failed execute because no reader exists to take
            ' ownership of it.
            cn.Close()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 when any argument is empty, the field type is neither "GUID" nor "Integer", or the
    ''' value does not parse for its field type, and 0 otherwise. 0 only means a statement was sent: the result of gf_ExecuteQuery is discarded, so
    ''' a failed or zero-row delete also returns 0.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_FieldValue As String, _
                                    ByVal ls_FieldType As String, _
                                    ByVal ls_FieldName As String, _
                                    ByVal ls_TableName As String, _
                                    ByVal ls_DataProvider As String, _
                                    ByRef pCN As OleDbConnection) As Short
        ' The GUID and Long locals hold the parsed forms, so the statement contains normalised
        ' text rather than the raw input.
        Dim ls_SQL As String
        Dim lg_Value As Guid
        Dim ll_Value As Long

        ' In VB a Nothing string compares equal to "", so Nothing arguments also take this early
        ' return of 1.
        If ls_FieldValue = "" Or ls_FieldType = "" Or ls_FieldName = "" Or ls_TableName = "" Or ls_DataProvider = "" Then
            Return 1
        End If

        ' The table and field names are placed into the statement exactly as given.
        ls_SQL = "DELETE FROM " & ls_TableName & " "
        ' The field type must be exactly "GUID" or "Integer" under binary comparison. Any other
        ' spelling returns 1 before a statement is built.
        Select Case ls_FieldType
            Case "GUID"
                ' For JET, the value is parsed first. TryParse accepts forms with or without
                ' braces, and "D" rewrites it as hyphenated hex without braces inside the {guid
                ' {...}} literal.
                If UCase(ls_DataProvider) = "JET" Then
                    If Not Guid.TryParse(ls_FieldValue, lg_Value) Then
                        Return 1
                    End If
                    ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = {guid {" & lg_Value.ToString("D") & "}};"
                Else
                    ' Other providers get the raw value between quotes and braces, with single
                    ' quotes doubled. A value that already carries braces ends up wrapped in two
                    ' pairs.
                    ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = '{" & ls_FieldValue.Replace("'", "''") & "}';"
                End If
            Case "Integer"
                ' The value is trimmed, then parsed with the invariant culture, allowing a leading
                ' sign. " -42 " gives -42, while "12,000" or a value beyond the Long range returns
                ' 1.
                If Not Long.TryParse(ls_FieldValue.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture, ll_Value) Then
                    Return 1
                End If
                ' Invariant formatting writes plain digits without group separators, so -42 is
                ' emitted as -42 on any server culture.
                ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = " & ll_Value.ToString(CultureInfo.InvariantCulture) & ";"
            Case Else
                Return 1
        End Select
        ' pCN is passed on to a ByVal parameter. When it is Nothing, the session connection is
        ' used, and the caller's variable stays Nothing despite the ByRef here.
        gf_ExecuteQuery(pCN, ls_SQL)
        Return 0
    End Function

    ''' <summary>
    ''' Deletes by comparing the field with a quoted text value, with no type parsing. Returns 1 if
    ''' the value, field or table is empty, and 0 once the statement has been sent, whatever its
    ''' outcome.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_FieldValue As String, _
                                    ByVal ls_FieldName As String, _
                                    ByVal ls_TableName As String, _
                                    ByVal ls_DataProvider As String, _
                                    ByRef pCN As OleDbConnection) As Short

        Dim ls_SQL As String

        If ls_FieldValue = "" Or ls_FieldName = "" Or ls_TableName = "" Then
            Return 1
        End If

        ls_SQL = "DELETE FROM " & ls_TableName & " "
        ' Single quotes are doubled so the value stays one literal. O'Neil becomes 'O''Neil'.
        ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = '" & ls_FieldValue.Replace("'", "''") & "';"
        gf_ExecuteQuery(pCN, ls_SQL)
        Return 0
    End Function

    ''' <summary>
    ''' Because the parameter is ByRef, the caller's variable is set to Nothing in every case. An
    ''' open reader is closed and disposed first, which also closes its connection when it came from
    ''' gf_ExecuteReader.
    ''' </summary>
    Public Sub gp_CloseReader(ByRef objDataReader As IDataReader)
        If objDataReader IsNot Nothing Then
            If objDataReader.IsClosed = False Then
                objDataReader.Close()
                objDataReader.Dispose()
            End If
        End If
        objDataReader = Nothing
    End Sub

    ''' <summary>
    ''' With Flag True, this reloads settings into the session (unless in HOST mode), builds the OLE
    ''' DB connection strings, and makes sure Session("cnGlobal") holds a connection for them. With
    ''' False, it closes the stored connection. For "SQL", the SqlClient side is handled by
    ''' gp_cnGlobalSQLNative, and IsSQL2000 is recomputed at the end.
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        Dim ls_pwd As String = ""
        Dim ls_ConnectStringHTMLWithoutPassword As String = ""
        Dim ls_ConnectStringWithoutPassword As String = ""

        Dim lo_cnGlobal As OleDbConnection

        Dim lo_Exception As Exception
        Dim lo_OleDbException As OleDbException


        Dim ls_Message As String
        Dim ls_AlternativeMsg As String

        Dim lcn As OleDbConnection
        Dim ls_Version As String

        ' Mode is set to an empty string if absent, so later reads of this key find a string.
        If HttpContext.Current.Session("Mode") Is Nothing Then HttpContext.Current.Session("Mode") = ""

        If HttpContext.Current.Session("Mode") = "HOST" Then
            ' Hosted mode keeps the settings already in the session.
        Else
            ' Every call outside HOST mode rereads all settings from the file at gs_SettingPath.
            ' Password, ProdCode and PWD are stored encrypted and pass through DoDecrypt before
            ' reaching the session.
            HttpContext.Current.Session("gs_DataProvider") = mdlGProc.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("DBName") = mdlGProc.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("Password") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "Password", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("ProdCode") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))

            HttpContext.Current.Session("gs_ServerName") = mdlGProc.ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalog") = mdlGProc.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saUID") = mdlGProc.ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saPWD") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("UseWinAuth") = mdlGProc.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
            ' Only JET and SQL build strings. Any other provider leaves this routine here, without
            ' checking configuration or touching Session("cnGlobal").
            Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                Case "JET"
                    ls_pwd = HttpContext.Current.Session("Password")
                    ' For JET, the plain and "WithoutPassword" keys hold the same full string, so
                    ' the reuse check below compares against a string that contains the password.
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & HttpContext.Current.Session("DBName") & ";Jet OLEDB:Database Password=" & ls_pwd
                    HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = HttpContext.Current.Session("gs_ConnectString")
                Case "SQL"
                    ' The UseWinAuth setting decides the login mode. A blank value counts as "0"
                    ' and uses the SQL login with UID and PWD. Any other value, such as "1",
                    ' switches to integrated Windows security.
                    ls_pwd = mdlGProc.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
                    If ls_pwd.Trim = "" Then
                        ls_pwd = "0"
                    End If
                    If ls_pwd.Trim = "0" Then
                        HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;" _
                                                & "Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";User ID=" & HttpContext.Current.Session("gs_saUID") _
                                                & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                        ' This string leaves out the password and ends with "User ID=...;". The
                        ' reuse check compares the stored connection's ConnectionString against
                        ' it.
                        HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;" _
                                                & "Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"
                    Else
                        ' With integrated security, no credentials appear, so both keys get the
                        ' identical string.
                        HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";Integrated Security = SSPI;"
                        HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";Integrated Security = SSPI;"
                    End If
                Case Else
                    Exit Sub
            End Select

            'check if the connection string is blank from the DB setup or no password.

            If HttpContext.Current.Session("gs_ConnectString") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
                ' This error path runs when the connection string is empty or the decrypted
                ' product code is blank. It writes the error page and ends the response, so no
                ' connection is built.
                ls_Message = HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                    ' Passwords are masked by plain text replacement: "...;Password=abc" becomes
                    ' "...;Password=*****". Every other place the same text occurs in the string
                    ' is masked too.
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringHTMLWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    If HttpContext.Current.Session("Password") <> "" Then
                        If ls_ConnectStringHTMLWithoutPassword = "" Then ls_ConnectStringHTMLWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString
                        ls_ConnectStringHTMLWithoutPassword = ls_ConnectStringHTMLWithoutPassword.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If
                Else
                    ls_ConnectStringHTMLWithoutPassword = ""
                End If
                ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringHTMLWithoutPassword & "<BR>"
                ls_Message = ls_Message & "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                ls_AlternativeMsg = HttpContext.Current.Session("gs_MyProductName") & " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage") & ""))
                ' Response.End stops processing of the current request, so nothing later in this
                ' routine runs for this request.
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If

        If Flag Then
            If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                ' The stored connection is reused only while its ConnectionString equals the
                ' session's "WithoutPassword" string. Otherwise a new connection replaces it in
                ' the session, and the old one is closed when it is replaced.
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                    ' Only JET connections are opened here. For "SQL", the OLE DB object stays
                    ' closed, and the SqlClient connection is prepared by gp_cnGlobalSQLNative
                    ' below.
                    If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                        Try
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                            End If
                        Catch lo_Exception
                            ' The page shows the masked connection string together with the
                            ' exception's message, stack trace and source, then ends the response.
                            ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                & " encountered problem when trying to open your database.<BR><BR>"

                            ls_ConnectStringWithoutPassword = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                Else
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_ConnectStringWithoutPassword = ""
                            End If

                            ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                            ls_Message = ls_Message & "Error Message:-  " & lo_Exception.Message & "<BR>"
                            ls_Message = ls_Message & "Error Stack Trace :-  " & lo_Exception.StackTrace & "<BR>"
                            ls_Message = ls_Message & "Error Source :-  " & lo_Exception.Source & "<BR><BR><BR>"

                            ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                    ' For "SQL", the native routine also runs. Outside HOST mode it rereads the
                    ' same settings and replaces Session("cnGlobalSQLNative") when its string has
                    ' changed.
                    Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                        Case "SQL"
                            gp_cnGlobalSQLNative(Flag)
                    End Select
                Else
                    ' The new connection is built and, for JET, opened before the old one is
                    ' closed and replaced. A failed open therefore leaves the previous object in
                    ' the session.
                    lo_cnGlobal = New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            lo_cnGlobal.Open()
                        End If
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                        HttpContext.Current.Session("cnGlobal") = lo_cnGlobal

                        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                            Case "SQL"
                                gp_cnGlobalSQLNative(Flag)
                        End Select
                    Catch lo_OleDbException
                        ' Conn string is blank from the DB setup or no password
                        ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                                  & " encountered problem when trying to open your database.<BR><BR>"

                        ' Only OleDbException is caught in this branch. Any other exception from
                        ' opening or closing reaches the caller without an error page.
                        ls_ConnectStringWithoutPassword = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnectStringWithoutPassword = ""
                        End If

                        ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                        ls_Message = ls_Message & "Error Message:-  " & lo_OleDbException.Message & "<BR>"
                        ls_Message = ls_Message & "Error Stack Trace :-  " & lo_OleDbException.StackTrace & "<BR>"
                        ls_Message = ls_Message & "Error Source :-  " & lo_OleDbException.Source & "<BR><BR><BR>"

                        ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' With no stored connection, a new one is created from the full string, opened for
                ' JET only, and stored for later calls.
                lcn = New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                Try
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lcn.Open()
                    End If
                    HttpContext.Current.Session("cnGlobal") = lcn

                    Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                        Case "SQL"
                            gp_cnGlobalSQLNative(Flag)
                    End Select
                Catch lo_OleDbException
                    ' Known error texts get specific messages: "not a valid password" for JET and
                    ' "login failed for user" for other providers. Both end the response, so the
                    ' generic message below is written only when neither matched.
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        If lo_OleDbException.Message.ToLower.Contains("not a valid password") Then
                            ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                                      & " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnectStringWithoutPassword = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            Else
                                ls_ConnectStringWithoutPassword = ""
                            End If
                            ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                            ls_Message &= "Your data file password is incorrect. "
                            ls_AlternativeMsg = "If you are administrator, please click on below link and open your existing data file."""
                            ls_AlternativeMsg &= "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    ElseIf lo_OleDbException.Message.ToLower.Contains("login failed for user") Then
                        ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                                  & " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnectStringWithoutPassword = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        Else
                            ls_ConnectStringWithoutPassword = ""
                        End If
                        ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                        ls_Message &= "Your database password is incorrect. "
                        ls_AlternativeMsg = "If you are administrator, please click on below link and open your existing data file."""
                        ls_AlternativeMsg &= "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End If

                    ' This generic page lists the masked connection string and the exception
                    ' details.
                    ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                              & " encountered problem when trying to open your database.<BR><BR>"

                    ls_ConnectStringWithoutPassword = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                    Else
                        ls_ConnectStringWithoutPassword = ""
                    End If

                    ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                    ls_Message = ls_Message & "Error Message:-  " & lo_OleDbException.Message & "<BR>"
                    ls_Message = ls_Message & "Error Stack Trace :-  " & lo_OleDbException.StackTrace & "<BR>"
                    ls_Message = ls_Message & "Error Source :-  " & lo_OleDbException.Source & "<BR><BR><BR>"

                    ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                Catch lo_Exception
                    ' Exceptions that are not OleDbException, such as a malformed connection
                    ' string, get the same generic page with their own details.
                    ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                              & " encountered problem when trying to open your database.<BR><BR>"

                    ls_ConnectStringWithoutPassword = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                    Else
                        ls_ConnectStringWithoutPassword = ""
                    End If

                    ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                    ls_Message = ls_Message & "Error Message:-  " & lo_Exception.Message & "<BR>"
                    ls_Message = ls_Message & "Error Stack Trace :-  " & lo_Exception.StackTrace & "<BR>"
                    ls_Message = ls_Message & "Error Source :-  " & lo_Exception.Source & "<BR><BR><BR>"

                    ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                End Try
            End If
        Else
            ' Flag False closes the stored OLE DB connection if it is open but keeps the object in
            ' the session for reuse by a later call.
            If HttpContext.Current.Session("cnGlobal") IsNot Nothing AndAlso CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
            End If
            Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                Case "SQL"
                    gp_cnGlobalSQLNative(Flag)
            End Select
        End If

        ' The flag is reset on every call and set only for "SQL" with an open OLE DB connection
        ' whose ServerVersion starts with "08.". "08.00.2039" gives True, and "15.00.4000" gives
        ' False.
        HttpContext.Current.Session("IsSQL2000") = False

        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" AndAlso HttpContext.Current.Session("cnGlobal") IsNot Nothing AndAlso CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
            ls_Version = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ServerVersion
            If ls_Version.StartsWith("08.") Then
                HttpContext.Current.Session("IsSQL2000") = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' The SqlClient counterpart of gp_cnGlobal. It builds gs_ConnectStringSQLNative and keeps a
    ''' SqlConnection for it in Session("cnGlobalSQLNative"). It constructs that connection but does
    ''' not open it, because the native query helpers open their own.
    ''' </summary>
    Public Sub gp_cnGlobalSQLNative(Optional ByVal Flag As Boolean = True)
        Dim ls_pwd As String = ""
        Dim ls_ConnectStringWithoutPassword As String = ""

        Dim locnGlobalSQLNative As System.Data.SqlClient.SqlConnection

        Dim lo_Exception As Exception
        Dim lo_sqlException As OleDbException

        Dim ls_Message As String
        Dim ls_AlternativeMsg As String

        Dim lcnSQLNative As System.Data.SqlClient.SqlConnection
        Dim ls_Version As String

        ' HOST mode forces the provider to "SQL" and expects the native string to be in the
        ' session already. Without it, the error page is written and the response ends.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            HttpContext.Current.Session("gs_DataProvider") = "SQL"
            If HttpContext.Current.Session("gs_ConnectStringSQLNative") = "" Then
                ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                        & " encountered problem when trying to open your database.<BR><BR>"
                ls_Message = ls_Message & "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectStringSQLNative") & "<BR><BR><BR>"

                ls_AlternativeMsg = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        Else
            ' Outside HOST mode the settings are reread and decrypted exactly as in gp_cnGlobal,
            ' so calling both routines in one request reads the file twice.
            HttpContext.Current.Session("gs_DataProvider") = mdlGProc.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("DBName") = mdlGProc.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("Password") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "Password", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("ProdCode") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))

            HttpContext.Current.Session("gs_ServerName") = mdlGProc.ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalog") = mdlGProc.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saUID") = mdlGProc.ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saPWD") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("UseWinAuth") = mdlGProc.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
            Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
                Case "JET"
                    ls_pwd = HttpContext.Current.Session("Password")
                    HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Provider=Microsoft.JET.OLB.4.0ED;" & "Data Source=" & HttpContext.Current.Session("DBName") & ";Jet OLEDB:Database Password=" & ls_pwd
                    HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Provider=Microsoft.JET.OLB.4.0ED;" & "Data Source=" & HttpContext.Current.Session("DBName") & ";"
                ' Every provider other than JET builds SqlClient strings here, including an
                ' unknown one, whereas gp_cnGlobal exits early for unknown providers.
                Case Else
                    ls_pwd = mdlGProc.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
                    If ls_pwd.Trim = "" Then
                        ls_pwd = "0"
                    End If
                    If ls_pwd.Trim = "0" Then
                        'no 'Provider=SQLOLEDB;' in the SQLNative connection string
                        HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";User ID=" & HttpContext.Current.Session("gs_saUID") _
                                                & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                        HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"
                    Else
                        ' With integrated security, no credentials appear, so both session keys
                        ' get the same text.
                        HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";Integrated Security = SSPI;"
                        HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") _
                                                & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") _
                                                & ";Integrated Security = SSPI;"
                    End If
            End Select

            ' As in gp_cnGlobal, an empty native string or a blank product code writes the
            ' configuration error page and ends the response.
            If HttpContext.Current.Session("gs_ConnectStringSQLNative") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
                ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                    & " encountered problem when trying to open your database.<BR><BR>"
                If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                    ' Plain text replacement masks every occurrence of the SQL password and then
                    ' the JET password in the displayed string.
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    If HttpContext.Current.Session("Password") <> "" Then
                        If ls_ConnectStringWithoutPassword = "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString
                        ls_ConnectStringWithoutPassword = ls_ConnectStringWithoutPassword.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If
                Else
                    ls_ConnectStringWithoutPassword = ""
                End If

                ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                ls_Message = ls_Message & "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                ls_AlternativeMsg = HttpContext.Current.Session("gs_MyProductName") & " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage") & ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If

        If Flag Then
            If HttpContext.Current.Session("cnGlobalSQLNative") IsNot Nothing Then
                If CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") Then
                    ' The stored connection already matches the current settings.
                Else
                    ' A changed string gets a new connection in the session. The previous object
                    ' is not closed here. The constructor runs before the Try, so a malformed
                    ' string's exception reaches the caller.
                    locnGlobalSQLNative = New System.Data.SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                    Try
                        HttpContext.Current.Session("cnGlobalSQLNative") = locnGlobalSQLNative
                    Catch lo_sqlException
                        ' Conn string is blank from the DB setup or no password
                        ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                                  & " encountered problem when trying to open your database.<BR><BR>"

                        ls_ConnectStringWithoutPassword = ""
                        If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnectStringWithoutPassword = ""
                        End If

                        ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                        ls_Message = ls_Message & "Error Message:-  " & lo_sqlException.Message & "<BR>"
                        ls_Message = ls_Message & "Error Stack Trace :-  " & lo_sqlException.StackTrace & "<BR>"
                        ls_Message = ls_Message & "Error Source :-  " & lo_sqlException.Source & "<BR><BR><BR>"

                        ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' The first call in a session creates the connection object, unopened, and stores
                ' it for the helpers that read Session("cnGlobalSQLNative").
                lcnSQLNative = New System.Data.SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                Try
                    HttpContext.Current.Session("cnGlobalSQLNative") = lcnSQLNative
                Catch lo_sqlException
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        If lo_sqlException.Message.ToLower.Contains("not a valid password") Then
                            ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                                      & " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnectStringWithoutPassword = ""
                            If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                                If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            Else
                                ls_ConnectStringWithoutPassword = ""
                            End If
                            ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                            ls_Message &= "Your data file password is incorrect. "
                            ls_AlternativeMsg = "If you are administrator, please click on below link and open your existing data file."""
                            ls_AlternativeMsg &= "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    ElseIf lo_sqlException.Message.ToLower.Contains("login failed for user") Then
                        ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                                  & " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnectStringWithoutPassword = ""
                        If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        Else
                            ls_ConnectStringWithoutPassword = ""
                        End If
                        ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                        ls_Message &= "Your database password is incorrect. "
                        ls_AlternativeMsg = "If you are administrator, please click on below link and open your existing data file."""
                        ls_AlternativeMsg &= "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End If

                    ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                              & " encountered problem when trying to open your database.<BR><BR>"

                    ls_ConnectStringWithoutPassword = ""
                    If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                    Else
                        ls_ConnectStringWithoutPassword = ""
                    End If

                    ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                    ls_Message = ls_Message & "Error Message:-  " & lo_sqlException.Message & "<BR>"
                    ls_Message = ls_Message & "Error Stack Trace :-  " & lo_sqlException.StackTrace & "<BR>"
                    ls_Message = ls_Message & "Error Source :-  " & lo_sqlException.Source & "<BR><BR><BR>"

                    ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                Catch lo_Exception
                    ls_Message = HttpContext.Current.Session("gs_MyProductName") _
                                                              & " encountered problem when trying to open your database.<BR><BR>"

                    ls_ConnectStringWithoutPassword = ""
                    If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnectStringWithoutPassword = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                    Else
                        ls_ConnectStringWithoutPassword = ""
                    End If

                    ls_Message = ls_Message & "Database Connection String : " & ls_ConnectStringWithoutPassword & "<BR>"
                    ls_Message = ls_Message & "Error Message:-  " & lo_Exception.Message & "<BR>"
                    ls_Message = ls_Message & "Error Stack Trace :-  " & lo_Exception.StackTrace & "<BR>"
                    ls_Message = ls_Message & "Error Source :-  " & lo_Exception.Source & "<BR><BR><BR>"

                    ls_AlternativeMsg = "Please contact " & HttpContext.Current.Session("gs_MyProductName") & " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(mdlGProc.gf_BuildHTMLErrMsg(ls_Message, ls_AlternativeMsg, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                End Try
            End If
        Else
            ' Flag False closes the stored native connection if it is open and keeps the object in
            ' the session.
            If HttpContext.Current.Session("cnGlobalSQLNative") IsNot Nothing AndAlso CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection).State = ConnectionState.Open Then
                CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection).Close()
            End If
        End If

        ' Recomputed on every call from the native connection. It becomes True only when that
        ' connection is open, the provider is "SQL", and ServerVersion starts with "08.".
        HttpContext.Current.Session("IsSQL2000") = False

        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" AndAlso HttpContext.Current.Session("cnGlobalSQLNative") IsNot Nothing AndAlso CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection).State = ConnectionState.Open Then
            ls_Version = CType(HttpContext.Current.Session("cnGlobalSQLNative"), System.Data.SqlClient.SqlConnection).ServerVersion
            If ls_Version.StartsWith("08.") Then
                HttpContext.Current.Session("IsSQL2000") = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the account-creation statements on the given connection, then on a companion database
    ''' whose name adds "ARK" to cn.Database. All exceptions are caught, so this routine does not
    ''' report failure to its caller.
    ''' </summary>
    Public Sub gf_CreateSQLAccounts(ByRef cn As OleDbConnection, Optional ByVal pPassword As String = "")
        Dim ls_CNString As String
        Dim lcn As OleDbConnection

        ' The first pass happens before the Try on the caller's connection. Its statements cannot
        ' raise here because the query routine resumes past errors.
        gf_CreateSQLAccountsQueries(cn)
        Try
            ' A connection with no database name gets only the first pass. A Nothing connection
            ' throws here into the outer Catch and ends quietly.
            If cn.Database = "" Then Exit Sub

            ' An empty password loads the decrypted PWD setting, which also refreshes
            ' Session("gs_saPWD") as a side effect.
            If pPassword = "" Then
                HttpContext.Current.Session("gs_saPWD") = mdlGEncryption.DoDecrypt(mdlGProc.ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
                pPassword = HttpContext.Current.Session("gs_saPWD")
            End If

            ' Only the Initial Catalog entry is changed. For example, database "Sales" becomes
            ' "SalesARK" in the catalog, and nothing else in the string is touched. When no such
            ' entry is found, the companion database is skipped.
            ls_CNString = cn.ConnectionString.Replace("Initial Catalog=" & cn.Database & ";", "Initial Catalog=" & cn.Database & "ARK;")
            If ls_CNString = cn.ConnectionString Then Exit Sub
            ' The spellings checked here, with their spaces and letter case, match the strings
            ' gp_cnGlobal builds. If none is present, the password is appended directly, which
            ' relies on the string already ending in ";".
            If Not ls_CNString.Contains(";Password") AndAlso Not ls_CNString.Contains(";Integrated Security = SSPI") AndAlso Not ls_CNString.Contains(";Integrated Security = true") Then
                ls_CNString = ls_CNString & "Password = " & pPassword & ";"
            End If

            ' The companion connection is opened, used for the same statements, and closed. An
            ' exception anywhere in these steps is caught and ignored by the empty Catch blocks.
            lcn = New OleDbConnection(ls_CNString)
            Try
                lcn.Open()
                gf_CreateSQLAccountsQueries(lcn)
                lcn.Close()
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try

    End Sub

    Private Sub gf_CreateSQLAccountsQueries(ByRef cn As OleDbConnection)
        ' On Error Resume Next makes any error in this routine continue with the next line, on top
        ' of the error handling inside gp_ExecuteOnConnection.
        On Error Resume Next
        Dim ls_SQL As String = ""

        ' Each statement goes through gp_ExecuteOnConnection, which catches its own errors, so an
        ' existing login or user does not stop the later steps. Logins are server-wide and users
        ' belong to one database, so on a repeat pass against the same server the CREATE LOGIN
        ' fails and only the user, role and grant steps can add anything.
        ls_SQL = "CREATE LOGIN [BillQuickSQL] WITH PASSWORD=N'<SQL_LOGIN_PASSWORD>', "
        ls_SQL &= "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
        ' An open connection passed in is used directly. A closed one goes through
        ' gf_ExecuteQuery, which with the "SQL" provider runs each statement on a new connection
        ' built from Session("gs_ConnectStringSQLNative").
        gp_ExecuteOnConnection(cn, ls_SQL)
        ' The user can be created only after its login exists, so this statement follows CREATE
        ' LOGIN. If the user already exists in this database, the failure is ignored.
        ls_SQL = "CREATE USER [BillQuickSQL] FOR LOGIN [BillQuickSQL] "
        gp_ExecuteOnConnection(cn, ls_SQL)
        ' The role is added in the connection's current database, after the user exists there,
        ' giving the first login full owner rights on that database.
        ls_SQL = "EXEC sp_addrolemember N'db_owner', N'BillQuickSQL'"
        gp_ExecuteOnConnection(cn, ls_SQL)

        ' The second login follows the same order: server login first, then the database user,
        ' then a grant.
        ls_SQL = "CREATE LOGIN [BillQuickGuest] WITH PASSWORD=N'<GUEST_LOGIN_PASSWORD>', "
        ls_SQL &= "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
        gp_ExecuteOnConnection(cn, ls_SQL)
        ls_SQL = "CREATE USER [BillQuickGuest] FOR LOGIN [BillQuickGuest] "
        gp_ExecuteOnConnection(cn, ls_SQL)
        ' Read access is limited to one table in the connection's current database. If that table
        ' is missing there, the grant fails and the error is ignored.
        ls_SQL = "GRANT SELECT ON [dbo].[BQSTable] TO [BillQuickGuest]"
        gp_ExecuteOnConnection(cn, ls_SQL)

    End Sub

    ''' <summary>
    ''' Runs one statement and discards its result. An open connection is used directly, and
    ''' anything else goes through gf_ExecuteQuery with its provider routing.
    ''' </summary>
    Private Sub gp_ExecuteOnConnection(ByVal pCN As OleDbConnection, ByVal pString As String)
        Dim lo_Cmd As OleDbCommand

        ' OrElse stops before State is read, so a Nothing connection goes to gf_ExecuteQuery,
        ' which falls back to the session connection or the native path.
        If pCN Is Nothing OrElse pCN.State <> ConnectionState.Open Then
            gf_ExecuteQuery(pCN, pString)
            Exit Sub
        End If
        lo_Cmd = New OleDbCommand(pString, pCN)
        Try
            ' Errors are caught here, so one failing statement does not stop the calling sequence.
            lo_Cmd.ExecuteNonQuery()
        Catch
        End Try
    End Sub
End Module
