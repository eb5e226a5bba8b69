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

End Class
