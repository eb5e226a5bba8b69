Imports Xunit

' Through the running site, behind the login: the project notes' periods. The rows this
' file makes have IDs that start with M60.
<Collection("Site")>
Public Class ProjectNotesPeriodsSiteTests
    Implements IDisposable

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M60C', 'Sixty Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax, ProjectIRate, ProjectIRateDays) " &
                          "VALUES ('M60P', 'M60P', '', 'Sixty works', 'M60C', 'SUPERVISOR', 'Hourly', 0, 'Active', 0, 0, 0)")
    End Sub

    ''' <summary>"As of Last Month" lists the notes up to the last day of last month (it stopped on
    ''' its first day).</summary>
    <Fact>
    Public Sub TheNotesAsOfLastMonthReachItsLastDay()
        LoginSite.Execute("INSERT OR REPLACE INTO ProjectJournal (JournalID, EmployeeID, jDate, jTYPE, Notes, ProjectID, Status) " &
                          "VALUES ('{0A60A000-0000-4000-8000-000000000001}', 'SUPERVISOR', @p0, 4, 'M60 month end', 'M60P', 0)",
                          New Date(Today.Year, Today.Month, 1).AddDays(-1).ToString("yyyy-MM-dd 00:00:00"))
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.GetPage("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=M60P&pRowindex=0&RowIndexForSelection=1&CurrentPageNo=0", lcSession)
        Const lsJournal As String = "ProjectCenter/frmProjCenterJournal.aspx?projID=M60P"
        Assert.Contains("M60 month end", LoginSite.PostBack(lsJournal, LoginSite.GetPage(lsJournal, lcSession), "ddPeriod", lcSession, "ddPeriod=As of Last Month"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID = 'M60P'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M60P'")
    End Sub

End Class
