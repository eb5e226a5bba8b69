Imports System.Web.UI.WebControls
Imports BQ.Util.mdlWebUtils
Imports System.Web.UI.DataVisualization.Charting
Imports WebSuite.DataVisualization
Imports System.Configuration
Imports System.Data.SqlClient
Imports bv = WebSuite.mdlBankReconcile
Imports System.Web
Imports System.Web.UI
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Module mdlGProc
    ''' <summary>
    ''' Each thread keeps its own copy, so gp_HandleSessionTimeout must build the message with
    ''' gp_DisplaySessionTimeOutMessage on the same request thread before it writes it out. A thread
    ''' that never built it sees Nothing.
    ''' </summary>
    <ThreadStatic> Public gs_SessionExpireMessage As String
    ''' <summary>
    ''' Built together with gs_SessionExpireMessage. Its image and link paths have no "../" prefix,
    ''' so it suits pages at the application root rather than pages one folder down.
    ''' </summary>
    <ThreadStatic> Public gs_SessionExpireMessageRoot As String

#Region "Shared"
    ''' <summary>
    ''' Rows of dt are matched to grid items by position, so row i must describe Grid item i. A null
    ''' ApprovalStatus counts as "0". For example, status "2" shows ~/Theme/CustomImages/2.png with
    ''' tooltip "Approved". A status outside 0 to 4 hides the image.
    ''' </summary>
    Public Sub gp_BindSubmitImages(ByVal dt As DataTable, ByRef Grid As DataGrid, Optional ByVal BindBillStatusTooltip As Boolean = False)
        Dim i As Integer
        Dim ls_Status As String
        Dim ls_Submitted As String = ""
        Dim imgSubmit As Image
        Dim lc_SubStatus As Hashtable

        ls_Submitted = ""
        ' Tooltip text for each approval status code. The keys are the same strings that name the
        ' image files.
        lc_SubStatus = New Hashtable
        lc_SubStatus.Add("0", "Un Submitted")
        lc_SubStatus.Add("1", "Submitted")
        lc_SubStatus.Add("2", "Approved")
        lc_SubStatus.Add("3", "Forwarded")
        lc_SubStatus.Add("4", "Rejected")

        For i = 0 To dt.Rows.Count - 1
            ' Stops once every grid item is handled, so a grid with fewer items than dt has rows
            ' never indexes past its end.
            If Grid.Items.Count = i Then Exit For
            imgSubmit = CType(Grid.Items(i).FindControl("imgSubmit"), Image)
            If IsDBNull(dt.Rows(i).Item("ApprovalStatus")) Then
                ls_Status = "0"
            Else
                ls_Status = CStr(dt.Rows(i).Item("ApprovalStatus"))
            End If

            ' Codes 0 to 4 fall through to the image setup. Any other code, such as "7", hides the
            ' image and jumps past that setup.
            Select Case ls_Status & ""
                Case "1", "2", "3", "4", "0"
                Case Else
                    If Not imgSubmit Is Nothing Then CType(Grid.Items(i).FindControl("imgSubmit"), Image).Visible = False
                    GoTo NextRecord
            End Select

            If Not imgSubmit Is Nothing Then
                imgSubmit.ImageUrl = "~/Theme/CustomImages/" & ls_Status & ".png"
                imgSubmit.ToolTip = CStr(lc_SubStatus(ls_Status))
            End If
