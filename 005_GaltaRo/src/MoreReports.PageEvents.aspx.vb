' Runs the report center page: each load first checks that the session is current and that the
' user holds the MOREREPORTS permission, and ends the response if either check fails. On a first
' load, or after a session expiry, it sets the default filters and hides the negation controls in
' the Basic flavor. It also records which accounting sync package is configured and fills the
' report trees. On a postback it only reloads the report groups when a refresh was requested.
' PreRender then attaches the client-side lookup, tab and link scripts on every request, and
' decides which controls to show from the tab number that client script writes into the hidden
' txtpnl field.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web
Imports System.data
Imports Microsoft.VisualBasic

Partial Class MoreReports
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' These calls run on every request, postbacks included, and before the session and
        ' permission checks.
        LockScreenAfterReportViewerPDFClick()
        LockScreenAfterClick(lnkViewReport, "Processing Report Request...")

        gp_HandleSessionTimeout(Me.ViewState)
        ' A stored ID that differs from the live session ID, or is missing, shows the timeout
        ' message. Response.End then stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Late-bound comparison: a missing permission flag also compares equal to False, so it is
        ' treated as denied.
        If Session("MainSecurity_MOREREPORTS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' This is set on every request, because the refresh branch at the end of Page_Load passes
        ' gs_ReportDir to fp_subFillReportGrps.
        gs_ReportDir = CStr(Session("ReportsPath"))
        gp_SetCustomReportsInvoicesPath()
        gp_AddGlobalClientVar(Page)
        'this if statement should only get called inside the page load event not inside the page pre render event or render method during postbacks

        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then
            ' The culture's short date pattern is stored lowercased with a two-digit year, so
            ' "M/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' The negation checkboxes are hidden only when Mode is empty and the flavor is Basic,
            ' and only three of them have labels to hide. In that branch lnkAdd is left as the
            ' markup sets it. HOST mode shows lnkAdd, and every other mode hides it.
            If Session("Mode") = "" AndAlso gs_ProdFlavorFullName = "Basic" Then
                chkNOT1.Style.Add("display", "none")
                LabelNot1.Style.Add("display", "none")
                chkNOT2.Style.Add("display", "none")

                chkNOT3.Style.Add("display", "none")
                LabelNot3.Style.Add("display", "none")
                chkNOT4.Style.Add("display", "none")
                chkNOT5.Style.Add("display", "none")
                LabelNot5.Style.Add("display", "none")
                chkNOT6.Style.Add("display", "none")
                chkNOT7.Style.Add("display", "none")
                chkNOT8.Style.Add("display", "none")
            ElseIf Session("Mode") = "HOST" Then
                lnkAdd.Visible = True
            Else
                lnkAdd.Visible = False
            End If
            fp_AddAttributes()

            'Attributes are added in the above function


            Session("LastSelectedReport") = Nothing

            '******************************************************************************
            'Dispose of the Filters Data For Saved Filters
            '******************************************************************************
            fp_DisposeFilterSessions()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Report_Center.htm','false')")
            lnkMemorizeHelp.Attributes.Add("href", "javascript:DisplayHelp('/memorized_reports.htm','false')")
            txtMemorizeReportName.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
            txtMemorizeReportName.Attributes.Add("onblur", "javascript:CleanString(this);")
            txtMemorizeReportGroupName.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
            txtMemorizeReportGroupName.Attributes.Add("onblur", "javascript:CleanString(this);")

            ' Both date ranges start at today with "Custom" selected. Assigning the Date to Text
            ' formats it in the current culture.
            txtDateFrom1.Text = Now.Date
            txtDateTo1.Text = Now.Date
            cmbDate1.SelectedValue = "Custom"
            txtDateFrom2.Text = Now.Date
            txtDateTo2.Text = Now.Date
            cmbDate2.SelectedValue = "Custom"

            ' The first configured path wins, checked in the order QuickBooks, MYOB, Peachtree. If
            ' none is set, the two ViewState keys stay unset.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_QBDBPath", "", False, "") <> "" Then
                Me.ViewState("fsSyncSoftware") = "QuickBooks"
                Me.ViewState("fsSyncSoftware") = "QuickBooks"
                Me.ViewState("fsSyncFieldName") = "QBLinkID"
            ElseIf gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MYOB_DBPath", "", False, "") <> "" Then
                Me.ViewState("fsSyncSoftware") = "MYOB"
                Me.ViewState("fsSyncFieldName") = "MYOBLinkID"
            ElseIf gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PEACHT_CompanyPath", "", False, "") <> "" Then
                Me.ViewState("fsSyncSoftware") = "Peachtree"
                Me.ViewState("fsSyncFieldName") = "PTLinkID"
            End If
            gp_MessageAlert(2, Page, False)
            fp_GetLastUserInfo()

            '**********************************************************************************************************
            'This function is added in order to Put the SSRS Report Viewer if the User is Single Sam System Admin
            '**********************************************************************************************************
            fp_CheckActiveView()
            fp_FillMemorizedReportTree()
            fp_FillFavoriteReportTree()
            fp_MoreReportSecurity(CStr(Session("gs_UserID")))
            fp_SetSavedFiltersDataTable()
            ' The big-data check runs only in HOST mode.
            If Session("Mode") = "HOST" Then
                fp_CheckforBigData()
            End If
        Else
            ' Marks the hidden postback field so client script can tell that this render follows a
            ' postback.
            postback.Value = 1

            ' Only a form value of "cmdRefresh_Click" under postEventSourceID triggers work here;
            ' any other postback source falls through with no action.
            Select Case Request.Form(postEventSourceID)

                Case "cmdRefresh_Click"
                    fp_subFillReportGrps(gs_ReportDir)

            End Select
        End If


    End Sub

    ''' <summary>
    ''' Runs after the postback event handlers, so the txtpnl value read below is the tab number the
    ''' browser posted. The script attributes are re-added on every request, postbacks included.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender

        'Add Attributes to Range Filter Fields
        TxtFrom1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax1',false)")
        ' Each From/To pair N queries its own source, FilterComboTableAjaxN. Both boxes share the
        ' single lstMatch listbox and pass their own id so it knows which box lost focus.
        TxtFrom1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom1')")
        TxtFrom1.Attributes.Add("autocomplete", "off")
        TxtTo1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax1',false)")
        TxtTo1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo1')")
        TxtTo1.Attributes.Add("autocomplete", "off")

        TxtFrom2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax2',false)")
        TxtFrom2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom2')")
        TxtFrom2.Attributes.Add("autocomplete", "off")
        TxtTo2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax2',false)")
        TxtTo2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo2')")
        TxtTo2.Attributes.Add("autocomplete", "off")

        TxtFrom3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax3',false)")
        TxtFrom3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom3')")
        TxtFrom3.Attributes.Add("autocomplete", "off")
        TxtTo3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax3',false)")
        TxtTo3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo3')")
        TxtTo3.Attributes.Add("autocomplete", "off")

        TxtFrom4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax4',false)")
        TxtFrom4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom4')")
        TxtFrom4.Attributes.Add("autocomplete", "off")
        TxtTo4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax4',false)")
        TxtTo4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo4')")
        TxtTo4.Attributes.Add("autocomplete", "off")

        TxtFrom5.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax5',false)")
        TxtFrom5.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom5')")
        TxtFrom5.Attributes.Add("autocomplete", "off")
        TxtTo5.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax5',false)")
        TxtTo5.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo5')")
        TxtTo5.Attributes.Add("autocomplete", "off")

        TxtFrom6.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax6',false)")
        TxtFrom6.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom6')")
        TxtFrom6.Attributes.Add("autocomplete", "off")
        TxtTo6.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax6',false)")
        TxtTo6.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo6')")
        TxtTo6.Attributes.Add("autocomplete", "off")



        'Special Case added with TextBox Overidden starts

        txtFind.Attributes.Add("onkeyup", "javascript:GetItems_Overridden(this,event,'ReportCenterReportListDT',true)")
        ' The find box uses the overridden lookup against the report list table with true as its
        ' last argument, unlike the range filters, which pass false.
        txtFind.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFind')")
        txtFind.Attributes.Add("autocomplete", "off")



        'Special Case Added with TextBox Overidden Ends


        If txtpnl.Value = 1 Then
            lnkDelete.Visible = False
            chkLegacyView.Style.Add("display", "inline")
            chkPrivateMEMReport.Style.Add("display", "none")
        ElseIf txtpnl.Value = 2 Then
            ' On the memorized tab, delete follows the session's AllowDelete_MoreReport flag. In
            ' HOST mode the custom-report delete link is hidden on every tab except the standard
            ' one.
            lnkDelete.Visible = CType(Session("AllowDelete_MoreReport"), Boolean)
            If Session("Mode") = "HOST" Then
                lnkDeleteCustomReports.Visible = False
            End If
            chkLegacyView.Style.Add("display", "none")
            chkPrivateMEMReport.Style.Add("display", "inline")
        Else
            lnkDelete.Visible = False
            If Session("Mode") = "HOST" Then
                lnkDeleteCustomReports.Visible = False
            End If
            chkLegacyView.Style.Add("display", "none")
            chkPrivateMEMReport.Style.Add("display", "none")
        End If

        ' Each handler returns false, so switching tabs stays in the browser with no postback. The
        ' chosen number travels in txtpnl on the next submit.
        pnlStandardTab.Attributes.Add("onclick", "javascript: showPanel('tv','pnlStandardTab');document.getElementById('txtpnl').value=1;return false;")
        pnlMemorizedTab.Attributes.Add("onclick", "javascript: showPanel('tvMemorized','pnlMemorizedTab');document.getElementById('txtpnl').value=2;return false;")
        pnlFavoritesTab.Attributes.Add("onclick", "javascript: showPanel('tvFavorites','pnlFavoritesTab');document.getElementById('txtpnl').value=3;return false;")
        ' For a report missing from the database, both links are disarmed by returning false.
        ' Otherwise their handlers are removed, and only Memorize, Save and Save As get a guard
        ' that blocks the click while the link is disabled.
        If fb_ReportNotInDB = True Then
            lnkMemorize.Attributes.Add("onclick", "javascript:return false;")
            lnkFavorite.Attributes.Add("onclick", "javascript:return false;")
        Else
            lnkMemorize.Attributes.Remove("onclick")
            lnkFavorite.Attributes.Remove("onclick")
            lnkMemorize.Attributes.Add("onclick", "javascript:if(document.getElementById('lnkMemorize').disabled==true){return false;}")
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('lnkSave').disabled==true){return false;}")
            lnkSaveAs.Attributes.Add("onclick", "javascript:if(document.getElementById('lnkSaveAs').disabled==true){return false;}")
        End If

        ' Each Select Items button opens pnlgrid for its own txtDiscrete field, numbered 1 to 6 to
        ' match the filter rows.
        btnSelectItems1.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete1'),'pnlgrid');")
        btnSelectItems2.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete2'),'pnlgrid');")
        btnSelectItems3.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete3'),'pnlgrid');")
        btnSelectItems4.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete4'),'pnlgrid');")
        btnSelectItems5.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete5'),'pnlgrid');")
        btnSelectItems6.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete6'),'pnlgrid');")
    End Sub

End Class
