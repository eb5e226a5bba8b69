''' <summary>
''' The PDF viewer window that gf_OpenReportInvoiceAsPDF opens (Report_ViewPDF.aspx): shows the
''' report that gf_ConvertToExportFormat last exported for this session, the file named by
''' Session("FilenameWithoutExtension") in the report exports folder.
''' </summary>
Public Class Report_ViewPDF
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strFullFilePath As String = gf_GetReportExportsPhysicalFolderPath(False) & "\" & Session("FilenameWithoutExtension") & ".pdf"
        Response.Clear()
        Response.ContentType = "application/pdf"
        Response.AddHeader("Content-Disposition", "inline;Filename=" & (Session("FilenameWithoutExtension") & "").Replace(",", " ") & ".pdf")
        ' As fp_DownloadReportExport: a missing file sends nothing.
        If System.IO.File.Exists(strFullFilePath) Then
            Response.WriteFile(strFullFilePath)
        End If
        Session("FileExportComplete") = "True"
        Response.End()
    End Sub

End Class
