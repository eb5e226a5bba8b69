Option Explicit On
Option Infer On
Imports System.Web.Script.Serialization


''' <summary>
''' Creating custom JSON for data tables and data sets
''' </summary>
Public Class JSONHelper
    ''' <summary>
    ''' Convert Data table to a dcitionary object
    ''' </summary>
    Private Shared Function DataRowsToDictionary(table As DataTable) As List(Of Dictionary(Of [String], Object))
        ' Builds one dictionary per row, keyed by column name and holding the raw cell values, so
        ' null cells stay DBNull.Value. An empty table gives an empty list.
        Dim rows As New List(Of Dictionary(Of [String], Object))()

        For Each row As DataRow In table.Rows
            Dim dict As New Dictionary(Of [String], Object)()

            For i = 0 To table.Columns.Count - 1
                dict.Add(table.Columns(i).ColumnName, row(i))
            Next
            rows.Add(dict)
        Next
        Return rows
    End Function

    Public Shared Function DataTableToJson(table As DataTable) As Dictionary(Of [String], Object)
        Dim dict As New Dictionary(Of String, Object)
        ' The row list is wrapped under the table's TableName. For example, a table named Orders
        ' gives a single Orders key whose value is the list of row dictionaries.
        dict.Add(table.TableName, CType(DataRowsToDictionary(table), List(Of Dictionary(Of String, Object))))
        Return dict
    End Function

    Public Shared Function DataSetToJson(data As DataSet) As Dictionary(Of [String], Object)
        Dim dict As New Dictionary(Of String, Object)

        For Each table As DataTable In data.Tables
            ' Dictionary.Add throws ArgumentException if two tables share a TableName.
            dict.Add(table.TableName, CType(DataRowsToDictionary(table), List(Of Dictionary(Of String, Object))))
        Next

        Return dict
    End Function

End Class
