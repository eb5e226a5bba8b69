' Drives the budget maintenance page, gating each request on session identity and per-user budget
' permissions before any data is loaded. Init configures the custom-field helper. Load either does
' first-time setup (security, combos, sort order, selected budget, client scripts) or, on postback
' or after a session-expiry resume, reopens work parked in Session keys such as NewBudgetID and
' NewCreatdEstimateIDFrmBudget. fp_BudgetSecurity turns a pipe-delimited security string into
' Session and ViewState flags, which Load and the toolbar links read. Session("SessionExpired")
' decides throughout whether control defaults are reset or the earlier state is kept.
Option Strict Off
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64.TimeLockProduct
Partial Public Class Budget
    Inherits BasePage

    '''<summary>
    '''InitializeComponent method.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Load, so the custom-field helper already holds its three "other" text boxes and
    ''' the postback flag when Load runs; gi_CustomCount is set to 3 to match that array.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        gi_CustomCount = 3
        objCustomUIBudget = New clsCustomFields
        With objCustomUIBudget
            .CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
            .CustomModuleID = "Budget"
            .IsPagePostBack = Me.Page.IsPostBack
        End With

        InitializeComponent()


    End Sub

#Region "Procedures"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)

        ' A stored session ID that differs from the live one is treated as an expired session;
        ' Response.End stops the request here, so none of the loading below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_BUDGET") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The decimal-place count goes into a hidden field so client-side amount scripts can round
        ' to the same precision.
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Me.Page)

        ' Runs on a first visit and also when resuming after a session timeout; the inner
        ' SessionExpired = "False" checks reset control defaults only on a true first visit,
        ' leaving a resumed page's state alone.
        If Not IsPostBack Or Session("SessionExpired") = "True" Then

            If Session("SessionExpired") = "False" Then

                gridExpense.Visible = False
                gridService.Visible = True

                lnkCancel.Enabled = False

            End If

            ' Cached in Session, so the setting is read from the database only once per session.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper)) 'gets the username for run time
            End If

            fp_BudgetSecurity(Session("gs_UserID").ToString)
            fp_GetSecurityForAssignModule(52, "BUDGET", Me.ViewState("AllowAssigntoProjects_Budget"))
            If Session("SessionExpired") = "False" Then
                ' fp_GetSecurityForAssignModule is handed the ViewState entry that is read back
                ' here to enable the Assign link.
                lnkAssign.Enabled = CBool(ViewState("AllowAssigntoProjects_Budget"))
            End If
            fp_FillCombos()

            ' With no ProjectToBudget parameter the first operand is True and the second always
            ' holds, so the second list entry is preselected; any value of the parameter skips
            ' this.
            If Request.QueryString("ProjectToBudget") Is Nothing AndAlso Not Request.QueryString("ProjectToBudget") = "true" Then

                ddBudgetId.SelectedIndex = 1

            End If

            If Session("SessionExpired") = "False" Then

                HideControls("Hide Edit Panel", "Edit")

            End If

            ' Sort clauses are kept per user; with no saved setting the expense grid gets "ORDER
            ' BY ExpID" and the service grid "ORDER BY ActivityID". They are stored before
            ' fp_SelectBudgetDetails runs below.
            Session("fs_BudgExpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGEXP_GRID_SORTFLD", "ExpID", True, CStr(Session("gs_UserID").ToUpper))
            'gets the username for run time

            Session("fs_BudgServOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGSERV_GRID_SORTFLD", "ActivityID", True, CStr(Session("gs_UserID").ToUpper))
            'gets the username for run time

            If Session("SessionExpired") = "False" Then

                fp_SelectBudgetDetails()
                HideShowCombos()

            End If

            fp_BudgetCustomLabel()

            ' The date format is lowercased and its year shortened, e.g. "M/d/yyyy" becomes
            ' "m/d/yy", and is placed in a field that client scripts can read.
            Me.currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            Me.currentDateString.Value = Me.currentDateString.Value.Replace("yyyy", "yy")

            fp_JavascriptValadation()

            If Session("SessionExpired") = "False" Then
                Session("BudgetMode") = "New Activity"

            Else
                ' On a resume the mode saved in ViewState is restored rather than reset to "New
                ' Activity".
                Session("BudgetMode") = Me.ViewState("BudgetMode")
            End If

            If Request.QueryString("NewBudgetIDCreatedFromEstimate") <> "" Then

                ' The combos are refilled first so that the budget just created from an estimate
                ' is in the list before it is selected.
                fp_FillCombos()
                ddBudgetId.SelectedValue = CStr(Request.QueryString("NewBudgetIDCreatedFromEstimate"))
                fp_SelectBudgetDetails()
            End If




            If Session("SessionExpired") = "True" Then
                If Session("NewCreatdEstimateIDFrmBudget") <> "" Then
                    ' An estimate created from this budget before the timeout is reopened in a
                    ' popup. Clearing the key right after makes the popup open only once.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};var Nwnd= window.open('../Estimate/Estimate.aspx?NewEstimateIDCreatedFromBudget=" & Session("NewCreatdEstimateIDFrmBudget") & "&EstCalledFrm=Budget','CreateNewEstimateFromBudget','status=0,top=100,left=100,toolbar=0,height=700,scrollbars=1,resizable=0, width=1000');Nwnd.focus(); </script>")
                    Session("NewCreatdEstimateIDFrmBudget") = ""
                End If


                If Session("NewBudgetID") <> "" Then

                    Try
                        ' Approved-only is unchecked before the combos are refilled; NewBudgetID
                        ' is cleared on success or failure, so a budget that fails to load is not
                        ' retried on every request.
                        ChkApprovedOnly.Checked = False
                        fp_FillCombos()
                        ddBudgetId.SelectedValue = CStr(Session("NewBudgetID"))
                        fp_SelectBudgetDetails()
                        ' This is cleared only after the budget loads. If an earlier step throws,
                        ' the error is traced and the ID is cleared in the handler below.
                        Session("NewBudgetID") = ""

                    Catch ex As Exception
                        Session("NewBudgetID") = ""
                        System.Diagnostics.Trace.TraceError(ex.ToString())

                    End Try

                End If
            End If

            If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" Then
                If Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then

                    ' For a main project the cumulative panel is shown and budget details are
                    ' loaded by project ID, and the dropdowns are then disabled; a non-main
                    ' project instead selects the budget named in budgetVal.
                    pnlCumulative.Visible = True

                    fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString, "", "")
                    fp_disableDDsforMain(True)
                ElseIf Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "NonMain" Then
                    ddBudgetId.SelectedValue = Request.QueryString("budgetVal")
                    fp_SelectBudgetDetails()
                End If
                fp_VisibleColumns()
            End If
            ' A one-shot request to show a submitted budget. The key is cleared before the
            ' selection handler is called directly with Nothing arguments, so later loads do not
            ' reselect it.
            If Not Session("ShowSubmittedBudgetID") Is Nothing Then
                ddBudgetId.SelectedValue = Session("ShowSubmittedBudgetID")
                Session("ShowSubmittedBudgetID") = Nothing
                ddBudgetId_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else

            'This code is applicable if user clicks on "Resume"
            If Session("NewCreatdEstimateIDFrmBudget") <> "" Then
                ' Same resume handling as the expired-session branch above, for a postback after
                ' the user clicks Resume.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};var Nwnd= window.open('../Estimate/Estimate.aspx?NewEstimateIDCreatedFromBudget=" & Session("NewCreatdEstimateIDFrmBudget") & "&EstCalledFrm=Budget','CreateNewEstimateFromBudget','status=0,top=100,left=100,toolbar=0,height=700,scrollbars=1,resizable=0, width=1000');Nwnd.focus(); </script>")
                Session("NewCreatdEstimateIDFrmBudget") = ""
            End If


            If Session("NewBudgetID") <> "" Then

                Try
                    ChkApprovedOnly.Checked = False
                    fp_FillCombos()
                    ddBudgetId.SelectedValue = CStr(Session("NewBudgetID"))
                    fp_SelectBudgetDetails()
                    Session("NewBudgetID") = ""
                Catch ex As Exception
                    Session("NewBudgetID") = ""
                    System.Diagnostics.Trace.TraceError(ex.ToString())

                End Try

            End If

        End If

        ' Runs on every request. The client sets hid_f to "1" to ask for deletion of the files
        ' attached to the budget whose ID is held in ViewState("budgIdSelItem").
        If Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then
            gp_DeleteAttachedFiles(CStr(ViewState("budgIdSelItem")), "Budget", FileAttachmentEntryType.Budget)
        End If

    End Sub

    ''' <summary>
    ''' True shows the toolbar and both main panels; False hides them.
    ''' </summary>
    Private Sub DisableControlsOnNoBudget(ByVal pBlnEnable As Boolean)
        'Hides the Panels on this page that assume a selected budget.

        Me.toolbar.Visible = pBlnEnable
        Me.pnlMain.Visible = pBlnEnable
        Me.Panel1.Visible = pBlnEnable

    End Sub

    ''' <summary>
    ''' Sets fixed inline widths on the header and edit-panel controls.
    ''' </summary>
    Private Sub fp_MacSettings()
        ddBudgetId.Style.Add("width", "190px")
        txtCreatedby.Style.Add("width", "185px")
        ddSFS.Style.Add("width", "190px")
        txtBudgetDesc.Style.Add("width", "200px")
        ddStatus.Style.Add("width", "200px")
        ddEFS.Style.Add("width", "200px")
        Label9.Style.Add("width", "134px")
        Label12.Style.Add("width", "134px")
        txtLabTotal.Style.Add("width", "96px")
        txtExpTotal.Style.Add("width", "96px")
        txtMiscAmt.Style.Add("width", "96px")
        txtTotal.Style.Add("width", "96px")
        lnkCreateEst.Style.Add("width", "38")

        ddEmpGroupId.Style.Add("width", "110px")
        txtact.Style.Add("width", "110px")
        ddAGID.Style.Add("width", "110px")
        txtDesc.Style.Add("width", "110px")
        txtDone.Style.Add("width", "110px")
        txtHrs.Style.Add("width", "110px")
        txtRate.Style.Add("width", "110px")
        txtMU.Style.Add("width", "110px")
        txtTax1.Style.Add("width", "110px")
        txtTax2.Style.Add("width", "110px")
        txtTax3.Style.Add("width", "110px")
        txtExp.Style.Add("width", "110px")
        ddXGID.Style.Add("width", "110px")
        txtUnit.Style.Add("width", "110px")
        txtCost.Style.Add("width", "110px")


    End Sub
    ''' <summary>
    ''' Wires browser handlers. Leaving hours, bill rate or cost rate recalculates through amount(),
    ''' and leaving units, cost or markup recalculates through totalcost(). Keypress filters limit
    ''' numeric and description fields to allowed characters, and memo text is cleaned on blur.
    ''' </summary>
    Private Sub fp_JavascriptValadation()

        txtHrs.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        TxtCostRate.Attributes.Add("onblur", "javascript:amount()")
        TxtCostRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtUnit.Attributes.Add("onblur", "javascript:totalcost()")
        txtUnit.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtCost.Attributes.Add("onblur", "javascript:totalcost()")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMU.Attributes.Add("onblur", "javascript:totalcost()")
        txtDone.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtBudgetDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtMiscAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtBudget_ItemMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")


    End Sub
    ''' <summary>
    ''' Every permission starts granted and all 11 flags start at 1; they are narrowed only when
    ''' security is on, so with security off every toolbar action stays enabled.
    ''' </summary>
    Private Sub fp_BudgetSecurity(ByVal UID As String)

        Dim sSecurity As String
        Dim iCounter As Short
        Dim iaSecurity(10) As Byte
        Dim iToCounter As Short

        Session("AllowToUse_Budget") = True
        Session("AllowUpdate_Budget") = True
        Session("AllowDelete_Budget") = True
        Session("AllowAddNew_Budget") = True
        Session("DeleteRow_Budget") = True
        Session("AllowReadUpdateDelete_Budget") = True
        Session("AllowPrint_Budget") = True
        Session("AllowUpdateApproved_Budget") = True
        Session("giBudget_SkipEmployeeControl") = True
        ViewState("ShowCostRate") = True
        ViewState("ShowBillRate") = True
        Session("AllowSubmit_Budget") = True
        Session("AllowApprove_Budget") = True
        For iCounter = 0 To 10
            iaSecurity(iCounter) = CByte("1")
        Next iCounter

        'Only retrieve data if security is on....
        If Session("gb_SecurityOn") = True Then

            sSecurity = gf_GetSecuritySettings(5, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' Empty fields become 1. Replace does not rescan its own output, so one pass turns
            ' "a|||b" into "a|1||b" and a second gives "a|1|1|b"; three passes fill runs of up to
            ' three consecutive empty fields.
            sSecurity = sSecurity.Replace("||", "|1|")
            sSecurity = sSecurity.Replace("||", "|1|")
            sSecurity = sSecurity.Replace("||", "|1|")

            'Simple bug check - if it starts with a pipe then trim
            If Left(sSecurity, 1) = "|" Then
                ' This drops both the first and the last character, e.g. "|1|0|1|" (length 7)
                ' becomes "1|0|1".
                sSecurity = Mid(sSecurity, 2, sSecurity.Length - 2)
            End If

            ' Only every second character is read, so each flag must be one digit with a separator
            ' between, e.g. "1|0|1" gives flags 0, 1 and 2 the values 1, 0 and 1. A character that
            ' is not a digit fails CByte, and the 1 written just before it stays. Past index 10
            ' the write throws and is swallowed.
            For iCounter = 0 To Len(Trim(sSecurity)) - 1 Step 2
                Try
                    iaSecurity(iToCounter) = CByte("1")
                Catch
                End Try

                Try
                    iaSecurity(iToCounter) = CByte(sSecurity.Substring(iCounter, 1))
                Catch
                End Try

                iToCounter += 1
            Next iCounter

            ' Flag 0 is the right to use the module; without it the response ends here and the
            ' remaining flags are never applied.
            If iaSecurity(0) = 0 Then
                Session("AllowToUse_Budget") = False
            End If

            If Session("AllowToUse_Budget") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If iaSecurity(1) = 0 Then
                Session("AllowUpdate_Budget") = False
            End If
            If iaSecurity(2) = 0 Then
                Session("AllowDelete_Budget") = False
            End If
            If iaSecurity(3) = 0 Then
                Session("AllowAddNew_Budget") = False
            End If
            If iaSecurity(4) = 0 Then
                Session("DeleteRow_Budget") = False
            End If
            If iaSecurity(5) = 0 Then
                Session("AllowReadUpdateDelete_Budget") = False
            End If
            If iaSecurity(6) = 0 Then
                Session("AllowPrint_Budget") = False
            End If
            If iaSecurity(7) = 0 Then
                Session("AllowUpdateApproved_Budget") = False
            End If
            If iaSecurity(9) = 0 Then
                Session("AllowSubmit_Budget") = False
            End If
            If iaSecurity(10) = 0 Then
                Session("AllowApprove_Budget") = False
            End If

            ' For the BAS and LITE product flavors employee control is always skipped; otherwise
            ' flag 8 decides.
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giBudget_SkipEmployeeControl") = True
            Else
                Session("giBudget_SkipEmployeeControl") = CBool(iaSecurity(8))
            End If


        End If
        ' Time-entry setting 15 first sets both rate flags; setting 26 then decides the cost rate
        ' alone. For example, 15 False and 26 False leave the bill rate hidden but the cost rate
        ' shown.
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 15) = True Then
            ViewState("ShowBillRate") = True
            ViewState("ShowCostRate") = True
        Else
            ViewState("ShowBillRate") = False
            ViewState("ShowCostRate") = False
        End If
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 26) = True Then
            ViewState("ShowCostRate") = False
        Else
            ViewState("ShowCostRate") = True
        End If

        ' Link states are changed only on a true first visit, so a resumed page keeps what it had.
        If Session("SessionExpired") = "False" Then
            lnkUpdate.Enabled = CBool(Session("AllowUpdate_Budget"))
            lnkDeleteBudget.Enabled = CBool(Session("AllowDelete_Budget"))
            lnkNew.Enabled = CBool(Session("AllowAddNew_Budget"))
            lnkSave.Enabled = CBool(Session("AllowUpdate_Budget"))
            lnkDelete.Enabled = CBool(Session("DeleteRow_Budget"))

            lnkPrintBud.Enabled = CBool(Session("AllowPrint_Budget"))
            lnkPrintPnlEdit.Enabled = CBool(Session("AllowPrint_Budget"))

            chkApprove.Enabled = CBool(Session("AllowApprove_Budget"))


            ' Besides disabling the link, the onclick alert makes the client explain the missing
            ' permission and cancel the click.
            If Session("AllowSubmit_Budget") = False Then
                lnkSubmit.Enabled = CBool(Session("AllowSubmit_Budget"))
                lnkSubmit.Attributes.Add("onclick", "javascript: alert('You do not have permission to submit budgets for approval.'); return false;")
            Else
                lnkSubmit.Enabled = True
            End If

        End If
    End Sub
#End Region

End Class
