' Stand-in for the Crystal Reports runtime (CrystalDecisions.Shared): the export options, logon and
' parameter types that the program calls. The report engine that uses them is in Engine.vb.
Namespace CrystalDecisions.Shared

    Public Enum ExportFormatType
        NoFormat
        CrystalReport
        RichText
        WordForWindows
        Excel
        PortableDocFormat
        HTML32
        HTML40
        ExcelRecord
        Text
        CharacterSeparatedValues
        TabSeperatedText
        EditableRTF
        Xml
        RPTR
        ExcelWorkbook
    End Enum

    Public Enum ExportDestinationType
        NoDestination
        DiskFile
        ExchangeFolder
        MicrosoftMail
    End Enum

    Public Enum CrExportPageAreaKindEnum
        crExportPageAreaKindOnlyOnce
        crExportPageAreaKindForEachPage
        crExportPageAreaKindDoNotExport
    End Enum

    Public Enum LinkJoinType
        Equal = 4
        LeftOuter = 5
        RightOuter = 6
        Outer = 7
        GreaterThan = 8
        LessThan = 9
        GreaterOrEqual = 10
        LessOrEqual = 11
        NotEqual = 12
        Advanced = 13
    End Enum

    Public Enum SortDirection
        DescendingOrder
        AscendingOrder
        BottomNOrder
        TopNOrder
        OriginalOrder
        SpecifiedOrder
    End Enum

    Public Enum LineStyle
        NoLine
        SingleLine
        DoubleLine
        DashLine
        DotLine
    End Enum

    Public Class ExportDestinationOptions
    End Class

    Public Class DiskFileDestinationOptions
        Inherits ExportDestinationOptions
        Public Property DiskFileName As String = ""
    End Class

    Public Class MicrosoftMailDestinationOptions
        Inherits ExportDestinationOptions
        Public Property MailToList As String = ""
        Public Property MailCCList As String = ""
        Public Property MailSubject As String = ""
        Public Property MailMessage As String = ""
    End Class

    Public Class ExportFormatOptions
    End Class

    ''' <summary>
    ''' Empty in this stub, while the library's class carries a page range (first page, last page
    ''' and whether to use it), so such settings can't be given here.
    ''' </summary>
    Public Class PdfRtfWordFormatOptions
        Inherits ExportFormatOptions
    End Class

    Public Class PdfFormatOptions
        Inherits PdfRtfWordFormatOptions
    End Class

    Public Class ExcelFormatOptions
        Inherits ExportFormatOptions
    End Class

    Public Class XmlExportFormatOptions
        Inherits ExportFormatOptions
    End Class

    Public Class EditableRTFExportFormatOptions
        Inherits ExportFormatOptions
    End Class

    Public Class CharacterSeparatedValuesFormatOptions
        Inherits ExportFormatOptions
    End Class

    ''' <summary>Where and in which format a report is exported.</summary>
    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportDestinationOptions As ExportDestinationOptions

        Public Property DestinationOptions As ExportDestinationOptions
            Get
                Return ExportDestinationOptions
            End Get
            Set(value As ExportDestinationOptions)
                ExportDestinationOptions = value
            End Set
        End Property

        Public Shared Function CreateDiskFileDestinationOptions() As DiskFileDestinationOptions
            Return New DiskFileDestinationOptions()
        End Function

        Public Shared Function CreatePdfRtfWordFormatOptions() As PdfRtfWordFormatOptions
            Return New PdfRtfWordFormatOptions()
        End Function

        Public Shared Function CreatePdfFormatOptions() As PdfFormatOptions
            Return New PdfFormatOptions()
        End Function

        Public Shared Function CreateExcelFormatOptions() As ExcelFormatOptions
            Return New ExcelFormatOptions()
        End Function

        Public Shared Function CreateXmlExportFormatOptions() As XmlExportFormatOptions
            Return New XmlExportFormatOptions()
        End Function

        Public Shared Function CreateEditableRTFExportFormatOptions() As EditableRTFExportFormatOptions
            Return New EditableRTFExportFormatOptions()
        End Function

        Public Shared Function CreateCharacterSeparatedValuesFormatOptions() As CharacterSeparatedValuesFormatOptions
            Return New CharacterSeparatedValuesFormatOptions()
        End Function
    End Class

    ''' <summary>The database a report's table reads from.</summary>
    Public Class ConnectionInfo
        ''' <summary>
        ''' Only the server name and password are kept here; the library's class also has the
        ''' database name, user ID and integrated security settings.
        ''' </summary>
        Public Property ServerName As String = ""
        Public Property Password As String = ""
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo()
    End Class

    Public Class TableLogOnInfos
        Inherits List(Of TableLogOnInfo)
    End Class

    ''' <summary>A report parameter and the values given to it.</summary>
    Public Class ParameterField
        Public Property Name As String = ""
        ''' <summary>
        ''' A plain list of objects here; in the library, CurrentValues is a ParameterValues
        ''' collection of discrete or range value objects.
        ''' </summary>
        Public Property CurrentValues As New List(Of Object)
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)
    End Class

End Namespace
