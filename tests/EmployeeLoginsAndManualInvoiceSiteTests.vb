' Through the running site, behind the login: text compared without
' regard to case, a manual invoice's payment details, the company's first employee. The rows this
' file makes have IDs that start with F7. Its project is removed after each test (the project
' lists' first page holds 30).
<Collection("Site")>
Public Class EmployeeLoginsAndManualInvoiceSiteTests
    Implements IDisposable

    Private Const Payments As String = "Payments/Payment.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>Manage Web Users changes the password of ALICE, whose login is alice, and of
    ''' M56DA, whose login is another name, and each logs in with the new one.</summary>
    <Fact>
    Public Sub APasswordChangeReachesTheEmployeeWhoseLoginDiffersInCase()
        Const Users As String = "UserManagement.aspx"
        For Each lsUser As String() In {New String() {"F7ALICE", "f7alice"}, New String() {"M56DA", "M56DLOGIN"}}
            LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub) VALUES (@p0, @p1, 'Alice', 'Archer', 'Active', 0)", lsUser(0), lsUser(1))
            LoginSite.Execute("INSERT OR REPLACE INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, @p0, @p1)", lsUser(0), WebSuite.mdlEncryption.DoEncrypt("old") & "|1|")
            Dim lsPage As String = LoginSite.PostBack(Users, LoginSite.GetPage(Users, mcSession), "ddRows", mcSession, "ddRows=100")
            lsPage = LoginSite.PostBack(Users, lsPage, Regex.Match(lsPage, ">" & lsUser(0) & "<.*?__doPostBack\(&#39;([^&]*)&#39;", RegexOptions.Singleline).Groups(1).Value, mcSession)
            Assert.Contains("Password changed successfully.", LoginSite.PostBack(Users, lsPage, "!btnSavePassword", mcSession, "txtNewPwd=Tulip7", "txtConfirmPwd=Tulip7"))
            LoginSite.LoggedIn(lsUser(1), "Tulip7")
        Next
    End Sub

    ''' <summary>The details of a manual invoice, which has no time or expense entries, open without
    ''' an alert.</summary>
    <Fact>
    Public Sub AManualInvoicesPaymentDetailsOpen()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('F7C', 'Seventh Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus) VALUES ('F7P', 'Seventh site', 'F7C', 'Active')")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ClientID = 'F7C'")
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PAYMENT_DISPLAYSETTINGS'")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{F7000000-0000-0000-0000-000000000001}', 'F7-INV1', 'F7P', 'F7C', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 400, 400, 0, 0, 0, 0, 0, -1, 1, '$|,|.')")
        Dim lsPage As String = LoginSite.PostBack(Payments, LoginSite.GetPage(Payments, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=F7C")
        Dim lsRow As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*F7-INV1").Groups(1).Value
        Assert.NotEqual("", lsRow)
        Dim lsDetails As String = LoginSite.PostBackTo("Payments/PaymentDisbursement.aspx?pInvNum=F7-INV1&pProjectId=F7P", Payments, lsPage, "!" & lsRow & "$imgDetails.x", mcSession,
                                                       "txtAmount=400", lsRow & "$chkSelInv=on", lsRow & "$txtAmntApp=400", lsRow & "$imgDetails.x=3", lsRow & "$imgDetails.y=3")
        Assert.DoesNotContain("DataType property mismatch", lsDetails)
        Assert.Contains("F7-INV1", lsDetails)
    End Sub

    ''' <summary>The company's first employee, SUPERVISOR, opens on the employee page with its rates.</summary>
    <Fact>
    Public Sub TheFirstEmployeeOpensWithItsRecord()
        Dim lsPage As String = LoginSite.GetPage("Employee/EmployeeView.aspx?EmployeeID=SUPERVISOR", mcSession)
        Assert.DoesNotContain("Conversion from string", lsPage)
        Assert.Matches("value=""\$\d+\.\d\d""[^>]*name=""txtEmpBR""", lsPage)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'F7P'")
    End Sub

End Class
