Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Partial Public Module mdlGProc

    ''' <summary>
    ''' ''' FILL TERMS COMBO
    ''' </summary>
    ''' <param name="Control"></param>
    ''' <param name="bindTermID"></param>
    ''' <param name="InsertEmptyRow"></param>
    ''' <remarks></remarks>
    Public Sub gp_FillTermsCombo(ByRef Control As DropDownList, _
                                 Optional ByVal bindTermID As Boolean = False, _
                                 Optional ByVal InsertEmptyRow As Boolean = True)

        Dim sSQl As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Try
            ' With bindTermID, each item's value is the TermID. Otherwise the name serves as both
            ' the text and the value.
            If bindTermID Then
                sSQl = "SELECT TermID,Name FROM TermsTable ORDER BY Name;"
                Control.DataValueField = "TermID"
            Else
                sSQl = "SELECT Name FROM TermsTable ORDER BY Name;"
                Control.DataValueField = "Name"
            End If


            Control.DataTextField = "Name"
            dt = gf_GetDataTable(HttpContext.Current.Session("CnGlobal"), sSQl, 1, 10, CInt(HttpContext.Current.Session("MaximumRecords")), True)

            ' The blank row's column 0 gets a value of the matching type. With bindTermID, column
            ' 0 is TermID, a Guid, so it gets Guid.Empty and Name stays null. Otherwise column 0
            ' is Name and gets "".
            dr = dt.NewRow()
            If dr.Table.Columns(0).DataType.ToString() = ("System.Guid") Then
                dr(0) = Guid.Empty
            Else
                dr(0) = ""
            End If


            ' When InsertEmptyRow is False, the row is built but never added, so the list starts
            ' with the first term in name order.
            If InsertEmptyRow Then dt.Rows.InsertAt(dr, 0)

            Control.DataSource = dt
            Control.DataBind()
        Catch ex As Exception
            ' On failure the list is left unbound, the table is disposed, and no error is passed
            ' on or logged.
            If dt IsNot Nothing Then dt.Dispose()
            dt = Nothing : dr = Nothing
        Finally
            sSQl = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' ''' FILL CURRENCY COMBO
    ''' </summary>
    ''' <param name="Control"></param>
    ''' <remarks></remarks>
    Public Sub gp_FillCurrencyCombo(ByRef Control As DropDownList)

        Dim sSQl As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Try


            ' Countries come in the order the database returns them, because there is no ORDER BY.
            ' A blank entry always goes first.
            sSQl = "SELECT Country FROM CurrencyMultiplier;"
            Control.DataValueField = "Country"

            Control.DataTextField = "Country"
            dt = gf_GetDataTable(HttpContext.Current.Session("CnGlobal"), sSQl, 1, 10, CInt(HttpContext.Current.Session("MaximumRecords")), True)

            dr = dt.NewRow()
            dr(0) = ""
            dt.Rows.InsertAt(dr, 0)
            Control.DataSource = dt
            Control.DataBind()

            ' DataBind has already copied the rows into list items, so disposing the table
            ' afterwards does not empty the list.
            dt.Dispose() : dt = Nothing : dr = Nothing
        Catch ex As Exception
            If dt IsNot Nothing Then dt.Dispose()
            dt = Nothing : dr = Nothing
        Finally
            sSQl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' GET CURRENT TERM GRACE DAYS
    ''' </summary>
    ''' <param name="pTermID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_GetGraceDays(ByVal pTermID As String) As Integer
        Dim sResult As String
        Dim sSQl As String = String.Empty
        Try
            ' For Jet, the key is a guid literal built by JetGuidLiteral. Other providers get the
            ' ID as a braced, quoted string with doubled quotes, such as '{id}'.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                sSQl = "SELECT GraceDays FROM TermsTable WHERE TermID=" & JetGuidLiteral(pTermID) & ";"
            Else
                sSQl = "SELECT GraceDays FROM TermsTable WHERE TermID='{" & Replace(pTermID, "'", "''") & "}';"
            End If
            sResult = gf_ExecuteQueryScalar(sSQl, _
                                     HttpContext.Current.Session("cnGlobal"))
            ' An empty result returns 0, the Integer default, through Exit Function.
            If sResult = String.Empty Then
                sResult = CInt(0)
                Exit Function
            End If
            ' A value that CInt cannot convert throws. The Catch then ends the function, which
            ' also returns 0.
            Return CInt(sResult)
        Catch ex As Exception
            sResult = CInt(0)
        End Try
    End Function

    ''' <summary>
    ''' GET CURRENT TERM NAME
    ''' </summary>
    ''' <param name="pTermID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_GetTermName(ByVal pTermID As String) As String
        Dim sSQl As String = String.Empty
        Dim sReturn As String = ""
        Try

            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                sSQl = "SELECT Name FROM TermsTable WHERE TermID=" & JetGuidLiteral(pTermID) & ";"
            Else
                sSQl = "SELECT Name FROM TermsTable WHERE TermID='{" & Replace(pTermID, "'", "''") & "}';"
            End If
            ' Whatever the scalar returns is passed back as text. Any error gives "".
            sReturn = gf_ExecuteQueryScalar(sSQl, _
                                        HttpContext.Current.Session("cnGlobal"))
            Return sReturn
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' GET CURRENT Class NAME
    ''' </summary>
    ''' <param name="pClassID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_GetClassName(ByVal pClassID As String) As String
        Dim sResult As String = String.Empty
        Dim sSQl As String
        Dim sReturn As String
        Try
            ' An empty ID returns "" without running a query.
            If pClassID <> String.Empty Then
                sSQl = ""
                sReturn = String.Empty


                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                    sSQl = "SELECT ClassName FROM ClassList WHERE ClassID=" & JetGuidLiteral(pClassID) & ";"
                Else
                    ' Unlike the term lookups, other providers match ClassID as a plain quoted
                    ' string without braces.
                    sSQl = "SELECT ClassName FROM ClassList WHERE ClassID='" & Replace(pClassID, "'", "''") & "';"
                End If
                sReturn = gf_ExecuteQueryScalar(sSQl, _
                                            HttpContext.Current.Session("cnGlobal"))


                If sReturn <> String.Empty Then
                    sResult = sReturn
                Else
                    sResult = String.Empty
                End If
            End If
        Catch ex As Exception
            ' Errors are logged, and the empty sResult is returned.
            gp_ExceptionHandler(ex, False, "")
        End Try
        Return sResult
    End Function


    ''' <summary>
    ''' Uses Full Text Search for faster results
    ''' </summary>
    ''' <param name="sSQl"></param>
    ''' <param name="pSearchString"></param>
    ''' <param name="columnlist"></param>
    ''' <param name="pLikeOperation"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_QuickSearch(ByVal sSQl As String, ByVal pSearchString As String, ByVal columnlist As String(), Optional ByVal pLikeOperation As String = "MATCH_WHOLE") As Data.DataTable
        ' Runs the base query once per column, each time adding a LIKE test of that column against
        ' the search text. The matching rows are then merged into one table without duplicates. If
        ' nothing matches, an empty table with the query's columns is returned. Any failure
        ' returns Nothing.
        Dim Sql As String
        Dim Index As Integer
        Dim listof_drMerge As List(Of DataRow)
        Dim dtData As DataTable
        Try
            Sql = String.Empty
            listof_drMerge = New List(Of DataRow)
            dtData = New DataTable

            For Index = 0 To columnlist.Count - 1

                ' The mode is upper-cased before matching, so "match_start" selects MATCH_START.
                Select Case pLikeOperation.ToUpper
                    Case "MATCH_START"
                        ' Contains is case-sensitive, so only an upper-case WHERE anywhere in the
                        ' base text makes the new condition join with AND.
                        If sSQl.Contains("WHERE") Then
                            ' MATCH_START builds 'text%', MATCH_END builds '%text', and
                            ' MATCH_WHOLE builds '%text%'. Quotes in the search text are doubled,
                            ' while % and _ in it act as LIKE wildcards. The condition and a ";"
                            ' are appended at the very end of the base query.
                            Sql = sSQl & "  AND " & columnlist(Index) & " LIKE '" & Replace(pSearchString, "'", "''") & "%';"
                        Else
                            Sql = sSQl & "  WHERE " & columnlist(Index) & " LIKE '" & Replace(pSearchString, "'", "''") & "%';"
                        End If
                        Exit Select

                        '-------------------------------------------------

                    Case "MATCH_END"
                        If sSQl.Contains("WHERE") Then
                            Sql = sSQl & "  AND " & columnlist(Index) & " LIKE '%" & Replace(pSearchString, "'", "''") & "';"
                        Else
                            Sql = sSQl & "  WHERE " & columnlist(Index) & " LIKE '%" & Replace(pSearchString, "'", "''") & "';"
                        End If

                        Exit Select

                        '-------------------------------------------------

                    Case "MATCH_WHOLE"
                        If sSQl.Contains("WHERE") Then
                            Sql = sSQl & "  AND " & columnlist(Index) & " LIKE '%" & Replace(pSearchString, "'", "''") & "%';"
                        Else
                            Sql = sSQl & "  WHERE " & columnlist(Index) & " LIKE '%" & Replace(pSearchString, "'", "''") & "%';"
                        End If

                        Exit Select
                End Select

                dtData = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), Sql, True)

                If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
                    ' Rows are collected from every column's query, so at this point a row that
                    ' matches two columns is added twice.
                    listof_drMerge.AddRange(dtData.Rows.OfType(Of DataRow)())
                End If

            Next

            If listof_drMerge.ToList.Count > 0 Then
                ' CopyToDataTable builds one table from the collected rows, and ToTable(True)
                ' keeps only distinct rows across all columns. For example, with columns Name and
                ' City, a row matching both is collected twice but returned once.
                dtData = listof_drMerge.CopyToDataTable

                dtData = dtData.DefaultView.ToTable(True)

                Return dtData
            Else
                If sSQl.Contains("WHERE") Then
                    ' Everything from the last WHERE to the end is replaced by WHERE 1=2, which
                    ' returns no rows but keeps the columns of the base query.
                    sSQl = sSQl.Remove(sSQl.LastIndexOf("WHERE"), sSQl.Length - sSQl.LastIndexOf("WHERE")) & "  WHERE 1=2;"
                Else
                    sSQl = sSQl & "  WHERE 1=2;"
                End If
                dtData = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQl, True)
                Return dtData
            End If

        Catch ex As Exception
            ' On any failure, the caller receives Nothing instead of a table.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Check if attached file link is web link or physical link
    ''' </summary>
    ''' <param name="pLink"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsWebLink(ByVal pLink As String) As Boolean
        If pLink.StartsWith("http://") Or pLink.StartsWith("https://") Or pLink.StartsWith("ftp://") Or pLink.StartsWith("sftp://") Or pLink.StartsWith("smb://") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Update attached file flag in TableWhere field name = pLinkedRecordID value='value'
    ''' </summary>
    ''' <param name="pTablename"></param>
    ''' <param name="pFiedname"></param>
    ''' <param name="pDataType"></param>
    ''' <param name="pLinkedRecordID"></param>
    ''' <param name="pDeleteLinkedFile"></param>
    ''' <remarks></remarks>
    Public Sub gp_UpdateHasLinkedFiles(ByVal pTablename As String, _
                                       ByVal pFiedname As String, _
                                       ByVal pDataType As String, _
                                       ByVal pLinkedRecordID As String, _
                                       Optional ByVal pDeleteLinkedFile As Boolean = False)
        Dim sSQL As String = ""
        Dim sDate As String = ""
        ' When this conversion comes back empty, the quoted-string branches below are used, even
        ' when pDataType is GUID.
        Dim sLinkedRecordID As String = gf_GetBackendCompatibleGuidString(pLinkedRecordID & "")

        ' LastUpdated gets the current UTC time, quoted for SQL and wrapped in # for other
        ' providers, as in gf_GetLastUpdatedDateString.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            sDate = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
        Else
            sDate = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If

        ' Removing a link sets HasLinkedFiles to 0, and adding one sets it to -1. The table and
        ' field names are used exactly as given.
        If pDeleteLinkedFile Then
            'Delete is a well-structured to avoid run time error
            If pDataType.ToUpper = "GUID" AndAlso sLinkedRecordID <> "" Then
                sSQL = "UPDATE " & pTablename & _
                      " SET HasLinkedFiles = 0" & _
                      " , LastUpdated=" & sDate & _
                      " WHERE " & pFiedname & " = " & sLinkedRecordID & ";"
            Else
                sSQL = "UPDATE " & pTablename & _
                      " SET HasLinkedFiles = 0" & _
                      " , LastUpdated=" & sDate & _
                      " WHERE " & pFiedname & " = '" & _
                      Replace(pLinkedRecordID, "'", "''") & "';"
            End If
        Else
            'Insert is a well-structured to avoid run time error
            If pDataType.ToUpper = "GUID" AndAlso sLinkedRecordID <> "" Then
                ' GUID keys use the converted literal without added quotes. Other keys are
                ' compared as a quoted string with doubled quotes.
                sSQL = "UPDATE " & pTablename & _
                      " SET HasLinkedFiles =-1" & _
                      " , LastUpdated=" & sDate & _
                      " WHERE " & pFiedname & " = " & sLinkedRecordID & ";"
            Else
                sSQL = "UPDATE " & pTablename & _
                      " SET HasLinkedFiles =-1" & _
                      " , LastUpdated=" & sDate & _
                      " WHERE " & pFiedname & " = '" & _
                      Replace(pLinkedRecordID, "'", "''") & "';"
            End If
        End If

        ' The update runs on the session's CnGlobal connection. No affected-row count is checked,
        ' so an ID with no row changes nothing.
        gf_ExecuteQuery( _
                    HttpContext.Current.Session("CnGlobal"), sSQL)

    End Sub

    ''' <summary>
    ''' Get Filed Linked Record ID format depend on Entry Type
    ''' </summary>
    ''' <param name="pFileEntryType"></param>
    ''' <param name="pLinkedRecordID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_GetFileLinkedRecordIDFormat(ByVal pFileEntryType As FileAttachmentEntryType, ByVal pLinkedRecordID As String) As String
        Dim sResult As String = ""

        ' The unsaved-payment placeholder is matched without regard to case. It is returned quoted
        ' with its original case and skips the GUID form.
        If pFileEntryType = FileAttachmentEntryType.Payment And pLinkedRecordID.ToUpper = "{}UNSAVEDPAYMENTATTACHMENTS{}" Then
            sResult = "'" & pLinkedRecordID & "'"
        Else
            Select Case pFileEntryType
                ' These entry types key their records by GUID. Jet gets a guid literal, and other
                ' providers get a braced, quoted string such as '{id}'. All other types use a
                ' plain quoted string with doubled quotes.
                Case FileAttachmentEntryType.ExpenseLog, _
                     FileAttachmentEntryType.TimeEntry, _
                     FileAttachmentEntryType.VendorBill, _
                     FileAttachmentEntryType.Purchase_Order, _
                     FileAttachmentEntryType.Messaging, _
                     FileAttachmentEntryType.ProjectJournal, _
                     FileAttachmentEntryType.PTO
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                        sResult = JetGuidLiteral(pLinkedRecordID)
                    Else
                        sResult = "'{" & Replace(pLinkedRecordID, "'", "''") & "}'"
                    End If
                Case Else
                    sResult = "'" & Replace(pLinkedRecordID, "'", "''") & "'"
            End Select
        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Build a Jet guid literal from a GUID string
    ''' </summary>
    Private Function JetGuidLiteral(ByVal pID As String) As String
        ' Guid.TryParse accepts the ID with or without braces, so both forms give the same
        ' literal. Text that does not parse becomes Guid.Empty instead of throwing. ToString("D")
        ' gives the hyphenated 36-character form, which is wrapped as {guid {...}}.
        Dim gID As Guid
        If Not Guid.TryParse(pID & "", gID) Then gID = Guid.Empty
        Return "{guid {" & gID.ToString("D") & "}}"
    End Function

    ''' <summary>
    ''' Convert UTC date time to local time
    ''' </summary>
    ''' <param name="objInputUtcDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_ConvertUTCDateTimeToLocalTime(ByVal objInputUtcDate As Object) As String
        Try
            ' A DBNull input gives the current time instead. Reparsing the text yields an
            ' unspecified Kind, which ToLocalTime treats as UTC. The resulting Date is returned as
            ' a String in the current culture.
            If IsDBNull(objInputUtcDate) Then
                Return DateTime.Parse(DateTime.UtcNow.ToString).ToLocalTime
            Else
                Return DateTime.Parse(objInputUtcDate.ToString).ToLocalTime
            End If
        Catch ex As Exception
            ' Text that does not parse as a date also falls back to the current time.
            Return DateTime.Parse(DateTime.UtcNow.ToString).ToLocalTime
        End Try
    End Function

    ''' <summary>
    ''' Check if given projectid exists or not
    ''' </summary>
    ''' <param name="pProjectID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsProjectExists(ByVal pProjectID As String) As Boolean
        Dim bAns As Boolean = False
        ' A Nothing ID makes Trim throw here, before the Try, so the caller sees the exception.
        Dim sNewID As String = pProjectID.Trim

        Try
            'Check Project ID (UserID)
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                sSQL = "SELECT COUNT(ProjectID) FROM Project WHERE ProjectID='" & Replace(sNewID, "'", "''") & "';"
                ' The count is asked for as a Double and narrowed to Integer on assignment. Any
                ' positive count means the ID exists. A failed query is logged, and the result
                ' stays False.
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    bAns = True
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bAns

    End Function

    ''' <summary>
    ''' Check if given employee exists or not
    ''' </summary>
    ''' <param name="pEmployeeID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsEmployeeExists(ByVal pEmployeeID As String) As Boolean
        Dim bAns As Boolean = False
        Dim sNewID As String = pEmployeeID.Trim

        Try
            'Check Employee ID
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                ' This works the same way as gf_IsProjectExists, but on the Employee table, with
                ' the trimmed ID compared as a quoted string.
                sSQL = "SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID='" & Replace(sNewID, "'", "''") & "';"
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    bAns = True
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bAns

    End Function


    ''' <summary>
    ''' Check if given vendor exists or not
    ''' </summary>
    ''' <param name="pVendorID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsVendorExists(ByVal pVendorID As String) As Boolean
        Dim bAns As Boolean = False
        Dim sNewID As String = pVendorID.Trim

        Try
            'Check Vendor ID
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                ' A vendor here is an Employee row with IsSub = -1. An employee ID without that
                ' flag gives False.
                sSQL = "SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID='" & Replace(sNewID, "'", "''") & "' AND IsSub=-1;"
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    bAns = True
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bAns

    End Function

    ''' <summary>
    ''' Check if given client exists or not
    ''' </summary>
    ''' <param name="pClientID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsClientExists(ByVal pClientID As String) As Boolean
        Dim bAns As Boolean = False
        Dim sNewID As String = pClientID.Trim

        Try
            'Check Client ID
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                ' The client ID is trimmed and quoted. A count above 0 means it exists, and a
                ' failed query gives False.
                sSQL = "SELECT COUNT(ClientID) FROM Client WHERE ClientID='" & Replace(sNewID, "'", "''") & "';"
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    bAns = True
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bAns

    End Function

    ''' <summary>
    ''' Check if given activity exists or not
    ''' </summary>
    ''' <param name="pActivityID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsActivityExists(ByVal pActivityID As String) As Boolean
        Dim bAns As Boolean = False
        Dim sNewID As String = pActivityID.Trim

        Try
            'Check Activity ID
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                ' Activity IDs are matched as quoted strings, the same way as the other existence
                ' checks.
                sSQL = "SELECT COUNT(ActivityID) FROM Activity WHERE ActivityID='" & Replace(sNewID, "'", "''") & "';"
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    bAns = True
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bAns

    End Function

    ''' <summary>
    ''' Check if given expense exists or not
    ''' </summary>
    ''' <param name="pExpenseID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsExpenseExists(ByVal pExpenseID As String) As Boolean
        Dim bAns As Boolean = False
        Dim sNewID As String = pExpenseID.Trim

        Try
            'Check Expense ID
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                ' ExpID is compared as a quoted string, so the trimmed text has to match the
                ' stored value.
                sSQL = "SELECT COUNT(ExpID) FROM Expense WHERE ExpID='" & Replace(sNewID, "'", "''") & "';"
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    bAns = True
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bAns

    End Function

    ''' <summary>
    ''' Check if given guid field value exists or not
    ''' </summary>
    ''' <param name="pTableName"></param>
    ''' <param name="pGuidFieldName"></param>
    ''' <param name="pGuidID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_IsGuidValueExists(ByVal pTableName As String, _
                                         ByVal pGuidFieldName As String, _
                                         ByVal pGuidID As String) As Boolean
        ' This conversion runs before the Try, so an exception here reaches the caller.
        Dim sNewID As String = gf_GetBackendCompatibleGuidString(pGuidID)

        Try
            'Check Guid ID
            If sNewID <> "" Then
                Dim sSQL As String = ""

                'Check ID is inUse
                Dim nInUse As Integer = 0
                ' The table and field names are spliced in as given, and the GUID literal is used
                ' without added quotes.
                sSQL = "SELECT COUNT(*) FROM " & pTableName & _
                        " WHERE " & pGuidFieldName & "=" & sNewID & ";"
                nInUse = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"), "Double")

                If nInUse > 0 Then
                    Return True
                Else
                    Return False
                End If

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Get Current run time date time for Last Updated WELLEZA field and with provider format (# or ')
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function gf_GetLastUpdatedDateString() As String
        Dim sResults As String = ""

        ' SQL gets a quoted UTC timestamp. Every other provider gets #...# followed by a space,
        ' ready to concatenate straight into SQL text.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            sResults = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
        Else
            sResults = "#" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If
        Return sResults
    End Function

End Module
