Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data

Imports System.Math
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web
Imports System
Imports System.Web.UI
Imports Microsoft.Exchange.WebServices.Data

Imports System.Web.Script.Serialization

Imports System.Net.Mail

Imports BQTimeLock2015Netx64.BQTimeLock


Partial Public Class ManualInvoice
    Inherits BasePage

#Region "Variables"
    ''' <summary>
    ''' This stays Nothing until it is assigned, so any use must come after assignment.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables
    Dim f_dtManInv As DataTable = Nothing

    Private Const MAXROWS As Integer = 200 'Variable used to cap the number of Records loaded to the data grid.
    'The Manual Invoice was taking too long to load. Cap the records to display to 200.
    Shared f_dtLastRefreshed As DateTime
    ''' <summary>
    ''' Guid fields that are never assigned read as Guid.Empty.
    ''' </summary>
    Dim fg_TermID, fg_CurID As Guid    'Added for multiple bind wrp
    Dim fg_CurrTransID As Guid   'Added to use it in the focus
    ''' <summary>
    ''' This counter is an instance field, unlike the time-entry and expense counters kept in the view
    ''' state, so it starts at zero on every request and keeps no value between postbacks.
    ''' </summary>
    Dim fi_CurrBSProcessed As Integer
    ''' <summary>
    ''' The client and contact of the picked project or loaded invoice are kept in the page's view
    ''' state, so each user's invoice is saved with its own client.
    ''' </summary>
    Private Property fs_CurrClientID As String
        Get
            Return CStr(ViewState("fs_CurrClientID"))
        End Get
        Set(ByVal value As String)
            ViewState("fs_CurrClientID") = value
        End Set
    End Property
    Private Property fs_CurrCliConID As String
        Get
            Return CStr(ViewState("fs_CurrCliConID"))
        End Get
        Set(ByVal value As String)
            ViewState("fs_CurrCliConID") = value
        End Set
    End Property

    ''' <summary>
    ''' These flags are Shared, so a value set while one invoice loads stays set for the next
    ''' request by anyone until code clears it.
    ''' </summary>
    Shared fb_IsInvByEstimate As Boolean    'Flag to check if Invoice is being loaded by Estimate
    Shared fb_IsInvByBudget As Boolean
    ''' <summary>
    ''' Retainage available is held as Double while the other amounts on this page are Decimal.
    ''' </summary>
    Shared li_RetAvail As Double    'variable to retrieve the retainage available while loading the invoice by estimate'
    Shared fs_GotFocusText As String
    Private Property fs_GotFocusAmt As String
        Get
            Return CStr(ViewState("fs_GotFocusAmt"))
        End Get
        Set(ByVal value As String)
            ViewState("fs_GotFocusAmt") = value
        End Set
    End Property
    Dim fb_flag As Boolean
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' A new adapter and dataset are created for each page instance, so nothing loaded here carries
    ''' over to the next postback.
    ''' </summary>
    Dim f_dsProject As New DataSet
    Dim f_daProject As New OleDbDataAdapter

#End Region 'Automatically updated

#Region " Declarations "

    ''' <summary>
    ''' Each of these starts with no columns or rows and is rebuilt on every request, so its schema
    ''' comes only from the query that fills it.
    ''' </summary>
    Dim dtBudget As DataTable = New DataTable
    Dim dtProject As DataTable = New DataTable
    'declare dtEstimate as datatable
    Dim dtEstimate As DataTable = New DataTable
    Dim dtInvoice As DataTable = New DataTable
    Dim dtitems As DataTable = New DataTable
    Dim dtBS As DataTable = New DataTable
    Dim MET, MST As Decimal
    Dim fb_ExcludeServiceLineTaxes, fb_ExcludeExpenseLineTaxes, fb_Expensepartofcontract As Boolean
    Dim fb_isfixedfee, fb_IsoldInv As Boolean
    ''' <summary>
    ''' Fixed-fee values are instance fields and read as zero on each request until they are filled.
    ''' </summary>
    Dim fd_fixedfeepercent, fd_fixedfeeTillDate, fd_Maxfixedfee, fd_fixedfeeamount As Decimal
    ''' <summary>
    ''' A new page instance is built on each request, so this is Guid.Empty on every postback until
    ''' code sets it again.
    ''' </summary>
    Dim ManInv_SessionGUID As Guid
    ''' <summary>
    ''' This starts as False on each request.
    ''' </summary>
    Dim mblnEnableDisableControls As Boolean = False
    Dim fs_IncomeAccountID, fs_ExpenseAccountID, fs_ClassID As String
    ''' <summary>
    ''' Retainage limits, percent and amount are held as text, so they must be parsed before any
    ''' arithmetic and may hold input that is not a number.
    ''' </summary>
    Dim fs_MaxRetainageAmt, fs_retainageTillDate, fs_RetainagePercent, fs_RetainageAmt As String
    Dim l_daTransaction As New OleDbDataAdapter
    Dim l_dsTransaction As New DataSet
#End Region

    ''' <summary>
    ''' A public parameterless constructor is what Web Forms uses to create the page for each
    ''' request.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Page Layout"

    ''' <summary>
    ''' Each control field must match the ID of a control in the page markup, because Web Forms
    ''' binds these fields by ID, and WithEvents lets handlers attach through Handles clauses.
    ''' </summary>
    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjJournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefreshTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkPreview As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPP As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkMemorize As System.Web.UI.WebControls.LinkButton


    Protected WithEvents lnkViewjournal As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox

    Protected WithEvents lnkTD As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExpDetails As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblProjectID As System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectID As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListProjectID As System.Web.UI.WebControls.Image
    Protected WithEvents lblInvoiceDate As System.Web.UI.WebControls.Label
    Protected WithEvents txtInvDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblInvoiceNo As System.Web.UI.WebControls.Label
    Protected WithEvents txtInv As System.Web.UI.WebControls.TextBox

    Protected WithEvents pnlMainLoad As System.Web.UI.WebControls.Panel


#End Region 'Automatically updated

End Class
