' Adjusts Crystal Reports documents through their Report Application Server client document before
' display. It un-suppresses sections whose suppress formula tests memo length, swaps fixed words
' in a report name for labels held in the web session, forces the current culture's currency
' symbol onto money fields in the main report and its subreports, and points the decimal symbol of
' hours and units fields at a shared formula variable. Each routine edits model objects taken from
' the client document and then writes them back through the matching controller call (SetProperty
' or Modify).
Imports System.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.DataDefModel

Partial Public Module mdlReports

#Region "New methods 2010"

#End Region

#Region "Employee Related Methods"

    ''' <summary>
    ''' Walks the page header sections, then the sections of the area at index 0, looking for a
    ''' suppress condition that contains the memo length test. A match gets its condition text
    ''' emptied and EnableSuppress set to 0, so the section prints whatever the memo length. The
    ''' search runs on upper-cased formula text, so letter case in the formula doesn't matter, but
    ''' spacing must match exactly: a formula written with "&lt;= 111" is not found. Any exception
    ''' is swallowed, leaving sections edited before the failure in their new state.
    ''' </summary>
    Public Sub gp_WSSpecific_MemoSectionFormating(ByRef pRPT As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Try
            Dim crClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            Dim crSections As New CrystalDecisions.ReportAppServer.ReportDefModel.Sections
            Dim crSections_WE As New CrystalDecisions.ReportAppServer.ReportDefModel.Sections
            Dim crSection As CrystalDecisions.ReportAppServer.ReportDefModel.Section
            Dim crSection_WE As CrystalDecisions.ReportAppServer.ReportDefModel.Section

            'get the reference to the ISCDReportClientDocumnet 
            crClientDoc = pRPT.ReportClientDocument
            ' The If expression always yields the page header area's sections.
            For Each crSection In If(1 = 1, crClientDoc.ReportDefController.ReportDefinition.PageHeaderArea.Sections, crSections)

                ' A section without a suppress condition has Nothing as its text; this check keeps
                ' ToUpper from being called on it.
                If crSection.Format.ConditionFormulas.Item(CrystalDecisions.ReportAppServer.ReportDefModel.CrSectionAreaFormatConditionFormulaTypeEnum.crSectionAreaConditionFormulaTypeEnableSuppress).Text IsNot Nothing Then
                    ' The pattern ends in "MEMO})", so a condition on TRANSACTIONMEMO2 does not
                    ' match here; the second loop handles that field.
                    If crSection.Format.ConditionFormulas.Item(CrystalDecisions.ReportAppServer.ReportDefModel.CrSectionAreaFormatConditionFormulaTypeEnum.crSectionAreaConditionFormulaTypeEnableSuppress).Text.ToUpper() _
                                            .IndexOf("LENGTH({TRANSACTIONTABLE.TRANSACTIONMEMO}) <=111") <> -1 Then
                        crSection.Format.ConditionFormulas.Item(CrystalDecisions.ReportAppServer.ReportDefModel.CrSectionAreaFormatConditionFormulaTypeEnum.crSectionAreaConditionFormulaTypeEnableSuppress).Text = ""
                        crSection.Format.EnableSuppress = 0
                        ' Assigning to crSection.Format alone does not change the report;
                        ' SetProperty pushes the edited format back through the section
                        ' controller.
                        crClientDoc.ReportDefController.ReportSectionController.SetProperty(crSection, CrystalDecisions.ReportAppServer.Controllers.CrReportSectionPropertyEnum.crReportSectionPropertyFormat, crSection.Format)
                    End If
                End If
            Next crSection

            ' Same test as above, for conditions on the second memo field in the sections of area
            ' 0.
            For Each crSection_WE In If(1 = 1, crClientDoc.ReportDefController.ReportDefinition(0).Sections, crSections_WE)
                If crSection_WE.Format.ConditionFormulas.Item(CrystalDecisions.ReportAppServer.ReportDefModel.CrSectionAreaFormatConditionFormulaTypeEnum.crSectionAreaConditionFormulaTypeEnableSuppress).Text IsNot Nothing Then
                    If crSection_WE.Format.ConditionFormulas.Item(CrystalDecisions.ReportAppServer.ReportDefModel.CrSectionAreaFormatConditionFormulaTypeEnum.crSectionAreaConditionFormulaTypeEnableSuppress).Text.ToUpper() _
                                            .IndexOf("LENGTH({TRANSACTIONTABLE.TRANSACTIONMEMO2}) <=111") <> -1 Then
                        crSection_WE.Format.ConditionFormulas.Item(CrystalDecisions.ReportAppServer.ReportDefModel.CrSectionAreaFormatConditionFormulaTypeEnum.crSectionAreaConditionFormulaTypeEnableSuppress).Text = ""
                        crSection_WE.Format.EnableSuppress = 0
                        ' As in the first loop, the edited format takes effect only after
                        ' SetProperty.
                        crClientDoc.ReportDefController.ReportSectionController.SetProperty(crSection_WE, CrystalDecisions.ReportAppServer.Controllers.CrReportSectionPropertyEnum.crReportSectionPropertyFormat, crSection_WE.Format)
                    End If
                End If
            Next crSection_WE
        Catch ex As Exception

        End Try

    End Sub


#End Region


#Region "Same methods for each single WS will be in this region"

    ''' <summary>
    ''' Replaces each fixed English word in the name, in place through ByRef, with the label stored
    ''' in session. Replace is case-sensitive and applied in the order written, so a label inserted
    ''' by an earlier step is searched by later ones: if the Project label contains "Client", that
    ''' text is then replaced too. For example, "Employee Expense Report" with labels "Staff" and
    ''' "Claim" becomes "Staff Claim Report". Session values are objects converted to String. If a
    ''' step throws, for example when there is no current HttpContext, the name keeps only the
    ''' replacements made before it.
    ''' </summary>
    Public Sub gp_ApplyCustomLabels_ReportName(ByRef pReportName As String)
        Try
            pReportName = pReportName.Replace("Project", HttpContext.Current.Session("gs_Project_CusLabels_0"))
            pReportName = pReportName.Replace("Client", HttpContext.Current.Session("Client_CustomLabel"))
            pReportName = pReportName.Replace("Employee", HttpContext.Current.Session("gs_Employee_CusLabels_0"))
            pReportName = pReportName.Replace("Vendor", HttpContext.Current.Session("VNDRCustonLabel"))
            pReportName = pReportName.Replace("Activity", HttpContext.Current.Session("Activity_CustomLabel"))
            pReportName = pReportName.Replace("Expense", HttpContext.Current.Session("EC_CustomLabel"))
            ' "Purchase Order" is matched as a whole phrase; a lone "Order" is left unchanged.
            pReportName = pReportName.Replace("Purchase Order", HttpContext.Current.Session("PurchaseOrder_CustomLabel"))
            pReportName = pReportName.Replace("Budget", HttpContext.Current.Session("Budget_CustomLabel"))
            pReportName = pReportName.Replace("Estimate", HttpContext.Current.Session("Estimate_CustomLabel"))
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "AR Reports"
    ''' <summary>
    ''' Sets a fixed currency symbol formula on money fields in the main report and in each
    ''' subreport, for the fi-FI and en-GB cultures only. A field object qualifies if it is
    ''' currency-typed or carries a symbol other than empty or "%". A field embedded in a text
    ''' object qualifies by the symbol test alone. Errors are swallowed, so a failure part-way
    ''' leaves earlier objects changed.
    ''' </summary>
    Public Sub gp_SetCurrencySymbols(ByRef prpt As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Try
            Dim ls_symbol As String
            Dim crClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            Dim crReportObjects As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
            Dim crReportObjects_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
            Dim crReportObject As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
            Dim crReportObject_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
            Dim crFieldObject As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject
            Dim crFieldObject_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject
            Dim crParagraph As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph
            Dim crParagraph_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph
            Dim crParagraphs As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraphs
            Dim crParagraphs_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraphs
            Dim crTextObject As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject
            Dim crTextObject_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject
            Dim crParagraphElements As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphElements
            Dim crParagraphElements_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphElements
            Dim crParagraphElement As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphElement
            Dim crParagraphElement_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphElement
            Dim crParagraphFieldElement As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement
            Dim crParagraphFieldElement_Sub As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement

            Dim crSubreportObject As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject
            Dim crSubReportClientDocument As CrystalDecisions.ReportAppServer.Controllers.SubreportClientDocument

            ' Any other culture leaves the report untouched. The symbol is wrapped in double
            ' quotes so the formula is a Crystal string literal: under en-GB it becomes "£".
            If System.Globalization.CultureInfo.CurrentCulture.Name = "fi-FI" OrElse System.Globalization.CultureInfo.CurrentCulture.Name = "en-GB" Then
                ls_symbol = """" & System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & """"
            Else
                Exit Sub
            End If

            'get the reference to the ISCDReportClientDocumnet 
            crClientDoc = prpt.ReportClientDocument

            ' This is the main report's object list; objects inside subreports are reached only
            ' through the subreport branch below.
            crReportObjects = crClientDoc.ReportDefController.ReportObjectController.GetAllReportObjects()
            For Each crReportObject In crReportObjects
                If crReportObject.Kind = CrReportObjectKindEnum.crReportObjectKindField Then
                    ' if the report object kind is Field Object then cast 
                    ' the reference to the FieldObject type
                    crFieldObject = CType(crReportObject, ReportDefModel.FieldObject)
                    ' A number field whose format shows "%" is skipped even though it has a
                    ' symbol, so percentages keep their sign.
                    If crFieldObject.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField OrElse _
                        (Not crFieldObject.FieldFormat.NumericFormat.CurrencySymbol = "" AndAlso Not crFieldObject.FieldFormat.NumericFormat.CurrencySymbol = "%") Then

                        ' Setting the syntax to Crystal first makes the quoted literal parse as
                        ' Crystal syntax rather than Basic.
                        crFieldObject.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Syntax = CrFormulaSyntaxEnum.crFormulaSyntaxCrystal
                        crFieldObject.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = ls_symbol
                        ' Modify with the same object as old and new writes the edited copy back
                        ' to the report.
                        crClientDoc.ReportDefController.ReportObjectController.Modify(crFieldObject, crFieldObject)

                    End If
                ElseIf crReportObject.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                    ' Text objects can embed fields in their paragraphs; each embedded field
                    ' element is checked with the symbol test only, since it has no value-type
                    ' check here.
                    crTextObject = CType(crReportObject, ReportDefModel.TextObject)
                    crParagraphs = crTextObject.Paragraphs
                    For Each crParagraph In crParagraphs
                        crParagraphElements = crParagraph.ParagraphElements
                        For Each crParagraphElement In crParagraphElements

                            If crParagraphElement.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                crParagraphFieldElement = CType(crParagraphElement, ParagraphFieldElement)
                                ' Mixes the field-element cast and the base element when reading
                                ' the symbol; both refer to the same object.
                                If Not crParagraphFieldElement.FieldFormat.NumericFormat.CurrencySymbol = "" AndAlso crParagraphElement.FieldFormat.NumericFormat.CurrencySymbol <> "%" Then
                                    crParagraphFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Syntax = CrFormulaSyntaxEnum.crFormulaSyntaxCrystal
                                    crParagraphFieldElement.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = ls_symbol
                                    ' The whole text object is written back, once per matching
                                    ' element, so a text with two money fields is modified twice.
                                    crClientDoc.ReportDefController.ReportObjectController.Modify(crTextObject, crTextObject)
                                End If
                            End If
                        Next crParagraphElement
                    Next crParagraph

                ElseIf crReportObject.Kind = CrReportObjectKindEnum.crReportObjectKindSubreport Then
                    crSubreportObject = CType(crReportObject, ReportDefModel.SubreportObject)
                    ' Subreport objects live in their own client document, fetched by name;
                    ' changes inside must go through that document's controller, not the main one.
                    crSubReportClientDocument = crClientDoc.SubreportController.GetSubreport(crSubreportObject.SubreportName)
                    crReportObjects_Sub = crSubReportClientDocument.ReportDefController.ReportObjectController.GetAllReportObjects()

                    ' Same rules as the main-report loop, applied to the subreport's objects.
                    For Each crReportObject_Sub In crReportObjects_Sub
                        If crReportObject_Sub.Kind = CrReportObjectKindEnum.crReportObjectKindField Then
                            ' if the report object kind is Field Object then cast 
                            ' the reference to the FieldObject type
                            crFieldObject_Sub = CType(crReportObject_Sub, ReportDefModel.FieldObject)
                            If crFieldObject_Sub.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField OrElse _
                                (Not crFieldObject_Sub.FieldFormat.NumericFormat.CurrencySymbol = "" AndAlso Not crFieldObject_Sub.FieldFormat.NumericFormat.CurrencySymbol = "%") Then

                                crFieldObject_Sub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Syntax = CrFormulaSyntaxEnum.crFormulaSyntaxCrystal
                                crFieldObject_Sub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = ls_symbol
                                ' Modify goes through the subreport document's controller, since
                                ' the object belongs to the subreport.
                                crSubReportClientDocument.ReportDefController.ReportObjectController.Modify(crFieldObject_Sub, crFieldObject_Sub)

                            End If
                        ElseIf crReportObject_Sub.Kind = CrReportObjectKindEnum.crReportObjectKindText Then
                            ' Embedded fields in subreport text objects follow the same symbol
                            ' test as in the main report.
                            crTextObject_Sub = CType(crReportObject_Sub, ReportDefModel.TextObject)
                            crParagraphs_Sub = crTextObject_Sub.Paragraphs
                            For Each crParagraph_Sub In crParagraphs_Sub
                                crParagraphElements_Sub = crParagraph_Sub.ParagraphElements
                                For Each crParagraphElement_Sub In crParagraphElements_Sub

                                    If crParagraphElement_Sub.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                        crParagraphFieldElement_Sub = CType(crParagraphElement_Sub, ParagraphFieldElement)
                                        If Not crParagraphFieldElement_Sub.FieldFormat.NumericFormat.CurrencySymbol = "" AndAlso crParagraphElement_Sub.FieldFormat.NumericFormat.CurrencySymbol <> "%" Then
                                            crParagraphFieldElement_Sub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Syntax = CrFormulaSyntaxEnum.crFormulaSyntaxCrystal
                                            crParagraphFieldElement_Sub.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = ls_symbol
                                            ' As in the main report, the text object is written
                                            ' back once per matching element.
                                            crSubReportClientDocument.ReportDefController.ReportObjectController.Modify(crTextObject_Sub, crTextObject_Sub)
                                        End If
                                    End If
                                Next crParagraphElement_Sub
                            Next crParagraph_Sub
                        End If
                    Next crReportObject_Sub
                End If
            Next crReportObject

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "AP Reports"

    ''' <summary>
    ''' Sets the decimal symbol of hours and units number fields to the formula "Shared Stringvar
    ''' DecimalChar;", so the separator comes from that shared variable at print time. With
    ''' pIsSubReport False it scans the main report and recurses once for each subreport object it
    ''' finds. With True it scans the named subreport's objects through that subreport's own client
    ''' document. Exceptions are passed to gp_ExceptionHandler with False.
    ''' </summary>
    Public Sub fp_UpdateHoursUnitsDecimalCharacter_InvoiceTemplates(ByRef pRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, Optional ByRef pIsSubReport As Boolean = False, Optional ByRef pSubReportObject As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject = Nothing)
        Try
            ' Find returns -1 when the @GetDateFormat formula is absent, and the routine then does
            ' nothing. The check always reads pRpt's own formulas, so each recursive call repeats
            ' the same test against the main report.
            If pRpt.ReportClientDocument.DataDefController.DataDefinition.FormulaFields.Find("{@GetDateFormat}", CrFieldDisplayNameTypeEnum.crFieldDisplayNameFormula, CeLocale.ceLocaleUserDefault) = -1 Then Exit Sub

            Dim objFOB As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject
            Dim objROB As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
            Dim objReportObjects As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
            Dim objSubReportObject As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject
            Dim crClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            Dim objSrcFRptCD As CrystalDecisions.ReportAppServer.Controllers.SubreportClientDocument = Nothing

            ' crClientDoc is always the main document, because subreports are fetched from its
            ' SubreportController. objSrcFRptCD is set only on the subreport path and is used only
            ' there.
            If pIsSubReport = False Then
                crClientDoc = pRpt.ReportClientDocument
                objReportObjects = crClientDoc.ReportDefController.ReportObjectController.GetAllReportObjects()
            Else
                objSubReportObject = pSubReportObject
                crClientDoc = pRpt.ReportClientDocument
                objSrcFRptCD = crClientDoc.SubreportController.GetSubreport(objSubReportObject.SubreportName)
                objReportObjects = objSrcFRptCD.ReportDefController.ReportObjectController.GetAllReportObjects
            End If

            For Each objROB In objReportObjects
                If objROB.Kind = CrReportObjectKindEnum.crReportObjectKindField Then
                    objFOB = CType(objROB, ReportDefModel.FieldObject)
                    ' Only number-typed fields are considered; currency or string fields with
                    ' matching names are left alone.
                    If objFOB.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeNumberField Then
                        'TFS # 4264 : changed first condition and added more, in order to apply separator on {?ShowextendedInfo} fields(Hours, Units, Budget Hours etc) It will be better to use hard coded names but there are so many datasource names
                        If (objFOB.DataSourceName.ToUpper.Contains("{@HOURS}") OrElse objFOB.DataSourceName.ToUpper.Contains("{@TEHOURS}") OrElse objFOB.DataSourceName.ToUpper.Contains("{EXPENSELOG.ELUNITS}")) Then
                            objFOB.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeDecimalSymbol).Text = "Shared Stringvar DecimalChar;"
                            ' The edit must be written through the document that owns the object:
                            ' the main report's controller, or the subreport's on a recursive
                            ' call.
                            If Not pIsSubReport Then
                                crClientDoc.ReportDefController.ReportObjectController.Modify(objFOB, objFOB)
                            Else
                                objSrcFRptCD.ReportDefController.ReportObjectController.Modify(objFOB, objFOB)
                            End If
                        End If
                    End If
                ElseIf objROB.Kind = CrReportObjectKindEnum.crReportObjectKindSubreport Then
                    ' Recurses with the main document plus the subreport object, so the recursive
                    ' call can fetch that subreport's client document by name.
                    fp_UpdateHoursUnitsDecimalCharacter_InvoiceTemplates(pRpt, True, CType(objROB, CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject))
                End If
            Next

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub

#End Region

End Module
