Imports Xunit

' Through the running site, behind the login: the employee type-ahead engine.
' The rows this file makes have IDs that start with M58E; they are removed after each test.
<Collection("Site")>
Public Class EmployeeTypeAheadSiteTests
    Implements IDisposable

    Private Const Engine As String = "TimeExpense/Script/EmpVen_Engine.aspx?ids=M58E&tn=E&SnName="
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('M58EA', 'Ann', 'Budget', 0, 'Active'), ('M58EZ', 'Zed', 'Other', 0, 'Active')")
    End Sub

    ''' <summary>The type-ahead answers a request that comes without a referrer (it failed with an
    ''' error).</summary>
    <Fact>
    Public Sub TheEmployeeLookupAnswersWithoutAReferrer()
        Assert.Equal("[{""ID"":""M58EA |. Ann Budget""},{""ID"":""M58EZ |. Zed Other""}]", LoginSite.GetPage(Engine & "M58EAll", mcSession))
    End Sub

    ''' <summary>A project whose budget is set to use only its own employees offers only the budget's
    ''' employees.</summary>
    <Fact>
    Public Sub AProjectOnItsBudgetsEmployeesOffersOnlyThose()
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectCode, ProjectPhase, ProjectName, EmployeeID, ProjectConType, ProjectStatus, BudgetID, Use_EmpfromBudgetOnly) " &
                          "VALUES ('M58EP:01', 'M58EP', '01', 'Budget works', 'SUPERVISOR', 'Hourly', 'Active', 'M58EB', -1)")
        LoginSite.Execute("INSERT OR REPLACE INTO BudgetActivity (BAID, BudgetID, EmployeeID, ActivityID) VALUES ('{0A58E000-0000-4000-8000-0000000000B1}', 'M58EB', 'M58EA', 'M58EACT')")
        Assert.Equal("[{""ID"":""M58EA |. Ann Budget""}]", LoginSite.GetPage(Engine & "M58EBudget&cpid=M58EP:01", mcSession))
    End Sub

    ''' <summary>The list of the user's own row (AED=False) holds the logged-in user, whichever user
    ''' the request names.</summary>
    <Fact>
    Public Sub TheOwnRowListHoldsTheLoggedInUser()
        LoginSite.Execute("UPDATE Employee SET LoginID = EmployeeID WHERE EmployeeID = 'M58EA'")
        Assert.Equal("[{""ID"":""M58EA |. Ann Budget""}]", LoginSite.GetPage(Engine & "M58EOwn&AED=False&culi=M58EZ", LoginSite.LoggedIn("M58EA", "m58ea")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM BudgetActivity WHERE BudgetID = 'M58EB'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M58EP:01'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID IN ('M58EA', 'M58EZ')")
    End Sub

End Class
