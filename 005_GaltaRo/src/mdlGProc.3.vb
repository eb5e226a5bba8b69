' Checks a remote update description against the running version and builds an HTML update notice,
' fetches web text over HTTP GET, links a new record to every group marked as including all, and
' loads per-user settings into the session. gp_GetUpdates depends on gf_GetWebDoc for the download
' and on gf_LinkHref for each link it writes into the notice. All methods read shared state from
' HttpContext.Current.Session, such as cnGlobal, gs_UserID, gs_SettingPath and gs_MyProductName.
' gp_GetUpdates also sets the module value gs_LatestViewFile as a side effect. gp_GetWebiSettings
' needs cnGlobal and gs_UserID to be in the session before it is called.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports ReportSecurity
Imports System.Environment
Imports System.IO
Imports System.Web
Imports Jayrock.Json
Imports System.Security.Cryptography
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Module mdlGProc

    ''' <summary>
    ''' Returns the HTML notice only when the remote file lists a higher version that is not forced
    ''' and MessageOnly is True. When MessageOnly is False, a newer unforced version returns an
    ''' empty string, and no newer version returns the "latest version" sentence. A forced update,
    ''' an empty download, or any error returns an empty string.
    ''' </summary>
    Public Function gp_GetUpdates(Optional ByVal MessageOnly As Boolean = False) As String
        Try
            Dim ls_Texts As String
            Dim ls_FinalText As String
            Dim lb_IsForcedPatch As Boolean
            Dim lsArray() As String
            Dim ls_Major As String
            Dim ls_Minor As String
            Dim ls_BuildNumber As String
            Dim ls_UpdatedMajorVersion As String
            Dim ls_UpdatedMinorVersion As String
            Dim ls_UpdatedBuildNumber As String
            Dim ls_UpdateRequired As String
            Dim ls_UpdatePageURL As String
            Dim ls_ReleaseNotesURL As String
            Dim ls_ReleaseDate As String
            Dim ls_AppMajorVersion As String
            Dim ls_AppMinorVersion As String
            Dim ls_AppBuildNumber As String
            Dim ls_SetupFilesZIPURL As String
            Dim ls_WebSetupFilesZIPURL As String
            Dim ls_NewVersion As String
            Dim ls_CurrentVersion As String

            Dim lsVersion As String
            Dim larrTmp() As String
            ls_Texts = ""
            ls_FinalText = ""
            lb_IsForcedPatch = False

            ' gf_GetWebDoc turns every failure into an empty string, so an empty result here
            ' covers both an unreachable server and an empty file.
            ls_Texts = gf_GetWebDoc(gc_PatchUpdateURL, False, "", 0, "", "", "", False)
            If ls_Texts = "" Then
                Return String.Empty
            End If
            ' Jumps past the second download so that parsing starts on the text fetched just
            ' above.
            GoTo LoopThruText
PatchDoneAsForced:
            ls_Texts = gf_GetWebDoc(gc_PatchUpdateURL, False, "", 0, "", "", "", False)
            lb_IsForcedPatch = False
