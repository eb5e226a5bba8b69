' The server sides of the type-ahead boxes' jobs (issue 29: the lists that the boxes read), through
' the running site behind the login. Test rows use IDs that start with A29.
<Collection("Site")>
Public Class TypeAheadSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, EmpCompany, IsSub, Status, EmpManager) VALUES " &
                          "('A29E1', 'Ada', 'Typed', NULL, 0, 'Active', NULL), ('A29V1', 'Val', 'Other', 'Others Co', -1, 'Active', NULL), ('A29V2', 'Vic', 'Mine', 'Mine Co', -1, 'Active', 'SUPERVISOR')")
    End Sub

    ''' <summary>Security in the employee view keeps the employees for its box's type-ahead, and the
    ''' engine that the type-ahead asks answers the typed start from them.</summary>
    <Fact>
    Public Sub TheSecurityEmployeeBoxListsTheEmployees()
        Const Url As String = "Security/FrmSecurity.aspx"
        LoginSite.PostBack(Url, LoginSite.GetPage(Url, mcSession), "ddShowList", mcSession, "ddShowList=Employee")
        Assert.Equal("[{""ID"":""A29E1""}]", LoginSite.GetPage("TimeExpense/Script/Proj_Engine.aspx?ids=A29E&SnName=SecManagerData", mcSession))
    End Sub

End Class
