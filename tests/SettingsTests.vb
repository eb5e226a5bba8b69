' The company settings in BQSTable: what gf_WriteSettings stores, gf_GetSettings reads back under
' the same name (the last PO number that the next purchase order counts on), for the company and
' for one user. A recurring + expense project takes the recurring type's default reports
' (gf_GetDefaultInvoices), and the last invoice number (gp_GetLastInvNum) keeps its stored template.
Public Class SettingsTests
    Inherits CompanySession

    <Fact>
    Public Sub AWrittenSettingIsReadBackForTheCompanyAndForItsUser()
        WebSuite.gf_WriteSettings(_cn, "LASTPONUM", "PO-0042")
        WebSuite.gf_WriteSettings(_cn, "SHOW_ACTIVE_PROJECT", "0", True, "SUPERVISOR")
        Assert.Equal("PO-0042", WebSuite.gf_GetSettings(_cn, "LASTPONUM", " ", False, ""))
        Assert.Equal("0", WebSuite.gf_GetSettings(_cn, "SHOW_ACTIVE_PROJECT", "1", True, "SUPERVISOR"))
        Assert.Equal("1", WebSuite.gf_GetSettings(_cn, "SHOW_ACTIVE_PROJECT", "1", True, "OTHER"))
    End Sub

    <Fact>
    Public Sub ARecurringPlusExpenseProjectTakesTheRecurringReports()
        WebSuite.gf_WriteSettings(_cn, "REPORTS_RECURRINGINV", "Fixed Invoices\Recurring.rpc")
        WebSuite.gf_WriteSettings(_cn, "REPORTS_RECURRINGST", "Billing\Recurring.rpt")
        Assert.Equal("Fixed Invoices\Recurring.rpc", WebSuite.gf_GetDefaultInvoices("Recurring + Expense", False))
        Assert.Equal("Billing\Recurring.rpt", WebSuite.gf_GetDefaultInvoices("Recurring + Expense", True))
    End Sub

    <Fact>
    Public Sub TheLastInvoiceNumberKeepsItsTemplateWhenTheTableIsNotRead()
        Run("UPDATE Miscellaneous SET LastInvNum = 'INV-{1234}'")
        Session("LastInvNum") = "INV-{1234}"
        WebSuite.gp_GetLastInvNum(Session, 0)
        Assert.Equal("INV-{1234}", Scalar("SELECT LastInvNum FROM Miscellaneous"))
        Assert.Equal("INV-{1234}", Session("LastInvNum"))
    End Sub

End Class
