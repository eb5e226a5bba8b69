' Serves one page of a list as a JSON array, building the rows from SQL and settings kept in the
' session. A PageNumber request refetches with the session's "lstsSQL" query. A SortBy request
' rewrites that query's ORDER BY to flip direction and refetches page one. Any other request gets
' its table from ff_ParseRequest, sorts it by the user's saved sort setting and stores it in
' session "ListTble". Every branch ends in the same writer, which emits a header object and then
' one object per row of the current page. The branches share the session connection "cnGlobal",
' "lstsSQL", "MaximumRecords" and "gs_DataProvider".
Imports System.Web
Imports System.Web.SessionState
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls


Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class ListHandler : Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Compared with "Project" in ProcessRequest to decide whether a saved client-ID sort is kept.
    ''' </summary>
    Dim strVal As String = String.Empty
    ''' <summary>
    ''' Rows per page for the JSON output; the fetch helpers below pass the same count as a literal
    ''' 30.
    ''' </summary>
    Dim PageSize As Integer = 30
    Dim RUD_EmpMNGR As Boolean = True
    Dim TERUDNUrTEs As Boolean = True

#Region "Private Global Members"
    Private curr_EmpID As String = String.Empty
#End Region

#Region " MEMBER VARIABLES "
    Dim status As Boolean = True
    Dim curr_ProjID As String = String.Empty
    Dim curr_SortOrder As String = String.Empty
    Dim curr_Filterlist As String = String.Empty
#End Region


    Dim projectcontrol As Boolean = False

    '*********************************
    '* since Client is effectively disabled, 
    '* then Project should override the clientRule as well.
    '* Need a second Client rule to allow for override in project
    '*********************************
    Dim clientRule As Boolean = True
    Dim filtersON As Boolean = False
    Dim reqtextbxName As String = String.Empty
    Dim ClientProjects As Boolean = False
    Dim ClntID As String = String.Empty
    Dim Reqfrm As String = String.Empty


    Dim SkipEmployeeControl As Boolean = True
    Dim MIProjstatus As Boolean = False
    Dim ShowSupervisor As Boolean = False
    Dim PConEcSecurity As Boolean = False
    Dim AccountDisplayType As String = String.Empty

    ''' <summary>
    ''' Returning False makes ASP.NET build a new handler for each request, so every field here
    ''' starts from its initializer each time.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        Dim oDT As DataTable
        Dim oView As New DataView
        Dim strCustomText As String
        Dim PageNumber As Integer = 1
        Dim sSortBy, sField As String
        Dim StartRecord, EndRecord As Integer
        Dim iRowIndex As Short
        Dim iColumnIndex As Short
        Dim iTotalPages As Integer
        Dim sTempVal As String
        Dim oJsonWriter As Jayrock.Json.JsonTextWriter

        ' A PageNumber parameter wins over SortBy, and only when both are empty is the request
        ' parsed afresh and sorted from the saved setting.
        If context.Request("PageNumber") <> "" Then
            oDT = ff_GetNextPage(context.Request("PageNumber"))
            PageNumber = CInt(context.Request("PageNumber"))
        ElseIf context.Request("SortBy") <> "" Then
            oDT = ff_SortTable(context.Request("SortBy"))
            PageNumber = "1"
        Else
            oDT = ff_ParseRequest(context)

            If oDT IsNot Nothing AndAlso oDT.Rows.Count > 0 Then
                ' datatable is ready  and start off with sorting starting here 
                'bind a table to a dataview
                '' Get the last sort order

                sSortBy = ""
                ' The saved sort comes back as "column direction", falling back to "ID ASC", keyed
                ' by the upper-cased user ID.
                sSortBy = gf_GetSettings(CType(context.Session("cnGlobal"), OleDbConnection), "FrmList_GRID_SORTFLD", "ID ASC", True, context.Session("gs_UserID").ToUpper())


                ' If the client label is "Client", a saved "ClientID ASC" or "ClientID DESC"
                ' becomes plain "ID" unless strVal is "Project".
                If strVal <> "Project" AndAlso (sSortBy = context.Session("Client_CustomLabel") & "ID ASC" Or sSortBy = context.Session("Client_CustomLabel") & "ID DESC") Then
                    ' temporary disabling Client from settings.
                    ' set it to ID always.
                    sSortBy = "ID"

                End If

                ' A bare "ID" contains neither keyword, so it is recorded as "DESC" here.
                context.Session("TLIST_LastSortOrder") = IIf(sSortBy.Contains("ASC"), "ASC", "DESC")

                oView = oDT.DefaultView
                ' Stripping the direction leaves the column name, e.g. "Name DESC" gives "Name"; a
                ' name that is not a column falls back to "ID ASC".
                If Not oDT.Columns.Contains(sSortBy.Replace("ASC", "").Replace("DESC", "").Trim()) Then

                    oView.Sort = "ID ASC"
                Else
                    oView.Sort = sSortBy
                End If

                ' ToTable copies the rows in view order, so the index-based paging below follows
                ' the chosen sort.
                oDT = oView.ToTable
                context.Session("ListTble") = oDT

            End If
        End If
        ''' code ended for sorting
        If Not oDT Is Nothing AndAlso oDT.Rows.Count > 0 Then

            ' JSON is written straight into the response; when there are no rows nothing is
            ' written at all.
            oJsonWriter = New Jayrock.Json.JsonTextWriter(context.Response.Output)

            ' Both session values are wrapped in &quot; entities, and the string ends with a
            ' comma.
            strCustomText = "&quot;" & context.Session("TxtBox") + "&quot;,&quot;" + context.Session("ViewBy") & "&quot;,"

            oJsonWriter.WriteStartArray()
            oJsonWriter.WriteStartObject()
            oJsonWriter.WriteMember("CustomString")
            oJsonWriter.WriteValue(strCustomText)


            ' Integer division plus a partial page, e.g. 65 rows gives 65\30 = 2, remainder 5, so
            ' 3 pages.
            iTotalPages = oDT.Rows.Count \ PageSize
            If oDT.Rows.Count Mod PageSize > 0 Then iTotalPages = iTotalPages + 1
            oJsonWriter.WriteMember("PageData")
            oJsonWriter.WriteValue(iTotalPages & "," & PageNumber)
            oJsonWriter.WriteEndObject()

            ' For page 3 of 65 rows, StartRecord is 60 and EndRecord 89, which is clamped to 64; a
            ' page past the end, such as page 5 (start 120), restarts at row 0.
            StartRecord = PageSize * (PageNumber - 1)

            If StartRecord >= oDT.Rows.Count Then StartRecord = 0

            EndRecord = StartRecord + PageSize - 1


            If EndRecord >= oDT.Rows.Count Then EndRecord = oDT.Rows.Count - 1

            For iRowIndex = StartRecord To EndRecord
                oJsonWriter.WriteStartObject()
                For iColumnIndex = 0 To oDT.Columns.Count - 1
                    sField = oDT.Columns.Item(iColumnIndex).ColumnName
                    oJsonWriter.WriteMember(sField)
                    ' DBNull becomes an empty string, so every row object carries every column,
                    ' and all values are written as strings.
                    If Not IsDBNull(oDT.Rows(iRowIndex).Item(sField)) Then
                        sTempVal = oDT.Rows(iRowIndex).Item(sField)

                    Else
                        sTempVal = String.Empty
                    End If
                    oJsonWriter.WriteValue(sTempVal)
                Next iColumnIndex
                oJsonWriter.WriteEndObject()
            Next iRowIndex

            oJsonWriter.WriteEndArray()
        End If
    End Sub


#Region " GET NEXT RECORD SET"
    ''' <summary>
    ''' Reruns the session's stored list query for the given page, passing 30 as the page size.
    ''' </summary>
    Private Function ff_GetNextPage(ByVal pPageNumber As Object) As DataTable
        Dim tDT As DataTable = Nothing
        Try
            ' A page number that cannot convert to Short throws, the exception is swallowed, and
            ' Nothing is returned, so ProcessRequest writes no output.
            tDT = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), HttpContext.Current.Session("lstsSQL"), CType(pPageNumber, Short), 30, HttpContext.Current.Session("MaximumRecords"), True)
        Catch ex As Exception

        End Try
        Return tDT
    End Function
