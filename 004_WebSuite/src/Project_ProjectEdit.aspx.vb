' Holds the control fields and per-request state of a project edit page derived from BasePage. The
' link buttons print several project reports, close the page, step to the previous or next record
' and show tasks, while the labels and panels hold the displayed details. ASP.NET builds a new
' instance of the class for each request, so none of the fields below keep their values across
' postbacks on their own.
Imports System.Web
Imports System.Web.HttpRequest
Imports System.Data.DataTable
Imports BQTimeLock2015Netx64.BQTL.Entities
Imports BQTimeLock2015Netx64.BQTL.Processor
Imports BQTimeLock2015Netx64.BQTL.Processor.Services
Imports System.Web.Hosting
Imports lYFClass

Partial Public Class Project_ProjectEdit
    Inherits BasePage

    ''' <summary>
    ''' WithEvents lets methods with a Handles clause receive these controls' events. ASP.NET binds
    ''' each field to the markup control whose ID matches the field's name when it builds the page.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrevious As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectDetailList As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectAcctTranDetails As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectTEAcct As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectExpenseByExp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectGrps As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectMgrBillngAnalys As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectTE As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectTimeRecords As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintProjectDueDate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewTasks As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblStreet2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEstimate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label18 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFixedFee As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPercent As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label20 As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' An Integer field, so it starts at 0 on every request until code assigns it.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' A new, empty DataTable on each request; fp_PopulateProjectDataTable fills it.
    ''' </summary>
    Dim f_dtProject As New DataTable
    ''' <summary>
    ''' Starts as Nothing, so it must be created before any member is called on it, or a
    ''' NullReferenceException follows.
    ''' </summary>
    Dim dAdapterDest As OleDbDataAdapter

    ''' <summary>
    ''' Starts as Nothing rather than an empty string. VB's = comparison treats the two alike, but
    ''' calling a method on it before assignment throws.
    ''' </summary>
    Dim fs_HierarchyData As String
    ''' <summary>
    ''' ArrayList stores Object, so items must be cast when read, and a wrong cast fails only at run
    ''' time.
    ''' </summary>
    Dim FSChildNodes As New ArrayList
    ''' <summary>
    ''' Starts as Nothing on each request, so it must be set before it is used to build or run a
    ''' query.
    ''' </summary>
    Private lsSQL As String

    ''' <summary>
    ''' Starts False on every request, so update mode must be set again on each postback that needs
    ''' it.
    ''' </summary>
    Private fs_isUpdate As Boolean

End Class
