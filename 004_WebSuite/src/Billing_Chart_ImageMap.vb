' Points cht_Billing's image at Billing_Chart_BinaryStreaming.aspx with the same report name and
' year, then builds the chart here from those query parameters.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class Billing_Chart_ImageMap
    Inherits System.Web.UI.Page

    Dim fs_ReportName As String = String.Empty
    Dim fs_year As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        fs_ReportName = Request.QueryString("ReportName")
        fs_year = Request.QueryString("Year")

        ' UrlEncode stops an & or a space inside either value from splitting the streaming page's
        ' query string.
        cht_Billing.ImageLocation = "Billing_Chart_BinaryStreaming.aspx?ReportName=" + Server.UrlEncode(fs_ReportName) + "&Year=" + Server.UrlEncode(fs_year) + "&"

        Call gf_BuildChart(cht_Billing, fs_ReportName, fs_year, "Biling", "")

    End Sub
End Class
