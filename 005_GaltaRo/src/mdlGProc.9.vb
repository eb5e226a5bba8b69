' Validates a login against the database and, on success, fills the ASP.NET session with the
' security, settings, number format, labels and activities that later requests read.
' gf_ValidateViewState loads initial application settings and then delegates to
' gf_LoginValidateCode. That function opens the global connection, rejects a blocked license
' combination and a mismatched database version, then checks the web user and password. Next it
' loads session data, writes a logon record and closes the connection. All state passes through
' Session keys such as cnGlobal, gs_UserID and gb_SecurityOn.
Imports System.data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports CrystalDecisions.Web
Imports System.IO
Imports System.Web.UI.Page
Imports System.Web.UI
Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Partial Public Module mdlGProc

    ''' <summary>
    ''' Returns True only when the LOGON user log succeeds or session InEvalMode is True. Every
    ''' other path returns False, with RtnStatusMsg filled by the user and password checks or copied
    ''' from gsMessage.
    ''' </summary>
    Public Function gf_LoginValidateCode(ByVal pUserID As String, ByVal pPassword As String, Optional ByRef RtnEvalMsg As String = "", Optional ByRef RtnStatusMsg As String = "") As Boolean
        Dim sVersion As String
        Dim sMsg As String
        Dim ex As Exception '<UE04-2181> <ADD 02-07-2010>
        ' Client IP and session ID are stored before any check, so they stay set even when the
        ' login fails.
        System.Web.HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress
        System.Web.HttpContext.Current.Session("ID") = System.Web.HttpContext.Current.Session.SessionID
        '    'OPEN CONNECTION
        gp_cnGlobal(True)

        'Check License - not valid for SQL Version
        ''When License becomes eligible for SQL Enterprise this code may be scrapped

        If InStr(1, System.Web.HttpContext.Current.Session("gs_ConnectString").ToString, "SQLOLEDB") <> 0 And UCase(System.Web.HttpContext.Current.Session("ProdCode")) = "REG" Then
            ' The combination of a SQLOLEDB connection string and product code REG writes the
            ' license notice. It then clears the stored connection string and connection object
            ' before Response.End stops the request.
            HttpContext.Current.Response.Write("<P><P><U><Center><B><FONT Face= 'Arial' color ='darkBlue' size=4 >Invalid " & System.Web.HttpContext.Current.Session("gs_MyProductName") & " Enterprise License Number" & "</B><br><P></U><P><FONT Face= 'Arial' color ='black' size=3 >You don't have a valid License for " & System.Web.HttpContext.Current.Session("gs_MyProductName") & " Enterprise version.<br>To purchase License for Enterprise version please call BRINOMEX Software Inc." & "<BR> <P>")
            System.Web.HttpContext.Current.Session("gs_ConnectString") = ""
            System.Web.HttpContext.Current.Session("cnGlobal") = Nothing
            System.Web.HttpContext.Current.Response.End()
            gf_LoginValidateCode = False
            Exit Function
        End If

        'RETRIEVE VERSION NUMBER
        sVersion = gf_ExecuteQueryScalar("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", System.Web.HttpContext.Current.Session("cnGlobal"))

        'COMPARE VERSION NUMBER
        If sVersion <> "16.00" And sVersion <> "" Then
            ' An empty version string is let through. Any other value than 16.00, for example
            ' "15.00", shows the alert and refuses the login.
            sMsg = ""
            sMsg = "The system has detected that your database needs "
            sMsg = sMsg & "to be updated to the current version.\n"
            sMsg = sMsg & "System cannot open this file unless the file is updated.\n\n"
            sMsg = sMsg & "Please contact your system administrator."
            Alert.Show(sMsg, "alert", False, "MID", "Alert Panel")
            Return False
        End If

        'CHECK INACTIVE USER
        System.Web.HttpContext.Current.Session("gb_SecurityOn") = False

        ' The password check runs only after the trimmed user ID passes the web-user check; either
        ' check can write its reason into RtnStatusMsg.
        If gf_IsWebUser(pUserID.Trim(), RtnStatusMsg) = True Then

            ' CHECK VALID USER AND PASSWORD
            If gf_IsValidBQPassword(pUserID.Trim(), pPassword.Trim(), RtnStatusMsg) = True Then
                'SET GLOBAL VARIABLES BASE ON USER SECURITY
                ' <UE04-2303> <ADD 02-09-2011>
                gp_SetSecuritySessionVariables()
                ' Per-user security is loaded only when gb_SecurityOn is True after
                ' gp_SetSecuritySessionVariables. Settings, decimal format, labels and activities
                ' load for every validated user.
                If System.Web.HttpContext.Current.Session("gb_SecurityOn") = True Then
                    gp_GetMainSecurity(System.Web.HttpContext.Current.Session("gs_UserID").ToString())
                    gp_GetStandardReportsSecurity(System.Web.HttpContext.Current.Session("gs_UserID").ToString())
                    gp_getOtherUserSecurity(System.Web.HttpContext.Current.Session("gs_UserID").ToString())
                    gf_GetSystemSettingUserSecurity(System.Web.HttpContext.Current.Session("gs_UserID").ToString())
                End If
                gp_GetWebiSettings()
                gp_SetDecFormat()
                gp_GetCustomLabels()
                gp_GetCustomActivities() 'UE04-2452
                'UE04-2452 End Add
                'CREATE USER LOG
                Dim bSuccess As Boolean

                bSuccess = False

                ' Or, unlike OrElse, evaluates both sides, so the LOGON record is always
                ' attempted. In evaluation mode the login then succeeds whatever the log result.
                bSuccess = gf_UserLog(System.Web.HttpContext.Current.Session("gs_UserID"), "LOGON") Or System.Web.HttpContext.Current.Session("InEvalMode")
                Try
                    ' The global connection is closed whether or not logging succeeded, and any
                    ' error from closing is ignored.
                    System.Web.HttpContext.Current.Session("cnGlobal").Close()
                Catch
                End Try
                If bSuccess = True Then
                    Try
                        ' Event-log errors are swallowed so they cannot turn a successful login
                        ' into a failure.
                        Call WriteToEventLogFile(System.Web.HttpContext.Current.Session("gs_UserID").ToString(), "Login", "Logged In", Trim(System.Web.HttpContext.Current.Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & System.Web.HttpContext.Current.Session("gs_UserID").ToString() & ")")
                    Catch ex
                    End Try
                    Return True
                Else
                    RtnStatusMsg = System.Web.HttpContext.Current.Session("gsMessage")
                End If
                ' After a failed log write, the stored user ID and password are blanked before
                ' False is returned.
                System.Web.HttpContext.Current.Session("gs_UserID") = ""
                System.Web.HttpContext.Current.Session("gs_UserPassword") = ""
            End If
        End If


        Return False

    End Function
    'UE04-2412 Add
    Public Function gf_ValidateViewState(ByVal pUserID As String, ByVal pPassword As String) As Boolean
        ' An empty user ID fails at once, before settings load or any connection opens.
        If pUserID = "" Then
            gf_ValidateViewState = False
            Exit Function
        End If

        gp_LoadInitialApplicationSetting()

        Dim RtnEvalMsg As String = ""
        Dim RtnStatusMsg As String = ""

        ' Only the Boolean result is passed back; the messages returned by gf_LoginValidateCode
        ' are dropped.
        If gf_LoginValidateCode(pUserID, pPassword, RtnEvalMsg, RtnStatusMsg) Then
            gf_ValidateViewState = True
        Else
            gf_ValidateViewState = False

        End If


    End Function
    'UE04-2412 End Add
End Module
