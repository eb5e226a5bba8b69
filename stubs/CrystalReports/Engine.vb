' Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine): a report document
' that takes what the program gives it (the report file, selection formulas, formula texts,
' parameters, logon information, export options) and exports a plain document listing them (see
' ReportExport.vb). The report file's own layout is not read: a loaded report has one table for
' its data source and the tables, formulas, parameters and objects that the code gives it, no more.
Imports System.IO
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class CrystalReportsException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LoadSaveReportException
        Inherits CrystalReportsException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Enum ReportObjectKind
        FieldObject
        TextObject
        LineObject
        BoxObject
        SubreportObject
        PictureObject
        ChartObject
        CrossTabObject
        BlobFieldObject
        MapObject
        OlapGridObject
        FieldHeadingObject
    End Enum

    Public Enum AreaSectionKind
        ReportHeader = 1
        PageHeader = 2
        GroupHeader = 3
        Detail = 4
        GroupFooter = 5
        PageFooter = 7
        ReportFooter = 8
    End Enum

    ''' <summary>A list that finds its items by position or by name.</summary>
    Public Class NamedList(Of T)
        Inherits List(Of T)

        Private ReadOnly mNameOf As Func(Of T, String)

        Friend Sub New(ByVal nameOfItem As Func(Of T, String))
            mNameOf = nameOfItem
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                For Each x As T In Me
                    If String.Equals(mNameOf(x), name, StringComparison.OrdinalIgnoreCase) Then Return x
                Next
                Throw New ArgumentException("Invalid index: " & name)
            End Get
        End Property
    End Class

    Public Class FieldDefinition
        Public Property Name As String = ""
        Public Property FormulaName As String = ""
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
        Public Property TableName As String = ""
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
        Public Property Text As String = ""
    End Class

    Public Class DatabaseFieldDefinitions
        Inherits NamedList(Of DatabaseFieldDefinition)

        Public Sub New()
            MyBase.New(Function(f) f.Name)
        End Sub
    End Class

    Public Class FormulaFieldDefinitions
        Inherits NamedList(Of FormulaFieldDefinition)

        Public Sub New()
            MyBase.New(Function(f) f.Name)
        End Sub
    End Class

    Public Class SortField
        Public Property Field As FieldDefinition
        Public Property SortDirection As SortDirection = SortDirection.AscendingOrder
    End Class

    ''' <summary>A table of the report, with the logon that says which database it reads.</summary>
    Public Class Table
        Public Property Name As String = ""
        Public Property LogOnInfo As New TableLogOnInfo()
        Public ReadOnly Property Fields As New DatabaseFieldDefinitions()

        Public Sub ApplyLogOnInfo(ByVal logonInfo As TableLogOnInfo)
            Me.LogOnInfo = logonInfo
        End Sub
    End Class

    Public Class Tables
        Inherits NamedList(Of Table)

        Public Sub New()
            MyBase.New(Function(t) t.Name)
        End Sub
    End Class

    Public Class TableLink
        Public Property SourceTable As Table
        Public Property DestinationTable As Table
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables()
        Public ReadOnly Property TableLinks As New List(Of TableLink)
    End Class

    Public Class DataDefinition
        Public Property RecordSelectionFormula As String = ""
        Public Property GroupSelectionFormula As String = ""
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions()
        Public ReadOnly Property SortFields As New List(Of SortField)
    End Class

    ' The report object classes stand in a module: where a file imports this namespace and the
    ' application server's ReportDefModel, the names (ReportObject, FieldObject, TextObject, ...)
    ' find ReportDefModel's classes, as the code that uses them there expects.
    Public Module ReportObjectTypes

        Public Class ReportObject
            Public Property Name As String = ""
            Public Property ObjectFormat As New ObjectFormat()
            Public Property Top As Integer
            Public Property Width As Integer
            Public Property Height As Integer
            Public Overridable ReadOnly Property Kind As ReportObjectKind
                Get
                    Return ReportObjectKind.FieldObject
                End Get
            End Property
        End Class

        Public Class FieldObject
            Inherits ReportObject
            Public Property DataSource As FieldDefinition
            Public Property Color As Drawing.Color
            Public Property Border As New Border()
        End Class

        Public Class Border
            Public Property BottomLineStyle As LineStyle
            Public Property TopLineStyle As LineStyle
            Public Property LeftLineStyle As LineStyle
            Public Property RightLineStyle As LineStyle
            Public Property HasDropShadow As Boolean
        End Class

        Public Class ObjectFormat
            Public Property EnableSuppress As Boolean
        End Class

        Public Class TextObject
            Inherits ReportObject
            Public Property Text As String = ""

            Public Overrides ReadOnly Property Kind As ReportObjectKind
                Get
                    Return ReportObjectKind.TextObject
                End Get
            End Property
        End Class

        Public Class SubreportObject
            Inherits ReportObject
            Public Property SubreportName As String = ""
            Friend Parent As ReportDocument

            Public Overrides ReadOnly Property Kind As ReportObjectKind
                Get
                    Return ReportObjectKind.SubreportObject
                End Get
            End Property

            ''' <summary>
            ''' This stub returns a new, empty document that carries only the parent's file name and
            ''' the given name, and it does not add it to the parent's Subreports; the library opens
            ''' the named subreport from the report file, with that subreport's own layout.
            ''' </summary>
            Public Function OpenSubreport(ByVal subreportName As String) As ReportDocument
                Dim subreport As New ReportDocument()
                subreport.mFileName = If(Parent Is Nothing, "", Parent.FileName)
                subreport.mName = subreportName
                Return subreport
            End Function
        End Class

        Public Class ReportObjects
            Inherits NamedList(Of ReportObject)

            Public Sub New()
                MyBase.New(Function(o) o.Name)
            End Sub
        End Class
    End Module

    Public Class Subreports
        Inherits NamedList(Of ReportDocument)

        Public Sub New()
            MyBase.New(Function(r) r.Name)
        End Sub
    End Class

    Public Class Section
        Public Property Name As String = ""
        Public Property Height As Integer
        Public ReadOnly Property ReportObjects As New ReportObjects()
    End Class

    Public Class Sections
        Inherits NamedList(Of Section)

        Public Sub New()
            MyBase.New(Function(s) s.Name)
        End Sub
    End Class

    Public Class Area
        Public Property Name As String = ""
        Public Property Kind As AreaSectionKind
        Public ReadOnly Property Sections As New Sections()
    End Class

    Public Class Areas
        Inherits NamedList(Of Area)

        Public Sub New()
            MyBase.New(Function(a) a.Name)
        End Sub
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Areas As New Areas()

        Public ReadOnly Property Sections As Sections
            Get
                Dim all As New Sections()
                For Each a As Area In Areas
                    all.AddRange(a.Sections)
                Next
                Return all
            End Get
        End Property

        Public ReadOnly Property ReportObjects As ReportObjects
            Get
                Dim all As New ReportObjects()
                For Each s As Section In Sections
                    all.AddRange(s.ReportObjects)
                Next
                Return all
            End Get
        End Property

        Public ReadOnly Property PageHeaderArea As Area
            Get
                ' When no page header area has been added, each read returns a new, empty area
                ' that belongs to no report, so any section or object added to it is lost. In the
                ' library, a loaded report's page header area comes from its layout.
                For Each a As Area In Areas
                    If a.Kind = AreaSectionKind.PageHeader Then Return a
                Next
                Return New Area With {.Kind = AreaSectionKind.PageHeader}
            End Get
        End Property
    End Class

    ''' <summary>A report: the file it was loaded from and what the code gives it.</summary>
    Public Class ReportDocument
        Implements IDisposable

        Friend mFileName As String = ""
        Friend mName As String = ""
        Private mClientDocument As ReportAppServer.ClientDoc.ISCDReportClientDocument

        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property DataDefinition As New DataDefinition()
        Public ReadOnly Property ReportDefinition As New ReportDefinition()
        Public Property ExportOptions As New ExportOptions()
        Public ReadOnly Property Subreports As New Subreports()

        ''' <summary>The report itself once a file is loaded, else Nothing.</summary>
        Public ReadOnly Property ReportSource As Object
            Get
                Return If(mFileName = "", Nothing, Me)
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return mFileName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                If mName <> "" Then Return mName
                Return Path.GetFileNameWithoutExtension(mFileName.Replace("\"c, "/"c))
            End Get
        End Property

        Public Property RecordSelectionFormula As String
            Get
                Return DataDefinition.RecordSelectionFormula
            End Get
            Set(value As String)
                DataDefinition.RecordSelectionFormula = value
            End Set
        End Property

        ''' <summary>The parameters given through the client document, with their values.</summary>
        Public ReadOnly Property ParameterFields As ParameterFields
            Get
                Dim res As New ParameterFields()
                For Each f As ReportAppServer.DataDefModel.Field In ReportClientDocument.DataDefController.DataDefinition.ParameterFields
                    Dim p As New ParameterField With {.Name = f.Name}
                    Dim rp As ReportAppServer.DataDefModel.ParameterField = TryCast(f, ReportAppServer.DataDefModel.ParameterField)
                    If rp IsNot Nothing Then
                        For Each v As Object In rp.CurrentValues
                            Dim d As ReportAppServer.DataDefModel.ParameterFieldDiscreteValue = TryCast(v, ReportAppServer.DataDefModel.ParameterFieldDiscreteValue)
                            p.CurrentValues.Add(If(d IsNot Nothing, d.Value, v))
                        Next
                    End If
                    res.Add(p)
                Next
                Return res
            End Get
        End Property

        ''' <summary>The same report seen through the report application server's object model.</summary>
        Public ReadOnly Property ReportClientDocument As ReportAppServer.ClientDoc.ISCDReportClientDocument
            Get
                If mClientDocument Is Nothing Then mClientDocument = New ReportAppServer.ClientDoc.ISCDReportClientDocument(Me)
                Return mClientDocument
            End Get
        End Property

        Public Sub Load(ByVal filename As String)
            If filename Is Nothing OrElse Not File.Exists(filename) Then
                Throw New LoadSaveReportException("Load report failed.")
            End If
            mFileName = filename
            ' The layout is not read, so the report's tables are not known: it gets one table
            ' standing for its data source, whose logon the code then sets.
            If Database.Tables.Count = 0 Then Database.Tables.Add(New Table With {.Name = "Command"})
        End Sub

        ''' <summary>Checks that each table's logon names a database that exists.</summary>
        Public Sub VerifyDatabase()
            ' Only a server name that ends in .mdb or holds a path separator is checked, and only
            ' for whether that file exists. Any other server name passes without a connection
            ' being tried, whereas the library's VerifyDatabase connects to each table's database.
            For Each t As Table In Database.Tables
                Dim server As String = t.LogOnInfo.ConnectionInfo.ServerName
                If server <> "" AndAlso (server.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) OrElse server.Contains("\") OrElse server.Contains("/")) AndAlso Not File.Exists(server) Then
                    Throw New CrystalReportsException("Failed to open the connection. " & server)
                End If
            Next
        End Sub

        Public Sub Export()
            Export(ExportOptions)
        End Sub

        ''' <summary>Writes the plain document to the disk file the options name.</summary>
        Public Sub Export(ByVal options As ExportOptions)
            If mFileName = "" Then Throw New LoadSaveReportException("Load report failed.")
            Select Case options.ExportDestinationType
                Case ExportDestinationType.DiskFile
                    Dim disk As DiskFileDestinationOptions = TryCast(options.ExportDestinationOptions, DiskFileDestinationOptions)
                    If disk Is Nothing OrElse disk.DiskFileName = "" Then Throw New CrystalReportsException("Missing export destination file name.")
                    File.WriteAllBytes(disk.DiskFileName, ReportExport.Render(Me, options.ExportFormatType))
                Case ExportDestinationType.MicrosoftMail, ExportDestinationType.ExchangeFolder
                    Throw New CrystalReportsException("Error in File " & Name & ": No mail client is available on this server.")
                Case Else
                    Throw New CrystalReportsException("Invalid export destination type.")
            End Select
        End Sub

        ' Nothing is held open: the document keeps what it was given.
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
