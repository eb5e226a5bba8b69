Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

#Region "'--- Send Email ---'"
#Region " 'Send Email' "
    ''' <summary>
    ''' Builds and sends one plain-text message and reports the outcome as a string. The result is
    ''' empty when the message was sent or when there is no recipient; otherwise it is a note for
    ''' the user or the exception text. The outgoing server comes from a per-user setting read
    ''' through conn. Authentication, port, delivery method, credentials and SSL come from global
    ''' settings read through the session's cnGlobal connection. Paths that enter the Try, including
    ''' the early GoTo exits, end at ExitFunction, where both objects are disposed.
    ''' </summary>
    Friend Function fp_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pBCCAddress As String, ByVal pFromAddress As String, ByVal pSubject As String, ByVal pMessage As String, ByVal conn As OleDbConnection) As String
        Dim lo_SmtpMail As New Net.Mail.SmtpClient()
        Dim lo_MailMessage As New Net.Mail.MailMessage
        Dim ls_SettingValue As String = ""
        Dim ls_Server As String = ""
        Dim ls_port As String = ""
        ' The user ID is passed upper-cased to the per-user server lookups below.
        Dim ls_UserId As String = CStr(Session("gs_UserID"))
        '-------------------- Prepare email --------------------
        Try
            ' ... make sure all required information is present
            If pToAddress = "" Then   ' ... recipient not specified
                ' An empty recipient returns the same empty string as a successful send, so the
                ' result alone does not tell the two apart.
                fp_SendEmail = ""     ' ... just exit; no further action required
                GoTo ExitFunction
            Else
                ' For Smtp Authentication
                ls_SettingValue = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(ls_UserId))
                ' A server name made only of whitespace counts as missing, and the send is
                ' abandoned with a message pointing to Preferences.
                If ls_SettingValue.Trim <> "" Then
                    lo_SmtpMail.Host = ls_SettingValue
                Else
                    'Error : SMTP Address can not be blanks
                    fp_SendEmail = "Please specify SMTP Address in Preferences"
                    GoTo ExitFunction
                End If
                ' Default credentials stay off unless the authentication-type branch below turns
                ' them on.
                lo_SmtpMail.UseDefaultCredentials = False
                ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSEAUTHENTICATION", "", False, "") 'Getting Global setting for SMTPUSEAUTHENTICATION
                ' A blank or "0" global flag is treated as "use authentication", so the block
                ' below still runs. A value CBool cannot convert raises an exception that the
                ' outer handler returns as the result.
                If (ls_SettingValue.Trim = "" Or ls_SettingValue.Trim = "0") Then   'If Global Setting found blank or 0
                    ' Assigning True to the string variable stores "True", which passes both tests
                    ' on the next line.
                    ls_SettingValue = True      'Get setting for Default- Authentication 
                End If
                If ls_SettingValue <> "" AndAlso CBool(ls_SettingValue) Then
                    'Getting the values from DB
                    '-----------------------------
                    ls_SettingValue = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(ls_UserId))
                    If ls_SettingValue <> "" Then
                        lo_SmtpMail.Host = ls_SettingValue
                        ls_Server = ls_SettingValue
                    End If

                    ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPORTNO", "", False, "")
                    If ls_SettingValue <> "" Then
                        ' CInt throws on a non-numeric port, which ends in the outer handler and
                        ' returns the exception text without sending.
                        lo_SmtpMail.Port = CInt(ls_SettingValue)
                        ls_port = ls_SettingValue
                    End If

                    ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPDELIVERYMETHOD", "", False, "")
                    If ls_SettingValue <> "" Then
                        ' "1" sends over the network, "2" writes to the directory named by
                        ' SMTPPICKUPDIRNAME, and "3" or any other non-blank code uses the IIS
                        ' pickup directory. A blank setting leaves the client's default delivery
                        ' method.
                        Select Case UCase(ls_SettingValue)
                            Case Is = "1"
                                lo_SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                            Case Is = "2"
                                ' The pickup path is used only when the delivery method is
                                ' SpecifiedPickupDirectory, which the next line sets.
                                lo_SmtpMail.PickupDirectoryLocation = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")
                                lo_SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case Is = "3"
                                lo_SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                            Case Else
                                lo_SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select
                    End If
                    ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")
                    If ls_SettingValue <> "" Then
                        Dim lo_networkCredentials As New System.Net.NetworkCredential
                        ' Type "1" sends without default credentials and "3" turns
                        ' UseDefaultCredentials on. Any other non-blank code builds a
                        ' NetworkCredential from smtpLoginID and the decrypted smtpPassword and
                        ' attaches it to the client.
                        Select Case UCase(ls_SettingValue)
                            Case Is = "1"
                                lo_SmtpMail.UseDefaultCredentials = False
                            Case Is = "3"
                                Dim smtpPassword As String = ""
                                Dim smtpLoginID As String = ""
                                lo_SmtpMail.UseDefaultCredentials = True
                                ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")
                                If ls_SettingValue <> "" Then
                                    lo_networkCredentials.UserName = ls_SettingValue
                                End If

                                ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", "", False, "")
                                If ls_SettingValue <> "" Then
                                    ' The stored password setting is passed through DoDecrypt
                                    ' before it is placed in the credential.
                                    lo_networkCredentials.Password = DoDecrypt(ls_SettingValue)
                                End If
                            Case Else
                                lo_SmtpMail.UseDefaultCredentials = False
                                ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")
                                If ls_SettingValue <> "" Then
                                    lo_networkCredentials.UserName = ls_SettingValue
                                End If
                                ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", "", False, "")
                                If ls_SettingValue <> "" Then
                                    lo_networkCredentials.Password = DoDecrypt(ls_SettingValue)
                                End If
                                ' A blank login or password leaves that part of the attached
                                ' credential unset.
                                lo_SmtpMail.Credentials = lo_networkCredentials
                        End Select
                    End If
                End If
                ' The SSL lookup has its own handler, so a value CBool cannot read is ignored and
                ' EnableSsl keeps its default rather than aborting the send.
                Try
                    ls_SettingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSESSL", "", False, "")
                    If ls_SettingValue <> "" Then
                        lo_SmtpMail.EnableSsl = CBool(ls_SettingValue)
                    End If
                Catch ex As Exception

                End Try
                ' To.Add accepts a comma-separated list, so one string may name several
                ' recipients. A malformed address throws into the outer handler.
                lo_MailMessage.To.Add(pToAddress)  ' ... compose recipient address
                If pCCAddress <> "" Then  ' ... compose carbon-copy address
                    lo_MailMessage.CC.Add(pCCAddress)
                End If
                If pBCCAddress <> "" Then  ' ... compose blind carbon-copy address
                    lo_MailMessage.Bcc.Add(pBCCAddress)
                End If
                ' An empty or invalid sender makes the MailAddress constructor throw, and the
                ' outer handler returns that message as the result.
                lo_MailMessage.From = New System.Net.Mail.MailAddress(pFromAddress)   ' ... compose sender address
                lo_MailMessage.Subject = pSubject  ' ... compose subject
                ' The body is sent as plain text, so any markup in pMessage appears literally.
                lo_MailMessage.IsBodyHtml = False  ' ... non-HTML web mail
                lo_MailMessage.Body = pMessage     ' ... compose message body
            End If
            '-------------------- SMTP server settings --------------------
            Try

                ' Send failures are caught here and their message is returned. On success, a
                ' client script block keyed by SubmitForm and "Info!" is registered; a second
                ' registration with the same key in one request is ignored.
                lo_SmtpMail.Send(lo_MailMessage)
                Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Info!", "<script language=Javascript> BRINOMEXShowModalAlert('" + Page.Title + "','Mail Sent Successfully.',1100); </script>")
                fp_SendEmail = String.Empty
            Catch ex As Exception
                fp_SendEmail = ex.Message
            End Try
        Catch ex As Exception
            fp_SendEmail = ex.Message
        End Try

