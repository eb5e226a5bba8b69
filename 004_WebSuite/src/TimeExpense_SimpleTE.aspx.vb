' Declares the server controls and page-level state for an ASP.NET page that inherits from
' System.Web.UI.Page. The only logic here is a sort-direction flag stored in view state and an
' empty constructor. A new page object is built for each request, so every plain field below
' starts from its initializer each time. Only fb_Toggle keeps its value across postbacks.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports BQTimeLock2015Netx64
Imports BQTimeLock2015Netx64.BQTimeRoutines
Imports BQTimeLock2015Netx64.ResourceManager
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports Jayrock.Json
Imports Jayrock.Json.Conversion


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET binds each WithEvents control field by matching its name to a control ID in the page
    ''' markup. WithEvents lets handlers attach to these controls through Handles clauses.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtMsg As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkCopy As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV3 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV4 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV5 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV6 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV7 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV8 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV9 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV10 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkShowMemo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSTCMoreOptions As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnJournal As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnInvoice As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowTotals As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowControlHours As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents LnkEmpProjFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkWorkFlow As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClearBlankRows As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblCopyPaste As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtddCopyPasteMonth As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkPasteWeekTimeEntries As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancelCopy As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSelection As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstcmbEmp1 As Global.System.Web.UI.WebControls.Image

#Region " Global Variable "


    ''' <summary>
    ''' This is a fresh, empty table on each request, so anything put into it is lost between
    ''' postbacks.
    ''' </summary>
    Dim f_dtNew As New DataTable

    ''' <summary>
    ''' No value is assigned here, so the field stays Nothing until other code sets it.
    ''' </summary>
    Dim obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables
    ''' <summary>
    ''' This flag starts False on each request and is not stored in view state.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

#End Region


    ''' <summary>
    ''' These five strings start empty on every request and hold nothing from earlier postbacks.
    ''' </summary>
    Dim fs_InsertedGUIDArray As String = "", fs_deletedGUIDArray As String = "", fs_notdeletedGUIDArray As String = "", fs_updatedGUIDArray As String = "", fs_notupdatedGUIDArray As String = ""

    Dim fb_EvaluateTEBillableOnly As Boolean = False
    ''' <summary>
    ''' VB array bounds are inclusive, so (6) gives seven slots, indexes 0 to 6. Each slot starts as
    ''' Nothing, not an empty string.
    ''' </summary>
    Dim fb_ColumnTotals(6) As String
    Dim fs_SortField As String = String.Empty

#Region "Global Variable"
    ''' <summary>
    ''' Kept in the page's view state, so each user's page holds its own sort direction.
    ''' </summary>
    Private Property fb_Toggle As Boolean
        Get
            ' On a first request the key is absent, so ViewState returns Nothing and
            ' CBool(Nothing) yields False. The sort direction therefore starts as False.
            Return CBool(ViewState("fb_Toggle"))
        End Get
        Set(ByVal value As Boolean)
            ' The stored value is saved into the page's view state when the page renders and is
            ' restored on postback. This lets the toggled direction survive from one request to
            ' the next.
            ViewState("fb_Toggle") = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Does nothing itself; the field initializers above still run whenever the page object is
    ''' built.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