#End Region

#Region " SORT BY COLUMN"
    ''' <summary>
    ''' Flips the ORDER BY direction of the stored query for the given column, saves the new query,
    ''' and returns page one of it.
    ''' </summary>
    Private Function ff_SortTable(ByVal pSortByField As String) As DataTable
        Dim tDT As DataTable = Nothing
        Dim tIsFieldcorrected As Boolean
        Dim strListSQL As String
        Dim pPageNo As String = "1"


        strListSQL = HttpContext.Current.Session("lstsSQL")

        ' Only JET maps the short names to qualified columns; for other providers
        ' tIsFieldcorrected stays False.
        If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
            tIsFieldcorrected = ff_GetCorrectFieldNameforSorting(pSortByField)
        End If

        ' only plain column names may be placed into the ORDER BY clause
        If (HttpContext.Current.Session("gs_DataProvider") = "SQL" Or tIsFieldcorrected) AndAlso Regex.IsMatch(pSortByField, "^[\w.]+$") Then
            ' The direction flips: a query ending "ORDER BY Name DESC;" sorted on ID becomes "...
            ' ORDER BY ID ASC;", and any other ending gets DESC.
            If strListSQL.EndsWith("DESC") Or strListSQL.EndsWith("DESC;") Then
                'check for order by clause before ordering the 
                If strListSQL.IndexOf("ORDER BY") <> -1 Then

                    ' Everything from the first "ORDER BY" onward is dropped before the new clause
                    ' is appended.
                    strListSQL = strListSQL.Substring(0, strListSQL.IndexOf("ORDER BY"))
                    strListSQL = strListSQL & " ORDER BY " & pSortByField & " ASC;"
                Else
                    ' Every semicolon in the query is removed, not only a trailing one, before the
                    ' clause and a final ";" are added.
                    strListSQL = strListSQL.Replace(";", "")
                    strListSQL = strListSQL & " ORDER BY " & pSortByField & " ASC;"
                End If

            Else

                If strListSQL.IndexOf("ORDER BY") <> -1 Then

                    strListSQL = strListSQL.Substring(0, strListSQL.IndexOf("ORDER BY"))
                    strListSQL = strListSQL & " ORDER BY " & pSortByField & " DESC;"

                Else
                    strListSQL = strListSQL.Replace(";", "")
                    strListSQL = strListSQL & " ORDER BY " & pSortByField & " DESC;"
                End If

            End If

            ' Saving the rewritten query makes later PageNumber requests page through the new
            ' order.
            HttpContext.Current.Session("lstsSQL") = strListSQL

        End If


        ' Page one is refetched even when the field was rejected and the stored query is
        ' unchanged.
        Try
            tDT = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), HttpContext.Current.Session("lstsSQL"), CType(pPageNo, Short), 30, HttpContext.Current.Session("MaximumRecords"), True)

        Catch ex As Exception

        End Try
        Return tDT
    End Function
