' Shared helpers for Web Forms pages. They validate and fill three optional custom text fields,
' read a project's control flag, and decide from a user's security string whether an assign action
' is allowed. They also send mail through SMTP options held in global settings, and write a number
' with a "." decimal mark. Every helper reads the session connection "cnGlobal", or other session
' values, from HttpContext.Current, so they only work inside a request with an active session.
' Errors go to gp_ExceptionHandler rather than being rethrown.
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
    ''' <summary>
    ''' Checks up to three custom fields, pairing each text box with the type name at the same
    ''' index. In edit mode (pCheckOnEdit True), invalid values are blanked and checking continues,
    ''' so the result is True. Otherwise the first invalid field gets a browser alert, is cleared
    ''' and focused, and False is returned. If an exception reaches the outer Catch, the function
    ''' ends without a Return and yields the default False.
    ''' </summary>
    Function gf_ValidateCustomFields(ByVal txtOther1 As TextBox, ByVal txtOther2 As TextBox, ByVal txtOther3 As TextBox, ByVal othertype1 As String, ByVal othertype2 As String, ByVal othertype3 As String, ByVal PageName As System.Web.UI.Page, Optional ByVal pCheckOnEdit As Boolean = False) As Boolean

        Dim txtValue(2) As TextBox
        Dim cValueType(2) As String
        txtValue(0) = txtOther1
        txtValue(1) = txtOther2
        txtValue(2) = txtOther3

        cValueType(0) = othertype1
        cValueType(1) = othertype2
        cValueType(2) = othertype3
        Try
            Dim i As Int16
            For i = 0 To txtValue.Length - 1
                ' Empty boxes are never checked, so a blank field always passes whatever its type.
                If txtValue(i).Text <> "" Then
                    ' ToUpper makes the type match case-insensitive, and unknown types such as
                    ' "TEXT" are accepted unchecked. A Nothing type string throws here and lands
                    ' in the outer Catch.
                    Select Case cValueType(i).ToUpper
                        Case "NUMERIC"
                            If Not IsNumeric(txtValue(i).Text.Trim) Then
                                If pCheckOnEdit Then
                                    txtValue(i).Text = ""
                                Else
                                    ' Every alert uses the same script key, and ClientScript keeps
                                    ' only the first block registered for a given type and key
                                    ' during a request.
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                    txtValue(i).Text = ""
                                    txtValue(i).Focus()
                                    Return False
                                End If
                            End If
                        Case "DATE"
                            If Not IsDate(txtValue(i).Text.Trim) Then
                                If pCheckOnEdit Then
                                    txtValue(i).Text = ""
                                Else
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                    txtValue(i).Text = ""
                                    txtValue(i).Focus()
                                    Return False
                                End If
                            End If
                        Case "CURRENCY"
                            Try
                                ' The value is parsed with currency styles, then re-rendered as
                                ' currency text in the current culture. For example, under a US
                                ' culture "$1,234.5" parses to 1234.5 and becomes "$1,234.50".
                                txtValue(i).Text = Convert.ToString(Double.Parse(txtValue(i).Text.Trim, NumberStyles.Currency))
                                txtValue(i).Text = Format(txtValue(i).Text.Trim, "Currency")
                            Catch ex As Exception
                                If pCheckOnEdit Then
                                    txtValue(i).Text = ""
                                Else
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                    txtValue(i).Text = ""
                                    txtValue(i).Focus()
                                    Return False
                                End If
                            End Try
                    End Select
                End If

            Next
            Return True
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Function
    ''' <summary>
    ''' Fills three text boxes from the Other1–Other3 columns of each row returned by sSQL. The last
    ''' row read wins. String, Text or empty types copy the value directly. For Numeric, Date or
    ''' Currency, the value is copied only if the CustomLabel row for this table and field has the
    ''' same cFieldType; otherwise the box is blanked. Type names are matched case-sensitively, so
    ''' an unlisted spelling such as "numeric" leaves that box untouched.
    ''' </summary>
    Public Sub gp_HandleInheritedCustomValuesAndTypes(ByVal sSQL As String, ByVal TxtOther1 As TextBox, _
                                               ByVal Other1Type As String, ByVal TxtOther2 As TextBox, _
                                               ByVal Other2Type As String, ByVal TxtOther3 As TextBox, _
                                               ByVal Other3Type As String, ByVal str_cTablename As String)
        Dim rdrList As System.Data.IDataReader = Nothing

        ' Doubles single quotes so the table name can sit inside the quoted literals of the
        ' CustomLabel lookups.
        str_cTablename = Replace(str_cTablename, "'", "''")
        Try
            rdrList = gf_ExecuteReader(sSQL, HttpContext.Current.Session("cnGlobal"))
            While rdrList.Read()

                Select Case Other1Type
                    Case "String", "Text", ""
                        TxtOther1.Text = rdrList("Other1") & ""
                    Case "Numeric"
                        ' This lookup runs once per row, per field, whenever a typed field is
                        ' present. Its result is compared as a string, and IIf evaluates both
                        ' branches before choosing.
                        TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", rdrList("Other1") & "", "")
                    Case "Date"
                        TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", rdrList("Other1") & "", "")
                    Case "Currency"
                        TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", rdrList("Other1") & "", "")
                End Select

                Select Case Other2Type
                    Case "String", "Text", ""
                        TxtOther2.Text = rdrList("Other2") & ""
                    Case "Numeric"
                        TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", rdrList("Other2") & "", "")
                    Case "Date"
                        TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", rdrList("Other2") & "", "")
                    Case "Currency"
                        TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", rdrList("Other2") & "", "")
                End Select


                Select Case Other3Type
                    Case "String", "Text", ""
                        TxtOther3.Text = rdrList("Other3") & ""
                    Case "Numeric"
                        TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", rdrList("Other3") & "", "")
                    Case "Date"
                        TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", rdrList("Other3") & "", "")
                    Case "Currency"
                        TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" + str_cTablename + "' and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", rdrList("Other3") & "", "")
                End Select

            End While

        Catch ex As Exception
            ' Errors are reported without rethrowing, so any boxes already filled keep their
            ' values.
            gp_ExceptionHandler(ex, False)
            Exit Try
        Finally
            ' The reader is closed on both success and failure paths.
            gp_CloseReader(rdrList)
            sSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Project Control Setting
    ''' </summary>
    ''' <returns>False if Project Control Enabled, else True</returns>
    Function gf_ProjectControlSetting(ByVal pProjectID As String) As Integer
        Dim iProjectControl As Integer
        Dim sSQL As String
        Dim objVal As Object


        If pProjectID = "" Then
            Return 0
        End If

        ' The ID is placed in a quoted literal with its single quotes doubled.
        sSQL = "SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';"
        objVal = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        ' OrElse stops a DBNull from reaching the string comparison.
        If IsDBNull(objVal) OrElse objVal = "" Then
            objVal = 0
        End If
        Try
            iProjectControl = CInt(objVal)
        Catch ex As Exception
            iProjectControl = 0
        End Try

        gf_ProjectControlSetting = iProjectControl
    End Function
    ''' <summary>
    ''' Sets pAllowAsign from the user's security string for module ModID. It starts as True and
    ''' only becomes False when security is on and the flag for the requested action is 0.
    ''' </summary>
    Public Sub fp_GetSecurityForAssignModule(ByVal ModID As Integer, ByVal pCaldFor As String, ByRef pAllowAsign As Boolean)
        Dim sSecuritystr As String
        Dim i As Int16
        Dim iSecurityPoint As Int16

        ' Holds 21 flags, indices 0 to 20. Each starts at 1, so any position the security string
        ' does not reach counts as allowed.
        Dim arrSecurity(20) As Byte

        pAllowAsign = True
        For i = 0 To 20
            arrSecurity(i) = CType("1", Byte)
        Next

        sSecuritystr = gf_GetSecuritySettings(ModID, HttpContext.Current.Session("gs_UserID"), HttpContext.Current.Session("cnGlobal"), True, False)
        ' Empty segments become "1". The Replace is repeated because one pass over "|||" rewrites
        ' only every other gap. For example, "1|||0" becomes "1|1|1|0" after the second pass.
        sSecuritystr = sSecuritystr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Reads every second character, so the string is treated as single-character flags
        ' separated by one delimiter. For example, "1|0|1|1" yields flags 1, 0, 1, 1 at indices 0
        ' to 3.
        For i = 0 To Len(Trim(sSecuritystr)) - 1 Step 2
            Try
                ' Resets the slot first, so a character that cannot become a Byte leaves the flag
                ' at 1. An index beyond 20 throws here and below, and both errors are swallowed.
                arrSecurity(iSecurityPoint) = CType("1", Byte)
            Catch ex As Exception
            End Try
            Try
                arrSecurity(iSecurityPoint) = CType(sSecuritystr.Substring(i, 1), Byte)
            Catch ex As Exception
            End Try
            iSecurityPoint = iSecurityPoint + 1
        Next
        ' When security is off, the flags are ignored and the action stays allowed.
        If HttpContext.Current.Session("gb_SecurityOn") = True Then

            Select Case pCaldFor
                ' Each action checks a fixed slot: SFS uses index 3, EFS 4, BUDGET 5 and ESTIMATE
                ' 6. Any other pCaldFor value is always allowed.
                Case "SFS"
                    If arrSecurity(3) = 0 Then
                        pAllowAsign = False
                    End If
                Case "EFS"
                    If arrSecurity(4) = 0 Then
                        pAllowAsign = False
                    End If
                Case "BUDGET"
                    If arrSecurity(5) = 0 Then
                        pAllowAsign = False
                    End If
                Case "ESTIMATE"
                    If arrSecurity(6) = 0 Then
                        pAllowAsign = False
                    End If
            End Select

        End If
    End Sub
    ''' <summary>
    ''' Builds an SmtpClient from global settings, sends an HTML message and returns a status text
    ''' instead of throwing. "Mail Sent Successfully." is returned on success. Failure texts contain
    ''' "&lt;br&gt;" for page display. A missing recipient or sender returns a prompt at once.
    ''' </summary>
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

            If pToAddress = "" Or pFromAddress = "" Then
                gf_SendEmail = "Please specify email address"
                Exit Function
            End If


            'SMTP email server
            sValue = gf_GetSettings(cnGlobal, "SMTPOUTGOINGMAILSERVER", "", False, "")
            If sValue.Trim <> "" Then
                smtpEmail.Host = sValue
            Else
                ' A missing host is only recorded here. The send below then fails, and the
                ' host-not-specified branch reports it.
                sFailedMsg = "Please specify SMTP Server Address."
            End If

            smtpEmail.UseDefaultCredentials = False


            sValue = gf_GetSettings(cnGlobal, "SMTPUSEAUTHENTICATION", "", False, "")
            ' An empty or "0" value is replaced with True, so the port, delivery and
            ' authentication settings below are read in that case too.
            If sValue.Trim = "" Or sValue.Trim = "0" Then sValue = True

            If sValue <> "" Then
                If CBool(sValue) Then
                    'SMTP Server Port Number
                    sValue = gf_GetSettings(cnGlobal, "SMTPPORTNO", "", False, "")
                    If sValue <> "" Then
                        ' CInt throws on a non-numeric port. That exception skips the send and
                        ' reaches the outer Catch, which returns the accumulated sFailedMsg.
                        smtpEmail.Port = CInt(sValue)
                        sPort = sValue
                    Else
                        sFailedMsg = "Please specify SMTP Server Port Number."
                    End If

                    sValue = gf_GetSettings(cnGlobal, "SMTPDELIVERYMETHOD", "", False, "")
                    'SMTP Email Delivery Method
                    If sValue <> "" Then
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
                                ' An unrecognised code falls back to the IIS pickup directory, the
                                ' same as code 3.
                                smtpEmail.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select
                    End If

                    'SMTP Server Authentication Method
                    sValue = gf_GetSettings(cnGlobal, "SMTPAUTHTYPE", "", False, "")
                    If sValue <> "" Then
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
                                    ' The stored password is passed through DoDecrypt before use.
                                    SMTPCredential.Password = DoDecrypt(sValue)
                                End If
                                ' In the NTLM branch the built credential is not assigned to the
                                ' client, which runs with default credentials.
                                smtpEmail.Credentials.GetCredential(smtpEmail.Host, smtpEmail.Port, "NTLM")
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
                                ' In the remaining branch the decrypted login is attached, and
                                ' default credentials stay off.
                                smtpEmail.Credentials = SMTPCredential
                        End Select
                    End If
                End If
            End If


            Try
                'SMTP Server SSL
                sValue = gf_GetSettings(cnGlobal, "SMTPUSESSL", "", False, "")
                If sValue <> "" Then
                    ' A value CBool cannot read ends the call with the generic connection failure
                    ' text.
                    smtpEmail.EnableSsl = CBool(sValue)
                End If
            Catch exSSL As Exception
                sFailedMsg = "Mail Sent Failed <br>"
                sFailedMsg = sFailedMsg & "Check SMTP Settings and Internet Connection."
                gf_SendEmail = sFailedMsg
                Exit Function
            End Try

            ' Recipient, CC and BCC strings go straight to the address collections, so their
            ' format is left to MailMessage. A malformed address throws, and the outer Catch
            ' handles it.
            MailMsg.To.Add(pToAddress)
            If pCCAddress <> "" Then
                MailMsg.CC.Add(pCCAddress)
            End If
            If pBCCAddress <> "" Then
                MailMsg.Bcc.Add(pBCCAddress)
            End If
            MailMsg.From = New MailAddress(pFromAddress)
            MailMsg.Subject = pSubject
            ' The body is sent as HTML, so callers must pass markup-ready text.
            MailMsg.IsBodyHtml = True
            MailMsg.Body = pMessage


            Try
                smtpEmail.Send(MailMsg)
                sFailedMsg = "Mail Sent Successfully."
                gf_SendEmail = sFailedMsg
                Exit Function
            Catch exCust As Exception

                ' Known server messages are matched by exact text and mapped to guidance. Anything
                ' else keeps any earlier note, such as a missing port, and points to Global
                ' Settings.
                If exCust.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                    sFailedMsg = "Mail Sent Failed <br>"
                    sFailedMsg = sFailedMsg & "Check the Credentials in SMTP Settings."
                ElseIf exCust.Message = "The SMTP host was not specified." Then
                    sFailedMsg = "Mail Sent Failed <br>"
                    sFailedMsg = sFailedMsg & "Please specify SMTP Server Address."
                Else
                    sFailedMsg = "Mail Sent Failed <br>" & sFailedMsg
                    sFailedMsg = sFailedMsg & "<br>Change the settings under Global Settings."
                End If
                gf_SendEmail = sFailedMsg
                Exit Function
            End Try

        Catch ex As Exception

            ' After reporting the error, the function falls through and returns whatever
            ' sFailedMsg held, which may be empty.
            gp_ExceptionHandler(ex, False)
        End Try
        Return sFailedMsg
    End Function
    ''' <summary>
    ''' Converts a number to text whose decimal mark is always ".", using the session's currency
    ''' decimal separator. For example, with a separator of "," the value 1234.5 first renders as
    ''' "1234,5" and is returned as "1234.5".
    ''' </summary>
    Function gf_CleanNumber(ByVal sInput As Double) As String

        Try
            If CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim = "." Then
                Return CStr(sInput)
            Else
                ' ToString uses the current culture, which is assumed to match the session
                ' separator being replaced.
                Return sInput.ToString.Replace(CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim, ".")
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try

        ' Reached only after an exception; the Boolean True becomes the string "True".
        Return True
    End Function
End Module