' Both the normal path and the GoTo arrive here, so the BillStatus tooltip is set on every row,
' whatever its approval status.
NextRecord:
            If BindBillStatusTooltip Then
                ' The column index is looked up by the bound column name "BillStatus". Cell text
                ' "Y" gets "Yes"; anything else, including empty text, gets "No".
                If Grid.Items.Item(i).Cells(GetDataGridBoundColumnIndexByName(Grid, "BillStatus")).Text = "Y" Then
                    Grid.Items.Item(i).Cells(GetDataGridBoundColumnIndexByName(Grid, "BillStatus")).ToolTip = "Yes"
                Else
                    Grid.Items.Item(i).Cells(GetDataGridBoundColumnIndexByName(Grid, "BillStatus")).ToolTip = "No"
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prepares a host-mode session, then sends the user to the main page. The steps run in order:
    ''' version and settings, mapping the online account to a local employee, security, formats and
    ''' labels, and the login log entry. Unless the session is being restored after expiry, it then
    ''' runs the database update routines and redirects.
    ''' </summary>
    Public Sub gp_LaunchMainPageForHost()
        Dim ls_SQL As String = ""

        gp_InitializeGlobilization()

        Dim versionInfo As System.Diagnostics.FileVersionInfo
        Dim privateVersionInfo As String = ""
        ' Takes the file version of the running assembly, stored as "Version: " followed by that
        ' version.
        versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        privateVersionInfo = versionInfo.FileVersion
        privateVersionInfo = "Version: " & privateVersionInfo
        HttpContext.Current.Session("ls_Version") = privateVersionInfo

        HttpContext.Current.Session("BQAppMode") = "Exists"

        HttpContext.Current.Session("NOOFAJAXRECORDS") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath"))
        ' An empty setting falls back to 29 records.
        If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
            HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
        End If

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Make sure user accountID and userID exists in the globally-accessible 'users' table of the SQL database

        HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress()

        Dim ls_UserIDLocal As String = ""

        ' Get local user id
        ls_UserIDLocal = ""
        ' Looks for the employee whose OnlineActID matches the session's adID. Quotes are doubled
        ' so the value stays inside the SQL literal.
        ls_SQL = "SELECT EmployeeID FROM Employee "
        ls_SQL += " WHERE OnlineActID='" & CStr(HttpContext.Current.Session("adID") & "").Replace("'", "''") & "';"

        Dim cn As OleDbConnection
        cn = HttpContext.Current.Session("cnGlobal")

        ls_UserIDLocal = gf_ExecuteQueryScalar(ls_SQL, cn)

        ' If no employee matches, owners (IsOwner "-1") and the sample-database view run as
        ' SUPERVISOR. Anyone else gets a message, and the response ends.
        If ls_UserIDLocal <> "" Then
            HttpContext.Current.Session("gs_UserID") = ls_UserIDLocal.ToUpper
        ElseIf HttpContext.Current.Session("IsOwner") = "-1" Then
            HttpContext.Current.Session("gs_UserID") = "SUPERVISOR"
        ElseIf HttpContext.Current.Session("EvaluateBQOSampleDBView") = "True" Then
            HttpContext.Current.Session("gs_UserID") = "SUPERVISOR"
        Else
            HttpContext.Current.Response.Write("It seems your login account has not been created on this data file. Please inform your admin.")
            ' Response.End normally raises ThreadAbortException, so nothing below runs for an
            ' unmapped user.
            HttpContext.Current.Response.End()
        End If

        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        HttpContext.Current.Session("gs_DataProvider") = "SQL"
        HttpContext.Current.Session("gb_SecurityOn") = False

        HttpContext.Current.Session("ProdCode") = "ONLINE"
        ' In this mode the paid-user count is fixed at 2000, and security starts switched on.
        TimeLockRegLic.gvi_NumOfPaidUsers = 2000
        HttpContext.Current.Session("gb_SecurityOn") = True

        gp_SetSecuritySessionVariables()

        ' If gp_SetSecuritySessionVariables switched security off, it is forced back on. Host
        ' sessions therefore always load the security tables below.
        If HttpContext.Current.Session("gb_SecurityOn") = False Then
            HttpContext.Current.Session("gb_SecurityOn") = True
        End If

        ' Owners load SUPERVISOR security even when a matching employee was found and gs_UserID
        ' holds that employee's ID.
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
        gp_GetWebiSettings()

        gp_GetCustomLabels()
        gp_GetCustomActivities()

        gp_SetCultureSessions()
        ' Runs a second time here, after gp_SetCultureSessions has set the culture session values.
        gp_InitializeGlobilization()

        ' A failure to write the log entry is ignored, so it never stops the launch.
        Try
            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString,
                              "Login",
                              "Logged In",
                               Trim(HttpContext.Current.Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & HttpContext.Current.Session("gs_UserID").ToString & ")")
        Catch ex As Exception

        End Try


        ' gp_HandleSessionTimeout sets SessionExpired to "True" when it restores a lost session.
        ' In that case the view optimisation, database updates and redirect are skipped, and the
        ' current page carries on. Nothing or "False" means a fresh launch.
        If HttpContext.Current.Session("SessionExpired") Is Nothing OrElse HttpContext.Current.Session("SessionExpired") = "False" Then

            'This will optimize the views
            gp_OptimizeViews(False, False)

            gp_DBChangeTransactionTable()

            Call gp_DBUpdateAccountTypeDisplayOrder()

            ' The MagicString value is decrypted with DoDecryptSafeMode and parsed as a query
            ' string. Only the first value of each key is used, and "true" is matched in any case.
            If HttpContext.Current.Request.QueryString IsNot Nothing _
                AndAlso
                HttpContext.Current.Request.QueryString.Count > 0 _
                AndAlso Not IsNothing(HttpContext.Current.Request.QueryString("MagicString")) Then
                Dim ls_QueryStringEncrypted As String

                Dim ls_SubscribeToQBO As String
                Dim ls_UnSubscribeFromQBO As String

                ls_QueryStringEncrypted = HttpContext.Current.Request.QueryString("MagicString")
                ls_QueryStringEncrypted = DoDecryptSafeMode(ls_QueryStringEncrypted)
                Dim objQS As System.Collections.Specialized.NameValueCollection
                objQS = System.Web.HttpUtility.ParseQueryString(ls_QueryStringEncrypted)

                ' GetValues returns Nothing for an absent key, which becomes "".
                ls_SubscribeToQBO = If(objQS.GetValues("SubscribeToQBO") Is Nothing, "", objQS.GetValues("SubscribeToQBO")(0))
                ls_UnSubscribeFromQBO = If(objQS.GetValues("UnSubscribeFromQBO") Is Nothing, "", objQS.GetValues("UnSubscribeFromQBO")(0))

                ' SubscribeToQBO is checked first, so if both flags are "true" only the subscribe
                ' redirect happens.
                If ls_SubscribeToQBO.ToLower = "true" Then
                    HttpContext.Current.Response.Redirect("wbFrmMain.aspx?SubscribeToQBO=true", True)
                    Exit Sub
                ElseIf ls_UnSubscribeFromQBO.ToLower = "true" Then
                    HttpContext.Current.Response.Redirect("wbFrmMain.aspx?UnSubscribeFromQBO=true", True)
                    Exit Sub

                End If
            End If

            ' Redirect with endResponse True ends the response. The connection close below is
            ' therefore reached only on the expired-session path.
            HttpContext.Current.Response.Redirect("wbFrmMain.aspx", True)
        End If

        Try
            HttpContext.Current.Session("cnGlobal").Close()
        Catch ex As Exception

        End Try

    End Sub

    Public Sub gp_HandleSessionTimeout(ByVal ViewState As StateBag)
        ' ASSUME THAT THE LOGIN WAS VALIDATED AND ACCOUNT ID NO. EXISTS WHEN THE USER WAS FIRST CREATED
        ' HttpContext.Current.Session("ID") is the same as HttpContext.Current.Session.SessionID when Session has not yet timed out
        ' If Session times out, HttpContext.Current.Session.SessionID will have a different value because a new Session
        ' is created (even though that is not how it is intuitively interpreted).
        ' since HttpContext.Current.Session("ID") persists in ViewState, it can be compared against HttpContext.Current.Session("SessionID")
        ' If values are different, tell user that Session has timed out and redirect user to the Login Page.


        HttpContext.Current.Session("SessionExpired") = "False"

        ' An empty or missing user ID means the session values were lost. A late-bound comparison
        ' treats Nothing as equal to "".
        If HttpContext.Current.Session("gs_UserID") = "" Then
            HttpContext.Current.Session("SessionExpired") = "True"

            ' Host mode copies the ten values cached in ViewState back into the session.
            ' Application settings are loaded first, then the host launch runs again; because
            ' SessionExpired is "True", the launch skips its redirect.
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
                HttpContext.Current.Session("QBSyncEnabled") = ViewState("QBSyncEnabled")

                gp_LoadApplicationSettings()
                gp_LaunchMainPageForHost()
            Else
                ' Outside host mode, the credentials cached in ViewState go through the full login
                ' again. On failure, a request carrying an ID parameter goes to the login page
                ' with its URL as returnurl; any other request goes to RedirectPage.aspx.
                If gf_ValidateViewState(ViewState("UserID"), ViewState("UserPwd")) = False Then
                    If HttpContext.Current.Request("ID") <> "" Then
                        Dim ls_ReturnURL As String = HttpContext.Current.Request.RawUrl
                        HttpContext.Current.Response.Redirect("../Default.aspx?returnurl=" & HttpUtility.UrlEncode(ls_ReturnURL))
                    Else
                        HttpContext.Current.Response.Redirect("../RedirectPage.aspx", True)
                    End If
                End If
            End If
        Else
            ' Session values has NOT been lost
            If ViewState("UserID") = "" Then ViewState.Add("UserID", HttpContext.Current.Session("gs_UserID"))
            ' While the session is intact, each value is cached only if ViewState does not yet
            ' hold it. The first values seen then persist across postbacks for the restore branch
            ' above.
            If ViewState("UserPwd") = "" Then ViewState.Add("UserPwd", HttpContext.Current.Session("gs_UserPassword"))
            If ViewState("Mode") = "" Then ViewState.Add("Mode", HttpContext.Current.Session("Mode"))

            ' The host-only values are cached only in HOST mode, and these are the values the
            ' restore branch reads back.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If ViewState("actID") = "" Then ViewState.Add("actID", HttpContext.Current.Session("actID"))
                If ViewState("adID") = "" Then ViewState.Add("adID", HttpContext.Current.Session("adID"))
                If ViewState("LicKey") = "" Then ViewState.Add("LicKey", HttpContext.Current.Session("LicKey"))
                If ViewState("DBID") = "" Then ViewState.Add("DBID", HttpContext.Current.Session("DBID"))
                If ViewState("SID") = "" Then ViewState.Add("SID", HttpContext.Current.Session("SID"))
                ' Concatenating with "" lets the emptiness check work whatever type is stored.
                If ViewState("NumOfLicUser") & "" = "" Then ViewState.Add("NumOfLicUser", HttpContext.Current.Session("NumOfLicUser"))
                If ViewState("QBSyncEnabled") & "" = "" Then ViewState.Add("QBSyncEnabled", HttpContext.Current.Session("QBSyncEnabled"))
            End If
        End If

        '---------------------------------------------------------
        ' When user logs in, login name is sent as a QueryString value


        If HttpContext.Current.Session("ID") <> HttpContext.Current.Session.SessionID Then
            ' Session("ID") is set to SessionID at login. A mismatch means a new session replaced
            ' the old one, so the message is built on this thread, written, and the response ends.
            gp_DisplaySessionTimeOutMessage()
            HttpContext.Current.Response.Write(gs_SessionExpireMessage)
            HttpContext.Current.Response.End()
        End If

        ' Read once per session and cached. The default "0" converts to False.
        If HttpContext.Current.Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            HttpContext.Current.Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, HttpContext.Current.Session("gs_UserID").ToUpper))
        End If
    End Sub

    ''' <summary>
    ''' An absent HostMode setting selects the WebSuite message. A present value must convert with
    ''' CBool, otherwise an exception is raised.
    ''' </summary>
    Public Sub gp_DisplaySessionTimeOutMessage(Optional ByVal pCustomRedirectURL As String = "")
        If Not ConfigurationManager.AppSettings("HostMode") Is Nothing AndAlso CBool(ConfigurationManager.AppSettings("HostMode")) Then
            gp_Build_HostMode_SessionExpireMessage(pCustomRedirectURL)
        Else
            gp_Build_WebSuite_SessionExpireMessage(pCustomRedirectURL)
        End If


    End Sub

    ''' <summary>
    ''' With no custom URL, the HostAppURL setting is used. When that setting is missing, ToString
    ''' on Nothing throws, and the catch falls back to ../../defaulthost.aspx. A custom URL is
    ''' lower-cased whole, then default.aspx is swapped, so "../Default.aspx?A=1" becomes
    ''' "../defaulthost.aspx?a=1".
    ''' </summary>
    Private Sub gp_Build_HostMode_SessionExpireMessage(Optional ByVal pCustomRedirectURL As String = "")

        Dim lsToUrl As String = ""
        Dim lsUrltoLink As String = ""

        If pCustomRedirectURL = "" Then


            Try
                lsToUrl = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString
            Catch ex As Exception
                lsToUrl = "../../defaulthost.aspx"
            End Try
            lsUrltoLink = "defaulthost.aspx"
        Else
            lsToUrl = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
            lsUrltoLink = pCustomRedirectURL.ToLower.Replace("default.aspx", "defaulthost.aspx")
        End If

        ' The link sets parent.parent.window.location, so the login page replaces the window two
        ' frame levels up. The WebSuite version goes one level up.
        gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid #b6d7e8;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color:  #5091b2;background-color:  #E9F7FE;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.parent.window.location.href=""" & lsToUrl & """'>here.</a></center></div>"
        gs_SessionExpireMessageRoot = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid #b6d7e8;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color:  #5091b2;background-color:  #E9F7FE;background-image: url(""imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.parent.window.location.href=""" & lsUrltoLink & """'>here.</a></center></div>"
    End Sub

    ''' <summary>
    ''' With no custom location, pages one folder down link to ../default.aspx and root pages link
    ''' to default.aspx. A custom location is used unchanged for both messages.
    ''' </summary>
    Private Sub gp_Build_WebSuite_SessionExpireMessage(Optional ByVal pCustomRedirectLocation As String = "")
        Dim lsToUrl As String = ""
        Dim lsUrltoLink As String = ""

        If pCustomRedirectLocation = "" Then

            lsToUrl = "../default.aspx"
            lsUrltoLink = "default.aspx"
        Else
            lsToUrl = pCustomRedirectLocation
            lsUrltoLink = pCustomRedirectLocation
        End If

        gs_SessionExpireMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid #b6d7e8;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color:  #5091b2;background-color:  #E9F7FE;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.location.href=""" & lsToUrl & """'>here.</a></center></div>"

        gs_SessionExpireMessageRoot = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid #b6d7e8;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:400px;left:250px;color: #5091b2;background-color: #E9F7FE;background-image: url(""imagescss/AlertIcons/info.png"");'><center>Your login session has expired.<br>Please log in again <a href='javascript:parent.location.href=""" & lsUrltoLink & """'>here.</a></center></div>"
    End Sub

    ''' <summary>
    ''' Adds one Allow rule per account: NETWORK SERVICE full control, the machine's ASPNET full
    ''' control, IUSR read and execute, and IIS_IUSRS full control. Each block re-reads the ACL and
    ''' catches its own error, so a failing account does not stop the rest. The caller gets no sign
    ''' of any failure.
    ''' </summary>
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)

        Try
            Dim fileSecurity As System.Security.AccessControl.FileSecurity
            Dim fileAccessRule As System.Security.AccessControl.FileSystemAccessRule
            fileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            fileAccessRule = New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            fileSecurity.AddAccessRule(fileAccessRule)
            IO.File.SetAccessControl(pstrFilePathAndName, fileSecurity)
        Catch ex As Exception
        End Try

        Try
            Dim fileSecurity As System.Security.AccessControl.FileSecurity
            Dim fileAccessRule As System.Security.AccessControl.FileSystemAccessRule
            fileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            System.Environment.MachineName.ToString()
            fileAccessRule = New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString() + "\ASPNET", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            fileSecurity.AddAccessRule(fileAccessRule)
            IO.File.SetAccessControl(pstrFilePathAndName, fileSecurity)
        Catch ex As Exception
        End Try


        Try
            Dim fileSecurity As System.Security.AccessControl.FileSecurity
            Dim fileAccessRule As System.Security.AccessControl.FileSystemAccessRule
            fileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            System.Environment.MachineName.ToString()
            fileAccessRule = New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString() + "\IUSR", System.Security.AccessControl.FileSystemRights.ReadAndExecute, System.Security.AccessControl.AccessControlType.Allow)
            fileSecurity.AddAccessRule(fileAccessRule)
            IO.File.SetAccessControl(pstrFilePathAndName, fileSecurity)
        Catch ex As Exception
        End Try

        Try
            Dim fileSecurity As System.Security.AccessControl.FileSecurity
            Dim fileAccessRule As System.Security.AccessControl.FileSystemAccessRule
            fileSecurity = IO.File.GetAccessControl(pstrFilePathAndName)
            System.Environment.MachineName.ToString()
            fileAccessRule = New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString() + "\IIS_IUSRS", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            fileSecurity.AddAccessRule(fileAccessRule)
            IO.File.SetAccessControl(pstrFilePathAndName, fileSecurity)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As System.IO.DirectoryInfo)
        ' The ACL is read once, outside any Try, so a failure here reaches the caller. All four
        ' blocks then add to this same dirAC object.
        Dim dirAC As System.Security.AccessControl.DirectorySecurity = pdInfo.GetAccessControl()

        Try
            ' Each account gets two rules. The first covers the folder itself. The second,
            ' InheritOnly with ContainerInherit and ObjectInherit, applies only to the subfolders
            ' and files beneath it.
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString & "\ASPNET",
             System.Security.AccessControl.FileSystemRights.FullControl,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(System.Environment.MachineName.ToString & "\ASPNET",
             System.Security.AccessControl.FileSystemRights.FullControl,
             System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
             System.Security.AccessControl.PropagationFlags.InheritOnly,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            ' Writes the whole accumulated ACL. If a block fails after adding its rules, those
            ' rules stay in dirAC, and the next block's SetAccessControl writes them.
            pdInfo.SetAccessControl(dirAC)
        Catch ex As Exception

        End Try

        Try
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE",
             System.Security.AccessControl.FileSystemRights.FullControl,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE",
             System.Security.AccessControl.FileSystemRights.FullControl,
             System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
             System.Security.AccessControl.PropagationFlags.InheritOnly,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            pdInfo.SetAccessControl(dirAC)
        Catch ex As Exception

        End Try

        Try
            ' Account names from here on are given without the machine prefix that ASPNET uses
            ' above. IUSR gets read and execute, not full control.
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IUSR",
             System.Security.AccessControl.FileSystemRights.ReadAndExecute,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IUSR",
             System.Security.AccessControl.FileSystemRights.ReadAndExecute,
             System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
             System.Security.AccessControl.PropagationFlags.InheritOnly,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            pdInfo.SetAccessControl(dirAC)
        Catch ex As Exception

        End Try

        Try
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IIS_IUSRS",
             System.Security.AccessControl.FileSystemRights.FullControl,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            dirAC.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IIS_IUSRS",
             System.Security.AccessControl.FileSystemRights.FullControl,
             System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
             System.Security.AccessControl.PropagationFlags.InheritOnly,
             System.Security.AccessControl.AccessControlType.Allow)
            )
            pdInfo.SetAccessControl(dirAC)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Module
