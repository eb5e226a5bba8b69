' Extension methods for walking web control trees, simple text and date checks, Unix-time
' conversion, DataTable cleanup, first or last string replacement, array element removal and
' building query strings from name-value collections. Each method stands alone; the only shared
' state is the epoch value used by ToUnixTime.
Imports System.Web
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized

Namespace WSExtensions
Public Module ExtensionModule
    ' DateTime.ToUnixTime()
    Private ReadOnly UnixEpoch As DateTime = New DateTime(1970, 1, 1)


#Region "ControlSet"

    ''' <summary>
    ''' Walks the tree depth-first and lists each WebControl or LiteralControl before its
    ''' descendants. It descends into every child, so matching controls nested inside other control
    ''' types are still found, and a control with no children gives an empty list.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
   Public Function GetAllControls(pContainerCtrl As Control) As IEnumerable(Of Control)
        Dim lst_AllControls As List(Of Control) = New List(Of Control)()

        If pContainerCtrl.HasControls() Then
            For Each ctrl As Control In pContainerCtrl.Controls
                If TypeOf ctrl Is WebControls.WebControl Then
                    lst_AllControls.Add(CType(ctrl, WebControls.WebControl))
                ElseIf TypeOf ctrl Is LiteralControl Then
                    lst_AllControls.Add(CType(ctrl, LiteralControl))
                End If

                lst_AllControls = lst_AllControls.Concat(GetAllControls(ctrl)).ToList()
            Next
        End If
        Return lst_AllControls
    End Function
#End Region

#Region "RegExPatterns"
    <System.Runtime.CompilerServices.Extension()> _
    Public Function IsEmail(ByVal text As String) As Boolean
        Dim regex As New Regex("\S+@\S+\.\S+", RegexOptions.Compiled)
        If regex.IsMatch(text) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "XMLParser"

#End Region

#Region "DateTimeExtensions"
    <System.Runtime.CompilerServices.Extension()> _
    Public Function isDateBetween(ByVal inBetweenDate As Date, ByVal startDate As Date, ByVal endDate As Date) As Boolean
        ' Both bounds are inclusive.
        If inBetweenDate >= startDate _
        AndAlso inBetweenDate <= endDate Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region


#Region "DataTableExtensions"
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub RemoveDuplicateRows(ByRef dt As DataTable)
        ' Removes duplicate rows from a DataTable
        Dim pColumn(dt.Columns.Count - 1) As String
        Dim i As Integer = 0

        For i = 0 To dt.Columns.Count - 1
            pColumn(i) = dt.Columns(i).ColumnName
        Next

        ' ToTable with distinct set to True over every column keeps one copy of each fully
        ' identical row. Because it reads DefaultView, any RowFilter or Sort on the view also
        ' applies, and the caller's variable then refers to the new table.
        dt = dt.DefaultView.ToTable(True, pColumn)
    End Sub
    <System.Runtime.CompilerServices.Extension()> _
    Public Function IsNothingOrEmpty(ByRef dt As DataTable) As Boolean
        Return dt Is Nothing OrElse dt.Rows.Count = 0
    End Function

#End Region

#Region "StringExtensions"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ReplaceFirst(ByVal str As String, ByVal searchTxt As String, ByVal replaceTxt As String) As String
        ' Uses culture-sensitive IndexOf and replaces only the first occurrence, so a-b-c with -
        ' replaced by + gives a+b-c.
        Dim index As Integer = str.IndexOf(searchTxt)

        If (index < 0) Then
            Return str
        End If

        Return str.Substring(0, index) + replaceTxt + str.Substring(index + searchTxt.Length)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ReplaceLast(ByVal str As String, ByVal searchTxt As String, ByVal replaceTxt As String) As String
        Dim index As Integer = str.LastIndexOf(searchTxt)

        If (index < 0) Then
            Return str
        End If

        Return str.Substring(0, index) + replaceTxt + str.Substring(index + searchTxt.Length)
    End Function

#End Region

#Region "Date Time Extensions"
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToUnixTime(ByVal dateTime As DateTime) As Long
        ' Dividing ticks by 10,000 gives milliseconds since the epoch, not seconds, and the
        ' input's Kind is not considered; one second after the epoch is 10,000,000 ticks and
        ' returns 1000.
        Return CLng((dateTime - UnixEpoch).Ticks / 10000.0)
    End Function

#End Region

#Region "Array Extensions"
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub RemoveAt(Of T)(ByRef a() As T, ByVal index As Int32)
        ' Shifts the elements after index one place left, then shrinks the array by one, so
        ' a,b,c,d with index 1 becomes a,c,d,d and then a,c,d.
        Array.Copy(a, index + 1, a, index, UBound(a) - index)
        ReDim Preserve a(UBound(a) - 1)
    End Sub
#End Region

#Region "WebString Extensions"
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToQueryString(ByVal parameters As NameValueCollection, ByVal delimiter As String, ByVal omitEmpty As Boolean) As String

        If String.IsNullOrEmpty(delimiter) Then
            delimiter = "&"
        End If

        Dim equalSign As Char = "="c

        Dim vPropertyString As List(Of String) = New List(Of String)()

        For i As Integer = 0 To parameters.Count - 1
            ' A key with no values is treated as one Nothing value, which omitEmpty drops and
            ' otherwise yields key= with nothing after it. Keys are not URL-encoded, and each
            ' value of a multi-valued key becomes its own pair.
            Dim vPropertyValues As String() = If(parameters.GetValues(i), New String() {Nothing})

            For Each vPropertyValue As String In vPropertyValues
                Dim vInclude = If(omitEmpty, Not String.IsNullOrWhiteSpace(vPropertyValue), True)

                If (vInclude) Then
                    vPropertyString.Add(parameters.GetKey(i) + equalSign + HttpUtility.UrlEncode(vPropertyValue))
                End If
            Next
        Next

        Return String.Join(delimiter, vPropertyString.ToArray())
    End Function

#End Region

End Module

End Namespace
