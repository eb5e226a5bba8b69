' Emails Crystal Reports documents, either as attachments through System.Net.Mail or through the
' Crystal MicrosoftMail export destination. gf_SendReportMail_NO_UI calls fp_SendSMTPMail for a
' shared attempt when a shared outgoing server is set. If that does not succeed and SMTPAUTHTYPE
' reads as true, it calls it again for a per-user attempt; otherwise it exports each report
' straight to mail. fp_SendSMTPMail exports the reports to files in the report exports folder and
' attaches them. It fills the message from pMailArray (To, CC, subject, body and BCC in elements 0
' to 4) and from settings read through gf_GetSettings on the cnGlobal session connection, then
' sends it. The shared attempt leaves the reports open, so the next step can export the same
' ReportDocument list again and then close it.
Imports System.IO
Imports System.Web
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Module mdlReports

    ''' <summary>
    ''' Returns True only when one of the send paths reports success. Any exception shows its
    ''' message through Alert and returns False, including one from a pMailArray shorter than four
    ''' elements.
    ''' </summary>
    Public Function gf_SendReportMail_NO_UI(ByVal pRpt As ArrayList, ByVal pFormat As String, ByVal pMailArray() As String, Optional ByRef pUserAttachment As ArrayList = Nothing, Optional ByRef pAttachmentName As String = "") As Boolean

        Try

            Dim lstrSMTPAuthentication As String

            ' These options are built before any branch, so a short pMailArray fails here. Only
            ' the direct export loop below uses them.
            Dim lCrMailDestinationOptions As New MicrosoftMailDestinationOptions()

            lCrMailDestinationOptions.MailToList = pMailArray(0)
            lCrMailDestinationOptions.MailCCList = pMailArray(1)
            lCrMailDestinationOptions.MailSubject = pMailArray(2)
            lCrMailDestinationOptions.MailMessage = mdlGProc.CRTF2Text(pMailArray(3))


            Dim lstrMailServer As String
            ' The shared server is looked up with an empty last argument. Only a non-empty value
            ' allows the shared SMTP attempt.
            lstrMailServer = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")


            If lstrMailServer <> "" Then
                ' On success, fp_SendSMTPMail has left the reports open on this attempt, so they
                ' are closed here. On failure they stay open, and the per-user attempt or the
                ' direct export below exports them again.
                If fp_SendSMTPMail(pRpt, pFormat, pMailArray, pUserAttachment, True, pAttachmentName) = True Then
                    For Each lcSentReport As ReportDocument In pRpt
                        lcSentReport.Close()
                        lcSentReport.Dispose()
                    Next
                    gf_SendReportMail_NO_UI = True
                    Exit Function
                End If
            End If

            ' Reached when there is no shared server or the shared attempt returned False.
            lstrSMTPAuthentication = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")


            ' An empty SMTPAUTHTYPE skips the per-user attempt. CBool turns "True" or any non-zero
            ' number such as "2" into True, and "False" or "0" into False. Other text throws, and
            ' the Catch returns False.
            If lstrSMTPAuthentication <> CStr(Nothing) Then
                If CBool(lstrSMTPAuthentication) = True Then

                    ' The per-user result is returned as it is. A failure here does not fall back
                    ' to the direct export.
                    gf_SendReportMail_NO_UI = fp_SendSMTPMail(pRpt, pFormat, pMailArray, pUserAttachment, False, pAttachmentName)
                    Exit Function
                End If

            End If

            ' In the direct export, each report is mailed through the Crystal MicrosoftMail
            ' destination using the options built above. Only "PDF", "EXCEL" and "WORD" set the
            ' result to True, so an empty list ends with False. A report with any other format
            ' string is not sent, but it is still closed and disposed.
            For Each lcReportDocument As ReportDocument In pRpt
                Select Case pFormat
                    Case "PDF"

                        lcReportDocument.ExportOptions.DestinationOptions = lCrMailDestinationOptions

                        lcReportDocument.ExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
                        lcReportDocument.ExportOptions.ExportDestinationType = ExportDestinationType.MicrosoftMail

                        lcReportDocument.Export()

                        gf_SendReportMail_NO_UI = True
                        ' The alert is raised once per exported report, so two reports give two
                        ' alerts.
                        Alert.Show("Mail Sent Successfully.", "alert", False, "MID", "Alert Panel")

                    Case "EXCEL"
                        lcReportDocument.ExportOptions.DestinationOptions = lCrMailDestinationOptions
                        lcReportDocument.ExportOptions.ExportFormatType = ExportFormatType.Excel
                        lcReportDocument.ExportOptions.ExportDestinationType = ExportDestinationType.MicrosoftMail

                        lcReportDocument.Export()

                        gf_SendReportMail_NO_UI = True
                        Alert.Show("Mail Sent Successfully.", "alert", False, "MID", "Alert Panel")

                    Case "WORD"
                        lcReportDocument.ExportOptions.DestinationOptions = lCrMailDestinationOptions
                        lcReportDocument.ExportOptions.ExportFormatType = ExportFormatType.WordForWindows
                        lcReportDocument.ExportOptions.ExportDestinationType = ExportDestinationType.MicrosoftMail

                        lcReportDocument.Export()

                        gf_SendReportMail_NO_UI = True
                        Alert.Show("Mail Sent Successfully.", "alert", False, "MID", "Alert Panel")

                End Select
                lcReportDocument.Close()

                lcReportDocument.Dispose()
            Next

        Catch ex As Exception
            Alert.Show(ex.Message, "alert", False, "MID", "Alert Panel")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only after SmtpClient.Send succeeds. pIsGlobalSMTP decides two things: whether
    ''' each setting lookup passes the session user ID or an empty value as the last gf_GetSettings
    ''' argument, and whether the reports are closed after export.
    ''' </summary>
    Private Function fp_SendSMTPMail(ByVal pRpt As ArrayList, ByVal pFormat As String, ByVal pMailArray() As String, _
                                       Optional ByRef pUserAttachment As ArrayList = Nothing, Optional ByRef pIsGlobalSMTP As Boolean = False, _
                                       Optional ByRef pAttachmentName As String = "") As Boolean

        ' One destination-options object and one ExportOptions are shared by every report. Only
        ' DiskFileName differs between exports, so it must be set again for each report before
        ' Export runs.
        Dim lCrDiskFileDestinationOptions As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions
        Dim lCrExportOptions As New ExportOptions
        Dim lstrAttachmentFileName As String = ""
        Dim lCrExcelFormatOptions As ExcelFormatOptions
        Dim lCrPdfFormatOptions As PdfFormatOptions
        Dim lCrWordFormatOptions As PdfRtfWordFormatOptions
        Dim lstrRptExpPath As String

        ' Exported files are written to this folder, and the Finally below tries to remove it
        ' again.
        lstrRptExpPath = gf_GetReportExportsPhysicalFolderPath(True)
        Dim lAttachment As System.Net.Mail.Attachment
        lAttachment = Nothing
        ' Holds every path written in this call. It is checked to keep the names unique and drives
        ' the deletions in the Finally.
        Dim lstrExportedFiles As New List(Of String)
        Dim lbExportFailed As Boolean = False
        Dim lSMTPClient As New System.Net.Mail.SmtpClient
        Dim lMailMessage As New System.Net.Mail.MailMessage
        Dim lstrMessageBody As String
        Dim lstrSMTPPort As String
        Dim lstrSMTPHost As String

        ' Each report has its own Try; a failed export ends the call with False and nothing is
        ' sent.
        For Each lcReportDocument As ReportDocument In pRpt

            Try


                ' The folder can be missing because the Finally of an earlier call deletes it once
                ' it is empty.
                If Directory.Exists(lstrRptExpPath) = False Then
                    Directory.CreateDirectory(lstrRptExpPath)
                End If


                Dim lstrAttchFileName As String = ""

                ' When pAttachmentName is given, every report gets that same base name, so the
                ' numbering loop below decides the real file names.
                If pAttachmentName = "" Then
                    ' This takes the report file name without folder or extension. For
                    ' "C:\Rpts\Sales.rpt" the last "\" is at 7 and the "." at 13, so Substring(8,
                    ' 13-1-7=5) gives "Sales". A name with no dot makes the length negative,
                    ' throws, and ends the call with False.
                    lstrAttchFileName = lcReportDocument.FileName.Substring(lcReportDocument.FileName.LastIndexOf("\") + 1, lcReportDocument.FileName.LastIndexOf(".") - 1 - lcReportDocument.FileName.LastIndexOf("\"))
                Else
                    lstrAttchFileName = pAttachmentName
                End If

                ' Any format other than "PDF" or "EXCEL", including "WORD", is exported as a Word
                ' .doc file. The direct export path in gf_SendReportMail_NO_UI sends nothing for
                ' such formats.
                Select Case pFormat
                    Case "PDF"

                        lstrAttachmentFileName = lstrRptExpPath & "\" & lstrAttchFileName & ".pdf"

                        'create format options object for PDF
                        lCrPdfFormatOptions = ExportOptions.CreatePdfFormatOptions

                        'assign options to destinationOptions object
                        lCrDiskFileDestinationOptions.DiskFileName = lstrAttachmentFileName

                        'assign destination options to exportOptions
                        lCrExportOptions.ExportDestinationOptions = lCrDiskFileDestinationOptions

                        lCrExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                        lCrExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat


                    Case "EXCEL"

                        lstrAttachmentFileName = lstrRptExpPath & "\" & lstrAttchFileName & ".xls"
                        lCrExcelFormatOptions = ExportOptions.CreateExcelFormatOptions
                        lCrDiskFileDestinationOptions.DiskFileName = lstrAttachmentFileName
                        lCrExportOptions.ExportDestinationOptions = lCrDiskFileDestinationOptions
                        lCrExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                        lCrExportOptions.ExportFormatType = ExportFormatType.Excel

                    Case Else

                        lstrAttachmentFileName = lstrRptExpPath & "\" & lstrAttchFileName & ".doc"
                        lCrWordFormatOptions = ExportOptions.CreatePdfRtfWordFormatOptions
                        lCrDiskFileDestinationOptions.DiskFileName = lstrAttachmentFileName
                        lCrExportOptions.ExportDestinationOptions = lCrDiskFileDestinationOptions
                        lCrExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                        lCrExportOptions.ExportFormatType = ExportFormatType.WordForWindows


                End Select

                ' A file name already used in this call gets a numbered file, so no two reports
                ' write to the same file; the attachment keeps the original name.
                Dim lstrAttachmentDisplayName As String = Path.GetFileName(lstrAttachmentFileName)
                Dim lstrBaseFileName As String = lstrAttachmentFileName
                Dim lintFileSuffix As Integer = 1
                ' With three PDF reports all named Sales, the first writes Sales.pdf. The second
                ' finds Sales.pdf taken and becomes Sales_1.pdf, with the suffix moving to 2. The
                ' third tries Sales_1.pdf, finds it taken, and uses Sales_2.pdf. Case is ignored,
                ' which matches how Windows compares file names.
                Do While lstrExportedFiles.Contains(lstrAttachmentFileName, StringComparer.OrdinalIgnoreCase)
                    lstrAttachmentFileName = lstrRptExpPath & "\" & Path.GetFileNameWithoutExtension(lstrBaseFileName) & "_" & lintFileSuffix & Path.GetExtension(lstrBaseFileName)
                    lintFileSuffix += 1
                Loop
                ' This step is needed because the Select Case set the unnumbered name. Without it,
                ' a renamed report would be exported over the earlier file.
                lCrDiskFileDestinationOptions.DiskFileName = lstrAttachmentFileName
                ' The path is recorded before Export, so a file left by a failed export is still
                ' deleted in the Finally.
                lstrExportedFiles.Add(lstrAttachmentFileName)

                lcReportDocument.Export(lCrExportOptions)

                ' The attachment reads the file from disk, so the file must stay until the message
                ' has been sent and disposed. That is why deletion waits for the Finally.
                lAttachment = New System.Net.Mail.Attachment(lstrAttachmentFileName)
                lAttachment.Name = lstrAttachmentDisplayName
                Try

                    lMailMessage.Attachments.Add(lAttachment)

                Catch ex As Exception

                End Try


                ' Reports are closed and disposed here only on the per-user attempt; the shared
                ' attempt leaves them to the caller so they can be exported again.
                If pIsGlobalSMTP = False Then
                    lcReportDocument.Close()

                    lcReportDocument.Dispose()
                End If


            Catch ex As Exception
                ' A failed report ends the call with False and nothing is sent.
                lbExportFailed = True
            End Try
        Next

        ''> Arrange TO Mailing Address

        Try
            ' This check runs only after every report has been tried. Reports after a failed one
            ' are still exported, and on the per-user attempt they are also closed.
            If lbExportFailed Then Return False

            ' To.Add accepts a comma-separated address list. An empty or malformed element 0
            ' throws, and the Catch returns False.
            lMailMessage.To.Add(pMailArray(0))


            If pMailArray(1) <> "" Then lMailMessage.CC.Add(pMailArray(1))
            If pMailArray(2) <> "" Then lMailMessage.Subject = pMailArray(2)
            If pMailArray(3) <> "" Then
                lstrMessageBody = mdlGProc.CRTF2Text(pMailArray(3))
                lMailMessage.Body = lstrMessageBody
            End If
            ' Element 4 is always read, so pMailArray needs at least five elements on either
            ' attempt, or the call returns False.
            If pMailArray(4) <> "" Then lMailMessage.Bcc.Add(pMailArray(4))

            ' Caller files are attached by path and are not added to lstrExportedFiles, so the
            ' Finally leaves them on disk. A path that does not exist throws and makes the call
            ' return False.
            If IsNothing(pUserAttachment) = False Then
                Dim strFilePath As String

                For Each strFilePath In pUserAttachment

                    Dim sendFile As System.Net.Mail.Attachment
                    sendFile = New System.Net.Mail.Attachment(strFilePath)
                    lMailMessage.Attachments.Add(sendFile)
                Next
            End If

            Dim lstruserID As String
            Dim lstrResult As String
            Dim lNetCredential As System.Net.NetworkCredential

            ' On the per-user attempt, this session user ID is passed as the last argument of the
            ' lookups below.
            lstruserID = CStr(HttpContext.Current.Session("gs_UserID"))

            If pIsGlobalSMTP = False Then

                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER ", "", False, lstruserID)
            Else
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER ", "", False, "")
            End If

            ' If the first lookup is empty, the server is looked up again with an empty last
            ' argument. When that finds a server, lstruserID is cleared, so every later per-user
            ' lookup also passes an empty ID. If neither lookup finds a server, the call returns
            ' False.
            If lstrResult.Trim <> "" Then
                lSMTPClient.Host = lstrResult
                If pIsGlobalSMTP = False Then

                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPUSERNAME", "", False, lstruserID)
                Else
                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPUSERNAME", "", False, "")
                End If
            Else
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")
                If lstrResult.Trim <> "" Then
                    lSMTPClient.Host = lstrResult
                    lstruserID = ""
                Else
                    If pIsGlobalSMTP = False Then
                        fp_SendSMTPMail = False
                        Exit Function
                    Else
                        fp_SendSMTPMail = False
                        Exit Function
                    End If
                End If
            End If
            If pIsGlobalSMTP = False Then

                ' The sender address is read with an empty last argument on both attempts. An
                ' empty value returns False, and an address that MailAddress cannot parse throws
                ' into the Catch.
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", "", False, "")

            Else
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", "", False, "")

            End If
            If lstrResult.Trim = "" Then
                If pIsGlobalSMTP = False Then


                    fp_SendSMTPMail = False
                    Exit Function

                Else
                    fp_SendSMTPMail = False
                    Exit Function
                End If
            End If
            lMailMessage.From = New System.Net.Mail.MailAddress(lstrResult)

            ' The body text from CRTF2Text is sent as plain text.
            lMailMessage.IsBodyHtml = False

            ' The host is read again. If this lookup is empty, the call returns False even when an
            ' earlier lookup set a host.
            If pIsGlobalSMTP = False Then
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, lstruserID)

            Else
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")
            End If
            If lstrResult.Trim <> "" Then
                lSMTPClient.Host = lstrResult
            Else
                If pIsGlobalSMTP = False Then
                    fp_SendSMTPMail = False
                    Exit Function
                Else
                    fp_SendSMTPMail = False
                    Exit Function
                End If

            End If


            lSMTPClient.UseDefaultCredentials = False
            If pIsGlobalSMTP = False Then
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, lstruserID)

            Else
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")
            End If
            ' An empty SMTPAUTHTYPE is treated as True, so host, port and delivery method are
            ' still read. "0" or "False" skips the whole block, which leaves the host set above,
            ' the default port and no credentials. Other text makes CBool throw, and the call
            ' returns False.
            If lstrResult.Trim = "" Then
                lstrResult = CStr(True)
            End If
            If lstrResult <> "" Then

                If CBool(lstrResult) = True Then

                    ''>> SMTP Server 
                    If pIsGlobalSMTP = False Then
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, lstruserID)


                    Else
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")

                    End If
                    If lstrResult <> "" Then
                        lSMTPClient.Host = lstrResult
                        lstrSMTPHost = lstrResult
                    End If
                    ''>> SMTP Port
                    If pIsGlobalSMTP = False Then

                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPPORTNO", "", False, lstruserID)

                    Else
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPPORTNO", "", False, "")

                    End If
                    If lstrResult <> "" Then
                        ' CInt throws on a non-numeric port, which returns False. An empty value
                        ' keeps the SmtpClient default port.
                        lSMTPClient.Port = CInt(lstrResult)
                        lstrSMTPPort = lstrResult
                    End If
                    ''>> Delivery Method
                    If pIsGlobalSMTP = False Then
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPDELIVERYMETHOD", "", False, lstruserID)

                    Else
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPDELIVERYMETHOD", "", False, "")

                    End If
                    If lstrResult <> "" Then
                        ' Only "1", "2" and "3" change the delivery method; any other value keeps
                        ' the client default. "2" writes the message as a file into the
                        ' SMTPPICKUPDIRNAME directory instead of connecting to the host.
                        Select Case UCase(lstrResult)
                            Case "1"
                                lSMTPClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                            Case "2"
                                If pIsGlobalSMTP = False Then
                                    lSMTPClient.PickupDirectoryLocation = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, lstruserID)

                                Else
                                    lSMTPClient.PickupDirectoryLocation = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")

                                End If
                                lSMTPClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case "3"
                                lSMTPClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select
                    End If


                    If pIsGlobalSMTP = False Then
                        ' SMTPAUTHTYPE is read again, this time without the empty-means-True
                        ' default, so an empty value here sets no credentials. "1" sends without
                        ' credentials. "3" turns on UseDefaultCredentials. "2", "True" or any
                        ' other value takes the Case Else branch and logs in with the stored login
                        ' and password.
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, lstruserID)

                    Else
                        lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")

                    End If
                    If lstrResult <> "" Then

                        lNetCredential = New System.Net.NetworkCredential

                        Select Case UCase(lstrResult)
                            Case "1"

                                lSMTPClient.UseDefaultCredentials = False

                            Case "3"

                                Dim lstrLoginName As String
                                Dim lstrPassword As String

                                lstrLoginName = ""
                                lstrPassword = ""

                                lSMTPClient.UseDefaultCredentials = True

                                If pIsGlobalSMTP = False Then
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpLoginID", "", False, lstruserID)
                                Else
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")

                                End If
                                If lstrResult <> "" Then
                                    lNetCredential.UserName = lstrResult
                                End If
                                If pIsGlobalSMTP = False Then
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpPassword", "", False, lstruserID)

                                Else
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpPassword", "", False, "")

                                End If
                                If lstrResult <> "" Then
                                    lNetCredential.Password = mdlEncryption.DoDecrypt(lstrResult)
                                End If


                            Case Else

                                lSMTPClient.UseDefaultCredentials = False

                                If pIsGlobalSMTP = False Then
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpLoginID", "", False, lstruserID)
                                Else
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")

                                End If
                                If lstrResult <> "" Then
                                    lNetCredential.UserName = lstrResult
                                End If
                                If pIsGlobalSMTP = False Then
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpPassword", "", False, lstruserID)

                                Else
                                    lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "smtpPassword", "", False, "")

                                End If
                                If lstrResult <> "" Then
                                    ' The stored password is passed through
                                    ' mdlEncryption.DoDecrypt before it goes into the credential.
                                    lNetCredential.Password = mdlEncryption.DoDecrypt(lstrResult)
                                End If

                                lSMTPClient.Credentials = lNetCredential

                        End Select


                    End If
                End If
            End If

            ''>> SSL Enablement
            If pIsGlobalSMTP = False Then

                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPUSESSL", "", False, lstruserID)

            Else
                lstrResult = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), "SMTPUSESSL", "", False, "")

            End If
            ' An empty SMTPUSESSL leaves SSL off. CBool on a non-boolean, non-numeric value throws,
            ' and the outer Catch returns False.
            If lstrResult <> "" Then lSMTPClient.EnableSsl = CBool(lstrResult)
            Try
                ' A failed send returns False on both attempts, so after a failed shared attempt
                ' the caller can still try its other paths.
                lSMTPClient.Send(lMailMessage)
                Return True
            Catch ex As Exception
                If pIsGlobalSMTP = False Then
                    Return False
                Else
                    Exit Function
                End If
            End Try

        Catch ex As Exception
            If pIsGlobalSMTP = False Then
                Return False
            Else
                Return False
            End If
        Finally
            ' Finally runs on every exit, including the early Exit Function paths. The attachments
            ' are disposed before the files are deleted.
            Try
                ' lAttachment holds only the last report attachment. The other attachments,
                ' including the caller's files, are released by lMailMessage.Dispose, which
                ' disposes its whole attachment collection.
                If IsNothing(lAttachment) = False Then
                    lAttachment.Dispose()
                End If
                lMailMessage.Dispose()
                lSMTPClient.Dispose()
                ' Every exported file is deleted. Directory.Delete without recursion
                ' removes the folder only when it is empty, and any failure is ignored.
                For Each lstrExportedFile As String In lstrExportedFiles
                    If File.Exists(lstrExportedFile) Then
                        Kill(lstrExportedFile)
                    End If
                Next
                Directory.Delete(lstrRptExpPath)
            Catch ex As Exception

            End Try
        End Try
    End Function


End Module
