' Issue 43 item 4 through the running site, behind the login: a security profile keeps its rights.
' The rows this file makes have names that start with F9; they are removed after each test.
<Collection("Site")>
Public Class Faults9SiteTests
    Implements IDisposable

    Private Const Security As String = "Security/FrmSecurity.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>A profile's module unticked and saved is still unticked when the profile is opened
    ''' again.</summary>
    <Fact>
    Public Sub AProfilesChangedRightReadsBackAfterReopening()
        LoginSite.Execute("INSERT OR REPLACE INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (0, 'F9PROFILE', @p0)", "|1|" & String.Concat(Enumerable.Repeat("1|", 74)))
        Const Budget As String = "<input[^>]*checked=""checked""[^>]*/></td><td>Budget</td>"
        Dim lsPage As String = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "txtEmployee", mcSession, "txtEmployee=F9PROFILE")
        Assert.Matches(Budget, lsPage)
        ' The user unticks Budget and saves.
        lsPage = Regex.Replace(lsPage, "(<input[^>]*)checked=""checked""([^>]*/></td><td>Budget</td>)", "$1$2")
        LoginSite.PostBack(Security, lsPage, "lnkSave", mcSession, "HiddenField4=1")
        lsPage = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "txtEmployee", mcSession, "txtEmployee=F9PROFILE")
        Assert.DoesNotMatch(Budget, lsPage)
        Assert.Matches("<input[^>]*checked=""checked""[^>]*/></td><td>Billing</td>", lsPage)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM EmpSecurityTemplate WHERE SettingName LIKE 'F9%'")
    End Sub

End Class
