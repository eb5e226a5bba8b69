' Declares the server-control fields and a few page-level fields of the CollectionInvoices page
' class, which inherits BasePage. Because the class is Partial, these declarations merge at
' compile time with any other Partial CollectionInvoices declaration in the same project into one
' class. ASP.NET builds the page's markup class as a subclass of this one. For each control whose
' ID equals a Protected field name here, it assigns that control instance to the field before page
' events run, so the fields stay Nothing until then. Every control field is WithEvents, so
' handlers can be bound with Handles clauses instead of AddHandler.
Imports BQ.WebServices
Imports System.Data
Imports System.Data.SqlClient
Imports BQMasterEntities
Imports MeldaZa.Models


Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64
Imports BQTimeLock
Imports BQCompute

Partial Public Class CollectionInvoices
    Inherits BasePage

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlTB control.
    '''</summary>
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkSelectLinkFile control.
    '''</summary>
    Protected WithEvents lnkSelectLinkFile As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkRefresh control.
    '''</summary>
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Label8 control.
    '''</summary>
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddRows control.
    '''</summary>
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lnkAttachFiles control.
    '''</summary>
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkSelectExisting control.
    '''</summary>
    Protected WithEvents lnkSelectExisting As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Panel4 control.
    '''</summary>
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkSubmit control.
    '''</summary>
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkApprove control.
    '''</summary>
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkReverse control.
    '''</summary>
    Protected WithEvents lnkReverse As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkMemorize control.
    '''</summary>
    Protected WithEvents lnkMemorize As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClient control.
    '''</summary>
    Protected WithEvents cmdClient As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClient control.
    '''</summary>
    Protected WithEvents lnkClient As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClientManager control.
    '''</summary>
    Protected WithEvents cmdClientManager As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClientManager control.
    '''</summary>
    Protected WithEvents lnkClientManager As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdProjectManager control.
    '''</summary>
    Protected WithEvents cmdProjectManager As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkProjectManager control.
    '''</summary>
    Protected WithEvents lnkProjectManager As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdSWPreview control.
    '''</summary>
    Protected WithEvents cmdSWPreview As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkSWPreview control.
    '''</summary>
    Protected WithEvents lnkSWPreview As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdOther control.
    '''</summary>
    Protected WithEvents cmdOther As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkOther control.
    '''</summary>
    Protected WithEvents lnkOther As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Div1 control.
    '''</summary>
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlMain control.
    '''</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Panel3 control.
    '''</summary>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkCalLateFee control.
    '''</summary>
    Protected WithEvents lnkCalLateFee As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblLateFeeUpTo control.
    '''</summary>
    Protected WithEvents lblLateFeeUpTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtLateFeeDate control.
    '''</summary>
    Protected WithEvents txtLateFeeDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkLateFee control.
    '''</summary>
    Protected WithEvents chkLateFee As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkUseBalance control.
    '''</summary>
    Protected WithEvents chkUseBalance As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkProj control.
    '''</summary>
    Protected WithEvents chkProj As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProj control.
    '''</summary>
    Protected WithEvents txtProj As Global.System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' ASP.NET fills a Protected field like this only when the markup holds a control with the same
    ''' ID and a compatible type. Renaming either side without the other leaves the field Nothing or
    ''' breaks the page build, so keep the field name, the markup ID and the declared type in step.
    ''' </summary>
    Protected WithEvents chkClient As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtClient As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A ListBox keeps its items and selection in view state across postbacks while view state is
    ''' on, so items added on one request are still present on the next without rebinding.
    ''' </summary>
    Protected WithEvents lbClient As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents lbInvNo As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkInv As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtInvNo As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Typed as Image rather than ImageButton, this control renders a plain img element and has no
    ''' server-side Click event, so it cannot post back to the server on its own.
    ''' </summary>
    Protected WithEvents lstproj As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lstclient As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblViewBy0 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A Panel shows or hides every control nested inside it through its own Visible property. A
    ''' control that is not Visible is not rendered at all, rather than merely hidden with CSS.
    ''' </summary>
    Protected WithEvents pnlStatus As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A CheckBox's Checked state is restored from the posted form on each postback. Its
    ''' CheckedChanged event is raised only during the next postback unless AutoPostBack is set on
    ''' the control.
    ''' </summary>
    Protected WithEvents chkISO As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkISC As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkPrinted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnprinted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDraftInv As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowLateFeeInv As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowVoidInvoices As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkColChooser As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSelectionPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListFrom As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' DropDownList.SelectedValue is a String and is empty when the list has no items or nothing is
    ''' selected, so any code that converts it to a number or date has to allow for that case.
    ''' </summary>
    Protected WithEvents cmbFrom As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListTo As Global.System.Web.UI.WebControls.Image
    Protected WithEvents cmbTo As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblViewBy2 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' txtDateFrom1 and txtDateTo1 are separate fields from txtDateFrom and txtDateTo declared
    ''' further down. Each pair maps to its own markup ID, so reading one pair never reflects input
    ''' typed into the other.
    ''' </summary>
    Protected WithEvents txtDateFrom1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDateTo1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDateFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDateTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddPTOPeriod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlMore As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPM As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbPM As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents chkPG As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPG As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbPG As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents chkCG As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCG As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbCG As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDateFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDated As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDateTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkPM As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkPMFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lstemp As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' HtmlGenericControl exposes the element's tag name and an Attributes collection, so server
    ''' code can change its style or class. It has no Text property; its content comes from child
    ''' controls or InnerHtml.
    ''' </summary>
    Protected WithEvents DivgridHeaderid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Divgrid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' A DataGrid shows no rows until DataSource is set and DataBind is called. On a postback
    ''' without a new bind, its items are recreated from view state instead.
    ''' </summary>
    Protected WithEvents gridIRCC As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' HiddenField values travel to the browser and back as plain strings and can be changed by
    ''' client script, so server code gets whatever the browser posted and must parse it itself. An
    ''' unset HiddenField reads as an empty String, not Nothing.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_viewbyfilter As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_Morefilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdngridCellInvNum As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Label.Text is written into the page without HTML encoding, so any value placed in the labels
    ''' that follow is emitted as markup.
    ''' </summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblAvrgHrlyRate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAvgInvValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDaysToBill As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRetainerBalance As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDaysToPay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDaysFrmWrkToPay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlDetails As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblCurrentID As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This is a second DataGrid, independent of gridIRCC. Each keeps its own DataSource, view
    ''' state and paging, so binding one does not refresh the other.
    ''' </summary>
    Protected WithEvents grdPaymentHistory As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Like the other HiddenField fields, these five carry string state across the round trip
    ''' between browser and server. A flag stored here has to be written as text and compared as
    ''' text when it comes back.
    ''' </summary>
    Protected WithEvents Hdn_CheckTemplateChange As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_PreviousInvTemplate As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_ConvertToPdfFlag As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_AllowReadPayment As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAccordionNodeState As Global.System.Web.UI.WebControls.HiddenField

    '3035-section (to make auto search feature work in search boxes)
    Private fbIsDraftInvs As Boolean
    ''' <summary>
    ''' Both Boolean fields start as False on every request, because ASP.NET creates a new page
    ''' instance for each request. A value they need across postbacks has to be restored from view
    ''' state, session or posted controls.
    ''' </summary>
    Private fbIsLateFeeInvs As Boolean

    ''' <summary>
    ''' For the same reason, fi_Rows is 0 at the start of every request and holds 0 until code in
    ''' the current request assigns it.
    ''' </summary>
    Private fi_Rows As Integer
    '1880

    Dim dtIR As DataTable = Nothing 'Added on 2020-04-15 for Task id #20048

    ''' <summary>
    ''' Shared makes var a single value for the whole application domain rather than one per page
    ''' instance. Every request and every user reads and overwrites the same String, and it keeps
    ''' its last value between requests until the application restarts.
    ''' </summary>
    Private Shared var As String

    ''' <summary>
    ''' ASP.NET creates the page through this public parameterless constructor, and the BasePage
    ''' parameterless constructor runs implicitly first. It runs before any control field is
    ''' assigned, so code placed here must not touch those fields.
    ''' </summary>
    Public Sub New()
    End Sub

End Class 'end of class CollectionInvoices
