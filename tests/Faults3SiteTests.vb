' Faults seen in a browser (issue 29: the main window's Report Center) through
' the running site, behind the login: each page opened where the program links to it and posted
' back as a browser does.
<Collection("Site")>
Public Class Faults3SiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    Private Function Open(ByVal psPath As String) As String
        Return LoginSite.GetPage(psPath, mcSession)
    End Function

    Private Function Post(ByVal psPath As String, ByVal psPage As String, ByVal psTarget As String, ParamArray psFields As String()) As String
        Return LoginSite.PostBack(psPath, psPage, psTarget, mcSession, psFields)
    End Function

    ''' <summary>The main window opened on the Report Center (pageName=allreports) loads it through
    ''' the login page's hand-over of the session.</summary>
    <Fact>
    Public Sub TheMainWindowOpensTheReportCenterThroughTheHandOver()
        Assert.Contains("pageLoad('Default.aspx?LoadApp=ReportCenter','ts_report','Report Center','btnreport')", Open("wbFrmMain.aspx?pageName=allreports"))
    End Sub

End Class
