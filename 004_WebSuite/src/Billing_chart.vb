' Builds cht_Billing on each page load from the ReportName and Year query parameters, passing the
' Billing category and an empty final argument.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class Billing_chart
    Inherits System.Web.UI.Page

    Dim fs_ReportName As String = String.Empty
    Dim fs_year As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        fs_ReportName = Request.QueryString("ReportName")
        fs_year = Request.QueryString("Year")

        Call gf_BuildChart(cht_Billing, fs_ReportName, fs_year, "Billing", "")

    End Sub

End Class
