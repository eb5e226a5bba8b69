' Code-behind for the vendor bill entry page. Page_Load first ends the response if the session
' marker or the vendor bill permission check fails. On a first load it fills dates, dropdowns,
' settings, security flags and both grids, and may select a bill named in the query string. On a
' postback it only acts on a hidden delete flag. Unless the query-string selection exits early,
' the request then reapplies saved filters and either enters previous-bill mode or deletes the
' attachments of a deleted bill, using Session and ViewState as shared state.
Imports System
Imports System.Drawing
Imports System.Globalization
Imports System.Math
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports BQHelper
Imports BQHelper.BQIcon

Partial Class frmVendorBills
    Inherits BasePage


#Region " Standard functions "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dtGraceDate As Date
        Dim strVB As String
        Dim chk As Object

        ' A Session("ID") that differs from the current SessionID means the session was lost, so
        ' Response.End stops every later step of the page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Add security access on page code
        If Session("MainSecurity_VendorBill") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            ' Response.End halts processing here, so none of the loading below runs without the
            ' vendor bill permission.
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)
        If Not (Me.Page.IsPostBack) Then
            'Set Date format hidden field value. hiddenDateValue
            Me.currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            ' The lower-cased short date pattern is shortened to a two-digit year for client
            ' script. For example, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            Me.currentDateString.Value = Me.currentDateString.Value.Replace("yyyy", "yy")
            txtDate.Text = Today.ToShortDateString()
            ' The default due date is thirty days after today, matching the grace period that
            ' fp_SetGraceDays stores when the first term entry is selected.
            dtGraceDate = DateAdd(DateInterval.Day, 30, Today())
            txtDueDate.Text = dtGraceDate.ToShortDateString()
            lblTotalVBAmount.Visible = False
            'Display # of Rows and Number of rows in data grid based on size of base page AA-1064
            gp_FillNumofGridRowsDropdown(ddRows)
            mdlGProc.gp_FillClassList(Me.ddClassList, False)
            'For allowing duplicate Vendor bill numbers
            ViewState("fb_AllowDuplicateVBNum") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_ALLOW_DUPLICATE_VB_NUMBER", "0", False, ""))
            fp_getUserSecurity_VB(Session("gs_UserID"))
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            'Expense Log Operations
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_GetVBSettings()
            fp_FillList()
            mdlGProc.gp_FillTermsCombo(ddVBTerm, True, True)
            mdlGProc.gp_fillAccountsCombo(ddAcctPayable, 0, "", False, False)
            fp_FillActExpItems()
            fp_ClickNew()
            'Fill with NULL the purchase order GRID
            fp_fillGridVendorBillItems(String.Empty, 0)
            fp_SetCustomLabels()
            FP_VBillIcon_OnClickedFromOthers()
            Call fp_SetControlAttributes()
            gp_MessageAlert(7, Me.Page, False)

            ' ddRows must already be filled at this point, because the page size is read from its
            ' selected item. If the list were empty, SelectedItem would be Nothing and the cast
            ' would fail.
            Call fp_fillGridPreviousVendorBill(Me.gridPreviousVBs.CurrentPageIndex, "", CType(ddRows.SelectedItem.Value, Integer))
            ' A value of 0 records that the previous-bills tab has not yet been clicked in this
            ' page's life.
            ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
            'display icons which were close on click of the search icon (Global search)
            If Not Request.QueryString("FromGlobalSearch") Is Nothing Then
                ' Controls for previous bills are shown only when the FromGlobalSearch parameter
                ' converts to True.
                If CBool(Request.QueryString("FromGlobalSearch")) = True Then
                    fp_ShowHideControlsForPreviousVBs()
                End If
            End If
            ' This runs after ddVBTerm is filled, because the grace days come from its selected
            ' term.
            fp_SetGraceDays()
            'Sort the previous vb grid grid should be initialised when we click on new.
            fp_SortSessionInitialize()
            If Not Request.QueryString("operation") Is Nothing Then
                ' ToUpper makes the operation name match regardless of case.
                If Request.QueryString("operation").ToString.ToUpper = "SELECTENTRY" Then
                    strVB = Request.QueryString("VBnumber")
                    ' Only the rows bound on the current grid page are searched. Each row whose
                    ' bill link text equals VBnumber is selected, and the selection handler is
                    ' called directly.
                    For Each chk In gridPreviousVBs.Items
                        If CType(chk.FindControl("LnkBillNumber"), LinkButton).Text = strVB Then
                            gridPreviousVBs.SelectedIndex = chk.ItemIndex
                            gridPreviousVBs_SelectedIndexChanged(Nothing, Nothing)
                        End If
                    Next
                    ' Exiting here skips the filter restore, previous-mode and attachment-deletion
                    ' steps for this request.
                    Exit Sub
                End If
            End If
        Else
            'If delete is clicked without selecting any vendor bill - ex. using back button, 
            If Request.Form("hdnDeleteVB") <> Nothing AndAlso Request.Form("hdnDeleteVB") = "1" Then
                lnkDelete_Click(Nothing, Nothing)
            End If
        End If

        ' Returning false from onclick keeps the user from toggling this checkbox in the browser.
        Me.chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")
        Me.lnkPrint.Enabled = CType(Session("giVB_AllowPrint"), Boolean)
        ''''PERSISTING THE FILTER VALUES FOR Vendor Bills STARTED
        Try
            ' The filter page sets this flag. The filters are reapplied once and the flag is then
            ' cleared, so later postbacks do not repeat the work.
            If Session("FromFilterPage") = True Then
                chkFilters_CheckedChanged(Nothing, Nothing)
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    ' The script's try/catch ignores a stored control ID that matches no element
                    ' on the page.
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript>try{document.getElementById('" & Session("Control_ID") & "').focus();}catch(e){}</script>")
                    Session("Control_ID") = ""
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
        ''''PERSISTING THE FILTER VALUES FOR Vendor Bills ENDED
        If Session("CurrentVbID") <> "" Then
            fp_SetPreviousMode()
        Else
            'Delete Files
            If Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then

                Call gp_DeleteAttachedFiles(ViewState("VBNumberDeletd"), "Vendor Bills", FileAttachmentEntryType.VendorBill)
                ' Clearing the stored number stops a later postback from deleting the same
                ' attachments again.
                ViewState("VBNumberDeletd") = ""
            End If
        End If
    End Sub

