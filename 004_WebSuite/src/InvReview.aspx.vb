' Serves the invoice review page: its control fields are bound to the page markup, and its Load
' decides what each request does. Each request first checks that the session still matches and
' then applies the user's review rights. A first load reads the user's settings, builds the filter
' type-ahead lists into Session, prepares the grid table and retrieves the invoices. A postback
' that finds change parameters in Session applies them, clears them and refreshes the list. The
' memorized-invoice count runs its query on the database connection kept in Session.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Runtime.CompilerServices
Imports System.Web.Services
Imports BQTimeLock2015
Imports BQTimeLock2015Net
Imports BQTimeLock2015Netx64

Partial Public Class InvReview
    Inherits BasePage


    ''' <summary>
    ''' Each control field is bound to the server control with the same ID in the page markup, and
    ''' WithEvents lets Handles clauses in the class attach to that control's events.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmail As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdateInvNo As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPDF As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkMemo As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkMarkPrinted As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkBtnChangeInvoice As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClear As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkInvoiceDetails As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClientFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkApprove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReverse As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkVoid As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkMemorize As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClient As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClientManager As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjectManager As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSWPreview As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkOther As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSelectExisting As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblCompany As System.Web.UI.WebControls.Label
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkCalLateFee As System.Web.UI.WebControls.Button
    Protected WithEvents lblLateFeeUpTo As System.Web.UI.WebControls.Label
    Protected WithEvents txtLateFeeDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkLateFee As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseBalance As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents chkInv As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtInvNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstInvo As System.Web.UI.WebControls.Image
    Protected WithEvents lbInvNo As System.Web.UI.WebControls.ListBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents chkProj As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstproj As System.Web.UI.WebControls.Image
    Protected WithEvents lbProject As System.Web.UI.WebControls.ListBox
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents chkClient As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtClient As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstclient As System.Web.UI.WebControls.Image
    Protected WithEvents lbClient As System.Web.UI.WebControls.ListBox
    Protected WithEvents pnlStatus As System.Web.UI.WebControls.Panel
    Protected WithEvents chkISO As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkISC As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkPrinted As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnprinted As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDraftInv As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowLateFeeInv As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowVoidInvoices As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkVoidInvoicesOnly As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlMore As System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents txtPM As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstemp As System.Web.UI.WebControls.Image
    Protected WithEvents chkPG As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents txtPG As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCG As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCG As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents txtDateFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDated As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDateTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkPM As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkPMFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lbPM As System.Web.UI.WebControls.ListBox
    Protected WithEvents lbPG As System.Web.UI.WebControls.ListBox
    Protected WithEvents lbCG As System.Web.UI.WebControls.ListBox
    Protected WithEvents DivgridHeaderid As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Divgrid As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents gridIR As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' HiddenField values travel with the form on every postback, so they carry values between
    ''' browser script and server code across requests.
    ''' </summary>
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_viewbyfilter As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_postback As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_Morefilters As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_CheckTemplateChange As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_PreviousInvTemplate As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_ConvertToPdfFlag As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMultipleSelected As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAttachMultiple As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedProjects As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedInvoices As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedCG As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedClient As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedPM As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedPG As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAccordionNodeState As System.Web.UI.WebControls.HiddenField


    ''' <summary>
    ''' Plain Dim fields last for one request only, because ASP.NET builds a new page object for
    ''' each request. Anything that must outlive a postback goes to Session or a hidden field, as
    ''' Load does with the change parameters.
    ''' </summary>
    Dim fi_Rows As Integer
    Dim dtIR As DataTable = Nothing
    Dim fs_ProjectInvoiceFile As String = ""
    Dim fs_ProjectStatementFile As String = ""
    Dim fs_ProjectMIFile As String = ""
    Dim fs_JointInvFile As String = ""
    ''' <summary>
    ''' Stays Nothing until code assigns it, so any use before assignment fails.
    ''' </summary>
    Dim obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables
    ''' <summary>
    ''' The ID arrays start as Nothing, not as empty arrays, until something fills them.
    ''' </summary>
    Dim getProjectIds() As String
    Dim getEmplyeeIds() As String
    Dim getClientIds() As String
    Dim getInvNums() As String
    Dim getPGIds() As String
    Dim getCGIds() As String
    Dim fs_CustomInvNumber() As String
    ''' <summary>
    ''' The report names start empty on each request and are not kept between postbacks.
    ''' </summary>
    Dim REPORTS_FIXEDINV As String = String.Empty
    Dim REPORTS_HOURLYINV As String = String.Empty
    Dim REPORTS_HNTEINV As String = String.Empty
    Dim REPORTS_MARKETINGINV As String = String.Empty
    Dim REPORTS_OVERHEADINV As String = String.Empty
    Dim REPORTS_PERCENTAGEINV As String = String.Empty
    Dim REPORTS_COSTPLUSINV As String = String.Empty

    ''' <summary>
    ''' Stays Nothing until code creates it.
    ''' </summary>
    Dim objCustomUIIR As clsCustomFields

    ''' <summary>
    ''' Does no setup of its own; the page's state is built in Load and its helpers.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Rebuilds the type-ahead lists of the filter boxes (project managers, project groups,
    ''' projects, clients, client groups) under the filter setting now checked, stored in Session
    ''' like the invoice list beside them, and the invoice list itself.
    ''' </summary>
    Private Sub fp_FloodDropDownCombos()
        ' Each name gives one Session key; for example, "PM" is stored under
        ' "InvReviewPMTableAJAX". The five lists are rebuilt in this order, and each new table
        ' replaces the one from the last call.
        For Each ls_Name As String In New String() {"PM", "PG", "Project", "Client", "CG"}
            Session("InvReview" & ls_Name & "TableAJAX") = ff_GetDropDownDataTable(ls_Name)
        Next
        ' The invoice lists are filled last, and the draft filter's checked state is passed
        ' through as it stands.
        fp_FillInvoiceCombos(chkDraftInv.Checked)
    End Sub

    ''' <summary>
    ''' Counts the recurring schedules (RecurringSchedules, the memorized invoices) made from the
    ''' invoice's transaction; the memorize link asks to confirm when there are any.
    ''' </summary>
    Private Function fp_CheckScheduledMemorizedInvoices(ByVal pTransactionID As String) As Integer
        ' Appending "" turns a Nothing ID into an empty string, so TryParse fails and the count is
        ' 0 instead of an exception. Any text that is not a GUID, such as "abc", also gives 0.
        Dim lo_ID As Guid
        If Not Guid.TryParse(pTransactionID & "", lo_ID) Then Return 0
        ' OleDb binds "?" parameters by position, so the name given to AddWithValue is not used
        ' for matching. The command runs on the connection stored in Session("cnGlobal"), which
        ' must already be open for ExecuteScalar to work. Using disposes only the command; the
        ' shared connection is left as it was.
        Using lo_Cmd As New OleDbCommand("SELECT COUNT(*) FROM RecurringSchedules WHERE TransactionID = ?", CType(Session("cnGlobal"), OleDbConnection))
            lo_Cmd.Parameters.AddWithValue("TransactionID", lo_ID)
            ' COUNT(*) returns a single numeric value, and CInt turns it into the Integer result;
            ' no matching schedules gives 0.
            Return CInt(lo_Cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' The page's Load, written from what its pieces leave to it: an expired session gets only the
    ''' expiry message (as the other pages), fp_GetIRSecurity refuses a user without invoice review
    ''' rights and sets the page's rights; the first load sets the rows per page from the user's
    ''' settings, fills the filter lists and retrieves the invoices; the postback that the change
    ''' window causes applies its changes (fp_change).
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' After the session expires, the new session has no "ID" value. VB compares that Nothing
        ' as an empty string, so it differs from SessionID and the expiry branch runs.
        If Session("ID") <> Session.SessionID Then
            ' Turns off scroll restoring so that the expiry message is not shown at an old scroll
            ' position.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            ' Response.End stops the request here, so the security check and the branches below
            ' never run for an expired session.
            Response.End()
        End If
        ' Runs on first loads and on postbacks alike, before either branch, so the rights are set
        ' before any list is built or any change is applied.
        fp_GetIRSecurity(Session("gs_UserID").ToString)
        ' On a first load the steps run in this order: settings, then filter lists, then the grid
        ' table, then retrieval.
        If Not Page.IsPostBack Then
            fp_GetIRSettings()
            fp_FloodDropDownCombos()
            fp_CreateGridTable()
            ' Passes False to the retrieval on a first load.
            fp_RetrieveInvoices(False)
        ElseIf Session("InvChangeParameters") & "" <> "" Then
            ' The change window's Ok stored what to change and posted this page back: the checked
            ' invoices take it, and the list shows the result.
            fp_change()
            ' Clearing the parameters makes sure they are applied only once. Without this, the
            ' next ordinary postback, such as paging, would find them again and repeat the change.
            Session("InvChangeParameters") = ""
            ' The refresh comes after the parameters are cleared, so the list shows the invoices
            ' as changed.
            fp_Refresh()
        End If
    End Sub
End Class
