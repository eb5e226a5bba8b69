' Fills the ASP.NET session with per-user application settings, taken partly from the database and
' partly from a settings file. Database values come from gf_ExecuteQueryScalar on
' Session("cnGlobal"). Settings-file values come from TimeLockRegLic.ff_GetSettings, using the
' file named by Session("gs_SettingPath"). Session("Mode") picks one of two branches. The HOST
' branch reads the database first, then calls gp_InitializeSettingsFilePath before its
' settings-file reads. The other branch calls gp_InitializeSettingsFilePath first and makes sure
' the connection is open before querying. The version fallback at the top reads
' Session("gs_SettingPath") before either branch calls gp_InitializeSettingsFilePath, so that
' session value must already be set by the caller.
Imports System.Web

Partial Public Module mdlGProc

#Region "Application Initialization Procedures"


    ''' <summary>
    ''' Loaded During Application Startup
    ''' and is stored in Session Variables
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub gp_LoadApplicationSettings()
        ' Location is the on-disk path of the running assembly, so this reads the file version
        ' stamped on that DLL.
        Dim ls_Version As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
            ls_Version = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", HttpContext.Current.Session("gs_SettingPath"))
        End If

        ' The display text is stored under the ls_Version key; from here on the local ls_Version
        ' is reused only as scratch space for query results, which does not change the stored
        ' session value.
        ls_Version = "Version: " & ls_Version
        HttpContext.Current.Session("ls_Version") = ls_Version
        Dim ls_Dates As String
        Dim ls_Currency As String
        Dim ls_SQLString As String
        Dim le_Err As Exception
        Dim ls_Date As String

        'Added for loading host properly
        If HttpContext.Current.Session("Mode") = "HOST" Then
            'Returns Company Name For the Company Name Variable
            ls_SQLString = "SELECT CoName FROM Company;"
            ' Both outcomes store the query result under gs_Coname; the empty case writes an
            ' explicit empty string so later readers never see a missing key.
            ls_Version = gf_ExecuteQueryScalar(ls_SQLString, HttpContext.Current.Session("cnGlobal"))
            If ls_Version = "" Then
                HttpContext.Current.Session("gs_Coname") = ""
            Else
                HttpContext.Current.Session("gs_Coname") = ls_Version
            End If
            gp_SetCompanyInfoSession()


            'Sets Global Variable for Closing Date that can be changed in Financial Registration Section
            Try
                ' MAX collapses any number of Company rows to one value. A blank result falls back
                ' to 1 January 1900; day and month are both 1, so the culture-dependent parse of
                ' "01/01/1900" cannot swap them. A value that will not parse is swallowed by the
                ' empty Catch, leaving gs_ClosingDate unset.
                ls_Version = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                If ls_Version.Trim() = "" Then
                    HttpContext.Current.Session("gs_ClosingDate") = CDate("01/01/1900")
                Else
                    HttpContext.Current.Session("gs_ClosingDate") = CDate(ls_Version)
                End If
            Catch
            End Try

            'Sets Global Variable for Company First FY Date that can be changed in Financial Registration Section
            Try
                ' Whether or not the stored value is blank, the session value comes from
                ' gf_GetCurrentFiscalYearStartDate; blank input is passed on as "". Errors are
                ' swallowed, as in the closing-date block.
                ls_Version = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                If ls_Version.Trim() = "" Then
                    HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                Else
                    HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(ls_Version)
                End If
            Catch
            End Try


            ' Currency symbol lookup. Jet compares the GUID directly and embeds it with its {guid
            ' {...}} literal syntax. Other providers convert the id to VARCHAR(40) before MAX and
            ' then match it as a quoted, brace-wrapped string. Any failure here, including a
            ' missing gs_DataProvider, is routed to gp_ExceptionHandler and not silently ignored.
            Try
                If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                    ls_Version = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
                Else
                    ls_Version = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
                End If
                If ls_Version <> "" Then
                    If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                        ls_Version = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & ls_Version & "}}", HttpContext.Current.Session("cnGlobal"))
                    Else
                        ls_Version = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & ls_Version & "}'", HttpContext.Current.Session("cnGlobal"))
                    End If
                    ' A blank symbol, or a Company table with no currency id, falls back to the
                    ' currency symbol of the thread's current culture.
                    If ls_Version.Trim() <> "" Then
                        HttpContext.Current.Session("gs_CoCurrencySymbol") = ls_Version
                    Else
                        HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                    End If
                Else
                    HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                End If
            Catch le_Err
                ' no data for value of Company's CoCurrency field an in Currency field
                gp_ExceptionHandler(le_Err, False)
            End Try

            'Sets Global Variable for BillingStartDate that can be changed in Financial Registration Section
            ls_Date = ""
            ' to make the date more accurate
            ls_Date = "SELECT MIN(MinDate)  AS [Date] FROM ( "
            ' Each inner SELECT takes the earliest date from one activity table, and UNION ALL
            ' stacks the four results. The outer MIN then picks the overall earliest. A table with
            ' no rows contributes NULL, which MIN ignores, so the result is blank only when all
            ' four tables are empty.
            ls_Date = ls_Date & "SELECT Min(ELDate) AS MinDate from ExpenseLog "
            ls_Date = ls_Date & "UNION ALL "
            ls_Date = ls_Date & "select Min(TEDAte) AS MinDate from TimeEntry "
            ls_Date = ls_Date & "UNION ALL "
            ls_Date = ls_Date & "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
            ls_Date = ls_Date & "UNION ALL "
            ls_Date = ls_Date & "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"

            ls_Currency = gf_ExecuteQueryScalar(ls_Date, HttpContext.Current.Session("cnGlobal"))
            If ls_Currency <> "" Then
                ' If the earliest activity falls in a year before the current one, FromDate is 1
                ' January of that year. For example, activity first seen three years ago gives 1
                ' January of that year. Activity first seen this year, or no activity at all,
                ' gives 1 January 1970. This block has no Try, so a result CDate cannot parse
                ' propagates to the caller.
                If CDate(ls_Currency).Year <= Today().Year - 1 Then
                    HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CDate(ls_Currency).Year))
                Else
                    HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                End If
            Else
                HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
            End If

            'Sets Global turn off save update alerts variable
            'Not to be set from setting file
            HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
            ' The default 0 stands unless BQSTable holds a non-blank value for this parameter;
            ' that value is stored as the returned string.
            Try
                ls_Currency = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
                If ls_Currency.Trim() <> "" Then
                    HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = ls_Currency
                End If
            Catch
            End Try
            'Added for loading host properly

            ' Holds the current selected symbol from currency multiplier
            ' this is default when the program starts
            HttpContext.Current.Session("HomeCurrencySymbol") = "$"
            ' "$" stays the home symbol unless the Company-to-CurrencyMultiplier join yields a
            ' non-blank symbol; errors keep the default.
            Try
                ls_Currency = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", HttpContext.Current.Session("cnGlobal"))
                If ls_Currency.Trim() <> "" Then
                    HttpContext.Current.Session("HomeCurrencySymbol") = ls_Currency
                End If
            Catch
            End Try


            ' The settings-file reads that follow in this branch all use Session("gs_SettingPath")
            ' and come after this call.
            gp_InitializeGlobilization()
            gp_SetCultureSessions()
            gp_InitializeSettingsFilePath()
            'Use this parameter to display the error console and report ready status
            HttpContext.Current.Session("DisplayExceptions") = 0
            Try
                ' A non-blank ShowErrors entry is stored as the string read; a blank entry or a
                ' read failure leaves 0.
                ls_Currency = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ShowErrors", HttpContext.Current.Session("gs_SettingPath"))
                If ls_Currency.Trim() <> "" Then
                    HttpContext.Current.Session("DisplayExceptions") = ls_Currency
                Else
                    HttpContext.Current.Session("DisplayExceptions") = 0
                End If
            Catch
            End Try

            ' The database catalog name is appended as a subfolder, adding a backslash only if the
            ' setting lacks one. Both "X" and "X\" end up as "X\<catalog>". Failure to create the
            ' folder is ignored.
            HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
            If Not HttpContext.Current.Session("LinkedFilePath").ToString.EndsWith("\") Then
                HttpContext.Current.Session("LinkedFilePath") += "\" & HttpContext.Current.Session("gs_InitialCatalog")
            Else
                HttpContext.Current.Session("LinkedFilePath") += HttpContext.Current.Session("gs_InitialCatalog")
            End If
            If Not System.IO.Directory.Exists(HttpContext.Current.Session("LinkedFilePath")) Then
                Try
                    System.IO.Directory.CreateDirectory(HttpContext.Current.Session("LinkedFilePath"))
                Catch
                End Try
            End If
            HttpContext.Current.Session("ReportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath"))
            If Not System.IO.Directory.Exists(HttpContext.Current.Session("ReportsPath")) Then
                ' MapPath("~") resolves against the application root, whatever the folder of the
                ' current request. The fallback is written back to the settings file, so later
                ' sessions read it directly. The folder itself is not created.
                HttpContext.Current.Session("ReportsPath") = HttpContext.Current.Server.MapPath("~") & "\Reports"
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath("~") & "\Reports", HttpContext.Current.Session("gs_SettingPath"))
            End If
            ' Unlike the reports fallback, MapPath(".") resolves against the folder of the current
            ' request, so the invoices fallback depends on which page triggered initialization. It
            ' is also written back to the settings file and is not created.
            HttpContext.Current.Session("InvoicesPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Session("gs_SettingPath"))
            If Not System.IO.Directory.Exists(HttpContext.Current.Session("InvoicesPath")) Then
                HttpContext.Current.Session("InvoicesPath") = HttpContext.Current.Server.MapPath(".") & "\Invoices"
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") & "\Invoices", HttpContext.Current.Session("gs_SettingPath"))
            End If

            'Sets a session ID for this Instance
            HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

            'Sets gs_CustomInvoicesPath (defaults to gsInvoicesPath) 
            '            and gs_CustomReportsPath (defaults to gsReportsPath; Note: No report type variance as is with invoices right now) as session variables.
            HttpContext.Current.Session("CustomInvoiceReportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", HttpContext.Current.Session("gs_SettingPath"))
            ' Appending "" forces a string, so a Nothing session value becomes empty. With no
            ' custom path, both custom paths mirror the standard invoice and report folders.
            ' Otherwise both point at the one custom folder, which is created if missing; creation
            ' errors are ignored.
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
            ' The host-mode exports folder defaults to ReportExports\ under the physical
            ' application root, with a trailing backslash, and is created if absent.
            HttpContext.Current.Session("gs_ReportExportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode", HttpContext.Current.Session("gs_SettingPath"))
            If HttpContext.Current.Session("gs_ReportExportsPath") = "" Then
                HttpContext.Current.Session("gs_ReportExportsPath") = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
            End If

            If Not System.IO.Directory.Exists(HttpContext.Current.Session("gs_ReportExportsPath")) Then
                Try
                    System.IO.Directory.CreateDirectory(HttpContext.Current.Session("gs_ReportExportsPath"))
                Catch
                End Try
            End If
        Else
            ' In this branch the settings path is initialized before any settings-file read, so
            ' every read below uses it.
            gp_InitializeSettingsFilePath()

            ' A blank entry becomes the integer 29; otherwise the setting's string is kept, so
            ' later code sees either type.
            HttpContext.Current.Session("NOOFAJAXRECORDS") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath"))
            If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
                HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
            End If

            ' Unlike the HOST branch, the attachment path is used as read, with no catalog
            ' subfolder and no folder creation; both values are read again further down.
            HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("LogFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))

            ' Same fallback as in the HOST branch: a missing folder is replaced by Reports under
            ' the application root and written back to the settings file.
            HttpContext.Current.Session("ReportsPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath"))
            If Not System.IO.Directory.Exists(HttpContext.Current.Session("ReportsPath")) Then
                HttpContext.Current.Session("ReportsPath") = HttpContext.Current.Server.MapPath("~") & "\Reports"
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath("~") & "\Reports", HttpContext.Current.Session("gs_SettingPath"))
            End If
            HttpContext.Current.Session("InvoicesPath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Session("gs_SettingPath"))
            If Not System.IO.Directory.Exists(HttpContext.Current.Session("InvoicesPath")) Then
                ' MapPath(".") is relative to the current request's folder, as in the HOST branch.
                HttpContext.Current.Session("InvoicesPath") = HttpContext.Current.Server.MapPath(".") & "\Invoices"
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") & "\Invoices", HttpContext.Current.Session("gs_SettingPath"))
            End If

            ' An existing session connection is reopened only when it is closed and the provider
            ' is JET; with no connection, gp_cnGlobal(True) is called. The CType throws if the
            ' session holds an object that is not an OleDbConnection.
            If Not CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection) Is Nothing Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                    End If
                End If
            Else
                gp_cnGlobal(True)
            End If

            'Sets Global Variable for Closing Date that can be changed in Financial Registration Section
            Try
                ' The blank-date fallback here is built through gf_ConvertDateToString instead of
                ' a literal, but it still yields 1 January 1900.
                ls_Dates = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                If ls_Dates.Trim() = "" Then
                    HttpContext.Current.Session("gs_ClosingDate") = CDate(gf_ConvertDateToString("1", "1", "1900"))
                Else
                    HttpContext.Current.Session("gs_ClosingDate") = CDate(ls_Dates)
                End If
            Catch
            End Try

            'Sets Global Variable for Company First FY Date that can be changed in Financial Registration Section
            Try
                ' Same fiscal-year lookup as the HOST branch; errors are swallowed.
                ls_Dates = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                If ls_Dates.Trim() = "" Then
                    HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                Else
                    HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(ls_Dates)
                End If
            Catch
            End Try

            Try
                ' Same provider-specific currency lookup as the HOST branch; failures go to
                ' gp_ExceptionHandler.
                If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                    ls_Dates = gf_ExecuteQueryScalar("SELECT MAX(CurrencyID) AS MaxOfCurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
                Else
                    ls_Dates = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS MaxOfCurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
                End If
                If ls_Dates <> "" Then
                    If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                        ls_Dates = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & ls_Dates & "}}", HttpContext.Current.Session("cnGlobal"))
                    Else
                        ls_Dates = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & ls_Dates & "}'", HttpContext.Current.Session("cnGlobal"))
                    End If
                    If ls_Dates.Trim() <> "" Then
                        HttpContext.Current.Session("gs_CoCurrencySymbol") = ls_Dates
                    Else
                        HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                    End If
                Else
                    HttpContext.Current.Session("gs_CoCurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                End If
                ' A new CultureInfo built from the current LCID is a writable copy, which is why
                ' the symbol is set on it and then assigned back. The current thread's culture may
                ' be read-only and could not be edited in place. Only the current thread's
                ' currency formatting changes.
                If HttpContext.Current.Session("gs_CoCurrencySymbol") <> "" Then
                    Dim ciInfo As New System.Globalization.CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.LCID)

                    ciInfo.NumberFormat.CurrencySymbol = HttpContext.Current.Session("gs_CoCurrencySymbol")
                    System.Threading.Thread.CurrentThread.CurrentCulture = ciInfo
                End If
            Catch ex As Exception
                ' no data for value of Company's CoCurrency field an in Currency field
                gp_ExceptionHandler(ex, False)
            End Try

            'Sets Global Variable for BillingStartDate that can be changed in Financial Registration Section
            ls_Currency = ""
            ' to make the date more accurate
            ls_Currency = "SELECT MIN(MinDate)  AS [Date] FROM ( "
            ls_Currency = ls_Currency & "SELECT Min(ELDate) AS MinDate from ExpenseLog "
            ls_Currency = ls_Currency & "UNION ALL "
            ls_Currency = ls_Currency & "select Min(TEDAte) AS MinDate from TimeEntry "
            ls_Currency = ls_Currency & "UNION ALL "
            ls_Currency = ls_Currency & "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
            ls_Currency = ls_Currency & "UNION ALL "
            ls_Currency = ls_Currency & "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"

            ' Same earliest-activity rule as the HOST branch: an earlier year gives 1 January of
            ' that year; the current year or no data gives 1 January 1970. Parse errors are not
            ' caught.
            ls_Dates = gf_ExecuteQueryScalar(ls_Currency, HttpContext.Current.Session("cnGlobal"))
            If ls_Dates <> "" Then
                If CDate(ls_Dates).Year <= Today().Year - 1 Then
                    HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CDate(ls_Dates).Year))
                Else
                    HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                End If
            Else
                HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
            End If
            ' Holds the current selected symbol from currency multiplier
            ' this is default when the program starts
            HttpContext.Current.Session("HomeCurrencySymbol") = "$"
            ' The "$" default is replaced only by a non-blank joined symbol; errors keep "$".
            Try
                ls_Currency = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", HttpContext.Current.Session("cnGlobal"))
                If ls_Currency.Trim() <> "" Then
                    HttpContext.Current.Session("HomeCurrencySymbol") = ls_Currency
                End If
            Catch
            End Try
            ' These repeat the earlier reads of the same two keys, so the session ends up with the
            ' same settings-file values.
            HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("LogFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))

            'Use this parameter to display the error console and report ready status
            HttpContext.Current.Session("DisplayExceptions") = 0
            Try
                ' ShowErrors is stored as read when non-blank, otherwise 0; read failures leave
                ' the 0 set just above.
                ls_Currency = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ShowErrors", HttpContext.Current.Session("gs_SettingPath"))
                If ls_Currency.Trim() <> "" Then
                    HttpContext.Current.Session("DisplayExceptions") = ls_Currency
                Else
                    HttpContext.Current.Session("DisplayExceptions") = 0
                End If
            Catch
            End Try

            ' In this branch the globalization calls run last, after the thread culture's currency
            ' symbol has been replaced above.
            gp_InitializeGlobilization()
            gp_SetCultureSessions()

        End If

    End Sub

#End Region

End Module
