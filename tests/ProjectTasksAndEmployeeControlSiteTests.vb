Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: the Project Center's tasks tab
' and the screens that skip an employee's control. The rows this file makes have IDs that start
' with M58A.
<Collection("Site")>
Public Class ProjectTasksAndEmployeeControlSiteTests
    Implements IDisposable

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>The second page of one project's tasks (21 of them, among others' tasks) holds
    ''' that project's last task only: the pager counted and paged every task.</summary>
    <Fact>
    Public Sub TheSecondPageOfAProjectsTasksHoldsOnlyThatProjectsTasks()
        For i As Integer = 1 To 21
            LoginSite.Execute("INSERT INTO ToDoTable (ToDoID, EntryType, LinkedRecordID, Subject, Priority, Status, OwnerID, AssignedTo) VALUES " &
                              "(@p0, 3, 'M58AP', @p1, 1, 'Active', 'SUPERVISOR', 'SUPERVISOR'), (@p2, 3, 'M58AQ', @p3, 1, 'Active', 'SUPERVISOR', 'SUPERVISOR')",
                              "{0A58A000-0000-4000-8000-" & i.ToString("D12") & "}", "M58A own " & i.ToString("D2"),
                              "{0A58A000-0000-4000-8001-" & i.ToString("D12") & "}", "M58A other " & i.ToString("D2"))
        Next
        Const lsTab As String = "ProjectCenter/frmprojectcenterTasks.aspx?pParticularLinkedRecordID=M58AP&EntryType=3"
        Dim lsPage As String = LoginSite.GetPage(lsTab, mcSession)
        Dim lsNext As String = Regex.Match(lsPage, "(gridToDoLists\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">&gt;<").Groups(1).Value
        lsPage = LoginSite.PostBack(lsTab, lsPage, lsNext, mcSession)
        Assert.Contains(">M58A own 21<", lsPage)
        Assert.DoesNotContain("M58A other", lsPage)
        Assert.DoesNotMatch("&#39;\)"">&gt;<", lsPage)
    End Sub

    ''' <summary>A screen ticked for an employee who has no rights row for its module is not
    ''' saved, and the save says so rather than "Data saved successfully."</summary>
    <Fact>
    Public Sub ATickThatCannotBeSavedIsNotReportedAsSaved()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, EmpFName, Status, IsSub) VALUES ('M58AE', 'Fifty', 'Eight', 'Active', 0)")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (8, 'M58AE', '" & String.Concat(Enumerable.Repeat("1|", 24)) & "')")
        Const lsEC As String = "Project/ProjectControl.aspx?pSViewBY=pEC"
        LoginSite.PostBack(lsEC, LoginSite.GetPage(lsEC, mcSession), "txtProject", mcSession, "txtProject=M58AE")
        Const lsUrl As String = "Project/frmSkipEmployeeControlFor.aspx"
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "lnkSave", mcSession, "chkTimeEntryScreen=on", "chkCustomReports=on")
        Assert.Contains("Data could not be saved.", lsPage)
        Assert.DoesNotContain("Data saved successfully.", lsPage)
        Assert.Equal("0", LoginSite.Scalar("SELECT substr(Settings, 45, 1) FROM SecurityTable WHERE EmployeeID = 'M58AE' AND ModuleID = 8"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM ToDoTable WHERE LinkedRecordID IN ('M58AP', 'M58AQ')")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'M58AE'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID = 'M58AE'")
    End Sub

End Class
