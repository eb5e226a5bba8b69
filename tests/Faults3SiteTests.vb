' Faults seen in a browser (issue 29: the main window's Report Center, Collections' periods) through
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

    ' The text in the page's box psID.
    Private Shared Function Box(ByVal psPage As String, ByVal psID As String) As String
        Dim lsInput As String = Regex.Match(psPage, "<input[^>]*name=""" & psID & """[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(lsInput, "\svalue=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The main window opened on the Report Center (pageName=allreports) loads it through
    ''' the login page's hand-over of the session.</summary>
    <Fact>
    Public Sub TheMainWindowOpensTheReportCenterThroughTheHandOver()
        Assert.Contains("pageLoad('Default.aspx?LoadApp=ReportCenter','ts_report','Report Center','btnreport')", Open("wbFrmMain.aspx?pageName=allreports"))
    End Sub

    ''' <summary>After the licence page has refused a key, Collections' period Last Month writes
    ''' last month's first and last day into the date boxes, and All 1/1/1970 to 1/1/2099.</summary>
    <Fact>
    Public Sub CollectionsPeriodWritesItsDates()
        Post("Company/frmlicense.aspx", Open("Company/frmlicense.aspx"), "lnkValidate", "txtCompName=K3 Works", "txtLicKey=K3-KEY", "txtRegKey=K3-REG")
        Const Url As String = "Collection/CollectionInvoices.aspx"
        Dim ldFirst As Date = New Date(Today.Year, Today.Month, 1).AddMonths(-1)
        Dim lsPage As String = Post(Url, Open(Url), "ddPTOPeriod", "ddPTOPeriod=Last Month")
        Assert.Equal(ldFirst.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture) & "-" & ldFirst.AddMonths(1).AddDays(-1).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture),
                     Box(lsPage, "txtDateFrom1") & "-" & Box(lsPage, "txtDateTo1"))
        lsPage = Post(Url, lsPage, "ddPTOPeriod", "ddPTOPeriod=All")
        Assert.Equal("1/1/1970-1/1/2099", Box(lsPage, "txtDateFrom1") & "-" & Box(lsPage, "txtDateTo1"))
    End Sub

End Class
