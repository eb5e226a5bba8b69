#Region "Imports" 

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Security
Imports System.Configuration.ConfigurationManager
Imports GaltaRo.mdlGProc
Imports GaltaRo.mdlGDataAccess
Imports GaltaRo.mdlWebUI
Imports GaltaRo.mdlReports
#End Region 'Imports

Partial Public Class GlobalEmail
    Inherits System.Web.UI.Page

#Region "Form Specific Variables" 
    ''' <summary>
    ''' Holds "PDF", "EXCEL" or "WORD", set on first load from the EmailType query value (0, 1 or
    ''' 2). fp_CreateReportAttachment reads it to pick the export format and file extension. Any
    ''' other EmailType, or none, leaves it Nothing.
    ''' </summary>
    Dim f_EmailFormat As String
    ''' <summary>
    ''' The one report exported when reports are not being combined into a single email. It is taken
    ''' from the session key named by ReportDoc, or from "RptInEmail" when ReportDoc is absent.
    ''' </summary>
    Dim f_ReportObj As ReportDocument
    ''' <summary>
    ''' In single-email mode, fp_SetCustomSubjectAndAttachments adds one base file name per report,
    ''' in the same order as g_ReportObject. The export loop then reads these names by a running
    ''' index. Send and Cancel both clear the list.
    ''' </summary>
    Public f_AttachmentName As New ArrayList
    ''' <summary>
    ''' Holds the most recent attachment built in the export loop; each one is also stored in the
    ''' session list that fp_SendMail reads.
    ''' </summary>
    Dim lObjAttachment As System.Net.Mail.Attachment = Nothing

#End Region 'Form Specific Variables

#Region "Form Events"
    ''' <summary>
    ''' One page handles three kinds of request. A form post with hid_f = "1" is the answer to the
    ''' linked-file prompt. A request carrying ExportFile is a download of an exported report.
    ''' Anything else is the normal first load or postback of the email form.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lstrDefaultCCMail As String
        Dim lstrDefaultBCCMail As String

        'Set the Report Names list
        Dim lstrReportArray() As String = {"Statement(by project).rpt", "Statement(by project) Complete.rpt", "Statement(by client).rpt", "Statement(by client) Complete.rpt", "Statement(detail).rpt"}
        ' Array.BinarySearch needs a sorted array, so the statement report names are sorted before
        ' any lookup against them.
        Array.Sort(lstrReportArray)
        ' fp_Build_Automatic_Attachments writes the user's answer to its confirm prompt into
        ' hid_f. A "1" means the user accepted, so only the linked files are attached and the rest
        ' of the load is skipped.
        If Request.Form.Item("hid_f") <> Nothing Then
            If Request.Form.Item("hid_f") = "1" Then
                Call fp_Build_Automatic_Attachments(Request.Params("pInvNumber"), txtAttachment)
                Exit Sub
            End If
        End If
        ' The download links built in fp_CreateReportAttachment point back to this page with
        ' ExportFile, ExportType and FileName. Such a request only streams the file and returns.
        If Request.QueryString("ExportFile") <> Nothing Then
            fp_DownloadReportExport(Request.QueryString("ExportFile"), Request.QueryString("ExportType"), Request.QueryString("FileName"))
            Exit Sub
        End If

        If Not Page.IsPostBack Then
            ' The banner is flushed at once so the browser shows it during the slow report export.
            ' The scripts registered at the end of the first load hide it again.
            Response.Write("<center><div id='LoadingDiv'  Style='top:100px;background-color: #FF9933;color: White;font-size: large;border: dotted 1px White;padding: 9px;margin-left: auto;margin-right: auto;'> Processing Request... Please Wait! </div></center>")
            Response.Flush()
            'Set Subject ,Attachment and Message
            txtSubject.Text = Request.QueryString("EasyName")

            ' The default message is chosen by the report file name after the last backslash. A
            ' name ending in .RPC uses the per-user key "<USERID>_EMAIL_MESSAGE". A listed
            ' statement name uses the "...STATEMENTS" key, and any other report uses "...REPORTS".
            ' For example, user ab12 emailing "C:\R\Statement(detail).rpt" reads
            ' "AB12_EMAIL_MESSAGESTATEMENTS". This lookup is case-sensitive, unlike the one in
            ' fp_SetCustomSubjectAndAttachments.
            If Not Request.QueryString("FullFileName") = Nothing Then
                If Request.QueryString("FullFileName").Substring(Request.QueryString("FullFileName").LastIndexOf("\") + 1).ToUpper.EndsWith(".RPC") Then
                    txtMessage.Text = gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGE", "", True, "")
                ElseIf Array.BinarySearch(lstrReportArray, Request.QueryString("FullFileName").Substring(Request.QueryString("FullFileName").LastIndexOf("\") + 1)) > -1 Then
                    txtMessage.Text = gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGESTATEMENTS", "", True, "")
                Else
                    txtMessage.Text = gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGEREPORTS", "", True, "")
                End If
            End If
            ' Stored message text is passed through CRTF2Text only when a setting returned
            ' something. An empty setting leaves the box empty.
            If txtMessage.Text <> "" Then
                txtMessage.Text = CRTF2Text(txtMessage.Text)
            End If

            ' The client returns false when both To and CC are empty, which cancels the postback.
            ' fp_SendMail repeats the same check on the server.
            lnkSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")
            lnkCancel.Attributes.Add("onclick", "javascript:window.close();")

            ' Opens the upload popup with an empty ID and Type=EMAIL. The chosen file comes back
            ' through the AttachmentTempName hidden field and is handled on the next postback.
            Dim lstrOnClickAttachment As String = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?ID=" & "&Type=EMAIL" & "'"

            lstrOnClickAttachment += ",'FileUpload',"
            lstrOnClickAttachment += "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=460, "
            lstrOnClickAttachment += "Height = 220 '); Nwnd.focus();return false;"
            lnkAttach.Attributes.Add("onclick", lstrOnClickAttachment)
            ' The invoice number becomes a suffix on the "DynamicControls" session key, so each
            ' invoice's list of uploaded-file checkboxes is stored separately. With no pInvNumber
            ' the suffix is empty. The list is reset on every fresh load.
            ViewState("UniqueKeyInvoice") = ""
            If Not (IsNothing(Request.Params("pInvNumber"))) Then
                ViewState("UniqueKeyInvoice") = Request.Params("pInvNumber")
            End If
            Session("DynamicControls" & ViewState("UniqueKeyInvoice")) = Nothing
            ' The default CC and BCC from the SMTP settings fill the boxes only when a value is
            ' set.
            lstrDefaultCCMail = gf_GetSettings(Session("cnGlobal"), "SMTP_EMAIL_CC", "", False, "")
            If lstrDefaultCCMail <> "" Then
                txtCC.Text = lstrDefaultCCMail
            End If
            lstrDefaultBCCMail = gf_GetSettings(Session("cnGlobal"), "SMTP_EMAIL_BCC", "", False, "")
            If lstrDefaultBCCMail <> "" Then
                txtBCC.Text = lstrDefaultBCCMail
            End If
        Else
            ' The hidden field carries the uploaded path with "%2F" in place of backslashes. It is
            ' decoded and must resolve inside the session's linked files folder before it becomes
            ' a checkbox attachment.
            If Not (AttachmentTempName.Value = "") AndAlso ff_IsInLinkedFilesFolder(AttachmentTempName.Value.Replace("%2F", "\")) Then
                Call fp_AddAttachments(AttachmentTempName.Value)
            End If
        End If

        If Not Me.Page.IsPostBack Then 'check for postback
            ' EmailType fixes the export format. Unless reports are being combined into one email,
            ' it also sets the attachment name to FileName plus the matching extension, e.g.
            ' FileName=Sales with EmailType=1 gives "Sales.xls".
            If Request.QueryString("EmailType") IsNot Nothing Then
                'For PDF
                Select Case Request.QueryString("EmailType")
                    Case "0"
                        f_EmailFormat = "PDF"
                        If gbAttachInvtoSingleEmail = False Then
                            txtAttachment.Text = Request.QueryString("FileName") & ".pdf" 'set attachment file name of report
                        End If
                        'For XLS
                    Case "1"
                        f_EmailFormat = "EXCEL"
                        If gbAttachInvtoSingleEmail = False Then
                            txtAttachment.Text = Request.QueryString("FileName") & ".xls" 'set attachment file name of report
                        End If
                        'For DOC
                    Case "2"
                        f_EmailFormat = "WORD"
                        If gbAttachInvtoSingleEmail = False Then
                            txtAttachment.Text = Request.QueryString("FileName") & ".doc" 'set attachment file name of report
                        End If
                End Select
            End If
            ' In single-report mode the report comes from session. In combined mode each report
            ' already queued in g_ReportObject is processed in turn, which fills f_AttachmentName
            ' in queue order.
            If gbAttachInvtoSingleEmail = False Then
                If Request.QueryString("ReportDoc") IsNot Nothing Then
                    f_ReportObj = CType(Session(Request.QueryString("ReportDoc")), ReportDocument)

                    'To address and Subject line passed by the calling page
                    Dim pEmailTo As String = If(Request.Params("EmailTo") Is Nothing, "", Request.Params("EmailTo").Trim())
                    Dim pSubject As String = If(Request.Params("pSubject") Is Nothing, "", Request.Params("pSubject").Trim())
                    If Not IsPostBack Then
                        txtTo.Text = pEmailTo
                        txtSubject.Text = pSubject
                    Else
                        If txtTo.Text = "" And pEmailTo <> "" Then
                            txtTo.Text = pEmailTo
                        End If
                        If txtSubject.Text = "" And pSubject <> "" Then
                            txtSubject.Text = pSubject
                        End If
                    End If
                Else
                    f_ReportObj = CType(Session("RptInEmail"), ReportDocument)
                End If
                'Set Subject & Attachment
                Call fp_SetCustomSubjectAndAttachments(f_ReportObj, lstrReportArray)
            Else ' If the user choose to attach all Invoices in one single email 
                For Each lstrReportObject As Object In g_ReportObject
                    Call fp_SetCustomSubjectAndAttachments(lstrReportObject, lstrReportArray)
                Next
                ' In combined mode only a non-empty EmailTo query value fills the To box.
                If Request.QueryString("EmailTo") IsNot Nothing Then
                    If Request.QueryString("EmailTo") <> "" Then
                        txtTo.Text = Request.QueryString("EmailTo")
                    End If
                End If

            End If
            ' Only invoice reports with a number trigger the linked-file lookup, which on this
            ' first pass only asks the user through the confirm prompt.
            If Not IsPostBack Then
                If Not IsNothing(Request.Params("pInvNumber")) _
                    AndAlso Request.Params("pInvNumber") <> "" _
                    AndAlso Request.Params("pReportType") = "INVOICE" Then
                    Call fp_Build_Automatic_Attachments(Request.Params("pInvNumber"), txtAttachment)
                End If
            End If
            ' Exports happen on each fresh load and never on postbacks. Files from an earlier load
            ' are therefore reused until Send or Cancel deletes them.
            fp_CreateReportAttachment()
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "RemoveLoadingDiv", "<script language=Javascript> document.getElementById('LoadingDiv').style.visibility = 'hidden';document.getElementById('LoadingDiv').style.display = 'none'; </script>")
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "RemoveLoadingDivC", "<script language=Javascript> document.getElementById('LoadingDivC').style.visibility = 'hidden';document.getElementById('LoadingDivC').style.display = 'none'; </script>")
        End If 'check for postback
    End Sub

#End Region 'Form Events

#Region "Form Subroutines"
    ''' <summary>
    ''' Works out what kind of report this is and asks gf_BuildEmailElements for the subject (index
    ''' 0), attachment base name (index 1) and message (index 2). Those are written into the form,
    ''' or in combined mode the name is added to f_AttachmentName. A Nothing report is skipped.
    ''' </summary>
    Private Sub fp_SetCustomSubjectAndAttachments(ByRef pReportObj As ReportDocument, ls_Array() As String)
        If pReportObj Is Nothing Then Exit Sub 'Handle non-selected reports
        Dim lstrCurrentReportName As String = ""
        Dim lstrInvoiceNumber As String = ""
        Dim lstrClientCode As String = ""
        Dim lstrCurrentClientName As String = ""

        Array.Sort(ls_Array)

        'Build Custom Subject & Set Report Attachments


        'AND condition from invoice screen
        If pReportObj.FileName.Substring(pReportObj.FileName.LastIndexOf("\") + 1).ToUpper.EndsWith(".RPC") Then
            lstrCurrentReportName = "INVOICE"
            Dim lstr_strings() As String = {"AND"}
            If pReportObj.RecordSelectionFormula.ToUpper.Split(lstr_strings, StringSplitOptions.RemoveEmptyEntries).Length > 1 Then
                If pReportObj.RecordSelectionFormula.ToUpper.Split(lstr_strings, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                    lstrInvoiceNumber = pReportObj.RecordSelectionFormula.ToUpper.Split(lstr_strings, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
                End If
            End If
            'Check if it is Statement report. Note: UC statement reports have .rpt instead of .rpc extention to avoid ClientMaintEntry permission.
        ElseIf Array.BinarySearch(ls_Array, pReportObj.FileName.Substring(pReportObj.FileName.LastIndexOf("\") + 1).ToString, New CaseInsensitiveComparer) > -1 Then
            lstrCurrentReportName = "STATEMENT"
        Else
            lstrCurrentReportName = "REPORT"
            Try
                ' This keeps the leading backslash. When the path has no backslash, LastIndexOf
                ' gives -1 and Substring throws, so the catch resets both client values.
                lstrCurrentClientName = pReportObj.FileName.Substring(pReportObj.FileName.LastIndexOf("\", StringComparison.Ordinal))
                Dim lstr_stringsClient() As String = {"AND"}
                If pReportObj.RecordSelectionFormula.ToUpper.Split(lstr_stringsClient, StringSplitOptions.RemoveEmptyEntries).Length > 1 Then
                    If pReportObj.RecordSelectionFormula.ToUpper.Split(lstr_stringsClient, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                        lstrClientCode = pReportObj.RecordSelectionFormula.ToUpper.Split(lstr_stringsClient, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
                    End If
                End If
            Catch ex As Exception 'Handle reports not in cal month
                lstrClientCode = ""
                lstrCurrentClientName = ""
            End Try

            Try
                ' A file name containing "PURCHASE ORDER" changes the kind to PO. If the formula
                ' filters on PONumber, everything after its first "=" becomes the number.
                If lstrCurrentClientName.ToUpper.Contains("PURCHASE ORDER") Then
                    lstrCurrentReportName = "PO"
                    If pReportObj.RecordSelectionFormula.Contains("{PurchaseOrder.PONumber} =") Then
                        lstrInvoiceNumber = pReportObj.RecordSelectionFormula.Split("=")(1)
                    End If
                End If
            Catch exVoid As Exception 'Handle non-selected reports
            End Try
        End If

        Dim lstrMessage(3) As String
        lstrMessage = gf_BuildEmailElements(lstrCurrentReportName, lstrInvoiceNumber, "")

        'Invoice # for subject, attachment name and invoice # at the beginning of the attachment name
        If gbAttachInvtoSingleEmail Then
            lstrMessage = gf_BuildEmailElements(lstrCurrentReportName, lstrInvoiceNumber, "")
            If lstrMessage(0) = Nothing Then
                txtSubject.Text = "Invoices from " & Trim(System.Web.HttpContext.Current.Session("gs_CoName") & "")
            Else
                txtSubject.Text = lstrMessage(0)
            End If
            If lstrMessage(1) = Nothing Then
                f_AttachmentName.Add(pReportObj.FileName.Substring(pReportObj.FileName.LastIndexOf("\") + 1).Replace(".rpc", ""))
            Else
                f_AttachmentName.Add(lstrMessage(1))
            End If

            If lstrMessage(2) <> "" Then
                txtMessage.Text = lstrMessage(2)
            End If
            Dim lstrGroupName As String = pReportObj.FileName.Substring(pReportObj.FileName.LastIndexOf("\") + 1).Replace(".rpc", ".pdf")

            ' Shows a summary instead of a single name. For example, three queued reports from
            ' "Invoice.rpc" show "3 Attachments of Invoice.pdf".
            txtAttachment.Text = g_ReportObject.Count.ToString & " Attachments of " & lstrGroupName

        ElseIf txtAttachment.Text <> "" Then

            ' The extension already in the attachment box is kept and joined to the built base
            ' name. For example, "Sales.pdf" with base name "INV 1001" becomes "INV 1001.pdf".
            Dim lstrExt As String = txtAttachment.Text.Substring(txtAttachment.Text.LastIndexOf("."))
            If Not lstrMessage Is Nothing AndAlso lstrMessage.Length <> 0 Then
                If lstrMessage(0) <> "" Then
                    txtSubject.Text = lstrMessage(0)
                End If
                If lstrMessage(1) <> "" Then
                    txtAttachment.Text = lstrMessage(1) & lstrExt
                End If

                ' The built message replaces the text only while hdnChangeInMailMsg holds "false",
                ' so text the client has flagged as changed is kept.
                If lstrMessage(2) <> "" AndAlso hdnChangeInMailMsg.Value = "false" Then
                    txtMessage.Text = lstrMessage(2)
                End If
            End If

            Dim lstrFileNameEL As String = txtAttachment.Text.Substring(0, txtAttachment.Text.LastIndexOf("."))
        End If

    End Sub

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        Call fp_SendMail()
    End Sub

    ''' <summary>
    ''' Exports each queued report to a file in the ReportExports folder and adds a download link
    ''' for it. It records each Attachment and its path in Session("ReportAttachment") for
    ''' fp_SendMail and fp_CloseScreen. In single-report mode, f_ReportObj is queued first so both
    ''' modes share one loop.
    ''' </summary>
    Private Sub fp_CreateReportAttachment()
        Dim lrptReport As New ReportDocument
        Dim fstrDestinationType As String
        Dim fstrDestinationFormat As String
        Dim lobjDiskOpts As DiskFileDestinationOptions
        Dim lobjEOpts As ExportOptions
        Dim lstrFileName As String
        Dim lstrFullFileNamePath As String
        Dim larrlstReportAttachment As ArrayList
        Try
            larrlstReportAttachment = New ArrayList
            'Set Destination Format (PDF, Excel or Word)
            fstrDestinationFormat = "PDF"
            ' The extension keeps a leading dot. With an unset format the value stays "PDF"
            ' without a dot, and the export below takes its Word branch.
            Select Case f_EmailFormat
                Case "PDF"
                    fstrDestinationFormat = ".pdf"
                Case "EXCEL"
                    fstrDestinationFormat = ".xls"
                Case "WORD"
                    fstrDestinationFormat = ".doc"
            End Select
            'Set file path to exports directory (ReportExports)
            lobjDiskOpts = ExportOptions.CreateDiskFileDestinationOptions
            lobjEOpts = New ExportOptions
            fstrDestinationType = ""
            lstrFullFileNamePath = ""

            lstrFullFileNamePath = gf_GetReportExportsPhysicalFolderPath(True)

            Try
                ' When the folder cannot be created, the response ends with a permissions message
                ' and nothing is exported.
                If Not System.IO.Directory.Exists(lstrFullFileNamePath) Then
                    System.IO.Directory.CreateDirectory(lstrFullFileNamePath)
                End If
            Catch exIO As Exception
                Dim strErrMsg As String = ""
                strErrMsg = "Report export request was denied by your server.<BR>"
                strErrMsg &= "It seems ReportExports folder is not given proper permissions on your web server.<BR>"
                strErrMsg += "Please contact " + Session("gs_MyProductName") + " administrator and refer to installation guide section - ReportExports Folder Permission.<BR>"
                Response.Write(gf_BuildHTMLErrMsg(strErrMsg, "", ""))
                Response.End()
            End Try
            lstrFileName = txtAttachment.Text
            Try
                ' In single-report mode an old export with the same name is deleted first. A
                ' failed delete is ignored, and the rename loop below then picks a free name.
                If gbAttachInvtoSingleEmail = False Then
                    If System.IO.File.Exists(lstrFullFileNamePath & "\" & lstrFileName) Then
                        System.IO.File.Delete(lstrFullFileNamePath & "\" & lstrFileName)
                    End If
                End If
            Catch exio As Exception

            End Try

            If Not gbAttachInvtoSingleEmail Then
                g_ReportObject.Add(f_ReportObj)
            End If
            Dim i As Integer = 0
            'Set Properties of the Export
            For k As Integer = (g_ReportObject.Count - 1) To 0 Step -1
                lrptReport = g_ReportObject(0)
                If gbAttachInvtoSingleEmail Then
                    Dim lstrInvoiceNumber As String = ""
                    Dim lstr_strings() As String = {"AND"}
                    If lrptReport.RecordSelectionFormula.ToUpper.Split(lstr_strings, StringSplitOptions.RemoveEmptyEntries).Length > 1 Then
                        If lrptReport.RecordSelectionFormula.ToUpper.Split(lstr_strings, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                            lstrInvoiceNumber = lrptReport.RecordSelectionFormula.ToUpper.Split(lstr_strings, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
                        End If
                    End If
                    ' In combined mode the file name comes from the matching entry in
                    ' f_AttachmentName plus the extension, e.g. "INV 1001" and ".pdf" give "INV
                    ' 1001.pdf".
                    If f_AttachmentName.Count <> 0 Then
                        lstrFileName = f_AttachmentName(i).ToString() & fstrDestinationFormat
                        i = i + 1
                    End If
                End If
                ' While a file of that name exists, the base name is passed to
                ' ff_AppendNextIncrementToString and the extension is added back, until a free
                ' name is found.
                Do While System.IO.File.Exists(lstrFullFileNamePath & "\" & lstrFileName)
                    Dim lstrFirst As String = System.IO.Path.GetFileNameWithoutExtension(lstrFullFileNamePath & "\" & lstrFileName)
                    lstrFileName = ff_AppendNextIncrementToString(lstrFirst) & fstrDestinationFormat
                Loop
                Try
                    If f_EmailFormat = "PDF" Then
                        fstrDestinationType = lstrFullFileNamePath & "\" & lstrFileName
                        ExportOptions.CreatePdfFormatOptions()
                        lobjDiskOpts.DiskFileName = fstrDestinationType
                        lobjEOpts.ExportDestinationOptions = lobjDiskOpts
                        lobjEOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        lobjEOpts.ExportFormatType = ExportFormatType.PortableDocFormat
                    ElseIf f_EmailFormat = "EXCEL" Then
                        fstrDestinationType = lstrFullFileNamePath & "\" & lstrFileName
                        ExportOptions.CreateExcelFormatOptions()
                        lobjDiskOpts.DiskFileName = fstrDestinationType
                        lobjEOpts.ExportDestinationOptions = lobjDiskOpts
                        lobjEOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        lobjEOpts.ExportFormatType = ExportFormatType.Excel
                    Else 'WORD
                        fstrDestinationType = lstrFullFileNamePath & "\" & lstrFileName
                        ExportOptions.CreatePdfRtfWordFormatOptions()
                        lobjDiskOpts.DiskFileName = fstrDestinationType
                        lobjEOpts.ExportDestinationOptions = lobjDiskOpts
                        lobjEOpts.ExportDestinationType = ExportDestinationType.DiskFile
                        lobjEOpts.ExportFormatType = ExportFormatType.WordForWindows
                    End If
                    ' A Nothing entry in the queue falls back to the report in
                    ' Session("RptInEmail").
                    If lrptReport Is Nothing Then
                        If Not Session("RptInEmail") Is Nothing Then
                            lrptReport = CType(Session("RptInEmail"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                        End If
                    End If
                    ' After export the report is closed, disposed and taken off the queue. The
                    ' disposed object is what Remove searches for.
                    lrptReport.Export(lobjEOpts)
                    lrptReport.Close()
                    lrptReport.Dispose()
                    g_ReportObject.Remove(lrptReport)
                    ' The link points back to this page, which serves the file through
                    ' fp_DownloadReportExport. The URL parts are URL-encoded, then HTML-encoded
                    ' for the attribute and the link text.
                    Dim pFullFileURL As String = gf_CurrentAppURL() & "/ReportCenter/frmGlobalEmail.aspx?ExportFile=" & HttpUtility.UrlEncode(fstrDestinationType) & "&ExportType=" & HttpUtility.UrlEncode(fstrDestinationFormat) & "&FileName=" & HttpUtility.UrlEncode(lstrFileName)
                    Dim l As Label
                    l = lblAttachmentHyperLinked
                    l.Text &= "<a download href='" & HttpUtility.HtmlAttributeEncode(pFullFileURL) & "'  target='_self'>&nbsp; " & HttpUtility.HtmlEncode(lstrFileName) & "&nbsp; </a>"
                Catch msg As Exception
                    Response.Write(mdlWebUI.gf_BuildHTMLErrMsg(msg.Message, "", ""))
                    Response.End()
                End Try
                ' An Attachment object opens the file on disk. The session list holds pairs: the
                ' Attachment, then its path. fp_SendMail sends the objects, and the cleanup code
                ' deletes the paths. The list is stored again on each pass, so earlier entries
                ' stay recorded if a later export stops the response.
                lObjAttachment = New System.Net.Mail.Attachment(fstrDestinationType)
                larrlstReportAttachment.Add(lObjAttachment)
                larrlstReportAttachment.Add(fstrDestinationType)
                Session("ReportAttachment") = larrlstReportAttachment
            Next
        Catch msg As Exception
            ' On a failure outside the inner handler, the current report is closed, disposed and
            ' removed before the error page ends the response.
            lrptReport.Close()
            lrptReport.Dispose()
            g_ReportObject.Remove(lrptReport)
            Response.Write(mdlWebUI.gf_BuildHTMLErrMsg(msg.Message, "", ""))
            Response.End()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the content type from the extension; an unknown extension leaves the default. Commas in
    ''' the name become spaces because a comma would split the Content-Disposition value. The file
    ''' is written only if it exists and both the raw and the unescaped path resolve inside the
    ''' ReportExports folder.
    ''' </summary>
    Private Sub fp_DownloadReportExport(ByVal pFilepath As String, ByVal pExportType As String, ByVal pFileName As String)
        Try
            Dim strFilepath As String = ""
            Dim strExportType As String = ""
            strFilepath = pFilepath
            Select Case pExportType.ToUpper
                Case ".PDF"
                    HttpContext.Current.Response.ContentType = "application/pdf"
                    strExportType = ".pdf"
                Case ".XLS"
                    HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
                    strExportType = ".xls"
                Case ".RTF"
                    HttpContext.Current.Response.ContentType = "application/rtf"
                    strExportType = ".rtf"
                Case ".XML"
                    HttpContext.Current.Response.ContentType = "application/xml"
                    strExportType = ".xml"
                Case ".DOC"
                    HttpContext.Current.Response.ContentType = "application/vnd.ms-word"
                    strExportType = ".doc"
                Case ".CSV"
                    HttpContext.Current.Response.ContentType = "text/csv"
                    strExportType = ".csv"
            End Select
            pFileName = pFileName.Replace(",", " ")
            HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment;Filename=" + pFileName) 'show file download dialog only - use it when export type is not explicitly given
            HttpContext.Current.Response.Clear()
            If System.IO.File.Exists(strFilepath) _
                AndAlso ff_IsInReportExportsFolder(strFilepath) _
                AndAlso ff_IsInReportExportsFolder(Uri.UnescapeDataString(strFilepath)) Then
                HttpContext.Current.Response.WriteFile(Uri.UnescapeDataString(strFilepath))
            End If
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.End()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub

    Private Function ff_IsInReportExportsFolder(ByVal pFilePath As String) As Boolean
        ' GetFullPath resolves ".." segments before the prefix test. The trailing separator stops
        ' a sibling such as "ReportExports2\x.pdf" from matching "ReportExports\".
        Dim lstrBase As String = System.IO.Path.GetFullPath(gf_GetReportExportsPhysicalFolderPath(True) & "\")
        If Not lstrBase.EndsWith(System.IO.Path.DirectorySeparatorChar) Then lstrBase &= "\"
        Dim lstrFull As String = System.IO.Path.GetFullPath(pFilePath)
        Return lstrFull.StartsWith(lstrBase, StringComparison.OrdinalIgnoreCase)
    End Function

    'The upload page saves the file the user attaches into the linked files folder
    Private Function ff_IsInLinkedFilesFolder(ByVal pFilePath As String) As Boolean
        ' With no linked files folder in session, no path is accepted. The prefix test otherwise
        ' works like ff_IsInReportExportsFolder.
        If CStr(Session("LinkedFilePath")) = "" Then Return False
        Return System.IO.Path.GetFullPath(pFilePath).StartsWith(System.IO.Path.GetFullPath(Session("LinkedFilePath") & "\"), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds and sends the message from the form, the exported attachments, the checked uploaded
    ''' files and the SMTP settings. Whether the send succeeds or fails, it then disposes the
    ''' message and deletes the exported files. It also clears the shared queue and session state.
    ''' </summary>
    Public Sub fp_SendMail()
        If txtTo.Text.Trim() = "" And txtCC.Text.Trim() = "" Then
            Exit Sub
        End If
        Dim lstrMailParameters(5) As String
        ' Semicolons become commas because MailAddressCollection.Add accepts a comma-separated
        ' list. Index 0 holds the To list, even though the constant used for it below has a
        ' different name.
        lstrMailParameters(0) = txtTo.Text.Trim.Replace(";", ",")
        lstrMailParameters(1) = txtCC.Text.Trim.Replace(";", ",")
        lstrMailParameters(2) = txtSubject.Text.Trim
        lstrMailParameters(3) = txtMessage.Text.Replace(Environment.NewLine, "<br />") 'Line break
        lstrMailParameters(4) = txtBCC.Text.Trim.Replace(";", ",")
        Const cADDR_EMAILFROM As Integer = 0
        Dim lstrFromAddress As String
        ' Nothing is built or sent when the outgoing server setting is empty. In that case only
        ' the ReportDoc session cleanup at the end runs.
        Dim lstrSMTPAddress As String = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER", "", False, "")
        Dim lstrServerAddress As String
        Dim lstrSSLEnable As String
        Dim lstrPortNumber As String
        Dim lstrTempFolderPath As String
        Dim larrlstReportAttachment As ArrayList
        If lstrSMTPAddress <> "" Then
            Dim DB_Smtp As New System.Net.Mail.SmtpClient() 'SMTP Send Email Settings
            Dim DB_MailMessage As New System.Net.Mail.MailMessage()
            lstrFromAddress = ""
            lstrServerAddress = ""
            lstrSSLEnable = ""
            lstrPortNumber = ""
            lstrTempFolderPath = ""
            larrlstReportAttachment = New ArrayList

            larrlstReportAttachment = CType(Session("ReportAttachment"), ArrayList)
            Try
                Try
                    ' If the session list is gone, the loop throws and the user is told to email
                    ' the report again. Only Attachment entries are added; the path strings are
                    ' skipped.
                    For Each rptAttachment As Object In larrlstReportAttachment
                        'Add the attchment in Message
                        If TypeOf (rptAttachment) Is System.Net.Mail.Attachment Then
                            DB_MailMessage.Attachments.Add(DirectCast(rptAttachment, System.Net.Mail.Attachment))
                        End If
                    Next
                Catch ex As Exception
                    Call Alert.Show("The report attachment is no longer available. Please open the report and email it again.", "Info", False, "MID", "Alert Panel")
                    Exit Sub
                End Try
                If lstrMailParameters(cADDR_EMAILFROM) <> "" Then
                    DB_MailMessage.To.Add(lstrMailParameters(cADDR_EMAILFROM))
                End If
                If lstrMailParameters(1) <> "" Then
                    DB_MailMessage.CC.Add(lstrMailParameters(1))
                End If

                If lstrMailParameters(2) <> "" Then DB_MailMessage.Subject = lstrMailParameters(2)
                If lstrMailParameters(3) <> "" Then DB_MailMessage.Body = lstrMailParameters(3)
                If lstrMailParameters(4) <> "" Then DB_MailMessage.Bcc.Add(lstrMailParameters(4))
                If Session("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
                    ' DynamicCheckBoxState holds "*"-separated IDs of boxes the client marked.
                    ' Each listed box is unchecked. For example, "chk0*chk2" unchecks chk0 and
                    ' chk2, and every box still checked then attaches the file named in its
                    ' ToolTip.
                    If DynamicCheckBoxState.Value <> "" Then
                        Dim lstrChkBox() As String = Nothing
                        lstrChkBox = DynamicCheckBoxState.Value.Split(CChar("*"))
                        For intCtr As Integer = 0 To lstrChkBox.Length - 1
                            For Each lChkField As CheckBox In Session("DynamicControls" & ViewState("UniqueKeyInvoice"))
                                If lChkField.ID = lstrChkBox(intCtr) Then
                                    lChkField.Checked = False
                                End If
                            Next
                        Next
                    End If
                    For Each lChkField As CheckBox In Session("DynamicControls" & ViewState("UniqueKeyInvoice"))
                        If lChkField.Checked = True Then
                            Dim EmailAttachment As System.Net.Mail.Attachment
                            EmailAttachment = New System.Net.Mail.Attachment(lChkField.ToolTip)
                            DB_MailMessage.Attachments.Add(EmailAttachment)
                        End If
                    Next
                End If
                Dim lintCount As Integer = 0
                Dim lstrFromDisplayName As String = ""
                ' The sender is the logged-in employee's email, with their first and last name as
                ' display name. Without an employee email, the SMTP_EMAIL_FROM setting is used. If
                ' that is also blank, the user is warned and nothing is sent.
                Dim lstrSQL As String = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
                Dim lstrEmailFrom As String = gf_ExecuteQueryScalar(lstrSQL, Session("cnGlobal"))
                If lstrEmailFrom <> "" Then
                    lstrFromAddress = lstrEmailFrom
                    'From display name is the employee's first and last name
                    lstrFromDisplayName = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName As DisplayName FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                Else
' This label is also reached again from the send-as permission handler. The retry switches to the
' configured address but keeps any employee display name already read.
AnotherEmail:
                    lstrFromAddress = gf_GetSettings(Session("cnGlobal"), "SMTP_EMAIL_FROM", "", False, "")
                    If lstrFromAddress.Trim = "" Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify an Email From Address in Mail Settings.'); </script>")
                        Exit Sub
                    End If
                End If
                If lstrFromDisplayName = "" Then
                    lstrFromDisplayName = lstrFromAddress
                End If

                DB_MailMessage.From = New System.Net.Mail.MailAddress(lstrFromAddress, lstrFromDisplayName)
                DB_MailMessage.Sender = New System.Net.Mail.MailAddress(lstrFromAddress, lstrFromDisplayName)
                DB_MailMessage.IsBodyHtml = True
                lstrServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER", "", False, "")
                ' The outer check already rejected an empty server setting, so this warning fires
                ' only for a blank-looking value. The GoTo leaves the Try, so the Finally cleanup
                ' still runs.
                If lstrServerAddress.Trim <> "" Then
                    DB_Smtp.Host = lstrServerAddress
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify SMTP Address in Mail Settings.'); </script>")
                    GoTo lnxAttachements
                End If
                DB_Smtp.UseDefaultCredentials = False

                'Email Setup Parameters
                lstrServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER", "", False, "")
                If lstrServerAddress <> "" Then
                    DB_Smtp.Host = lstrServerAddress
                    lstrSMTPAddress = lstrServerAddress
                End If
                ' CInt on a non-numeric port, or CBool on a bad SSL value below, throws into the
                ' outer catch. The user then sees the failure message.
                lstrPortNumber = gf_GetSettings(Session("cnGlobal"), "SMTPPORTNO", "", False, "")
                If lstrPortNumber <> "" Then
                    DB_Smtp.Port = CInt(lstrPortNumber)
                    lstrSSLEnable = lstrPortNumber
                End If
                ' Delivery codes: 1 sends over the network, 2 writes to the SMTPPICKUPDIRNAME
                ' folder, and 3 or any other value uses the IIS pickup folder. An empty setting
                ' leaves the client default.
                lstrSQL = gf_GetSettings(Session("cnGlobal"), "SMTPDELIVERYMETHOD", "", False, "")
                If lstrSQL <> "" Then
                    Select Case UCase(lstrSQL)
                        Case "1" 'Use SMTP Server
                            DB_Smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                        Case "2" 'Pick up from the directory
                            DB_Smtp.PickupDirectoryLocation = gf_GetSettings(Session("cnGlobal"), "SMTPPICKUPDIRNAME", "", False, "")
                            DB_Smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                        Case "3" 'Use IIS
                            DB_Smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        Case Else
                            DB_Smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                    End Select
                End If
                lstrSQL = gf_GetSettings(Session("cnGlobal"), "SMTPAUTHTYPE", "", False, "")
                If lstrSQL <> "" Then
                    Dim DBsmtpUserInfo As New System.Net.NetworkCredential  ''To create credentials for sending mail.

                    ' Auth codes: 1 sends no credentials. 3 starts from default Windows
                    ' credentials, which are replaced when a login ID is set. Any other value
                    ' sends the stored login and decrypted password.
                    Select Case UCase(lstrSQL)
                        Case "1" 'Anonymous
                            DB_Smtp.UseDefaultCredentials = False
                        Case "3" 'Windows
                            Dim smtpDomain As String = ""
                            Dim smtpUser As String = ""
                            DB_Smtp.UseDefaultCredentials = True
                            lstrSQL = gf_GetSettings(Session("cnGlobal"), "smtpLoginID", "", False, "")
                            If lstrSQL <> "" Then
                                DBsmtpUserInfo.UserName = lstrSQL
                            End If

                            lstrSQL = gf_GetSettings(Session("cnGlobal"), "smtpPassword", "", False, "")
                            If lstrSQL <> "" Then
                                DBsmtpUserInfo.Password = DoDecrypt(lstrSQL)
                            End If
                            If DBsmtpUserInfo.UserName <> "" Then
                                DB_Smtp.Credentials = DBsmtpUserInfo
                            End If
                        Case Else 'Plain Text Authentication
                            DB_Smtp.UseDefaultCredentials = False
                            lstrSQL = gf_GetSettings(Session("cnGlobal"), "smtpLoginID", "", False, "")
                            If lstrSQL <> "" Then
                                DBsmtpUserInfo.UserName = lstrSQL
                            End If

                            lstrSQL = gf_GetSettings(Session("cnGlobal"), "smtpPassword", "", False, "")
                            If lstrSQL <> "" Then
                                DBsmtpUserInfo.Password = DoDecrypt(lstrSQL)
                            End If
                            DB_Smtp.Credentials = DBsmtpUserInfo
                    End Select
                End If
                lstrSQL = gf_GetSettings(Session("cnGlobal"), "SMTPUSESSL", "", False, "")
                If lstrSQL <> "" Then
                    DB_Smtp.EnableSsl = CBool(lstrSQL)
                End If
                ' Only after a successful send are the client's CheckAfterSend script and the
                ' LastEmailedOn update run, using the UTC time and the transaction number from
                ' session.
                Try
                    DB_Smtp.Send(DB_MailMessage)
                    Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Info!", "<script language=Javascript> CheckAfterSend(window);</script>")
                    'Update LastEmailedOn
                    If Session("IR_TransNum") IsNot Nothing Then
                        Dim lstrEmailUpdate As String = "UPDATE TransactionTable "
                        lstrEmailUpdate = lstrEmailUpdate & " SET TransactionTable.LastEmailedOn = " & gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), False), "DATE", Session("gs_DataProvider"))
                        lstrEmailUpdate = lstrEmailUpdate & " WHERE TransactionTable.TransactionInvNum = " & gf_AppendSQLInsertString(Session("IR_TransNum").ToString(), "String", Session("gs_DataProvider")) & ";"
                        gf_ExecuteQuery(Session("cnGlobal"), lstrEmailUpdate)
                    End If
                Catch objE As System.Net.Mail.SmtpException
                    ' A send-as refusal is retried once with the configured From address.
                    ' lintCount is declared before the label, so a second refusal falls through to
                    ' the error alert.
                    If objE.Message.Contains("Client does not have permissions to send as this sender") AndAlso lintCount < 1 Then
                        lintCount = lintCount + 1
                        GoTo AnotherEmail
                    End If
                    Dim lstrMessage As String
                    lstrMessage = "Failed to send email. Please ensure your internet connection is up and credentials are correct."
                    lstrMessage = lstrMessage & "\n\nError Message:\n" & objE.Message
                    Call Alert.Show(lstrMessage, "Info", False, "MID", "Alert Panel")
                End Try
            Catch objE As Exception
                Dim lstrMessage As String
                lstrMessage = "Failed to send email. Please ensure your internet connection is up and credentials are correct."
                lstrMessage = lstrMessage & "\n\nError Message:\n" & objE.Message

                Call Alert.Show(lstrMessage, "Info", False, "MID", "Alert Panel")

            Finally
                ' The message is disposed first, which releases the file handles its attachments
                ' hold, so Kill can then delete the exported files. The queue, the combined-mode
                ' flag and the session lists are reset so the next email starts empty. Any error
                ' here is ignored.
                Try
                    DB_MailMessage.Dispose()
                    f_AttachmentName.Clear()
                    gbAttachInvtoSingleEmail = False
                    gs_EmailstrOption = ""
                    g_ReportObject.Clear()
                    For Each lobjAttchOrFilePath As Object In larrlstReportAttachment
                        If TypeOf (lobjAttchOrFilePath) Is String Then
                            Kill(lobjAttchOrFilePath)
                        Else
                            If TypeOf (lobjAttchOrFilePath) Is System.Net.Mail.Attachment AndAlso Not lobjAttchOrFilePath Is Nothing Then
                                DirectCast(lobjAttchOrFilePath, System.Net.Mail.Attachment).Dispose()
                            End If


                        End If
                    Next
                    Session("ReportAttachment") = Nothing
                    Session("DynamicControls") = Nothing
                    Session("DynamicControls" & ViewState("UniqueKeyInvoice")) = Nothing
                    System.IO.Directory.Delete(lstrTempFolderPath, True)
                Catch ex As Exception
                End Try
            End Try
        End If
lnxAttachements:
        ' Runs on every path out of the send, including the GoTo when the server is blank. It
        ' drops the report and the checkbox list held for this window.
        If Request.QueryString("ReportDoc") IsNot Nothing Then
            Session.Remove(Request.QueryString("ReportDoc"))
            Session.Remove("DynamicControls" & ViewState("UniqueKeyInvoice"))
        End If
    End Sub

    ''' <summary>
    ''' Cancel does the same cleanup as a finished send without sending. It drops the session report
    ''' and checkbox lists, resets the queue and flag, and deletes the exported files. An error
    ''' stops the cleanup silently.
    ''' </summary>
    Public Sub fp_CloseScreen()
        Session("DynamicControls") = Nothing
        Session("DynamicControls" & ViewState("UniqueKeyInvoice")) = Nothing
        If Request.QueryString("ReportDoc") IsNot Nothing Then
            Session.Remove(Request.QueryString("ReportDoc"))
        End If
        Try
            f_AttachmentName.Clear()
            gbAttachInvtoSingleEmail = False
            gs_EmailstrOption = ""
            g_ReportObject.Clear()
            Dim lArrPath As New ArrayList
            lArrPath = CType(Session("ReportAttachment"), ArrayList)
            For Each lobjAttchOrFilePath As Object In lArrPath
                If TypeOf (lobjAttchOrFilePath) Is String Then
                    Kill(lobjAttchOrFilePath)
                Else
                    If TypeOf (lobjAttchOrFilePath) Is System.Net.Mail.Attachment AndAlso Not lobjAttchOrFilePath Is Nothing Then
                        DirectCast(lobjAttchOrFilePath, System.Net.Mail.Attachment).Dispose()
                    End If
                End If
            Next
            Session("ReportAttachment") = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Call fp_CloseScreen()
    End Sub

    ''' <summary>
    ''' Adds an uploaded or linked file as a checked box. The text is the part after the last "%2F",
    ''' and the ToolTip is the decoded path that fp_SendMail attaches. For example,
    ''' "C:%2FDocs%2Fa.pdf" shows "a.pdf" with path "C:\Docs\a.pdf". The ID is "chk" plus the list
    ''' count, so the third box is "chk2".
    ''' </summary>
    Private Sub fp_AddAttachments(ByVal pFilePath As String)
        Dim lChkBox As New CheckBox
        lChkBox.Text = pFilePath.Substring(pFilePath.LastIndexOf("%2F") + 3)
        pFilePath = pFilePath.Replace("%2F", "\")
        lChkBox.ToolTip = pFilePath
        lChkBox.Checked = True
        lChkBox.BackColor = Drawing.Color.AliceBlue
        Dim larrChk As ArrayList
        If Session("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
            lChkBox.ID = "chk" & CStr(CType(Session("DynamicControls" & ViewState("UniqueKeyInvoice")), ArrayList).Count)
        Else
            lChkBox.ID = "chk" & "0"
        End If
        ' Existing boxes from session are added back to the panel before the new one, so the panel
        ' order matches the stored list.
        Call fp_RecreateDynamicControls()
        lChkBox.Attributes.Add("onclick", "JavaScript:StoreState('" & lChkBox.ID & "');")
        pnlUserAttachments.Controls.Add(lChkBox)
        larrChk = New ArrayList
        If Session("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
            larrChk = CType(Session("DynamicControls" & ViewState("UniqueKeyInvoice")), ArrayList)
            larrChk.Add(lChkBox)
        Else
            larrChk.Add(lChkBox)
        End If
        Session("DynamicControls" & ViewState("UniqueKeyInvoice")) = larrChk
        ' Clearing the hidden field stops the next postback from adding the same file again.
        AttachmentTempName.Value = ""
    End Sub

    ''' <summary>
    ''' Dynamically added checkboxes are not rebuilt on postback, so the list kept in session is put
    ''' back into the panel. The click handler is reattached so the client can still record
    ''' unchecked IDs.
    ''' </summary>
    Private Sub fp_RecreateDynamicControls()
        Dim larrChkFields As New ArrayList
        larrChkFields = CType(Session("DynamicControls" & ViewState("UniqueKeyInvoice")), ArrayList)
        If Session("DynamicControls" & ViewState("UniqueKeyInvoice")) IsNot Nothing Then
            For Each lChkField As Object In larrChkFields
                lChkField.Attributes.Add("onclick", "JavaScript:StoreState('" & lChkField.ID & "');")
                pnlUserAttachments.Controls.Add(lChkField)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works in two passes. If the invoice has linked files and hid_f is absent, it only shows a
    ''' confirm that writes the answer into hid_f. When the answer "1" posts back, Page_Load calls
    ''' it again to attach the files.
    ''' </summary>
    Private Sub fp_Build_Automatic_Attachments(ByVal pInvoiceNumber As String, Optional ByRef pTxtAttachment As TextBox = Nothing)
        Dim lstrSql As String = ""
        Dim lrdrtransactionlinkedfiles As IDataReader = Nothing
        Dim EmailLinkedfiles As ArrayList = Nothing

        lstrSql = "SELECT FileUrl FROM LinkedFiles WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(mdlGProc.FileAttachmentEntryType.None, pInvoiceNumber) & ";"

        Try 'trap error
            lrdrtransactionlinkedfiles = gf_ExecuteReader(lstrSql, Session("cnGlobal"))
            ' The first reader only tests whether any row exists and is closed. A fresh reader is
            ' opened for the full loop, so the row already read is not skipped.
            If (lrdrtransactionlinkedfiles.Read) Then
                gp_CloseReader(lrdrtransactionlinkedfiles)
                If Request.Form("hid_f") Is Nothing Then
                    Call BQJavaScriptGlobalLib.Confirm("Would you like to automatically attach all file(s) linked to this Invoice record to the Email message?", "hid_f")
                ElseIf Request.Form("hid_f") = "1" Then
                    lrdrtransactionlinkedfiles = gf_ExecuteReader(lstrSql, Session("cnGlobal"))
                    Do While lrdrtransactionlinkedfiles.Read
                        If Not lrdrtransactionlinkedfiles("FileUrl") Is System.DBNull.Value Then
                            Dim lstrfilepath As String = lrdrtransactionlinkedfiles("FileUrl")
                            ' Web links are added as text to the message body. Other paths become
                            ' checkbox attachments, but only when a TextBox was passed in.
                            If gf_IsWebLink(lstrfilepath) Then
                                txtMessage.Text &= (vbNewLine + vbNewLine + "Attached URL:" + vbNewLine + lstrfilepath)
                            Else
                                If EmailLinkedfiles Is Nothing Then
                                    EmailLinkedfiles = New ArrayList
                                End If
                                EmailLinkedfiles.Add(lstrfilepath)

                                If Not pTxtAttachment Is Nothing Then
                                    'add attachments in automatic mail
                                    fp_AddAttachments(lstrfilepath.Replace("\", "%2F"))
                                End If
                            End If
                        End If
                    Loop
                    gp_CloseReader(lrdrtransactionlinkedfiles)
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            gp_CloseReader(lrdrtransactionlinkedfiles)
        End Try
    End Sub
#End Region 'Form Subroutines

End Class
