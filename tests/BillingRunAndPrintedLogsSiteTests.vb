Imports Xunit

' Through the running site, behind the login: the reset of the current
' session's billing run, the printed time card and the printed expense log. The rows this file makes have IDs that start with M58D (their keys
' with 0A58D); they are removed after each test.
<Collection("Site")>
Public Class BillingRunAndPrintedLogsSiteTests
    Implements IDisposable

    Private Const OtherRun As String = "{0A58D000-0000-4000-8000-0000000000B1}"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>Closing one's own billing run (RESETCURRENTBRIDSESSION) leaves the time and
    ''' expenses that another user's open run holds in it.</summary>
    <Fact>
    Public Sub ClosingOnesRunKeepsAnotherUsersRun()
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, TEBill, TEBillStatus, BRID) " &
                          "VALUES ('{0A58D000-0000-4000-8000-0000000000E1}', '2026-05-01 00:00:00', 'SUPERVISOR', 'M58DP', 'M58DA', 'M58D run', 2, 50, -1, 'B', @p0)", OtherRun)
        LoginSite.Execute("INSERT OR REPLACE INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELUnits, ELCost, ELChgAmt, ELDescription, ELBillable, ELBilled, BRID) " &
                          "VALUES ('{0A58D000-0000-4000-8000-0000000000F1}', '2026-05-01 00:00:00', 'SUPERVISOR', 'M58DP', 'M58DX', 1, 20, 20, 'M58D run', -1, 'B', @p0)", OtherRun)
        LoginSite.GetPage("MultiPurposeAJAXFunctions.aspx?operation=RESETCURRENTBRIDSESSION", mcSession)
        Assert.Equal("B|" & OtherRun, LoginSite.Scalar("SELECT TEBillStatus || '|' || BRID FROM TimeEntry WHERE TEID = '{0A58D000-0000-4000-8000-0000000000E1}'"))
        Assert.Equal("B|" & OtherRun, LoginSite.Scalar("SELECT ELBilled || '|' || BRID FROM ExpenseLog WHERE ELID = '{0A58D000-0000-4000-8000-0000000000F1}'"))
    End Sub

    ''' <summary>The printed memo time card opened with its start and stop times keeps both columns
    ''' when the user sorts it by a column.</summary>
    <Fact>
    Public Sub ThePrintedTimesStayWhenTheCardIsSorted()
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, aHours, TEHours, TEBillRate, TEBill, TEOT, StartTime, StopTime) " &
                          "VALUES ('{0A58D000-0000-4000-8000-0000000000E2}', '2031-06-04 00:00:00', 'SUPERVISOR', 'M58DP', 'M58DA', 'M58D times', 2, 2, 50, -1, 0, 540, 660)")
        LoginSite.PostBack("TimeExpense/SimpleTE.aspx", LoginSite.GetPage("TimeExpense/SimpleTE.aspx", mcSession), "lnkRefresh", mcSession, "txtEmpProj=SUPERVISOR", "txtPeriodDate=06/04/2031")
        Const Print As String = "TimeExpense/wbfrmPrintTC2.aspx?Source=SimpleTE&Show=Time"
        Dim lsPage As String = LoginSite.GetPage(Print, mcSession)
        Assert.Contains(">09:00 AM</td>", lsPage)
        lsPage = LoginSite.PostBack(Print, lsPage, System.Text.RegularExpressions.Regex.Match(lsPage, "(gridTEPrint\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Date<").Groups(1).Value, mcSession)
        Assert.Contains(">09:00 AM</td>", lsPage)
    End Sub

    ''' <summary>The expense log opened from an invoice's details prints, and the print sorts by its
    ''' ID column (the stored filter joins the invoice's transactions, which have employee and
    ''' project columns of their own).</summary>
    <Fact>
    Public Sub TheExpensesOfAnInvoicePrintSortedByTheirID()
        LoginSite.Execute("INSERT OR REPLACE INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, EmployeeID) VALUES ('{0A58D000-0000-4000-8000-0000000000A1}', 'M58DINV', 'M58DP', 'SUPERVISOR')")
        LoginSite.Execute("INSERT OR REPLACE INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELUnits, ELCost, ELChgAmt, ELDescription, Reimbursable, ELPaid, ELMarkup, TransactionID) " &
                          "VALUES ('{0A58D000-0000-4000-8000-0000000000F2}', '2026-11-02 00:00:00', 'SUPERVISOR', 'M58DP', 'M58DX', 1, 10, 10, 'M58D invoiced', 0, 0, 0, '{0A58D000-0000-4000-8000-0000000000A1}')")
        LoginSite.GetPage("TimeExpense/EL1.aspx?ShowExpenseEntryDetails=M58DP&DateFrom=1/1/2026&DateTo=12/31/2026&InvoiceNo=M58DINV", mcSession)
        Const Print As String = "TimeExpense/wbfrmPrintEL.aspx?Source=EL"
        Dim lsPage As String = LoginSite.GetPage(Print, mcSession)
        lsPage = LoginSite.PostBack(Print, lsPage, System.Text.RegularExpressions.Regex.Match(lsPage, "(gridELPrint\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">ID<").Groups(1).Value, mcSession)
        Assert.Contains("M58D invoiced", lsPage)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM TimeEntry WHERE TEID IN ('{0A58D000-0000-4000-8000-0000000000E1}', '{0A58D000-0000-4000-8000-0000000000E2}')")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE ELID IN ('{0A58D000-0000-4000-8000-0000000000F1}', '{0A58D000-0000-4000-8000-0000000000F2}')")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionID = '{0A58D000-0000-4000-8000-0000000000A1}'")
    End Sub

End Class
