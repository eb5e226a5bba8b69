Imports Xunit

' Through the running site, behind the login: report security and the
' security page. The rows this file makes have IDs that start with M56E (reports 056E...).
<Collection("Site")>
Public Class SecurityPagesSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>A profile's report list, sorted, shows the profile's denied report unticked, so a
    ''' Save after the sort keeps it denied.</summary>
    <Fact>
    Public Sub ReportSecuritySortedForAProfileKeepsItsDeniedReport()
        LoginSite.Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportFileName, ReportGroup, isSystemReport) VALUES ('{056E0000-0000-4000-8000-0000000000A1}', 'AAA M56E Report', 'm56e.rpt', 'M56EG', 0)")
        LoginSite.Execute("DELETE FROM ReportControl WHERE SettingName = 'M56E Profile'")
        LoginSite.Execute("INSERT INTO ReportControl (ReportControlID, ReportID, SettingName) VALUES ('{056E0000-0000-4000-8000-0000000000C1}', '{056E0000-0000-4000-8000-0000000000A1}', 'M56E Profile')")
        LoginSite.GetPage("Security/FrmSecurity.aspx", mcSession)
        Const lsUrl As String = "ReportList/ReportSecurity.aspx?VWBY=M56E%20Profile&Label=Security%20Profiles"
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "gridReportSecurity$ctl01$ctl00", mcSession)
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession)
        Assert.Equal("M56E Profile", LoginSite.Scalar("SELECT group_concat(SettingName) FROM ReportControl WHERE ReportID = '{056E0000-0000-4000-8000-0000000000A1}'"))
    End Sub

    ''' <summary>A report security save that fails partway (a trigger of the company refuses a row)
    ''' keeps the rows that were there and does not say that the data was saved.</summary>
    <Fact>
    Public Sub AFailedReportSecuritySaveKeepsTheDeniedReport()
        Const lsReport As String = "{056E0000-0000-4000-8000-0000000000A2}"
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('M56ERS', 'M56ERS', 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportFileName, ReportGroup, isSystemReport) VALUES (@p0, 'AAA M56E Locked', 'm56e2.rpt', 'M56EG', 0)", lsReport)
        LoginSite.Execute("DELETE FROM ReportControl WHERE EmployeeID = 'M56ERS'")
        LoginSite.Execute("INSERT INTO ReportControl (ReportControlID, ReportID, EmployeeID) VALUES ('{056E0000-0000-4000-8000-0000000000C2}', @p0, 'M56ERS')", lsReport)
        LoginSite.Execute("CREATE TRIGGER M56ELock BEFORE INSERT ON ReportControl WHEN NEW.ReportID = '" & lsReport & "' BEGIN SELECT RAISE(ABORT, 'BRINOMEX Custom Trigger: M56E locked'); END")
        Try
            Const lsSecurity As String = "Security/FrmSecurity.aspx"
            LoginSite.PostBack(lsSecurity, LoginSite.PostBack(lsSecurity, LoginSite.GetPage(lsSecurity, mcSession), "ddShowList", mcSession, "ddShowList=Employee"), "txtEmployee", mcSession, "txtEmployee=M56ERS")
            Const lsUrl As String = "ReportList/ReportSecurity.aspx?VWBY=M56ERS&Label=Employee"
            Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "lnkSave", mcSession)
            Assert.DoesNotContain("Data saved successfully", lsPage)
            Assert.Equal("M56ERS", LoginSite.Scalar("SELECT group_concat(EmployeeID) FROM ReportControl WHERE ReportID = @p0", lsReport))
        Finally
            LoginSite.Execute("DROP TRIGGER M56ELock")
        End Try
    End Sub

    ''' <summary>A password change writes the employee's stored rights back whole, those after an
    ''' empty field too.</summary>
    <Fact>
    Public Sub APasswordChangeKeepsTheRightsAfterAnEmptyField()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub) VALUES ('M56ESEC', 'M56ESEC', 'Tess', 'M56ESEC', 'Active', 0)")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'M56ESEC'")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'M56ESEC', @p0)", WebSuite.mdlEncryption.DoEncrypt("sec56") & "|1||0|1|")
        Const lsUrl As String = "Security/FrmSecurity.aspx?FromEmployee=True&EmployeeID=M56ESEC"
        LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "lnkChange", mcSession, "txtPassword=sec57", "txtReType=sec57", "HiddenField3=true")
        Assert.Equal("|1||0|1|", LoginSite.Scalar("SELECT substr(Settings, instr(Settings, '|')) FROM SecurityTable WHERE EmployeeID = 'M56ESEC' AND ModuleID = 0"))
        LoginSite.LoggedIn("M56ESEC", "sec57")
    End Sub

End Class
