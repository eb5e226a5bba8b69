' Reads ReportName, Year and an optional ID from the query string, points the cht_TE chart's image
' at TE_Chart_BinaryStreaming.aspx with those same values URL-encoded, then calls gf_BuildChart
' with the fixed argument "TE".
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class TE_Chart_ImageMap
    Inherits System.Web.UI.Page
    Dim fs_ReportName As String = String.Empty
    Dim fs_year As String = String.Empty
    Dim fs_ID As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        fs_ReportName = Request.QueryString("ReportName")
        fs_year = Request.QueryString("Year")
        fs_ID = Request.QueryString("ID")

        ' An absent ID (Nothing) or an empty one takes the second branch, so the image URL drops
        ' the ID parameter and gf_BuildChart receives an empty string instead of Nothing.
        If fs_ID IsNot Nothing AndAlso fs_ID <> String.Empty Then
            ' UrlEncode keeps values containing &, = or spaces from splitting the query.
            cht_TE.ImageLocation = "TE_Chart_BinaryStreaming.aspx?ReportName=" & HttpUtility.UrlEncode(fs_ReportName) & "&Year=" & HttpUtility.UrlEncode(fs_year) & "&ID=" & HttpUtility.UrlEncode(fs_ID) & "&"
            gf_BuildChart(cht_TE, fs_ReportName, fs_year, "TE", fs_ID)
        Else
            cht_TE.ImageLocation = "TE_Chart_BinaryStreaming.aspx?ReportName=" & HttpUtility.UrlEncode(fs_ReportName) & "&Year=" & HttpUtility.UrlEncode(fs_year) & "&"
            gf_BuildChart(cht_TE, fs_ReportName, fs_year, "TE", "")
        End If
    End Sub

End Class
