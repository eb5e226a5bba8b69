' The time and expense, time-off and to-do pages through the
' running site, behind the login: the panels that the pages' code shows or hides hold their
' controls, and the columns that the code hides by CSS class are hidden. IDs begin with M38.
<Collection("Site")>
Public Class TimeExpensePagesMarkupSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, IsSub, AutoApproveTime) VALUES ('M38E1', 'Mia', 'Stone', 'Active', 100, 50, 0, 0, 0, 0)")
    End Sub

    ''' <summary>Unticking Show Weekends gives Saturday's and Sunday's columns the class that the
    ''' page defines as hidden; ticking it shows them again. The expense log defines hiddenColumn.</summary>
    <Fact>
    Public Sub SimpleTimeCardHidesTheWeekendColumns()
        Const lsUrl As String = "TimeExpense/SimpleTE.aspx"
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "lnkRefresh", mcSession, "txtEmpProj=M38E1")
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "chkShowWeekends", mcSession, "chkShowWeekends=on")
        Assert.Contains(".BQGridCellDisplayNone { display: none; }", lsPage)
        Assert.DoesNotMatch("<th class=""BQGridCellDisplayNone""[^>]*>(Sat|Sun)<", lsPage)
        lsPage = LoginSite.PostBack(lsUrl, Regex.Replace(lsPage, "(<input[^>]*id=""chkShowWeekends""[^>]*?)\schecked=""checked""", "$1"), "chkShowWeekends", mcSession)
        Assert.Matches("<th class=""BQGridCellDisplayNone""[^>]*>Sat<", lsPage)
        Assert.Matches("<th class=""BQGridCellDisplayNone""[^>]*>Sun<", lsPage)
        Assert.Contains(".hiddenColumn { display: none; }", LoginSite.GetPage("TimeExpense/EL1.aspx", mcSession))
    End Sub

    ''' <summary>The reviewer's Show More Filters shows the panel with the filter boxes, and Hide More
    ''' Filters hides it again.</summary>
    <Fact>
    Public Sub ReviewerShowsAndHidesItsMoreFilters()
        Const lsUrl As String = "TimeExpense/Reviewer.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Assert.DoesNotContain("id=""chkApprovedOnly""", lsPage)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkShowFilters", mcSession)
        Assert.Contains(">Hide More Filters<", lsPage)
        Assert.Matches("id=""PanelMoreFilters""[\s\S]*id=""chkApprovedOnly""[\s\S]*id=""Chck_ShowExpenseEntryOnly""", lsPage)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkShowFilters", mcSession)
        Assert.Contains(">Show More Filters<", lsPage)
        Assert.DoesNotContain("id=""chkApprovedOnly""", lsPage)
    End Sub

    ''' <summary>The to-do list hides its edit panel, which holds the task's boxes and its time
    ''' entry's; New shows it.</summary>
    <Fact>
    Public Sub ToDoEditPanelHoldsTheTasksBoxes()
        Const lsUrl As String = "ToDo/frmTasks.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Matches("<div id=""PnlNewTask"" style=""display:none;"">[\s\S]*id=""txtSubject""[\s\S]*id=""txtHoursTE""", lsPage)
        Assert.Matches("<div id=""PnlNewTask"" style=""display:block;"">", LoginSite.PostBack(lsUrl, lsPage, "lnkNew", mcSession))
    End Sub

End Class
