' BQAccounting (MeldaZa): the date text its SQL is built from, and what its calls do before they
' reach the database. The postings themselves need a company database (the OleDb stand-in).
Imports MeldaZa.BQAccounting

Public Class MeldaZaTests

    <Fact>
    Public Sub USDateIsMonthDayYearWithoutZerosInAnyCulture()
        Dim lAcc As New BQAccounting
        Dim lSaved = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Assert.Equal("3/5/2024", lAcc.MakeUSDATE(New Date(2024, 3, 5, 14, 5, 9)))
            ' The long form adds the time of day cut at the fraction of a second.
            Assert.Equal("12/31/2023 14:05:09", lAcc.MakeUSDATE(New Date(2023, 12, 31, 14, 5, 9).AddMilliseconds(123), True))
            Assert.Equal("1/2/2024 00:00:00", lAcc.MakeUSDATE(New Date(2024, 1, 2), True))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lSaved
        End Try
    End Sub

    <Fact>
    Public Sub APLinkCheckTreatsBlankAsFreeAndMalformedAsLinked()
        Dim lAcc As New BQAccounting With {.DataProvider = "JET"}
        Dim lBill As String = "", lCheck As String = ""
        Assert.False(lAcc.IsLinkedToPaidAP("  ", lBill, lCheck))
        Assert.True(lAcc.IsLinkedToPaidAP("TE-17", lBill, lCheck))
        Assert.Equal("", lBill & lCheck)
    End Sub

    <Fact>
    Public Sub BlankCommandsRunNothing()
        Dim lAcc As New BQAccounting
        Assert.Equal(-1, lAcc.gf_ExecuteQuery(Nothing))
        Assert.Equal(-1, lAcc.gf_ExecuteQuery("  "))
        ' "" comes back before returnNumber would turn it into "0".
        Assert.Equal("", lAcc.gf_ExecuteQueryScalar(" ", Nothing, True))
    End Sub

    ' A rebuild of a project's receivables whose transactions cannot be read (here no connection)
    ' reports the failure; it returned as if done.
    <Fact>
    Public Sub AnOrphanRebuildThatFailsRaises()
        Dim lAcc As New BQAccounting With {.DataProvider = "JET"}
        Assert.ThrowsAny(Of Exception)(Sub() lAcc.CreateAccountInforForOrphanInvoicesPayments("P1"))
    End Sub

End Class
