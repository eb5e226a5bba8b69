' Shared helpers for the web pages: delivering saved report exports to the browser, normalising
' GUID text for SQL literals, copying linked-file records onto invoices, walking the project
' hierarchy, filling dropdowns from lookup tables, and running a multi-column LIKE search. Nearly
' every method reads request state from HttpContext.Current.Session: the "cnGlobal" connection,
' "gs_DataProvider" (which selects "JET"- or "SQL"-style SQL text), "gs_UserID" and
' "FilenameWithoutExtension". For exports, gf_OpenReportInvoiceAsPDF either registers a popup
' script pointing at ReportCenter for "PDF" or hands off to fp_DownloadReportExport, which streams
' the file saved on the server under the session filename. The GUID helpers form a chain:
' gf_GetBackendCompatibleGuidString first normalises through gf_IsGuidMalformed and then wraps the
' result in provider-specific literal syntax. Callers must have these session entries set before
' calling.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports Microsoft.VisualBasic

Partial Public Module mdlGProc

#Region "Exports"

    ''' <summary>
    ''' For exactly "PDF" (case-sensitive) the method only emits client script; every other export
    ''' type goes to the file download and the method exits. The URL depends on pPageName: only
    ''' "ContextPDF" drops the "../" prefix, so "ContextPDF" with "PDF" gives
    ''' "ReportCenter/?ExportType=PDF", while "InvoiceReview" or any other name gives
    ''' "../ReportCenter/?ExportType=PDF".
    ''' </summary>
    Public Sub gf_OpenReportInvoiceAsPDF(ByVal pRptWinName As String, _
                                         ByVal pPage As System.Web.UI.Page, _
                                         Optional ByVal pPageName As String = "", _
                                         Optional ByVal pExportType As String = "PDF")
        Dim OpenWindowScript As String = ""
        Dim CombinedJAvasScript As String = ""
        Dim URLString As String
        If pExportType <> "PDF" Then
            fp_DownloadReportExport(pExportType)
            Exit Sub
        End If
        URLString = "../ReportCenter/?ExportType=" & pExportType

        If pPageName = "InvoiceReview" Then
            URLString = "../ReportCenter/?ExportType=" & pExportType
        ElseIf pPageName = "ContextPDF" Then
            URLString = "ReportCenter/?ExportType=" & pExportType
        End If


        'open a windows format window
        If HttpContext.Current.Session("FilenameWithoutExtension") & "" <> "" Then
            OpenWindowScript = "var Nwnd= window.open('" & URLString & "',"
            OpenWindowScript = OpenWindowScript & "'_blank',"
            ' When window.open returns null the script shows an alert and leaves the current
            ' window open; otherwise it focuses the popup and closes the current window.
            OpenWindowScript = OpenWindowScript & "'status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');if(Nwnd != null){Nwnd.focus();window.close();}else {alert('A Pop-Up blocker is enabled on this browser. For this application to work properly, you are required to turn off Pop-Up blocker for this web site.');}"
            CombinedJAvasScript = "<script language=Javascript> " & OpenWindowScript & "</script>"
            ' ASP.NET keeps only one script block per type and key, so repeated calls in one
            ' request emit "PDFWindow" once.
            pPage.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "PDFWindow", CombinedJAvasScript)
        End If
    End Sub

    ''' <summary>
    ''' Builds the path from the export base folder, the session filename and an extension chosen by
    ''' pExportType, then sends the file as an attachment and ends the response. Any exception,
    ''' including a missing file, goes to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_DownloadReportExport(ByVal pExportType As String)
        Try
            Dim strFullFilePath As String = ""
            Dim strBaseFolderPath As String
            Dim strExportFileExtension As String = ""
            'This is the Base Folder Location for Exports. They are all saved on the server and then exported from here to the browser.
            strBaseFolderPath = gf_GetReportExportsPhysicalFolderPath(False)
            strFullFilePath = strBaseFolderPath & "\" + System.Web.HttpContext.Current.Session("FilenameWithoutExtension")
            ' An export type not listed here leaves the content type unchanged and the extension
            ' empty, so the path and download name have no extension.
            Select Case pExportType
                Case "PDFEXPORT"
                    System.Web.HttpContext.Current.Response.ContentType = "application/pdf"
                    strExportFileExtension = ".pdf"
                Case "EXCEL"
                    System.Web.HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
                    strExportFileExtension = ".xls"
                Case "RTF"
                    System.Web.HttpContext.Current.Response.ContentType = "application/rtf"
                    strExportFileExtension = ".rtf"
                Case "XML"
                    System.Web.HttpContext.Current.Response.ContentType = "application/xml"
                    strExportFileExtension = ".xml"
                Case "DOC"
                    System.Web.HttpContext.Current.Response.ContentType = "application/vnd.ms-word"
                    strExportFileExtension = ".doc"
                Case "CSV"
                    System.Web.HttpContext.Current.Response.ContentType = "text/csv"
                    strExportFileExtension = ".csv"
            End Select
            System.Web.HttpContext.Current.Session("FilenameWithoutExtension") = System.Web.HttpContext.Current.Session("FilenameWithoutExtension").ToString().Replace(",", " ")
            HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment;Filename=" & System.Web.HttpContext.Current.Session("FilenameWithoutExtension") & strExportFileExtension)
            ' Clear removes only buffered body output, so the Content-Disposition header added
            ' just above is kept.
            HttpContext.Current.Response.Clear()
            strFullFilePath = strFullFilePath & strExportFileExtension
            'If File path exists then Write the File to the Response Object.
            If System.IO.File.Exists(strFullFilePath) Then
                ' UnescapeDataString decodes percent sequences in the path before the file is
                ' read.
                HttpContext.Current.Response.WriteFile(Uri.UnescapeDataString(strFullFilePath))
            Else
                ' Headers are cleared before throwing, so the exception handler's output is not
                ' labelled as a file download.
                HttpContext.Current.Response.ClearHeaders()
                Throw New System.IO.FileNotFoundException("Export file not found.", strFullFilePath)
            End If
            ' This is set only when the file was found and written.
            System.Web.HttpContext.Current.Session("FileExportComplete") = "True"
            ' Flush sends the file, and End stops page processing so no page markup is appended to
            ' the download.
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.End()
        Catch objException As System.Exception
            gp_ExceptionHandler(objException, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Close and Dispose run only on a reader that is still open. Because the argument is ByRef,
    ''' the caller's variable is set to Nothing in every case, so a second call does nothing.
    ''' </summary>
    Public Sub gp_CloseReader(ByRef objDataReader As IDataReader)
        If Not objDataReader Is Nothing Then
            If Not objDataReader.IsClosed Then
                objDataReader.Close()
                objDataReader.Dispose()
            End If
        End If
        objDataReader = Nothing
    End Sub
    ''' <summary>
    ''' Despite its name, returns the normalised GUID (lowercase, hyphenated "D" format) when the
    ''' input is valid, and "" when it is blank or cannot be parsed. Braces, parentheses and single
    ''' quotes are stripped first, so "'{6F9619FF-8B86-D011-B42D-00C04FC964FF}'" becomes
    ''' "6f9619ff-8b86-d011-b42d-00c04fc964ff".
    ''' </summary>
    Public Function gf_IsGuidMalformed(ByVal pGuidString As Object) As String
        '-- Current Code as per ProjectCenterWS
        Dim strGuidInput As String = ""
        Dim objOutGuid As Guid

        ' A Guid value is converted to text so it goes through the same parsing path as a string.
        If TypeOf pGuidString Is Guid Then
            pGuidString = pGuidString.ToString()
        End If
        ' Only outer whitespace is trimmed, before the wrappers are removed, so a space just
        ' inside a brace stays and makes the exact "D" parse fail.
        If Not String.IsNullOrWhiteSpace(pGuidString) Then
            strGuidInput = pGuidString.Trim()
            strGuidInput = strGuidInput.Replace("{", "").Replace("}", "")
            strGuidInput = strGuidInput.Replace("(", "").Replace(")", "")
            strGuidInput = strGuidInput.Replace("'", "")
            If Not Guid.TryParseExact(strGuidInput, "D", objOutGuid) Then
                Return ""
            End If
        Else
            Return ""
        End If

        Return objOutGuid.ToString()
    End Function

    ''' <summary>
    ''' Returns a GUID literal ready to concatenate into SQL: "{guid {...}}" when the provider is
    ''' "JET" (case-insensitive) and "'{...}'" for any other provider. Blank or invalid input yields
    ''' "".
    ''' </summary>
    Public Function gf_GetBackendCompatibleGuidString(ByVal pGuidString As String) As String
        '-- Assupmtions: Valid Guid is passed

        Dim strGuid As String = ""

        If String.IsNullOrWhiteSpace(pGuidString) = True Then
            Return ""
        End If

        strGuid = gf_IsGuidMalformed(pGuidString)

        ' The empty branch lets the invalid case fall through to return "".
        If strGuid = "" Then
        Else
            Dim objValidationSession As HttpSessionState
            objValidationSession = HttpContext.Current.Session

            If UCase(objValidationSession("gs_DataProvider")) = "JET" Then
                strGuid = "{guid {" & strGuid & "}}"
            Else
                strGuid = "'{" & strGuid & "}'"
            End If
        End If
        Return strGuid
    End Function

    ''' <summary>
    ''' Collapses each run of two or more space characters into one, so "a   b  c" becomes "a b c".
    ''' Tabs and newlines are left alone, and edges are not trimmed. objOptions is never set, so the
    ''' default options apply. Nothing and "" are returned unchanged.
    ''' </summary>
    Public Function gf_ReplaceMultipleSpacesWithSingleSpace(ByVal pInputString As String) As String
        Dim objRegEx As System.Text.RegularExpressions.Regex
        Dim objOptions As System.Text.RegularExpressions.RegexOptions
        Dim MultiWhiteSpace As String = "[ ]{2,}"


        If pInputString <> "" Then
            objRegEx = New System.Text.RegularExpressions.Regex(MultiWhiteSpace, objOptions)
            pInputString = objRegEx.Replace(pInputString, " ")
        End If

        Return pInputString
    End Function

    ''' <summary>
    ''' Copies linked-file rows from a transaction's expense log entries (unless pAttachEL is "0")
    ''' and its time entries (unless pAttachTE is "0") onto the invoice. Each copy gets a new ID,
    ''' the invoice number, the constant 9, the source FileUrl and Description, the session user and
    ''' the current UTC date. The INSERTs have no column list, so they depend on the column order of
    ''' LinkedFiles.
    ''' </summary>
    Public Sub gp_AttachTEELToInvoices(ByVal pTransactionID As String, ByVal pInvoiceNum As String, ByVal pAttachEL As String, ByVal pAttachTE As String)
        '-- Let Expression Entry Attachments be installed (insert into LinkedFiles with same values)
        Dim strExpSQL2 As String
        Dim DT As DataTable
        Dim i As Integer
        Dim strSQL As String
        Dim DT2 As DataTable
        Dim j As Integer

        If pAttachEL <> "0" Then
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                ' The "SQL" provider copies every row in a single INSERT...SELECT, with NewID()
                ' generating the IDs on the server.
                strExpSQL2 = "INSERT INTO LinkedFiles SELECT NewID()," _
                & "'" & Replace(pInvoiceNum & "", "'", "''") & "'," _
                & 9 _
                & " ,FileUrl,Description,'" _
                & HttpContext.Current.Session("gs_UserID") & "','" _
                & MakeUSDATE(Date.UtcNow(), False) & "'"

                ' Only this branch filters on EntryType=1. The row-by-row branch below copies
                ' every linked file joined to the transaction's ExpenseLog rows.
                strExpSQL2 = strExpSQL2 & " FROM LinkedFiles LF INNER JOIN ExpenseLog EL ON EL.ELID= LF.LinkedRecordID WHERE EL.TransactionID='" & Replace(pTransactionID.ToString(), "'", "''") & "' AND ( EntryType=1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strExpSQL2)
            Else
                ' For any other provider the matching rows are read first and then inserted one at
                ' a time, with client-generated GUIDs and a date in #...# delimiters.
                strExpSQL2 = "SELECT LF.* FROM "
                strExpSQL2 = strExpSQL2 & " LinkedFiles LF INNER JOIN ExpenseLog EL ON EL.ELID= LF.LinkedRecordID WHERE EL.TransactionID={guid {" & gf_IsGuidMalformed(pTransactionID) & "}};"
                DT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), strExpSQL2, True)
                For i = 0 To DT.Rows.Count - 1
                    strExpSQL2 = "INSERT INTO LinkedFiles Values('" & System.Guid.NewGuid().ToString() & "','" _
                            & Replace(pInvoiceNum & "", "'", "''") & "'," _
                            & 9 & ",'" _
                            & Replace(DT.Rows(i)("FileURL") & "", "'", "''") & "','" _
                            & Replace(DT.Rows(i)("Description") & "", "'", "''") & "','" _
                             & HttpContext.Current.Session("gs_UserID") & "',#" _
                            & MakeUSDATE(Date.UtcNow(), False) & "# );"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strExpSQL2)
                Next
            End If

        End If

        ' Same two-branch copy for time entries, joining TimeEntry and filtering EntryType=2 on
        ' the "SQL" branch.
        If pAttachTE <> "0" Then
            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" Then
                strSQL = "INSERT INTO LinkedFiles SELECT NewID()," _
                & "'" & Replace(pInvoiceNum & "", "'", "''") & "'," _
                & 9 _
                & " ,FileUrl,Description,'" _
                & HttpContext.Current.Session("gs_UserID") & "','" _
                & MakeUSDATE(Date.UtcNow(), False) & "'"

                strSQL = strSQL & " FROM LinkedFiles LF INNER JOIN TimeEntry TE ON TE.TEID= LF.LinkedRecordID WHERE TE.TransactionID='" & Replace(pTransactionID.ToString(), "'", "''") & "' AND ( EntryType=2);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
            Else
                strSQL = "SELECT LF.* FROM "
                strSQL = strSQL & " LinkedFiles LF INNER JOIN TimeEntry TE ON TE.TEID= LF.LinkedRecordID WHERE TE.TransactionID={guid {" & gf_IsGuidMalformed(pTransactionID) & "}};"
                DT2 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), strSQL, True)
                For j = 0 To DT2.Rows.Count - 1
                    strSQL = "INSERT INTO LinkedFiles Values('" & System.Guid.NewGuid().ToString() & "','" _
                            & Replace(pInvoiceNum & "", "'", "''") & "'," _
                            & 9 & ",'" _
                            & Replace(DT2.Rows(j)("FileURL") & "", "'", "''") & "','" _
                            & Replace(DT2.Rows(j)("Description") & "", "'", "''") & "','" _
                             & HttpContext.Current.Session("gs_UserID") & "',#" _
                            & MakeUSDATE(Date.UtcNow(), False) & "# );"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns a condition such as " ( ProjectID='a' OR ProjectID='b') " listing the project and
    ''' its descendants, or "" on no rows or any error. ProjectNodelevel is joined as four fixed
    ''' levels N0 to N3, and one SELECT per level, from the project's own level down to 3, picks the
    ''' non-null IDs of chains that contain the project.
    ''' </summary>
    Public Function gf_GetSubLevelsOfProject(ByVal pProjectID As Object) As String
        Dim DT As DataTable
        Dim ProjectNodeLevel As Integer
        Dim strSQL As String
        Dim strConditionClause As String
        Dim j As Integer
        Dim strProjectID As String

        Try
            strProjectID = Replace(pProjectID & "", "'", "''")
            'get the node level
            ProjectNodeLevel = CType(gf_ExecuteQueryScalar("SELECT NodeLevel FROM ProjectNodelevel WHERE ProjectID='" & strProjectID & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection)), Integer)
            strSQL = ""
            ' A project at level 1 produces three SELECTs (itself, its level-2 children and its
            ' level-3 grandchildren). UNION also removes the repeats that appear because every
            ' chain row carries the same ancestor IDs. A level above 3 skips the loop, leaving the
            ' query empty.
            For j = ProjectNodeLevel To 3
                strSQL = strSQL & "SELECT N" & j & ".ProjectID "
                strSQL = strSQL & "FROM ((((SELECT * from ProjectNodelevel WHERE NodeLevel=0) N0 LEFT JOIN "
                strSQL = strSQL & "(SELECT * FROM ProjectNodelevel WHERE NodeLevel=1) N1 ON N0.ProjectID=N1.ParentProjectID) LEFT JOIN "
                strSQL = strSQL & "(SELECT * FROM ProjectNodelevel WHERE NodeLevel=2) N2 ON N1.ProjectID=N2.ParentProjectID) LEFT JOIN "
                strSQL = strSQL & "(SELECT * FROM ProjectNodelevel WHERE NodeLevel=3) N3 ON N2.ProjectID=N3.ParentProjectID) "
                strSQL += " WHERE (N0.ProjectID='" & strProjectID & "' OR N1.ProjectID='" & strProjectID & "' OR N2.ProjectID='" & strProjectID & "' OR N3.ProjectID='" & strProjectID & "') "
                strSQL = strSQL & "AND (N" & j & ".ProjectID IS NOT NULL) "
                ' No UNION follows the j=3 SELECT, so the combined query ends cleanly.
                If j < 3 Then strSQL += " UNION "
            Next j
            'run the query 
            DT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), strSQL, True)
            'create the where clause
            strConditionClause = " ("

            ' Every ID is prefixed with " OR". The first one is removed below by replacing " ( OR"
            ' with " (".
            For j = 0 To DT.Rows.Count - 1
                strConditionClause += " OR ProjectID='" & Replace(DT.Rows(j).Item(0) & "", "'", "''") & "'"
            Next j

            ' With rows a and b, " ( OR ProjectID='a' OR ProjectID='b'" becomes " ( ProjectID='a'
            ' OR ProjectID='b') ". With no rows the clause stays " (" and becomes "".
            If strConditionClause <> " (" Then
                strConditionClause = strConditionClause & ") "
                strConditionClause = strConditionClause.Replace(" ( OR", " (")
            Else
                strConditionClause = ""
            End If

            Return strConditionClause
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Follows Project.ParentProjectID upward with at most three lookups. It returns 1 when there
    ''' is no parent, 2 or 3 when the chain ends after one or two more steps, and 4 for anything
    ''' deeper. For example, P whose parent Q has no parent gives 2.
    ''' </summary>
    Public Function gf_GetLevelOfProject(ByVal strProjectID As String) As Integer

        Dim strParentProjectID As String
        Dim strSql As String = ""

        strParentProjectID = ""

        'GET PARENTPROJECTID OF SELECTED PROJECT
        strSql = "SELECT ParentProjectID FROM Project WHERE ProjectID = '" & Replace(strProjectID & "", "'", "''") & "';"
        strParentProjectID = gf_ExecuteQueryScalar(strSql, CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))

        If strParentProjectID = "" Then
            Return 1
        End If

        '*****************TO CHECK MULTI LEVEL PROJECT
        strProjectID = strParentProjectID
        'GET PARENTPROJECTID OF SELECTED PROJECT
        strSql = "SELECT ParentProjectID FROM Project WHERE ProjectID = '" & Replace(strProjectID & "", "'", "''") & "';"
        strParentProjectID = gf_ExecuteQueryScalar(strSql, CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))

        If strParentProjectID = "" Then
            Return 2
        End If

        '-----------------
        strProjectID = strParentProjectID
        'GET PARENTPROJECTID OF SELECTED PROJECT
        strSql = "SELECT ParentProjectID FROM Project WHERE ProjectID = '" & Replace(strProjectID & "", "'", "''") & "';"
        strParentProjectID = gf_ExecuteQueryScalar(strSql, CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))

        If strParentProjectID = "" Then
            Return 3
        End If

        '*****************END

        Return 4

    End Function

    ''' <summary>
    ''' Binds the dropdown to TermsTable ordered by Name, with a blank first entry. The text is
    ''' always Name, and bindTermID decides whether the value is TermID or Name. ASP.NET session
    ''' keys ignore case, so "CnGlobal" is the same entry as "cnGlobal". On error the list is simply
    ''' left unbound.
    ''' </summary>
    Public Sub gp_FillTermsCombo(ByRef Control As Web.UI.WebControls.DropDownList,
                                    Optional ByVal bindTermID As Boolean = False)
        Dim strSQL As String = String.Empty
        Dim DT As DataTable = Nothing
        Dim DR As DataRow = Nothing
        Try
            If bindTermID Then
                strSQL = "SELECT TermID,Name FROM TermsTable ORDER BY Name;"
                Control.DataValueField = "TermID"
            Else
                strSQL = "SELECT Name FROM TermsTable ORDER BY Name;"
                Control.DataValueField = "Name"
            End If
            Control.DataTextField = "Name"
            DT = gf_GetDataTable(CType(HttpContext.Current.Session("CnGlobal"), OleDb.OleDbConnection),
                                 strSQL, 1, 10,
                                 CType(HttpContext.Current.Session("MaximumRecords"), Integer), True)
            DR = DT.NewRow
            ' A Guid column cannot hold "", so the blank row's first column gets Guid.Empty when
            ' it is TermID and "" when it is Name.
            If DR.Table.Columns(0).DataType.ToString = "System.Guid" Then
                DR(0) = Guid.Empty
            Else
                DR(0) = ""
            End If
            ' The blank row is inserted at index 0 before binding, so the list opens on an empty
            ' choice.
            DT.Rows.InsertAt(DR, 0)
            Control.DataSource = DT
            Control.DataBind()
        Catch ex As Exception
            If DT IsNot Nothing Then DT.Dispose()
            DT = Nothing
            DR = Nothing
        Finally
            strSQL = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for Country values from CurrencyMultiplier. With no ORDER BY, the order is
    ''' whatever the database returns.
    ''' </summary>
    Public Sub gp_FillCurrencyCombo(ByRef Control As Web.UI.WebControls.DropDownList)
        Dim strSQL As String = String.Empty
        Dim DT As DataTable = Nothing
        Dim DR As DataRow = Nothing
        Try
            strSQL = "SELECT Country FROM CurrencyMultiplier;"
            Control.DataValueField = "Country"
            Control.DataTextField = "Country"
            DT = gf_GetDataTable(CType(HttpContext.Current.Session("CnGlobal"), OleDb.OleDbConnection),
                                 strSQL, 1, 10,
                                 CType(HttpContext.Current.Session("MaximumRecords"), Integer), True)
            DR = DT.NewRow
            DR(0) = ""
            DT.Rows.InsertAt(DR, 0)
            Control.DataSource = DT
            Control.DataBind()

            ' The table can be disposed once DataBind has created the list items from it.
            DT.Dispose() : DT = Nothing
            DR = Nothing
        Catch ex As Exception
            If DT IsNot Nothing Then DT.Dispose()
            DT = Nothing
            DR = Nothing
        Finally
            strSQL = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns GraceDays for a term, or 0 when there is no value. The JET branch normalises the ID
    ''' through gf_IsGuidMalformed, while the other branch wraps the raw ID in "'{...}'", so there
    ''' the ID must be passed without braces.
    ''' </summary>
    Public Function gf_GetGraceDays(ByVal pTermID As String) As Integer
        Dim strGraceDays As String
        Dim strSQL As String = String.Empty

        Try
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                strSQL = "SELECT GraceDays FROM TermsTable WHERE TermID={guid {" & gf_IsGuidMalformed(pTermID) & "}};"
            Else
                strSQL = "SELECT GraceDays FROM TermsTable WHERE TermID='{" & Replace(pTermID & "", "'", "''") & "}';"
            End If
            strGraceDays = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))
            ' Assigning 0 to the String variable stores "0", which converts back to 0 below.
            If strGraceDays = String.Empty Then strGraceDays = 0

            Return CType(strGraceDays, Integer)
        Catch ex As Exception
            strGraceDays = 0
        End Try
    End Function
    ''' <summary>
    ''' Runs the base query once per column in columnlist, each time with a LIKE filter on that
    ''' column. It then merges all rows and removes exact duplicates. MATCH_START gives 'x%',
    ''' MATCH_END gives '%x', and MATCH_WHOLE gives '%x%'. sSQl must end where a condition can be
    ''' appended, for example with no trailing semicolon or ORDER BY.
    ''' </summary>
    Public Function gf_QuickSearch(ByVal sSQl As String, ByVal pSearchString As String, ByVal columnlist() As String,
                                Optional ByVal pLikeOperation As String = "MATCH_WHOLE") As DataTable
        Dim loopindex As Integer
        Dim strSearchSQL As String
        Dim DT As DataTable
        Dim ldr As List(Of DataRow)
        Try
            strSearchSQL = String.Empty
            ldr = New List(Of DataRow)
            DT = New DataTable
            ' Doubling single quotes keeps the search text inside its SQL literal.
            pSearchString = Replace(pSearchString, "'", "''")
            For loopindex = 0 To columnlist.Count - 1
                Select Case pLikeOperation.ToUpper
                    Case "MATCH_START"
                        ' Contains is case-sensitive, so only an uppercase "WHERE" makes the
                        ' filter attach with AND.
                        If sSQl.Contains("WHERE") Then
                            strSearchSQL = sSQl & "  AND " & columnlist(loopindex) & " LIKE '" & pSearchString & "%';"
                        Else
                            strSearchSQL = sSQl & "  WHERE " & columnlist(loopindex) & " LIKE '" & pSearchString & "%';"
                        End If
                    Case "MATCH_END"
                        If sSQl.Contains("WHERE") Then
                            strSearchSQL = sSQl & "  AND " & columnlist(loopindex) & " LIKE '%" & pSearchString & "';"
                        Else
                            strSearchSQL = sSQl & "  WHERE " & columnlist(loopindex) & " LIKE '%" & pSearchString & "';"
                        End If
                    Case "MATCH_WHOLE"
                        If sSQl.Contains("WHERE") Then
                            strSearchSQL = sSQl & "  AND " & columnlist(loopindex) & " LIKE '%" & pSearchString & "%';"
                        Else
                            strSearchSQL = sSQl & "  WHERE " & columnlist(loopindex) & " LIKE '%" & pSearchString & "%';"
                        End If
                End Select

                DT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), strSearchSQL, True)
                If Not DT Is Nothing Then
                    If DT.Rows.Count > 0 Then
                        ldr.AddRange(DT.Rows.OfType(Of DataRow)())
                    End If
                End If
            Next

            ' Every collected row comes from the same base query, so CopyToDataTable gets one
            ' schema. ToTable(True) keeps one copy of a row that matched on two columns.
            If ldr.ToList.Count > 0 Then
                DT = ldr.CopyToDataTable
                DT = DT.DefaultView.ToTable(True)
                Return DT
            Else
                ' This returns an empty table with the query's columns. Everything from the last
                ' "WHERE" on is cut and replaced by "WHERE 1=2". If sSQl has no "WHERE",
                ' "WHERE 1=2" is appended to the whole query.
                If sSQl.LastIndexOf("WHERE") < 0 Then
                    sSQl = sSQl & "  WHERE 1=2;"
                Else
                    sSQl = sSQl.Remove(sSQl.LastIndexOf("WHERE"), sSQl.Length - sSQl.LastIndexOf("WHERE")) & "  WHERE 1=2;"
                End If
                DT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQl, True)
                Return DT
            End If

        Catch ex As Exception
            ' Errors return Nothing rather than an empty table, so callers must test for Nothing.
            Return Nothing
        End Try

    End Function

    Public Function gf_IsWebLink(ByVal pLink As String) As Boolean
        If pLink.StartsWith("http://") Or pLink.StartsWith("https://") Or
           pLink.StartsWith("ftp://") Or pLink.StartsWith("sftp://") Or pLink.StartsWith("smb://") Then
            Return True
        End If
        Return False
    End Function


End Module
