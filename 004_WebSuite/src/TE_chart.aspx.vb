' Reads ReportName, Year and an optional ID from the query string and passes them to gf_BuildChart
' for cht_TE with the fixed argument "TE", without setting any image location.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class TE_chart
    Inherits System.Web.UI.Page
    Dim fs_ReportName As String = String.Empty
    Dim fs_year As String = String.Empty
    Dim fs_ID As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        fs_ReportName = Request.QueryString("ReportName")
        fs_year = Request.QueryString("Year")
        fs_ID = Request.QueryString("ID")

        ' A missing or empty ID reaches gf_BuildChart as an empty string, never as Nothing.
        If fs_ID IsNot Nothing AndAlso fs_ID <> String.Empty Then
            gf_BuildChart(cht_TE, fs_ReportName, fs_year, "TE", fs_ID)
        Else
            gf_BuildChart(cht_TE, fs_ReportName, fs_year, "TE", "")
        End If

    End Sub

End Class
