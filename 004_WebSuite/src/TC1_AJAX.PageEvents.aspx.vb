Imports System.Data.OleDb

' Members and handlers that TC1_AJAX's pieces call or that handle its events, and that none of
' its pieces holds, written from their callers and from the expense log twin (EL1), whose handlers
' for the same controls these follow.
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ' The time entry's six custom fields, as the batch change of time entries sets them up (its
    ' PreRender lays the lists over them), and the engine that builds the list tables the page's
    ' lookups read (fp_Refresh, cmbViewBy), on the session's connection.
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        gi_CustomCount = 6
        objCustomUITimeEntry = New clsCustomFields()
        objCustomUITimeEntry.CustomTextBoxes = {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5, txtOther6}
        objCustomUITimeEntry.CustomModuleID = "Time Entry"
        objCustomUITimeEntry.IsPagePostBack = Page.IsPostBack
        If Session("gs_DataProvider") Is Nothing Then Exit Sub
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
    End Sub

    ' The first request reads the user's rights and settings and the last view the user left, then
    ' fills the grid; postbacks leave that to the handlers.
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_TC") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then
            Session("TCSV_ReFillDDs") = True
            Session("TCSV_LastProjectID") = ""
            Session("TCSV_LastEmployeeID") = ""
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            setSecurity()
            fp_GetOtherSettings()
            fp_GetCustomLabelAndTypes_CustomFields()
            gp_FillTimeExpenseMoreFiltersOptions(ddApplyFilters, "TE")
            fp_GetLastUserInfo()
            ' An invoice's time details (InvoiceDetails' link) list the invoice's project, as EL1 does.
            Session("CalledFromInvoiceDetails") = Request.QueryString("ShowTimeEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowTimeEntryDetails") <> ""
            If Session("CalledFromInvoiceDetails") = True Then cmbViewBy.SelectedIndex = es_TimeExpVendor.PROJECT
            fp_ControlStylesforMAC()
            fp_PopulateClassification()
            fp_SetStartTimeCombo(False)
            Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
            Session("SessionEditKey") = Guid.NewGuid.ToString()
            ViewState.Add("SessionEditKey", Session("SessionEditKey"))
            fp_Refresh(0)
        End If
    End Sub

    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged
        fp_GetCurrentIDs()
        Session("TCSV_ReFillDDs") = True
        fp_Refresh(0)
    End Sub

    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        If cmbViewBy.SelectedIndex = es_TimeExpVendor.PROJECT Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
        ElseIf cmbViewBy.SelectedIndex = es_TimeExpVendor.VENDOR Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        End If
        Session("TCSV_ReFillDDs") = True
        fp_Refresh(0)
    End Sub

    Private Sub gridTE_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridTE.SelectedIndexChanged
        FillTimeEntryDetails()
    End Sub

    ' A row's delete acts only when its check box is ticked.
    Private Sub gridTE_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridTE.DeleteCommand
        If e.CommandName.ToUpper <> "DELETE" Then Exit Sub
        Dim ChkBox As CheckBox = e.Item.FindControl("chkSelected")
        If ChkBox Is Nothing OrElse Not ChkBox.Checked Then Exit Sub
        fp_DeleteTE()
        fp_HideEditPanel(True)
        fp_Refresh(0)
    End Sub

    Private Sub gridTE_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridTE.PageIndexChanged
        fp_Refresh(e.NewPageIndex)
        gridTE.SelectedIndex = -1
    End Sub

    ' The sort field goes into the session's ORDER BY, flipping direction on a second click.
    Private Sub gridTE_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridTE.SortCommand
        Dim lsOrderBy As String = "ORDER BY " & e.SortExpression & " ASC"
        If (Session("TCSV_OrderBy") & "").ToString.Trim = lsOrderBy Then lsOrderBy = "ORDER BY " & e.SortExpression & " DESC"
        Session("TCSV_OrderBy") = lsOrderBy
        fp_Refresh(0)
    End Sub

    Private Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        fp_SaveDisplaySettings()
        If cmbViewBy.SelectedIndex = es_TimeExpVendor.EMPLOYEE Or cmbViewBy.SelectedIndex = es_TimeExpVendor.VENDOR Then
            Response.Redirect("../Filters/FilterPageEmployee.aspx")
        Else
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        End If
    End Sub

    Private Sub lnkEmpProj2Filters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkEmpProj2Filters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        fp_SaveDisplaySettings()
        If cmbViewBy.SelectedIndex = es_TimeExpVendor.EMPLOYEE Or cmbViewBy.SelectedIndex = es_TimeExpVendor.VENDOR Then
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        Else
            Response.Redirect("../Filters/FilterPageEmployee.aspx")
        End If
    End Sub

    Private Sub lnkActivityFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkActivityFilters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        fp_SaveDisplaySettings()
        Response.Redirect("../Filters/FilterPageActivity.aspx")
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        fp_DeleteTE()
        fp_HideEditPanel(True)
    End Sub

    Private Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    ' The entry's second ID (the project, or the employee in project view) names its project.
    Private Sub txtEmpProj2_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpProj2.TextChanged
        If cmbViewBy.SelectedIndex = es_TimeExpVendor.EMPLOYEE Or cmbViewBy.SelectedIndex = es_TimeExpVendor.VENDOR Then
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID = '" & txtEmpProj2.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
        End If
    End Sub

    ' Copies the current project and employee IDs into their "last" counterparts.
    Private Sub fp_GetCurrentIDs()
        Session("TCSV_LastProjectID") = Session("TCSV_CurrentProjectID")
        Session("TCSV_LastEmployeeID") = Session("TCSV_CurrentEmployeeID")
    End Sub

    ' Sets Session("gs_EmpFilter") to the employee filter of the time entries: everyone's with
    ' read-all, the user's and the user's reports for an employee manager, else the user's own.
    Private Sub fp_BuildEmpMgrFilterString()
        If Session("giTERUDNUrTEs") IsNot Nothing AndAlso Session("giTERUDNUrTEs") = False Then
            If Session("gi_TEAllow_RUD_EmpMNGR") IsNot Nothing AndAlso Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                Session("gs_EmpFilter") = " AND ((TimeEntry.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") &
                                "') OR (TimeEntry.EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" &
                                Replace(Session("gs_UserID"), "'", "''") & "')) )"
            Else
                Session("gs_EmpFilter") = " AND (TimeEntry.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') "
            End If
        Else
            Session("gs_EmpFilter") = ""
        End If
    End Sub

    ' Clears the entry fields for a new time entry.
    Private Sub fp_NewTE()
        ViewState("TELinkedToAP") = False
        Session("TCViewMode") = "New"
        txtTEID.Text = ""
        txtActivity.Text = ""
        txtTEDescription.Text = ""
        txtaHours.Text = ""
        txtTEHours.Text = ""
        txtTEMemo.Text = ""
        txtClass.Text = ""
        txtClassification.Text = ""
        txtOther1.Text = ""
        txtOther2.Text = ""
        txtOther3.Text = ""
        txtOther4.Text = ""
        txtOther5.Text = ""
        txtOther6.Text = ""
        chkSubmit.Checked = False
        chkApproved.Checked = False
        chkXtra.Checked = False
        chkOT.Checked = False
        chkBillable.Checked = True
        If txtTEDate.Text.Trim = "" OrElse Not IsDate(txtTEDate.Text.Trim) Then txtTEDate.Text = Today.ToShortDateString
        lnkSave.Enabled = True
        fp_SetStartTimeCombo(True)
    End Sub

    ' The classifications that the entry's classification list offers (fee schedules, project
    ' controls and employee titles).
    Private Sub fp_PopulateClassification()
        fdt_classification = gf_GetClassificationTE_EL("TE")
        Session("Classification") = fdt_classification
    End Sub

    ' Fills the start and stop time lists in the company's time increment, with an empty first
    ' item as the user preference page has them: once, or again when pRefill (a new entry).
    Private Sub fp_SetStartTimeCombo(ByVal pRefill As Boolean)
        If Val(Session("SSTimeIncr") & "") <= 0 Then Exit Sub
        If ddStartTime.Items.Count > 0 AndAlso Not pRefill Then Exit Sub
        mdlTimeExpense.PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, Session("SSTimeIncr"), True)
    End Sub

    ' Called at LoadComplete, after the postback's handlers. No piece of the page, nor its twins,
    ' tells what it checks there (the save checks the entry itself), so it checks nothing more.
    Private Sub fp_ValidateEntry()
    End Sub

End Class
