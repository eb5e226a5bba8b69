Imports Xunit

' Through the running site, behind the login: the notices that the expense
' log's approval sends (mdlGProc). The rows this file makes have IDs that start with M58C.
<Collection("Site")>
Public Class ExpenseApprovalNoticeSiteTests
    Implements IDisposable

    ''' <summary>
    ''' Sets up a client, project, expense code and two employees whose approval notices by email
    ''' are switched on, then drives the expense log as a browser would: view by project, refresh
    ''' over all periods, tick both entries, submit, and approve with a memo on the submit form. The
    ''' check counts how often the memo appears in each employee's messages. The login's cookie
    ''' container is reused for every request, so all the posts share one session. Dispose removes
    ''' the messages, entries, settings, employees and project by their M58C prefix after each test.
    ''' </summary>
    Private Const ExpenseLog As String = "TimeExpense/EL1.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M58CC', 'Fifty Eight Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus, ProjectConType, NoTax, ACRateSwitch, AutoApproveTE, PreventTEEL, Use_EmpfromBudgetOnly, TEMemoRequired, ProjectControlOff, StopatCtrlHrs, ELMemoRequired) " &
                          "VALUES ('M58CP', 'Fifty eight works', 'M58CC', 'Active', 'Hourly', 0, 0, 0, 0, 0, 0, 0, 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription, ExpCost, ExpMarkup, ExpBillable, Reimbursable, ExpType, IsInActive) VALUES ('M58CX', 'Meals', 20, 0, -1, 0, 1, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, IsSub, AutoApproveTime) " &
                          "VALUES ('M58CE1', 'Ann', 'One', 'Active', 100, 50, 0, 0, 0, 0), ('M58CE2', 'Bob', 'Two', 'Active', 100, 50, 0, 0, 0, 0)")
        ' The setting's name begins with the employee's ID, so each of the two employees gets
        ' their own row, and both must be on for the assertion to expect a message for each.
        LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('M58CE1_NOTIFY_TNEAPPREJ_VIA_EMAIL', '1'), ('M58CE2_NOTIFY_TNEAPPREJ_VIA_EMAIL', '1')")
    End Sub

    ''' <summary>Approving the expenses of two employees with a memo sends each of them the memo
    ''' once (the second got it twice).</summary>
    <Fact>
    Public Sub EachApprovedEmployeeGetsTheMemoOnce()
        LoginSite.Execute("INSERT INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELUnits, ELCost, ELCostForeign, ELMarkup, ELChgAmt, ELDescription, ELBillable, ELPosted, ELBilled, PurchaseTaxRate, ELTax1, ELTax2, ELTax3) VALUES " &
                          "('{0A58C000-0000-4000-8000-0000000000E1}', '2026-12-01 00:00:00', 'M58CE1', 'M58CP', 'M58CX', '1', 20, 20, 0, 20, 'M58C one', -1, 0, 'N', 0, 0, 0, 0), " &
                          "('{0A58C000-0000-4000-8000-0000000000E2}', '2026-12-02 00:00:00', 'M58CE2', 'M58CP', 'M58CX', '1', 20, 20, 0, 20, 'M58C two', -1, 0, 'N', 0, 0, 0, 0)")
        ' Switching the view to Project first makes the refresh read txtEmpProj as the project
        ' M58CP.
        Dim lsPage As String = LoginSite.PostBack(ExpenseLog, LoginSite.GetPage(ExpenseLog, mcSession), "cmbViewBy", mcSession, "cmbViewBy=Project")
        lsPage = LoginSite.PostBack(ExpenseLog, lsPage, "lnkRefresh", mcSession, "txtEmpProj=M58CP", "cmbPeriod=All")
        ' ctl02 and ctl03 are the grid's first two data rows, here the two entries inserted above.
        lsPage = LoginSite.PostBack(ExpenseLog, lsPage, "lnkSubmit", mcSession, "gridEL$ctl02$chkSelected=on", "gridEL$ctl03$chkSelected=on")
        LoginSite.PostBack("TimeExpense/SubmitForm.aspx", lsPage, "lnkOK", mcSession, "grpSubmit=rbApprove", "txtMemo=M58C memo")
        ' The length lost by removing the memo, divided by 9 (the memo's length), is how many
        ' times it appears: a message holding it twice gives 18 / 9 = 2. Each employee must have
        ' exactly one message, holding the memo once.
        Assert.Equal("M58CE1 1|M58CE2 1", LoginSite.Scalar("SELECT group_concat(MessageTo || ' ' || ((length(Message) - length(replace(Message, 'M58C memo', ''))) / 9), '|') " &
                                                         "FROM (SELECT MessageTo, Message FROM MessageTable WHERE MessageTo LIKE 'M58C%' ORDER BY MessageTo)"))
    End Sub

    ''' <summary>
    ''' Old messages left from an earlier run would add rows to the group_concat above and break its
    ''' expected text.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM MessageTable WHERE MessageTo LIKE 'M58C%'")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE EmployeeID LIKE 'M58C%'")
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName LIKE 'M58CE%'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'M58C%'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M58CP'")
    End Sub

End Class
