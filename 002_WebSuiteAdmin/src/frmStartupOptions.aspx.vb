Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web
Imports System.Data.OleDb
Imports System.io
Imports System.Reflection
''' <summary>
''' Start-up options page: on first load it reads and rewrites entries in an INI-style settings file
''' held in session, then either lets the user pick open, new or sample data or submits the choice
''' itself. cmdOK_Click passes the choice on to frmNewdatabase.aspx or opens the bundled sample
''' Access file.
''' </summary>
Public Class frmStartupOptions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only a first GET with at least one query-string parameter runs the settings logic; postbacks
    ''' just reset the first-time flag.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The flag is reset on every load so that only the initial GET leaves "true" in session.
        Session("isFirstTime") = "false"

        If Not IsPostBack Then
            Session("isFirstTime") = "true"
            Dim ls_Version As String = FileVersionInfo.GetVersionInfo([Assembly].GetExecutingAssembly().Location).FileVersion
            If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
                ls_Version = ff_GetSettings("APPSETTINGS", "AppVer", Session("gs_SettingPath"))
            End If
            ls_Version = "Version: " & ls_Version
            Me.lblVersion.Text = ls_Version
            Session("ls_Version") = ls_Version
            ' Cancel navigates in the browser, and returning false stops the button from posting
            ' back.
            Me.cmdCancel.OnClientClick = "window.location='../wbFrmMain.aspx'; return false;"
            'show the Help description into the popup 
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/velrovio_web_suite_admin_options.htm',false);return false;")
            If Not Request.QueryString Is Nothing Then
                ' Without query parameters none of the settings below are read or written and the
                ' page just waits for the user.
                If Request.QueryString.Count > 0 Then

                    Dim ls_BQAPPMode As String
                    Dim ls_ReturnURL As String = Request.QueryString("ReturnURL") & ""
                    Dim ls_DataMode As String
                    Dim ls_ReturnPath As String = Request.QueryString("ReturnPath") & ""
                    Session("strRequestReturnURL") = ls_ReturnURL
                    ' Slashes are turned into backslashes so the value can be joined as a Windows
                    ' path, e.g. "C:/site" becomes "C:\site" and the settings path
                    ' "C:\site\Setting\BQWEBIS2015.ini".
                    Session("strRequestReturnPath") = ls_ReturnPath.Replace("/", "\")

                    ' An existing session setting path wins over the one built from ReturnPath.
                    If Session("gs_SettingPath") Is Nothing Then
                        Dim gs_SettingPath As String = Session("strRequestReturnPath") & "\Setting\" & "BQWEBIS2015.ini"
                        Session("gs_SettingPath") = gs_SettingPath
                    End If
                    ' Permission failures are swallowed so the settings reads below still run.
                    Try
                        Dim ldi_Directory As New IO.DirectoryInfo(Session("gs_SettingPath"))
                        Call gp_ApplyFolderPermission(ldi_Directory)
                    Catch ex As Exception

                    End Try

                    ls_BQAPPMode = ff_GetSettings("APPSETTINGS", "BQAPPMODE", Session("gs_SettingPath"))
                    ls_DataMode = ff_GetSettings("APPSETTINGS", "DataMode", Session("gs_SettingPath"))

                    ' An empty or "NEW" mode stores an encrypted date: now plus 15 days when
                    ' DataMode is empty, otherwise yesterday. BQAPPMODE then becomes "Exists", so
                    ' later loads take the Else branch.
                    If ls_BQAPPMode = "" Or ls_BQAPPMode.ToUpper.Contains("NEW") Then
                        Dim ldt_CurrentDate As Date = Now
                        If ls_DataMode = "" Then
                            ldt_CurrentDate = ldt_CurrentDate.AddDays(15)
                        Else
                            ldt_CurrentDate = ldt_CurrentDate.AddDays(-1)
                        End If
                        ls_DataMode = DoEncrypt(ldt_CurrentDate.ToShortDateString)

                        ff_WriteSettings("APPSETTINGS", "DataMode", ls_DataMode, Session("gs_SettingPath"))
                        ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                    Else

                        Dim Ddt_CurrentDate As Date

                        ' A stored date more than 31 days ahead of now is replaced with yesterday;
                        ' so is any value that fails to decrypt or convert to a date, via the
                        ' Catch.
                        Try
                            Ddt_CurrentDate = CDate(DoDecrypt(ls_DataMode))
                            If DateDiff(DateInterval.Day, Now(), Ddt_CurrentDate) > 31 Then
                                Ddt_CurrentDate = Now
                                Ddt_CurrentDate = Ddt_CurrentDate.AddDays(-1)
                                ls_DataMode = DoEncrypt(Ddt_CurrentDate.ToShortDateString)

                                ff_WriteSettings("APPSETTINGS", "DataMode", ls_DataMode, Session("gs_SettingPath"))
                                ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                            End If
                        Catch ex As Exception
                            Ddt_CurrentDate = Now
                            Ddt_CurrentDate = Ddt_CurrentDate.AddDays(-1)
                            ls_DataMode = DoEncrypt(Ddt_CurrentDate.ToShortDateString)

                            ff_WriteSettings("APPSETTINGS", "DataMode", ls_DataMode, Session("gs_SettingPath"))
                            ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                        End Try

                    End If

                    ' A 64-bit process always picks the first option (open) and submits at once,
                    ' so the user never chooses here.
                    If Environment.Is64BitProcess Then
                        radCompanyFileOptions.Items(0).Selected = True
                        ' The company's own provider: a company file (JET) opens here in a 64-bit process too.
                        radSQL.Checked = ff_GetSettings("APPSETTINGS", "DataProvider", Session("gs_SettingPath")) <> "JET"
                        radStandard.Checked = Not radSQL.Checked
                        ' Calling the click handler directly runs Server.Transfer, so this request
                        ' continues on frmNewdatabase.aspx.
                        cmdOK_Click(Nothing, Nothing)
                    Else

                        Dim ls_OpenAs As String

                        If Not Request.QueryString("OpenAs") Is Nothing Then
                            ls_OpenAs = Request.QueryString("OpenAs").ToString

                            Session("OpenAs") = ls_OpenAs.ToString.ToUpper
                            ' OpenAs maps to option indexes NEW→1, OPEN→0, SAMPLE→2; any other
                            ' value falls back to 1. SAMPLE also disables SQL, matching the
                            ' selection-changed handler.
                            Select Case Session("OpenAs").ToString.ToUpper
                                Case "NEW"
                                    Me.radCompanyFileOptions.Items(1).Selected = True
                                Case "OPEN"
                                    Me.radCompanyFileOptions.Items(0).Selected = True
                                Case "SAMPLE"
                                    Me.radCompanyFileOptions.Items(2).Selected = True
                                    radSQL.Enabled = False
                                Case Else
                                    Me.radCompanyFileOptions.Items(1).Selected = True
                            End Select
                        End If

                        Dim ls_CallGSPage As String

                        If Not Request.QueryString("CalledFromGlobalSetting") Is Nothing Then
                            ls_CallGSPage = Request.QueryString("CalledFromGlobalSetting").ToString
                            ' Only "TRUE" (any case) auto-submits; DataProviderType JET or SQL
                            ' sets the radios first, and any other value leaves them unchanged.
                            If ls_CallGSPage.ToUpper = "TRUE" Then

                                Dim ls_DataProviderType As String = Request.QueryString("DataProviderType")

                                If ls_DataProviderType = "JET" Then
                                    radStandard.Checked = True
                                    radSQL.Checked = False
                                ElseIf ls_DataProviderType = "SQL" Then
                                    radSQL.Checked = True
                                    radStandard.Checked = False
                                End If
                                cmdOK_Click(Nothing, Nothing)
                            End If
                        End If

                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Turns the radio choices into a transfer to the new/open database page, or opens the sample
    ''' file in this request.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' JET is the default when neither provider radio is checked.
        Dim ls_DataProvider As String = "JET"
        If radStandard.Checked Then
            ls_DataProvider = "JET"
        ElseIf radSQL.Checked Then
            ls_DataProvider = "SQL"
        End If

        Dim CompanyFileOpt As String = radCompanyFileOptions.SelectedValue
        ' The selected value string is converted by VB for the comparison with 0, 1 and 2; a value
        ' matching none of them does nothing.
        Select Case CompanyFileOpt
            Case 0
                ' Passing True keeps the form and query collections available to the target page.
                Server.Transfer("frmNewdatabase.aspx?Mode=Open&DataProviderType=" & ls_DataProvider, True)
            Case 1
                Server.Transfer("frmNewdatabase.aspx?Mode=New&DataProviderType=" & ls_DataProvider, True)
            Case 2
                Call fp_OpenSampleDatafile()
        End Select

    End Sub
    ''' <summary>
    ''' Makes sure the sample Access file and its attachment folder exist on the site's drive and
    ''' tries to open the file. On success it records the sample as the active database in the
    ''' settings file and may redirect back to the caller.
    ''' </summary>
    Private Sub fp_OpenSampleDatafile()
        Dim cn As OleDbConnection
        Dim ls_con, ls_saPWD As String
        Dim fso As System.IO.FileInfo
        Dim ls_sampledatafile, ls_AttachmentPath As String

        ls_sampledatafile = "Sample_Datafile2015.mdb"
        ' Keeps only the drive of the site folder: "D:\web\admin" gives "D:" and so
        ' "D:\VelroVioData\2015\Sample_Datafile2015.mdb".
        ls_sampledatafile = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\VelroVioData\2015\" & ls_sampledatafile
        ls_AttachmentPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\VelroVioData\2015\FileAttachment\"
        fso = New System.IO.FileInfo(ls_sampledatafile)

        ' An existing sample file skips all creation and copying and goes straight to the
        ' permission and open steps.
        If Not fso.Exists Then
            ' Check directory exists or not
            If Not Directory.Exists(fso.DirectoryName) Then
                Try
                    Directory.CreateDirectory(fso.DirectoryName)

                    'Setting permission for data file
                    Dim ls_DirectoryName As String = fso.DirectoryName
                    Try
                        Dim ldi_Directory As New IO.DirectoryInfo(ls_DirectoryName)
                        Call gp_ApplyFolderPermission(ldi_Directory)
                    Catch ex As Exception

                    End Try

                Catch ex As Exception

                End Try
            End If

            If Not fso.Exists Then
                ' The install copy is looked for in the page folder's Setting subfolder.
                Dim ls_Srcsampledatafile As String = Server.MapPath(".") & "\Setting\Sample_Datafile2015.mdb"
                If File.Exists(ls_Srcsampledatafile) Then
                    Dim ls_DestDirName As String = fso.DirectoryName
                    'If the subdirectory doesn't exists, create it. 
                    If (Not Directory.Exists(ls_DestDirName)) Then
                        Try
                            Directory.CreateDirectory(ls_DestDirName)
                        Catch ex As Exception
                        End Try
                    End If
                    Try
                        Dim ldi_Directory As New IO.DirectoryInfo(ls_DestDirName)
                        Call gp_ApplyFolderPermission(ldi_Directory)
                    Catch ex As Exception
                    End Try

                    Try
                        ' File.Copy fails if the target already exists; the error is shown and the
                        ' method stops before any open is tried.
                        File.Copy(ls_Srcsampledatafile, ls_DestDirName & "\Sample_Datafile2015.mdb")
                        ls_sampledatafile = ls_DestDirName & "\Sample_Datafile2015.mdb"
                        ' Blocks the request thread for six seconds after a successful copy.
                        System.Threading.Thread.Sleep(6000)
                    Catch ex As Exception
                        txtMessage.Text = "Sample Data file could not be copied. " & ex.Message
                        Exit Sub
                    End Try
                Else
                    txtMessage.Text = "Installed Sample Data file could not be located."
                End If
            End If
        End If
        Call gp_ApplyFolderFilePermission(ls_sampledatafile)

        ' Folder-level permission is applied after the attachment folder check, whether or not the
        ' folder was just created.
        If Not Directory.Exists(ls_AttachmentPath) Then
            Try
                Directory.CreateDirectory(ls_AttachmentPath)
                Try
                    Call gp_ApplyFolderFilePermission(ls_AttachmentPath)
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        End If

        Try
            Dim ldi_Directory As New IO.DirectoryInfo(ls_AttachmentPath)
            Call gp_ApplyFolderPermission(ldi_Directory)
        Catch ex As Exception
        End Try

        ' Falls back to the settings file under the page folder when the session has none, so the
        ' writes below have a target.
        If Session("gs_SettingPath") Is Nothing Then
            Dim ls_BQWEBIS2015Ini As String = Server.MapPath(".") & "\Setting\BQWEBIS2015.ini"
            Session("gs_SettingPath") = ls_BQWEBIS2015Ini
        End If
        ls_saPWD = "admin"

        ' Opens through the ACE OLE DB 12.0 provider, first with the fixed default password.
        ls_con = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_sampledatafile & ";Jet OLEDB:Database Password=" & ls_saPWD
        cn = New OleDbConnection(ls_con)
        Try
            cn.Open()
            Dim lsMsg As String
            ' Any non-empty text from the version check stops the request with an HTML error page.
            lsMsg = fp_checkValidDB(cn)
            If lsMsg <> "" Then
                cn.Close()
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMsg, "", ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If

        Catch ex As OleDbException
            ' Only a password error triggers a retry. A file "X.mdb" gives the side file "X.PWD",
            ' whose first line is decrypted as the password; a missing or empty file means the
            ' default is tried again.
            If ex.Message.ToLower.Contains("not a valid password") Then
                Dim ls_pwdfile As String = ls_sampledatafile.Substring(0, ls_sampledatafile.Length - 3) & "PWD"
                ls_saPWD = ""

                If System.IO.File.Exists(ls_pwdfile) Then
                    Dim objStreamReader As New System.IO.StreamReader(ls_pwdfile)
                    ls_saPWD = objStreamReader.ReadLine
                    objStreamReader.Close()
                End If
                If ls_saPWD <> "" Then
                    ls_saPWD = DoDecrypt(ls_saPWD)
                Else
                    ls_saPWD = "admin"
                End If

                ls_con = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_sampledatafile & ";Jet OLEDB:Database Password=" & ls_saPWD
                cn.ConnectionString = ls_con
                Try
                    cn.Open()
                Catch ex2 As OleDbException
                    If ex2.Message.ToLower.Contains("not a valid password") Then
                        ' A second password failure sends the user to the open page with
                        ' PWDMODE=ON so a password can be entered.
                        Response.Redirect("frmNewdatabase.aspx?Mode=OPENSAMPLE&DataProviderType=JET&PWDMODE=ON")
                    End If
                End Try
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Dim lsScript As String
            'handle unexpected other error
            lsScript = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
            ' The session connection string is shown with the session's saPWD and Password values
            ' masked as asterisks.
            lsScript = lsScript & "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****").Replace(HttpContext.Current.Session("Password").ToString, "*****") & "<BR>"
            lsScript = lsScript & "Error Message:-  " & ex.Message & "<BR>"
            lsScript = lsScript & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
            lsScript = lsScript & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
            Dim lsAdvice As String = "Please contact " + Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsScript, lsAdvice, ""))
            HttpContext.Current.Response.End()
            Exit Sub
        End Try
        ' The connection is closed here if any earlier path, such as a non-password OLE DB error,
        ' left it unopened; settings are written only after a successful open.
        If cn.State = ConnectionState.Open Then
            cn.Close()
            cn = Nothing

            ' The password that actually opened the file is stored encrypted, and the provider is
            ' fixed to JET for the sample.
            ff_WriteSettings("APPSETTINGS", "Password", mdlEncryption.DoEncrypt(ls_saPWD), Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "ProdCode", mdlEncryption.DoEncrypt("WS2015E"), Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "DBName", ls_sampledatafile, Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "DBName", ls_sampledatafile, Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "FileAttachmentPath", ls_AttachmentPath, Session("gs_SettingPath"))
            ff_WriteSettings("APPSETTINGS", "ShowErrors", "-1", Session("gs_SettingPath"))
            txtMessage.Text = "Sample Opened sucessfully."
        Else
            txtMessage.Text = "Failed to Open Sample data file. Please try again!"
            Exit Sub
        End If

        Dim ls_return As String = Session("strRequestReturnURL") & ""
        Dim lu_return As Uri = Nothing
        ' Only a non-empty return URL that resolves to this request's host is used; relative URLs
        ' resolve against the current URL and pass. "/app/sub/page.aspx" becomes
        ' "/app/sub/default.aspx".
        If ls_return.Length > 0 AndAlso Uri.TryCreate(Request.Url, ls_return, lu_return) AndAlso String.Equals(lu_return.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then
            ls_return = ls_return.Substring(0, ls_return.LastIndexOf("/"))
            ls_return = ls_return & "/default.aspx"

            Response.Redirect(ls_return, True)
        End If

    End Sub

    ''' <summary>
    ''' Index 2 is the sample option, which can only be opened through the standard provider, so SQL
    ''' is disabled for it.
    ''' </summary>
    Protected Sub radCompanyFileOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radCompanyFileOptions.SelectedIndexChanged
        If radCompanyFileOptions.SelectedIndex = 2 Then
            radStandard.Enabled = True
            radSQL.Enabled = False
        Else
            radStandard.Enabled = True
            radSQL.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string when Miscellaneous.VersionNum is "16.00" or NULL, and a message
    ''' otherwise. If the table has no rows, ExecuteScalar returns Nothing, which becomes "" and so
    ''' also yields the message; any query error returns the exception text.
    ''' </summary>
    Private Function fp_checkValidDB(ByRef pCon As OleDbConnection) As String
        Dim stMsg As String = ""
        Dim ls_versionNum As String = String.Empty
        Dim objCommand As OleDbCommand
        Dim iEvents As Integer = 0
        Try
            objCommand = New OleDbCommand("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", pCon)
            If Not IsDBNull(objCommand.ExecuteScalar) Then
                ls_versionNum = CStr(objCommand.ExecuteScalar)
                If ls_versionNum <> "16.00" Then
                    objCommand = Nothing
                    stMsg = Session("gs_MyProductName") + " has detected that your data file needs "
                    stMsg += "to be updated to the current version. " + Session("gs_MyProductName") + " "
                    stMsg += "cannot open this file.<BR>"
                    stMsg += "You need to update your data file using VelroVio 2015. <BR>"
                    Return stMsg
                End If
            End If
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

End Class
