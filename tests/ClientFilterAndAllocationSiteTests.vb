Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login. The rows this file makes have
' IDs that start with M56B; its project is removed after each test (the project lists' first page
' holds 30).
<Collection("Site")>
Public Class ClientFilterAndAllocationSiteTests
    Implements IDisposable

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>The client filter window ticks the saved clients only: with client M56BC10 saved,
    ''' M56BC1, whose ID is part of it, stays unticked.</summary>
    <Fact>
    Public Sub TheClientFiltersTickOnlyTheSavedClients()
        Const lsUrl As String = "Filters/FilterPageClient.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M56BC1', 'B one', 'Active'), ('M56BC10', 'B ten', 'Active')")
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        LoginSite.PostBack(lsUrl, lsPage, "lnkSaveClieFilters", mcSession, fs_Box(lsPage, "M56BC10") & "=on")
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_CLIENT_FILTERS'")
        Assert.Matches("name=""" & Regex.Escape(fs_Box(lsPage, "M56BC10")) & """[^>]*checked", lsPage)
        Assert.DoesNotMatch("name=""" & Regex.Escape(fs_Box(lsPage, "M56BC1")) & """[^>]*checked", lsPage)
    End Sub

    Private Shared Function fs_Box(ByVal psPage As String, ByVal psID As String) As String
        Return Regex.Match(psPage, "<td>" & psID & "</td><td><input [^>]*name=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>Allocating hours with a start date that cannot be read saves nothing and the page
    ''' stays up; with a date the allocation is saved.</summary>
    <Fact>
    Public Sub AnAllocationWithAnUnreadableDateIsNotSaved()
        Const lsUrl As String = "ProjectCenter/frmProjCenterAllocateHrsUnits.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('M56BP', 'Fifty six B', '', 'Hourly', 0, 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityCode) VALUES ('M56BA', 'M56BA')")
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "txtProject", mcSession, "txtProject=M56BP")
        Dim lsFields As String() = {"txtEmployee=SUPERVISOR", "txtActivity=M56BA", "txtControlHours=5"}
        Assert.Contains("name=""txtProject""", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, lsFields.Concat({"TxtStartDate=31/31/2026"}).ToArray()))
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM EmployeeProjectData WHERE ProjectID = 'M56BP'"))
        Assert.Contains("Data saved successfully.", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, lsFields.Concat({"TxtStartDate=05/01/2026"}).ToArray()))
        Assert.Equal("1", LoginSite.Scalar("SELECT COUNT(*) FROM EmployeeProjectData WHERE ProjectID = 'M56BP'"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM EmployeeProjectData WHERE ProjectID = 'M56BP'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M56BP'")
    End Sub

End Class
