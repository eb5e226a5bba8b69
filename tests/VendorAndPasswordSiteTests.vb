Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: vendors, passwords. The
' rows this file makes have IDs that start with M56D.
<Collection("Site")>
Public Class VendorAndPasswordSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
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
