Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: the simple time card. The rows
' this file makes have IDs that start with M56H; its project is removed after each test (the time
' card's project list pages at 30).
<Collection("Site")>
Public Class SimpleTimeCardSiteTests
    Implements IDisposable

    ''' <summary>
    ''' Every page request in this class goes to the simple time card at this path.
    ''' </summary>
    Private Const SimpleCard As String = "TimeExpense/SimpleTE.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    ''' <summary>
    ''' The constructor runs before each test. INSERT OR REPLACE lets it run again over rows left by
    ''' earlier runs without a duplicate-key failure.
    ''' </summary>
    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M56HC', 'Fifty Six Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus, ProjectConType, NoTax, ACRateSwitch, AutoApproveTE, PreventTEEL, Use_EmpfromBudgetOnly, TEMemoRequired, ProjectControlOff, StopatCtrlHrs, ELMemoRequired) " &
                          "VALUES ('M56HP', 'Fifty six job', 'M56HC', 'Active', 'Hourly', 0, -1, 0, 0, 0, 0, 0, 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_BillRate, AC_CostRate, IsInActive, OTBR) VALUES ('M56HA', 'Design', -1, 90, 45, 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, IsSub, AutoApproveTime) VALUES ('M56HE', 'Ann', 'M56HE', 'Active', 100, 50, 0, 0, 0, 0)")
        ' The employee's old entries are removed so the card starts with no rows.
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'M56HE'")
    End Sub

    ''' <summary>
    ''' This runs after each test and removes the entries and the project. The client, activity and
    ''' employee stay, and the next constructor replaces them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'M56HE'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M56HP'")
    End Sub

    ''' <summary>Clear Blank Rows removes the week's rows without hours wherever they stand: a row
    ''' whose entry has zero hours, above a row with 5 hours, goes and the 5-hour row stays.</summary>
    <Fact>
    Public Sub ClearBlankRowsKeepsTheRowsWithHours()
        Dim ldDay As Date = Today.AddDays(-2)
        ' InvariantCulture keeps the slashes in MM/dd/yyyy whatever the thread's culture is.
        Dim lsDate As String = ldDay.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' DayOfWeek runs from 0 for Sunday to 6, and picks the H field of that weekday's column.
        ' If ldDay is a Wednesday, for example, the fields are H3.
        Dim lsDay As String = CInt(ldDay.DayOfWeek).ToString()
        ' The refresh loads the employee's week for that date, and the save below is posted from
        ' this response.
        Dim lsPage As String = LoginSite.PostBack(SimpleCard, LoginSite.GetPage(SimpleCard, mcSession), "lnkRefresh", mcSession, "txtEmpProj=M56HE", "txtPeriodDate=" & lsDate)
        ' Row ctl02, which becomes the blank row, stands above row ctl03, which has 5 hours.
        LoginSite.PostBack(SimpleCard, lsPage, "lnkSave", mcSession,
                           "gridTESimple$ctl02$txtProjectID=M56HP", "gridTESimple$ctl02$txtActivityID=M56HA", "gridTESimple$ctl02$txtTEDescription=M56H blank", "gridTESimple$ctl02$H" & lsDay & "=1",
                           "gridTESimple$ctl03$txtProjectID=M56HP", "gridTESimple$ctl03$txtActivityID=M56HA", "gridTESimple$ctl03$txtTEDescription=M56H hours", "gridTESimple$ctl03$H" & lsDay & "=5")
        ' The blank row is saved with 1 hour and then set to zero here. This leaves a stored entry
        ' with zero hours for the clear to find.
        LoginSite.Execute("UPDATE TimeEntry SET aHours = 0, TEHours = 0 WHERE EmployeeID = 'M56HE' AND TEDescription = 'M56H blank'")
        ' A fresh GET and refresh show the zeroed row as it now stands in the database.
        lsPage = LoginSite.PostBack(SimpleCard, LoginSite.GetPage(SimpleCard, mcSession), "lnkRefresh", mcSession, "txtEmpProj=M56HE", "txtPeriodDate=" & lsDate)
        ' The blank row is shown before the clear, so its absence afterwards is due to Clear Blank
        ' Rows.
        Assert.Contains("value=""M56H blank""", lsPage)
        lsPage = LoginSite.PostBack(SimpleCard, lsPage, "lnkClearBlankRows", mcSession)
        ' The 5-hour row has moved up into ctl02, the slot the blank row held.
        Assert.Matches("value=""M56H hours""[^>]*name=""gridTESimple\$ctl02\$txtTEDescription""", lsPage)
        Assert.DoesNotContain("value=""M56H blank""", lsPage)
    End Sub

End Class
