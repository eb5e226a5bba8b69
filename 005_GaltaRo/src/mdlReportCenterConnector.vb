''' <summary>
''' Sets up a report-center web session from one encrypted query-string parameter and then redirects
''' to the page that was asked for. gp_ConnectToReportCenter first resets a fixed set of session
''' keys to defaults and picks host or standalone branding from the HostMode app setting. It then
''' decrypts ReportCenterConfigInfo, parses it as name/value pairs, checks the required entries and
''' copies them into session. A missing required entry writes a message and ends the response. The
''' connection string is split into server, catalog and credential keys, and an unopened
''' OleDbConnection is kept in session as cnGlobal before LoadApp chooses the redirect target.
''' </summary>
Friend Module mdlReportCenterConnector
    Public Sub gp_ConnectToReportCenter()
        ' The connection is created only after all session values are set, and it is never opened
        ' here; it is stored under cnGlobal with whatever gs_ConnectString holds by then.
        Dim objConn As OleDbConnection

        ' set session Variables
        System.Web.HttpContext.Current.Session("ID") = System.Web.HttpContext.Current.Session.SessionID
        System.Web.HttpContext.Current.Session("DisplayExceptions") = "-1"
        System.Web.HttpContext.Current.Session("HelpFileLink") = "WebiHelp/billquickonline.htm"
        System.Web.HttpContext.Current.Session("gs_MyProductName") = "Web Suite"

        System.Web.HttpContext.Current.Session("BQCommandTimeOut") = 30

        System.Web.HttpContext.Current.Session("IsSQL2000") = False
        System.Web.HttpContext.Current.Session("Mode") = ""
        System.Web.HttpContext.Current.Session("gs_DataProvider") = ""

        System.Web.HttpContext.Current.Session("gs_ConnectString") = ""
        System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNative") = ""

        System.Web.HttpContext.Current.Session("gs_UserID") = ""
        System.Web.HttpContext.Current.Session("gs_UserPassword") = ""

        System.Web.HttpContext.Current.Session("currentCulture") = ""
        System.Web.HttpContext.Current.Session("isSecurityOn") = ""


        Dim lc_Request As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
        Dim lc_Response As System.Web.HttpResponse = System.Web.HttpContext.Current.Response


        If Not (System.Configuration.ConfigurationManager.AppSettings("HostMode") Is Nothing) Then
            ' The app setting is a string that VB converts to Boolean here, so "True" selects host
            ' mode; when the key is absent, the outer Else gives standalone branding.
            If System.Configuration.ConfigurationManager.AppSettings("HostMode") Then
                System.Web.HttpContext.Current.Session("Mode") = "HOST"

                ' In host mode the product name comes from the MyProductName setting, while the
                ' help link stays the same as the default set above.
                System.Web.HttpContext.Current.Session("HelpFileLink") = "WebiHelp/billquickonline.htm"
                System.Web.HttpContext.Current.Session("gs_MyProductName") = System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString
            Else
                System.Web.HttpContext.Current.Session("Mode") = ""
                System.Web.HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
                System.Web.HttpContext.Current.Session("gs_MyProductName") = "Web Suite"
            End If
        Else
            System.Web.HttpContext.Current.Session("Mode") = ""
            System.Web.HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"

            System.Web.HttpContext.Current.Session("gs_MyProductName") = "Web Suite"
        End If


        ' Both the query string and its ReportCenterConfigInfo key must be present; otherwise the
        ' final Else writes a message and ends the response.
        If lc_Request.QueryString.Count > 0 AndAlso lc_Request.QueryString("ReportCenterConfigInfo") IsNot Nothing Then

            Dim ls_ReportCenterConfigInfo As String

            ' Decrypt query string information and parse it into a NameValueCollection
            ls_ReportCenterConfigInfo = lc_Request.QueryString("ReportCenterConfigInfo")
            'check if info is passed into request 
            If ls_ReportCenterConfigInfo Is Nothing Then
                lc_Response.Write("Report Center Application needs calling application - ReportCenterParams value is missing")
                lc_Response.End()
            End If

            'If we dont pass encrypted query string information do the comment the following if
            ls_ReportCenterConfigInfo = mdlEncryption.DoDecryptSafeMode(ls_ReportCenterConfigInfo)
            ' Response.End stops the request at once, so each failed check below ends processing
            ' and no later session value is written.
            If ls_ReportCenterConfigInfo = "" Then
                lc_Response.Write("Report Center Application needs calling application - ReportCenterParams decrypt value return empty string")
                lc_Response.End()
            End If

            Dim liQueryCol As System.Collections.Specialized.NameValueCollection = Nothing

            Try
                ' The decrypted text is parsed like a URL query, e.g.
                ' "DataProvider=SQL&UserID=..." gives a collection with keys DataProvider and
                ' UserID.
                liQueryCol = System.Web.HttpUtility.ParseQueryString(ls_ReportCenterConfigInfo)
            Catch ex As Exception
                lc_Response.Write("Report Center Application  - ReportCenterParams Parse Query Collection returned an exception")
                mdlGProc.gp_ExceptionHandler(ex, False)
                lc_Response.End()
            End Try

            ' DataProvider specified??
            Dim li_DBprovider As String = Nothing
            ' GetValues returns every value for a repeated key, and only the first is used:
            ' "DataProvider=SQL&DataProvider=X" gives "SQL". A missing key becomes "" and fails
            ' the check below.
            li_DBprovider = If(liQueryCol.GetValues("DataProvider") IsNot Nothing, liQueryCol.GetValues("DataProvider")(0), "")
            If li_DBprovider = "" Then
                lc_Response.Write("Report Center Application  - ReportCenterParams QueryString DataProvider value is empty")
                lc_Response.End()
            End If

            'DB connection string specified??
            Dim li_DBConStr As String = ""
            li_DBConStr = If(liQueryCol.GetValues("DBConString") IsNot Nothing, liQueryCol.GetValues("DBConString")(0), "")
            If li_DBConStr = "" Then
                lc_Response.Write("Report Center Application  - ReportCenterParams QueryString DBConString value is empty")
                lc_Response.End()
            Else
                ' The connection string is encrypted a second time inside the already decrypted
                ' block, so it is decrypted again and then URL-decoded, in that order.
                li_DBConStr = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(li_DBConStr))
            End If

            Dim li_SecurityOn As String = ""
            li_SecurityOn = If(liQueryCol.GetValues("IsSecurityOn") IsNot Nothing, liQueryCol.GetValues("IsSecurityOn")(0), "")
            If li_SecurityOn = "" Then
                lc_Response.Write("Report Center Application  - ReportCenterParams QueryString IsSecurityOn value is empty")
                lc_Response.End()
            End If

            Dim ls_UserID As String = ""
            ls_UserID = If(liQueryCol.GetValues("UserID") IsNot Nothing, liQueryCol.GetValues("UserID")(0), "")
            ' UserID is decrypted and decoded before the empty check, so the check applies to the
            ' final decoded value and not the raw parameter.
            ls_UserID = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(ls_UserID))

            If ls_UserID = "" Then
                lc_Response.Write("Report Center Application  - ReportCenterParams QueryString ls_UserID value is empty")
                lc_Response.End()
            End If

            Dim ls_CurCulture As String = ""
            ls_CurCulture = If(liQueryCol.GetValues("currentCulture") IsNot Nothing, liQueryCol.GetValues("currentCulture")(0), "")
            If ls_CurCulture = "" Then
                lc_Response.Write("Report Center Application  - ReportCenterParams QueryString ls_currentCulture value is empty")
                lc_Response.End()
            End If

            Dim ls_AttachmentPath As String = ""
            ls_AttachmentPath = If(liQueryCol.GetValues("FileAttachmentPath") IsNot Nothing, liQueryCol.GetValues("FileAttachmentPath")(0), "")
            If ls_AttachmentPath = "" Then
                lc_Response.Write("Report Center Application  - ReportCenterParams QueryString ls_FileAttachmentPath value is empty")
                lc_Response.End()
            End If

            Dim ls_DBID As String = ""
            ' DBID is required only in HOST mode; in standalone mode it stays "" and is still
            ' written to session below.
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ls_DBID = If(liQueryCol.GetValues("DBID") IsNot Nothing, liQueryCol.GetValues("DBID")(0), "")
                If ls_DBID = "" Then
                    lc_Response.Write("Report Center Application  - ReportCenterParams QueryString ls_DBID value is empty")
                    lc_Response.End()
                End If

            End If

            Dim ls_ReportExportsPath As String = ""
            ' ReportExportsPath and UserPassword are optional: no check ends the response when
            ' they are missing, and they are stored as "" or as whatever the password decrypts to.
            ls_ReportExportsPath = If(liQueryCol.GetValues("ReportExportsPath") IsNot Nothing, liQueryCol.GetValues("ReportExportsPath")(0), "")
            ' Check if User password parameter is specified
            Dim ls_UserPassword As String = ""
            ls_UserPassword = If(liQueryCol.GetValues("UserPassword") IsNot Nothing, liQueryCol.GetValues("UserPassword")(0), "")
            ls_UserPassword = System.Web.HttpUtility.UrlDecode(mdlEncryption.DoDecryptSafeMode(ls_UserPassword))


            ' Both keys start with the same native string; the SQL branch below rewrites
            ' gs_ConnectString into OLE DB form, and gs_ConnectStringSQLNative keeps the original.
            System.Web.HttpContext.Current.Session("gs_ConnectString") = li_DBConStr
            System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNative") = li_DBConStr

            System.Web.HttpContext.Current.Session("gb_SecurityOn") = li_SecurityOn
            System.Web.HttpContext.Current.Session("gs_UserID") = ls_UserID
            System.Web.HttpContext.Current.Session("gs_DataProvider") = li_DBprovider
            System.Web.HttpContext.Current.Session("LinkedFilePath") = ls_AttachmentPath
            System.Web.HttpContext.Current.Session("gs_currentCulture") = ls_CurCulture
            System.Web.HttpContext.Current.Session("DBID") = ls_DBID
            System.Web.HttpContext.Current.Session("gs_ReportExportsPath") = ls_ReportExportsPath
            System.Web.HttpContext.Current.Session("gs_UserPassword") = ls_UserPassword

            '---- MAKING Connection String Built for Sql
            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' Because of ToUpper, "sql" and "Sql" also select this branch; every other
                ' provider value is treated as an OLE DB (Jet) connection string.
                Dim li_SBConn As New System.Data.SqlClient.SqlConnectionStringBuilder(System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                System.Web.HttpContext.Current.Session("gs_ServerName") = li_SBConn.DataSource
                System.Web.HttpContext.Current.Session("gs_InitialCatalog") = li_SBConn.InitialCatalog
                System.Web.HttpContext.Current.Session("gs_saUID") = li_SBConn.UserID
                System.Web.HttpContext.Current.Session("gs_saPWD") = li_SBConn.Password
                System.Web.HttpContext.Current.Session("UseWinAuth") = li_SBConn.IntegratedSecurity
                ' Example: DataSource "srv1", catalog "db1", UserID "u", Password "p" without
                ' integrated security gives "Provider=SQLOLEDB;Data Source=srv1;Initial
                ' Catalog=db1;User ID=u;Password=p". With integrated security the credentials are
                ' replaced by ";Integrated Security=SSPI".
                System.Web.HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") _
                   & If(li_SBConn.IntegratedSecurity, ";Integrated Security=SSPI", ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";Password=" & System.Web.HttpContext.Current.Session("gs_saPWD"))
            Else
                Dim li_OleDBConn As New OleDbConnectionStringBuilder(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                System.Web.HttpContext.Current.Session("gs_ServerName") = ""
                ' For the OLE DB form there is no separate server; the DataSource (the database
                ' file) is stored as both gs_InitialCatalog and DBName, and the Jet database
                ' password as both gs_saPWD and Password.
                System.Web.HttpContext.Current.Session("gs_InitialCatalog") = li_OleDBConn.DataSource
                System.Web.HttpContext.Current.Session("gs_saUID") = ""
                System.Web.HttpContext.Current.Session("gs_saPWD") = li_OleDBConn("Jet OLEDB:Database Password")
                System.Web.HttpContext.Current.Session("UseWinAuth") = "0"
                System.Web.HttpContext.Current.Session("DBName") = li_OleDBConn.DataSource
                System.Web.HttpContext.Current.Session("Password") = li_OleDBConn("Jet OLEDB:Database Password")
            End If

            ' MapPath(".") resolves the directory of the current request, so the settings file is
            ' looked up in a Setting folder below that page's folder.
            Dim ls_SettingPath As String = System.Web.HttpContext.Current.Server.MapPath(".") & "\Setting\BQWEBIS2015.ini"
            System.Web.HttpContext.Current.Session("gs_SettingPath") = ls_SettingPath
            ' The reports folder that the settings name, read once the settings path is known.
            If (System.Web.HttpContext.Current.Session("ReportsPath") Is Nothing) Then
                ' The ini value is read only when the session does not yet hold ReportsPath, so a
                ' path set by an earlier call in the same session is kept.
                System.Web.HttpContext.Current.Session("ReportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportsPath", System.Web.HttpContext.Current.Session("gs_SettingPath") & "")
            End If

            ' An empty result falls back to a Reports folder under the application root, e.g.
            ' "C:\site\" gives "C:\site\Reports". A Nothing value also compares equal to "" here.
            If System.Web.HttpContext.Current.Session("ReportsPath") = "" Then
                System.Web.HttpContext.Current.Session("ReportsPath") = System.Web.HttpRuntime.AppDomainAppPath() & "Reports"
            End If
        Else
            ' This path runs when the config parameter is missing; the response ends, so nothing
            ' below runs for such a request.
            lc_Response.Write("Report Center Application needs calling parameter")
            lc_Response.End()
        End If

        ' This call is reached only after all the config values are in session, because every
        ' failed check ends the response earlier.
        mdlGProcOnline.gp_LoadInitialApplicationSetting()

        Dim rpt_HeaderFooter As String = ""
        Dim rpt_Param As String = ""
        Dim ls_FunButton As String = ""

        ' Only the exact text "True" sets the single-email flag; both branches set the same
        ' header/footer value, so the flag is the only difference.
        If Not (String.IsNullOrWhiteSpace(lc_Request.QueryString("InvToSingleMail"))) AndAlso lc_Request.QueryString("InvToSingleMail") = "True" Then
            mdlGProc.gbAttachInvtoSingleEmail = True
            rpt_HeaderFooter = "No Preview"
        Else
            mdlGProc.gbAttachInvtoSingleEmail = False
            rpt_HeaderFooter = "No Preview"
        End If


        ' Create new connection object
        objConn = New OleDbConnection
        ' Set connection string to global connection string
        objConn.ConnectionString = System.Web.HttpContext.Current.Session("gs_ConnectString")
        ' set global connection object
        System.Web.HttpContext.Current.Session("cnGlobal") = objConn


        ' LoadApp is compared in upper case, so "reportcenter" or "Statements" also match; any
        ' other or missing value goes to the context landing page.
        If Not (String.IsNullOrWhiteSpace(lc_Request.QueryString("LoadApp"))) AndAlso lc_Request.QueryString("LoadApp").ToUpper = "REPORTCENTER" Then
            ' Redirect with True ends the response, so the Return after it is reached only if the
            ' redirect does not end the request.
            lc_Response.Redirect("ReportCenter/MoreReports.aspx", True)
            Return
        ElseIf Not (String.IsNullOrWhiteSpace(lc_Request.QueryString("LoadApp"))) AndAlso lc_Request.QueryString("LoadApp").ToUpper = "STATEMENTS" Then
            lc_Response.Redirect("ReportCenter/Statements.aspx", True)
            Return
        Else
            Dim ls_ReportInfo As String

            ' what report ???

            ls_ReportInfo = lc_Request.QueryString("ReportCenterReportInfo")

            ' The ReportCenterReportInfo value is passed through unchanged apart from
            ' URL-encoding, so the landing page gets the same value the caller sent.
            lc_Response.Redirect("ContextReportLanding.aspx?ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(ls_ReportInfo), True)
            Return
        End If


    End Sub  'connectToReportCenter
End Module
