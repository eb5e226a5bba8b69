Imports System.IO
Imports System.Data.OleDb
Imports System.Collections
Imports System.Reflection
Imports System.data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System

''' <summary>
''' Creates a new company database or opens an existing one, on SQL Server or as an Access .mdb
''' file, then records the choice in the settings file and prepares the session. cmdOK_Click drives
''' the whole flow: it validates the form, creates or opens the database, checks its version with
''' fp_checkValidDB, and writes connection and folder settings through ff_WriteSettings. For a new
''' database it then seeds tables by copying rows out of Setting\Activity.cdb through the fp_Import*
''' routines and gp_ImportReportList. Page_Load stores the mode and provider in Session("DBMode")
''' and Session("DBProviderType") on the first request, and later handlers and postbacks read those
''' session values. Passwords kept in the settings file pass through DoEncrypt and DoDecrypt, which
''' wrap the chained hex cipher in gf_crypt.
''' </summary>
Public Class frmNewdatabase
    Inherits System.Web.UI.Page

    Dim gb_InEvalMode As Boolean = True
    ''' <summary>
    ''' Key that gf_crypt cycles through, one character per input character, on every DoEncrypt and
    ''' DoDecrypt call; values already saved in the settings file decode only with this same key, so
    ''' changing it leaves previously stored passwords unreadable.
    ''' </summary>
    Const crypt_Key = "BRINOMEX" ' Encryption Key

    ''' <summary>
    ''' Handles the Create/Open button: validates the form, creates or opens the chosen database,
    ''' then writes the settings file, seeds a new database, loads session state and redirects to
    ''' default.aspx. Validation failures set txtMessage and return early, so nothing is written for
    ''' them; the two error-page paths end the response instead. The branch taken depends on
    ''' chkSQLDB and on Session("DBMode"), which Page_Load stored on the first request.
    ''' </summary>
    Protected Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click
        Dim ls_ServerName As String
        Dim ls_DBName As String
        Dim ls_ConnectString As String
        Dim ls_UID As String
        Dim ls_PWD As String
        Dim ls_Password As String
        Dim ls_ErrMsg As String
        Dim li_ret As Integer
        Dim ls_PWDFileName As String = ""

        ls_ServerName = ""
        ls_DBName = ""
        ls_UID = ""
        ls_PWD = ""
        ' Default Access database password; it stays in use when txtPassword is empty and is also
        ' the fallback when the .PWD lookup further down yields an empty value.
        ls_Password = "admin"

        ' Pre-filled with 255 spaces before being handed to the create calls; when one of them
        ' returns nonzero, its contents appear inside the error message shown to the user.
        ls_ErrMsg = Space(255)
        ls_DBName = txtDatabaseName.Text

        lblVersion.Text = CStr(Session("ls_Version"))

        ' SQL Server branch. Page_Load forces chkSQLDB off for the JET provider and on for SQL and
        ' MSDE on every request, so with those providers the DataProviderType from the URL decides
        ' which branch runs.
        If chkSQLDB.Checked Then
            ' ============ Open SQL Database ================
            ls_ServerName = txtSQLServerName.Text
            ls_DBName = txtDatabaseName.Text
            ls_UID = txtSQLUserID.Text
            ls_PWD = txtSQLPassword.Text

            ' Only the exact value NEW creates a database; OPEN, OPENSAMPLE and any other mode
            ' fall through to the open branch further down.
            If Session("DBMode") = "NEW" Then
                ' The company name is required before the database is created because, after
                ' creation, fp_updateCompanyTable inserts it into the Company table.
                If txtCompanyName.Text.Trim = "" Then
                    txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                    Exit Sub
                End If

                '============= CREATE SQL DATABASE =================
                If chkUseWinAuth.Checked = False Then
                    ' Creating with a SQL login needs all four values; the Windows-authentication
                    ' branch further down asks only for server and database name.
                    If ls_ServerName = "" Or ls_DBName = "" Or ls_UID = "" Or ls_PWD = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If

                    '2. create database with user ID and password
                    li_ret = gf_CreateSQLDatabase("BQ2015", ls_ServerName, ls_UID, ls_PWD, ls_DBName, ls_ErrMsg, "", "0", 0, 1)

                    ' The create call above differs from the Windows-authentication one only by
                    ' passing the user ID and password and "0" where that one passes "1". A return
                    ' of 0 counts as success; any other value is shown together with ls_ErrMsg and
                    ' the handler returns.
                    If li_ret = 0 Then
                        txtMessage.Text = "Database created successfully."
                    Else

                        txtMessage.Text = "An error occurred while creating data base ( " & ls_ErrMsg & " - " & li_ret.ToString() & " )"
                        Exit Sub

                    End If
                Else

                    ' With Windows authentication the user ID and password boxes are ignored and
                    ' empty strings go to the create call.
                    If ls_ServerName = "" Or ls_DBName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name and database name."
                        Exit Sub
                    End If

                    '2. create database with Windows authentication
                    li_ret = gf_CreateSQLDatabase("BQ2015", ls_ServerName, "", "", ls_DBName, ls_ErrMsg, "", "1", 0, 1)

                    ' Same success test as the SQL-login branch: 0 means created. The settings
                    ' themselves are written later in the li_ret block.
                    If li_ret = 0 Then
                        txtMessage.Text = "Database created successfully."
                    Else
                        txtMessage.Text = "An error occurred while creating data base ( " & ls_ErrMsg & " - " & li_ret.ToString() & " )"
                        Exit Sub
                    End If
                End If

            Else

                ' Opening an existing SQL database: the connection string is assembled by
                ' concatenating the form values, either with SQL credentials or with integrated
                ' security.
                If chkUseWinAuth.Checked = False Then
                    If ls_ServerName = "" Or ls_DBName = "" Or ls_UID = "" Or ls_PWD = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If
                    ' Example: server SRV1, database Acme, user u1 and password pw give
                    ' Provider=SQLOLEDB;Data Source=SRV1;Initial Catalog=Acme;User
                    ' ID=u1;Password=pw.
                    ls_ConnectString = "Provider=SQLOLEDB;Data Source=" & ls_ServerName & ";Initial Catalog=" & ls_DBName & ";User ID=" & ls_UID & ";Password=" & ls_PWD
                Else
                    If ls_ServerName = "" Or ls_DBName = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name."
                        Exit Sub
                    End If

                    ' Integrated Security = SSPI makes the provider log in as the Windows identity
                    ' the web process runs under, so the entered user ID and password are not part
                    ' of this string.
                    ls_ConnectString = "Provider=SQLOLEDB;Data Source=" & ls_ServerName & ";Initial Catalog=" & ls_DBName & ";Integrated Security = SSPI;"
                End If

                Dim lo_Conn As New OleDbConnection(ls_ConnectString)
                Dim result As String

                Try
                    ' A successful Open shows that server, catalog and credentials work;
                    ' fp_checkValidDB then rejects a database whose Miscellaneous.VersionNum is
                    ' not 16.00, returning the text to display on the form.
                    lo_Conn.Open()

                    ' Perform necessary checks - Version number matches, etc
                    result = fp_checkValidDB(lo_Conn)
                    If result <> "" Then
                        txtMessage.Text = result
                        Exit Sub
                    End If
                Catch ex As OleDbException
                    ' Provider errors such as a bad login or unknown server are shown on the form
                    ' with the exception's HRESULT error code, so the user can correct the values
                    ' and submit again.
                    txtMessage.Text = ex.Message & "<BR>Error Code: " & ex.ErrorCode
                    Exit Sub
                Catch ex As Exception
                    ' Any other failure replaces the page with a full HTML report built by
                    ' gf_BuildHTMLErrMsg, including stack trace and source. Response.End stops the
                    ' request by throwing ThreadAbortException, so the Exit Sub after it is
                    ' normally not reached.
                    Dim ls_ErrorMessage As String = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                    ls_ErrorMessage += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"

                    ls_ErrorMessage += "Error Message:-  " & ex.Message & "<BR>"
                    ls_ErrorMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    ls_ErrorMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                    Dim ls_HowToFix As String = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMessage, ls_HowToFix, ""))
                    HttpContext.Current.Response.End()
                    Exit Sub
                End Try

                ' Settings are written only when the connection actually opened, after closing it.
                ' DBName is blanked for SQL because the catalog name is kept under InitialCatalog,
                ' and PWD is stored in the encrypted hex form from DoEncrypt.
                If lo_Conn.State = ConnectionState.Open Then
                    lo_Conn.Close()
                    lo_Conn = Nothing

                    ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "DBName", "", Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "ServerName", ls_ServerName, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "InitialCatalog", ls_DBName, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "UID", ls_UID, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(ls_PWD), Session("gs_SettingPath"))
                    ' CInt of a Boolean gives -1 for True and 0 for False; Page_Load reads this
                    ' key back with CBool, which turns -1 into True and 0 into False.
                    ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkUseWinAuth.Checked), Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "ShowErrors", "-1", Session("gs_SettingPath"))
                    li_ret = 0
                End If

            End If

        Else

            ' Access (.mdb) branch. A bare name is expanded to a full path before any existence
            ' check, so the checks, the create call and the saved DBName all use the same value.
            ls_DBName = txtDatabaseName.Text

            If ls_DBName = "" Then
                txtMessage.Text = "Please provide your company data file name."
                Exit Sub
            End If

            ' ============ NEW COMPANY ================
            If Not ls_DBName.EndsWith(".mdb") Then
                ' Adds the extension when it is missing, e.g. Acme becomes Acme.mdb.
                ls_DBName = ls_DBName & ".mdb"
            End If

            If Not ls_DBName.Contains("\") Then
                ' A name with no backslash goes into the fixed data folder on the drive holding
                ' the web application: for Server.MapPath(".") = D:\inetpub\app, IndexOf(":") is
                ' 1, Substring(0, 2) gives D:, and Acme.mdb becomes D: followed by that folder
                ' path and \Acme.mdb.
                ls_DBName = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2015\" & ls_DBName
            End If

            Dim fileInfo As New System.IO.FileInfo(ls_DBName)

            ' A missing folder is created only when creating a database; in open mode it means the
            ' path is wrong or not readable, so the request stops with a message.
            If Not IO.Directory.Exists(fileInfo.DirectoryName) Then
                ' Data Path does not exists.
                If Session("DBMode") = "NEW" Then
                    ' Need to create a new database. So we need to create the directory here.

                    If txtCompanyName.Text.Trim = "" Then
                        txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                        Exit Sub
                    End If

                    Try
                        ' gp_ApplyFolderPermission runs on the newly created folder; an exception
                        ' from either the creation or the permission step is swallowed and the
                        ' file checks below still run.
                        Dim dr As DirectoryInfo = IO.Directory.CreateDirectory(fileInfo.DirectoryName)

                        '============= Change Permission Folder ===================
                        gp_ApplyFolderPermission(dr)
                    Catch ex As Exception
                        ' Just ignore directory creation failure here.
                    End Try
                Else ' For OPEN DB MODE
                    ' For open, we need to display error message here.
                    txtMessage.Text = "The specified data file path does not exists. or you do not have proper permission to this data path. Please select a correct data file name and path or check permissions."
                    Exit Sub
                End If
            End If

            ' File existence and mode together pick one of four cases: NEW with no file creates
            ' it, OPEN with no file is rejected, NEW with an existing file is rejected so that
            ' file is not replaced, and OPEN with an existing file is opened and validated.
            If Not fileInfo.Exists Then
                If Session("DBMode") = "NEW" Then
                    '============= Create Access DATABASE =================
                    If txtCompanyName.Text.Trim = "" Then
                        txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                        Exit Sub
                    End If

                    ' As with the SQL create calls, a return of 0 is treated as created and
                    ' anything else is reported with ls_ErrMsg before returning.
                    li_ret = gf_CreateAccessDatabase("BQ2015", ls_DBName, ls_ErrMsg, "")

                    If li_ret = 0 Then
                        txtMessage.Text = "Database created successfully."
                    Else

                        txtMessage.Text = "An error occurred while creating data base ( " & ls_ErrMsg & " - " & li_ret.ToString() & " )"
                        Exit Sub
                    End If

                Else  ' For OPEN DB MODE
                    txtMessage.Text = "The File ( " & ls_DBName & " ) does not exists. Please select a valid BillQuick data file."
                    Exit Sub
                End If
            Else
                If Session("DBMode") = "NEW" Then
                    txtMessage.Text = "The file ( " & ls_DBName & " ) already exists. Please select a different data file name."
                    Exit Sub
                Else
                    ' A typed password takes precedence over the default. The box is visible only
                    ' when Page_Load sees PWDMODE=ON, which the redirect below adds after both
                    ' password attempts fail.
                    If txtPassword.Text IsNot Nothing AndAlso txtPassword.Text <> "" Then
                        ls_Password = txtPassword.Text
                    End If

                    ' The ACE OLEDB provider opens the .mdb and receives the database password
                    ' through the Jet OLEDB:Database Password property.
                    ls_ConnectString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ";Jet OLEDB:Database Password=" & ls_Password

                    Dim lo_Conn As New OleDbConnection(ls_ConnectString)
                    Dim result As String
                    Try
                        lo_Conn.Open()
                        ' Perform necessary checks - Version number matches, etc 
                        result = fp_checkValidDB(lo_Conn)
                        ' A non-empty result means the file opened but fp_checkValidDB found the
                        ' wrong version or could not read it; the text is shown and nothing is
                        ' saved.
                        If result <> "" Then
                            txtMessage.Text = result
                            Exit Sub
                        End If

                    Catch ex As OleDbException
                        ' A wrong-password error gets one retry with a password kept in a .PWD
                        ' file next to the data file; any other provider error ends the request
                        ' with the HTML error page.
                        If ex.Message.ToLower().Contains("not a valid password") Then

                            ' Replaces the last three characters of the path, e.g.
                            ' D:\Data\Acme.mdb becomes D:\Data\Acme.PWD.
                            ls_PWDFileName = ls_DBName.Substring(0, ls_DBName.Length - 3) & "PWD"
                            If System.IO.File.Exists(ls_PWDFileName) Then
                                Dim fs As New System.IO.StreamReader(ls_PWDFileName)

                                ' Only the first line of the file is read; it is treated as
                                ' encrypted and passed through DoDecrypt below.
                                ls_Password = fs.ReadLine()
                                fs.Close()
                            End If


                            ' An empty first line, or an empty file whose ReadLine returns Nothing
                            ' (which compares equal to ""), falls back to the default password.
                            If ls_Password <> "" Then
                                ls_Password = DoDecrypt(ls_Password)
                            Else
                                ls_Password = "admin"
                            End If


                            ls_ConnectString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ";Jet OLEDB:Database Password=" & ls_Password
                            ' The same connection object is reused; its ConnectionString can be
                            ' replaced because the failed Open left it closed.
                            lo_Conn.ConnectionString = ls_ConnectString

                            Try
                                lo_Conn.Open()

                            Catch exPwd As OleDbException
                                If exPwd.Message.ToLower().Contains("not a valid password") Then
                                    ' A second wrong-password failure reloads the page in open
                                    ' mode with PWDMODE=ON so the user can type the password into
                                    ' txtPassword; Response.Redirect ends the current request.
                                    Response.Redirect("frmNewdatabase.aspx?Mode=OPEN&DataProviderType=JET&PWDMODE=ON")
                                End If

                            End Try
                        Else

                            ' Provider errors other than a wrong password get the same HTML error
                            ' page as unexpected failures, and Response.End stops the request.
                            Dim ls_ErrorMessage As String = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                            ls_ErrorMessage += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"

                            ls_ErrorMessage += "Error Message:-  " & ex.Message & "<BR>"
                            ls_ErrorMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            ls_ErrorMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                            Dim ls_HowToFix As String = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMessage, ls_HowToFix, ""))
                            HttpContext.Current.Response.End()

                        End If

                    Catch ex As Exception
                        Dim ls_ErrorMessage As String = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                        ls_ErrorMessage += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"

                        ls_ErrorMessage += "Error Message:-  " & ex.Message & "<BR>"
                        ls_ErrorMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        ls_ErrorMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                        Dim ls_HowToFix As String = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMessage, ls_HowToFix, ""))
                        HttpContext.Current.Response.End()
                        Exit Sub


                    End Try

                    ' Entered only when one of the opens succeeded, either the first try or the
                    ' .PWD retry; the password actually used is stored encrypted, along with the
                    ' provider, the full path and an encrypted product code.
                    If lo_Conn.State = ConnectionState.Open Then
                        lo_Conn.Close()
                        lo_Conn = Nothing

                        ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
                        ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, Session("gs_SettingPath"))
                        Dim PWD As String = DoEncrypt(ls_Password)
                        ff_WriteSettings("APPSETTINGS", "Password", PWD, Session("gs_SettingPath"))
                        ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2015E"), Session("gs_SettingPath"))
                        ff_WriteSettings("APPSETTINGS", "ShowErrors", "-1", Session("gs_SettingPath"))
                        li_ret = 0
                    End If
                End If

            End If

        End If ' TO check for SQL or JET connection.

        ' Gives the session a default settings file under the application's Setting folder when
        ' none is set, so the writes below have a target.
        If Session("gs_SettingPath") Is Nothing Then
            Dim ls_SettingPath = Server.MapPath(".") & "\Setting\BQWEBIS2015.ini"
            Session("gs_SettingPath") = ls_SettingPath
        End If

        ' li_ret is an Integer that starts at 0, and each path above that sets it nonzero also
        ' returns, so any request that gets this far enters this block.
        If li_ret = 0 Then
            ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))

            ' Writes the provider-specific keys from this request's values, so create and open
            ' both end with the same set of settings; a newly created database gets its keys only
            ' here.
            If Not chkSQLDB.Checked Then ' If Access then update for Databae name. Other wise keep original Database name in the settings file
                ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, Session("gs_SettingPath"))
                Dim PWD As String = DoEncrypt(ls_Password)
                ff_WriteSettings("APPSETTINGS", "Password", PWD, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2015E"), Session("gs_SettingPath"))
                ' The box now shows the resolved full path, so a bare name typed earlier is
                ' displayed as the complete .mdb path.
                txtDatabaseName.Text = ls_DBName

                '=========== change permsiion data file ===============
                gp_ApplyFolderFilePermission(ls_DBName)

            Else
                ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "DBName", "", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ServerName", ls_ServerName, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "InitialCatalog", ls_DBName, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UID", ls_UID, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(ls_PWD), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkUseWinAuth.Checked), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2015E"), Session("gs_SettingPath"))
            End If

            ff_WriteSettings("APPSETTINGS", "ShowErrors", "-1", Session("gs_SettingPath"))

            ' Save reports and invoices path
            If txtReportsLocation.Text.Trim <> "" Then
                ' Report and invoice folders are saved only when their boxes are non-empty; a
                ' folder that does not exist is not created but replaced by the default ..\Reports
                ' or ..\Invoices next to the application.
                If IO.Directory.Exists(txtReportsLocation.Text.Trim) Then
                    ff_WriteSettings("APPSETTINGS", "ReportsPath", txtReportsLocation.Text.Trim, Session("gs_SettingPath"))
                Else
                    ff_WriteSettings("APPSETTINGS", "ReportsPath", Server.MapPath("..\Reports"), Session("gs_SettingPath"))
                End If
            End If

            If txtInvoicesLocation.Text.Trim <> "" Then
                ' Same rule for invoices: an existing folder is kept as typed, a missing one falls
                ' back to ..\Invoices.
                If IO.Directory.Exists(txtInvoicesLocation.Text.Trim) Then
                    ff_WriteSettings("APPSETTINGS", "InvoicesPath", txtInvoicesLocation.Text.Trim, Session("gs_SettingPath"))
                Else
                    ff_WriteSettings("APPSETTINGS", "InvoicesPath", Server.MapPath("..\Invoices"), Session("gs_SettingPath"))
                End If
            End If

            'Update paths before connection string is established. Code also exists in login page to check for missing directories
            Dim docPath As String = ""

            'Create fileattachment path directory if missing
            If txtFileAttachment.Text.Trim <> "" Then
                ' An empty attachment box falls back to the FileAttachment folder inside the
                ' default data folder on the application's drive, the same default Page_Load shows
                ' in the box.
                docPath = txtFileAttachment.Text.Trim
            Else
                'Use default FileAttachment Location
                docPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2015\FileAttachment\"
            End If

            ' docPath cannot be empty here, since it is either non-empty trimmed text or the
            ' default path, so FileAttachmentPath is written on every pass through this block.
            If docPath <> "" Then
                If Not IO.Directory.Exists(docPath) Then
                    Try
                        ' A missing folder is created and given permissions, an existing one has
                        ' permissions applied again; exceptions from either are ignored, so a
                        ' folder that could not be created is still saved as the setting.
                        Dim dr As IO.DirectoryInfo = IO.Directory.CreateDirectory(docPath)

                        '============= Change Permission Folder ===================
                        gp_ApplyFolderPermission(dr)
                    Catch ex As Exception
                        ' Just ignore directory creation failure here.
                    End Try
                Else
                    Try
                        '============= Change Permission Folder ===================
                        Dim dirInfo As New IO.DirectoryInfo(docPath)
                        gp_ApplyFolderPermission(dirInfo)
                    Catch ex As Exception
                        ' Just eat the exception.  This permission was given before.
                    End Try
                End If

                ff_WriteSettings("APPSETTINGS", "FileAttachmentPath", docPath, Session("gs_SettingPath"))
            End If

            ' Save Log path
            docPath = ""
            ' The log folder follows the same pattern as the attachment folder, defaulting to the
            ' data folder itself.
            If txtLogPath.Text.Trim <> "" Then
                docPath = txtLogPath.Text.Trim
            Else
                ' Default Document path is Company Data folder
                docPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2015\"

            End If

            If docPath <> "" Then
                If Not IO.Directory.Exists(docPath) Then
                    Try
                        Dim dr As IO.DirectoryInfo = IO.Directory.CreateDirectory(docPath)

                        '============= Change Permission Folder ===================
                        gp_ApplyFolderPermission(dr)
                    Catch ex As Exception
                        ' Just ignore directory creation failure here.
                    End Try
                Else
                    Try
                        '============= Change Permission Folder ===================
                        Dim dirInfo As New IO.DirectoryInfo(docPath)
                        gp_ApplyFolderPermission(dirInfo)
                    Catch ex As Exception
                        ' Just eat the exception.  This permission was given before.
                    End Try

                End If
                ' LogEvents stores the checkbox state; Page_Load reads it back with CBool and
                ' treats an empty value as "0", which is off.
                ff_WriteSettings("APPSETTINGS", "LogPath", docPath, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "LogEvents", chkLogPath.Checked, Session("gs_SettingPath"))

            End If

            ' gp_cnGlobal(True) is called before any code here reads Session("cnGlobal"), and
            ' gp_cnGlobal(False) follows the migration step; the seeding, company and settings
            ' calls in between all work through Session("cnGlobal").
            gp_cnGlobal(True)

            ' Seeding happens only when creating. For a SQL provider gf_CreateSQLAccounts runs
            ' first against Session("cnGlobal"), and any exception from it is ignored so seeding
            ' continues.
            If Session("DBMode") = "NEW" Then
                ' Creating new database.....need logins ....need the company created

                If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then

                    Try

                        gf_CreateSQLAccounts(CType(Session("cnGlobal"), OleDbConnection), "")

                    Catch ex As Exception

                    End Try

                End If

                If txtCompanyName.Text.Trim <> "" Then
                    ' The typed company name becomes gs_CoName; fp_updateCompanyTable inserts it
                    ' into Company, and gp_GetCompanyInfo later reads it back from there.
                    Session("gs_CoName") = txtCompanyName.Text.Trim
                End If
                fp_updateCompanyTable()

                ' Each import copies rows from Setting\Activity.cdb into the new database and
                ' ignores its own errors, so one failing table does not stop the next;
                ' fp_SetDefaultInvoiceTemplates and fp_updateBQSTable write settings rows rather
                ' than copying tables.
                fp_importActivityCodes()
                fp_ImportCurrencyMultipliers()
                fp_ImportChartOfAccounts()
                fp_ImportAccountListing()
                gp_ImportReportList()
                fp_ImportEmpSecurityTemplate()
                fp_SetDefaultInvoiceTemplates()
                fp_ImportAccountMapping()
                fp_updateBQSTable()
                fp_ImportTransactionType()

            End If

            ' The rest of the session setup runs as SUPERVISOR with gb_SecurityOn False, before
            ' the settings, custom activity, label and security loaders run.
            Session("gs_UserID") = "SUPERVISOR"
            gp_cnGlobal(True)
            gp_GetCompanyInfo()

            ' Create the web session ID.
            Session("ID") = Session.SessionID

            Session("gb_SecurityOn") = False

            ' get all settings
            gp_GetWebiSettings()
            gp_GetCustomActivities()

            gp_GetCustomLabels()

            gp_SetSecuritySessionVariables()

            'Migrate previous filter and display settings
            fp_MigratePreviousFilterSettingsForAllUsers()

            gp_cnGlobal(False)

            ' Appending an empty string turns a missing session value into "", so without a stored
            ' return URL the redirect is skipped and the page simply renders again.
            Dim LS_strDefaultPage As String = Session("strRequestReturnURL") & ""
            If (LS_strDefaultPage.Length > 0) Then

                ' Keeps the folder part of the return URL: /app/admin/frmLogin.aspx gives
                ' /app/admin and then /app/admin/default.aspx, with ?DBMode=NEW added when
                ' creating; Redirect with True ends the request.
                LS_strDefaultPage = LS_strDefaultPage.Substring(0, LS_strDefaultPage.LastIndexOf("/"))
                If Session("DBMode") = "NEW" Then
                    Response.Redirect(LS_strDefaultPage & "/default.aspx?DBMode=NEW", True)
                Else
                    Response.Redirect(LS_strDefaultPage & "/default.aspx", True)
                End If

            End If

        End If


    End Sub

    ''' <summary>
    ''' Moves per-user filter and display settings saved under an earlier year's parameter prefix to
    ''' the current year's prefix. It runs only when opening an existing database with the migrate
    ''' box ticked, and any exception ends it silently.
    ''' </summary>
    Private Sub fp_MigratePreviousFilterSettingsForAllUsers()

        Try
            If Session("DBMode").ToString().ToUpper <> "NEW" AndAlso chkMigratePreviousFilterSettings.Checked Then
                Dim strSql = ""
                strSql = gf_ExecuteQueryScalar("SELECT VersionNum FROM Miscellaneous;", Session("cnGlobal"))
                Dim ls_WS_Version As Integer = 0
                Dim ls_WS_PreviousVersion As Integer = 0
                If (strSql <> "") Then
                    ' The VersionNum text before the dot sets the years: 16.00 gives 16, so
                    ' ls_WS_Version = 2000 + 16 - 1 = 2015 and the previous year is 2014. A value
                    ' without a dot makes Substring throw and the catch ends the migration.
                    strSql = strSql.Substring(0, strSql.IndexOf("."))
                    ls_WS_Version = 2000 + CInt(strSql) - 1
                    ls_WS_PreviousVersion = ls_WS_Version - 1
                End If

                Dim ParamName As String
                Dim iCnt As String
                Dim qry As String

                ' Four passes; each looks for BQSTable rows named BQWS followed by a year,
                ' starting at the previous year and stepping one year back per pass (2014, 2013,
                ' 2012, 2011 for a 2015 database). The first year with any rows is migrated and
                ' the loop stops, so older years stay untouched.
                For i As Integer = ls_WS_Version To ls_WS_Version - 3 Step -1
                    ParamName = "BQWS" & ls_WS_PreviousVersion
                    qry = "SELECT COUNT(*) FROM BQSTable WHERE ParamName LIKE '" & ParamName & "%';"
                    iCnt = gf_ExecuteQueryScalar(qry, Session("cnGlobal"))

                    If (Not String.IsNullOrEmpty(iCnt) AndAlso iCnt <> "") Then
                        If (CInt(iCnt) > 0) Then

                            'filter settings
                            fp_MigrateFilterSettings(ParamName & "_%_%_FILTERS", ls_WS_Version, ls_WS_PreviousVersion)
                            ' Each pattern relies on LIKE wildcards, e.g. BQWS2014_%_%_TE, and
                            ' fp_MigrateFilterSettings renames each match to the current year.
                            fp_MigrateFilterSettings(ParamName & "_%_%_TE", ls_WS_Version, ls_WS_PreviousVersion)
                            fp_MigrateFilterSettings(ParamName & "_%_%_EE", ls_WS_Version, ls_WS_PreviousVersion)
                            fp_MigrateFilterSettings(ParamName & "_%_%_DISPLAYSETTINGS", ls_WS_Version, ls_WS_PreviousVersion)
                            fp_MigrateFilterSettings(ParamName & "_%_AUTOFILL_SIMPLE_%", ls_WS_Version, ls_WS_PreviousVersion)
                            fp_MigrateFilterSettings(ParamName & "_%_START_STOP", ls_WS_Version, ls_WS_PreviousVersion)

                            'update paths

                            fp_UpdatePaths("SUPERVISOR_MY_LAST_VISITED_PAGE", ls_WS_Version)
                            Exit For
                        End If
                    End If

                    ls_WS_PreviousVersion = ls_WS_PreviousVersion - 1

                Next


            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Rewrites WebUsers product IDs for the first of 2012, 2011 and 2010 whose count query returns
    ''' more than zero: IDs ending in E become WS2015E, P becomes WS2014P and B becomes WS2014B.
    ''' Errors are ignored.
    ''' </summary>
    Private Sub fp_MigratePreviousVersionWebUsers()
        Try
            Dim strSql As String = ""
            Dim prdctCode As String = ""
            Dim prdctCnt As String = ""
            For i As Integer = 12 To 10 Step -1
                prdctCode = "WS20" & i

                strSql = "SELECT COUNT(*) FROM WebUser WHERE ProductID='" & prdctCode & "%'"
                prdctCnt = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))
                If (prdctCnt <> "" AndAlso prdctCnt > 0) Then
                    strSql = "UPDATE WebUsers SET WebUsers.ProductID='WS2015E' WHERE WebUsers.ProductID ='" & prdctCode & "E';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSql)
                    strSql = "UPDATE WebUsers SET WebUsers.ProductID='WS2014P' WHERE WebUsers.ProductID ='" & prdctCode & "P';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSql)
                    strSql = "UPDATE WebUsers SET WebUsers.ProductID='WS2014B' WHERE WebUsers.ProductID = '" & prdctCode & "B';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSql)
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Points each invoice type's REPORTS_ setting at a default template through
    ''' gf_WriteSettingsMain: hourly, HNTE, marketing and overhead share the hourly template; fixed,
    ''' percentage, recurring, recurring-plus-hourly and RNTE share the fixed one; manual, joint and
    ''' cost-plus have their own.
    ''' </summary>
    Private Sub fp_SetDefaultInvoiceTemplates()
        Dim strTemplate As String = ""
        Try
            strTemplate = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", strTemplate, False, "")

            strTemplate = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", strTemplate, False, "")
            strTemplate = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", strTemplate, False, "")

            strTemplate = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", strTemplate, False, "")
            strTemplate = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", strTemplate, False, "")

            strTemplate = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", strTemplate, False, "")
            strTemplate = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGINV", strTemplate, False, "")
            strTemplate = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGPLUSHOURLYINV", strTemplate, False, "")
            strTemplate = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", strTemplate, False, "")

            strTemplate = "Manual Invoices\Manual Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", strTemplate, False, "")

            strTemplate = "Joint Invoices\Joint Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", strTemplate, False, "")

            strTemplate = "Cost Plus Invoices\Cost Plus(by emp title).rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", strTemplate, False, "")

        Catch ex As Exception

        End Try

        ' Outside the Try, so a failure here reaches the caller. RegionInfo.CurrentRegion follows
        ' the thread's current culture, and any region whose display name is not United States
        ' turns FRMPROJECT_SHOW_GST on with -1.
        If System.Globalization.RegionInfo.CurrentRegion.DisplayName.ToString().ToUpper() <> "UNITED STATES" Then
            gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "-1", False, "")
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the system report list: rows with isSystemReport = -1 are deleted from the main
    ''' database, then every ReportList row from Activity.cdb is added through a DataSet and written
    ''' back with an OleDbDataAdapter. All errors are swallowed, so a failure after the delete
    ''' leaves the list without system reports.
    ''' </summary>
    Public Sub gp_ImportReportList()
        Try
            Dim ls_SQL As String = "DELETE FROM ReportList WHERE isSystemReport = -1;"
            gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

            Dim lo_DS As DataSet = New DataSet
            Dim lo_NewRow As DataRow
            Dim lo_DataAdapter As OleDbDataAdapter
            Dim lo_Cmd As OleDbCommand
            Dim lo_Reader As OleDbDataReader
            Dim ls_Connstring As String
            Dim lo_CmdBuilder As OleDbCommandBuilder

            Dim ls_DBName As String
            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""

            Dim lo_ReportConn As OleDbConnection = New OleDbConnection(ls_Connstring)
            lo_ReportConn.Open()

            lo_Cmd = New OleDbCommand("SELECT ReportList.* FROM ReportList;", lo_ReportConn)

            lo_Reader = lo_Cmd.ExecuteReader

            ' The source reader stays open while the target table is filled; they use separate
            ' connections, Activity.cdb and Session("cnGlobal"), so both can be active at once.
            lo_DataAdapter = New OleDbDataAdapter("SELECT ReportList.* FROM ReportList;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "ReportList")

            ' OleDbCommandBuilder derives the INSERT from the adapter's SELECT; rows loaded by
            ' Fill are Unchanged, so Update sends only the rows added in the loop.
            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("ReportList").NewRow

                lo_NewRow("ReportID") = lo_Reader("ReportID")
                ' Appending "" turns a DBNull source value into an empty string before it is put
                ' into the row.
                lo_NewRow("ReportName") = lo_Reader("ReportName") & ""
                lo_NewRow("ReportFileName") = lo_Reader("ReportFileName") & ""
                lo_NewRow("isSystemReport") = lo_Reader("isSystemReport") & ""
                lo_NewRow("ReportGroup") = lo_Reader("ReportGroup") & ""
                lo_NewRow("Industry") = lo_Reader("Industry") & ""
                lo_NewRow("Description") = lo_Reader("Description") & ""
                ' LastUpdated is stamped with the current local time converted to UTC rather than
                ' copied from the source row.
                lo_NewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                lo_DS.Tables("ReportList").Rows.Add(lo_NewRow)

            End While

            lo_Reader.Close()
            lo_DataAdapter.Update(lo_DS.Tables("ReportList"))

            lo_Cmd.Dispose()
            lo_ReportConn.Close()

            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Seeds four general activities, Code GEN with Sub SICK, VAC, HOL or COMP, from Activity.cdb
    ''' into ACTIVITY and links each one to the ALL group in ActivityGroupDetail. On Error Resume
    ''' Next skips any failing statement and carries on with the next line.
    ''' </summary>
    Public Sub fp_importActivityCodes()
        Dim lo_Conn As OleDbConnection
        Dim lo_Reader As OleDbDataReader

        Dim ls_DBName As String = ""
        Dim ls_Connstring As String = ""
        Dim ls_ACode As String = ""
        Dim ls_Code As String = ""
        Dim ls_Sub As String = ""
        Dim lo_Cmd As OleDbCommand = New OleDbCommand

        Dim ls_SQL As String = ""
        Dim li_Billable As Int16
        Dim ls_MasterActivityDesc As String = ""
        On Error Resume Next

        ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"
        ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""
        Dim lsSQL As String = ""

        lo_Conn = New OleDbConnection
        With lo_Conn
            .ConnectionString = ls_Connstring
            .Open()
        End With

        'Import only a Sick, Vacation, Holiday and Compensatory data from BillQuickData 
        lsSQL = "SELECT * FROM ActivityBank WHERE  Code = 'GEN' AND Sub IN ('SICK','VAC','HOL','COMP')  ORDER BY Code , Sub"
        With lo_Cmd
            .Connection = lo_Conn
            .CommandType = Data.CommandType.Text
            .CommandTimeout = 90
            .CommandText = lsSQL
        End With

        lo_Reader = lo_Cmd.ExecuteReader()

        While lo_Reader.Read = True

            ls_Code = Trim(lo_Reader("Code") & "")
            ls_Sub = Trim(lo_Reader("Sub") & "")
            ' Activity IDs join code and sub with a colon, e.g. GEN and SICK give GEN:SICK.
            ls_ACode = ls_Code & ":" & ls_Sub
            ls_MasterActivityDesc = lo_Reader("ActivityDescription") & ""

            ' Billable is written as -1 for true and 0 otherwise.
            If lo_Reader("Billable") = True Then
                li_Billable = -1
            Else
                li_Billable = 0
            End If

            ls_SQL = "INSERT INTO ACTIVITY (ActivityID, ActivityCode,ActivitySub,ActivityDescription, ActivityBillable,IsInActive) VALUES("
            ' Single quotes are doubled so each value stays inside its SQL string literal.
            ls_SQL = ls_SQL & "'" & ls_ACode.Replace("'", "''") & "', "
            ls_SQL = ls_SQL & "'" & ls_Code.Replace("'", "''") & "', "
            ls_SQL = ls_SQL & "'" & ls_Sub.Replace("'", "''") & "', "
            ls_SQL = ls_SQL & "'" & ls_MasterActivityDesc.Replace("'", "''") & "', "
            ls_SQL = ls_SQL & "" & li_Billable & ",0);"

            gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

            ' Date literal syntax depends on the provider: SQL Server gets the UTC time in quotes,
            ' Access gets it between # signs. Each link row gets a new GUID wrapped in braces as
            ' its AGDetailID.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ls_SQL = "INSERT INTO ActivityGroupDetail(AGDetailID,ActivityID,AGID, LastUpdated) VALUES ( '{" & Guid.NewGuid.ToString & "}','" & ls_ACode.Trim.Replace("'", "''") & "','ALL', '" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "');"

                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
            Else
                ls_SQL = "INSERT INTO ActivityGroupDetail (AGDetailID,ActivityID,AGID, LastUpdated)  VALUES ('{" & Guid.NewGuid.ToString & "}','" & ls_ACode.Trim.Replace("'", "''") & "','ALL', #" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "#);"

                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
            End If

        End While

        lo_Cmd.Connection = Nothing : lo_Cmd = Nothing
        lo_Conn.Close() : lo_Conn = Nothing

    End Sub

    ''' <summary>
    ''' Enables the SQL server, user ID and password boxes only while the SQL checkbox is ticked.
    ''' </summary>
    Protected Sub chkSQLDB_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkSQLDB.CheckedChanged
        If chkSQLDB.Checked Then
            txtSQLUserID.Enabled = True
            txtSQLPassword.Enabled = True
            txtSQLServerName.Enabled = True
        Else
            txtSQLUserID.Enabled = False
            txtSQLPassword.Enabled = False
            txtSQLServerName.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Copies CurrencyBank rows from Activity.cdb into the main database's CurrencyMultiplier table
    ''' column by column, stamping LastUpdated with UTC time; it follows the same DataSet and
    ''' command-builder pattern as gp_ImportReportList and ignores all errors.
    ''' </summary>
    Public Sub fp_ImportCurrencyMultipliers()

        Dim lo_DS As DataSet = Nothing
        Dim lo_NewRow As DataRow
        Dim lo_DataAdapter As OleDbDataAdapter = Nothing
        Dim lo_Conn As OleDbConnection = Nothing
        Dim lo_Cmd As OleDbCommand = Nothing
        Dim lo_Reader As OleDbDataReader = Nothing

        Try
            Dim lo_CmdBuilder As OleDbCommandBuilder
            Dim ls_DBName As String = ""
            Dim ls_Connstring As String = ""

            lo_DS = New DataSet

            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""

            lo_Conn = New OleDbConnection(ls_Connstring)

            lo_Conn.Open()

            lo_Cmd = New OleDbCommand("SELECT CurrencyBank.* FROM CurrencyBank;", lo_Conn)

            lo_Reader = lo_Cmd.ExecuteReader

            lo_DataAdapter = New OleDbDataAdapter("SELECT CurrencyMultiplier.* FROM CurrencyMultiplier;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "CurrencyMultiplier")

            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("CurrencyMultiplier").NewRow

                lo_NewRow("CurrencyID") = lo_Reader("CurrencyID")
                lo_NewRow("Country") = lo_Reader("Country") & ""
                lo_NewRow("CurrentMultiplier") = lo_Reader("CurrentMultiplier") & ""
                lo_NewRow("CurrencySymbol") = lo_Reader("CurrencySymbol") & ""

                lo_NewRow("DecimalChar") = lo_Reader("DecimalChar") & ""
                lo_NewRow("SeparatorChar") = lo_Reader("SeparatorChar") & ""
                lo_NewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                lo_NewRow("CountryCode") = lo_Reader("CountryCode") & ""

                lo_DS.Tables("CurrencyMultiplier").Rows.Add(lo_NewRow)

            End While

            lo_Reader.Close()
            lo_DataAdapter.Update(lo_DS.Tables("CurrencyMultiplier"))

            lo_Cmd.Dispose()
            lo_Conn.Close()

            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Seeds AccountTypeList in the main database from the ChartOfAccounts table of Activity.cdb;
    ''' DisplayOrder is copied as is, the other columns through string conversion.
    ''' </summary>
    Public Sub fp_ImportChartOfAccounts()

        Dim lo_DS As DataSet = Nothing
        Dim lo_NewRow As DataRow
        Dim lo_DataAdapter As OleDbDataAdapter = Nothing
        Dim lo_Conn As OleDbConnection = Nothing
        Dim lo_Cmd As OleDbCommand = Nothing
        Dim lo_Reader As OleDbDataReader = Nothing

        Try
            Dim lo_CmdBuilder As OleDbCommandBuilder
            Dim ls_DBName As String = ""
            Dim ls_Connstring As String = ""

            lo_DS = New DataSet

            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""

            lo_Conn = New OleDbConnection(ls_Connstring)

            lo_Conn.Open()

            lo_Cmd = New OleDbCommand("SELECT ChartOfAccounts.* FROM ChartOfAccounts;", lo_Conn)

            lo_Reader = lo_Cmd.ExecuteReader

            lo_DataAdapter = New OleDbDataAdapter("SELECT AccountTypeList.* FROM AccountTypeList;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "AccountTypeList")

            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("AccountTypeList").NewRow

                lo_NewRow("AccountTypeID") = lo_Reader("AccountTypeID") & ""
                lo_NewRow("AccountTypeName") = lo_Reader("AccountTypeName") & ""
                lo_NewRow("ExcludeFromBalanceSheet") = lo_Reader("ExcludeFromBalanceSheet") & ""
                lo_NewRow("DisplayOrder") = lo_Reader("DisplayOrder")
                lo_NewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                lo_DS.Tables("AccountTypeList").Rows.Add(lo_NewRow)

            End While

            lo_Reader.Close()
            lo_DataAdapter.Update(lo_DS.Tables("AccountTypeList"))

            lo_Cmd.Dispose()
            lo_Conn.Close()

            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies AccountList from Activity.cdb into the main database's AccountList; every account
    ''' starts with OpenBalance 0 and IsInActive 0.
    ''' </summary>
    Public Sub fp_ImportAccountListing()

        Dim lo_DS As DataSet = Nothing
        Dim lo_NewRow As DataRow
        Dim lo_DataAdapter As OleDbDataAdapter = Nothing
        Dim lo_Conn As OleDbConnection = Nothing
        Dim lo_Cmd As OleDbCommand = Nothing
        Dim lo_Reader As OleDbDataReader = Nothing

        Try
            Dim lo_CmdBuilder As OleDbCommandBuilder
            Dim ls_DBName As String = ""
            Dim ls_Connstring As String = ""

            lo_DS = New DataSet

            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""
            lo_Conn = New OleDbConnection(ls_Connstring)
            lo_Conn.Open()

            lo_Cmd = New OleDbCommand("SELECT AccountList.* FROM AccountList;", lo_Conn)
            lo_Reader = lo_Cmd.ExecuteReader

            lo_DataAdapter = New OleDbDataAdapter("SELECT AccountList.* FROM AccountList;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "BQAccountList")

            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("BQAccountList").NewRow

                lo_NewRow("AccountID") = lo_Reader("AccountID") & ""
                lo_NewRow("AccountTypeID") = lo_Reader("AccountTypeID") & ""
                lo_NewRow("AccountName") = lo_Reader("AccountName") & ""
                lo_NewRow("ParentAccountID") = lo_Reader("ParentAccountID") & ""
                lo_NewRow("AccountDesc") = lo_Reader("AccountDesc") & ""
                lo_NewRow("OpenBalance") = "0"
                lo_NewRow("IsInActive") = "0"
                lo_NewRow("isSystemType") = lo_Reader("isSystemType") & ""
                lo_NewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                lo_NewRow("AccountLevel") = lo_Reader("AccountLevel") & ""
                lo_NewRow("ExcludeFromBalanceSheet") = lo_Reader("ExcludeFromBalanceSheet") & ""
                lo_NewRow("DisplayOrder") = lo_Reader("DisplayOrder")

                lo_DS.Tables("BQAccountList").Rows.Add(lo_NewRow)

            End While

            lo_Reader.Close()

            ' Update has its own Try so a failed insert still lets the command, connection,
            ' adapter and builder below be closed and disposed.
            Try
                lo_DataAdapter.Update(lo_DS.Tables("BQAccountList"))
            Catch ex As Exception

            End Try

            lo_Cmd.Dispose()
            lo_Conn.Close()

            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies AccountMapping rows from Activity.cdb with the same pattern; an Update failure is
    ''' ignored so the cleanup still runs.
    ''' </summary>
    Public Sub fp_ImportAccountMapping()

        Dim lo_DS As DataSet = Nothing
        Dim lo_NewRow As DataRow
        Dim lo_DataAdapter As OleDbDataAdapter = Nothing
        Dim lo_Conn As OleDbConnection = Nothing
        Dim lo_Cmd As OleDbCommand = Nothing
        Dim lo_Reader As OleDbDataReader = Nothing

        Try
            Dim lo_CmdBuilder As OleDbCommandBuilder
            Dim ls_DBName As String = ""
            Dim ls_Connstring As String = ""

            lo_DS = New DataSet

            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""
            lo_Conn = New OleDbConnection(ls_Connstring)
            lo_Conn.Open()


            lo_Cmd = New OleDbCommand("SELECT AccountMapping.* FROM AccountMapping;", lo_Conn)
            lo_Reader = lo_Cmd.ExecuteReader

            lo_DataAdapter = New OleDbDataAdapter("SELECT AccountMapping.* FROM AccountMapping;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "BQAccountMapping")

            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("BQAccountMapping").NewRow

                lo_NewRow("MapTypeID") = lo_Reader("MapTypeID") & ""
                lo_NewRow("AccountID") = lo_Reader("AccountID") & ""
                lo_NewRow("AccountName") = lo_Reader("AccountName") & ""
                lo_NewRow("SplitAccount") = lo_Reader("SplitAccount") & ""
                lo_NewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                lo_DS.Tables("BQAccountMapping").Rows.Add(lo_NewRow)

            End While
            lo_Reader.Close()

            Try
                lo_DataAdapter.Update(lo_DS.Tables("BQAccountMapping"))
            Catch ex As Exception

            End Try


            lo_Cmd.Dispose()
            lo_Conn.Close()
            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies TransactionTypeList from Activity.cdb to the main database; unlike the other imports
    ''' it keeps the source LastUpdated value instead of stamping the current time.
    ''' </summary>
    Public Sub fp_ImportTransactionType()

        Dim lo_DS As DataSet = Nothing
        Dim lo_NewRow As DataRow
        Dim lo_DataAdapter As OleDbDataAdapter = Nothing
        Dim lo_Conn As OleDbConnection = Nothing
        Dim lo_Cmd As OleDbCommand = Nothing
        Dim lo_Reader As OleDbDataReader = Nothing

        Try
            Dim lo_CmdBuilder As OleDbCommandBuilder
            Dim ls_DBName As String = ""
            Dim ls_Connstring As String = ""

            lo_DS = New DataSet

            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""
            lo_Conn = New OleDbConnection(ls_Connstring)
            lo_Conn.Open()

            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""
            lo_Conn = New OleDbConnection(ls_Connstring)
            lo_Conn.Open()

            lo_Cmd = New OleDbCommand("SELECT TransactionTypeList.* FROM TransactionTypeList;", lo_Conn)
            lo_Reader = lo_Cmd.ExecuteReader

            lo_DataAdapter = New OleDbDataAdapter("SELECT TransactionTypeList.* FROM TransactionTypeList;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "TransactionTypeList")

            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("TransactionTypeList").NewRow

                lo_NewRow("TransactionType") = lo_Reader("TransactionType")
                lo_NewRow("TransactionTypeName") = lo_Reader("TransactionTypeName")
                lo_NewRow("LastUpdated") = lo_Reader("LastUpdated")

                lo_DS.Tables("TransactionTypeList").Rows.Add(lo_NewRow)

            End While
            lo_Reader.Close()

            Try
                lo_DataAdapter.Update(lo_DS.Tables("TransactionTypeList"))
            Catch ex As Exception

            End Try

            lo_Cmd.Dispose()
            lo_Conn.Close()
            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    Public Sub fp_updateCompanyTable()

        ' gf_CleanString processes the trimmed company name before it is embedded in the INSERT
        ' literal.
        Dim ls_SQL As String = "INSERT INTO Company(CoName) VALUES ( '" & gf_CleanString(txtCompanyName.Text.Trim) & "');"

        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

    End Sub

    ''' <summary>
    ''' Marks a new database with CHANGE_TRANSACTIONTABLE = TRUE in its settings table.
    ''' </summary>
    Public Sub fp_updateBQSTable()

        gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDbConnection), "CHANGE_TRANSACTIONTABLE", "TRUE", False, "")

    End Sub

    ''' <summary>
    ''' Copies the employee security template rows (ModuleID, SettingName, Settings) from
    ''' Activity.cdb into the main database, stamping LastUpdated with UTC time.
    ''' </summary>
    Public Sub fp_ImportEmpSecurityTemplate()

        Dim lo_DS As DataSet = Nothing
        Dim lo_NewRow As DataRow
        Dim lo_DataAdapter As OleDbDataAdapter = Nothing
        Dim lo_Conn As OleDbConnection = Nothing
        Dim lo_Cmd As OleDbCommand = Nothing
        Dim lo_Reader As OleDbDataReader = Nothing

        Try
            Dim lo_CmdBuilder As OleDbCommandBuilder
            Dim ls_DBName As String = ""
            Dim ls_Connstring As String = ""

            lo_DS = New DataSet

            ls_DBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            ls_Connstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_DBName & ""
            lo_Conn = New OleDbConnection(ls_Connstring)
            lo_Conn.Open()

            lo_Cmd = New OleDbCommand("SELECT * FROM EmpSecurityTemplate;", lo_Conn)
            lo_Reader = lo_Cmd.ExecuteReader

            lo_DataAdapter = New OleDbDataAdapter("SELECT * FROM EmpSecurityTemplate;", CType(Session("cnGlobal"), OleDbConnection))
            lo_DataAdapter.Fill(lo_DS, "EmpSecurityTemplate")

            lo_CmdBuilder = New OleDbCommandBuilder(lo_DataAdapter)

            While lo_Reader.Read

                lo_NewRow = lo_DS.Tables("EmpSecurityTemplate").NewRow

                lo_NewRow("ModuleID") = lo_Reader("ModuleID") & ""
                lo_NewRow("SettingName") = lo_Reader("SettingName") & ""
                lo_NewRow("Settings") = lo_Reader("Settings") & ""
                lo_NewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                lo_DS.Tables("EmpSecurityTemplate").Rows.Add(lo_NewRow)

            End While

            lo_Reader.Close()
            lo_DataAdapter.Update(lo_DS.Tables("EmpSecurityTemplate"))

            lo_Cmd.Dispose()
            lo_Conn.Close()

            lo_DataAdapter.Dispose()
            lo_CmdBuilder.Dispose()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty string when the open database is usable, otherwise the message to show: the
    ''' version-mismatch text, or the exception message when the query fails, for example when
    ''' Miscellaneous does not exist.
    ''' </summary>
    Public Function fp_checkValidDB(ByRef pCon As OleDbConnection) As String
        Dim lo_command As OleDbCommand
        Dim ls_Result As String
        Dim ls_Version As String
        Dim li_Version As Integer

        ls_Result = ""
        ls_Version = String.Empty
        li_Version = 0

        Try
            lo_command = New OleDbCommand("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", pCon)

            ' A NULL VersionNum passes. With no row at all, ExecuteScalar returns Nothing, which
            ' is not DBNull, so ls_Version becomes Nothing, compares unequal to 16.00 and the file
            ' is rejected.
            If Not IsDBNull(lo_command.ExecuteScalar()) Then
                ls_Version = lo_command.ExecuteScalar()
                ' Exact string comparison: only the text 16.00 is accepted, so 16.0 or 16.01 are
                ' rejected.
                If ls_Version <> "16.00" Then
                    lo_command = Nothing

                    ls_Result = "Web Suite has detected that your data file needs "
                    ls_Result = ls_Result & "to be updated to the current version. Web Suite "
                    ls_Result = ls_Result & "cannot open this file."

                    ls_Result = ls_Result & "You need to update your data file using BillQuick 2015. <BR>"

                    fp_checkValidDB = ls_Result

                    Exit Function
                End If
            End If

            fp_checkValidDB = ""

        Catch oExcept As Exception
            ' The exception text becomes the result, which callers show in txtMessage before
            ' returning.
            fp_checkValidDB = oExcept.Message
            Exit Function
        End Try


    End Function
    ''' <summary>
    ''' Sets the form up for the mode and provider. On the first request it stores both in the
    ''' session and pre-fills fields from the settings file; on every request it sets captions and
    ''' shows or hides the SQL and password controls.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Cancel steps back in browser history on the client and returns false so no postback
        ' happens.
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"
        lblVersion.Text = CStr(Session("ls_Version"))

        Dim l_Caption As String = ""

        If Not IsPostBack Then
            Dim ls_DBMODE As String = "NEW"
            Dim ls_DataProviderType As String = "JET"

            ' The NEW and JET defaults apply only when the URL has no query string at all;
            ' otherwise both values come from the Mode and DataProviderType parameters.
            If Request.QueryString.Count > 0 Then
                ls_DBMODE = Request.QueryString("Mode")
                ls_DataProviderType = Request.QueryString("DataProviderType")
            End If

            ' Stored upper-cased so cmdOK_Click, Page_PreRender and later postbacks compare
            ' against NEW, OPEN, JET and so on without reading the URL again.
            Session("DBMode") = ls_DBMODE.ToUpper()
            Session("DBProviderType") = ls_DataProviderType.ToUpper()

            chkMigratePreviousFilterSettings.Visible = True

            ' Migrating earlier filter settings is offered only when opening, matching the NEW
            ' check inside fp_MigratePreviousFilterSettingsForAllUsers.
            If Session("DBMode").ToString().ToUpper = "NEW" Then
                chkMigratePreviousFilterSettings.Visible = False
            End If

            Try

                ' Pre-fill from the settings file: JET shows the saved DBName path; other
                ' providers show server, catalog, user ID, the decrypted PWD and the Windows-auth
                ' flag. A read failure is ignored and the remaining fields keep their current
                ' values.
                If Session("DBProviderType").ToString().ToUpper() = "JET" Then
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "DBName", Session("gs_SettingPath"))

                Else
                    txtSQLServerName.Text = ff_GetSettings("APPSETTINGS", "ServerName", Session("gs_SettingPath"))
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "InitialCatalog", Session("gs_SettingPath"))
                    txtSQLUserID.Text = ff_GetSettings("APPSETTINGS", "UID", Session("gs_SettingPath"))
                    txtSQLPassword.Text = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", Session("gs_SettingPath")))
                    ' UseWinAuth was saved as CInt of a Boolean, so -1 or 0, which CBool turns
                    ' back into True or False.
                    chkUseWinAuth.Checked = CBool(ff_GetSettings("APPSETTINGS", "UseWinAuth", Session("gs_SettingPath")))
                End If

            Catch ex As Exception
            End Try

            Try
                Dim vFilePath As String = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))

                If vFilePath = "" Then
                    ' Same default attachment folder that cmdOK_Click uses when the box is left
                    ' empty.
                    vFilePath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2015\FileAttachment\"
                End If

                txtFileAttachment.Text = vFilePath

            Catch ex As Exception
            End Try

            Try
                Dim rptsPath As String = ""
                rptsPath = ff_GetSettings("APPSETTINGS", "ReportsPath", Session("gs_SettingPath"))
                If rptsPath = "" Then
                    rptsPath = Server.MapPath("..\Reports")
                End If
                txtReportsLocation.Text = rptsPath
            Catch ex As Exception
            End Try

            Try
                Dim InvoicesPath As String = ""
                InvoicesPath = ff_GetSettings("APPSETTINGS", "InvoicesPath", Session("gs_SettingPath"))

                If InvoicesPath = "" Then
                    InvoicesPath = Server.MapPath("..\Invoices")
                End If
                txtInvoicesLocation.Text = InvoicesPath

            Catch ex As Exception
            End Try

            Try

                Dim vPath As String = ""
                Dim vLogFileEnabled As String = ""

                vPath = ff_GetSettings("APPSETTINGS", "LogPath", Session("gs_SettingPath"))

                ' Log path and LogEvents fall back to the data folder and "0" when unset;
                ' CBool("0") is False, so logging starts unticked.
                If String.IsNullOrEmpty(vPath) Then
                    vPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2015\"
                End If

                txtLogPath.Text = vPath

                vLogFileEnabled = ""
                vLogFileEnabled = ff_GetSettings("APPSETTINGS", "LogEvents", Session("gs_SettingPath"))

                If String.IsNullOrEmpty(vLogFileEnabled) Then
                    vLogFileEnabled = "0"
                End If

                chkLogPath.Checked = CBool(vLogFileEnabled)

            Catch ex As Exception
            End Try

        End If

        'Configure the form caption
        Select Case Session("DBMode").ToString().ToUpper()
            ' OPENSAMPLE and OPEN differ only in caption; both hide the company name because it is
            ' read only when creating.
            Case "OPENSAMPLE"
                lblCaption.Text = "Open Sample database"
                cmdOK.Text = "Open"

                txtCompanyName.Visible = False
                lblCompanyName.Visible = False

                If Session("DBProviderType").ToUpper = "JET" Then
                    l_Caption = "Please enter full path of your company data file.<BR>"
                    l_Caption = l_Caption & "Example: C:\BillQuickData\2015\MyCompany.mdb"
                Else
                    l_Caption = "Please enter your SQL Server name, database name and login credentials. By default "
                    l_Caption = l_Caption & "SQL Server User ID is <b>BillQuickSQL</b> and Password is <b>admin</b>"
                End If

                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/open_existing_company_file.htm');Nwnd.focus();")
            Case "OPEN"
                lblCaption.Text = "Open an existing database"
                cmdOK.Text = "Open"

                txtCompanyName.Visible = False
                lblCompanyName.Visible = False

                If Session("DBProviderType").ToUpper = "JET" Then
                    l_Caption = "Please enter full path of your company data file.<BR>"
                    l_Caption = l_Caption & "Example: C:\BillQuickData\2015\MyCompany.mdb"
                Else
                    l_Caption = "Please enter your SQL Server name, database name and login credentials. By default "
                    l_Caption = l_Caption & "SQL Server User ID is <b>BillQuickSQL</b> and Password is <b>admin</b>"
                End If

                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/open_existing_company_file.htm');Nwnd.focus();")
            Case "NEW"
                lblCaption.Text = "Create a new database"
                cmdOK.Text = "Create"
                If Session("DBProviderType").ToUpper = "JET" Then
                    l_Caption = "Please enter your company name and data file name. By default "
                    l_Caption = l_Caption & "your data file will be created in <b>BillQuickData</b> folder on the same drive as your web site.<BR>"
                    l_Caption = l_Caption & "Example: C:\BillQuickData\2015\MyCompany.mdb"
                Else
                    l_Caption = "Please enter SQL Server Name, database name and SQL Server system administrator's User ID and Password."
                End If
                txtCompanyName.Enabled = True
                lblCompanyName.Enabled = True
                ' In NEW mode, leaving the company name box copies its value into an empty
                ' database name box on the client, so the company name becomes the default file
                ' name.
                txtCompanyName.Attributes.Add("onblur", "javascript:if(document.getElementById('txtDatabaseName').value=='') document.getElementById('txtDatabaseName').value=this.value;")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/new_company.htm');Nwnd.focus();")
        End Select

        '' Common settings for JET/Sql
        txtPassword.Visible = False
        ' The Access password box is hidden by default and shown again only for PWDMODE=ON in the
        ' JET case below.
        lblPassword.Visible = False
        lblTips.Text = l_Caption

        ' Provider layout: JET hides every SQL control, clears chkSQLDB and shifts the lower field
        ' sets up; SQL and MSDE show them and tick chkSQLDB, which routes cmdOK_Click into its SQL
        ' branch.
        Select Case Session("DBProviderType").ToString().ToUpper()
            Case "JET"
                chkUseWinAuth.Enabled = False
                txtSQLUserID.Enabled = False
                txtSQLPassword.Enabled = False
                txtSQLServerName.Enabled = False
                chkUseWinAuth.Visible = False
                txtSQLUserID.Visible = False
                txtSQLPassword.Visible = False
                txtSQLServerName.Visible = False
                txtDatabaseName.Enabled = True
                chkSQLDB.Checked = False
                chkSQLDB.Visible = False
                pnlSQLServer.Visible = False
                fsSQLServer.Style("display") = "none"
                cmdBrowse.Visible = True

                ' PWDMODE=ON comes from the redirect in cmdOK_Click after both password attempts
                ' fail.
                If Request.QueryString("PWDMODE") = "ON" Then
                    txtPassword.Visible = True
                    lblPassword.Visible = True
                End If

                ' Absolute positions for the JET layout, in which the SQL field set is hidden.
                fsFileAttachment.Style("top") = "180px"
                fsReportsLocation.Style("top") = "255px"
                fsLogFile.Style("top") = "360px"
                toolbar2.Style("top") = "490px !important"
                toolbar2.Style("left") = "560px"
                pnlLogin.Style("height") = "570px"


            Case "SQL", "MSDE"
                cmdBrowse.Visible = False

                chkUseWinAuth.Enabled = True
                txtSQLUserID.Enabled = True
                txtSQLPassword.Enabled = True
                txtSQLServerName.Enabled = True
                txtDatabaseName.Enabled = True
                chkSQLDB.Checked = True
                chkUseWinAuth.Visible = True
                txtSQLUserID.Visible = True
                txtSQLPassword.Visible = True
                txtSQLServerName.Visible = True
                pnlSQLServer.Visible = True
                fsSQLServer.Style("display") = "block"
                toolbar2.Style("left") = "560px"
        End Select

    End Sub

    ''' Following code to encrypt and decrypt database Password from .ini file
    Private Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object
        ' Reversible character cipher behind DoEncrypt and DoDecrypt. Action "E" encrypts and any
        ' other value decrypts. The output is hex text: two digits for a random starting offset,
        ' then two digits per character.
        Dim Dest As String = String.Empty
        Dim KeyLen, KeyPos As Short
        Dim TempSrc As String = String.Empty

        TempSrc = Src

        KeyLen = CShort(Key.Length)
        KeyPos = 0

        Dim Offset, DestChr, i, DecChr As Short

        ' Encryption shifts each character code by the offset modulo 255, XORs it with the next
        ' key character, cycling back to the first after the last, and writes the result as two
        ' hex digits; that result becomes the offset for the next character, chaining each output
        ' to the one before.
        If Action = "E" Then
            Randomize()
            ' The starting offset comes from Rnd, so the same input encrypts differently each
            ' time; it is written as the first two hex digits so decryption can recover it.
            Offset = CShort(Rnd() * 10000 Mod 255 + 1)
            Dest = Hex(Offset).PadLeft(2, "0"c)

            For i = 1 To Len(Src)
                ' Worked example with offset 16 and a key character of code 3: 'A' (65) gives (65
                ' + 16) Mod 255 = 81, then 81 Xor 3 = 82, written as hex 52, and 82 becomes the
                ' next offset.
                DestChr = (Asc(Mid(Src, i, 1)) + Offset) Mod 255

                If KeyPos < KeyLen Then
                    KeyPos = KeyPos + 1
                Else
                    KeyPos = 1
                End If

                DestChr = DestChr Xor Asc(Mid(Key, KeyPos, 1))
                Dest = Dest & Hex(DestChr).PadLeft(2, "0"c)
                Offset = DestChr
            Next
        Else
            ' Decryption reads the offset back from the first two hex digits, then handles the
            ' rest two digits at a time.
            Offset = CShort(Val("&H" & Left(Src, 2)))

            For i = 3 To Len(Src) Step 2
                DestChr = CShort(Val("&H" & Trim(Mid(Src, i, 2))))

                If KeyPos < KeyLen Then
                    KeyPos = KeyPos + 1
                Else
                    KeyPos = 1
                End If

                ' Reverses the steps: XOR with the same key character, then subtract the offset
                ' modulo 255. Continuing the example, 82 Xor 3 = 81, and 81 is above 16 so 81 - 16
                ' = 65, giving 'A'; when the XOR result is not above the offset, 255 is added
                ' first.
                DecChr = DestChr Xor Asc(Mid(Key, KeyPos, 1))

                If DecChr <= Offset Then
                    DecChr = 255 + DecChr - Offset
                Else
                    DecChr = DecChr - Offset
                End If

                Dest = Dest & Chr(DecChr)
                ' The next offset is the cipher byte just read, mirroring the chaining used when
                ' encrypting.
                Offset = DestChr
            Next
        End If

        gf_crypt = Dest

    End Function

    ''' <summary>
    ''' Encrypts a value for the settings file, treating Nothing as empty. Up to 101 attempts each
    ''' get a new random offset; the first whose decryption, with Chr(0) removed, equals the input
    ''' is returned, otherwise the last attempt's text.
    ''' </summary>
    Private Function DoEncrypt(ByVal StringPassed As String) As String

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim eString As String = ""
        Dim dString As String = ""

        For i As Integer = 0 To 100
            'simple check for bad char in encryption
            'return to correct char during encrypt / decrypt
            eString = gf_crypt("E", crypt_Key, StringPassed)
            eString = eString.Replace(Chr(0), "")
            dString = gf_crypt("D", crypt_Key, eString)
            dString = dString.Replace(Chr(0), "")
            If dString = StringPassed Then
                Return eString
            End If

        Next

        Return eString
    End Function

    ''' <summary>
    ''' Decrypts a stored value, treating Nothing as empty. Each pass decrypts, re-encrypts and
    ''' decrypts again, returning once that round trip reproduces the decoded text, or the last
    ''' decoded text after 101 passes.
    ''' </summary>
    Private Function DoDecrypt(ByVal StringPassed As String) As String

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim eString As String = ""
        Dim dString As String = ""

        For i As Integer = 0 To 100
            'simple check for bad char in encryption
            'return to correct char during encrypt / decrypt
            dString = gf_crypt("D", crypt_Key, StringPassed)
            dString = dString.Replace(Chr(0), "")
            eString = gf_crypt("E", crypt_Key, dString)
            eString = eString.Replace(Chr(0), "")
            If dString = gf_crypt("D", crypt_Key, eString) Then
                Return dString
            End If

        Next

        Return dString

    End Function


    ' Get the Company Name
    Private Sub gp_GetCompanyInfo()
        ' Loads the company name from the Company table into gs_CoName; an empty result sets an
        ' empty name, and an exception leaves the session value unchanged.
        Try
            'Get Company info for transactions using cnGlobal.
            Dim LS_Sql As String = "SELECT CoName FROM Company;"

            Dim LS_Result As String = gf_ExecuteQueryScalar(LS_Sql, Session("cnGlobal"))
            If (LS_Result = "") Then
                Session("gs_CoName") = ""
            Else
                Session("gs_CoName") = LS_Result
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Wires the browse buttons to open folderlist.aspx in a popup window, each passing its own
    ''' text box name as txtBox. For JET the database browser uses SelMode=Folder when creating and
    ''' SelMode=File when opening.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        If Session("DBProviderType").ToString().ToUpper() = "JET" Then
            If Session("DBMode").ToString().ToUpper = "NEW" Then
                cmdBrowse.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtDatabaseName&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            Else
                cmdBrowse.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtDatabaseName&RootFolder=&FileType=mdb&SelMode=File&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

            End If
        End If

        ' The attachment, log, report and invoice browsers always use SelMode=Folder.
        cmdBrowseFileLink.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtFileAttachment&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseLogPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtLogPath&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseReports.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtReportsLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseInvoices.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtInvoicesLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

    End Sub

    ''' <summary>
    ''' Renames settings rows matching the LIKE pattern pLastyearPName so their year becomes the
    ''' current year. If a row with the new name already exists, it is deleted and the earlier
    ''' year's row is renamed over it, so the earlier value is kept.
    ''' </summary>
    Private Sub fp_MigrateFilterSettings(pLastyearPName As String, pCurrentYear As Integer, pPreviousYear As Integer)
        Dim strSql As String = ""
        Dim dr As IDataReader = Nothing
        Dim newParamName As String = ""
        Dim iCnt As Integer

        Try
            strSql = "SELECT ParamName FROM BQSTable WHERE ParamName LIKE '" & pLastyearPName & "';"

            ' Fetch PARAM NAME from last year
            dr = gf_ExecuteReader(strSql, HttpContext.Current.Session("cnGlobal"))

            While dr.Read()

                ' Replace converts both years to text and replaces every occurrence, e.g.
                ' BQWS2014_ADMIN_X_FILTERS with 2014 and 2015 becomes BQWS2015_ADMIN_X_FILTERS.
                newParamName = Replace((dr("ParamName")), pPreviousYear, pCurrentYear)
                iCnt = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName='" & newParamName.Replace("'", "''") & "'", Session("cnGlobal"), "Integer")

                If (iCnt = 0) Then
                    strSql = "UPDATE BQSTable SET ParamName='" & newParamName.Replace("'", "''") & "' WHERE ParamName = '" & CStr(dr("ParamName")).Replace("'", "''") & "'"
                    gf_ExecuteQuery(Session("cnGlobal"), strSql)

                Else
                    ' Confirms the old row still exists before deleting the new-name row, so a
                    ' current-year setting is removed only when there is an old row to take its
                    ' place.
                    iCnt = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName='" & CStr(dr("ParamName")).Replace("'", "''") & "'", Session("cnGlobal"))
                    If (iCnt > 0) Then
                        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM BQSTable WHERE ParamName='" & newParamName.Replace("'", "''") & "'")
                        strSql = "UPDATE BQSTable SET ParamName='" & newParamName.Replace("'", "''") & "' WHERE ParamName = '" & CStr(dr("ParamName")).Replace("'", "''") & "'"
                        gf_ExecuteQuery(Session("cnGlobal"), strSql)
                    End If
                End If
            End While
        Catch ex As Exception

        Finally
            ' The reader is closed in Finally whether the loop finished or an exception ended it.
            gp_CloseReader(dr)
        End Try
    End Sub

    ''' <summary>
    ''' When ls_WS_Version is above 2011, rewrites the saved value of paramName: a value mentioning
    ''' the GlobalSettings, UserPreference, changePwd or MoreReports page is replaced by the
    ''' matching fixed script call.
    ''' </summary>
    Private Sub fp_UpdatePaths(ByVal paramName As String, ls_WS_Version As Integer)
        Dim strSql As String = ""
        Dim dr As IDataReader = Nothing
        Dim oCmd As OleDbCommand = Nothing
        Dim ls_Path As String = ""
        Try
            strSql = "SELECT ParamValue FROM BQSTable WHERE ParamName LIKE '" & paramName & "';"

            ' Fetch PARAM NAME from last year
            dr = gf_ExecuteReader(strSql, HttpContext.Current.Session("cnGlobal"))
            If dr IsNot Nothing Then
                While dr.Read()
                    If ls_WS_Version > 2011 Then
                        If dr("ParamValue").ToString().Contains("GlobalSettings.aspx") Then
                            ' Quotes are written doubled because the text is pasted into a
                            ' single-quoted SQL literal in the UPDATE below, where each pair
                            ' stores one quote.
                            ls_Path = "pageLoad(''ApplicationSettings/GlobalSettings.aspx'', ''ts_setting'', ''Global Settings'',null);pageLoadfromTabs(''ApplicationSettings/GlobalSettings.aspx'',''ts_setting'',''Global Settings'',''tab_globalsetting'')"
                        ElseIf dr("ParamValue").ToString().Contains("UserPreference.aspx") Then
                            ls_Path = "pageLoad(''ApplicationSettings/UserPreference.aspx'', ''ts_setting'', ''Preferences'',''btnsetting'');pageLoadfromTabs(''ApplicationSettings/GlobalSettings.aspx'',''ts_setting'',''Preferences'',''tab_userpreference'')"
                        ElseIf dr("ParamValue").ToString().Contains("changePwd.aspx") Then
                            ls_Path = "pageLoad(''ApplicationSettings/changePwd.aspx'', ''ts_setting'', ''Password'',''btnsetting'');pageLoadfromTabs(''ApplicationSettings/changePwd.aspx'',''ts_setting'',''Password'',''tab_password'')"
                        ElseIf dr("ParamValue").ToString().Contains("MoreReports.aspx") Then
                            ls_Path = "pageLoad(''ReportCenter/MoreReports.aspx'', ''ts_report'', ''Report Center'',''btnreport'');"
                        End If
                        If ls_Path <> "" Then
                            strSql = "UPDATE BQSTable SET ParamValue='" & ls_Path & "' WHERE ParamName = '" & paramName & "'"
                            gf_ExecuteQuery(Session("cnGlobal"), strSql)
                        End If
                    End If
                End While
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
