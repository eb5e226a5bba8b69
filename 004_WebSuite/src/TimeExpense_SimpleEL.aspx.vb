' Declares the server controls and per-request state of a web form page that inherits from
' BasePage, and adds no logic of its own. Each control field is tied to the page markup by its ID.
' Plain fields start over on every request. Only the sort toggle is kept in view state, so it is
' the only value here that survives a postback.
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports BQTimeLock2015Netx64.CBQTL7
Imports BQTimeLock2015Netx64.CTimeData
Imports BQTimeLock2015Netx64
Imports BQTimeLock2015Netx64.C03
Imports BQTimeLock2015Netx64.CTimeRelation


Imports System.Security
Imports System.Security.Permissions
Imports microsoft.office.interop

Imports System.Web.Services
Imports System.Web.Script.Services
Imports C01 = BQTimeLock2015Netx64.C01


Imports BQTimeLock2015Netx64.CStructures
Imports BQTimeLock2015Netx64.CStructures.TimeDataStructures
Imports BQTimeLock2015Netx64.CStructures.TimeRelationStructures

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage
  ''' <summary>
  ''' ASP.NET assigns each Protected field whose name matches a control ID in the markup. WithEvents
  ''' lets handlers attach with Handles clauses, so renaming a field without renaming the markup ID
  ''' leaves it Nothing and breaks those handlers.
  ''' </summary>
  Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
  Protected WithEvents txtMsg As System.Web.UI.WebControls.TextBox
  Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
  Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
  Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkShowMemo As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkMemoOnJournal As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkMemoOnInvoice As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkShowTotals As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkShowWeekends As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkShowControlUnits As System.Web.UI.WebControls.CheckBox
  Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkClearBlankRows As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrintEL1 As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrintEL2 As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrintEL3 As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrintEL4 As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrintEL5 As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
  Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
  Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
  Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
  Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
  Protected WithEvents txtEmpProj As System.Web.UI.WebControls.TextBox
  ''' <summary>
  ''' Image controls render only an image tag and raise no server-side click event, unlike the
  ''' ImageButton declared further down.
  ''' </summary>
  Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
  Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
  Protected WithEvents lblMoreFilters As System.Web.UI.WebControls.Label
  Protected WithEvents ddApplyFilters As System.Web.UI.WebControls.DropDownList
  Protected WithEvents lstProject As System.Web.UI.WebControls.Image
  Protected WithEvents lstExpense As System.Web.UI.WebControls.Image
  Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
  Protected WithEvents chkSELShowMore As System.Web.UI.WebControls.CheckBox

  ''' <summary>
  ''' These check boxes post their checked state back with the form, so the server reads the
  ''' browser's current value on each postback.
  ''' </summary>
  Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkApproved As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkBillStatus As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkReimb As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkPaid As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkELXtra As System.Web.UI.WebControls.CheckBox
  Protected WithEvents chkCostIncludesPurchaseTax As System.Web.UI.WebControls.CheckBox
  ''' <summary>
  ''' A HiddenField's Value travels with the posted form, so a value set by script in the browser
  ''' reaches the server on the next postback, and a value set on the server reaches the browser in
  ''' the response.
  ''' </summary>
  Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
  Protected WithEvents txtHiddenIsDirty As System.Web.UI.WebControls.HiddenField
  Protected WithEvents txtShowAmount As System.Web.UI.WebControls.HiddenField
  Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
  Protected WithEvents HiddenF1 As System.Web.UI.WebControls.HiddenField
  Protected WithEvents pnlSummary As System.Web.UI.WebControls.Panel


  Protected WithEvents lblSummary As System.Web.UI.WebControls.Label
  Protected WithEvents pnlTotal As System.Web.UI.WebControls.Panel
  ''' <summary>
  ''' An ImageButton posts back when clicked, so closing this panel costs a server round trip unless
  ''' client script stops the postback.
  ''' </summary>
  Protected WithEvents imgCloseShowTotalPanel As System.Web.UI.WebControls.ImageButton
  Protected WithEvents lblTotalBillablePerc As System.Web.UI.WebControls.Label
  Protected WithEvents lblCaptionBillableUnits As System.Web.UI.WebControls.Label
  Protected WithEvents lblBillableUnits As System.Web.UI.WebControls.Label
  Protected WithEvents lblCaptionNonBillableUnits As System.Web.UI.WebControls.Label
  Protected WithEvents lblNonBillableUnits As System.Web.UI.WebControls.Label
  Protected WithEvents lblCaptionTotalCostAmount As System.Web.UI.WebControls.Label
  Protected WithEvents lblTotalCostAmt As System.Web.UI.WebControls.Label
  Protected WithEvents lblCaptionTotalUnits As System.Web.UI.WebControls.Label
  Protected WithEvents lblTotalUnits As System.Web.UI.WebControls.Label
  Protected WithEvents lblCaptionTotalBillableAmt As System.Web.UI.WebControls.Label
  Protected WithEvents lblTotalBillableAmt As System.Web.UI.WebControls.Label
  Protected WithEvents lblCaptionTotalNonBillableAmt As System.Web.UI.WebControls.Label
  Protected WithEvents lblTotalNonBillableAmt As System.Web.UI.WebControls.Label


  ''' <summary>
  ''' These hidden fields round-trip through the form in the same way as those above.
  ''' </summary>
  Protected WithEvents CallFromFrmList As System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnSELOPtionalPanelSecurity As System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnCostIncludesPurchaseTax As System.Web.UI.WebControls.HiddenField
  Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField

  ''' <summary>
  ''' A new page instance is built for each request, so this table starts empty every time and
  ''' anything stored in it is lost once the response is sent.
  ''' </summary>
  Dim dtNew As New DataTable
  ''' <summary>
  ''' Not created here, so it is Nothing until code assigns it during the request.
  ''' </summary>
  Dim obj_GetDataTable As AJAXEngine.GetDataTables
  ''' <summary>
  ''' These strings start empty on every request and keep nothing between postbacks unless they are
  ''' written out to the page or another store.
  ''' </summary>
  Dim fs_InsertedGUIDArray As String = ""
  Dim fs_deletedGUIDArray As String = ""
  Dim fs_notdeletedGUIDArray As String = ""
  Dim fs_updatedGUIDArray As String = ""
  Dim fs_notupdatedGUIDArray As String = ""
  Dim fs_MissingCostGUIDArray As String = ""

  ''' <summary>
  ''' Reset to False on each request, like the other plain fields.
  ''' </summary>
  Dim fb_EvaluateTEBillableOnly As Boolean = False
  ''' <summary>
  ''' Starts empty on each request and is not carried across postbacks.
  ''' </summary>
  Dim fs_SortField As String = String.Empty

  ''' <summary>
  ''' Kept in the page's view state, so each user's page holds its own sort direction.
  ''' </summary>
  Private Property fb_Toggle As Boolean
    Get
      ' When the key is absent, ViewState returns Nothing and CBool(Nothing) gives False. The
      ' first read on a page therefore returns False before any Set runs.
      Return CBool(ViewState("fb_Toggle"))
    End Get
    Set(ByVal value As Boolean)
      ' Storing the value in view state makes it come back on the next postback of the same page,
      ' so flipping it on each request alternates True and False, as long as view state stays
      ' enabled.
      ViewState("fb_Toggle") = value
    End Set
  End Property

  ''' <summary>
  ''' Runs before the control tree is built, so every control field above is still Nothing here, and
  ''' code placed in this constructor must not touch them.
  ''' </summary>
  Public Sub New()
  End Sub

End Class
