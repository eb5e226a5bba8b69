' Sets cht_BusinessManagement's image location to BM_Chart_BinaryStreaming.aspx with the request's
' report name and year, then builds the chart with the BM category.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class BusinessManagement_chart
    Inherits System.Web.UI.Page

    Dim fs_ReportName As String = String.Empty
    Dim fs_year As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        fs_ReportName = Request.QueryString("ReportName")
        fs_year = Request.QueryString("Year")

        ' Both values are URL-encoded so that the streaming page gets them intact as its own
        ' ReportName and Year parameters.
        cht_BusinessManagement.ImageLocation = "BM_Chart_BinaryStreaming.aspx?ReportName=" + Server.UrlEncode(fs_ReportName) + "&Year=" + Server.UrlEncode(fs_year) + "&"

        Call gf_BuildChart(cht_BusinessManagement, fs_ReportName, fs_year, "BM", "")

    End Sub

End Class
