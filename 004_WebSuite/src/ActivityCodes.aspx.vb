' Lists activity records from the Activity table in a paged data grid and edits one record at a
' time in a panel. New records are inserted through a data adapter, existing ones are changed with
' a built UPDATE statement, and deletes go through a confirmation panel. Page_Init hands six
' custom text boxes to a custom-fields helper. On the first request, Page_Load checks the session
' and permissions, then loads security flags, custom labels and per-user settings before binding
' the grid. State is shared through Session keys (permission flags, labels, the selected record's
' values) and ViewState (mode, pending action, selected ID). Because of this, fp_UpdateSessionVars
' must run before fp_fillControls, and fp_FillAccountCombos before fp_initializeControlValues.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Text
Imports WebSuite.clsSearch
Imports System.Web
''' <summary>
''' A new instance is built for every request, so the private fields below hold values for one
''' request only; anything that must survive a postback is kept in Session or ViewState instead.
''' </summary>
Public Class ActivityCodes
    Inherits BasePage
    ''' <summary>
    ''' Record cap that BindGrid passes to gf_GetDataTable. It is assigned only in
    ''' fp_GetActivitySettings, which runs on the first request, so on later postbacks BindGrid
    ''' passes the Integer default of zero.
    ''' </summary>
    Private fs_MaxRecords As Integer
    ''' <summary>
    ''' Custom-field helper, rebuilt in Page_Init on every request. fp_saveRecord and
    ''' fp_UpdateRecord call its ValidateOtherFieldsForTypes, and Page_PreRender renders the custom
    ''' fields through it while the edit panel is open.
    ''' </summary>
    Private objCustomUIActivity As clsCustomFields


    ''' <summary>
    ''' Filled by fp_GetActivityGroups and then stored in Session for the group autocomplete.
    ''' BindGrid and gridActivity_SortCommand declare local tables with the same name, which hide
    ''' this field inside those methods.
    ''' </summary>
    Private dt As New DataTable


#Region "Variable Declaration"

    'Activity code & sub ID 
    'Force uniquness only for Code and Sub together

    Private fs_StrSort As String = ""



#End Region

#Region "Form Designer Code"

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region
#Region "PageLoad & Initialize Controls"
    ''' <summary>
    ''' Its default page load function of form at loading
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Form loads when opened and its default function fill all controls when page loads on form.</remarks>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Six matches the six text boxes handed to the helper below.
        gi_CustomCount = 6
        objCustomUIActivity = New clsCustomFields
        ' Array order maps the boxes to Other1 through Other6. The helper receives the controls
        ' themselves, so validation and rendering act on the live page boxes.
        objCustomUIActivity.CustomTextBoxes = {TxtOther1, TxtOther2, TxtOther3, txtOther4, txtOther5, txtOther6}
        objCustomUIActivity.CustomModuleID = "Activity Code"
        ' Captured at Init, so the helper knows whether this is a first request before Page_Load
        ' runs.
        objCustomUIActivity.IsPagePostBack = Page.IsPostBack
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Its default page load function of form at loading
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Form loads when opened and its default function fill all controls when page loads on form.</remarks>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A mismatch means the stored session ID no longer belongs to this session, for example
        ' after a timeout. The flag is kept in ViewState so that, further down, security and
        ' labels are reloaded for the renewed session.
        If Not Session("ID") = Session.SessionID Then
            ViewState("ActivitySessionRenew") = "True"
        End If
        gp_HandleSessionTimeout(ViewState)
        ' Checked again after gp_HandleSessionTimeout has had its chance. If the IDs still differ,
        ' Response.End stops the request here, so nothing below runs.
        If Not Session("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Module-level access check. Response.End ends the request before any control is filled or
        ' any query runs.
        If Session("MainSecurity_AC") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The customisable name for activities becomes the page title, and the title is also
        ' reused in every alert script this page registers.
        Page.Title = CType(Session("Activity_CustomLabel"), String)
        ' Hidden field read by client script, so rate boxes can be formatted to the session's
        ' decimal count.
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Me.Page)

        'New Activity is renewing sesion varaibles
        If ViewState("ActivitySessionRenew") = "True" Then
            ' After a session renewal, permissions and custom labels are put back into Session.
            ' Resetting ActivityStatus to 0 returns the list to active-only records.
            fp_getUserSecurityActivity(CStr(Session("gs_UserID")))
            fp_GetActivityCodeCustomLabel()
            Session("ActivityStatus") = 0

        End If
        ' Another screen can set RefillClass so that the class dropdown is rebuilt here. The flag
        ' is cleared afterwards, so the refill happens once per request that sees it.
        If Not Session("RefillClass") Is Nothing Then
            If Session("RefillClass") = True Then

                ' The selected position, not the value, is saved before gp_FillClassList and
                ' restored after it. The restore therefore matches the same item only if the
                ' refilled list keeps its order.
                Dim pos As Short = 0
                If ddClass.SelectedValue <> "" Then
                    pos = CType(ddClass.SelectedIndex, Int16)
                End If
                gp_FillClassList(ddClass)
                ' fp_UpdateSessionVars needs either an ActivityID query string or a selected grid
                ' row; with neither, it only registers an alert and returns.
                fp_UpdateSessionVars()
                Session("RefillClass") = Nothing
                ddClass.SelectedIndex = pos

            End If
        End If
        ' First-request setup, where order matters. Permissions load before fp_ImplementSecurities
        ' applies them; labels are read before they are displayed; fp_GetActivitySettings sets
        ' chk_Status and fs_StrSort before BindGrid uses them.
        If Page.IsPostBack = False Then
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_getUserSecurityActivity(CStr(Session("gs_UserID")))
            gp_MessageAlert(5, Me.Page)
            fp_GetActivityCodeCustomLabel()
            fp_DisplayActivityCustomLabels()
            fp_setControlAttributes()
            Session("ActivityStatus") = 0
            ' Set here, but fp_GetActivitySettings overwrites it two lines later with the user's
            ' saved preference; the check after that reads the saved value.
            chk_Status.Checked = True
            Session("SearchQuery") = Nothing
            fp_GetActivitySettings()
            ' ActivityStatus -1 makes BindGrid omit the IsInActive filter, so inactive records are
            ' listed as well. 0 limits the list to IsInActive=0.
            If chk_Status.Checked = False Then
                Session("ActivityStatus") = -1
            End If
            fp_GetLastUserInfo()

            ' With no saved sort, fs_StrSort is "ORDER BY ActivityID", built from the default in
            ' fp_GetActivitySettings.
            BindGrid(fs_StrSort)

            ' Starting point for the ASC/DESC toggle in gridActivity_SortCommand.
            Session("fs_LastSortOrder_AC") = "ASC"
            fp_GetACTaxRatesFromGlobalSettings()

            fp_GetActivityGroups()
            ' Leaves the edit panel prepared for a new record; HideControls then shows only the
            ' list.
            fp_NewActivity()

            fs_StrSort = Nothing
            fp_ImplementSecurities()
            HideControls("Hide Edit Panel")


            ' Builds a short date pattern for client script. For example, "M/d/yyyy" becomes
            ' "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            'To Open Activity info in Edit mode From InvoiceLayout UI
            If Request.QueryString("ActivityID") IsNot Nothing Then
                ' Opening with an ActivityID query string goes straight to edit mode. The
                ' selection handler is called with Nothing arguments, and it and
                ' fp_UpdateSessionVars take the ID from the query string instead of the grid.
                If Not Request.QueryString("ActivityID") = "" Then
                    gridActivity_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If
            gp_FillClassList(ddClass)
        End If

    End Sub
    ''' <summary>
    ''' Works only while a grid row is selected. Cell 1 of the row carries the ActivityID, and the
    ''' text returned by gf_GetLinkFilesCount becomes the tooltip of the attachment link.
    ''' </summary>
    Private Sub fp_GetCount_Attachments()
        If gridActivity.SelectedIndex <> -1 Then
            Dim FileLinkValue As Integer = FileAttachmentEntryType.Activity
            Dim ActivityID As String = gridActivity.SelectedItem.Cells(1).Text.Trim
            Dim AttachedFiles As String, FilesCount As Integer = 0
            AttachedFiles = gf_GetLinkFilesCount(FileLinkValue, ActivityID, FilesCount)
            lnkAttachFiles.ToolTip = AttachedFiles
        End If
    End Sub
    ''' <summary>
    ''' This procedure checks and sets controls for different settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_GetActivitySettings()
        ' Overwritten three lines below by the stored preference; only the stored value decides
        ' the state.
        chk_Status.Checked = True
        ' Per-user sort field, defaulting to ActivityID. gridActivity_SortCommand stores values
        ' such as "ActivityDescription DESC", which become "ORDER BY ActivityDescription DESC"
        ' here.
        fs_StrSort = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "GRIDSORTFIELD_ACTIVITY", "ActivityID", True, Session("gs_UserID").ToUpper())
        ' Falls back to the session-wide MaximumRecords when no MAX_RECORDS setting exists.
        fs_MaxRecords = CType(gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords")), Integer)
        ' chk_Status_CheckedChanged stores "1" or "0". A stored "1" converts to True (active
        ' only); when nothing is stored, the "0" default converts to False and all records are
        ' shown.
        chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_ACTIVITY", "0", True, Session("gs_UserID").ToUpper())
        ' Restores the user's page-size choice as a dropdown index, the same index
        ' ddRows_SelectedIndexChanged writes; the current index is the default.
        ddRows.SelectedIndex = CType(gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_ACTIVITY", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper()), Integer)
        ' Read only once per session; after that the session value is reused on every later load.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper()))
        End If

    End Sub

    ''' <summary>
    ''' This procedure save display settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SaveDisplaySettings()
        ' Writes an empty string to the user's Activity_DisplaySettings; fp_GetLastUserInfo reads
        ' the same key back.
        Try
            Dim pUID As String = Session("gs_UserID").ToUpper
            Dim pValue As String

            pValue = ""
            gf_WriteSettings(Session("cnGlobal"), "Activity_DisplaySettings", pValue, True, pUID)

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This procedure gets last control values used by user and transfers to next screen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_GetLastUserInfo()
        ' Any failing settings read or split leaves this method silently and does not stop page
        ' load.
        On Error Resume Next
        ' Returns "Search Item..." when the user has no stored value, and the empty string when
        ' fp_SaveDisplaySettings has written one.
        Dim pUID As String = gf_GetSettings(Session("cnGlobal"), "Activity_DisplaySettings", "Search Item...", True, Session("gs_UserID").ToUpper)
        Dim pItem As String() = Split(pUID, " .| ")
        If UBound(pItem) >= 0 Then
        End If

    End Sub

    ''' <summary>
    ''' Get Tax rates from global settings 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub fp_GetACTaxRatesFromGlobalSettings()
        ' Company-wide rates (not per user), defaulting to "0". fp_initializeControlValues uses
        ' them to prefill the tax boxes of a new record.
        Session("AC_RateTax1") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX1AMT", "0", False, "")
        Session("AC_RateTax2") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX2AMT", "0", False, "")
        Session("AC_RateTax3") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX3AMT", "0", False, "")
    End Sub

    ''' <summary>
    ''' This procedure load dropdowns for new activity
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_GetActivityGroups()
        ' Packs each group into one ID string: "AGID |. AGDesc |. inactive flag". For example,
        ' group G1 "Design" with IsInActive -1 becomes "G1 |. Design |. -1". The SQL branch turns
        ' any flag other than '-1' into '0' and blank descriptions into empty text; the other
        ' branch uses & for concatenation.
        Dim SQL As String = String.Empty
        If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
            SQL = "SELECT  AGID + ' |. ' + COALESCE(AGDesc,'') + ' |. ' + (CASE WHEN ActivityGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, AGDesc AS NAME from ActivityGroup ;"
        Else
            SQL = "SELECT  AGID & "" |. ""  & AGDesc & "" |. ""  & IsInActive AS ID, AGDesc AS NAME from ActivityGroup;"
        End If
        Try
            dt = gf_GetDataTable(Session.Item("cnGlobal"), SQL, 0, 100, Session("MaximumRecords"))
            ' The session key matches the one named in the group box's autocomplete script in
            ' fp_setControlAttributes, which is how the client list gets its rows.
            Session("ActivityGroupDataTable") = dt
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

    ''' <remarks>This incomeaccountid field is a foreign key constrained on the accountlist table
    ''' on ActivityID and another relationship with ClassList.</remarks>
    Public Sub fp_FillAccountCombos()

        Dim cmdStr As String = ""
        Try
            ' Display text is "ID  -  Name |. Type", for example "4000  -  Sales |. Income", with
            ' the account ID as the value. The join leaves out accounts whose IsInActive is -1.
            ' Both dropdowns use this same query.
            cmdStr = "SELECT AccountList.AccountID  as ID, AccountList.AccountID +  '  -  ' + AccountList.AccountName  + ' |. ' + AccountTypeList.AccountTypeName AS ActName "
            cmdStr &= "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID AND AccountList.IsInActive <>-1)"
            cmdStr &= "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"
            'fill income account list
            If DDIncAccntID.DataSource Is Nothing Then
                DDIncAccntID.DataSource = gf_GetDataTable(Session("cnGlobal"), cmdStr, 0, 10, Session("MaximumRecords"), True)
                DDIncAccntID.DataValueField = "ID"
                DDIncAccntID.DataTextField = "ActName"
                DDIncAccntID.DataBind()
            End If

            ' The blank item is appended after the bound accounts and selected, so a record can
            ' keep no account and save an empty ID. fp_initializeControlValues and fp_fillControls
            ' select "" and depend on this item.
            DDIncAccntID.Items.Add("") 'issue 109 - adding blank line in dropdown
            DDIncAccntID.SelectedValue = ""
            'fill expense account list
            If DDExpnseAccntID.DataSource Is Nothing Then
                DDExpnseAccntID.DataSource = gf_GetDataTable(Session("cnGlobal"), cmdStr, 0, 10, Session("MaximumRecords"), True)
                DDExpnseAccntID.DataValueField = "ID"
                DDExpnseAccntID.DataTextField = "ActName"
                DDExpnseAccntID.DataBind()
            End If

            DDExpnseAccntID.Items.Add("") 'issue 109 - adding blank line in dropdown
            DDExpnseAccntID.SelectedValue = ""
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' setting controls's attributes at runtime for frontend gui
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_setControlAttributes()

        ' Help links open static help pages and return false so the link does not post back.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/activity_lists.htm',false);return false;")
        lnkHelpEditPanel.Attributes.Add("onclick", "javascript:DisplayHelp('/Activity_Details.htm',false);return false;")
        ' The batch screen receives the IDs gathered in the hidden hidSelectedRow field, which row
        ' clicks fill through SaveSelectedIds and Page_PreRender clears on each render.
        lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Activity/ActivityCodesBatchChange.aspx?AIDs=' + document.getElementById('hidSelectedRow').value,'ActivityCodesBatchChange',550,330,0); return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Activity','Activity','status=0,top=05,left=212,toolbar=0,height=690,scrollbars=0,resizable=0, width=940');Nwnd.focus();return false;")

        txtactcostrate.Attributes.Add("onfocus", "javascript:Focused(this,true)")
        ' Cost, bill and overtime bill rates are formatted on blur using the global rate decimal
        ' count. The tax and minimum-hours boxes further down call RatesEdited without that
        ' argument.
        txtactcostrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactcostrate','" & gs_DecimalPlacesForRates & "');")
        txtactcostrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtactbillrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactbillrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactbillrate','" & gs_DecimalPlacesForRates & "');")
        txtactbillrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")


        txtactotbillrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactotbillrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactotbillrate','" & gs_DecimalPlacesForRates & "');")
        txtactotbillrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' Typing in the default group box queries the helper page against the
        ' ActivityGroupDataTable session key filled by fp_GetActivityGroups.
        txtActivityDefaultGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ActivityGroupDataTable','false');")
        txtActivityDefaultGroup.Attributes.Add("autocomplete", "off")
        txtActivityDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivityDefaultGroup')")
        ' Opens the full group list for the same text box; fp_ImplementSecurities removes this
        ' handler when group updates are not allowed.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=7&ReqObj=0&reqtextbxName=txtActivityDefaultGroup&flts=True','divFullList','txtActivityDefaultGroup');")

        txtminhrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtminhrs.Attributes.Add("onblur", "javascript:RatesEdited('txtminhrs');")

        txtminhrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrat1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrat1.Attributes.Add("onblur", "javascript:RatesEdited('txtactrat1');")
        txtactrat1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrat2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrat2.Attributes.Add("onblur", "javascript:RatesEdited('txtactrat2');")
        txtactrat2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrate3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrate3.Attributes.Add("onblur", "javascript:RatesEdited('txtactrate3');")
        txtactrate3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' Code, sub and description are cleaned on blur and limited to alphanumeric keys, which
        ' keeps the composed "Code:Sub" ActivityID to these characters as typed in the browser.
        txtactcode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactsub.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactdesc.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactmemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        txtactcode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactsub.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactdesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactmemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' Only the first three custom boxes get the blur cleanup here.
        TxtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        TxtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        TxtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Inserts a time stamp into the memo using the session's short date-time pattern.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtactmemo','" & Session("ShortDateTimePattern") & "');")

        ' Both panels start hidden; HideControls then decides which one is shown.
        pnlTB.Style.Add("display", "none")
        pnlEditPanel.Style.Add("display", "none")

    End Sub
#End Region

#Region "User Security Procedures"
    ''' <summary>
    ''' This procedure implements user security level
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_ImplementSecurities()
        ' Without read permission, the response ends before anything renders.
        If Session("giAC_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Removing the onclick as well as disabling the link stops the batch-change window from
        ' opening through its client script.
        If Session("giAC_AllowUpdate") = False Then
            lnkUpdate.Enabled = False
            lnkChange.Enabled = False
            lnkChange.Attributes.Remove("onclick")
        End If
        ' Delete permission is applied per row in gridActivity_ItemDataBound, which enables the
        ' delete cell from giAC_AllowDelete.
        If Session("giAC_AllowDelete") = False Then
            'Do nothing
        End If
        ' SetGridEditMode and fp_NewActivity also set lnkNew and lnkSave from the same session
        ' flag, so the result stays the same whichever runs last.
        If Session("giAC_AllowAddNew") = False Then
            lnkNew.Enabled = False
            lnkSave.Enabled = False
        End If
        If Session("giAC_AllowPrint") = False Then
            lnkPrint.Enabled = False
            lnkPrintEditPanel.Enabled = False
        End If
        ' Without rate access, the bill, cost and overtime rate labels and boxes are hidden, along
        ' with grid columns 10 and 11, the columns whose headers gridActivity_ItemCreated labels
        ' CostRate and BillRate.
        If Session("gi_AccesstoBRandCR") = False Then
            Label5.Visible = False
            Label6.Visible = False
            Label2.Visible = False
            txtactbillrate.Visible = False
            txtactcostrate.Visible = False
            txtactotbillrate.Visible = False
            gridActivity.Columns(10).Visible = False
            gridActivity.Columns(11).Visible = False
        End If
        If Session("giAC_ActivityGroupRead") = False Then
            lnkGroup.Enabled = False
        End If
        ' The group fields are enabled or disabled only when the key exists; when it is missing,
        ' they keep their current state.
        If Not Session("giAC_ActivityGroupUpdate") Is Nothing Then
            If Session("giAC_ActivityGroupUpdate") = True Then
                txtActivityDefaultGroup.Enabled = True
                imgLstDefaultGroup.Enabled = True
            Else
                txtActivityDefaultGroup.Enabled = False
                imgLstDefaultGroup.Enabled = False
                imgLstDefaultGroup.Attributes.Remove("onclick")
            End If
        End If

    End Sub




    ''' <summary>
    ''' This procedure gets security settings for the activity user
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <remarks></remarks>
    Private Function fp_getUserSecurityActivity(ByVal UID As String) As Boolean
        ' Every permission starts as granted, and all 13 array slots start at 1. Only an explicit
        ' 0 in the stored security string, while security is on, takes a right away.
        Dim tmpsecx As String
        Dim i As Short
        Dim Secx As Short
        Dim arrSec(12) As Byte
        Session("giAC_AllowRead") = True
        Session("giAC_AllowUpdate") = True
        Session("giAC_AllowDelete") = True
        Session("giAC_AllowAddNew") = True
        Session("giAC_AllowPrint") = True
        Session("giAC_ActivityGroupRead") = True
        Session("giAC_ActivityGroupUpdate") = True
        Session("giAC_AllowGroupDelete") = True
        Session("giAC_ActivityGroupAddNew") = True
        Session("giAC_AllowGroupPrint") = True
        Session("gi_AccesstoBRandCR") = True
        Session("giAC_SkipEmployeeControl") = True

        For i = 0 To 12
            arrSec(i) = CByte("1")
        Next
        tmpsecx = gf_GetSecuritySettings(SecurityModuleID.Activity, CStr(Session("gs_UserID")), Session("cnGlobal"))
        ' Empty slots between separators count as granted. Each pass replaces non-overlapping
        ' pairs, so runs of blanks need repeated passes: "1|||0" becomes "1|1||0" after one pass
        ' and "1|1|1|0" after the second.
        tmpsecx = tmpsecx.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Reads every second character, so each flag is one digit with single separators between
        ' flags. For example, "1|1|0" gives arrSec 1,1,0. A non-digit makes CByte throw; the empty
        ' Catch then leaves the slot at 1. Past slot 12 the assignment throws and is ignored.
        For i = 0 To Len(Trim(tmpsecx)) - 1 Step 2
            Try
                arrSec(Secx) = CByte("1")
            Catch
            End Try
            Try
                arrSec(Secx) = CByte(tmpsecx.Substring(i, 1))
            Catch
            End Try
            Secx = Secx + 1
        Next

        'If security is on then get security permissions for this user and set rights accordingly
        'Else everybody should have full rights
        If Session("gb_SecurityOn") = True Then
            If arrSec(0) = 0 Then Session("giAC_AllowRead") = False
            If arrSec(1) = 0 Then Session("giAC_AllowUpdate") = False
            If arrSec(2) = 0 Then Session("giAC_AllowDelete") = False
            If arrSec(3) = 0 Then Session("giAC_AllowAddNew") = False
            If arrSec(4) = 0 Then Session("giAC_AllowPrint") = False
            If arrSec(5) = 0 Then Session("giAC_ActivityGroupRead") = False
            If arrSec(6) = 0 Then Session("giAC_ActivityGroupUpdate") = False
            If arrSec(7) = 0 Then Session("giAC_AllowGroupDelete") = False
            If arrSec(8) = 0 Then Session("giAC_ActivityGroupAddNew") = False
            If arrSec(9) = 0 Then Session("giAC_AllowGroupPrint") = False
            If arrSec(10) = 0 Then Session("gi_AccesstoBRandCR") = False
            ' For the BAS and LITE product flavors, employee control is always skipped, whatever
            ' slot 11 holds.
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giAC_SkipEmployeeControl") = True
            Else
                If arrSec(11) = 0 Then
                    Session("giAC_SkipEmployeeControl") = False
                End If
            End If
        End If
        ' Class read access is stored separately for use by other parts of the page.
        Session("AllowRead_Class") = gf_GetSingleSecuritySetting(SecurityModuleID.Classes, 0)
    End Function
    Private Sub HideShowControls()
        ' Group link enablement follows group read permission; save and cancel are always disabled
        ' here.
        If Session("giAC_ActivityGroupRead") = False Then lnkGroup.Enabled = False
        lnkSave.Enabled = False
        lnkCancel.Enabled = False
    End Sub
#End Region

#Region "Retrieve Data"
    ''' <summary>
    ''' Resets all labels and types to defaults before reading, so a missing CustomLabel row leaves
    ''' the tax captions as "Tax1" to "Tax3" and the custom captions and types empty.
    ''' </summary>
    Private Sub fp_GetActivityCodeCustomLabel()

        Dim pdrReader As IDataReader = Nothing
        Dim pStrSQL As String = String.Empty
        Dim pStrCustomLabel As String
        Session("AC_CustomLabel_1") = "Tax1"
        Session("AC_CustomLabel_2") = "Tax2"
        Session("AC_CustomLabel_3") = "Tax3"
        Session("Other1TypeActivityCds") = ""
        Session("Other2TypeActivityCds") = ""
        Session("Other3TypeActivityCds") = ""
        Session("Other4TypeActivityCds") = ""
        Session("Other5TypeActivityCds") = ""
        Session("Other6TypeActivityCds") = ""
        Session("Activity_CustomLabel_Other1") = ""
        Session("Activity_CustomLabel_Other2") = ""
        Session("Activity_CustomLabel_Other3") = ""
        Session("Activity_CustomLabel_Other4") = ""
        Session("Activity_CustomLabel_Other5") = ""
        Session("Activity_CustomLabel_Other6") = ""

        pStrSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType,UIType FROM CustomLabel" & " WHERE cTableName = 'Activity Code'"
        Try
            pdrReader = gf_ExecuteReader(pStrSQL, CType(Session("cnGlobal"), OleDbConnection))

            Do While pdrReader.Read()
                ' Upper-casing makes the match case-insensitive, so "other1" and "OTHER1" both
                ' select the first branch.
                pStrCustomLabel = CType(pdrReader("cFieldName"), String).ToUpper
                If pStrCustomLabel = "OTHER1" Then
                    ' A null caption leaves the default set above; a non-null caption, even an
                    ' empty one, replaces it.
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other1") = pdrReader("cFieldCaption")
                    End If
                    '1105 add blank string to for zero len
                    Session("Other1TypeActivityCds") = CStr(pdrReader("cFieldType") & "")
                    ' The UI type goes to ViewState, while the field type goes to Session.
                    ViewState("UITypeOther1") = CStr(pdrReader("UIType") & "")
                ElseIf pStrCustomLabel = "OTHER2" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other2") = pdrReader("cFieldCaption")
                    End If
                    Session("Other2TypeActivityCds") = CStr(pdrReader("cFieldType") & "")
                    ViewState("UITypeOther2") = CStr(pdrReader("UIType") & "")
                ElseIf pStrCustomLabel = "OTHER3" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other3") = pdrReader("cFieldCaption")
                    End If
                    Session("Other3TypeActivityCds") = CStr(pdrReader("cFieldType") & "")
                    ViewState("UITypeOther3") = CStr(pdrReader("UIType") & "")
                ElseIf pStrCustomLabel = "OTHER4" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other4") = pdrReader("cFieldCaption")
                    End If
                    Session("Other4TypeActivityCds") = CStr(pdrReader("cFieldType") & "")
                    ViewState("UITypeOther4") = CStr(pdrReader("UIType") & "")
                ElseIf pStrCustomLabel = "OTHER5" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other5") = pdrReader("cFieldCaption")
                    End If
                    Session("Other5TypeActivityCds") = CStr(pdrReader("cFieldType") & "")
                    ViewState("UITypeOther5") = CStr(pdrReader("UIType") & "")
                ElseIf pStrCustomLabel = "OTHER6" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other6") = pdrReader("cFieldCaption")
                    End If
                    Session("Other6TypeActivityCds") = CStr(pdrReader("cFieldType") & "")
                    ViewState("UITypeOther6") = CStr(pdrReader("UIType") & "")
                ElseIf pStrCustomLabel = "TAX1" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("AC_CustomLabel_1") = pdrReader("cFieldCaption")
                    End If
                ElseIf pStrCustomLabel = "TAX2" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("AC_CustomLabel_2") = pdrReader("cFieldCaption")
                    End If
                ElseIf pStrCustomLabel = "TAX3" Then
                    If Not IsDBNull(pdrReader("cFieldCaption")) Then
                        Session("AC_CustomLabel_3") = pdrReader("cFieldCaption")
                    End If
                End If
            Loop
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' Runs on success and on failure, so the reader is closed even after
            ' gp_ExceptionHandler has handled an error.
            gp_CloseReader(pdrReader)
            pStrSQL = Nothing
        End Try


    End Sub
#End Region

#Region "Grid Related Function"

    ''' <summary>
    ''' This procedure refreshes the custom field and tax labels with the captions from Label Customization
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_DisplayActivityCustomLabels()
        Try
            ' The colon is added only when a caption exists; an empty caption leaves the label
            ' text from markup. For example, "Region" becomes "Region:".
            If Session("Activity_CustomLabel_Other1") & "" <> "" Then Lbl1Other1.Text = CStr(Session("Activity_CustomLabel_Other1") & ":")
            If Session("Activity_CustomLabel_Other2") & "" <> "" Then Lbl1Other2.Text = CStr(Session("Activity_CustomLabel_Other2") & ":")
            If Session("Activity_CustomLabel_Other3") & "" <> "" Then Lbl1Other3.Text = CStr(Session("Activity_CustomLabel_Other3") & ":")
            If Session("Activity_CustomLabel_Other4") & "" <> "" Then lblOther4.Text = CStr(Session("Activity_CustomLabel_Other4") & ":")
            If Session("Activity_CustomLabel_Other5") & "" <> "" Then lblOther5.Text = CStr(Session("Activity_CustomLabel_Other5") & ":")
            If Session("Activity_CustomLabel_Other6") & "" <> "" Then lblOther6.Text = CStr(Session("Activity_CustomLabel_Other6") & ":")

            If Trim(Session("AC_CustomLabel_1") & "") <> "" Then lbtax1.Text = CStr(Session("AC_CustomLabel_1") & ":")
            ' The grid header always takes the raw caption, with no colon. When no custom caption
            ' exists, that is the default "Tax1".
            gridActivity.Columns(7).HeaderText = CStr(Session("AC_CustomLabel_1"))

            ' RQ 148
            If Trim(Session("AC_CustomLabel_2") & "") <> "" Then lbtax2.Text = CStr(Session("AC_CustomLabel_2") & ":")
            gridActivity.Columns(8).HeaderText = CStr(Session("AC_CustomLabel_2"))

            If Trim(Session("AC_CustomLabel_3") & "") <> "" Then lbtax3.Text = CStr(Session("AC_CustomLabel_3") & ":")
            gridActivity.Columns(9).HeaderText = CStr(Session("AC_CustomLabel_3"))
            ' Prefixes the batch-change link with the customisable activity name, for example
            ' "Task Change".
            If CStr(Session("Activity_CustomLabel") & "") <> "" Then lnkChange.Text = CStr(Session("Activity_CustomLabel") & " Change")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' This procedure bind a grid.
    ''' It fills listing of a grid.
    ''' </summary>
    ''' <remarks>Calling of this function bind a grid.</remarks>
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY ActivityID;", Optional ByVal pPageNumber As Integer = 0)

        ' Builds two queries from the same filter: a COUNT for the pager total and a SELECT for
        ' the rows. For a restricted user "U1" with status 0 and "ORDER BY ActivityID", the filter
        ' is "INNER JOIN (...EmployeeID = 'U1') EC ON Activity.ActivityID = EC.ControlID  WHERE
        ' IsInActive=0 ORDER BY ActivityID".
        Dim cmdStr As String, whereSQL As String
        Dim pdrReader, PFILTER As String
        Dim recCount As Object

        Try
            Dim dt As New DataTable
            pFILTER = String.Empty
            whereSQL = String.Empty
            If Session("ActivityStatus") = 0 Then
                ' Users other than SUPERVISOR see only activities linked to them in
                ' EmployeeControl with ControlType 2, but only when security is on and employee
                ' control is not skipped.
                If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    pFILTER += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    pFILTER += "ON Activity.ActivityID = EC.ControlID "
                End If
                pFILTER += " WHERE IsInActive=" & Session("ActivityStatus") & " "
                ' Copied before the sort clause is added, so the COUNT query gets the join and
                ' status filter but no ORDER BY.
                whereSQL = pFILTER

                pFILTER += sortfield
            Else
                ' With status -1 there is no WHERE clause, so inactive records are counted and
                ' listed as well.
                If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    pFILTER += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    pFILTER += "ON Activity.ActivityID = EC.ControlID "
                End If
                whereSQL = pFILTER

                pFILTER += sortfield
            End If


            ' pdrReader is a String here: it first holds the search text and then the COUNT
            ' statement.
            pdrReader = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))

            If pdrReader <> String.Empty Then
                Dim pWSSearch As New clsSearch.WSSearch(clsSearch.enModule.Activity)
                pdrReader = CStr(pWSSearch.AddWhereClause("SELECT COUNT(ActivityID) FROM Activity ", pdrReader))

            Else
                pdrReader = "SELECT COUNT(ActivityID) FROM Activity "
            End If

            recCount = gf_ExecuteQueryScalar(pdrReader & whereSQL, Session("cnGlobal"))

            ' Gives the grid the total row count for its pager; an empty scalar result counts as
            ' zero rows.
            If recCount <> "" Then
                gridActivity.VirtualItemCount = CInt(recCount)
            Else
                gridActivity.VirtualItemCount = 0
            End If
            gridActivity.PageSize = CType(ddRows.SelectedValue, Integer)
            ' When a sort comes from Session and was never set, callers pass Nothing, which
            ' concatenates as an empty string and leaves the query unsorted.
            gridActivity.CurrentPageIndex = pPageNumber
            whereSQL = "SELECT * FROM Activity "

            pdrReader = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))

            If pdrReader <> String.Empty Then
                Dim pWSSearch As New clsSearch.WSSearch(clsSearch.enModule.Activity)
                whereSQL = pWSSearch.AddWhereClause(whereSQL, pdrReader)

            End If

            cmdStr = whereSQL & pFILTER

            ' The page number and rows-per-page choice are passed along with fs_MaxRecords, so the
            ' table holds the rows for the requested page.
            dt = gf_GetDataTable(Session("cnGlobal"), cmdStr, pPageNumber, ddRows.SelectedValue, fs_MaxRecords)

            gridActivity.DataSource = dt
            gridActivity.DataBind()

            'Apply color codes to rows
            gp_ColorCoding(gridActivity, 6, "lnk_ActivityID")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' Runs even after an error, so a failed bind hides the grid instead of showing stale
            ' rows.
            If gridActivity.Items.Count > 0 Then
                gridActivity.Visible = True
            Else
                gridActivity.Visible = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Leaves grid edit mode and rebinds with the default "ORDER BY ActivityID;" on page 0.
    ''' </summary>
    Sub ItemsGrid_Cancel(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles gridActivity.CancelCommand
        'Cancel the current Edit action.  This removes the textboxes!
        gridActivity.EditItemIndex = -1
        BindGrid()
    End Sub

    ''' <summary>
    ''' Linear search of the current page only, matching cell 1 to the given ID. When no row
    ''' matches, the function ends without a Return and yields 0, the same result as a match on the
    ''' first row.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdItmCount As Integer, ByVal ActID As String) As Integer
        Dim i As Integer = 0
        For i = 0 To grdItmCount - 1
            If ActID = gridActivity.Items(i).Cells(1).Text Then
                Return i
            End If
        Next
    End Function

#End Region

#Region "Initialize Values, Empty Controls And Get Values for Session Variables"
    ''' <summary>
    ''' When records loads in edit panel and need to add new value, at that time controls are empty.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_initializeControlValues()
        txtactcode.Text = ""
        txtactsub.Text = ""
        txtactdesc.Text = ""
        Try
            ' "" selects the blank item that fp_FillAccountCombos appends. If that item is
            ' missing, the SelectedValue setter throws, and gp_ExceptionHandler handles it without
            ' stopping the reset of the other fields.
            DDIncAccntID.SelectedValue = "" ' issue 109: changed to empty string
            DDExpnseAccntID.SelectedValue = ""
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
        txtactmemo.Text = ""
        ' New records start with the company tax rates loaded by
        ' fp_GetACTaxRatesFromGlobalSettings.
        txtactrat1.Text = CStr(Session("AC_RateTax1"))
        txtactrat2.Text = CStr(Session("AC_RateTax2"))
        txtactrate3.Text = CStr(Session("AC_RateTax3"))
        txtactcostrate.Text = "0"
        txtactbillrate.Text = "0"
        txtactotbillrate.Text = "0"
        txtminhrs.Text = "0"
        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""
        txtOther4.Text = ""
        txtOther5.Text = ""
        txtOther6.Text = ""
        ' A new record's default group is "ALL"; fp_saveRecord also falls back to "ALL" when the
        ' box is left blank.
        txtActivityDefaultGroup.Text = "ALL" 'Issue - 43 - default vale of the group should be "All"
    End Sub
    ''' <summary>
    ''' This procedure disposes all session variables on Activity Codes screen
    ''' Form closes when click on Close Window 
    ''' </summary>
    ''' <remarks>It is called when click on Close link to close the form.</remarks>
    Private Sub fp_DisposeSessionVariables()

        ' Clears the selected record's values, the sort state and several permission and label
        ' keys when the screen is closed from cmdClose_Click.
        Session("ActivityCode") = Nothing
        Session("ActivitySub") = Nothing
        Session("ActivityDescription") = Nothing
        Session("Tax1_Rate") = Nothing
        Session("Tax2_Rate") = Nothing
        Session("Tax3_Rate") = Nothing
        Session("AC_CostRate") = Nothing
        Session("AC_BillRate") = Nothing
        Session("AC_OTBillRate") = Nothing
        Session("AC_MinHours") = Nothing
        Session("AC_Memo") = Nothing
        Session("ActivityBillable") = Nothing
        Session("IsInActive") = Nothing
        Session("fs_LastSortOrder_AC") = Nothing
        Session("SortField_AC") = Nothing
        Session("MaximumRecords_AC") = Nothing
        Session("fs_sSQL_AC") = Nothing
        Session("fs_OrderBy_AC") = Nothing
        Session("giAC_AllowAddNew") = Nothing
        Session("giAC_AllowPrint") = Nothing
        Session("giAC_ActivityGroupRead") = Nothing
        Session("giAC_ActivityGroupUpdate") = Nothing
        Session("giAC_AllowGroupDelete") = Nothing
        Session("giAC_ActivityGroupAddNew") = Nothing
        Session("giAC_AllowGroupPrint") = Nothing
        Session("gi_AccesstoBRandCR") = Nothing
        Session("AC_CustomLabel_1") = Nothing
        Session("AC_CustomLabel_2") = Nothing
        Session("AC_CustomLabel_3") = Nothing
        Session("ActivityIncomeaccountid") = Nothing
        Session("ActivityExpenseaccountid") = Nothing
    End Sub

    ''' <summary>
    ''' This procedure closes the module screen.
    ''' </summary>
    ''' <remarks>It is called on Image close button click.</remarks>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Display settings are written first, so they are stored even if a later step fails under
        ' On Error Resume Next.
        fp_SaveDisplaySettings()
        ' *** Close the window
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False

        fp_DisposeSessionVariables()

        ' Closing is done on the client: the registered script calls LogoutNavigator once the
        ' response renders.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' This procedure fills session variables with selected record's values in the grid.
    ''' </summary>
    ''' <remarks>It is called when page loads first time or index changed of grid.</remarks>
    Private Sub fp_UpdateSessionVars()
        Dim rs As IDataReader = Nothing
        Try
            Dim strSQL As String = ""
            Dim strCode As String = ""
            ' Without a query-string ID, a selected grid row is required; with neither, the user
            ' gets an alert and the session values of the previous record stay in place.
            If Request.QueryString("ActivityID") Is Nothing Then
                If gridActivity.SelectedIndex < 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Select the record from grid'); </script>")
                    Exit Sub
                End If
            End If

            'If Batch Change screen is returning a code to Edit, use it instead of the selected grid row
            If Request.QueryString("ActivityID") Is Nothing Then
                strCode = gridActivity.SelectedItem.Cells(1).Text.Trim
            Else
                strCode = Request.QueryString("ActivityID")
            End If

            ' Apostrophes are doubled so an ID such as "O'NEIL:1" stays one string literal in the
            ' statement.
            strSQL = "SELECT * FROM Activity WHERE ActivityID = '" & Replace(strCode, "'", "''") & "';"

            rs = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            Do While rs.Read
                ' Appending "" turns DBNull into an empty string, so fp_fillControls can assign
                ' every value straight to a text box.
                Session("ActivityID") = rs("ActivityID") & ""
                ViewState("ActivityID") = Session("ActivityID")
                Session("ActivityCode") = rs("ActivityCode") & ""
                Session("ActivitySub") = rs("ActivitySub") & ""
                Session("ActivityDescription") = rs("ActivityDescription") & ""
                Session("ActivityIncomeaccountid") = rs("incomeaccountid") & ""
                Session("ActivityExpenseaccountid") = rs("expenseaccountid") & ""
                lblSelectedActivity.Visible = True
                lblSelectedActivity.Text = rs("ActivityID") & " - " & rs("ActivityDescription")
                Session("ActivityOther1") = rs("Other1") & ""
                Session("ActivityOther2") = rs("Other2") & ""
                Session("ActivityOther3") = rs("Other3") & ""
                Session("ActivityOther4") = rs("Other4") & ""
                Session("ActivityOther5") = rs("Other5") & ""
                Session("ActivityOther6") = rs("Other6") & ""

                Session("Tax1_Rate") = rs("Tax1_Rate") & ""
                Session("Tax2_Rate") = rs("Tax2_Rate") & ""
                Session("Tax3_Rate") = rs("Tax3_Rate") & ""
                Session("AC_CostRate") = rs("AC_CostRate") & ""
                Session("AC_BillRate") = rs("AC_BillRate") & ""
                Session("AC_OTBillRate") = rs("OTBR") & ""
                Session("AC_MinHours") = rs("AC_MinHours") & ""
                Session("AC_Memo") = rs("AC_Memo") & ""

                If Not IsDBNull(rs("DefaultGroupID")) Then
                    Me.txtActivityDefaultGroup.Text = CStr(rs("DefaultGroupID") & "")
                End If

                ' Booleans are stored as "True"/"False" text; fp_fillControls turns them back with
                ' CBool. A stored -1 becomes True, then "True". A null column leaves the earlier
                ' session value untouched.
                If Not IsDBNull(rs("ActivityBillable")) Then Session("ActivityBillable") = _
                    CType(CType(rs("ActivityBillable"), Boolean), String) & ""
                If Not IsDBNull(rs("IsInActive")) Then Session("IsInActive") = _
                    CType(CType(rs("IsInActive"), Boolean), String) & ""

                'class
                If Not IsDBNull(rs("ClassID")) Then
                    'check inactive
                    If Not gf_IsClassInActive(rs("ClassID").ToString) Then
                        txtClassID.Visible = False
                        gf_HandleMissingComboItem(ddClass, rs("ClassID").ToString)
                    Else
                        txtClassID.ReadOnly = True
                        txtClassID.Visible = True
                        txtClassID.Text = gf_GetClassName(rs("ClassID").ToString)
                    End If
                    Session("ClassID") = rs("ClassID").ToString
                Else
                    txtClassID.Visible = False
                    ' An empty ClassID makes fp_fillControls select the first class entry.
                    Session("ClassID") = ""
                End If
            Loop
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            gp_CloseReader(rs)
        End Try
    End Sub

    ''' <summary>
    ''' This procedure fills values controls from session variables values.
    ''' </summary>
    ''' <remarks>It is called after fp_UpdateSessionVars and before commandperform from myGrid_selectedIndexChanged.
    ''' It is also called when click on edit from grid.</remarks>
    Private Sub fp_fillControls()
        txtactcode.Text = Session("ActivityCode")
        txtactsub.Text = Session("ActivitySub")
        txtactdesc.Text = Session("ActivityDescription")
        ' Selection is cleared before the combos are filled, so no account carries over from the
        ' previous record.
        DDIncAccntID.SelectedIndex = -1 ' RQ issue 271 : this change should prevent accountantID from being populated 
        DDExpnseAccntID.SelectedIndex = -1
        Try
            fp_FillAccountCombos()
            Dim IncomeAccountID As String = CType(Session("ActivityIncomeaccountid"), String)
            ' A non-empty ID goes through gf_HandleMissingComboItem; an empty one selects the
            ' blank item appended by fp_FillAccountCombos.
            If Not IncomeAccountID = "" Then
                gf_HandleMissingComboItem(DDIncAccntID, IncomeAccountID)
            Else
                DDIncAccntID.SelectedValue = CType(Session("ActivityIncomeaccountid"), String)
            End If
            Dim ExpenseAccountID As String = CType(Session("ActivityExpenseaccountid"), String)
            If Not ExpenseAccountID = "" Then
                gf_HandleMissingComboItem(DDExpnseAccntID, ExpenseAccountID)
            Else
                DDExpnseAccntID.SelectedValue = CType(Session("ActivityExpenseaccountid"), String)
            End If
            ' An inactive or missing class selects entry 0 in the dropdown, while
            ' fp_UpdateSessionVars shows an inactive class by name in txtClassID.
            If Session("ClassID") & "" <> "" Then
                If Not gf_IsClassInActive(Session("ClassID").ToString) Then 'check inactive
                    gf_HandleMissingComboItem(ddClass, CType(Session("ClassID"), String))
                Else
                    ddClass.SelectedIndex = 0
                End If
            Else
                ddClass.SelectedIndex = 0
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

        TxtOther1.Text = Session("ActivityOther1")
        TxtOther2.Text = Session("ActivityOther2")
        TxtOther3.Text = Session("ActivityOther3")
        txtOther4.Text = Session("ActivityOther4")
        txtOther5.Text = Session("ActivityOther5")
        txtOther6.Text = Session("ActivityOther6")
        txtactrat1.Text = Session("Tax1_Rate")
        txtactrat2.Text = Session("Tax2_Rate")
        txtactrate3.Text = Session("Tax3_Rate")
        txtactcostrate.Text = Session("AC_CostRate")
        txtactbillrate.Text = Session("AC_BillRate")
        ' A missing or empty overtime rate shows "0" rather than an empty box.
        If Session("AC_OTBillRate") IsNot Nothing Then
            If Session("AC_OTBillRate").ToString <> "" Then
                txtactotbillrate.Text = Session("AC_OTBillRate")
            Else
                txtactotbillrate.Text = "0"
            End If
        Else
            txtactotbillrate.Text = "0"
        End If
        txtminhrs.Text = Session("AC_MinHours")
        ' The memo is converted with CRTF2Text before it is shown in the plain text box.
        txtactmemo.Text = CRTF2Text(CStr(Session("AC_Memo") & "")) '1105
        ' CBool of "True"/"False" restores the check state; a session key that was never set
        ' converts to False.
        chkBillable.Checked = CBool(Session("ActivityBillable"))
        chkinactive.Checked = CBool(Session("IsInActive"))

    End Sub

#End Region

#Region "Edit, Save, New, Cancel and Delete The Records"

    Protected Sub gridActivity_EditCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridActivity.EditCommand
        'On edit click of grid it update all session variables to submit its details on form

        fp_UpdateSessionVars()
        ' SetGridEditMode runs fp_UpdateSessionVars and fp_fillControls again, so the record is
        ' loaded twice on this path.
        fp_fillControls()
        SetGridEditMode()

    End Sub
    Private Sub gridActivity_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridActivity.Init
        ' Applies the rate decimal formatter to the two rate columns that fp_ImplementSecurities
        ' hides without rate access.
        Dim objControls() As Object = {gridActivity.Columns(10), gridActivity.Columns(11)}
        Dim dataNames() As Object = {"Rate", "Rate"}
        gf_ApplyDecimalFormatterToGridColumn(objControls, dataNames)
    End Sub
    ''' <summary>
    ''' The grid raises ItemCommand before SelectedIndexChanged, so the action stored here decides
    ''' whether the selection handler opens the delete confirmation or the edit panel. Any other
    ''' argument leaves the previous action in ViewState.
    ''' </summary>
    Protected Sub gridActivity_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridActivity.ItemCommand
        Dim commandText As String = e.CommandArgument.ToString()
        If commandText = "SelectRow" Then
            ViewState("action") = "Select"
        ElseIf commandText = "DeleteRow" Then
            ViewState("action") = "Delete"
        End If
    End Sub

    Private Sub gridActivity_ItemCreated(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridActivity.ItemCreated
        'Adding Tooltips to Headers of  grid table

        If e.Item.ItemType = ListItemType.Header Then

            ' Header tooltips are set as header cells are created; cell 4 gets the customisable
            ' activity name followed by "ID".
            e.Item.Cells(4).ToolTip = CType(Session("Activity_CustomLabel"), String) & "ID"
            e.Item.Cells(5).ToolTip = "Description"
            e.Item.Cells(6).ToolTip = "Billable"
            e.Item.Cells(10).ToolTip = "CostRate"
            e.Item.Cells(11).ToolTip = "BillRate"

        End If
    End Sub

    Protected Sub gridActivity_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridActivity.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType _
            = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.SelectedItem) _
            Or (e.Item.ItemType = ListItemType.AlternatingItem) Then


            'Add attributes to rows to select them on click or hover

            e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" _
                & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID _
                & "','" & Uri.EscapeDataString(e.Item.Cells(1).Text) & "',event,false);")
            e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" _
                & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID _
                & "','" & Uri.EscapeDataString(e.Item.Cells(1).Text) & "',event,true);")
            e.Item.Style("cursor") = "hand"
            e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"


            'disable grid imagebutton 
            e.Item.Cells(17).Enabled = CType(Session("giAC_AllowDelete"), Boolean)

            ' Rows whose cell 14 reads "YES" are drawn gray and italic with an "Inactive" tooltip.
            If e.Item.Cells(14).Text.Trim.ToUpper = "YES" Then
                e.Item.ToolTip = "Inactive"
                e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128)
                e.Item.Font.Italic = True
            End If

            ' Rows whose cell 6 reads "NO" get the row color and tooltip set here, and so does the
            ' ID link. The link is set separately because it carries its own color.
            If e.Item.Cells(6).Text.Trim.ToUpper = "NO" Then

                Dim rowHtmlColor As Color = ColorTranslator.FromHtml("#E64D41")

                e.Item.ToolTip = "Billable"
                e.Item.ForeColor = Drawing.Color.FromArgb(0, rowHtmlColor)
                CType(e.Item.FindControl("lnk_ActivityID"), LinkButton).ForeColor = Drawing.Color.FromArgb(0, rowHtmlColor)
            End If

        End If
    End Sub

    ''' <summary>
    ''' While ViewState SearchAct is true, the new page index is only stored and the grid is not
    ''' rebound here.
    ''' </summary>
    Protected Sub gridActivity_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridActivity.PageIndexChanged
        Try
            'Issue 170
            If Me.ViewState("SearchAct") IsNot Nothing AndAlso Me.ViewState("SearchAct") = True Then
                Me.ViewState("PageIndex") = e.NewPageIndex
                Exit Sub
            End If

            gridActivity.CurrentPageIndex = e.NewPageIndex
            ' Uses the sort saved by gridActivity_SortCommand. If the user never sorted, the value
            ' is Nothing and the rows come back unsorted.
            BindGrid(CType(Session("fs_OrderBy_AC"), String), e.NewPageIndex)
            gridActivity.SelectedIndex = -1

        Catch
        End Try
    End Sub

    Private Sub SetGridEditMode()
        Try
            ' In edit mode, code and sub are locked because the ActivityID is composed from them.
            ' Update and New follow the user's permissions.
            lnkSave.Enabled = False
            lnkUpdate.Enabled = CType(Session("giAC_AllowUpdate"), Boolean)
            lnkCancel.Enabled = True
            lnkNew.Enabled = CType(Session("giAC_AllowAddNew"), Boolean)
            txtactcode.Enabled = False
            txtactsub.Enabled = False
            txtactdesc.Focus()
            fp_UpdateSessionVars()
            fp_fillControls()
            ' Applied last, so permission-based disabling overrides the enables set at the top of
            ' this method.
            fp_ImplementSecurities()
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' This procedure spans grid footer control.
    ''' </summary>
    ''' <remarks>It is called when grid is rendered.</remarks>
    Protected Sub gridActivity_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridActivity.PreRender
        'Call function to span grid footer (datalabel) control
        gp_SpanDataGridFooter(gridActivity)
    End Sub
    ''' <summary>
    ''' This procedure updates controls and session varaibles on selected index change of grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub gridActivity_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridActivity.SelectedIndexChanged
        ViewState("Ac_mode") = "Edit"
        ViewState("ActivityID") = Nothing
        If Not gridActivity.SelectedItem Is Nothing Then ViewState("ActivityID") = gridActivity.SelectedItem.Cells(1).Text.Trim
        ' The delete path counts TimeEntry rows that use the activity. The count stored in
        ' ViewState decides in cmdPnlOk_Click whether OK actually deletes, and the message changes
        ' to suggest marking the record inactive instead.
        If ViewState("action") = "Delete" Then
            PanelAlert.Visible = True
            pnlBottom.Enabled = False
            gridActivity.Enabled = False
            Dim strActiviryID As String = ""
            If Request.QueryString("ActivityID") Is Nothing Then
                strActiviryID = gridActivity.SelectedItem.Cells(1).Text.Trim
            Else
                strActiviryID = Request.QueryString("ActivityID")
            End If
            Dim pStrSQL As String = "SELECT COUNT(ActivityID) FROM TimeEntry " & " WHERE ActivityID='" & Replace(strActiviryID, "'", "''") & "';"
            Dim dblCount As Integer = CType(gf_ExecuteQueryScalar(pStrSQL, Session("cnGlobal"), "Double"), Integer)
            ViewState("TEActivityCount") = dblCount

            If dblCount > 0 Then
                lblTextDesc.Text = "You have used this " & Session("Activity_CustomLabel") & " in " & Session("TECustomLabel") & ". " & vbNewLine & "You cannot delete it. We recommend marking it as inactive."
            Else
                lblTextDesc.Text = "Are you sure you want to delete the selected record?"
            End If
            Exit Sub
        End If
        ' Non-delete selections open the edit panel, load the record and refresh the attachment
        ' tooltip.
        HideControls("Hide Grid")
        SetGridEditMode()
        fp_GetCount_Attachments()
    End Sub


    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        'Checks for general fields if are empty 
        'Check for Code and Description
        If txtactcode.Text.Trim = "" Or txtactdesc.Text.Trim = "" Then

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Activity Code and Description are required fields.'); </script>")

            Return False
        End If

        Return True
    End Function

    Private Function ff_IsDuplicateActID(ByVal NewActID As String) As Boolean
        Dim SQL As String, intRecs As Integer

        ' fp_saveRecord passes the upper-cased "CODE:SUB" form.
        SQL = "SELECT Count(*) FROM Activity WHERE ActivityID='" & Replace(Trim(NewActID), "'", "''") & "'"
        ' Converted before the Try, so a failing scalar query raises to fp_saveRecord, which
        ' handles it there.
        intRecs = CType(gf_ExecuteQueryScalar(SQL, Session("cnGlobal")), Integer)
        Try
            If Not IsDBNull(intRecs) Then
                If intRecs > 0 Then
                    ' The alert is registered here, so callers only need to stop when the result
                    ' is True.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & Session("Activity_CustomLabel") & "' +'ID already exists.' ); </script>")
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try

    End Function

    Private Sub fp_NewActivity()
        txtactcode.Enabled = True
        txtactsub.Enabled = True
        ' Code and sub are editable only for new records; SetGridEditMode locks them again for
        ' existing ones.
        txtactcode.Focus()

        '111 - when add new clicks. Enable Groups as Add New will be clicked
        If Session("giAC_ActivityGroupRead") = True Then lnkGroup.Enabled = True

        lblSelectedActivity.Visible = False
        lnkSave.Enabled = CType(Session("giAC_AllowAddNew"), Boolean)
        lnkUpdate.Enabled = False
        lnkCancel.Enabled = True
        lnkNew.Enabled = False

        chkBillable.Checked = True
        chkinactive.Checked = False
        gridActivity.SelectedIndex = -1
        ' ReadOnly is lifted briefly so the class text box can be cleared, then set back.
        txtClassID.ReadOnly = False
        txtClassID.Text = ""
        txtClassID.ReadOnly = True

        fp_FillAccountCombos()
        fp_initializeControlValues() 'this has to be called after fp_FillAccountCombos() otherwise blank variable is selectedvalue in first dropdown assigned 
        ddClass.SelectedIndex = 0
    End Sub

    Private Sub fp_saveRecord()
        Dim SQLStr As String = String.Empty
        Try
            ' Checks run in this order: required fields, then duplicate ID, then custom field
            ' types. The first failure has already registered its alert, so the method just exits.
            If Not ff_GeneralRequiredFieldsExists() Then Exit Sub

            If ff_IsDuplicateActID(txtactcode.Text.Trim.ToUpper & ":" & txtactsub.Text.Trim.ToUpper) Then Exit Sub

            'validate other fields
            If Not (objCustomUIActivity.ValidateOtherFieldsForTypes(Me.Page)) Then Exit Sub

            Dim MyDataAdapter As OleDbDataAdapter
            Dim Mydatatable As New DataTable
            Dim MyRow As DataRow
            Dim MycommandBuilder As OleDbCommandBuilder
            Dim strCodeSub As String = String.Empty

            ' The condition never holds, so Fill returns no rows but gives the table the Activity
            ' schema. OleDbCommandBuilder then derives the INSERT that Update runs for the added
            ' row.
            SQLStr = "SELECT * FROM Activity WHERE 1 = 2 ;" ' Issue 1202
            MyDataAdapter = New OleDbDataAdapter(SQLStr, CType(Session("cnGlobal"), OleDbConnection))
            MycommandBuilder = New OleDbCommandBuilder(MyDataAdapter)
            MyDataAdapter.Fill(Mydatatable)

            ' Issue 1202
            ' Compose activity ID (i.e. unique ID) = Code + : + Sub
            MyRow = Mydatatable.NewRow
            ' The unique ID is code and sub joined by a colon. For example, code "DEV" and sub
            ' "01" give "DEV:01", stored with the case as typed.
            strCodeSub = txtactcode.Text.Trim & ":" & txtactsub.Text.Trim
            MyRow("ActivityID") = strCodeSub
            MyRow("ActivityCode") = txtactcode.Text.Trim
            MyRow("ActivitySub") = txtactsub.Text.Trim
            MyRow("ActivityDescription") = txtactdesc.Text.Trim
            MyRow("IncomeAccountID") = DDIncAccntID.SelectedValue
            MyRow("ExpenseAccountID") = DDExpnseAccntID.SelectedValue
            ' Apostrophes are removed from custom values rather than escaped; fp_UpdateRecord does
            ' the same.
            MyRow("Other1") = TxtOther1.Text.Replace("'", "")
            MyRow("Other2") = TxtOther2.Text.Replace("'", "")
            MyRow("Other3") = TxtOther3.Text.Replace("'", "")
            MyRow("Other4") = txtOther4.Text.Replace("'", "")
            MyRow("Other5") = txtOther5.Text.Replace("'", "")
            MyRow("Other6") = txtOther6.Text.Replace("'", "")
            ' Tax rates go through gf_ConvertUSNumToGlobalDecimal, while the cost, bill, overtime
            ' and minimum-hour values are stored as their trimmed text.
            MyRow("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrat1.Text.Trim)
            MyRow("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrat2.Text.Trim)
            MyRow("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrate3.Text.Trim)
            MyRow("AC_CostRate") = txtactcostrate.Text.Trim
            MyRow("AC_BillRate") = txtactbillrate.Text.Trim
            MyRow("OTBR") = txtactotbillrate.Text.Trim
            MyRow("AC_MinHours") = txtminhrs.Text.Trim
            MyRow("AC_Memo") = txtactmemo.Text.Trim

            ' Checked boxes store -1 and unchecked ones store 0, the same values fp_UpdateRecord
            ' writes.
            If chkBillable.Checked = True Then MyRow("ActivityBillable") = -1 _
                Else MyRow("ActivityBillable") = 0
            If chkinactive.Checked = True Then
                MyRow("IsInactive") = -1
            Else
                MyRow("IsInactive") = 0
            End If
            If ddClass.SelectedValue <> "" Then
                MyRow("ClassID") = ddClass.SelectedValue
                txtClassID.Visible = False
            Else
                MyRow("ClassID") = System.DBNull.Value 'This line is for Access
            End If

            ' Time stamps are stored in UTC.
            MyRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            If txtActivityDefaultGroup.Text.Trim <> "" Then
                MyRow("DefaultGroupID") = gf_ValidateConstraints(txtActivityDefaultGroup.Text.Trim, "String")
            Else
                txtActivityDefaultGroup.Text = "ALL"
                MyRow("DefaultGroupID") = gf_ValidateConstraints(txtActivityDefaultGroup.Text.Trim, "String")
            End If

            Mydatatable.Rows.Add(MyRow)
            MyDataAdapter.Update(Mydatatable)

            gp_UpdateGroupTables(Session("cnGlobal"), strCodeSub, "Activity", Session("gs_DataProvider"), "")

            ' Restricted users are linked to the new code in EmployeeControl, so BindGrid's INNER
            ' JOIN still lists it for them.
            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'insert into Employee Control Table if user is not a Supervisor
                fp_UpdateEmployeeControlTable(strCodeSub, "Activity")
            End If

            BindGrid()

            WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "New", txtactcode.Text)

            lnkSave.Enabled = False

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
            txtactcode.Enabled = False
            txtactsub.Enabled = False
            ' Resets the form for another new record and keeps the edit panel open.
            fp_NewActivity()
            txtBufferState.Value = "0"
            HideControls("Hide Grid")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub

    Private Sub fp_UpdateRecord()
        Try
            Dim strActID As String
            Dim strSB As New StringBuilder
            ' The ID comes from the query string first, then from ViewState (set when a row was
            ' selected), and only then from the selected row.
            If Request.QueryString("ActivityID") Is Nothing Then
                If Not ViewState("ActivityID") Is Nothing AndAlso ViewState("ActivityID") <> "" Then
                    strActID = ViewState("ActivityID")
                Else
                    strActID = gridActivity.SelectedItem.Cells(1).Text.Trim.ToUpper
                End If
            Else
                strActID = Request.QueryString("ActivityID").ToUpper
            End If


            If Not ff_GeneralRequiredFieldsExists() Then Exit Sub

            'validate other fields
            If Not objCustomUIActivity.ValidateOtherFieldsForTypes(Me.Page) Then Exit Sub

            ' Code and sub are not in the SET list, so an update never changes the ActivityID.
            strSB.Append("UPDATE Activity SET ")

            strSB.Append("ActivityDescription='" & Replace(txtactdesc.Text.Trim, "'", "''") & "',")
            ' Numbers go through ff_ToSqlNumber so the literal uses a period decimal separator
            ' whatever the culture.
            strSB.Append("Tax1_Rate=" & ff_ToSqlNumber(txtactrat1.Text.Trim) & ",")
            strSB.Append("Tax2_Rate=" & ff_ToSqlNumber(txtactrat2.Text.Trim) & ",")
            strSB.Append("Tax3_Rate=" & ff_ToSqlNumber(txtactrate3.Text.Trim) & ",")
            strSB.Append("AC_MinHours=" & ff_ToSqlNumber(txtminhrs.Text.Trim) & ",")
            strSB.Append("AC_CostRate=" & ff_ToSqlNumber(txtactcostrate.Text.Trim) & ",")
            strSB.Append("AC_BillRate=" & ff_ToSqlNumber(txtactbillrate.Text.Trim) & ",")
            strSB.Append("OTBR=" & ff_ToSqlNumber(txtactotbillrate.Text.Trim) & ",")
            strSB.Append("IncomeAccountID='" & Replace(DDIncAccntID.SelectedValue, "'", "''") & "',")
            strSB.Append("ExpenseAccountID='" & Replace(DDExpnseAccntID.SelectedValue, "'", "''") & "',")
            strSB.Append("Other1='" & TxtOther1.Text.Replace("'", "") & "',")
            strSB.Append("Other2='" & TxtOther2.Text.Replace("'", "") & "',")
            strSB.Append("Other3='" & TxtOther3.Text.Replace("'", "") & "',")
            strSB.Append("Other4='" & txtOther4.Text.Replace("'", "") & "',")
            strSB.Append("Other5='" & txtOther5.Text.Replace("'", "") & "',")
            strSB.Append("Other6='" & txtOther6.Text.Replace("'", "") & "',")

            If chkBillable.Checked = True Then strSB.Append("ActivityBillable=-1,") _
                Else strSB.Append("ActivityBillable=0,")
            If chkinactive.Checked = True Then
                strSB.Append("IsInactive=-1,")
            Else
                strSB.Append("IsInactive=0,")
            End If
            If ddClass.SelectedValue <> "" Then
                strSB.Append("ClassID='" & Replace(ddClass.SelectedValue, "'", "''") & "',")
                txtClassID.Visible = False
            Else
                strSB.Append("ClassID=NULL,") 'Set classid as null when the selected index value is selected as standard
            End If
            ' Group and memo text are passed through gf_CleanString and apostrophes are then
            ' doubled.
            strSB.Append("DefaultGroupID='" & Replace(gf_CleanString(txtActivityDefaultGroup.Text.Trim), "'", "''") & "',")
            strSB.Append("AC_Memo='" & Replace(gf_CleanString(txtactmemo.Text.Trim), "'", "''") & "',")
            ' LastUpdated is written in UTC through MakeUSDATE.
            strSB.Append("LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'")
            strSB.Append(" WHERE ActivityID='" & Replace(strActID, "'", "''") & "';")

            gf_ExecuteQuery(Session("cnGlobal"), strSB.ToString)

            BindGrid()

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
            WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "Modify", txtactcode.Text)
            txtBufferState.Value = "0"
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Formats the converted value with the invariant culture, parses it back as a decimal and
    ''' emits invariant text. For example, "1E2" becomes "100". Text that is not a number throws
    ''' FormatException, which fp_UpdateRecord passes to gp_ExceptionHandler, and no update runs.
    ''' </summary>
    Private Function ff_ToSqlNumber(ByVal pValue As String) As String
        Dim pNumber As String = Convert.ToString(gf_ConvertNumToUSDecimal(pValue), System.Globalization.CultureInfo.InvariantCulture)
        Return Decimal.Parse(pNumber.Trim, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' This procedure calls when user clicks on delete image button on grid 
    ''' and confirmation message is displayed.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdDelete_Click()
        fp_DelRecord()

    End Sub

    Private Sub fp_DelRecord()

        Dim StrError As String = String.Empty
        Dim pDialogResult As Short = 0
        Dim strActivityCode As String = ""
        Dim strSQL As String = ""

        ' The query-string ID wins over the selected row, the same precedence used when the record
        ' was loaded.
        If Request.QueryString("ActivityID") Is Nothing Then
            strActivityCode = gridActivity.SelectedItem.Cells(1).Text.Trim
        Else
            strActivityCode = Request.QueryString("ActivityID")
        End If

        If gridActivity.SelectedIndex < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Select a record to delete.'); </script>")
            Return
        End If

        ' The built-in vacation, sick, holiday and comp codes can never be deleted.
        If ff_CheckforStandardCodes(strActivityCode, "Delete") = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','This is a standard Activity and can not be deleted.'); </script>")
            Exit Sub
        End If

        Try
            pDialogResult = gf_DeleteRecord(strActivityCode, "ActivityID", "Activity", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))

            ' A result of 0 from gf_DeleteRecord adds a change-history entry for the ID.
            If pDialogResult = 0 Then gp_ChangeIDHistoryAddRecord(1, "Activity", strActivityCode, strActivityCode, Session("gs_UserID").ToString)

            ' ProjectControl links of type 2 for the ID are removed whatever gf_DeleteRecord
            ' returned.
            strSQL = "DELETE FROM ProjectControl WHERE ControlType=2 AND ControlID = '" & Replace(strActivityCode, "'", "''") & "'"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

            WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "Delete", Me.txtactcode.Text)
            ' fp_Cancel rebinds and reopens the first row of the page in edit mode.
            fp_Cancel()
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub
    ''' <summary>
    ''' This function checks if supplied Activity ID string is one of built in activity.
    ''' </summary>
    ''' <param name="ID">ID parameter conataining Activity ID code.</param>
    ''' <param name="action">Action parameter specifies Delete or Update action.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ff_CheckforStandardCodes(ByVal ID As String, ByVal action As String) As Boolean

        ' Default standard codes: ActivityID 
        Session("gs_DefaultGENVAC") = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        ' The standard IDs come from settings, defaulting to GEN:VAC, GEN:SICK, GEN:HOL and
        ' GEN:COMP, and are re-read on every call. Matching is case-insensitive.
        Session("gs_DefaultGENSICK") = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")
        'Check First for standard ActivityID
        Select Case ID.ToUpper
            Case CStr(Session("gs_DefaultGENCOMP")).ToUpper,
                    CStr(Session("gs_DefaultGENHOL")).ToUpper,
                    CStr(Session("gs_DefaultGENSICK")).ToUpper,
                    CStr(Session("gs_DefaultGENVAC")).ToUpper
                'The ID is one of the built in activities

                Select Case action
                    Case "Delete"
                        Return True
                    Case "Update"
                        ' For an update, a standard code is reported when its code:sub would
                        ' change or when it is marked billable. For example, "GEN:VAC" with
                        ' billable unchecked reaches Return Nothing, which gives False.
                        If Not (txtactcode.Text.Trim.ToUpper & ":" & txtactsub.Text.Trim.ToUpper = ID) Or _
                            chkBillable.Checked = True Then
                            Return True
                        End If
                End Select

            Case Else
                Return False
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' This procedures prints report with or without filters.
    ''' </summary>
    ''' <remarks>It is called on print report option click.</remarks>
    Private Sub fp_PrintReport()
        Dim RptFileName As String
        ' The report file is taken from ReportsPath\Activity.
        RptFileName = Session("ReportsPath") & "\Activity" & "\" & "Activity Codes Master File.rpt"
        Dim RptSelect As String = ""
        ' With active-only checked, the report's selection formula keeps only IsInActive=0,
        ' matching the list; otherwise the report is unfiltered.
        If chk_Status.Checked Then RptSelect = "({Activity.IsInActive}=0)"
        gp_PrintReportWithFilters(RptFileName, RptSelect)
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_PrintReport()
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub


#End Region

#Region "Sort Command Function"

    ''' <summary>
    ''' This procedure sorts grid record based on sort field clicked or sort order ascending or descending.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridActivity_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridActivity.SortCommand

        Dim dt As New DataTable
        Try
            Dim SortF As String

            'get the previous sort order, tag
            If Session("fs_LastSortField_AC") = e.SortExpression.ToString() Then
                If Session("fs_LastSortOrder_AC") = "ASC" Then
                    SortF = e.SortExpression.ToString() & " DESC"
                    Session("fs_LastSortOrder_AC") = "DESC"
                Else
                    SortF = e.SortExpression.ToString() & " ASC"
                    Session("fs_LastSortOrder_AC") = "ASC"
                End If
            Else
                'default to ascending
                SortF = e.SortExpression.ToString() & " ASC"
                Session("fs_LastSortOrder_AC") = "ASC"
            End If
            'save the new sort field
            Session("SortField_AC") = e.SortExpression.ToString()
            fp_ChangeButtonCaption(CStr(Session("SortField_AC")))

            ' Saved in Session so that paging and fp_Cancel rebind with the same order.
            Session("fs_OrderBy_AC") = "ORDER BY " & SortF
            ' Unlike BindGrid, this query has the employee-control join but no status filter or
            ' search clause, and it does not update the pager total.
            Session("fs_sSQL_AC") = "SELECT * FROM Activity "

            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Session("fs_sSQL_AC") += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                Session("fs_sSQL_AC") += "ON Activity.ActivityID = EC.ControlID "
            End If

            Session("fs_sSQL_AC") += CStr(Session("fs_OrderBy_AC")) & ";"
            dt = gf_GetDataTable(Session("cnGlobal"), CStr(Session("fs_sSQL_AC")), gridActivity.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords_AC"))
            gridActivity.DataSource = dt
            gridActivity.DataBind()
            Session("fs_LastSortField_AC") = e.SortExpression.ToString() ' save last sort field for display

            gridActivity.SelectedIndex = -1

            ' Also stored per user, so fp_GetActivitySettings restores the sort on the next first
            ' load.
            gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_ACTIVITY", SortF, True, Session("gs_UserID").ToUpper())
        Catch
        End Try
    End Sub

    Private Sub fp_ChangeButtonCaption(ByVal setText As String)
        Select Case setText
            Case "IsProduct"
            Case "ActivitySub"
            Case "ActivityCode"
            Case "ActivityDescription"
            Case "AC_CostRate"
            Case "AC_BillRate"
            Case "OTBR"
            Case "ActivityBillable"
            Case "AC_MinHours"
            Case "Tax1_Rate"
            Case "Tax2_Rate"
            Case "Tax3_Rate"
            Case "IsInActive"
            Case "IncomeAccountID"
            Case "ExpenseAccountID"
        End Select

    End Sub
#End Region

#Region "Find Rows From Table"

    Public Function ff_findRows(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String) As System.Data.DataTable
        Dim dt As New DataTable
        ' The data adapter opens and closes the connection itself when it is closed.
        Dim dp As OleDbDataAdapter = New OleDbDataAdapter(SQL, pcnGlobal)
        dp.Fill(dt)
        Return dt
    End Function

#End Region


#Region "Button Click Events"

    ''' <summary>
    ''' It opens edit panel to add new record
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Mode is set before HideControls, which hides the attachment and navigation links outside
        ' Edit mode.
        ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")

    End Sub

    ''' <summary>
    ''' It saves a new record in the database.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveRecord()
    End Sub


    ''' <summary>
    ''' It updates record in the database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateRecord()
    End Sub

    ''' <summary>
    ''' It takes form in initial state
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lnkCancel_Click()
        ' Rebinds with the default ID order and prepares a new record, then re-enables New from
        ' the user's permission.
        BindGrid("ORDER BY ActivityID;")
        fp_NewActivity()
        lnkNew.Enabled = CType(Session("giAC_AllowAddNew"), Boolean)
        lnkCancel.Enabled = False
    End Sub


    Private Sub fp_Cancel()
        Try
            ' After a delete, a page that held one row is likely empty, so paging restarts at page
            ' 0.
            If gridActivity.Items.Count = 1 Then gridActivity.CurrentPageIndex = 0
            BindGrid(CType(Session("fs_OrderBy_AC"), String), gridActivity.CurrentPageIndex)
            ' The first row of the rebound page is selected and loaded into the edit panel by
            ' SetGridEditMode.
            gridActivity.SelectedIndex = 0
            SetGridEditMode()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' It is used to set rights of user and access level of rights.
    ''' It deletes existing record from database and delete that record from grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lnkDelete_Click()
        fp_DelRecord()
    End Sub

    ''' <summary>
    ''' It indicates that show active or inactive records
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_Status.CheckedChanged

        ' Clearing the stored search query makes the rebind list by status alone.
        Session("SearchQuery") = Nothing

        If chk_Status.Checked = True Then
            Session("ActivityStatus") = 0
            ' Stores "1" or "0", which fp_GetActivitySettings reads back as the checkbox state.
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_ACTIVITY", "1", True, UCase(Session("gs_UserID")))

        Else
            Session("ActivityStatus") = -1
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_ACTIVITY", "0", True, UCase(Session("gs_UserID")))
        End If
        BindGrid()

        ' Selection is cleared because row positions change after the rebind.
        gridActivity.SelectedIndex = -1
    End Sub

