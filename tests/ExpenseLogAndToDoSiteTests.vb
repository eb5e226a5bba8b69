' Through the running site, behind the login: the simple expense log's lists
' and its entries without a description, the to-do pages' list of existing tasks. The rows this
' file makes have IDs that start with F5; its projects are removed after each test (the project
' lists' first page holds 30).
<Collection("Site")>
Public Class ExpenseLogAndToDoSiteTests
    Implements IDisposable

    Private Const SimpleLog As String = "TimeExpense/SimpleEL.aspx"
    Private Const ExpenseLog As String = "TimeExpense/EL1.aspx"
    Private Const Engine As String = "TimeExpense/Script/Proj_Engine.aspx?ids=F5&SnName="
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('F5C', 'Fifth Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus, ProjectConType, NoTax, ACRateSwitch, AutoApproveTE, PreventTEEL, Use_EmpfromBudgetOnly, TEMemoRequired, ProjectControlOff, StopatCtrlHrs, ELMemoRequired) VALUES " &
                          "('F5P1', 'Harbour survey', 'F5C', 'Active', 'Hourly', 0, 0, 0, 0, 0, 0, 0, 0, 0), ('F5P2', 'Bridge repair', 'F5C', 'Active', 'Hourly', 0, 0, 0, 0, 0, 0, 0, 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription, ExpCost, ExpMarkup, ExpBillable, Reimbursable, ExpType, IsInActive) VALUES ('F5X1', 'Taxi fare', 25, 0, -1, 0, 1, 0), ('F5X2', 'Meals', 25, 0, -1, 0, 1, 0)")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE EmployeeID LIKE 'F5E%'")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, IsSub, AutoApproveTime) VALUES " &
                          "('F5E1', 'Ada', 'Fisher', 'Active', 100, 50, 0, 0, 0, 0), ('F5E2', 'Ben', 'Fisher', 'Active', 100, 50, 0, 0, 0, 0)")
    End Sub

    ''' <summary>The simple expense log reopened with the employee it remembers lists the projects
    ''' and the expense codes in its boxes.</summary>
    <Fact>
    Public Sub TheSimpleLogReopenedListsProjectsAndExpenses()
        LoginSite.PostBack(SimpleLog, LoginSite.GetPage(SimpleLog, mcSession), "txtEmpProj", mcSession, "txtEmpProj=F5E1")
        Assert.Contains("value=""F5E1""", LoginSite.GetPage(SimpleLog, mcSession))
        Assert.Equal("[{""ID"":""F5P1 |. Harbour survey""},{""ID"":""F5P2 |. Bridge repair""}]", LoginSite.GetPage(Engine & "ELSTProjectTableAJAX", mcSession))
        Dim lsExpenses As String = LoginSite.GetPage(Engine & "ExpenseTableAJAX", mcSession)
        Assert.Contains("{""ID"":""F5X1 |. Taxi fare |. B |. ", lsExpenses)
        Assert.Contains("{""ID"":""F5X2 |. Meals |. B |. ", lsExpenses)
    End Sub

    ''' <summary>Two lines saved without a description each keep their days when the simple log opens
    ''' again, and the expense log's Edit opens such an entry with its cost.</summary>
    <Fact>
    Public Sub EntriesWithoutADescriptionOpenInBothLogs()
        Dim lsDay As String = Today.AddDays(-14).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        Dim lsPage As String = LoginSite.PostBack(SimpleLog, LoginSite.GetPage(SimpleLog, mcSession), "lnkRefresh", mcSession, "txtEmpProj=F5E2", "txtSimpleELDate=" & lsDay)
        LoginSite.PostBack(SimpleLog, lsPage, "lnkSave", mcSession, "gridELSimple$ctl02$txtProjectID=F5P1", "gridELSimple$ctl02$txtExpID=F5X1", "gridELSimple$ctl02$H1=2", "gridELSimple$ctl02$H2=4",
                           "gridELSimple$ctl03$txtProjectID=F5P2", "gridELSimple$ctl03$txtExpID=F5X2", "gridELSimple$ctl03$H1=1", "gridELSimple$ctl03$H2=3")
        Assert.Equal("4", LoginSite.Scalar("SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'F5E2' AND ELDescription IS NULL"))
        lsPage = LoginSite.PostBack(SimpleLog, LoginSite.GetPage(SimpleLog, mcSession), "lnkRefresh", mcSession, "txtSimpleELDate=" & lsDay)
        Assert.Matches("value=""F5P1""[^>]*name=""gridELSimple\$ctl02\$txtProjectID""", lsPage)
        Assert.Matches("value=""4.0""[^>]*name=""gridELSimple\$ctl02\$H2""", lsPage)
        Assert.Matches("value=""F5P2""[^>]*name=""gridELSimple\$ctl03\$txtProjectID""", lsPage)
        Assert.Matches("value=""3.0""[^>]*name=""gridELSimple\$ctl03\$H2""", lsPage)

        lsPage = LoginSite.PostBack(ExpenseLog, LoginSite.GetPage(ExpenseLog, mcSession), "cmbViewBy", mcSession, "cmbViewBy=Employee")
        lsPage = LoginSite.PostBack(ExpenseLog, lsPage, "lnkRefresh", mcSession, "txtEmpProj=F5E2", "cmbPeriod=All")
        lsPage = LoginSite.PostBack(ExpenseLog, lsPage, "gridEL$ctl02$btnDel", mcSession)
        Assert.Matches("value=""25.00""[^>]*name=""txtForeignCost""", lsPage)
    End Sub

    ''' <summary>The to-do pages' "select existing" box lists the tasks of the page's entry type by
    ''' their subject: the general ones in the to-do list's General view, a project's on the new task
    ''' and the project center's task pages.</summary>
    <Fact>
    Public Sub TheSelectExistingBoxListsTheTasksOfTheEntryType()
        LoginSite.Execute("INSERT OR REPLACE INTO ToDoTable (ToDoID, EntryType, Subject, AssignedTo, OwnerID, LinkedRecordID, Priority, Status) VALUES " &
                          "('{F5000000-0000-0000-0000-000000000001}', 17, 'F5 Order paper', 'SUPERVISOR', 'SUPERVISOR', '', 1, 'Active'), " &
                          "('{F5000000-0000-0000-0000-000000000002}', 3, 'F5 Survey photos', 'F5E1', 'SUPERVISOR', 'F5P1', 1, 'Active')")
        Const Tasks As String = "TimeExpense/Script/Proj_Engine.aspx?matchbyname=true&ids=F5&SnName=TasksGetExisting"
        LoginSite.PostBack("ToDo/frmTasks.aspx", LoginSite.GetPage("ToDo/frmTasks.aspx", mcSession), "ddViewBy", mcSession, "ddViewBy=17")
        Dim lsList As String = LoginSite.GetPage(Tasks, mcSession)
        Assert.Contains(" |. F5 Order paper | Medium | SUPERVISOR | SUPERVISOR", lsList)
        Assert.DoesNotContain("F5 Survey photos", lsList)
        For Each lsPage As String In {"ToDo/TasksNew.aspx?EntryType=3&pLinkedrecordID=F5P1", "ProjectCenter/frmprojectcenterTasks.aspx?pParticularLinkedRecordID=F5P1&EntryType=3"}
            LoginSite.GetPage("ToDo/frmTasks.aspx", mcSession)
            LoginSite.GetPage(lsPage, mcSession)
            lsList = LoginSite.GetPage(Tasks, mcSession)
            Assert.Contains(" |. F5 Survey photos | Medium | SUPERVISOR | F5E1", lsList)
            Assert.DoesNotContain("F5 Order paper", lsList)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID LIKE 'F5P%'")
    End Sub

End Class
