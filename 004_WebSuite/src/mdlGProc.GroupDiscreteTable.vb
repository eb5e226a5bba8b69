Imports System.Web
Imports System.IO
Imports System.Collections.Specialized
Imports BQTimeLock2015Netx64
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WebSuite.gs_FieldList
Imports System.IO.Packaging
Imports System.Linq
Imports System.Diagnostics
Imports System.Reflection
Imports System.Web.HttpContext
Imports WS2015.MVC.Helpers.SystemSetting
Imports System.Web.HttpUtility
Imports System.Globalization

Partial Module mdlGProc

    ''' <summary>
    ''' Maps the WEEK_WEEKBEGINDAY setting to a day number as text, "1" for Sunday through "7" for
    ''' Saturday. The setting must hold a full day name in the current culture, matched without
    ''' regard to case or surrounding spaces. For example "Monday " gives "2", while an abbreviation
    ''' such as "Mon" or any other unmatched text falls back to "1".
    ''' </summary>
    Function gf_GetDefaultWeekBeginDay() As String
        'Sunday = 1, Monday = 2..................., Saturday = 7
        Dim ls_WeekDayBegin As String
        Dim ls_TEMP As String

        ' The default passed to the settings read is the current culture's name for Sunday, since
        ' DayNames starts at Sunday. Appending "" turns a Nothing result into an empty string, so
        ' the Trim calls below cannot fail on it.
        ls_TEMP = gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "") & ""
        ' An empty setting is treated as Sunday. "SUNDAY" is compared lowercased, so it matches
        ' only where the culture's Sunday name is "Sunday". Otherwise it drops to Case Else, which
        ' also gives "1".
        If ls_TEMP.Trim.Length = 0 Then ls_TEMP = "SUNDAY"
        Select Case ls_TEMP.Trim.ToLower()
            ' WeekdayName with FirstDayOfWeek.Sunday numbers the days so that 1 is Sunday, which
            ' keeps each case's argument equal to the number it returns.
            Case WeekdayName(1, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "1"
            Case WeekdayName(2, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "2"
            Case WeekdayName(3, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "3"
            Case WeekdayName(4, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "4"
            Case WeekdayName(5, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "5"
            Case WeekdayName(6, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "6"
            Case WeekdayName(7, False, Microsoft.VisualBasic.FirstDayOfWeek.Sunday).ToLower()
                ls_WeekDayBegin = "7"
            Case Else
                ls_WeekDayBegin = "1"

        End Select
        Return ls_WeekDayBegin
    End Function

    ''' <summary>
    ''' Returns the folder where report exports are written, creating it when needed and pruning old
    ''' files when it already exists. The returned path ends with a backslash in some branches and
    ''' not in others, so callers should not assume a trailing separator. An empty string means the
    ''' folder could not be created or another error occurred.
    ''' </summary>
    Public Function gf_GetReportExportsPhysicalFolderPath(Optional pUseSessionIDAsFolder As Boolean = False) As String
        Dim ls_ReturnPath As String = ""
        Dim ls_SharedFilesPath As String
        Dim aFile As FileInfo
        Dim ls_exportsPath As String = ""
        Try

            ' Only in HOST mode can exports go to a configured shared location, and each database
            ' then gets its own subfolder named by the session's DBID. For example "D:\Share\"
            ' with DBID 7 gives "D:\Share\7", with no trailing backslash.
            If (HttpContext.Current.Session("Mode") & "") = "HOST" Then

                ls_SharedFilesPath = HttpContext.Current.Session("gs_ReportExportsPath") & ""

                ' With no shared path configured, HOST mode uses the same ReportExports folder
                ' under the application root as the other modes.
                If ls_SharedFilesPath = "" Then
                    ls_exportsPath = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
                Else

                    If ls_SharedFilesPath.EndsWith("\") Then
                        ls_exportsPath = HttpContext.Current.Session("gs_ReportExportsPath") & HttpContext.Current.Session("DBID")
                    Else
                        ls_exportsPath = HttpContext.Current.Session("gs_ReportExportsPath") & "\" & HttpContext.Current.Session("DBID")
                    End If
                End If


            Else

                ' Outside HOST mode the session's shared path is ignored entirely.
                ls_exportsPath = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"

            End If
            ' Adds a per-session subfolder so sessions do not share export files. Under
            ' ReportExports\ this yields "...\ReportExports\<SessionID>\". Under a configured
            ' shared path it yields "...\<DBID>\<SessionID>", without the trailing backslash.
            If pUseSessionIDAsFolder Then
                If ls_exportsPath.EndsWith("\") Then
                    ls_exportsPath = ls_exportsPath & HttpContext.Current.Session.SessionID & "\"
                Else
                    ls_exportsPath = ls_exportsPath & "\" & HttpContext.Current.Session.SessionID
                End If

            End If
            ' A newly created folder is returned at once and skips the cleanup, since it holds no
            ' files yet. gp_ApplyFolderFilePermission runs on it right after creation. If either
            ' step throws, the caller gets an empty string rather than a path.
            If Not Directory.Exists(ls_exportsPath) Then
                Try
                    Directory.CreateDirectory(ls_exportsPath)
                    gp_ApplyFolderFilePermission(ls_exportsPath)
                    ls_ReturnPath = ls_exportsPath
                    Return ls_ReturnPath
                Catch ex As Exception
                    ls_ReturnPath = ""
                    Return ls_ReturnPath
                End Try


            Else
                ' Deletes files whose creation time is more than two whole days ago. TimeSpan.Days
                ' truncates, so a file aged 2 days 23 hours is kept and one aged 3 days is
                ' removed. Any exception, such as a locked file, ends the loop silently, leaves
                ' later files unchecked and does not change the returned path.
                Try
                    Dim dir As New DirectoryInfo(ls_exportsPath)
                    For Each aFile In dir.GetFiles("*.*")
                        If (Now - aFile.CreationTime).Days > 2 Then
                            aFile.Delete()
                        End If
                    Next
                Catch ex As Exception

                End Try

            End If

            ls_ReturnPath = ls_exportsPath
        Catch ex As Exception
            ' Errors outside the inner create and cleanup blocks are logged, and the function
            ' returns an empty string because ls_ReturnPath has not been set yet.
            gp_ExceptionHandler(ex, False, "")
        End Try
        Return ls_ReturnPath


    End Function

    ''' <summary>
    ''' Escapes text for use inside a quoted filter expression. Each listed special character is
    ''' wrapped in square brackets, and a single quote is doubled instead. Example: "50%-off's"
    ''' becomes "50[%][-]off''s". Square brackets are not in the list, so the brackets inserted for
    ''' one character are never escaped again by a later pass.
    ''' </summary>
    Function EscapeFilter(pRawFilter As String) As String
        Dim c As String()
        Dim c_filtered As String = pRawFilter
        c = New String() {"~", "(", ")", "#", "\", "/", "=", ">", "<", "+", "-", "*", "%", "&", "|", "^", "'", """"}



        For Each escape As String In c

            If escape = "'" Then
                c_filtered = c_filtered.Replace(escape, "'" + escape)
            Else
                c_filtered = c_filtered.Replace(escape, "[" + escape + "]")
            End If
        Next
        c = Nothing
        Return c_filtered
    End Function


    ''' <summary>
    ''' Reduces a report path to a bare name. The folder and extension are dropped, then spaces,
    ''' parentheses, hyphens, commas, ampersands, plus signs and percent signs are removed. Example:
    ''' "C:\Reports\Time (Summary) - 2.rpt" gives "TimeSummary2".
    ''' </summary>
    Public Function gf_CleanReportFilePathName(pReportFilePathName As String) As String
        Dim ls_CleanString As String = ""
        ' Whitespace-only input passes this test and ends up empty once spaces are stripped. Only
        ' Nothing or "" take the Else branch directly.
        If (Not String.IsNullOrEmpty(pReportFilePathName) Or Not String.IsNullOrWhiteSpace(pReportFilePathName)) Then

            ' The extension is cut only when a backslash is present and the last dot comes after
            ' it. "Report.rpt" with no folder keeps its dot and stays "Report.rpt", and
            ' "C:\v1.2\Report" keeps the whole path apart from the stripped characters.
            If pReportFilePathName.Contains("\") AndAlso pReportFilePathName.LastIndexOf(".") > pReportFilePathName.LastIndexOf("\") Then
                ls_CleanString = pReportFilePathName.Substring(pReportFilePathName.LastIndexOf("\") + 1, pReportFilePathName.LastIndexOf(".") - pReportFilePathName.LastIndexOf("\") - 1)
            Else
                ls_CleanString = pReportFilePathName
            End If
            ls_CleanString = Replace(ls_CleanString, " ", "")
            ls_CleanString = Replace(ls_CleanString, "(", "")
            ls_CleanString = Replace(ls_CleanString, ")", "")
            ls_CleanString = Replace(ls_CleanString, "-", "")
            ls_CleanString = Replace(ls_CleanString, ",", "")
            ls_CleanString = Replace(ls_CleanString, "-", "")
            ls_CleanString = Replace(ls_CleanString, "&", "")
            ls_CleanString = Replace(ls_CleanString, "+", "")
            ls_CleanString = Replace(ls_CleanString, "%", "")
        Else
            ls_CleanString = ""
        End If
        Return ls_CleanString
    End Function



    ''' <summary>
    ''' Rebuilds the current request's query string by parsing it into a name-value collection and
    ''' writing it back out. The result is name=value pairs joined by "&amp;", with values
    ''' URL-encoded. An absent or empty query string gives an empty string.
    ''' </summary>
    Function gf_GetHostQueryString() As String
        Dim ls_QueryString As String = String.Empty
        If (Current.Request.QueryString IsNot Nothing AndAlso Current.Request.QueryString.Count > 0) Then

            Dim nameValueColl As NameValueCollection = ParseQueryString(Current.Request.QueryString.ToString())
            ls_QueryString = nameValueColl.ToString
        End If
        Return ls_QueryString

    End Function

    ''' <summary>
    ''' Reads one column of the CustomLabel row for a table and field. It falls back to pdefValue
    ''' when the value is empty, no row matches, or the query fails. pColumnName is placed into the
    ''' SQL unquoted and unescaped, so it must be a valid CustomLabel column name. The table and
    ''' field names are quote-escaped.
    ''' </summary>
    Function gf_GetSingleCustomLabelSetting(pTableName As String, pFieldName As String, pColumnName As String, pdefValue As String) As String
        Dim ls_ReturnValue As String
        Dim ls_TEMP As String
        Dim ls_sql As String
        Try
            ls_sql = "SELECT " & pColumnName & " FROM CustomLabel WHERE cTableName='" & gf_SqlEscape(pTableName) & "' AND cFieldName='" & gf_SqlEscape(pFieldName) & "';"
            ls_TEMP = gf_ExecuteQueryScalar(ls_sql, Current.Session("cnGlobal"))
            If ls_TEMP = "" Then
                ls_ReturnValue = pdefValue
            Else
                ls_ReturnValue = ls_TEMP
            End If
        Catch ex As Exception
            ls_ReturnValue = pdefValue
        End Try

        Return ls_ReturnValue
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a '...' SQL literal. Nothing becomes an
    ''' empty string instead of throwing.
    ''' </summary>
    Private Function gf_SqlEscape(pValue As String) As String
        If pValue Is Nothing Then Return ""
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Adds to pDataSet one table of entity IDs that belong to the chosen groups, for the group
    ''' type named by pFieldName. pFieldName is compared with each session custom label followed by
    ''' " Groups". The first match wins, so if two labels produce the same text only the earlier
    ''' case runs. An unmatched name adds nothing and leaves pDetailField unchanged. Each table
    ''' carries constant columns SEL -1, CustomValue 0 and IsNumericValue 0 beside the ID, and
    ''' ComboOrder is whatever SQL expression pComboOrder holds, inserted as is.
    ''' </summary>
    Sub gp_MakeGroupDiscreteDataTable(ByRef pFieldName As String, ByRef pFilterType As String, ByRef pComboOrder As String, ByRef pDataSet As DataSet,
    ByRef pFrom As String, ByRef pTo As String, ByRef pDetailField As String)
        Dim ls_SQL As String = ""
        Dim lt_Temp As DataTable = Nothing
        Dim arrFrom() As String, ls_Temp1 As String
        Dim ls_Temp2 As String
        Select Case pFieldName
            Case Current.Session("gs_Project_CusLabels_0") & " Groups"
                ls_SQL = "SELECT ProjectID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ProjectGroupDetail WHERE "
                ' "Range" selects group IDs between pFrom and pTo inclusive by text comparison, so
                ' "10" falls between "1" and "2". Any other filter type treats pFrom as a list
                ' separated by Chr(254) and ignores pTo.
                If pFilterType = "Range" Then
                    ls_SQL = ls_SQL & "PGID >='" & gf_SqlEscape(pFrom) & "' And PGID <='" & gf_SqlEscape(pTo) & "';"
                Else
                    ls_Temp1 = ""
                    ' Each list item becomes one equality test, and the tests are joined by OR.
                    ' For "A" and "B" the condition reads PGID ='A'OR PGID ='B'. An empty pFrom
                    ' yields a single test against an empty ID.
                    arrFrom = pFrom.Split(Chr(254))
                    For Each ls_Temp2 In arrFrom
                        If ls_Temp1 = "" Then
                            ls_Temp1 = "PGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        Else
                            ls_Temp1 = ls_Temp1 & "OR PGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        End If
                    Next
                    ls_SQL = ls_SQL & ls_Temp1
                End If
                lt_Temp = gf_GetDataTable_NoDataSet(ls_SQL, CType(Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(lt_Temp)
                ' The default detail field is a braced Table.Field reference to the entity ID that
                ' the table holds. A caller-supplied value is kept.
                If pDetailField = "" Then pDetailField = "{Project.ProjectID}"

            Case Current.Session("Client_CustomLabel") & " Groups"
                ls_SQL = "SELECT ClientID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ClientGroupDetail WHERE "

                If pFilterType = "Range" Then
                    ls_SQL = ls_SQL & "CGID >='" & gf_SqlEscape(pFrom) & "' And CGID <='" & gf_SqlEscape(pTo) & "';"
                Else
                    ls_Temp1 = ""
                    arrFrom = pFrom.Split(Chr(254))
                    For Each ls_Temp2 In arrFrom
                        If ls_Temp1 = "" Then
                            ls_Temp1 = "CGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        Else
                            ls_Temp1 = ls_Temp1 & "OR CGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        End If
                    Next
                    ls_SQL = ls_SQL & ls_Temp1
                End If

                lt_Temp = gf_GetDataTable_NoDataSet(ls_SQL, CType(Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(lt_Temp)
                If pDetailField = "" Then pDetailField = "{Client.ClientID}"

            Case Current.Session("Activity_CustomLabel") & " Groups"
                ls_SQL = "SELECT ActivityID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ActivityGroupDetail WHERE "
                If pFilterType = "Range" Then
                    ls_SQL = ls_SQL & "AGID >='" & gf_SqlEscape(pFrom) & "' And AGID <='" & gf_SqlEscape(pTo) & "';"
                Else
                    ls_Temp1 = ""
                    arrFrom = pFrom.Split(Chr(254))
                    For Each ls_Temp2 In arrFrom
                        If ls_Temp1 = "" Then
                            ls_Temp1 = "AGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        Else
                            ls_Temp1 = ls_Temp1 & "OR AGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        End If
                    Next
                    ls_SQL = ls_SQL & ls_Temp1
                End If

                lt_Temp = gf_GetDataTable_NoDataSet(ls_SQL, CType(Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(lt_Temp)
                If pDetailField = "" Then pDetailField = "{Activity.ActivityID}"

            Case Current.Session("EC_CustomLabel") & " Groups"
                ls_SQL = "SELECT ExpID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ExpenseGroupDetail WHERE "
                If pFilterType = "Range" Then
                    ls_SQL = ls_SQL & "XGID >='" & gf_SqlEscape(pFrom) & "' And XGID <='" & gf_SqlEscape(pTo) & "';"
                Else
                    ls_Temp1 = ""
                    arrFrom = pFrom.Split(Chr(254))
                    For Each ls_Temp2 In arrFrom
                        If ls_Temp1 = "" Then
                            ls_Temp1 = "XGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        Else
                            ls_Temp1 = ls_Temp1 & "OR XGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        End If
                    Next
                    ls_SQL = ls_SQL & ls_Temp1
                End If

                lt_Temp = gf_GetDataTable_NoDataSet(ls_SQL, CType(Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(lt_Temp)
                If pDetailField = "" Then pDetailField = "{Expense.ExpID}"

            Case Current.Session("gs_Employee_CusLabels_0") & " Groups"
                ls_SQL = "SELECT EmployeeID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "
                If pFilterType = "Range" Then
                    ls_SQL = ls_SQL & "EGID >='" & gf_SqlEscape(pFrom) & "' And EGID <='" & gf_SqlEscape(pTo) & "';"
                Else
                    ls_Temp1 = ""
                    arrFrom = pFrom.Split(Chr(254))
                    For Each ls_Temp2 In arrFrom
                        If ls_Temp1 = "" Then
                            ls_Temp1 = "EGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        Else
                            ls_Temp1 = ls_Temp1 & "OR EGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        End If
                    Next
                    ls_SQL = ls_SQL & ls_Temp1
                End If

                lt_Temp = gf_GetDataTable_NoDataSet(ls_SQL, CType(Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(lt_Temp)
                If pDetailField = "" Then pDetailField = "{Employee.EmployeeID}"

            ' Uses the same EmployeeGroupDetail table, EGID filter and detail field as the
            ' employee case above. It differs only in the session label it matches.
            Case Current.Session("VNDRCustonLabel") & " Groups"
                ls_SQL = "SELECT EmployeeID,-1 AS SEL," & pComboOrder & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM EmployeeGroupDetail WHERE "
                If pFilterType = "Range" Then
                    ls_SQL = ls_SQL & "EGID >='" & gf_SqlEscape(pFrom) & "' And EGID <='" & gf_SqlEscape(pTo) & "';"
                Else
                    ls_Temp1 = ""
                    arrFrom = pFrom.Split(Chr(254))
                    For Each ls_Temp2 In arrFrom
                        If ls_Temp1 = "" Then
                            ls_Temp1 = "EGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        Else
                            ls_Temp1 = ls_Temp1 & "OR EGID ='" & gf_SqlEscape(ls_Temp2) & "'"
                        End If
                    Next
                    ls_SQL = ls_SQL & ls_Temp1
                End If

                lt_Temp = gf_GetDataTable_NoDataSet(ls_SQL, CType(Current.Session("cnGlobal"), OleDbConnection))
                pDataSet.Tables.Add(lt_Temp)
                If pDetailField = "" Then pDetailField = "{Employee.EmployeeID}"
        End Select


    End Sub
    ''' <summary>
    ''' Fills a standalone DataTable from pSQL on pConn. On any error it logs through
    ''' gp_ExceptionHandler and returns Nothing, so callers get either a filled table or Nothing.
    ''' The adapter is disposed in every case. The connection is not, and Fill leaves it open or
    ''' closed as it found it.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable
        Dim lt_Temp As DataTable = Nothing
        Dim la_DataAdapter As OleDbDataAdapter = Nothing
        Try
            lt_Temp = New DataTable
            la_DataAdapter = New OleDbDataAdapter(pSQL, pConn)

            ' BeginLoadData turns off notifications, index upkeep and constraint checks while rows
            ' load. EndLoadData turns them back on and can throw if loaded rows break a
            ' constraint, which lands in the Catch.
            lt_Temp.BeginLoadData()
            la_DataAdapter.Fill(lt_Temp)
            lt_Temp.EndLoadData()
            Return lt_Temp
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Return Nothing
        Finally
            If Not la_DataAdapter Is Nothing Then la_DataAdapter.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Builds an SQL expression that ranks AccountList.AccountTypeID, with lower ranks first. The
    ''' flag moves only type 6. With it, type 6 ranks 0, ahead of all others. Without it, type 6
    ''' ranks 13, after types 5, 8 and 3. The Jet and CASE forms in each branch must give identical
    ''' ranks, so a change to one must be made to the other. Returns "" if building fails.
    ''' </summary>
    Function gf_SetAccountOrderBy(Optional lb_ExpAccountIsPriorty As Boolean = False) As String
        Dim ls_result As String
        Try
            If lb_ExpAccountIsPriorty Then
                If Current.Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Jet SQL has no CASE expression, so IIF picks one of two SWITCH calls. The
                    ' first covers the ten types listed in the IIF test and the second covers the
                    ' remaining six. A type in neither list yields Null, as the CASE form does
                    ' with no ELSE.
                    ls_result = "IIF(AccountList.AccountTypeID=6 OR AccountList.AccountTypeID=2 OR AccountList.AccountTypeID=1 OR AccountList.AccountTypeID=11 OR AccountList.AccountTypeID=12 OR AccountList.AccountTypeID=7 OR AccountList.AccountTypeID=0 OR AccountList.AccountTypeID=4 OR AccountList.AccountTypeID=13 OR AccountList.AccountTypeID=9,"
                    ls_result = ls_result & "SWITCH (AccountList.AccountTypeID=6,0,AccountList.AccountTypeID=2,1,AccountList.AccountTypeID=1,2,AccountList.AccountTypeID=11,3,AccountList.AccountTypeID=12,4,AccountList.AccountTypeID=7,5,AccountList.AccountTypeID=0,6,AccountList.AccountTypeID=4,7,AccountList.AccountTypeID=13,8,AccountList.AccountTypeID=9,9),"
                    ls_result = ls_result & "SWITCH(AccountList.AccountTypeID=5,10,AccountList.AccountTypeID=8,11,AccountList.AccountTypeID=3,12,AccountList.AccountTypeID=15,13,AccountList.AccountTypeID=14,14,AccountList.AccountTypeID=10,15))"
                Else
                    ls_result = "CASE AccountList.AccountTypeID WHEN 6 THEN 0 WHEN 2 THEN 1 WHEN 1 THEN 2 WHEN 11 THEN 3 WHEN 12 THEN 4 WHEN 7 THEN 5 WHEN 0 THEN 6 WHEN 4 THEN 7 WHEN 13 THEN 8 WHEN 9 THEN 9 WHEN 5 THEN 10 WHEN 8 THEN 11 WHEN 3 THEN 12  WHEN 15 THEN 13 WHEN 14 THEN 14 WHEN 10 THEN 15 END"
                End If
            Else
                If Current.Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Same layout as the prioritised form, but type 5 moves into the first SWITCH
                    ' and type 6 into the second, where it ranks 13.
                    ls_result = "IIF(AccountList.AccountTypeID=2 OR AccountList.AccountTypeID=1 OR AccountList.AccountTypeID=11 OR AccountList.AccountTypeID=12 OR AccountList.AccountTypeID=7 OR AccountList.AccountTypeID=0 OR AccountList.AccountTypeID=4 OR AccountList.AccountTypeID=13 OR AccountList.AccountTypeID=9 OR AccountList.AccountTypeID=5,"
                    ls_result = ls_result & "SWITCH (AccountList.AccountTypeID=2,1,AccountList.AccountTypeID=1,2,AccountList.AccountTypeID=11,3,AccountList.AccountTypeID=12,4,AccountList.AccountTypeID=7,5,AccountList.AccountTypeID=0,6,AccountList.AccountTypeID=4,7,AccountList.AccountTypeID=13,8,AccountList.AccountTypeID=9,9,AccountList.AccountTypeID=5,10),"
                    ls_result = ls_result & "SWITCH(AccountList.AccountTypeID=8,11,AccountList.AccountTypeID=3,12,AccountList.AccountTypeID=6,13,AccountList.AccountTypeID=15,14,AccountList.AccountTypeID=14,15,AccountList.AccountTypeID=10,16))"
                Else
                    ls_result = "CASE AccountList.AccountTypeID WHEN 2 THEN 1 WHEN 1 THEN 2 WHEN 11 THEN 3 WHEN 12 THEN 4 WHEN 7 THEN 5 WHEN 0 THEN 6 WHEN 4 THEN 7 WHEN 13 THEN 8 WHEN 9 THEN 9 WHEN 5 THEN 10 WHEN 8 THEN 11 WHEN 3 THEN 12 WHEN 6 THEN 13 WHEN 15 THEN 14 WHEN 14 THEN 15 WHEN 10 THEN 16 END"
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            ls_result = ""
        End Try
        Return ls_result
    End Function
    ''' <summary>
    ''' Renames a hosted account's company on the host database. It updates the AccountDetail row,
    ''' the linked profile's company, country and industry, and the Company table. Returns 1 after
    ''' the updates, or 0 when the precheck finds no matching row. Errors are not caught here and
    ''' reach the caller, while Finally still closes the connection.
    ''' </summary>
    Public Function gf_UpdateHostAccountInfo(pActId As String, pCompanyName As String, pCountryCode As String) As Integer
        Dim ls_Proc As String

        Dim ln_Result As Integer = 0
        Dim sqlCnnNative As New SqlConnection
        Dim ls_Temp As String

        Try
        ' The connection string comes from the session. The connection is opened here and closed
        ' in Finally on every exit path, including the early Return 0.
        sqlCnnNative.ConnectionString = Current.Session("gs_HostConnectString")
        If sqlCnnNative.State <> ConnectionState.Open Then
            sqlCnnNative.Open()
        End If
        ' Counts AccountDetail rows for the account whose adEmail column equals its companyName
        ' column, and the updates run only if there is one. A count of "0" or an empty result
        ' returns 0 with nothing changed.
        ls_Temp = gf_ExecuteQueryScalarNativeCore("SELECT Count(*) FROM AccountDetail WHERE actID='" + gf_SqlEscape(pActId) + "' AND adEmail=companyName", sqlCnnNative, True)
        If ls_Temp = "0" OrElse ls_Temp = "" Then Return 0
        ' The cleaned name is used for every later update. pCompanyName is ByVal, so the caller's
        ' value is not changed.
        pCompanyName = gf_CleanString(pCompanyName)
        ls_Proc = "UPDATE AccountDetail"
        ls_Proc = ls_Proc & " SET companyName='" & gf_SqlEscape(pCompanyName) & "'"
        ls_Proc = ls_Proc & " WHERE actId='" & gf_SqlEscape(pActId) & "';"

        Call gf_ExecuteQueryNativeCore(sqlCnnNative, ls_Proc, True)


        ' A country code with no CountryTable row falls back to the fixed country ID below. The
        ' industry ID is always the fixed value, whatever the account had before.
        Dim HostCountryId As String = gf_ExecuteQueryScalarNativeCore("SELECT countryId FROM CountryTable WHERE CountryCode='" & gf_SqlEscape(pCountryCode) & "';", sqlCnnNative, True)
        Dim HostIndustryId As String = "51C244D9-B55A-43EE-BE86-15CA52A939BA"
        If HostCountryId = "" Then
            HostCountryId = "FCE3C331-DCDB-495C-92BB-204DC6007249"
        End If

        'update host ProfileTable
        ls_Proc = "UPDATE ProfileTable  "
        ls_Proc = ls_Proc & "SET company='" & gf_SqlEscape(pCompanyName.Trim()) & "', "
        ls_Proc = ls_Proc & "countryId='" & HostCountryId.Trim() & "', "
        ls_Proc = ls_Proc & " industryID='" & HostIndustryId.Trim() & "' "
        ' The UPDATE ... FROM join limits the change to the ProfileTable row linked to this
        ' account through AccountTable.ProfileId. This form is SQL Server syntax, matching the
        ' SqlConnection used here.
        ls_Proc = ls_Proc & " FROM AccountTable INNER JOIN ProfileTable ON AccountTable.ProfileId=ProfileTable.ProfileId "
        ls_Proc = ls_Proc & " WHERE actId='" & gf_SqlEscape(pActId) & "';"
        Call gf_ExecuteQueryNativeCore(sqlCnnNative, ls_Proc, False)

        ' Has no WHERE clause, so every row of Company reachable through this connection gets the
        ' new name.
        Call gf_ExecuteQueryNativeCore(sqlCnnNative, "UPDATE Company SET CoName = '" & gf_SqlEscape(pCompanyName.Trim()) & "'", False)

        Return 1
        Finally
            If sqlCnnNative IsNot Nothing AndAlso sqlCnnNative.State = ConnectionState.Open Then sqlCnnNative.Close()
        End Try

    End Function

End Module
