' Stand-in for the Crystal Reports application server object model (CrystalDecisions.ReportAppServer):
' the client document of a report (ReportDocument.ReportClientDocument, see Engine.vb) with the
' controllers, data definition and report definition types that the program calls. Tables,
' parameters, formulas, links and report objects are those that the code adds; the parameters
' and formulas it gives are listed by the report's export.
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.ReportDefModel

Namespace CrystalDecisions.ReportAppServer.DataDefModel

    Public Enum CrFieldDisplayNameTypeEnum
        crFieldDisplayNameName
        crFieldDisplayNameFormula
        crFieldDisplayNameShowValue
        crFieldDisplayNameLongName
        crFieldDisplayNameShortName
    End Enum

    Public Enum CeLocale
        ceLocaleUserDefault = 1024
        ceLocaleEnglish = 1033
    End Enum

    Public Enum CrTableJoinTypeEnum
        crTableJoinTypeEqualJoin = 4
        crTableJoinTypeLeftOuterJoin = 5
        crTableJoinTypeRightOuterJoin = 6
        crTableJoinTypeOuterJoin = 7
    End Enum

    Public Enum CrFieldValueTypeEnum
        crFieldValueTypeNumberField = 7
        crFieldValueTypeCurrencyField = 8
        crFieldValueTypeBooleanField = 9
        crFieldValueTypeDateField = 10
        crFieldValueTypeTimeField = 11
        crFieldValueTypeStringField = 12
        crFieldValueTypeDateTimeField = 15
    End Enum

    Public Enum CrFormulaSyntaxEnum
        crFormulaSyntaxCrystal
        crFormulaSyntaxBasic
    End Enum

    Public Enum CrParameterFieldTypeEnum
        crParameterFieldTypeReportParameter
        crParameterFieldTypeStoredProcedureParameter
        crParameterFieldTypeQueryParameter
    End Enum

    Public Enum CrParameterValueRangeKindEnum
        crParameterValueRangeKindDiscrete
        crParameterValueRangeKindRange
        crParameterValueRangeKindDiscreteAndRange
    End Enum

    Public Class Strings
        Inherits List(Of String)
    End Class

    ''' <summary>Named values (a connection's attributes).</summary>
    Public Class PropertyBag
        Implements ISCRPropertyBag

        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal name As String) As Object Implements ISCRPropertyBag.Item
            Get
                Dim v As Object = Nothing
                mValues.TryGetValue(name, v)
                Return v
            End Get
            Set(value As Object)
                mValues(name) = value
            End Set
        End Property

        Public Property ObjectValue(ByVal name As String) As Object
            Get
                Return Item(name)
            End Get
            Set(value As Object)
                Item(name) = value
            End Set
        End Property

        Public Sub Remove(ByVal name As String)
            mValues.Remove(name)
        End Sub

        Public Sub Add(ByVal name As String, ByVal value As Object)
            mValues(name) = value
        End Sub

        Public ReadOnly Property PropertyIDs As Strings
            Get
                Dim s As New Strings()
                s.AddRange(mValues.Keys)
                Return s
            End Get
        End Property

        Friend Function Clone() As PropertyBag
            Dim c As New PropertyBag()
            For Each kv In mValues
                c.mValues(kv.Key) = kv.Value
            Next
            Return c
        End Function
    End Class

    Public Interface ISCRPropertyBag
        Default Property Item(ByVal name As String) As Object
    End Interface

    Public Interface ISCRConnectionInfo
        Sub CopyTo(ByVal target As ConnectionInfo, ByVal deep As Boolean)
    End Interface

    Public Class ConnectionInfo
        Implements ISCRConnectionInfo

        Public Property Attributes As New PropertyBag()
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property Kind As Integer

        ''' <summary>Copies this connection into the target (the property bags too when deep).</summary>
        Public Sub CopyTo(ByVal target As ConnectionInfo, ByVal deep As Boolean) Implements ISCRConnectionInfo.CopyTo
            target.Attributes = If(deep, Attributes.Clone(), Attributes)
            target.UserName = UserName
            target.Password = Password
            target.Kind = Kind
        End Sub
    End Class

    Public Class ConnectionInfos
        Inherits List(Of ConnectionInfo)

        Public Overloads Sub Add(ByVal info As ConnectionInfo)
            MyBase.Add(info)
        End Sub
    End Class

    Public Class Field
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property Type As CrFieldValueTypeEnum = CrFieldValueTypeEnum.crFieldValueTypeStringField
        Public Property Usage As Integer

        ''' <summary>The field as a formula names it: {@name} for formulas, {?name} for parameters, else the name.</summary>
        Public Overridable ReadOnly Property FormulaForm As String
            Get
                Return Name
            End Get
        End Property
    End Class

    Public Class FormulaField
        Inherits Field
        Public Property Text As String = ""
        Public Property Syntax As CrFormulaSyntaxEnum

        Public Overrides ReadOnly Property FormulaForm As String
            Get
                Return "{@" & Name & "}"
            End Get
        End Property
    End Class

    Public Class ParameterFieldDiscreteValue
        Public Property Value As Object
        Public Property Description As String = ""
    End Class

    Public Class Values
        Inherits List(Of Object)
    End Class

    Public Class ParameterField
        Inherits Field
        Public Property ParameterType As CrParameterFieldTypeEnum
        Public Property ValueRangeKind As CrParameterValueRangeKindEnum
        Public Property AllowMultiValue As Boolean
        Public Property AllowCustomCurrentValues As Boolean = True
        Public Property AllowNullValue As Boolean
        Public Property CurrentValues As New Values()

        Public Overrides ReadOnly Property FormulaForm As String
            Get
                Return "{?" & Name & "}"
            End Get
        End Property
    End Class

    Public Interface ISCRFields
        Function Find(ByVal name As String, ByVal displayNameType As CrFieldDisplayNameTypeEnum, Optional ByVal locale As CeLocale = CeLocale.ceLocaleUserDefault) As Integer
    End Interface

    Public Class Fields
        Inherits List(Of Field)
        Implements ISCRFields

        ''' <summary>The position of the field with that name (or formula form), or -1.</summary>
        Public Function Find(ByVal name As String, ByVal displayNameType As CrFieldDisplayNameTypeEnum, Optional ByVal locale As CeLocale = CeLocale.ceLocaleUserDefault) As Integer Implements ISCRFields.Find
            For i As Integer = 0 To Count - 1
                Dim n As String = If(displayNameType = CrFieldDisplayNameTypeEnum.crFieldDisplayNameFormula, Me(i).FormulaForm, Me(i).Name)
                If String.Equals(n, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function FindIndexOf(ByVal field As Field) As Integer
            Return IndexOf(field)
        End Function
    End Class

    Public Class Table
        Public Property Name As String = ""
        Public Property [Alias] As String = ""
        Public Property QualifiedName As String = ""
        Public Property Description As String = ""
        Public Property ConnectionInfo As New ConnectionInfo()
        Public Property DataFields As New Fields()
    End Class

    ''' <summary>A table whose rows come from the SQL command text.</summary>
    Public Class CommandTable
        Inherits Table
        Public Property CommandText As String = ""
    End Class

    Public Class Tables
        Inherits List(Of Table)

        Public Function FindTableByAlias(ByVal tableAlias As String) As Table
            Dim i As Integer = FindByAlias(tableAlias)
            Return If(i < 0, Nothing, Me(i))
        End Function

        Public Function FindByAlias(ByVal tableAlias As String) As Integer
            For i As Integer = 0 To Count - 1
                If String.Equals(Me(i).Alias, tableAlias, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Class TableLink
        Public Property JoinType As CrTableJoinTypeEnum = CrTableJoinTypeEnum.crTableJoinTypeEqualJoin
        Public Property SourceTableAlias As String = ""
        Public Property TargetTableAlias As String = ""
        Public Property SourceFieldNames As New Strings()
        Public Property TargetFieldNames As New Strings()
    End Class

    Public Class TableLinks
        Inherits List(Of TableLink)
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables()
        Public ReadOnly Property TableLinks As New TableLinks()
    End Class

    Public Class ISCRGroupPath
        Inherits List(Of Integer)
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New Fields()
        Public ReadOnly Property ParameterFields As New Fields()
        Public ReadOnly Property ResultFields As New Fields()
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.ReportDefModel

    Public Enum CrReportObjectKindEnum
        crReportObjectKindField = 1
        crReportObjectKindText = 2
        crReportObjectKindLine = 3
        crReportObjectKindBox = 4
        crReportObjectKindSubreport = 5
        crReportObjectKindPicture = 7
    End Enum

    Public Enum CrParagraphElementKindEnum
        crParagraphElementKindText
        crParagraphElementKindField
        crParagraphElementKindTab
    End Enum

    Public Enum CrSectionAreaFormatConditionFormulaTypeEnum
        crSectionAreaConditionFormulaTypeEnableSuppress = 20
    End Enum

    Public Enum CrObjectFormatConditionFormulaTypeEnum
        crObjectFormatConditionFormulaTypeEnableSuppress = 50
    End Enum

    Public Enum CrNumericFieldFormatConditionFormulaTypeEnum
        crNumericFieldFormatConditionFormulaTypeNDecimalPlaces = 73
        crNumericFieldFormatConditionFormulaTypeRoundingFormat = 74
        crNumericFieldFormatConditionFormulaTypeCurrencySymbol = 78
        crNumericFieldFormatConditionFormulaTypeThousandSymbol = 80
        crNumericFieldFormatConditionFormulaTypeDecimalSymbol = 81
    End Enum

    Public Enum CrCurrencyPositionFormatEnum
        crCurrencyPositionFormatLeadingCurrencyInsideNegative
        crCurrencyPositionFormatLeadingCurrencyOutsideNegative
        crCurrencyPositionFormatTrailingCurrencyInsideNegative
        crCurrencyPositionFormatTrailingCurrencyOutsideNegative
    End Enum

    Public Enum CrCurrencySymbolTypeEnum
        crCurrencySymbolTypeNoSymbol
        crCurrencySymbolTypeFixedSymbol
        crCurrencySymbolTypeFloatingSymbol
    End Enum

    Public Enum CrDateOrderEnum
        crDateOrderYearMonthDay
        crDateOrderDayMonthYear
        crDateOrderMonthDayYear
    End Enum

    Public Enum CrDateSystemDefaultTypeEnum
        crDateSystemDefaultTypeUseShortDate
        crDateSystemDefaultTypeUseLongDate
        crDateSystemDefaultTypeNotUsingDefaults
    End Enum

    Public Enum CrDateTimeOrderEnum
        crDateTimeOrderDateThenTime
        crDateTimeOrderTimeThenDate
        crDateTimeOrderDateOnly
        crDateTimeOrderTimeOnly
    End Enum

    Public Enum CrDayFormatEnum
        crDayFormatNumericDay
        crDayFormatLeadingZeroNumericDay
        crDayFormatNoDay
    End Enum

    Public Enum CrMonthFormatEnum
        crMonthFormatNumericMonth
        crMonthFormatLeadingZeroNumericMonth
        crMonthFormatShortMonth
        crMonthFormatLongMonth
        crMonthFormatNoMonth
    End Enum

    Public Enum CrYearFormatEnum
        crYearFormatShortYear
        crYearFormatLongYear
        crYearFormatNoYear
    End Enum

    Public Enum CrExportPageAreaKindEnum
        crExportPageAreaKindOnlyOnce
        crExportPageAreaKindForEachPage
        crExportPageAreaKindDoNotExport
    End Enum

    Public Enum CrReportExportFormatEnum
        crReportExportFormatCrystalReports
        crReportExportFormatRTF
        crReportExportFormatMSWord
        crReportExportFormatMSExcel
        crReportExportFormatPDF
        crReportExportFormatRecordToMSExcel
        crReportExportFormatText
        crReportExportFormatCharacterSeparatedValues
        crReportExportFormatEditableRTF
        crReportExportFormatXML
    End Enum

    Public Class ExcelExportFormatOptions
        Public Property ExportPageAreaPairType As CrExportPageAreaKindEnum
    End Class

    Public Class ConditionFormula
        Public Property Text As String
        Public Property Syntax As DataDefModel.CrFormulaSyntaxEnum
    End Class

    ''' <summary>Condition formulas by kind (any of the condition formula enums).</summary>
    Public Class ConditionFormulas
        Private ReadOnly mItems As New Dictionary(Of Integer, ConditionFormula)

        Default Public Property Item(ByVal kind As Object) As ConditionFormula
            Get
                Dim k As Integer = CInt(kind)
                If Not mItems.ContainsKey(k) Then mItems(k) = New ConditionFormula()
                Return mItems(k)
            End Get
            Set(value As ConditionFormula)
                mItems(CInt(kind)) = value
            End Set
        End Property
    End Class

    Public Class NumericFieldFormat
        Public Property ConditionFormulas As New ConditionFormulas()
        Public Property CurrencySymbol As String = ""
        Public Property CurrencySymbolFormat As CrCurrencySymbolTypeEnum
        Public Property CurrencyPosition As CrCurrencyPositionFormatEnum
    End Class

    Public Class DateFieldFormat
        Public Property DateOrder As CrDateOrderEnum
        Public Property SystemDefaultType As CrDateSystemDefaultTypeEnum
        Public Property DayFormat As CrDayFormatEnum
        Public Property MonthFormat As CrMonthFormatEnum
        Public Property YearFormat As CrYearFormatEnum
        Public Property DateFirstSeparator As String = "/"
        Public Property DateSecondSeparator As String = "/"
    End Class

    Public Class DateTimeFieldFormat
        Public Property DateTimeOrder As CrDateTimeOrderEnum
    End Class

    Public Class FieldFormat
        Public Property NumericFormat As New NumericFieldFormat()
        Public Property DateFormat As New DateFieldFormat()
        Public Property DateTimeFormat As New DateTimeFieldFormat()
    End Class

    Public Class ObjectFormat
        Public Property ConditionFormulas As New ConditionFormulas()
        Public Property EnableSuppress As Boolean
    End Class

    Public Class SectionFormat
        Inherits ObjectFormat
    End Class

    Public Class ReportObject
        Public Property Name As String = ""
        Public Property Kind As CrReportObjectKindEnum
        Public Property Format As New ObjectFormat()
    End Class

    Public Class FieldObject
        Inherits ReportObject
        Public Property DataSourceName As String = ""
        Public Property FieldValueType As DataDefModel.CrFieldValueTypeEnum
        Public Property FieldFormat As New FieldFormat()

        Public Sub New()
            Kind = CrReportObjectKindEnum.crReportObjectKindField
        End Sub
    End Class

    Public Class ParagraphElement
        Public Property Kind As CrParagraphElementKindEnum
        Public Property FieldFormat As New FieldFormat()
    End Class

    Public Class ParagraphFieldElement
        Inherits ParagraphElement
        Public Property DataSource As String = ""

        Public Sub New()
            Kind = CrParagraphElementKindEnum.crParagraphElementKindField
        End Sub
    End Class

    Public Class ParagraphElements
        Inherits List(Of ParagraphElement)
    End Class

    Public Class Paragraph
        Public Property ParagraphElements As New ParagraphElements()
    End Class

    Public Class Paragraphs
        Inherits List(Of Paragraph)
    End Class

    Public Class TextObject
        Inherits ReportObject
        Public Property Paragraphs As New Paragraphs()

        Public Sub New()
            Kind = CrReportObjectKindEnum.crReportObjectKindText
        End Sub
    End Class

    Public Class SubreportObject
        Inherits ReportObject
        Public Property SubreportName As String = ""

        Public Sub New()
            Kind = CrReportObjectKindEnum.crReportObjectKindSubreport
        End Sub
    End Class

    Public Class ReportObjects
        Inherits List(Of ReportObject)
    End Class

    Public Class Section
        Public Property Name As String = ""
        Public Property Format As New SectionFormat()
        Public Property ReportObjects As New ReportObjects()
    End Class

    Public Class Sections
        Inherits List(Of Section)
    End Class

    Public Class Area
        Public Property Name As String = ""
        Public Property Sections As New Sections()
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Areas As New List(Of Area)
        Public ReadOnly Property PageHeaderArea As New Area With {.Name = "PageHeader"}

        Default Public ReadOnly Property Item(ByVal index As Integer) As Area
            Get
                Return Areas(index)
            End Get
        End Property
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.Controllers

    Public Enum CrReportSectionPropertyEnum
        crReportSectionPropertyName
        crReportSectionPropertyFormat
    End Enum

    Public Interface ISCRDatabaseController
        ReadOnly Property Database As DataDefModel.Database
        Sub AddTable(ByVal table As DataDefModel.Table, ByVal relatedTableLinks As Object)
        Function GetConnectionInfos(ByVal table As DataDefModel.Table) As ConnectionInfos
        Sub ReplaceConnection(ByVal oldConnection As Object, ByVal newConnection As Object, ByVal parameterFields As Object, ByVal options As Integer)
    End Interface

    Public Class DatabaseController
        Implements ISCRDatabaseController

        Public ReadOnly Property Database As New DataDefModel.Database() Implements ISCRDatabaseController.Database

        Public Sub AddTable(ByVal table As DataDefModel.Table, ByVal relatedTableLinks As Object) Implements ISCRDatabaseController.AddTable
            If Database.Tables.FindByAlias(table.Alias) >= 0 Then Throw New ArgumentException("The table alias '" & table.Alias & "' is already in the report.")
            Database.Tables.Add(table)
        End Sub

        Public Function GetConnectionInfos(ByVal table As DataDefModel.Table) As ConnectionInfos Implements ISCRDatabaseController.GetConnectionInfos
            Dim res As New ConnectionInfos()
            For Each t As DataDefModel.Table In Database.Tables
                If Not res.Contains(t.ConnectionInfo) Then res.Add(t.ConnectionInfo)
            Next
            Return res
        End Function

        ''' <summary>Points every table that used the old connection at the new one.</summary>
        Public Sub ReplaceConnection(ByVal oldConnection As Object, ByVal newConnection As Object, ByVal parameterFields As Object, ByVal options As Integer) Implements ISCRDatabaseController.ReplaceConnection
            For Each t As DataDefModel.Table In Database.Tables
                If t.ConnectionInfo Is oldConnection Then t.ConnectionInfo = DirectCast(newConnection, DataDefModel.ConnectionInfo)
            Next
        End Sub

        Public Sub SetTableLocation(ByVal currentTable As DataDefModel.Table, ByVal newTable As DataDefModel.Table)
            Dim i As Integer = Database.Tables.IndexOf(currentTable)
            If i < 0 Then i = Database.Tables.FindByAlias(currentTable.Alias)
            If i < 0 Then Throw New ArgumentException("The table '" & currentTable.Alias & "' is not in the report.")
            Database.Tables(i) = newTable
        End Sub

        Public Sub AddTableLink(ByVal link As TableLink)
            Database.TableLinks.Add(link)
        End Sub
    End Class

    Public Class FormulaFieldController
        Private ReadOnly mDef As DataDefModel.DataDefinition

        Friend Sub New(ByVal def As DataDefModel.DataDefinition)
            mDef = def
        End Sub

        Public Function AddByName(ByVal name As String, ByVal text As String, ByVal syntax As CrFormulaSyntaxEnum, Optional ByVal type As CrFieldValueTypeEnum = CrFieldValueTypeEnum.crFieldValueTypeStringField) As Integer
            Dim i As Integer = mDef.FormulaFields.Find(name, CrFieldDisplayNameTypeEnum.crFieldDisplayNameName)
            If i >= 0 Then Throw New ArgumentException("The formula '" & name & "' already exists.")
            mDef.FormulaFields.Add(New FormulaField With {.Name = name, .Text = text, .Syntax = syntax, .Type = type})
            Return mDef.FormulaFields.Count - 1
        End Function
    End Class

    Public Class ParameterFieldController
        Private ReadOnly mDef As DataDefModel.DataDefinition

        Friend Sub New(ByVal def As DataDefModel.DataDefinition)
            mDef = def
        End Sub

        Public Sub Add(ByVal field As DataDefModel.ParameterField)
            If mDef.ParameterFields.Find(field.Name, CrFieldDisplayNameTypeEnum.crFieldDisplayNameName) >= 0 Then
                Throw New ArgumentException("The parameter '" & field.Name & "' already exists.")
            End If
            mDef.ParameterFields.Add(field)
        End Sub

        Public Sub SetCurrentValues(ByVal subreportName As String, ByVal parameterName As String, ByVal values As Values)
            Dim i As Integer = mDef.ParameterFields.Find(parameterName, CrFieldDisplayNameTypeEnum.crFieldDisplayNameName)
            If i < 0 Then Throw New ArgumentException("The parameter '" & parameterName & "' is not in the report.")
            DirectCast(mDef.ParameterFields(i), DataDefModel.ParameterField).CurrentValues = values
        End Sub
    End Class

    Public Class ResultFieldController
        Private ReadOnly mDef As DataDefModel.DataDefinition

        Friend Sub New(ByVal def As DataDefModel.DataDefinition)
            mDef = def
        End Sub

        Public Sub Add(ByVal index As Integer, ByVal field As Field)
            If index < 0 OrElse index > mDef.ResultFields.Count Then index = mDef.ResultFields.Count
            mDef.ResultFields.Insert(index, field)
        End Sub
    End Class

    Public Class DataDefController
        Public ReadOnly Property DataDefinition As New DataDefModel.DataDefinition()
        Public ReadOnly Property Database As DataDefModel.Database
        Public ReadOnly Property FormulaFieldController As FormulaFieldController
        Public ReadOnly Property ParameterFieldController As ParameterFieldController
        Public ReadOnly Property ResultFieldController As ResultFieldController

        Friend Sub New(ByVal database As DataDefModel.Database)
            Me.Database = database
            FormulaFieldController = New FormulaFieldController(DataDefinition)
            ParameterFieldController = New ParameterFieldController(DataDefinition)
            ResultFieldController = New ResultFieldController(DataDefinition)
        End Sub
    End Class

    Public Class ReportObjectController
        Private ReadOnly mDef As ReportDefModel.ReportDefinition

        Friend Sub New(ByVal def As ReportDefModel.ReportDefinition)
            mDef = def
        End Sub

        Public Function GetAllReportObjects() As ReportObjects
            Dim all As New ReportObjects()
            For Each s As Section In mDef.PageHeaderArea.Sections
                all.AddRange(s.ReportObjects)
            Next
            For Each a As Area In mDef.Areas
                For Each s As Section In a.Sections
                    all.AddRange(s.ReportObjects)
                Next
            Next
            Return all
        End Function

        ''' <summary>Puts the changed object in the place of the old one.</summary>
        Public Sub Modify(ByVal oldObject As ReportObject, ByVal newObject As ReportObject)
            For Each a As Area In mDef.Areas.Concat({mDef.PageHeaderArea})
                For Each s As Section In a.Sections
                    Dim i As Integer = s.ReportObjects.IndexOf(oldObject)
                    If i >= 0 Then
                        s.ReportObjects(i) = newObject
                        Return
                    End If
                Next
            Next
            Throw New ArgumentException("The report object '" & oldObject.Name & "' is not in the report.")
        End Sub
    End Class

    Public Class ReportSectionController
        Public Sub SetProperty(ByVal section As Section, ByVal propertyKind As CrReportSectionPropertyEnum, ByVal value As Object)
            Select Case propertyKind
                Case CrReportSectionPropertyEnum.crReportSectionPropertyFormat : section.Format = DirectCast(value, SectionFormat)
                Case CrReportSectionPropertyEnum.crReportSectionPropertyName : section.Name = CStr(value)
            End Select
        End Sub
    End Class

    Public Class ReportDefController
        Public ReadOnly Property ReportDefinition As New ReportDefModel.ReportDefinition()
        Public ReadOnly Property ReportObjectController As ReportObjectController
        Public ReadOnly Property ReportSectionController As New ReportSectionController()

        Public Sub New()
            ReportObjectController = New ReportObjectController(ReportDefinition)
        End Sub
    End Class

    ''' <summary>A subreport, with the same controllers as a report.</summary>
    Public Class SubreportClientDocument
        Public Property Name As String = ""
        Public ReadOnly Property DatabaseController As New DatabaseController()
        Public ReadOnly Property DataDefController As DataDefController
        Public ReadOnly Property ReportDefController As New ReportDefController()

        Public Sub New()
            DataDefController = New DataDefController(DatabaseController.Database)
        End Sub
    End Class

    Public Class SubreportController
        Private ReadOnly mSubreports As New Dictionary(Of String, SubreportClientDocument)(StringComparer.OrdinalIgnoreCase)

        Public Function GetSubreport(ByVal name As String) As SubreportClientDocument
            If Not mSubreports.ContainsKey(name) Then mSubreports(name) = New SubreportClientDocument With {.Name = name}
            Return mSubreports(name)
        End Function
    End Class

    ''' <summary>Reads the rows of the report's data: none is given to this stand-in beyond what the
    ''' code adds, so a cursor has the rows of no table.</summary>
    Public Class Record
        Inherits List(Of Object)
    End Class

    Public Class RowsetCursor
        Private ReadOnly mRows As New List(Of Record)
        Private mPosition As Integer = -1

        Public Sub MoveLast()
            mPosition = mRows.Count - 1
        End Sub

        Public ReadOnly Property CurrentRecord As Record
            Get
                If mPosition < 0 OrElse mPosition >= mRows.Count Then Throw New InvalidOperationException("The cursor is not on a record: the report has no rows.")
                Return mRows(mPosition)
            End Get
        End Property
    End Class

    Public Class RowsetController
        ''' <summary>
        ''' The group path, metadata and batch size are all ignored here, and the cursor never gets
        ''' a record. This differs from the real rowset controller, whose cursor reads the rows of
        ''' the report's data. Here MoveLast leaves the position at -1, so CurrentRecord always
        ''' throws.
        ''' </summary>
        Public Function CreateCursor(ByVal groupPath As ISCRGroupPath, ByVal metaData As Object, ByVal batchSize As Integer) As RowsetCursor
            Return New RowsetCursor()
        End Function
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.ClientDoc

    ''' <summary>The client document of one report.</summary>
    Public Class ISCDReportClientDocument
        Inherits SubreportClientDocument

        Private ReadOnly mReport As CrystalReports.Engine.ReportDocument
        Public ReadOnly Property SubreportController As New SubreportController()
        Public ReadOnly Property RowsetController As New RowsetController()
        Private ReadOnly mExportOptions As New Dictionary(Of CrReportExportFormatEnum, Object)

        Public Property ExportOptions(ByVal format As CrReportExportFormatEnum) As Object
            Get
                Dim o As Object = Nothing
                mExportOptions.TryGetValue(format, o)
                Return o
            End Get
            Set(value As Object)
                mExportOptions(format) = value
            End Set
        End Property

        ''' <summary>
        ''' This body is empty: unlike the real client document, whose Close closes the report it
        ''' has open, this stub closes and releases nothing.
        ''' </summary>
        Public Sub Close()
        End Sub

        Friend Sub New(ByVal report As CrystalReports.Engine.ReportDocument)
            mReport = report
            Name = report.Name
        End Sub

        ''' <summary>Adds to the export the formulas and tables the code gave through this model
        ''' (its parameters are listed through ReportDocument.ParameterFields).</summary>
        Friend Sub AddRows(ByVal r As List(Of String()))
            For Each f As Field In DataDefController.DataDefinition.FormulaFields
                r.Add({"Formula", f.Name, TryCast(f, FormulaField)?.Text})
            Next
            For Each t As DataDefModel.Table In DatabaseController.Database.Tables
                Dim cmd As CommandTable = TryCast(t, CommandTable)
                r.Add({"Table", t.Alias, If(cmd IsNot Nothing, cmd.CommandText, t.Name)})
            Next
        End Sub
    End Class

End Namespace
