' Shared web helpers that append one line per audited action to a monthly text log, read named
' parameters from a settings table, and turn dates into the text forms used when building SQL.
' WriteToEventLogFile and MakeUSDATE read per-user values from the current HTTP session, so they
' need to run inside a request. MakeUSDATE hands off to gf_ConvertDateToISOFormat for one culture
' and provider combination, and gf_GetSettings relies on gf_ExecuteQueryScalar for the lookup
' itself.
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
    ''' Logging is skipped when the LogEvents setting is empty or false, and failures while opening
    ''' or writing the file are swallowed, so callers see no logging errors.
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
            ' A configured LogPath that does not exist falls back to the application root instead
            ' of failing.
            If Not (Directory.Exists(myLogPath)) Then
                myLogPath = HttpContext.Current.Request.PhysicalApplicationPath
            End If
            If Not myLogPath.EndsWith("\") Then
                myLogPath = myLogPath & "\"
            End If
            ' In HOST mode each database gets its own subfolder named by the session DBID, and the
            ' file name carries the month and then the four-digit year without padding, so March
            ' gives "_Log_WS2015_3" followed by the year, and a new file starts each month.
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
                ' For JET, Dir turns the configured DBName into the name of the matching file, so
                ' the log is named after the database file rather than its full path.
                If UCase(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))) = "JET" Then
                    strLogFile = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
                    strLogFile = Dir(strLogFile)
                Else
                    strLogFile = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
                End If
                strLogFile = strLogFile & "_Log_WS2015_" & Month(Today) & Year(Today) & ".txt"
            End If
            Dim fc_LogFile As StreamWriter

            ' Repeated because the HOST branch appended DBID without a trailing backslash.
            If Not myLogPath.EndsWith("\") Then
                myLogPath = myLogPath & "\"
            End If
            fc_LogFile = Nothing
            Try
                ' Each line holds the timestamp, user, module, action and entry id separated by
                ' "~ö~", with one trailing separator.
                Dim strLogEntry As String = strUserID & "~ö~" & strModuleID & "~ö~" & strActionType & "~ö~" & strEntryID
                ' True opens the file in append mode and creates it if it is absent.
                fc_LogFile = New StreamWriter(myLogPath & strLogFile, True, System.Text.Encoding.Default)
                fc_LogFile.WriteLine(System.DateTime.Now() & "~ö~" & strLogEntry & "~ö~")
            Catch ex As Exception
            Finally
                ' Close is guarded because fc_LogFile stays Nothing when the StreamWriter
                ' constructor throws.
                Try
                    fc_LogFile.Close()
                Catch e As Exception
                End Try
            End Try
        End If
    End Sub
    Public Function gf_GetSettings(ByRef pcnGlobal As OleDbConnection, ByRef KeyName As String, Optional ByVal defValue As String = "", Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "") As String
        On Error Resume Next
        Dim sRet As String = defValue
        Dim vSQL As String
        Dim fullKeyName As String

        ' User preferences are stored under a per-user name, e.g. key Theme for user ab becomes
        ' BQWS2015_AB_THEME, while keys beginning GENERAL are shared and only uppercased.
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
                ' Replace is case-sensitive, so only an exact "MODULE_" prefix is stripped, e.g.
                ' MODULE_Invoice becomes INVOICE; because KeyName is ByRef, the caller's variable
                ' changes too.
                KeyName = KeyName.Replace("MODULE_", "")
                fullKeyName = UCase(KeyName)
            Else
                fullKeyName = UCase(KeyName)
            End If
        End If
        ' Single quotes are doubled so the key stays inside the SQL string literal.
        vSQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(fullKeyName, "'", "''") & "';"
        sRet = gf_ExecuteQueryScalar(vSQL, pcnGlobal)
        ' A blank result falls back to defValue, and the value returned is trimmed.
        If sRet.Trim() = "" Or sRet Is Nothing Then
            If defValue Is Nothing Then defValue = ""
            sRet = defValue
        End If
        Return sRet.Trim

    End Function

    Public Function MakeUSDATE(ByVal inDate As Date, Optional ByVal IsLongDate As Boolean = False) As String
        On Error Resume Next


        Dim ls_Date As String


        ' Only the Greek culture setting together with the SQL provider and a long date uses the
        ' ISO form; every other case produces month/day/year.
        If (HttpContext.Current.Session("cultureSetting") & "").ToUpper = "GREECE" And
            HttpContext.Current.Session("gs_DataProvider").ToUpper = "SQL" And IsLongDate Then

            ls_Date = gf_ConvertDateToISOFormat(inDate)
            Return ls_Date
        End If


        Dim set_date = ""
        ' Parts are not zero-padded, e.g. month 3 and day 5 give "3/5/" followed by the year.
        set_date = CStr(inDate.Month) & "/" & CStr(inDate.Day) & "/" & CStr(inDate.Year)
        ' Under On Error Resume Next, a failure while building the string leaves Err set, and the
        ' date becomes 01/01/1900.
        If Err.Number <> 0 Then
            set_date = "01/01/1900"
            Err.Clear()
        End If

        ls_Date = set_date

        If IsLongDate Then
            Dim _timespan As TimeSpan = inDate.TimeOfDay
            ' TimeSpan.ToString adds a seven-digit fraction when there are sub-second ticks, e.g.
            ' 14:30:05.1234567, and this is cut back to 14:30:05.
            If _timespan.ToString.Contains("."c) Then
                ls_Date = set_date & " " & inDate.TimeOfDay.ToString.Substring(0, inDate.TimeOfDay.ToString.IndexOf("."c))
            Else
                ls_Date = set_date & " " & inDate.TimeOfDay.ToString
            End If

            ' Replaces the separator held in gs_TimeSeparator with a colon.
            If gs_TimeSeparator <> ":" Then
                ls_Date = ls_Date.Replace(gs_TimeSeparator, ":")
            End If
        End If

        ' Uppercases the whole string while turning A.M. and P.M. into AM and PM.
        If ls_Date.ToUpper.Contains("A.M.") Or ls_Date.ToUpper.Contains("P.M.") Then
            ls_Date = ls_Date.ToUpper.Replace("A.M.", "AM").Replace("P.M.", "PM")
        End If


        Return ls_Date

    End Function



    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        Dim ls_Date As String = ""
        On Error Resume Next
        Dim strDate As String
        ' Assigning the Double to a String uses the current culture, so a comma decimal separator
        ' is turned into a dot, e.g. 12345,25 becomes 12345.25.
        strDate = pDate.ToOADate()
        strDate = strDate.Replace(",", ".")
        ls_Date = strDate
        Return ls_Date
    End Function

    Public Function gf_ConvertDateToISOFormat(ByVal vDate As Date) As String

        Try
            ' T is not a format specifier, so it is copied literally between date and time; on a
            ' formatting error, today at midnight in the same pattern is returned.
            Dim ls_cnvtdate = Format(vDate, "yyyy-MM-ddTHH:mm:ss")
            Return ls_cnvtdate
        Catch ex As Exception
            Return Format(Date.Today, "yyyy-MM-ddTHH:mm:ss")
        End Try

    End Function







End Module
