' Drives the Payments page and its PaymentDisbursement details window over HTTP as the supervisor,
' and checks how an amount applied to an invoice is split over that invoice's time and expense
' entries. Each test seeds invoices, entries and sometimes an earlier payment straight into the
' database. It then posts the Payments page to load the client's invoices and posts a grid row's
' details image button, so the site answers with the details window. The constructor runs before
' every test and clears the client's transactions and payments, so the tests' plain INSERTs with
' fixed IDs still work on a rerun.
Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: Payments' details window. The
' rows this file makes have IDs that start with M54F; its projects are removed
' after each test (the project lists' first page holds 30).
<Collection("Site")>
Public Class PaymentDisbursementSiteTests
    Implements IDisposable

    ''' <summary>
    ''' Path of the Payments page, relative to the site; every test loads it first, then posts it
    ''' back to pick the client and to open or save.
    ''' </summary>
    Private Const Payments As String = "Payments/Payment.aspx"
    ''' <summary>
    ''' Fixture shared by the Site collection; it runs SQL on the site's database and carries the
    ''' HTTP requests.
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite
    ''' <summary>
    ''' Cookies of the supervisor's login, made once per test instance and reused by every request
    ''' of that test.
    ''' </summary>
    Private ReadOnly mcSession As System.Net.CookieContainer

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this setup and Dispose bracket each test
    ''' separately.
    ''' </summary>
    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        ' INSERT OR REPLACE keeps the client and project setup repeatable: a rerun replaces the
        ' rows instead of failing on their keys.
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M54FC', 'Fifty Four Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('M54FP', 'Fifty four dock', 'M54FC', 'Hourly', 0, 'Active', 0)")
        ' Removing the client's invoices and payments first lets the tests insert TransactionTable
        ' and Payment rows with fixed IDs.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ClientID = 'M54FC'")
        LoginSite.Execute("DELETE FROM Payment WHERE ClientID = 'M54FC'")
        ' The page opens on the client the user last paid for.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PAYMENT_DISPLAYSETTINGS'")
    End Sub

    ''' <summary>The details window splits the amount applied to an invoice by that invoice's unpaid
    ''' services and expenses, not by those of every invoice whose details were opened before: with
    ''' one invoice of services and one of expenses, the expense invoice's 30 all goes to expenses.</summary>
    <Fact>
    Public Sub TheDetailsSplitTheAmountByTheirOwnInvoice()
        ' Each array holds the ID suffix, the invoice number, the services amount and the expenses
        ' amount; the bill amount is their sum, so INV1 bills 100 of services and INV2 bills 50 of
        ' expenses.
        For Each lsInv As String() In {New String() {"1", "M54F-INV1", "100", "0"}, New String() {"2", "M54F-INV2", "0", "50"}}
            LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                              "VALUES (@p0, @p1, 'M54FP', 'M54FC', '2026-05-04 00:00:00', '2026-05-04 00:00:00', @p2 + @p3, @p2, @p3, 0, 0, 0, 0, 0, 1, '$|,|.')",
                              "{0A54F000-0000-4000-8000-00000000000" & lsInv(0) & "}", lsInv(1), lsInv(2), lsInv(3))
        Next
        ' Two hours at a rate of 50 make the 100 of services that INV1 bills; the entry's
        ' TransactionID ties it to INV1.
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TransactionID) " &
                          "VALUES ('{0A54F000-0000-4000-8000-0000000000D1}', '2026-05-01 00:00:00', 'SUPERVISOR', 'M54FP', 'M54FA', 'M54F survey', 2, 50, 1, 0, 0, 0, -1, '{0A54F000-0000-4000-8000-000000000001}')")
        ' The 50 expense entry belongs to INV2, so all of INV2's unpaid work is expenses.
        LoginSite.Execute("INSERT OR REPLACE INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELDescription, ELChgAmt, ELBillable, TransactionID) " &
                          "VALUES ('{0A54F000-0000-4000-8000-0000000000D2}', '2026-05-01 00:00:00', 'SUPERVISOR', 'M54FP', 'M54FX', 'M54F ferry', 50, -1, '{0A54F000-0000-4000-8000-000000000002}')")
        ' Posting the client box in the Client view loads the client's open invoices into
        ' grdApplyPayments.
        Dim lsPage As String = LoginSite.PostBack(Payments, LoginSite.GetPage(Payments, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=M54FC")
        ' The capture is the grid row's control prefix, found by the checkbox tag that runs up to
        ' the invoice number; the prefix names that row's checkbox, amount box and details button.
        Dim lsRow1 As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*M54F-INV1").Groups(1).Value
        Dim lsRow2 As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*M54F-INV2").Groups(1).Value
        Assert.NotEqual("", lsRow2)
        ' A payment of 60 is split as 30 to each invoice, and both rows stay selected in every
        ' later post, so each details request carries the whole form.
        Dim lsFields As String() = {"txtAmount=60", "ddPayMethod=Check", "txtReference=M54F-CHK1", lsRow1 & "$chkSelInv=on", lsRow1 & "$txtAmntApp=30", lsRow2 & "$chkSelInv=on", lsRow2 & "$txtAmntApp=30"}
        ' An image button reports its click as name.x and name.y. PostBackTo posts the Payments
        ' form with those fields and returns the details window for INV1, which is opened first.
        Dim lsDetails As String = LoginSite.PostBackTo("Payments/PaymentDisbursement.aspx?pInvNum=M54F-INV1&pProjectId=M54FP", Payments, lsPage, "!" & lsRow1 & "$imgDetails.x", mcSession,
                                                       lsFields.Concat({lsRow1 & "$imgDetails.x=3", lsRow1 & "$imgDetails.y=3"}).ToArray())
        Assert.Contains("M54F survey", lsDetails)
        ' INV2's details are opened from the same page after INV1's, which is the order the
        ' summary describes.
        lsDetails = LoginSite.PostBackTo("Payments/PaymentDisbursement.aspx?pInvNum=M54F-INV2&pProjectId=M54FP", Payments, lsPage, "!" & lsRow2 & "$imgDetails.x", mcSession,
                                         lsFields.Concat({lsRow2 & "$imgDetails.x=3", lsRow2 & "$imgDetails.y=3"}).ToArray())
        Assert.Contains("M54F ferry", lsDetails)
        ' INV2 has 0 of services and 50 of expenses, so its 30 splits as 0 to services and 30 to
        ' expenses. A split over both invoices' 100 and 50 would give services 20 of the 30.
        Assert.Contains("value=""$0.00"" name=""txtApplyToServices""", lsDetails)
        Assert.Contains("value=""$30.00"" name=""txtApplyToExpenses""", lsDetails)
    End Sub

    ''' <summary>The details of an invoice whose entry an earlier payment paid and disbursed in full
    ''' open with the entry; the spread of what is left divided by zero.</summary>
    <Fact>
    Public Sub TheDetailsOfAnInvoicePaidInFullOpen()
        ' Fixed ID of the time entry; the disbursement rows that point at it are cleared here
        ' because the constructor only clears rows by client.
        Const Entry As String = "{0A54F000-0000-4000-8000-0000000000D3}"
        LoginSite.Execute("DELETE FROM PaymentDisbursement WHERE TEELID = @p0", Entry)
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{0A54F000-0000-4000-8000-000000000003}', 'M54F-INV3', 'M54FP', 'M54FC', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 100, 100, 0, 0, 0, 0, 0, 0, 1, '$|,|.')")
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TransactionID) " &
                          "VALUES (@p0, '2026-05-01 00:00:00', 'SUPERVISOR', 'M54FP', 'M54FA', 'M54F audit', 2, 50, 1, 0, 0, 0, -1, '{0A54F000-0000-4000-8000-000000000003}')", Entry)
        ' An earlier payment of 100 has an application row on M54F-INV3 and a disbursement of 100
        ' to the entry, so the entry's unpaid balance is 0 when the new payment opens the details.
        LoginSite.Execute("INSERT INTO Payment (PayID, ClientID, PayAmt, PayDate, PayMethod, PayRef) VALUES ('{0A54F000-0000-4000-8000-0000000000F3}', 'M54FC', 100, '2026-05-05 00:00:00', 'Check', 'M54F-CHK0')")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, TransactionDate, PayID, TransactionPayAmtApplied, TransactionInvBillAmt, IsDraft, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{0A54F000-0000-4000-8000-000000000004}', 'M54F-INV3', 'M54FP', 'M54FC', '2026-05-05 00:00:00', '{0A54F000-0000-4000-8000-0000000000F3}', 100, 0, 0, 1, '$|,|.')")
        LoginSite.Execute("INSERT INTO PaymentDisbursement (PaymentDisbursementID, Amount, EntryType, PayID, TEELID) VALUES ('{0A54F000-0000-4000-8000-0000000000E3}', 100, 1, '{0A54F000-0000-4000-8000-0000000000F3}', @p0)", Entry)
        Dim lsPage As String = LoginSite.PostBack(Payments, LoginSite.GetPage(Payments, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=M54FC")
        Dim lsRow As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*M54F-INV3").Groups(1).Value
        Assert.NotEqual("", lsRow)
        ' A new 40 is applied to the paid-up invoice, and the window must still list the entry.
        Dim lsDetails As String = LoginSite.PostBackTo("Payments/PaymentDisbursement.aspx?pInvNum=M54F-INV3&pProjectId=M54FP", Payments, lsPage, "!" & lsRow & "$imgDetails.x", mcSession,
                                                       "txtAmount=40", "ddPayMethod=Check", lsRow & "$chkSelInv=on", lsRow & "$txtAmntApp=40", lsRow & "$imgDetails.x=3", lsRow & "$imgDetails.y=3")
        Assert.Contains("M54F audit", lsDetails)
        ' The page is checked for the error text that appears when the remaining balance of 0 ends
        ' up as a divisor.
        Assert.DoesNotContain("divide by zero", lsDetails)
    End Sub

    ''' <summary>The amount disbursed to an entry in the details window is saved with the payment
    ''' though another user cancels a payment meanwhile (the details table was one for all users).</summary>
    <Fact>
    Public Sub APaymentSavesItsDetailsWhileAnotherUserCancels()
        Const Entry As String = "{0A54F000-0000-4000-8000-0000000000D5}"
        ' A second login as the same user gives a separate cookie session, acting as another user
        ' who works on Payments at the same time.
        Dim lcOther As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM PaymentDisbursement WHERE TEELID = @p0", Entry)
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{0A54F000-0000-4000-8000-000000000005}', 'M54F-INV5', 'M54FP', 'M54FC', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 100, 100, 0, 0, 0, 0, 0, 0, 1, '$|,|.')")
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TransactionID) " &
                          "VALUES (@p0, '2026-05-01 00:00:00', 'SUPERVISOR', 'M54FP', 'M54FA', 'M54F levelling', 2, 50, 1, 0, 0, 0, -1, '{0A54F000-0000-4000-8000-000000000005}')", Entry)
        Dim lsPage As String = LoginSite.PostBack(Payments, LoginSite.GetPage(Payments, mcSession), "txtInv_ClientID", mcSession, "ddViewBy=Client", "txtInv_ClientID=M54FC")
        Dim lsRow As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*M54F-INV5").Groups(1).Value
        Dim lsFields As String() = {"txtAmount=40", "ddPayMethod=Check", "txtReference=M54F-CHK5", lsRow & "$chkSelInv=on", lsRow & "$txtAmntApp=40"}
        Const Details As String = "Payments/PaymentDisbursement.aspx?pInvNum=M54F-INV5&pProjectId=M54FP"
        Dim lsDetails As String = LoginSite.PostBackTo(Details, Payments, lsPage, "!" & lsRow & "$imgDetails.x", mcSession, lsFields.Concat({lsRow & "$imgDetails.x=3", lsRow & "$imgDetails.y=3"}).ToArray())
        ' The capture is the details grid's row prefix for the entry's AmountApplied box; that
        ' row's chkApply checkbox is posted with it.
        Dim lsLine As String = Regex.Match(lsDetails, "name=""(gridDetails\$ctl\d+)\$AmountApplied""").Groups(1).Value
        Assert.NotEqual("", lsLine)
        ' Saving the details stores 40 for the entry before the payment itself is saved.
        LoginSite.PostBack(Details, lsDetails, "lnkSave", mcSession, lsLine & "$AmountApplied=40", lsLine & "$chkApply=on")
        ' The other session cancels on its own Payments page, between the details save and the
        ' payment save.
        LoginSite.PostBack(Payments, LoginSite.GetPage(Payments, lcOther), "lnkCancel", lcOther)
        ' hdnSave=True goes with the save, and the payment's fields are posted again on the page
        ' that was loaded before the details opened.
        LoginSite.PostBack(Payments, lsPage, "lnkSave", mcSession, {"hdnSave=True"}.Concat(lsFields).ToArray())
        ' group_concat gives exactly 40.0 only when a single disbursement row for the entry holds
        ' 40. No row gives no text, and a second row adds another value.
        Assert.Equal("40.0", LoginSite.Scalar("SELECT group_concat(Amount) FROM PaymentDisbursement WHERE TEELID = @p0", Entry))
    End Sub

    ''' <summary>
    ''' Only the project is removed after each test; the client and the other rows are cleared or
    ''' replaced by the next test's setup.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M54FP'")
    End Sub

End Class
