Imports System.Text.RegularExpressions
Imports Xunit

' The projects, budgets, estimates, fee schedules, Project Center and allocation pages
' through the running site, behind the login: the panels that the code shows or hides hold
' their controls, and the pages whose code hides columns with hiddenColumn give it its rule.
<Collection("Site")>
Public Class ProjectPagesMarkupSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ''' <summary>The project's tab buttons show their captions, and each tab panel holds its
    ''' fields: Recurring Amount stands in Billing, the rules in Options, the accounts in
    ''' Defaults.</summary>
    <Fact>
    Public Sub TheProjectsTabPanelsHoldTheirFields()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectEdit.aspx", lcSession)
        Assert.Matches("(?s)id=""btnBilling""[^>]*>\s*Billing\s*</div>", lsPage)
        Assert.Matches("(?s)id=""pnlBillingTab""[^>]*>(?:(?!id=""pnlOptionTab"").)*Recurring Amount:</span> <input[^>]*id=""mskRecurring""", lsPage)
        Assert.Matches("(?s)id=""pnlOptionTab""[^>]*>(?:(?!id=""pnlDefaults"").)*id=""chkautoappTE""", lsPage)
        Assert.Matches("(?s)id=""pnlDefaults""[^>]*>(?:(?!id=""pnlTemplates"").)*id=""ddIncomeAccount""", lsPage)
    End Sub

    ''' <summary>The allocation page shows its allocation view or its calendar view, as its own
    ''' buttons choose, and defines the rule of the column class that the calendar hides.</summary>
    <Fact>
    Public Sub TheAllocationPageShowsOneViewAtATime()
        Const Url As String = "Project/AllocateHrsUnits.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        Assert.Contains(".hiddenColumn { display: none; }", lsPage)
        Assert.Matches("(?s)id=""DivAllocationView""[^>]*>(?:(?!</form>).)*id=""txtActivity""", lsPage)
        Assert.DoesNotContain("id=""DivCalendarView""", lsPage)
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkCalView", lcSession)
        Assert.Matches("(?s)id=""DivCalendarView""[^>]*>(?:(?!</form>).)*id=""ddViewByCalView""", lsPage)
        Assert.DoesNotContain("id=""DivAllocationView""", lsPage)
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkAllocationView", lcSession)
        Assert.Contains("id=""DivAllocationView""", lsPage)
        Assert.DoesNotContain("id=""DivCalendarView""", lsPage)
    End Sub

    ''' <summary>The other pages whose code hides columns with hiddenColumn give it its rule.</summary>
    <Theory>
    <InlineData("Budget/Budget.aspx")>
    <InlineData("Project/Project.aspx")>
    <InlineData("ProjectCenter/frmProjectCenterListView.aspx")>
    <InlineData("ProjectCenter/frmProjCenterTimeExpense.aspx")>
    Public Sub ThePagesDefineTheHiddenColumnRule(ByVal psUrl As String)
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Assert.Contains(".hiddenColumn { display: none; }", LoginSite.GetPage(psUrl, lcSession))
    End Sub

End Class
