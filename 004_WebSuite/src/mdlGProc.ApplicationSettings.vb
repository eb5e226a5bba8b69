' Fills ASP.NET session state with what a user's session needs: mode, help link, product name and
' version, database connection strings and a shared OleDbConnection, company-derived values,
' display flags and folder paths. gp_LoadApplicationSettings takes one of two paths. In host mode
' it works from session values (DBID, SID, LicKey, adID) and a host database lookup. Otherwise it
' works from the settings file at gs_SettingPath, and redirects to an admin startup page when that
' file lacks an app mode or database name. Both paths then run the same company queries against
' Session("cnGlobal") and read flags through ff_GetSettings. The order matters: gs_SettingPath
' must be set before any settings read, and cnGlobal must be in the session before the company
' queries run.
Imports Jayrock.Json.Conversion
Imports Exchange.WebServices.Data
Imports System.Data
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.IO
Imports System.Configuration

Partial Public Module mdlGProc

    ''' <summary>
    ''' Needs a live HttpContext with session state, because every value is read from or written to
    ''' HttpContext.Current.Session. Apart from the shared globals gs_ProdFlavor and
    ''' gvi_NumOfPaidUsers, it returns nothing and leaves all results in the session. The error and
    ''' redirect paths end the response partway, so callers cannot assume every key has been set.
    ''' </summary>
    Public Sub gp_LoadApplicationSettings()
        ' A missing HostMode key and a HostMode of False lead to the same non-host defaults. CBool
        ' throws on any value that is neither a Boolean string nor a number.
        If System.Configuration.ConfigurationManager.AppSettings("HostMode") IsNot Nothing Then
            If CBool(System.Configuration.ConfigurationManager.AppSettings("HostMode")) Then
                System.Web.HttpContext.Current.Session("Mode") = "HOST"
                System.Web.HttpContext.Current.Session("HelpFileLink") = "WebiHelp/velrovioonline.htm"
                ' In host mode the product name comes only from web.config. If the MyProductName
                ' key is absent, ToString on the missing value throws before anything else is set.
                System.Web.HttpContext.Current.Session("gs_MyProductName") = CStr(System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString())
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

        ' The version shown to users is the file version of the running assembly, not the assembly
        ' version.
        Dim ls_Version As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
            gp_InitializeSettingsFilePath()
            ls_Version = ff_GetSettings("APPSETTINGS", "AppVer", System.Web.HttpContext.Current.Session("gs_SettingPath"))
        End If
        ls_Version = "Version: " & ls_Version
        System.Web.HttpContext.Current.Session("ls_Version") = ls_Version
        ' Feature string for a script window.open call, already wrapped in single quotes so pages
        ' can splice it directly into script text.
        System.Web.HttpContext.Current.Session("FileLinkingWindowsOpenParams") = "'status=0,top=200,left=300,toolbar=0,height=450,scrollbars=1,resizable=1, width=820'"

        ' Everything below depends on the Mode value chosen at the top. "HOST" builds the
        ' connection from session values, and any other value reads the settings file.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then

            Dim Msg, strSQL1, CoName, strSQL As String
            Dim dtb As DataTable
            Dim CoCurrencyID As String
            Dim ld_Temp As String


            ' Both DBID and SID must be present and non-empty. If either is empty, the whole host
            ' setup is skipped, leaving only mode, help link, product name and version in the
            ' session. ToString on a missing session entry would throw here.
            If System.Web.HttpContext.Current.Session("DBID").ToString().ToUpper() <> "" And System.Web.HttpContext.Current.Session("SID").ToString().ToUpper() <> "" Then


                ' Select Case compares the raw session object. Both the P-suffixed keys map to
                ' "PRO", and every other value, including a missing key, falls to "ENT".
                Select Case System.Web.HttpContext.Current.Session("LicKey")
                    Case "BQOP", "BQOPPlus"
                        gs_ProdFlavor = "PRO"
                    Case "BQOE", "BQOEPlus"
                        gs_ProdFlavor = "ENT"
                    Case Else
                        gs_ProdFlavor = "ENT"
                End Select

                ' Appending "" turns a missing session value into "", so an absent NumOfLicUser
                ' gives 2000 paid users.
                If (System.Web.HttpContext.Current.Session("NumOfLicUser") & "") = "" Then
                    gvi_NumOfPaidUsers = 2000
                Else
                    ' Implicit conversion of the session object. A non-numeric value throws here.
                    gvi_NumOfPaidUsers = System.Web.HttpContext.Current.Session("NumOfLicUser")
                End If

                strSQL1 = "SELECT adEmail, IsOwner FROM AccountDetail "
                ' Single quotes in adID are doubled before it is placed inside the braced GUID
                ' literal. A value such as AB'C becomes AB''C, so the quote stays inside the
                ' string.
                strSQL1 = strSQL1 & " WHERE adID ='{" & Replace(System.Web.HttpContext.Current.Session("adID") & "", "'", "''") & "}';"
                dtb = gf_GetDataTableNativeCore(gp_cnGlobalHost(True), strSQL1, 1, 1000, 1000, True, "HOSTDB")

                ' IsOwner is reset to 0 before the lookup. When the table is Nothing or has no
                ' rows, the user is treated as a non-owner and adEmail keeps any earlier value.
                System.Web.HttpContext.Current.Session("IsOwner") = 0
                If Not dtb Is Nothing Then
                    If dtb.Rows.Count > 0 Then
                        System.Web.HttpContext.Current.Session("adEmail") = dtb.Rows(0).Item("adEmail")
                        System.Web.HttpContext.Current.Session("IsOwner") = dtb.Rows(0).Item("IsOwner")
                    End If
                End If
                ' In host mode the provider is fixed to SQL: the server comes from SID and the
                ' catalog from DBID. The two credential entries are placed in the session for the
                ' connection strings below.
                System.Web.HttpContext.Current.Session("gs_DataProvider") = "SQL"
                System.Web.HttpContext.Current.Session("gs_ServerName") = System.Web.HttpContext.Current.Session("SID").ToString()
                System.Web.HttpContext.Current.Session("gs_InitialCatalog") = System.Web.HttpContext.Current.Session("DBID").ToString()
                System.Web.HttpContext.Current.Session("gs_saUID") = "<SQL_USER>"
                System.Web.HttpContext.Current.Session("gs_saPWD") = "<SQL_PASSWORD>"

                ' Full OLE DB connection string, the one actually used to construct the
                ' OleDbConnection.
                System.Web.HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_saUID") & ";Password=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_saPWD")

                ' Same OLE DB string without the password. It appears in error messages shown to
                ' users and is compared with the cached connection's ConnectionString below.
                System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_ServerName") & _
                                                                             ";Initial Catalog=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_InitialCatalog") & _
                                                                             ";User ID=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_saUID") & ";"

                ' SqlClient-style strings with and without the password, stored for other code.
                ' This method does not open a connection with them.
                System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_saUID") & ";Password=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_saPWD")

                System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_ServerName") & _
                                                                             ";Initial Catalog=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_InitialCatalog") & _
                                                                             ";User ID=" & _
                                                                             System.Web.HttpContext.Current.Session("gs_saUID") & ";"

                Dim strAdminPage As String = ""

                ' The cached session connection is reused only when its ConnectionString equals
                ' the password-less OLE DB string built above. A mismatch means a different
                ' server, catalog or user, so a new connection is created.
                If System.Web.HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                    If System.Web.HttpContext.Current.Session("cnGlobal").ConnectionString = _
                       System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                        ' A closed cached connection is reopened only for the JET provider.
                        ' Because this branch has just set the provider to SQL, the connection
                        ' stays closed here.
                        If System.Web.HttpContext.Current.Session("cnGlobal").State = ConnectionState.Closed Then
                            Try

                                If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                                    System.Web.HttpContext.Current.Session("cnGlobal").Open()
                                End If

                            Catch ex As Exception
                                ' Builds an HTML error page that names the product and the
                                ' password-less connection string together with the exception
                                ' details. Response.End then stops the request, so none of the
                                ' company queries below run.
                                Msg = System.Web.HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                Msg = Msg & "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                Msg = Msg & "Error Message:-  " & ex.Message & "<BR>"
                                Msg = Msg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                Msg = Msg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(Msg, strAdminPage, System.Web.HttpContext.Current.Session("strAdminPage")))
                                Web.HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' A new connection replaces the cached one in the session. It is stored
                        ' only after the JET Open step succeeds; on failure the old session value
                        ' stays and the request ends.
                        Dim cnGlobal As New OleDbConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                        Try

                            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                                cnGlobal.Open()
                            End If
                            System.Web.HttpContext.Current.Session("cnGlobal") = cnGlobal
                        Catch ex As OleDbException

                            Msg = System.Web.HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                            Msg = Msg & "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                            Msg = Msg & "Error Message:-  " & ex.Message & "<BR>"
                            Msg = Msg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            Msg = Msg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(Msg, strAdminPage, System.Web.HttpContext.Current.Session("strAdminPage")))
                            Web.HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' No cached connection: one is built from the full OLE DB string and, as
                    ' above, opened only for JET before being stored.
                    Dim cnGlobal As New OleDbConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                            cnGlobal.Open()
                        End If
                        System.Web.HttpContext.Current.Session("cnGlobal") = cnGlobal
                    Catch ex As OleDbException
                        ' Known credential failures get a specific message, and the text in
                        ' strAdminPage is passed to the error builder. For JET the check is for
                        ' "not a valid password"; for other providers it is for "login failed for
                        ' user". The match is on the lower-cased exception message.
                        If System.Web.HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                            If ex.Message.ToLower.Contains("not a valid password") Then
                                Msg = System.Web.HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                Msg = Msg & "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                Msg = Msg & "Your data file password is incorrect. "
                                ' Here strAdminPage carries explanatory text rather than a URL.
                                ' The link itself comes from Session("strAdminPage"), which the
                                ' non-host branch sets further down; in host mode that key may
                                ' hold an earlier value or be missing.
                                strAdminPage = "If you are administrator, please click on below link and open your existing data file."""
                                strAdminPage = strAdminPage + "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                                Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(Msg, strAdminPage, System.Web.HttpContext.Current.Session("strAdminPage")))
                                Web.HttpContext.Current.Response.End()
                            End If
                        Else
                            If ex.Message.ToLower.Contains("login failed for user") Then
                                Msg = System.Web.HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                Msg = Msg & "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                Msg = Msg & "Your database password is incorrect. "
                                strAdminPage = "If you are administrator, please click on below link and open your existing data file."""
                                strAdminPage = strAdminPage + "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                                Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(Msg, strAdminPage, System.Web.HttpContext.Current.Session("strAdminPage")))
                                Web.HttpContext.Current.Response.End()
                            End If
                        End If

                        ' Reached when the exception matched neither credential message. A matched
                        ' message ends the response above first.
                        Msg = System.Web.HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                        Msg = Msg & "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                        Msg = Msg & "Error Message:-  " & ex.Message & "<BR>"
                        Msg = Msg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        Msg = Msg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(Msg, strAdminPage, System.Web.HttpContext.Current.Session("strAdminPage")))
                        Web.HttpContext.Current.Response.End()
                    Catch ex As Exception
                        Msg = System.Web.HttpContext.Current.Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                        Msg = Msg & "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                        Msg = Msg & "Error Message:-  " & ex.Message & "<BR>"
                        Msg = Msg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        Msg = Msg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(Msg, strAdminPage, System.Web.HttpContext.Current.Session("strAdminPage")))
                        Web.HttpContext.Current.Response.End()
                    End Try
                End If

                strSQL = "SELECT CoName FROM Company;"
                ' An empty company name is stored as "". Any other result is stored as returned.
                CoName = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                If CoName = "" Then
                    System.Web.HttpContext.Current.Session("gs_Coname") = ""
                Else
                    System.Web.HttpContext.Current.Session("gs_Coname") = CoName
                End If

                ' Runs after gs_Coname is stored and before the closing-date and currency queries.
                gp_SetCompanyInfoSession()

                ' Each of the following blocks swallows its own failure, so a bad value leaves
                ' that session key unset or at its previous value and startup continues.
                Try
                    CoName = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                    If CoName.Trim() <> "" Then
                        System.Web.HttpContext.Current.Session("gs_ClosingDate") = CDate(CoName)
                    Else
                        ' An empty MAX(ClosingDate) falls back to 1 January 1900. Day and month
                        ' are both 1, so culture-dependent parsing of the literal gives the same
                        ' date.
                        System.Web.HttpContext.Current.Session("gs_ClosingDate") = CDate("01/01/1900")
                    End If
                Catch
                End Try

                Try
                    CoName = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                    If CoName.Trim() <> "" Then
                        ' The stored company fiscal-year begin date is turned into the start of
                        ' the current fiscal year by gf_GetCurrentFiscalYearStartDate. When no
                        ' date is stored, the helper is still called, with "".
                        System.Web.HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(CoName)
                    Else
                        System.Web.HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                    End If
                Catch
                End Try

                Try
                    ' Provider-specific SQL. JET uses the {guid {...}} literal syntax. SQL Server
                    ' first converts the GUID to VARCHAR(40) so that MAX works and the value can
                    ' be concatenated into a quoted '{...}' literal.
                    If System.Web.HttpContext.Current.Session("gs_DataProvider").ToUpper() = "JET" Then
                        CoCurrencyID = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                    Else
                        CoCurrencyID = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                    End If

                    If CoCurrencyID <> "" Then
                        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToUpper() = "JET" Then
                            CoName = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & CoCurrencyID & "}}", System.Web.HttpContext.Current.Session("cnGlobal"))
                        Else
                            CoName = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & CoCurrencyID & "}'", System.Web.HttpContext.Current.Session("cnGlobal"))
                        End If

                        If CoName.Trim() <> "" Then
                            System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") = CoName
                        Else
                            ' Without a stored symbol, the current thread culture's symbol is
                            ' used, for example "$" under en-US or "€" under fr-FR.
                            System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                        End If
                    Else
                        System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                    End If
                Catch ex As Exception
                    ' Currency lookup failures are passed to gp_ExceptionHandler with False and an
                    ' empty string, and startup continues.
                    gp_ExceptionHandler(ex, False, "")
                End Try

                Dim dtp As New Date
                Dim CoMinDate As String = ""

                ' Earliest activity date across expense, time, invoice and payment tables. UNION
                ' ALL stacks the four minimums, and the outer MIN ignores tables that return NULL.
                CoMinDate = "SELECT MIN(MinDate)  AS [Date] FROM ( "
                CoMinDate = CoMinDate + "SELECT Min(ELDate) AS MinDate from ExpenseLog "
                CoMinDate = CoMinDate + "UNION ALL "
                CoMinDate = CoMinDate + "select Min(TEDAte) AS MinDate from TimeEntry "
                CoMinDate = CoMinDate + "UNION ALL "
                CoMinDate = CoMinDate + "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
                CoMinDate = CoMinDate + "UNION ALL "
                CoMinDate = CoMinDate + "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"

                ld_Temp = gf_ExecuteQueryScalar(CoMinDate, System.Web.HttpContext.Current.Session("cnGlobal"))
                If ld_Temp <> "" Then
                    dtp = CDate(ld_Temp)
                    ' With current year Y, an earliest entry in Y-3 gives a From date of 1 January
                    ' of Y-3. Entries only from year Y, or no entries at all, fall back to 1
                    ' January 1970.
                    If dtp.Year <= Today.Year - 1 Then
                        System.Web.HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CStr(CDate(ld_Temp).Year)))
                    Else
                        System.Web.HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                    End If
                Else
                    System.Web.HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                End If

                ' Defaults to 0. A non-blank ParamValue for the named BQSTable row replaces it as
                ' the raw string.
                System.Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
                Try
                    CoName = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", System.Web.HttpContext.Current.Session("cnGlobal"))
                    If CoName.Trim() <> "" Then
                        System.Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = CoName
                    End If
                Catch
                End Try

                ' Starts at "$" and is replaced by the symbol of the company's currency when the
                ' join finds one. With several company rows, the first value returned is used.
                System.Web.HttpContext.Current.Session("HomeCurrencySymbol") = "$"
                Try
                    CoName = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", System.Web.HttpContext.Current.Session("cnGlobal"))
                    If CoName.Trim() <> "" Then
                        System.Web.HttpContext.Current.Session("HomeCurrencySymbol") = CoName
                    End If
                Catch
                End Try

                ' In host mode the settings file path is initialised here, after the company
                ' queries and before the settings reads below (the version fallback above may have
                ' set it already).
                gp_InitializeGlobilization()
                gp_SetCultureSessions()
                gp_InitializeSettingsFilePath()
                ' DisplayExceptions holds 0 unless the ShowErrors setting is non-blank, in which
                ' case the untrimmed setting text is stored.
                System.Web.HttpContext.Current.Session("DisplayExceptions") = 0
                Try
                    CoName = ff_GetSettings("APPSETTINGS", "ShowErrors", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                    If CoName.Trim() <> "" Then
                        System.Web.HttpContext.Current.Session("DisplayExceptions") = CoName
                    Else
                        System.Web.HttpContext.Current.Session("DisplayExceptions") = 0
                    End If
                Catch
                End Try

                ' Only an exact "0" turns appointments off. "", any other text (including " 0"
                ' with a space, since there is no Trim), or an exception leaves "True".
                System.Web.HttpContext.Current.Session("ShowAppointments") = "True"
                Try
                    CoName = ff_GetSettings("APPSETTINGS", "ShowAppointments", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                    If CoName = "" OrElse CoName <> "0" Then
                        System.Web.HttpContext.Current.Session("ShowAppointments") = "True"
                    Else
                        System.Web.HttpContext.Current.Session("ShowAppointments") = "False"
                    End If
                Catch ex As Exception
                    System.Web.HttpContext.Current.Session("ShowAppointments") = "True"
                End Try

                ' Same pattern as ShowErrors: 0 by default, otherwise the raw OptimizeRptViews
                ' text.
                System.Web.HttpContext.Current.Session("OptimizeRptViews") = 0
                Try
                    CoName = ff_GetSettings("APPSETTINGS", "OptimizeRptViews", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                    If CoName.Trim() <> "" Then
                        System.Web.HttpContext.Current.Session("OptimizeRptViews") = CoName
                    Else
                        System.Web.HttpContext.Current.Session("OptimizeRptViews") = 0
                    End If
                Catch
                End Try

                ' Attachments are kept per catalog. The FileAttachmentPath setting gets the
                ' catalog name appended, with a separator added only when one is missing.
                System.Web.HttpContext.Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))

                ' For a catalog named Acme, both "D:\Files" and "D:\Files\" give "D:\Files\Acme".
                If Not System.Web.HttpContext.Current.Session("LinkedFilePath").ToString().EndsWith("\") Then
                    System.Web.HttpContext.Current.Session("LinkedFilePath") += "\" & System.Web.HttpContext.Current.Session("gs_InitialCatalog")
                Else
                    System.Web.HttpContext.Current.Session("LinkedFilePath") += System.Web.HttpContext.Current.Session("gs_InitialCatalog")
                End If


                ' Folder creation failures are ignored, so the session can hold a path that does
                ' not exist.
                If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("LinkedFilePath")))) Then
                    Try
                        System.IO.Directory.CreateDirectory((System.Web.HttpContext.Current.Session("LinkedFilePath")))
                    Catch
                    End Try
                End If

                System.Web.HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                ' A missing folder falls back to a Reports subfolder of the application root,
                ' as given by MapPath("~"). That fallback is also written to the settings
                ' at gs_SettingPath. The fallback folder itself is not created here.
                If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("ReportsPath")))) Then
                    System.Web.HttpContext.Current.Session("ReportsPath") = (System.Web.HttpContext.Current.Server.MapPath("~") & "\Reports")
                    ff_WriteSettings("APPSETTINGS", "ReportsPath", System.Web.HttpContext.Current.Server.MapPath("~") & "\Reports", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                End If


                ' Unlike the Reports fallback, which uses the application root "~", the Invoices
                ' fallback uses MapPath("."), the folder of the requesting page. The path written
                ' back to the settings file therefore depends on which page triggered this load.
                System.Web.HttpContext.Current.Session("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("InvoicesPath")))) Then
                    System.Web.HttpContext.Current.Session("InvoicesPath") = (System.Web.HttpContext.Current.Server.MapPath(".") & "\Invoices")
                    ff_WriteSettings("APPSETTINGS", "InvoicesPath", System.Web.HttpContext.Current.Server.MapPath(".") & "\Invoices", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                End If


                ' ID mirrors the ASP.NET session identifier.
                System.Web.HttpContext.Current.Session("ID") = System.Web.HttpContext.Current.Session.SessionID
                ' Appending "" turns a missing setting into "". With no custom folder, the custom
                ' invoice and report paths mirror InvoicesPath and ReportsPath. Otherwise both
                ' point to the single custom folder, which is created if absent and errors
                ' ignored.
                System.Web.HttpContext.Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If System.Web.HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
                    System.Web.HttpContext.Current.Session("gs_CustomInvoicesPath") = System.Web.HttpContext.Current.Session("InvoicesPath") & ""
                    System.Web.HttpContext.Current.Session("gs_CustomReportsPath") = System.Web.HttpContext.Current.Session("ReportsPath") & ""
                Else
                    System.Web.HttpContext.Current.Session("gs_CustomInvoicesPath") = System.Web.HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                    System.Web.HttpContext.Current.Session("gs_CustomReportsPath") = System.Web.HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                    If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("CustomInvoiceReportsPath")))) Then
                        Try
                            System.IO.Directory.CreateDirectory((System.Web.HttpContext.Current.Session("CustomInvoiceReportsPath")))
                        Catch
                        End Try
                    End If
                End If

                ' The host-mode export folder has its own setting key. When empty, it is
                ' ReportExports under the application's physical path; PhysicalApplicationPath
                ' ends with a backslash, so plain concatenation forms a valid path.
                System.Web.HttpContext.Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If System.Web.HttpContext.Current.Session("gs_ReportExportsPath") = "" Then
                    System.Web.HttpContext.Current.Session("gs_ReportExportsPath") = System.Web.HttpContext.Current.Request.PhysicalApplicationPath + "ReportExports\"
                End If
                If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("gs_ReportExportsPath")))) Then
                    Try
                        System.IO.Directory.CreateDirectory((System.Web.HttpContext.Current.Session("gs_ReportExportsPath")))
                    Catch
                    End Try
                End If

            End If
        Else


            ' The settings path must exist before any read below, because every ff_GetSettings
            ' call in this branch passes gs_SettingPath.
            gp_InitializeSettingsFilePath()

            ' An empty NOOFAJAXRECORDS becomes the integer 29. Any other value stays as the
            ' setting text.
            System.Web.HttpContext.Current.Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            If System.Web.HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
                System.Web.HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
            End If


            ' Read here and again below with the same key. Unlike host mode, no catalog subfolder
            ' is appended and no directory is created.
            System.Web.HttpContext.Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            System.Web.HttpContext.Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            System.Web.HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            ' Same fallback as in host mode: a missing Reports folder becomes Reports under the
            ' application root and is written back to the settings file.
            If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("ReportsPath")))) Then
                System.Web.HttpContext.Current.Session("ReportsPath") = (System.Web.HttpContext.Current.Server.MapPath("~") & "\Reports")
                ff_WriteSettings("APPSETTINGS", "ReportsPath", System.Web.HttpContext.Current.Server.MapPath("~") & "\Reports", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            End If


            System.Web.HttpContext.Current.Session("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            ' As in host mode, the Invoices fallback depends on the current page's folder through
            ' MapPath(".").
            If Not (System.IO.Directory.Exists((System.Web.HttpContext.Current.Session("InvoicesPath")))) Then
                System.Web.HttpContext.Current.Session("InvoicesPath") = (System.Web.HttpContext.Current.Server.MapPath(".") & "\Invoices")
                ff_WriteSettings("APPSETTINGS", "InvoicesPath", System.Web.HttpContext.Current.Server.MapPath(".") & "\Invoices", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            End If

            ' Cuts the request URL at its last "/". For a request ending in "/app/Home.aspx",
            ' LoadUrl ends in "/app" and MyLogOnUrl ends in "/app/default.aspx".
            Dim LoadUrl As String = System.Web.HttpContext.Current.Request.Url.OriginalString.Substring(0, System.Web.HttpContext.Current.Request.Url.OriginalString.LastIndexOf("/"))
            Dim MyLogOnUrl As String = LoadUrl + "/default.aspx"
            ' ReturnPath passes the page's physical folder with backslashes turned into forward
            ' slashes.
            Dim PostionParam As String = "ReturnURL=" + MyLogOnUrl + "&ReturnPath=" + System.Web.HttpContext.Current.Server.MapPath(".").Replace("\", "/")
            ' The admin startup page URL is kept in the session. The redirects below and the error
            ' pages in host mode read it from there.
            Dim strAdminPage As String = LoadUrl & "/Admin/frmStartupOptions.aspx?" & PostionParam
            Web.HttpContext.Current.Session("strAdminPage") = strAdminPage

            System.Web.HttpContext.Current.Session("BQAppMode") = ff_GetSettings("APPSETTINGS", "BQAPPMODE", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            ' A missing mode value skips the check. An empty mode, or one containing NEW in any
            ' case, sends the user to the startup options page, and Redirect with True ends the
            ' request.
            If System.Web.HttpContext.Current.Session("BQAppMode") IsNot Nothing Then
                If (System.Web.HttpContext.Current.Session("BQAppMode") = "" Or CStr(System.Web.HttpContext.Current.Session("BQAppMode")).ToUpper().Contains("NEW")) Then
                    Web.HttpContext.Current.Response.Redirect(strAdminPage, True)

                End If
            End If

            ' Provider, file name and catalog drive the checks below. The provider is compared
            ' case-sensitively, so only the exact values "JET" and "SQL" trigger the redirects.
            System.Web.HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            System.Web.HttpContext.Current.Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            System.Web.HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", System.Web.HttpContext.Current.Session("gs_SettingPath"))


            ' A JET setup needs a data file name and a SQL setup needs an initial catalog. Without
            ' it, setup stops at the admin page. Exit Sub guards the rest of the method in case
            ' the redirect returns.
            If System.Web.HttpContext.Current.Session("DBName") = "" And System.Web.HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                Web.HttpContext.Current.Response.Redirect(System.Web.HttpContext.Current.Session("strAdminPage"), True)
                Exit Sub
            ElseIf System.Web.HttpContext.Current.Session("gs_InitialCatalog") = "" And System.Web.HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                Web.HttpContext.Current.Response.Redirect(System.Web.HttpContext.Current.Session("strAdminPage"), True)
                Exit Sub
            End If


            ' Custom field flag and label are stored as the raw setting text.
            System.Web.HttpContext.Current.Session("HasCustomField1") = ff_GetSettings("APPSETTINGS", "HasCustomField1", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            System.Web.HttpContext.Current.Session("LabelCustomField1") = ff_GetSettings("APPSETTINGS", "LabelCustomField1", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            ' Disclaimer defaults are set here and not changed anywhere else in this method.
            System.Web.HttpContext.Current.Session("ShowDisclaimer") = "0"
            System.Web.HttpContext.Current.Session("DisclaimerText") = ""
            ' An existing closed connection is reopened only for JET. When there is no cached
            ' connection, gp_cnGlobal(True) is called before the queries below read
            ' Session("cnGlobal").
            If System.Web.HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                If System.Web.HttpContext.Current.Session("cnGlobal").State = ConnectionState.Closed Then

                    If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                        System.Web.HttpContext.Current.Session("cnGlobal").Open()
                    End If

                End If
            Else
                gp_cnGlobal(True)
            End If


            Try
                Dim ltmpStr As String
                ltmpStr = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                If ltmpStr.Trim() <> "" Then
                    System.Web.HttpContext.Current.Session("gs_ClosingDate") = CDate(ltmpStr)
                Else
                    ' Here the 1900 fallback goes through gf_ConvertDateToString rather than a
                    ' date literal.
                    System.Web.HttpContext.Current.Session("gs_ClosingDate") = CDate(gf_ConvertDateToString("1", "1", "1900"))
                End If
            Catch
            End Try


            Try
                Dim ltmpStr As String
                ltmpStr = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                If ltmpStr.Trim() <> "" Then
                    ' Same fiscal-year start calculation as in host mode, with "" passed when the
                    ' company has no begin date.
                    System.Web.HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(ltmpStr)
                Else
                    System.Web.HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                End If
            Catch
            End Try


            Try
                Dim ltmpStr As String
                ' Same provider-specific GUID handling as in host mode: a JET guid literal versus
                ' a VARCHAR-converted, quoted '{...}' value for SQL Server.
                If System.Web.HttpContext.Current.Session("gs_DataProvider").ToUpper() = "JET" Then
                    ltmpStr = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                Else
                    ltmpStr = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", System.Web.HttpContext.Current.Session("cnGlobal"))
                End If

                If ltmpStr <> "" Then
                    If System.Web.HttpContext.Current.Session("gs_DataProvider").ToUpper() = "JET" Then
                        ltmpStr = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & ltmpStr & "}}", System.Web.HttpContext.Current.Session("cnGlobal"))
                    Else
                        ltmpStr = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & ltmpStr & "}'", System.Web.HttpContext.Current.Session("cnGlobal"))
                    End If

                    If ltmpStr.Trim() <> "" Then
                        System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") = ltmpStr
                    Else
                        System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                    End If
                Else
                    System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                End If

                ' Only this branch applies the symbol to the thread. A writable CultureInfo is
                ' built from the current LCID and its CurrencySymbol replaced, so later currency
                ' formatting on this request's thread shows the company symbol.
                If System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol") <> "" Then
                    Dim lci As New System.Globalization.CultureInfo(Threading.Thread.CurrentThread.CurrentCulture.LCID)
                    lci.NumberFormat.CurrencySymbol = System.Web.HttpContext.Current.Session("gs_CoCurrencySymbol")
                    Threading.Thread.CurrentThread.CurrentCulture = lci
                End If

            Catch ex As Exception
                ' Any failure in the currency lookup or the culture change is reported through
                ' gp_ExceptionHandler, and the thread culture stays as it was.
                gp_ExceptionHandler(ex, False, "")
            End Try

            Dim dtp As New Date
            Dim CoMinDate As String = ""

            ' Same earliest-activity query as in host mode. The From date becomes 1 January of the
            ' earliest year before the current one, otherwise 1 January 1970.
            CoMinDate = "SELECT MIN(MinDate)  AS [Date] FROM ( "
            CoMinDate = CoMinDate + "SELECT Min(ELDate) AS MinDate from ExpenseLog "
            CoMinDate = CoMinDate + "UNION ALL "
            CoMinDate = CoMinDate + "select Min(TEDAte) AS MinDate from TimeEntry "
            CoMinDate = CoMinDate + "UNION ALL "
            CoMinDate = CoMinDate + "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
            CoMinDate = CoMinDate + "UNION ALL "
            CoMinDate = CoMinDate + "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"

            Dim ld_Temp As String
            ld_Temp = gf_ExecuteQueryScalar(CoMinDate, System.Web.HttpContext.Current.Session("cnGlobal"))
            If ld_Temp <> "" Then
                dtp = CDate(ld_Temp)
                If dtp.Year <= Today.Year - 1 Then
                    System.Web.HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CStr(CDate(ld_Temp).Year)))
                Else
                    System.Web.HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))

                End If
            Else
                System.Web.HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
            End If

            Dim ls_Temp As String

            ' Same BQSTable flag lookup as in host mode, defaulting to 0 when the row is missing
            ' or blank.
            System.Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
            Try
                ls_Temp = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", System.Web.HttpContext.Current.Session("cnGlobal"))
                If ls_Temp.Trim() <> "" Then
                    System.Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = ls_Temp
                End If
            Catch
            End Try

            ' Defaults to "$" until the company-currency join returns a non-blank symbol.
            System.Web.HttpContext.Current.Session("HomeCurrencySymbol") = "$"
            Try
                ls_Temp = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", System.Web.HttpContext.Current.Session("cnGlobal"))
                If ls_Temp.Trim() <> "" Then
                    System.Web.HttpContext.Current.Session("HomeCurrencySymbol") = ls_Temp
                End If
            Catch
            End Try


            ' Re-reads the attachment and log paths from the settings file, so the session ends
            ' with the raw setting values.
            System.Web.HttpContext.Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            System.Web.HttpContext.Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))


            ' ShowErrors, ShowAppointments and OptimizeRptViews follow the same defaults and
            ' parsing as in host mode. Only an exact "0" hides appointments.
            System.Web.HttpContext.Current.Session("DisplayExceptions") = 0
            Try
                ls_Temp = ff_GetSettings("APPSETTINGS", "ShowErrors", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If ls_Temp.Trim() <> "" Then
                    System.Web.HttpContext.Current.Session("DisplayExceptions") = ls_Temp
                Else
                    System.Web.HttpContext.Current.Session("DisplayExceptions") = 0
                End If
            Catch
            End Try

            System.Web.HttpContext.Current.Session("ShowAppointments") = "True"
            Try
                ls_Temp = ff_GetSettings("APPSETTINGS", "ShowAppointments", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If ls_Temp = "" OrElse ls_Temp <> "0" Then
                    System.Web.HttpContext.Current.Session("ShowAppointments") = "True"
                Else
                    System.Web.HttpContext.Current.Session("ShowAppointments") = "False"
                End If
            Catch ex As Exception
                System.Web.HttpContext.Current.Session("ShowAppointments") = "True"
            End Try

            System.Web.HttpContext.Current.Session("OptimizeRptViews") = 0
            Try
                ls_Temp = ff_GetSettings("APPSETTINGS", "OptimizeRptViews", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If ls_Temp.Trim() <> "" Then
                    System.Web.HttpContext.Current.Session("OptimizeRptViews") = ls_Temp
                Else
                    System.Web.HttpContext.Current.Session("OptimizeRptViews") = 0
                End If
            Catch
            End Try

            ' Looks up the employee value for the current gs_UserID, with single quotes doubled. A
            ' missing user ID becomes "" through the & "" append.
            System.Web.HttpContext.Current.Session("gs_EmpNSS") = gf_ExecuteQueryScalar("SELECT EMPNSS FROM Employee WHERE EmployeeID='" & Replace(System.Web.HttpContext.Current.Session("gs_UserID") & "", "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))

            ' A database-backed setting with default "0", so an absent entry gives False. CBool
            ' accepts "True"/"False" and numeric text; any other text throws, and nothing here
            ' catches it.
            System.Web.HttpContext.Current.Session("AllowNegTE") = CBool(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))

            ' Globalization setup runs last in this branch, after the currency symbol has been
            ' applied to the thread culture.
            gp_InitializeGlobilization()
            gp_SetCultureSessions()

        End If


    End Sub

End Module
