' Shared helpers for the web application that read the current request's session for the database
' connection ("cnGlobal"), the provider name ("gs_DataProvider") and the user ("gs_UserID"). Most
' of them build SQL text and pass it to query helpers such as gf_ExecuteQuery,
' gf_ExecuteQueryScalar and gf_GetSettings. Where a GUID or date literal appears, the syntax is
' switched on the provider value so the same statement works against both the Jet and the SQL back
' ends. The grid helpers work on an existing DataGrid, either recoloring its rows or streaming its
' rendered HTML to the client as a spreadsheet download.
Imports System.Net
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Partial Public Module mdlGProc
    ''' <summary>
    ''' Module-level field, so a single value is shared by every request and session; gp_ColorCoding
    ''' paints non-billable rows with it.
    ''' </summary>
    Public gColor_NonBillableGridRowTextColor As System.Drawing.Color

    ''' <summary>
    ''' Stores the physical path of the settings ini file in session key "gs_SettingPath"; code that
    ''' reads that key relies on this having run earlier in the same session.
    ''' </summary>
    Public Sub gp_InitializeSettingsFilePath()
        Dim lsPath As String
        ' MapPath of the application's virtual root gives its folder on disk, and the Setting
        ' subfolder and file name are appended to it.
        lsPath = System.Web.HttpContext.Current.Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath) & "\Setting\BQWEBIS2015.ini"
        System.Web.HttpContext.Current.Session("gs_SettingPath") = lsPath
    End Sub
    ''' <summary>
    ''' When pbEntireFlow is true, every workflow row linked to psRecordID is deleted. Otherwise
    ''' psRecordID is taken as one WorkFlowID. If lsCheckLatest is set, that row is deleted only
    ''' when it is the most recently updated row for that linked record and workflow type. The
    ''' result is gf_ExecuteQuery's return value, or -1 when the latest-row check blocks the delete.
    ''' </summary>
    Public Function gf_DeleteFromWorkFlow(ByVal psRecordID As String, Optional ByVal pbEntireFlow As Boolean = True, Optional ByVal lsCheckLatest As String = Nothing, Optional ByVal lsWorkFlowType As String = Nothing) As Integer
        Dim msSQL As String = ""
        msSQL = "DELETE FROM WorkFlow WHERE "
        If pbEntireFlow Then
            ' Single quotes are doubled so the ID stays inside the SQL string literal.
            msSQL = msSQL & " LinkedRecordID = '" & Replace(psRecordID, "'", "''") & "'"
        Else
            'If lsCheckLatest and WFTYPE is not null then check if it is last record in flow, if not then dont remove it.
            If lsCheckLatest <> "" Then 'Specially for voucherdelete
                ' Cross-joins Workflow with a derived table WF that holds the newest WorkFlowID
                ' for the linked record and type. The count is nonzero only when psRecordID is
                ' that newest ID.
                Dim lsEmpCheck As String
                lsEmpCheck = "SELECT Count(*) FROM Workflow "
                lsEmpCheck = lsEmpCheck & " , (SELECT TOP 1 WorkFlowID as WFID FROM Workflow WHERE "
                lsEmpCheck = lsEmpCheck & " LinkedRecordID = '" & Replace(lsCheckLatest, "'", "''") & "'"
                lsEmpCheck = lsEmpCheck & " AND WorkFlowType = '" & Replace(lsWorkFlowType, "'", "''") & "'"
                lsEmpCheck = lsEmpCheck & " ORDER BY LastUpdated DESC) WF "
                lsEmpCheck = lsEmpCheck & "WHERE WorkFlowID = "
                ' Jet takes a {guid {...}} literal, while other providers get the braced GUID as a
                ' quoted string.
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                    lsEmpCheck = lsEmpCheck & " {guid {" & Replace(psRecordID, "'", "''") & "}}"
                Else
                    lsEmpCheck = lsEmpCheck & " '{" & Replace(psRecordID, "'", "''") & "}'"
                End If
                lsEmpCheck = lsEmpCheck & " AND WorkFlowID = WFID "
                lsEmpCheck = lsEmpCheck & ";"

                ' A count of "0" means the row is not the newest one, or does not exist, so
                ' nothing is deleted.
                If gf_ExecuteQueryScalar(lsEmpCheck, HttpContext.Current.Session("cnGlobal")) = "0" Then
                    Return -1
                End If
            End If

            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                msSQL = msSQL & " WorkFlowId = {guid {" & Replace(psRecordID, "'", "''") & "}}"
            Else
                msSQL = msSQL & " WorkFlowId = '{" & Replace(psRecordID, "'", "''") & "}'"
            End If
        End If
        msSQL = msSQL & ";"
        Return (gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), msSQL))
    End Function
    ''' <summary>
    ''' Applies the stored start date's day and month to the current year, then steps back a year if
    ''' that date is still in the future. For example, a stored July 1 start read on March 15 yields
    ''' July 1 of last year. An empty input gives January 1 of the current year.
    ''' </summary>
    Public Function gf_GetCurrentFiscalYearStartDate(ByVal pStoredStartDate As String) As String
        Dim lsCurrentStartDate As String = gf_ConvertDateToString("01", "01", Today.Year.ToString)
        Try
            If pStoredStartDate <> "" Then
                ' Assigned before any parsing, so if the conversion below throws, the stored
                ' string is returned unchanged.
                lsCurrentStartDate = pStoredStartDate
                lsCurrentStartDate = gf_ConvertDateToString(CType(lsCurrentStartDate, Date).Day, CType(lsCurrentStartDate, Date).Month, Today.Year.ToString)
                If CType(lsCurrentStartDate, Date) > Today Then
                    ' DateAdd returns a Date, which is implicitly converted back to a String here.
                    lsCurrentStartDate = DateAdd(DateInterval.Year, -1, CType(lsCurrentStartDate, Date))
                End If
            End If
        Catch objException As Exception
            gp_ExceptionHandler(objException, False, "")
        End Try
        Return lsCurrentStartDate
    End Function
    ''' <summary>
    ''' The SUPERVISOR user is never treated as a vendor. For everyone else, only an IsSub value of
    ''' "-1" returns True, and any other result, including an empty one, returns False.
    ''' </summary>
    Public Function gf_IsLoggedInUserVendor() As Boolean
        If System.Web.HttpContext.Current.Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            Return False
        Else

            Dim lsIsSubVendor As String
            lsIsSubVendor = gf_ExecuteQueryScalar("SELECT IsSub FROM Employee WHERE EmployeeID = '" & Replace(HttpContext.Current.Session("gs_UserID"), "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
            If lsIsSubVendor = "-1" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public Function gf_GetClientComputerNameOnly() As String
        Try
            Dim lsClientPCName As String
            Dim lsClientIPAddress As String
            Try
                lsClientPCName = ""
                ' Reverse DNS lookup of the remote host; the empty Catch below leaves the name
                ' empty on failure, so the IP fallback is used.
                Dim lvHostInformation As IPHostEntry = Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                lsClientPCName = lvHostInformation.HostName.ToUpper
            Catch objException As Exception
            End Try
            lsClientIPAddress = ""
            lsClientIPAddress = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            If Not String.IsNullOrEmpty(lsClientIPAddress) Then
                Dim ipArray As String() = lsClientIPAddress.Split(New [Char]() {","c})
                Dim LoadBalanceIP As String = ipArray(ipArray.Length - 1)
                lsClientIPAddress = LoadBalanceIP
            Else
                lsClientIPAddress = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If
            If String.IsNullOrEmpty(lsClientPCName) Then
                lsClientPCName = lsClientIPAddress
            End If
            ' An empty result is returned when no IP could be found, even if DNS produced a host
            ' name.
            If (String.IsNullOrEmpty(lsClientPCName)) OrElse (String.IsNullOrEmpty(lsClientIPAddress)) Then
                Return String.Empty
            End If
            Return lsClientPCName
        Catch objException As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Maps a project type to the settings key REPORTS_&lt;code&gt;ST for statements or
    ''' REPORTS_&lt;code&gt;INV for invoices, and returns that setting's value. For example,
    ''' "Recurring + Expense" is at index 8, so a statement request reads REPORTS_RECURRINGST. An
    ''' unknown type gives IndexOf -1, matches no case, and reads REPORTS_ST or REPORTS_INV.
    ''' </summary>
    Public Function gf_GetDefaultInvoices(ByVal ProjectType As String, ByVal IsStatement As Boolean) As String
        Dim lsCriteria As String = ""
        ' Case numbers below are positions in this array, so order must be kept when types are
        ' added. COST + PERCENTAGE and COST + FIXED FEE share one report, as RECURRING and
        ' RECURRING + EXPENSE do.
        Dim arrProjectTypes As String() = New String() {"FIXED", "HOURLY", "HOURLY NOT TO EXCEED", "MARKETING", "OVERHEAD", "PERCENTAGE", "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE", "COST + PERCENTAGE", "COST + FIXED FEE", "MANUAL", "JOINT", "RECURRING + HOURLY"}

        ' ToUpper makes the lookup case-insensitive.
        Select Case Array.IndexOf(arrProjectTypes, ProjectType.ToUpper)
            Case 0
                lsCriteria = "FIXED"
            Case 1
                lsCriteria = "HOURLY"
            Case 2
                lsCriteria = "HNTE"
            Case 3
                lsCriteria = "MARKETING"
            Case 4
                lsCriteria = "OVERHEAD"
            Case 5
                lsCriteria = "PERCENTAGE"
            Case 6, 8
                lsCriteria = "RECURRING"
            Case 7
                lsCriteria = "RNTE"
            Case 9, 10
                lsCriteria = "COSTPLUS"
            Case 11
                lsCriteria = "MANUAL"
            Case 12
                lsCriteria = "JOINT"
            Case 13
                lsCriteria = "RECURRINGPLUSHOURLY"
        End Select

        If IsStatement Then
            lsCriteria = lsCriteria & "ST"
        Else
            lsCriteria = lsCriteria & "INV"
        End If

        Return gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "REPORTS_" & lsCriteria, "", False, "").ToString
    End Function
    ''' <summary>
    ''' Returns True when the strong-password setting is on and the last change date plus pResetDays
    ''' is today or earlier. It fills both ByRef arguments along the way. If the setting is off,
    ''' neither argument is touched and the function ends without a Return, so it yields False.
    ''' </summary>
    Public Function gf_CheckPasswordExpiration(ByRef pEmpLastPwdChangeDate As Object, ByRef pResetDays As Integer) As Boolean
        Dim lbRequireChangePwd As Boolean
        ' The default "0" converts to False when assigned to the Boolean.
        lbRequireChangePwd = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_STRONG_PWD", "0", False, "")
        If lbRequireChangePwd Then
            pResetDays = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_STRONG_PWD_DAYS", "30", False, "")
            If UCase(HttpContext.Current.Session("gs_UserID")) = "SUPERVISOR" Then
                Dim lsWebISSPLastPwdChangeDate As Object
                ' The supervisor's change date is kept in a setting rather than an Employee row.
                ' If it is missing, today is written so the expiry period starts now.
                lsWebISSPLastPwdChangeDate = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_SP_PWD_CHANGE", "", False, "")
                If lsWebISSPLastPwdChangeDate = "0" OrElse lsWebISSPLastPwdChangeDate = "" Then
                    gf_WriteSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_SP_PWD_CHANGE", Today, False, "")
                    pEmpLastPwdChangeDate = Today()
                Else
                    pEmpLastPwdChangeDate = DateTime.Parse(lsWebISSPLastPwdChangeDate)
                End If
            Else
                Dim lsSQL As String
                Dim pLastModifiedOn As Object
                pLastModifiedOn = gf_ExecuteQueryScalar("SELECT LastModifiedOn FROM Employee WHERE EmployeeID='" & Replace(HttpContext.Current.Session("gs_UserID"), "'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
                ' A blank LastModifiedOn is stamped with the current UTC time and counted as
                ' changed today. SQL Server takes a quoted date, while Jet needs # delimiters.
                If pLastModifiedOn Is DBNull.Value OrElse pLastModifiedOn = "" Then
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "UPDATE Employee SET LastModifiedOn='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' WHERE EmployeeID = '" & Replace(HttpContext.Current.Session("gs_UserID"), "'", "''") & "'"
                    Else
                        lsSQL = "UPDATE Employee SET LastModifiedOn=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# WHERE EmployeeID = '" & Replace(HttpContext.Current.Session("gs_UserID"), "'", "''") & "'"
                    End If
                    gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
                    pEmpLastPwdChangeDate = Today
                Else
                    ' The time part is dropped so that the expiry check compares whole days.
                    pEmpLastPwdChangeDate = CDate(DateTime.Parse(pLastModifiedOn).ToShortDateString)
                End If
            End If
            ' Example: with a last change on March 1 and 30 reset days, the result becomes True
            ' from March 31 onward.
            If DateAdd(DateInterval.Day, pResetDays, CType(pEmpLastPwdChangeDate, Date)) <= Today Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Writes one audit row to ChangeIDHistory recording an ID change, stamped in UTC; any failure
    ''' is passed to gp_ExceptionHandler instead of being raised.
    ''' </summary>
    Public Sub gp_ChangeIDHistoryAddRecord(ByVal pOperation As Integer, ByVal pTableName As String, ByVal pOriginalID As String, ByVal pNewID As String, ByVal pLastUpdatedBy As String)
        Dim lsSQL As String
        Try
            lsSQL = "INSERT INTO ChangeIDHistory (OperationID, BQTableName, OriginalID, NewID, LastUpdatedBy, LastUpdated) Values("
            ' The operation code is inserted as an unquoted number.
            lsSQL = lsSQL & "" & pOperation & ","
            lsSQL = lsSQL & "'" & Replace(pTableName, "'", "''") & "',"
            ' The IDs and user name pass through gf_CleanString, while the table name only has its
            ' quotes doubled.
            lsSQL = lsSQL & "'" & gf_CleanString(pOriginalID) & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pNewID) & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pLastUpdatedBy) & "',"
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lsSQL = lsSQL & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "');"
            Else
                lsSQL = lsSQL & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#);"
            End If
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
        Catch objException As Exception
            gp_ExceptionHandler(objException, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the global connection and copies the first Company row into the gs_Co* session keys,
    ''' trimmed. If there is no row, those keys keep their earlier values.
    ''' </summary>
    Public Sub gp_SetCompanyInfoSession()
        Dim lsSQL As String
        Dim dr As IDataReader
        gp_cnGlobal(True)
        lsSQL = "SELECT CoName, COAddress, COAddress2, COCity, COState, COZip,CoPhone,CoFax " & "FROM Company;"
        ' The reader is created outside the Try, so an error here propagates to the caller. Once
        ' it exists, the Finally always closes it.
        dr = gf_ExecuteReader(lsSQL, HttpContext.Current.Session("cnGlobal"))
        Try
            If dr.Read() Then
                HttpContext.Current.Session("gs_CoName") = (dr("CoName").ToString.Trim)
                HttpContext.Current.Session("gs_CoAddress") = (dr("CoAddress").ToString.Trim)
                HttpContext.Current.Session("gs_CoAddress2") = (dr("CoAddress2").ToString.Trim)
                HttpContext.Current.Session("gs_CoCity") = (dr("CoCity").ToString.Trim)
                HttpContext.Current.Session("gs_CoState") = (dr("CoState").ToString.Trim)
                HttpContext.Current.Session("gs_CoZip") = (dr("CoZip").ToString.Trim)
                HttpContext.Current.Session("gs_CoPhone") = (dr("CoPhone").ToString.Trim)
                HttpContext.Current.Session("gs_CoFax") = (dr("CoFax").ToString.Trim)
            End If
        Catch objException As Exception
            gp_ExceptionHandler(objException, False, "")
        Finally
            gp_CloseReader(dr)
        End Try
    End Sub
    ''' <summary>
    ''' Splits on every character that is neither a digit nor pDecimalChar and joins the pieces.
    ''' With "." as the decimal character, "$1,234.50" gives "1234.50". A minus sign is removed, so
    ''' "-5" gives "5", and repeated decimal characters are kept, so "1.2.3" stays "1.2.3". An empty
    ''' input returns "0".
    ''' </summary>
    Public Function gf_ExtractNumberFromString(ByVal pInputExpr As String, ByVal pDecimalChar As String) As String
        If pInputExpr <> "" Then
            Return String.Join(Nothing, Regex.Split(pInputExpr, "[^" & pDecimalChar & "\d]"))
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Recolors every row whose cell at pDecisiveColumnID reads exactly "No", including the
    ''' LinkButton found by pFindControlID, which must exist in each such row for the cast to
    ''' succeed.
    ''' </summary>
    Public Sub gp_ColorCoding(ByRef pGrid As DataGrid, ByVal pDecisiveColumnID As Integer, ByVal pFindControlID As String)
        Dim loddItem As Short
        Dim liItemsCount As Integer = pGrid.Items.Count
        For loddItem = 0 To CShort(liItemsCount - 1)
            If pGrid.Items(loddItem).Cells(pDecisiveColumnID).Text = "No" Then
                CType(pGrid.Items(loddItem).FindControl(pFindControlID), LinkButton).ForeColor = gColor_NonBillableGridRowTextColor
                pGrid.Items(loddItem).ForeColor = gColor_NonBillableGridRowTextColor
            End If
        Next loddItem
    End Sub
    ''' <summary>
    ''' Hides the excluded columns, then sends the grid's rendered HTML with an Excel content type,
    ''' so the browser saves it as an .xls attachment.
    ''' </summary>
    Public Sub gp_ExportToExcel(ByRef pGrid As DataGrid, ByVal pdExcludeList() As Integer, ByVal PFilename As String)
        If pdExcludeList.Length > 0 Then
            For Each lvExcludeIndex As Integer In pdExcludeList
                If TypeOf pGrid.Columns(lvExcludeIndex) Is TemplateColumn Then
                    CType(pGrid.Columns(lvExcludeIndex), TemplateColumn).Visible = False
                Else
                    pGrid.Columns(lvExcludeIndex).Visible = False
                End If
            Next
        End If
        HttpContext.Current.Response.Clear()
        HttpContext.Current.Response.Buffer = True
        ' The file name ends with today's date in the server culture's default string form.
        HttpContext.Current.Response.AddHeader("content-disposition", "attachment;filename=" & PFilename & "_" & Today & ".xls")
        HttpContext.Current.Response.Charset = ""
        HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
        Using sw As New StringWriter()
            Dim hw As HtmlTextWriter = New HtmlTextWriter(sw)
            pGrid.RenderControl(hw)
            HttpContext.Current.Response.Output.Write(sw.ToString())
            HttpContext.Current.Response.Flush()
            ' Response.End stops the request, so nothing after this call, including code in the
            ' caller, runs for this response.
            HttpContext.Current.Response.End()
        End Using
    End Sub
    ''' <summary>
    ''' Resolves a class for a project line. The project's ClassID wins when it is non-empty;
    ''' otherwise the ClassID comes from the expense or the activity, depending on pLookinExpense.
    ''' The name is then looked up with gf_GetClassName. On an error, the ByRef outputs may be left
    ''' unset and the exception goes to gp_ExceptionHandler.
    ''' </summary>
    Public Sub GetClassFromProjectActivityExpense(context As HttpContext, ByVal pProjectID As String, ByVal pActivity_ExpenseID As String, ByRef PClassID As String, ByRef pClassName As String, ByVal pLookinExpense As Boolean)
        Try
            Dim lsClassID As String = ""
            Dim lsClass As String
            lsClass = String.Empty
            lsClass = gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'", context.Session("cnGlobal"))
            If lsClass <> String.Empty Then
                lsClassID = lsClass
            Else
                If pLookinExpense Then
                    lsClassID = gf_ExecuteQueryScalar("SELECT ClassID FROM Expense WHERE ExpID='" & Replace(pActivity_ExpenseID, "'", "''") & "'", context.Session("cnGlobal"))
                Else
                    lsClassID = gf_ExecuteQueryScalar("SELECT ClassID FROM Activity WHERE ActivityID='" & Replace(pActivity_ExpenseID, "'", "''") & "'", context.Session("cnGlobal"))
                End If
            End If
            PClassID = lsClassID
            pClassName = gf_GetClassName(PClassID)
        Catch objException As Exception
            gp_ExceptionHandler(objException, False, "")

        End Try
    End Sub
End Module