' The GoTo exits and the normal path both land here, so the message and client are disposed on
' each path through the Try.
ExitFunction:
        lo_MailMessage.Dispose()
        lo_SmtpMail.Dispose()
    End Function
#End Region
#End Region
#Region " Forward WorkFlow Entry "
    ''' <summary>
    ''' Forwards one workflow entry to the supervisor chosen in cmbEmp, using the entry type, record
    ''' ID and workflow type from the request. It runs two counts against the WorkFlow table. Only
    ''' when both counts are zero does it set ApprovalStatus 3 on the linked record and write a
    ''' WorkFlow entry. Nothing happens for a non-numeric entry type or for an entry type other than
    ''' 7, 8, 9, 11 or 15.
    ''' </summary>
    Private Sub fp_ForwardWorkFlow()
        Dim ls_SUP As String = Nothing
        ' Only the text before a "|. " separator is kept; for example, "E100 |. Night Shift" gives
        ' "E100". A separator at position 0 does not match. An item reading "Supervisor" in any
        ' case is taken whole, and any other item leaves ls_SUP as Nothing.
        If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
            ls_SUP = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
        ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
            ls_SUP = cmbEmp.SelectedItem.Text
        End If


        Try

            Dim ls_Query As String
            Try
                ' pEntryType is concatenated unquoted into the queries below, so it is checked to
                ' be numeric first; anything else ends the method silently.
                If Not IsNumeric(Request.Params("pEntryType")) Then
                    Exit Sub
                End If
                ls_Query = ""
                ls_Query = "SELECT Count(*) FROM WorkFlow "
                ' The derived table WF holds the latest LastUpdated for each linked record of this
                ' workflow type. Joining on both columns keeps only each record's most recent
                ' WorkFlow rows, and rows tied on that timestamp are all kept.
                ls_Query = ls_Query & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                ls_Query = ls_Query & " FROM WorkFlow WHERE WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
                ls_Query = ls_Query & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                ls_Query = ls_Query & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_Query = ls_Query & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                ls_Query = ls_Query & " WHERE "
                ls_Query = ls_Query & " EntryType = " & Request.Params("pEntryType")
                ls_Query = ls_Query & " AND WorkFlow.LinkedRecordID = '" & fp_SqlText(Request.Params("pLinkedRecordID")) & "'"
                ls_Query = ls_Query & " AND WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
                ' If the latest row already has action 3, the same action value the updates below
                ' set as ApprovalStatus, the count is non-zero and the method stops.
                ls_Query = ls_Query & " AND WorkFlowAction = " & 3
                ls_Query = ls_Query & ";"
                ' ls_Query is reused to hold the scalar result, and the count comes back as text
                ' that is compared with "0".
                ls_Query = gf_ExecuteQueryScalar(ls_Query, CType(Session("cnGlobal"), OleDbConnection))

                If ls_Query <> "0" Then
                    Exit Sub
                End If
                '========================================================================
                ls_Query = "SELECT Count(*) FROM WorkFlow "
                ls_Query = ls_Query & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                ls_Query = ls_Query & " FROM WorkFlow WHERE WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
                ls_Query = ls_Query & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                ls_Query = ls_Query & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_Query = ls_Query & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                ls_Query = ls_Query & " WHERE "
                ls_Query = ls_Query & " EntryType = " & Request.Params("pEntryType")
                ls_Query = ls_Query & " AND WorkFlow.LinkedRecordID = '" & fp_SqlText(Request.Params("pLinkedRecordID")) & "'"
                ls_Query = ls_Query & " AND WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
                ' The second count stops the method when the latest row has any action other than
                ' 1, or action 1 sent to this same supervisor. For example, a latest row with
                ' action 1 and SentTo "E200", with ls_SUP "E100", counts 0 and the entry is
                ' forwarded. A Nothing ls_SUP is compared as an empty string.
                ls_Query = ls_Query & " AND ((WorkFlowAction <> 1 ) OR (WorkFlowAction = 1 AND SentTo = '" & fp_SqlText(ls_SUP) & "' ))"
                ls_Query = ls_Query & ";"
                ls_Query = gf_ExecuteQueryScalar(ls_Query, CType(Session("cnGlobal"), OleDbConnection))

                If ls_Query <> "0" Then
                    Exit Sub
                End If

                ' The request string is compared with a number, so "8" and "8.0" both match.
                If Request.Params("pEntryType") = 8 Then    ' For TimeEntry
                    ls_Query = "UPDATE TimeEntry SET "
                    ls_Query = ls_Query & " ApprovalStatus = 3 "
                    ls_Query = ls_Query & " , ApprovedBy = '" & fp_SqlText(ls_SUP.Trim) & "'"
                    ' Jet gets #date# literals and a {guid {...}} form for the key, while other
                    ' providers get quoted strings. The same provider test picks both parts of the
                    ' statement.
                    If UCase(Session("gs_DataProvider")) = "JET" Then    'Changes to keep Query compatible for MSSQL and also
                        ' LastUpdated is stamped with the current time converted to UTC and
                        ' formatted by MakeUSDATE.
                        ls_Query = ls_Query & ",LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                    Else
                        ls_Query = ls_Query & ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "
                    End If
                    ls_Query = ls_Query & " WHERE (ApprovalStatus = 1) AND TEID = "
                    If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                        ' Closing braces are removed from the ID before it is wrapped in the Jet
                        ' GUID literal; the other branch wraps the ID in braces as given.
                        ls_Query = ls_Query & " {guid {" & Replace(fp_SqlText(Request.Params("pLinkedRecordID")), "}", "") & "}}"
                    Else
                        ls_Query = ls_Query & " '{" & fp_SqlText(Request.Params("pLinkedRecordID")) & "}'"
                    End If
                    ls_Query = ls_Query & ";"
                    ' The UPDATE only changes a row still at ApprovalStatus 1. The WorkFlow entry
                    ' on the next line is written however many rows changed.
                    gf_ExecuteQueryScalar(ls_Query, CType(Session("cnGlobal"), OleDbConnection))
                    gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 8, 3, Session("gs_UserID"), ls_SUP, txtMemo.Text, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ElseIf Request.Params("pEntryType") = 7 Then  ' For Expense 
                    ls_Query = "UPDATE ExpenseLog SET "
                    ls_Query = ls_Query & " ApprovalStatus = 3 "
                    ls_Query = ls_Query & " , ApprovedBy = '" & fp_SqlText(ls_SUP.Trim) & "'"
                    If UCase(Session("gs_DataProvider")) = "JET" Then    'Changes to keep Query compatible for MSSQL and also
                        ls_Query = ls_Query & ",LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                    Else
                        ls_Query = ls_Query & ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "
                    End If
                    ls_Query = ls_Query & " WHERE (ApprovalStatus = 1) AND ELID = "
                    If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                        ls_Query = ls_Query & " {guid {" & Replace(fp_SqlText(Request.Params("pLinkedRecordID")), "}", "") & "}}"
                    Else
                        ls_Query = ls_Query & " '{" & fp_SqlText(Request.Params("pLinkedRecordID")) & "}'"
                    End If
                    ls_Query = ls_Query & ";"
                    gf_ExecuteQueryScalar(ls_Query, CType(Session("cnGlobal"), OleDbConnection))
                    gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 7, 3, Session("gs_UserID"), ls_SUP, txtMemo.Text, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ElseIf Request.Params("pEntryType") = 9 Then
                    ' For types 9, 15 and 11, the current user is also stored as SubmittedBy, and
                    ' the statement runs through gf_ExecuteQuery rather than the scalar call.
                    ls_Query = "Update TransactionTable SET ApprovalStatus = 3, SubmittedBy='" & Session("gs_UserID") & "', ApprovedBy='" & fp_SqlText(ls_SUP) & "'"
                    ls_Query = ls_Query & " WHERE (ApprovalStatus = 1) "
                    ' Only transaction rows for this invoice number that have no PayID yet are
                    ' changed.
                    ls_Query = ls_Query & " AND TransactionInvNum= '" & fp_SqlText(Request.Params("pLinkedRecordID")) & "' AND (PayID IS NULL);"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_Query)
                    gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 9, 3, Session("gs_UserID"), ls_SUP, txtMemo.Text, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ElseIf Request.Params("pEntryType") = 15 Then
                    ls_Query = "Update PurchaseOrder SET ApprovalStatus = 3, SubmittedBy='" & Session("gs_UserID") & "', ApprovedBy='" & fp_SqlText(ls_SUP) & "'"
                    ls_Query = ls_Query & " WHERE (ApprovalStatus = 1) "
                    ls_Query = ls_Query & " AND POID = "
                    If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                        ls_Query = ls_Query & " {guid {" & Replace(fp_SqlText(Request.Params("pLinkedRecordID")), "}", "") & "}}"
                    Else
                        ls_Query = ls_Query & " '{" & fp_SqlText(Request.Params("pLinkedRecordID")) & "}'"
                    End If
                    ls_Query = ls_Query & ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_Query)
                    gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 15, 3, Session("gs_UserID"), ls_SUP, txtMemo.Text, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ElseIf Request.Params("pEntryType") = 11 Then
                    ls_Query = "Update VendorBill SET ApprovalStatus = 3, SubmittedBy='" & Session("gs_UserID") & "', ApprovedBy='" & fp_SqlText(ls_SUP) & "'"
                    ls_Query = ls_Query & " WHERE (ApprovalStatus = 1) "
                    ls_Query = ls_Query & " AND VendorBillID = "
                    If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                        ls_Query = ls_Query & " {guid {" & Replace(fp_SqlText(Request.Params("pLinkedRecordID")), "}", "") & "}}"
                    Else
                        ls_Query = ls_Query & " '{" & fp_SqlText(Request.Params("pLinkedRecordID")) & "}'"
                    End If
                    ls_Query = ls_Query & ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_Query)
                    gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 11, 3, Session("gs_UserID"), ls_SUP, txtMemo.Text, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                End If
            Catch ex As Exception
                ' Errors are rethrown unchanged to the caller, and the empty Finally does no
                ' cleanup.
                Throw
            End Try
        Finally
        End Try
    End Sub

    ' Doubles single quotes so a value can stand inside a quoted SQL literal
    Private Function fp_SqlText(ByVal pValue As String) As String
        ' Appending "" turns Nothing into an empty string, so a missing request value gives an
        ' empty literal instead of an exception; for example, O'Neil becomes O''Neil.
        Return Replace(pValue & "", "'", "''")
    End Function
#End Region
#Region "'---Handle Submit WorkFlow Panel---'"
    ''' <summary>
    ''' Disables the six approval radio buttons and the submit-type list, so the panel's choices can
    ''' no longer be changed on this page.
    ''' </summary>
    Private Sub fp_handleSumbitPanelWorkFlow()
        rbClientmanager.Enabled = False
        rbEmpManager.Enabled = False
        rbProjManager.Enabled = False
        rbReject.Enabled = False
        rbUnSubmit.Enabled = False
        rbApprove.Enabled = False
        cmbSubmitType.Enabled = False

    End Sub
#End Region
#Region "'---Set Custom Labels ---'"
    ''' <summary>
    ''' Each label is replaced only when its session value is non-empty, and concatenating "" lets a
    ''' missing session key count as empty. For example, a client label "Customer" gives "Customer
    ''' Manager", and a vendor label "Supplier" gives "Show Suppliers".
    ''' </summary>
    Private Sub fp_setCustomLabels()
        '-----------------------BRINOMEX-1661-------------------
        If (Session("Client_CustomLabel") & "") <> "" Then
            rbClientmanager.Text = Session("Client_CustomLabel") & " Manager"
        End If
        If (Session("gs_Project_CusLabels_0") & "") <> "" Then
            rbProjManager.Text = Session("gs_Project_CusLabels_0") & " Manager"
        End If
        If (Session("VNDRCustonLabel") & "") <> "" Then
            chk_ShowVendors.Text = "Show " & Session("VNDRCustonLabel") & "s"
        End If
        '----------------------------------------------------
    End Sub
#End Region
#Region "'---Set Notification Message---'"
    ' Get notificaion Message based on Custom Label
    Private Function fp_getMsgForSubmitingToManager(ByVal pMsgFor As String, ByVal pCustomLabel As String) As String
        Dim lsMsg As String = String.Empty
        ' A non-empty custom label takes the place of pMsgFor; for example, pMsgFor "Project" with
        ' label "Job" gives "Do you want to submit to Job Manager?".
        If pCustomLabel & "" <> "" Then
            lsMsg = "Do you want to submit to " & pCustomLabel & " Manager?"
        Else
            lsMsg = "Do you want to submit to " & pMsgFor & " Manager?"
        End If
        Return lsMsg
    End Function
#End Region
End Class
