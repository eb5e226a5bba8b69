' Builds export files and email handoffs for Crystal reports, and names invoice attachments from a
' configurable template. gf_ConvertToExportFormat reads an invoice number out of the report's
' selection formula and asks fp_GetPDFInvoiceAttachmentSetting for a name. That function confirms
' the invoice through gp_IsInvoiceNumExists, reads the EMAIL_ATTACHMENT_INV template (or
' EMAIL_ATTACHMENT_JINV for joint invoices), and fills its {TOKEN} placeholders from one
' aggregated query. fp_RemoveSpecialCharactersFileName cleans that name before it replaces the
' Guid-based one. gp_SendReportMail parks a report in session and routes to the global email form.
' gf_CleanFileName is a separate sanitiser that substitutes characters rather than removing them
' and writes the result back through its ByRef argument.
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net.Mail
Imports System.Web
Imports Jayrock.Json


Partial Public Module mdlReports
#Region "GLOBALS (from GLOBALS.txt)"
#Region "REPORT OBJECT COLLECTION (3rd)"
#End Region
#End Region

#Region "Export Report"
    ''' <summary>
    ''' Returns True only after a completed Export; failures are swallowed and leave Nothing, which
    ''' reads as False. An empty format means PDF.
    ''' </summary>
    Function gf_ConvertToExportFormat(ByVal pRpt As ReportDocument, ByVal pFormat As String) As Boolean
        Dim dfdOptions As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions()
        Dim rptExportOptions As New ExportOptions, filepath As String

        filepath = ""
        gf_ConvertToExportFormat = Nothing
        Dim pExportFolder As String = ""
        Dim pCurrentReportFileNameExtension As String = ""

        If pFormat = "" Then
            pFormat = "PDF"
        End If
        Try
            'create an unique report
            pExportFolder = gf_GetReportExportsPhysicalFolderPath(False)
            pCurrentReportFileNameExtension = System.IO.Path.GetFileName(pRpt.FileName)
            Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(pCurrentReportFileNameExtension)
            ' A fresh Guid per call keeps exports of the same report from colliding, e.g.
            ' "Invoice.rpt" gives "Invoice_<guid>".
            fileName = fileName & "_" & Guid.NewGuid().ToString()

            Dim invNumber As String = ""

            Dim stringSeparators As String() = New String() {"AND"}

            ' The invoice number is the text after "=" in the first "AND"-separated clause of the
            ' uppercased formula. It is read only when at least two clauses exist, so a formula
            ' with one condition gives "". The value keeps any quotes and spaces, e.g. " '1001' ".
            If pRpt.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries).Length > 1 AndAlso pRpt.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                invNumber = pRpt.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
            End If

            Dim result = fp_GetPDFInvoiceAttachmentSetting(invNumber)

            If result <> "" Then
                ' The template result, once stripped of characters Windows forbids, becomes the
                ' whole base name, and the Guid suffix is dropped.
                fileName = fp_RemoveSpecialCharactersFileName(result)
            End If

            ' Every branch targets a disk file in the export folder and differs only in extension
            ' and ExportFormatType. "PDFEXPORT" behaves like "PDF".
            If pFormat = "PDF" OrElse pFormat = "PDFEXPORT" Then
                filepath = pExportFolder & "\" & fileName & ".pdf"
                Dim pdfOptions As PdfFormatOptions = ExportOptions.CreatePdfFormatOptions()
                dfdOptions.DiskFileName = filepath
                rptExportOptions.ExportDestinationOptions = dfdOptions
                rptExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                rptExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
            ElseIf pFormat = "EXCEL" Then
                filepath = pExportFolder & "\" & fileName & ".xls"
                Dim xlsOptions As ExcelFormatOptions = ExportOptions.CreateExcelFormatOptions()
                dfdOptions.DiskFileName = filepath
                rptExportOptions.ExportDestinationOptions = dfdOptions
                rptExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                rptExportOptions.ExportFormatType = ExportFormatType.Excel
            ElseIf pFormat = "DOC" Then
                filepath = pExportFolder & "\" & fileName & ".doc"
                Dim DocOptions As PdfRtfWordFormatOptions = ExportOptions.CreatePdfRtfWordFormatOptions()
                dfdOptions.DiskFileName = filepath
                rptExportOptions.ExportDestinationOptions = dfdOptions
                rptExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                rptExportOptions.ExportFormatType = ExportFormatType.WordForWindows
            ElseIf pFormat = "RTF" Then
                filepath = pExportFolder & "\" & fileName & ".rtf"
                Dim rtfOptions As EditableRTFExportFormatOptions = ExportOptions.CreateEditableRTFExportFormatOptions()
                dfdOptions.DiskFileName = filepath
                rptExportOptions.ExportDestinationOptions = dfdOptions
                rptExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                rptExportOptions.ExportFormatType = ExportFormatType.RichText
            ElseIf pFormat = "CSV" Then
                filepath = pExportFolder & "\" & fileName & ".csv"
                Dim csvOptions As CharacterSeparatedValuesFormatOptions = ExportOptions.CreateCharacterSeparatedValuesFormatOptions()
                dfdOptions.DiskFileName = filepath
                rptExportOptions.ExportDestinationOptions = dfdOptions
                rptExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                rptExportOptions.ExportFormatType = ExportFormatType.CharacterSeparatedValues
            ElseIf pFormat = "XML" Then
                filepath = pExportFolder & "\" & fileName & ".xml"
                Dim xmlOptions As XmlExportFormatOptions = ExportOptions.CreateXmlExportFormatOptions()
                dfdOptions.DiskFileName = filepath
                rptExportOptions.ExportDestinationOptions = dfdOptions
                rptExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                rptExportOptions.ExportFormatType = ExportFormatType.Xml
            End If
            'FOR GLOBAL EMAIL
            HttpContext.Current.Session.Item("FilenameWithoutExtension") = fileName
            'FOR GLOBAL EMAIL
            pRpt.Export(rptExportOptions)
            ' Set only when Export returns without throwing.
            gf_ConvertToExportFormat = True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Removes every backslash, slash, colon, asterisk, question mark, angle bracket, pipe and
    ''' double quote (Chr(34)). For Firefox it also removes spaces. For example, "Inv 1001: A/B"
    ''' becomes "Inv 1001 AB", or "Inv1001AB" under Firefox. No return type is declared, so the
    ''' String comes back as Object.
    ''' </summary>
    Private Function fp_RemoveSpecialCharactersFileName(fileName As String)
        'In Windows Sytem Special Characters Like /\:*?<>| are not allowed
        Dim arr() As Char = {"\", "/", ":", "*", "?", "<", ">", "|", Chr(34)}
        For Each item As Char In arr
            ' Replace removes every occurrence of the character, not just the first.
            If (fileName.Contains(item)) Then
                fileName = fileName.Replace(item, "")
            End If
        Next

        If gf_GetBrowserName() = "Firefox" Then
            fileName = fileName.Replace(" ", "")
        End If

        Return fileName
    End Function


    'Add function for find the existing Invoice number
    Private Function gp_IsInvoiceNumExists(pInvNum As String) As Boolean
        Dim pSq As String, pResult As String
        ' Quotes are removed from the number before it is embedded in the SQL literal, so "'1001'"
        ' is looked up as 1001.
        pSq = "SELECT COUNT(*) FROM TransactionTable WHERE TransactionInvNum='" & pInvNum.Replace("'", "") & "';"
        pResult = gf_ExecuteQueryScalar(pSq, CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection))
        ' Any scalar other than the text "0" counts as existing.
        If pResult = "0" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns "" when the number is empty, no matching transaction exists, or no template setting
    ''' is configured; otherwise it returns the filled template with "/" turned into "-". Errors
    ''' inside the Try are logged and end the filling early, so the template comes back with
    ''' whatever substitutions were already made.
    ''' </summary>
    Private Function fp_GetPDFInvoiceAttachmentSetting(ByVal pInvNumber As String) As String
        Dim pCoName As String = HttpContext.Current.Session.Item("gs_CoName")
        'Declare all the local variables need
        Dim pAttachSetting As String = ""
        Dim pSmtpOutServer As String = ""
        Dim pUserId As String = ""
        Dim pUserName As String = ""
        Dim ls_sq As String
        ' OrElse short-circuits, so an empty number never reaches the database.
        If pInvNumber = String.Empty OrElse gp_IsInvoiceNumExists(pInvNumber) = False Then
            Return ""
        End If
        Try
            'get the setting value for SMTPOUTGOINGMAILSERVER
            pSmtpOutServer = gf_GetSettings(CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")
            ' When an SMTP server setting exists, both template settings are read with an empty
            ' user id; otherwise they are read for the logged-in user.
            If pSmtpOutServer <> "" Then
                pUserId = ""
            Else
                pUserId = HttpContext.Current.Session.Item("gs_UserID")
            End If

            'Get the setting value for EMAIL_ATTACHMENT_INV
            pAttachSetting = gf_GetSettings(CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection), "EMAIL_ATTACHMENT_INV", "", False, pUserId)

            If (pAttachSetting = "") Then
                Return ""
            End If

            ' The user id SUPERVISOR, in any letter case, skips the Employee lookup and uses the
            ' literal name. Other users get "First Last" from Employee, with quotes doubled for
            ' the SQL literal.
            If HttpContext.Current.Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                pUserName = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName FROM Employee WHERE EmployeeID='" & CStr(HttpContext.Current.Session.Item("gs_UserID")).Replace("'", "''") & "';", CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection))
            Else
                pUserName = "SUPERVISOR"
            End If

            Dim ojDataReader As IDataReader = Nothing
            ls_sq = ""

            Dim pClientNameSql As String = "", pClientManagerSql As String = ""
            Dim pClientName As String = "", pProjectManager As String = "", pClientID As String = "", pClientManager As String = "", pInvoiceDate As String = "", pInvoiceAmount As String = "", pClientCompany As String = ""
            Dim pProjectID As String = "", pProjectName As String = "", pProjectManagerID As String = "", pClientManagerID As String = ""
            Dim pJointInv As String = ""
            ' Name concatenation differs by provider: SQL Server uses ISNULL and Access uses
            ' IIF(ISNULL(...)). In both, a missing first name adds no trailing space, so a NULL
            ' first name with last name "Lee" gives "Lee".
            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                pClientNameSql = "ISNULL(MAX(ClientFName) + ' ','') + ISNULL(MAX(ClientLName),'') AS ClientName, ISNULL(MAX(EmpFName) + ' ','')+ ISNULL(MAX(EmpLName),'') AS ProjectManager"
                ' pClientManagerSql starts empty, so the result is just the leading space and the
                ' expression.
                pClientManagerSql = pClientManagerSql & " ISNULL(MAX(CliEmpFName) + ' ','')+ ISNULL(MAX(CliEmpLName),'') AS ClientManager"
            Else
                'Access database
                pClientNameSql = "IIF(ISNULL(MAX(ClientFName)),'',MAX(ClientFName) + ' ') + IIF(ISNULL(MAX(ClientLName)),'',MAX(ClientLName)) AS ClientName,IIF(ISNULL(MAX(EmpFName)),'',MAX(EmpFName) + ' ') + IIF(ISNULL(MAX(EmpLName)),'',MAX(EmpLName)) AS ProjectManager"
                pClientManagerSql = pClientManagerSql & " IIF(ISNULL(MAX(CliEmpFName)),'',MAX(CliEmpFName) + ' ') + IIF(ISNULL(MAX(CliEmpLName)),'',MAX(CliEmpLName)) AS ClientManager"
            End If

            ' Every column is wrapped in MAX or SUM, so the query returns one row summarising all
            ' transaction lines of the invoice. InvoiceAmount is the SUM of the bill amounts of
            ' lines whose PayID is NULL.
            ls_sq = "SELECT MAX(Project.ProjectID) AS ProjectID ,MAX(Project.ProjectName) AS ProjectName," & _
            " MAX(Cli.ClientID) AS ClientID," & pClientNameSql & "," & pClientManagerSql & ",MAX(Cli.ClientCompany) AS ClientCompany," & _
            " SUM(TransactionInvBillAmt) AS InvoiceAmount,MAX(TransactionTable.InvoiceDate) AS InvoiceDate," & _
            " MAX(Cli.EmployeeID) AS ClientManagerID, MAX(Project.EmployeeID) AS ProjectManagerID "

            ' JointInv is read as MAX over the lines, so one joint line marks the whole invoice as
            ' joint.
            ls_sq = ls_sq & " ,MAX(TransactionJointInv) AS JointInv "

            ' Cli joins each client to its managing employee through a LEFT JOIN, so clients
            ' without a manager still match. The nested parentheses are the multi-join form Access
            ' requires.
            ls_sq = ls_sq & " FROM ((Project " & _
            "INNER JOIN TransactionTable ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN " & _
            "(SELECT C.*,E.EmpFName  AS CliEmpFName , E.EmpLName  as CliEmpLName FROM Client C LEFT JOIN Employee E ON C.EmployeeID=E.EmployeeID) Cli"
            ls_sq = ls_sq & " ON Project.ClientID=Cli.ClientID) INNER JOIN Employee ON Project.EmployeeID=Employee.EmployeeID  "
            ' Only lines with a NULL PayID count. Quotes are stripped from the number, as in the
            ' existence check.
            ls_sq = ls_sq & " WHERE TransactionInvNum='" & pInvNumber.Replace("'", "") & "' AND PayID IS NULL;"

            Try
                ojDataReader = gf_ExecuteReader(ls_sq, CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection))

                ' Without a GROUP BY, the aggregates produce one row even when no line matches,
                ' with NULLs that the DBNull checks turn into "" values.
                While ojDataReader.Read()
                    If IsDBNull(ojDataReader.Item("ProjectID")) = False Then
                        pProjectID = ojDataReader.Item("ProjectID").ToString
                    End If
                    If IsDBNull(ojDataReader.Item("ProjectName")) = False Then
                        pProjectName = ojDataReader.Item("ProjectName").ToString
                    End If

                    If IsDBNull(ojDataReader.Item("ProjectManager")) = False Then
                        pProjectManager = ojDataReader.Item("ProjectManager").ToString
                    End If
                    If IsDBNull(ojDataReader.Item("ProjectManagerID")) = False Then
                        pProjectManagerID = ojDataReader.Item("ProjectManagerID").ToString
                    End If
                    If IsDBNull(ojDataReader.Item("ClientID")) = False Then
                        pClientID = ojDataReader.Item("ClientID").ToString
                    End If

                    If IsDBNull(ojDataReader.Item("ClientName")) = False Then
                        pClientName = ojDataReader.Item("ClientName").ToString
                    End If

                    If IsDBNull(ojDataReader.Item("ClientCompany")) = False Then
                        pClientCompany = ojDataReader.Item("ClientCompany").ToString
                    End If

                    If IsDBNull(ojDataReader.Item("ClientManager")) = False Then
                        pClientManager = ojDataReader.Item("ClientManager").ToString
                    End If

                    If IsDBNull(ojDataReader.Item("ClientManagerID")) = False Then
                        pClientManagerID = ojDataReader.Item("ClientManagerID").ToString
                    End If

                    If IsDBNull(ojDataReader.Item("InvoiceAmount")) = False Then
                        pInvoiceAmount = ojDataReader.Item("InvoiceAmount").ToString
                    End If
                    If IsDBNull(ojDataReader.Item("InvoiceDate")) = False Then
                        ' The date part is assigned to a String, so it takes the current culture's
                        ' short date form without a time.
                        pInvoiceDate = CDate(ojDataReader.Item("InvoiceDate").ToString).Date
                    End If

                    If IsDBNull(ojDataReader.Item("JointInv")) = False Then
                        pJointInv = ojDataReader.Item("JointInv").ToString
                    End If
                End While
            Catch ex As Exception
                ' Read errors are logged without stopping, so the placeholders below are filled
                ' with whatever values were read before the failure.
                gp_ExceptionHandler(ex, False)
            Finally
                ' The reader is closed in Finally, so the connection from session "CnGlobal" is
                ' freed even when reading fails.
                gp_CloseReader(ojDataReader)
            End Try

            'added Jan 08,2014
            If pJointInv <> "" AndAlso pJointInv <> "0" Then
                ' For a joint invoice the template is swapped for EMAIL_ATTACHMENT_JINV. If that
                ' setting is empty, the final result is "".
                pAttachSetting = gf_GetSettings(CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection), "EMAIL_ATTACHMENT_JINV", "", False, pUserId)
            End If

            ' Project tokens depend on JointInv. "" or "0" inserts the project ID with colons
            ' turned into spaces, and "-1" or "1" blanks the token. Any other value leaves
            ' "{PROJECTID}" in place.
            If pAttachSetting.Contains("{PROJECTID") Then
                If pJointInv = "" OrElse pJointInv = "0" Then
                    pAttachSetting = pAttachSetting.Replace("{PROJECTID}", pProjectID.Replace(":", " "))
                ElseIf pJointInv = "-1" OrElse pJointInv = "1" Then
                    pAttachSetting = pAttachSetting.Replace("{PROJECTID}", "")
                End If
            End If

            ' Follows the same JointInv rule as the project ID, without the colon replacement.
            If pAttachSetting.Contains("{PROJECTNAME") Then
                If pJointInv = "" OrElse pJointInv = "0" Then
                    pAttachSetting = pAttachSetting.Replace("{PROJECTNAME}", pProjectName)
                ElseIf pJointInv = "-1" OrElse pJointInv = "1" Then
                    pAttachSetting = pAttachSetting.Replace("{PROJECTNAME}", "")
                End If
            End If

            ' Each Replace matches the full token including its closing brace, so replacing
            ' {PROJECTMANAGER} first does not touch {PROJECTMANAGERID}, and the order of these
            ' blocks does not matter.
            If pAttachSetting.Contains("{PROJECTMANAGER") Then
                pAttachSetting = pAttachSetting.Replace("{PROJECTMANAGER}", pProjectManager)
            End If

            If pAttachSetting.Contains("{PROJECTMANAGERID") Then
                pAttachSetting = pAttachSetting.Replace("{PROJECTMANAGERID}", pProjectManagerID)
            End If

            If pAttachSetting.Contains("{CLIENTID") Then
                pAttachSetting = pAttachSetting.Replace("{CLIENTID}", pClientID)
            End If

            If pAttachSetting.Contains("{CLIENTNAME") Then
                pAttachSetting = pAttachSetting.Replace("{CLIENTNAME}", pClientName)
            End If

            If pAttachSetting.Contains("{CLIENTCOMPANY") Then
                pAttachSetting = pAttachSetting.Replace("{CLIENTCOMPANY}", pClientCompany)
            End If

            ' {CLIENTMANAGER} and {CLIENTMANAGERID} are replaced independently, like the project
            ' manager pair, because the closing brace is part of each token.
            If pAttachSetting.Contains("{CLIENTMANAGER") Then
                pAttachSetting = pAttachSetting.Replace("{CLIENTMANAGER}", pClientManager)
            End If
            If pAttachSetting.Contains("{CLIENTMANAGERID") Then
                pAttachSetting = pAttachSetting.Replace("{CLIENTMANAGERID}", pClientManagerID)
            End If

            If pAttachSetting.Contains("{INVOICE_NUMBER") Then
                ' The raw number from the selection formula is trimmed and unquoted, e.g. " '1001'
                ' " becomes "1001".
                pAttachSetting = pAttachSetting.Replace("{INVOICE_NUMBER}", pInvNumber.Trim.Replace("'", ""))
            End If
            If pAttachSetting.Contains("{INVOICE_AMOUNT") Then
                pAttachSetting = pAttachSetting.Replace("{INVOICE_AMOUNT}", pInvoiceAmount)
            End If
            If pAttachSetting.Contains("{INVOICE_DATE") Then
                pAttachSetting = pAttachSetting.Replace("{INVOICE_DATE}", pInvoiceDate)
            End If
            If pAttachSetting.Contains("{TODAY_DATE") Then
                ' Today is turned into text by the current culture. Slashes in that text become
                ' "-" after the Try.
                pAttachSetting = pAttachSetting.Replace("{TODAY_DATE}", Today)
            End If
            If pAttachSetting.Contains("{CURRENT_TIME") Then
                ' The colon becomes a space so the time can sit in a file name, e.g. "3:45 PM"
                ' becomes "3 45 PM".
                pAttachSetting = pAttachSetting.Replace("{CURRENT_TIME}", Now.ToShortTimeString.Replace(":", " "))
            End If
            If pAttachSetting.Contains("{LOGGED_USER_NAME") Then
                pAttachSetting = pAttachSetting.Replace("{LOGGED_USER_NAME}", pUserName)
            End If

            If pAttachSetting.Contains("{COMPANY_NAME") Then
                pAttachSetting = pAttachSetting.Replace("{COMPANY_NAME}", pCoName)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try

        If pAttachSetting <> "" Then
            ' Turns slashes into "-" so date separators stay in the name instead of being deleted
            ' by fp_RemoveSpecialCharactersFileName.
            pAttachSetting = pAttachSetting.Replace("/", "-")
        End If

        Return pAttachSetting
    End Function

    ''' <summary>
    ''' Maps PDF, EXCEL and WORD to "0", "1" and "2"; other values pass through with a ".pdf"
    ''' extension. It either queues the report for one combined email or stores it in session and
    ''' opens or transfers to frmGlobalEmail.aspx. Exceptions end it silently.
    ''' </summary>
    Private Sub gp_SendReportMail(pReportDoc As ReportDocument, pFormat As String, pTo As String, pSubject As String, Optional ByVal InvoiceNum As String = "", Optional ByVal ReportType As String = "REPORT", Optional ByVal OpenGlobalEmailForm As Boolean = False)
        Dim pExport As String, pFilenameInEmail As String = "", pReport As String = "", pFile_ext As String = ".pdf"
        Dim pName As String = "", pSqlEmail As String = ""
        Try
            pExport = pFormat
            Select Case pExport
                Case "PDF"
                    pFormat = "0"
                Case "EXCEL"
                    pFormat = "1"
                    pFile_ext = ".xls"
                Case "WORD"
                    pFormat = "2"
                    pFile_ext = ".doc"
            End Select
            'FOR GLOBAL EMAIL
            If gbAttachInvtoSingleEmail = True Then
                ' Single-email mode only collects the report in the shared g_ReportObject list and
                ' records the recipient; the combined send relies on both.
                g_ReportObject.Add(pReportDoc)
                HttpContext.Current.Session.Item("EmailTo") = pTo
            Else
                pReport = pReportDoc.FileName.Substring(pReportDoc.FileName.LastIndexOf("\") + 1)
                ' The email file name is the text between the last backslash and the last dot plus
                ' the format's extension, e.g. "C:\R\Inv.rpt" with WORD gives "Inv.doc".
                pFilenameInEmail = pReportDoc.FileName.Substring(pReportDoc.FileName.LastIndexOf("\") + 1, pReportDoc.FileName.LastIndexOf(".") - 1 - pReportDoc.FileName.LastIndexOf("\")) & pFile_ext

                'FOR GLOBAL EMAIL
                pName = ""
                pSqlEmail = "SELECT ReportName FROM ReportList WHERE ReportFileName = '" & pReport.Replace("'", "''") & "';"

                pName = gf_ExecuteQueryScalar(pSqlEmail, CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection))
                Dim CurrentReportFullfileName As String = ""
                Dim pSessionTempString As String = ""
                'added Jun 26,2014
                HttpContext.Current.Session.Item("UniqueKeyInvoice") += 1
                ' The incremented session counter gives each handoff its own session key, e.g.
                ' "TempSession4", so separate email windows do not overwrite each other's report.
                pSessionTempString = "TempSession" & HttpContext.Current.Session.Item("UniqueKeyInvoice")
                'END
                If pReportDoc.FileName <> "" Then
                    CurrentReportFullfileName = pReportDoc.FileName.Substring(pReportDoc.FileName.LastIndexOf("\") + 1)
                    'Add or update the current reportdocument session
                    HttpContext.Current.Session.Item("RptInEmail") = pReportDoc
                    HttpContext.Current.Session.Item(pSessionTempString) = pReportDoc
                    'End
                Else
                    ' With no file name on the document, the name and "RptInEmail" come from the
                    ' session's "currentReport". The numbered key sent in the query is not stored
                    ' in this branch.
                    CurrentReportFullfileName = CType(HttpContext.Current.Session.Item("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.Substring(CType(HttpContext.Current.Session.Item("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.LastIndexOf("\") + 1)
                    HttpContext.Current.Session.Item("RptInEmail") = CType(HttpContext.Current.Session.Item("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                End If
                ' Every value is URL-encoded. pReportType is fixed to INVOICE, and ".pdf" and
                ' ".xls" are removed from FileName.
                Dim pEmailQuery As String = "EmailType=" & HttpUtility.UrlEncode(pFormat) & _
                                                    "&EasyName=" & HttpUtility.UrlEncode(pName) & _
                                                    "&FileName=" & HttpUtility.UrlEncode(pFilenameInEmail.Replace(".pdf", "").Replace(".xls", "")) & _
                                                    "&ReportDoc=" & HttpUtility.UrlEncode(pSessionTempString) & _
                                                    "&EmailTo=" & HttpUtility.UrlEncode(pTo) & _
                                                    "&pSubject=" & HttpUtility.UrlEncode(pSubject) & _
                                                    "&pInvNumber=" & HttpUtility.UrlEncode(InvoiceNum) & _
                                                    "&pReportType=INVOICE" & _
                                                    "&FullFileName=" & HttpUtility.UrlEncode(CurrentReportFullfileName)
                If OpenGlobalEmailForm Then
                    ' The popup path is relative to the current page; JavaScriptStringEncode keeps
                    ' the query inside the quoted window.open argument.
                    HttpContext.Current.Response.Write("<script language=Javascript>var nwnd=window.open('frmGlobalEmail.aspx?" & HttpUtility.JavaScriptStringEncode(pEmailQuery) & _
                                                    "','', 'status=0,top=300,left=250,toolbar=0,height=450,scrollbars=0,resizable=0, width=563,scrollbars=0,resizable=0');</script>")
                Else
                    ' Server.Transfer raises ThreadAbortException to end the request, and the
                    ' runtime raises it again after the Catch.
                    HttpContext.Current.Server.Transfer("ReportCenter/frmGlobalEmail.aspx?" & pEmailQuery)
                End If
                'END'

            End If
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Trims the name and replaces backslash and slash with "-", double quote with nothing, and
    ''' colon, asterisk, question mark, angle brackets, pipe and single quote with a space. "a:b/c"
    ''' becomes "a b-c". The ByRef argument is overwritten with the result, which is also returned
    ''' as Object.
    ''' </summary>
    Public Function gf_CleanFileName(ByRef pFolderOrFileName As String)
        ' On Error Resume Next lets a Nothing argument pass every failing line, so the caller's
        ' variable ends up Nothing instead of an exception being raised.
        On Error Resume Next
        Dim lsReturn As String
        'Remove all undesirable characters from the file name
        lsReturn = pFolderOrFileName.Trim
        lsReturn = lsReturn.Replace("\", "-")
        lsReturn = lsReturn.Replace("/", "-")
        lsReturn = lsReturn.Replace(":", " ")
        lsReturn = lsReturn.Replace("*", " ")
        lsReturn = lsReturn.Replace("?", " ")
        lsReturn = lsReturn.Replace(Chr(34), "")
        lsReturn = lsReturn.Replace("<", " ")
        lsReturn = lsReturn.Replace(">", " ")
        lsReturn = lsReturn.Replace("|", " ")
        ' Single quotes become spaces here, so a cleaned name can go into a quoted SQL or script
        ' literal.
        lsReturn = lsReturn.Replace("'", " ")

        pFolderOrFileName = lsReturn
        Return pFolderOrFileName
    End Function
End Module
