' Issue 43 items 3 and 4 and issue 46 item 5 through the running site, behind the login: a new
' employee's state withholding, a security profile's rights, a new profile's right. The rows this file
' makes have IDs and names that start with F8; they are removed after each test.
<Collection("Site")>
Public Class Faults8SiteTests
    Implements IDisposable

    Private Const EmployeeView As String = "Employee/EmployeeView.aspx"
    Private Const Security As String = "Security/FrmSecurity.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>A new employee saved with a State W-2 ID and a State Withholding ID stores both.</summary>
    <Fact>
    Public Sub ANewEmployeeKeepsItsStateW2AndWithholdingIDs()
        LoginSite.PostBack(EmployeeView, LoginSite.GetPage(EmployeeView, mcSession), "lnkSave", mcSession,
                           "txtEmpID=F8EMP", "txtEmpFName=Fay", "txtEmpLName=Eighth", "txtEmpBR=100", "txtEmpCR=50",
                           "txtEmpStateW2=W2-F8", "txtStateWith=WH-F8")
        Assert.Equal("W2-F8|WH-F8", LoginSite.Scalar("SELECT EPStateW2ID || '|' || EPStatesWH FROM Employee WHERE EmployeeID = 'F8EMP'"))
    End Sub

    ''' <summary>A profile's module unticked and saved is still unticked when the profile is opened
    ''' again.</summary>
    <Fact>
    Public Sub AProfilesChangedRightReadsBackAfterReopening()
        LoginSite.Execute("INSERT OR REPLACE INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (0, 'F8PROFILE', @p0)", "|1|" & String.Concat(Enumerable.Repeat("1|", 74)))
        Const Budget As String = "<input[^>]*checked=""checked""[^>]*/></td><td>Budget</td>"
        Dim lsPage As String = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "txtEmployee", mcSession, "txtEmployee=F8PROFILE")
        Assert.Matches(Budget, lsPage)
        ' The user unticks Budget and saves.
        lsPage = Regex.Replace(lsPage, "(<input[^>]*)checked=""checked""([^>]*/></td><td>Budget</td>)", "$1$2")
        LoginSite.PostBack(Security, lsPage, "lnkSave", mcSession, "HiddenField4=1")
        lsPage = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "txtEmployee", mcSession, "txtEmployee=F8PROFILE")
        Assert.DoesNotMatch(Budget, lsPage)
        Assert.Matches("<input[^>]*checked=""checked""[^>]*/></td><td>Billing</td>", lsPage)
    End Sub

    ''' <summary>A profile made from Full Access on a fresh company keeps a Billing right unticked and
    ''' saved on it.</summary>
    <Fact>
    Public Sub ANewProfileKeepsABillingRightSavedOnIt()
        Const AllowToBill As String = "<input[^>]*checked=""checked""[^>]*/></td><td>03. Allow to Bill</td>"
        Dim lsPage As String = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "ddShowList", mcSession, "ddShowList=Security Profiles")
        lsPage = LoginSite.PostBack(Security, LoginSite.PostBack(Security, lsPage, "lnkSave", mcSession), "lnkTemplateNameOk", mcSession, "txtTemplateName=F8P2")
        lsPage = LoginSite.PostBack(Security, lsPage, "txtEmployee", mcSession, "txtEmployee=F8P2")
        Dim lsBilling As String = Regex.Match(lsPage, "(GrdModule\$ctl\d+\$ctl00)[^>]*>Select</a></td><td>4</td>").Groups(1).Value
        lsPage = LoginSite.PostBack(Security, lsPage, lsBilling, mcSession)
        Assert.Matches(AllowToBill, lsPage)
        ' The user unticks "03. Allow to Bill" and saves; the profile is opened again.
        LoginSite.PostBack(Security, Regex.Replace(lsPage, "(<input[^>]*)checked=""checked""([^>]*/></td><td>03. Allow to Bill</td>)", "$1$2"), "lnkSave", mcSession)
        lsPage = LoginSite.PostBack(Security, LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "ddShowList", mcSession, "ddShowList=Security Profiles"), "txtEmployee", mcSession, "txtEmployee=F8P2")
        lsPage = LoginSite.PostBack(Security, lsPage, lsBilling, mcSession)
        Assert.DoesNotMatch(AllowToBill, lsPage)
        Assert.Matches("<input[^>]*checked=""checked""[^>]*/></td><td>02. Allow Update</td>", lsPage)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID LIKE 'F8%'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'F8%'")
        LoginSite.Execute("DELETE FROM EmpSecurityTemplate WHERE SettingName LIKE 'F8%'")
    End Sub

End Class