#End Region

    ''' <summary>
    ''' Uses the FROM clause of the stored query to turn "ID" or "Name" into a table-qualified
    ''' column, changing the caller's variable through ByRef.
    ''' </summary>
    Private Function ff_GetCorrectFieldNameforSorting(ByRef pSortByField As String) As Boolean
        Dim tIs_SortByFieldCorrect As Boolean
        Dim strSQL As String

        strSQL = HttpContext.Current.Session("lstsSQL")
        ' Tables are tested in this order and the first match wins; the table name needs a space
        ' on both sides to match.
        If (strSQL.Contains(" FROM Project ")) Then
            tIs_SortByFieldCorrect = True
            If (pSortByField = "ID") Then
                pSortByField = "Project.ProjectID"
            ElseIf (pSortByField = "Name") Then
                pSortByField = "Project.ProjectName"
            ElseIf (pSortByField = "ClientID") Then
                pSortByField = "Project.ClientID"
            Else
                tIs_SortByFieldCorrect = False
            End If
        ElseIf (strSQL.Contains(" FROM Employee ")) Then
            tIs_SortByFieldCorrect = True
            If (pSortByField = "ID") Then
                pSortByField = "Employee.EmployeeID"
            ElseIf (pSortByField = "Name") Then
                pSortByField = "Employee.EmpFName"
            Else
                tIs_SortByFieldCorrect = False
            End If
        ElseIf (strSQL.Contains(" FROM Activity ")) Then
            tIs_SortByFieldCorrect = True
            If (pSortByField = "ID") Then
                pSortByField = "Activity.ActivityID"
            ElseIf (pSortByField = "Name") Then
                pSortByField = "Activity.ActivityDescription"
            Else
                tIs_SortByFieldCorrect = False
            End If
        ElseIf (strSQL.Contains(" FROM Expense ")) Then
            tIs_SortByFieldCorrect = True
            If (pSortByField = "ID") Then
                pSortByField = "Expense.ExpID"
            ElseIf (pSortByField = "Name") Then
                pSortByField = "Expense.ExpDescription"
            Else
                tIs_SortByFieldCorrect = False
            End If
        ElseIf (strSQL.Contains(" FROM Client ")) Then
            tIs_SortByFieldCorrect = True
            If (pSortByField = "ID") Then
                pSortByField = "Client.ClientID"
            ElseIf (pSortByField = "Name") Then
                pSortByField = "Client.ClientCompany"
            Else
                tIs_SortByFieldCorrect = False
            End If
        End If


        ' False when no listed table is found or when the field is neither "ID" nor "Name" (or
        ' "ClientID" for Project).
        Return tIs_SortByFieldCorrect
    End Function
End Class