#End Region
#Region "Insert Into Employee Control Table"
    Public Sub fp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)

        ' A blank ID stops the method unless DoAll is set; a blank table name always stops it.
        If pID.Trim = "" And Not DoAll Then Exit Sub
        If pTable.Trim = "" Then Exit Sub

        Dim strSQL As String, strReturn As String

        Try

            Select Case pType

                Case "DELETE"
                Case Else
                    Select Case pTable
                        Case "Activity"

                            strSQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & Session("gs_UserID") & "' AND ControlType =2 AND ControlID='" & Replace(pID, "'", "''") & "';"
                            ' Inserts a link only when none exists, so repeated calls do not
                            ' create duplicate EmployeeControl rows. An empty scalar result counts
                            ' as none.
                            strReturn = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                            If strReturn = "0" Or strReturn = "" Then

                                strSQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated,Billable)"

                                ' The SQL provider takes quoted GUID and date literals; the other
                                ' provider uses {guid {...}} and #date# syntax. Billable is CInt
                                ' of the checkbox, so checked gives -1 and unchecked gives 0.
                                If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                                    strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & Session("gs_UserID") & "',2,'" & Replace(pID, "'", "''") & "','" & _
                                                                            MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'," & CInt(chkBillable.Checked) & ");"
                                Else
                                    strSQL += " VALUES ({guid {" & Guid.NewGuid.ToString & "}},'" & Session("gs_UserID") & "',2,'" & Replace(pID, "'", "''") & "',#" & _
                                                                            MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#," & CInt(chkBillable.Checked) & ");"
                                End If

                                gf_ExecuteQuery(Session("cnGlobal"), strSQL)

                            End If

                    End Select

            End Select


        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try


    End Sub
