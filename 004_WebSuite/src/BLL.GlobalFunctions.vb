' Sends an HTML email through an SmtpClient built from the global settings that gf_GetSettings
' reads on the session's cnGlobal connection, and turns a number into text with a "." decimal
' separator. gf_SendEmail reads the server, port, delivery method, credentials and SSL settings in
' turn, then sends. It reports every outcome as a message string for the caller to display instead
' of throwing. Both functions expect an active HttpContext whose Session holds the connection and
' the user's separator.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Net
Imports System.Net.Mail

Imports System.Web
Imports System.Security
Imports System.Web.UI


Partial Public Module mdlGProc

    Function gf_SendEmail(ByVal pToAddress As String, _
                          ByVal pCCAddress As String, _
                          ByVal pBCCAddress As String, _
                          ByVal pFromAddress As String, _
                          ByVal pSubject As String, _
                          ByVal pMessage As String) As String

        Dim smtpEmail As New SmtpClient
        Dim MailMsg As New MailMessage
        Dim cnGlobal As OleDbConnection
        Dim sValue As String
        Dim sHost As String
        Dim sPort As String
        Dim cUserID As String
        Dim sFailedMsg As String
        cnGlobal = HttpContext.Current.Session("cnGlobal")
        sValue = ""
        sHost = ""
        sPort = ""
        cUserID = HttpContext.Current.Session("gs_UserID")
        sFailedMsg = ""

        Try

            ' Both checks run before any setting is read, so a missing sender or recipient returns
            ' at once without touching the database.
            If pToAddress = "" Or pFromAddress = "" Then
                gf_SendEmail = "Please specify email address"
                Exit Function
            End If


            'SMTP email server
            sValue = gf_GetSettings(cnGlobal, "SMTPOUTGOINGMAILSERVER", "", False, "")
            ' A blank server address does not stop the send; Send then fails with "The SMTP host
            ' was not specified.", and the handler below maps that text to this same message.
            If sValue.Trim <> "" Then
                smtpEmail.Host = sValue
            Else
                sFailedMsg = "Please specify SMTP Server Address."
            End If

            ' Default credentials are turned off first so that only the SMTPAUTHTYPE branch below
            ' can change them.
            smtpEmail.UseDefaultCredentials = False


            sValue = gf_GetSettings(cnGlobal, "SMTPUSEAUTHENTICATION", "", False, "")
            If sValue.Trim = "" Or sValue.Trim = "0" Then sValue = True

            If sValue <> "" Then
                If CBool(sValue) Then
                    'SMTP Server Port Number
                    sValue = gf_GetSettings(cnGlobal, "SMTPPORTNO", "", False, "")
                    If sValue <> "" Then
                        ' CInt throws on a port that is not a number; the outer Catch handles that
                        ' and returns whatever sFailedMsg holds.
                        smtpEmail.Port = CInt(sValue)
                        sPort = sValue
                    Else
                        sFailedMsg = "Please specify SMTP Server Port Number."
                    End If

                    sValue = gf_GetSettings(cnGlobal, "SMTPDELIVERYMETHOD", "", False, "")
                    'SMTP Email Delivery Method
                    If sValue <> "" Then
                        ' The delivery method setting uses codes: "1" sends over the network, "2"
                        ' drops files in SMTPPICKUPDIRNAME, and "3" or any other value uses the
                        ' IIS pickup directory.
                        Select Case UCase(sValue)
                            Case "1" 'NETWORK
                                smtpEmail.DeliveryMethod = SmtpDeliveryMethod.Network
                            Case "2" 'PICKUPDIRECTORY
                                'Specify the PickupDirectoryLocation when delivery method is pickupdirectory
                                smtpEmail.PickupDirectoryLocation = gf_GetSettings(cnGlobal, "SMTPPICKUPDIRNAME", "", False, "")
                                smtpEmail.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case "3" 'PICKUPDIRECTORYFROMIIS
                                smtpEmail.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                            Case Else
                                smtpEmail.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select
                    End If

                    'SMTP Server Authentication Method
                    sValue = gf_GetSettings(cnGlobal, "SMTPAUTHTYPE", "", False, "")
                    If sValue <> "" Then
                        ' The credential is filled for authentication types "3" and any other
                        ' non-empty value. Only the Case Else branch assigns it to the client, and
                        ' "1" leaves the client's credentials unset.
                        Dim SMTPCredential As New NetworkCredential
                        Select Case UCase(sValue)
                            Case "1" 'ANONYMOUS
                                smtpEmail.UseDefaultCredentials = False
                            Case "3" 'NTLM
                                Dim password As String = ""
                                Dim username As String = ""
                                smtpEmail.UseDefaultCredentials = True
                                sValue = gf_GetSettings(cnGlobal, "smtpLoginID", "", False, "")
                                If sValue <> "" Then
                                    SMTPCredential.UserName = sValue
                                End If
                                sValue = gf_GetSettings(cnGlobal, "smtpPassword", "", False, "")
                                If sValue <> "" Then
                                    ' The stored password is kept encrypted in settings and is
                                    ' decrypted only here, just before use.
                                    SMTPCredential.Password = DoDecrypt(sValue)
                                End If
                            Case Else
                                smtpEmail.UseDefaultCredentials = False
                                sValue = gf_GetSettings(cnGlobal, "smtpLoginID", "", False, "")
                                If sValue <> "" Then
                                    SMTPCredential.UserName = sValue
                                End If
                                sValue = gf_GetSettings(cnGlobal, "smtpPassword", "", False, "")
                                If sValue <> "" Then
                                    SMTPCredential.Password = DoDecrypt(sValue)
                                End If
                                smtpEmail.Credentials = SMTPCredential
                        End Select
                    End If
                End If
            End If


            ' The inner Try catches a CBool failure on an SSL setting that is not a Boolean, so
            ' the user gets a settings message instead of reaching the generic handler.
            Try
                'SMTP Server SSL
                sValue = gf_GetSettings(cnGlobal, "SMTPUSESSL", "", False, "")
                If sValue <> "" Then
                    smtpEmail.EnableSsl = CBool(sValue)
                End If
            Catch exSSL As Exception
                sFailedMsg = "Mail Sent Failed <br>"
                sFailedMsg = sFailedMsg & "Check SMTP Settings and Internet Connection."
                gf_SendEmail = sFailedMsg
                Exit Function
            End Try

            ' The addresses go in as given. MailAddressCollection.Add accepts a comma-separated
            ' list, so the To, CC and BCC fields can each name several recipients.
            MailMsg.To.Add(pToAddress)
            If pCCAddress <> "" Then
                MailMsg.CC.Add(pCCAddress)
            End If
            If pBCCAddress <> "" Then
                MailMsg.Bcc.Add(pBCCAddress)
            End If
            MailMsg.From = New MailAddress(pFromAddress)
            MailMsg.Subject = pSubject
            ' The body is sent as HTML, so callers pass markup, not plain text.
            MailMsg.IsBodyHtml = True
            MailMsg.Body = pMessage


            Try
                smtpEmail.Send(MailMsg)
                sFailedMsg = "Mail Sent Successfully."
                gf_SendEmail = sFailedMsg
                Exit Function
            Catch exCust As Exception

                ' Failures are classified by exact exception text, so a change in the server's or
                ' framework's wording sends the error to the Else branch.
                If exCust.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                    sFailedMsg = "Mail Sent Failed <br>"
                    sFailedMsg = sFailedMsg & "Check the Credentials in SMTP Settings."
                ElseIf exCust.Message = "The SMTP host was not specified." Then
                    sFailedMsg = "Mail Sent Failed <br>"
                    sFailedMsg = sFailedMsg & "Please specify SMTP Server Address."
                Else
                    ' Any pending settings message is kept. For example, a missing port yields
                    ' "Mail Sent Failed <br>Please specify SMTP Server Port Number.<br>Change the
                    ' settings under Global Settings."
                    sFailedMsg = "Mail Sent Failed <br>" & sFailedMsg
                    sFailedMsg = sFailedMsg & "<br>Change the settings under Global Settings."
                End If
                gf_SendEmail = sFailedMsg
                Exit Function
            End Try

        Catch ex As Exception

            ' After the error is logged, control falls to the Return, which gives back the last
            ' settings message or an empty string.
            gp_ExceptionHandler(ex, False)
        End Try
        Return sFailedMsg
    End Function
    ''' <summary>
    ''' Turns a number into text with "." as its decimal separator, using the separator stored in
    ''' the session. With a session separator of ",", the value 1234.5 is rendered as "1234,5" and
    ''' then returned as "1234.5".
    ''' </summary>
    Function gf_CleanNumber(ByVal sInput As Double) As String

        Try
            ' When the session separator is already ".", CStr's output needs no replacement.
            If CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim = "." Then
                Return CStr(sInput)
            Else
                Return sInput.ToString.Replace(CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim, ".")
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try

        Return True
    End Function
End Module
