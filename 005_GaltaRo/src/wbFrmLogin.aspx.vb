Imports System.Web
Imports System.Web.UI

Partial Public Class wbFrmLogin
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' The designer hook runs during Init, before Page_Load, and InitializeComponent is empty here,
    ''' so this step adds no state of its own.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds every session value the report pages use, from a query string the calling application
    ''' encrypts. In HOST mode the decrypted MagicString names the server, database, account and
    ''' licence, and this method connects and loads company, date, currency and folder settings.
    ''' Otherwise the decrypted ReportCenterParams supply the provider, connection string and user.
    ''' Any request that fails a check is ended with a message through Response.End, so no later
    ''' step runs for it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ls_DBID, ls_SID, ls_actID, ls_adID As String
        Dim ls_ConnectString As String
        Dim lnCollection As Specialized.NameValueCollection
        ' Runs on every request, postbacks included, and before the parameter check below.
        mdlReportCenterConnector.gp_ConnectToReportCenter()
        ' Only a first load without ReportCenterParams is stopped; postbacks pass this check even
        ' when the parameter is absent.
        If Not IsPostBack AndAlso Request.QueryString("ReportCenterParams") Is Nothing Then
            HttpContext.Current.Response.Write("Report Center Application needs be called by another application - ReportCenterParams value is missing")
            ' Response.End stops page processing here, so nothing further in Page_Load runs for
            ' this request.
            HttpContext.Current.Response.End()
        End If


        ' A missing HostMode key and a HostMode that converts to False both give the same non-host
        ' values: blank Mode, the Web Suite help page and the name "Web Suite".
        If (Not System.Configuration.ConfigurationManager.AppSettings("HostMode") Is Nothing) Then
            ' CBool accepts True/False text; text it cannot convert raises an exception, which
            ' this method does not catch.
            If CBool(System.Configuration.ConfigurationManager.AppSettings("HostMode")) Then
                HttpContext.Current.Session("Mode") = "HOST"
                HttpContext.Current.Session("HelpFileLink") = "WebiHelp/billquickonline.htm"
                ' In host mode the product name comes from the MyProductName setting, and the
                ' error pages below put it at the start of their messages.
                Session("gs_MyProductName") = System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString()
            Else
                HttpContext.Current.Session("Mode") = ""
                HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
                Session("gs_MyProductName") = "Web Suite"
            End If
        Else
            HttpContext.Current.Session("Mode") = ""
            HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
            Session("gs_MyProductName") = "Web Suite"
        End If


        ' The timeout is set only on the first load, as the raw config text or as the integer 30
        ' when the key is absent; postbacks keep the stored value.
        If Not IsPostBack Then
            If Not System.Configuration.ConfigurationManager.AppSettings("BQCommandTimeOut") Is Nothing Then
                Session("BQCommandTimeOut") = System.Configuration.ConfigurationManager.AppSettings("BQCommandTimeOut")
            Else
                Session("BQCommandTimeOut") = 30
            End If
        End If

        ' Reset to False on every request, whatever mode follows.
        Session("IsSQL2000") = False

        ' Mode was set just above, so this branch depends only on HostMode and not on the query
        ' string.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            Dim ls_Message As String
            Dim ls_URL As String
            Dim ls_help_Message As String

            ''SET UP TRADING PARTNER APPLICATION
            If Not Request.QueryString Is Nothing AndAlso Request.QueryString.Count > 0 Then
                ' Any query string at all enters this branch; with an empty one the request is
                ' redirected to HostAppURL instead. MagicString is decrypted and then parsed with
                ' the same name=value&... rules as a URL query.
                ls_ConnectString = Request.QueryString("MagicString")
                ls_ConnectString = DoDecryptSafeMode(ls_ConnectString)
                lnCollection = HttpUtility.ParseQueryString(ls_ConnectString)

                ' GetValues returns Nothing for a missing key, and the If turns that into "". For
                ' a repeated key only the first value is kept, so "DBID=a&DBID=b" gives "a".
                ls_DBID = If(lnCollection.GetValues("DBID") IsNot Nothing, lnCollection.GetValues("DBID")(0), "")
                ls_SID = If(lnCollection.GetValues("SID") IsNot Nothing, lnCollection.GetValues("SID")(0), "")

                ' Both DBID and SID must be non-empty. If either is missing, none of the host
                ' setup runs and control falls through to the shared code after the mode branch.
                If ls_DBID <> "" And ls_SID <> "" Then
                    HttpContext.Current.Session("DBID") = ls_DBID
                    HttpContext.Current.Session("SID") = ls_SID
                    HttpContext.Current.Session("actID") = If(lnCollection.GetValues("actID") IsNot Nothing, lnCollection.GetValues("actID")(0), "")
                    HttpContext.Current.Session("adID") = If(lnCollection.GetValues("adID") IsNot Nothing, lnCollection.GetValues("adID")(0), "")
                    HttpContext.Current.Session("LicKey") = If(lnCollection.GetValues("LicKey") IsNot Nothing, lnCollection.GetValues("LicKey")(0), "")

                    ' "BQOP" selects the PRO flavour, and every other key, including an empty or
                    ' absent one, selects ENT.
                    Select Case HttpContext.Current.Session("LicKey")
                        Case "BQOP"
                            gs_ProdFlavor = "PRO"
                        Case "BQOE", "BQOEPlus"
                            gs_ProdFlavor = "ENT"

                        Case Else
                            gs_ProdFlavor = "ENT"
                    End Select

                    HttpContext.Current.Session("NumOfLicUser") = If(lnCollection.GetValues("NumOfLicUser") IsNot Nothing, lnCollection.GetValues("NumOfLicUser")(0), "")
                    ' An absent or empty NumOfLicUser gives 2000 paid users; "5" gives 5. The
                    ' session entry is then overwritten with the numeric value, so later readers
                    ' see a number and not the raw text.
                    If HttpContext.Current.Session("NumOfLicUser") = "" Then
                        gvi_NumOfPaidUsers = 2000
                    Else
                        gvi_NumOfPaidUsers = HttpContext.Current.Session("NumOfLicUser")
                    End If

                    HttpContext.Current.Session("NumOfLicUser") = gvi_NumOfPaidUsers


                    ' These two flags are stored as the text "False" and "True" when the decrypted
                    ' string leaves them out, not as Boolean values.
                    HttpContext.Current.Session("EvaluateBQOSampleDBView") = If(lnCollection.GetValues("EvaluateBQOSampleDBView") IsNot Nothing, lnCollection.GetValues("EvaluateBQOSampleDBView")(0), "False")
                    HttpContext.Current.Session("QBSyncEnabled") = If(lnCollection.GetValues("QBSyncEnabled") IsNot Nothing, lnCollection.GetValues("QBSyncEnabled")(0), "True")

                    'make true connection
                    ''for Host mode it is always SQL native
                    HttpContext.Current.Session("gs_DataProvider") = "SQL"

                    Dim lcn As OleDbConnection

                    ' The server name repeats SID and the catalog repeats DBID, both already
                    ' checked to be non-empty above.
                    HttpContext.Current.Session("gs_ServerName") = If(lnCollection.GetValues("SID") IsNot Nothing, lnCollection.GetValues("SID")(0), "")
                    HttpContext.Current.Session("gs_InitialCatalog") = If(lnCollection.GetValues("DBID") IsNot Nothing, lnCollection.GetValues("DBID")(0), "")
                    HttpContext.Current.Session("gs_saUID") = "BillQuickSQL"
                    HttpContext.Current.Session("gs_saPWD") = "<sql-password>"

                    ' Four strings are built from the same parts: an OLE DB form and a SqlClient
                    ' form, each with and without the password. The password-free forms are the
                    ' ones shown in error messages and compared against the cached connection
                    ' below.
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" + CStr(HttpContext.Current.Session("gs_ServerName")) + _
                                                            ";Initial Catalog=" + CStr(HttpContext.Current.Session("gs_InitialCatalog")) + _
                                                            ";User ID=" + CStr(HttpContext.Current.Session("gs_saUID")) + _
                                                            ";Password=" + CStr(HttpContext.Current.Session("gs_saPWD"))

                    ' The trailing ";" is part of the text that the cached connection's
                    ' ConnectionString must equal exactly for that connection to be reused.
                    HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" + CStr(HttpContext.Current.Session("gs_ServerName")) + _
                                                  ";Initial Catalog=" + CStr(HttpContext.Current.Session("gs_InitialCatalog")) + _
                                                  ";User ID=" + CStr(HttpContext.Current.Session("gs_saUID")) + ";"

                    HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" + CStr(HttpContext.Current.Session("gs_ServerName")) + _
                                                                                ";Initial Catalog=" + CStr(HttpContext.Current.Session("gs_InitialCatalog")) + _
                                                                                ";User ID=" + CStr(HttpContext.Current.Session("gs_saUID")) + _
                                                                                ";Password=" + CStr(HttpContext.Current.Session("gs_saPWD"))

                    HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" + CStr(HttpContext.Current.Session("gs_ServerName")) + _
                      ";Initial Catalog=" + CStr(HttpContext.Current.Session("gs_InitialCatalog")) + _
                      ";User ID=" + CStr(HttpContext.Current.Session("gs_saUID")) + ";"


                    ' A cached connection is reused only when its connection string equals the
                    ' password-free OLE DB string. A cached connection for any other server or
                    ' database is replaced by a new one, and with no cache a new one is created.
                    If Not HttpContext.Current.Session("cnGlobal") Is Nothing Then
                        If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                            ''ensure connection is open
                            If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                                Try
                                    ' Open runs only for the JET provider. The provider was set to
                                    ' "SQL" above, so in this branch the connection is left in
                                    ' whatever state it had.
                                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                                    End If

                                Catch ex As Exception

                                    ' The error page shows the product name, the password-free
                                    ' connection string, and the exception's message, stack trace
                                    ' and source, with an empty link and the admin page from
                                    ' session.
                                    ls_Message = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    ls_Message += "Database Connection String : " + CStr(HttpContext.Current.Session("gs_ConnectStringWithoutPassword")) + "<BR>"
                                    ls_Message += "Error Message:-  " + ex.Message + "<BR>"
                                    ls_Message += "Error Stack Trace :-  " + ex.StackTrace + "<BR>"
                                    ls_Message += "Error Source :-  " + ex.Source + "<BR><BR><BR>"

                                    ls_URL = ""
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_URL, HttpContext.Current.Session("strAdminPage")))
                                    HttpContext.Current.Response.End()
                                End Try
                            End If
                        Else

                            ' The new connection uses the full OLE DB string with the password. It
                            ' is stored in cnGlobal only if the guarded Open raises no
                            ' OleDbException.
                            lcn = New OleDbConnection(CStr(HttpContext.Current.Session("gs_ConnectString")))
                            Try
                                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    lcn.Open()
                                End If
                                ' Replacing cnGlobal here is what lets the next request match and
                                ' reuse it through the comparison above.
                                HttpContext.Current.Session("cnGlobal") = lcn
                            Catch oExcep As OleDbException
                                ls_Message = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                ls_Message = ls_Message + "Database Connection String : " + CStr(HttpContext.Current.Session("gs_ConnectStringWithoutPassword")) + "<BR>"
                                ls_Message = ls_Message + "Error Message:-  " + oExcep.Message + "<BR>"
                                ls_Message = ls_Message + "Error Stack Trace :-  " + oExcep.StackTrace + "<BR>"
                                ls_Message = ls_Message + "Error Source :-  " + oExcep.Source + "<BR><BR><BR>"

                                ls_URL = ""
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_URL, HttpContext.Current.Session("strAdminPage")))
                                HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' No cached connection exists yet; this path is the same as the
                        ' replacement path above but catches any exception, not just OLE DB ones.
                        lcn = New OleDbConnection(CStr(HttpContext.Current.Session("gs_ConnectString")))
                        Try
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                lcn.Open()
                            End If
                            ' Reached only when no exception was raised, so cnGlobal is never set
                            ' to a connection whose guarded Open failed.
                            HttpContext.Current.Session("cnGlobal") = lcn
                        Catch oExcep As OleDbException
                            'problem with open password protected dbase file
                            'showing incorrect error msg 
                            If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                                ' Only exception messages containing these exact phrases, compared
                                ' in lower case, get the password-specific page. Any other message
                                ' falls through to the generic report below.
                                If oExcep.Message.ToLower.Contains("not a valid password") Then
                                    ls_Message = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    ls_Message = ls_Message + "Database Connection String : " + CStr(HttpContext.Current.Session("gs_ConnectStringWithoutPassword")) + "<BR>"
                                    ls_Message = ls_Message & "Your data file password is incorrect. "

                                    ls_help_Message = "If you are administrator, please click on below link and open your existing data file."""
                                    ls_help_Message &= "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                                    ' The help text takes the place of the link argument that the
                                    ' generic messages pass as "".
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_help_Message, HttpContext.Current.Session("strAdminPage")))
                                    HttpContext.Current.Response.End()
                                End If
                            Else
                                ' For a non-JET provider, a SQL login failure is reported as a
                                ' wrong database password, with the same admin-page link.
                                If oExcep.Message.ToLower.Contains("login failed for user") Then
                                    'problem with open sql password
                                    ls_Message = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    ls_Message = ls_Message + "Database Connection String : " + CStr(HttpContext.Current.Session("gs_ConnectStringWithoutPassword")) + "<BR>"
                                    ls_Message = ls_Message & "Your database password is incorrect. "

                                    ls_help_Message = "If you are administrator, please click on below link and open your existing data file."""
                                    ls_help_Message &= "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"

                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_help_Message, HttpContext.Current.Session("strAdminPage")))
                                    HttpContext.Current.Response.End()
                                End If
                            End If

                            ' Generic report for an OleDbException that matched neither phrase;
                            ' the two tailored pages above end the response before reaching this
                            ' point.
                            ls_Message = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_Message = ls_Message + "Database Connection String : " + CStr(HttpContext.Current.Session("gs_ConnectStringWithoutPassword")) + "<BR>"
                            ls_Message = ls_Message + "Error Message:-  " + oExcep.Message + "<BR>"
                            ls_Message = ls_Message + "Error Stack Trace :-  " + oExcep.StackTrace + "<BR>"
                            ls_Message = ls_Message + "Error Source :-  " + oExcep.Source + "<BR><BR><BR>"

                            ls_URL = ""
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_URL, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        Catch ex As Exception
                            ls_Message = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_Message = ls_Message + "Database Connection String : " + CStr(HttpContext.Current.Session("gs_ConnectStringWithoutPassword")) + "<BR>"
                            ls_Message = ls_Message + "Error Message:-  " + ex.Message + "<BR>"
                            ls_Message = ls_Message + "Error Stack Trace :-  " + ex.StackTrace + "<BR>"
                            ls_Message = ls_Message + "Error Source :-  " + ex.Source + "<BR><BR><BR>"

                            ls_URL = ""
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_Message, ls_URL, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try

                    End If

                    ' Comes before the account lookup, which reads Session("cnGlobalHost") as a
                    ' SqlConnection.
                    gp_cnGlobalHost(True)

                    'get owner status - host mode
                    Dim ls_sql As String = "SELECT adEmail, IsOwner FROM AccountDetail "
                    ' The adID is wrapped in braces and each single quote is doubled, so an adID
                    ' of ab'c becomes '{ab''c}' in the statement.
                    ls_sql += " WHERE adID ='{" & Replace(CStr(Session("adID")), "'", "''") & "}';"
                    ' This query goes through the SqlClient connection, while the company queries
                    ' below use the OLE DB connection in cnGlobal.
                    Dim ldt_AccDetail As DataTable = gf_GetDataTableSQLNative(CType(Session("cnGlobalHost"), SqlClient.SqlConnection), ls_sql, 1, 1000, 1000, True)
                    ''Store Owner Login info in the current session
                    HttpContext.Current.Session("IsOwner") = 0
                    ' IsOwner stays 0 and adEmail stays unchanged when the lookup returns Nothing;
                    ' otherwise the first row supplies both.
                    If Not ldt_AccDetail Is Nothing Then
                        Session("adEmail") = ldt_AccDetail.Rows(0)("adEmail")
                        Session("IsOwner") = ldt_AccDetail.Rows(0)("IsOwner")
                    End If

                    'get company name from company table / hostconn is not set yet
                    Dim ls_IniSQL As String
                    Dim ls_WhatVal As String

                    ls_IniSQL = "SELECT CoName FROM Company;"

                    ' A blank company name is stored as "".
                    ls_WhatVal = gf_ExecuteQueryScalar(ls_IniSQL, CType(Session("cnGlobal"), OleDbConnection))
                    If ls_WhatVal = "" Then
                        Session("gs_Coname") = ""
                    Else
                        Session("gs_Coname") = ls_WhatVal
                    End If

                    'set company variables (afterwards)
                    gp_SetCompanyInfoSession()

                    Try
                        ' The latest closing date is stored as a Date. A blank result gives
                        ' 01/01/1900, parsed by CDate under the current culture. Any exception
                        ' leaves the session value as it was.
                        ls_WhatVal = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company", CType(Session("cnGlobal"), OleDbConnection))
                        If ls_WhatVal.Trim() <> "" Then
                            HttpContext.Current.Session("gs_ClosingDate") = CDate(ls_WhatVal)
                        Else
                            HttpContext.Current.Session("gs_ClosingDate") = CDate("01/01/1900")
                        End If
                    Catch
                        'do nothing
                    End Try

                    Try
                        ' A blank fiscal-year begin date is still passed, as "", to
                        ' gf_GetCurrentFiscalYearStartDate instead of being skipped.
                        ls_WhatVal = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        If ls_WhatVal.Trim() <> "" Then
                            HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(ls_WhatVal)
                        Else
                            'Force default date to current date
                            HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                        End If
                    Catch
                        'do nothing
                    End Try

                    Try
                        ' JET and SQL need different SQL text. The SQL form converts the
                        ' CurrencyID to text so that MAX can be applied and its result can be
                        ' quoted as a braced string in the next query.
                        If HttpContext.Current.Session("gs_DataProvider").ToUpper() = "JET" Then
                            ls_WhatVal = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        Else
                            ls_WhatVal = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        End If


                        ' Both an empty currency ID and an empty symbol lookup fall back to the
                        ' currency symbol of the server's current culture.
                        If ls_WhatVal <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToUpper() = "JET" Then
                                ls_WhatVal = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & ls_WhatVal & "}}", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            Else
                                ls_WhatVal = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & ls_WhatVal & "}'", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            End If

                            If ls_WhatVal.Trim() <> "" Then
                                HttpContext.Current.Session("gs_CoCurrencySymbol") = ls_WhatVal
                            Else
                                'make company currency symbol same as home currency symbol 
                                HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                            End If
                        Else
                            'make company currency symbol same as home currency symbol 
                            HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                        End If

                    Catch ex As Exception
                        ' Unlike the neighbouring blocks, a failure here is passed to
                        ' gp_ExceptionHandler instead of being ignored, and the symbol may be left
                        ' unset.
                        gp_ExceptionHandler(ex, False)
                    End Try

                    Dim ls_Date As String = ""

                    ''Reason : Date From was not working properly, so the calculation of Min Date was modified

                    ls_Date = "SELECT MIN(MinDate)  AS [Date] FROM ( "
                    ls_Date += "SELECT Min(ELDate) AS MinDate from ExpenseLog "
                    ls_Date += "UNION ALL "
                    ls_Date += "select Min(TEDAte) AS MinDate from TimeEntry "
                    ls_Date += "UNION ALL "
                    ls_Date += "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
                    ls_Date += "UNION ALL "
                    ls_Date += "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"

                    ls_Date = gf_ExecuteQueryScalar(ls_Date, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                    'Check whether the record returns a valid date value or not if date exists then intialize gd_fromDate
                    If ls_Date <> "" Then
                        ' An earliest date in any year before the current one gives 1 January of
                        ' that year. A date in the current year or later, or no date at all, gives
                        ' 1 January 1970.
                        If CDate(ls_Date).Year <= (Today.Year - 1) Then
                            HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CDate(ls_Date).Year))
                        Else
                            HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                        End If
                    Else
                        'Set the default FROm date value initial value
                        HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                    End If

                    ' "$" is the default; it is replaced only by a non-blank symbol from the
                    ' Company-to-CurrencyMultiplier join, and query failures keep it.
                    HttpContext.Current.Session("HomeCurrencySymbol") = "$"
                    Try
                        ls_WhatVal = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        If ls_WhatVal.Trim() <> "" Then
                            HttpContext.Current.Session("HomeCurrencySymbol") = ls_WhatVal
                        End If
                    Catch
                        'do nothing
                    End Try

                    ' Intialize global variables for Web App version
                    gp_InitializeGlobilization()

                    'Set The Current Language & Culture Information
                    gp_SetCultureSessions()

                    ' Comes before the settings reads below, which all pass
                    ' Session("gs_SettingPath").
                    gp_InitializeSettingsFilePath()

                    ' DisplayExceptions stays 0 unless ShowErrors is non-blank; a non-blank value
                    ' is stored as the raw text.
                    HttpContext.Current.Session("DisplayExceptions") = 0
                    Try
                        ls_WhatVal = ff_GetSettings("APPSETTINGS", "ShowErrors", CStr(Session("gs_SettingPath")))
                        If ls_WhatVal.Trim() <> "" Then
                            HttpContext.Current.Session("DisplayExceptions") = ls_WhatVal
                        Else
                            HttpContext.Current.Session("DisplayExceptions") = 0
                        End If
                    Catch
                        'do nothing
                    End Try


                    ' -- gets the settings for FileAttachmentPath
                    Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", CStr(Session("gs_SettingPath")))

                    ' The database name is always added as a subfolder, so attachments are kept
                    ' apart per database. With "X:\Files" and catalog Db1 the path becomes
                    ' "X:\Files\Db1", and "X:\Files\" gives the same result.
                    If Not Session("LinkedFilePath").ToString.EndsWith("\") Then
                        ' Linked file path is not ending with "\". 
                        ' then append "\" to the linked file path
                        Session("LinkedFilePath") += "\" & HttpContext.Current.Session("gs_InitialCatalog")
                    Else
                        Session("LinkedFilePath") += HttpContext.Current.Session("gs_InitialCatalog")
                    End If

                    ' Failure to create the folder is ignored; the path stays in session whether
                    ' or not the folder exists.
                    If Not System.IO.Directory.Exists(CStr(Session("LinkedFilePath"))) Then
                        Try
                            System.IO.Directory.CreateDirectory(CStr(Session("LinkedFilePath")))
                        Catch
                            'do nothing
                        End Try
                    End If


                    ' -- gets the settings for Reports path

                    HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", CStr(HttpContext.Current.Session("gs_SettingPath")))

                    ' A configured ReportsPath that does not exist is replaced by the Reports
                    ' folder under this page's directory. That fallback is also written back to
                    ' the settings, so the next read finds it.
                    If Not System.IO.Directory.Exists(CStr(HttpContext.Current.Session("ReportsPath"))) Then
                        HttpContext.Current.Session("ReportsPath") = HttpContext.Current.Server.MapPath(".") + "\Reports"
                        ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath(".") + "\Reports", HttpContext.Current.Session("gs_SettingPath"))
                    End If


                    ' -- gets the settings for Invoices path

                    HttpContext.Current.Session("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", CStr(HttpContext.Current.Session("gs_SettingPath")))

                    ' InvoicesPath follows the same rule as ReportsPath, falling back to an
                    ' Invoices folder and saving that fallback to the settings.
                    If Not System.IO.Directory.Exists(CStr(HttpContext.Current.Session("InvoicesPath"))) Then
                        HttpContext.Current.Session("InvoicesPath") = HttpContext.Current.Server.MapPath(".") + "\Invoices"
                        ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") + "\Invoices", HttpContext.Current.Session("gs_SettingPath"))
                    End If

                    ' With no custom path, the custom invoice and report paths copy InvoicesPath
                    ' and ReportsPath. Otherwise both point to the one custom folder, which is
                    ' created if missing. Appending "" turns a Nothing session value into "".
                    HttpContext.Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", CStr(HttpContext.Current.Session("gs_SettingPath")))
                    If HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
                        HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("InvoicesPath") & ""
                        HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("ReportsPath") & ""
                    Else
                        HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                        HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""

                        If Not System.IO.Directory.Exists(CStr(HttpContext.Current.Session("CustomInvoiceReportsPath"))) Then
                            Try
                                System.IO.Directory.CreateDirectory(CStr(HttpContext.Current.Session("CustomInvoiceReportsPath")))
                            Catch
                                'do nothing
                            End Try
                        End If
                    End If

                    ' The host-specific exports setting is used as given. When it is empty,
                    ' ReportExports\ under the application root is used, and either way the folder
                    ' is created when absent.
                    HttpContext.Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode", CStr(HttpContext.Current.Session("gs_SettingPath")))
                    If HttpContext.Current.Session("gs_ReportExportsPath") = "" Then
                        HttpContext.Current.Session("gs_ReportExportsPath") = (HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\")
                    End If


                    If Not System.IO.Directory.Exists(CStr(HttpContext.Current.Session("gs_ReportExportsPath"))) Then
                        Try
                            System.IO.Directory.CreateDirectory(CStr(HttpContext.Current.Session("gs_ReportExportsPath")))
                        Catch
                            'do nothing
                        End Try
                    End If

                    ' Stores the ASP.NET session ID; the shared first-load code below stores it
                    ' again.
                    HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

                    'Load All the global variables
                    gp_LoadApplicationSettings()

                    ' Called last in host setup, after every session value above has been set.
                    gp_LaunchMainPageForHost()

                End If
            Else
                ' Reached only when the request has no query string at all. Passing True to
                ' Redirect ends this response.
                Dim urlHostRedirect As String = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString()
                Response.Redirect(urlHostRedirect, True)
            End If

        Else
            ' Outside host mode, Mode is set to "" again before the shared code.
            HttpContext.Current.Session("Mode") = ""
        End If

        ' Runs in both modes; in host mode this is the second call on the same request.
        gp_InitializeSettingsFilePath()

        If Not Page.IsPostBack Then

            ' The rest runs only on first load, so postbacks keep the connection and user set
            ' earlier in the session.
            HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

            Dim user As String
            Dim dbProvider As String
            Dim dbConnect As String
            Dim lsConnection As String
            Dim IsSecurityOn As String

            ' This is the same parameter the opening check tests. A missing value ends the
            ' response, and so does one that decrypts to "".
            lsConnection = Request.QueryString("ReportCenterParams")
            If lsConnection Is Nothing Then
                Response.Write("Report Center Application needs calling application")
                Response.End()
            End If

            lsConnection = DoDecryptSafeMode(lsConnection)

            If lsConnection = "" Then
                Response.Write("Report Center Application needs calling application")
                Response.End()
            End If
            Dim coll As Specialized.NameValueCollection
            coll = HttpUtility.ParseQueryString(lsConnection)

            ' Missing keys become "", and repeated keys keep only their first value, as in the
            ' host branch.
            dbProvider = If(coll.GetValues("DataProvider") IsNot Nothing, coll.GetValues("DataProvider")(0), "")
            dbConnect = If(coll.GetValues("DBConString") IsNot Nothing, coll.GetValues("DBConString")(0), "")
            IsSecurityOn = If(coll.GetValues("IsSecurityOn") IsNot Nothing, coll.GetValues("IsSecurityOn")(0), "")
            user = If(coll.GetValues("UserID") IsNot Nothing, coll.GetValues("UserID")(0), "")

            Dim ls_CurrentCulture As String = If(coll.GetValues("currentCulture") IsNot Nothing, coll.GetValues("currentCulture")(0), "")

            'Specify the Data Provider for the connection string
            HttpContext.Current.Session("gs_DataProvider") = dbProvider

            ' The provider is compared case-insensitively. With "SQL" the connection string goes
            ' under the SqlClient key; any other provider, including "", stores it under the OLE
            ' DB key.
            If (UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL") Then
                HttpContext.Current.Session("gs_ConnectStringSQLNative") = dbConnect
            Else
                HttpContext.Current.Session("gs_ConnectString") = dbConnect
            End If

            'UserID fetched from the parameters is stored in the userID session variable
            HttpContext.Current.Session("gs_UserID") = user

            ' Runs only after the provider, connection string and user ID have been stored in
            ' session.
            gp_cnGlobal(True)

            ' Loadsettings
            gp_LoadApplicationSettings()

        End If

    End Sub

#Region " Private methods "

    ''' <summary>
    ''' Derives a three-part key "A-B-C" from a company name and a product code. A is (max +
    ''' adjusted min + 300) × 12, B comes from the product code plus the sum of the character codes,
    ''' and C is (max + adjusted min) × 13. The name is upper-cased and trimmed first, so case and
    ''' outer spaces do not change the key. An empty name returns "".
    ''' </summary>
    Private Function ff_GetRegistrationKey(ByVal coname As String, ByVal pdCode As String) As String
        Dim x_val, y_val As Long
        Dim x_key, y_key, nameNum As Long
        Dim nameVal, rk, ky As String
        Dim lenghtOfName, tmp_val, tmp_val2 As Long
        Dim tmp_chr As String
        Dim i As Long
        Dim offset As Integer

        coname = UCase(coname)
        coname = Trim(coname)

        lenghtOfName = Len(coname)
        If lenghtOfName = 0 Then
            ff_GetRegistrationKey = ""
            Exit Function
        End If

        For i = 1 To lenghtOfName
            ' Mid returns up to i characters starting at position i, and Asc reads only the first
            ' of them, so tmp_val is the code of the i-th character.
            tmp_chr = Mid(coname, i, i)

            tmp_val = Asc(tmp_chr)

            ' The first character starts both the running minimum (tmp_val2) and the running
            ' maximum (x_val). y_val adds every code, so for "AB" the minimum is 65, the maximum
            ' 66 and the sum 131.
            If i = 1 Then
                tmp_val2 = tmp_val
                x_val = tmp_val
            End If

            If tmp_val2 > tmp_val Then tmp_val2 = tmp_val
            If x_val < tmp_val Then x_val = tmp_val

            y_val = y_val + tmp_val
        Next i


        offset = 300

        'in case of coname = "aaaaaaa"
        x_val = x_val + Len(coname) = Len(coname)
        ' The minimum is raised by the name length: for "AB", 65 + 2 = 67.
        tmp_val2 = tmp_val2 + Len(coname)


        y_key = (x_val + tmp_val2 + offset) * 12
        x_key = (x_val + tmp_val2) * 13

        ' For "AB", ENT gives 300 × 75 + 25 + 131 = 22656, and any other code gives 300 × 69 + 50
        ' + 131 = 20881.
        If UCase(pdCode) = "ENT" Then
            nameNum = offset * 75 + 25 + y_val
        Else
            nameNum = offset * 69 + 50 + y_val
        End If


        ' Str puts a leading space before a non-negative number, and Trim removes it so the parts
        ' join cleanly with "-".
        rk = Trim(Str(nameNum))
        nameVal = Trim(Str(y_key))

        ky = Trim(Str(x_key))

        ff_GetRegistrationKey = nameVal & "-" & rk & "-" & ky
    End Function

    'This function checks whether security is on in the main application.
    Private Function fp_IsBQSecurityOn() As Boolean
        ' Security counts as on only when the supervisor setting begins with the digit 1. "1…"
        ' gives True. "0", an empty value and a first character that is not a number (for which
        ' CShort fails and 0 is used) all give False.
        Dim ls_SecVAl As String
        Dim ll_SecVAl As Short

        ls_SecVAl = gf_GetSecuritySettings(0, "SUPERVISOR", CType(Session("cnGlobal"), OleDbConnection), True, False)
        If ls_SecVAl = "" Then

            ' No setup in BQ.
            fp_IsBQSecurityOn = False

        Else

            Try
                ll_SecVAl = CShort(Left(ls_SecVAl, 1))
            Catch ex As Exception
                ll_SecVAl = 0
            End Try

            If ll_SecVAl = 1 Then
                fp_IsBQSecurityOn = True
            Else
                fp_IsBQSecurityOn = False
            End If

        End If
    End Function


    ''' <summary>
    ''' On Error Resume Next lets the session entry be cleared even when Close fails, for example
    ''' when no connection was ever stored.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Session("cnGlobal").Close()
        Session("cnGlobal") = Nothing

    End Sub

    ''' <summary>
    ''' Reads the record limit and the four default activity codes through gf_GetSettings. Each call
    ''' passes the settings key with a literal fallback text, and the results are stored in session
    ''' as returned.
    ''' </summary>
    Private Sub fp_GetWebiSettings()
        Dim ls_Message As String
        Dim ls_user As String

        ls_user = UCase(Session("gs_UserID"))

        Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "10000", False, "")

        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

    End Sub

    ''' <summary>
    ''' Each value is first set to its default and then replaced only by a non-blank ParamValue from
    ''' BQSTable. A query that fails leaves the default, so every key here always ends with a value.
    ''' </summary>
    Public Sub fp_GetCustomActivities()
        Dim ls_sql As String = ""
        Dim ls_Whatval As String

        HttpContext.Current.Session("gs_DefaultGENCOMP") = "GEN:COMP"
        Try
            ls_sql = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            ls_Whatval = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If ls_Whatval.Trim() <> "" Then
                HttpContext.Current.Session("gs_DefaultGENCOMP") = ls_Whatval
            End If
        Catch
            'do nothing
        End Try


        HttpContext.Current.Session("gs_DefaultGENHOL") = "GEN:HOL"
        Try
            ls_sql = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"


            ls_Whatval = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If ls_Whatval.Trim() <> "" Then
                HttpContext.Current.Session("gs_DefaultGENHOL") = ls_Whatval
            End If
        Catch
            'do nothing
        End Try

        HttpContext.Current.Session("gs_DefaultGENSICK") = "GEN:SICK"
        Try
            ls_sql = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            ls_Whatval = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If ls_Whatval.Trim() <> "" Then
                HttpContext.Current.Session("gs_DefaultGENSICK") = ls_Whatval
            End If
        Catch
            'do nothing
        End Try

        HttpContext.Current.Session("gs_DefaultGENVAC") = "GEN:VAC"
        Try
            ls_sql = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            ls_Whatval = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If ls_Whatval.Trim() <> "" Then
                HttpContext.Current.Session("gs_DefaultGENVAC") = ls_Whatval
            End If
        Catch
            'do nothing
        End Try

        'get decimal places
        Session("No_Decimals") = 2
        ' A stored "3" gives 3 decimal places. Text that CInt cannot convert raises an exception,
        ' which is caught, and the default of 2 stays.
        Try
            ls_sql = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            ls_Whatval = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If ls_Whatval.Trim() <> "" Then
                Session("No_Decimals") = CInt(ls_Whatval)
            End If
        Catch
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Writes the request identity, process environment and page user details as HTML. It only does
    ''' so when the query string has Show=true in any letter case.
    ''' </summary>
    Private Sub fp_DebugUserEnvironment()
        Dim lo_nullreferenceException As NullReferenceException


        If Not Request.QueryString("Show") Is Nothing AndAlso Request.QueryString("Show").ToUpper() = "TRUE" Then


            ' Only a NullReferenceException is caught, for example from an identity with no owner.
            ' Other exceptions still propagate after the Finally block runs.
            Try
                Response.Write("<DIV>")

                Response.Write("Request LogonUserIdentity VARIABLE -------------------------")

                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity Name: " + Request.LogonUserIdentity.Name)
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity User: " + Request.LogonUserIdentity.User.ToString())
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity Owner: " + Request.LogonUserIdentity.Owner.ToString())


                Response.Write("<BR>")
                Response.Write("<BR>")

                Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")
                Response.Write("<BR>")
                Response.Write("<BR>Environment Username: " + Environment.UserName.ToString())
                Response.Write("<BR>")
                Response.Write("<br>Environment User Domain Name: " + Environment.UserDomainName.ToString())

                Response.Write("<BR>")
                Response.Write("<BR>")

                Response.Write("Page User Identity VARIABLE----------------------------------")
                Response.Write("<BR>")
                Response.Write("<br>Page User Identity Name: " + Page.User.Identity.Name.ToString())
                Response.Write("<BR>")
                Response.Write("<br>Page User IsAuthenticated: " + Page.User.Identity.IsAuthenticated.ToString())
                Response.Write("<BR>")
                Response.Write("<br>Page User AuthenticationType: " + Page.User.Identity.AuthenticationType.ToString())

                Response.Write("<DIV>")
                Response.Write("<BR>")
                Response.Write("<BR>")
                Response.Write("<DIV>")

            Catch lo_nullreferenceException
                Response.Write("Error")

            Finally
                ' Response.End in Finally means the page stops after this dump whether or not the
                ' writes succeeded.
                Response.End()
            End Try

        End If
    End Sub

#End Region

#Region " Functions for Host mode "

    ''' <summary>
    ''' Fills the same session keys the host branch of Page_Load reads from MagicString, using fixed
    ''' identifiers. It then sets up the custom and export folders. Unlike Page_Load, it puts the
    ''' export folder in a DBID subfolder.
    ''' </summary>
    Private Sub SetTestEnvironmentForHostMode()
        Session("Mode") = "HOST"
        Session("DBID") = "D4E186FE-BFCC-4844-802B-7DD319F6D5BD"
        HttpContext.Current.Session("SID") = "192.168.3.101\SQLExpress"

        HttpContext.Current.Session("actID") = "5B669E16-5ED1-4289-BF23-462FDAAD1D90"
        HttpContext.Current.Session("adID") = "1D15A02B-3A7B-4DEC-A8B4-6E3AEFE48701"
        HttpContext.Current.Session("LicKey") = ""

        'In case of web application gs_CustomInvoicesPath should be initialised in 
        'the user login form 
        HttpContext.Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", CStr(HttpContext.Current.Session("gs_SettingPath")))

        ' The same custom-path rule as in Page_Load: no custom setting means the invoice and
        ' report paths are reused.
        If HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
            HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("InvoicesPath") & ""
            HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("ReportsPath") & ""
        Else
            HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
            HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""

            If Not System.IO.Directory.Exists(HttpContext.Current.Session("CustomInvoiceReportsPath")) Then
                Try
                    System.IO.Directory.CreateDirectory(HttpContext.Current.Session("CustomInvoiceReportsPath"))
                Catch
                End Try
            End If
        End If

        HttpContext.Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode", CStr(HttpContext.Current.Session("gs_SettingPath")))

        Dim ls_ReportExportsPath As String

        ls_ReportExportsPath = (HttpContext.Current.Session("gs_ReportExportsPath") & "")

        ' An empty setting gives ReportExports\ under the application root with no DBID folder.
        ' "E:\Exp" and "E:\Exp\" both give "E:\Exp\" followed by the DBID.
        If ls_ReportExportsPath = "" Then
            ls_ReportExportsPath = (HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\")

        ElseIf ls_ReportExportsPath.EndsWith("\") Then
            ls_ReportExportsPath = HttpContext.Current.Session("gs_ReportExportsPath") & HttpContext.Current.Session("DBID")
        Else
            ls_ReportExportsPath = HttpContext.Current.Session("gs_ReportExportsPath") & "\" & HttpContext.Current.Session("DBID")

        End If

        ' The folder is created if missing and errors are ignored. The computed path is used only
        ' here and is not stored back into session.
        If Not System.IO.Directory.Exists(ls_ReportExportsPath) Then
            Try
                System.IO.Directory.CreateDirectory(ls_ReportExportsPath)

            Catch
                'do nothing
            End Try
        End If
    End Sub

#End Region

End Class
