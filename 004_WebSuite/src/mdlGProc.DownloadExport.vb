' Sends a report export that is already saved on the server to the browser as a download. The file
' is looked up in the report exports folder under the session's FilenameWithoutExtension, with an
' extension and content type chosen by export type. When it is written, the session's
' FileExportComplete flag is set and the response is ended. Any failure, a missing file included,
' goes to gp_ExceptionHandler.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports Microsoft.VisualBasic

Partial Public Module mdlGProc

#Region "Exports"


    Private Sub fp_DownloadReportExport(ByVal pExportType As String)
        Try
            Dim strFullFilePath As String = ""
            Dim strBaseFolderPath As String
            Dim strExportFileExtension As String = ""
            'This is the Base Folder Location for Exports. They are all saved on the server and then exported from here to the browser.
            strBaseFolderPath = gf_GetReportExportsPhysicalFolderPath(False)
            strFullFilePath = strBaseFolderPath & "\" + System.Web.HttpContext.Current.Session("FilenameWithoutExtension")
            ' An export type not listed here leaves the content type as it was and the extension
            ' empty, so the bare name is looked for.
            Select Case pExportType
                Case "PDFEXPORT"
                    System.Web.HttpContext.Current.Response.ContentType = "application/pdf"
                    strExportFileExtension = ".pdf"
                Case "EXCEL"
                    System.Web.HttpContext.Current.Response.ContentType = "application/vnd.ms-excel"
                    strExportFileExtension = ".xls"
                Case "RTF"
                    System.Web.HttpContext.Current.Response.ContentType = "application/rtf"
                    strExportFileExtension = ".rtf"
                Case "XML"
                    System.Web.HttpContext.Current.Response.ContentType = "application/xml"
                    strExportFileExtension = ".xml"
                Case "DOC"
                    System.Web.HttpContext.Current.Response.ContentType = "application/vnd.ms-word"
                    strExportFileExtension = ".doc"
                Case "CSV"
                    System.Web.HttpContext.Current.Response.ContentType = "text/csv"
                    strExportFileExtension = ".csv"
            End Select
            ' Commas become spaces because an unquoted comma would break the Content-Disposition
            ' header; the session value itself is rewritten. The path built above still holds the
            ' name from before this change, so the file is looked for under that name.
            System.Web.HttpContext.Current.Session("FilenameWithoutExtension") = System.Web.HttpContext.Current.Session("FilenameWithoutExtension").ToString().Replace(",", " ")
            HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment;Filename=" & System.Web.HttpContext.Current.Session("FilenameWithoutExtension") & strExportFileExtension)
            HttpContext.Current.Response.Clear()
            strFullFilePath = strFullFilePath & strExportFileExtension
            'If File path exists then Write the File to the Response Object.
            If System.IO.File.Exists(strFullFilePath) Then
                HttpContext.Current.Response.WriteFile(Uri.UnescapeDataString(strFullFilePath))
            Else
                ' When the file is missing, the attachment headers set above are dropped before
                ' throwing, so the error output is not served as a download.
                HttpContext.Current.Response.ClearHeaders()
                Throw New System.IO.FileNotFoundException("Export file not found.", strFullFilePath)
            End If
            ' This is set only when the file was found and written.
            System.Web.HttpContext.Current.Session("FileExportComplete") = "True"
            HttpContext.Current.Response.Flush()
            ' Response.End stops the page by raising a ThreadAbortException, which the catch below
            ' also hands to gp_ExceptionHandler.
            HttpContext.Current.Response.End()
        Catch objException As System.Exception
            gp_ExceptionHandler(objException, False)
        End Try
    End Sub

#End Region












End Module
