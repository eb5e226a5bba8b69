' Shared web helpers for audit logging to monthly text files, settings lookup, date formatting for
' SQL text, inserting rows into MessageTable, opening filter and report popups through registered
' client script, building a braced invoice-number pattern, and checking outside connectivity. Most
' routines read the current HTTP session, using gs_DataProvider to choose JET or SQL literal
' syntax and cnGlobal as the connection passed to gf_ExecuteQuery. gf_SendMessage depends on
' MakeUSDATE for its timestamps. gp_OpenReport opens Report_View.aspx and leaves the report name
' and navigation flags in the session for that page.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Web.Services
Imports Microsoft.Win32
Imports System.Web.SessionState
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.Script.Services
Imports System.Security.Principal

Partial Public Module mdlGProc

    ''' <summary>
    ''' Returns without writing when LogEvents is empty or false; any error while opening or writing
    ''' the file is swallowed.
    ''' </summary>
    Public Sub WriteToEventLogFile(ByVal strUserID As String, ByVal strModuleID As String, ByVal strActionType As String, ByVal strEntryID As String)
        Dim strLogFile As String
        If String.IsNullOrEmpty(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", HttpContext.Current.Session("gs_SettingPath"))) Then
            Exit Sub
        Else
            If Not System.Convert.ToBoolean(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", HttpContext.Current.Session("gs_SettingPath"))) Then
                Exit Sub
            End If
            Dim myLogPath As String
            If String.IsNullOrEmpty(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))) Then
                myLogPath = HttpContext.Current.Request.PhysicalApplicationPath
            Else
                myLogPath = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))
            End If
            ' Falls back to the application root when the configured LogPath does not exist.
            If Not (Directory.Exists(myLogPath)) Then
                myLogPath = HttpContext.Current.Request.PhysicalApplicationPath
            End If
            If Not myLogPath.EndsWith("\") Then
                myLogPath = myLogPath & "\"
            End If
            ' HOST mode writes under a subfolder named after the session DBID and puts DBID, the
            ' month and the four-digit year in the file name, so each month starts a new file.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                Try
                    myLogPath = myLogPath + HttpContext.Current.Session("DBID")
                    If Not (Directory.Exists(myLogPath)) Then
                        Try
                            Directory.CreateDirectory(myLogPath)
                        Catch Ex As Exception
                        End Try
                    End If
                    strLogFile = HttpContext.Current.Session("DBID") & "_Log_WS2015_" & Month(Today) & Year(Today) & ".txt"
                Catch Ex As Exception

                End Try
            Else
                ' For JET the log is named after the database file found by Dir; other providers
                ' use the InitialCatalog name.
                If UCase(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))) = "JET" Then
                    strLogFile = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
                    strLogFile = Dir(strLogFile)
                Else
                    strLogFile = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
                End If
                ' Outside HOST mode the name carries _Log_WS2014_, while the HOST branch uses
                ' _Log_WS2015_, so the two modes write to differently named files.
                strLogFile = strLogFile & "_Log_WS2014_" & Month(Today) & Year(Today) & ".txt"
            End If
            Dim fc_LogFile As StreamWriter

            ' Needed again because appending DBID left the path without a trailing backslash.
            If Not myLogPath.EndsWith("\") Then
                myLogPath = myLogPath & "\"
            End If
            fc_LogFile = Nothing
            Try
                ' Fields are joined with "~ö~": timestamp, user, module, action, entry id, then a
                ' trailing separator.
                Dim strLogEntry As String = strUserID & "~ö~" & strModuleID & "~ö~" & strActionType & "~ö~" & strEntryID
                fc_LogFile = New StreamWriter(myLogPath & strLogFile, True, System.Text.Encoding.Default)
                fc_LogFile.WriteLine(System.DateTime.Now() & "~ö~" & strLogEntry & "~ö~")
            Catch ex As Exception
            Finally
                ' fc_LogFile is still Nothing if the StreamWriter constructor failed, so Close has
                ' its own guard.
                Try
                    fc_LogFile.Close()
                Catch e As Exception
                End Try
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Here defValue must be supplied; the key mapping is otherwise the same as the per-user,
    ''' GENERAL and MODULE_ rules below.
    ''' </summary>
    Public Function gf_GetSettings(ByRef pcnGlobal As System.Data.OleDb.OleDbConnection, ByRef KeyName As String, ByVal defValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "") As String
        On Error Resume Next
        Dim sRet As String = defValue
        Dim vSQL As String
        Dim fullKeyName As String

        ' Non-GENERAL preference keys are scoped per user, e.g. Theme for user ab is looked up as
        ' BQWS2015_AB_THEME.
        If IsUserPref Then
            If UCase(KeyName).StartsWith("GENERAL") Then
                fullKeyName = UCase(KeyName)
            Else
                fullKeyName = "BQWS2015_" & UCase(UserID) & "_" & UCase(KeyName)
            End If
        Else
            If UCase(KeyName).StartsWith("GENERAL") Then
                fullKeyName = UCase(KeyName)
            ElseIf UCase(KeyName).StartsWith("MODULE") Then
                ' Only an exact, case-sensitive "MODULE_" prefix is removed, and the ByRef KeyName
                ' changes in the caller as well.
                KeyName = KeyName.Replace("MODULE_", "")
                fullKeyName = UCase(KeyName)
            Else
                fullKeyName = UCase(KeyName)
            End If
        End If
        vSQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(fullKeyName, "'", "''") & "';"
        sRet = gf_ExecuteQueryScalar(vSQL, pcnGlobal)
        ' An empty or whitespace-only setting yields the trimmed default instead.
        If sRet.Trim() = "" Or sRet Is Nothing Then
            If defValue Is Nothing Then defValue = ""
            sRet = defValue
        End If
        Return sRet.Trim

    End Function

    Public Function MakeUSDATE(ByVal inDate As Date, Optional ByVal IsLongDate As Boolean = False) As String
        On Error Resume Next


        Dim ls_Date As String


        ' The ISO form is used only for the Greek culture with the SQL provider and a long date.
        If (HttpContext.Current.Session("cultureSetting") & "").ToUpper = "GREECE" And
            HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" And IsLongDate Then

            ls_Date = gf_ConvertDateToISOFormat(inDate)
            Return ls_Date
        End If


        Dim set_date = ""
        set_date = CStr(inDate.Month) & "/" & CStr(inDate.Day) & "/" & CStr(inDate.Year)
        ' If building the month/day/year string raised an error, the result becomes 01/01/1900.
        If Err.Number <> 0 Then
            set_date = "01/01/1900"
            Err.Clear()
        End If

        ls_Date = set_date

        If IsLongDate Then
            Dim _timespan As TimeSpan = inDate.TimeOfDay
            ' Drops the fractional seconds that TimeSpan.ToString adds when ticks remain, keeping
            ' hh:mm:ss.
            If _timespan.ToString.Contains("."c) Then
                ls_Date = set_date & " " & inDate.TimeOfDay.ToString.Substring(0, inDate.TimeOfDay.ToString.IndexOf("."c))
            Else
                ls_Date = set_date & " " & inDate.TimeOfDay.ToString
            End If

            If gs_TimeSeparator <> ":" Then
                ls_Date = ls_Date.Replace(gs_TimeSeparator, ":")
            End If
        End If

        ' Uppercases the string and collapses A.M./P.M. to AM/PM.
        If ls_Date.ToUpper.Contains("A.M.") Or ls_Date.ToUpper.Contains("P.M.") Then
            ls_Date = ls_Date.ToUpper.Replace("A.M.", "AM").Replace("P.M.", "PM")
        End If


        Return ls_Date

    End Function



    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        Dim ls_Date As String = ""
        On Error Resume Next
        Dim strDate As String
        ' The implicit conversion is culture-dependent, so a comma decimal separator becomes a
        ' dot, e.g. 12345,25 becomes 12345.25.
        strDate = pDate.ToOADate()
        strDate = strDate.Replace(",", ".")
        ls_Date = strDate
        Return ls_Date
    End Function

    Public Function gf_ConvertDateToISOFormat(ByVal vDate As Date) As String

        Try
            ' The literal T separates date and time; a formatting failure returns today at
            ' midnight instead.
            Dim ls_cnvtdate = Format(vDate, "yyyy-MM-ddTHH:mm:ss")
            Return ls_cnvtdate
        Catch ex As Exception
            Return Format(Date.Today, "yyyy-MM-ddTHH:mm:ss")
        End Try

    End Function


    ''' <summary>
    ''' Inserts one message row from pFromID to pSubmitToList with a fresh GUID as its id.
    ''' </summary>
    Public Sub gf_SendMessage(ByVal ls_Message As String, ByVal pSubmitToList As String, ByVal pFromID As String)
        Dim strMessageCommand As String
        Dim ls_guid As String

        '   Insert Message
        strMessageCommand = ""

        '//*** Create the command string
        ls_guid = Guid.NewGuid().ToString()
        ' MessageDate and LastUpdated both receive the current UTC time in MakeUSDATE's long
        ' month/day/year form.
        strMessageCommand = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
        strMessageCommand = strMessageCommand & " VALUES("
        ' JET needs a {guid {...}} literal and # delimiters around dates; other providers get the
        ' braced GUID and the dates as quoted strings.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
            strMessageCommand = strMessageCommand & " {guid {" & ls_guid & "}}, "
            strMessageCommand = strMessageCommand & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            strMessageCommand = strMessageCommand & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
        Else
            strMessageCommand = strMessageCommand & " '{" & ls_guid & "}', "
            strMessageCommand = strMessageCommand & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
            strMessageCommand = strMessageCommand & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
        End If
        ' Single quotes in sender, recipients and message text are doubled to keep each value
        ' inside its literal.
        strMessageCommand = strMessageCommand & "'" & Replace(pFromID, "'", "''") & "', "
        strMessageCommand = strMessageCommand & "'" & Replace(pSubmitToList, "'", "''") & "', "
        ' MessageAction and MessageReaded are fixed at 6 and 0 for every message sent here.
        strMessageCommand = strMessageCommand & "6, "
        strMessageCommand = strMessageCommand & "0, "
        strMessageCommand = strMessageCommand & "'" & Replace(ls_Message, "'", "''") & "')"

        ' Runs on the connection stored in the session under cnGlobal.
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strMessageCommand)
    End Sub

    ''' <summary>
    ''' Each known filter name opens its own filter page in a popup and passes Control_ID on the
    ''' query string; an unrecognised name does nothing, and errors are swallowed.
    ''' </summary>
    Public Sub gp_OpenFilterWindow(ByVal FilterName As String, ByVal Page1 As Page, Optional ByVal Control_ID As String = "")
        Try
            Select Case FilterName.ToUpper

                Case "ACTIVITY"
                    ' The block is registered under type mdlGProc and key MyWin; ClientScript
                    ' keeps only the first block for a type and key on a page, so a second call in
                    ' the same request adds nothing.
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageActivity.aspx?Control_ID=" & Control_ID & "','FilterActivity','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")


                Case "EXPENSE"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageExpense.aspx?Control_ID=" & Control_ID & "','FilterExpense','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")


                Case "CLIENT"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageClient.aspx?Control_ID=" & Control_ID & "','FilterClient','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")


                Case "EMPLOYEE"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageEmployee.aspx?Control_ID=" & Control_ID & "','FilterEmployee','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")


                Case "PROJECT"
                    ' PROJECT opens FilterPageProjectBI.aspx rather than a page named after the
                    ' filter.
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageProjectBI.aspx?Control_ID=" & Control_ID & "','FilterProject','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")


            End Select


        Catch ex As Exception

        End Try
    End Sub

    Public Sub gp_OpenReport(ByVal ReportName As String, ByVal Session As HttpSessionState, ByVal Page1 As Page, Optional ByVal ChangePath As Boolean = False, Optional ByVal FiltersEnabled As Boolean = False)

        ' The navigation origin is kept only for IR and BR reports; any other report clears it.
        If ReportName.ToUpper <> "IR" AndAlso ReportName.ToUpper <> "BR" Then
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing
        End If
        HttpContext.Current.Session("currentReport") = Nothing
        ' The unchanged name goes into the session before the GUID suffix is added, since only the
        ' window name needs to be unique.
        Session("Report_Name") = ReportName
        ' A new GUID gives each call a distinct window name, so reports open in separate windows
        ' instead of reusing one.
        ReportName &= System.Guid.NewGuid.ToString()

        ' ReportFromNavigator is the opposite of FiltersEnabled.
        If FiltersEnabled Then Session("ReportFromNavigator") = False Else Session("ReportFromNavigator") = True
        ' Removes characters from the window name until no space, parenthesis, hyphen or comma
        ' remains, which also strips the GUID's hyphens; & and + are removed on the same passes.
        ' E.g. Sales (By Month) plus a GUID becomes SalesByMonth followed by 32 hex digits.
        While InStr(ReportName, " ") Or InStr(ReportName, "(") Or InStr(ReportName, ")") Or InStr(ReportName, "-") Or InStr(ReportName, ",")
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")
        End While
        Dim names As String = ""
        Dim values As String = ""
        Dim flagBreak As Boolean = True
        Dim ParamName(0) As String
        Dim ParamValue(0) As String
        Dim what As String
        ' ChangePath selects a path one folder up, for pages that sit in a subfolder.
        If ChangePath Then
            what = "../ReportCenter/Report_View.aspx"
        Else
            what = "ReportCenter/Report_View.aspx"
        End If
        ' The key MyWin under the Page type allows only one report-window script per page
        ' response; the null check skips focus when the popup was not opened.
        Page1.ClientScript.RegisterClientScriptBlock(GetType(Page), "MyWin", ("<script language=Javascript> var RptWnd=window.open('" + what + "','" + ReportName + "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');if(RptWnd!=null){RptWnd.focus()}</script>"))

    End Sub

    ''' <summary>
    ''' Puts braces around the numeric part of the last invoice number and writes the result to
    ''' Miscellaneous.LastInvNum; a blank input gives {1000}, and any exception returns Nothing.
    ''' </summary>
    Friend Function gp_AddCurlyBrackets(ByVal Session As HttpSessionState, ByVal pLastInvNum As String) As String

        '---------------------------------------------------------------------
        Dim iPos As Short
        Dim strTemp As String, strTemp1 As String
        Dim strFirst As Short, strBefore As Short
        Dim iCntr As Short
        Dim strPrefix As String

        Dim dtrTemp As DataRow

        Try

            If Trim(pLastInvNum) = "" Then
                gp_AddCurlyBrackets = "{1000}"
            Else

                strTemp = Trim(pLastInvNum)
                ' strBefore becomes the 1-based position of the first digit, or 9999 when there is
                ' none; InStr turns each loop number into its digit character.
                strBefore = 9999
                For iCntr = 0 To 9
                    iPos = InStr(1, strTemp, iCntr)
                    If (iPos < strBefore) And (iPos <> 0) Then strBefore = iPos
                Next

                ' strFirst becomes the first position of punctuation 33-47, an uppercase letter
                ' 65-90, or a character 97-126, or 9999 when none occur; digits and the codes
                ' 58-64 and 91-96 are not counted.
                strFirst = 9999

                For iCntr = 33 To 47
                    iPos = InStr(1, strTemp, Chr(iCntr))
                    If (iPos < strFirst) And (iPos <> 0) Then strFirst = iPos
                Next

                For iCntr = 65 To 90
                    iPos = InStr(1, strTemp, Chr(iCntr))
                    If (iPos < strFirst) And (iPos <> 0) Then strFirst = iPos
                Next

                For iCntr = 97 To 126
                    iPos = InStr(1, strTemp, Chr(iCntr))
                    If (iPos < strFirst) And (iPos <> 0) Then strFirst = iPos
                Next


                ' With no letters or punctuation the whole value is treated as a number, e.g. 0042
                ' gives {42}.
                If strFirst = 9999 Then
                    '---------------------------------------------------------------------
                    'Consider pLastInvNum only as a prefix integer and return "{pLastInvnum}"
                    '---------------------------------------------------------------------
                    pLastInvNum = "{" & Val(pLastInvNum) & "}"
                ElseIf strBefore = 1 Then
                    ' Leading digits: the number before the first letter is braced and the rest is
                    ' kept, e.g. 123AB gives {123}AB.
                    strTemp1 = Right(strTemp, Len(Trim(pLastInvNum)) - strFirst + 1)
                    strPrefix = Left(strTemp, strFirst - 1)
                    strPrefix = Val(strPrefix)
                    pLastInvNum = "{" & strPrefix & "}" & strTemp1
                Else
                    '---------------------------------------------------------------------
                    'Means we have a mixture of Numbers and Letters
                    'Check if last letter is not 9999 but a number
                    'before we put the final null "0"
                    '---------------------------------------------------------------------
                    If strBefore = 9999 Then
                        ' Letters with no digit get a 0 appended, so INV becomes INV{0};
                        ' pLastInvNum is updated too because the Right call below measures its
                        ' length.
                        strTemp = strTemp & "0"
                        pLastInvNum = strTemp
                        strBefore = Len(strTemp)
                    End If
                    ' The text before the first digit is kept, and everything from that digit on
                    ' is passed through Val and braced, e.g. INV0042 gives INV{42}.
                    strTemp1 = Left(strTemp, strBefore - 1)
                    strPrefix = Right(strTemp, Len(Trim(pLastInvNum)) - strBefore + 1)
                    strPrefix = Val(strPrefix)
                    pLastInvNum = strTemp1 & "{" & strPrefix & "}"
                End If

                'Trim the _LastInvNum
                pLastInvNum = Trim(pLastInvNum)

                gp_AddCurlyBrackets = pLastInvNum
            End If
            '---------------------------------------------------------------------

            '---------------------------------------------------------------------
            'Update LastInvNum
            '---------------------------------------------------------------------
            Dim l_LastInvNumUpDateCommand As String = String.Empty
            ' The update runs after the result is built; if it throws, the catch returns Nothing
            ' even though a value was computed.
            gf_ExecuteQuery(Session("cnGlobal"), "UPDATE Miscellaneous SET LastInvNum = '" & Replace(gp_AddCurlyBrackets, "'", "''") & "';")

        Catch ex As Exception
            Return Nothing
        Finally
            dtrTemp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when a request to a fixed external web address answers HTTP 200 within 500
    ''' ms; timeouts and other request failures return False, and a non-200 status falls through to
    ''' the Boolean default, False.
    ''' </summary>
    Public Function fp_IsInternetConnectionAvailable() As Boolean

        Dim objWebRequest As Net.HttpWebRequest
        Dim objWebResponse As Net.HttpWebResponse

        Try
            objWebRequest = Net.HttpWebRequest.Create("http://www.google.com")
            objWebRequest.Timeout = 500
            objWebResponse = objWebRequest.GetResponse

            ' The response body is never read, and Abort ends the request before the status code
            ' is checked.
            objWebRequest.Abort()

            If objWebResponse.StatusCode = Net.HttpStatusCode.OK Then
                Return True
            End If

        Catch ex As Net.WebException
            Return False
        Catch ex As Exception
            Return False
        Finally
            objWebRequest = Nothing
            objWebResponse = Nothing
        End Try
    End Function

End Module
