' Builds database connection strings from settings and session values, keeps connections in the
' ASP.NET session, and wraps non-query, scalar, paged table, reader and keyed delete calls around
' them. The OleDb-typed helpers check Session("gs_DataProvider"). For "SQL" they forward to a
' SqlClient variant driven by Session("gs_ConnectStringSQLNative"). Otherwise they use the OleDb
' connection passed in or the session "cnGlobal". gp_cnGlobal must run first in a session, because
' in SQL mode its call to gp_cnGlobalSQLNative writes that string. Setup failures end the response
' with an HTML page, and query failures go to gp_ExceptionHandler and yield a default value.
Imports System.Web
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Module mdlGDataAccess
    ''' <summary>
    ''' Flag True opens or reuses the session connection, and False closes it. Outside "HOST" mode,
    ''' every call rereads the settings file and rebuilds Session("gs_ConnectString") and its
    ''' password-free twin before touching Session("cnGlobal"), so an edited setting takes effect on
    ''' the next call. In SQL mode the OleDb connection is only created and stored, not opened, and
    ''' gp_cnGlobalSQLNative sets up the SqlClient side. When the method gets past its checks, it
    ''' ends by recomputing Session("IsSQL2000").
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        'open global db connection
        Dim ls_ConnectString As String
        Dim ls_Password As String = ""
        'check if using winauth and which version of windows
        Dim ls_UseWinAuth As String
        Dim sAddInfo1 As String
        Dim sAddInfo2 As String
        Dim exOLN As Exception
        Dim pcnGlobal As OleDbConnection

        Dim pException As OleDbException
        Dim pcnGlobal1 As SqlClient.SqlConnection
        Dim pException1 As Exception
        Dim ls_SQLString As String
        ls_ConnectString = ""
        sAddInfo1 = ""
        sAddInfo2 = ""
        ls_SQLString = ""
        ' In "HOST" mode the provider is forced to "SQL" and nothing is read from the settings
        ' file, so Session("gs_ConnectString") must already hold a string. A missing session value
        ' compares equal to "" here, so a missing or empty string produces the error page and ends
        ' the request.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            HttpContext.Current.Session("gs_DataProvider") = "SQL"
            If HttpContext.Current.Session("gs_ConnectString") = "" Then
                ' This branch runs only when the string is empty, so the "Database Connection
                ' String" line shows nothing after its label.
                sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                sAddInfo2 += "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectString") & "<BR><BR><BR>"
                sAddInfo1 = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        Else
            ' Each value comes from the "APPSETTINGS" section of the file at
            ' Session("gs_SettingPath"). Password, ProdCode and PWD pass through DoDecrypt before
            ' being cached in the session. The other keys are stored as read.
            HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("Password") = DoDecrypt(ff_GetSettings("APPSETTINGS", "Password", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("ProdCode") = DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saPWD") = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

            ' The provider test uppercases first, so "Jet" or "jet" also selects this branch. Here
            ' the password-free key receives the same text as the full string, password included,
            ' so the reuse check further down compares the cached connection against a string that
            ' still carries the password.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                ls_Password = HttpContext.Current.Session("Password")
                HttpContext.Current.Session("gs_ConnectString") = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & HttpContext.Current.Session("DBName") & ";Jet OLEDB:Database Password=" & ls_Password
                HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = HttpContext.Current.Session("gs_ConnectString")
            ElseIf UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                'get from appsettings table
                ls_UseWinAuth = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
                ' A blank UseWinAuth counts as "0", a SQL login with UID and PWD. Any other
                ' trimmed value, such as "1" or "yes", selects Integrated Security = SSPI, and
                ' then no user or password enters the string.
                If ls_UseWinAuth.Trim = "" Then
                    ls_UseWinAuth = "0"
                End If
                If ls_UseWinAuth.Trim = "0" Then
                    'use SQLOLEDB
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                    ' The password-free form stops after User ID. It is the text the cached
                    ' connection's ConnectionString is compared with when deciding whether that
                    ' connection can be kept.
                    HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"
                Else
                    'use SQLOLEDB
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;" & "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;"
                    ' With integrated security both keys hold identical text, since there is no
                    ' password to leave out.
                    HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;" & "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;"
                End If
            Else
                ' A provider other than JET or SQL leaves the method here, before any connection
                ' is opened or closed and before IsSQL2000 is reset.
                Exit Sub
            End If

            ' A configuration is accepted only when both the connect string and the decrypted
            ' ProdCode are non-empty. For example, a complete SQL string with ProdCode "" still
            ' ends the request with the configuration page.
            If HttpContext.Current.Session("gs_ConnectString") = "" Or _
            HttpContext.Current.Session("ProdCode") = "" Then
                sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                ' Before the string is shown, both passwords are masked with String.Replace, which
                ' replaces every occurrence. With PWD "abc", "...User ID=sa;Password=abc" becomes
                ' "...User ID=sa;Password=*****". When only the JET Password is set, sAddInfo1 is
                ' still "", so the full string is copied in first and the mask is applied to that
                ' copy.
                If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                        sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    End If

                    If HttpContext.Current.Session("Password") <> "" Then
                        If sAddInfo1 = "" Then
                            sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString
                        End If
                        sAddInfo1 = sAddInfo1.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If

                Else
                    sAddInfo1 = ""
                End If
                sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                sAddInfo2 += "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                ' sAddInfo2 now holds the details block, and sAddInfo1 is reused for the advice
                ' text passed as the second argument to gf_BuildHTMLErrMsg.
                sAddInfo1 = HttpContext.Current.Session("gs_MyProductName") + " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                ' Appending "" turns a missing strAdminPage into an empty link target instead of
                ' Nothing.
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage") & ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If

        ' Three cases follow. A cached connection whose ConnectionString matches the password-free
        ' string is kept and reopened if closed. A cached connection that differs is replaced by a
        ' new one. With nothing cached, a new connection is stored.
        If Flag Then 'Open
            If HttpContext.Current.Session("cnGlobal") Is Nothing = False Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                    ' Only a JET connection is actually opened. For SQL the cached OleDb object
                    ' stays closed, and queries go through the SqlClient connection that
                    ' gp_cnGlobalSQLNative sets up.
                    If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                        Try
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                            End If
                        Catch ex As Exception
                            ' Any exception from the reopen is reported with the masked connect
                            ' string, message, stack trace and source, and then the request ends.
                            ' Only the password that belongs to the active provider is masked
                            ' here: Password for JET, PWD otherwise.
                            sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            sAddInfo1 = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    If HttpContext.Current.Session("Password") <> "" Then
                                        sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                    End If
                                Else
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                End If
                            Else
                                sAddInfo1 = ""
                            End If
                            sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                            sAddInfo2 += "Error Message:-  " & ex.Message & "<BR>"
                            sAddInfo2 += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            sAddInfo2 += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try

                    End If
                    ' The SqlClient side is refreshed on every open in SQL mode, even when the
                    ' OleDb connection was kept unchanged.
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                        gp_cnGlobalSQLNative(Flag)
                    End If
                Else
                    ' The replacement is built from the full string with the password. It is
                    ' opened (JET only) before the old connection is closed and swapped out, so if
                    ' opening fails the old connection stays in the session.
                    pcnGlobal = New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            pcnGlobal.Open()
                        End If
                        ' The previous connection is closed here, after the new one has opened,
                        ' and then replaced in the session.
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                        HttpContext.Current.Session("cnGlobal") = pcnGlobal
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                            gp_cnGlobalSQLNative(Flag)
                        End If
                    Catch pException
                        ' Only OleDbException is caught in this branch. Any other exception,
                        ' including one raised inside gp_cnGlobalSQLNative, passes to the caller.
                        sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        sAddInfo1 = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            sAddInfo1 = ""
                        End If
                        sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                        sAddInfo2 += "Error Message:-  " & pException.Message & "<BR>"
                        sAddInfo2 += "Error Stack Trace :-  " & pException.StackTrace & "<BR>"
                        sAddInfo2 += "Error Source :-  " & pException.Source & "<BR><BR><BR>"
                        sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' No connection is cached yet. A new one built from the full string is opened only
                ' for JET, stored, and for SQL the SqlClient setup runs as well.
                pcnGlobal = New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                Try
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        pcnGlobal.Open()
                    End If
                    ' The session entry is written only after the JET open succeeds, so a failed
                    ' open leaves nothing cached and the next call takes this branch again.
                    HttpContext.Current.Session("cnGlobal") = pcnGlobal
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                        gp_cnGlobalSQLNative(Flag)
                    End If

                Catch pException
                    ' This test compares the raw value with "JET" exactly, unlike the uppercased
                    ' tests elsewhere. A value stored as "Jet" therefore takes the second branch
                    ' and is checked for the login-failure text instead.
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        ' Errors are recognised by their lowercased message text. A message
                        ' containing "not a valid password" (JET) or "login failed for user"
                        ' (otherwise) gets a password-specific page and ends the request. Any
                        ' other text falls through to the general page after this block.
                        If pException.Message.ToLower().Contains("not a valid password") Then
                            sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            sAddInfo1 = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                sAddInfo1 = ""
                            End If
                            sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                            sAddInfo2 += "Your data file password is incorrect. "
                            sAddInfo1 = "If you are administrator, please click on below link and open your existing data file."""
                            sAddInfo1 += "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    Else
                        If pException.Message.ToLower().Contains("login failed for user") Then
                            sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            sAddInfo1 = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                sAddInfo1 = ""
                            End If
                            sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                            sAddInfo2 += "Your database password is incorrect. "
                            sAddInfo1 = "If you are administrator, please click on below link and open your existing data file."""
                            sAddInfo1 += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    End If
                    ' This is the general failure page, reached when the message matched neither
                    ' known password error.
                    sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    sAddInfo1 = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        sAddInfo1 = ""
                    End If
                    sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                    sAddInfo2 += "Error Message:-  " & pException.Message & "<BR>"
                    sAddInfo2 += "Error Stack Trace :-  " & pException.StackTrace & "<BR>"
                    sAddInfo2 += "Error Source :-  " & pException.Source & "<BR><BR><BR>"
                    sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                Catch pException1
                    sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    sAddInfo1 = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        sAddInfo1 = ""
                    End If
                    sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                    sAddInfo2 += "Error Message:-  " & pException1.Message & "<BR>"
                    sAddInfo2 += "Error Stack Trace :-  " & pException1.StackTrace & "<BR>"
                    sAddInfo2 += "Error Source :-  " & pException1.Source & "<BR><BR><BR>"
                    sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                End Try
            End If
        Else 'Close
            ' Closing only closes. The connection objects stay in the session, so a later call
            ' with Flag True finds them cached and reuses or replaces them.
            If HttpContext.Current.Session("cnGlobal") Is Nothing = False Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                End If
            End If
            ' The SqlClient connection is closed through the same Flag.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                gp_cnGlobalSQLNative(Flag)
            End If
        End If
        ' IsSQL2000 is reset on each call that gets this far. It is set True only when an open
        ' OleDb connection reports a ServerVersion starting "08.": "08.00.2039" gives True and
        ' "10.50.1600" gives False. In SQL mode this method does not open the OleDb connection
        ' itself, so the flag stays False unless that connection is already open.
        HttpContext.Current.Session("IsSQL2000") = False
        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            If HttpContext.Current.Session("cnGlobal") Is Nothing = False Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    Dim ls_Version As String = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ServerVersion
                    If ls_Version.StartsWith("08.") Then
                        HttpContext.Current.Session("IsSQL2000") = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors gp_cnGlobal for the SqlClient side, writing Session("gs_ConnectStringSQLNative"),
    ''' its password-free twin and Session("cnGlobalSQLNative"). The SqlConnection is created and
    ''' cached here but not opened. The SqlClient query helpers open their own connections from the
    ''' stored string, and gf_GetDataTableSQLNative lets Fill open the cached one. When gp_cnGlobal
    ''' is the caller, the settings file is read a second time.
    ''' </summary>
    Public Sub gp_cnGlobalSQLNative(Optional ByVal Flag As Boolean = True)
        'open global db connection
        Dim ls_ConnectString As String
        Dim ls_Password As String
        Dim ls_SQLString As String
        ls_Password = ""
        'check if using winauth and which version of windows
        Dim ls_UseWinAuth As String
        Dim sAddInfo1 As String
        Dim sAddInfo2 As String
        Dim exOLN As Exception
        Dim pcnGlobal As SqlClient.SqlConnection
        Dim pException As OleDbException
        Dim pcnGlobal1 As SqlClient.SqlConnection
        Dim pException1 As Exception

        ls_SQLString = ""
        sAddInfo1 = ""
        sAddInfo2 = ""

        ' In "HOST" mode the SqlClient string must already be in the session. A missing or empty
        ' one ends the request.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            HttpContext.Current.Session("gs_DataProvider") = "SQL"
            If HttpContext.Current.Session("gs_ConnectStringSQLNative") = "" Then
                sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                sAddInfo2 += "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectStringSQLNative") & "<BR><BR><BR>"
                sAddInfo1 = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        Else
            HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("Password") = DoDecrypt(ff_GetSettings("APPSETTINGS", "Password", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("ProdCode") = DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saPWD") = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

            ' The JET branch fills the SqlClient keys as well, using DBName, and its password-free
            ' form ends after Data Source.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                ls_Password = HttpContext.Current.Session("Password")
                HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Provider=Microsoft.JET.OLB.4.0ED;Data Source=" & HttpContext.Current.Session("DBName") & ";Jet OLEDB:Database Password=" & ls_Password
                HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Provider=Microsoft.JET.OLB.4.0ED;Data Source=" & HttpContext.Current.Session("DBName") & ";"
            Else
                'get from appsettings table
                ls_UseWinAuth = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
                If ls_UseWinAuth.Trim = "" Then
                    ls_UseWinAuth = "0"
                End If
                If ls_UseWinAuth.Trim = "0" Then
                    ' The SQL-login form puts UID and the decrypted PWD into the string, and its
                    ' password-free twin ends at User ID.
                    HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                    HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"
                Else
                    HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;"
                    HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;"
                End If
            End If

            ' This is the same configuration check as in gp_cnGlobal, applied to the SqlClient
            ' string. An empty ProdCode ends the request here too.
            If HttpContext.Current.Session("gs_ConnectStringSQLNative") = "" Or _
                HttpContext.Current.Session("ProdCode") = "" Then
                sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                        sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    End If

                    If HttpContext.Current.Session("Password") <> "" Then
                        If sAddInfo1 = "" Then
                            sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString
                        End If
                        sAddInfo1 = sAddInfo1.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If
                Else
                    sAddInfo1 = ""
                End If
                sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                sAddInfo2 += "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                sAddInfo1 = HttpContext.Current.Session("gs_MyProductName") + " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage") & ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If

        If Flag Then 'Open
            If HttpContext.Current.Session("cnGlobalSQLNative") Is Nothing = False Then
                ' The cached connection is kept only when its ConnectionString equals the
                ' password-free text exactly. A SqlConnection that was built from a string with a
                ' password and never opened still reports that password. On the SQL-login path the
                ' texts therefore differ, and a new connection replaces the cached one on each
                ' open call. With integrated security they match and the cached object is kept.
                If CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") Then
                    If CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection).State = ConnectionState.Closed Then
                        Try
                        Catch pException1
                            sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            sAddInfo1 = ""
                            If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    If HttpContext.Current.Session("Password") <> "" Then
                                        sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                    End If
                                Else
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                End If
                            Else
                                sAddInfo1 = ""
                            End If
                            sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                            sAddInfo2 += "Error Message:-  " & pException1.Message & "<BR>"
                            sAddInfo2 += "Error Stack Trace :-  " & pException1.StackTrace & "<BR>"
                            sAddInfo2 += "Error Source :-  " & pException1.Source & "<BR><BR><BR>"
                            sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' The new SqlConnection is built from the full string and stored unopened,
                    ' replacing the previous session entry.
                    pcnGlobal = New SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                    Try
                        HttpContext.Current.Session("cnGlobalSQLNative") = pcnGlobal
                    Catch pException
                        sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        sAddInfo1 = ""
                        If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            sAddInfo1 = ""
                        End If
                        sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                        sAddInfo2 += "Error Message:-  " & pException.Message & "<BR>"
                        sAddInfo2 += "Error Stack Trace :-  " & pException.StackTrace & "<BR>"
                        sAddInfo2 += "Error Source :-  " & pException.Source & "<BR><BR><BR>"
                        sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else

                ' No SqlClient connection is cached yet, so one is created from the full string
                ' and stored unopened.
                pcnGlobal = New SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))

                Try
                    HttpContext.Current.Session("cnGlobalSQLNative") = pcnGlobal
                Catch pException
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        If pException.Message.ToLower().Contains("not a valid password") Then
                            sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            sAddInfo1 = ""
                            If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                sAddInfo1 = ""
                            End If
                            sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                            sAddInfo2 += "Your data file password is incorrect. "
                            sAddInfo1 = "If you are administrator, please click on below link and open your existing data file."""
                            sAddInfo1 += "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    Else
                        If pException.Message.ToLower().Contains("login failed for user") Then
                            sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            sAddInfo1 = ""
                            If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                sAddInfo1 = ""
                            End If
                            sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                            sAddInfo2 += "Your database password is incorrect. "
                            sAddInfo1 = "If you are administrator, please click on below link and open your existing data file."""
                            sAddInfo1 += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    End If
                    sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    sAddInfo1 = ""
                    If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        sAddInfo1 = ""
                    End If
                    sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                    sAddInfo2 += "Error Message:-  " & pException.Message & "<BR>"
                    sAddInfo2 += "Error Stack Trace :-  " & pException.StackTrace & "<BR>"
                    sAddInfo2 += "Error Source :-  " & pException.Source & "<BR><BR><BR>"
                    sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                Catch pException1
                    sAddInfo2 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    sAddInfo1 = ""
                    If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                sAddInfo1 = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        sAddInfo1 = ""
                    End If
                    sAddInfo2 += "Database Connection String : " & sAddInfo1 & "<BR>"
                    sAddInfo2 += "Error Message:-  " & pException1.Message & "<BR>"
                    sAddInfo2 += "Error Stack Trace :-  " & pException1.StackTrace & "<BR>"
                    sAddInfo2 += "Error Source :-  " & pException1.Source & "<BR><BR><BR>"
                    sAddInfo1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sAddInfo2, sAddInfo1, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()
                End Try
            End If
        Else 'Close
            ' Closes the cached SqlConnection if it is open, and leaves it in the session.
            If HttpContext.Current.Session("cnGlobalSQLNative") Is Nothing = False Then
                If CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection).Close()
                End If
            End If
        End If
        ' Runs the same version probe on the SqlClient connection. When gp_cnGlobal is the caller,
        ' it resets IsSQL2000 again afterwards and applies its own check to the OleDb connection,
        ' so the value set here does not survive that call.
        HttpContext.Current.Session("IsSQL2000") = False
        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            If HttpContext.Current.Session("cnGlobalSQLNative") Is Nothing = False Then
                If CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection).State = ConnectionState.Open Then
                    Dim ls_Version As String = CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection).ServerVersion
                    If ls_Version.StartsWith("08.") Then
                        HttpContext.Current.Session("IsSQL2000") = True
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs a non-query and returns the rows affected, or -1 for blank SQL or a failure.
    ''' ExecuteNonQuery itself also returns -1 for statements other than inserts, updates and
    ''' deletes. In SQL mode pCN is passed over and the call goes to gf_ExecuteQuerySQLNative.
    ''' </summary>
    Public Function gf_ExecuteQuery(ByVal pCN As OleDbConnection, _
        ByVal pString As String) As Integer

        Dim ln_Result As Integer = -1

        ' Blank SQL, including whitespace only, returns -1 before any connection is touched.
        If pString.Trim = "" Then
            Return ln_Result
        End If

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ' The session object is converted to SqlConnection by late binding. If gp_cnGlobal has
            ' not run in this session it is Nothing, but gf_ExecuteQuerySQLNative builds its own
            ' connection anyway.
            Return (gf_ExecuteQuerySQLNative(HttpContext.Current.Session("cnGlobalSQLNative"), pString))
        Else
            ' A closed connection passed in is opened and left open after the command. With none
            ' passed, gp_cnGlobal runs with its defaults and the session connection is used, which
            ' can end the request when the configuration is incomplete.
            If pCN Is Nothing = False Then
                If pCN.State = ConnectionState.Closed Then
                    pCN.Open()
                End If
            Else
                gp_cnGlobal()
                pCN = HttpContext.Current.Session("cnGlobal")
            End If

            Dim plComm As OleDbCommand
            plComm = New OleDbCommand(pString, pCN)
            ' A session timeout, when present, becomes the command's CommandTimeout in seconds.
            ' Without one, the provider default applies.
            If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                plComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
            End If
            Try
                ln_Result = plComm.ExecuteNonQuery()
            Catch ex As Exception
                ' An error whose uppercased message contains "DROP VIEW" is not reported, and
                ' every other error goes to gp_ExceptionHandler. Either way the result stays -1.
                If Not ex.Message.ToUpper.Contains("DROP VIEW") Then
                    gp_ExceptionHandler(ex)
                End If
            Finally
                plComm = Nothing
            End Try
            Return ln_Result
        End If
    End Function

    ''' <summary>
    ''' Each call opens a fresh SqlConnection from Session("gs_ConnectStringSQLNative") rather than
    ''' the pCN passed in, runs the statement, and closes and disposes that connection in Finally,
    ''' so nothing stays open between calls. It returns the affected row count or -1, like the OleDb
    ''' version.
    ''' </summary>
    Public Function gf_ExecuteQuerySQLNative(ByVal pCN As SqlClient.SqlConnection, _
        ByVal pString As String) As Integer
        Dim ln_Result As Integer = -1
        If pString.Trim = "" Then
            Return ln_Result
        End If
        Dim pcnGlobal As New SqlClient.SqlConnection
        ' The command is bound to the connection object before its ConnectionString is set. This
        ' works because the string is needed only when Open runs inside the Try.
        Dim plComm As New SqlClient.SqlCommand(pString, pcnGlobal)
        ' The timeout is converted outside the Try, so a session value that cannot become an
        ' Integer raises to the caller instead of reaching gp_ExceptionHandler.
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            plComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        Try
            pcnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            ' Open runs inside the Try, so an unreachable server is logged and -1 is returned, and
            ' Finally still closes and disposes the connection.
            pcnGlobal.Open()
            ln_Result = plComm.ExecuteNonQuery
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            plComm = Nothing
            pcnGlobal.Close()
            pcnGlobal.Dispose()
            pcnGlobal = Nothing
        End Try
        Return ln_Result
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. Blank SQL, NULL, no rows and a handled
    ''' error all give String.Empty, so callers cannot tell those apart. The argument order is SQL
    ''' first and connection second, the reverse of gf_ExecuteQuery. In SQL mode pCN is passed over
    ''' for the SqlClient variant.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, _
        ByVal pCN As OleDbConnection) As String

        Dim pComm As OleDbCommand
        Dim pResult As Object
        If pString.Trim = String.Empty Then
            'Must return String.Empty instead of "" because some 
            'codes need to check "isEmpty".
            Return String.Empty
        End If

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            gf_ExecuteQueryScalar = gf_ExecuteQueryScalarSQLNative(pString, HttpContext.Current.Session("cnGlobalSQLNative"))
        Else
            ' Uses the same connection fallback as gf_ExecuteQuery: a closed pCN is opened and
            ' left open, and a missing one is replaced by the session connection.
            If pCN Is Nothing = False Then
                If pCN.State = ConnectionState.Closed Then
                    pCN.Open()
                End If
            Else
                gp_cnGlobal()
                pCN = HttpContext.Current.Session("cnGlobal")
            End If
            pComm = New OleDbCommand(pString, pCN)
            If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                pComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
            End If
            Try
                pResult = pComm.ExecuteScalar
                ' ExecuteScalar gives Nothing when there are no rows and DBNull for a NULL value,
                ' and both become String.Empty. Other values go through ToString, so 42 becomes
                ' "42".
                If IsDBNull(pResult) Or pResult Is Nothing Then
                    pResult = String.Empty
                End If
                gf_ExecuteQueryScalar = pResult.ToString
            Catch ex As Exception
                gp_ExceptionHandler(ex)

                gf_ExecuteQueryScalar = String.Empty
            Finally
                pComm = Nothing
            End Try
        End If

    End Function

    ''' <summary>
    ''' Opens and disposes its own connection per call from the session string, not pCN. ToString
    ''' follows the current culture for numbers and dates, so a decimal 1.5 can come back as "1,5"
    ''' under a culture that uses a comma separator.
    ''' </summary>
    Public Function gf_ExecuteQueryScalarSQLNative(ByVal pString As String, _
        ByVal pCN As SqlClient.SqlConnection) As String

        If pString.Trim = String.Empty Then
            'Must return String.Empty instead of "" because some 
            'codes need to check "isEmpty".
            Return String.Empty
        End If

        Dim pcnGlobal As New SqlClient.SqlConnection
        Dim pComm As New SqlClient.SqlCommand(pString, pcnGlobal)
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        Try
            pcnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            pcnGlobal.Open()
            Dim pResult As Object = pComm.ExecuteScalar
            If IsDBNull(pResult) Or pResult Is Nothing Then
                pResult = ""
            End If
            gf_ExecuteQueryScalarSQLNative = pResult.ToString
        Catch ex As Exception
            gp_ExceptionHandler(ex)

            gf_ExecuteQueryScalarSQLNative = String.Empty
        Finally
            pComm = Nothing
            pcnGlobal.Close()
            pcnGlobal.Dispose()
            pcnGlobal = Nothing
        End Try
    End Function


    ''' <summary>
    ''' This numeric overload is selected by the extra argument. It returns the scalar as Double,
    ''' with 0 for blank SQL, no rows, NULL or a handled error.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, _
        ByVal pCN As OleDbConnection, _
        ByVal pdataType As String) As Double

        Dim pComm As OleDbCommand
        Dim pResult As Object
        If pString.Trim = String.Empty Then
            Return 0
        End If

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ' Passing pdataType routes to the Double-returning SqlClient overload rather than the
            ' String one.
            Return (gf_ExecuteQueryScalarSQLNative(pString, HttpContext.Current.Session("cnGlobalSQLNative"), pdataType))
        Else
            If pCN Is Nothing = False Then
                If pCN.State = ConnectionState.Closed Then
                    pCN.Open()
                End If
            Else
                gp_cnGlobal()
                pCN = HttpContext.Current.Session("cnGlobal")
            End If

            pComm = New OleDbCommand(pString, pCN)
            If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                pComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
            End If
            Try
                pResult = pComm.ExecuteScalar

                If IsDBNull(pResult) Or pResult Is Nothing Then
                    gf_ExecuteQueryScalar = 0
                    Exit Function
                End If
                gf_ExecuteQueryScalar = Convert.ToDouble(pResult)

            Catch ex As Exception
                gp_ExceptionHandler(ex)
                gf_ExecuteQueryScalar = 0
            Finally
                pComm = Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Opens its own connection from the session string, not pCN, and returns the scalar as Double,
    ''' or 0 for blank SQL, NULL, no rows or a handled error.
    ''' </summary>
    Public Function gf_ExecuteQueryScalarSQLNative(ByVal pString As String, _
        ByVal pCN As SqlClient.SqlConnection, _
        ByVal pdataType As String) As Double
        If pString.Trim = "" Then
            Return 0
        End If
        If pString.Trim = String.Empty Then
            Return String.Empty
        End If

        Dim pcnGlobal As New SqlClient.SqlConnection
        Dim pComm As New SqlClient.SqlCommand(pString, pcnGlobal)
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        Try
            pcnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            pcnGlobal.Open()
            Dim pResult As Object
            pResult = pComm.ExecuteScalar
            If IsDBNull(pResult) Or pResult Is Nothing Then
                gf_ExecuteQueryScalarSQLNative = 0
            Else
                gf_ExecuteQueryScalarSQLNative = Convert.ToDouble(pResult)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
            gf_ExecuteQueryScalarSQLNative = 0
        Finally
            pComm = Nothing
            pcnGlobal.Close()
            pcnGlobal.Dispose()
            pcnGlobal = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns one page of rows, or every row when GetAllRows is set, in a table named "WS". Blank
    ''' SQL and a failure that persists after the retry both return Nothing. In SQL mode the OleDb
    ''' argument is passed over, and the session SqlConnection goes to gf_GetDataTableSQLNative with
    ''' the same paging arguments.
    ''' </summary>
    Public Function gf_GetDataTable(ByRef pcnGlobal As OleDbConnection, _
        ByVal pSQL As String, ByVal pCurrentPage As Short, _
        ByVal pPageSize As Short, _
        ByVal maxRecords As Integer, _
        Optional ByVal GetAllRows As Boolean = False) As DataTable

        '*******************************************************************************************************
        '  Function      : gf_GetDataTable
        '  Description   : This function will retrieve the pages requested from the supplied SQL. For this to work
        '                correctly, MAINTAIN THE PRIMARY KEY FIRST IN ORDER for sorting.
        '                If get all rows is specified, then return everythign from the query.
        '                maxRecords=0 will determine whether to return all records. Otherwise it will limit to 
        '                what's in maxRecords
        '*******************************************************************************************************
        Dim dataAdapter As OleDbDataAdapter
        Dim dataSet As DataSet
        Dim dataTable As DataTable
        Dim Command As OleDbCommand
        Dim fromRecord As Integer

        If pSQL.Trim = "" Then
            Exit Function
        End If

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return (gf_GetDataTableSQLNative(CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection), pSQL, pCurrentPage, pPageSize, maxRecords, GetAllRows))
        Else
            Command = New OleDbCommand
            Command.CommandText = pSQL
            ' The given connection is used as is. Fill opens it when closed and closes it again
            ' afterwards, and it leaves an already open one open. A Nothing connection makes Fill
            ' throw, which is logged and gives Nothing.
            Command.Connection = pcnGlobal
            If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                Command.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
            End If
            dataAdapter = New OleDbDataAdapter(Command)
            dataSet = New DataSet
            dataTable = New DataTable

            Try
                dataTable = Nothing
                ' pCurrentPage counts from zero. Page 2 with a page size of 20 starts at row 40,
                ' and Fill reads and discards the first 40 rows. The product is computed as
                ' Integer, so a start row above 32767, for example page 400 of 100, is allowed.
                fromRecord = CInt(pCurrentPage) * CInt(pPageSize)
                ' With constraint enforcement off, Fill does not raise constraint errors on the
                ' loaded rows.
                dataSet.EnforceConstraints = False
                If GetAllRows Then
                    ' A maxRecords above 0 caps the row count from the first row, so 500 returns
                    ' at most 500 rows. A value of 0 or less loads the whole result. Each Fill is
                    ' tried twice, one second apart, and a second failure goes to the outer Catch.
                    If maxRecords > 0 Then
                        Try
                            dataAdapter.Fill(dataSet, 0, maxRecords, "WS")
                        Catch ex As Exception
                            System.Threading.Thread.Sleep(1000)
                            dataAdapter.Fill(dataSet, 0, maxRecords, "WS")
                        End Try
                    Else
                        Try
                            dataAdapter.Fill(dataSet, "WS")
                        Catch ex As Exception
                            System.Threading.Thread.Sleep(1000)
                            dataAdapter.Fill(dataSet, "WS")
                        End Try

                    End If
                    dataTable = dataSet.Tables("WS")
                Else
                    Try
                        ' Fill treats a maximum count of 0 as no limit, so a pPageSize of 0
                        ' returns every row from the start record on instead of an empty page.
                        dataAdapter.Fill(dataSet, fromRecord, pPageSize, "WS")
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(1000)
                        dataAdapter.Fill(dataSet, fromRecord, pPageSize, "WS")
                    End Try
                    dataTable = dataSet.Tables("WS")
                End If
                Return dataTable
            Catch ex As Exception
                gp_ExceptionHandler(ex)
                Return Nothing
            Finally
                ' Finally disposes the DataSet and adapter on every path after the command has
                ' been built.
                dataSet.Dispose()
                dataAdapter.Dispose()
            End Try
        End If

    End Function

    ''' <summary>
    ''' Loads the whole result with no paging, retry or row limit. With pAddToDataset True the rows
    ''' go into a DataSet table named "WS". False fills a standalone DataTable that belongs to no
    ''' DataSet. Blank SQL exits with Nothing. In SQL mode the work goes to
    ''' gf_GetDataTable2SQLNative with the session SqlConnection.
    ''' </summary>
    Public Function gf_GetDataTable2(ByRef pcnGlobal As OleDbConnection, ByVal pSQL As String, Optional ByVal pAddToDataset As Boolean = True) As DataTable

        Dim dataAdapter As OleDbDataAdapter
        Dim dataSet As DataSet
        Dim dataTable As DataTable
        Dim Command As OleDbCommand

        If pSQL.Trim = "" Then
            Exit Function
        End If
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return (gf_GetDataTable2SQLNative(CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection), pSQL, pAddToDataset))
        Else
            Command = New OleDbCommand
            Command.CommandText = pSQL
            Command.Connection = pcnGlobal
            If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                Command.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
            End If
            dataAdapter = New OleDbDataAdapter(Command)
            dataSet = New DataSet
            dataTable = New DataTable
            Try
                dataSet.EnforceConstraints = False
                If pAddToDataset Then
                    dataAdapter.Fill(dataSet, "WS")
                    dataTable = dataSet.Tables("WS")
                Else
                    dataAdapter.Fill(dataTable)
                End If
                Return dataTable
            Catch ex As Exception
                gp_ExceptionHandler(ex)
                Return Nothing
            Finally
                dataSet.Dispose()
                dataAdapter.Dispose()
            End Try
        End If
    End Function

    ''' <summary>
    ''' SqlClient counterpart of gf_GetDataTable, without the one-second retry. The connection
    ''' argument has its ConnectionString overwritten with Session("gs_ConnectStringSQLNative")
    ''' before Fill. That assignment throws if the connection is open, and Fill opens and closes a
    ''' closed one. A Nothing argument, like any other failure, is logged and returns Nothing.
    ''' </summary>
    Public Function gf_GetDataTableSQLNative(ByRef pcnGlobalSQLNative As SqlClient.SqlConnection, _
        ByVal pSQL As String, ByVal pCurrentPage As Short, _
        ByVal pPageSize As Short, _
        ByVal maxRecords As Integer, _
        Optional ByVal GetAllRows As Boolean = False) As DataTable

        '*******************************************************************************************************
        '  Function      : gf_GetDataTableSQLNative
        '  Description   : This function will retrieve the pages requested from the supplied SQL. For this to work
        '                correctly, MAINTAIN THE PRIMARY KEY FIRST IN ORDER for sorting.
        '                If get all rows is specified, then return everythign from the query.
        '                maxRecords=0 will determine whether to return all records. Otherwise it will limit to 
        '                what's in maxRecords
        '*******************************************************************************************************
        Dim dataAdapter As SqlClient.SqlDataAdapter
        Dim dataSet As DataSet
        Dim dataTable As DataTable
        Dim Command As SqlClient.SqlCommand
        Dim fromRecord As Integer

        If pSQL.Trim = "" Then
            Exit Function
        End If

        Command = New SqlClient.SqlCommand
        Command.CommandText = pSQL
        Command.Connection = pcnGlobalSQLNative
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            Command.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        dataAdapter = New SqlClient.SqlDataAdapter(Command)
        dataSet = New DataSet
        dataTable = New DataTable

        ' The product is computed as Integer, so a start row above 32767, such as page 400 of
        ' 100, is allowed.
        fromRecord = CInt(pCurrentPage) * CInt(pPageSize)
        Try
            pcnGlobalSQLNative.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            dataSet.EnforceConstraints = False
            If GetAllRows Then
                If maxRecords > 0 Then
                    dataAdapter.Fill(dataSet, 0, maxRecords, "WS")
                Else
                    dataAdapter.Fill(dataSet, "WS")
                End If
                dataTable = dataSet.Tables("WS")
            Else
                dataAdapter.Fill(dataSet, fromRecord, pPageSize, "WS")
                dataTable = dataSet.Tables("WS")
            End If

            Return dataTable
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        Finally
            dataSet.Dispose()
            dataAdapter.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' SqlClient counterpart of gf_GetDataTable2. It has no blank-SQL check, so an empty query
    ''' reaches Fill, fails, is logged and returns Nothing. The connection string is reset from the
    ''' session, as in gf_GetDataTableSQLNative.
    ''' </summary>
    Public Function gf_GetDataTable2SQLNative(ByRef pcnGlobalSQLNative As SqlClient.SqlConnection, ByVal SQL As String, Optional ByVal pAddToDataset As Boolean = True) As DataTable

        Dim dataAdapter As SqlClient.SqlDataAdapter
        Dim dataSet As DataSet
        Dim dataTable As DataTable
        Dim Command As SqlClient.SqlCommand

        Command = New SqlClient.SqlCommand
        Command.CommandText = SQL
        Command.Connection = pcnGlobalSQLNative
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            Command.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        dataAdapter = New SqlClient.SqlDataAdapter(Command)
        dataSet = New DataSet
        dataTable = New DataTable

        Try
            pcnGlobalSQLNative.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            dataSet.EnforceConstraints = False
            If pAddToDataset Then
                dataAdapter.Fill(dataSet, "WS")
                dataTable = dataSet.Tables("WS")
            Else
                dataAdapter.Fill(dataTable)
            End If
            Return dataTable
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return Nothing
        Finally
            dataSet.Dispose()
            dataAdapter.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Returns an open reader over a new connection built from Session("gs_ConnectString") rather
    ''' than pCN. CommandBehavior.CloseConnection ties the connection's lifetime to the reader, so
    ''' the caller must close the reader. Errors are not logged here: a failed ExecuteReader closes
    ''' the connection and is rethrown to the caller. Blank SQL returns Nothing.
    ''' </summary>
    Public Function gf_ExecuteReader(ByVal sSQL As String, ByVal pCN As OleDbConnection) As IDataReader
        'This function should not be used in finding aggregrate function
        'like max(user_id),min(cost)... use gf_ExecuteQueryScalar
        'will throw an error "no such field name" since cursor not open.
        Dim plComm As OleDbCommand
        Dim pcnGlobal As OleDbConnection
        Dim aReader As IDataReader
        If sSQL.Trim = "" Then
            Exit Function
        End If
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return (gf_ExecuteReaderSQLNative(sSQL, HttpContext.Current.Session("cnGlobalSQLNative")))
        Else
            pcnGlobal = New OleDbConnection
            pcnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectString")
            ' Open runs before the Try, so an Open failure propagates directly to the caller.
            pcnGlobal.Open()
            plComm = New OleDbCommand
            plComm.CommandText = sSQL
            plComm.Connection = pcnGlobal
            If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                plComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
            End If
            Try
                aReader = plComm.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                pcnGlobal.Close()
                Throw
            End Try
        End If
        Return aReader
    End Function

    ''' <summary>
    ''' Same contract as gf_ExecuteReader, over a new SqlConnection from
    ''' Session("gs_ConnectStringSQLNative") rather than pCN. Closing the reader releases the
    ''' connection, and open or execute failures reach the caller.
    ''' </summary>
    Public Function gf_ExecuteReaderSQLNative(ByVal pSQL As String, ByVal pCN As SqlClient.SqlConnection) As IDataReader
        'This function should not be used in finding aggregrate function
        'like max(user_id),min(cost)... use gf_ExecuteQueryScalar
        'will throw an error "no such field name" since cursor not open.
        Dim plComm As SqlClient.SqlCommand
        Dim aReader As IDataReader
        If pSQL.Trim = "" Then
            Exit Function
        End If
        Dim pcnGlobal As New SqlClient.SqlConnection
        pcnGlobal.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
        pcnGlobal.Open()
        plComm = New SqlClient.SqlCommand
        plComm.CommandText = pSQL
        plComm.Connection = pcnGlobal
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            plComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
        End If
        Try
            aReader = plComm.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            pcnGlobal.Close()
            Throw
        End Try
        Return aReader
    End Function

    ''' <summary>
    ''' Returns 1 when any argument is blank, the field type is neither "GUID" nor "Integer" or the
    ''' delete fails, and 0 otherwise, even when the delete matches no row. ls_DataProvider is only
    ''' checked for blankness. The provider actually used comes from the session.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_FieldValue As String, ByVal ls_FieldType As String, _
               ByVal ls_FieldName As String, ByVal ls_TableName As String, _
               ByVal ls_DataProvider As String, _
               ByRef pCN As OleDbConnection) As Short
        Dim ls_SQLString As String
        '**********************************************************
        'Description:  To remove record from table
        'Parameter:   
        '             pfs_FieldValue - record value to be removed
        '             pfs_FieldName - the field name to be search
        '             pfs_TableName - table that consists the record
        '             pfs_DataProvider - Jet or SQL
        'Returns:     0, if no error occurred
        '**********************************************************

        'Make sure that parameters not empty
        If ls_FieldValue = "" Or _
            ls_FieldType = "" Or _
            ls_FieldName = "" Or _
            ls_TableName = "" Or _
            ls_DataProvider = "" Then

            gf_DeleteRecord = 1
            Exit Function

        End If


        'Delete from multi tables in one function
        ' Only "GUID" and "Integer" go through the keyed, parameterised delete, and the match is
        ' case-sensitive. Any other type deletes nothing.
        Select Case ls_FieldType
            Case "GUID", "Integer"
                ' gf_ExecuteDeleteByKey returns -1 only after it caught an error. A count of 0,
                ' meaning no matching row, still counts as success here.
                If gf_ExecuteDeleteByKey(pCN, ls_TableName, ls_FieldName, ls_FieldValue, ls_FieldType) < 0 Then
                    gf_DeleteRecord = 1
                    Exit Function
                End If
            Case Else
                gf_DeleteRecord = 1
                Exit Function
        End Select
        gf_DeleteRecord = 0

    End Function

    ''' <summary>
    ''' In this text-keyed overload the value is bound as a string parameter with no type check, and
    ''' ls_DataProvider is not examined, not even for blankness. It returns 1 when the value, field
    ''' or table is blank or the delete fails, and 0 otherwise, including when no row matched.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_FieldValue As String, _
               ByVal ls_FieldName As String, ByVal ls_TableName As String, _
               ByVal ls_DataProvider As String, _
               ByRef pCN As OleDbConnection) As Short
        Dim ls_SQLString As String
        '**********************************************************
        'Description:  To remove record from table
        'Parameter:   
        '             pfs_FieldValue - record value to be removed
        '             pfs_FieldName - the field name to be search
        '             pfs_TableName - table that consists the record
        '             pfs_DataProvider - Jet or SQL
        'Returns:     0, if no error occurred
        '**********************************************************

        'Make sure that parameters not empty
        If ls_FieldValue = "" Or _
            ls_FieldName = "" Or _
            ls_TableName = "" Then

            gf_DeleteRecord = 1
            Exit Function

        End If

        'Delete from multi tables in one function

        If gf_ExecuteDeleteByKey(pCN, ls_TableName, ls_FieldName, ls_FieldValue, "Text") < 0 Then
            gf_DeleteRecord = 1
            Exit Function
        End If
        gf_DeleteRecord = 0

    End Function

    ''' <summary>
    ''' Bracket-quotes a possibly dotted name part by part. Each part is trimmed, loses one
    ''' enclosing pair of brackets with "]]" undoubled, and is rewrapped with every "]" doubled. So
    ''' "dbo.Orders" and "[dbo].[Orders]" both give "[dbo].[Orders]", and "My]Tab" gives
    ''' "[My]]Tab]". Dots are split even inside brackets: "[a.b]" becomes "[[a].[b]]]". An empty
    ''' name gives "[]".
    ''' </summary>
    Private Function gf_QuoteIdentifier(ByVal ls_Name As String) As String
        Dim ls_Parts() As String = ls_Name.Trim.Split("."c)
        For i As Integer = 0 To ls_Parts.Length - 1
            Dim ls_Part As String = ls_Parts(i).Trim
            If ls_Part.Length >= 2 AndAlso ls_Part.StartsWith("[") AndAlso ls_Part.EndsWith("]") Then
                ls_Part = ls_Part.Substring(1, ls_Part.Length - 2).Replace("]]", "]")
            End If
            ls_Parts(i) = "[" & ls_Part.Replace("]", "]]") & "]"
        Next
        Return String.Join(".", ls_Parts)
    End Function

    ''' <summary>
    ''' Deletes the rows whose column equals one value and returns ExecuteNonQuery's count, or -1
    ''' after a logged error. Table and column are quoted by gf_QuoteIdentifier. Only the value
    ''' travels as a parameter, typed by ls_ValueKind: "GUID", "Integer", or anything else as text.
    ''' </summary>
    Private Function gf_ExecuteDeleteByKey(ByVal pCN As OleDbConnection, ByVal ls_TableName As String, _
        ByVal ls_FieldName As String, ByVal ls_FieldValue As String, ByVal ls_ValueKind As String) As Integer
        ' -1 is kept when any step throws, including value parsing before the command runs.
        Dim ln_Result As Integer = -1
        ' The placeholder is appended per provider. In SQL mode, table "dbo.Items" and field
        ' "ItemID" give "DELETE FROM [dbo].[Items] WHERE [ItemID] = @FieldValue;".
        Dim ls_SQLString As String = "DELETE FROM " & gf_QuoteIdentifier(ls_TableName) & " WHERE " & gf_QuoteIdentifier(ls_FieldName) & " = "
        Try
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                ' In SQL mode a dedicated SqlConnection from the session string is opened and
                ' disposed by Using, and pCN is not touched.
                Using pcnGlobal As New SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                    Using plComm As New SqlClient.SqlCommand(ls_SQLString & "@FieldValue;", pcnGlobal)
                        Select Case ls_ValueKind
                            Case "GUID"
                                ' A GUID is sent as NVarChar with braces added, so x becomes {x}.
                                ' A value that already has braces gets a second pair.
                                plComm.Parameters.Add("@FieldValue", SqlDbType.NVarChar).Value = "{" & ls_FieldValue & "}"
                            Case "Integer"
                                ' Integers are parsed as Long with the invariant culture, allowing
                                ' surrounding spaces and a sign. " -42 " becomes -42, while "4.0"
                                ' or "1,000" throws FormatException, which is logged and yields
                                ' -1.
                                plComm.Parameters.Add("@FieldValue", SqlDbType.BigInt).Value = Long.Parse(ls_FieldValue.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
                            Case Else
                                plComm.Parameters.Add("@FieldValue", SqlDbType.NVarChar).Value = ls_FieldValue
                        End Select
                        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                            plComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                        End If
                        ' The connection opens only after the parameter and timeout are set, so a
                        ' parse failure never opens it.
                        pcnGlobal.Open()
                        ln_Result = plComm.ExecuteNonQuery()
                    End Using
                End Using
            Else
                ' The OleDb path uses pCN, opening it if closed and leaving it open, or falls back
                ' to the session connection through gp_cnGlobal.
                If pCN Is Nothing = False Then
                    If pCN.State = ConnectionState.Closed Then
                        pCN.Open()
                    End If
                Else
                    gp_cnGlobal()
                    pCN = HttpContext.Current.Session("cnGlobal")
                End If
                ' OleDb binds parameters by position, so the "?" placeholder takes the single
                ' parameter and its "@FieldValue" name plays no part.
                Using plComm As New OleDbCommand(ls_SQLString & "?;", pCN)
                    Select Case ls_ValueKind
                        Case "GUID"
                            ' Here the GUID is parsed by New Guid, which accepts it with or
                            ' without braces and throws on malformed text. The Integer branch
                            ' parses Int32, so a value above 2147483647 fails here even though the
                            ' SQL branch would take it.
                            plComm.Parameters.Add("@FieldValue", OleDbType.Guid).Value = New Guid(ls_FieldValue.Trim)
                        Case "Integer"
                            plComm.Parameters.Add("@FieldValue", OleDbType.Integer).Value = Integer.Parse(ls_FieldValue.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture)
                        Case Else
                            plComm.Parameters.Add("@FieldValue", OleDbType.VarWChar).Value = ls_FieldValue
                    End Select
                    If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
                        plComm.CommandTimeout = HttpContext.Current.Session("BQCommandTimeOut")
                    End If
                    ln_Result = plComm.ExecuteNonQuery()
                End Using
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
        Return ln_Result
    End Function

    ''' <summary>
    ''' Runs a scalar query on the caller's SqlConnection, opening it if closed. It returns the
    ''' value as text, or String.Empty for blank SQL, NULL, no rows, a Nothing connection or a
    ''' handled error. With pCloseCon True the connection is closed afterwards, and False leaves it
    ''' open for further calls. Setting pCN to Nothing clears only this method's copy of the
    ''' reference.
    ''' </summary>
    Public Function gf_ExecuteQueryScalarNativeCore(ByVal pString As String, ByVal pCN As SqlClient.SqlConnection, _
    Optional ByVal pCloseCon As Boolean = True) As String
        'Purpose : need to find issue with bug in gf_ExecuteQueryScalarSQLNative
        Dim pComm As SqlClient.SqlCommand
        If pString.Trim = String.Empty Then
            Return String.Empty
        End If
        Try
            If pCN Is Nothing = False Then
                If pCN.State = ConnectionState.Closed Then
                    pCN.Open()
                End If
                Dim pResult As Object
                pComm = New SqlClient.SqlCommand(pString, pCN)
                Try
                    pResult = pComm.ExecuteScalar
                    If IsDBNull(pResult) Or pResult Is Nothing Then
                        pResult = ""
                    End If
                    pComm = Nothing
                    If pCloseCon = True Then
                        pCN.Close()
                        pCN = Nothing
                    End If
                    Return pResult.ToString
                Catch ex As Exception
                    ' The logged text carries the SQL and the connection's current
                    ' ConnectionString.
                    gp_ExceptionHandler(ex, , pString & vbNewLine & pCN.ConnectionString)
                    If pCloseCon = True Then
                        pCN.Close()
                    End If
                    Return String.Empty
                End Try
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            ' This outer Catch is reached when, for example, Open throws. No Return follows it, so
            ' the function then yields Nothing, the default for a String function, rather than
            ' String.Empty.
            gp_ExceptionHandler(ex, , pString)
        End Try
    End Function

    ''' <summary>
    ''' Runs a non-query on the caller's SqlConnection, opening it if closed, and returns the
    ''' affected count or -1. Blank SQL and a Nothing connection are both logged as errors. With
    ''' pCloseConnection True, Finally closes the connection whatever the outcome. Clearing
    ''' pcnGlobal there affects only the local copy.
    ''' </summary>
    Public Function gf_ExecuteQueryNativeCore(ByVal pcnGlobal As SqlClient.SqlConnection, _
    ByVal pString As String, Optional ByVal pCloseConnection As Boolean = True) As Integer
        'Purpose : need to find issue with bug in gf_ExecuteQuerySQLNative
        Dim ln_Result As Integer = -1
        If pString.Trim = "" Then
            gp_ExceptionHandler(New Exception("gf_ExecuteQueryNativeCore - No SQL Query Value in pString"), , pString)
            Return ln_Result
        End If
        Try
            If pcnGlobal IsNot Nothing Then
                If pcnGlobal.State = ConnectionState.Closed Then
                    pcnGlobal.Open()
                End If
                Dim plComm As New SqlClient.SqlCommand(pString, pcnGlobal)
                Try
                    ln_Result = plComm.ExecuteNonQuery
                Catch ex As Exception
                    gp_ExceptionHandler(ex, , pString & vbNewLine & pcnGlobal.ConnectionString)
                Finally
                    plComm = Nothing
                    If pCloseConnection = True Then
                        If pcnGlobal IsNot Nothing Then
                            pcnGlobal.Close()
                            pcnGlobal = Nothing
                        End If
                    End If
                End Try
            Else
                gp_ExceptionHandler(New Exception("gf_ExecuteQueryNativeCore - No Connection Object"), , pString)
            End If
        Catch ex As Exception
            ' Reached mainly when Open throws, and the log adds the SQL and the connection string.
            gp_ExceptionHandler(ex, , pString & vbNewLine & pcnGlobal.ConnectionString)
        End Try
        Return ln_Result
    End Function

    ''' <summary>
    ''' Runs the query on a new host connection from gp_cnGlobalHost instead of the one passed in,
    ''' and gf_ExecuteQueryScalarNativeCore opens and then closes that connection. When
    ''' gp_cnGlobalHost returns Nothing the core returns String.Empty. CStr also turns a Nothing
    ''' result into an empty string, so the caller always receives a String.
    ''' </summary>
    Public Function gf_ExecuteQueryScalarNative(ByVal pString As String, ByVal pCN As SqlClient.SqlConnection, Optional ByVal ConnectionDBType As String = "HOSTDB") As String
        'Purpose : need to find issue with bug in gf_ExecuteQueryScalarSQLNative

        Dim pValue As Object = String.Empty
        If pString.Trim = "" Then
            Return CStr(pValue)
        End If
        Try
            pValue = gf_ExecuteQueryScalarNativeCore(pString, gp_cnGlobalHost(True), True)
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
        Return CStr(pValue)
    End Function


    ''' <summary>
    ''' Loads paged or full rows like gf_GetDataTable, but on the caller's SqlConnection, with no
    ''' provider check, no retry and no connection-string reset. After a non-blank query, Finally
    ''' closes that connection on every path and disposes the DataTable, DataSet and adapter.
    ''' </summary>
    Public Function gf_GetDataTableNativeCore(ByVal pcnGlobal As SqlClient.SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Short, _
            ByVal pPageSize As Short, _
            ByVal maxRecords As Integer, _
            Optional ByVal GetAllRows As Boolean = False, _
            Optional ByVal ConnectionDBType As String = "HOSTDB") As DataTable

        '*******************************************************************************************************
        '  Function      : gf_GetDataTableNativeCore
        '  Description   : This function will retrieve the pages requested from the supplied SQL. For this to work
        '                correctly, MAINTAIN THE PRIMARY KEY FIRST IN ORDER for sorting.
        '                If get all rows is specified, then return everythign from the query.
        '                maxRecords=0 will determine whether to return all records. Otherwise it will limit to 
        '                what's in maxRecords
        '*******************************************************************************************************
        Dim dataAdapter As SqlClient.SqlDataAdapter
        Dim dataSet As DataSet
        Dim dataTable As DataTable
        Dim fromRecord As Integer

        ' Blank SQL exits with Nothing and, unlike every other outcome, leaves the connection
        ' untouched.
        If SQL.Trim = "" Then
            Exit Function
        End If

        dataSet = New DataSet
        dataTable = New DataTable

        ' The product is computed as Integer, so a start row above 32767, for example page 400
        ' of 100, is allowed.
        fromRecord = CInt(pCurrentPage) * CInt(pPageSize)
        ' The adapter is built directly from the SQL text and connection, so no session timeout is
        ' applied here.
        dataAdapter = New SqlClient.SqlDataAdapter(SQL, pcnGlobal)
        Try
            dataSet.EnforceConstraints = False
            If GetAllRows Then
                If maxRecords > 0 Then
                    dataAdapter.Fill(dataSet, 0, maxRecords, "WS")
                Else
                    dataAdapter.Fill(dataSet, "WS")
                End If
                dataTable = dataSet.Tables("WS")
            Else
                dataAdapter.Fill(dataSet, fromRecord, pPageSize, "WS")
                dataTable = dataSet.Tables("WS")
            End If
            Return dataTable
        Catch ex As Exception
            gp_ExceptionHandler(ex, , SQL & vbNewLine & pcnGlobal.ConnectionString)
            Return Nothing
        Finally
            If dataTable IsNot Nothing Then dataTable.Dispose()
            If dataSet IsNot Nothing Then dataSet.Dispose()
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()
            pcnGlobal.Close()
            pcnGlobal = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The host SqlConnection is returned unopened, and the caller opens it. Persist Security
    ''' Info=False drops the Password from its ConnectionString after it is opened. A missing
    ''' web.config key makes ToString throw. That is logged with the password masked, and Nothing is
    ''' returned.
    ''' </summary>
    Public Function gp_cnGlobalHost(Optional ByVal Flag As Boolean = True) As SqlClient.SqlConnection
        Dim pcnGlobal As SqlClient.SqlConnection = Nothing
        Try
            ' Web.config is read only when the session holds no host string. Once one is stored,
            ' later calls rebuild it from the cached server, catalog, user and password without
            ' reading the configuration again.
            If HttpContext.Current.Session("gs_HostConnectString") Is Nothing AndAlso HttpContext.Current.Session("gs_HostConnectString") & "" = "" Then
                HttpContext.Current.Session("gs_HostServerName") = System.Web.Configuration.WebConfigurationManager.AppSettings.Item("HostServerName").ToString()
                HttpContext.Current.Session("gs_HostInitialCatalog") = System.Web.Configuration.WebConfigurationManager.AppSettings.Item("HostInitialCatalog").ToString()
                HttpContext.Current.Session("gs_HostsaUID") = System.Web.Configuration.WebConfigurationManager.AppSettings.Item("HostsaUID").ToString()
                HttpContext.Current.Session("gs_HostsaPWD") = System.Web.Configuration.WebConfigurationManager.AppSettings.Item("HostsaPWD").ToString()
            End If
            ' The string is rebuilt on every call, and each call returns a new SqlConnection, so
            ' each caller holds its own connection and must close it.
            HttpContext.Current.Session("gs_HostConnectString") = "Persist Security Info=False;Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";Password=" & HttpContext.Current.Session("gs_HostsaPWD")

            pcnGlobal = New SqlClient.SqlConnection(HttpContext.Current.Session("gs_HostConnectString"))
        Catch ex As Exception
            Dim ls_LogInfo As String = HttpContext.Current.Session("gs_HostConnectString")
            If ls_LogInfo <> "" AndAlso HttpContext.Current.Session("gs_HostsaPWD") & "" <> "" Then
                ls_LogInfo = ls_LogInfo.Replace(HttpContext.Current.Session("gs_HostsaPWD").ToString, "*****")
            End If
            gp_ExceptionHandler(ex, , ls_LogInfo)
        End Try
        Return pcnGlobal
    End Function

End Module
