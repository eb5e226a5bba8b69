Imports System.Data
Imports System.Reflection
Imports System.Reflection.Assembly
Imports System.Diagnostics
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Data.SqlClient
Imports CrystalDecisions.Web
''' <summary>
''' Keeps per-user host connection details, session setup, session-timeout recovery and timeout
''' messages in the ASP.NET Session, ViewState and module-level strings, so every page reaches them
''' through HttpContext.Current.
''' </summary>
Module mdlGProcOnline

    ''' <summary>
    ''' Flag True builds the host connection strings from web.config and makes sure
    ''' Session("cnGlobalHost") holds a SqlConnection for them. Flag False closes that connection if
    ''' it is open. A connection made here is stored but not opened.
    ''' </summary>
    Public Sub gp_cnGlobalHost(Optional Flag As Boolean = True)

        If Flag = True Then
            ' Calling ToString on a missing appSettings key throws NullReferenceException, and
            ' nothing here catches it, so all four keys must exist in web.config.
            HttpContext.Current.Session("gs_HostServerName") = WebConfigurationManager.AppSettings("HostServerName").ToString
            HttpContext.Current.Session("gs_HostInitialCatalog") = WebConfigurationManager.AppSettings("HostInitialCatalog").ToString
            HttpContext.Current.Session("gs_HostsaUID") = WebConfigurationManager.AppSettings("HostsaUID").ToString
            HttpContext.Current.Session("gs_HostsaPWD") = WebConfigurationManager.AppSettings("HostsaPWD").ToString


            ' The full string, with the password, is the one given to SqlConnection. The copy
            ' without the password is only shown in error text and compared against the stored
            ' connection below.
            HttpContext.Current.Session("gs_HostConnectString") = "Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & ";" _
                & "User ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";" _
                & "Password=" & HttpContext.Current.Session("gs_HostsaPWD")
            HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_HostServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_HostInitialCatalog") & ";" _
                & "User ID=" & HttpContext.Current.Session("gs_HostsaUID") & ";"

            ' A session with no connection yet gets a new SqlConnection built from the full
            ' string, e.g. "Data Source=srv;Initial Catalog=db;User ID=u;Password=p".
            If HttpContext.Current.Session("cnGlobalHost") Is Nothing Then
                Dim serverConnection = New SqlConnection(HttpContext.Current.Session("gs_HostConnectString"))
                Try
                    HttpContext.Current.Session("cnGlobalHost") = serverConnection
                Catch ex As Exception
                    ' The error page shows the connection string without the password, plus the
                    ' exception message, stack trace and source. Response.End then stops the page,
                    ' so no later code in the request runs.
                    Dim sError As String
                    sError = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    sError += "Database Connection String : " & HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") & "<BR>"
                    sError &= "Error Message:-  " & ex.Message & "<BR>"
                    sError &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    sError &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                    Dim sSuggestion As String = "Please contact BillQuick online administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sError, sSuggestion, ""))
                    HttpContext.Current.Response.End()

                End Try
            Else
                ' SqlConnection reports its ConnectionString without the password once it has been
                ' opened, unless Persist Security Info is set. A match here therefore means the
                ' stored connection already points at the configured server, catalog and user, and
                ' it is kept.
                If CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).ConnectionString = HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") Then

                    If CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).State = ConnectionState.Closed Then

                    End If
                Else

                    ' Any other stored connection string means the session holds a connection for
                    ' different settings, so it is replaced by a new connection for the current
                    ' web.config values.
                    Dim serverConnection = New SqlConnection(HttpContext.Current.Session("gs_HostConnectString"))
                    Try
                        HttpContext.Current.Session("cnGlobalHost") = serverConnection
                    Catch ex As Exception
                        Dim sError As String
                        sError = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        sError += "Database Connection String : " & HttpContext.Current.Session("gs_HostConnectStringWithoutPassword") & "<BR>"
                        sError &= "Error Message:-  " & ex.Message & "<BR>"

                        sError &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        sError &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        Dim sSuggestion As String = "Please contact BillQuick online administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sError, sSuggestion, ""))
                        HttpContext.Current.Response.End()

                    End Try

                End If
            End If
        Else
            ' Nothing is closed when no connection was ever stored. A connection that is already
            ' closed is also left alone.
            If HttpContext.Current.Session("cnGlobalHost") IsNot Nothing Then


                If CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobalHost"), SqlConnection).Close()
                End If
            End If

        End If

    End Sub
    'Procedure to Launch Main 
    Public Sub gp_LaunchMainPageForHost()
        ' Globalization is set up here before anything else in the method, and again at the end
        ' through gp_LoadInitialApplicationSetting.
        gp_InitializeGlobilization()    'Globalization settings
        Dim appVersionInfo As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        appVersionInfo = "Version: " & appVersionInfo

        HttpContext.Current.Session("ls_Version") = appVersionInfo

        HttpContext.Current.Session("BQAppMode") = "Exists"
        ' An empty value from ff_GetSettings falls back to 29 records.
        HttpContext.Current.Session("NOOFAJAXRECORDS") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath"))
        If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
            HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
        End If

        HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress()

        Dim sSql As String = ""
        Dim sEmployeeID As String
        sEmployeeID = ""
        sSql = "SELECT EmployeeID FROM Employee "
        ' Single quotes in adID are doubled so the value stays inside the SQL literal, e.g. O'Neil
        ' becomes O''Neil. The query runs on Session("cnGlobal"), not on the host connection.
        sSql = sSql + " WHERE OnlineActID='" & Replace(CStr(HttpContext.Current.Session("adID")), "'", "''") & "';"


        sEmployeeID = gf_ExecuteQueryScalar(sSql, HttpContext.Current.Session("cnGlobal"))

        ' A matching employee becomes the upper-cased user ID. Without a match, only an owner
        ' (IsOwner "-1") or the evaluation sample view becomes SUPERVISOR. Any other user gets a
        ' message, and Response.End stops the request.
        If sEmployeeID <> "" Then
            HttpContext.Current.Session("gs_UserID") = sEmployeeID.ToUpper
        Else
            If HttpContext.Current.Session("IsOwner") = "-1" Then
                HttpContext.Current.Session("gs_UserID") = "SUPERVISOR"
            ElseIf HttpContext.Current.Session("EvaluateBQOSampleDBView") = "True" Then ' it is evaluation sample db view 
                HttpContext.Current.Session("gs_UserID") = "SUPERVISOR"
            Else
                HttpContext.Current.Response.Write("It seems your login account has not been created on this data file. Please inform your admin.")
                HttpContext.Current.Response.End()
            End If
        End If

        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        HttpContext.Current.Session("gs_DataProvider") = "SQL" 'store data provider

        HttpContext.Current.Session("gb_SecurityOn") = False
        HttpContext.Current.Session("ProdCode") = "ONLINE"

        ' The paid-user count is set on TimeLockRegLic itself, not in the session.
        TimeLockRegLic.gvi_NumOfPaidUsers = 2000

        ' Security ends up on before the settings load, and gs_UserID has to be set by this point
        ' because gp_LoadInitialApplicationSetting reads it.
        HttpContext.Current.Session("gb_SecurityOn") = True
        gp_LoadInitialApplicationSetting()

    End Sub

    ''' <summary>
    ''' Reduces a report path to its bare file name without folder or extension, then strips spaces
    ''' and the characters ( ) - , &amp; + %. A null, empty or whitespace-only input returns "".
    ''' </summary>
    Public Function gf_CleanReportFilePathName(ByVal pReportFilePathName As String) As String
        Dim ls_ReportFileName As String = ""
        If Not String.IsNullOrEmpty(pReportFilePathName) Or Not String.IsNullOrWhiteSpace(pReportFilePathName) Then
            ' The extension is dropped only when the last dot comes after the last backslash, e.g.
            ' "C:\Reports\Time (Detail).rpt" gives "Time (Detail)" and then "TimeDetail".
            If pReportFilePathName.Contains("\") AndAlso pReportFilePathName.LastIndexOf(".") > pReportFilePathName.LastIndexOf("\") Then
                ls_ReportFileName = pReportFilePathName.Substring(pReportFilePathName.LastIndexOf("\") + 1, pReportFilePathName.LastIndexOf(".") - pReportFilePathName.LastIndexOf("\") - 1)
            ElseIf pReportFilePathName.Contains("\") AndAlso pReportFilePathName.Contains(".") Then
                ls_ReportFileName = pReportFilePathName.Substring(pReportFilePathName.LastIndexOf("\") + 1)
            Else
                ls_ReportFileName = pReportFilePathName
            End If

            ls_ReportFileName = Replace(ls_ReportFileName, " ", "")
            ls_ReportFileName = Replace(ls_ReportFileName, "(", "")
            ls_ReportFileName = Replace(ls_ReportFileName, ")", "")
            ls_ReportFileName = Replace(ls_ReportFileName, "-", "")
            ls_ReportFileName = Replace(ls_ReportFileName, ",", "")
            ls_ReportFileName = Replace(ls_ReportFileName, "-", "")
            ls_ReportFileName = Replace(ls_ReportFileName, "&", "")
            ls_ReportFileName = Replace(ls_ReportFileName, "+", "")
            ls_ReportFileName = Replace(ls_ReportFileName, "%", "")
        Else
            ls_ReportFileName = ""
        End If
        Return ls_ReportFileName
    End Function

    ''' <summary>
    ''' ViewState serves as a backup copy of the session. While the session is alive, empty
    ''' ViewState entries are filled from it. Once gs_UserID is empty, the session is rebuilt from
    ''' ViewState and SessionExpired is set to "True".
    ''' </summary>
    Public Sub gp_HandleSessionTimeout(ByVal ViewState As System.Web.UI.StateBag)
        HttpContext.Current.Session("SessionExpired") = "False"

        ' In VB string comparison, Nothing equals "", so a lost session, which returns Nothing for
        ' gs_UserID, takes this branch.
        If HttpContext.Current.Session("gs_UserID") = "" Then
            HttpContext.Current.Session("SessionExpired") = "True"
            HttpContext.Current.Session("gs_DataProvider") = ViewState("DataProvider")
            HttpContext.Current.Session("gs_UserID") = ViewState("UserID")
            HttpContext.Current.Session("gs_UserPassword") = ViewState("UserPwd")
            HttpContext.Current.Session("gs_ConnectString") = ViewState("ConnectString")
            HttpContext.Current.Session("gs_ConnectStringSQLNative") = ViewState("ConnectStringSQLNative")
            HttpContext.Current.Session("HelpFileLink") = ViewState("HelpFileLink")
            HttpContext.Current.Session("gs_MyProductName") = ViewState("MyProductName")
            HttpContext.Current.Session("ReportsPath") = ViewState("ReportsPath")
            HttpContext.Current.Session("gs_currentCulture") = ViewState("currentCulture")
            HttpContext.Current.Session("gb_SecurityOn") = ViewState("isSecurityOn")
            HttpContext.Current.Session("LinkedFilePath") = ViewState("LinkedFilePath")
            HttpContext.Current.Session("gs_ReportExportsPath") = ViewState("ReportExportsPath")
            HttpContext.Current.Session("gs_ServerName") = ViewState("ServerName")
            HttpContext.Current.Session("gs_InitialCatalog") = ViewState("InitialCatalog")
            HttpContext.Current.Session("gs_saUID") = ViewState("saUID")
            HttpContext.Current.Session("gs_saPWD") = ViewState("saPWD")
            HttpContext.Current.Session("UseWinAuth") = ViewState("UseWinAuth")
            ' Host mode restores the account and licence keys and reloads all settings, which
            ' needs gs_UserID to be restored first. Other modes hand the stored user ID and
            ' password to gf_ValidateViewState.
            If ViewState("Mode") = "HOST" Then
                HttpContext.Current.Session("gs_UserID") = ViewState("UserID")
                HttpContext.Current.Session("gs_UserPassword") = ViewState("UserPwd")
                HttpContext.Current.Session("Mode") = ViewState("Mode")
                HttpContext.Current.Session("actID") = ViewState("actID")
                HttpContext.Current.Session("adID") = ViewState("adID")
                HttpContext.Current.Session("LicKey") = ViewState("LicKey")
                HttpContext.Current.Session("DBID") = ViewState("DBID")
                HttpContext.Current.Session("SID") = ViewState("SID")
                HttpContext.Current.Session("NumOfLicUser") = ViewState("NumOfLicUser")
                gp_LoadInitialApplicationSetting()
                HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
            Else
                gf_ValidateViewState(ViewState("UserID"), ViewState("UserPwd"))
            End If
        Else
            ' Each key is written only when its ViewState entry is missing or empty, so values
            ' saved on an earlier request are not overwritten.
            If ViewState("ConnectString") = "" Then _
                ViewState.Add("ConnectString", HttpContext.Current.Session("gs_ConnectString"))

            If ViewState("ConnectStringSQLNative") = "" Then _
                ViewState.Add("ConnectStringSQLNative", HttpContext.Current.Session("gs_ConnectStringSQLNative"))
            If ViewState("DataProvider") = "" Then _
                ViewState.Add("DataProvider", HttpContext.Current.Session("gs_DataProvider"))
            If ViewState("HelpFileLink") = "" Then _
                ViewState.Add("HelpFileLink", HttpContext.Current.Session("HelpFileLink"))
            If ViewState("MyProductName") = "" Then _
                ViewState.Add("MyProductName", HttpContext.Current.Session("gs_MyProductName"))
            If ViewState("ReportsPath") = "" Then _
                ViewState.Add("ReportsPath", HttpContext.Current.Session("ReportsPath"))
            If ViewState("currentCulture") = "" Then _
                ViewState.Add("currentCulture", HttpContext.Current.Session("gs_currentCulture"))
            ' Appending "" turns a Boolean or Nothing into a string first. Comparing a Boolean
            ' object directly with "" would try to convert "" to Boolean. NumOfLicUser below uses
            ' the same form.
            If ViewState("isSecurityOn") & "" = "" Then _
                  ViewState.Add("isSecurityOn", HttpContext.Current.Session("gb_SecurityOn"))
            If ViewState("LinkedFilePath") = "" Then _
                  ViewState.Add("LinkedFilePath", HttpContext.Current.Session("LinkedFilePath"))
            If ViewState("ReportExportsPath") = "" Then _
                ViewState.Add("ReportExportsPath", HttpContext.Current.Session("gs_ReportExportsPath"))
            If ViewState("ServerName") = "" Then _
                ViewState.Add("ServerName", HttpContext.Current.Session("gs_ServerName"))
            If ViewState("InitialCatalog") = "" Then _
                ViewState.Add("InitialCatalog", HttpContext.Current.Session("gs_InitialCatalog"))
            If ViewState("saUID") = "" Then _
                ViewState.Add("saUID", HttpContext.Current.Session("gs_saUID"))
            If ViewState("saPWD") = "" Then _
                ViewState.Add("saPWD", HttpContext.Current.Session("gs_saPWD"))

            ' UseWinAuth is the one key copied on every request, even when ViewState already has
            ' it.
            ViewState.Add("UseWinAuth", HttpContext.Current.Session("UseWinAuth"))

            If ViewState("UserID") = "" Then _
                ViewState.Add("UserID", HttpContext.Current.Session("gs_UserID"))
            If ViewState("UserPwd") = "" Then _
                ViewState.Add("UserPwd", HttpContext.Current.Session("gs_UserPassword"))
            If ViewState("Mode") = "" Then _
                ViewState.Add("Mode", HttpContext.Current.Session("Mode"))
            ' The account and licence keys are saved only in host mode, matching the host-only
            ' restore above.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If ViewState("actID") = "" Then _
                    ViewState.Add("actID", HttpContext.Current.Session("actID"))
                If ViewState("adID") = "" Then _
                    ViewState.Add("adID", HttpContext.Current.Session("adID"))
                If ViewState("LicKey") = "" Then _
                    ViewState.Add("LicKey", HttpContext.Current.Session("LicKey"))
                If ViewState("DBID") = "" Then _
                    ViewState.Add("DBID", HttpContext.Current.Session("DBID"))
                If ViewState("SID") = "" Then _
                    ViewState.Add("SID", HttpContext.Current.Session("SID"))
                If ViewState("NumOfLicUser") & "" = "" Then _
                        ViewState.Add("NumOfLicUser", HttpContext.Current.Session("NumOfLicUser"))
            End If

        End If
    End Sub

    ''' <summary>
    ''' The HostMode appSetting chooses the message builder. A missing key means web-suite mode, and
    ''' a value CBool cannot convert throws.
    ''' </summary>
    Public Sub gp_DisplaySessionTimeOutMessage(Optional ByVal pCustomRedirectURL As String = "")
        If (System.Configuration.ConfigurationManager.AppSettings("HostMode") IsNot Nothing AndAlso CBool(System.Configuration.ConfigurationManager.AppSettings("HostMode"))) Then
            gp_Build_HostMode_SessionExpireMessage(pCustomRedirectURL)
        Else
            gp_Build_WebSuite_SessionExpireMessage(pCustomRedirectURL)
        End If
    End Sub

    ''' <summary>
    ''' Fills gs_SessionExpireMessage for pages one folder below the root (image path "../") and
    ''' gs_SessionExpireMessageRoot for pages at the root. Both link to the host login page through
    ''' parent.parent.
    ''' </summary>
    Private Sub gp_Build_HostMode_SessionExpireMessage(Optional ByVal pCustomRedirectURL As String = "")

        Dim lsHostAppURL As String = ""
        Dim lsWebIISAppURL As String = ""

        If pCustomRedirectURL = "" Then
            Try
                ' A missing HostAppURL key makes ToString throw, which switches to the relative
                ' fallback "../../defaulthost.aspx".
                lsHostAppURL = WebConfigurationManager.AppSettings("HostAppURL").ToString
            Catch ex As Exception
                lsHostAppURL = "../../defaulthost.aspx"
            End Try
            lsWebIISAppURL = "defaulthost.aspx"
        Else
            ' The whole custom URL is lower-cased before default.aspx is swapped for
            ' defaulthost.aspx, e.g. "/App/Default.aspx" becomes "/app/defaulthost.aspx".
            lsHostAppURL = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
            lsWebIISAppURL = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
        End If

        gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.parent.window.location.href=""" + lsHostAppURL.ToString + """'>here.</a></center></div>"
        gs_SessionExpireMessageRoot = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.parent.window.location.href=""" + lsWebIISAppURL + """'>here.</a></center></div>"

    End Sub

    ''' <summary>
    ''' Builds the same two messages as the host version, but the link sets parent.location instead
    ''' of parent.parent.location, and the URL is used without rewriting.
    ''' </summary>
    Private Sub gp_Build_WebSuite_SessionExpireMessage(Optional ByVal pCustomRedirectLocation As String = "")
        Dim lsHostAppURL As String = ""
        Dim lsWebIISAppURL As String = ""

        If pCustomRedirectLocation = "" Then 'Redirect URL
            Try
                ' If WSURL2 is missing, the exception is swallowed and both URLs stay "".
                lsHostAppURL = WebConfigurationManager.AppSettings("WSURL2").ToString
            Catch ex As Exception

            End Try
            lsWebIISAppURL = lsHostAppURL
        Else
            lsHostAppURL = pCustomRedirectLocation
            lsWebIISAppURL = pCustomRedirectLocation
        End If

        gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.location.href=""" + lsHostAppURL.ToString + """'>here.</a></center></div>"
        gs_SessionExpireMessageRoot = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.location.href=""" + lsWebIISAppURL + """'>here.</a></center></div>"

    End Sub

    ''' <summary>
    ''' Loads company info and security session variables, turns security on, loads the user's
    ''' rights, then formats, defaults, settings, labels, activities and culture, and finally
    ''' globalization. gs_UserID must already be in the session unless IsOwner is "-1".
    ''' </summary>
    Friend Sub gp_LoadInitialApplicationSetting()
        gf_GetCompanyInfo()

        gp_SetSecuritySessionVariables()

        If HttpContext.Current.Session("gb_SecurityOn") = False Then
            HttpContext.Current.Session("gb_SecurityOn") = True
        End If

        ' Owners always get SUPERVISOR rights, whatever their own user ID is.
        If HttpContext.Current.Session("IsOwner") = "-1" Then
            gp_GetMainSecurity("SUPERVISOR")
            gp_GetStandardReportsSecurity("SUPERVISOR")
            gp_getOtherUserSecurity("SUPERVISOR")
            gf_GetSystemSettingUserSecurity("SUPERVISOR")
        Else
            gp_GetMainSecurity(HttpContext.Current.Session("gs_UserID").ToString)
            gp_GetStandardReportsSecurity(HttpContext.Current.Session("gs_UserID").ToString)
            gp_getOtherUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
            gf_GetSystemSettingUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
        End If

        gp_SetDecFormat()
        gp_SetDefaultSession()
        gp_GetWebiSettings()
        gp_GetCustomLabels()
        gp_GetCustomActivities()
        gp_SetCultureSessions()

        gp_InitializeGlobilization()
    End Sub

    'Custom reports and invoices share the CustomInvoiceReportsPath folder when one is set
    Public Sub gp_SetCustomReportsInvoicesPath()
        ' The path comes from the APPSETTINGS section of the settings file at
        ' Session("gs_SettingPath").
        HttpContext.Current.Session("CustomInvoiceReportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", HttpContext.Current.Session("gs_SettingPath"))
        ' With no shared folder set, each kind of file keeps its own path. Appending "" turns a
        ' Nothing path into "".
        If HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
            HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("InvoicesPath") & ""
            HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("ReportsPath") & ""
        Else
            HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
            HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
        End If
    End Sub

    'Bit numbers of a module's security string (gf_GetSingleSecuritySetting). The Security page
    'captions Custom Reports as 01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New,
    'so adding and creating a report both fall on the Add New bit.
    Public Enum SecurityAction
        ''' <summary>
        ''' Add and Create share the value 3, so code may use either name and they compare equal.
        ''' </summary>
        Add = 3
        Create = 3
    End Enum

    'Bit numbers of the "Show cost related information on the Account/Performance tab" right in
    'each module's security string, as the Security page captions them (17., 14., 15. and 17.).
    Public Enum ProjectModuleItemID
        ''' <summary>
        ''' Each value is one less than its caption number, as with Add New (04.) being 3. Here 17.
        ''' gives 16.
        ''' </summary>
        Accounts = 16
    End Enum

    Public Enum EmployeeModuleItemID
        ''' <summary>
        ''' Caption 14. gives 13.
        ''' </summary>
        EmployeePerformance = 13
    End Enum

    Public Enum VendorModuleItemID
        ''' <summary>
        ''' Caption 15. gives 14.
        ''' </summary>
        Accounts = 14
    End Enum

    Public Enum ClientModuleItemID
        ''' <summary>
        ''' Caption 17. gives 16, the same bit position as Project Accounts.
        ''' </summary>
        ClientAccounts = 16
    End Enum

End Module
