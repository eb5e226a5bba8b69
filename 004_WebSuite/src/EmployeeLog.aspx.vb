' Declares the server controls of a page that also handles client callbacks, and prepares a
' custom-field helper during page Init. Page_Init stores a count of six, builds a clsCustomFields
' object, and gives it the six custom text boxes, a module ID string and the postback flag. It
' then calls the empty designer initializer.
Imports BusinessLogic
Imports Accounting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class EL1
  Inherits BasePage 'System.Web.UI.Page
  Implements System.Web.UI.ICallbackEventHandler

	''' <summary>
	''' These Protected WithEvents fields bind by ID to controls in the page markup, and WithEvents
	''' lets methods attach to their events with a Handles clause.
	''' </summary>
	Protected WithEvents lblProjectName As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblClass As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lstClass As Global.System.Web.UI.WebControls.Image
	Protected WithEvents lblPaidDate As Global.System.Web.UI.WebControls.Label
	Protected WithEvents TaxPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
	''' <summary>
	''' Hidden fields send their values back to the server on each postback, so state can persist
	''' between requests without visible controls.
	''' </summary>
	Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents txtBufferState As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents hdnClassID As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents CallFromFrmList As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents pnlTotal As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents imgCloseShowTotalPanel As Global.System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblTotalBillablePerc As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCaptionBillableUnits As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblBillableUnits As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCaptionNonBillableUnits As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblNonBillableUnits As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCaptionTotalCostAmount As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblTotalCostAmt As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCaptionTotalUnits As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblTotalUnits As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCaptionTotalBillableAmt As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblTotalBillableAmt As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblCaptionTotalNonBillableAmt As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lblTotalNonBillableAmt As Global.System.Web.UI.WebControls.Label
	Protected WithEvents pnlSummary As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents lblSummary As Global.System.Web.UI.WebControls.Label
	Protected WithEvents hdnBatchChangeIDs As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents hdnShowZeroCostMsg As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents hdnUserInput As Global.System.Web.UI.WebControls.HiddenField
	Protected WithEvents hdnAccordionNodeState As Global.System.Web.UI.WebControls.HiddenField

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	End Sub

	''' <summary>
	''' Because this handles MyBase.Init, it runs before the Load stage, so the custom-field helper
	''' is ready when later page events run.
	''' </summary>
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

		'Put user code to initialize the page here
		gi_CustomCount = 6
		objCustomUIExpenseLog = New clsCustomFields
		With objCustomUIExpenseLog
			.CustomTextBoxes = {TxtCstm1, TxtCstm2, TxtCstm3, TxtCstm4, TxtCstm5, TxtCstm6}
			.CustomModuleID = "Expense Log"
			' The postback state is copied once here during Init, so the helper sees whether this
			' request is the first load or a postback.
			.IsPagePostBack = Me.Page.IsPostBack
		End With
		InitializeComponent()
	End Sub
#End Region

End Class
