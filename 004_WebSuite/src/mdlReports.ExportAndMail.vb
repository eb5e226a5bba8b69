' Exports a Crystal report to a uniquely named file in the server's export folder, and hands a
' report to a global email form. gf_ConvertToExportFormat chooses a disk destination and format
' from a keyword. It may swap the generated name for an invoice-based attachment name, records the
' final base name in session under "FilenameWithoutExtension", and then exports. gp_SendReportMail
' works in one of two ways. It either queues the report in the shared g_ReportObject collection
' for one combined email, or it stores the report in session under a fresh numbered key and passes
' that key to frmGlobalEmail.aspx. gp_IsInvoiceNumExists counts transaction rows for an invoice
' number.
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
    ''' Gives True only when Export returns normally. Any exception is swallowed and leaves the
    ''' result at Nothing, which a Boolean reads as False. An unrecognised format keyword leaves the
    ''' destination and format unset on the options passed to Export.
    ''' </summary>
    Function gf_ConvertToExportFormat(ByVal pRpt As ReportDocument, ByVal pFormat As String) As Boolean
        Dim dfdOptions As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions()
        Dim rptExportOptions As New ExportOptions, filepath As String

        filepath = ""
        ' Starts the result as False, so every early failure inside the Try reports failure.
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
            ' The Guid suffix keeps repeated exports of the same report apart, e.g.
            ' "C:\Rpt\Invoice.rpt" becomes "Invoice_<guid>".
            fileName = fileName & "_" & Guid.NewGuid().ToString()

            Dim invNumber As String = ""

            Dim stringSeparators As String() = New String() {"AND"}

            ' Takes an invoice number from the selection formula. The formula is uppercased and
            ' split on "AND"; it needs at least two pieces, and the first must contain "=". For
            ' "{T.INV}='1001' AND {T.PAYID} IS NULL" this takes " '1001' " with its quotes and
            ' spaces. A formula with a single condition yields an empty number.
            If pRpt.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries).Length > 1 AndAlso pRpt.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                invNumber = pRpt.RecordSelectionFormula.ToUpper.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
            End If

            ' A non-empty result replaces the whole name, Guid suffix included, so two exports of
            ' the same invoice resolve to the same path.
            Dim result = fp_GetPDFInvoiceAttachmentSetting(invNumber)

            If result <> "" Then
                fileName = fp_RemoveSpecialCharactersFileName(result)
            End If

            ' "PDFEXPORT" is accepted as a synonym for PDF. Each branch differs only in extension
            ' and ExportFormatType, and all of them write to a disk file.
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
            ' Reached only after Export returns, so a True result means the file was written at
            ' filepath.
            gf_ConvertToExportFormat = True
        Catch ex As Exception

        End Try
    End Function



    'Add function for find the existing Invoice number
    Private Function gp_IsInvoiceNumExists(pInvNum As String) As Boolean
        Dim pSq As String, pResult As String
        ' Single quotes are removed rather than doubled before the number goes into the SQL
        ' literal.
        pSq = "SELECT COUNT(*) FROM TransactionTable WHERE TransactionInvNum='" & pInvNum.Replace("'", "") & "';"
        pResult = gf_ExecuteQueryScalar(pSq, CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection))
        ' Only the exact text "0" means absent; any other scalar result, an empty string included,
        ' counts as existing.
        If pResult = "0" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Maps PDF, EXCEL and WORD to the codes "0", "1" and "2" and picks the matching extension. Any
    ''' other value is passed on unchanged with a ".pdf" extension. ReportType is not read, and all
    ''' exceptions end the method silently.
    ''' </summary>
    Public Sub gp_SendReportMail(pReportDoc As ReportDocument, pFormat As String, pTo As String, pSubject As String, Optional ByVal InvoiceNum As String = "", Optional ByVal ReportType As String = "REPORT", Optional ByVal OpenGlobalEmailForm As Boolean = False)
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
                ' In single-email mode the report is only collected and the recipient remembered.
                ' No form is opened, so the later combined send depends on this shared list and
                ' the "EmailTo" session value.
                g_ReportObject.Add(pReportDoc)
                HttpContext.Current.Session.Item("EmailTo") = pTo
            Else
                pReport = pReportDoc.FileName.Substring(pReportDoc.FileName.LastIndexOf("\") + 1)
                ' Takes the text between the last backslash and the last dot, then adds the
                ' format's extension. For example, "C:\R\Inv.rpt" with EXCEL gives "Inv.xls". The
                ' path must have a dot after its last backslash, or the length goes negative and
                ' throws.
                pFilenameInEmail = pReportDoc.FileName.Substring(pReportDoc.FileName.LastIndexOf("\") + 1, pReportDoc.FileName.LastIndexOf(".") - 1 - pReportDoc.FileName.LastIndexOf("\")) & pFile_ext

                'FOR GLOBAL EMAIL
                pName = ""
                ' Looks up the friendly report name by bare file name; quotes are doubled here for
                ' the SQL literal.
                pSqlEmail = "SELECT ReportName FROM ReportList WHERE ReportFileName = '" & pReport.Replace("'", "''") & "';"

                pName = gf_ExecuteQueryScalar(pSqlEmail, CType(HttpContext.Current.Session.Item("CnGlobal"), OleDbConnection))
                Dim CurrentReportFullfileName As String = ""
                Dim pSessionTempString As String = ""
                'added Jun 26,2014
                HttpContext.Current.Session.Item("UniqueKeyInvoice") += 1
                ' Incrementing the session counter gives each call its own key, such as
                ' "TempSession3". Several open email windows can then each find their own report
                ' instead of sharing "RptInEmail".
                pSessionTempString = "TempSession" & HttpContext.Current.Session.Item("UniqueKeyInvoice")
                'END
                If pReportDoc.FileName <> "" Then
                    CurrentReportFullfileName = pReportDoc.FileName.Substring(pReportDoc.FileName.LastIndexOf("\") + 1)
                    'Add or update the current reportdocument session
                    HttpContext.Current.Session.Item("RptInEmail") = pReportDoc
                    HttpContext.Current.Session.Item(pSessionTempString) = pReportDoc
                    'End
                Else
                    ' Falls back to the session's "currentReport" when the document has no file
                    ' name. In this branch only "RptInEmail" is set, and the numbered key sent in
                    ' the query is not filled.
                    CurrentReportFullfileName = CType(HttpContext.Current.Session.Item("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.Substring(CType(HttpContext.Current.Session.Item("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.LastIndexOf("\") + 1)
                    HttpContext.Current.Session.Item("RptInEmail") = CType(HttpContext.Current.Session.Item("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                End If
                ' pReportType is always sent as INVOICE. ".pdf" and ".xls" are stripped from
                ' FileName, but ".doc" is kept.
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
                    ' JavaScriptStringEncode escapes the query so it stays inside the
                    ' single-quoted URL literal of window.open.
                    HttpContext.Current.Response.Write("<script language=Javascript>var nwnd=window.open('frmGlobalEmail.aspx?" & HttpUtility.JavaScriptStringEncode(pEmailQuery) & _
                                                    "','', 'status=0,top=300,left=250,toolbar=0,height=450,scrollbars=0,resizable=0, width=563,scrollbars=0,resizable=0');</script>")
                Else
                    ' Server.Transfer ends the current request by raising ThreadAbortException.
                    ' The Catch below sees it, but the runtime raises it again at the end of the
                    ' Catch.
                    HttpContext.Current.Server.Transfer("ReportCenter/frmGlobalEmail.aspx?" & pEmailQuery)
                End If
                'END'

            End If
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub

#End Region
End Module
