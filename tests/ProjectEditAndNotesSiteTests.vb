Imports Xunit

' Through the running site, behind the login: the project screen and the
' project notes. The rows this file makes have IDs that start with M56A; its projects are removed
' after each test (the project lists' first page holds 30).
<Collection("Site")>
Public Class ProjectEditAndNotesSiteTests
    Implements IDisposable

    Private Const Edit As String = "Project/ProjectEdit.aspx?ProjectID=M56AP%3a01&ProjectLevel=1"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M56AC', 'Fifty Six Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax, ProjectIRate, ProjectIRateDays) " &
                          "VALUES ('M56AP:01', 'M56AP', '01', 'Fifty six works', 'M56AC', 'SUPERVISOR', 'Hourly', 0, 'Active', 0, 0, 0)")
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID LIKE 'M56A%'")
    End Sub

    ''' <summary>A project turned from Hourly to Overhead has its billable time entries marked
    ''' non-billable, as one turned to Marketing has.</summary>
    <Fact>
    Public Sub AProjectTurnedOverheadMarksItsTimeNonBillable()
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, TEBill) " &
                          "VALUES ('{0A56A000-0000-4000-8000-0000000000E1}', '2026-05-01 00:00:00', 'SUPERVISOR', 'M56AP:01', 'M56AA', 'M56A survey', 2, 50, -1)")
        Dim lsPage As String = LoginSite.PostBack(Edit, LoginSite.GetPage(Edit, mcSession), "cmbContractType", mcSession, "cmbContractType=Overhead")
        LoginSite.PostBack(Edit, lsPage, "lnkSave", mcSession, "cmbContractType=Overhead")
        Assert.Equal("Overhead", LoginSite.Scalar("SELECT ProjectConType FROM Project WHERE ProjectID = 'M56AP:01'"))
        Assert.Equal("0", LoginSite.Scalar("SELECT TEBill FROM TimeEntry WHERE TEID = '{0A56A000-0000-4000-8000-0000000000E1}'"))
    End Sub

    ''' <summary>A note that one user adds while another saves his own is added: it overwrites no
    ''' other note.</summary>
    <Fact>
    Public Sub ANoteAddedWhileAnotherUserSavesTouchesNoOtherNote()
        Const lsJournal As String = "ProjectCenter/frmProjCenterJournal.aspx?projID=M56AP:01"
        Dim lcOther As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsOther As String = LoginSite.PostBack(lsJournal, LoginSite.GetPage(lsJournal, lcOther), "lnkNew", lcOther)
        lsOther = LoginSite.PostBack(lsJournal, lsOther, "lnkNewJournalSave", lcOther, "txtNewJournalNote=M56A first", "txtProjID=M56AP:01")
        Dim lsPage As String = LoginSite.PostBack(lsJournal, LoginSite.GetPage(lsJournal, mcSession), "lnkNew", mcSession)
        LoginSite.PostBack(lsJournal, lsOther, "lnkNewJournalSave", lcOther, "txtNewJournalNote=M56A second", "txtProjID=M56AP:01")
        LoginSite.PostBack(lsJournal, lsPage, "lnkNewJournalSave", mcSession, "txtNewJournalNote=M56A mine", "txtProjID=M56AP:01")
        Assert.Equal("M56A mine|M56A second", LoginSite.Scalar("SELECT group_concat(Notes, '|') FROM (SELECT Notes FROM ProjectJournal WHERE ProjectID = 'M56AP:01' ORDER BY Notes)"))
    End Sub

    ''' <summary>A project whose contract type, status and yes/no columns are empty opens with the
    ''' whole form filled (the fill stopped at the first empty one, so a save wrote the rest back
    ''' blank).</summary>
    <Fact>
    Public Sub AProjectWithEmptyTypeStatusAndFlagsOpensWhole()
        LoginSite.Execute("UPDATE Project SET ProjectConType = NULL, ProjectStatus = NULL, MSTNoItemTax = NULL, METNoItemTax = NULL, ExpPartofContract = NULL, UseCustomInvNum = NULL, " &
                          "ProjectControlOff = NULL, MaxRetainageAmt = NULL, NoTax = NULL, ProjectOther7 = 'M56A seventh' WHERE ProjectID = 'M56AP:01'")
        Assert.Matches("value=""M56A seventh""[^>]*name=""txtOther7""", LoginSite.GetPage(Edit, mcSession))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID LIKE 'M56A%'")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE TEID = '{0A56A000-0000-4000-8000-0000000000E1}'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M56AP:01'")
    End Sub

End Class
