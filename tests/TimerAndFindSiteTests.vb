Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: the timer and Find. The tests
' make no rows.
<Collection("Site")>
Public Class TimerAndFindSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>The timer's page state, which holds the user's password, reaches the browser
    ''' unreadable, and the page still posts back.</summary>
    <Fact>
    Public Sub TheTimersPageStateIsNotReadable()
        Dim lsPage As String = LoginSite.GetPage("TimeExpense/WbfrmTimer.aspx", mcSession)
        Assert.DoesNotContain("UserPwd", PageState(lsPage))
        Assert.Contains("All Fields are Required.", LoginSite.PostBack("TimeExpense/WbfrmTimer.aspx", lsPage, "lnkLog", mcSession, "txtempProj=M56GP", "txtempproj2=M56GE", "txtTime=1"))
    End Sub

    ''' <summary>Find with no keyword lists only the vendors for Vendor, not the employees (the
    ''' company's first, SUPERVISOR, among them).</summary>
    <Fact>
    Public Sub FindWithNoKeywordListsOnlyTheVendors()
        Dim lsPage As String = LoginSite.PostBack("Wbfrm_Find.aspx", LoginSite.GetPage("Wbfrm_Find.aspx", mcSession), "lb_DataTables", mcSession, "lb_DataTables=Vendor")
        lsPage = LoginSite.PostBack("Wbfrm_Find.aspx", lsPage, "cmdSearch", mcSession)
        Assert.Contains("Find Results", lsPage)
        Assert.DoesNotContain("SUPERVISOR", lsPage)
    End Sub

End Class
