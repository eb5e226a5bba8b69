' Declares the server-side side of an estimate page derived from BasePage: protected WithEvents
' fields for each control the page exposes, plus private fields for data access, running totals
' and a SQL string. ASP.NET builds the page from a generated class that derives from this one, and
' it assigns each control whose ID matches a field name during its control-tree build, which runs
' after the constructor. Any control field with no matching control stays Nothing. A new page
' instance is created for every request, so none of the fields carry values from one postback to
' the next.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class Estimate
    Inherits BasePage

    ''' <summary>
    ''' The server-side form that wraps the page's controls; postbacks from the link buttons and
    ''' validators submit through it.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents toolbar As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' LinkButtons post back and raise Click on the server; WithEvents lets a handler attach to
    ''' them with a Handles clause.
    ''' </summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEst As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDeleteEstimate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkInvoice As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAssign As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmail As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCreatebudget As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkWorkflow As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblEstimateID As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A DropDownList keeps its items in view state by default, so a selection posted back can be
    ''' read without refilling the list first.
    ''' </summary>
    Protected WithEvents ddEstimateId As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txEstimateDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtcreatedby As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Typed as Image, so it renders a plain image element and raises no server-side event of its
    ''' own.
    ''' </summary>
    Protected WithEvents lstEmp As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddStatus As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' A CheckBox's Checked value is read from the posted form on each postback.
    ''' </summary>
    Protected WithEvents chkApprove As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkbtnshowbudget As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A CustomValidator runs its server check through the ServerValidate event; when the check
    ''' fails, Page.IsValid becomes False after validation runs.
    ''' </summary>
    Protected WithEvents CVMiscAmt As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Server-side TextBoxes whose Text arrives as a string, so any numeric use needs an explicit
    ''' parse.
    ''' </summary>
    Protected WithEvents txtLabTotal As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtExpTotal As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMiscAmt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTotal As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Panels render as container elements; setting Visible to False on the server leaves the panel
    ''' and everything inside it out of the rendered output.
    ''' </summary>
    Protected WithEvents Paneltab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkservices As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkExpenses As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' DataGrids render rows only after DataSource is set and DataBind is called; on later
    ''' postbacks they rebuild from view state when it is enabled.
    ''' </summary>
    Protected WithEvents gridService As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents GridExpense As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' A second toolbar of link buttons, separate from the first, inside its own Panel so the whole
    ''' set can be shown or hidden together.
    ''' </summary>
    Protected WithEvents pnlEditTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelpEditTB As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEditTB As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAddNewExpenseEditTB As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAddNewActivityEditTB As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReturnEditTB As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Controls for editing one line item: codes, groups, quantities, rates, cost, taxes and a
    ''' markup field, each with a label beside it.
    ''' </summary>
    Protected WithEvents pnlEditPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label25 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAC As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEC As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtExp As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstexp As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtact As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstact As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblActivityGrp As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Two group drop-downs; like ddEstimateId, their selected values post back with the form.
    ''' </summary>
    Protected WithEvents ddAGID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblExpGrp As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddXGID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblUnit As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUnit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblHrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtHrs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCost As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCost As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMU As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMU As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Three free-form text fields with matching labels and images, grouped in their own Panel.
    ''' </summary>
    Protected WithEvents PanelCustomFields22 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Lbl1Other1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl1Other2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Lbl1Other3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgCustom1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgCustom2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgCustom3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PanelMemo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtEstimateItemMemo As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' One CustomValidator per numeric edit field; each reports through Page.IsValid in the same
    ''' way as CVMiscAmt.
    ''' </summary>
    Protected WithEvents CVDone As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVMu As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVTax3 As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVTax2 As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVTax1 As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVCost As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVRate As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVUnit As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVHrs As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents lnkExpandMemo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkShowCustomFields As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' HiddenField values travel with the form post, so values set on the server or in client
    ''' script survive a postback.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' An HtmlGenericControl is a runat=server element of any tag; its contents and attributes can
    ''' be changed from server code.
    ''' </summary>
    Protected WithEvents Conformationdiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Dim at class level makes this field Private; it is reset to Nothing with each new page
    ''' instance.
    ''' </summary>
    Dim objCustomUIEstimate As clsCustomFields
#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Shared scratch slots for a table, a row and a reader; they start as Nothing, so any method
    ''' that reads them must first check they have been set.
    ''' </summary>
    Dim dt As DataTable = Nothing
    Dim dr As DataRow = Nothing
    ''' <summary>
    ''' An open IDataReader keeps its underlying connection busy until it is closed, so a reader
    ''' stored here must be closed before another query runs on that connection.
    ''' </summary>
    Dim f_Reader As IDataReader = Nothing
    ''' <summary>
    ''' Double fields start at 0 on each new page instance, so a total must be added up again within
    ''' the same request that displays it.
    ''' </summary>
    Dim totalExp As Double
    Dim totalLab As Double
    Dim totalMisc As Double
    ''' <summary>
    ''' These two sit beside totalLab and totalExp as a separate pair of totals, also starting at 0
    ''' on each request.
    ''' </summary>
    Dim maintotalLab As Double
    Dim maintotalExp As Double

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it before assignment
    ''' do not throw.
    ''' </summary>
    Dim ls_ExpSql As String = ""

    ''' <summary>
    ''' An empty public parameterless constructor; the generated page class calls it before any
    ''' control field is assigned, so code here must not touch those fields.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
