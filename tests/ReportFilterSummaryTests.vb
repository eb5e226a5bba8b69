' The filter summary that a printed report shows (gp_MakeFilterString, mdlReports,
' WebSuite; mdlReports.PrintReportNet gives it the report's selection formula), run in process. Each filter
' becomes a "label: from  to  to" row, and "^" parts the rows.
Public Class ReportFilterSummaryTests
    Inherits CompanySession

    <Fact>
    Public Sub TheFilterSummaryNamesEveryFieldAndKeepsAStrictBoundWhole()
        Session("Client_CustomLabel") = "Client"
        Session("Client_CustomLabel_5") = "Tier"
        Assert.Equal("Client Tier: Gold  to  Gold^Amount:  ---   to  5^Start Date: 1/2/2031  to  1/2/2031", WebSuite.gp_MakeFilterString("({Client.ClientOther5} = Gold) AND ({Invoice.Amount} < 5) AND ({ToDoTable.StartDate} = 1/2/2031)"))
    End Sub

End Class
