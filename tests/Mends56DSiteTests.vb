Imports System.Text.RegularExpressions
Imports Xunit

' Issue 56 (helper D) through the running site, behind the login: vendors, users' passwords. The
' rows this file makes have IDs that start with M56D.
<Collection("Site")>
Public Class Mends56DSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ''' <summary>A password set in Manage Web Users for an employee whose login differs from the
    ''' ID is the one stored for that employee, whose other settings stay.</summary>
    <Fact>
    Public Sub ManageWebUsersSetsThePasswordOfAnEmployeeWithItsOwnLogin()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpLName, EmpFName, IsSub, Status) VALUES ('M56DA', 'M56DLOGIN', 'Ames', 'Dora', 0, 'Active')")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID IN ('M56DA', 'M56DLOGIN')")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'M56DA', 'OLDPWD|1|')")
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = LoginSite.GetPage("UserManagement.aspx", lcSession)
        lsPage = LoginSite.PostBack("UserManagement.aspx", lsPage, "ddRows", lcSession, "ddRows=100")
        Dim lsRow As String = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>M56DA<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Dim lsSelect As String = Regex.Match(lsRow, "__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value
        Assert.NotEqual("", lsSelect)
        lsPage = LoginSite.PostBack("UserManagement.aspx", lsPage, lsSelect, lcSession)
        lsPage = LoginSite.PostBack("UserManagement.aspx", lsPage, "!btnSavePassword", lcSession, "txtNewPwd=newpw1", "txtConfirmPwd=newpw1")
        Assert.Contains("Password changed successfully.", lsPage)
        Dim lsSettings As String = LoginSite.Scalar("SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = 'M56DA'")
        Assert.False(lsSettings.StartsWith("OLDPWD"), lsSettings)
        Assert.EndsWith("|1|", lsSettings)
    End Sub

    ''' <summary>A vendor whose role and submit-to are not set opens with everything it holds:
    ''' the fields that come after the role are filled as well.</summary>
    <Fact>
    Public Sub AVendorWithoutARoleOpensWithItsLaterFields()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpLName, EmpFName, IsSub, Status, EmpRole, SubmitTo, EmpContact) VALUES ('M56DV', 'M56DV', 'Vane', 'Iris', -1, 'Active', NULL, NULL, 'Noor Vane')")
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = LoginSite.GetPage("Vendor/VendorEdit.aspx?EmployeeID=M56DV", lcSession)
        Assert.Contains("value=""Noor Vane"" name=""txtEmpDetFName""", lsPage)
        Assert.Contains("value=""M56DV"" name=""txtLogin""", lsPage)
    End Sub

    ''' <summary>A user who has changed the password can change it again in the same session,
    ''' giving the new one as the old.</summary>
    <Fact>
    Public Sub APasswordChangesTwiceInOneSession()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpLName, EmpFName, IsSub, Status) VALUES ('M56DB', 'M56DB', 'Bell', 'Ezra', 0, 'Active')")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'M56DB'")
        ' Without a row of its own, the user's password is the ID.
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("M56DB", "m56db")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) SELECT 0, 'M56DB', Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = 'SUPERVISOR'")
        For Each lsPwd As String() In {New String() {"m56db", "first1"}, New String() {"first1", "second2"}}
            Dim lsPage As String = LoginSite.GetPage("ApplicationSettings/changePwd.aspx", lcSession)
            lsPage = LoginSite.PostBack("ApplicationSettings/changePwd.aspx", lsPage, "lnkSave", lcSession, "txtPW=" & lsPwd(0), "txtNewPwd=" & lsPwd(1), "txtConfirmPwd=" & lsPwd(1))
            Assert.Contains("Password changed successfully.", lsPage)
        Next
    End Sub

End Class
