' The server side of the browser jobs that were fixed when they
' were tried together in a browser, through the running site behind the login. The test data uses
' IDs that begin with V9.
<Collection("Site")>
Public Class BrowserJobsSiteTests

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

    ''' <summary>Security: an employee's Project module whose stored row holds fewer flags than its
    ''' 19 rights (14, as the Default profile stores it) shows its own rights, and Save with right 5
    ''' unticked turns off that flag alone.</summary>
    <Fact>
    Public Sub SecurityShowsAndSavesAModuleWithFewerStoredFlags()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub, EmpNSS) VALUES ('V9SEC', 'Sec', 'Active', 0, 'Default')")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'V9SEC'")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'V9SEC', @p0)", WebSuite.mdlEncryption.DoEncrypt("V9SEC") & "|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (16, 'V9SEC', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|')")
        Dim lsPage As String = Post("Security/FrmSecurity.aspx", Open("Security/FrmSecurity.aspx"), "ddShowList", "ddShowList=Employee")
        lsPage = Post("Security/FrmSecurity.aspx", lsPage, "txtEmployee", "txtEmployee=V9SEC")
        lsPage = Post("Security/FrmSecurity.aspx", lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(GrdModule\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select</a></td><td[^>]*>16</td>").Groups(1).Value)
        Assert.Contains("19. Allow Edit Project Class", lsPage)
        Dim lsBox As String = Regex.Match(lsPage, "<input[^>]*name=""grdAccessName\$ctl06\$CheckBox2""[^>]*>").Value
        Post("Security/FrmSecurity.aspx", lsPage.Replace(lsBox, lsBox.Replace(" checked=""checked""", "")), "lnkSave", "hddChangeUserSecurity=-1")
        Assert.Equal("1|1|1|1|0|1|1|1|1|1|1|1|1|1|1|1|1|1|1|", LoginSite.Scalar("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'V9SEC' AND ModuleID = 16"))
    End Sub

End Class
