' Posting payments to the receivables (MeldaZa's BQAccounting, through WebSuite's mdlAP wrapper that
' the payment pages call), run in process on a company database made from the schema that WebSuite
' ships.
Public Class PaymentPostingTests
    Inherits CompanySession

    Private Const Payment As String = "52B00000-0000-0000-0000-000000000002"

    Public Sub New()
        Run("INSERT INTO TransactionTable (TransactionID, ProjectID, TransactionInvNum, PayID, TransactionPayAmtApplied, TransactionManInv) VALUES ('{" & Payment & "}', 'P52', 'I-52', '{52B00000-0000-0000-0000-0000000000AA}', 60, 0)")
        ' The rows an earlier posting stored for the payment.
        Run("INSERT INTO ARTransactionDetails (TransactionDetailID, LinkedRecordID, TransactionType, DebitAccountID, DebitAmount, ThisAccountID) VALUES ('{52B00000-0000-0000-0000-0000000000D1}', '{" & Payment & "}', 16, '12000', 60, '12000')",
            "INSERT INTO ARTransactionDetails (TransactionDetailID, LinkedRecordID, TransactionType, CreditAccountID, CreditAmount, ThisAccountID) VALUES ('{52B00000-0000-0000-0000-0000000000D2}', '{" & Payment & "}', 16, '11000', 60, '11000')")
    End Sub

    ' Posting a payment again leaves it its two rows, neither more nor none.
    <Fact>
    Public Sub PostingAPaymentAgainKeepsItsStoredRows()
        WebSuite.mdlAP.gp_InsertPaymentsIntoAR(Payment, False, False, Nothing)
        Assert.Equal("2", Scalar("SELECT COUNT(*) FROM ARTransactionDetails WHERE LinkedRecordID = '{" & Payment & "}'"))
    End Sub

    ' A payment posted the first time gets its debit to undeposited funds and its credit to the
    ' receivables account.
    <Fact>
    Public Sub PostingAPaymentWritesItsDebitAndCreditRows()
        Const lsPayment As String = "52B00000-0000-0000-0000-000000000003"
        Run("INSERT INTO TransactionTable (TransactionID, ProjectID, TransactionInvNum, PayID, TransactionPayAmtApplied, TransactionManInv) VALUES ('{" & lsPayment & "}', 'P52', 'I-52', '{52B00000-0000-0000-0000-0000000000AB}', 25, 0)")
        WebSuite.mdlAP.gp_InsertPaymentsIntoAR(lsPayment, False, False, Nothing)
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ARTransactionDetails WHERE LinkedRecordID = '{" & lsPayment & "}' AND DebitAccountID = '12000' AND DebitAmount = 25"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ARTransactionDetails WHERE LinkedRecordID = '{" & lsPayment & "}' AND CreditAccountID = '11000' AND CreditAmount = 25"))
    End Sub

    ' An invoice posted gets its debit to the receivables account and its credit to income.
    <Fact>
    Public Sub PostingAnInvoiceWritesItsDebitAndCreditRows()
        Const lsInvoice As String = "52B00000-0000-0000-0000-000000000004"
        Run("INSERT INTO TransactionTable (TransactionID, ProjectID, TransactionInvNum, TransactionManInv, ServiceAmt, TransactionInvBillAmt, InvoiceDate) VALUES ('{" & lsInvoice & "}', 'P52', 'I-53', 0, 100, 100, #2026-12-01#)")
        WebSuite.mdlAP.gp_InsertInvoicesIntoAR(lsInvoice, False, Nothing)
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ARTransactionDetails WHERE LinkedRecordID = '{" & lsInvoice & "}' AND DebitAccountID = '11000' AND DebitAmount = 100"))
        ' The credit, which balances the invoice, has its ID and is the invoice's top row.
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ARTransactionDetails WHERE LinkedRecordID = '{" & lsInvoice & "}' AND CreditAccountID = '40000' AND CreditAmount = 100 AND TransactionDetailID IS NOT NULL AND IsTopRow = -1"))
    End Sub

    ' A line of an invoice takes its project's income account and its share of the invoice.
    <Fact>
    Public Sub PostingAnInvoiceGivesALineItsProjectsAccountAndItsShare()
        Const lsInvoice As String = "52B00000-0000-0000-0000-000000000005"
        Run("INSERT INTO Project (ProjectID, IncomeAccountID) VALUES ('P53', '41000')",
            "INSERT INTO TransactionTable (TransactionID, ProjectID, TransactionInvNum, TransactionManInv, ServiceAmt, TransactionInvBillAmt, InvoiceDate) VALUES ('{" & lsInvoice & "}', 'P53', 'I-54', 0, 100, 100, #2026-12-01#)",
            "INSERT INTO TimeEntry (TEID, ProjectID, TransactionID, TEBill, TEBillRate, TEHours, WUD) VALUES ('{52B00000-0000-0000-0000-0000000000E1}', 'P53', '{" & lsInvoice & "}', -1, 60, 1, 1)")
        WebSuite.mdlAP.fp_IntializeAccountingDll().SetDefaultProjectandItemAccounts(New ArrayList From {lsInvoice})
        WebSuite.mdlAP.gp_InsertInvoicesIntoAR(lsInvoice, False, Nothing)
        Assert.Equal("0.6", Scalar("SELECT CashRatio FROM ARTransactionDetails WHERE LinkedRecordID = '{" & lsInvoice & "}' AND CreditAccountID = '41000'"))
    End Sub

    ' A scalar query of a posting's transaction that fails raises, so the caller rolls back; it
    ' came back as "" as if the query had found nothing.
    <Fact>
    Public Sub AFailedScalarInATransactionRaises()
        Assert.ThrowsAny(Of Exception)(Function() WebSuite.mdlAP.gf_ExecuteQueryScalarTransaction("SELECT NoSuchColumn FROM AccountList", _cn, Nothing))
    End Sub

End Class
