' Through the running site, behind the login: the employee chart's monthly hours.
' The rows this file makes have IDs that start with M52F; they are removed after each test.
<Collection("Site")>
Public Class EmployeeChartSiteTests
    Implements IDisposable

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>The chart adds up a day's hours once each, however many expense rows the employee
    ''' has on that day.</summary>
    <Fact>
    Public Sub TheChartCountsADaysHoursOnceBesideSeveralExpenses()
        Dim lsDay As String = New Date(Date.Today.Year, Date.Today.Month, 1).ToString("yyyy-MM-dd 00:00:00")
        LoginSite.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, TEHours, aHours, TEBillStatus) VALUES " &
                          "('{52F00000-0000-4000-8000-000000000001}', 'M52FEMP', @p0, 3, 3, 'P'), ('{52F00000-0000-4000-8000-000000000002}', 'M52FEMP', @p0, 2, 2, 'N')", lsDay)
        LoginSite.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ELDate, ELUnits, ELCost, ELBilled) VALUES " &
                          "('{52F00000-0000-4000-8000-000000000011}', 'M52FEMP', @p0, 1, 10, 'N'), ('{52F00000-0000-4000-8000-000000000012}', 'M52FEMP', @p0, 1, 20, 'N')", lsDay)
        Dim lsPage As String = LoginSite.GetPage("Chart.aspx?ID=M52FEMP", mcSession)
        Assert.Matches("Billed Hours\s*</caption><tr>\s*<th>[^<]*</th><td>3</td>", lsPage)
        Assert.Matches("Unbilled Hours\s*</caption><tr>\s*<th>[^<]*</th><td>2</td>", lsPage)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'M52FEMP'")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = 'M52FEMP'")
    End Sub

End Class