#End Region

#Region "-Previous Vendor Bills page on load Functions-"

    ''' <summary>
    ''' Selecting the first term gives 30 grace days. Any other term asks mdlGProc for that term's
    ''' grace days, and a failure is passed to the exception handler instead of stopping the page
    ''' load.
    ''' </summary>
    Private Sub fp_SetGraceDays()
        Try
            If ddVBTerm.SelectedIndex = 0 Then
                ViewState("Previous_GraceDays") = 30
            Else
                ViewState("Previous_GraceDays") = mdlGProc.gf_GetGraceDays(ddVBTerm.SelectedValue)
            End If
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' This resets the previous-bills sort to no field, ascending.
    ''' </summary>
    Private Sub fp_SortSessionInitialize()
        Session("SortPreVBField") = ""
        Session("SortPreVBOrder") = "ASC"
    End Sub

#End Region

#Region "-Standard Sub - Purpose is to specify custom attribute for various controls - Nothing in sub for Now-"

    ''' <summary>
    ''' This is called during the first load but holds no statements.
    ''' </summary>
    Private Sub fp_SetControlAttributes()


    End Sub

#End Region

#Region "Setting Labels"

    Public Sub fp_SetCustomLabels()

        ' The autocomplete setting is read once per session for the user ID in upper case and then
        ' reused from Session.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper()))
        End If

        ' If VNDRCustonLabel is "Supplier", the label reads "Supplier ID:". An empty custom label
        ' falls back to the fixed text.
        lblVendorID.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID:", Session("VNDRCustonLabel") & " ID:")
        Lblproject.Text = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:")
        ' The header of column index 3 follows the project label, and DataBind rebinds the grid so
        ' the new header appears.
        gridVendorBillsItems.Columns(3).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
        gridVendorBillsItems.DataBind()
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ") /"
        FilterExp.Text = " (" & Session("EC_CustomLabel") & ")"
        lnkDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        lblTitle.Text = Session("PurchaseOrder_CustomLabel") & " Without Bill"
        Label3.Text = "Unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel")
        Me.Page.Title = Session("VNDRCustonLabel") & "Bill"   'Page heading in the browser should be changed accordig to the custom label.
    End Sub

#End Region

#Region "OPEN VENDOR BILL FROM INCOICE"

    ''' <summary>
    ''' When another screen passes VendorBillIDFrmOtherScreen, the page switches to previous-bill
    ''' mode during its first load.
    ''' </summary>
    Private Sub FP_VBillIcon_OnClickedFromOthers()
        If IsNothing(Request.QueryString("VendorBillIDFrmOtherScreen")) = False Then  'To check whether page is calling from others screen.
            fp_SetPreviousMode()  'To display all the previous VB icons on the page.
        End If
    End Sub

#End Region

End Class
