Imports System.Data.OleDb

'Data access of the product subscription check: one connection to the company database,
'made from the connection string that BRINOMEXProductSubscription.SetConnectionString hands on.
Public Module BRINOMEXProductSubscriptionDataAccessModule
    Private gs_DBMConnectionString As String = ""
    Public cnGlobal As OleDbConnection

    Public Sub SetDBMConnectionString(ByVal pConnectionString As String)
        gs_DBMConnectionString = pConnectionString & ""

        'A new connection string needs a new connection.
        If cnGlobal IsNot Nothing Then
            cnGlobal.Close()
            cnGlobal = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Opens the global connection (pOpen True) when it is not open yet.
    ''' </summary>
    Public Sub gp_cnGlobal(ByVal pOpen As Boolean)
        If pOpen Then
            If cnGlobal Is Nothing Then cnGlobal = New OleDbConnection(gs_DBMConnectionString)
            If cnGlobal.State <> ConnectionState.Open Then cnGlobal.Open()
        End If
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as text. NULL, DBNull and any error give "",
    ''' or "0" when returnNumber is True.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As OleDbConnection, Optional ByVal returnNumber As Boolean = False) As String
        Dim lcScalar As String = ""
        Dim lcValue As Object = Nothing
        Dim lcCmd As OleDbCommand = Nothing

        Try
            lcCmd = New OleDbCommand(pString, pCN)
            lcCmd.CommandType = CommandType.Text
            lcValue = lcCmd.ExecuteScalar()
        Catch ex As Exception
            lcValue = Nothing
        Finally
            If lcCmd IsNot Nothing Then lcCmd.Dispose()
        End Try

        If lcValue Is Nothing OrElse lcValue Is Convert.DBNull Then
            lcScalar = ""
        Else
            lcScalar = lcValue.ToString
        End If

        If returnNumber And lcScalar = "" Then lcScalar = "0"

        Return lcScalar
    End Function
End Module
