' Serves a paged list grid as JSON, either from a fresh query, a requested page of the query kept
' in session, or a re-sorted version of that query. ProcessRequest picks the mode from the
' request, gets a DataTable, and writes a JSON array: a header object with page data, then one
' object per row of the requested page. The SQL text in session "lstsSQL" is shared state between
' requests. ff_SortTable rewrites its ORDER BY clause and saves it back, so the next page request
' reads the new order. Under the JET provider, ff_GetCorrectFieldNameforSorting first maps grid
' column names to qualified table fields.
Imports System.Linq
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Web.SessionState
Imports System.Web.HttpContext
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class ListHandler
    Implements System.Web.IHttpHandler, IRequiresSessionState

    Dim strVal As String = String.Empty
    ''' <summary>
    ''' Rows per page, used for the page count and the slice bounds of the rows written out.
    ''' </summary>
    Dim PageSize As Integer = 30

    Dim RUD_EmpMNGR As Boolean = True
    Dim TERUDNUrTEs As Boolean = True
    Dim curr_EmpID As String = String.Empty
    Dim status As Boolean = True
    Dim curr_ProjID As String = String.Empty
    Dim curr_SortOrder As String = String.Empty
    Dim curr_Filterlist As String = String.Empty
    Dim projectcontrol As Boolean = False
    Dim clientRule As Boolean = True
    Dim filtersON As Boolean = False
    Dim reqtextbxName As String = String.Empty
    Dim showInactive As Boolean = False
    Dim ClientProjects As Boolean = False
    Dim ClntID As String = String.Empty
    Dim Reqfrm As String = String.Empty

    Dim SkipEmployeeControl As Boolean = True
    Dim MIProjstatus As Boolean = False
    Dim ShowSupervisor As Boolean = False
    Dim PConEcSecurity As Boolean = False
    Dim AccountDisplayType As String = String.Empty
    Dim ShowConsultants As Boolean = False
    Dim ShowEmployeeOnly As Boolean = False

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        Dim dtSource As DataTable
        Dim dvSource As DataView = New DataView()
        Dim customstring As String
        Dim NextPageWay As Integer = 1
        ' PageNumber wins over SortBy when both are sent. Only the third branch applies the saved
        ' sort setting and stores "ListTble".
        If context.Request("PageNumber") <> "" Then
            dtSource = ff_GetNextPage(context.Request("PageNumber"))
            NextPageWay = CInt(context.Request("PageNumber"))
        ElseIf context.Request("SortBy") <> "" Then
            dtSource = ff_SortTable(context.Request("SortBy"))
            NextPageWay = "1"
        Else
            dtSource = ff_ParseRequest(context)

            If Not dtSource Is Nothing Then
                If dtSource.Rows.Count > 0 Then
                    Dim pGridSorting As String = ""
                    ' Reads the user's saved sort setting, passing "ID ASC" as the default.
                    pGridSorting = gf_GetSettings(CType(context.Session("cnGlobal"), OleDbConnection), "FrmList_GRID_SORTFLD", "ID ASC", True, context.Session("gs_UserID").ToUpper)
                    If Not strVal = "Project" Then
                        ' A saved sort on the custom-labelled ID column is reduced to the plain ID
                        ' column. For example, with label "Cust", "CustID DESC" becomes "ID DESC".
                        ' This is skipped when strVal is "Project".
                        If ((pGridSorting = context.Session("Client_CustomLabel") & "ID ASC") Or (pGridSorting = context.Session("Client_CustomLabel") & "ID DESC")) Then
                            pGridSorting = If(pGridSorting.EndsWith("DESC"), "ID DESC", "ID ASC")
                        End If
                    End If

                    ' Any sort string without ASC is recorded as DESC.
                    context.Session("TLIST_LastSortOrder") = IIf(pGridSorting.Contains("ASC"), "ASC", "DESC")


                    'sort the datatable here

                    dvSource = dtSource.DefaultView
                    ' Strips ASC/DESC to get the bare column name. If the table lacks that column,
                    ' the view falls back to "ID ASC" rather than failing on an unknown sort
                    ' column.
                    If Not dtSource.Columns.Contains(pGridSorting.Replace("ASC", "").Replace("DESC", "").Trim()) Then
                        dvSource.Sort = "ID ASC"
                    Else
                        dvSource.Sort = pGridSorting
                    End If

                    ' ToTable copies the rows in sorted order, so the row indexes used for paging
                    ' below follow the sort.
                    dtSource = dvSource.ToTable()

                    context.Session("ListTble") = dtSource
                End If
            End If
        End If
        ' A Nothing or empty table writes nothing, leaving the response body empty.
        If Not dtSource Is Nothing Then
            If dtSource.Rows.Count > 0 Then
                Dim SB As StringBuilder

                Dim writer As New Jayrock.Json.JsonTextWriter(context.Response.Output)

                ' Wraps the session TxtBox and ViewBy values in HTML-encoded quotes, with a
                ' trailing comma.
                customstring = "&quot;" & context.Session("TxtBox") + "&quot;,&quot;" + context.Session("ViewBy") & "&quot;,"
                writer.WriteStartArray()

                writer.WriteStartObject()
                writer.WriteMember("CustomString")
                writer.WriteValue(customstring)

                ' Ceiling division. With 65 rows, 65 \ 30 = 2 and 65 Mod 30 = 5, so pageCount
                ' becomes 3.
                Dim pageCount As Integer = dtSource.Rows.Count \ PageSize

                If dtSource.Rows.Count Mod PageSize > 0 Then
                    pageCount = pageCount + 1
                End If
                writer.WriteMember("PageData")
                ' Sent as "pageCount,currentPage", for example "3,2".
                writer.WriteValue(pageCount & "," & NextPageWay)
                writer.WriteEndObject()

                Dim pageStart As Integer = PageSize * (NextPageWay - 1)
                ' A page past the end restarts at row 0. With 65 rows, page 5 gives start 120, so
                ' row 0 is used, but PageData still reports page 5.
                If pageStart >= dtSource.Rows.Count Then
                    pageStart = 0
                End If
                ' Page 3 of 65 rows gives start 60 and end 89, which is clamped to 64.
                Dim pageEnd = pageStart + PageSize - 1
                If pageEnd >= dtSource.Rows.Count Then
                    pageEnd = dtSource.Rows.Count - 1
                End If

                Dim cellValue As String
                For Row As Int16 = CShort(pageStart) To CShort(pageEnd)
                    writer.WriteStartObject()

                    For Column As Int16 = 0 To dtSource.Columns.Count - 1
                        Dim z As String = dtSource.Columns(Column).ColumnName
                        writer.WriteMember(z)

                        ' Every cell is written as a string, and DBNull becomes an empty string.
                        If Not IsDBNull(dtSource.Rows(Row)(z)) Then

                            cellValue = dtSource.Rows(Row)(z).ToString
                        Else
                            cellValue = String.Empty
                        End If


                        writer.WriteValue(cellValue)
                    Next Column
                    writer.WriteEndObject()
                Next Row
                writer.WriteEndArray()
            End If


        End If

    End Sub

    Private Function ff_GetNextPage(pPageNumber) As DataTable
        ff_GetNextPage = Nothing
        Try
            ' The page size of 30 matches PageSize. Any failure is passed on to the handler's
            ' caller.
            ff_GetNextPage = gf_GetDataTable(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection),
                                                HttpContext.Current.Session("lstsSQL"), pPageNumber, 30,
                                                HttpContext.Current.Session("MaximumRecords"), True)
            ' Throws only when no table came back although session SQL is present. With empty SQL
            ' it returns Nothing, and the handler writes no output.
            If ff_GetNextPage Is Nothing AndAlso (HttpContext.Current.Session("lstsSQL") & "").Trim() <> "" Then Throw New Exception("The list page could not be read.")
        Catch ex As Exception
            ' Rethrows with the original stack trace intact.
            Throw
        End Try
    End Function

    Private Function ff_SortTable(pSortByField As String) As DataTable
        ff_SortTable = Nothing
        Dim blnValidField As Boolean
        Dim pPageNumber As String = "1"

        ' The stored SQL is the base for the new ORDER BY. It is saved back only after the read
        ' succeeds.
        Dim wSQL As String = HttpContext.Current.Session("lstsSQL")

        If System.Web.HttpContext.Current.Session("gs_DataProvider") = "JET" Then
            ' Passed ByRef, so under JET pSortByField may be replaced by a qualified name such as
            ' "Project.ProjectID" before the pattern check.
            blnValidField = ff_GetCorrectFieldNameforSorting(pSortByField)
        End If

        ' Allows only letters, digits, underscore, dot and square brackets in the field that gets
        ' spliced into SQL.
        Dim blnSafeField As Boolean = pSortByField IsNot Nothing AndAlso Regex.IsMatch(pSortByField, "^[A-Za-z0-9_\.\[\]]+$")

        ' Under SQL the field is used as given. Under JET it must have been mapped. For any other
        ' provider blnValidField stays False, so the stored SQL is re-read unchanged.
        If (HttpContext.Current.Session("gs_DataProvider") = "SQL" Or blnValidField = True) AndAlso blnSafeField Then
            ' Toggles direction from the current statement's ending. For example, "...ORDER BY
            ' Name DESC;" sorted by ID becomes "... ORDER BY ID ASC;", and any other ending yields
            ' DESC.
            If wSQL.EndsWith("DESC") Or wSQL.EndsWith("DESC;") Then
                If wSQL.IndexOf("ORDER BY") <> -1 Then
                    wSQL = wSQL.Substring(0, wSQL.IndexOf("ORDER BY"))
                    wSQL = wSQL & " ORDER BY " & pSortByField & " ASC;"
                Else
                    ' With no ORDER BY, every semicolon is removed before the clause is appended.
                    wSQL = wSQL.Replace(";", "")
                    wSQL = wSQL & " ORDER BY " & pSortByField & " ASC;"
                End If
            Else
                If wSQL.IndexOf("ORDER BY") <> -1 Then
                    wSQL = wSQL.Substring(0, wSQL.IndexOf("ORDER BY"))
                    wSQL = wSQL & " ORDER BY " & pSortByField & " DESC;"
                Else
                    wSQL = wSQL.Replace(";", "")
                    wSQL = wSQL & " ORDER BY " & pSortByField & " DESC;"
                End If
            End If
        End If
        Try
            ' A sort always restarts at page 1.
            ff_SortTable = gf_GetDataTable(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection),
                                           wSQL, pPageNumber, 30,
                                           HttpContext.Current.Session("MaximumRecords"), True)
            If ff_SortTable Is Nothing AndAlso wSQL.Trim() <> "" Then Throw New Exception("The sorted list could not be read.")
            HttpContext.Current.Session("lstsSQL") = wSQL
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Tests the stored SQL for " FROM Project ", " FROM Employee ", " FROM Activity ", " FROM
    ''' Expense " and " FROM Client " in that order, and the first match decides. Only "ID" and
    ''' "Name" are mapped, plus "ClientID" for Project. Any other field, or SQL matching none of
    ''' these tables, returns False, which is the default Boolean result.
    ''' </summary>
    Private Function ff_GetCorrectFieldNameforSorting(ByRef pSortByField As String) As Boolean
        Dim pwsSQL As String
        pwsSQL = HttpContext.Current.Session("lstsSQL")
        If pwsSQL.Contains(" FROM Project ") Then
            ff_GetCorrectFieldNameforSorting = True
            If pSortByField = "ID" Then
                pSortByField = "Project.ProjectID"
            ElseIf pSortByField = "Name" Then
                pSortByField = "Project.ProjectName"
            ElseIf pSortByField = "ClientID" Then
                pSortByField = "Project.ClientID"
            Else
                ff_GetCorrectFieldNameforSorting = False
            End If
        ElseIf pwsSQL.Contains(" FROM Employee ") Then
            ff_GetCorrectFieldNameforSorting = True
            If pSortByField = "ID" Then
                pSortByField = "Employee.EmployeeID"
            ElseIf pSortByField = "Name" Then
                pSortByField = "Employee.EmpFName"
            Else
                ff_GetCorrectFieldNameforSorting = False
            End If
        ElseIf pwsSQL.Contains(" FROM Activity ") Then
            ff_GetCorrectFieldNameforSorting = True
            If pSortByField = "ID" Then
                pSortByField = "Activity.ActivityID"
            ElseIf pSortByField = "Name" Then
                pSortByField = "Activity.ActivityDescription"
            Else
                ff_GetCorrectFieldNameforSorting = False
            End If
        ElseIf pwsSQL.Contains(" FROM Expense ") Then
            ff_GetCorrectFieldNameforSorting = True
            If pSortByField = "ID" Then
                pSortByField = "Expense.ExpID"
            ElseIf pSortByField = "Name" Then
                pSortByField = "Expense.ExpDescription"
            Else
                ff_GetCorrectFieldNameforSorting = False
            End If
        ElseIf pwsSQL.Contains(" FROM Client ") Then
            ff_GetCorrectFieldNameforSorting = True
            If pSortByField = "ID" Then
                pSortByField = "Client.ClientID"
            ElseIf pSortByField = "Name" Then
                pSortByField = "Client.ClientCompany"
            Else
                ff_GetCorrectFieldNameforSorting = False
            End If
        End If
    End Function




    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            ' ASP.NET creates a new handler for each request, so instance fields never carry state
            ' between requests.
            Return False
        End Get
    End Property

End Class
