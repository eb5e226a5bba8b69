Imports System
Imports System.Reflection
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.Data


Namespace WSExtensions

Public Module ExtensionModule
    <Runtime.CompilerServices.Extension()> _
    Public Function GetAllControls(pContainerCtrl As Control) As IEnumerable(Of Control)
        Dim columns As New List(Of Control)
        Dim t As Control

        ' Walks the tree depth first. Each child is added only if it is a WebControl or
        ' LiteralControl, but every child is recursed into, so matching descendants of other
        ' control types are still collected, a parent before its descendants.
        If pContainerCtrl.HasControls Then
            For Each t In pContainerCtrl.Controls
                If TypeOf t Is WebControls.WebControl Then
                    columns.Add(DirectCast(t, WebControls.WebControl))
                ElseIf TypeOf t Is System.Web.UI.LiteralControl Then
                    columns.Add(DirectCast(t, System.Web.UI.LiteralControl))
                End If

                columns = columns.Concat(GetAllControls(t)).ToList
            Next
        End If

        Return columns
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function IsEmail(ByVal text As String) As Boolean
        Dim lRegEX = New Regex("\S+@\S+\.\S+", RegexOptions.Compiled)

        If lRegEX.IsMatch(text) Then
            Return True
        Else
            Return False
        End If

    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function isDateBetween(ByVal inBetweenDate As DateTime, ByVal startDate As DateTime, ByVal endDate As DateTime) As Boolean
        ' Both bounds are inclusive, so a date equal to startDate or endDate returns True.
        If (inBetweenDate < startDate) OrElse inBetweenDate > endDate Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes duplicate rows, comparing the values of all columns in the datatable
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub RemoveDuplicateRows(ByRef dt As DataTable)
        Dim lColNames() As String

        ReDim lColNames(dt.Columns.Count - 1)

        For i As Integer = 0 To dt.Columns.Count - 1
            lColNames(i) = dt.Columns(i).ColumnName
        Next

        ' ToTable with distinct set to True over every column keeps one copy of each fully
        ' identical row. It reads DefaultView, so the view's current filter and sort apply, and
        ' ByRef replaces the caller's table with the new one.
        dt = dt.DefaultView.ToTable(True, lColNames)

    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function IsNothingOrEmpty(ByRef dt As DataTable) As Boolean
        Dim lRetVal As Boolean

        ' A Nothing table returns True before Rows is touched.
        lRetVal = dt Is Nothing

        If Not lRetVal Then
            lRetVal = dt.Rows.Count = 0
        End If

        Return lRetVal
    End Function

    ''' <summary>
    ''' Replace the first instance of the string with the replacement text
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceFirst(ByVal str As String, ByVal searchTxt As String, ByVal replaceTxt As String) As String

        Dim pos As Integer = str.IndexOf(searchTxt)

        If pos < 0 Then
            Return str
        End If

        ' Example: "a-b-c".ReplaceFirst("-", "+") finds position 1 and returns "a" + "+" + "b-c",
        ' i.e. "a+b-c". ReplaceLast does the same at position 3, giving "a-b+c".
        Return str.Substring(0, pos) + replaceTxt + str.Substring(pos + searchTxt.Length)

    End Function
    ''' <summary>
    ''' Replace the Last instance of the string with the replacement text
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceLast(ByVal str As String, ByVal searchTxt As String, ByVal replaceTxt As String) As String

        Dim pos As Integer = str.LastIndexOf(searchTxt)

        If pos < 0 Then
            Return str
        End If

        Return str.Substring(0, pos) + replaceTxt + str.Substring(pos + searchTxt.Length)
    End Function

    Private ReadOnly UnixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    <Runtime.CompilerServices.Extension()>
    Public Function ToUnixTime(dateTime As DateTime) As Long
        ' DateTime subtraction ignores Kind, so the input is measured as if it were UTC. Dividing
        ' ticks by 10,000 gives milliseconds, and the Double quotient is rounded to Long. One
        ' second after UnixEpoch is 10,000,000 ticks and returns 1000.
        Return CType((dateTime - UnixEpoch).Ticks / 10000, Long)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub RemoveAt(Of T)(ByRef a As T(), index As Integer)
        ' Shifts the elements after index one slot left, then shrinks the array by one, which is
        ' why a is ByRef. For {10,20,30,40} with index 1, the copy gives {10,30,40,40} and the
        ' ReDim leaves {10,30,40}.
        Array.Copy(a, index + 1, a, index, UBound(a) - index)
        ReDim Preserve a(UBound(a) - 1)
    End Sub
End Module
End Namespace
