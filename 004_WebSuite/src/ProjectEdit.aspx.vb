' Code-behind for the project edit page. On every request it first checks that the session is
' still valid and that the user may use the project module, and it ends the response if either
' check fails. On the first request it loads settings and security, fills the combos, and then
' either loads the project named by the ProjectID query parameter or sets up a new project. On
' postbacks it reacts to hidden-field flags set in the browser. Session and ViewState carry state
' between requests; ProjectMode is kept in ViewState so a renewed session can get it back.
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Class Project_ProjectEdit
    Inherits BasePage

    Protected WithEvents hdnSetFocus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrjPhasesStatusChange As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContractAmountChanged As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrjPhasesCustomInvoicenoChange As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrevContractAmtValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContAmtChangeForPhases As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContractAmountPhaseChanged As System.Web.UI.WebControls.HiddenField
    Protected WithEvents ContractAmountValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateCulture As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContractTypeChanged As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrevContractType As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectStatusChanged As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrevProjectStatus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnUpdatePhases As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectChangeTrackFields As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnProjectChangeTrackPrevValues As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsPhasedProject As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnInvoiceChange As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrevInvTempVal As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField2 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnTrackChangesInAccounting As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Runs before Page_Load and wires the seven txtOther boxes into objCustomUIProject as custom
    ''' fields of the "Project" module. gi_CustomCount is 7, which matches the length of that array.
    ''' Page.IsPostBack is captured here so the custom-field object knows whether this is the first
    ''' request.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)


        gi_CustomCount = 7
        objCustomUIProject = New clsCustomFields
        With objCustomUIProject
            'Textboxes.
            .CustomTextBoxes = New TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5, txtOther6, _
             txtOther7}
        End With

        objCustomUIProject.CustomModuleID = "Project"
        objCustomUIProject.IsPagePostBack = Page.IsPostBack


    End Sub


    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intProjectTotalCount As Integer
        Dim intProjectTotalCheck As Integer
        If Session("ID") <> Session.SessionID Then 'Error for session renewed first time
            Session("ProjectMode") = ViewState("ProjectOPMode")
            ViewState("ProjectSessionRenew") = "True"
        End If
        gp_HandleSessionTimeout(ViewState)

        ' The same test is repeated after gp_HandleSessionTimeout. If the IDs still differ, the
        ' expiry message is written and Response.End stops the page, so none of the later code
        ' runs.
        If Session("ID") <> Session.SessionID Then  'Used for session renewed
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Users without project module security get the permission message, and the response is
        ' ended.
        If Session("MainSecurity_PROJECT") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        txtDecPlaces.Value = Session("No_Decimals")

        'Hide this textboxes
        txtpnl.Style.Add("visibility", "hidden")
        txtTemp.Text = "0"
        txtTemp.Style.Add("visibility", "hidden")
        txtRulesPanelFlag.Style.Add("visibility", "hidden")
        gp_AddGlobalClientVar(Page)  'Add global Vars at Client side
        If ViewState("ProjectSessionRenew") = "True" Then 'Called only sessionrenewed
            fp_GetProjectSettings()
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectSecurity()
            fp_GetProjectCustomLabel()
            ViewState("ProjectSessionRenew") = "False"
        End If
        ' Comparing against 0 works because False converts to 0, so this block runs only on the
        ' first request.
        If Page.IsPostBack = 0 Then
            chkFilters.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FILTER_SWITCH_PROJECT", "0", True, Session("gs_UserID").ToString)
            If chkFilters.Checked = True Then
                fp_PopulateAjaxTable(False)
            End If
            'To convert dates in user format at client side
            currentDateCulture.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            ' Builds a lower-case short date pattern with a two-digit year for client-side date
            ' handling; for example, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            currentDateCulture.Value = currentDateCulture.Value.Replace("yyyy", "yy")

            gp_FillDateRangeOptions(ddDateRange)
            Me.txtFromDate.Text = gf_ConvertDateToString("1", "1", "1970")
            Me.txtToDate.Text = gf_ConvertDateToString("1", "1", "2099")
            ' Settings are loaded first, then project and client security are read, and only then
            ' is that security applied to the controls.
            fp_GetProjectSettings()
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectSecurity()

            Call fp_BindAccountCombo()
            gp_FillClassList(ddClassList, False)
            Session("pfs_LastSortOrder") = "ASC"

            If Not Session("dblPostBack") Then
                fp_PopulateAjaxTable(False)
            End If
            fp_GetProjectCustomLabel()
            Call proFillLstGroup()
            Call fp_FillProjGroups()
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            lnkBudget.Text = Session("Budget_CustomLabel") & ":"
            lnkEstimate.Text = Session("Estimate_CustomLabel") & ":"
            Label14.Text = Session("Client_CustomLabel") & ":"
            chkTElnkInv.Text = "Link " & Session("TECustomLabel") & " Attachments to Invoices"
            chkELlnkInv.Text = "Link " & Session("ELCustomLabel") & " Attachments to Invoices"
            fp_HideShowControls()
            lblID.Visible = True
            lblProject.Visible = True
            btnCreatePhase.Visible = True
            lblProjCode.Visible = False
            txtPhase.Visible = False
            lblProjPhase.Visible = False
            fp_PopulateCombos()
            ' A ProjectID parameter means update mode, which loads the existing project; without
            ' it the page goes to new mode in the Else branch.
            If Request.Params("ProjectID") <> Nothing Then 'Not new mode...goes in update mode
                fs_projectLevel = gf_GetLevelOfProject(Request.Params("ProjectID").ToString.Trim)
                fb_HasProjectPhases = fp_HasPhases()
                hdnIsPhasedProject.Value = fb_HasProjectPhases
                ' The grid position parameters are parsed with Integer.Parse, so they must be
                ' numeric whenever they are present.
                If Request.Params("pRowindex") <> Nothing Then
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    If Request.Params("RowIndexForSelection") IsNot Nothing Then
                        ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    End If
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")

                End If
                gp_GetLstGroup(Request.Params("ProjectID").ToString.Trim, "Project", lstGroups)
                fp_ProcessControlData(True, True, Request.Params("ProjectID").ToString.Trim)
                ' These snapshots of contract amount, contract type and status go into hidden
                ' fields so the values can be compared against later edits.
                ContractAmountValue.Value = txtContractAmt.Text
                hdnPrevContractType.Value = cmbContractType.SelectedValue
                hdnPrevProjectStatus.Value = cmbStatus.SelectedValue
                txtName.Focus()
                'When you edit a json tree takes much time to get loaded
                'so we remove the ref so that when you press groups without selecting any text
                '(because txt.txt='' means all the jsons will load)...tree would not get loaded.
                imgGroups.Attributes.Add("onclick", "javascript:document.getElementById('txtProjGrp').value='';gf_showHidePannel('" & PnlProjectGroups.ID & "','200','92')")

                lnkMemorize.Visible = gf_GetSingleSecuritySetting(SecurityModuleID.MemorizedInvoices, 1)
                ' The cumulative-data checkbox is useful only for phased projects, so it is hidden
                ' and disabled when the project has no phases.
                If fb_HasProjectPhases = False Then
                    chkCumulativeData.Enabled = False
                    chkCumulativeData.Visible = False

                End If
                ' The billing schedule button is disabled for the four recurring contract types.
                If cmbContractType.SelectedValue = "Recurring" OrElse cmbContractType.SelectedValue = "Recurring With Cap" OrElse cmbContractType.SelectedValue = "Recurring + Expense" OrElse cmbContractType.SelectedValue = "Recurring + Hourly" Then
                    imgBillingSchedule.Enabled = False
                End If
                hdnPrevClient.Value = txtClientAjax.Text
                RetainOldInvTemplateValues()
            Else
                ' New mode: the groups image loses its onclick handler, memorizing is hidden and
                ' the New link is disabled, because no saved project exists yet.
                fp_ClickNew()
                ContractAmountValue.Value = txtContractAmt.Text
                lnkNew.Enabled = False
                imgGroups.Attributes.Remove("onclick")
                lnkMemorize.Visible = False

            End If

            fp_ControlAttributes()
            fp_EnableDisableControls()
            fp_RefreshProjectTotals()

            Chk_Auto_Inc()

            ' The terms and currency combos are filled with defaults only when loading the project
            ' left them without a selected value.
            If ddProjectTerm.SelectedValue <> "" Then
                'Nothing
            Else
                gp_FillTermsCombo(ddProjectTerm, False, True)
            End If

            If ddProjectCurrency.SelectedValue <> "" Then
                'Nothing
            Else
                gp_FillCurrencyCombo(ddProjectCurrency)
            End If

            fp_FillClientContactDropdown()
            fp_GetAttachmentsAndTasksCount()
            Session("ProjectStatus") = cmbStatus.SelectedValue
        Else

            ' A clone ID left in the session is cleared on any postback.
            If Session("NewPCloneID") <> "" Then
                Session("NewPCloneID") = ""
            End If
            ' When the hidden flag holds "True", fp_Update runs first and
            ' fp_RecalcContractAmountsAndPercentages runs after it.
            If hdnContractAmountPhaseChanged.Value = "True" Then
                fp_Update()
                fp_RecalcContractAmountsAndPercentages()
            End If
            If Not Session("dblPostBack") Then
                fp_PopulateAjaxTable(False)
            End If

        End If


        lnkClone.ToolTip = "Clone Current " & Session("gs_Project_CusLabels_0") & ""
        If Session("MainSecurity_CLIENT") = False Then
            cmdAddNewClient.Enabled = False
        ElseIf Session("MainSecurity_CLIENT") = True Then
            cmdAddNewClient.Enabled = True
        End If

        ' Runs on every request so the fee fields match the contract type. "Cost + Fixed Fee"
        ' shows the fee amount, "Cost + Percentage" shows the percentage with the fee label, and
        ' every other type hides all four controls.
        If cmbContractType.SelectedValue = "Cost + Fixed Fee" Then
            lblPercent.Visible = False
            txtFixedFeePercentage.Visible = False
            lblFixedFee.Visible = True
            txtFixedFee.Visible = True
        ElseIf cmbContractType.SelectedValue = "Cost + Percentage" Then
            txtFixedFee.Visible = False
            lblPercent.Visible = True
            lblFixedFee.Visible = True
            txtFixedFeePercentage.Visible = True
        Else
            lblPercent.Visible = False
            lblFixedFee.Visible = False
            txtFixedFee.Visible = False
            txtFixedFeePercentage.Visible = False
        End If
        Try
            ' Quotes in the ID are doubled before it is put into the SQL text, so O'Neil becomes
            ' O''Neil. Any error, including a missing ProjectID, is swallowed and leaves the count
            ' at 0.
            Dim strSql As String = "SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID = '" & Replace(Request.Params("ProjectID"), "'", "''") & "'"
            intProjectTotalCount = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))
            If intProjectTotalCount > 0 Then
                intProjectTotalCheck = 1
            End If
        Catch ex As Exception
        End Try
        Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
        Session("Viewby") = Session("gs_Project_CusLabels_0")
        Session("ReturnURLPC") = "Project\" & "ProjectEdit.aspx"

        ViewState("ProjectOPMode") = Session("ProjectMode")

        ' When another page sets RefillClass, the class list is rebuilt and an existing project is
        ' reloaded into the controls; the flag is then cleared so this happens once.
        If Not Session("RefillClass") Is Nothing AndAlso Session("RefillClass") = True Then
            gp_FillClassList(ddClassList, False)
            If Request.Params("ProjectID") IsNot Nothing Then
                fp_ProcessControlData(True, True, Request.Params("ProjectID").ToString.Trim)
            End If
            Session("RefillClass") = Nothing
        End If


    End Sub

    ''' <summary>
    ''' Puts the attachment and to-do list counts into tooltips. The attachment count uses
    ''' Session("ProjectID"), while the to-do count uses the query string and passes an empty ID in
    ''' new mode; intEmailCount is reset to 0 before it is reused.
    ''' </summary>
    Private Sub fp_GetAttachmentsAndTasksCount()


        Dim strTotal As String
        Dim strTotalTodoLists As String
        Dim intEmailCount As Integer = 0

        strTotal = gf_GetLinkFilesCount(FileAttachmentEntryType.Project, Session("ProjectID").ToString, intEmailCount)


        lnkAttachFiles.ToolTip = strTotal
        intEmailCount = 0
        strTotalTodoLists = gf_GetTodoListsCount(mdlGProc.enTables.Projects, IIf(Request.QueryString("ProjectID") = Nothing, "", Request.QueryString("ProjectID")),
                                   intEmailCount)

        lnkViewTasks.ToolTip = strTotalTodoLists

    End Sub
    ''' <summary>
    ''' The Tasks links are enabled exactly when txtCode is disabled, and disabled otherwise.
    ''' </summary>
    Private Sub fp_EnableDisableControls()

        If txtCode.Enabled = False Then
            lnkTasks.Enabled = True
            lnkViewTasks.Enabled = True
        Else
            lnkTasks.Enabled = False
            lnkViewTasks.Enabled = False
        End If

    End Sub

#Region "Get Project Settings"
    ''' <summary>
    ''' Loads per-user and global project settings into Session and restores the saved date-range
    ''' filter. Any exception is swallowed, which leaves the defaults set in Page_Load.
    ''' </summary>
    Private Sub fp_GetProjectSettings()
        Try

            Session("chk_Auto_Inc_Proj_Code") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "0", False, ""))
            ' The stored sort field is appended after " ORDER BY ", so the default gives " ORDER
            ' BY ProjectID".
            Session("pfs_OrderBy") = " ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", "ProjectID", True, (Session("gs_UserID") & "".ToUpper))
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ' The autocomplete setting is read from the database only when the session does not
            ' hold it yet.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
            End If
            'Added condition to show 'This Year' in datte range dropdown if no value is choosen
            If Session("LAST_FILTER_PROJECT_ACCOUNT") Is Nothing AndAlso String.IsNullOrEmpty(Session("LAST_FILTER_PROJECT_ACCOUNT")) Then
                Session("LAST_FILTER_PROJECT_ACCOUNT") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_FILTER_PROJECT_ACCOUNT", "This Year", True, Session("gs_UserID").ToUpper)
            End If

            Dim dFromDate As Date
            Dim dToDate As Date
            ' A custom filter is stored as text in the form "Custom...|from|to". Part 0 selects
            ' the dropdown item and parts 1 and 2 fill the date boxes. Any other value is a named
            ' range whose dates gp_selStaticDate computes from the selected item text.
            If Session("LAST_FILTER_PROJECT_ACCOUNT").ToString.Contains("Custom") Then
                Dim arr() As String = Session("LAST_FILTER_PROJECT_ACCOUNT").ToString.Split("|")
                ddDateRange.SelectedIndex = ddDateRange.Items.IndexOf(ddDateRange.Items.FindByText(arr(0)))
                Me.txtFromDate.Text = arr(1)
                Me.txtToDate.Text = arr(2)
            Else
                ddDateRange.SelectedIndex = ddDateRange.Items.IndexOf(ddDateRange.Items.FindByText(Session("LAST_FILTER_PROJECT_ACCOUNT")))
                gp_selStaticDate(ddDateRange.SelectedItem.Text, dFromDate, dToDate)
                Me.txtFromDate.Text = dFromDate
                Me.txtToDate.Text = dToDate
            End If

        Catch ex As Exception
        End Try

    End Sub
#End Region

End Class
