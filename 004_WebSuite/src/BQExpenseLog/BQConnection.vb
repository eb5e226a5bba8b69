' Holds a database type and connection string; the type defaults to MSAccess and the string to
' empty unless a constructor sets them.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace BQExpenseLog
Public Class BQConnection
    Protected _DatabaseType As DataBaseType = DataBaseType.MSAccess
    Protected _ConnectionString As String = String.Empty

    ''' <summary>
    ''' Only the type is set here, so the connection string stays empty.
    ''' </summary>
    Public Sub New(ByVal DatabaseType As DataBaseType)
        _DatabaseType = DatabaseType
    End Sub
    Public Sub New(ByVal DatabaseType As DataBaseType, ByVal ConnectionString As String)
        _DatabaseType = DatabaseType
        _ConnectionString = ConnectionString
    End Sub
End Class
End Namespace
