' Issue 40 item 1 through the running site, behind the login: text compared without regard to
' case. The rows this file makes have IDs that start with F7.
<Collection("Site")>
Public Class Faults7SiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>Manage Web Users changes the password of ALICE, whose login is alice (the code takes
    ''' the login as her ID), and she logs in with the new one.</summary>
    <Fact>
    Public Sub APasswordChangeReachesTheEmployeeWhoseLoginDiffersInCase()
        Const Users As String = "UserManagement.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub) VALUES ('F7ALICE', 'f7alice', 'Alice', 'Archer', 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'F7ALICE', @p0)", WebSuite.mdlEncryption.DoEncrypt("old") & "|1|")
        Dim lsPage As String = LoginSite.PostBack(Users, LoginSite.GetPage(Users, mcSession), "ddRows", mcSession, "ddRows=100")
        lsPage = LoginSite.PostBack(Users, lsPage, Regex.Match(lsPage, ">F7ALICE<.*?__doPostBack\(&#39;([^&]*)&#39;", RegexOptions.Singleline).Groups(1).Value, mcSession)
        Assert.Contains("Password changed successfully.", LoginSite.PostBack(Users, lsPage, "!btnSavePassword", mcSession, "txtNewPwd=Tulip7", "txtConfirmPwd=Tulip7"))
        LoginSite.LoggedIn("f7alice", "Tulip7")
    End Sub

End Class
