' Runs the page where a user assigns employees or vendors, activities and expenses to one project
' (pSViewBY=pPC), or projects, activities and expenses to one employee (pSViewBY=pEC), shown as
' checkbox rows in a paged DataGrid. Page_Load checks the session and menu permission, settles the
' mode from the query string or session, and rebuilds the session lookup tables that the
' browser-side search scripts ask for by key name. Radio, filter, paging and checkbox handlers
' reset the page index and reload through fp_CallGrid_Load or fp_Load_Grid, which bind the table
' from BL_ProjectControl.FillGrid. PreRender then re-applies the client scripts and the row locks
' taken from the five-entry PCSecurity array that fp_ProjectControlSecurity parses. Saving goes
' through fp_BeforeSave and fp_Save.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WebSuite.AJAXEngine

Namespace BQWebSuite_ProjectControl
Partial Public Class ProjectControl : Inherits BasePage

    ''' <summary>
    ''' Read from Session("MaximumRecords") near the end of each Page_Load and handed by
    ''' fp_Load_Grid to BL_ProjectControl. Page fields start fresh on every request, so event
    ''' handlers, which run after Page_Load, see the value just read.
    ''' </summary>
    Private MaximumRecords As Long
    ''' <summary>
    ''' Holds the table the grid was bound to in this request. fp_Load_Grid sets it and
    ''' fp_Bind_Security walks it, so a fp_Bind_Security call made before any grid load in the same
    ''' request finds it Nothing and skips its row loop.
    ''' </summary>
    Private ProjCtrl_Dt As DataTable
    Private dt_Table As DataTable
    Private _obj_DL_ProjCtrl As DL_ProjectControl
    ''' <summary>
    ''' Lookup builder created in Page_Load on each request and possibly replaced by
    ''' fp_ProjectControlSecurity. chkShowVendors_CheckedChanged calls it again, which works because
    ''' Page_Load has already built it by the time that handler runs.
    ''' </summary>
    Private obj As GetDataTables
    ''' <summary>
    ''' Created anew by each call of fp_IsEmployeeControlOn to run its security lookups.
    ''' </summary>
    Private obj1 As DL_ProjectControl
    '****************************************************************************************************************
    'Procedure:     Page_Load
    'Description:   This function will be the body of the function Page_Load
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Reset the GridProject Control.
        Session("ProjCtrl2Proj") = Nothing

        'Use the code below if you are using IE 5.0. Otherwise code in the ASPX page for the Help link can be used for IE 5.5 and up
        lnkHelp.Attributes.Remove("onclick")
        ' The session counts as valid only when the ID saved in session equals the current session
        ' ID. Otherwise the expiry message is written and Response.End stops the request, so no
        ' later step and no event handler runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            'Display a session expired message and hide everything
            mdlGProc.gp_DisplaySessionTimeOutMessage("")
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If

        ' Menu-level permission. When the flag is False the permission message is written and the
        ' request ends before any data is read.
        If Session("MainSecurity_PROJECTCONTROL") = False Then
            'If permission is denied for whole menu, then no need to process the page. Display the Message accordingly.
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The Close link is shown only when another page passed pReturnFrom. fp_FormClose reads
        ' the same value to pick the page it redirects to.
        If Not String.IsNullOrEmpty(Request.QueryString("pReturnFrom")) Then
            lnkClose.Visible = True
        Else
            lnkClose.Visible = False
        End If

        ' First load only. The view-by dropdown gets exactly two entries, the project and the
        ' employee custom labels. pSViewBY pEC or pPC selects the matching entry, and any other
        ' value leaves the first entry selected.
        If Not IsPostBack Then
            mdlWebUI.gp_FillNumofGridRowsDropdown(ddRows)
            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
            If Not Request.QueryString("pSViewBY") Is Nothing Then
                If Request.QueryString("pSViewBY") = "pEC" Then
                    ddViewBy.Text = Session("gs_Employee_CusLabels_0")
                ElseIf Request.QueryString("pSViewBY") = "pPC" Then
                    ddViewBy.Text = Session("gs_Project_CusLabels_0")
                End If
            End If
            Session("Refresh") = Nothing
            ' The clone and help link scripts depend only on the mode, so they are attached on
            ' first load.
            fp_AddControlAttributes()
        End If

        ' Coming back from the re-assign page, a startup script asks the parent frame to switch
        ' tabs. ViewBYAssign holding the employee label selects the employee-control tab. Any
        ' other value selects the project-control tab.
        If Me.Page.Request.UrlReferrer IsNot Nothing AndAlso Me.Page.Request.UrlReferrer.ToString.Contains("Re-AssignEmployee.aspx") Then
            If Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0") Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Change tab", "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Employee Control', 'tab_employeecontrol'); </script>")
            Else
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Change tab", "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Project Control', 'tab_projectcontrol');</script>")
            End If
        End If

        ' Changes has been done for task #20120414106 - Here on click of re-assign Button will redirect to ReassEmp in reassign
        'we need to retain that value so grabing the above values
        If Not Request.QueryString("pSViewBY") Is Nothing AndAlso Request.QueryString("pSViewBY") = "pEC" Then
            Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
            ddViewBy.Text = Session("gs_Employee_CusLabels_0")
            Session("Viewby") = Session("gs_Employee_CusLabels_0")
            Session("ControlType") = "EmployeeControl"
            Session("ChkGroup") = "Employee"
            ' Only an empty box is refilled, so an ID the user has just typed and posted back is
            ' not overwritten by the stored one.
            If txtProject.Text = "" Then
                txtProject.Text = Session("txtEmpID")
                txtProjectName.Text = Session("txtEmpFName")
            End If
        ElseIf Not Request.QueryString("pSViewBY") Is Nothing AndAlso Request.QueryString("pSViewBY") = "pPC" Then
            Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
            ddViewBy.Text = Session("gs_Project_CusLabels_0")
            Session("Viewby") = Session("gs_Project_CusLabels_0")
            Session("ControlType") = "ProjectControl"
            Session("ChkGroup") = "Project"
            If txtProject.Text = "" Then
                txtProject.Text = Session("ProjectID")
                txtProjectName.Text = Session("ProjectName")
                ' ProjIdSelecte is seeded only on this pPC path. txtProject_TextChanged, and
                ' fp_BindControlAttribute in pEC, keep it in step with the box afterwards.
                Session("ProjIdSelecte") = Session("ProjectID")
            End If
        ElseIf Session("ViewBYAssign") & "" = Session("gs_Employee_CusLabels_0") Then
            Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
            ddViewBy.Text = Session("gs_Employee_CusLabels_0")
            Session("Viewby") = Session("gs_Employee_CusLabels_0")
            Session("ControlType") = "EmployeeControl"
            Session("ChkGroup") = "Employee"
            If txtProject.Text = "" Then
                txtProject.Text = Session("txtEmpID")
                txtProjectName.Text = Session("txtEmpFName")
            End If
        ElseIf Session("ViewBYAssign") & "" = Session("gs_Project_CusLabels_0") Then
            Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
            ddViewBy.Text = Session("gs_Project_CusLabels_0")
            Session("Viewby") = Session("gs_Project_CusLabels_0")
            Session("ControlType") = "ProjectControl"
            Session("ChkGroup") = "Project"
            If txtProject.Text = "" Then
                txtProject.Text = Session("ProjectID")
                txtProjectName.Text = Session("ProjectName")
            End If
        End If
        ' Reloaded on every request because page fields do not survive a postback. fp_Load_Grid
        ' passes it on as the user's record limit.
        MaximumRecords = Session("MaximumRecords")
        ' Both filter lookup tables are dropped so fp_fillMoreFilterSessions rebuilds them for the
        ' current radio choice. fp_FromToAjaxTextBoxes does nothing while its key is set, so
        ' without this reset a table built for an earlier choice, for example activities, would
        ' keep feeding the From/To boxes after a switch to expenses.
        Session("FromToFilterAjaxTable") = Nothing
        Session("GroupFilterAjaxTable") = Nothing
        ' Builds the From/To and Group lookup tables. The browser scripts attached in
        ' fp_BindControlAttribute ask the engine pages for them by these session key names.
        Call fp_fillMoreFilterSessions()

        ' ProjCtrl2Proj is cleared at the top of Page_Load, and nothing before this test sets it.
        ' So this block runs on every request, always building obj and the txtProject lookup table
        ' that later handlers and the ID search script rely on.
        If Session("ProjCtrl2Proj") Is Nothing Then

            ' The provider name JET, in any letter case, selects the Access flavour of the
            ' builder. Every other provider value gets the SQL flavour.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.FiltersONOFF = True
            obj.CurrentUserLoggedIn = Session("gs_UserID")
            obj.GetAllEmployeeData = True

            '   Initially ProjectControl security.
            fp_ProjectControlSecurity(Session("gs_UserID"))
            ' Security runs before the lookup queries below. When PCSecurity entry 4 is 0,
            ' fp_ProjectControlSecurity replaces obj with a new builder that carries only the user
            ' and Allow_View_all_proj = "False". The GetDataTable calls below then run on that new
            ' object rather than the one configured just above.
            fp_Bind_Security()

            ' Employee control. The first radio lists projects for the chosen employee, so it
            ' takes the project label. The ID search lists employees as ID + ' |. ' + first name.
            If Not Request.QueryString("pSViewBY") Is Nothing AndAlso Request.QueryString("pSViewBY") = "pEC" Then
                rbEmployee.Text = Session("gs_Project_CusLabels_0")
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"
                ' With Show Vendors ticked the ID lookup comes from the combined employee/vendor
                ' table. Otherwise it comes from employees, with consultants included.
                If chkShowVendors.Checked Then
                    Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                Else
                    obj.showConsultants = True
                    Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                End If
                ' Runs after the lookup is rebuilt, so an ID in the box that no longer starts any
                ' listed row is cleared along with the stored session IDs.
                Call fp_ResetInactiveSessionIDs()
                lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                lnkFromBudget.Visible = False
                lnkSkipECFor.Visible = True
                Session("Viewby") = Session("gs_Employee_CusLabels_0")
            Else
                rbEmployee.Text = Session("gs_Employee_CusLabels_0")
                obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                Call fp_ResetInactiveSessionIDs()
                lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
                lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')")
                lnkFromBudget.Visible = True
                lnkSkipECFor.Visible = False
                chkShowVendors.Enabled = True
            End If
        End If

        ' The name box is refilled from the database on every request from whatever ID is in the
        ' box. Single quotes are doubled so an ID such as O'Neil becomes 'O''Neil' inside the SQL
        ' literal. In pEC the name is first and last name joined by a space.
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProject.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                txtProjectName.Text = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName as EmpName FROM Employee WHERE EmployeeID='" & txtProject.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            End If
        End If

        ' Captions are rebuilt from the custom labels in session on each request, so they follow
        ' the configured wording.
        EmployeeReAssign.Text = "Re-Assign " & Session("gs_Employee_CusLabels_0")
        chkShowVendors.Text = "Show " & Session("VNDRCustonLabel")
        rbActivity.Text = Session("Activity_CustomLabel")
        rbExpense.Text = Session("EC_CustomLabel")
        lnkFromBudget.Text = Session("Budget_CustomLabel")
        lblProjectGroup.Text = "Group"

        ' When ViewbyReturn holds the employee label and the mode is pEC, the employee selection
        ' is restored from session, the ID lookup is rebuilt from employees only, and the grid is
        ' reloaded at once. The key is then cleared so this runs once per return. A project label
        ' only selects the dropdown entry and leaves the key as it was.
        If Session("ViewbyReturn") IsNot Nothing And Session("ViewbyReturn") <> "" Then
            If Session("ViewbyReturn") = Session("gs_Project_CusLabels_0") Then
                ddViewBy.Text = Session("gs_Project_CusLabels_0")

            ElseIf Session("ViewbyReturn") = Session("gs_Employee_CusLabels_0") Then
                If Not Request.QueryString("pSViewBY") Is Nothing Then
                    If Request.QueryString("pSViewBY") = "pEC" Then
                        ddViewBy.Text = Session("gs_Employee_CusLabels_0")
                        lnkFromBudget.Visible = False
                        lnkSkipECFor.Visible = True
                        ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString()
                        If Session("txtEmpID") Is Nothing Then
                            txtProject.Text = ""
                        Else
                            txtProject.Text = Session("txtEmpID")
                            txtProjectName.Text = Session("txtEmpFName")
                        End If

                        rbEmployee.Text = Session("gs_Project_CusLabels_0")
                        obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"
                        Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                        lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                        lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
                        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                        Session("ChkGroup") = "Employee"
                        If txtProject.Text <> "" Then
                            ' fp_Load_Grid would return at once on an empty box, so the grid is
                            ' loaded only when an employee ID was restored.
                            Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Project, False, False)
                        End If
                    End If
                End If
                ' When Return from EMPL/VEndor name then getback
                Session("ViewbyReturn") = ""
            End If
        End If

        ' PCShowVendor mirrors the checkbox on every request, including postbacks where it was
        ' just toggled.
        If chkShowVendors.Checked = True Then
            Session("PCShowVendor") = True
        ElseIf chkShowVendors.Checked = False Then
            Session("PCShowVendor") = False
        End If

        ' First load fills the grid through fp_Refresh, which does nothing when no ID was restored
        ' into the box.
        If Not Page.IsPostBack Then
            Call fp_Refresh()
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:     Page_PreRender   
    'Description:   This function will be the body of the function Page_PreRender
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' PreRender runs after all event handlers, so the client script attributes are built from
        ' the final radio, checkbox and mode state of this request.
        fp_BindControlAttribute()

        '   NOTE: Re-bind Project control security because of postback events.
        fp_ProjectControlSecurity(Session("gs_UserID"))
        ' Row locks are applied here, after any handler that rebound the grid. A DataBind
        ' recreates the row controls, so Enabled settings made before the rebind would not reach
        ' the rendered rows.
        fp_Bind_Security()

        ' Tooltips use the custom labels and the mode, both settled by this point.
        Call ApplyToolTips()
    End Sub
    '****************************************************************************************************************
    'Procedure:     Page_Unload   
    'Description:   This function will be the body of the function Page_Unload
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        'Remove the attribute that was added in the Page Load
        imgList.Attributes.Remove("onclick")

    End Sub
    '****************************************************************************************************************
    'Procedure:     ddViewBy_SelectedIndexChanged    
    'Description:   This function will be the body of the function ddViewBy_SelectedIndexChanged
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        ' GridAttributes sets the headers from the current radio and rbEmployee caption before the
        ' reload. The list type below follows pSViewBY, not the dropdown's new value, so changing
        ' the dropdown relabels and reloads the grid but keeps the same mode.
        Call GridAttributes()
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
                lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
                Session("ControlType") = "ProjectControl"
                Session("ChkGroup") = "Project"
                Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Employee, False, False)
                chkShowVendors.Enabled = True
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
                Session("ControlType") = "EmployeeControl"
                Session("ChkGroup") = "Employee"
                Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Project, False, False)
            End If
        End If
        ' After the reload the ID box is set to a single space and the name is cleared. A single
        ' space has length 1, so later Text.Length checks treat the box as filled, while Trim
        ' gives an empty ID.
        txtProject.Text = " "
        txtProjectName.Text = ""
    End Sub
    '****************************************************************************************************************
    'Procedure:             chkOnlyAssigned_CheckedChanged 
    'Description:           This procedure is to 
    'Parameters:            Sender - By Val - System.Object
    '                       e - By Val - System.EventArgs
    'Procedures Called:     fp_CallGrid_Load
    'Returns:               None
    '****************************************************************************************************************
    Private Sub chkOnlyAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnlyAssigned.CheckedChanged
        ' Only-assigned and only-unassigned exclude each other, so ticking one clears the other.
        ' Paging restarts at 0 because the filtered list can have fewer pages than the current
        ' index.
        chkUnAssigned.Checked = False
        GridProjectControl.CurrentPageIndex = 0
        Call fp_CallGrid_Load()
        ' pAssign is shown again after the postback by setting both the visibility and display
        ' styles inline.
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
    End Sub
    ' Function to Fetch the details of Project and store it in the Session.
    Private Sub fp_FillDataTable()
        ' Builds the project lookup only while the session key is empty, capped by the user's
        ' MaximumRecords. Unlike Page_Load, it sets no user or filter options on the builder.
        If Session("ProjCtrl2Proj") Is Nothing Then

            Dim obj As GetDataTables
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.MaximumRecords = Session("MaximumRecords")
            obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
        End If
    End Sub
    ''' <summary>
    ''' The From/To and Group texts belong to the previous list type, for example employee IDs, so
    ''' they are cleared before the grid reloads for the new type at page 0.
    ''' </summary>
    Private Sub rbEmployee_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEmployee.CheckedChanged

        '---------Adding a if condition for if user select from-to date in emplyee control and then select project control then from date and to date does not clear-------
        fp_clearFilterControls()
        If rbEmployee.Text = Session("gs_Employee_CusLabels_0").ToString() Then
        End If
        GridProjectControl.CurrentPageIndex = 0
        ' In pEC the first radio lists projects for the employee, and in pPC it lists employees
        ' for the project. Afterwards ChkGroup is set to Project in both modes, and nothing
        ' reloads when pSViewBY is missing.
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pEC" Then
                Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
            ElseIf Request.QueryString("pSViewBY") = "pPC" Then
                Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
            End If
        End If
        Session("ChkGroup") = "Project"
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
    End Sub
    ''' <summary>
    ''' Same steps as rbEmployee_CheckedChanged, but the list type is Activity in either mode.
    ''' </summary>
    Private Sub rbActivity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbActivity.CheckedChanged
        fp_clearFilterControls()
        GridProjectControl.CurrentPageIndex = 0
        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        Session("ChkGroup") = "Project"
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
    End Sub
    ''' <summary>
    ''' Same steps again, with Expense as the list type in either mode.
    ''' </summary>
    Private Sub rbExpense_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExpense.CheckedChanged
        fp_clearFilterControls()
        GridProjectControl.CurrentPageIndex = 0
        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        Session("ChkGroup") = "Project"
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
    End Sub
    '****************************************************************************************************************
    'Procedure:             Sub ddRows_SelectedIndexChanged
    'Description:           This procedure is to reload the grid with the selected number of rows
    'Parameters:            Sender - By Val - System.Object
    '                       e - By Val - System.EventArgs
    'Procedures Called:     fp_CallGrid_Load
    'Returns:               None
    '****************************************************************************************************************
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRows.SelectedIndexChanged
        ' The page index resets because a larger page size can leave the old index past the last
        ' page. Example: 60 rows shown 10 per page, viewed on page 5; at 50 per page only pages 0
        ' and 1 exist.
        GridProjectControl.CurrentPageIndex = 0
        fp_CallGrid_Load()
    End Sub
    '****************************************************************************************************************
    'Procedure:     btnFromBudget_Click    
    'Description:   This function will read the data from the data base depanding on the parameter.
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub btnFromBudget_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Sets ProjectID in pPC or EmployeeID in pEC, and neither when the box is empty. It then
        ' calls the Assign method matching the checked radio: employees, activities or expenses. A
        ' False result registers a modal alert saying no budget exists, using the configured
        ' budget label. The grid reloads afterwards so the current assignments show.
        Dim obj As New ProjectControl_FromBudget(Session("gs_ConnectString"))
        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
        End If

        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                If txtProject.Text.Length > 0 Then
                    obj.ProjectID = txtProject.Text.Trim
                End If
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                If txtProject.Text.Length > 0 Then
                    obj.EmployeeID = txtProject.Text.Trim
                End If
            End If
        End If
        ' Only one of the three Assign methods is called, chosen by the checked radio. With no
        ' radio checked none runs and no alert appears.
        If rbEmployee.Checked = True Then
            If obj.AssignEmployeesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked = True Then
            If obj.AssignActivitiesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbExpense.Checked Then
            If obj.AssignExpensesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        End If
        If Not obj Is Nothing Then
            obj = Nothing
        End If
        ' The grid reload follows a half-second pause on the request thread.
        System.Threading.Thread.Sleep(500)
        Call fp_CallGrid_Load()
    End Sub
    '****************************************************************************************************************
    'Procedure:     lnkFromBudget_Click   
    'Description:   This function will be the body of the function lnkFromBudget_Click
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub lnkFromBudget_Click(sender As Object, e As EventArgs) Handles lnkFromBudget.Click
        ' Same steps as btnFromBudget_Click, run from the budget link. Both build their own
        ' ProjectControl_FromBudget from the connection string in session rather than the shared
        ' cnGlobal connection.
        Dim obj As New ProjectControl_FromBudget(Session("gs_ConnectString"))
        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
        End If
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                If txtProject.Text.Length > 0 Then
                    obj.ProjectID = txtProject.Text.Trim
                End If
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                If txtProject.Text.Length > 0 Then
                    obj.EmployeeID = txtProject.Text.Trim
                End If
            End If
        End If
        If rbEmployee.Checked = True Then
            If obj.AssignEmployeesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked = True Then
            If obj.AssignActivitiesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbExpense.Checked Then
            If obj.AssignExpensesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        End If
        If Not obj Is Nothing Then
            obj = Nothing
        End If
        System.Threading.Thread.Sleep(500)
        Call fp_CallGrid_Load()
    End Sub
    '****************************************************************************************************************
    'Procedure:     lnkSave_Click   
    'Description:   This function will be the body of the function lnkSave_Click
    'Parameters:    Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Procedures Called:     fp_SaveOnClick
    'Returns:               None
    '****************************************************************************************************************
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveOnClick()
    End Sub
    '****************************************************************************************************************
    'Procedure:             Sub fp_SaveOnClick
    'Description:           This procedure is to save the current information
    'Parameters:            None
    'Procedures Called:     fp_BeforeSave
    '                       fp_Save
    'Returns:               None
    '****************************************************************************************************************
    Private Sub fp_SaveOnClick()
        ' The employee-control warning below runs whether or not the save happened, and only in
        ' pEC.
        If fp_BeforeSave() = True Then
            fp_Save()
        End If
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pEC" Then
                'Create a message Employee Control for Employee/Vendor is Turned On and needs to be turned on for changes to have effect'
                If txtProject.Text.Trim() <> "" And hddnECMesage.Value() = 1 Then
                    If fp_IsEmployeeControlOn(txtProject.Text.ToString(), False) = False Then
                        Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Employee Control for Employee/Vendor is Turned Off and needs to be turned on for changes to have effect.'); </script>")
                    End If
                End If
                ' The flag is reset to 0 after each pEC save attempt, so the warning is not
                ' repeated until the field is set to 1 again.
                hddnECMesage.Value = 0
            End If
        End If
    End Sub
    '****************************************************************************************************************
    'Function Name:         fp_BeforeSave()
    'Purpose:               To check whether the details with the Project has been selected or not before pressing 
    'Function entry:        This function is called by the event handler Sub fp_SaveOnClick
    'Returns:               Boolean     Gives error message if Project is not selected
    '****************************************************************************************************************
    Private Function fp_BeforeSave() As Boolean
        ' An empty or blank ID blocks saving with an alert naming the mode's label. When pSViewBY
        ' is missing or holds another value, no Return runs and the function yields Boolean's
        ' default False, so nothing is saved either.
        If txtProject.Text.Trim = "" Then
            If Not Request.QueryString("pSViewBY") Is Nothing Then
                If Request.QueryString("pSViewBY") = "pPC" Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectControl), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select " & Session("gs_Project_CusLabels_0") & " ID" & " to save the data.'); </script>")
                    Return False
                ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectControl), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select " & Session("gs_Employee_CusLabels_0") & " ID" & " to save the data.'); </script>")
                    Return False
                End If
            End If
        Else
            Dim objprojCtrl As BL_ProjectControl
            If Session("gs_DataProvider").ToUpper = "JET" Then
                objprojCtrl = New BL_ProjectControl(BQenums.BQWS_DataBaseType.MSAccess)
            Else
                objprojCtrl = New BL_ProjectControl(BQenums.BQWS_DataBaseType.SQL)
            End If
            If rbEmployee.Text = Session("gs_Project_CusLabels_0") Then
                If txtProject.Text.Length > 0 Then
                    objprojCtrl.ProjectID = txtProject.Text.Trim
                End If
            ElseIf rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then
                If txtProject.Text.Length > 0 Then
                    objprojCtrl.EmployeeID = txtProject.Text.Trim
                End If
            End If
            ' Any non-blank ID passes. The save itself is done by fp_Save, which builds its own
            ' business object.
            Return True
        End If
    End Function
    ''' <summary>
    ''' Headers and visible columns are set on every bind so they follow the radio selection current
    ''' at bind time.
    ''' </summary>
    Private Sub GridProjectControl_DataBinding(sender As Object, e As EventArgs) Handles GridProjectControl.DataBinding
        Call GridAttributes()
    End Sub
    '****************************************************************************************************************
    'Procedure:     GridProjectControl_ItemDataBound   
    'Description:   The routine is called when a data item bound to a DataGrid is being bound to the grid.
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.Web.UI.WebControls.DataGridItemEventArgs
    'Returns:       None
    '****************************************************************************************************************
    Protected Sub GridProjectControl_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridProjectControl.ItemDataBound
        'Brings out the header information for the grid
        On Error Resume Next
        ' Under On Error Resume Next a failing statement in a row is skipped, for example when a
        ' template lacks one of the controls or the row has no Billable column, and the rest of
        ' the row is still processed.
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                ' The script receives the rendered client IDs of the row's Assign, Billable and
                ' Control Billable boxes, because the server control IDs differ from the IDs seen
                ' in the browser.
                If Not e.Item.FindControl("chkProjCtrl") Is Nothing Then
                    CType(e.Item.FindControl("chkProjCtrl"), WebControls.CheckBox).Attributes.Add("onclick", "javascript:CheckCtrlBillable('" & CType(e.Item.FindControl("chkProjCtrl"), WebControls.CheckBox).ClientID & "','" & CType(e.Item.FindControl("chkBillable"), WebControls.CheckBox).ClientID & "','" & CType(e.Item.FindControl("chkCtrlBillable"), WebControls.CheckBox).ClientID & "' );")
                End If
                ' Choosing a classification copies its value into txtPCClassification in the
                ' browser. fp_Load_Grid fills that text box with the employee title when the row
                ' has no classification of its own.
                If Not e.Item.FindControl("ddPCClassification") Is Nothing Then
                    CType(e.Item.FindControl("ddPCClassification"), WebControls.DropDownList).Attributes.Add("onchange", "javascript:document.getElementById('" & CType(e.Item.FindControl("txtPCClassification"), WebControls.TextBox).ClientID & "').value=document.getElementById('" & CType(e.Item.FindControl("ddPCClassification"), WebControls.DropDownList).ClientID & "').value;")

                End If
                ' In the first radio view the row's Billable value picks the icon: -1 shows the
                ' vendor image and 0 the employee image. Any other value leaves the image as the
                ' template set it.
                If rbEmployee.Checked = True Then
                    If e.Item.DataItem("Billable") = -1 Then
                        CType(e.Item.FindControl("imgVendor"), System.Web.UI.WebControls.Image).ImageUrl = "~/Theme/CustomImages/vendor_16x16.png"
                    ElseIf e.Item.DataItem("Billable") = 0 Then
                        CType(e.Item.FindControl("imgVendor"), System.Web.UI.WebControls.Image).ImageUrl = "~/Theme/CustomImages/employee_16x16.png"
                    End If
                End If
                ' Inactive rows, where isActive is "0", stay in the list but are shown in grey
                ' italics with an InActive tooltip.
                If Not e.Item.DataItem Is Nothing Then
                    If DataBinder.Eval(e.Item.DataItem, "isActive").ToString = "0" Then
                        e.Item.ToolTip = "InActive"
                        e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
                        e.Item.Font.Italic = True
                    End If
                End If
            ' Header cell 6 belongs to the column GridAttributes shows only in the employee list.
            ' Its caption adds the vendor label when vendors are included.
            Case ListItemType.Header
                If rbEmployee.Checked = True Then
                    If chkShowVendors.Checked = True Then
                        e.Item.Cells(6).Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel")
                    ElseIf chkShowVendors.Checked = False Then
                        e.Item.Cells(6).Text = Session("gs_Employee_CusLabels_0")
                    End If
                End If
                ' Select-all runs selectAllChk over the chkProjCtrl boxes of GridProjectControl,
                ' then selectAllControlBillable and AssignAll, in that order.
                If Not e.Item.FindControl("chkSelectAllProjCtrl") Is Nothing Then
                    CType(e.Item.FindControl("chkSelectAllProjCtrl"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectAllProjCtrl"), CheckBox).ClientID & "','chkProjCtrl','GridProjectControl',2); selectAllControlBillable(); AssignAll();")
                End If
            Case ListItemType.Footer
            Case ListItemType.SelectedItem
            Case Else
        End Select
    End Sub
    '****************************************************************************************************************
    'Procedure:     GridProjectControl_PageIndexChanged   
    'Description:   This function will be the body of the function GridProjectControl_PageIndexChanged
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.Web.UI.WebControls.DataGridPageChangedEventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub GridProjectControl_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridProjectControl.PageIndexChanged

        ' Set CurrentPageIndex to the page the user clicked.
        GridProjectControl.CurrentPageIndex = e.NewPageIndex

        ' Rebind data.
        Call fp_CallGrid_Load()
        ' The selection is cleared after the rebind, because SelectedIndex counts within a page
        ' and would otherwise highlight a row on the new page.
        GridProjectControl.SelectedIndex = -1

    End Sub
    '****************************************************************************************************************
    'Procedure:     lnkClose_Click    
    'Description:   This function will be the body of the function lnkClose_Click
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Call fp_FormClose()
    End Sub
    '****************************************************************************************************************
    'Procedure:     fp_FormClose    
    'Description:   This function will be the body of the function fp_FormClose
    'Parameters     None
    'Returns:       None
    '****************************************************************************************************************
    Private Sub fp_FormClose()
        Me.Page.Dispose()
        ' pEmployee returns to the employee view with the ID and the caller's row index, and
        ' pProject returns to the project edit page. Response.Redirect ends the request, so the
        ' script registrations below are reached only when pReturnFrom is empty or holds another
        ' value.
        If (Not String.IsNullOrEmpty(Request.QueryString("pReturnFrom"))) Then
            If Request.QueryString("pReturnFrom").Trim = "pEmployee" Then
                Response.Redirect("..\Employee\EmployeeView.aspx?EmployeeID=" & txtProject.Text & "&pRowindex=" & Request.Params("pRowindex") & "")
            ElseIf Request.QueryString("pReturnFrom").Trim = "pProject" Then
                Response.Redirect("ProjectEdit.aspx?ProjectID=" & txtProject.Text & "")
            End If
        Else
            Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
        ' Registering again with the same type and key adds nothing when the branch above already
        ' registered it, so LogoutNavigator is emitted once.
        Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    '****************************************************************************************************************
    'Procedure:     lnkPrint_Click    
    'Description:   This function will be the body of the function lnkPrint_Click
    'Parameters:   Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:        None
    '****************************************************************************************************************
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' The report file follows the mode. With no valid pSViewBY no report opens.
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                Call gp_OpenReport("\Project\Project Control.rpt", Session, Me.Page, True, False)
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                Call gp_OpenReport("\Employee\Employee Control.rpt", Session, Me.Page, True, False)
            End If
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:     chkShowVendors_CheckedChanged    
    'Description:   This function will be the body of the function chkShowVendors_CheckedChanged 
    'Parameters     Sender - By Val - System.Object
    '               e - By Val - System.EventArgs
    'Returns:       None
    '****************************************************************************************************************
    Private Sub chkShowVendors_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowVendors.CheckedChanged

        ' Show Vendors only affects the first radio's list, so the handler forces that radio on,
        ' unticks the other two, resets paging and reloads.
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                GridProjectControl.CurrentPageIndex = 0
                rbExpense.Checked = False
                rbActivity.Checked = False
                rbEmployee.Checked = True
                Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                pAssign.Style.Item("visibility") = "visible"
                pAssign.Style.Item("display") = "block"
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                GridProjectControl.CurrentPageIndex = 0
                rbExpense.Checked = False
                rbActivity.Checked = False
                rbEmployee.Checked = True
                Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                ' In pEC ticking swaps the ID lookup to employees and vendors using the obj built
                ' in Page_Load. Unticking needs nothing here, because Page_Load already read the
                ' posted checkbox and built the employees-only table.
                If chkShowVendors.Checked = True Then
                    Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                End If
            End If
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:     fp_BindControlAttribute  
    'Description:   This function will be the body of the function fp_BindControlAttribute
    'Parameters     None
    'Returns:       None
    '****************************************************************************************************************
    Private Sub fp_BindControlAttribute()

        ' iBxOjb and iReqObj come from the radio choice and go into the txtBx parameter of the
        ' From/To and Group full-list requests. iList goes into ReqObj and stays 1, except for the
        ' pPC employee list without vendors, where it becomes 0.
        Dim iBxOjb As Integer
        Dim iReqObj As Integer
        Dim iList As Integer = 1

        ' Without a txtProject lookup in session the full-list icon gets no click handler from
        ' this step.
        If Session("ProjCtrl2Proj") Is Nothing Then
            imgList.Attributes.Remove("onclick")
        End If

        ' After a return with the employee label the icon opens the employee full list. The mode
        ' branches below may add their own handler too.
        If Session("ViewbyReturn") IsNot Nothing And Session("ViewbyReturn") <> "" Then
            If Session("ViewbyReturn") = Session("gs_Employee_CusLabels_0") Then
                imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','divFullList','txtProject');swapDivFullList('#imgList');")
            End If
        End If

        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                ' Skip-employee-control applies only to employee control, so its handler is
                ' removed in pPC.
                lnkSkipECFor.Attributes.Remove("onclick")
                If rbEmployee.Checked = True Then
                    chkShowVendors.Visible = True
                End If
                ' Project control maps the radios to txtBx/ReqObj pairs: the first radio gives 2
                ' with vendors and 1 without, together with 27; activities give 3 and 7; expenses
                ' give 4 and 8.
                If rbEmployee.Checked = True Then
                    If chkShowVendors.Checked = True Then
                        iBxOjb = 2
                    Else
                        iBxOjb = 1
                        iList = 0
                    End If
                    iReqObj = 27
                ElseIf rbActivity.Checked = True Then
                    iBxOjb = 3
                    iReqObj = 7
                Else
                    iBxOjb = 4
                    iReqObj = 8
                End If
                If Not Request.QueryString("pSViewBY") Is Nothing Then
                    If Request.QueryString("pSViewBY") = "pEC" Then

                        If chkShowVendors.Checked = True Then
                            imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtProject');swapDivFullList('#imgList');")
                        Else
                            imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True&showConsultants=False','divFullList','txtProject');swapDivFullList('#imgList');")
                        End If
                    ElseIf Request.QueryString("pSViewBY") = "pPC" Then
                        ' PCSecurity entry 4 decides the PCEmpMNGR flag in the project full-list
                        ' request: 0 sends True and 1 sends False. Any other value adds no
                        ' handler.
                        If Session("PCSecurity")(4) = 0 Then
                            imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtProject');swapDivFullList('#imgList');")

                        ElseIf Session("PCSecurity")(4) = 1 Then
                            imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=False&status=1&CRul=False&flts=True','divFullList','txtProject');swapDivFullList('#imgList');")

                        End If

                    End If
                End If

                ' Typing in the ID box clears it if it contains '[', then GetItemsGeneral asks
                ' Proj_Engine.aspx for matches from the ProjCtrl2Proj session table built in
                ' Page_Load. autocomplete off keeps the browser's own suggestion list from
                ' covering the match list, and leaving the box hides the match list.
                txtProject.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjCtrl2Proj',true);skipWarning=true;")
                txtProject.Attributes.Add("autocomplete", "off")
                txtProject.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProject');")
                txtFrom.Attributes.Add("autocomplete", "off")
                ' The From and To boxes search FromToFilterAjaxTable through EmpVen_Engine.aspx.
                ' Whether they search employees, projects, activities or expenses is decided by
                ' fp_FromToAjaxTextBoxes, not here.
                txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';adjustAjax();GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','FromToFilterAjaxTable',false);skipWarning=true;")
                txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom');")
                ' The From full-list request adds showConsultants=True only when vendors are not
                ' shown. This matches the Employees table that fp_FromToAjaxTextBoxes builds with
                ' consultants in that case.
                If chkShowVendors.Checked = True Then
                    lstFrom.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iBxOjb.ToString & "&ReqObj=" & iList & "&reqtextbxName=txtFrom&PCEmpMNGR=True&status=1&flts=True','divFullList','txtFrom');swapDivFullList('#txtFrom');")
                Else
                    lstFrom.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iBxOjb.ToString & "&ReqObj=" & iList & "&reqtextbxName=txtFrom&PCEmpMNGR=True&status=1&flts=True&showConsultants=True','divFullList','txtFrom');swapDivFullList('#lstFrom');")
                End If

                txtTo.Attributes.Add("autocomplete", "off")
                txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';adjustAjax();GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','FromToFilterAjaxTable',false);skipWarning=true;")
                txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo');")
                If chkShowVendors.Checked = True Then
                    lstTo.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iBxOjb.ToString & "&ReqObj=" & iList & "&reqtextbxName=txtTo&PCEmpMNGR=True&status=1&flts=True','divFullList','txtTo');swapDivFullList('#lstTo');")
                Else
                    lstTo.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iBxOjb.ToString & "&ReqObj=" & iList & "&reqtextbxName=txtTo&PCEmpMNGR=True&status=1&flts=True&showConsultants=True','divFullList','txtTo');swapDivFullList('#lstTo');")
                End If

                ' The Group box searches GroupFilterAjaxTable, which fp_GroupAjaxTextBoxes
                ' rebuilds on every request for the current radio.
                txtGroup.Attributes.Add("autocomplete", "off")
                txtGroup.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';adjustAjax();GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','GroupFilterAjaxTable',false);skipWarning=true;")
                txtGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtGroup');")
                ' Group full lists pass iReqObj as txtBx and always exclude inactive groups.
                lstGroup.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iReqObj.ToString & "&ReqObj=1&reqtextbxName=txtGroup&PCEmpGRP=True&status=1&CRul=False&flts=True&showInactive=false','divFullList','txtGroup');swapDivFullList('#lstGroup');")

            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                '---------Adding a if condition for if user select from-to date in emplyee control and then select project control then control move to project id then from date and to date does not clear-------
                If Session("ProjIdSelecte") <> txtProject.Text Then
                    ' In pEC, ProjIdSelecte follows the ID box on every render.
                    Session("ProjIdSelecte") = txtProject.Text
                End If
                ' PCSecurity entry 1 gates the skip-employee-control window: 1 opens it. Anything
                ' else shows a permission alert and returns false so the link does not navigate.
                If Session("PCSecurity")("1") = 1 Then
                    lnkSkipECFor.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmSkipEmployeeControlFor.aspx','SkipEmployeeControl','status=0,top=230,left=400,toolbar=0,,scrollbars=0,resizable=0,width=565,Height=520'); Nwnd.focus();")
                Else
                    lnkSkipECFor.Attributes.Add("onclick", "JavaScript:BRINOMEXShowModalAlert('" & Me.Page.Title & "','You do not have permission to access this page.Please contact your System Administrator.');return false;")

                End If

                ' Employee control uses the same pairs as project control for activities and
                ' expenses. The first radio here lists projects and gets 1 and 9.
                If rbEmployee.Checked = True Then
                    iBxOjb = 1
                    iReqObj = 9
                ElseIf rbActivity.Checked = True Then
                    iBxOjb = 3
                    iReqObj = 7
                Else
                    iBxOjb = 4
                    iReqObj = 8
                End If
                ' With vendors ticked the ID full list sends txtBx=2 with the manager and status
                ' flags. Otherwise it sends txtBx=1 with showConsultants=True.
                If chkShowVendors.Checked = True Then
                    imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtProject');swapDivFullList('#txtProject');")

                Else
                    imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True&showConsultants=True','divFullList','txtProject');swapDivFullList('#txtProject');")

                End If
                txtProject.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjCtrl2Proj',true);skipWarning=true;")
                txtProject.Attributes.Add("autocomplete", "off")
                txtProject.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProject');")
                txtFrom.Attributes.Add("autocomplete", "off")
                txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';adjustAjax();GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','FromToFilterAjaxTable',false);skipWarning=true;")
                txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom');")
                ' Unlike pPC, the From/To full lists here always add CRul=False and never
                ' showConsultants, and iList keeps its starting value of 1.
                lstFrom.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iBxOjb.ToString & "&ReqObj=" & iList & "&reqtextbxName=txtFrom&PCEmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtFrom');swapDivFullList('#txtFrom');")
                txtTo.Attributes.Add("autocomplete", "off")
                txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';adjustAjax();GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','FromToFilterAjaxTable',false);skipWarning=true;")
                txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo');")
                lstTo.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iBxOjb.ToString & "&ReqObj=" & iList & "&reqtextbxName=txtTo&PCEmpMNGR=True&status=1&CRul=False&flts=True','divFullList','txtTo');swapDivFullList('#txtTo');")
                txtGroup.Attributes.Add("autocomplete", "off")
                txtGroup.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';adjustAjax();GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','GroupFilterAjaxTable',false);skipWarning=true;")
                txtGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtGroup');")
                lstGroup.Attributes.Add("onClick", "javascript:GetFullList('txtBx=" & iReqObj.ToString & "&ReqObj=1&reqtextbxName=txtGroup&PCEmpGRP=True&status=1&CRul=False&flts=True&showInactive=false','divFullList','txtGroup');swapDivFullList('#txtGroup');")

            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the From/To lookup only while its session key is empty, capped by MaximumRecords. In
    ''' pPC the first radio lists employees, with vendors or with consultants per Show Vendors; in
    ''' pEC it lists projects. The activity and expense radios list activities or expenses in either
    ''' mode. Page_Load clears the key first, so the table matches the current choice.
    ''' </summary>
    Private Sub fp_FromToAjaxTextBoxes()
        Dim strSelect As String = ""
        Dim obj As GetDataTables
        If rbEmployee.Checked = True Then
            If Session("FromToFilterAjaxTable") Is Nothing Then


                If Session("gs_DataProvider").ToUpper = "JET" Then
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                End If
                obj.MaximumRecords = Session("MaximumRecords")
                ' With the first radio checked and no pSViewBY, nothing is built and the key stays
                ' Nothing.
                If Not Request.QueryString("pSViewBY") Is Nothing Then
                    If Request.QueryString("pSViewBY") = "pPC" Then

                        If chkShowVendors.Checked = True Then
                            Session("FromToFilterAjaxTable") = obj.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                        Else
                            obj.showConsultants = True
                            Session("FromToFilterAjaxTable") = obj.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
                        End If
                    ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                        obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                        Session("FromToFilterAjaxTable") = obj.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)

                    End If
                End If
            End If
        ElseIf rbActivity.Checked = True Then
            If Session("FromToFilterAjaxTable") Is Nothing Then


                If Session("gs_DataProvider").ToUpper = "JET" Then
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                End If
                obj.MaximumRecords = Session("MaximumRecords")
                Session("FromToFilterAjaxTable") = obj.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
            End If
        ElseIf rbExpense.Checked = True Then
            If Session("FromToFilterAjaxTable") Is Nothing Then


                If Session("gs_DataProvider").ToUpper = "JET" Then
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                End If
                obj.MaximumRecords = Session("MaximumRecords")
                Session("FromToFilterAjaxTable") = obj.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Group lookup rows are labelled ID + ' |. ' + name. The name is wrapped so a NULL name yields
    ''' an empty string instead of making the whole label NULL: IIF(isnull()) for Access, ISNULL for
    ''' SQL Server. Example: ID ENG with a NULL name yields "ENG |. ".
    ''' </summary>
    Private Sub fp_GroupAjaxTextBoxes()

        Dim strSelect As String = ""
        If rbEmployee.Checked = True Then
            If Not Request.QueryString("pSViewBY") Is Nothing Then
                If Request.QueryString("pSViewBY") = "pPC" Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSelect = "SELECT EGID + ' |. ' +IIF(isnull(EGName),'',EGName)  as ID FROM EmployeeGroup "
                    ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                        strSelect = "SELECT EGID + ' |. ' + ISNULL(EGName,'') as ID FROM EmployeeGroup "
                    End If
                ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSelect = "SELECT PGID + ' |. ' +IIF(isnull(PGName),'',PGName)  as ID FROM ProjectGroup "
                    ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                        strSelect = "SELECT PGID + ' |. ' + ISNULL(PGName,'') as ID FROM ProjectGroup "
                    End If
                End If
            End If
        ElseIf rbActivity.Checked = True Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSelect = "SELECT AGID + ' |. ' +IIF(isnull(AGDesc),'',AGDesc)  as ID FROM ActivityGroup "
            ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                strSelect = "SELECT AGID + ' |. ' + ISNULL(AGDesc,'') as ID FROM ActivityGroup "
            End If
        ElseIf rbExpense.Checked = True Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSelect = "SELECT XGID + ' |. ' +IIF(isnull(XGName),'',XGName)  as ID FROM ExpenseGroup "
            ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                strSelect = "SELECT XGID + ' |. ' + ISNULL(XGName,'') as ID FROM ExpenseGroup "
            End If
        End If
        ' Groups whose IsInActive is -1 are left out. Unlike the From/To builder, the result
        ' always replaces the session table.
        strSelect = strSelect + " WHERE IsInActive <> -1"
        Session("GroupFilterAjaxTable") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSelect, 0, 10, Session("MaximumRecords"), True)
    End Sub
    ''' <summary>
    ''' From/To runs first, then Group. Each reads only the radios, the mode and session, so neither
    ''' depends on the other's result.
    ''' </summary>
    Private Sub fp_fillMoreFilterSessions()
        fp_FromToAjaxTextBoxes()
        fp_GroupAjaxTextBoxes()
    End Sub
    '****************************************************************************************************************
    'Procedure:             Sub fp_Load_Grid
    'Description:           This procedure is to fill the Page Information
    'Parameters:            ShowOnlyAssigned - Show only Assigned textboxes
    '                       ShowOnlyUnAssigned - Show only Unassigned textboxes
    'Procedures Called:     FillGrid
    'Returns:               None
    '****************************************************************************************************************
    Private Sub fp_Load_Grid(ByVal AssignTo As BQENUMS.BQWS_FillGridAS, ByVal ShowOnlyAssigned As Boolean, ByVal ShowOnlyUnAssigned As Boolean)
        Dim objProjectctrlInfo As BL_ProjectControl
        Dim ddlPCClassification As DropDownList
        Dim dr As DataRow
        Dim dt As DataTable
        Dim i As Integer
        ' With an empty box the method returns before building any query, leaving the grid
        ' untouched.
        If txtProject.Text.Length < 1 Then Exit Sub

        If Session("gs_DataProvider").ToUpper = "JET" Then
            objProjectctrlInfo = New BL_ProjectControl(BQenums.BQWS_DataBaseType.MSAccess)
        Else
            objProjectctrlInfo = New BL_ProjectControl(BQenums.BQWS_DataBaseType.SQL)
        End If
        ' All filters go to BL_ProjectControl, which builds the table. The From/To and Group texts
        ' are passed only when their checkboxes are ticked, so leftover text is ignored once a
        ' filter is unticked.
        objProjectctrlInfo.ShowOnlyAssigned = ShowOnlyAssigned
        objProjectctrlInfo.ShowOnlyUnAssigned = ShowOnlyUnAssigned
        objProjectctrlInfo.MaximumRecords = MaximumRecords 'User maximum assign no of records.
        objProjectctrlInfo.CurrentPage = GridProjectControl.CurrentPageIndex
        objProjectctrlInfo.PageSize = ddRows.SelectedValue
        objProjectctrlInfo.ShowVendors = chkShowVendors.Checked
        objProjectctrlInfo.ShowActive = chkShowActive.Checked
        ' ViewAllProject takes PCSecurity entry 4, the same flag that picks PCEmpMNGR in the
        ' project full-list request.
        objProjectctrlInfo.ViewAllProject = Session("PCSecurity")(CStr("4"))
        objProjectctrlInfo.FromToFilter = chkFromTo.Checked
        objProjectctrlInfo.GroupFilter = chkGroup.Checked
        If chkGroup.Checked = True Then
            objProjectctrlInfo.GroupFilterText = txtGroup.Text.Trim
        Else
            objProjectctrlInfo.GroupFilterText = ""
        End If
        If chkFromTo.Checked = True Then
            objProjectctrlInfo.FromFilterText = txtFrom.Text.Trim
            objProjectctrlInfo.ToFilterText = txtTo.Text.Trim
        Else
            objProjectctrlInfo.FromFilterText = ""
            objProjectctrlInfo.ToFilterText = ""
        End If

        ' ControlStatus and the ID field follow the mode. With no valid pSViewBY neither is set.
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pEC" Then
                objProjectctrlInfo.ControlStatus = "Employee"
                objProjectctrlInfo.EmployeeID = txtProject.Text.Trim()
            ElseIf Request.QueryString("pSViewBY") = "pPC" Then
                objProjectctrlInfo.ControlStatus = "Project"
                objProjectctrlInfo.ProjectID = txtProject.Text.Trim()
            End If
        End If

        ' The page size comes from the rows dropdown both here and on the business object, so grid
        ' paging and the offset used below agree.
        GridProjectControl.PageSize = ddRows.SelectedValue
        ProjCtrl_Dt = objProjectctrlInfo.FillGrid(AssignTo)
        GridProjectControl.DataSource = ProjCtrl_Dt
        GridProjectControl.DataBind()
        i = 0
        ' Each row's classification dropdown is filled with the distinct employee titles and saved
        ' classifications, plus an empty first entry so a row can have none.
        Dim iOffset As Integer = GridProjectControl.CurrentPageIndex * GridProjectControl.PageSize
        If Not ProjCtrl_Dt Is Nothing Then
            For i = 0 To GridProjectControl.Items.Count - 1
                If GridProjectControl.Items.Count = i Then Exit For
                ddlPCClassification = CType(GridProjectControl.Items(i).FindControl("ddPCClassification"), DropDownList)
                ' The lookup query runs once per item, giving each dropdown its own table. UNION
                ' drops duplicates across both sources, and the blank row is inserted at position
                ' 0 after the query returns.
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Select DISTINCT Employee.EmpTitle as EClassification from Employee where Employee.EmpTitle <>'' UNION Select DISTINCT ProjectControl.Classification as EClassification from ProjectControl  where  ProjectControl.Classification  <>'';", True)
                dr = dt.NewRow()
                dr(0) = ""
                dt.Rows.InsertAt(dr, 0)
                ddlPCClassification.DataSource = dt
                ddlPCClassification.DataTextField = "EClassification"
                ddlPCClassification.DataValueField = "EClassification"
                ddlPCClassification.DataBind()
                ' Rows(iOffset + i) is read alongside Items(i), so the table from the page offset and
                ' the grid must line up row for row. Columns 5 and 6 are addressed by position. When both are empty, the
                ' classification defaults to the title of the employee in column 0.
                If ProjCtrl_Dt.Rows(iOffset + i)(5).ToString() = "" And ProjCtrl_Dt.Rows(iOffset + i)(6).ToString() = "" Then
                    ' The employee title is filled in only when the row's text box is still empty,
                    ' so a classification already present is kept.
                    If CType(GridProjectControl.Items(i).FindControl("txtPCClassification"), TextBox).Text = "" Then
                        CType(GridProjectControl.Items(i).FindControl("txtPCClassification"), TextBox).Text = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID='" & ProjCtrl_Dt.Rows(iOffset + i)(0).ToString().Replace("'", "''") & "';", Session("cnGlobal"))
                    End If
                End If
            Next
        End If

        ' The bound table is also kept in session under ProjCtrl_Dt.
        Session("ProjCtrl_Dt") = ProjCtrl_Dt
        'Call the BindGridCheckBox() function to call the CheckBox Security 
        Dim userManage As New UserManagement
        ' The offset is the first row index of the current page. Example: page index 2 with 25
        ' rows per page gives 50.
        ' The first row's control slot is ctl02: the pager is ctl00 and the header ctl01 as this
        ' server's DataGrid numbers its items (one less than where ASP.NET's child table puts them).
        userManage.fp_BindGridCheckBox(ProjCtrl_Dt, GridProjectControl, "chkProjCtrl", "IsAssigned", GridProjectControl.CurrentPageIndex * GridProjectControl.PageSize, Me.Page, 2, -1)
        If Not objProjectctrlInfo Is Nothing Then
            objProjectctrlInfo = Nothing
        End If
        If Not userManage Is Nothing Then
            userManage = Nothing
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:     GridAttributes   
    'Description:   This procedure is to fill the grid attributes (Column headers and Column Show/Hide)
    'Parameters     None
    'Returns:       None
    '****************************************************************************************************************
    Private Sub GridAttributes()
        ' Column layout by list type. Columns 0 and 1 carry the ID and the name or description, 2
        ' is Assign, and 5 is Active. Columns 3 and 4 (Billable, Control Billable) show only for
        ' activities and expenses, and 6 and 7 show only when employees are listed. rbEmployee's
        ' caption tells whether the first radio lists employees or projects.
        If rbEmployee.Checked = True Then
            If rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then
                GridProjectControl.Columns(0).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                GridProjectControl.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0") & " Name"
                GridProjectControl.Columns(2).HeaderText = "Assign"
                GridProjectControl.Columns(3).Visible = False
                GridProjectControl.Columns(3).HeaderText = "Vendor"
                GridProjectControl.Columns(4).Visible = False
                GridProjectControl.Columns(5).HeaderText = "Active"
                GridProjectControl.Columns(6).Visible = True
                GridProjectControl.Columns(7).Visible = True
            ElseIf rbEmployee.Text = Session("gs_Project_CusLabels_0") Then
                GridProjectControl.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                GridProjectControl.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " Name"
                GridProjectControl.Columns(2).HeaderText = "Assign"
                GridProjectControl.Columns(3).Visible = False
                GridProjectControl.Columns(4).Visible = False
                GridProjectControl.Columns(5).HeaderText = "Active"
                GridProjectControl.Columns(6).Visible = False
                GridProjectControl.Columns(7).Visible = False
            End If

        ElseIf rbActivity.Checked = True Then
            GridProjectControl.Columns(0).HeaderText = Session("Activity_CustomLabel") & " ID"
            GridProjectControl.Columns(1).HeaderText = Session("Activity_CustomLabel") & " Description"
            GridProjectControl.Columns(2).HeaderText = "Assign"
            GridProjectControl.Columns(3).Visible = True
            GridProjectControl.Columns(3).HeaderText = "Billable"
            GridProjectControl.Columns(4).Visible = True
            GridProjectControl.Columns(4).HeaderText = "Control Billable"
            GridProjectControl.Columns(5).HeaderText = "Active"
            GridProjectControl.Columns(6).Visible = False
            GridProjectControl.Columns(7).Visible = False
        ElseIf rbExpense.Checked = True Then
            GridProjectControl.Columns(0).HeaderText = Session("EC_CustomLabel") & " ID"
            GridProjectControl.Columns(1).HeaderText = Session("EC_CustomLabel") & " Description"
            GridProjectControl.Columns(2).HeaderText = "Assign"
            GridProjectControl.Columns(3).Visible = True
            GridProjectControl.Columns(3).HeaderText = "Billable"
            GridProjectControl.Columns(4).Visible = True
            GridProjectControl.Columns(4).HeaderText = "Control Billable"
            GridProjectControl.Columns(5).HeaderText = "Active"
            GridProjectControl.Columns(6).Visible = False
            GridProjectControl.Columns(7).Visible = False
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:             Sub fp_CallGrid_Load
    'Description:           This procedure is to fill the Page Info
    'Procedures Called:     fp_Load_Grid
    'Returns:               None
    '****************************************************************************************************************
    Private Sub fp_CallGrid_Load()
        ' rbEmployee's caption, set in Page_Load from the mode, tells what the first radio lists.
        ' The employee label lists employees (pPC) and the project label lists projects (pEC).
        ' With no radio checked nothing loads.
        If rbEmployee.Checked = True And rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then
            Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbEmployee.Checked = True And rbEmployee.Text = Session("gs_Project_CusLabels_0") Then
            Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbActivity.Checked = True Then
            Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbExpense.Checked = True Then
            Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:     fp_AddControlAttributes    
    'Description:   This procedure is to add attributes at run time
    'Parameters     None
    'Returns:       None
    'REVISION HISTORY
    '   Date      By                      Reason
    ' 5-25-2005                    Along with project there can be Employee Control(Task#20050106100)
    '****************************************************************************************************************
    Private Sub fp_AddControlAttributes()
        ' Clone link, in the browser: an empty ID box raises an alert naming the mode's label.
        ' Otherwise the copy dialog opens and return false stops the postback. Any script error is
        ' swallowed by the try/catch.
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')")   ' To Provide help for Project Control

                lnkClone.Attributes.Add("onclick", "JavaScript:try{ if (document.getElementById('txtProject').value.trim()==''){ BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select' +  ' " & Session("gs_Project_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=245,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false; }}catch(e){} ")

            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")   ' To Provide help for Employee Control
                lnkClone.Attributes.Add("onclick", "JavaScript:try{ if (document.getElementById('txtProject').value.trim()==''){ BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select' +  ' " & Session("gs_Employee_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=245,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false; }}catch(e){} ")
            End If
        End If

    End Sub
    '****************************************************************************************************************
    'Procedure:     fp_ProjectControlSecurity   
    'Description:   This procedure is to set check the Project security
    'Parameters     None
    'Returns:       None
    'REVISION HISTORY
    '   Date      By                      Reason
    '10/19/2004                      Security Rework.
    '****************************************************************************************************************
    Private Sub fp_ProjectControlSecurity(ByVal UID As String)
        Dim s_Security As String
        Dim tmpSecurity(4) As Byte
        Dim i As Short
        Dim k As Short
        ' Every entry starts at 1, meaning allowed, so any position the stored string does not
        ' supply, or supplies as a non-digit, stays allowed.
        For i = 0 To tmpSecurity.Length - 1
            tmpSecurity(i) = CType("1", Byte)
        Next
        ' SUPERVISOR, in any letter case, gets every entry at 1 and leaves before the stored
        ' settings and the security-on checks below.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            tmpSecurity(0) = CType(1, Byte) '1=Allow to View Menu
            tmpSecurity(1) = CType(1, Byte) '2=Allow to Access Tab 1
            tmpSecurity(2) = CType(1, Byte)  '3=Allow Assign All Project Control
            tmpSecurity(3) = CType(1, Byte) '4=Allow to Replicate
            tmpSecurity(4) = CType(1, Byte)  '5=View All Project
            Session("PCSecurity") = tmpSecurity
            Exit Sub
        End If
        ' The stored settings arrive as a pipe-separated string, and empty positions are filled
        ' with 1 first. Replace runs three times because one pass over "|||" changes only the
        ' first pair, giving "|1||", and the next pass fills the rest. Example: "|0||1|" becomes
        ' "|0|1|1|".
        s_Security = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
        s_Security = s_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        Try
            ' A leading pipe means the string is taken to close with one too, so Mid drops the
            ' first and last characters. The loop then reads one character at each even position.
            ' Example: "|0|1|1|0|1|" gives "0|1|1|0|1" and entries 0,1,1,0,1.
            If Left(s_Security, 1) = "|" Then s_Security = Mid(s_Security, 2, s_Security.Length - 2)
            For i = 0 To Len(Trim(s_Security)) - 1 Step 2
                ' Writing 1 first means a character that fails to convert leaves the entry
                ' allowed. A position past entry 4 throws on both writes and is ignored, so extra
                ' settings are dropped.
                Try
                    tmpSecurity(k) = CType("1", Byte)
                Catch
                End Try
                Try
                    tmpSecurity(k) = CType(s_Security.Substring(i, 1), Byte)
                Catch
                End Try
                k = k + 1
            Next i
            ' Stored as a Byte array. fp_Bind_Security and fp_BindControlAttribute read it with
            ' string indexes such as ("2"), which late binding converts to the array position.
            Session("PCSecurity") = tmpSecurity
            ' Without view-all-project permission, the shared obj is replaced by a builder
            ' carrying the user and Allow_View_all_proj = "False".
            If tmpSecurity(4) = 0 Then
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    obj = New GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                End If
                obj.Allow_View_all_proj = "False"
                obj.CurrentUserLoggedIn = Session("gs_UserID")
            End If
        Catch ex As Exception
        End Try
        ' These checks apply only when security is turned on. Entry 0 at 0 ends the request with
        ' the permission message, and entry 3 at 0 disables the clone link and removes its script.
        If Session("gb_SecurityOn") = True Then
            'Get the security setting from the session object
            If tmpSecurity(0) = 0 Then
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If
            If tmpSecurity(3) = 0 Then
                lnkClone.Enabled = False
                lnkClone.Attributes.Remove("onclick")
            End If
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:     ApplyToolTips  
    'Description:   This procedure is to set the tool tips of the controls
    'Parameters     None
    'Returns:       None
    '****************************************************************************************************************
    Private Sub ApplyToolTips()
        ' The first radio's tooltip names the employee label in pPC and the project label
        ' otherwise, matching what that radio lists.
        chkOnlyAssigned.ToolTip = "Show only items assigned."
        If Not Request.QueryString("pSViewBY") Is Nothing AndAlso Request.QueryString("pSViewBY") = "pPC" Then
            rbEmployee.ToolTip = "Show " & Session("gs_Employee_CusLabels_0") & "."
        Else
            rbEmployee.ToolTip = "Show " & Session("gs_Project_CusLabels_0") & "."
        End If
        rbActivity.ToolTip = "Show " & Session("Activity_CustomLabel") & "."
        rbExpense.ToolTip = "Show " & Session("EC_CustomLabel") & "."

        lnkClone.ToolTip = "Click to copy current settings"
        lnkFromBudget.ToolTip = "Link a " & Session("Budget_CustomLabel") & " to a selected " & Session("gs_Project_CusLabels_0") & "."
        lnkPrint.ToolTip = "Print The Report"
        lnkSave.ToolTip = "Save Record"
    End Sub
    '****************************************************************************************************************
    'Procedure:             Sub txtProject_TextChanged
    'Description:           This procedure is to raise the event TextChanged ot the textbox txtProject.
    '                       Initialization of the Form.
    'Parameters:            Sender - By Val - System.Object
    '                       e - By Val - System.EventArgs
    'Procedures Called:     fp_CallGrid_Load
    '                       fp_ProjectControlSecurity
    '                       fp_Bind_Security
    'Returns:               None
    '****************************************************************************************************************
    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged
        ' Choosing a new ID starts at page 0 and reloads the grid. chkShowActive and the filter
        ' handlers also call this method with Nothing arguments, which works because it reads
        ' neither argument.
        GridProjectControl.CurrentPageIndex = 0
        If txtProject.Text.Length > 0 Then
            fp_CallGrid_Load()
        End If
        Session("ProjIdSelecte") = txtProject.Text.Trim

        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pEC" Then
                Session("Viewby") = Session("gs_Employee_CusLabels_0").ToString
            ElseIf Request.QueryString("pSViewBY") = "pPC" Then
                Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
            End If

        End If
        Session("ProjIdSelecte") = txtProject.Text.Trim
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
        '   NOTE: Re-bind Project control security because of postback events.
        fp_ProjectControlSecurity(Session("gs_UserID"))
        fp_Bind_Security()
        rbEmployee.Focus()
    End Sub
    '****************************************************************************************************************
    'Procedure:             lnkRefresh_Click
    'Description:           This procedure is to sub procedure lnkRefresh_Click
    'Parameters:            None
    'Procedures Called:     fp_Refresh
    'Returns:               None
    'REVISION HISTORY
    '   Date        By                      Reason
    ' 5-25-2005                    Along with project there can be Employee Control(Task#20050106100)
    '****************************************************************************************************************
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        Call fp_Refresh()
    End Sub
    '****************************************************************************************************************
    'Procedure:     fp_Refresh   
    'Description:   This function will be the body of the function fp_Refresh
    'Parameters None
    'Returns:       None
    '****************************************************************************************************************
    Private Sub fp_Refresh()
        ' Refresh returns to page 0 and reloads only when the ID box is not empty.
        GridProjectControl.CurrentPageIndex = 0
        If txtProject.Text.Length > 0 Then
            Call fp_CallGrid_Load()
        End If
    End Sub
    '****************************************************************************************************************
    'Procedure:             Sub fp_Save
    'Description:           This procedure is to save the current information
    'Procedures Called:     SaveProjectControl
    '                       SaveEmployeeControl
    ' 5-25-2005                    Along with project there can be Employee Control(Task#20050106100)
    '****************************************************************************************************************
    Private Sub fp_Save()
        ' The ID set follows pSViewBY, and ProjectID is tested first. So pPC saves project
        ' control, while pEC, where only EmployeeID is set, saves employee control. The checked
        ' radio picks the control type, and the whole grid is handed to BL_ProjectControl to read.
        Dim objProjectctrlInfo As BL_ProjectControl
        If Session("gs_DataProvider").ToUpper = "JET" Then
            objProjectctrlInfo = New BL_ProjectControl(BQenums.BQWS_DataBaseType.MSAccess)
        Else
            objProjectctrlInfo = New BL_ProjectControl(BQenums.BQWS_DataBaseType.SQL)
        End If
        If Not Request.QueryString("pSViewBY") Is Nothing Then
            If Request.QueryString("pSViewBY") = "pPC" Then
                If txtProject.Text.Length > 0 Then
                    objProjectctrlInfo.ProjectID = txtProject.Text.Trim
                End If
            ElseIf Request.QueryString("pSViewBY") = "pEC" Then
                If txtProject.Text.Length > 0 Then
                    objProjectctrlInfo.EmployeeID = txtProject.Text.Trim
                End If
            End If
        End If
        objProjectctrlInfo.PageSize = GridProjectControl.PageSize
        objProjectctrlInfo.MaximumRecords = 1000
        objProjectctrlInfo.GetAllRows = True
        ' The confirmation message and the event log entry after these branches are written even
        ' when neither ID is set.
        If objProjectctrlInfo.ProjectID <> "" Then
            If rbEmployee.Checked = True Then
                objProjectctrlInfo.SaveProjectControl(GridProjectControl, BQenums.BQWS_ProjectControlType.Employee)
            ElseIf rbActivity.Checked = True Then
                objProjectctrlInfo.SaveProjectControl(GridProjectControl, BQenums.BQWS_ProjectControlType.Activity)
            ElseIf rbExpense.Checked Then
                objProjectctrlInfo.SaveProjectControl(GridProjectControl, BQenums.BQWS_ProjectControlType.Expense)
            End If
            If Not objProjectctrlInfo Is Nothing Then
                objProjectctrlInfo = Nothing
            End If
        ElseIf objProjectctrlInfo.EmployeeID <> "" Then
            If rbEmployee.Checked = True Then
                objProjectctrlInfo.SaveEmployeeControl(GridProjectControl, BQenums.BQWS_EmployeeControlType.Project)
            ElseIf rbActivity.Checked = True Then
                objProjectctrlInfo.SaveEmployeeControl(GridProjectControl, BQenums.BQWS_EmployeeControlType.Activity)
            ElseIf rbExpense.Checked Then
                objProjectctrlInfo.SaveEmployeeControl(GridProjectControl, BQenums.BQWS_EmployeeControlType.Expense)
            End If
            If Not objProjectctrlInfo Is Nothing Then
                objProjectctrlInfo = Nothing
            End If
        End If

        'Display confirmation message after creating record.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectControl), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
        'Write an event log file when modifing the record
        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)
    End Sub
    ''' <summary>
    ''' Mirror of chkOnlyAssigned_CheckedChanged: clears the other filter, returns to page 0 and
    ''' reloads.
    ''' </summary>
    Protected Sub chkUnAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUnAssigned.CheckedChanged
        chkOnlyAssigned.Checked = False
        GridProjectControl.CurrentPageIndex = 0
        Call fp_CallGrid_Load()
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
    End Sub

    ''' <summary>
    ''' Returns True as soon as one pair of settings passes for the given ID, and False if none
    ''' does.
    ''' </summary>
    Public Function fp_IsEmployeeControlOn(ByVal s_UserID As String, Optional ByVal bTEELOnly As Boolean = False) As Boolean
        obj1 = New DL_ProjectControl
        '------------------------------ Security handling of Employee Control for page Expense ------------------
        '------Checks if Can NOT Apply Markup on ALL Employee AND if Can NOT Apply Markup CONTROL for an Employee / Vendor  ----
        Dim s As String()
        Dim ss As String
        ' The list string is read as pairs. The full list holds 25 pairs, and with bTEELOnly only
        ' 2 pairs are checked.
        If bTEELOnly = False Then
            ss = "1,11,2,5,4,12,5,8,6,15,8,22,10,22,11,6,12,6,13,11,14,10,16,14,21,11,23,8,24,1,25,1,33,8,34,4,39,1,41,5,44,6,46,5,19,4,18,4,17,12"
        Else
            ss = "8,22,10,22"
        End If
        s = ss.Split(",")
        Dim k As Short
        For k = 0 To s.Length - 1 Step 2
            ' Entries k and k+1 become the two Short arguments of fp_GetSpecificSecurity, together
            ' with 1 and the ID passed in.
            If (obj1.fp_GetSpecificSecurity(CType(Session("cnGlobal"), OleDbConnection), CType(s(k), Short), CType(s(k + 1), Short), 1, s_UserID) = True) Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Sub chkShowActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowActive.CheckedChanged
        ' Reuses the ID-change path, so the Active filter reloads the grid at page 0 with security
        ' rebound.
        txtProject_TextChanged(Nothing, Nothing)
        pAssign.Style.Item("visibility") = "visible"
        pAssign.Style.Item("display") = "block"
    End Sub

    Protected Sub lnkcancel_Click(sender As Object, e As EventArgs) Handles lnkcancel.Click
        Call fp_RebindGrid()
    End Sub

    ''' <summary>
    ''' Cancel rebinds the current page from the database, replacing unsaved ticks in the grid.
    ''' Nothing reloads when the box is empty or pSViewBY is missing.
    ''' </summary>
    Private Sub fp_RebindGrid()
        If txtProject.Text <> "" Then
            If Not Request.QueryString("pSViewBY") Is Nothing Then
                If Request.QueryString("pSViewBY") = "pEC" Then
                    If rbEmployee.Checked = True Then
                        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                    ElseIf rbActivity.Checked = True Then
                        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                    Else
                        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                    End If
                ElseIf Request.QueryString("pSViewBY") = "pPC" Then
                    If rbEmployee.Checked = True Then
                        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                    ElseIf rbActivity.Checked = True Then
                        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                    Else
                        Call fp_Load_Grid(BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Locks grid rows from the PCSecurity entries, then enables or disables the re-assign button.
    ''' The loop stops at the smaller of the table's row count and the grid's item count, since the
    ''' table can hold more rows than one page shows.
    ''' </summary>
    Sub fp_Bind_Security()
        Dim chkPC As CheckBox
        Dim iRows As Integer = 0
        Dim drTVAPPR As DataGridItem = Nothing
        Dim sAppType As String = ""
        If Not ProjCtrl_Dt Is Nothing Then

            For iRows = 0 To ProjCtrl_Dt.Rows.Count - 1
                If GridProjectControl.Items.Count = iRows Then Exit For

                chkPC = CType(GridProjectControl.Items(iRows).FindControl("chkProjCtrl"), CheckBox)
                If Not chkPC Is Nothing Then
                    ' With entry 2 at 0, ticked Assign and Control Billable boxes are disabled so
                    ' they cannot be cleared.
                    If Session("PCSecurity")("2") = 0 Then
                        If CType(GridProjectControl.Items(iRows).FindControl("chkProjCtrl"), CheckBox).Checked = True Then
                            CType(GridProjectControl.Items(iRows).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If
                        If CType(GridProjectControl.Items(iRows).FindControl("chkCtrlBillable"), CheckBox).Checked = True Then
                            CType(GridProjectControl.Items(iRows).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        End If
                    End If

                    ' With entry 3 at 0, unticked boxes are disabled so they cannot be ticked.
                    ' With entries 2 and 3 both at 0, every box is locked.
                    If Session("PCSecurity")("3") = 0 Then
                        If CType(GridProjectControl.Items(iRows).FindControl("chkProjCtrl"), CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(iRows).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If
                        If CType(GridProjectControl.Items(iRows).FindControl("chkCtrlBillable"), CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(iRows).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        End If
                    End If

                    ' With entry 1 at 0, Control Billable and both classification controls are
                    ' disabled on every row, whatever their state.
                    If Session("PCSecurity")("1") = 0 Then
                        CType(GridProjectControl.Items(iRows).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        CType(GridProjectControl.Items(iRows).FindControl("txtPCClassification"), TextBox).Enabled = False
                        CType(GridProjectControl.Items(iRows).FindControl("ddPCClassification"), DropDownList).Enabled = False
                    End If
                End If
            Next
        End If
        'Disable the Employee Re-Assign button when the Utilities security does not allow it
        If Session("MainSecurity_UTILITIES") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.UtilitiesMenu, 8) = False Then
            ' The button needs both the Utilities menu flag and setting 8 of the Utilities module.
            ' Either one False disables it.
            EmployeeReAssign.Enabled = False
        Else
            EmployeeReAssign.Enabled = True
        End If
    End Sub

    Protected Sub EmployeeReAssign_Click(sender As Object, e As EventArgs) Handles EmployeeReAssign.Click
        ' Opens the re-assign page with pectrl=True. Page_Load recognises the return from it
        ' through the referrer and switches the parent tab.
        Response.Redirect("..\Project\Re-AssignEmployee.aspx?pectrl=True")
    End Sub

    ''' <summary>
    ''' Clears a stale selection. The box text is matched as a prefix of the lookup's ID column,
    ''' whose rows read ID + ' |. ' + name. Example: "P10" matches "P100 |. Alpha"; "Z9" with no
    ''' matching row clears both boxes and the four session keys for the last project and employee.
    ''' An empty box or empty table changes nothing, and errors from Select are swallowed.
    ''' </summary>
    Private Sub fp_ResetInactiveSessionIDs()
        If Not Session("ProjCtrl2Proj") Is Nothing Then
            If txtProject.Text.Trim <> "" Then

                Dim dt As DataTable
                dt = Session("ProjCtrl2Proj")
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Try
                            ' LIKE with a trailing % matches any ID label that begins with the box
                            ' text.
                            Dim drow() As DataRow = dt.Select("ID Like '" & txtProject.Text.Trim & "%'")
                            If drow IsNot Nothing Then
                                If drow.Length = 0 Then
                                    txtProject.Text = ""
                                    txtProjectName.Text = ""
                                    Session("ProjectID") = ""
                                    Session("ProjectName") = ""
                                    Session("txtEmpID") = ""
                                    Session("txtEmpFName") = ""

                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ticking or unticking the From/To filter reloads at once and keeps the filter panel open.
    ''' </summary>
    Protected Sub chkFromTo_CheckedChanged(sender As Object, e As EventArgs) Handles chkFromTo.CheckedChanged
        Call fp_AdjustMoreFilterPanel()
    End Sub

    Protected Sub chkGroup_CheckedChanged(sender As Object, e As EventArgs) Handles chkGroup.CheckedChanged
        Call fp_AdjustMoreFilterPanel()
    End Sub

    ''' <summary>
    ''' Only the texts are cleared. The filter checkboxes keep their state, so fp_Load_Grid then
    ''' filters on empty text.
    ''' </summary>
    Private Sub fp_clearFilterControls()
        txtFrom.Text = ""
        txtGroup.Text = ""
        txtTo.Text = ""
    End Sub

    ''' <summary>
    ''' The From/To filter reloads only when both ends are filled, so typing the From value alone
    ''' does not requery. A changed To value reloads as soon as the filter is ticked.
    ''' </summary>
    Private Sub txtFrom_TextChanged(sender As Object, e As EventArgs) Handles txtFrom.TextChanged
        If chkFromTo.Checked And txtFrom.Text <> String.Empty And txtTo.Text <> String.Empty Then
            Call fp_AdjustMoreFilterPanel()
        End If
    End Sub

    Private Sub txtGroup_TextChanged(sender As Object, e As EventArgs) Handles txtGroup.TextChanged
        If chkGroup.Checked Then
            Call fp_AdjustMoreFilterPanel()
        End If
    End Sub

    ''' <summary>
    ''' A changed To value reloads whenever the From/To filter is ticked, even when From is still
    ''' empty.
    ''' </summary>
    Private Sub txtTo_TextChanged(sender As Object, e As EventArgs) Handles txtTo.TextChanged
        If chkFromTo.Checked Then
            Call fp_AdjustMoreFilterPanel()
        End If
    End Sub

    ''' <summary>
    ''' Reloads through the ID-change path, with page 0 and security rebound, and keeps the filter
    ''' panel displayed after the postback.
    ''' </summary>
    Private Sub fp_AdjustMoreFilterPanel()
        txtProject_TextChanged(Nothing, Nothing)
        divECPCfilters.Style("display") = "block"
    End Sub
End Class
End Namespace
