Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.IO

Public Partial Class wbFrmLogin
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs at page Init, before Page_Load. The only work is the call to InitializeComponent, and
    ''' that method's body is empty.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, and builds the session state the login page and
    ''' later pages read. Steps, in order: an optional local diagnostic dump that can end the
    ''' response; choice of host or standard mode from web.config; in host mode, connection and path
    ''' setup from a decrypted query string, followed by a hand-off to the main page; logoff
    ''' handling; first-load setup of the login screen; and capture of the client DPI on postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Called before any session value is written. When its diagnostic condition holds, it ends
        ' the response, so nothing below runs for that request.
        fp_DebugUserEnvironment()

        '  *********************************************************************   
        '   Desc: This code differentiates between host mode and standard mode.
        '   Note: The appsetting "HostMode" value in web config determines whether app is hosted app or not.
        '       - "HostMode" key values should be False for standard users 
        '       - "Hostmode" key value should be true for hosted versions.
        '  *********************************************************************
        If Not ConfigurationManager.AppSettings("HostMode") Is Nothing Then
            ' CBool accepts text such as "True", "False" or a number, and throws on other text. So
            ' a HostMode value like "yes" raises an exception here instead of falling through to
            ' standard mode.
            If CBool(ConfigurationManager.AppSettings("HostMode")) = True Then
                HttpContext.Current.Session("Mode") = "HOST"
                HttpContext.Current.Session("HelpFileLink") = "WebiHelp/billquickonline.htm"
                ' ToString is called on the MyProductName setting. If HostMode is true and that
                ' key is missing, this line throws before the mode is used.
                Session("gs_MyProductName") = Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString
            Else
                ' This branch and the one below write the same three values, so a HostMode of
                ' False and a missing HostMode key behave the same way.
                HttpContext.Current.Session("Mode") = ""
                HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
                Session("gs_MyProductName") = "Web Suite"
            End If
        Else
            HttpContext.Current.Session("Mode") = ""
            HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
            Session("gs_MyProductName") = "Web Suite"
        End If

        '' Get the exceptions before hand. This will be overriden if a different value is found in AppSettings
        HttpContext.Current.Session("DisplayExceptions") = "-1"


        ' Only the first GET launches the report center and fixes the command timeout. Postbacks
        ' keep whatever the session already holds.
        If Not IsPostBack Then
            gp_LaunchReportCenterApplication(False)

            ' The configured timeout is stored as the config text, and the fallback is the integer
            ' 90. Readers of this session entry may therefore see a string or a number.
            If Not ConfigurationManager.AppSettings("BQCommandTimeOut") Is Nothing Then
                Session("BQCommandTimeOut") = ConfigurationManager.AppSettings("BQCommandTimeOut")
            Else
                Session("BQCommandTimeOut") = 90
            End If
        End If
        ''for mysql purpose
        Session("IsSQL2000") = False

        ' These three locals are used only inside the host-mode branch.
        Dim TempString, UserID, SID As String

        '' Check if HostMode
        If HttpContext.Current.Session("Mode") = "HOST" Then

            ' In host mode, a request with no query-string keys at all is sent to HostAppURL by
            ' the Else branch below. The test is for any key, not for MagicString in particular.
            If (Not Request.QueryString Is Nothing) AndAlso Request.QueryString.Count > 0 Then

                'Initially get query string from either session or the query string when called by default page
                TempString = Request.QueryString("MagicString")


                '' Decrypt the Magic string
                TempString = mdlEncryption.DoDecryptSafeMode(TempString)
                ' We are here because this page is called from default page with the query string to be set in Session
                Dim oCol As System.Collections.Specialized.NameValueCollection
                ' The decrypted text is read as a query string. For example,
                ' "DBID=db1&SID=srv1&LicKey=X" gives three keys. GetValues returns an array, so
                ' each read below takes the first value when a key repeats, and turns a missing
                ' key into "".
                oCol = HttpUtility.ParseQueryString(TempString)
                '********************************************************************************
                'Get the current database within Host DB
                UserID = If(oCol.GetValues("DBID") Is Nothing, "", oCol.GetValues("DBID")(0))
                ' DBID names the database and SID the server. Both must be non-empty for host
                ' setup to run. If either is missing, nothing else in the host branch happens, and
                ' the request continues to the logoff check and the login screen setup.
                SID = If(oCol.GetValues("SID") Is Nothing, "", oCol.GetValues("SID")(0))

                If Not UserID = "" And Not SID = "" Then
                    ' Captured before the session entries below are overwritten with the values
                    ' from this request.
                    Session("HostQueryString") = gf_GetHostQueryString()

                    ' These are reused below as the catalog and data source of the connection
                    ' strings.
                    HttpContext.Current.Session("DBID") = UserID ' Current Database
                    HttpContext.Current.Session("SID") = SID ' Current Server
                    HttpContext.Current.Session("actID") = If(oCol.GetValues("actID") Is Nothing, "", oCol.GetValues("actID")(0)) 'Current Account ID
                    HttpContext.Current.Session("adID") = If(oCol.GetValues("adID") Is Nothing, "", oCol.GetValues("adID")(0)) 'Current Account ID
                    HttpContext.Current.Session("LicKey") = If(oCol.GetValues("LicKey") Is Nothing, "", oCol.GetValues("LicKey")(0))
                    ' Maps the licence key to gs_ProdFlavor. The first listed key gives "PRO". The
                    ' two keys on the next case give "ENT", and so does any other value, including
                    ' an empty one from a missing LicKey.
                    Select Case HttpContext.Current.Session("LicKey")
                        Case "BQOP"
                            gs_ProdFlavor = "PRO" '' BQO Pro
                        Case "BQOE", "BQOEPlus"
                            gs_ProdFlavor = "ENT" '' BQO Ent
                        Case Else
                            gs_ProdFlavor = "ENT" '' Pay As U Go
                    End Select
                    ' Read as text first, then turned into a number just below, so its type in
                    ' session changes within this block.
                    HttpContext.Current.Session("NumOfLicUser") = If(oCol.GetValues("NumOfLicUser") Is Nothing, "", oCol.GetValues("NumOfLicUser")(0))
                    If HttpContext.Current.Session("NumOfLicUser") = "" Then
                        ' A missing or empty user count defaults to 2000 paid users.
                        gvi_NumOfPaidUsers = 2000
                    Else
                        ' CShort throws on non-numeric text or on a value outside -32768 to 32767.
                        ' For example, "25" gives 25, while "40000" raises an overflow.
                        gvi_NumOfPaidUsers = CShort(HttpContext.Current.Session("NumOfLicUser"))
                    End If
                    ' Overwrites the text value with the numeric count, so later readers see a
                    ' Short rather than the raw string.
                    HttpContext.Current.Session("NumOfLicUser") = gvi_NumOfPaidUsers
                    ' Stored as the text "False" when absent, not as a Boolean.
                    HttpContext.Current.Session("EvaluateBQOSampleDBView") = If(oCol.GetValues("EvaluateBQOSampleDBView") Is Nothing, "False",
                        oCol.GetValues("EvaluateBQOSampleDBView")(0))

                    ' The sync flag defaults to the text "True" here. The standard-mode branch
                    ' further down stores a Boolean False under the same key.
                    HttpContext.Current.Session("QBSyncEnabled") = If(oCol.GetValues("QBSyncEnabled") Is Nothing, "True",
                        oCol.GetValues("QBSyncEnabled")(0))

                    '' ConnectString value changed from  to provider to data soure and initial catalog
                    ''Do this code depending upon data provider
                    ''If gs_DataProvider is JET, pass the database file location (something like c:\BQWEB\BillQuickWebSuite.mdb)
                    ''If gs_DataProvider is SQL, pass the server and database name (something like server\instance;databse)
                    ''Default setting is JET
                    HttpContext.Current.Session("gs_DataProvider") = "SQL"
                    ' These reread the SID and DBID keys already checked as non-empty, so data
                    ' source and catalog equal the server and database values stored above.
                    HttpContext.Current.Session("gs_ServerName") = If(oCol.GetValues("SID") Is Nothing, "", oCol.GetValues("SID")(0))
                    HttpContext.Current.Session("gs_InitialCatalog") = If(oCol.GetValues("DBID") Is Nothing, "", oCol.GetValues("DBID")(0))
                    ' assign the default user
                    HttpContext.Current.Session("gs_saUID") = "BillQuickSQL"
                    ' assign the default password
                    HttpContext.Current.Session("gs_saPWD") = "<DB_PASSWORD>"

                    ' Built by plain concatenation. For example, server "srv1" and catalog "db1"
                    ' give "Provider=SQLOLEDB;Data Source=srv1;Initial Catalog=db1;User ID="
                    ' followed by the stored user and password.
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                    ' This is the form shown in every error message below, and the one compared
                    ' with the cached connection's ConnectionString to decide whether that
                    ' connection can be reused.
                    HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"

                    ' These two forms drop the Provider segment but otherwise match the OLE DB
                    ' strings above.
                    HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                    HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";"

                    ' optimizing connection string arround 15%
                    If Not HttpContext.Current.Session("cnGlobal") Is Nothing Then
                        ' The cached connection is reused only when its ConnectionString text
                        ' equals the password-free string. Any other text goes to the Else branch,
                        ' which builds and caches a new connection from the full string.
                        If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                            ' Only a closed cached connection needs attention. An open one is left
                            ' as it is.
                            If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                                Try
                                    ' gs_DataProvider was set to "SQL" just above, so this JET
                                    ' test is false here. The connection is left as stored,
                                    ' without being opened on this path.
                                    If (HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                                    End If
                                Catch ex As Exception
                                    Dim strMsg As String
                                    strMsg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    strMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                    strMsg += "Error Message:-  " & ex.Message & "<BR>"
                                    strMsg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                    strMsg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                                    ''Build HTML Error Message
                                    Dim ls_ExMsg As String = ""
                                    ' Writes an HTML error page that includes the password-free
                                    ' connection string and the exception details, with a link to
                                    ' the admin page held in session.
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, ls_ExMsg, HttpContext.Current.Session("strAdminPage")))
                                    ' Response.End stops page processing, so no further session
                                    ' setup happens after a failed open.
                                    HttpContext.Current.Response.End()
                                End Try
                            End If
                        Else
                            ' Replaces the cached connection with one built from the full string
                            ' for this server and catalog.
                            Dim cnnTest As New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                            Try
                                If (HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                                    cnnTest.Open()
                                End If
                                HttpContext.Current.Session("cnGlobal") = cnnTest
                            Catch ex As OleDbException
                                Dim strMsg As String
                                strMsg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                strMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                strMsg += "Error Message:-  " & ex.Message & "<BR>"
                                strMsg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                strMsg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                                ''Build HTML Error Message
                                Dim ls_ExMsg As String = ""
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, ls_ExMsg, HttpContext.Current.Session("strAdminPage")))
                                HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' First connection for this session: no connection was cached, so one is
                        ' built and stored.
                        Dim cnnTest As New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                        Try
                            If (HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                                cnnTest.Open()
                            End If
                            HttpContext.Current.Session("cnGlobal") = cnnTest
                        Catch ex As OleDbException
                            Dim strMsg As String
                            ' Known failures are recognised by message text, compared in lower
                            ' case: "not a valid password" for JET, "login failed for user"
                            ' otherwise. When one matches, a specific message with a suggestion is
                            ' written and the response ends, so the generic message below is
                            ' reached only when neither matches.
                            If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                                If ex.Message.ToLower.Contains("not a valid password") Then
                                    strMsg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    strMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                    strMsg += "Your data file password is incorrect. "
                                    Dim suggestion As String = "If you are administrator, please click on below link and open your existing data file."""
                                    suggestion += "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, suggestion, HttpContext.Current.Session("strAdminPage")))
                                    HttpContext.Current.Response.End()
                                End If
                            Else
                                If ex.Message.ToLower.Contains("login failed for user") Then
                                    strMsg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    strMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                    strMsg += "Your database password is incorrect. "
                                    Dim suggestion As String = "If you are administrator, please click on below link and open your existing data file."""
                                    suggestion += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, suggestion, HttpContext.Current.Session("strAdminPage")))
                                    HttpContext.Current.Response.End()
                                End If
                            End If

                            ' Generic fallback for an OleDbException whose text matched neither
                            ' known case.
                            strMsg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            strMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                            strMsg += "Error Message:-  " & ex.Message & "<BR>"
                            strMsg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            strMsg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            ''Build HTML Error Message
                            Dim ls_ExMsg As String = ""
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, ls_ExMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        Catch ex As Exception
                            Dim strMsg As String
                            strMsg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            strMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                            strMsg += "Error Message:-  " & ex.Message & "<BR>"
                            strMsg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            strMsg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            ''Build HTML Error Message
                            Dim ls_ExMsg As String = ""
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, ls_ExMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If

                    ' This is specific to this application 
                    Dim ls_SQL As String = "SELECT adEmail, IsOwner FROM AccountDetail "
                    ' The account id is wrapped in braces, and any single quote in it is doubled.
                    ' For example, adID "ab'c" becomes WHERE adID ='{ab''c}'; and a missing adID
                    ' becomes '{}'.
                    ls_SQL += " WHERE adID ='{" & CStr(HttpContext.Current.Session("adID") & "").Replace("'", "''") & "}';"
                    '' Open Host DB 
                    Dim dtEmail As DataTable
                    ' Queries the host database, not the client database held in cnGlobal. IsOwner
                    ' is reset to 0 first, so a missing row leaves the user as non-owner, while
                    ' adEmail keeps any earlier value.
                    dtEmail = gf_GetDataTableNativeCore(gp_cnGlobalHost(True), ls_SQL, 1, 1000, 1000, True, "HOSTDB")
                    HttpContext.Current.Session("IsOwner") = 0
                    If Not dtEmail Is Nothing Then
                        If dtEmail.Rows.Count > 0 Then
                            Session("adEmail") = dtEmail.Rows(0)("adEmail")
                            Session("IsOwner") = dtEmail.Rows(0)("IsOwner")
                        End If
                    End If
                    ''  End of specific code for this application

                    Dim strRet As String = "SELECT CoName FROM Company;"
                    ' From here on, queries run against the client database cached in cnGlobal.
                    Dim lscoName As String = gf_ExecuteQueryScalar(strRet, CType(Session("cnGlobal"), OleDbConnection))

                    ' An empty result clears both the label and gs_Coname, so no company name from
                    ' an earlier session survives.
                    If lscoName = "" Then
                        lblLoginCompany.Text = ""
                        Session("gs_Coname") = ""
                    Else
                        lblLoginCompany.Text = lscoName
                        Session("gs_Coname") = lscoName
                    End If

                    ' Called after gs_Coname has been stored for this request.
                    gp_SetCompanyInfoSession()

                    ' The empty Catch means a failed query or an unparsable date leaves
                    ' gs_ClosingDate as it was. An empty result stores 1 January 1900, and because
                    ' day and month are both 1, that literal reads the same under any day/month
                    ' order.
                    Try
                        ' End record closing date
                        lscoName = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company", CType(Session("cnGlobal"), OleDbConnection))

                        If Not lscoName.Trim = "" Then
                            HttpContext.Current.Session("gs_ClosingDate") = CDate(lscoName)
                        Else
                            HttpContext.Current.Session("gs_ClosingDate") = CDate("01/01/1900")
                        End If
                    Catch
                    End Try

                    ' The latest fiscal-year begin date, or "" when there is none, is handed to
                    ' gf_GetCurrentFiscalYearStartDate. Failures are ignored silently.
                    Try
                        ' get the  lastest fiscal year startig month and day
                        lscoName = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                        If Not lscoName.Trim = "" Then
                            HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(lscoName)
                        Else
                            HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                        End If
                    Catch

                    End Try

                    ' On SQL, the id is cast to VARCHAR(40) so the scalar comes back as text. That
                    ' text is then wrapped in braces for the lookup below. The JET forms use the
                    ' guid literal syntax instead.
                    Try
                        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                            lscoName = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        Else
                            lscoName = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        End If


                        ' The culture's currency symbol is used in two cases: when the company has
                        ' no currency id, and when the id has no symbol. Under en-US, for example,
                        ' that gives "$".
                        If Not lscoName = "" Then
                            ''If lsCoName = "" Then returns blank value.
                            ''For some reason, in Access applications you always have the multiplier record, 
                            ''even though it does not have to exist, according to the database design.
                            ''In those cases, AS U Go must have default to system currency symbol
                            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                                lscoName = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & lscoName & "}}", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            Else
                                lscoName = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & lscoName & "}'", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            End If
                            If Not lscoName.Trim = "" Then
                                HttpContext.Current.Session("gs_CoCurrencySymbol") = lscoName
                            Else
                                HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                            End If
                        Else
                            HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                        End If
                    Catch ex As Exception
                        ' Unlike the empty catches around it, failures here go to
                        ' gp_ExceptionHandler.
                        gp_ExceptionHandler(ex, False, "")
                    End Try

                    'get the min date of entry
                    Dim dtFirstDate As String
                    ' dtFirstDate holds the scalar as text, and dtConDate its parsed form.
                    Dim dtConDate As Date
                    Dim LeadString As String


                    LeadString = ""
                    ' Takes the earliest date across expense, time, invoice and payment rows. Each
                    ' inner MIN covers one table, and the outer MIN picks the smallest of the
                    ' four.
                    LeadString = "SELECT MIN(MinDate)  AS [Date] FROM ( "
                    '' We have to get the min date from expenselog, timeentry, transactiontable & payment
                    LeadString = LeadString & "SELECT Min(ELDate) AS MinDate from ExpenseLog "
                    LeadString = LeadString & "UNION ALL "
                    LeadString = LeadString & "select Min(TEDAte) AS MinDate from TimeEntry "
                    LeadString = LeadString & "UNION ALL "
                    LeadString = LeadString & "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
                    LeadString = LeadString & "UNION ALL "
                    LeadString = LeadString & "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"
                    dtFirstDate = gf_ExecuteQueryScalar(LeadString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                    ' An empty result, as when there are no rows in any of the four tables, falls
                    ' back to 1 January 1970.
                    If Not dtFirstDate = "" Then
                        dtConDate = CType(dtFirstDate, Date)
                        ' Only a first entry in an earlier year than this one is used. With
                        ' current year Y, an entry in Y−3 gives 1 January of Y−3, while an entry
                        ' dated in Y itself, or later, gives 1 January 1970.
                        If dtConDate.Year <= (Today.Year - 1) Then
                            ' Month and day are both "1", so the result is 1 January of that year
                            ' whatever order the helper uses.
                            HttpContext.Current.Session("gd_FromDate") = CType(gf_ConvertDateToString("1", "1", CType(dtFirstDate, Date).Year), Date)
                        Else
                            ' The first entry is in the current year or later, so the report start
                            ' date falls back to 1 January 1970 instead of that year.
                            HttpContext.Current.Session("gd_FromDate") = CType(gf_ConvertDateToString("1", "1", "1970"), Date)
                        End If
                    Else
                        HttpContext.Current.Session("gd_FromDate") = CType(gf_ConvertDateToString("1", "1", "1970"), Date)
                    End If

                    '***** end of the process for gd_Fromdate and gd_ToDate for reports.

                    'use to the currency symbol for home currency
                    HttpContext.Current.Session("HomeCurrencySymbol") = "$"
                    ' "$" set just above stays as the home currency symbol when the join returns
                    ' nothing or the query fails.
                    Try
                        lscoName = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        If Not lscoName.Trim = "" Then
                            HttpContext.Current.Session("HomeCurrencySymbol") = lscoName
                        End If
                    Catch

                    End Try

                    ' Globalization is initialised before gp_SetCultureSessions sets the
                    ' culture-based session values.
                    gp_InitializeGlobilization()
                    '*****************************************************************************************
                    'Desc: This function sets gs_CultureRegionalSymbol,gsl_LongDatePattern,gs_ShortDatePattern
                    'for setting the dateformat based on the regional settings
                    '****************************************************************************************
                    gp_SetCultureSessions()


                    '***** This will set the path for settings xml file ********** 
                    gp_InitializeSettingsFilePath()

                    ' Overrides the "-1" stored near the top. The ShowErrors setting then replaces
                    ' this 0 when it is non-blank.
                    HttpContext.Current.Session("DisplayExceptions") = 0
                    'Get the exceptions before hand. This will be overriden if a different value is found in AppSettings
                    Try
                        ' This and the later ff_GetSettings calls read the settings file located
                        ' by gs_SettingPath, which is why gp_InitializeSettingsFilePath is called
                        ' just before.
                        lscoName = ff_GetSettings("APPSETTINGS", "ShowErrors", CType(Session("gs_SettingPath"), String))
                        If Not lscoName.Trim = "" Then
                            HttpContext.Current.Session("DisplayExceptions") = lscoName
                        Else
                            HttpContext.Current.Session("DisplayExceptions") = 0
                        End If
                    Catch

                    End Try


                    '' File attachment path settings
                    Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", CType(Session("gs_SettingPath"), String))
                    ' Appends the catalog as a subfolder. For example, "D:\Files" and "D:\Files\"
                    ' both become "D:\Files\db1". An empty setting does not end with a backslash,
                    ' so it becomes "\db1".
                    If Not Session("LinkedFilePath").ToString.EndsWith("\") Then
                        Session("LinkedFilePath") += "\" & HttpContext.Current.Session("gs_InitialCatalog")
                    Else
                        Session("LinkedFilePath") += HttpContext.Current.Session("gs_InitialCatalog")
                    End If
                    ' A failed create is ignored, so the attachment folder may still be missing
                    ' afterwards.
                    If Not IO.Directory.Exists(Session("LinkedFilePath")) Then
                        Try
                            IO.Directory.CreateDirectory(Session("LinkedFilePath"))
                        Catch ex As Exception
                        End Try
                    End If
                    ' If the configured reports folder does not exist, the page's own Reports
                    ' folder is used instead and written back to the settings file, so later
                    ' requests read the fallback directly.
                    HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", CType(HttpContext.Current.Session("gs_SettingPath"), String))
                    If Not IO.Directory.Exists(HttpContext.Current.Session("ReportsPath")) Then
                        HttpContext.Current.Session("ReportsPath") = HttpContext.Current.Server.MapPath(".") & "\Reports"
                        '********** This will write the setting in file *********
                        ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath(".") & "\Reports", HttpContext.Current.Session("gs_SettingPath"))
                    End If
                    ' Same fallback and write-back as the reports path, using the page's own
                    ' Invoices folder.
                    HttpContext.Current.Session("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", CType(HttpContext.Current.Session("gs_SettingPath"), String))
                    If Not IO.Directory.Exists(HttpContext.Current.Session("InvoicesPath")) Then
                        HttpContext.Current.Session("InvoicesPath") = HttpContext.Current.Server.MapPath(".") & "\Invoices"
                        '********** This will write the setting in file *********
                        ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") & "\Invoices", HttpContext.Current.Session("gs_SettingPath"))
                    End If

                    ' When no custom path is set, custom invoices and reports follow InvoicesPath
                    ' and ReportsPath. Otherwise both point to the one configured folder, which is
                    ' created if missing. The & "" turns a Nothing into "".
                    HttpContext.Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", CType(HttpContext.Current.Session("gs_SettingPath"), String))
                    If HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
                        HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("InvoicesPath") & ""
                        HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("ReportsPath") & ""
                    Else
                        HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                        HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                        If Not IO.Directory.Exists(HttpContext.Current.Session("CustomInvoiceReportsPath")) Then
                            Try
                                IO.Directory.CreateDirectory(HttpContext.Current.Session("CustomInvoiceReportsPath"))
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    '''' Set All the Report export path 
                    HttpContext.Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode",
                                                                                         CType(HttpContext.Current.Session("gs_SettingPath"), String))
                    ' An empty host export setting falls back to a ReportExports folder under the
                    ' application's physical path.
                    If HttpContext.Current.Session("gs_ReportExportsPath") = "" Then
                        HttpContext.Current.Session("gs_ReportExportsPath") = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
                    End If

                    ' A failed create is ignored here as well.
                    If Not IO.Directory.Exists(HttpContext.Current.Session("gs_ReportExportsPath")) Then
                        'If folder not exists create one
                        Try
                            IO.Directory.CreateDirectory(HttpContext.Current.Session("gs_ReportExportsPath"))
                        Catch ex As Exception
                        End Try
                    End If
                    ''''''   END (SET THE ExportReports path)

                    HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

                    ' Clears status and message text before the session moves on to the main page.
                    lblStatus.Visible = True

                    lblStatus.Text = ""
                    txtMessage.Text = ""


                    ''All Application Settings are cached while page loading.
                    ''Setting Applicaiton level Setting Caching to True.
                    gp_LoadApplicationSettings()

                    '' Launch MainPage
                    gp_LaunchMainPageForHost()
                    ' 
                End If

            Else
                ' ToString throws if HostAppURL is missing. Redirect with True ends the response,
                ' so the rest of Page_Load does not run.
                Dim ls_HostAppURL As String = Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString
                Response.Redirect(ls_HostAppURL, True)
            End If
        Else
            ' In standard mode the sync flag is stored as a Boolean, not as the text used in host
            ' mode.
            HttpContext.Current.Session("Mode") = ""
            Session("QBSyncEnabled") = False
            'End Code Only for this application
        End If
        ''Reset Query String
        '' Clear the Sessions when user click Logoff
        If Request.QueryString.Count > 0 And txtID.Text = "" Then

            ' QueryString lookups ignore key case, so "Logoff" and "LogOff" read the same entry.
            ' Contains is case-sensitive, though, so the value must include "Normal" exactly. This
            ' block runs only when the ID box is empty.
            If Not Request.QueryString("Logoff") Is Nothing AndAlso Request.QueryString("LogOff").Contains("Normal") Then

                ' Cuts the request URL at its last slash to get the application root. For example,
                ' ".../app/wbFrmLogin.aspx?LogOff=Normal" gives ".../app".
                Dim gs_AppRoot As String = HttpContext.Current.Request.Url.OriginalString.Substring(0, HttpContext.Current.Request.Url.OriginalString.LastIndexOf("/"))

                Dim hostedURL As String = gs_AppRoot + "/default.aspx"
                ' ReturnPath is the page's physical folder with backslashes turned into forward
                ' slashes.
                Dim OuterQueryString As String = "ReturnURL=" & hostedURL & "&" & "ReturnPath=" & HttpContext.Current.Server.MapPath(".").Replace("\", "/")
                Dim readyToBuyQueryString As String = gs_AppRoot + "/Admin/frmStartupOptions.aspx?" & OuterQueryString
                ' JavaScriptStringEncode makes the URL safe inside the single-quoted script
                ' literal. The % characters are then escaped as %25 so they survive the browser's
                ' decoding of a javascript: href.
                Me.lnkStartUpOptions.Attributes.Add("href", "javascript:OpenCustomizedPage('" & HttpUtility.JavaScriptStringEncode(readyToBuyQueryString).Replace("%", "%25") & "','Options','status=1,top=20,left=70,toolbar=0,width=960,height=850,scrollbars=1,resizable=1')")
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/login.htm',true)")

                pnlDisclaimer.Visible = False
                chkDisclaimer.Visible = False
                txtDisclaimer.Visible = False
                ' The disclaimer starts hidden and is shown only when SHOWDISCLAIMER is exactly
                ' "True". Its text comes from DISCLAIMERTEXT.
                If Not ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", CType(Session("gs_SettingPath"), String)) = "" Then
                    If ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", CType(Session("gs_SettingPath"), String)) = "True" Then
                        pnlDisclaimer.Visible = True
                        txtDisclaimer.Style.Add("width", "352px")
                        txtDisclaimer.Style.Add("height", "52px")
                        chkDisclaimer.Visible = True
                        chkDisclaimer.Checked = False
                        txtDisclaimer.Visible = True
                        txtDisclaimer.Text = ff_GetSettings("APPSETTINGS", "DISCLAIMERTEXT", CType(Session("gs_SettingPath"), String))
                    End If
                End If
                ' Version and company name come from the logoff query string and are HTML-encoded
                ' before display.
                lblVersion.Text = HttpUtility.HtmlEncode(Request.QueryString("Version"))
                lblLoginCompany.Text = HttpUtility.HtmlEncode(Request.QueryString("CoName"))
                txtID.Text = ""
                txtPW.Text = ""
                ' Clearing and abandoning the session discards all state built above. Exit Sub
                ' skips the first-load setup, so the page shows only the fields set in this block.
                Session.Clear()
                Session.Abandon()
                Exit Sub
            End If
        End If

        ' Reached in standard mode, and in host mode when DBID or SID was missing.
        txtMessage.Text = ""
        '***** This will set the path for settings xml file ********** 
        gp_InitializeSettingsFilePath()
        ' Only the first GET builds the connection, loads settings and prepares links, disclaimer
        ' and company text. Postbacks keep what view state restores.
        If Not IsPostBack Then
            ''create connnection string at the loadtime
            gp_cnGlobal(True)

            gp_LoadApplicationSettings()

            ' return false stops the link's own navigation after the new window opens.
            lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','BillQuick','status=1,resizable=1'); Nwnd.focus();return false;")
            ''load the product version 
            lblVersion.Text = CType(Session("ls_Version"), String)
            ' strAdminPage & "" turns a missing session value into "", so the script is built even
            ' without an admin page.
            lnkStartUpOptions.Attributes.Add("href", "javascript:OpenCustomizedPage('" & HttpUtility.JavaScriptStringEncode(HttpContext.Current.Session("strAdminPage") & "").Replace("%", "%25") & "','Options','status=1,top=20,left=70,toolbar=0,width=960,height=850,scrollbars=1,resizable=1')")

            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/login.htm',true)")

            ' Same disclaimer setup as in the logoff block.
            pnlDisclaimer.Visible = False
            chkDisclaimer.Visible = False
            txtDisclaimer.Visible = False
            If Not ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", CType(Session("gs_SettingPath"), String)) = "" Then
                If ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", CType(Session("gs_SettingPath"), String)) = "True" Then
                    pnlDisclaimer.Visible = True
                    txtDisclaimer.Style.Add("width", "352px")
                    txtDisclaimer.Style.Add("height", "52px")
                    chkDisclaimer.Visible = True
                    chkDisclaimer.Checked = False
                    txtDisclaimer.Visible = True
                    txtDisclaimer.Text = ff_GetSettings("APPSETTINGS", "DISCLAIMERTEXT", CType(Session("gs_SettingPath"), String))
                End If
            End If
            ''show the start up message 
            If Not Request.QueryString("DBMode") Is Nothing AndAlso Request.QueryString("DBMode").ToUpper() = "NEW" Then
                ' Shown when DBMode equals NEW, compared in upper case so any casing matches. The
                ' tutorial script below opens the help page on load.
                lblStatus.Text = "Your data file was created successfully.To get started, please login in with User ID as <b>supervisor</b> and Password as <b>supervisor</b>. <BR> "
                lblStatus.Text += "It is highly recommended to view <a href=""WebSuiteHelp/introduction/web_suite_tutorial.htm"" target=""_blank"">getting started tutorial.</a>"

                ' The type and key pair identify this script block, so registering it twice in one
                ' request adds it only once.
                ClientScript.RegisterClientScriptBlock(GetType(Page), "New Datafile Tutorial", "<script language=Javascript> DisplayHelp('/web_suite_tutorial.htm',true); </script>")

            End If

            Try
                Dim ls_SQL As String = "SELECT CoName FROM Company;"
                ' Uses the connection built by gp_cnGlobal above. Any failure in this block goes
                ' to gp_ExceptionHandler and leaves the label as it was.
                Dim lsCoName As String = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                If lsCoName = "" Then
                    lblLoginCompany.Text = ""
                Else
                    lblLoginCompany.Text = lsCoName
                    lblLoginCompany.ToolTip = lsCoName
                    If Session("gs_DataProvider") = "JET" Then
                        ' For JET, the tooltip names the data file after its last backslash. For
                        ' example, "X\Y\co.mdb" shows as "Name Using (co.mdb)".
                        lsCoName = CType(Session("DBName") & "", String)
                        If Not lsCoName = "" Then
                            If Not lsCoName.LastIndexOf("\") = -1 Then
                                lsCoName = lsCoName.Substring(lsCoName.LastIndexOf("\") + 1, lsCoName.Length - lsCoName.LastIndexOf("\") - 1)
                            End If
                        End If
                        lblLoginCompany.ToolTip += " Using (" & lsCoName & ")"
                    Else
                        ' For SQL, the tooltip becomes "Name Using (db1) on (srv1)". Each part is
                        ' added only when its session value is non-empty.
                        lsCoName = CType(Session("gs_InitialCatalog") & "", String)
                        If Not lsCoName = "" Then
                            lblLoginCompany.ToolTip = lblLoginCompany.Text & " Using (" & lsCoName & ")"

                            lsCoName = CType(Session("gs_ServerName") & "", String)
                            If Not lsCoName = "" Then
                                lblLoginCompany.ToolTip += " on (" & lsCoName & ")"
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                'do not anything
            End Try

            ''Fill the company name in the login page
            If Not HttpContext.Current.Session("Mode").ToString.ToUpper = "HOST" Then
                '' *********************************************************************   
                ''Desc: To check and show any updates patch/update information to user
                '' *********************************************************************  
                Try
                    '' Check this setting from the web.config,this will allow system admin to turn on ro of this facility
                    If ConfigurationManager.AppSettings("CheckAutomaticUpdates") Is Nothing OrElse
                        ConfigurationManager.AppSettings("CheckAutomaticUpdates") = CStr(-1) Then
                        ' The update check runs when CheckAutomaticUpdates is missing or "-1". The
                        ' message box is shown when ShowPatchUpdateMessage is missing or "-1", and
                        ' hidden for any other value.
                        If Not ConfigurationManager.AppSettings("ShowPatchUpdateMessage") Is Nothing Then
                            If ConfigurationManager.AppSettings("ShowPatchUpdateMessage") = CStr(-1) Then
                                txtMessage.Visible = True
                            Else
                                txtMessage.Visible = False
                            End If
                        Else
                            ' The default is set to true
                            txtMessage.Visible = True
                        End If
                        ' gp_GetUpdates runs whenever the check is enabled, even if the message
                        ' box is hidden. Any exception is ignored.
                        txtMessage.Text = gp_GetUpdates(True, False)

                    End If
                Catch ex As Exception

                End Try
            Else
                'Hide Start Options button
                Me.lnkStartUpOptions.Style.Add("display", "none")
            End If

        End If 'Not Postback
        ' On postback, the DPI posted in the hidden field is kept in session as text, but only
        ' when it is numeric.
        If IsPostBack Then
            If hdnClientDPI.Value <> "" AndAlso IsNumeric(hdnClientDPI.Value) Then
                HttpContext.Current.Session("ClientDPI") = CType(hdnClientDPI.Value, String)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validation runs in order: a non-blank ID, then disclaimer agreement, then the credential
    ''' check. A valid login always ends in a redirect, and an invalid one ends by clearing and
    ''' abandoning the session.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        lblStatus.Visible = True
        lblStatus.Text = ""
        txtMessage.Text = ""

        ' Trim makes an ID of only spaces count as empty.
        If txtID.Text.Trim = "" Then
            lblStatus.Text = "Status: Please enter a valid User ID."
            Exit Sub
        End If

        ' The agreement is required only while the panel and checkbox are visible, as set up by
        ' Page_Load.
        If pnlDisclaimer.Visible = True Then
            If chkDisclaimer.Visible = True Then
                If chkDisclaimer.Checked = False Then
                    lblStatus.Text = "You have not agreed to the below mentioned terms and conditions."
                    Exit Sub
                End If
            End If
        End If

        ' bValid becomes True only when gf_LoginValidateCode returns True.
        Dim bValid As Boolean = False
        ''To Display the reset password day left
        Dim dt_LastResetDate As Object
        '' Default day left by param
        Dim i_ResetDaysLeft As Integer

        ' Defaults passed to gf_CheckPasswordExpiration: the current time and 30 days.
        dt_LastResetDate = Now()
        i_ResetDaysLeft = 30

        '' Subscription validation message
        Dim ls_subscriptionValidationMsg As String = ""

        Dim ExpireMsg As String = ""

        ' The two message strings start empty and are read after the call to choose what the user
        ' sees.
        bValid = gf_LoginValidateCode(txtID.Text, txtPW.Text, ls_subscriptionValidationMsg, ExpireMsg)

        ' Every path inside this block ends in Response.Redirect with True, which ends the
        ' request. The message handling after End If therefore runs only for a failed login.
        If bValid = True Then
            ' Is Nothing = False means a connection is cached. Only then are the open and
            ' password-expiry checks done; otherwise a connection is built instead.
            If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection) Is Nothing = False Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                    If (CType(HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper, String) = "JET") Then
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                    End If
                End If

                ' An expired password sends the user to the main page with the forced-change flag
                ' set.
                If gf_CheckPasswordExpiration(dt_LastResetDate, i_ResetDaysLeft) = True Then
                    HttpContext.Current.Session("EnforcePasswordChange") = True
                    Response.Redirect("wbFrmMain.aspx?EnforcePasswordChange=True", True)
                Else
                    ''Bind the number of the days left for password expiration to session
                    If i_ResetDaysLeft - DateDiff(DateInterval.Day, CType(dt_LastResetDate, Date), Today) < 10 Then
                        HttpContext.Current.Session("ResetDaysLeft") = i_ResetDaysLeft - DateDiff(DateInterval.Day, CType(dt_LastResetDate, Date), Today)
                    End If
                End If
            Else
                ' Without a cached connection one is built here, and the password-expiry check is
                ' skipped for this login.
                gp_cnGlobal(True)
            End If

            ' Settings are reloaded after validation and before the view and account defaults
            ' steps.
            gp_LoadApplicationSettings()

            ' The first view pass always runs. The second, with True, runs only when the provider
            ' text matches "SQL".
            gp_OptimizeViews(False, False)

            If HttpContext.Current.Session("gs_DataProvider") & "".ToUpper() = "SQL" Then      'SQL Only
                gp_OptimizeViews(False, True)
            End If
            gp_LoadAccountDefaults()

            ' A non-empty subscription message is kept for the main page. An empty one clears any
            ' message left from before.
            If Not ls_subscriptionValidationMsg = "" Then
                Session("ReturnedSubscriptionValidationMsg") = ls_subscriptionValidationMsg
            Else
                'reset if validation is good
                Session("ReturnedSubscriptionValidationMsg") = Nothing
            End If

            Response.Redirect("wbFrmMain.aspx", True)
        End If
        ' A failed login with a subscription message has three outcomes. A message about being
        ' unable to validate the subscription redirects to the licence page. A message containing
        ' "\n" goes to Alert. Anything else is shown in the evaluation panel.
        If Not ls_subscriptionValidationMsg = "" Then
            If ls_subscriptionValidationMsg.Contains("Application is unable to validate your subscription") Then
                Session("ReturnedSubscriptionValidationMsg") = ls_subscriptionValidationMsg
                ' The relative path is written for the licence page, which sits under the Company
                ' folder.
                Session("ReturnURL") = "../Default.aspx"
                Response.Redirect("Company/frmlicense.aspx", True)
            ElseIf ls_subscriptionValidationMsg.Contains("\n") Then
                'Show all the messages in the session one msg box
                Alert.Show(ls_subscriptionValidationMsg, "", False, "", Page.Title)

            Else
                pnlEvalAlert.Visible = True
                lblStatus.Visible = False
                lblEvalMsg.Text = ls_subscriptionValidationMsg
                'Display the subscription validation message in evalaution panel
            End If
        End If
        ' Checked after the subscription branch, so an expiry message hides the evaluation panel
        ' and is shown in the status label instead.
        If Not ExpireMsg = "" Then
            pnlEvalAlert.Visible = False
            lblStatus.Visible = True
            lblStatus.Text = ExpireMsg
        End If
        ' The session is dropped after a failed login, so the next request rebuilds it in
        ' Page_Load.
        Session.Clear()
        Session.Abandon()

    End Sub

    ''' <summary>
    ''' Derives a three-part key from the company name and a product code. The name is trimmed and
    ''' upper-cased first. An empty name returns "". Otherwise, character codes are summed and the
    ''' smallest and largest are tracked, then three numbers are formed and joined with hyphens.
    ''' </summary>
    Private Function ff_GetRegistrationKey(ByVal coname As String, ByVal pdCode As String) As String
        'ReturnType     :   String
        'Arugments      :   coname 

        Dim sCoRegKey_Lows As Long
        Dim sCoRegKey_Indexes As Long
        Dim sCoRegKey_Representations As Long

        coname = UCase(coname)
        coname = Trim(coname)

        Dim i, cntalength, smallest, largest As Long
        Dim sumascodes As Long
        Dim Hascode As Integer
        Dim tempchar As String
        Dim tempascode As Long
        cntalength = Len(coname)

        If cntalength = 0 Then
            ff_GetRegistrationKey = ""
        Else
            'compute the sum of asc codes of all chars in coname
            For i = 1 To cntalength
                ' Mid takes i characters starting at position i, but Asc reads only the first of
                ' them, so each pass uses the i-th character.
                tempchar = Mid(coname, i, i)
                tempascode = Asc(tempchar)

                '---Modified V3.1
                If i = 1 Then
                    smallest = tempascode
                    largest = tempascode
                End If

                If smallest > tempascode Then
                    smallest = tempascode
                End If

                If largest < tempascode Then
                    largest = tempascode
                End If
                '---End of Modified

                sumascodes = sumascodes + tempascode
            Next

            'compute as first part of regkey code by calling REG_KEY
            Hascode = 300

            '---Modifed V3.1
            largest = largest + Len(coname) = Len(coname)
            smallest = smallest + Len(coname)
            '--- End of Modified

            sCoRegKey_Lows = (largest + smallest + Hascode) * 12
            ' This value ends up as the last part of the key, even though its variable name says
            ' Indexes.
            sCoRegKey_Indexes = (largest + smallest) * 13
            ' "ENT" is matched in upper case. For name "AB" the codes sum to 65 + 66 = 131, so ENT
            ' gives 300 × 75 + 25 + 131 = 22656 and any other code gives 300 × 69 + 50 + 131 =
            ' 20881.
            If UCase(pdCode) = "ENT" Then
                sCoRegKey_Representations = Hascode * 75 + 25 + sumascodes
            Else
                sCoRegKey_Representations = Hascode * 69 + 50 + sumascodes
            End If

            Dim sCoRegKey_Index, sCoRegKey_Rep, sCoRegKey_Low As String
            ' Str puts a leading space before non-negative numbers, which Trim removes.
            sCoRegKey_Index = Trim(Str(sCoRegKey_Representations))
            sCoRegKey_Low = Trim(Str(sCoRegKey_Lows))
            sCoRegKey_Rep = Trim(Str(sCoRegKey_Indexes))
            ' Parts are ordered low value, then the representation value, then the index value.
            ' The names sCoRegKey_Index and sCoRegKey_Rep hold the representation and index values
            ' respectively.
            ff_GetRegistrationKey = sCoRegKey_Low + "-" + sCoRegKey_Index + "-" + sCoRegKey_Rep
        End If

    End Function

    ''' <summary>
    ''' Looks up the supervisor's security settings string and reads its first character as a
    ''' number. Only "1" gives True. An empty string, "0", or a non-numeric first character such as
    ''' "Y" gives False.
    ''' </summary>
    Private Function fp_IsBQSecurityOn() As Boolean
        'This function check if the user turn on the security in BQS
        'Table is set Yes, return True
        Dim ls_Security As String
        Dim li_Security As Short

        ls_Security = gf_GetSecuritySettings(0, "SUPERVISOR", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), True, False)
        If Not ls_Security = "" Then
            Try
                li_Security = CType(Left(ls_Security, 1), Short)
            Catch
                li_Security = 0
            End Try
            If li_Security = 1 Then
                fp_IsBQSecurityOn = True
            Else
                fp_IsBQSecurityOn = False
            End If
        Else
            fp_IsBQSecurityOn = False
        End If
    End Function
    ''' <summary>
    ''' On Error Resume Next means that if no connection is cached, the failed Close is ignored and
    ''' the session entry is still set to Nothing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        'Terminates all active database connections and deletes all unrecoverable transactions.
        CType(Session("cnGlobal"), Object).Close()
        Session("cnGlobal") = Nothing

    End Sub

    ''' <summary>
    ''' Loads default activity codes and the record limit through gf_GetSettings. Each call passes a
    ''' fallback value, such as "10000" or "GEN:VAC", for when the setting is absent. The
    ''' last-invoice number is loaded first through gp_GetLastInvNum.
    ''' </summary>
    Private Sub fp_GetWebiSettings()
        'Desc: This sub will get all the settings information from WEBI_3 table

        Dim ls_UserID As String = UCase(Session("gs_UserID"))
        gp_GetLastInvNum(Session, -1)
        'One Variable at a time from WEBI_3 table.

        'to check and get the max qty supported by browser
        'this is recomended to set below 11000 for IE4
        HttpContext.Current.Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "10000", False, "")

        ''Time2000 code starts
        ''The Time2000 code after Active X conversion, has taken out to support the new code from 1.3.4, called LoadTimeLock
        HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        ' Sick, holiday and compensatory activity codes follow the same pattern, each with its own
        ' GEN: default.
        HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")
    End Sub

    ''' <summary>
    ''' Reads the same activity codes and the decimal-place count straight from the parameter table.
    ''' Each session value is set to its default before its query, so a missing table, a failed
    ''' query or a blank value leaves that default in place.
    ''' </summary>
    Sub fp_GetCustomActivities()
        Dim ls_SQL As String = ""
        Dim lsMultiCurrency As String
        HttpContext.Current.Session("gs_DefaultGENCOMP") = "GEN:COMP" 'in case table is not exists 
        Try
            ls_SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            lsMultiCurrency = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not lsMultiCurrency.Trim = "" Then
                HttpContext.Current.Session("gs_DefaultGENCOMP") = lsMultiCurrency
            End If
        Catch
        End Try

        HttpContext.Current.Session("gs_DefaultGENHOL") = "GEN:HOL" 'in case table is not exists 
        Try
            ls_SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            lsMultiCurrency = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not lsMultiCurrency.Trim = "" Then
                HttpContext.Current.Session("gs_DefaultGENHOL") = lsMultiCurrency
            End If
        Catch

        End Try

        HttpContext.Current.Session("gs_DefaultGENSICK") = "GEN:SICK" 'in case table is not exists 
        Try
            ls_SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            lsMultiCurrency = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not lsMultiCurrency.Trim = "" Then
                HttpContext.Current.Session("gs_DefaultGENSICK") = lsMultiCurrency
            End If
        Catch

        End Try

        HttpContext.Current.Session("gs_DefaultGENVAC") = "GEN:VAC" 'in case table is not exists 
        Try
            ls_SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            lsMultiCurrency = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not lsMultiCurrency.Trim = "" Then
                HttpContext.Current.Session("gs_DefaultGENVAC") = lsMultiCurrency
            End If
        Catch

        End Try

        ' The decimal count defaults to 2. For example, "4" gives 4, while "abc" makes CInt throw;
        ' the throw is caught, and 2 stays.
        HttpContext.Current.Session("No_Decimals") = CInt(2) 'in case table is not exists 
        Try
            ls_SQL = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            lsMultiCurrency = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not lsMultiCurrency.Trim = "" Then
                HttpContext.Current.Session("No_Decimals") = CInt(lsMultiCurrency)
            End If
        Catch

        End Try


    End Sub

    ''' <summary>
    ''' The return URL is relative to the licence page's Company folder, which is why it steps up
    ''' one level.
    ''' </summary>
    Protected Sub lnkLicense_Click(sender As Object, e As EventArgs) Handles lnkLicense.Click
        HttpContext.Current.Session("ReturnURL") = "../Default.aspx"
        Response.Redirect("Company/frmlicense.aspx", True)
    End Sub

    ''' <summary>
    ''' Runs only for a local request with Show=TRUE, compared in upper case. It writes the request,
    ''' process and page identities as HTML. The Finally always ends the response, whether or not
    ''' writing succeeded.
    ''' </summary>
    Private Sub fp_DebugUserEnvironment()
        If Request.IsLocal AndAlso Not Request.QueryString("Show") Is Nothing AndAlso
            Request.QueryString("Show").ToUpper = "TRUE" Then
            Try
                Try
                    Response.Write("<DIV>")
                    Response.Write("Request LogonUserIdentity VARIABLE -------------------------")
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Name: " + Request.LogonUserIdentity.Name)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity User: " + Request.LogonUserIdentity.User.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Owner: " + Request.LogonUserIdentity.Owner.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<BR>Environment Username: " + Environment.UserName.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Environment User Domain Name: " + Environment.UserDomainName.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("Page User Identity VARIABLE----------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<br>Page User Identity Name: " + Page.User.Identity.Name.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Page User IsAuthenticated: " + Page.User.Identity.IsAuthenticated.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Page User AuthenticationType: " + Page.User.Identity.AuthenticationType.ToString)
                    Response.Write("<DIV>")
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("<DIV>")
                Catch ex As NullReferenceException
                    Response.Write("Error")
                End Try
            Finally
                Response.End()
            End Try
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Fills host-mode session values with fixed identifiers, then sets up the custom and export
    ''' paths the same way Page_Load does. The difference is that the export folder gets the DBID as
    ''' a subfolder.
    ''' </summary>
    Private Sub SetTestEnvironmentForHostMode()
        HttpContext.Current.Session("Mode") = "HOST"
        HttpContext.Current.Session("DBID") = "D4E186FE-BFCC-4844-802B-7DD319F6D5BD"
        HttpContext.Current.Session("SID") = "192.168.13.17\SQLExpress"
        HttpContext.Current.Session("actID") = "5B669E16-5ED1-4289-BF23-462FDAAD1D90" 'Current Account ID
        HttpContext.Current.Session("adID") = "1D15A02B-3A7B-4DEC-A8B4-6E3AEFE48701" 'Current Account ID
        HttpContext.Current.Session("LicKey") = ""

        HttpContext.Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", CType(HttpContext.Current.Session("gs_SettingPath"), String))
        If HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
            HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("InvoicesPath") & ""
            HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("ReportsPath") & ""
        Else
            HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
            HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
            If Not IO.Directory.Exists(HttpContext.Current.Session("CustomInvoiceReportsPath")) Then
                Try
                    IO.Directory.CreateDirectory(HttpContext.Current.Session("CustomInvoiceReportsPath"))
                Catch ex As Exception
                End Try
            End If
        End If
        '''' Set All the Report export path 
        HttpContext.Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode",
                                                                             CType(HttpContext.Current.Session("gs_SettingPath"), String))
        ' For example, a setting ending in "\" and one without it both lead to the setting's
        ' folder plus a DBID subfolder. An empty setting uses the application's ReportExports
        ' folder with no subfolder.
        Dim strReportExportsPath As String = CType(HttpContext.Current.Session("gs_ReportExportsPath") & "", String)
        If strReportExportsPath = "" Then
            strReportExportsPath = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
            'Ex : C:\BQOnline Deployment\ReportExports\1DSFSD664DDF7\ as there will nothing inside ReportExports folder, no need of Host DBID as subfolder
        ElseIf strReportExportsPath.EndsWith("\") Then
            strReportExportsPath = CType(HttpContext.Current.Session("gs_ReportExportsPath") & HttpContext.Current.Session("DBID"), String)
        Else
            strReportExportsPath = CType(HttpContext.Current.Session("gs_ReportExportsPath") & "\" & HttpContext.Current.Session("DBID"), String)
        End If

        ' Creates the folder when missing. A failed create is ignored.
        If Not IO.Directory.Exists(strReportExportsPath) Then
            'If folder not exists create one
            Try
                IO.Directory.CreateDirectory(strReportExportsPath)
            Catch ex As Exception
            End Try
        End If
    End Sub
 
End Class
