Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports BQAutoComplete

Imports BQBO
Imports BQWS_TimeEntry
Imports Parsers
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

''' <summary>
''' Lets a user apply one set of field changes to many time entries at once. The calling page posts
''' the selected entry IDs and its employee/project context across pages. Page_Load keeps those in
''' ViewState, loads the autocomplete lookup tables into Session and sets up the form from
''' per-session permissions. On Save, fp_SaveClick loads each selected entry, decides from its link
''' and billing state which fields may change, copies the checked fields onto it, writes it back and
''' gathers failures into one alert. When an invoice number is chosen, entries are attached to that
''' transaction, and fp_Update_WUD then renumbers their lines and rewrites their WUD factor.
''' </summary>
Public Class TimeEntryBatchChange
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents frmTEBatchChange As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents PnlTimeEntryBatchChange As System.Web.UI.WebControls.Panel
    Protected WithEvents lblApplyChangesTo As System.Web.UI.WebControls.Label
    Protected WithEvents chkProjID As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtProjID As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListProj As System.Web.UI.WebControls.Image
    Protected WithEvents chkCostRate As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCostRate As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkEmpID As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtEmpID As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListEmployee As System.Web.UI.WebControls.Image
    Protected WithEvents chkBillRateTo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtBillRateTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkActivityIDTo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtActivityIDTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListActivity As System.Web.UI.WebControls.Image
    Protected WithEvents chkTax1To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtTax1To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDescTo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDescTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkTax2To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtTax2To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDateTo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDateTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkTax3To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtTax3To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkClassifTo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtClassification As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListClassification As System.Web.UI.WebControls.Image
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkClassTE As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtClass As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstClass As System.Web.UI.WebControls.Image
    Protected WithEvents chkInvoiceNo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtInvoiceNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListInvoiceNo As System.Web.UI.WebControls.Image
    Protected WithEvents chkRecalWUD As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOTFlag As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblOT As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkBillableFlag As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblBillableFlag As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkExtraFlag As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblExtra As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkApproveFlag As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblApprovedFlag As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkBilledStatusFlag As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblBilledStatus As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkChgFlag1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblFlag1 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkChgFlag2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblFlag2 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents chkChgFlag3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblFlag3 As System.Web.UI.WebControls.RadioButtonList

    Protected WithEvents chkSetMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents rblSetMemoOnInvoice As System.Web.UI.WebControls.RadioButtonList

    Protected WithEvents divCustomFields As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chkMemo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtTEMEMO As System.Web.UI.WebControls.TextBox

    Protected WithEvents chkCustom1To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCustom1To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCustom2To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCustom2To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCustom3To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCustom3To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCustom4To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCustom4To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCustom5To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCustom5To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkCustom6To As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtCustom6To As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkWUD As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtWUDBy As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDesc As System.Web.UI.WebControls.Label
    'Hidden fields to capture Total no of APs displayed and total amount
    Protected WithEvents CountHiddenField As HiddenField
    Protected WithEvents txtDecPlaces As HiddenField
    Protected WithEvents currentDateString As HiddenField
    Protected WithEvents hdnClassID As HiddenField
    Protected WithEvents hdnAccordionNodeState As HiddenField
    ''' <summary>
    ''' Created anew on every request in Page_Load for the current data provider, but only used on
    ''' the first load to build the lookup tables the autocomplete scripts read from Session.
    ''' </summary>
    Private obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' On the first load with a project context, holds the invoice-list query whose result goes
    ''' into Session("InvoiceList").
    ''' </summary>
    Private sSQL As String = ""
    Private lb_FiltersON As Boolean = False
    ''' <summary>
    ''' Filled from the cross-page post on the first request and stored in ViewState("TEIDs"). Page
    ''' fields do not survive postbacks, so fp_SaveClick restores it from ViewState before using it.
    ''' </summary>
    Private arrTEIDs As Array = Nothing
    ''' <summary>
    ''' Created in Page_Init so that both fp_SaveClick (validation) and Page_PreRender (rendering)
    ''' work with the same instance and the same six custom text boxes.
    ''' </summary>
    Private objCustomUITimeEntry As clsCustomFields

    ''' <summary>
    ''' Runs before Page_Load. The count of 6 matches the six custom text boxes handed to the
    ''' helper, and IsPagePostBack is captured here so the helper can tell a first render from a
    ''' postback.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        gi_CustomCount = 6

        objCustomUITimeEntry = New clsCustomFields()
        objCustomUITimeEntry.CustomTextBoxes = {txtCustom1To, txtCustom2To, txtCustom3To, txtCustom4To, txtCustom5To, txtCustom6To}
        objCustomUITimeEntry.CustomModuleID = "Time Entry"
        objCustomUITimeEntry.IsPagePostBack = Page.IsPostBack
    End Sub

    ''' <summary>
    ''' Shadows the base PreviousPage with a typed view of the calling page. CType returns Nothing
    ''' when there was no cross-page post, and throws InvalidCastException if the previous page is
    ''' of another type.
    ''' </summary>
    Public ReadOnly Property PreviousPage() As TC1_AJAX
        Get
            Return CType(Me.Page.PreviousPage, TC1_AJAX)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request. On postbacks ReturnURL therefore stays "TC1_AJAX.aspx", while on
        ' the first load it is replaced further down by the "TimeExpense/" path.
        Session("ReturnURL") = "TC1_AJAX.aspx"
        If Me.Page.IsPostBack = False Or Session("SessionExpired") = "True" Then
            ' Client scripts receive the culture's short date pattern in lower case with a
            ' two-digit year. For example "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy"; ToLower
            ' also turns month "MM" into "mm", so scripts must read the pattern
            ' case-insensitively.
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
        End If
        ' A cross-page post from the time-card page carries the selected entry IDs in one hidden
        ' field joined by " |. ". Split uses that whole string as the separator, so "A |. B |. "
        ' gives "A", "B" and an empty last element.
        If Not PreviousPage Is Nothing AndAlso PreviousPage.IsCrossPagePostBack Then
            Dim hdnBatchChangeIDs As HiddenField = CType(PreviousPage.FindControl("hdnBatchChangeIDs"), HiddenField)
            arrTEIDs = Split(hdnBatchChangeIDs.Value, " |. ")
            ViewState("TEIDs") = arrTEIDs
            ' The calling page swaps the meaning of its two text boxes by view. With index 0 or 2,
            ' txtEmpProj holds the employee and txtEmpProj2 the project; otherwise they are
            ' reversed. Both IDs end up in ViewState for fp_ControlAttributes and fp_SaveClick.
            Dim viewBy As Integer = CType(PreviousPage.FindControl("cmbViewBy"), DropDownList).SelectedIndex
            If viewBy = 0 OrElse viewBy = 2 Then
                ViewState("fs_PrevPageEmpID") = CType(PreviousPage.FindControl("txtEmpProj"), TextBox).Text
                ViewState("fs_PrevPageProjectID") = CType(PreviousPage.FindControl("txtEmpProj2"), TextBox).Text
            Else
                ViewState("fs_PrevPageEmpID") = CType(PreviousPage.FindControl("txtEmpProj2"), TextBox).Text
                ViewState("fs_PrevPageProjectID") = CType(PreviousPage.FindControl("txtEmpProj"), TextBox).Text
            End If
        ElseIf Not Request.Form(postEventSourceID) Is Nothing Then
            ' A postback raised by a close control redirects here, before the session check and
            ' before any lookup tables are loaded. fp_Retrun does not return.
            If Request.Form(postEventSourceID) = "lnkClose" OrElse Request.Form(postEventSourceID) = "cmdClose" Then fp_Retrun()
        End If
        Session("Timercount") = Now
        ' Session("ID") must match the live session ID. Otherwise the expiry message is written
        ' and Response.End stops the page, so no later step in this method runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Only the "JET" provider selects the Access dialect; every other provider value is
        ' treated as SQL.
        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        gp_AddGlobalClientVar(Me.Page)
        If (Not Me.Page.IsPostBack) Then
            ' Cached lookup tables and the last AJAX keys are cleared so the autocomplete engines
            ' rebuild their lists from this page's context rather than from a page seen earlier in
            ' the session.
            Session("TcSVEmpVenTableAJAX") = Nothing
            Session("TcSVEmployeeTableAJAX") = Nothing
            Session("TcSVVendorTableAJAX") = Nothing
            Session("TcSVProjectTableAJAX") = Nothing
            Session("TcSVActivityTableAJAX") = Nothing
            Session("TcSVIncomeExpenseAccountTableAJAX") = Nothing
            Context.Session("LastAjaxSenderID") = Nothing
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxActivityID") = Nothing
            Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
            ' These three run after the cross-page block on purpose: fp_ControlAttributes reads
            ' the employee and project IDs just written into ViewState and embeds them in the list
            ' scripts.
            Call fp_SetTimeBatchChangeSecurity()
            Call fp_ApplyCustomLabels()
            Call fp_ControlAttributes()
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' Caps the rows fetched for each lookup table; the default is 1000 when the session
            ' has no setting.
            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If
            ' Project control is recomputed only when the calling page supplied a project.
            ' Otherwise Session("UseProjectCtrl") keeps whatever value an earlier page left.
            If (ViewState("fs_PrevPageProjectID") <> "") Then Session("UseProjectCtrl") = gf_IsProjectControlON(ViewState("fs_PrevPageProjectID"), CType(Session("cnGlobal"), OleDbConnection))
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
            obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTE_ApplyPConEC")
            obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
            ' The Session keys written here are the ones the onkeyup handlers in
            ' fp_ControlAttributes name, so renaming a key means changing both places. The
            ' employee and project lists depend on the calling page's view dropdown, so the first
            ' load expects a cross-page post.
            Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", CType(PreviousPage.FindControl("cmbViewBy"), DropDownList).SelectedIndex)
            Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", CType(PreviousPage.FindControl("cmbViewBy"), DropDownList).SelectedIndex)
            Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
            Session("Classification") = gf_GetClassificationTE_EL("TE")
            ' The invoice picker is offered only when a project came from the calling page. Its
            ' list holds invoice numbers for that project with no PayID and IsDraft other than -1;
            ' single quotes are doubled before the ID is placed in the query.
            If (ViewState("fs_PrevPageProjectID") <> "") Then
                txtInvoiceNo.Style.Add("display", "block")
                chkInvoiceNo.Style.Add("display", "block")
                imgListInvoiceNo.Style.Add("display", "block")
                sSQL = "SELECT TransactionInvNum AS ID  FROM TransactionTable WHERE IsDraft<>-1 AND  PayID IS NULL AND ProjectID='" & CStr(ViewState("fs_PrevPageProjectID")).Replace("'", "''") & "';"
                Session("InvoiceList") = gf_GetDataTable(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL, 0, 1000, System.Web.HttpContext.Current.Session("MaximumRecords"), True)
            Else
                ' With no project, the invoice controls are hidden. fp_SaveClick also refuses an
                ' invoice number when the project ID is empty.
                txtInvoiceNo.Style.Add("display", "none")
                txtInvoiceNo.Style.Add("visibility", "hidden")
                chkInvoiceNo.Style.Add("display", "none")
                imgListInvoiceNo.Style.Add("display", "none")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Replaces default captions with the session's custom labels only when a label is present and
    ''' non-empty. For example, a label "Phase" turns the first custom check box into "Phase To",
    ''' and a flag label "Urgent" turns chkChgFlag1 into "Change Urgent To".
    ''' </summary>
    Private Sub fp_ApplyCustomLabels()
        If Session("Other1CaptionAct") IsNot Nothing AndAlso Session("Other1CaptionAct") <> String.Empty Then
            chkCustom1To.Text = Session("Other1CaptionAct") & " To"
        End If
        If Session("Other2CaptionAct") IsNot Nothing AndAlso Session("Other2CaptionAct") <> String.Empty Then
            chkCustom2To.Text = Session("Other2CaptionAct") & " To"
        End If
        If Session("Other3CaptionAct") IsNot Nothing AndAlso Session("Other3CaptionAct") <> String.Empty Then
            chkCustom3To.Text = Session("Other3CaptionAct") & " To"
        End If
        If Session("Other4CaptionAct") IsNot Nothing AndAlso Session("Other4CaptionAct") <> String.Empty Then
            chkCustom4To.Text = Session("Other4CaptionAct") & " To"
        End If
        If Session("Other5CaptionAct") IsNot Nothing AndAlso Session("Other5CaptionAct") <> String.Empty Then
            chkCustom5To.Text = Session("Other5CaptionAct") & " To"
        End If
        If Session("Other6CaptionAct") IsNot Nothing AndAlso Session("Other6CaptionAct") <> String.Empty Then
            chkCustom6To.Text = Session("Other6CaptionAct") & " To"
        End If

        If Session("TECustomLabelFlag1") IsNot Nothing AndAlso Session("TECustomLabelFlag1") <> String.Empty Then
            chkChgFlag1.Text = "Change " & Session("TECustomLabelFlag1") & " To"
        End If

        If Session("TECustomLabelFlag2") IsNot Nothing AndAlso Session("TECustomLabelFlag2") <> String.Empty Then
            chkChgFlag2.Text = "Change " & Session("TECustomLabelFlag2") & " To"
        End If

        If Session("TECustomLabelFlag3") IsNot Nothing AndAlso Session("TECustomLabelFlag3") <> String.Empty Then
            chkChgFlag3.Text = "Change " & Session("TECustomLabelFlag3") & " To"
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the form's fields from session permission flags. Every block sets both
    ''' states except the approval block, which only disables, so approval controls keep their
    ''' markup default when the permission is granted.
    ''' </summary>
    Private Sub fp_SetTimeBatchChangeSecurity()

        If Session("giAllowBN_NB") = False Then
            rblBillableFlag.Enabled = False
        Else
            rblBillableFlag.Enabled = True
        End If

        If Session("giTEAllowMemo") = False Then
            txtTEMEMO.Enabled = False
            memoTimeStamp.Style.Add("enabled", "false")
        Else
            txtTEMEMO.Enabled = True
            memoTimeStamp.Style.Add("enabled", "true")
        End If

        If Session("gi_TEShowCustom_1") = True Then
            chkCustom1To.Enabled = True
            txtCustom1To.Enabled = True
        Else
            chkCustom1To.Enabled = False
            txtCustom1To.Enabled = False
        End If

        If Session("gi_TEShowCustom_2") = True Then
            chkCustom2To.Enabled = True
            txtCustom2To.Enabled = True
        Else
            chkCustom2To.Enabled = False
            txtCustom2To.Enabled = False
        End If

        If Session("gi_TEShowCustom_3") = True Then
            chkCustom3To.Enabled = True
            txtCustom3To.Enabled = True
        Else
            chkCustom3To.Enabled = False
            txtCustom3To.Enabled = False
        End If

        If Session("gi_TEShowCustom_4") = True Then
            chkCustom4To.Enabled = True
            txtCustom4To.Enabled = True
        Else
            chkCustom4To.Enabled = False
            txtCustom4To.Enabled = False
        End If

        If Session("gi_TEShowCustom_5") = True Then
            chkCustom5To.Enabled = True
            txtCustom5To.Enabled = True
        Else
            chkCustom5To.Enabled = False
            txtCustom5To.Enabled = False
        End If

        If Session("gi_TEShowCustom_6") = True Then
            chkCustom6To.Enabled = True
            txtCustom6To.Enabled = True
        Else
            chkCustom6To.Enabled = False
            txtCustom6To.Enabled = False
        End If

        If Session("gi_TEAllowMarkTimeAsXtra") = False Then
            chkExtraFlag.Enabled = False
            rblExtra.Enabled = False
        Else
            chkExtraFlag.Enabled = True
            rblExtra.Enabled = True
        End If

        ' The three tax fields are always shown, whatever the session settings.
        txtTax1To.Style.Add("display", "block")
        txtTax1To.Style.Add("visibility", "visible")
        chkTax1To.Visible = True

        txtTax2To.Style.Add("display", "block")
        txtTax2To.Style.Add("visibility", "visible")
        chkTax2To.Visible = True

        txtTax3To.Style.Add("display", "block")
        txtTax3To.Style.Add("visibility", "visible")
        chkTax3To.Visible = True


        ' Showing classification and editing it are separate settings: gi_TEShowClassification
        ' hides or shows the field, and giAllowClassificationTE makes it read-only and hides its
        ' list button.
        If Session("gi_TEShowClassification") = False Then
            txtClassification.Style.Add("display", "none")
            txtClassification.Style.Add("visibility", "hidden")
            chkClassifTo.Style.Add("display", "none")
        Else
            txtClassification.Style.Add("display", "block")
            txtClassification.Style.Add("visibility", "visible")
            chkClassifTo.Style.Add("display", "block")
        End If

        If Session("giAllowClassificationTE") = False Then
            txtClassification.ReadOnly = True
            SetVisibilityCssStyle(imgListClassification, False)
        Else
            txtClassification.ReadOnly = False
            SetVisibilityCssStyle(imgListClassification, True)
        End If

        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, eTimeEntrySubModuleAccess.ApproveTimeEntries) = False Then
            chkApproveFlag.Enabled = False
            rblApprovedFlag.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Wires the client-side behaviour. Typed text goes to GetItemsGeneral with an engine page and
    ''' the Session key of a table loaded in Page_Load, and list buttons call GetFullList with a
    ''' query string and the target box. Browser autocomplete is turned off so it does not overlap
    ''' the custom match list.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        Dim fs_PrevPageEmpID As String = ViewState("fs_PrevPageEmpID")
        Dim fs_PrevPageProjectID As String = ViewState("fs_PrevPageProjectID")

        txtEmpID.Attributes.Add("autocomplete", "off")
        txtEmpID.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','TcSVEmpVenTableAJAX',false);skipWarning=true;")
        txtEmpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpID');")
        ' The employee full list receives the permission flags plus the calling page's employee
        ' and project IDs, URL-encoded because they are user data placed inside a query string.
        ' flts reflects chkFilters at the moment the page was built.
        imgListEmployee.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtEmpID&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & HttpUtility.UrlEncode(fs_PrevPageEmpID) & "&CRul=True" & "&cPID=" & HttpUtility.UrlEncode(fs_PrevPageProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpID" & "&flts=" & chkFilters.Checked & "&ProjMngr=" & Session("gi_TEAllow_RUD_ProjMgrOnly") & "','divFullList','txtEmpID',false)")
        txtProjID.Attributes.Add("autocomplete", "off")
        txtProjID.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TcSVProjectTableAJAX',false);skipWarning=true;")
        txtProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjID');")
        imgListProj.Attributes.Add("onClick", "javascript:GetFullList('txtBx=2&ReqObj=2&reqtextbxName=txtProjID&PCEmpMNGR=False&status=1&CRul=False&flts=True','divFullList','txtProjID');")
        txtActivityIDTo.Attributes.Add("autocomplete", "off")
        txtActivityIDTo.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Act_Engine.aspx?','TcSVActivityTableAJAX',false);skipWarning=true;")
        txtActivityIDTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivityIDTo');")
        imgListActivity.Attributes.Add("onClick", "javascript:GetFullList('txtBx=3&ReqObj=2&reqtextbxName=txtActivityIDTo&PCEmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtActivityIDTo');")
        txtClassification.Attributes.Add("autocomplete", "off")
        ' Classification reuses the activity engine page, but reads the "Classification" table
        ' stored in Session by Page_Load.
        txtClassification.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Act_Engine.aspx?','Classification',false);skipWarning=true;")
        txtClassification.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClassification');")
        imgListClassification.Attributes.Add("onclick", "javascript:GetFullList('txtBx=31&ReqObj=1&reqtextbxName=txtClassification&flts=True&ShowSupervisor=False&Entrytype=TE','divFullList','txtClassification');")
        txtInvoiceNo.Attributes.Add("autocomplete", "off")
        ' The invoice box reads Session("InvoiceList"), which exists only when a project came from
        ' the calling page; otherwise these controls are hidden.
        txtInvoiceNo.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','InvoiceList',false);skipWarning=true;")
        txtInvoiceNo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtInvoiceNo');")
        ' Scopes the invoice full list to the calling page's project through cPID.
        imgListInvoiceNo.Attributes.Add("onclick", "javascript:GetFullList('txtBx=35&ReqObj=PROJECTINVOICES&reqtextbxName=txtInvoiceNo&cPID=" & HttpUtility.UrlEncode(fs_PrevPageProjectID) & "&flts=True&ShowSupervisor=False','divFullList','txtInvoiceNo');")
        ' Rate boxes are checked as numbers and trimmed to the global rate decimals as they lose
        ' focus. The server still assigns the raw trimmed text to the entry.
        txtCostRate.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate')")
        txtBillRateTo.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate')")
        ' Tax boxes remember their value on focus so RestorePreviousTax can put it back on blur.
        txtTax1To.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this)")
        txtTax1To.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        txtTax2To.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this)")
        txtTax2To.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        txtTax3To.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this)")
        txtTax3To.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        ' The 100-character limit applied in the browser matches the truncation fp_SaveClick
        ' applies when description edits are allowed.
        txtDescTo.Attributes.Add("onblur", "javascript:checklength(this, '100');CleanStringTimeExpense(this);")
        ' The class list writes the chosen ID into hdnClassID, which fp_SaveClick reads when
        ' chkClassTE is checked.
        lstClass.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=TEELClass&ReqObj=0&reqtextbxName=txtClass&flts=false','divFullList','txtClass',false,'hdnClassID',1);")

    End Sub

    ''' <summary>
    ''' Response.Redirect with a single argument ends the response, so nothing after a call to this
    ''' method runs.
    ''' </summary>
    Private Sub fp_Retrun()
        Response.Redirect(Session("ReturnURL"))
    End Sub

    ''' <summary>
    ''' Reached only when Page_Load's check on the posted event source did not already redirect.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_Retrun()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveClick()
    End Sub

    ''' <summary>
    ''' Walks the selected entries and saves each one. All updates succeed → silent success message;
    ''' at least one fails → an alert listing generic reasons plus any messages the entries
    ''' returned. Work happens in three stages: shared values computed once (ID filter, WUD factor,
    ''' invoice transaction), a per-entry loop that loads, filters and edits each entry, and a final
    ''' WUD pass over the invoice.
    ''' </summary>
    Private Sub fp_SaveClick()
        Dim l_sSQL As String
        Dim bUpdated As Boolean
        Dim lb_AllUpdated As Boolean = True
        Dim SortedTypeField As String
        Dim l_TransactionID As String
        Dim wud_PercentageFactor As Double
        Dim ls_TEDateTo As String = txtDateTo.Text.Trim
        Dim ls_TEEmployeeTo As String = txtEmpID.Text.Trim
        Dim ls_TEActivityTo As String = txtActivityIDTo.Text.Trim
        Dim ls_TEProjectTo As String = txtProjID.Text.Trim
        Dim ls_TEDescriptionTo As String = txtDescTo.Text.Trim
        ' The memo is cleaned once here and cleaned again when assigned to an entry.
        Dim ls_TEMemoTo As String = gf_CleanString(txtTEMEMO.Text.Trim)

        bUpdated = False
        SortedTypeField = ""
        l_TransactionID = ""
        l_sSQL = Nothing
        Dim boolMemoExists As Boolean = False
        Dim strTEList As String = ""

        Dim bTELinkedToAP As Boolean
        bTELinkedToAP = False
        ' arrTEIDs is Nothing on a postback until restored from ViewState.
        If Not ViewState("TEIDs") Is Nothing Then arrTEIDs = ViewState("TEIDs")
        Dim l_sTEIDString As String = ""
        Dim l_strLinkedTEExcludeLabels As String = ""
        Dim l_iLoop As Integer
        Dim l_eachTEID As String
        Dim l_Factor As String
        Dim l_Decimal As Decimal
        ' Builds an OR filter over the selected IDs, skipping blank elements. For SQL, IDs "a" and
        ' "b" become "TEID='a' OR TEID='b'". For Access each ID must parse as a GUID and is
        ' written as a guid literal; Guid.Parse throws on anything else.
        If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
            For l_iLoop = 0 To arrTEIDs.Length - 1
                If arrTEIDs(l_iLoop).ToString.Trim = "" Then
                    Continue For
                ElseIf l_sTEIDString = "" Then
                    l_sTEIDString += "TEID='" & arrTEIDs(l_iLoop).ToString.Replace("'", "''") & "'"
                Else
                    l_sTEIDString += " OR TEID='" & arrTEIDs(l_iLoop).ToString.Replace("'", "''") & "'"
                End If
            Next l_iLoop
        Else
            For l_iLoop = 0 To arrTEIDs.Length - 1
                If arrTEIDs(l_iLoop).ToString.Trim = "" Then
                    Continue For
                ElseIf l_sTEIDString = "" Then
                    l_sTEIDString += "TEID={guid {" & Guid.Parse(arrTEIDs(l_iLoop).ToString).ToString & "}}"
                Else
                    l_sTEIDString += " OR TEID={guid {" & Guid.Parse(arrTEIDs(l_iLoop).ToString).ToString & "}}"
                End If
            Next l_iLoop
        End If
        ' The sum of hours × bill rate across the selection is used only to turn a fixed WUD
        ' amount into a percentage.
        l_sTEIDString = "SELECT SUM(TEHours*TEBillRAte) FROM TimeEntry WHERE  " & l_sTEIDString
        l_Factor = ""
        If chkWUD.Checked = True Then
            l_Factor = IIf(txtWUDBy.Text.Trim = "", "0", txtWUDBy.Text.Trim)
            If l_Factor.EndsWith("%") Then
                l_Factor = l_Factor.Replace("%", "")
                wud_PercentageFactor = Convert.ToDouble(l_Factor)
            Else
                l_Decimal = Nothing
                l_Decimal = gf_ExecuteQueryScalar(l_sTEIDString, Session("cnGlobal"))
                If l_Decimal > 0 Then
                    wud_PercentageFactor = Convert.ToDouble(100 / l_Decimal) * Convert.ToDouble(l_Factor)
                Else
                    wud_PercentageFactor = 100
                End If
            End If
        End If
        ' Turns the percentage into a multiplier: 10 becomes 1.1, an unchecked box leaves 0 and
        ' gives 1.0, and the fallback 100 gives 2.0. The result is applied only when chkWUD is
        ' checked.
        wud_PercentageFactor = wud_PercentageFactor / 100
        wud_PercentageFactor += 1
        Dim l_TransactionInvNum As String = ""
        If chkInvoiceNo.Checked = True AndAlso txtInvoiceNo.Text.Trim <> "" _
            AndAlso ViewState("fs_PrevPageProjectID") <> "" Then
            ' Resolves the typed invoice number to its transaction ID, limited to the calling
            ' page's project and to transactions with no PayID. Appending "" turns a Nothing
            ' result into an empty string, so an unknown invoice simply attaches nothing.
            l_TransactionInvNum = gf_ExecuteQueryScalar("SELECT TransactionID FROM TransactionTable WHERE PayID IS NULL AND ProjectID='" & CStr(ViewState("fs_PrevPageProjectID")).Replace("'", "''") & "' AND TransactionInvNum='" & txtInvoiceNo.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal")) & ""
        End If
        ' The upper bound Length - 2 leaves out the final split element, which is whatever follows
        ' the last separator. At the top of each later pass, lb_AllUpdated records whether the
        ' previous entry failed; the last entry's outcome is checked after the loop through
        ' bUpdated.
        For l_iLoop = 0 To arrTEIDs.Length - 2
            If l_iLoop > 0 AndAlso bUpdated = False Then lb_AllUpdated = False
            bUpdated = False

            ' A fresh entry object is built for every ID so that values from one entry cannot
            ' carry over to the next.
            Dim objTimeEntry As BQWS_TimeEntry.TimeEntry = Nothing
            If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                objTimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                objTimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If


            objTimeEntry.TEID = arrTEIDs(l_iLoop)
            l_eachTEID = arrTEIDs(l_iLoop)
            ' The AP link blocks changes to activity, cost rate and overtime further down.
            bTELinkedToAP = gf_TEELLinkedToAP(l_eachTEID, "")
            ' Needed only when the billable flag is being changed without a new project. It finds
            ' the project (from the calling page, or else the entry's own) and reads its
            ' ProjectConType into l_TransactionID. The billable block later compares that value
            ' with OVERHEAD and MARKETING.
            If ls_TEProjectTo = "" AndAlso chkBillableFlag.Checked = True Then
                If ViewState("fs_PrevPageProjectID") & "" = "" Then
                    If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                        l_sTEIDString = "SELECT ProjectID FROM TimeEntry WHERE TEID = '{" & objTimeEntry.TEID.Replace("'", "''") & "}';"
                    Else
                        l_sTEIDString = "SELECT ProjectID FROM TimeEntry WHERE TEID = {guid {" & Guid.Parse(objTimeEntry.TEID).ToString & "}};"
                    End If
                    SortedTypeField = gf_ExecuteQueryScalar(l_sTEIDString, System.Web.HttpContext.Current.Session("cnGlobal"))
                Else
                    SortedTypeField = ViewState("fs_PrevPageProjectID")
                End If
                l_sTEIDString = "SELECT ProjectConType FROM Project WHERE ProjectID = '" & SortedTypeField.Replace("'", "''") & "';"
                l_TransactionID = gf_ExecuteQueryScalar(l_sTEIDString, System.Web.HttpContext.Current.Session("cnGlobal"))
            End If
            ' An entry whose details cannot be loaded is skipped and counts as not updated.
            If objTimeEntry.GetTimeEntryDetails("") = False Then Continue For
            Dim tei As String = ""
            ' Sorts the entry into one of three paths. An AP link gives "VendorBIllPaidEntry". A
            ' non-empty TransactionID gives "BilledEntry" and takes precedence. Anything else
            ' takes the full edit path. The first two paths may change only the description and
            ' memo.
            ViewState("TELinkedToAP") = gf_TEELLinkedToAP(objTimeEntry.TEID, "")
            If ViewState("TELinkedToAP") = True Then
                tei = "VendorBIllPaidEntry"
            End If
            If Not String.IsNullOrEmpty(objTimeEntry.TransactionID) Then tei = "BilledEntry"
            If tei = "VendorBIllPaidEntry" Then

                If chkDescTo.Checked = True AndAlso txtDescTo.Text <> "" Then objTimeEntry.Description = ls_TEDescriptionTo.Trim()
                If chkMemo.Checked = True AndAlso txtTEMEMO.Text <> "" Then objTimeEntry.Memo = gf_CleanString(ls_TEMemoTo)
            ElseIf tei = "BilledEntry" Then
                If chkDescTo.Checked = True AndAlso txtDescTo.Text <> "" Then objTimeEntry.Description = ls_TEDescriptionTo.Trim()
                If chkMemo.Checked = True AndAlso txtTEMEMO.Text <> "" Then objTimeEntry.Memo = gf_CleanString(ls_TEMemoTo)
            Else

                ' The rule check needs a memo. When none was typed, the entry's existing memo
                ' stands in so that a memo-required rule does not reject an entry that already has
                ' one.
                Dim ls_TEMemoRule As String = ls_TEMemoTo
                If String.IsNullOrWhiteSpace(ls_TEMemoRule) Then

                    ls_TEMemoRule = objTimeEntry.Memo
                End If
                ' A custom-field validation failure leaves the whole method with no message.
                ' Entries saved in earlier passes stay saved.
                If objCustomUITimeEntry.ValidateOtherFieldsForTypes(Page) = False Then
                    Exit Sub
                End If
                Dim objTimeEntryRules As BQWS_TimeEntry.TimeEntry = Nothing

                ' Any rule message skips this entry. The message is not added to strTEList, so the
                ' user sees only the generic reasons.
                l_sSQL = gf_CheckTimeEntryRules(objTimeEntryRules, ls_TEDateTo, ls_TEEmployeeTo, ls_TEActivityTo, objTimeEntry.aHours, ls_TEProjectTo, ls_TEDescriptionTo, ls_TEMemoRule, "")
                If l_sSQL <> "" Then
                    Continue For
                End If
                ' The entry is skipped when BillStatus is "L", and also by the permission checks
                ' below that depend on TransactionID and ApprovalStatus. Each skip leaves bUpdated
                ' False, which marks the whole batch as partly failed.
                If objTimeEntry.BillStatus = "L" Then Continue For
                If Session("gi_TEAllowBilledEdit") = False Then
                    If objTimeEntry.TransactionID <> "" Then
                        bUpdated = False
                        Continue For
                    End If
                End If
                If Session("gi_TEAllowPostedEdit") = False Then
                    If objTimeEntry.ApprovalStatus = 2 Then
                        bUpdated = False
                        Continue For
                    End If
                End If
                If objTimeEntry.ApprovalStatus = 1 OrElse objTimeEntry.ApprovalStatus = 3 Then
                    If Session("giAllowEditSubmittedTE") = False Then
                        bUpdated = False
                        Continue For
                    End If
                End If
                objTimeEntry.FromBatchChange = True
                ' Re-read for every entry; an empty setting falls back to "0.25". The value is
                ' converted to the global decimal format before CDec parses it.
                Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", "0.25", False, ""))
                If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
                objTimeEntry.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
                ' An empty setting is treated as "0", meaning off; any other integer means on.
                ' CInt throws if the setting is not an integer.
                Dim lsApplyToBHoursOnly As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
                If lsApplyToBHoursOnly = "" Then lsApplyToBHoursOnly = "0"
                If CInt(lsApplyToBHoursOnly) = 0 Then
                    objTimeEntry.EvaluateApplyToBHoursOnly = False
                Else
                    objTimeEntry.EvaluateApplyToBHoursOnly = True
                End If
                ' Classification is resolved in order of precedence: the value from
                ' gf_CheckSFSClassification, then gf_GetClassification, then the typed text. Each
                ' later source is used only while the result is still empty.
                If Session("giAllowClassificationTE") = True Then
                    If chkClassifTo.Checked Then
                        objTimeEntry.TEClassification = gf_CheckSFSClassification(ls_TEProjectTo, ls_TEActivityTo, ls_TEEmployeeTo)

                        If objTimeEntry.TEClassification = "" Then objTimeEntry.TEClassification = gf_GetClassification(objTimeEntry.TEClassification, ls_TEProjectTo, ls_TEEmployeeTo)

                        If objTimeEntry.TEClassification = "" Then objTimeEntry.TEClassification = txtClassification.Text.Trim
                    End If
                End If

                ' Each field below changes only when its check box is ticked and its box is not
                ' empty. Employee and project must also already exist, or the entry keeps its
                ' current value.
                If chkDateTo.Checked = True AndAlso ls_TEDateTo <> "" Then objTimeEntry.TEDate = CDate("#" & ls_TEDateTo & "#")
                If chkEmpID.Checked = True AndAlso txtEmpID.Text <> "" Then
                    If gf_IsEmployeeExists(ls_TEEmployeeTo) Then objTimeEntry.EmployeeID = ls_TEEmployeeTo.Trim()
                End If
                If chkProjID.Checked = True AndAlso txtProjID.Text <> "" Then
                    If gf_IsProjectExists(ls_TEProjectTo) Then objTimeEntry.ProjectID = ls_TEProjectTo.Trim()
                End If
                If chkDescTo.Checked = True AndAlso txtDescTo.Text <> "" Then objTimeEntry.Description = ls_TEDescriptionTo.Trim()
                If chkMemo.Checked = True AndAlso txtTEMEMO.Text <> "" Then objTimeEntry.Memo = gf_CleanString(ls_TEMemoTo)
                ' A ticked tax box with text sets that tax; a ticked empty box assigns 1234567890;
                ' an unticked box keeps the loaded value. The flag then becomes 0 when all three
                ' taxes are 0, or all three equal 1234567890, and -1 otherwise. For example, Tax1
                ' = 5 with the others at 0 gives -1.
                If chkTax1To.Checked = True Then
                    If txtTax1To.Text <> "" Then
                        objTimeEntry.Tax1 = Me.txtTax1To.Text.Trim()
                    Else
                        objTimeEntry.Tax1 = 1234567890
                    End If
                End If
                If chkTax2To.Checked = True Then
                    If txtTax2To.Text <> "" Then
                        objTimeEntry.Tax2 = Me.txtTax2To.Text.Trim()
                    Else
                        objTimeEntry.Tax2 = 1234567890
                    End If
                End If
                If chkTax3To.Checked = True Then
                    If txtTax3To.Text <> "" Then
                        objTimeEntry.Tax3 = Me.txtTax3To.Text.Trim()
                    Else
                        objTimeEntry.Tax3 = 1234567890
                    End If
                End If
                If objTimeEntry.Tax1 = 0 And objTimeEntry.Tax2 = 0 And objTimeEntry.Tax3 = 0 Then
                    objTimeEntry.TimeEntryTaxFlag = 0
                ElseIf (objTimeEntry.Tax1 = 1234567890 And objTimeEntry.Tax2 = 1234567890 And objTimeEntry.Tax3 = 1234567890) Then
                    objTimeEntry.TimeEntryTaxFlag = 0
                Else
                    objTimeEntry.TimeEntryTaxFlag = -1
                End If

                ' Changing the activity also resets Billable from the activity's ActivityBillable
                ' column (DBNull gives 0). The billable-flag block below runs later, so an
                ' explicit billable choice overrides this.
                If chkActivityIDTo.Checked = True AndAlso txtActivityIDTo.Text.Trim <> "" AndAlso bTELinkedToAP = False Then
                    If gf_IsActivityExists(ls_TEActivityTo.Trim()) Then
                        objTimeEntry.ActivityID = ls_TEActivityTo.Trim()
                        objTimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Activity WHERE ActivityID='" & Me.txtActivityIDTo.Text.Trim.Replace("'", "''") & "'", 0, 10, 10, False)
                        If Not IsDBNull(objTimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")) Then
                            objTimeEntry.Billable = objTimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
                        Else
                            objTimeEntry.Billable = 0
                        End If
                    End If
                End If
                ' The employee and project rows are loaded onto the entry only when a valid change
                ' is requested; otherwise the entry keeps what GetTimeEntryDetails loaded.
                If chkEmpID.Checked = True AndAlso txtEmpID.Text.Trim <> "" AndAlso gf_IsEmployeeExists(txtEmpID.Text.Trim) Then
                    objTimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Me.txtEmpID.Text.Trim.Replace("'", "''") & "'", 0, 10, 10, False)
                End If
                If chkProjID.Checked = True AndAlso txtProjID.Text.Trim <> "" AndAlso gf_IsProjectExists(txtProjID.Text.Trim) Then
                    objTimeEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Me.txtProjID.Text.Trim.Replace("'", "''") & "'", 0, 10, 10, False)
                End If
                ' With description-edit permission, this repeats the earlier assignment but
                ' truncates to 100 characters first. It also writes an empty description when the
                ' box is blank, which the earlier line does not do.
                If Session("gi_TEAllowDescriptionEdit") = True AndAlso chkDescTo.Checked = True Then
                    If txtDescTo.Text <> String.Empty AndAlso txtDescTo.Text.Length > 100 Then
                        txtDescTo.Text = txtDescTo.Text.Substring(0, 100)
                    End If
                    objTimeEntry.Description = txtDescTo.Text.Trim()
                End If
                If chkBillRateTo.Checked = True AndAlso txtBillRateTo.Text <> "" Then objTimeEntry.BillRate = Me.txtBillRateTo.Text.Trim()

                ' Cost rate is left alone on AP-linked entries, while bill rate above is not.
                If chkCostRate.Checked = True AndAlso bTELinkedToAP = False AndAlso txtCostRate.Text <> "" Then
                    objTimeEntry.CostRate = Me.txtCostRate.Text.Trim()
                End If
                ' The radio values must convert to Boolean: "True" or a non-zero number gives
                ' True. The same conversion drives the extra, approval, billed-status, flag and
                ' memo-on-invoice blocks below.
                If Session("gi_TEAllow_OT") = True AndAlso chkOTFlag.Checked = True AndAlso bTELinkedToAP = False AndAlso rblOT.SelectedValue <> "" Then
                    If rblOT.SelectedItem.Value Then
                        objTimeEntry.IsOverTime = True
                    Else
                        objTimeEntry.IsOverTime = False
                    End If

                End If
                ' Without a new project, a request to make the entry billable is overturned when
                ' the project's contract type is OVERHEAD or MARKETING (compared in upper case). A
                ' new project typed in the form bypasses this check.
                If chkBillableFlag.Checked = True AndAlso rblBillableFlag.SelectedValue <> "" Then
                    If rblBillableFlag.SelectedValue = True Then
                        objTimeEntry.Billable = True
                    Else
                        objTimeEntry.Billable = False
                    End If
                    If ls_TEProjectTo = "" Then
                        If objTimeEntry.Billable = True AndAlso (l_TransactionID.ToUpper() = "OVERHEAD" OrElse l_TransactionID.ToUpper() = "MARKETING") Then
                            objTimeEntry.Billable = False
                        End If
                    End If
                End If
                If chkExtraFlag.Checked = True AndAlso rblExtra.SelectedValue <> "" Then
                    If rblExtra.SelectedItem.Value Then
                        objTimeEntry.ExtraWork = -1
                    Else
                        objTimeEntry.ExtraWork = 0
                    End If
                End If
                If chkApproveFlag.Checked = True AndAlso rblApprovedFlag.SelectedValue <> "" Then
                    If rblApprovedFlag.SelectedItem.Value Then
                        objTimeEntry.IsApproved = -1
                    Else
                        objTimeEntry.IsApproved = 0
                    End If
                End If
                ' Setting billed status to yes gives "P" only if IsApproved is -1, which the
                ' approval block just above may have set in this same pass; the order of these
                ' blocks matters. Setting it to no always gives "N".
                If chkBilledStatusFlag.Checked = True AndAlso rblBilledStatus.SelectedValue <> "" Then
                    If rblBilledStatus.SelectedItem.Value Then
                        If objTimeEntry.IsApproved = -1 Then objTimeEntry.BillStatus = "P"
                    Else
                        objTimeEntry.BillStatus = "N"
                    End If
                End If
                If chkChgFlag1.Checked = True AndAlso rblFlag1.SelectedValue <> "" Then
                    If rblFlag1.SelectedItem.Value Then
                        objTimeEntry.Flag1 = -1
                    Else
                        objTimeEntry.Flag1 = 0
                    End If
                End If
                If chkChgFlag2.Checked = True AndAlso rblFlag2.SelectedValue <> "" Then
                    If rblFlag2.SelectedItem.Value Then
                        objTimeEntry.Flag2 = -1
                    Else
                        objTimeEntry.Flag2 = 0
                    End If
                End If
                If chkChgFlag3.Checked = True AndAlso rblFlag3.SelectedValue <> "" Then
                    If rblFlag3.SelectedItem.Value Then
                        objTimeEntry.Flag3 = -1
                    Else
                        objTimeEntry.Flag3 = 0
                    End If
                End If

                If chkSetMemoOnInvoice.Checked = True AndAlso rblSetMemoOnInvoice.SelectedValue <> "" Then
                    If rblSetMemoOnInvoice.SelectedItem.Value Then
                        objTimeEntry.ShowMemoOnInvoice = True
                    Else
                        objTimeEntry.ShowMemoOnInvoice = False
                    End If
                End If

                objTimeEntry.FirstDayOfWeek = Session("FirstDayOfWeek")
                ' When HasCustomField1 is "True", the first custom value is written to TEOther1 as
                ' well as to Other1.
                If Session("HasCustomField1") = "True" Then
                    If chkCustom1To.Checked = True AndAlso txtCustom1To.Text <> "" Then objTimeEntry.TEOther1 = Me.txtCustom1To.Text.Trim
                End If
                If chkCustom1To.Checked = True AndAlso txtCustom1To.Text <> "" Then objTimeEntry.Other1 = Me.txtCustom1To.Text.Trim()
                If chkCustom2To.Checked = True AndAlso txtCustom2To.Text <> "" Then objTimeEntry.Other2 = Me.txtCustom2To.Text.Trim()
                If chkCustom3To.Checked = True AndAlso txtCustom3To.Text <> "" Then objTimeEntry.Other3 = Me.txtCustom3To.Text.Trim()
                If chkCustom4To.Checked = True AndAlso txtCustom4To.Text <> "" Then objTimeEntry.Other4 = Me.txtCustom4To.Text.Trim()
                If chkCustom5To.Checked = True AndAlso txtCustom5To.Text <> "" Then objTimeEntry.Other5 = Me.txtCustom5To.Text.Trim()
                If chkCustom6To.Checked = True AndAlso txtCustom6To.Text <> "" Then objTimeEntry.Other6 = Me.txtCustom6To.Text.Trim()
                ' The same multiplier from before the loop goes to every entry on the full edit
                ' path.
                If chkWUD.Checked = True Then
                    objTimeEntry.WUD = wud_PercentageFactor
                End If
                ' Only entries whose ApprovalStatus is 2 are attached to the invoice and given
                ' BillStatus "P". boolMemoExists marks that fp_Update_WUD must run after the loop.
                If l_TransactionInvNum <> "" Then
                    If objTimeEntry.ApprovalStatus = 2 Then
                        objTimeEntry.TransactionID = l_TransactionInvNum
                        objTimeEntry.BillStatus = "P"
                        'Update WUD for Same Project and Unapproved Transactions.
                        boolMemoExists = True ' IMP : Flag to indicate if WUD needs to be recalculated.
                    Else
                        bUpdated = False
                    End If
                End If
                ' hdnClassID is filled by the class full list wired in fp_ControlAttributes.
                If chkClassTE.Checked = True AndAlso hdnClassID.Value <> String.Empty Then
                    objTimeEntry.ClassID = hdnClassID.Value.Trim()
                End If
            End If
            ' All three paths reach this save; the entry's own hours are passed back unchanged.
            Dim l_HoursTe As Double
            l_HoursTe = objTimeEntry.aHours()
            bUpdated = objTimeEntry.UpdateTimeEntry(l_HoursTe)
            ' ErrorMessage is preferred over ReturnMessage. Messages are joined with a literal
            ' "\n" because the text ends up in a JavaScript alert string.
            If bUpdated = False Then
                If objTimeEntry.ErrorMessage = "" Then
                    If objTimeEntry.ReturnMessage <> "" Then strTEList &= If(strTEList = "", "", "\n") & objTimeEntry.ReturnMessage
                Else
                    strTEList &= If(strTEList = "", "", "\n") & objTimeEntry.ErrorMessage
                End If
            End If
        Next l_iLoop
        ' The batch counts as successful only if every entry saved: earlier failures are recorded
        ' in lb_AllUpdated, and the last entry's result is still in bUpdated.
        If lb_AllUpdated = False Then bUpdated = False
        ' Runs once for the whole batch, and only when at least one entry was attached to the
        ' invoice. Guid.Parse throws if the stored transaction ID is not a GUID.
        If boolMemoExists = True AndAlso l_TransactionInvNum <> "" Then
            fp_Update_WUD(Guid.Parse(l_TransactionInvNum), txtInvoiceNo.Text, chkRecalWUD.Checked)
        End If
        If bUpdated = False Then
            Dim l_strMessage As String = String.Empty
            ' The reasons are generic because most skips above record no message; any specific
            ' messages gathered from failed saves are appended as item 7.
            l_strMessage = "Some of the time entries were not updated due to the following reason(s):\n\n"
            l_strMessage += "1. They were linked to " & Session("VNDRCustonLabel") & " bill(s) or\n"
            l_strMessage += "2. They were Billed/Approved or\n"
            l_strMessage += "3. May have time entry date prior to the closing date or\n"
            l_strMessage += "4. May have DCAA restriction or\n"
            l_strMessage += "5. Do not have proper permission to update or\n"
            l_strMessage += "6. Memo is required."
            If strTEList <> "" Then l_strMessage = l_strMessage & "\n7. " & strTEList & ""
            Alert.Show(l_strMessage, "", False, "", Me.Page.Title)
        Else
            ' Registered as a client script block so the success message shows after the postback
            ' page loads.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated succesfully','MID'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Runs after the click events, so custom fields are rebuilt and rendered on every request,
    ''' including the one that saved.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        objCustomUITimeEntry.CreateCustomList(False)
        objCustomUITimeEntry.RenderCustomFields("")
        ' The memo timestamp is inserted by the browser using the session's short date-time
        ' pattern.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtTEMEMO','" & Session("ShortDateTimePattern") & "');")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Time_Entry_Batch_Change.htm',false)")
        chkInvoiceNo.Attributes.Add("OnClick", "javascript:ShowRecalWUD(this)")
        ' Rates typed for WUD are normalised in the browser to the global number of rate decimals.
        txtWUDBy.Attributes.Add("onblur", "javascript:RatesEdited('" & txtWUDBy.ClientID & "','" & gs_DecimalPlacesForRates & "');")
    End Sub

    ''' <summary>
    ''' Numbers the invoice's time entry lines and sets their WUD factor. Without recalculation,
    ''' numbering continues after the current maximum (max 4 gives 5, 6, …), only entries with no
    ''' line number are touched, and WUD is set to 1. With recalculation, all entries are renumbered
    ''' from 1 in CreatedOn order, and WUD becomes the invoice total divided by the current billable
    ''' amount.
    ''' </summary>
    Private Sub fp_Update_WUD(ByVal l_TransactionID As Guid, ByVal l_Invoice_number As String, ByVal pReCalcWUD As Boolean)
        Dim dt As DataTable
        Dim l_LineNumber As Integer
        Dim l_UpdateLineNumber As Integer
        Dim l_sSql As String
        Dim l_WUDFactor As Decimal
        Dim l_PreviousBillableAmount As Decimal
        'If 'Linenumber is already numbered in the transaction then don't update the WUD
        If pReCalcWUD <> True Then
            ' The maximum existing line number is read only when not recalculating, so new lines
            ' are added after those already on the invoice.
            l_sSql = "SELECT MAX(LineNumber) FROM TimeEntry WHERE "
            If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                l_sSql = l_sSql & "TransactionID = '" & l_TransactionID.ToString & "';"
            Else
                l_sSql = l_sSql & "TransactionID = {guid {" & l_TransactionID.ToString & "}};"
            End If
            l_LineNumber = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"), True)
            l_UpdateLineNumber = l_LineNumber + 1
        Else
            l_UpdateLineNumber = 1
        End If
        ' The invoice total includes service tax, matching the tax-inclusive billable sum computed
        ' next.
        l_sSql = "SELECT SUM(ServiceAmt + ServiceTaxAmt) FROM TransactionTable WHERE "
        If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
            l_sSql = l_sSql & "TransactionID = '" & l_TransactionID.ToString & "';"
        Else
            l_sSql = l_sSql & "TransactionID = {guid {" & l_TransactionID.ToString & "}};"
        End If
        Dim l_TotalInvoiceAmount As Decimal
        If pReCalcWUD = True Then
            l_TotalInvoiceAmount = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"), True)
        End If

        ' Sums billable amounts including the three tax percentages, rounding each row to
        ' gs_DecimalPlaces on SQL or formatting it with gs_NumberFormat on Access. Only rows with
        ' TEBill = -1 are counted.
        If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
            l_sSql = "SELECT "
            l_sSql = l_sSql & "SUM(ROUND(CAST(TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
            l_sSql = l_sSql & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & gs_DecimalPlaces & ")) AS AmtBillable "
            l_sSql = l_sSql & "FROM TimeEntry WHERE (TimeEntry.TEBill = -1) AND "
            l_sSql = l_sSql & "TransactionID = '" & l_TransactionID.ToString & "';"
        Else
            l_sSql = "SELECT "
            l_sSql = l_sSql & "SUM(FORMAT(TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
            l_sSql = l_sSql & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & gs_NumberFormat & "')) AS AmtBillable "
            l_sSql = l_sSql & "FROM TimeEntry WHERE (TimeEntry.TEBill = -1) AND "
            l_sSql = l_sSql & "TransactionID = {guid {" & l_TransactionID.ToString & "}};"
        End If
        If pReCalcWUD = True Then
            l_PreviousBillableAmount = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"), True)
        End If
        If pReCalcWUD = True Then

            ' For example, an invoice total of 1100 against a billable sum of 1000 gives a factor
            ' of 1.1. A billable sum of 0 falls back to 1, so there is no division by zero.
            If l_PreviousBillableAmount = 0 Then
                l_WUDFactor = 1
            Else
                l_WUDFactor = l_TotalInvoiceAmount / l_PreviousBillableAmount
            End If

        Else
            l_WUDFactor = 1
        End If
        ' A recalculation selects every entry on the transaction; otherwise only entries with a
        ' null or zero LineNumber are selected. Ordering by CreatedOn keeps the numbering stable.
        If pReCalcWUD = True Then
            l_sSql = "SELECT TEID FROM TimeEntry WHERE "
        Else
            l_sSql = "SELECT TEID FROM TimeEntry WHERE (LineNumber IS NULL or LineNumber = 0) AND "
        End If

        If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
            l_sSql = l_sSql & "TransactionID = '" & l_TransactionID.ToString & "' "
        Else
            l_sSql = l_sSql & "TransactionID = {guid {" & l_TransactionID.ToString & "}} "
        End If
        l_sSql = l_sSql & "ORDER BY CreatedOn;"
        dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), l_sSql, True)
        If dt IsNot Nothing Then
            Dim i As Integer = 0
            For i = 0 To dt.Rows.Count - 1

                ' Each row is written with its own line number, the shared factor and a UTC
                ' LastUpdated time, using a quoted string for SQL and a #date# literal for Access.
                l_sSql = "UPDATE TimeEntry SET LineNumber = " & l_UpdateLineNumber & ", WUD = " & gf_CleanNumber(l_WUDFactor) & ","
                If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                    l_sSql = l_sSql & " LastUpdated= '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    l_sSql = l_sSql & "  WHERE TEID = '" & dt.Rows(i).Item("TEID").ToString & "';"
                Else
                    l_sSql = l_sSql & " LastUpdated= #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    l_sSql = l_sSql & "  WHERE TEID = {guid {" & dt.Rows(i).Item("TEID").ToString & "}};"
                End If
                ' The line number advances only after a successful write. An exception is
                ' rethrown, which stops the remaining rows and propagates out of fp_SaveClick
                ' after the entries have already been saved.
                Try
                    gf_ExecuteQuery(Session("cnGlobal"), l_sSql)
                    l_UpdateLineNumber = l_UpdateLineNumber + 1
                Catch ex As Exception
                    Throw
                End Try
            Next
        End If
    End Sub

End Class
