' Renames an identifier inside saved query definitions: when an ID of a given kind changes, rows
' of the Query table whose Q3 to Q6 field columns point at that kind of ID get their From lists
' and To values rewritten from the old ID to the new one. ff_ReturnID supplies a label used as a
' second match pattern, and fs_UpdateQueryTable runs the same fill, edit and update cycle four
' times on one adapter and DataSet. The table is cleared between passes. All work uses the
' connection stored in Session("cnGlobal"), and errors are passed on to the caller.
Imports System.Data.OleDb

Partial Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Maps a field name to the label form that query field columns may end with. A name not listed
    ''' leaves the function at its default of Nothing, so the caller's second pattern shrinks to "%"
    ''' alone.
    ''' </summary>
    Private Function ff_ReturnID(ByVal ls_Filed As String) As String


        If ls_Filed = "ClientID" Then
            ff_ReturnID = "Clinet ID"
        ElseIf ls_Filed = "FSID" Then
            ff_ReturnID = "Fee Schedule ID"
        ElseIf ls_Filed = "FSExpID" Then
            ff_ReturnID = "FSExpID"
        ElseIf ls_Filed = "BudgetID" Then
            ff_ReturnID = "Budget ID"
        ElseIf ls_Filed = "EmployeeID" Then
            ff_ReturnID = "Employee ID"
        ElseIf ls_Filed = "ProjectID" Then
            ff_ReturnID = "Project ID"
        ElseIf ls_Filed = "ActivityID" Then
            ff_ReturnID = "Activity ID"
        ElseIf ls_Filed = "ExpID" Then
            ff_ReturnID = "Expense ID"
        End If
    End Function

    ''' <summary>
    ''' Runs one pass per query slot, Q3 to Q6, each aliased to qField, qFrom and qTo so a single
    ''' loop body serves every slot.
    ''' </summary>
    Public Sub fs_UpdateQueryTable(ByVal ls_Filed As String, ByVal ls_OldID As String, ByVal ls_NewID As String)
        Try

            Dim ls_Sql As String = ""
            ' The WHERE 1=2 query returns no rows and only serves to build the adapter; its text
            ' is replaced before any Fill.
            ls_Sql = "SELECT QueryID, Q3Field as qField, Q3From as qFrom, Q3To as qTo FROM Query WHERE 1=2"
            Dim da As OleDbDataAdapter
            da = New OleDbDataAdapter(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
            Dim dataSet As DataSet
            dataSet = New DataSet()

            Dim cb As OleDbCommandBuilder
            Dim ldr As DataRow

            Dim lsSepit As String = Chr(254)

            ls_Sql = "SELECT QueryID, Q3Field as qField, Q3From as qFrom, Q3To as qTo, IsLegacy,EmployeeID FROM Query"
            ls_Sql = ls_Sql & " WHERE Q3Field Like ? OR Q3Field Like ?"
            da.SelectCommand.CommandText = ls_Sql
            da.SelectCommand.Parameters.Clear()
            ' Matches fields ending in ".FieldName}", for example "%.ClientID}".
            da.SelectCommand.Parameters.AddWithValue("@p1", "%." & ls_Filed & "}")
            da.SelectCommand.Parameters.AddWithValue("@p2", "%" & ff_ReturnID(ls_Filed))
            da.Fill(dataSet, "Query")
            ' The command builder derives the UPDATE that da.Update uses from the current select
            ' text and the QueryID column, so a new builder is made after each change of
            ' CommandText.
            cb = New OleDbCommandBuilder(da)
            For Each ldr In dataSet.Tables("Query").Rows
                ' Non-legacy rows separate list items with Chr(254); legacy rows use commas.
                If ldr("IsLegacy") = "0" Then lsSepit = Chr(254) Else lsSepit = ","
                ' Adding a trailing separator lets the last list item match too. With old ID 12,
                ' new ID 99 and legacy row "^12,7,12": it becomes "^12,7,12,", then "^99,7,12,",
                ' then "^99,7,99,", and the trim gives "^99,7,99". Only whole items change, so 112
                ' is left alone.
                ldr("qFrom") = ldr("qFrom") & lsSepit
                ldr("qFrom") = ldr("qFrom").ToString().Replace("^" & ls_OldID & lsSepit, "^" & ls_NewID & lsSepit)
                ldr("qFrom") = ldr("qFrom").ToString().Replace(lsSepit & ls_OldID & lsSepit, lsSepit & ls_NewID & lsSepit)
                ' LSet to one less than the length removes the separator added above.
                ldr("qFrom") = LSet(ldr("qFrom").ToString(), Len(ldr("qFrom").ToString) - 1)
                ' qTo is replaced only when it equals the old ID exactly.
                If ldr("qTo").ToString() = ls_OldID Then ldr("qTo") = ls_NewID
                ' The owning EmployeeID column is changed only when employee IDs themselves are
                ' being renamed.
                If ls_Filed = "EmployeeID" AndAlso ldr("EmployeeID").ToString() = ls_OldID Then ldr("EmployeeID") = ls_NewID
            Next
            da.Update(dataSet.Tables("Query"))
            ' Clearing keeps the next Fill from adding rows to ones already handled under other
            ' column aliases.
            dataSet.Tables("Query").Clear()


            ' The same cycle for the Q4 slot.
            ls_Sql = "SELECT QueryID, Q4Field as qField, Q4From as qFrom, Q4To as qTo, IsLegacy,EmployeeID FROM Query "
            ls_Sql = ls_Sql & " WHERE Q4Field Like ? OR Q4Field Like ?"
            da.SelectCommand.CommandText = ls_Sql
            da.SelectCommand.Parameters.Clear()
            da.SelectCommand.Parameters.AddWithValue("@p1", "%." & ls_Filed & "}")
            da.SelectCommand.Parameters.AddWithValue("@p2", "%" & ff_ReturnID(ls_Filed))
            da.Fill(dataSet, "Query")
            cb = New OleDbCommandBuilder(da)
            For Each ldr In dataSet.Tables("Query").Rows
                If ldr("IsLegacy") = "0" Then lsSepit = Chr(254) Else lsSepit = ","

                ldr("qFrom") = ldr("qFrom") & lsSepit
                ldr("qFrom") = ldr("qFrom").ToString().Replace("^" & ls_OldID & lsSepit, "^" & ls_NewID & lsSepit)
                ldr("qFrom") = ldr("qFrom").ToString().Replace(lsSepit & ls_OldID & lsSepit, lsSepit & ls_NewID & lsSepit)
                ldr("qFrom") = LSet(ldr("qFrom").ToString(), Len(ldr("qFrom").ToString) - 1)
                If ldr("qTo").ToString() = ls_OldID Then ldr("qTo") = ls_NewID
                If ls_Filed = "EmployeeID" AndAlso ldr("EmployeeID").ToString() = ls_OldID Then ldr("EmployeeID") = ls_NewID
            Next
            da.Update(dataSet.Tables("Query"))
            dataSet.Tables("Query").Clear()

            ' The same cycle for the Q5 slot.
            ls_Sql = "SELECT QueryID, Q5Field as qField, Q5From as qFrom, Q5To as qTo, IsLegacy,EmployeeID FROM Query "
            ls_Sql = ls_Sql & " WHERE Q5Field Like ? OR Q5Field Like ?"
            da.SelectCommand.CommandText = ls_Sql
            da.SelectCommand.Parameters.Clear()
            da.SelectCommand.Parameters.AddWithValue("@p1", "%." & ls_Filed & "}")
            da.SelectCommand.Parameters.AddWithValue("@p2", "%" & ff_ReturnID(ls_Filed))
            da.Fill(dataSet, "Query")
            cb = New OleDbCommandBuilder(da)
            For Each ldr In dataSet.Tables("Query").Rows
                If ldr("IsLegacy") = "0" Then lsSepit = Chr(254) Else lsSepit = ","

                ldr("qFrom") = ldr("qFrom") & lsSepit
                ldr("qFrom") = ldr("qFrom").ToString().Replace("^" & ls_OldID & lsSepit, "^" & ls_NewID & lsSepit)
                ldr("qFrom") = ldr("qFrom").ToString().Replace(lsSepit & ls_OldID & lsSepit, lsSepit & ls_NewID & lsSepit)
                ldr("qFrom") = LSet(ldr("qFrom").ToString(), Len(ldr("qFrom").ToString) - 1)
                If ldr("qTo").ToString() = ls_OldID Then ldr("qTo") = ls_NewID
                If ls_Filed = "EmployeeID" AndAlso ldr("EmployeeID").ToString() = ls_OldID Then ldr("EmployeeID") = ls_NewID
            Next
            da.Update(dataSet.Tables("Query"))
            dataSet.Tables("Query").Clear()

            ' The same cycle for the Q6 slot.
            ls_Sql = "SELECT QueryID, Q6Field as qField, Q6From as qFrom, Q6To as qTo, IsLegacy,EmployeeID FROM Query"
            ls_Sql = ls_Sql & " WHERE Q6Field Like ? OR Q6Field Like ?"
            da.SelectCommand.CommandText = ls_Sql
            da.SelectCommand.Parameters.Clear()
            da.SelectCommand.Parameters.AddWithValue("@p1", "%." & ls_Filed & "}")
            da.SelectCommand.Parameters.AddWithValue("@p2", "%" & ff_ReturnID(ls_Filed))
            da.Fill(dataSet, "Query")
            cb = New OleDbCommandBuilder(da)
            For Each ldr In dataSet.Tables("Query").Rows
                If ldr("IsLegacy") = "0" Then lsSepit = Chr(254) Else lsSepit = ","

                ldr("qFrom") = ldr("qFrom") & lsSepit
                ldr("qFrom") = ldr("qFrom").ToString().Replace("^" & ls_OldID & lsSepit, "^" & ls_NewID & lsSepit)
                ldr("qFrom") = ldr("qFrom").ToString().Replace(lsSepit & ls_OldID & lsSepit, lsSepit & ls_NewID & lsSepit)
                ldr("qFrom") = LSet(ldr("qFrom").ToString(), Len(ldr("qFrom").ToString) - 1)
                If ldr("qTo").ToString() = ls_OldID Then ldr("qTo") = ls_NewID
                If ls_Filed = "EmployeeID" AndAlso ldr("EmployeeID").ToString() = ls_OldID Then ldr("EmployeeID") = ls_NewID
            Next


            ' The table is not cleared after this last pass.
            da.Update(dataSet.Tables("Query"))
        Catch ex As Exception
            ' A bare Throw rethrows the exception and keeps its original stack trace.
            Throw
        End Try

    End Sub




End Class
