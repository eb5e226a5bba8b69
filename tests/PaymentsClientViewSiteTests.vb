' Drives the Payments page's Client view over HTTP as the supervisor in three cases: saving an
' amount applied to no invoice, opening a saved payment's details, and deleting a payment applied
' to two invoices. Each test seeds the client's invoices and entries in the database, posts the
' page to load the client, and saves a payment from form fields written out by hand. It then
' checks the stored rows with SQL. Before every test the constructor clears the client's
' transactions and payments and the entries' disbursements, so reruns with fixed IDs work.
Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: Payments' Client view and its
' details window. The rows this file makes have IDs that start with F6; its project is removed
' after each test (the project lists' first page holds 30).
<Collection("Site")>
Public Class PaymentsClientViewSiteTests
    Implements IDisposable

    ''' <summary>
    ''' Path of the Payments page; every request in these tests posts back to it, except the one
    ''' that opens the details window.
    ''' </summary>
    Private Const Url As String = "Payments/Payment.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('F6C', 'Sixth Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('F6P', 'Sixth pier', 'F6C', 'Hourly', 0, 'Active', 0)")
        ' Disbursements are keyed by entry, not by client, so they are cleared by the two entry
        ' IDs that ASavedPaymentsDetailsOpen uses.
        LoginSite.Execute("DELETE FROM PaymentDisbursement WHERE TEELID IN ('{F6000000-0000-0000-0000-0000000000D1}', '{F6000000-0000-0000-0000-0000000000D2}')")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ClientID = 'F6C'")
        ' Payments are also matched by their F6- reference, which also catches a payment saved
        ' under another client.
        LoginSite.Execute("DELETE FROM Payment WHERE ClientID = 'F6C' OR PayRef LIKE 'F6-%'")
        ' The page opens on the client the user last paid for.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PAYMENT_DISPLAYSETTINGS'")
    End Sub

    ''' <summary>In the Client view an amount applied to no invoice is saved as the client's
    ''' retainer payment (the unused amount that the page keeps in txtrem).</summary>
    <Fact>
    Public Sub TheClientViewSavesTheClientsPayment()
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=F6C")
        ' The post pays 30 with no invoice row selected and sends txtrem=30.00 as the unapplied
        ' remainder. The saved payment should keep client F6C and the amount 30.
        LoginSite.PostBack(Url, lsPage, "lnkSave", mcSession, "txtAmount=30", "txtrem=30.00", "ddPayMethod=Check", "txtReference=F6-CHK1")
        ' Only payment rows with a nonzero amount under the reference are read.
        Assert.Equal("F6C|30.0", LoginSite.Scalar("SELECT ClientID || '|' || PayAmt FROM Payment WHERE PayRef = 'F6-CHK1' AND PayAmt <> 0"))
    End Sub

    ''' <summary>A saved payment's Details opens the window on the invoice's time and expense
    ''' lines with what the payment disbursed to them.</summary>
    <Fact>
    Public Sub ASavedPaymentsDetailsOpen()
        ' The invoice bills 150: 100 of services, which matches the 2 hours at 50 below, and 50 of
        ' expenses, which matches the expense entry.
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{F6000000-0000-0000-0000-0000000000D0}', 'F6-INV1', 'F6P', 'F6C', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 150, 100, 50, 0, 0, 0, 0, 0, 1, '$|,|.')")
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TransactionID) " &
                          "VALUES ('{F6000000-0000-0000-0000-0000000000D1}', '2026-05-01 00:00:00', 'SUPERVISOR', 'F6P', 'F6A', 'F6 survey', 2, 50, 1, 0, 0, 0, -1, '{F6000000-0000-0000-0000-0000000000D0}')")
        LoginSite.Execute("INSERT OR REPLACE INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELDescription, ELChgAmt, ELBillable, TransactionID) " &
                          "VALUES ('{F6000000-0000-0000-0000-0000000000D2}', '2026-05-01 00:00:00', 'SUPERVISOR', 'F6P', 'F6X', 'F6 ferry', 50, -1, '{F6000000-0000-0000-0000-0000000000D0}')")
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=F6C")
        ' The pattern names no invoice because the client has only this invoice, so the first
        ' checkbox belongs to its row.
        Dim lsRow As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""").Groups(1).Value
        LoginSite.PostBack(Url, lsPage, "lnkSave", mcSession, "txtAmount=90", "ddPayMethod=Check", "txtReference=F6-CHK2", lsRow & "$chkSelInv=on", lsRow & "$txtAmntApp=90")
        ' The application row is the TransactionTable row that carries the payment's PayID, and it
        ' holds the 90 applied.
        Assert.Equal("90", LoginSite.Scalar("SELECT TransactionPayAmtApplied FROM TransactionTable WHERE TransactionInvNum = 'F6-INV1' AND PayID IS NOT NULL"))
        ' The page reopens on the client; the payment is picked in its previous payments.
        lsPage = LoginSite.GetPage(Url, mcSession)
        ' The target of the first previous payment's link is read from its __doPostBack call,
        ' where the quotes are HTML-encoded as &#39;, and posting it loads that payment.
        lsPage = LoginSite.PostBack(Url, lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(gridPreviousPayments\$ctl\d+\$ctl00)&#39;").Groups(1).Value, mcSession)
        ' The grid is rebuilt for the picked payment, so its row prefix is read again.
        lsRow = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""").Groups(1).Value
        Dim lsDetails As String = LoginSite.PostBackTo("Payments/PaymentDisbursement.aspx?pInvNum=F6-INV1&pProjectId=F6P", Url, lsPage, "!" & lsRow & "$imgDetails.x", mcSession, lsRow & "$imgDetails.x=3", lsRow & "$imgDetails.y=3")
        Assert.DoesNotContain("FormatException", lsDetails)
        ' Whitespace is collapsed so that the time line can be matched before the expense line
        ' across the table markup.
        Assert.Matches("F6 survey.*F6 ferry", Regex.Replace(lsDetails, "\s+", " "))
        ' The 90 that the saved payment disbursed appears in currency form.
        Assert.Contains("$90.00", lsDetails)
    End Sub

    ''' <summary>Deleting a payment applied to two invoices removes the receivable rows of both
    ''' its applications, not of the first only.</summary>
    <Fact>
    Public Sub DeletingAPaymentOfTwoInvoicesRemovesTheirReceivableRows()
        ' Each array holds the ID suffix, the invoice number and the amount; both invoices are all
        ' services, 100 and 50.
        For Each lsInv As String() In {New String() {"1", "F6-INV2", "100"}, New String() {"2", "F6-INV3", "50"}}
            LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                              "VALUES (@p0, @p1, 'F6P', 'F6C', '2026-05-04 00:00:00', '2026-05-04 00:00:00', @p2, @p2, 0, 0, 0, 0, 0, 0, 1, '$|,|.')",
                              "{F6000000-0000-0000-0000-0000000000E" & lsInv(0) & "}", lsInv(1), lsInv(2))
        Next
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=F6C")
        Dim lsRow1 As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*F6-INV2").Groups(1).Value
        Dim lsRow2 As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*F6-INV3").Groups(1).Value
        ' The 150 is split as 100 and 50 over the two invoices and saved with hdnSave=True.
        LoginSite.PostBack(Url, lsPage, "lnkSave", mcSession, "hdnSave=True", "txtAmount=150", "ddPayMethod=Check", "txtReference=F6-CHK3",
                           lsRow1 & "$chkSelInv=on", lsRow1 & "$txtAmntApp=100", lsRow2 & "$chkSelInv=on", lsRow2 & "$txtAmntApp=50")
        ' An AR row is counted when its LinkedRecordID occurs inside the comma-joined list of the
        ' payment's application IDs that @p0 carries.
        Const Rows As String = "SELECT COUNT(*) FROM ARTransactionDetails WHERE instr(@p0, LinkedRecordID) > 0"
        ' The IDs are read before the delete, so the count after it still looks at the same
        ' records.
        Dim lsTransactions As String = LoginSite.Scalar("SELECT group_concat(TransactionID) FROM TransactionTable WHERE PayID IN (SELECT PayID FROM Payment WHERE PayRef = 'F6-CHK3')")
        ' Four rows: each of the two applications posts one debit and one credit, as a posted
        ' payment does in PaymentPostingTests.
        Assert.Equal("4", LoginSite.Scalar(Rows, lsTransactions))
        lsPage = LoginSite.GetPage(Url, mcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(gridPreviousPayments\$ctl\d+\$ctl00)&#39;").Groups(1).Value, mcSession)
        ' Delete acts on the payment that was picked just before.
        LoginSite.PostBack(Url, lsPage, "lnkDelete", mcSession)
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM Payment WHERE PayRef = 'F6-CHK3'"))
        ' Zero means the rows of both applications were removed, not just the first application's
        ' two.
        Assert.Equal("0", LoginSite.Scalar(Rows, lsTransactions))
    End Sub

    ''' <summary>
    ''' The project is removed after each test; the client stays and is replaced by the next setup.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'F6P'")
    End Sub

End Class
