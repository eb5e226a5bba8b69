' The Report Center's pages through the running site: the dialogs and lists that
' the code opens stand in their panels and show only when their buttons open them, and the
' fields show their names. The Report Center is reached as WebSuite's link reaches it.
Imports System.Net
Imports System.Text.RegularExpressions

<Collection("Site")>
Public Class ReportCenterMarkupSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private Const Statements As String = "ReportCenter/ReportCenter/Statements.aspx"
    Private Const Reports As String = "ReportCenter/ReportCenter/MoreReports.aspx"

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        LoginSite.GetPage("Default.aspx", New CookieContainer())
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M39C1','M39c One','Active')")
    End Sub

    ' The memorize dialog is not on the page until Memorize opens it; a name left empty keeps it
    ' open with the page's message, Cancel closes it. The tabs read Standard, Memorized, Favorites.
    <Fact>
    Public Sub TheMemorizeDialogShowsOnlyWhenMemorizeOpensIt()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("ReportCenter", lsPage)
        Assert.Matches("id=""pnlMemorizedTab""[^>]*>\s*Memorized\s*</div>", lsPage)
        Assert.DoesNotContain("txtMemorizeReportName", lsPage)
        lsPage = LoginSite.PostBack(Reports, lsPage, "", lcSession, "txtFind=Client List.rpt", "HiddenFind=Client List")
        Assert.DoesNotContain("txtMemorizeReportName", lsPage)
        lsPage = LoginSite.PostBack(Reports, lsPage, "lnkMemorize", lcSession)
        Assert.Matches(">Report name</span>\s*<input[^>]*id=""txtMemorizeReportName""", lsPage)
        lsPage = LoginSite.PostBack(Reports, lsPage, "lnkMemorizeOk", lcSession, "txtMemorizeReportName=")
        Assert.Contains("You must enter a report name before memorizing it.", lsPage)
        Assert.Contains("id=""lnkMemorizeOk""", lsPage)
        Assert.DoesNotContain("id=""lnkMemorizeOk""", LoginSite.PostBack(Reports, lsPage, "lnkMemorizeCancel", lcSession))
    End Sub

    ' Statements' template list shows when its button opens it (a custom statement), the item
    ' list when the selected clients' button opens it; each hides when the other opens.
    <Fact>
    Public Sub StatementsListsShowAsTheirButtonsSay()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        Assert.DoesNotContain("gridStatementTypes", lsPage)
        Assert.DoesNotContain("gridStatements_PC", lsPage)
        lsPage = LoginSite.PostBack(Statements, lsPage, "StatementType", lcSession, "StatementType=optCustomStat")
        lsPage = LoginSite.PostBack(Statements, lsPage, "", lcSession, "imgbtnStatementTypes.x=2", "imgbtnStatementTypes.y=2")
        Assert.Contains("id=""gridStatementTypes""", lsPage)
        lsPage = LoginSite.PostBack(Statements, lsPage, "Basic_AllClients", lcSession, "Basic_AllClients=Selected Clients")
        Assert.DoesNotContain("gridStatementTypes", lsPage)
        lsPage = LoginSite.PostBack(Statements, lsPage, "", lcSession, "imgtxtDiscrete1.x=2", "imgtxtDiscrete1.y=2")
        Assert.Matches("id=""gridStatements_PC""[\s\S]*M39C1", lsPage)
        Assert.Matches("Selected clients\s*<input[^>]*id=""txtDiscrete1""", lsPage)
    End Sub

End Class
