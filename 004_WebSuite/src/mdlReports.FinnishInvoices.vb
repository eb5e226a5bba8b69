' Reformats an already loaded Crystal report for Finnish invoice output by walking its report
' objects through the Report Application Server client document and rewriting field formats in
' place. Currency fields get a trailing floating symbol. Date and date-time fields print as
' day.month.year with leading zeros, a four-digit year and no time. Field elements embedded in
' text objects receive both sets of settings, plus decimal and symbol condition formulas when the
' report defines a decimal-places formula or parameter. Subreport objects are opened as their own
' client documents and given the same treatment, and each change is committed through the
' controller of the document that owns the object.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.DataSetConversion
Imports CrystalDecisions.Web
Imports System.Web.UI
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web.UI.WebControls
Imports System.Math

Partial Public Module mdlReports

    ''' <summary>
    ''' The report is changed through its client document, so the caller's ReportDocument carries
    ''' the new formats after return; ByRef is never used to reassign it. Call it on a loaded
    ''' report, before export or display, so the output uses the new formats.
    ''' </summary>
    Public Sub gp_AdaptFinnishInvoices(ByRef prpt As ReportDocument)
        Dim loReportObjects As ReportObjects
        Dim loFieldObject As FieldObject
        Dim loReportObject As ReportObject
        Dim loReportDoc As ISCDReportClientDocument

        Dim loParagraph As Paragraph
        Dim loParagraphs As Paragraphs
        Dim loTextObject As TextObject
        Dim loParaElement As ParagraphElement
        Dim loParaElements As ParagraphElements
        Dim loParaFieldElement As ParagraphFieldElement

        ' Any exception ends all processing and is caught below with nothing reported, so objects
        ' already passed to Modify keep their new format while the remaining ones keep the
        ' report's original format.
        Try
            loReportDoc = prpt.ReportClientDocument
            ' Returns the main report's objects only; objects inside subreports are reached
            ' through the subreport branch further down.
            loReportObjects = loReportDoc.ReportDefController.ReportObjectController.GetAllReportObjects()

            For Each loReportObject In loReportObjects
                ' Objects of any other kind than field, text or subreport, such as lines, boxes or
                ' pictures, fall through every branch untouched.
                If (loReportObject.Kind = CrReportObjectKindEnum.crReportObjectKindField) Then
                    ' Implicit narrowing from ReportObject; the Kind check above is what makes
                    ' this conversion valid.
                    loFieldObject = loReportObject
                    ' Only currency-typed fields are touched here; plain number fields keep the
                    ' format set in the report.
                    If loFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField Then
                        ' The symbol goes after the amount and inside any negative marking, and
                        ' floating keeps it beside the digits rather than at the field edge.
                        loFieldObject.FieldFormat.NumericFormat.CurrencyPosition = CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                        loFieldObject.FieldFormat.NumericFormat.CurrencySymbolFormat = CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                        ' The same object is passed as old and new value, which commits the edited
                        ' format back through the controller.
                        loReportDoc.ReportDefController.ReportObjectController.Modify(loFieldObject, loFieldObject)
                    ElseIf loFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateField Or loFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then
                        ' With these settings, day 5 of month 3 prints as 05.03 followed by the
                        ' four-digit year.
                        loFieldObject.FieldFormat.DateFormat.DateFirstSeparator = "."
                        loFieldObject.FieldFormat.DateFormat.DateSecondSeparator = "."
                        loFieldObject.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                        loFieldObject.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                        loFieldObject.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                        loFieldObject.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear
                        ' Turning off system defaults makes the explicit separators and order
                        ' above apply instead of the regional date settings.
                        loFieldObject.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                        ' For date-time fields this drops the time part, so both kinds print as a
                        ' date only.
                        loFieldObject.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly

                        loReportDoc.ReportDefController.ReportObjectController.Modify(loFieldObject, loFieldObject)
                    End If

                ElseIf (loReportObject.Kind = CrReportObjectKindEnum.crReportObjectKindText) Then
                    ' Text objects can mix literal text and embedded fields; only the embedded
                    ' field elements are changed below.
                    loTextObject = loReportObject
                    loParagraphs = loTextObject.Paragraphs
                    For Each loParagraph In loParagraphs
                        loParaElements = loParagraph.ParagraphElements
                        For Each loParaElement In loParaElements
                            ' Only set field formats for text objects.
                            If (loParaElement.Kind = CrParagraphElementKindEnum.crParagraphElementKindField) Then
                                ' The element's value type is not checked, so each embedded field
                                ' gets both the date and the numeric settings regardless of its
                                ' type.
                                loParaFieldElement = loParaElement
                                'Set date format of text object fields
                                loParaFieldElement.FieldFormat.DateFormat.DateFirstSeparator = "."
                                loParaFieldElement.FieldFormat.DateFormat.DateSecondSeparator = "."
                                loParaFieldElement.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                loParaFieldElement.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                                loParaFieldElement.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                loParaFieldElement.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                loParaFieldElement.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly

                                loParaFieldElement.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear
                                loParaFieldElement.FieldFormat.NumericFormat.CurrencyPosition = CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                loParaFieldElement.FieldFormat.NumericFormat.CurrencySymbolFormat = CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol

                                ' Searches the main report's formula fields by formula display
                                ' name; Find returns -1 when no such formula exists, and then
                                ' decimals, rounding and symbols keep their report settings.
                                If CType(loReportDoc.DataDefController.DataDefinition.FormulaFields, ISCRFields).Find("{@NumOfDecPlaces}", CrFieldDisplayNameTypeEnum.crFieldDisplayNameFormula, CeLocale.ceLocaleUserDefault) <> -1 Then

                                    ' Both the decimal-place count and the rounding come from the
                                    ' result of that formula, evaluated when the field prints.
                                    loParaFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeNDecimalPlaces).Text = "{@NumOfDecPlaces}"
                                    loParaFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeRoundingFormat).Text = "{@NumOfDecPlaces}"
                                    ' Symbol, decimal and thousands characters are read from
                                    ' shared string variables, so SymbolChar, DecimalChar and
                                    ' SeparatorChar must be assigned by a formula in the report
                                    ' before this field prints.
                                    loParaFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = "shared stringvar SymbolChar;"
                                    loParaFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeDecimalSymbol).Text = "shared stringvar DecimalChar;"
                                    loParaFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeThousandSymbol).Text = "shared stringvar SeparatorChar;"
                                End If

                                ' Runs once per field element and commits the whole text object
                                ' each time; a text object with three embedded fields is modified
                                ' three times, the last call carrying all the edits.
                                loReportDoc.ReportDefController.ReportObjectController.Modify(loTextObject, loTextObject)
                            End If
                        Next
                    Next
                ElseIf loReportObject.Kind = CrReportObjectKindEnum.crReportObjectKindSubreport Then
                    Dim subReport As SubreportClientDocument
                    Dim loSubReportObject As SubreportObject

                    Dim loSubReportObjects As ReportObjects
                    Dim loSubReportObject2 As ReportObject

                    ' The subreport is looked up by the name stored on its subreport object and
                    ' handled as a separate client document, so its changes must go through its
                    ' own controller.
                    loSubReportObject = loReportObject
                    subReport = loReportDoc.SubreportController.GetSubreport(loSubReportObject.SubreportName)

                    ' Only field and text objects directly inside this subreport are handled; any
                    ' other kind found here is skipped.
                    loSubReportObjects = subReport.ReportDefController.ReportObjectController.GetAllReportObjects()
                    For Each loSubReportObject2 In loSubReportObjects
                        If loSubReportObject2.Kind = CrReportObjectKindEnum.crReportObjectKindField Then
                            loFieldObject = loSubReportObject2
                            ' Same currency and date rules as the main-report branch, so main
                            ' report and subreport values print alike.
                            If loFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField Then
                                loFieldObject.FieldFormat.NumericFormat.CurrencyPosition = CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                loFieldObject.FieldFormat.NumericFormat.CurrencySymbolFormat = CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                                subReport.ReportDefController.ReportObjectController.Modify(loFieldObject, loFieldObject)
                            ElseIf loFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateField Or loFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then
                                loFieldObject.FieldFormat.DateFormat.DateFirstSeparator = "."
                                loFieldObject.FieldFormat.DateFormat.DateSecondSeparator = "."
                                loFieldObject.FieldFormat.DateFormat.DayFormat = CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                loFieldObject.FieldFormat.DateFormat.YearFormat = CrYearFormatEnum.crYearFormatLongYear
                                loFieldObject.FieldFormat.DateFormat.MonthFormat = CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                loFieldObject.FieldFormat.DateFormat.DateOrder = CrDateOrderEnum.crDateOrderDayMonthYear
                                loFieldObject.FieldFormat.DateFormat.SystemDefaultType = CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                loFieldObject.FieldFormat.DateTimeFormat.DateTimeOrder = CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                subReport.ReportDefController.ReportObjectController.Modify(loFieldObject, loFieldObject)
                            End If
                        ElseIf loSubReportObject2.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                            Dim loTextObjectSub As TextObject
                            Dim loParagraphsSub As Paragraphs
                            Dim loParagraphSub As Paragraph
                            Dim loParaElementsSub As ParagraphElements
                            Dim loParaElementSub As ParagraphElement
                            Dim loParaFieldElementSub As ParagraphFieldElement

                            ' Mirrors the main-report text branch; only the test for the
                            ' decimal-places source below differs.
                            loTextObjectSub = loSubReportObject2
                            loParagraphsSub = loTextObjectSub.Paragraphs
                            For Each loParagraphSub In loParagraphsSub
                                loParaElementsSub = loParagraphSub.ParagraphElements
                                For Each loParaElementSub In loParaElementsSub
                                    ' Only set field formats for text objects.
                                    If (loParaElementSub.Kind = CrParagraphElementKindEnum.crParagraphElementKindField) Then
                                        loParaFieldElementSub = loParaElementSub
                                        'Set date format of text object fields
                                        loParaFieldElementSub.FieldFormat.DateFormat.DateFirstSeparator = "."
                                        loParaFieldElementSub.FieldFormat.DateFormat.DateSecondSeparator = "."
                                        loParaFieldElementSub.FieldFormat.DateFormat.DayFormat =
                                            CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                        loParaFieldElementSub.FieldFormat.DateFormat.YearFormat =
                                            CrYearFormatEnum.crYearFormatLongYear
                                        loParaFieldElementSub.FieldFormat.DateFormat.MonthFormat =
                                            CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                        loParaFieldElementSub.FieldFormat.DateFormat.SystemDefaultType =
                                            CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                        loParaFieldElementSub.FieldFormat.DateTimeFormat.DateTimeOrder =
                                            CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                        loParaFieldElementSub.FieldFormat.DateFormat.DateOrder =
                                            CrDateOrderEnum.crDateOrderDayMonthYear

                                        loParaFieldElementSub.FieldFormat.NumericFormat.CurrencyPosition = CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                        loParaFieldElementSub.FieldFormat.NumericFormat.CurrencySymbolFormat = CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol

                                        ' Unlike the main report, the subreport looks for a
                                        ' parameter field by its name rather than a formula, and
                                        ' the condition formulas then read that parameter through
                                        ' the ?-prefixed reference syntax; when Find returns -1
                                        ' the subreport's own numeric settings stay.
                                        If CType(subReport.DataDefController.DataDefinition.ParameterFields, ISCRFields).Find("Pm-@NumOfDecPlaces", CrFieldDisplayNameTypeEnum.crFieldDisplayNameName, CeLocale.ceLocaleUserDefault) <> -1 Then
                                            loParaFieldElementSub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeNDecimalPlaces).Text = "{?pm-@NumOfDecPlaces}"
                                            loParaFieldElementSub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeRoundingFormat).Text = "{?pm-@NumOfDecPlaces}"
                                            loParaFieldElementSub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = "shared stringvar SymbolChar;"
                                            loParaFieldElementSub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeDecimalSymbol).Text = "shared stringvar DecimalChar;"
                                            loParaFieldElementSub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeThousandSymbol).Text = "shared stringvar SeparatorChar;"
                                        End If

                                        ' As in the main branch, the whole text object is
                                        ' committed once per field element, here through the
                                        ' subreport's controller.
                                        subReport.ReportDefController.ReportObjectController.Modify(loTextObjectSub, loTextObjectSub)
                                    End If
                                Next
                            Next
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' se kusee joillain koneilla =)
        End Try

    End Sub

End Module
