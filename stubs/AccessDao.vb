' Stands for Microsoft.Office.Interop.Access.Dao (the Access database engine's DAO objects), which
' mdlOptimize uses to replace the saved queries of a JET company database. Only the members it calls:
' DBEngine.OpenDatabase, Database.QueryDefs.Delete, Database.CreateQueryDef, Database.Close.
' A saved query is a view of the company database, reached through the OleDb classes the program uses.
Imports System.Data.OleDb

Namespace Microsoft.Office.Interop.Access.Dao

    Public Class DBEngine
        ' Connect is DAO's connect string, e.g. ";pwd=secret".
        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
            Dim lPassword As String = ""
            For Each lPart As String In (Connect & "").Split(";"c)
                If lPart.Trim.ToLower.StartsWith("pwd=") Then lPassword = lPart.Trim.Substring(4)
            Next
            Dim lcn As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Name & ";Jet OLEDB:Database Password=" & lPassword)
            lcn.Open()
            Return New Database(lcn)
        End Function
    End Class

    Public Class Database
        Private ReadOnly mConnection As OleDbConnection
        Private ReadOnly mQueryDefs As QueryDefs

        Friend Sub New(ByVal pConnection As OleDbConnection)
            mConnection = pConnection
            mQueryDefs = New QueryDefs(Me)
        End Sub

        Public ReadOnly Property QueryDefs As QueryDefs
            Get
                Return mQueryDefs
            End Get
        End Property

        Public Function CreateQueryDef(ByVal Name As String, ByVal SQLText As String) As QueryDef
            Execute("CREATE VIEW [" & Name & "] AS " & SQLText.Trim.TrimEnd(";"c))
            Return New QueryDef(Name, SQLText)
        End Function

        Public Sub Close()
            mConnection.Close()
        End Sub

        Friend Sub Execute(ByVal pSQL As String)
            Using lcmd As New OleDbCommand(pSQL, mConnection)
                lcmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class QueryDefs
        Private ReadOnly mDatabase As Database

        Friend Sub New(ByVal pDatabase As Database)
            mDatabase = pDatabase
        End Sub

        Public Sub Delete(ByVal Name As String)
            mDatabase.Execute("DROP VIEW [" & Name & "]")
        End Sub
    End Class

    Public Class QueryDef
        Public ReadOnly Name As String
        Public ReadOnly SQL As String

        Friend Sub New(ByVal pName As String, ByVal pSQL As String)
            Name = pName
            SQL = pSQL
        End Sub
    End Class

End Namespace
