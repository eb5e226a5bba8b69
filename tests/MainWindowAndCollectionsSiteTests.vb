' Faults seen in a browser (the main window's Report Center, Collections' periods) through
' the running site, behind the login: each page opened where the program links to it and posted
' back as a browser does.
<Collection("Site")>
Public Class MainWindowAndCollectionsSiteTests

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

    ''' <summary>Collections' Refresh with the Custom period and both date boxes left empty lists
    ''' today's invoices instead of failing.</summary>
    <Fact>
    Public Sub CollectionsRefreshWithEmptyCustomDates()
        Post("Company/frmlicense.aspx", Open("Company/frmlicense.aspx"), "lnkValidate", "txtCompName=K3 Works", "txtLicKey=K3-KEY", "txtRegKey=K3-REG")
        Const Url As String = "Collection/CollectionInvoices.aspx"
        Dim lsPage As String = Post(Url, Post(Url, Open(Url), "ddPTOPeriod", "ddPTOPeriod=Custom"), "lnkRefresh", "txtDateFrom1=", "txtDateTo1=")
        Dim lsToday As String = Today.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture)
        Assert.Equal(lsToday & "-" & lsToday, Box(lsPage, "txtDateFrom1") & "-" & Box(lsPage, "txtDateTo1"))
    End Sub

    ''' <summary>The allocation's activity list under project control (PC empty, read as on) lists
    ''' every active activity for a project that controls none, and only the controlled ones for a
    ''' project that does. Its rows go first in the lists (IDs 0K3...) and are removed after.</summary>
    <Fact>
    Public Sub TheListUnderProjectControlFiltersOnlyAProjectThatControls()
        Try
            LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, IsInActive) VALUES ('0K3A1', 'K3 Design', 0), ('0K3A2', 'K3 Drafting', 0)")
            LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectControlOff) VALUES ('0K3P1', 'K3 Free', 'Active', 0), ('0K3P2', 'K3 Controlled', 'Active', 0)")
            LoginSite.Execute("INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID) VALUES ('{33333333-0000-4000-8000-000000000003}', '0K3P2', 2, '0K3A2')")
            Dim lfList = Function(psProjectID As String) String.Join("|", Regex.Matches(Open("ListHandler.ashx?frm=tc1&txtBx=3&ReqObj=0&CRul=False&flts=False&FromPC=False&PC=&SkipEmployeeControl=True&cPID=" & psProjectID),
                                                                                       """ID"":""(0K3[^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
            Assert.Equal("0K3A1|0K3A2", lfList("0K3P1"))
            Assert.Equal("0K3A2", lfList("0K3P2"))
        Finally
            LoginSite.Execute("DELETE FROM ProjectControl WHERE ProjectID LIKE '0K3%'")
            LoginSite.Execute("DELETE FROM Project WHERE ProjectID LIKE '0K3%'")
            LoginSite.Execute("DELETE FROM Activity WHERE ActivityID LIKE '0K3%'")
        End Try
    End Sub

End Class
