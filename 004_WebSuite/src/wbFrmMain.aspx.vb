#Region "Imports"
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Text
Imports System.Web
Imports System.Web.UI

#End Region

Partial Public Class wbFrmMain
    Inherits System.Web.UI.Page


#Region "Form Elements"

#End Region

    ''' <summary>
    ''' Runs in the Init stage, before Page_Load. InitializeComponent has an empty body here, so
    ''' this call only keeps the designer hookup in place.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Code Forms "

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Each request runs through these steps in order. An EnforcePasswordChange request stops right
    ''' after setting its flag. Host mode can redirect out to the QB app. A session whose stored ID
    ''' does not match the current one is redirected away. The first, non-postback load then builds
    ''' the menus, labels and the startup script that picks the page shown in the frame.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CBool accepts text such as "True", "false" or a number. Any other value raises an
        ' InvalidCastException. When the flag is true, Page_Load ends here, so none of the menu or
        ' script setup below runs for that request.
        If (Request.QueryString("EnforcePasswordChange") IsNot Nothing AndAlso CBool(Request.QueryString("EnforcePasswordChange"))) Then
            Session("EnforcePasswordChange") = True
            Exit Sub
        End If

        ' The message flag is True only on the first load after ResetDaysLeft is set. On that load
        ' the flag is Nothing and becomes True. From then on it is no longer Nothing, so each
        ' later load sets it to False and it stays False.
        If HttpContext.Current.Session("ResetDaysLeft") IsNot Nothing Then
            If Session("PasswordChangeMessage") Is Nothing Then
                Session("PasswordChangeMessage") = True
            Else
                Session("PasswordChangeMessage") = False
            End If
        End If

        ' The session flag is only ever set to True here. Nothing on this page clears it, so it
        ' stays set until other code resets it.
        If (Request.QueryString("PasswordResetSuccessfull") IsNot Nothing AndAlso CBool(Request.QueryString("PasswordResetSuccessfull"))) Then
            Session("PasswordResetSuccessfull") = True
        End If

        ' Sample mode is detected only when both session strings match exactly, "True" and "HOST".
        ' In sample mode the QB tab is hidden and the QB setup block below is skipped.
        Dim bIsSampleMode As Boolean = False

        If Session("EvaluateBQOSampleDBView") = "True" AndAlso Session("Mode") = "HOST" Then
            bIsSampleMode = True
            tab_QBOnline.Visible = False
        End If
        ' Always starts with the QB tab and blue dot menu hidden. Only the host, non-sample branch
        ' below calls this again with True, which may show the tab.
        EnableDisableQBSyncOption(False)

        ' This is the only path that fills hdnConnectionString. fp_AccumulateAllQBURLParams,
        ' called at the end of this block, reads that field, so the assignment must come first.
        If Session("Mode") = "HOST" AndAlso bIsSampleMode = False Then
            ' The native connection string is encrypted with DoEncryptSafeMode and then
            ' URL-encoded, so it can travel as a query value to the QB app.
            hdnConnectionString.Value = HttpUtility.UrlEncode(DoEncryptSafeMode(CStr(HttpContext.Current.Session("gs_ConnectStringSQLNative"))))
            hdnQBSyncURL.Value = gf_GetQBOnlineAppURL()
            Dim bHasExistingQBConnection As Boolean = False

            ' bHasExistingQBConnection stays False unless the HostMode app setting exists and
            ' converts to True.
            If ConfigurationManager.AppSettings("HostMode") IsNot Nothing Then
                If CBool(ConfigurationManager.AppSettings("HostMode")) Then
                    bHasExistingQBConnection = gf_showQBOnlineBlueDotMenu()
                End If
            End If

            ' An unsubscribe request only leads anywhere when a QB connection already exists.
            ' Without one, processing falls through to the subscribe and completion checks.
            If Not Request.QueryString("UnSubscribeFromQBO") Is Nothing AndAlso Request.QueryString("UnSubscribeFromQBO") = "true" Then
                If bHasExistingQBConnection Then
                    ' The callback is the current absolute URL with the text
                    ' "UnSubscribeFromQBO=true" removed, so returning to it does not start a
                    ' second disconnect. Example: ".../wbFrmMain.aspx?UnSubscribeFromQBO=true"
                    ' becomes ".../wbFrmMain.aspx?".
                    Dim lsURLparam As String = gf_GetQBOnlineAppURL() & "OAuth/Disconnect.aspx?ValidatedBRINOMEXDisconnect=true&Callbackurl=" & System.Web.HttpContext.Current.Request.Url.AbsoluteUri.Replace("UnSubscribeFromQBO=true", "") & "&ConnectionString=" & HttpUtility.UrlEncode(DoEncryptSafeMode(CStr(HttpContext.Current.Session("gs_ConnectStringSQLNative"))))
                    ' Passing False means the redirect does not abort the thread. Exit Sub is what
                    ' stops the rest of Page_Load for this request.
                    Response.Redirect(lsURLparam, False)
                    Exit Sub
                End If
            End If

            ' A subscribe request always redirects, whether or not a connection exists. The
            ' existing state is passed along as HasExistingConnection so the QB app can tell a
            ' reconnect from a first connect.
            If Not Request.QueryString("SubscribeToQBO") Is Nothing AndAlso Request.QueryString("SubscribeToQBO") = "true" Then
                ' As with the disconnect URL, "SubscribeToQBO=true" is removed from the callback
                ' URL so the return visit does not loop back into DirectConnect.
                Dim lsURLparam As String = gf_GetQBOnlineAppURL() & "OAuth/DirectConnect.aspx?DirectQBConnect=true&Callbackurl=" & System.Web.HttpContext.Current.Request.Url.AbsoluteUri.Replace("SubscribeToQBO=true", "") & "&ConnectionString=" & HttpUtility.UrlEncode(DoEncryptSafeMode(CStr(HttpContext.Current.Session("gs_ConnectStringSQLNative"))))
                If bHasExistingQBConnection Then
                    lsURLparam &= "&HasExistingConnection=true"
                Else
                    lsURLparam &= "&HasExistingConnection=false"
                End If
                ' Passing True ends the response at once. Exit Sub is only reached if the redirect
                ' returns.
                Response.Redirect(lsURLparam, True)
                Exit Sub
            End If

            ' This runs on the return trip from DirectConnect. The company name and country code
            ' from the query string update the host account for Session("actID").
            If Not Request.QueryString("directConnectQBdataCompleted") Is Nothing AndAlso Request.QueryString("directConnectQBdataCompleted") = "true" Then
                ' Concatenating "" turns a missing CountryCode into an empty string before
                ' gf_ConvertISOCountryCodeToUNCode converts it.
                Dim lsCountryCode As String = gf_ConvertISOCountryCodeToUNCode(Request.QueryString("CountryCode") & "")
                ' Only a return value of exactly 1 copies the flag into the hidden field for
                ' client script. Any other result leaves the field unchanged.
                If gf_UpdateHostAccountInfo(CStr(HttpContext.Current.Session("actID")), Request.QueryString("CompanyName"), lsCountryCode) = 1 Then
                    hdndirectConnectQBdataCompleted.Value = Request.QueryString("directConnectQBdataCompleted")
                End If
            End If

            ' Both branches set display:none on the blue dot menu, so it ends up hidden whether or
            ' not a connection exists.
            If (bHasExistingQBConnection) Then
                blueDotMenu.Attributes.Add("style", "display:none")
                blueDotMenu.Attributes.Add("visibility", "hidden")
            Else
                blueDotMenu.Attributes.Add("style", "display:none")
                blueDotMenu.Style.Add("visibility", "hidden")
            End If

            ' fp_AccumulateAllQBURLParams also sets Session("QBIntegration") from the user's
            ' security settings. The call that follows then shows the QB tab only when
            ' Session("QBSyncEnabled") is "TRUE".
            fp_AccumulateAllQBURLParams()
            EnableDisableQBSyncOption(True)
        End If


        ' A stored session ID that differs from the current SessionID covers a missing ID, for
        ' example in a new session. In that case the mode, help link and product name are reset
        ' from configuration and the request is redirected, so nothing below runs.
        If Session("ID") <> Session.SessionID Then

            ' Scroll-position restoring is switched off before the redirect.
            Me.MaintainScrollPositionOnPostBack = False

            ' A missing HostMode setting is treated the same as HostMode=False: non-host mode, the
            ' non-host help file and the fixed product name "Web Suite".
            If (ConfigurationManager.AppSettings("HostMode") IsNot Nothing) Then
                If CBool(ConfigurationManager.AppSettings("HostMode")) Then
                    HttpContext.Current.Session("Mode") = "HOST"
                    HttpContext.Current.Session("HelpFileLink") = "WebiHelp/billquickonline.htm"
                    Session("gs_MyProductName") = System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString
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

            ' Non-host sessions go to Default.aspx. Host sessions go to the URL in the HostAppURL
            ' setting. Both redirects end the response.
            If HttpContext.Current.Session("Mode") <> "HOST" Then
                Response.Redirect("Default.aspx", True)
            Else
                ' ToString on the HostAppURL setting throws a NullReferenceException if the key is
                ' absent from configuration.
                Dim lsURLparam As String = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString
                Response.Redirect(lsURLparam, True)
            End If


        End If

        ' Reset on every request, postbacks included, before the first-load setup.
        Session("ShowOpenUnPrinted") = False
        ' Runs on postbacks too, so the global client variables are registered on every render of
        ' the page.
        mdlWebUI.gp_AddGlobalClientVar(Me.Page)
        ' Everything in this block builds menus, labels and startup scripts. It runs only on the
        ' first GET, because postbacks keep these values in view state.
        If Not Page.IsPostBack Then

            ' Session("Mode").ToString needs Mode to be set. The host mode redirect logic above
            ' writes it when the session ID check fails.
            If HttpContext.Current.Session("Mode").ToString.ToUpper = "HOST" Then

                ' In host mode the logout link stays in the server control tree, which keeps
                ' lnkLogOut_Click available, but display:none hides it on screen.
                lnkLogOut.Visible = True
                lnkLogOut.Style.Add("display", "none")
                imgLogo.Attributes.Add("src", "Theme/CustomImages/BQOnlineLogo.png")
                imgLogo.Attributes.Add("alt", "BillQuick Online Logo")

                tab_help.Attributes.Add("href", "WebSuiteHelp/BillQuickOnline.htm")
                lblVersion.Visible = True

                ' Password and web-user management tabs are hidden in host mode, together with the
                ' messages link, the evaluation alert and the info panel.
                tab_password.Style.Add("display", "none")
                tab_managewebuser.Style.Add("display", "none")
                lnkMessages.Visible = False
                lblEvalMsg.Visible = False
                pnlEvalAlert.Visible = False
                info.Visible = False
            End If


            ' Appending "" turns a missing ls_Version into an empty string instead of Nothing.
            If lblVersion.Enabled Then lblVersion.Text = Session("ls_Version") & ""
            ' Builds the javascript: hrefs for the tab links from the session custom labels. This
            ' has to happen before any security code replaces individual hrefs with alerts.
            fp_ControlAttributes()

            ' The block that follows handles the messages link, the update notice, the evaluation
            ' alert and the calendar tab.
            If HttpContext.Current.Session("Mode") & "".ToUpper <> "HOST" Then

                ' The validation message is shown once and then cleared, so it does not appear
                ' again on the next load.
                If Session("ReturnedSubscriptionValidationMsg") IsNot Nothing AndAlso Session("ReturnedSubscriptionValidationMsg") <> "" Then
                    Alert.Show(Session("ReturnedSubscriptionValidationMsg"), "", False, "", Me.Page.Title)
                    Session("ReturnedSubscriptionValidationMsg") = Nothing
                End If

                'Begin From SP6A: Display Your Company Updates in the Information Panel in Web Suite
                If (HttpContext.Current.Session("gs_UserID") & "".ToUpper = "SUPERVISOR") OrElse (Session("MainSecurity_EMPLOYEE") = True And gf_GetSingleSecuritySetting(SecurityModuleID.Employee, 0)) Then
                    lnkMessages.Visible = True
                Else
                    lnkMessages.Visible = False
                End If

                ' Update checking runs when the CheckAutomaticUpdates setting is missing or equals
                ' "-1". Any other value skips the notice entirely.
                If System.Configuration.ConfigurationManager.AppSettings("CheckAutomaticUpdates") Is Nothing OrElse System.Configuration.ConfigurationManager.AppSettings("CheckAutomaticUpdates") = "-1" Then
                    Dim ShowPatchUpdateMessageSettingList As String = ""
                    Dim SplittedArr() As String = Nothing
                    ' Reads SHOWPATCHUPDATEMESSAGE from the settings store through cnGlobal, with
                    ' "" as the default when it is not set.
                    Dim lsSettingString As String = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOWPATCHUPDATEMESSAGE", "", False, "")
                    Try
                        ' Semicolons and commas are both accepted as separators. Example:
                        ' "USER1;USER2,USER3" becomes "USER1,USER2,USER3" and splits into three
                        ' user IDs. The session keeps the original text with its semicolons.
                        ShowPatchUpdateMessageSettingList = Replace(lsSettingString, ";", ",")

                        ' An empty setting leaves SplittedArr as Nothing. That sends control to
                        ' the Else branch below, which shows the update notice to every user.
                        If ShowPatchUpdateMessageSettingList <> "" Then
                            SplittedArr = ShowPatchUpdateMessageSettingList.Split(","c)
                            Session("ls_ShowPatchUpdateMessageTo") = lsSettingString
                        End If

                        If SplittedArr IsNot Nothing Then
                            If SplittedArr.Length > 0 Then
                                ' Array.IndexOf does an exact, case-sensitive match against the
                                ' session user ID. A listed user or SUPERVISOR gets the notice.
                                ' Everyone else has the info panel hidden.
                                If Not Array.IndexOf(SplittedArr, Session("gs_UserID") & "") = -1 Or Session("gs_UserID") & "".ToUpper = "SUPERVISOR" Then
                                    lblMainMessage.Text = gp_GetUpdates(True, False)
                                    If lblMainMessage.Text <> "" Then
                                        info.Visible = True
                                        lblMainMessage.Visible = True
                                    End If
                                Else
                                    info.Visible = False
                                    lblMainMessage.Visible = False
                                End If
                            End If
                        Else
                            ' With no restriction list configured, the notice is shown whenever
                            ' gp_GetUpdates returns any text.
                            lblMainMessage.Text = gp_GetUpdates(True, False)
                            If lblMainMessage.Text <> "" Then
                                info.Visible = True
                                lblMainMessage.Visible = True
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors while reading or filtering the list are passed to
                        ' gp_ExceptionHandler, so page setup continues without the notice.
                        gp_ExceptionHandler(ex, False, "")
                    End Try
                End If
                'End From SP6A: Display Your Company Updates in the Information Panel in Web Suite

                lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','BillQuick','status=1,resizable=1'); Nwnd.focus();return false;")

                ' An empty or missing EvalMessage hides both the label and the alert panel.
                If Session("EvalMessage") <> "" Then
                    lblEvalMsg.Visible = True
                    pnlEvalAlert.Visible = True
                    lblEvalMsg.Text = Session("EvalMessage")
                Else
                    lblEvalMsg.Visible = False
                    pnlEvalAlert.Visible = False
                End If


                ' The string "False" hides the calendar tab. Any other value, including a missing
                ' one, shows it to all users except SUPERVISOR.
                If Session("ShowAppointments") = "False" Then
                    tab_calendarview.Style.Add("display", "none")
                    tab_calendarview.Style.Add("visibility", "hidden")
                Else
                    tab_calendarview.Visible = True
                    ' ToString needs gs_UserID to be set. A missing user ID raises a
                    ' NullReferenceException here.
                    If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        tab_calendarview.Style.Add("display", "block")
                        tab_calendarview.Style.Add("visibility", "visible")
                    Else
                        tab_calendarview.Style.Add("display", "none")
                        tab_calendarview.Style.Add("visibility", "hidden")
                    End If
                End If
            End If


            ' Example: company "CoName" and user "USER1" give "CoName  - ( Logged User: USER1 ) ".
            ' With security off, " - [ Security OFF ]" is added before the closing bracket.
            If CBool(Session("gb_SecurityOn")) Then
                Session("gs_CoNameLoginInfo") = Session("gs_CoName") & "" & "  - ( Logged User: " & Session("gs_UserID") & "" & " ) "
            Else
                Session("gs_CoNameLoginInfo") = Session("gs_CoName") & "" & "  - ( Logged User: " & Session("gs_UserID") & "" & " - [ Security OFF ] ) "
            End If

            ' The user name is shown only through labelCompany, so lblUser is cleared.
            lblUser.Text = ""
            labelCompany.Text = Session("gs_CoNameLoginInfo")

            ' Request() looks through the query string, form, cookies and server variables, so
            ' these values can come from any of them. The three branches share the script key
            ' "SelectTabScript", and at most one of them runs per request.
            If Request("pageLink") <> "" Then

                ' pageLoad is called with an empty first argument and the request's currentBtn.
                ' pageLoadfromTabs gets the real pageLink and currentTabButton. These are two
                ' different request keys.
                Dim strParameters As String = "'',"
                strParameters = strParameters & "'" & HttpUtility.JavaScriptStringEncode(Request("currentTabStrip")) & "',"
                strParameters = strParameters & "'" & HttpUtility.JavaScriptStringEncode(Request("pageTitle")) & "',"
                strParameters = strParameters & "'" & HttpUtility.JavaScriptStringEncode(Request("currentBtn")) & "'"

                ' JavaScriptStringEncode escapes characters such as quotes and backslashes, so
                ' each request value stays inside its single-quoted script literal.
                Dim strParameters2 As String = "'" & HttpUtility.JavaScriptStringEncode(Request("pageLink")) & "',"
                strParameters2 = strParameters2 & "'" & HttpUtility.JavaScriptStringEncode(Request("currentTabStrip")) & "',"
                strParameters2 = strParameters2 & "'" & HttpUtility.JavaScriptStringEncode(Request("pageTitle")) & "',"
                strParameters2 = strParameters2 & "'" & HttpUtility.JavaScriptStringEncode(Request("currentTabButton")) & "'"

                ' Both calls are emitted in one script block, pageLoad first and then
                ' pageLoadfromTabs.
                Dim strFunction As String = "<script language='Javascript'>" & "pageLoad(" & strParameters & ");" & "pageLoadfromTabs(" & strParameters2 & ");" & "</script>"

                ' The page registers this under the System.Object type with the key
                ' "SelectTabScript". The QB tab script below uses a different type and key, so
                ' both can be emitted.
                Me.Page.ClientScript.RegisterStartupScript(GetType(System.Object), "SelectTabScript", strFunction)

                ' Frame height depends on the entry path: 1800 when a pageLink is given, 550 for
                ' the other two branches.
                pnliFrame.Height = 1800

                fp_GetPageName()
            ElseIf Request("pageLink") = "" And Request("pageName") <> "" Then
                pnliFrame.Height = 550
                ' fp_BuildJavaScript lower-cases its argument. This branch guarantees the argument
                ' is not Nothing, because Nothing <> "" is False.
                Dim strFunction As String = fp_BuildJavaScript(Request("pageName"))
                Me.Page.ClientScript.RegisterStartupScript(GetType(System.Object), "SelectTabScript", strFunction)
            ElseIf Request("pageLink") Is Nothing And Request("pageName") Is Nothing Then
                pnliFrame.Height = 550
                Dim strFunction As String = ""
                ' The setting key is built from the user ID plus "_REMEMBER_MY_LAST_VISITED_PAGE".
                ' The default "0" makes CBool return False when the setting has never been
                ' written.
                Dim lsOption As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID") & "".ToString.ToUpper & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "")
                If CBool(lsOption) Then
                    ' The stored value is a complete script statement written by lnkLogOut_Click
                    ' from Hidden1. It is emitted as is, and defaults to "pageLoad('Home.aspx');".
                    Dim lsLastPage As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID") & "".ToUpper & "_MY_LAST_VISITED_PAGE", "pageLoad('Home.aspx');", False, "")
                    strFunction = "<script language='Javascript'>" & lsLastPage & "</script>"
                Else
                    strFunction = "<script language='Javascript'>" & "pageLoad('Home.aspx');" & "</script>"
                End If

                Me.Page.ClientScript.RegisterStartupScript(GetType(System.Object), "SelectTabScript", strFunction)
            End If
            'Set And open Quickbook page if creating company =============
            If (Not Request.QueryString("disconnectedQBdata") Is Nothing AndAlso Request.QueryString("disconnectedQBdata") = "true") OrElse (Not Request.QueryString("directConnectQBdataCompleted") Is Nothing AndAlso Request.QueryString("directConnectQBdataCompleted") = "true") Then
                Dim csname1 As [String] = "openQBTabScript"
                ' The page's own type together with the key "openQBTabScript" identifies this
                ' script. The IsStartupScriptRegistered check stops it from being added twice in
                ' one request.
                Dim cstype As Type = Me.[GetType]()
                ' Get a ClientScriptManager reference from the Page class.
                Dim cs As ClientScriptManager = Page.ClientScript

                ' Check to see if the startup script is already registered.
                If Not cs.IsStartupScriptRegistered(cstype, csname1) Then
                    ' The script calls pageLoadfromTabs with the home tab strip and tab_QBOnline
                    ' as the tab to highlight.
                    Dim cstext1 As New StringBuilder()
                    cstext1.AppendLine("<script>")
                    cstext1.AppendLine("javascript: pageLoadfromTabs('SyncSetting.aspx', 'ts_home', 'QuickBooks Online', 'tab_QBOnline');")
                    cstext1.AppendLine("</script>")
                    cs.RegisterStartupScript(cstype, csname1, cstext1.ToString())
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' True shows the QB tab only when Session("QBSyncEnabled") is "TRUE" in any letter case. False
    ''' always hides it. Both paths hide the blue dot menu. Display and visibility are set together
    ''' so the element is either fully shown or fully hidden.
    ''' </summary>
    Private Sub EnableDisableQBSyncOption(ByVal pIsHostMode As Boolean)
        If (pIsHostMode = True) Then
            ' ToString requires QBSyncEnabled to be set whenever this is called with True. A
            ' missing value raises a NullReferenceException.
            If HttpContext.Current.Session("QBSyncEnabled").ToString.ToUpper = "TRUE" Then
                tab_QBOnline.Attributes.Add("style", "display:block")
                tab_QBOnline.Style.Add("visibility", "visible")
            Else
                tab_QBOnline.Attributes.Add("style", "display:none")
                tab_QBOnline.Style.Add("visibility", "hidden")
            End If

            ' The blue dot menu is hidden on every path through this method.
            blueDotMenu.Attributes.Add("style", "display:none")
            blueDotMenu.Style.Add("visibility", "hidden")
        Else
            ' The non-host or sample path is used by the first call in Page_Load, before any QB
            ' state is known.
            tab_QBOnline.Attributes.Add("style", "display:none")
            tab_QBOnline.Style.Add("visibility", "hidden")

            blueDotMenu.Attributes.Add("style", "display:none")
            blueDotMenu.Style.Add("visibility", "hidden")
        End If
    End Sub

    Public Sub fp_CheckForMessages()
    End Sub
    ''' <summary>
    ''' Maps a page name from the request to the content page URL, tab strip, title, button and tab
    ''' IDs. It returns a complete script tag. A header page calls pageLoad. Every other page calls
    ''' pageLoadfromTabs. Both calls receive the same four arguments: page, tab strip, title and
    ''' button.
    ''' </summary>
    Private Function fp_BuildJavaScript(ByVal pPageName As String) As String

        'Check to see which page the user wants to Go To
        Dim strPage As String
        Dim strBtn As String
        Dim strTabStrip As String
        Dim strHPage As String
        Dim strHBtn As String
        Dim strHTabStrip As String
        ' Only simpletimecard, allreports, userpreferences, employee and the Home fallback set
        ' this flag. Those pages load through pageLoad.
        Dim blnHeader As Boolean = False
        'Declare vars based on page name
        'Replace ToUpper with ToLower since Request.QueryString has different case : should be in lower. 
        'Replaced for QRC #00004823
        Select Case pPageName.ToLower
            ' Matching is on the lower-cased name, so "SimpleTimeCard" and "simpletimecard" select
            ' the same case.
            Case "simpletimecard"
                strPage = "TimeExpense/SimpleTE.aspx"
                strTabStrip = "ts_time"
                strHPage = "Simple Time Card"
                strHBtn = "btntime"
                strHTabStrip = "tab_simpletc"
                blnHeader = True
            Case "simpleexpenselog"
                strPage = "TimeExpense/SimpleEL.aspx"
                strTabStrip = "ts_time"
                strHPage = "Simple Expense Log"
                strHBtn = "btntime"
                strHTabStrip = "tab_simpleel"
            Case "sheetview"
                strPage = "TimeExpense/TC1_AJAX.aspx"
                strTabStrip = "ts_time"
                strHPage = "Sheet View"
                strHBtn = "btntime"
                strHTabStrip = "tab_sheetview"
            Case "expenselog"
                strPage = "TimeExpense/EL1.aspx"
                strTabStrip = "ts_time"
                strHPage = "Expense Log"
                strHBtn = "btntime"
                strHTabStrip = "tab_expenselog"
            Case "timer"
                strPage = "TimeExpense/WbfrmTimer.aspx"
                strTabStrip = "ts_time"
                strHPage = "Timer"
                strHBtn = "btntime"
                strHTabStrip = "tab_timer"
            ' Gives pageLoad('Default.aspx?LoadApp=ReportCenter','ts_report','Report
            ' Center','btnreport').
            Case "allreports"
                ' The Report Center opens through the login page's hand-over of the session (gp_LaunchReportCenterApplication).
                strPage = "Default.aspx?LoadApp=ReportCenter"
                strTabStrip = "ts_report"
                strHPage = "Report Center"
                strHBtn = "btnreport"
                strHTabStrip = "tab_rptaging"
                blnHeader = True
            Case "userpreferences"
                strPage = "ApplicationSettings/UserPreference.aspx"
                strTabStrip = "ts_setting"
                strHPage = "Preferences"
                strHBtn = "btnsetting"
                strHTabStrip = "tab_userpreference"
                blnHeader = True
            Case "message"
                strPage = "Message/MessageList.aspx"
                strTabStrip = "ts_home"
                strHPage = "Messages"
                strHBtn = "btnhome"
                strHTabStrip = "tab_message"
            Case "client"
                strPage = "Client/Client.aspx"
                strTabStrip = "ts_list"
                strHPage = "Client"
                strHBtn = "btnlist"
                strHTabStrip = "tab_client"
            Case "project"
                strPage = "Project/Project.aspx"
                strTabStrip = "ts_list"
                strHPage = "Project"
                strHBtn = "btnlist"
                strHTabStrip = "tab_project"
            Case "employee"
                strPage = "Employee/Employee.aspx"
                strTabStrip = "ts_list"
                strHPage = "Employee"
                strHBtn = "btnlist"
                strHTabStrip = "tab_employee"
                blnHeader = True
            Case "activity"
                strPage = "Activity/ActivityCodes.aspx"
                strTabStrip = "ts_list"
                strHPage = "Activity Codes"
                strHBtn = "btnlist"
                strHTabStrip = "tab_activity"
            Case "expensecode"
                strPage = "ExpenseCode/ExpenseCode.aspx"
                strTabStrip = "ts_list"
                strHPage = "Expense Codes"
                strHBtn = "btnlist"
                strHTabStrip = "tab_expense"
            Case "billingreview"
                strPage = "Billing/BR.aspx"
                strTabStrip = "ts_billing"
                strHPage = "Billing Review"
                strHBtn = "btnbilling"
                strHTabStrip = "tab_billingreview"
            Case "invoicereview"
                strPage = "Billing/InvReview.aspx"
                strTabStrip = "ts_billing"
                strHPage = "Invoice Review"
                strHBtn = "btnbilling"
                strHTabStrip = "tab_invoicereview"
            Case "retainerhistory"
                strPage = "Billing/RetainerHistory.aspx"
                strTabStrip = "ts_billing"
                strHPage = "Retainer History"
                strHBtn = "btnbilling"
                strHTabStrip = "tab_retainerhistory"
            Case "manualinvoice"
                strPage = "Billing/ManualInvoice.aspx"
                strTabStrip = "ts_billing"
                strHPage = "Manual Invoice"
                strHBtn = "btnbilling"
                strHTabStrip = "tab_manualinvoice"
            Case "payment"
                strPage = "Payments/Payment.aspx"
                strTabStrip = "ts_billing"
                strHPage = "Payments"
                strHBtn = "btnbilling"
                strHTabStrip = "tab_payment"
            Case "billingschedule"
                strPage = "Billing/BillingSchedule.aspx"
                strTabStrip = "ts_billing"
                strHPage = "Billing Schedule"
                strHBtn = "btnbilling"
                strHTabStrip = "tab_billingschedule"
            Case "ptorequest"
                strPage = "PTO/PTORequest.aspx"
                strTabStrip = "ts_time"
                strHPage = "PTO Request"
                strHBtn = "btntime"
                strHTabStrip = "tab_ptorequest"
            Case "purchaseorder"
                strPage = "PurchaseOrder/PurchaseOrder.aspx"
                strTabStrip = "ts_accounting"
                ' These titles come from session custom labels. A missing label leaves the title
                ' empty in the generated call.
                strHPage = Session("PurchaseOrder_CustomLabel")
                strHBtn = "btnaccounting"
                strHTabStrip = "tab_purchaseorder"
            Case "company"
                strPage = "Company/frmComp.aspx"
                strTabStrip = "ts_setting"
                strHPage = Session("CompanyCustomLabel")
                strHBtn = "btnsetting"
                strHTabStrip = "tab_company"
            Case "budget"
                strPage = "Budget/Budget.aspx"
                strTabStrip = "ts_management"
                ' Unlike the purchase order and company cases, this calls ToString, so a missing
                ' Budget_CustomLabel raises a NullReferenceException. The estimate case does the
                ' same.
                strHPage = Session("Budget_CustomLabel").ToString
                strHBtn = "btnmanagement"
                strHTabStrip = "tab_budget"
            Case "estimate"
                strPage = "Estimate/Estimate.aspx"
                strTabStrip = "ts_management"
                strHPage = Session("Estimate_CustomLabel").ToString
                strHBtn = "btnmanagement"
                strHTabStrip = "tab_estimate"
            ' Any unrecognised name falls back to the dashboard. Example: "unknown" gives
            ' pageLoad('Home.aspx','ts_home','Home','btnhome').
            Case Else
                strPage = "Home.aspx"
                strTabStrip = "ts_home"
                strHPage = "Home"
                strHBtn = "btnhome"
                strHTabStrip = "tab_dashboard"
                blnHeader = True
        End Select
        'Assign string of each button to add data to pageloaded function
        Dim strParameters As String
        Dim strParametersH As String
        Dim strScript As String

        ' Example for "timer": 'TimeExpense/WbfrmTimer.aspx','ts_time','Timer','btntime'. The
        ' values are joined without escaping, so a label containing a quote changes the script
        ' text.
        strParameters = "'" & strPage & "',"
        strParameters = strParameters & "'" & strTabStrip & "',"
        strParameters = strParameters & "'" & strHPage & "',"
        strParameters = strParameters & "'" & strHBtn & "'"

        'Fill Parameters with current tab info
        strParametersH = "null,"
        strParametersH = strParametersH & "'" & strTabStrip & "',"
        strParametersH = strParametersH & "'" & strHPage & "',"
        strParametersH = strParametersH & "'" & strHTabStrip & "'"

        'Build javascript
        If blnHeader Then
            ' pageLoad is used for the header pages. All other names go through pageLoadfromTabs
            ' with the same argument list.
            strScript = "<script language='Javascript'>" & "pageLoad(" & strParameters & ");" & "</script>"
        Else
            strScript = "<script language='Javascript'>" & "pageLoadfromTabs(" & strParameters & ");" & "</script>"
        End If
        Return strScript

    End Function

    ''' <summary>
    ''' Writes a javascript: href on each menu tab and top-level button. Tabs call pageLoadfromTabs
    ''' with their own ID as the last argument. The list and management buttons call pageLoad.
    ''' Titles come from session custom labels, so renamed entities show their custom names.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        '    'Simple Time Card
        tab_simpletc.Attributes.Add("href", "javascript:pageLoadfromTabs('TimeExpense/SimpleTE.aspx','ts_time','Simple " & Session("TECustomLabel") & "','tab_simpletc')")

        '    'Time Expense
        tab_simpleel.Attributes.Add("href", "javascript:pageLoadfromTabs('TimeExpense/SimpleEL.aspx','ts_time','Simple " & Session("ELCustomLabel") & "','tab_simpleel')")
        tab_sheetview.Attributes.Add("href", "javascript:pageLoadfromTabs('TimeExpense/TC1_AJAX.aspx','ts_time','" & Session("TECustomLabel") & "','tab_sheetview')")
        tab_expenselog.Attributes.Add("href", "javascript:pageLoadfromTabs('TimeExpense/EL1.aspx','ts_time','" & Session("ELCustomLabel") & "','tab_expenselog')")

        ''List
        btnlist.Attributes.Add("href", "javascript:pageLoad('Employee/Employee.aspx','ts_list','" & Session("gs_Employee_CusLabels_0") & "','btnlist')")
        ' A missing label concatenates as an empty string, which gives an empty title argument.
        tab_employee.Attributes.Add("href", "javascript:pageLoadfromTabs('Employee/Employee.aspx','ts_list','" & Session("gs_Employee_CusLabels_0") & "','tab_employee')")
        tab_client.Attributes.Add("href", "javascript:pageLoadfromTabs('Client/Client.aspx','ts_list','" & Session("Client_CustomLabel") & "','tab_client')")
        tab_vendor.Attributes.Add("href", "javascript:pageLoadfromTabs('Vendor/Vendor.aspx','ts_list','" & Session("VNDRCustonLabel") & "','tab_vendor')")
        tab_clientcontact.Attributes.Add("href", "javascript:pageLoadfromTabs('Client/ClientContact.aspx','ts_list','" & Session("ClientCon_CustomLabel") & "','tab_clientcontact')")
        tab_project.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/Project.aspx','ts_list','" & Session("gs_Project_CusLabels_0") & "','tab_project')")
        tab_activity.Attributes.Add("href", "javascript:pageLoadfromTabs('Activity/ActivityCodes.aspx','ts_list','" & Session("Activity_CustomLabel") & "','tab_activity')")
        tab_expense.Attributes.Add("href", "javascript:pageLoadfromTabs('ExpenseCode/ExpenseCode.aspx','ts_list','" & Session("EC_CustomLabel") & "','tab_expense')")


        'Management
        btnmanagement.Attributes.Add("href", "javascript:pageLoad('Budget/Budget.aspx','ts_management','" & Session("Budget_CustomLabel") & "','btnmanagement')")
        ' Uses the same target page as btnmanagement, but highlights tab_budget instead of the
        ' button.
        tab_budget.Attributes.Add("href", "javascript:pageLoadfromTabs('Budget/Budget.aspx','ts_management','" & Session("Budget_CustomLabel") & "','tab_budget')")
        tab_estimate.Attributes.Add("href", "javascript:pageLoadfromTabs('Estimate/Estimate.aspx','ts_management','" & Session("Estimate_CustomLabel") & "','tab_estimate')")
        ' Project and employee control share ProjectControl.aspx. The pSViewBY query value selects
        ' the view: pPC or pEC.
        tab_projectcontrol.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectControl.aspx?pSViewBY=pPC','ts_management','" & Session("gs_Project_CusLabels_0") & " Control','tab_projectcontrol')")
        tab_employeecontrol.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectControl.aspx?pSViewBY=pEC','ts_management','" & Session("gs_Employee_CusLabels_0") & " Control','tab_employeecontrol')")
        tab_projectjournal.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectJournal.aspx','ts_management','" & Session("gs_Project_CusLabels_0") & " Notes','tab_projectjournal')")

        'Accouting
        tab_vendorbill.Attributes.Add("href", "javascript:pageLoadfromTabs('VendorBills/frmVendorBills.aspx','ts_accounting','" & Session("VNDRCustonLabel") & " Bills','tab_vendorbill')")
        tab_purchaseorder.Attributes.Add("href", "javascript:pageLoadfromTabs('PurchaseOrder/PurchaseOrder.aspx','ts_accounting','" & Session("PurchaseOrder_CustomLabel") & "','tab_purchaseorder')")
        tab_receiveitem.Attributes.Add("href", "javascript:pageLoadfromTabs('PurchaseOrder/RecieveItemsCreateVendorBill.aspx','ts_accounting','Receive Items','tab_receiveitem')")
        tab_receiveitemandcreatebill.Attributes.Add("href", "javascript:pageLoadfromTabs('PurchaseOrder/RecieveItemsCreateVendorBill.aspx?CreateBill=True','ts_accounting','Receive Items and Create Bill','tab_receiveitemandcreatebill')")
        ' This tab belongs to the list tab strip ts_list, not ts_accounting.
        tab_projectcenter.Attributes.Add("href", "javascript:pageLoadfromTabs('ProjectCenter/frmProjectCenterListView.aspx','ts_list','" & Session("gs_Project_CusLabels_0") & " Center','tab_projectcenter')")

        'Settings
        tab_company.Attributes.Add("href", "javascript:pageLoadfromTabs('Company/frmComp.aspx','ts_setting','" & Session("CompanyCustomLabel") & "','tab_company')")

    End Sub
    ''' <summary>
    ''' The default "nothing" marks a call made with no argument. Such a call reads pageName from
    ''' the request.
    ''' </summary>
    Private Sub fp_GetPageName(Optional ByVal pFlagedPageName As String = "nothing")
        Dim strPageName As String = ""

        'Function called with no parameters,Use Request.
        'Function called with "" parameters convert to Home
        If pFlagedPageName = "nothing" Then
            ' Request() returns Nothing when pageName is absent.
            strPageName = Request("pageName")
        Else
            ' An explicit empty string maps to "Home". Any other argument is used as given.
            strPageName = IIf(pFlagedPageName = "", "Home", pFlagedPageName)
        End If
    End Sub
    ''' <summary>
    ''' Logs the user off, runs the pending time/expense reset, and closes and disposes both global
    ''' connections. It writes event log entries and then clears and abandons the session. Host
    ''' sessions end there. Other sessions are redirected to the login page.
    ''' </summary>
    Private Sub fp_LogoutWebi()
        ' With On Error Resume Next, a failing statement is skipped and execution carries on, so a
        ' logging or close error does not stop the session from being cleared.
        On Error Resume Next

        'Global LOG IT
        gf_UserLog(CStr(Session("gs_UserID")), "LOGOFF")

        ' The global OleDb connection is kept in session. It may be Nothing if the session has
        ' already been cleared.
        Dim cnConnection As OleDbConnection = Session("cnGlobal")
        Dim strSQLQuery As String = ""

        'BRINOMEX-1849 - ResetTEEL is set to true , after I/Os are deleted and I/O approvals are set to rejected , reset timesheets and el atached and set to zero.
        If Session("ResetTEEL") = True Then
            ' The flag is cleared right after the reset so the reset does not run again on a later
            ' logout in the same session.
            gp_ResetTEEL(False)
            Session("ResetTEEL") = False
        End If

        ' Closes the connection at this point only when an earlier statement has set Err.Number.
        ' The unconditional close comes further down.
        If Not cnConnection Is Nothing Then
            If cnConnection.State = ConnectionState.Open Then
                If Err.Number <> 0 Then cnConnection.Close()
            End If
        End If

        ' Session values are read for this log entry, so it must run before Session.Clear.
        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Login", "Logged Out", Trim(Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString & ")")

        ' Close is followed by Dispose, and the session entry is then set to Nothing so later code
        ' cannot reuse a closed connection.
        If Not CType(Session("cnGlobal"), OleDbConnection) Is Nothing Then
            CType(Session("cnGlobal"), OleDbConnection).Close()
            CType(Session("cnGlobal"), OleDbConnection).Dispose()
        End If
        Session("cnGlobal") = Nothing

        ' The native SQL connection exists only for the "SQL" provider, compared without regard to
        ' case.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            CType(Session("cnGlobalSQLNative"), SqlClient.SqlConnection).Close()
            CType(Session("cnGlobalSQLNative"), SqlClient.SqlConnection).Dispose()
            ' ClearAllPools empties every SqlClient connection pool in the process, not only the
            ' pool this session's connection came from.
            SqlClient.SqlConnection.ClearAllPools()
            Session("cnGlobalSQLNative") = Nothing
        End If

        ' Turned off before the session ends, matching what Page_Load does before its redirects.
        Me.MaintainScrollPositionOnPostBack = False


        '## Standard, just go back
        If HttpContext.Current.Session("Mode").ToString.ToUpper = "HOST" Then
            'LogIt
            Dim lsLogString As String = "HOSTMODE - fp_LogoutWebi Method Called - User ID : " & Session("gs_UserID") & " Logged in from IP Address : " & Session("gs_ClientIPAddress") & "."
            ' CreateEventSource registers the source under the Application log the first time it
            ' is missing, then entries are written under that source.
            If Not EventLog.SourceExists(".NET Runtime") Then EventLog.CreateEventSource(".NET Runtime", "Application")
            Dim sysEventLog As New EventLog
            sysEventLog.Source = ".NET Runtime"
            sysEventLog.WriteEntry("Web Suite 2015" & vbCrLf & vbCrLf & lsLogString, EventLogEntryType.Information)

            ' In host mode the session is cleared and abandoned without a redirect. The caller's
            ' response continues as it was.
            Session.Clear()
            Session.Abandon()
            Exit Sub
        End If
        'LogIt 
        Dim lsLogString2 As String = "NORMALMODE - fp_LogoutWebi Method Called - User ID : " & Session("gs_UserID") & " Logged in from IP Address : " & Session("gs_ClientIPAddress") & "."
        ' The normal-mode entry uses the same source and log, with a "NORMALMODE" prefix in the
        ' text.
        If Not EventLog.SourceExists(".NET Runtime") Then EventLog.CreateEventSource(".NET Runtime", "Application")
        Dim sysEventLog2 As New EventLog
        sysEventLog2.Source = ".NET Runtime"
        sysEventLog2.WriteEntry("Web Suite 2015" & vbCrLf & vbCrLf & lsLogString2, EventLogEntryType.Information)


        ' Version and company name are copied before Session.Clear, because they are needed for
        ' the redirect URL afterward.
        Dim lsVersion As String = CStr(Session("ls_Version"))
        Dim lsCoName As String = CStr(Session("gs_CoName"))

        ' Clear removes the values at once. Abandon ends the session when the request completes.
        Session.Clear()
        Session.Abandon()
        ' Default.aspx receives Logoff=Normal together with the saved version and company name.
        ' The redirect ends the response.
        Response.Redirect("Default.aspx?Logoff=Normal&Version=" & lsVersion & "&CoName=" & lsCoName, True)
    End Sub

    ''' <summary>
    ''' Sends the user to the license page and records where to come back to.
    ''' </summary>
    Protected Sub lnkLicense_Click(sender As Object, e As EventArgs) Handles lnkLicense.Click
        ' The path is relative to the Company folder, so "../wbFrmMain.aspx" leads back to this
        ' page from Company/frmlicense.aspx.
        Session("ReturnURL") = "../wbFrmMain.aspx"
        Response.Redirect("Company/frmlicense.aspx", True)
    End Sub

    ''' <summary>
    ''' For each menu group, a tab whose MainSecurity flag is False gets an alert href instead of
    ''' its page link. If no tab in the group is allowed, the group's top button gets an alert too.
    ''' Under late binding a missing flag compares equal to False, so it counts as denied.
    ''' </summary>
    Private Sub fp_SetDropDownToolbarSecutity()
        Dim bSecurityGranted As Boolean

        ' Only applies when security is on and the user is not SUPERVISOR. Otherwise every href
        ' set by fp_ControlAttributes is left unchanged.
        If HttpContext.Current.Session("gb_SecurityOn") = True And HttpContext.Current.Session("gs_UserID") & "".ToUpper <> "SUPERVISOR" Then


            'Time
            If HttpContext.Current.Session("MainSecurity_TC") = False Then
                ' Replacing HRef here overwrites the pageLoadfromTabs link that
                ' fp_ControlAttributes wrote earlier.
                tab_simpletc.HRef = "javascript:showSecurityAlert('Simple Time Card')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_EL") = False Then
                tab_simpleel.HRef = "javascript:showSecurityAlert('Simple Expense Log')"
            Else
                bSecurityGranted = True
            End If

            ' This repeats the time card check only to set the flag. No tab changes.
            If HttpContext.Current.Session("MainSecurity_TC") = False Then
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_TIMER") = False Then
                tab_timer.HRef = "javascript:showSecurityAlert('Timer')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_TC") = False Then
                tab_sheetview.HRef = "javascript:showSecurityAlert('Sheet View')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_EL") = False Then ' It is intended to check EL Security as EL is security locked in category expense log only.
                tab_expenselog.HRef = "javascript:showSecurityAlert('" & Session("ELCustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_Reviewer") = False Then
                tab_reviewer.HRef = "javascript:showSecurityAlert('Reviewer')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_PTO") = False Then
                tab_ptorequest.HRef = "javascript:showSecurityAlert('PTO Request')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_PTO") = False Then
                tab_ptoreview.HRef = "javascript:showSecurityAlert('PTO Review')"
            Else
                bSecurityGranted = True
            End If


            ' The flag starts False. Any one allowed tab in the time group keeps btntime usable.
            If bSecurityGranted Then
            Else
                ' Reached only when all time, expense, timer, reviewer and PTO flags are False.
                btntime.HRef = "Javascript:showSecurityAlert('Time')"
            End If
            ' - - - - - - - - - -

            'LIST
            bSecurityGranted = False

            ' The flag is reset before each group, so permissions from one group never unlock
            ' another group's button.
            If HttpContext.Current.Session("MainSecurity_EMPLOYEE") = False Then
                tab_employee.HRef = "javascript:showSecurityAlert('" & Session("gs_Employee_CusLabels_0") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_Vendor") = False Then
                tab_vendor.HRef = "javascript:showSecurityAlert('" & Session("VNDRCustonLabel") & "')"
            Else
                bSecurityGranted = True
            End If


            If HttpContext.Current.Session("MainSecurity_AC") = False Then
                tab_activity.HRef = "javascript:showSecurityAlert('" & Session("Activity_CustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_EC") = False Then
                tab_expense.HRef = "javascript:showSecurityAlert('" & Session("EC_CustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_CLIENT") = False Then
                tab_client.HRef = "javascript:showSecurityAlert('" & Session("Client_CustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_CLIENT") = False Then
                tab_clientcontact.HRef = "javascript:showSecurityAlert('" & Session("Client_CustomLabel") & " Contact')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_PROJECT") = False Then
                tab_project.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & "')"
            Else
                bSecurityGranted = True
            End If
            If HttpContext.Current.Session("MainSecurity_Terms") = False Then
                tab_term.HRef = "javascript:showSecurityAlert('Terms')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_Message") = False Then
                tab_message.HRef = "javascript:showSecurityAlert('Message')"
            Else
                bSecurityGranted = True
            End If

            ' Message and terms permissions also count here. One of them alone keeps the Lists
            ' button enabled.
            If bSecurityGranted Then
            Else
                btnlist.HRef = "Javascript:showSecurityAlert('Lists')"
            End If
            ' - - - - - - - - - -

            ' BILLING
            bSecurityGranted = False
            If HttpContext.Current.Session("MainSecurity_BR") = False Then
                tab_billingreview.HRef = "javascript:showSecurityAlert('Billing Review')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_IR") = False Then
                tab_invoicereview.HRef = "javascript:showSecurityAlert('Invoice Review')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_MI") = False Then
                tab_manualinvoice.HRef = "javascript:showSecurityAlert('Manual Review')"
            Else
                bSecurityGranted = True
            End If


            If HttpContext.Current.Session("MainSecurity_BillingSchedule") = False Then
                tab_billingschedule.HRef = "javascript:showSecurityAlert('Billing Schedule')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_PAYMENT") = False Then
                tab_payment.HRef = "javascript:showSecurityAlert('Payment')"
            Else
                bSecurityGranted = True
            End If

            If bSecurityGranted Then
            Else
                btnbilling.HRef = "Javascript:showSecurityAlert('Billing')"
            End If
            ' - - - - - - - - - -

            ' Management
            bSecurityGranted = False
            If HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = False Then
                tab_projectcontrol.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & " Control" & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = False Then
                tab_projectjournal.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & " Notes" & "')"
            Else
                bSecurityGranted = True
            End If

            ' Project permission is checked again here, so it also counts toward enabling the
            ' Management button.
            If HttpContext.Current.Session("MainSecurity_PROJECT") = False Then
                tab_project.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_SFS") = False Then
                tab_sfs.HRef = "javascript:showSecurityAlert('Service Fee')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_EFS") = False Then
                tab_efs.HRef = "javascript:showSecurityAlert('Expense Fee')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_BUDGET") = False Then
                tab_budget.HRef = "javascript:showSecurityAlert('" & Session("Budget_CustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_ESTIMATE") = False Then
                tab_estimate.HRef = "javascript:showSecurityAlert('" & Session("Estimate_CustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            ' btnmanagement gets the alert only when none of the seven management flags is set.
            If bSecurityGranted Then
            Else
                btnmanagement.HRef = "Javascript:showSecurityAlert('Management')"
            End If
            ' - - - - - - - - - -

            ' Accounting
            bSecurityGranted = False

            If HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = False Then
                tab_chartofaccount.HRef = "javascript:showSecurityAlert('Chart of Accounts')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_PurchaseOrder") = False Then
                tab_purchaseorder.HRef = "javascript:showSecurityAlert('" & Session("PurchaseOrder_CustomLabel") & "')"
            Else
                bSecurityGranted = True
            End If

            ' A single ReceiveItems flag controls both the receive tab and the
            ' receive-and-create-bill tab.
            If HttpContext.Current.Session("MainSecurity_ReceiveItems") = False Then
                tab_receiveitem.HRef = "javascript:showSecurityAlert('Receive Items')"
                tab_receiveitemandcreatebill.HRef = "javascript:showSecurityAlert('Receive Items')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_VendorBill") = False Then
                tab_vendorbill.HRef = "javascript:showSecurityAlert('" & Session("VNDRCustonLabel") & " Bills" & "')"
            Else
                bSecurityGranted = True
            End If


            If bSecurityGranted Then
            Else
                btnaccounting.HRef = "Javascript:showSecurityAlert('Accounting')"
            End If
            ' - - - - - - - - - -

            'REPORTS
            bSecurityGranted = False

            ' Reports depend on one flag, so without it both the tab and the Reports button show
            ' the alert.
            If HttpContext.Current.Session("MainSecurity_MOREREPORTS") = False Then
                tab_rptaging.HRef = "javascript:showSecurityAlert('Reports')"
            Else
                bSecurityGranted = True
            End If

            If bSecurityGranted Then
            Else
                btnreport.HRef = "Javascript:showSecurityAlert('Reports')"
            End If
            ' - - - - - - - - - -


            'Settings
            bSecurityGranted = False

            If HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = False Then
                tab_globalsetting.HRef = "javascript:showSecurityAlert('Global Settings')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = False Then
                tab_userpreference.HRef = "javascript:showSecurityAlert('User Preferences')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_SECURITY") = False Then
                tab_security.HRef = "javascript:showSecurityAlert('Security')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_CL") = False Then
                tab_customlabel.HRef = "javascript:showSecurityAlert('Custom Labels')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_COMPANY") = False Then
                tab_company.HRef = "javascript:showSecurityAlert('Company')"
            Else
                bSecurityGranted = True
            End If

            If HttpContext.Current.Session("MainSecurity_LOGVIEWER") = False Then
                tab_logviewer.HRef = "javascript:showSecurityAlert('Log Viewer')"
            Else
                bSecurityGranted = True
            End If

            ' Manage Web Users is limited to the SUPERVISOR user ID, compared case-sensitively. It
            ' does not count toward enabling the Settings button.
            If Session("gs_UserID") <> "SUPERVISOR" Then
                tab_managewebuser.HRef = "javascript:showSecurityAlert('Manage Web Users')"
            End If

            If bSecurityGranted Then
            Else
                btnsetting.HRef = "Javascript:showSecurityAlert('Settings')"
            End If
            ' - - - - - - - - - -

            'FIND
            bSecurityGranted = False

            ' Find has a single tab and no group button to change.
            If HttpContext.Current.Session("MainSecurity_Find") = False Then
                tab_find.HRef = "javascript:showSecurityAlert('Find')"
            Else
                bSecurityGranted = True
            End If
            ' - - - - - - - - - -

        End If
    End Sub
    ''' <summary>
    ''' Resolves the report file under the application's Reports folder and hands it to
    ''' gp_PrintReportNET in "PV" mode with parameter prompting on. An empty filter is passed as "".
    ''' </summary>
    Public Sub fp_OpenReport(ByVal ReportName As String, Optional ByVal pFilterString As String = "")
        Dim ReportPath As String = ""
        Dim lbParameterPrompt As Boolean = True

        Dim lsFilterString As String = ""
        Dim objShowReportViewForm As String
        Dim phLinkedReportKeys() As String
        Dim plSortFieldIDs() As String
        'Load Report Filepath
        If pFilterString <> "" Then lsFilterString = pFilterString
        ' Server.MapPath turns the virtual path into a physical file path. Example: "Aging.rpt"
        ' becomes the Reports\Aging.rpt file under the application root.
        ReportPath = Server.MapPath("Reports\" & ReportName)

        Dim lsReportName As String = ""
        lsReportName = gf_CleanReportFilePathName(ReportName)

        ' Each array is given a single element (index 0), so the callee receives non-empty arrays
        ' rather than Nothing.
        ReDim phLinkedReportKeys(0)
        ReDim plSortFieldIDs(0)
        objShowReportViewForm = "ReportCenter/Report_View.aspx"
        ' Zero and the empty or False arguments pass defaults for the remaining printing options.
        Call gp_PrintReportNET("PV", ReportPath, lsFilterString, 0, phLinkedReportKeys, plSortFieldIDs, "", lbParameterPrompt, "", False, Nothing, "", False, False, "", Nothing, "", "")

    End Sub


    ''' <summary>
    ''' Saves the remembered page first and then logs out. This order is needed because
    ''' fp_LogoutWebi closes cnGlobal and clears the session the save depends on.
    ''' </summary>
    Protected Sub lnkLogOut_Click(sender As Object, e As EventArgs) Handles lnkLogOut.Click
        ' The setting check and the write both need this session connection to still be open.
        Dim cnConnection As OleDbConnection = Session("cnGlobal")
        'Save last page before logout if applicable for that user - 3319
        If CBool(gf_GetSettings(cnConnection, Session("gs_UserID").ToString.ToUpper + "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "")) Then
            ' Hidden1 holds the client's last-page script. Page_Load reads it back under the same
            ' key on the next load with no pageLink or pageName and runs it.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper + "_MY_LAST_VISITED_PAGE", Hidden1.Value, False, "")
        End If
        ' After this call the session is cleared or abandoned, so no session values can be read
        ' once it returns.
        fp_LogoutWebi()
    End Sub

    ''' <summary>
    ''' Sets Session("QBIntegration") from field 32 of the user's security settings. It then builds
    ''' hdnFinalQBUrlParams from hdnConnectionString, which Page_Load must fill first.
    ''' </summary>
    Private Sub fp_AccumulateAllQBURLParams()
        ' * * * * * * * * * * * * * * * * * *
        ' * Get Security Setting for current user
        ' * * * * * * * * * * * * * * * * * *
        Dim lsSecuritySettings As String
        Dim larSecuritySettingLine() As String
        Dim ldRangeID As Double
        ' Passing 0 asks for the full settings string for the current user, which is then split on
        ' "|".
        lsSecuritySettings = gf_GetSecuritySettings(0, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True, False)

        ' The split must give at least 33 fields, or the index below throws an
        ' IndexOutOfRangeException. A non-numeric field 32 fails the conversion to Double.
        larSecuritySettingLine = lsSecuritySettings.Split(CChar("|"))
        'Index 32 is for the QB Integration
        ldRangeID = larSecuritySettingLine(32)

        ' Any non-zero value in field 32 turns QB integration on. Only exactly zero turns it off.
        If ldRangeID = 0 Then
            Session("QBIntegration") = False
        Else
            Session("QBIntegration") = True
        End If
        ' Fields are separated by Chr(254). The first field is the already encrypted and encoded
        ' connection string.
        hdnFinalQBUrlParams.Value = hdnConnectionString.Value & Chr(254)
        hdnFinalQBUrlParams.Value &= HttpUtility.UrlEncode(DoEncryptSafeMode(CStr(Session("DBID")))) & Chr(254)
        ' The culture name, for example "en-US", is added as is. The user ID after it is
        ' URL-encoded.
        Dim culture As String = System.Globalization.CultureInfo.CurrentCulture.ToString()
        hdnFinalQBUrlParams.Value += culture + Chr(254) + HttpUtility.UrlEncode(Session("gs_UserID"))
        ' The last of the five fields is gf_GetSecuritySettings called with 32 for the same user,
        ' giving the QB-related security value.
        hdnFinalQBUrlParams.Value &= Chr(254) & gf_GetSecuritySettings(32, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True, False)

    End Sub


    ''' <summary>
    ''' Public wrapper around DoEncryptSafeMode, so callers outside this class can get the same
    ''' encryption used for the QB URL parameters.
    ''' </summary>
    Public Function CallEncryptFromPage(strConnString As String) As String
        Return DoEncryptSafeMode(strConnString)
    End Function

End Class