LoopThruText:
            ' Dropping LF leaves CR as the only separator, so CRLF line endings split cleanly. For
            ' example, "15" CRLF "2" becomes "15" CR "2" and then splits into "15" and "2".
            ls_Texts = ls_Texts.Replace(vbLf, "")
            ' Every field is reset before parsing, so a second pass over new text cannot keep
            ' values from the first.
            ls_Major = String.Empty
            ls_Minor = String.Empty
            ls_BuildNumber = String.Empty
            ls_SetupFilesZIPURL = String.Empty
            ls_UpdateRequired = String.Empty
            ls_UpdatePageURL = String.Empty
            ls_ReleaseDate = String.Empty
            ls_WebSetupFilesZIPURL = String.Empty
            ls_ReleaseNotesURL = String.Empty
            ls_UpdatedMajorVersion = String.Empty
            ls_UpdatedMinorVersion = String.Empty
            ls_UpdatedBuildNumber = String.Empty
            ls_AppMajorVersion = String.Empty
            ls_AppMinorVersion = String.Empty
            ls_AppBuildNumber = String.Empty

            ' Values are read from the odd positions 1 to 23 and from position 24. A file that
            ' splits into two to 24 pieces fails on indexing, and a single piece leaves the fields
            ' empty so that CInt fails below. Either way the outer Catch returns an empty string.
            lsArray = ls_Texts.Split(vbCr)
            If UBound(lsArray) > 0 Then
                ls_Major = lsArray(1)
                ls_Minor = lsArray(3)
                ls_BuildNumber = lsArray(5)
                ls_SetupFilesZIPURL = lsArray(7)
                ls_UpdateRequired = lsArray(9)
                ls_UpdatePageURL = lsArray(11)
                ls_ReleaseDate = lsArray(13)
                ls_WebSetupFilesZIPURL = lsArray(15)
                ls_ReleaseNotesURL = lsArray(17)
                ls_UpdatedMajorVersion = lsArray(19)
                ls_UpdatedMinorVersion = lsArray(21)
                ls_UpdatedBuildNumber = lsArray(23)
                ' Unlike the fields above, this comes from an even position and is stored in
                ' module state rather than a local variable.
                gs_LatestViewFile = lsArray(24)
            End If


            Try
                ' Reads the file version of the running assembly's own file on disk.
                lsVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

                ' If the file has no usable version, the version comes from the AppVer entry under
                ' APPSETTINGS, read from the settings path held in the session.
                If lsVersion Is Nothing Or lsVersion = "" Or lsVersion = "0.0.0.0" Then
                    lsVersion = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", CStr(HttpContext.Current.Session("gs_SettingPath")))
                    ' A stored value such as "15.2.33" splits into "15", "2" and "33" for the
                    ' major, minor and build comparison below.
                    larrTmp = lsVersion.Split(".")

                    ' String.Split always returns at least one element. A value with fewer than
                    ' three dot parts therefore fails on indexing, and the Catch below returns an
                    ' empty string.
                    If larrTmp.Length > 0 Then
                        ls_AppMajorVersion = larrTmp(0)
                        ls_AppMinorVersion = larrTmp(1)
                        ls_AppBuildNumber = larrTmp(2)
                    Else
                        Return ""
                    End If
                Else
                    ' The numeric version parts are converted to strings here so that both sources
                    ' feed the same CInt comparison.
                    ls_AppMajorVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart
                    ls_AppMinorVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart
                    ls_AppBuildNumber = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
                End If

            Catch Exc As Exception
                ' Any failure while reading the running version gives no notice and no message.
                Return String.Empty
            End Try
            ' An update is offered only when the file's version is higher than the running one,
            ' comparing major, then minor, then build. For example, a file with 15.2.40
            ' against a running 15.2.33 gives True; 15.2.33 against 15.2.33 gives False.
            If (CInt(ls_Major) > CInt(ls_AppMajorVersion) OrElse (CInt(ls_Major) = CInt(ls_AppMajorVersion) AndAlso (CInt(ls_Minor) > CInt(ls_AppMinorVersion) OrElse (CInt(ls_Minor) = CInt(ls_AppMinorVersion) AndAlso CInt(ls_BuildNumber) > CInt(ls_AppBuildNumber))))) Then
                ' An UpdateRequired value of "1" marks the update as forced, and that case returns
                ' an empty string instead of a notice.
                If ls_UpdateRequired <> "1" Then ' Not Forced Patching
                    ls_Texts = ""
                    ' Unless MessageOnly is True, a newer unforced update returns an empty string
                    ' through PatchFound, and no HTML is built.
                    If MessageOnly = False Then GoTo PatchFound
                    ls_NewVersion = (ls_Major & "." & ls_Minor & "." & ls_BuildNumber)
                    ls_CurrentVersion = (ls_AppMajorVersion & "." & ls_AppMinorVersion & "." & ls_AppBuildNumber)
                    ' The product name is read from the session, so this needs an active HTTP
                    ' context with gs_MyProductName set.
                    ls_FinalText = "Free update is available for " + HttpContext.Current.Session("gs_MyProductName") + ". You can <b>"
                    ' gf_LinkHref yields either an encoded absolute http or https address or "#",
                    ' so a bad URL in the file produces a dead link instead of broken markup. The
                    ' target "new" opens the page in a named browser window.
                    ls_FinalText = ls_FinalText & "<a href=" & Chr(34) & gf_LinkHref(ls_SetupFilesZIPURL) & Chr(34) & " target=" & Chr(34) & "new" & Chr(34) & ">click here to download</a> </b>this update"
                    ls_FinalText = ls_FinalText & "<b>(<a href=" & Chr(34) & gf_LinkHref(ls_ReleaseNotesURL) & Chr(34) & "  target=" & Chr(34) & "new" & Chr(34) & ">View log file</a>)</b>.<BR>"
                    ls_FinalText = ls_FinalText & "<b>Important:</b> Downloaded patch must only be installed on the <b>web server</b>.<BR>"
                    Return ls_FinalText
                Else
                    Return ""
                End If
            Else
                If lb_IsForcedPatch = True Then
                    GoTo PatchDoneAsForced
                End If
            End If
            ' Reached only when the remote version is not higher. MessageOnly True returns the
            ' still-empty ls_FinalText.
            If MessageOnly = False Then
                ls_FinalText = "You are using the latest version of " + HttpContext.Current.Session("gs_MyProductName") + "."
            End If
            Return ls_FinalText
