Imports System.Configuration
Imports System.Data.SqlClient
Partial Public Class GlobalSettings
    Inherits BasePage

    ''' <summary>
    ''' Fills the four time-type dropdowns (vacation, sick, holiday, comp) from one query of active
    ''' Activity rows. Each list uses ActivityID as the value and "ID |. description" as the text.
    ''' Any failure is shown through Alert instead of being thrown.
    ''' </summary>
    Sub fp_populateActivity()

        Dim lsSQL, lsActive, lsActivity As String
        Dim dtActivity As DataTable

        Try

            ' The SQL text depends on the provider stored in the session. The SQL branch joins
            ' strings with + and wraps the description in coalesce. The other branch uses & with
            ' doubled quotes inside the VB literal. Either way, ActivityID "VAC" with description
            ' "Vacation" shows as "VAC |. Vacation".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  as ID"
            Else
                lsSQL = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription  as ID"
            End If
            ' Only rows with IsInActive = 0 are listed, ordered by ActivityID, so all four
            ' dropdowns show the same items in the same order.
            lsSQL = lsSQL & " FROM Activity WHERE IsInActive = 0 ORDER BY ActivityID; "


            ' Session keys are not case-sensitive in ASP.NET, so "CnGlobal" here reads the same
            ' connection as "cnGlobal" elsewhere in the class.
            dtActivity = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL, 1, 100, CType(Session("MaximumRecords"), Integer), True)
            ' The same DataTable is bound to all four lists, so the query runs once per call.
            ddVacationTime.DataValueField = "ActivityID"
            ddVacationTime.DataTextField = "ID"
            ddVacationTime.DataSource = dtActivity
            ddVacationTime.DataBind()

            ddSickTime.DataValueField = "ActivityID"
            ddSickTime.DataTextField = "ID"
            ddSickTime.DataSource = dtActivity
            ddSickTime.DataBind()

            ddHolidayTime.DataValueField = "ActivityID"
            ddHolidayTime.DataTextField = "ID"
            ddHolidayTime.DataSource = dtActivity
            ddHolidayTime.DataBind()

            ddCompTime.DataValueField = "ActivityID"
            ddCompTime.DataTextField = "ID"
            ddCompTime.DataSource = dtActivity
            ddCompTime.DataBind()


        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        Finally


        End Try

    End Sub
    ''' <summary>
    ''' Sets AutoApproveTE on every PROJECT row from the checkbox, using -1 for on and 0 for off.
    ''' </summary>
    Protected Sub cmdApplyAutoApproveTE_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyAutoApproveTE.Click
        Dim ytz As Int16
        Dim lsSQL As String

        If chkTEAuto.Checked = True Then
            ytz = -1
        Else
            ytz = 0
        End If

        ' The update runs only when the current time, converted to UTC, is later than the closing
        ' date held in the session. Otherwise the client gets a message and nothing is written.
        If TimeZone.CurrentTimeZone.ToUniversalTime(Now()) > Session("gs_ClosingDate") Then
            lsSQL = "UPDATE PROJECT SET AutoApproveTE = " & ytz & ";"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)

            ' When the hidden TE tab flag is "1", every TimeEntry row whose TEPosted is NULL or 0
            ' is also marked posted (-1). Here the flag is left as it is, so each later click does
            ' the same.
            If HiddenTETab.Value = "1" Then
                lsSQL = "UPDATE TimeEntry SET TEPosted = -1 WHERE (TEPosted IS NULL) OR (TEPosted = 0);"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
            End If
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entries with date prior to the closing date cannot be updated.'); </script>")
        End If

    End Sub
    ''' <summary>
    ''' Expense-log counterpart of the handler above: it sets AutoApproveEL on every PROJECT row and
    ''' applies the same closing-date gate.
    ''' </summary>
    Protected Sub cmdApplyAutoApproveEL_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyAutoApproveEL.Click
        Dim ytz As Int16
        Dim lsSQL As String
        If chkAppExpLog.Checked = True Then
            ytz = -1
        Else
            ytz = 0
        End If
        If TimeZone.CurrentTimeZone.ToUniversalTime(Now()) > Session("gs_ClosingDate") Then
            lsSQL = "UPDATE PROJECT SET AutoApproveEL = " & ytz & ";"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)

            ' This block also keys off HiddenTETab. When it is "1", all unposted or NULL
            ' ExpenseLog rows become posted.
            If HiddenTETab.Value = "1" Then
                lsSQL = "UPDATE ExpenseLog SET ELPosted = -1 WHERE (ELPosted IS NULL) OR(ELPosted = 0);"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
            End If
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entries with date prior to the closing date cannot be updated.'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Registers a client script that calls LogoutNavigator(false), so navigation away happens in
    ''' the browser and not on the server.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub
    

    Private Sub fp_CustomLabel()


    End Sub

    ''' <summary>
    ''' Shared helper that returns the upper-cased text; a Nothing argument raises
    ''' NullReferenceException.
    ''' </summary>
    Shared Function ConvertToUpperCase(str As String) As String

        Return str.ToUpper()
    End Function
    ''' <summary>
    ''' Builds an SmtpClient from stored settings and sends one plain-text message. It returns a
    ''' status or error string for display and does not throw. Every path, including the early Exit
    ''' Try branches, reaches the Dispose calls at the end.
    ''' </summary>
    Friend Function fp_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pBCCAddress As String, ByVal pFromAddress As String, ByVal pSubject As String, ByVal pMessage As String, ByVal conn As OleDbConnection) As String
        Dim strReturnValue As String
        Dim smtp As New System.Net.Mail.SmtpClient
        Dim msg As New System.Net.Mail.MailMessage

        Dim lssmtpServer As String = ""
        Dim lssmtpServerIP As String = ""
        Dim lssmtpServerPort As String = ""
        Dim lsUserLogin As String = Session("gs_UserID")
        Dim lsMessage As String = ""

        Try
            ' An empty To address ends the method at once with a prompt. Exit Try still falls
            ' through to disposal and the return.
            If pToAddress = "" Then
                strReturnValue = "Please specify Outgoing Email Address."
                Exit Try
            End If

            ' The outgoing server is read with the passed connection and the upper-cased session
            ' user ID. A blank result only records a message for later failure text, and the send
            ' is still attempted.
            lssmtpServer = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(lsUserLogin))
            If lssmtpServer.Trim = "" Then
                lsMessage = "Please specify SMTP Server Address."
            Else
                smtp.Host = lssmtpServer
            End If


            smtp.UseDefaultCredentials = False

            ' lssmtpServer is reused as a scratch variable for each setting read from here on, so
            ' its value always reflects the last setting fetched.
            lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSEAUTHENTICATION", "", False, "")
            ' A blank or "0" SMTPUSEAUTHENTICATION is turned into "True", so the block below runs
            ' in those cases too. Only a value that converts to False skips it.
            If lssmtpServer.Trim = "" Or lssmtpServer.Trim = "0" Then
                lssmtpServer = CStr(True)
            End If


            ' CBool accepts "True"/"False" and numeric strings, for example "1" gives True. Any
            ' other text throws InvalidCastException, which the outer Catch returns as the result
            ' string.
            If (lssmtpServer <> "" AndAlso CBool(lssmtpServer)) Then
                ' The server setting is read again, so a non-blank value here replaces the host
                ' set earlier.
                lssmtpServer = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(lsUserLogin))

                If lssmtpServer <> "" Then
                    smtp.Host = lssmtpServer
                    lssmtpServerIP = lssmtpServer
                End If

                lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPORTNO", "", False, "")
                If lssmtpServer <> "" Then
                    ' CInt throws on a non-numeric port, and the outer Catch turns that into the
                    ' returned message. A blank port leaves the client's default and records a
                    ' message instead.
                    smtp.Port = CInt(lssmtpServer)
                    lssmtpServerPort = lssmtpServer
                Else

                    lsMessage = "Please specify SMTP Server Port Number."
                End If


                lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPDELIVERYMETHOD", "", False, "")

                If lssmtpServer <> "" Then

                    ' Delivery method codes: "1" sends over the network, "2" writes to the folder
                    ' in SMTPPICKUPDIRNAME, and "3" or any other non-blank value uses the IIS
                    ' pickup folder. A blank setting keeps SmtpClient's default.
                    Select Case UCase(lssmtpServer)

                        Case "1"
                            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

                        Case "2"
                            ' The pickup folder is assigned before the delivery method is switched
                            ' to it; Send writes files there rather than contacting the host.
                            smtp.PickupDirectoryLocation = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")
                            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory

                        Case "3"
                            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis

                        Case Else
                            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                    End Select

                End If


                lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")

                If lssmtpServer <> "" Then

                    ' Used only by the authentication codes that read a login ID and password from
                    ' settings.
                    Dim objCred As New System.Net.NetworkCredential

                    Select Case UCase(lssmtpServer)

                        ' Code "1" sends with no default credentials and no explicit credentials.
                        Case "1"
                            smtp.UseDefaultCredentials = False


                        ' Code "3" turns on the process's default credentials and also reads the
                        ' stored login and decrypted password.
                        Case "3"
                            Dim strdomain As String = ""
                            Dim strUserName As String = ""

                            smtp.UseDefaultCredentials = True
                            lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")

                            If lssmtpServer <> "" Then
                                objCred.UserName = lssmtpServer
                            End If

                            lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", "", False, "")
                            If lssmtpServer <> "" Then
                                objCred.Password = DoDecrypt(lssmtpServer)
                            End If

                        ' Any other non-blank code attaches an explicit NetworkCredential built
                        ' from smtpLoginID and the decrypted smtpPassword. Blank settings leave
                        ' the matching credential field unset.
                        Case Else
                            smtp.UseDefaultCredentials = False
                            lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")

                            If lssmtpServer <> "" Then
                                objCred.UserName = lssmtpServer
                            End If

                            lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", "", False, "")
                            If lssmtpServer <> "" Then
                                objCred.Password = DoDecrypt(lssmtpServer)
                            End If

                            smtp.Credentials = objCred
                    End Select

                End If
            End If

            ' SSL is read whether or not the authentication block ran. A non-blank value goes
            ' through CBool, which throws on text it cannot convert.
            lssmtpServer = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSESSL", "", False, "")

            If lssmtpServer <> "" Then
                smtp.EnableSsl = CBool(lssmtpServer)
            End If

            ' MailAddressCollection.Add accepts a comma-separated list, so one string can hold
            ' several recipients. A malformed address throws into the outer Catch.
            msg.To.Add(pToAddress)


            If pCCAddress <> "" Then
                msg.CC.Add(pCCAddress)
            End If

            If pBCCAddress <> "" Then
                msg.Bcc.Add(pBCCAddress)
            End If

            ' A blank or malformed From address throws FormatException here, and the outer Catch
            ' returns its message.
            msg.From = New System.Net.Mail.MailAddress(pFromAddress)
            msg.Subject = pSubject
            msg.IsBodyHtml = False
            msg.Body = pMessage

            Try
                ' The timeout is in milliseconds, so a send may block for up to 100 seconds.
                smtp.Timeout = 100000

                Try
                    smtp.Send(msg)
                    ' Success replaces any message gathered earlier, such as a missing-port note,
                    ' with the OK text.
                    lsMessage = " Testing successful, Settings OK"
                Catch excSMTP As System.Net.Mail.SmtpException
                    ' These checks match the exact exception text. Only these two wordings get
                    ' specific advice, and any other SmtpException falls to the generic branch
                    ' with its message appended.
                    If excSMTP.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                        lsMessage = "Test Connection Failed <br>"
                        lsMessage = lsMessage & "Check the Credentials in SMTP Settings."
                    ElseIf excSMTP.Message = "The SMTP host was not specified." Then
                        lsMessage = "Test Connection Failed <br>"
                        lsMessage = lsMessage & "Please specify SMTP Server Address."
                    Else
                        ' The generic branch puts any earlier settings message (missing server or
                        ' port) in front of the exception text.
                        lsMessage = "Test Connection Failed <br>" & lsMessage
                        lsMessage = lsMessage & "<br>Change the settings and try again."
                        lsMessage = lsMessage & "\n\nError Message:\n" & excSMTP.Message
                    End If
                End Try

                strReturnValue = lsMessage
                Exit Try

            Catch ex As Exception

                ' Catches non-SMTP failures raised during Send, such as an invalid pickup folder,
                ' and builds the same style of failure text.
                strReturnValue = "Test Connection Failed <br>" & lsMessage & "\n\nError Message:\n" & ex.Message
                Exit Try

            End Try

        Catch ex As Exception

            ' Outer handler for failures while reading settings or building the message; it
            ' returns the raw exception text.
            strReturnValue = ex.Message
            Exit Try
        End Try

        msg.Dispose()
        smtp.Dispose()
        Return strReturnValue

    End Function

    ''' <summary>
    ''' Sends a test message using the stored settings and shows the result. The From address comes
    ''' from SMTP_EMAIL_FROM and the recipient is the smtpLoginID setting, so the test goes to the
    ''' SMTP login account itself.
    ''' </summary>
    Protected Sub cmdTestSMTP_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTestSMTP.Click
        Dim vResult, lsFrom, lsTo, lsText, lsSubject As String

        lsFrom = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", "", False, "")
        lsTo = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")
        ' Both settings must be non-blank before anything is sent, and the From check comes first.
        If lsFrom = "" Then
            Alert.Show("Please specify Email From Address.", "", False, "", Me.Page.Title)
        Else

            If lsTo = "" Then
                Alert.Show("Please specify User Name.", "", False, "", Me.Page.Title)
            Else
                lsText = ""
                lsText = "Test email send successfully!" + System.Environment.NewLine + System.Environment.NewLine
                lsText = lsText + ("This is an test e-mail sent automatically by " & Session("MyProductName") & _
                    " while testing the settings for your account." & System.Environment.NewLine & System.Environment.NewLine)
                ' The closing line of the body depends on whether the session Mode is "HOST".
                If Session("Mode") = "HOST" Then
                    lsText = lsText + "For more please visit http://www.productonline.example"
                Else
                    lsText = lsText + ("Check our Promise Package [http://www.vendorsite.example/Services.asp?pageId=Promise] to ensure you are up and running with " + Session("gs_MyProductName") + " as quickly as possible.")
                End If

                ' CC and BCC are passed empty, so fp_SendEmail skips them. The session connection
                ' is used for the per-user server lookup.
                vResult = fp_SendEmail(lsTo, "", "", lsFrom, Session("MyProductName") & " Test Message", lsText, CType(Session("cnGlobal"), OleDbConnection))

                ' Whatever fp_SendEmail returned, success text or failure detail, is shown in the
                ' alert panel.
                Alert.Show(vResult, "Alert Message", True, "MID", "Alert Panel")

            End If

        End If

    End Sub
    ''' <summary>
    ''' Sets AutoApproveTime on every Employee row from the checkbox, under the same
    ''' UTC-versus-closing-date gate as the project handlers.
    ''' </summary>
    Protected Sub cmdAutoApproveTEEmp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAutoApproveTEEmp.Click
        Dim ytz As Integer
        Dim lsSQL As String = ""

        If chkAutoApproveTEEmp.Checked = True Then
            ytz = -1
        Else
            ytz = 0
        End If

        If TimeZone.CurrentTimeZone.ToUniversalTime(Now()) > Session("gs_ClosingDate") Then
            lsSQL = "UPDATE Employee SET AutoApproveTime = " & ytz & ";"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)

            If HiddenTETab.Value = "1" Then
                lsSQL = "UPDATE TimeEntry SET TEPosted = -1 WHERE (TEPosted IS NULL) OR (TEPosted = 0);"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
                ' Resetting the flag to "0" means a second click in the same page state updates
                ' only the Employee setting and does not re-post time entries.
                HiddenTETab.Value = "0"
            End If

        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entries with date prior to the closing date cannot be updated.'); </script>")
        End If
    End Sub
    ''' <summary>
    ''' Expense counterpart: it sets AutoApproveExpense on every Employee row and, when the tab flag
    ''' is "1", posts all unposted expense logs once.
    ''' </summary>
    Protected Sub cmdAutoApproveELEmp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAutoApproveELEmp.Click
        Dim ytz As Integer
        Dim lsSQL As String = ""

        If chkAutoApproveELEmp.Checked = True Then
            ytz = -1
        Else
            ytz = 0
        End If

        If TimeZone.CurrentTimeZone.ToUniversalTime(Now()) > Session("gs_ClosingDate") Then

            lsSQL = "UPDATE Employee SET AutoApproveExpense = " & ytz & ";"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)

            If HiddenTETab.Value = "1" Then
                lsSQL = "UPDATE ExpenseLog SET ELPosted = -1 WHERE (ELPosted IS NULL) OR(ELPosted = 0);"

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
                HiddenTETab.Value = "0"
            End If

        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entries with date prior to the closing date cannot be updated.'); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Toggling the checkbox starts a password check before the change is accepted. The verify
    ''' panel is titled for the DCAA setting.
    ''' </summary>
    Protected Sub chkDCAACompliant_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDCAACompliant.CheckedChanged
        pnlChangeDCAASetting.GroupingText = "Change DCAA setting"
        fpChangePasswordDialog(True)
        fp_ChangePasswordLabels()

    End Sub

    ''' <summary>
    ''' Same flow for the closing-date password checkbox, except no label refresh follows.
    ''' </summary>
    Private Sub chkPwdClosingDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPwdClosingDate.CheckedChanged
        pnlChangeDCAASetting.GroupingText = "Provide Closing Date Setting"
        fpChangePasswordDialog(False)
    End Sub

    ''' <summary>
    ''' Chooses the DCAA or closing-date password and records the choice in ViewState, which the
    ''' later OK, Close and save handlers read. If no password is stored yet, it opens the
    ''' set-password panel. Otherwise it shows the verify panel and disables the rest of the page
    ''' until that panel is answered.
    ''' </summary>
    Public Sub fpChangePasswordDialog(Optional ByVal IsDCAA As Boolean = True)

        Dim lspassword As String = ""
        Dim pstrGlobalSetting As String = ""

        If IsDCAA = False Then
            pstrGlobalSetting = "GENERAL_CLOSINGPASSWORD"
            ViewState("IsClosingDatePassword") = True
        Else
            pstrGlobalSetting = "GENERAL_DCAAPASSWORD"
            ViewState("IsClosingDatePassword") = False
        End If
        lspassword = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), pstrGlobalSetting, "", False, "")

        ' This tests the stored value before decryption, so only a setting that is missing or
        ' blank counts as no password.
        If lspassword = "" Then


            If IsDCAA = False Then
                lnkSetClosingDatePassword_Click(Nothing, Nothing)
            Else
                ' Records the caller in ViewState before the DCAA password panel opens.
                ViewState("GS_CalledBy") = "chkDCAACompliant_CheckedChanged"

                lnkChangeDCAAPassword_Click(Nothing, Nothing)
            End If


        Else
            pnlChangeDCAASetting.Visible = True
            ' The verify panel is pinned at 120px from the top. Disabling the three surrounding
            ' panels makes it act as a modal dialog across postbacks.
            pnlChangeDCAASetting.Style.Add("top", "120px")

            pnlOptions.Enabled = False
            pnlSideNavigation.Enabled = False
            pnlTop.Enabled = False

        End If

    End Sub
    ''' <summary>
    ''' Checks the entered password against the decrypted setting picked by the ViewState flag,
    ''' where a missing flag means DCAA. The match is exact, so case counts. A match closes the
    ''' panel and keeps the checkbox change.
    ''' </summary>
    Protected Sub cmdDACCOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDACCOk.Click
        Dim lspassword As String = ""
        Dim pstrGlobalSetting As String = ""
        If Not ViewState("IsClosingDatePassword") Is Nothing AndAlso ViewState("IsClosingDatePassword") = True Then
            pstrGlobalSetting = "GENERAL_CLOSINGPASSWORD"
        Else
            pstrGlobalSetting = "GENERAL_DCAAPASSWORD"
        End If

        lspassword = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), pstrGlobalSetting, "", False, "")

        lspassword = DoDecrypt(lspassword)


        If txtDCAAPass.Text = lspassword Then
            pnlChangeDCAASetting.Visible = False
            pnlOptions.Enabled = True
            pnlSideNavigation.Enabled = True
            pnlTop.Enabled = True
        Else
            txtDCAAPass.Text = ""
            txtDCAAPass.Focus()
            ' On a mismatch the box is cleared and refocused. The panel stays open and the page
            ' stays disabled.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please enter a valid password') </script>")
        End If

    End Sub

    ''' <summary>
    ''' Link version of the OK button. The image handler ignores its arguments, so passing Nothing
    ''' is enough.
    ''' </summary>
    Protected Sub lnkDACCOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDACCOk.Click
        cmdDACCOk_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Cancels the password check. It re-enables the page and flips the affected checkbox back,
    ''' because the postback that opened the dialog already applied the user's toggle.
    ''' </summary>
    Protected Sub cmdDCAAClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDCAAClose.Click
        pnlChangeDCAASetting.Visible = False
        pnlOptions.Enabled = True
        pnlSideNavigation.Enabled = True
        pnlTop.Enabled = True

        If Not ViewState("IsClosingDatePassword") Is Nothing AndAlso ViewState("IsClosingDatePassword") = True Then
            chkPwdClosingDate.Checked = Not chkPwdClosingDate.Checked

        Else
            chkDCAACompliant.Checked = Not chkDCAACompliant.Checked

        End If


    End Sub

    Protected Sub lnkDCAAClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDCAAClose.Click
        cmdDCAAClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the change-password panel for the DCAA password.
    ''' </summary>
    Protected Sub lnkChangeDCAAPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkChangeDCAAPassword.Click
        pnlChangePassword.GroupingText = "Change DCAA password"
        fpChangePassword(True)
        fp_ChangePasswordLabels()
    End Sub
    ''' <summary>
    ''' Opens the change-password panel for the closing-date password. fpChangePasswordDialog also
    ''' calls it directly when no closing-date password exists yet.
    ''' </summary>
    Private Sub lnkSetClosingDatePassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSetClosingDatePassword.Click
        pnlChangePassword.GroupingText = "Change Closing Date password"
        fpChangePassword(False)
        fp_ChangePasswordLabels()
    End Sub

    ''' <summary>
    ''' Prepares the change-password panel and sets the same ViewState flag as the verify dialog, so
    ''' fpSaveChangePassWord writes the matching setting.
    ''' </summary>
    Private Sub fpChangePassword(Optional ByVal IsDCAA As Boolean = True)


        Dim lspassword As String = ""
        Dim pstrGlobalSetting As String = ""

        If IsDCAA = False Then
            pstrGlobalSetting = "GENERAL_CLOSINGPASSWORD"
            ViewState("IsClosingDatePassword") = True
        Else
            pstrGlobalSetting = "GENERAL_DCAAPASSWORD"
            ViewState("IsClosingDatePassword") = False
        End If

        lspassword = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), pstrGlobalSetting, "", False, "")
        lspassword = DoDecrypt(lspassword)

        ' When the decrypted stored password is empty, the current-password box is disabled, so
        ' setting a first password only needs the new and confirm fields.
        If lspassword = "" Then
            txtChangeCurrentPass.Enabled = False
        Else
            txtChangeCurrentPass.Enabled = True
        End If

        pnlChangePassword.Visible = True
        pnlChangePassword.Style.Add("top", "60px")

        pnlOptions.Enabled = False
        pnlSideNavigation.Enabled = False
        pnlTop.Enabled = False
        ' ddDecNo is hidden while this panel is open; both the close and save paths show it again.
        ddDecNo.Visible = False
    End Sub
    ''' <summary>
    ''' Cancels the change: it hides the panel and restores the disabled page parts, and nothing is
    ''' written.
    ''' </summary>
    Protected Sub lnkChangePassClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkChangePassClose.Click
        pnlChangePassword.Visible = False

        pnlOptions.Enabled = True
        pnlSideNavigation.Enabled = True
        pnlTop.Enabled = True
        ddDecNo.Visible = True

    End Sub
    Protected Sub lnkChangePassOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkChangePassOk.Click

        fpSaveChangePassWord()


    End Sub
    
    ''' <summary>
    ''' Validates and saves a new DCAA or closing-date password, chosen by the ViewState flag. The
    ''' checks run in order (current password, blank new password, confirmation), and each failure
    ''' exits with the panel still open.
    ''' </summary>
    Sub fpSaveChangePassWord()


        Dim lspassword As String = ""
        Dim pstrGlobalSetting As String = ""
        If Not ViewState("IsClosingDatePassword") Is Nothing AndAlso ViewState("IsClosingDatePassword") = True Then
            pstrGlobalSetting = "GENERAL_CLOSINGPASSWORD"
        Else
            pstrGlobalSetting = "GENERAL_DCAAPASSWORD"
        End If
        lspassword = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), pstrGlobalSetting, "", False, "")
        lspassword = DoDecrypt(lspassword)


        ' The current password is compared without regard to case. With no stored password, an
        ' empty box matches the empty decrypted value.
        If txtChangeCurrentPass.Text.ToUpper() <> lspassword.ToUpper() Then
            Alert.Show("You have entered an invalid 'current password'. Please try again", "", False, "", Me.Page.Title)
            txtChangeCurrentPass.Focus()
            Exit Sub
        End If

        ' A new password of only spaces is rejected because the check trims it first.
        If txtNewPass.Text.Trim() = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Password cannot be blank. Please enter a valid password.') </script>")
            txtNewPass.Focus()
            Exit Sub
        End If

        ' New and confirm values are also compared ignoring case, but the text is saved as typed.
        ' For example, "Abc" confirmed as "ABC" passes and "Abc" is stored.
        If txtNewPass.Text.ToUpper() <> txtConfirmPass.Text.ToUpper() Then
            Alert.Show("The 'New Password' and 'Confirm New Password' values are not matching.", "", False, "", Me.Page.Title)
            txtNewPass.Text = ""
            txtConfirmPass.Text = ""
            txtNewPass.Focus()
            Exit Sub
        End If

        ' The new password is encrypted before it is written to the same setting key it was read
        ' from. Then the panel closes and the page is re-enabled.
        lspassword = DoEncrypt(txtNewPass.Text)
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), pstrGlobalSetting, lspassword, False, "")

        pnlChangePassword.Visible = False

        pnlOptions.Enabled = True
        pnlSideNavigation.Enabled = True
        pnlTop.Enabled = True
        ddDecNo.Visible = True

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Password changed successfully.','MID') </script>")

    End Sub

End Class
