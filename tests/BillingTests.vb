' The time entry totals of the memorized invoices (Billing_MemorizedInvoicesList.ld_CalcTeApproveTotals),
' run in process on a company database made from the schema that WebSuite ships.
Public Class BillingTests
    Inherits CompanySession
    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic

    Public Sub New()
        MyBase.New("http://localhost/Billing/MemorizedInvoicesList.aspx")
        Run("INSERT INTO TimeEntry (TEID, ProjectID, TEHours, TEBill, TEPosted, LineNumber, ApprovalStatus) VALUES ('{16B00000-0000-0000-0000-000000000001}', 'P1', 3, -1, -1, 4, 2)",
            "INSERT INTO TimeEntry (TEID, ProjectID, TEHours, TEBill, TEPosted, LineNumber, ApprovalStatus) VALUES ('{16B00000-0000-0000-0000-000000000002}', 'P1', 2, 0, -1, 5, 0)")
    End Sub

    Private Sub CalcTotals(ByVal teid As String, ByVal approvingOn As Object, ByVal lineNumberOrg As Integer)
        Dim page As WebSuite.Billing_MemorizedInvoicesList = NewPage(Of WebSuite.Billing_MemorizedInvoicesList)()
        page.GetType().GetMethod("ld_CalcTeApproveTotals", Flags).Invoke(page, New Object() {_cn, teid, approvingOn, lineNumberOrg, True})
    End Sub

    Private Function Totals(ByVal teid As String) As String
        Return Scalar("SELECT Calc_Total_AHours || '/' || Calc_Total_BHours FROM TimeEntry WHERE TEID = '" & teid & "'")
    End Function

    ' A billable entry billed carries its hours as hours and billed hours; one that is not billable
    ' carries its hours only.
    <Fact>
    Public Sub BilledEntriesCarryTheirHoursAndBilledHours()
        CalcTotals("{16B00000-0000-0000-0000-000000000001}", Nothing, 4)
        CalcTotals("{16B00000-0000-0000-0000-000000000002}", Nothing, 5)
        Assert.Equal("3.0/3.0", Totals("{16B00000-0000-0000-0000-000000000001}"))
        Assert.Equal("2.0/0.0", Totals("{16B00000-0000-0000-0000-000000000002}"))
    End Sub

    ' With time approval on, an entry that is not approved carries no totals; an entry found at
    ' another line than the one it held is left alone.
    <Fact>
    Public Sub ApprovalAndTheFormerLineDecideWhichEntriesCarryTotals()
        CalcTotals("{16B00000-0000-0000-0000-000000000002}", True, 5)
        CalcTotals("{16B00000-0000-0000-0000-000000000001}", True, 9)
        Assert.Equal("0.0/0.0", Totals("{16B00000-0000-0000-0000-000000000002}"))
        Assert.Equal("", Totals("{16B00000-0000-0000-0000-000000000001}"))
    End Sub

End Class