#End Region

#Region "To Validate The Other1 - Other7 Values Against There Types"

    ''' <summary>
    ''' The two arrays are parallel: othertype(i) gives the expected type for txtOther(i). Empty
    ''' boxes are skipped. The first invalid value clears its box, takes focus, registers an alert
    ''' and returns False.
    ''' </summary>
    Private Function fp_ValidateActivityOtherFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean

        Try
            Dim i As Short

            For i = 0 To txtOther.Length - 1

                If txtOther(i).Text <> "" Then

                    ' Types other than NUMERIC, DATE and CURRENCY accept any text.
                    Select Case othertype(i).ToUpper

                        Case "NUMERIC"
                            If Not (IsNumeric(txtOther(i).Text.Trim)) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Numeric Value.'); </script>")
                                txtOther(i).Text = ""
                                txtOther(i).Focus()
                                Return False
                            End If

                        Case "DATE"
                            If Not (IsDate(txtOther(i).Text.Trim)) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Date.'); </script>")
                                txtOther(i).Text = ""
                                txtOther(i).Focus()
                                Return False
                            End If

                        Case "CURRENCY"
                            Try
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, System.Globalization.NumberStyles.Currency))
                                ' convert user's currency to current UI Culture's currency
                                txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                            Catch ex As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Currency Value. '); </script>")
                                txtOther(i).Text = ""
                                txtOther(i).Focus()
                                Return False
                            End Try

                    End Select

                End If

            Next

            Return True

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Function

#End Region
#Region "Hide Display Controls "
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        ' Both sides are trimmed and upper-cased, so the mode match ignores case. A mode that
        ' matches neither case changes nothing.
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "none")
                pnlEditPanel.Style.Add("top", "55px")
                pnlTB.Style.Add("display", "none")
                pnlBottom.Style.Add("display", "block")
                gridActivity.Style.Add("display", "block")
                ' Returning to the list resets the buffer state.
                txtBufferState.Value = "0"
            Case "Hide Grid".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "block")
                pnlEditPanel.Style.Add("top", "55px")
                pnlTB.Style.Add("display", "block")
                ' Attachments and next/previous navigation are offered only for existing records
                ' in Edit mode.
                If ViewState("Ac_mode") = "Edit" Then
                    lnkAttachFiles.Visible = True
                    lnkNext.Visible = True
                    lnkPrevious.Visible = True
                Else
                    lnkAttachFiles.Visible = False
                    lnkNext.Visible = False
                    lnkPrevious.Visible = False
                End If

                pnlBottom.Style.Add("display", "none")
                gridActivity.Style.Add("display", "none")
        End Select
    End Sub

    Protected Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        ' Stores the user's display settings before the panel switches to a new record.
        fp_SaveDisplaySettings()

        ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")

    End Sub
    Protected Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNew.Click
        ' With two Nothing arguments, VB picks the more specific ImageClickEventArgs overload, so
        ' this calls the other handler and does not call itself.
        cmdAddNew_Click(Nothing, Nothing)
    End Sub
#End Region

    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Save and Update are shown only when enabled. When both are disabled, Save stays visible
        ' so the panel keeps its button row.
        lnkSave.Visible = lnkSave.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled

        'issue: 582 - avoid activity panel disappearing on postback
        If Not lnkSave.Enabled And Not lnkUpdate.Enabled Then
            lnkSave.Visible = True
        End If

        ' Custom fields are built and rendered only while HideControls has hidden the grid, that
        ' is, while the edit panel is shown.
        If gridActivity.Style("Display") = "none" Then
            objCustomUIActivity.CreateCustomList(False)
            objCustomUIActivity.RenderCustomFields()
        End If
        ' Cleared on every render, so multi-row selections for batch change last only until the
        ' next postback.
        Me.hidSelectedRow.Value = ""
    End Sub

    Protected Sub lnkPrintEditPanel_Click(sender As Object, e As EventArgs) Handles lnkPrintEditPanel.Click
        fp_PrintReport()
    End Sub

    Protected Sub lnkCancel_Click(sender As Object, e As EventArgs) Handles lnkCancel.Click
        ' An inactive record is not in an active-only list, so its selection is cleared before the
        ' list is shown again.
        If chkinactive.Checked AndAlso chk_Status.Checked Then
            gridActivity.SelectedIndex = -1
        End If

        lnkNew.Enabled = CType(Session("giAC_AllowAddNew"), Boolean)
        lnkCancel.Enabled = False
        HideControls("Hide Edit Panel")
    End Sub

    Private Sub fp_AttachFiles()

        ' Requires either a selected row or a query-string ID; otherwise the user is asked to
        ' select an entry first.
        If gridActivity.SelectedIndex <> -1 Or Request.QueryString("ActivityID") IsNot Nothing Then
            Dim ActivityID As String = ""
            If Request.QueryString("ActivityID") Is Nothing Then
                If Not ViewState("ActivityID") Is Nothing AndAlso ViewState("ActivityID") <> "" Then
                    ActivityID = Uri.EscapeDataString(ViewState("ActivityID").ToString.Trim)
                Else
                    ActivityID = Uri.EscapeDataString(gridActivity.SelectedItem.Cells(1).Text)
                End If
            Else
                ActivityID = Uri.EscapeDataString(Request.QueryString("ActivityID"))
            End If

            ' Escaped a second time: FileAttach unescapes the ID again after the request's own decoding.
            Dim strJscript As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?" & "ID=" & Uri.EscapeDataString(ActivityID) & ""
            strJscript += "&Type=" & FileAttachmentEntryType.Activity & "'"
            If ActivityID <> "" Then
                ' The window-open parameters come from Session, and the script also focuses the
                ' new window.
                ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "MyWin", strJscript & "," & "'FileAttach'" & "," & CType(Session("FileLinkingWindowsOpenParams"), String) & ");Wnd.focus()" & "<" & "/script>")
            End If
        Else
            'If Not record is selected then display error message
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
            Exit Sub
        End If
    End Sub
    Protected Sub lnkAttachFiles_Click(sender As Object, e As EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub
    Protected Sub cmdPnlOk_Click(sender As Object, e As EventArgs) Handles cmdPnlOk.Click
        ' The delete runs only when no time entries used the activity. A missing count converts to
        ' 0, which allows the delete. The panel is then closed and the grid re-enabled either way.
        If CInt(ViewState("TEActivityCount")) <= 0 Then fp_DelRecord()
        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        gridActivity.Enabled = True
        gridActivity.SelectedIndex = -1
    End Sub
    Protected Sub cmdPnlCancel_Click(sender As Object, e As EventArgs) Handles cmdPnlCancel.Click
        ' Closes the confirmation without deleting and re-enables the list.
        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        gridActivity.Enabled = True
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRows.SelectedIndexChanged
        ' Paging restarts at 0 because the old index may be beyond the last page at the new size.
        ' The chosen index is stored per user for fp_GetActivitySettings.
        gridActivity.CurrentPageIndex = 0
        gridActivity.PageSize = CType(ddRows.SelectedValue, Integer)
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_ACTIVITY", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        BindGrid()
        gridActivity.SelectedIndex = -1
    End Sub

    Protected Sub lnkNext_Click(sender As Object, e As EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub lnkPrevious_Click(sender As Object, e As EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub
    ''' <summary>
    ''' This procedure allows record navigation from one record to next from activity code list control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_MoveNext()
        lnkPrevious.Enabled = True
        Dim TotalRows As Integer = gridActivity.Items.Count
        ' Navigation stays on the current grid page; on the last row Next is disabled instead of
        ' moving.
        If TotalRows > 0 And gridActivity.SelectedIndex < TotalRows - 1 Then
            gridActivity.SelectedIndex = gridActivity.SelectedIndex + 1
            fp_UpdateSessionVars()
            fp_fillControls()
            SetGridEditMode()
        Else
            lnkNext.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This procedure allows record navigation from one record to previous from activity code list control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_MovePrevious()
        lnkNext.Enabled = True
        Dim TotalRows As Integer = gridActivity.Items.Count
        ' On the first row, Previous is disabled instead of moving; Next is re-enabled on every
        ' call.
        If TotalRows > 0 And gridActivity.SelectedIndex > 0 Then
            gridActivity.SelectedIndex = gridActivity.SelectedIndex - 1
            fp_UpdateSessionVars()
            fp_fillControls()
            SetGridEditMode()
        Else
            lnkPrevious.Enabled = False
        End If
    End Sub


End Class