PatchFound:
            Return String.Empty


        Catch ex As Exception
            ' Non-numeric or empty version fields make CInt throw, and that case also ends here
            ' with an empty string.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Trims the address and accepts it only as an absolute URI with the http or https scheme. The
    ''' normalised AbsoluteUri is attribute-encoded so that quotes in it cannot close the href. A
    ''' relative path such as "setup.zip", or an ftp address, gives "#".
    ''' </summary>
    Private Function gf_LinkHref(ByVal pURL As String) As String
        Dim lUri As Uri = Nothing
        If pURL IsNot Nothing AndAlso Uri.TryCreate(pURL.Trim, UriKind.Absolute, lUri) AndAlso (lUri.Scheme = Uri.UriSchemeHttp OrElse lUri.Scheme = Uri.UriSchemeHttps) Then
            Return HttpUtility.HtmlAttributeEncode(lUri.AbsoluteUri)
        End If
        Return "#"
    End Function

    ''' <summary>
    ''' Performs a GET request, optionally through a proxy with credentials, and returns the body
    ''' decoded as UTF-8. Any exception, including a timeout or an error status, returns an empty
    ''' string, so callers cannot tell a failure from an empty document.
    ''' </summary>
    Public Function gf_GetWebDoc(ByVal URL As String, Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal Domain As String = "", Optional ByVal ShowProgress As Boolean = False) As String

        ' An empty URL returns at once, before any request object is created.
        If URL = "" Then Return ""
        Dim objWebReq As System.Net.WebRequest
        Dim objWebresponse As System.Net.WebResponse = Nothing    'Stores the Resonse of the Server
        Try

            'Store results in this variable
            Dim sResults As String = String.Empty

            Dim buf(999) As Byte                    'Size of the Buffer is 1k

            ' WebRequest.Create chooses the handler by URL scheme. An unsupported scheme or a
            ' malformed URL throws here and ends in the Catch.
            objWebReq = System.Net.WebRequest.Create(URL)
            ''access through proxy if located in  a firewall 

            If UseProxy = True Then
                Dim ObjWebproxy As New System.Net.WebProxy(ProxyAddress, ProxyPort)

                ' The domain form of NetworkCredential is used only when a domain is given.
                ' Otherwise only the user name and password are sent to the proxy.
                If Domain <> "" Then
                    ObjWebproxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)

                Else
                    ObjWebproxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If

                objWebReq.Proxy = ObjWebproxy
            End If


            objWebReq.Method = "GET"


            ' Timeout is in milliseconds, so the request gives up after 3 seconds. GetResponse
            ' then throws a WebException, which the Catch turns into an empty string.
            objWebReq.Timeout = 3000

            objWebresponse = objWebReq.GetResponse()


            ''code to display progress window if ShowProgress=true

            If ShowProgress = True Then

            Else  'If ShowProgress=true end
                'No BRINOMEX Progress Window

                Using objstream As New System.IO.StreamReader(objWebresponse.GetResponseStream(), System.Text.Encoding.UTF8)

                    ' The body is decoded as UTF-8 whatever charset the server declares.
                    sResults = objstream.ReadToEnd()
                    objstream.Close()
                End Using

            End If

            Return (sResults)


        Catch ex As Exception
            Return ""

        Finally

            ' Runs on success and on failure, so the response is closed even when reading or
            ' decoding throws.
            If objWebresponse IsNot Nothing Then objWebresponse.Close()
            objWebReq = Nothing

        End Try


    End Function


    ''' <summary>
    ''' After a record is saved, inserts one detail row linking pID to each group of the matching
    ''' kind whose IncludesAll flag is -1. Inserts are executed one by one, so rows already inserted
    ''' stay in place if a later insert fails. Errors go to gp_ExceptionHandler instead of reaching
    ''' the caller. A pGroupTable outside the listed cases does nothing.
    ''' </summary>
    Public Sub gp_UpdateGroupTables(ByRef pcnGlobal As OleDbConnection, ByVal pID As String, ByVal pGroupTable As String, ByVal pDataProvider As String, Optional ByVal pType As String = "")
        If pID.Trim = "" Then Exit Sub
        If pGroupTable.Trim = "" Then Exit Sub
        ' Single quotes are doubled so that the ID fits inside the SQL string literals below. For
        ' example, O'Neil becomes O''Neil.
        pID = pID.Replace("'", "''")

        Try
            '------------------------------------------------------------
            Dim lsSQL As String
            Dim ldt As DataTable
            Dim lnCount As Integer

            '------------------------------------------------------------
            Select Case pType
                ' A delete needs no new group links, so the method returns before any query runs.
                Case "DELETE" 'Delete does not need group update
                    Exit Sub
            End Select

            Select Case pGroupTable
                Case "Activity"
                    ' -1 is the stored true value for IncludesAll, which is why the filter
                    ' compares with -1 rather than 1.
                    lsSQL = "SELECT AGID FROM ActivityGroup WHERE IncludesAll =-1;"
                    ldt = gf_GetDataTable(pcnGlobal, lsSQL, 0, 0, 0, True)
                    If Not ldt Is Nothing Then
                        If ldt.Rows.Count > 0 Then
                            For lnCount = 0 To ldt.Rows.Count - 1
                                lsSQL = "INSERT INTO ActivityGroupDetail(AGDetailID, ActivityID,AGID,LastUpdated)"
                                ' The SQL provider takes the timestamp as a quoted string, while
                                ' the other provider takes it inside #...# date delimiters. In
                                ' both cases the timestamp is the current UTC time formatted by
                                ' MakeUSDATE.
                                If pDataProvider.ToUpper = "SQL" Then
                                    ' Each detail row gets a new GUID in braces as its key, so
                                    ' calling this twice for the same ID adds a second set of
                                    ' links.
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("AGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                Else
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("AGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                End If
                                ' Each row is inserted by its own call, with no transaction around
                                ' the loop.
                                Call gf_ExecuteQuery(pcnGlobal, lsSQL)
                            Next
                        End If
                    End If

                Case "Expense"
                    lsSQL = "SELECT XGID FROM ExpenseGroup WHERE IncludesAll =-1;"
                    ldt = gf_GetDataTable(pcnGlobal, lsSQL, 0, 0, 0, True)
                    If Not ldt Is Nothing Then
                        If ldt.Rows.Count > 0 Then
                            For lnCount = 0 To ldt.Rows.Count - 1
                                lsSQL = "INSERT INTO ExpenseGroupDetail(XGDetailID, ExpID, XGID, LastUpdated)"
                                If pDataProvider.ToUpper = "SQL" Then
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("XGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                Else
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("XGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                End If
                                Call gf_ExecuteQuery(pcnGlobal, lsSQL)
                            Next
                        End If
                    End If
                ' Employees and vendors share EmployeeGroup. Groups with IsVendorGroup = -1
                ' receive vendors, and all other groups receive employees.
                Case "Employee", "Vendor"
                    If pGroupTable = "Employee" Then
                        lsSQL = "SELECT EGID FROM EmployeeGroup WHERE IncludesAll =-1 AND IsVendorGroup <> -1;"
                    Else
                        lsSQL = "SELECT EGID FROM EmployeeGroup WHERE IncludesAll =-1 AND IsVendorGroup = -1;"
                    End If
                    ldt = gf_GetDataTable(pcnGlobal, lsSQL, 0, 0, 0, True)
                    If Not ldt Is Nothing Then
                        If ldt.Rows.Count > 0 Then
                            For lnCount = 0 To ldt.Rows.Count - 1
                                lsSQL = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID, LastUpdated)"
                                If pDataProvider.ToUpper = "SQL" Then
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("EGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                Else
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("EGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                End If
                                Call gf_ExecuteQuery(pcnGlobal, lsSQL)
                            Next
                        End If
                    End If
                Case "Client"
                    lsSQL = "SELECT CGID FROM ClientGroup WHERE IncludesAll =-1;"
                    ldt = gf_GetDataTable(pcnGlobal, lsSQL, 0, 0, 0, True)
                    If Not ldt Is Nothing Then
                        If ldt.Rows.Count > 0 Then
                            For lnCount = 0 To ldt.Rows.Count - 1
                                lsSQL = "INSERT INTO ClientGroupDetail(CGDetailID, ClientID, CGID, LastUpdated)"
                                If pDataProvider.ToUpper = "SQL" Then
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("CGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                Else
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("CGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                End If
                                Call gf_ExecuteQuery(pcnGlobal, lsSQL)
                            Next
                        End If
                    End If
                Case "Project"
                    lsSQL = "SELECT PGID FROM ProjectGroup WHERE IncludesAll =-1;"
                    ldt = gf_GetDataTable(pcnGlobal, lsSQL, 0, 0, 0, True)
                    If Not ldt Is Nothing Then
                        If ldt.Rows.Count > 0 Then
                            For lnCount = 0 To ldt.Rows.Count - 1
                                lsSQL = "INSERT INTO ProjectGroupDetail(PGDetailID, ProjectID, PGID, LastUpdated)"
                                If pDataProvider.ToUpper = "SQL" Then
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("PGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                Else
                                    lsSQL += " VALUES ('{" + Guid.NewGuid.ToString + "}','" & pID & "','" & ldt.Rows(lnCount).Item("PGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                End If
                                Call gf_ExecuteQuery(pcnGlobal, lsSQL)
                            Next
                        End If
                    End If
            End Select

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try

    End Sub


    ''' <summary>
    ''' Caches the record limit, the four default activity codes, the user's role and the vendor
    ''' flag in the session. Each setting is read through the session's cnGlobal connection, with
    ''' the literal after each key passed along. There is no Try here, so a failing lookup raises to
    ''' the caller.
    ''' </summary>
    Public Sub gp_GetWebiSettings()
        'Put here to increase PageLoad speed
        HttpContext.Current.Session("MaximumRecords") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "3000", False, "")
        HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        'Role Settings
        Dim lsRole As String
        Dim lsSQL As String
        ' The role is preset to "0" so that the session already holds a defined value if the
        ' lookup below throws.
        HttpContext.Current.Session("EmployeeRole") = "0" 'Not Defined

        ' Single quotes in the user ID are doubled so that it stays inside the SQL string literal.
        lsSQL = "SELECT EmpRole FROM Employee WHERE EmployeeID = '" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';"
        lsRole = gf_ExecuteQueryScalar(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

        ' A blank or whitespace-only role is stored as "0", the same as an employee with no role.
        If lsRole.Trim <> "" Then
            HttpContext.Current.Session("EmployeeRole") = lsRole
        Else
            HttpContext.Current.Session("EmployeeRole") = "0" 'Not Defined
        End If

        'Check if logged in user is Vendor(External User)
        HttpContext.Current.Session("gs_IsLoggedInUserVendor") = gf_IsLoggedInUserVendor()
    End Sub

End Module
