' Stand-in for the Crystal Reports web viewer (CrystalDecisions.Web.CrystalReportViewer): a plain web
' control that renders its report document as the HTML table that the report's export lists (see
' ReportExport.vb), with the properties and events that the program uses.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Web

    Public Class ViewerEventArgs
        Inherits EventArgs
    End Class

    Public Class NavigateEventArgs
        Inherits ViewerEventArgs
    End Class

    Public Delegate Sub NavigateEventHandler(ByVal source As Object, ByVal e As NavigateEventArgs)
    Public Delegate Sub RefreshEventHandler(ByVal source As Object, ByVal e As ViewerEventArgs)

    Public Class CrystalReportViewer
        Inherits WebControl

        Public Property ReportSource As Object
        Public Property RenderingDPI As Integer = 96
        Public Property HasToggleParameterPanelButton As Boolean = True
        Public Property ReuseParameterValuesOnRefresh As Boolean
        Public Property ParameterFieldInfo As New CrystalDecisions.Shared.ParameterFields()

        Public Event Navigate As NavigateEventHandler
        Public Event ReportRefresh As RefreshEventHandler

        ''' <summary>Raises ReportRefresh; the report is shown again from what it holds.</summary>
        Public Sub RefreshReport()
            RaiseEvent ReportRefresh(Me, New ViewerEventArgs())
        End Sub

        ''' <summary>The report source is not kept across postbacks (the page sets it on its first load):
        ''' a postback that finds none asks the page for it again through DataBinding, as the viewer does.</summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            If ReportSource Is Nothing AndAlso Page IsNot Nothing AndAlso Page.IsPostBack Then OnDataBinding(EventArgs.Empty)
            MyBase.OnPreRender(e)
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim doc As ReportDocument = TryCast(ReportSource, ReportDocument)
            If doc Is Nothing Then Return
            writer.Write(ReportExport.Html(doc.Name, ReportExport.Rows(doc)))
        End Sub
    End Class

End Namespace
