' Prepares Crystal Reports documents before they are shown, using values held in the web session.
' Currency and numeric fields get the session's home currency symbol through a REPORT_CURRENCY
' formula; the same routine calls itself for subreports. Sync-status tests in a record selection
' string are rewritten into per-table link-ID tests, with a private helper building the clauses.
' Runtime report parameters are added from a DataSet of filter tables, and a file is looked up one
' folder level below a template root. The session keys gs_CoCurrencySymbol, gs_DataProvider and
' InvoicesPath are shared state read through HttpContext.Current.
Imports System.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Web.HttpContext


Imports System.IO.Path
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.DataDefModel

'RAS
Imports CrystalDecisions.ReportAppServer.CommonObjectModel
Imports CrystalDecisions.ReportAppServer.CommonControls
Imports CrystalDecisions.ReportAppServer.ReportDefModel
' End RAS

Partial Public Module mdlReports


#Region "This Code Is used to Apply Home Currency to currency fields"

    ''' <summary>
    ''' Works on the RAS client document behind pRpt. When pIsSubReport is True, pSubReportObject
    ''' names the subreport to edit, and objects are read and modified through that subreport's own
    ''' client document. Every exception is swallowed, so a report that cannot be adjusted is left
    ''' as it was.
    ''' </summary>
    Public Sub fp_ApplyHomeCurrency_ReportTemplates(ByRef pRpt As ReportDocument, Optional ByRef pIsSubReport As Boolean = False, Optional ByRef pSubReportObject As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject = Nothing)

        Try
            ' Files ending in .RPC or .RPR are left unchanged. The check is case-insensitive
            ' because the name is upper-cased first.
            If pRpt.FileName.ToUpper.EndsWith(".RPC") = True OrElse pRpt.FileName.ToUpper.EndsWith(".RPR") = True Then Exit Sub
            ' An empty session symbol means no home currency is configured, so the report's own
            ' symbols stay.
            If HttpContext.Current.Session("gs_CoCurrencySymbol") = "" Then Exit Sub


            ' If the session symbol already matches the current UI culture's symbol, nothing is
            ' rewritten.
            If HttpContext.Current.Session("gs_CoCurrencySymbol") <> System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencySymbol Then


                Try
                    'DECLARATIONS
                    '-------------------------------------------------------------------------
                    Dim clrDoc As ISCDReportClientDocument
                    ' Stays Nothing for the main report. Each later branch on pIsSubReport picks
                    ' either this document or clrDoc for reads and Modify calls.
                    Dim objSubReportClientDocument As SubreportClientDocument = Nothing
                    Dim objReportObjects As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
                    Dim objReportObject As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
                    Dim objSubreportObject As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject

                    'INITIALISATIONS
                    '-------------------------------------------------------------------------

                    If pIsSubReport = False Then
                        ' The RAS client document is needed because the engine-level
                        ' ReportDocument objects cannot edit condition formulas.
                        clrDoc = pRpt.ReportClientDocument
                        objReportObjects = clrDoc.ReportDefController.ReportObjectController.GetAllReportObjects
                    Else
                        objSubreportObject = pSubReportObject
                        ' Even for a subreport the main report's client document is fetched first,
                        ' because subreports are reached by name through its SubreportController.
                        clrDoc = pRpt.ReportClientDocument
                        objSubReportClientDocument = clrDoc.SubreportController.GetSubreport(objSubreportObject.SubreportName)
                        objReportObjects = objSubReportClientDocument.ReportDefController.ReportObjectController.GetAllReportObjects
                    End If



                    ' The REPORT_CURRENCY formula is added at most once per document: Find returns
                    ' -1 when it is absent. Its text is the session symbol wrapped in Chr(34)
                    ' quotes, so a symbol R becomes the string formula "R". Failures here are
                    ' ignored, and the field rewrites below still run.
                    Try
                        If pIsSubReport = False Then
                            If clrDoc.DataDefController.DataDefinition.FormulaFields.Find("{@REPORT_CURRENCY}", CrFieldDisplayNameTypeEnum.crFieldDisplayNameFormula, CeLocale.ceLocaleUserDefault) = -1 Then

                                clrDoc.DataDefController.FormulaFieldController.AddByName("REPORT_CURRENCY", Chr(34) & HttpContext.Current.Session("gs_CoCurrencySymbol") & Chr(34), CrFormulaSyntaxEnum.crFormulaSyntaxCrystal)
                            End If

                        Else
                            If objSubReportClientDocument.DataDefController.DataDefinition.FormulaFields.Find("{@REPORT_CURRENCY}", CrFieldDisplayNameTypeEnum.crFieldDisplayNameFormula, CeLocale.ceLocaleUserDefault) = -1 Then

                                objSubReportClientDocument.DataDefController.FormulaFieldController.AddByName("REPORT_CURRENCY", Chr(34) & HttpContext.Current.Session("gs_CoCurrencySymbol") & Chr(34), CrFormulaSyntaxEnum.crFormulaSyntaxCrystal)
                            End If

                        End If
                    Catch ex As Exception
                    End Try

                    ' Dispatches on object kind. Fields and text objects are rewritten in place,
                    ' subreports trigger a recursive call, and every other kind is ignored.
                    For Each objReportObject In objReportObjects

                        Select Case objReportObject.Kind
                            Case CrReportObjectKindEnum.crReportObjectKindField
                                Dim objActiveField As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject
                                'INITIALISATIONS
                                '-------------------------------------------------------------------------
                                objActiveField = objReportObject
                                ' Only currency and number fields that show a currency symbol are
                                ' touched; fields set to no symbol keep their format.
                                If objActiveField.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeCurrencyField OrElse objActiveField.FieldValueType = CrFieldValueTypeEnum.crFieldValueTypeNumberField Then
                                    If objActiveField.FieldFormat.NumericFormat.CurrencySymbolFormat <> CrCurrencySymbolTypeEnum.crCurrencySymbolTypeNoSymbol Then
                                        ' Fields whose symbol is a percent sign, either set
                                        ' directly or through a condition formula whose text is
                                        ' "%" in quotes, are left alone so percentages are not
                                        ' shown as money. Appending "" turns a Nothing formula
                                        ' text into an empty string before the comparison.
                                        If objActiveField.FieldFormat.NumericFormat.CurrencySymbol = "%" OrElse objActiveField.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text & "" = """%""" Then

                                        Else
                                            ' The symbol now comes from the REPORT_CURRENCY
                                            ' formula added above. Modify gets the same object as
                                            ' both old and new, which commits the edited format
                                            ' back to the document.
                                            objActiveField.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = "{@REPORT_CURRENCY}"
                                            If pIsSubReport = False Then
                                                clrDoc.ReportDefController.ReportObjectController.Modify(objActiveField, objActiveField)
                                            Else
                                                objSubReportClientDocument.ReportDefController.ReportObjectController.Modify(objActiveField, objActiveField)
                                            End If

                                        End If

                                    End If
                                End If
                            ' Text objects can embed fields. Every field element inside every
                            ' paragraph gets the REPORT_CURRENCY symbol formula, with no check of
                            ' its value type or existing symbol.
                            Case CrReportObjectKindEnum.crReportObjectKindText
                                'DECLARATIONS
                                '-------------------------------------------------------------------------
                                Dim objActiveText As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject = objReportObject
                                Dim objParagraphs As Paragraphs

                                'INITIALISATIONS
                                '-------------------------------------------------------------------------
                                objParagraphs = objActiveText.Paragraphs

                                ' The paragraph and element loops have no exit, so all embedded
                                ' fields in one text object are rewritten.
                                For Each objParagraph As Paragraph In objParagraphs
                                    'DECLARATIONS
                                    '-------------------------------------------------------------------------
                                    Dim objParElements As ParagraphElements

                                    'INITIALISATIONS
                                    '-------------------------------------------------------------------------
                                    objParElements = objParagraph.ParagraphElements
                                    For Each objPelem As ParagraphElement In objParElements
                                        If objPelem.Kind = CrParagraphElementKindEnum.crParagraphElementKindField Then
                                            'DECLARATIONS
                                            '-------------------------------------------------------------------------
                                            Dim objFldPElem As ParagraphFieldElement = objPelem

                                            'INITIALISATIONS
                                            '-------------------------------------------------------------------------

                                            objFldPElem.FieldFormat.NumericFormat.ConditionFormulas(CrNumericFieldFormatConditionFormulaTypeEnum.crNumericFieldFormatConditionFormulaTypeCurrencySymbol).Text = "{@REPORT_CURRENCY}"
                                            ' Modify is called once for each field element found,
                                            ' so a text object with three embedded fields is
                                            ' committed three times.
                                            If pIsSubReport = False Then
                                                clrDoc.ReportDefController.ReportObjectController.Modify(objActiveText, objActiveText)
                                            Else
                                                objSubReportClientDocument.ReportDefController.ReportObjectController.Modify(objActiveText, objActiveText)
                                            End If


                                        End If
                                    Next

                                Next

                            Case CrReportObjectKindEnum.crReportObjectKindSubreport
                                ' Recursion passes the main pRpt together with the subreport
                                ' object, so the nested call resolves the subreport by name
                                ' through the main document's controller.
                                fp_ApplyHomeCurrency_ReportTemplates(pRpt, True, CType(objReportObject, CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject))
                            Case Else

                        End Select
                    Next

                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Apply Sync Filters for Report Templates"
    ''' <summary>
    ''' pRS is the record selection text and is rewritten in place through ByRef. Only the four
    ''' fixed range patterns on {.&lt;SOFTWARE&gt;_SYNCED} are recognised, and the software name is
    ''' upper-cased inside the pattern. Any failure is swallowed, leaving pRS as far as it was
    ''' changed.
    ''' </summary>
    Public Sub fp_ApplySyncFilters_ReportTemplates(ByRef pRS As String, ByRef pRpt As ReportDocument, ByRef pstrSyncSofware As String)
        Try
            'Initializations
            Dim bInclude As Boolean
            Dim strSyncSelFormula As String = ""
            Dim strFieldName As String = ""
            Dim strSelFormula As String = ""

            ' An empty software name, or a selection that never mentions its _SYNCED field, leaves
            ' pRS unchanged.
            If pstrSyncSofware <> "" Then
                If pRS.Contains("({." & pstrSyncSofware.ToUpper & "_SYNCED}") = True Then
                    ' The match is case-sensitive. Any other value, for example "quickbooks",
                    ' leaves strFieldName empty, and the helper then looks up a field with an
                    ' empty name.
                    Select Case pstrSyncSofware
                        Case "QuickBooks"
                            strFieldName = "QBLinkID"
                        Case "Peachtree"
                            strFieldName = "PTLinkID"
                        Case "MYOB"
                            strFieldName = "MYOBLinkID"
                    End Select

                    ' The Yes-to-Yes range means only synced records, so bInclude is True and the
                    ' helper builds non-null, non-empty link-ID tests.
                    If pRS.Contains("({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'Yes' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'Yes')") = True Then
                        bInclude = True
                        strSelFormula = "({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'Yes' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'Yes')"
                        fp_CreateSyncSelectionFormula(pRpt, strSyncSelFormula, strFieldName, bInclude)
                        ' The helper leaves a trailing " AND ", which is cut off at its last
                        ' occurrence. Example: table Inv with QBLinkID gives "NOT
                        ' ISNULL({Inv.QBLinkID}) AND CSTR({Inv.QBLinkID}) <> ''". If no table has
                        ' the field, "1=1" is used so the replacement is still valid.
                        If strSyncSelFormula <> "" Then strSyncSelFormula = strSyncSelFormula.Remove(strSyncSelFormula.LastIndexOf(" AND ")) Else strSyncSelFormula = "1=1"
                        pRS = pRS.Replace(strSelFormula, "(" & strSyncSelFormula & ")")
                    End If
                    ' The mixed ranges Yes-to-No and No-to-Yes both become (1=1), which removes
                    ' sync filtering entirely.
                    If pRS.Contains("({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'Yes' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'No')") = True Then
                        strSelFormula = "({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'Yes' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'No')"
                        pRS = pRS.Replace(strSelFormula, "(1=1)")
                    End If
                    If pRS.Contains("({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'No' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'Yes')") = True Then
                        strSelFormula = "({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'No' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'Yes')"
                        pRS = pRS.Replace(strSelFormula, "(1=1)")
                    End If
                    ' The No-to-No range means only unsynced records, so bInclude is False and
                    ' null, empty or zero tests are built.
                    If pRS.Contains("({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'No' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'No')") = True Then
                        bInclude = False
                        strSelFormula = "({." & pstrSyncSofware.ToUpper & "_SYNCED} >= 'No' AND {." & pstrSyncSofware.ToUpper & "_SYNCED} <= 'No')"
                        ' Cleared because the Yes-to-Yes branch may already have filled this
                        ' string, and the helper appends to it.
                        strSyncSelFormula = ""
                        fp_CreateSyncSelectionFormula(pRpt, strSyncSelFormula, strFieldName, bInclude)
                        If strSyncSelFormula <> "" Then strSyncSelFormula = strSyncSelFormula.Remove(strSyncSelFormula.LastIndexOf(" AND ")) Else strSyncSelFormula = "1=1"
                        pRS = pRS.Replace(strSelFormula, "(" & strSyncSelFormula & ")")
                    End If

                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Appends one clause for each table that has field pstrFieldName, each ending in " AND ".
    ''' Included records must be non-null and non-empty. Excluded records are null, empty, or 0,
    ''' except that QBLinkID skips the 0 test. For example, table Inv and PTLinkID give:
    ''' (ISNULL({Inv.PTLinkID}) OR (CSTR({Inv.PTLinkID}) = ''  OR ({Inv.PTLinkID}) = 0)) AND
    ''' </summary>
    Private Sub fp_CreateSyncSelectionFormula(ByRef pRpt As ReportDocument, ByRef pStrSel As String, ByRef pstrFieldName As String, ByRef pbInclude As Boolean)
        ' Each table whose field lookup throws is skipped by the inner Try, so tables without the
        ' field add nothing.
        Try
            For Each tblReport As CrystalDecisions.CrystalReports.Engine.Table In pRpt.Database.Tables
                Try
                    ' The outer failure path is also silent, so pStrSel keeps whatever clauses
                    ' were appended before the error.
                    If Not (tblReport.Fields(pstrFieldName)).Equals(Nothing) Then
                        If pbInclude = True Then
                            pStrSel = pStrSel & "NOT ISNULL({" & tblReport.Name & "." & pstrFieldName & "}) AND CSTR({" & tblReport.Name & "." & pstrFieldName & "}) <> '' AND "
                        Else
                            ' The excluded clause starts with a space, and each clause ends in "
                            ' AND ", which the caller strips.
                            pStrSel += " (ISNULL({" & tblReport.Name & "." & pstrFieldName & "}) OR (CSTR({" & tblReport.Name & "." & pstrFieldName & "}) = '' " & IIf(pstrFieldName <> "QBLinkID", " OR ({" & tblReport.Name & "." & pstrFieldName & "}) = 0)", ")") & ") AND "
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next tblReport
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' For each DataTable in pDSFilters, adds one discrete, multi-value report parameter and sets
    ''' the table's rows as its current values. Row 0 must exist in every table: its last three
    ''' columns give the name suffix, the value-column flag and the numeric flag. False is returned
    ''' only from the JET row-limit branch.
    ''' </summary>
    Public Function gp_SetParameters_RASAPI(ByVal rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal pDSFilters As DataSet) As Boolean

        ' Shared loop counters. i is reused by both the suppression loop and the value loops
        ' inside each table pass.
        Dim sectionfield As Integer
        Dim i As Integer
        Dim k As Integer
        Dim fld As CrystalDecisions.CrystalReports.Engine.FieldObject
        Dim ldbl_section_height As Integer
        Dim ldt_Filter As Data.DataTable
        Dim lstr_ParameterProperty As String
        Dim lstr_Parametername As String

        Dim lpi_SetCurrentValue As ParameterFieldDiscreteValue
        Dim lp_Control As CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
        Dim lv_Values As CrystalDecisions.ReportAppServer.DataDefModel.Values
        Dim lb_ParameterIsNumeric As Boolean

        ' These first instances are replaced for each table inside the loop, so values never carry
        ' over from one parameter to the next.
        lp_Control = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
        lpi_SetCurrentValue = New ParameterFieldDiscreteValue
        lv_Values = New CrystalDecisions.ReportAppServer.DataDefModel.Values
        lstr_ParameterProperty = ""
        lstr_Parametername = ""

        ldt_Filter = New Data.DataTable
        lstr_ParameterProperty = ""

        Try
            'Get the Client Document
            Dim clrDoc As ISCDReportClientDocument = rpt.ReportClientDocument

            'Add the parameter Fields 
            For q As Integer = 0 To pDSFilters.Tables.Count - 1
                'Instantiate the parameter
                lp_Control = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
                ' A new Values collection for each table keeps every parameter's list separate.
                lv_Values = New CrystalDecisions.ReportAppServer.DataDefModel.Values 'Instantiate the value object 
                'Set the parameter name
                lstr_Parametername = "PARAM" & pDSFilters.Tables(q).Rows(0).Item(pDSFilters.Tables(q).Columns.Count - 3).ToString

                'Set property values
                lp_Control.AllowCustomCurrentValues = True
                lp_Control.AllowNullValue = False
                ' This fixed description marks parameters created at run time.
                lp_Control.Description = "BRINOMEX_RUNTIME_PARAMETER"
                lp_Control.ParameterType = CrParameterFieldTypeEnum.crParameterFieldTypeReportParameter 'parameter type report 
                ' Discrete values combined with AllowMultiValue let the whole filter list be
                ' passed as individual values.
                lp_Control.ValueRangeKind = CrParameterValueRangeKindEnum.crParameterValueRangeKindDiscrete 'parameter values will be a list of values
                lp_Control.Name = lstr_Parametername

                'If the windows api is unable to detect the parameter is numeric set it on the basis of the value returned from the view script
                lb_ParameterIsNumeric = CBool(pDSFilters.Tables(q).Rows(0).Item(pDSFilters.Tables(q).Columns.Count - 1).ToString)
                ' The last column is parsed with CBool, so it must hold text such as True or
                ' False, otherwise the exception handler runs.
                If lb_ParameterIsNumeric = False Then
                    lp_Control.Type = CrFieldValueTypeEnum.crFieldValueTypeStringField
                    lp_Control.AllowMultiValue = True
                Else
                    lp_Control.Type = CrFieldValueTypeEnum.crFieldValueTypeNumberField
                    lp_Control.AllowMultiValue = True
                End If

                'Hide the parameter fields
                'Find the details section
                For k = 0 To rpt.ReportDefinition.Areas.Count - 1
                    ' Records the Detail section height before the parameter is added. If several
                    ' Detail areas exist, the value from the last one is kept.
                    If rpt.ReportDefinition.Areas.Item(k).Kind = AreaSectionKind.Detail Then
                        ldbl_section_height = rpt.ReportDefinition.Areas.Item(k).Sections(0).Height
                    End If
                Next


                'Add the new parameter to the report
                clrDoc.DataDefController.ParameterFieldController.Add(lp_Control) 'Add the parameter to the report
                ' Adding at index ResultFields.Count appends the parameter as the last result
                ' field of the main report.
                clrDoc.DataDefController.ResultFieldController.Add(clrDoc.DataDefController.DataDefinition.ResultFields.Count, lp_Control) 'Bind it to the main report  

                'Find the parameter object and supress it
                For sectionfield = 0 To rpt.ReportDefinition.Areas.Count - 1
                    ' Only the first Detail area is searched, because Exit For ends the loop after
                    ' it.
                    If rpt.ReportDefinition.Areas.Item(sectionfield).Kind = AreaSectionKind.Detail Then
                        'Do a selective supression in the details section
                        For i = 0 To rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects.Count - 1
                            If rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects(i).Kind = ReportObjectKind.FieldObject Then
                                'Get the reference to field object
                                fld = CType(rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects(i), CrystalDecisions.CrystalReports.Engine.FieldObject)
                                'Match the parameter field name to hide
                                If fld.DataSource.Name = lstr_Parametername Then
                                    ' A field bound to the new parameter is suppressed and shrunk
                                    ' to zero size at the top, so it takes no visible space.
                                    rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects(i).ObjectFormat.EnableSuppress = True
                                    rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects(i).Top = 0
                                    rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects(i).Width = 0
                                    rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).ReportObjects(i).Height = 0
                                End If
                            End If
                        Next i
                        ' Restores the height recorded earlier, so the hidden parameter field does
                        ' not make the Detail section taller.
                        rpt.ReportDefinition.Areas.Item(sectionfield).Sections(0).Height = ldbl_section_height
                        Exit For
                    End If
                Next sectionfield

                'Get the filter list data table
                ldt_Filter = pDSFilters.Tables(q)
                ' The second-to-last column selects the value column: False reads column 0 and
                ' True reads column 1.
                Dim lb_IsTCField As Boolean = CBool(pDSFilters.Tables(q).Rows(0).Item(pDSFilters.Tables(q).Columns.Count - 2).ToString)
                Dim dsIndex As Integer
                If lb_IsTCField = False Then
                    dsIndex = 0
                Else
                    dsIndex = 1
                End If
                If lb_ParameterIsNumeric = False Then
                    ' With the JET provider, a string filter of more than 250 rows disposes the
                    ' table, closes the client document and returns False; 250 rows still pass.
                    If HttpContext.Current.Session("gs_DataProvider").Trim.ToUpper = "JET" AndAlso ldt_Filter.Rows.Count > 250 Then
                        ldt_Filter.Dispose()
                        clrDoc.Close()
                        Return False
                    End If
                    ' Each row becomes one discrete value, taken as the text of the chosen column.
                    For i = 0 To ldt_Filter.Rows.Count - 1
                        lpi_SetCurrentValue = New ParameterFieldDiscreteValue
                        'set property values
                        lpi_SetCurrentValue.Value = ldt_Filter.Rows(i).Item(dsIndex).ToString

                        'Add the value to the values object
                        lv_Values.Add(lpi_SetCurrentValue)
                    Next
                    'Set the current values in the report
                    clrDoc.DataDefController.ParameterFieldController.SetCurrentValues("", lstr_Parametername, lv_Values)
                Else
                    For i = 0 To ldt_Filter.Rows.Count - 1
                        lpi_SetCurrentValue = New ParameterFieldDiscreteValue
                        'set property values
                        lpi_SetCurrentValue.Value = CInt(ldt_Filter.Rows(i).Item(dsIndex).ToString)
                        lv_Values.Add(lpi_SetCurrentValue)
                    Next
                    clrDoc.DataDefController.ParameterFieldController.SetCurrentValues("", lstr_Parametername, lv_Values)
                End If

            Next q

            ' Reached after every filter table has its parameter and values set.
            Return True

        Catch ex As Exception
            ' Reports the error through gp_ExceptionHandler with False as its second argument.
            gp_ExceptionHandler(ex, False)
            ' The result is True here as well, so a caller cannot tell from it whether an
            ' exception occurred.
            Return True

        End Try

    End Function

    ''' <summary>
    ''' Returns the first match found one folder level below RootDir, then one level below the
    ''' invoices folder, or an empty string. FileName is appended directly to each folder path, so
    ''' it must begin with a separator: folder Templates\A and FileName \inv.rpt give
    ''' Templates\A\inv.rpt.
    ''' </summary>
    Function gf_GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        ' An empty RootDir ends the search at once, and the invoices folder is not tried.
        If RootDir = "" Then Return String.Empty

        Dim strFinalFilePath As String = "" 'Final path in which the file must be searched
        Dim blnFileExists As Boolean = False


        ' Only immediate subfolders are checked, not RootDir itself or deeper levels. Unlike the
        ' fallback below, this call is not guarded by Directory.Exists.
        For Each strFolderPath In Directory.GetDirectories(RootDir)

            strFinalFilePath = strFolderPath & FileName 'Build    the new File Path string
            blnFileExists = File.Exists(strFinalFilePath) 'Check if file exists in selected path
            ' The first subfolder in GetDirectories order that contains the file wins.
            If blnFileExists Then
                Exit For
            End If

        Next


        'If the file was found at this level return its path
        If blnFileExists Then
            Return strFinalFilePath
        End If


        'Search for the file in report templates -> Invoices (Now only until 1 sub level)
        RootDir = HttpContext.Current.Session("InvoicesPath") & ""
        ' With no InvoicesPath in the session, falls back to an Invoices folder under the
        ' application's root path.
        If RootDir = "" Then
            Dim strRootPath As String = HttpRuntime.AppDomainAppPath
            RootDir = strRootPath & "Invoices"
        End If

        ' GetDirectories is only called when this folder exists.
        For Each strFolderPath In If(Directory.Exists(RootDir), Directory.GetDirectories(RootDir), New String() {})

            strFinalFilePath = strFolderPath & FileName 'Build    the new File Path string
            blnFileExists = File.Exists(strFinalFilePath) 'Check if file exists in selected path
            If blnFileExists Then
                Exit For
            End If

        Next

        ' blnFileExists is reassigned by the fallback loop, so this reflects only the invoices
        ' search.
        If blnFileExists Then
            Return strFinalFilePath
        End If

        ' An empty string means the file was found in neither location.
        Return String.Empty

    End Function


End Module
