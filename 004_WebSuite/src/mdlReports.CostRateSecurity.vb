Option Strict Off
Option Explicit On
Imports System.Web
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.DataDefModel
Partial Public Module mdlReports



	''' <summary>
	''' Hides cost-rate and budget-cost values in a Crystal report and its subreports when the
	''' signed-in user lacks the matching ReportCenter security settings. It first builds a list of
	''' database field names from those settings. It then adds the name of each main-report formula
	''' whose text mentions a listed name, so formulas derived from hidden fields are caught too.
	''' Next it walks the report objects through the ReportAppServer client document and suppresses
	''' each field object whose source contains a listed name, and each text object holding a
	''' matching embedded field. Subreports get the same treatment with a parallel list extended by
	''' their own formulas, and any error ends the work silently.
	''' </summary>
	Public Sub fp_ApplyCostRateSecurity_ReportTemplates(ByRef pRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument)
		'Notes:This function will not work in all situations because of db views.  For example the ExpenseLog.ELCost field is in a database view that already has the template applied.
		Try
            ' With security switched off in the session the report is left untouched.
            If HttpContext.Current.Session("gb_SecurityOn") = True Then
                ' The SUPERVISOR account, matched without regard to case, sees every cost value
                ' and skips all suppression.
                If HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' larrFieldNames serves the main report and larrFieldNames_Sub the subreports;
                    ' both start with the same field names but collect formula names separately.
                    Dim larrFieldNames As New ArrayList, larrFieldNames_Sub As New ArrayList
                    Dim liRowCount As Integer, li_Count As Integer
                    Dim lformulafield As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition

                    ' Each security setting that returns False adds its group of fields to both
                    ' lists; setting 6 adds the time-entry and fee-schedule cost rates.
                    If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ReportCenter, 6) = False Then
                        larrFieldNames.Add("{TimeEntry.TECostRate}") 'cost rate(unit cost in time pages & charges pages)
                        larrFieldNames.Add("{FeeScheduleDetail.FSCostRate}") 'cost rate on time entry detail screen
                        larrFieldNames_Sub.Add("{TimeEntry.TECostRate}") 'cost rate(unit cost in time pages & charges pages)
                        larrFieldNames_Sub.Add("{FeeScheduleDetail.FSCostRate}") 'cost rate on time entry detail screen
                    End If
                    ' Setting 7 adds the expense-log and expense fee-schedule costs.
                    If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ReportCenter, 7) = False Then
                        larrFieldNames.Add("{ExpenseLog.ELCost}") 'cost rate (unit cost in expense page)
                        larrFieldNames.Add("{FeeScheduleDetailExp.ExpCost}") 'cost rate on expense entry detail screen
                        larrFieldNames_Sub.Add("{ExpenseLog.ELCost}") 'cost rate (unit cost in expense page)
                        larrFieldNames_Sub.Add("{FeeScheduleDetailExp.ExpCost}") 'cost rate on expense entry detail screen
                    End If

                    'UNIFIED TE & EX CostRate:
                    If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ReportCenter, 6) = False OrElse mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ReportCenter, 7) = False Then
                        ' The TimeExpense cost rate is hidden when either setting 6 or setting 7
                        ' is False.
                        larrFieldNames.Add("{TimeExpense.TECostRate}")
                        larrFieldNames_Sub.Add("{TimeExpense.TECostRate}")
                    End If

                    ' Setting 5 adds the cost rates held on activities, expenses and employees.
                    If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ReportCenter, 5) = False Then
                        larrFieldNames.Add("{Activity.AC_CostRate}")
                        larrFieldNames.Add("{Expense.ExpCost}")
                        larrFieldNames.Add("{Employee.EmpCostRate}")
                        larrFieldNames.Add("{Employee.EmpCostRate}")
                        larrFieldNames.Add("{Employee.EmpOTCostRate}")
                        'New SubReport version
                        larrFieldNames_Sub.Add("{Activity.AC_CostRate}")
                        larrFieldNames_Sub.Add("{Expense.ExpCost}")
                        larrFieldNames_Sub.Add("{Employee.EmpCostRate}")
                        larrFieldNames_Sub.Add("{Employee.EmpCostRate}")
                        larrFieldNames_Sub.Add("{Employee.EmpOTCostRate}")
                    End If

                    ' Setting 8 adds the budget cost rate and the budgeted and spent cost amounts
                    ' from the budget comparison sources.
                    If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ReportCenter, 8) = False Then
                        larrFieldNames.Add("{BudgetActivity.BACostRate}")
                        larrFieldNames.Add("{BudgetExpense.BEAmt}")
                        larrFieldNames.Add("{BudgetComparisonByActivity.BudgetedCostAmount}")
                        larrFieldNames.Add("{BudgetComparisonByActivity.SpentCostAmount}")
                        larrFieldNames.Add("{BudgetComparisonByExpense.SpentCostAmount}")
                        larrFieldNames.Add("{BudgetComparisonByEmployee.SpentCostAmount}")
                        larrFieldNames.Add("{BudgetComparisonByEmployeeEXP.SpentCostAmount}")
                        'New SubReport version
                        larrFieldNames_Sub.Add("{BudgetActivity.BACostRate}")
                        larrFieldNames_Sub.Add("{BudgetExpense.BEAmt}")
                        larrFieldNames_Sub.Add("{BudgetComparisonByActivity.BudgetedCostAmount}")
                        larrFieldNames_Sub.Add("{BudgetComparisonByActivity.SpentCostAmount}")
                        larrFieldNames_Sub.Add("{BudgetComparisonByExpense.SpentCostAmount}")
                        larrFieldNames_Sub.Add("{BudgetComparisonByEmployee.SpentCostAmount}")
                        larrFieldNames_Sub.Add("{BudgetComparisonByEmployeeEXP.SpentCostAmount}")
                    End If

                    ' When every setting allows access the list is empty and the report is
                    ' returned unchanged.
                    If larrFieldNames.Count = 0 Then
                        Exit Sub
                    End If

                    'NOTE:We loop through our formulas. If they contain unsafe field usages, we find their name and add
                    'their name to the list of possible unsafe formula names from which we  reference.
                    For Each lformulafield In pRpt.DataDefinition.FormulaFields
                        ' The For bound is read once when the loop starts, so lowering liRowCount
                        ' does not shorten it, and names appended here are not tested against the
                        ' same formula. A formula that mentions two listed fields is therefore
                        ' added twice. Because the list grows across formulas, a formula {@Cost}
                        ' that uses a caught {@Rate} is caught only if {@Rate} comes earlier in
                        ' FormulaFields.
                        liRowCount = larrFieldNames.Count
                        For li_Count = 0 To liRowCount - 1 Step 1
                            ' Appending an empty string turns a Nothing formula text into an empty
                            ' one so Contains does not fail; the match is a plain case-sensitive
                            ' substring test.
                            If (lformulafield.Text & "").Contains(larrFieldNames(li_Count)) Then
                                larrFieldNames.Add("{@" & lformulafield.Name & "}")
                                liRowCount = liRowCount - 1
                            End If
                        Next
                    Next

                    ' Errors while walking the report objects are swallowed here, so objects
                    ' visited before the error stay suppressed and the rest are left as they are.
                    Try
                        Dim lClientDoc As ISCDReportClientDocument = pRpt.ReportClientDocument
                        ' GetAllReportObjects returns the main report's objects; the contents of
                        ' each subreport are reached separately through its own client document
                        ' below.
                        Dim lreportobjects As ReportObjects = lClientDoc.ReportDefController.ReportObjectController.GetAllReportObjects()
                        For Each lreportobject As ReportObject In lreportobjects
                            ' Field objects cover database fields and formula fields alike.
                            ' DataSourceName is tested against every listed name, so one object
                            ' can be modified more than once.
                            If lreportobject.Kind = CrReportObjectKindEnum.crReportObjectKindField Then 'Fields & Formulas here
                                Dim lFieldObject As FieldObject = lreportobject
                                For Each subject As Object In larrFieldNames
                                    If lFieldObject.DataSourceName.Contains(subject.ToString) Then
                                        ' The conditional suppress formula is cleared first so
                                        ' that a formula in the template cannot override the fixed
                                        ' suppress flag set next.
                                        lFieldObject.Format.ConditionFormulas(CrObjectFormatConditionFormulaTypeEnum.crObjectFormatConditionFormulaTypeEnableSuppress).Text = ""
                                        lFieldObject.Format.EnableSuppress = True

                                        ' Passing the edited object as both the old and the new
                                        ' object commits the format change through the controller.
                                        lClientDoc.ReportDefController.ReportObjectController.Modify(lFieldObject, lFieldObject)
                                    End If
                                Next
                            ElseIf lreportobject.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                                ' look at every paragraph which may have a field element
                                Dim lParagraphs As Paragraphs
                                Dim lParagraph As Paragraph
                                Dim TextObject As TextObject = lreportobject
                                lParagraphs = TextObject.Paragraphs
                                ' Done lets one match stop both paragraph loops, because the whole
                                ' text object is already suppressed.
                                Dim Done As Boolean = False
                                For Each lParagraph In lParagraphs
                                    If Done Then Exit For
                                    ' look at every paragraph element in this paragraph to find a field element
                                    Dim lParagraphElements As ParagraphElements
                                    Dim lParagraphElement As ParagraphElement
                                    lParagraphElements = lParagraph.ParagraphElements
                                    For Each lParagraphElement In lParagraphElements
                                        If Done Then Exit For
                                        ' Only embedded field elements are checked; plain text
                                        ' that merely spells a field name does not cause
                                        ' suppression.
                                        If lParagraphElement.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                            Dim lParagraphFieldElement As ParagraphFieldElement = lParagraphElement
                                            For Each subject As Object In larrFieldNames
                                                If lParagraphFieldElement.DataSource.Contains(subject.ToString) Then
                                                    TextObject.Format.ConditionFormulas(CrObjectFormatConditionFormulaTypeEnum.crObjectFormatConditionFormulaTypeEnableSuppress).Text = ""
                                                    TextObject.Format.EnableSuppress = True

                                                    lClientDoc.ReportDefController.ReportObjectController.Modify(TextObject, TextObject)
                                                    Done = True
                                                    Exit For 'once we find a field element, suppress the whole text object
                                                End If
                                            Next
                                        End If
                                    Next
                                Next
                            ElseIf lreportobject.Kind = CrReportObjectKindEnum.crReportObjectKindSubreport Then
                                ' Assigning larrFieldNames_Sub replaces the new ArrayList with a
                                ' reference to that same list, so formula names found in one
                                ' subreport stay listed for every later subreport.
                                Dim larrFieldNames_Sub_Real As New ArrayList
                                larrFieldNames_Sub_Real = larrFieldNames_Sub
                                Dim lSubReportObject As SubreportObject = lreportobject
                                ' The subreport client document is fetched by name, and its
                                ' formulas are read through pRpt.Subreports under the same name,
                                ' so both views must refer to one subreport.
                                Dim lSubReportCD As SubreportClientDocument = lClientDoc.SubreportController.GetSubreport(lSubReportObject.SubreportName)
                                Dim lSubReportObjects As ReportObjects = lSubReportCD.ReportDefController.ReportObjectController.GetAllReportObjects()
                                'NOTE:We loop through our formulas. If they contain unsafe field usages, we find their name and add
                                'their name to the list of possible unsafe formula names from which we  reference.
                                For Each lformulafield In pRpt.Subreports(lSubReportObject.SubreportName).DataDefinition.FormulaFields
                                    ' This is the same fixed-bound scan as for the main report,
                                    ' run over this subreport's formulas and extending the shared
                                    ' subreport list.
                                    Dim liRowCount_Sub As Integer = larrFieldNames_Sub_Real.Count
                                    For li_Count = 0 To liRowCount_Sub - 1 Step 1
                                        If (lformulafield.Text & "").Contains(larrFieldNames_Sub_Real(li_Count)) Then
                                            larrFieldNames_Sub_Real.Add("{@" & lformulafield.Name & "}")
                                            liRowCount_Sub = liRowCount_Sub - 1
                                        End If
                                    Next
                                Next
                                ' Objects inside the subreport are suppressed by the same rules as
                                ' in the main report, but changes are committed through the
                                ' subreport's own controller.
                                For Each lSubObject As ReportObject In lSubReportObjects
                                    If lSubObject.Kind = CrReportObjectKindEnum.crReportObjectKindField Then 'Fields & Formulas here
                                        Dim lFieldObject As FieldObject = lSubObject
                                        For Each subject As Object In larrFieldNames_Sub_Real
                                            If lFieldObject.DataSourceName.Contains(subject.ToString) Then
                                                lFieldObject.Format.ConditionFormulas(CrObjectFormatConditionFormulaTypeEnum.crObjectFormatConditionFormulaTypeEnableSuppress).Text = ""
                                                lFieldObject.Format.EnableSuppress = True

                                                lSubReportCD.ReportDefController.ReportObjectController.Modify(lFieldObject, lFieldObject)
                                            End If
                                        Next
                                    ElseIf lSubObject.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                                        ' look at every paragraph which may have a field element
                                        Dim lParagraphs As Paragraphs
                                        Dim lParagraph As Paragraph
                                        Dim TextObject As TextObject = lSubObject
                                        lParagraphs = TextObject.Paragraphs
                                        Dim Done As Boolean = False
                                        For Each lParagraph In lParagraphs
                                            If Done Then Exit For
                                            ' look at every paragraph element in this paragraph to find a field element
                                            Dim lParagraphElements As ParagraphElements
                                            Dim lParagraphElement As ParagraphElement
                                            lParagraphElements = lParagraph.ParagraphElements
                                            For Each lParagraphElement In lParagraphElements
                                                If Done Then Exit For
                                                If lParagraphElement.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                                    Dim lParagraphFieldElement As ParagraphFieldElement = lParagraphElement
                                                    For Each subject As Object In larrFieldNames_Sub_Real
                                                        If lParagraphFieldElement.DataSource.Contains(subject.ToString) Then
                                                            TextObject.Format.ConditionFormulas(CrObjectFormatConditionFormulaTypeEnum.crObjectFormatConditionFormulaTypeEnableSuppress).Text = ""
                                                            TextObject.Format.EnableSuppress = True

                                                            lSubReportCD.ReportDefController.ReportObjectController.Modify(TextObject, TextObject)
                                                            Done = True
                                                            Exit For 'once we find a field element, suppress the whole text object
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    Catch
                        'Just incase we use a crosstab...
                    End Try
                End If


            End If
		Catch ex As Exception
        End Try
	End Sub

End Module
