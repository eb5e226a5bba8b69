' The filter summary that a printed report shows (gp_MakeFilterString, mdlReports,
' WebSuite; mdlReports.PrintReportNet gives it the report's selection formula), run in process. Each filter
' becomes a "label: from  to  to" row, and "^" parts the rows. A user barred from cost rates
' (fp_ApplyCostRateSecurity_ReportTemplates) sees no subreport text that shows a cost formula.
Public Class ReportFilterSummaryTests
    Inherits CompanySession

    <Fact>
    Public Sub TheFilterSummaryNamesEveryFieldAndKeepsAStrictBoundWhole()
        Session("Client_CustomLabel") = "Client"
        Session("Client_CustomLabel_5") = "Tier"
        Assert.Equal("Client Tier: Gold  to  Gold^Amount:  ---   to  5^Start Date: 1/2/2031  to  1/2/2031", WebSuite.gp_MakeFilterString("({Client.ClientOther5} = Gold) AND ({Invoice.Amount} < 5) AND ({ToDoTable.StartDate} = 1/2/2031)"))
    End Sub

    <Fact>
    Public Sub ASubreportTextShowingACostFormulaIsHidden()
        Run("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (19, 'H2COST', '1|1|1|1|1|1|0|1|1|1|')")
        Session("gb_SecurityOn") = True
        Session("gs_UserID") = "H2COST"
        Dim lsFile As String = IO.Path.Combine(_dir, "subCost.rpt")
        IO.File.WriteAllText(lsFile, "")
        Dim lrSub As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        lrSub.Load(lsFile)
        lrSub.DataDefinition.FormulaFields.Add(New CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition With {.Name = "SubCost", .Text = "{TimeEntry.TECostRate} * 2"})
        Dim lrReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        lrReport.Subreports.Add(lrSub)
        Dim lsMain As New CrystalDecisions.ReportAppServer.ReportDefModel.Section
        lsMain.ReportObjects.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject With {.SubreportName = "subCost"})
        lrReport.ReportClientDocument.ReportDefController.ReportDefinition.PageHeaderArea.Sections.Add(lsMain)
        Dim lpText As New CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph
        lpText.ParagraphElements.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement With {.DataSource = "{@SubCost}"})
        Dim ltText As New CrystalDecisions.ReportAppServer.ReportDefModel.TextObject
        ltText.Paragraphs.Add(lpText)
        Dim lsSub As New CrystalDecisions.ReportAppServer.ReportDefModel.Section
        lsSub.ReportObjects.Add(ltText)
        lrReport.ReportClientDocument.SubreportController.GetSubreport("subCost").ReportDefController.ReportDefinition.PageHeaderArea.Sections.Add(lsSub)
        WebSuite.fp_ApplyCostRateSecurity_ReportTemplates(lrReport)
        Assert.True(ltText.Format.EnableSuppress)
    End Sub

End Class
