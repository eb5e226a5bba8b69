' Runs the page behind a time-entry grid and its entry controls. Row binding attaches client
' script to each grid row, highlights pasted rows and blocks edit or delete on rows that carry a
' transaction ID. Cancel-all resets the buttons, reapplies security, starts a new entry and
' reloads the grid at page 0. A change in the employee/project box clears the quick-entry fields,
' sets up obj_GetDataTable from Session values and the view-by choice, stores five lookup tables
' in Session and fills in the classification. Session and ViewState carry state between postbacks,
' and every request ends with fp_ValidateEntry at LoadComplete.
Imports System.Data.OleDb
Imports System
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' fp_txtEmpProjTextChange sets this builder's employee, project, user, filter and security
    ''' properties before calling GetDataTable, so each table it returns reflects those settings.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables

    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancelAll As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents gridTE As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ddApplyFilters As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtEmpProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmpProj2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtActivity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTEDescription As System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Runs once per grid row as it binds, header first, so the header checkbox ID it stores in
    ''' ViewState is there when the data rows build their edit-link script.
    ''' </summary>
    Private Sub gridTE_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTE.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                'To fix the IE xp sp2 update 
                Dim chkSelectHeader As CheckBox
                chkSelectHeader = CType(e.Item.FindControl("chkSelectHeader"), CheckBox)
                If Not chkSelectHeader Is Nothing Then
                    ' Passes selectAllChk the header checkbox's client ID, the row checkbox ID,
                    ' the grid ID and the number 3.
                    chkSelectHeader.Attributes.Add("onclick", "javascript:selectAllChk('" + chkSelectHeader.ClientID + "','chkSelected','gridTE',3)")
                    ' The data rows read this client ID to uncheck the header and rerun
                    ' selectAllChk when their edit link is clicked.
                    Me.ViewState.Add("chkSelectHeader", chkSelectHeader.ClientID)
                End If

            Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item, ListItemType.SelectedItem
                ' Clears any tooltip, so only the pasted-row and billed checks below can set one.
                e.Item.ToolTip = ""

                Dim DeleteButton As LinkButton
                DeleteButton = CType(e.Item.FindControl("imgDeleteButton"), LinkButton)
                If DeleteButton Is Nothing = False Then
                    ' The confirm script gets this row's own checkbox client ID.
                    DeleteButton.Attributes.Add("onclick", "javascript: return gfConfirm('" & CType(e.Item.FindControl("chkSelected"), CheckBox).ClientID & "');")
                    ' A missing session value converts to False, which disables delete.
                    DeleteButton.Enabled = CBool(Session("giTEAllowDelete"))

                    'Reset Scroll Position Variable
                    CType(e.Item.FindControl("imgEdit"), LinkButton).Attributes.Add("onclick", "javascript:document.getElementById('" & Me.ViewState("chkSelectHeader") & _
                                                                                         "').checked=false;selectAllChk('" & Me.ViewState("chkSelectHeader") & "','chkSelected','gridTE',3);" & "ResetScrollPosition();")
                    ' ls_PastedeGuidIDs holds comma-separated IDs that are matched against the
                    ' text in cell 2.
                    If Not IsNothing(Me.ViewState("ls_PastedeGuidIDs")) Then

                        If Me.ViewState("ls_PastedeGuidIDs").ToString.Contains(e.Item.Cells(2).Text.Trim) = True Then
                            e.Item.CssClass = "BQGridNewSelectedRow"
                            e.Item.ToolTip = "Pasted Entries"
                            ' Removing the matched ID and its comma highlights each pasted row
                            ' only once. For example, "A1,B2," becomes "B2," after row A1 binds.
                            Me.ViewState("ls_PastedeGuidIDs") = Me.ViewState("ls_PastedeGuidIDs").ToString.Replace(e.Item.Cells(2).Text.Trim & ",", "")
                        End If

                    End If

                End If

                'Disable edit, delete and copy functionality if record contains BillID already.
                If Not e.Item.DataItem Is Nothing Then
                    Dim ls_Date As String
                    ls_Date = DataBinder.Eval(e.Item.DataItem, "CreatedOn").ToString
                    If ls_Date <> "" Then
                        ' The local-time form of CreatedOn becomes a hover title on the CreatedOn
                        ' column, which is looked up by name rather than by position.
                        Dim LocalTime As String = gf_ConvertUTCDateTimeToLocalTime(DataBinder.Eval(e.Item.DataItem, "CreatedOn").ToString)

                        e.Item.Cells(mdlWebUI.GetDataGridBoundColumnIndexByName(gridTE, "CreatedOn")).Attributes.Add("title", LocalTime)
                    End If

                    ' A non-empty hidden transaction ID marks the row as billed.
                    If CType(e.Item.FindControl("hdnTransactionID"), HiddenField).Value <> "" Then
                        ' Unless billed edits are allowed, the edit link's postback script is
                        ' replaced with a message that returns false.
                        If Session("gi_TEAllowBilledEdit") = False Then
                            CType(e.Item.FindControl("imgEdit"), LinkButton).Attributes.Remove("onclick")
                            CType(e.Item.FindControl("imgEdit"), LinkButton).Attributes.Add("onclick", "Javascipt:showMessageOnBilledEntries('edit');return false;")
                            Me.lnkAttachFiles.Enabled = True


                        Else

                            If Session("giTEAllowUpdate") = True Then
                                Me.lnkUpdate.Enabled = True
                                Me.lnkAttachFiles.Enabled = True
                                CType(e.Item.FindControl("imgEdit"), LinkButton).Enabled = True
                                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = True

                            End If
                        End If
                        ' This happens in both branches, so delete on a billed row always shows
                        ' the message, even when billed edits are allowed.
                        CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Remove("onclick")
                        CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "Javascipt:showMessageOnBilledEntries('delete');return false;")
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Hands the clicked control on to fp_CancelALL, which keeps it as the requesting control.
    ''' </summary>
    Private Sub lnkCancelAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancelAll.Click
        'Cancel all functionality will not show dataGrid and clear all controls.

        fp_CancelALL(sender)
    End Sub

    ''' <summary>
    ''' Sets the default button states first, and then lets setSecurity adjust them before anything
    ''' relies on them.
    ''' </summary>
    Private Sub fp_CancelALL(ByVal sender As Object)
        Me.lnkUpdate.Enabled = False
        Me.lnkDelete.Enabled = False
        Me.lnkSave.Enabled = False
        Me.lnkNew.Enabled = True
        Me.lnkCancelAll.Enabled = False
        Me.ImgCover.Visible = True

        setSecurity()

        ' This test runs after setSecurity, so a new entry starts only if security left lnkNew
        ' enabled.
        If lnkNew.Enabled Then
            lnkNew_Click(lnkNew, Nothing)
        End If

        ' Stored before fp_HideEditPanel and fp_Refresh run, so they can see which control started
        ' the cancel.
        _RequestingControl = sender
        fp_HideEditPanel(True)
        ' Reloads the grid at page 0 instead of the current page.
        fp_Refresh(0)

        txtBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' Clears the entry fields and reloads the lookup data for the new employee/project before it
    ''' decides whether to refresh the grid.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged

        'NWTA-414 Populate to all Employee/Project controls before populating project mgt fields (Emp ctrl,proj ctrl,task) on TE page

        fp_ClearQuickEnrtyCntrls()
        fp_txtEmpProjTextChange(sender)

        ' Joining with an empty string turns a missing session value into "", so ToUpper cannot
        ' fail on Nothing.
        If (Session("TCViewMode") & "".ToString).ToUpper = "VIEW" Then

            If String.IsNullOrEmpty(Me.ViewState("CopyEntriesClicked")) OrElse Me.ViewState("CopyEntriesClicked") = "False" Then
                'WA-2549 on datepicker date change dragging to Entries grid, the grid is not displaying on TE Page
                If Me.ViewState("DashBoard_ShowSubmittedTime") = "False" AndAlso Me.ViewState("FromSearch") = "False" Then
                    fp_Refresh(Me.gridTE.CurrentPageIndex)
                End If
            End If

            'when came from dashboard check submitted sheets then select show all by default
            If Me.ViewState("DashBoard_ShowSubmittedTime") = "True" Then
                ddApplyFilters.SelectedValue = "Show All"
            End If

        End If
    End Sub

    ''' <summary>
    ''' The quick-entry fields are always cleared. The main entry fields are cleared only when the
    ''' session is neither on a new entry nor expired.
    ''' </summary>
    Private Sub fp_ClearQuickEnrtyCntrls()
        'reset Quick entry controls 
        txtQEDate.Text = ""
        txtQEEmpProj.Text = ""
        txtQEActivity.Text = ""
        txtQEDescription.Text = ""
        txtQEAHrs.Text = ""

        'reset TE controls
        If Not (Session("NewEntry") = True) AndAlso Session("SessionExpired") = False Then

            txtEmpProj2.Text = ""
            txtActivity.Text = ""
            txtTEDescription.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' The view-by choice decides which box holds the employee and which holds the project. It also
    ''' sets the next focus target in Session, moving from the first box to the second and from the
    ''' second to the activity box.
    ''' </summary>
    Private Sub fp_txtEmpProjTextChange(ByVal sender)
        'WA-1740 project mangement Requirement
        'NWTA-414 Populate to all Employee/Project controls before populating project mgt fields (Emp ctrl,proj ctrl,task) on TE page

        Dim ls_CurrentEmployeeID As String = ""
        Dim ls_CurrentProjectID As String = ""
        ' At index 0 or 2, txtEmpProj is the employee and txtEmpProj2 is the project. Index 1
        ' reverses them.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            ls_CurrentEmployeeID = txtEmpProj.Text.Trim
            ls_CurrentProjectID = txtEmpProj2.Text.Trim


            If Not sender Is Nothing Then


                If CType(sender, TextBox).ID = "txtEmpProj" Then

                    Session("gs_TC1FocusID") = "txtEmpProj2"
                Else
                    Session("gs_TC1FocusID") = "txtActivity"
                End If
            End If


        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            ls_CurrentEmployeeID = txtEmpProj2.Text.Trim
            ls_CurrentProjectID = txtEmpProj.Text.Trim


            If CType(sender, TextBox).ID = "txtEmpProj" Then

                Session("gs_TC1FocusID") = "txtEmpProj2"
            Else
                Session("gs_TC1FocusID") = "txtActivity"
            End If


        End If

        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' Falls back to 1000 records when the session holds no limit.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        ' Reads the project box that matches the role swap above. An empty project turns project
        ' control on.
        If cmbViewBy.SelectedIndex = 1 Then

            If txtEmpProj.Text <> "" Then

                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, Session("cnGlobal"))

            Else
                Session("UseProjectCtrl") = True

            End If
        Else


            If txtEmpProj2.Text <> "" Then

                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, Session("cnGlobal"))
            Else
                Session("UseProjectCtrl") = True

            End If

        End If

        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTE_ApplyPConEC")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
        obj_GetDataTable.ProjectManagerSecurity = Session("gi_TEAllow_RUD_ProjMgrOnly")

        ' All five tables are stored in Session. The EmpVen and Projects lists receive the view-by
        ' index, while the others receive 999.
        Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "", cmbViewBy.SelectedIndex)

        Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)

        Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Vendors, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)

        Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "", cmbViewBy.SelectedIndex)

        Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)

        fp_SaveDisplaySettings()

        'TFS#5999
        Dim ls_Classification As String
        ' Runs only when the classification is empty. gf_CheckSFSClassification goes first, and
        ' gf_GetClassification is used only when it returns "".
        If txtClassification.Text.Trim = "" Then
            ls_Classification = gf_CheckSFSClassification(ls_CurrentProjectID, txtActivity.Text.Trim, ls_CurrentEmployeeID)
            If ls_Classification = "" Then
                If cmbViewBy.SelectedIndex = 1 Then
                    txtClassification.Text = gf_GetClassification(ls_Classification.Trim, ls_CurrentProjectID, ls_CurrentEmployeeID)
                Else
                    txtClassification.Text = gf_GetClassification(ls_Classification.Trim, ls_CurrentProjectID, ls_CurrentEmployeeID)
                End If
            Else
                txtClassification.Text = ls_Classification
            End If

        End If

        fp_SetStartTimeCombo(False)

        ' In new-entry mode with security on, the approved box is unchecked and locked when the
        ' entry's employee matches the logged-in user ignoring case and self-approval is not
        ' allowed. For example, "abc" matches "ABC".
        If (Session("TCViewMode") & "".ToString).ToUpper = "NEW" Then
            '#7172: permission missing to approve self timesheet
            If Session("gb_SecurityOn") = True Then
                If ls_CurrentEmployeeID.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_TEAllowApproveOwnTime") = CBool(False) Then
                    chkApproved.Checked = False
                    chkApproved.Enabled = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' LoadComplete fires after postback events such as TextChanged and Click, so validation sees
    ''' the state those handlers leave.
    ''' </summary>
    Private Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        fp_ValidateEntry()
    End Sub

End Class
