' Drives a page that edits assignment lists in one of two modes chosen by ddViewBy. In project
' mode it lists the employees (optionally with vendors), activities and expense items assigned to
' the selected project. In employee mode it lists the projects, activities and expense items
' assigned to the selected employee. Page_Load checks the session, fixes the mode from the
' pSViewBY query value or session keys, and prepares the picker popup and lookup data; handlers
' then call CallGrid_Load or Grid_load, which fetch rows through BL_ProjectControl and bind
' GridProjectControl. The mode is recognised everywhere by comparing ddViewBy.Text and
' rbEmployee.Text with the custom labels in session, so those labels must differ. Page_PreRender
' reapplies the permission array in Session("PCSecurity") to the rows bound in the request, and
' lnkSave hands the grid to BL_ProjectControl to persist.
Imports WebSuite.mdlGDataAccess
Imports WebSuite.mdlGProc
Imports WebSuite.mdlWebUI
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI
Imports WebSuite.BQWebSuite_ProjectControl
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS
Imports System.Threading

Partial Class ProjectCenter_frmProjCenterProjectControl
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Row cap read from Session("MaximumRecords") on every Page_Load and passed on by Grid_load;
    ''' fp_Save uses its own fixed cap of 1000 instead.
    ''' </summary>
    Dim MaximumRecords As Integer

    ''' <summary>
    ''' Rows bound by the latest Grid_load call in this request. As an instance field it starts as
    ''' Nothing on every request, so fp_Bind_Security only locks rows when Grid_load has run earlier
    ''' in the same request.
    ''' </summary>
    Dim ProjCtrl_Dt As DataTable
    Dim dt_Table As DataTable

    Dim _obj_DL_ProjCtrl As DL_ProjectControl
    '*******************************NEW OBJECT DECLARATIONS************************************
    Private obj As AJAXEngine.GetDataTables
    ''' <summary>
    ''' Replaced by a new instance on each fp_IsEmployeeControlOn call, which uses it for its
    ''' permission checks.
    ''' </summary>
    Dim obj1 As DL_ProjectControl
    '*******************************NEW OBJECT DECLARATIONS************************************
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared first, so the block guarded by the Nothing test further down runs on every
        ' request, postbacks included, and obj exists before any handler touches it.
        Session("ProjCtrl2Proj") = Nothing
        Me.lnkHelp.Attributes.Remove("onclick")
        ' A request whose Session("ID") differs from the current SessionID ends here with the
        ' expiry message, before any other work is done.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Without the project-control permission the response ends with the permission message;
        ' Response.End stops all later page events, so no handler runs.
        If Session("MainSecurity_PROJECTCONTROL") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' pSViewBY picks the mode: pPC selects the project label, pEC the employee label. VB
        ' compares Nothing and "" as equal for strings, so a missing or empty value leaves
        ' ViewBYAssign and the dropdown unchanged.
        If Not Request.Params("pSViewBY") = Nothing And Request.Params("pSViewBY") = "pPC" Then

            Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
            ddViewBy.Text = CType(Session("gs_Project_CusLabels_0"), String)

        ElseIf Not Request.Params("pSViewBY") = Nothing And Request.Params("pSViewBY") = "pEC" Then

            Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
            ddViewBy.Text = CType(Session("gs_Employee_CusLabels_0"), String)

        End If

        ' On return from Re-AssignEmployee.aspx, reached through EmployeeReAssign_Click, the
        ' parent frame is asked to reselect the tab that matches the mode held in ViewBYAssign.
        If Me.Page.Request.UrlReferrer IsNot Nothing AndAlso Me.Page.Request.UrlReferrer.ToString().Contains("Re-AssignEmployee.aspx") Then

            If (Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")) Then
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Change tab", "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Project Control', 'tab_projectcontrol');</script>")
            Else
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Change tab", "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Employee Control', 'tab_employeecontrol'); </script>")
            End If

        End If

        ' Must be read before any Grid_load call in this request, because Grid_load copies the
        ' field into BL_ProjectControl.
        MaximumRecords = Session("MaximumRecords")
        If Session("ProjCtrl2Proj") Is Nothing Then


            '*******************************NEW OBJECT CREATIONS************************************
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
            Else
                obj = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
            End If

            obj.FiltersONOFF = True

            obj.CurrentUserLoggedIn = Session("gs_UserID")
            obj.GetAllEmployeeData = True
            '*******************************NEW OBJECT CREATIONS************************************

            Me.imgList.Attributes.Remove("onclick")


            ' Builds Session("PCSecurity") before its entry 4 is read below to choose the picker
            ' URL. The same call also restricts obj when that entry is 0.
            ProjectControlSecurity(CType(Session("gs_UserID"), String))
            fp_Bind_Security()

            ' An empty dropdown selection falls back to project mode and caches the active project
            ' list in ProjCtrl2Proj.
            If ddViewBy.Text = "" Then

                Session("Viewby") = Session("gs_Project_CusLabels_0")
                rbEmployee.Text = Session("gs_Employee_CusLabels_0")

                ' The expression passed to GetDataTable joins ID and name with ' |. ', so an ID
                ' P100 with name Bridge becomes "P100 |. Bridge".
                obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

                '*******************************OBJECT OBJ USAGE************************************

                Session("ProjCtrl2Proj") = obj.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)

                '*******************************OBJECT OBJ USAGE************************************


                If Session("PCSecurity")(4) = 0 Then
                    ' With PCSecurity(4) equal to 0 the picker opens with PCEmpMNGR=True, and with
                    ' 1 it opens with PCEmpMNGR=False; the rest of the URL is the same. The script
                    ' sets Hidden1 to 1 and returns false, so the image click itself does not post
                    ' back.
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                ElseIf Session("PCSecurity")(4) = 1 Then
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=False&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                End If

                ' Once the popup has written into txtProject and focus returns, Hidden1 is 1, so
                ' this posts back with txtProject as the event target. The server then sees the
                ' picked ID and raises txtProject_TextChanged when it differs from the earlier
                ' value.
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')")


            End If

            ' Project mode: the rbEmployee radio lists employees, the budget link is shown, the
            ' skip-control link is hidden and the vendor checkbox is enabled.
            If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
                Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0")

                obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

                '*******************************OBJECT OBJ USAGE************************************

                Session("ProjCtrl2Proj") = obj.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)

                '*******************************OBJECT OBJ USAGE************************************


                If Session("PCSecurity")(4) = 0 Then
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                ElseIf Session("PCSecurity")(4) = 1 Then
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=False&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                End If


                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")

                Me.lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"

                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')")

                Me.lnkFromBudget.Visible = True
                Me.lnkSkipECFor.Visible = False
                Me.chkShowVendors.Enabled = True

            ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                ' Employee mode swaps rbEmployee's text to the project label; CallGrid_Load and
                ' GridAttributes read that text to load and label a project list instead of an
                ' employee list.
                Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")

                ' Active employees replace projects in ProjCtrl2Proj, with ID and first name
                ' joined in the same way.
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"

                '*******************************OBJECT OBJ USAGE************************************

                Session("ProjCtrl2Proj") = obj.GetDataTable(BQWS_TableName.Employees, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)

                '*******************************OBJECT OBJ USAGE************************************

                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                ' The ID and name captions follow the employee label, so the same text boxes now
                ' hold an employee.
                Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"

                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                ' The budget link only works with a project, so it is hidden here and the
                ' skip-control link is shown instead.
                Me.lnkFromBudget.Visible = False
                Me.lnkSkipECFor.Visible = True

                Session("Viewby") = Session("gs_Employee_CusLabels_0")
            End If


        End If


        ' First request only. The two dropdown entries are added in a fixed order, project label
        ' first, and those label strings also serve as the values compared throughout the page.
        If Not Me.Page.IsPostBack Then


            gp_FillNumofGridRowsDropdown(Me.ddRows)
            Session("Refresh") = Nothing

            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))


            If Not Request.Params("pSViewBY") = Nothing And Request.Params("pSViewBY") = "pPC" Then

                Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")

                Session("Viewby") = Session("gs_Project_CusLabels_0")

                Session("ControlType") = "ProjectControl"

            ElseIf Not Request.Params("pSViewBY") = Nothing And Request.Params("pSViewBY") = "pEC" Then

                Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")

                Session("Viewby") = Session("gs_Employee_CusLabels_0")

                Session("ControlType") = "EmployeeControl"

            End If


            ' ID and name start from ProjectID_projcenter and ProjectName_projcenter in session,
            ' and the first load lists employees for that project.
            Me.txtProject.Text = Session("ProjectID_projcenter")
            Me.txtProjectName.Text = Session("ProjectName_projcenter")
            Session("ChkGroup") = "Project"


            Grid_load(BQWS_FillGridAS.Employee, False, False)

            ' Help and clone client scripts are attached only on the first request.
            AddControlAttributes()

        Else
            Me.txtProject.Text = Session("ProjectID_projcenter")
            Me.txtProjectName.Text = Session("ProjectName_projcenter")
            If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
                ' The name is read again from the database for the current ID. Doubling single
                ' quotes keeps the value inside the SQL literal, so O'Brien is sent as O''Brien.
                Me.txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProject.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                Me.txtProjectName.Text = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName as EmpName FROM Employee WHERE EmployeeID='" & txtProject.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            End If


        End If

        ' Captions take the custom labels from session on every request, so renamed entities show
        ' their own names.
        EmployeeReAssign.Text = "Re-Assign " & Session("gs_Employee_CusLabels_0")
        Me.chkShowVendors.Text = "Show " & Session("VNDRCustonLabel")
        Me.rbActivity.Text = Session("Activity_CustomLabel")
        Me.rbExpense.Text = Session("EC_CustomLabel")

        ' GetItemsPC runs on every key release in the ID box; the browser's own autocomplete is
        ' turned off for it.
        txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event)")
        txtProject.Attributes.Add("autocomplete", "off")


        lnkFromBudget.Text = CType(Session("Budget_CustomLabel"), String)
        lblProjectGroup.Text = "Group"

        ' A non-empty ViewbyReturn forces the page into that mode once. Employee mode refills the
        ' ID and name from txtEmpID and txtEmpFName and loads that employee's projects; the key is
        ' reset to "" afterwards, so later requests are not affected.
        If (Session("ViewbyReturn") IsNot Nothing) And (Session("ViewbyReturn") <> "") Then


            If Session("ViewbyReturn") = Session("gs_Project_CusLabels_0") Then
                Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")

            ElseIf Session("ViewbyReturn") = Session("gs_Employee_CusLabels_0") Then
                Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")
                lnkFromBudget.Visible = False
                Me.lnkSkipECFor.Visible = True

                Me.ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString()
                If Session("txtEmpID") Is Nothing Then
                    txtProject.Text = ""
                Else
                    txtProject.Text = CType(Session("txtEmpID"), String)
                    txtProjectName.Text = CType(Session("txtEmpFName"), String)
                End If


                Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"

                '*******************************OBJECT OBJ USAGE************************************

                Session("ProjCtrl2Proj") = obj.GetDataTable(BQWS_TableName.Employees, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)
                '*******************************OBJECT OBJ USAGE************************************
                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"

                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")

                ' ChkGroup records which kind of record the ID box holds.
                Session("ChkGroup") = "Employee"
                Grid_load(BQWS_FillGridAS.Project, False, False)


            End If
            Session("ViewbyReturn") = ""

        End If
        ' Any exception in this block is swallowed and the page keeps the mode set above; for
        ' example, gs_Employee_CusLabels_0 missing from session makes ToString throw.
        Try
            ' On the first request, a mode fixed through ViewBYAssign locks the dropdown. Employee
            ' mode also rebuilds the employee picker and loads the employee's project list here.
            If (Session("ViewBYAssign") = (Session("gs_Employee_CusLabels_0").ToString()) And Not Me.Page.IsPostBack) Then
                lnkFromBudget.Visible = False
                Me.lnkSkipECFor.Visible = True

                Me.ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString()
                ddViewBy.Enabled = False
                If Session("txtEmpID") Is Nothing Then
                    txtProject.Text = ""
                Else
                    txtProject.Text = CType(Session("txtEmpID"), String)
                    txtProjectName.Text = CType(Session("txtEmpFName"), String)
                End If


                Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"

                '*******************************OBJECT OBJ USAGE************************************

                Session("ProjCtrl2Proj") = obj.GetDataTable(BQWS_TableName.Employees, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)
                '*******************************OBJECT OBJ USAGE************************************
                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"

                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                Session("ChkGroup") = "Employee"
                Grid_load(BQWS_FillGridAS.Project, False, False)

            ElseIf Session("ViewBYAssign") = Session("gs_Project_CusLabels_0") And Not Me.Page.IsPostBack Then
                lnkFromBudget.Visible = True
                Me.lnkSkipECFor.Visible = False
                ddViewBy.Enabled = False

                Me.txtProject.Text = CType(Session("ProjectID"), String)
                Me.txtProjectName.Text = CType(Session("ProjectName"), String)
                Session("ProjIdSelecte") = Session("ProjectID")
                Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0")

            End If
        Catch ex As Exception

        End Try


        ' The vendor checkbox is mirrored into PCShowVendor on every request.
        If chkShowVendors.Checked = True Then
            Session("PCShowVendor") = True
        ElseIf chkShowVendors.Checked = False Then
            Session("PCShowVendor") = False
        End If
    End Sub

    ''' <summary>
    ''' The posted dropdown value is loaded before Page_Load, so Page_Load has already set
    ''' rbEmployee's text for the newly chosen mode. This handler relabels the ID captions, records
    ''' ControlType and ChkGroup, and reloads the list that fits the mode.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged

        GridAttributes()

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Me.lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
            Me.lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
            Session("ControlType") = "ProjectControl"

            Session("ChkGroup") = "Project"
            Grid_load(BQWS_FillGridAS.Employee, False, False)
            chkShowVendors.Enabled = True

        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
            Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
            Session("ControlType") = "EmployeeControl"

            Session("ChkGroup") = "Employee"
            Grid_load(BQWS_FillGridAS.Project, False, False)

        End If
        ' The old ID belongs to the other kind of record, so ID and name are blanked after the
        ' reload.
        Me.txtProject.Text = " "
        Me.txtProjectName.Text = ""

    End Sub

    ''' <summary>
    ''' The only-assigned and unassigned filters exclude each other, so checking either one clears
    ''' the other before the reload.
    ''' </summary>
    Private Sub chkOnlyAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnlyAssigned.CheckedChanged

        Me.chkUnAssigned.Checked = False

        ' Paging restarts at 0 before each filtered reload, because a DataGrid throws on DataBind
        ' when CurrentPageIndex lies beyond the new page count.
        Me.GridProjectControl.CurrentPageIndex = 0
        CallGrid_Load()

        If chkOnlyAssigned.Checked = True Then
            chkShowActive.Enabled = True


        ElseIf chkOnlyAssigned.Checked = False Then

            ' Turning the filter off disables chkShowActive and forces it on. The reload above has
            ' already used its earlier state.
            Me.chkShowActive.Enabled = False
            chkShowActive.Checked = True


        End If
        ' Keeps the pAssign panel shown after this postback.
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Fills ProjCtrl2Proj with active projects only when no list is cached, using a local builder
    ''' capped by the session's MaximumRecords rather than the page's obj.
    ''' </summary>
    Private Sub fp_FillDataTable()

        If Session("ProjCtrl2Proj") Is Nothing Then

            Dim objDataTables As AJAXEngine.GetDataTables

            If Session("gs_DataProvider").ToUpper = "JET" Then
                objDataTables = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
            Else
                objDataTables = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)

            End If

            objDataTables.MaximumRecords = Session("MaximumRecords")

            objDataTables.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("ProjCtrl2Proj") = objDataTables.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)

        End If


    End Sub

    ''' <summary>
    ''' Reloads page 0 of the radio's list for the current mode, passing both filter checkboxes:
    ''' projects in employee mode, employees in project mode.
    ''' </summary>
    Private Sub rbEmployee_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEmployee.CheckedChanged

        If rbEmployee.Text = Session("gs_Employee_CusLabels_0").ToString() Then

        End If


        Me.GridProjectControl.CurrentPageIndex = 0


        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Grid_load(BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Grid_load(BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        End If


        Session("ChkGroup") = "Project"

        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"


    End Sub

    ''' <summary>
    ''' Vendors only apply to the employee list, so the vendor checkbox is cleared and hidden before
    ''' activities load. Page_PreRender shows it again only in project mode with rbEmployee checked.
    ''' </summary>
    Private Sub rbActivity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbActivity.CheckedChanged
        Me.GridProjectControl.CurrentPageIndex = 0
        chkShowVendors.Checked = False
        chkShowVendors.Visible = False

        Grid_load(BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)

        Session("ChkGroup") = "Project"
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"

    End Sub

    ''' <summary>
    ''' Works like rbActivity_CheckedChanged, but loads expense items.
    ''' </summary>
    Private Sub rbExpense_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbExpense.CheckedChanged
        Me.GridProjectControl.CurrentPageIndex = 0
        chkShowVendors.Checked = False
        chkShowVendors.Visible = False



        Grid_load(BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)

        Session("ChkGroup") = "Project"
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' A new page size changes the page count, so paging restarts at 0 before the reload.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        Me.GridProjectControl.CurrentPageIndex = 0
        CallGrid_Load()
    End Sub

    ''' <summary>
    ''' Copies budget assignments into control for the current ID. Project mode sends the ID as
    ''' ProjectID and employee mode as EmployeeID. The checked radio chooses whether employees,
    ''' activities or expense items are assigned, and a False result shows an alert naming the
    ''' budget label. The grid is then reloaded so the new assignments show.
    ''' </summary>
    Private Sub lnkFromBudget_Click(sender As Object, e As EventArgs) Handles lnkFromBudget.Click

        Dim ProjCtrl_FromBudget As ProjectControl_FromBudget
        ProjCtrl_FromBudget = New ProjectControl_FromBudget(CType(Session("gs_ConnectString"), String))
        If Session("gs_DataProvider").ToUpper = "JET" Then
            ProjCtrl_FromBudget.DatabaseType = BQWS_DataBaseType.MSAccess
        Else
            ProjCtrl_FromBudget.DatabaseType = BQWS_DataBaseType.SQL
        End If

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            If txtProject.Text.Length > 0 Then
                ProjCtrl_FromBudget.ProjectID = txtProject.Text.Trim
            End If
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            If txtProject.Text.Length > 0 Then
                ProjCtrl_FromBudget.EmployeeID = txtProject.Text.Trim
            End If
        End If

        If rbEmployee.Checked Then
            If Not ProjCtrl_FromBudget.AssignEmployeesToProjectControl() Then
                ' The alert text always says project, whatever the mode.
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked Then

            If Not ProjCtrl_FromBudget.AssignActivitiesToProjectControl() Then
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbExpense.Checked Then
            If Not ProjCtrl_FromBudget.AssignExpensesToProjectControl() Then
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        End If

        If ProjCtrl_FromBudget IsNot Nothing Then
            ProjCtrl_FromBudget = Nothing
        End If

        Threading.Thread.Sleep(500)
        CallGrid_Load()

    End Sub

    ''' <summary>
    ''' Stores the trimmed ID under ProjIdSelecte. The copy dialog itself is opened by the client
    ''' script added in AddControlAttributes.
    ''' </summary>
    Private Sub lnkClone_Click(sender As Object, e As EventArgs) Handles lnkClone.Click

        Session("ProjIdSelecte") = txtProject.Text.Trim

    End Sub
    ''' <summary>
    ''' fp_BeforeSave only warns when the ID is empty, and fp_Save runs after it in either case.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click

        fp_BeforeSave()
        fp_Save()
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            ' In employee mode, when the client has set hddnECMesage to 1 and an ID is present,
            ' the user is warned if none of the permission pairs checked by fp_IsEmployeeControlOn
            ' passes. The flag then goes back to 0, so a later save warns only after a fresh
            ' signal.
            If Not txtProject.Text.Trim = "" And CStr(hddnECMesage.Value) = 1 Then
                If fp_IsEmployeeControlOn(txtProject.Text.ToString) = False Then
                    Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Employee Control for Employee/Vendor is Turned Off and needs to be turned on for changes to have effect.'); </script>")
                End If

            End If
            hddnECMesage.Value = CStr(0)
        End If

    End Sub

    ''' <summary>
    ''' Registers a modal alert when no ID is chosen. The title always uses the project label; the
    ''' message uses the label of the current mode.
    ''' </summary>
    Private Sub fp_BeforeSave()

        If txtProject.Text.Trim = "" Then

            If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then

                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectControl), "Alert Message", "<script language = Javascript> BQEShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please select " & Session("gs_Project_CusLabels_0") & " ID" & " to save the data.'); </script>")

            ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectControl), "Alert Message", "<script language = Javascript> BQEShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please select " & Session("gs_Employee_CusLabels_0") & " ID" & " to save the data.'); </script>")

            End If

        Else
            Dim ProjCtrl As BL_ProjectControl

            If Session("gs_DataProvider").ToUpper = "JET" Then
                ProjCtrl = New BL_ProjectControl(BQWS_DataBaseType.MSAccess)
            Else
                ProjCtrl = New BL_ProjectControl(BQWS_DataBaseType.SQL)
            End If

            ' This branch picks the ID property from rbEmployee's text instead of ddViewBy, which
            ' amounts to the same choice because Page_Load keeps the two in step.
            If Me.rbEmployee.Text = Session("gs_Project_CusLabels_0") Then
                If txtProject.Text.Length > 0 Then
                    ProjCtrl.ProjectID = txtProject.Text.Trim
                End If
            ElseIf Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then
                If txtProject.Text.Length > 0 Then

                    ProjCtrl.EmployeeID = txtProject.Text.Trim
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column headers and visibility are reset at the start of every bind, so they match the radio
    ''' checked at that moment.
    ''' </summary>
    Private Sub GridProjectControl_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridProjectControl.DataBinding

        GridAttributes()

    End Sub

    Protected Sub GridProjectControl_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridProjectControl.ItemDataBound

        ' Any failing statement is skipped and binding continues, so a row lacking one of the
        ' named controls, or a data item without Billable, still gets the rest of its wiring.
        On Error Resume Next

        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                If Not e.Item.FindControl("chkProjCtrl") Is Nothing Then
                    ' Clicking the assign checkbox calls CheckCtrlBillable with the client IDs of
                    ' the same row's assign, billable and control-billable checkboxes.
                    CType(e.Item.FindControl("chkProjCtrl"), CheckBox).Attributes.Add("onclick", "javascript:CheckCtrlBillable('" & CType(e.Item.FindControl("chkProjCtrl"), CheckBox).ClientID & "','" & CType(e.Item.FindControl("chkBillable"), CheckBox).ClientID & "','" & CType(e.Item.FindControl("chkCtrlBillable"), CheckBox).ClientID & "' );")
                End If
                If Not e.Item.FindControl("ddPCClassification") Is Nothing Then
                    ' On change, the classification dropdown copies its value into the row's
                    ' txtPCClassification text box, so the text box carries the classification on
                    ' postback.
                    CType(e.Item.FindControl("ddPCClassification"), DropDownList).Attributes.Add("onchange", "javascript:document.getElementById('" & CType(e.Item.FindControl("txtPCClassification"), TextBox).ClientID & "').value=document.getElementById('" & CType(e.Item.FindControl("ddPCClassification"), DropDownList).ClientID & "').value;")
                End If

                If rbEmployee.Checked Then
                    ' In the employee list a Billable value of -1 gives the vendor icon and any
                    ' other value the employee icon.
                    If e.Item.DataItem("Billable") = -1 Then
                        CType(e.Item.FindControl("imgVendor"), Image).ImageUrl = "~/Theme/CustomImages/vendor_16x16.png"
                    Else
                        CType(e.Item.FindControl("imgVendor"), Image).ImageUrl = "~/Theme/CustomImages/employee_16x16.png"
                    End If
                End If

            Case ListItemType.Header
                ' Header cell 6 names the list and adds the vendor label when vendors are shown.
                If rbEmployee.Checked Then
                    If chkShowVendors.Checked Then
                        e.Item.Cells(6).Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel")
                    Else
                        e.Item.Cells(6).Text = Session("gs_Employee_CusLabels_0")
                    End If

                End If

            Case ListItemType.Footer

            Case ListItemType.SelectedItem

        End Select

    End Sub

    ''' <summary>
    ''' The new page is set before the reload because Grid_load passes CurrentPageIndex to
    ''' BL_ProjectControl; any selected row is then dropped.
    ''' </summary>
    Private Sub GridProjectControl_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridProjectControl.PageIndexChanged
        Me.GridProjectControl.CurrentPageIndex = e.NewPageIndex
        CallGrid_Load()
        Me.GridProjectControl.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Runs after all handlers. Permissions are rebuilt and applied to the rows bound in this
    ''' request, then tooltips and the skip-control link are set for the mode.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ProjectControlSecurity(CType(Session("gs_UserID"), String))
        fp_Bind_Security()


        ApplyToolTips()

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Me.lnkSkipECFor.Attributes.Remove("onclick")

            ' The vendor checkbox hidden by the activity and expense handlers comes back here once
            ' the employee list is active again.
            If rbEmployee.Checked Then
                Me.chkShowVendors.Visible = True
            End If
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then

            ' Employee mode keeps ProjIdSelecte equal to the ID box.
            If Session("ProjIdSelecte") <> txtProject.Text Then
                Session("ProjIdSelecte") = txtProject.Text
            End If


            ' The skip-employee-control window is offered only in employee mode; project mode
            ' removes this script above.
            Me.lnkSkipECFor.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmSkipEmployeeControlFor.aspx','SkipEmployeeControl','status=0,top=230,left=400,toolbar=0,,scrollbars=0,resizable=0,width=570,Height=490'); Nwnd.focus();")
        End If


    End Sub
    Private Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            ' The report path follows the current mode.
            mdlReports.gp_OpenReport("\Project\Project Control.rpt", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            mdlReports.gp_OpenReport("\Employee\Employee Control.rpt", Session, Page, True, False)
        End If
    End Sub


    ''' <summary>
    ''' Vendor display belongs to the rbEmployee list, so the radios are forced to it and page 0 is
    ''' reloaded. In employee mode with vendors checked, ProjCtrl2Proj becomes the combined
    ''' employee-vendor table and the picker opens with txtBx=2. obj is present because Page_Load
    ''' always creates it.
    ''' </summary>
    Private Sub chkShowVendors_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowVendors.CheckedChanged
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Me.GridProjectControl.CurrentPageIndex = 0
            rbExpense.Checked = False
            rbActivity.Checked = False
            rbEmployee.Checked = True
            Grid_load(BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
            Me.pAssign.Style("visibility") = "visible"
            Me.pAssign.Style("display") = "block"

        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Me.GridProjectControl.CurrentPageIndex = 0
            rbExpense.Checked = False
            rbActivity.Checked = False
            rbEmployee.Checked = True
            Grid_load(BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)

            If chkShowVendors.Checked Then

                Session("ProjCtrl2Proj") = obj.GetDataTable(BQWS_TableName.EmpVen, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)


                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")

            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads one page of the grid. AssignTo picks the list and the two flags pick the assignment
    ''' filters; the ddViewBy mode decides whether the ID box is sent as ProjectID or EmployeeID.
    ''' After binding, every row's classification dropdown is filled and empty classifications are
    ''' defaulted, the table is stored in session, and the assign checkboxes are set from
    ''' IsAssigned.
    ''' </summary>
    Private Sub Grid_load(ByVal AssignTo As BQWS_FillGridAS, ByVal ShowOnlyAssigned As Boolean, ByVal ShowOnlyUnAssigned As Boolean)
        Dim ProjCtrl As BL_ProjectControl

        If Session("gs_DataProvider").ToUpper = "JET" Then
            ProjCtrl = New BL_ProjectControl(BQWS_DataBaseType.MSAccess)
        Else
            ProjCtrl = New BL_ProjectControl(BQWS_DataBaseType.SQL)
        End If

        ProjCtrl.ShowOnlyAssigned = ShowOnlyAssigned
        ProjCtrl.ShowOnlyUnAssigned = ShowOnlyUnAssigned
        ProjCtrl.MaximumRecords = MaximumRecords

        ' Paging state comes from the grid and ddRows, so the fetched data matches the page the
        ' DataGrid will show.
        ProjCtrl.CurrentPage = Me.GridProjectControl.CurrentPageIndex
        ProjCtrl.PageSize = Me.ddRows.SelectedValue
        ProjCtrl.ShowVendors = Me.chkShowVendors.Checked
        ProjCtrl.ShowActive = Me.chkShowActive.Checked
        ' PCSecurity is a Byte array; late binding converts the string index "4" to element 4.
        ProjCtrl.ViewAllProject = CType(Session("PCSecurity")("4"), Int16)

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            ' In project mode an empty ID box sends no ProjectID at all.
            ProjCtrl.ControlStatus = "Project"

            If txtProject.Text.Length > 0 Then
                ProjCtrl.ProjectID = txtProject.Text.Trim
            End If
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            If txtProject.Text.Length < 0 Then
                GoTo Quit_Grid_load
            End If
            ProjCtrl.EmployeeID = txtProject.Text.Trim
            ProjCtrl.ControlStatus = "Employee"
        End If

        ' Set before DataBind, so the grid pages by the same size BL_ProjectControl was given.
        Me.GridProjectControl.PageSize = Me.ddRows.SelectedValue

        ProjCtrl_Dt = ProjCtrl.FillGrid(AssignTo)
        Me.GridProjectControl.DataSource = ProjCtrl_Dt
        Me.GridProjectControl.DataBind()
        Dim Ictr As Integer = 0
        Dim iOffset As Integer = Me.GridProjectControl.CurrentPageIndex * Me.GridProjectControl.PageSize
        If Not ProjCtrl_Dt Is Nothing Then
            For Ictr = 0 To Me.GridProjectControl.Items.Count - 1
                If Me.GridProjectControl.Items.Count = Ictr Then

                    Exit For
                End If

                Dim ddPCClassification As DropDownList
                ddPCClassification = Me.GridProjectControl.Items(Ictr).FindControl("ddPCClassification")

                ' The choices are the distinct non-empty employee titles merged with the
                ' classifications already used in ProjectControl; UNION also drops a value that
                ' appears in both. The query runs once for each grid row.
                Dim Dt As DataTable = mdlGDataAccess.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Select DISTINCT Employee.EmpTitle as EClassification from Employee where Employee.EmpTitle <>'' UNION Select DISTINCT ProjectControl.Classification as EClassification from ProjectControl  where  ProjectControl.Classification  <>'';", True)

                Dim r As DataRow
                ' A blank first row lets a row without a classification show an empty choice.
                r = Dt.NewRow
                r(0) = ""
                Dt.Rows.InsertAt(r, 0)

                ddPCClassification.DataSource = Dt
                ddPCClassification.DataTextField = ("EClassification")
                ddPCClassification.DataValueField = ("EClassification")
                ddPCClassification.DataBind()

                ' Row iOffset + Ictr of ProjCtrl_Dt (the page's first row plus Ictr) is read with
                ' grid item Ictr, so the two must stay in step. When columns 5 and 6 and the text box are all empty, the text
                ' box defaults to the EmpTitle of the employee whose ID is in column 0.
                If ProjCtrl_Dt.Rows(iOffset + Ictr)(5).ToString = "" And ProjCtrl_Dt.Rows(iOffset + Ictr)(6).ToString = "" AndAlso CType(Me.GridProjectControl.Items(Ictr).FindControl("txtPCClassification"), TextBox).Text = "" Then

                    CType(Me.GridProjectControl.Items(Ictr).FindControl("txtPCClassification"), TextBox).Text = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID='" & ProjCtrl_Dt.Rows(iOffset + Ictr)(0).ToString.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

                End If

            Next
        End If

        ' The session copy outlives this request, while fp_Bind_Security reads the field copy
        ' during it.
        Session("ProjCtrl_Dt") = ProjCtrl_Dt
        '-1 is for checkbox field for ProjectControl
        Dim objUserMgmt As New UserManagement
        ' The offset is the first row of the current page, e.g. page index 2 with 25 rows gives
        ' 50. The 2 is the control slot (ctl02) this server's DataGrid gives the first row (the
        ' pager is ctl00 and the header ctl01), as in UserManagement.
        objUserMgmt.fp_BindGridCheckBox(ProjCtrl_Dt, Me.GridProjectControl, "chkProjCtrl", "IsAssigned", Me.GridProjectControl.CurrentPageIndex * Me.GridProjectControl.PageSize, Me.Page, 2, -1)

        If ProjCtrl IsNot Nothing Then
            ProjCtrl = Nothing
        End If

        If Not objUserMgmt Is Nothing Then
            objUserMgmt = Nothing
        End If

Quit_Grid_load:
    End Sub


    ''' <summary>
    ''' Sets the headers and visibility of the eight grid columns for the checked radio. Columns 3
    ''' and 4 (billable, control billable) show only for activities and expense items. Columns 6 and
    ''' 7 show only for the employee list in project mode. With no radio checked the columns keep
    ''' their earlier settings.
    ''' </summary>
    Private Sub GridAttributes()

        If rbEmployee.Checked Then
            If rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then
                Me.GridProjectControl.Columns(0).HeaderText = CType(Session("gs_Employee_CusLabels_0") & " ID", String)
                Me.GridProjectControl.Columns(1).HeaderText = CType(Session("gs_Employee_CusLabels_0") & " Name", String)
                Me.GridProjectControl.Columns(2).HeaderText = "Assign"

                Me.GridProjectControl.Columns(3).Visible = False
                Me.GridProjectControl.Columns(3).HeaderText = "Vendor"

                Me.GridProjectControl.Columns(4).Visible = False
                Me.GridProjectControl.Columns(5).HeaderText = "Active"
                Me.GridProjectControl.Columns(6).Visible = True
                Me.GridProjectControl.Columns(7).Visible = True
            ElseIf rbEmployee.Text = Session("gs_Project_CusLabels_0") Then

                Me.GridProjectControl.Columns(0).HeaderText = CType(Session("gs_Project_CusLabels_0") & " ID", String)
                Me.GridProjectControl.Columns(1).HeaderText = CType(Session("gs_Project_CusLabels_0") & " Name", String)
                Me.GridProjectControl.Columns(2).HeaderText = "Assign"
                Me.GridProjectControl.Columns(3).Visible = False
                Me.GridProjectControl.Columns(4).Visible = False
                Me.GridProjectControl.Columns(5).HeaderText = "Active"
                Me.GridProjectControl.Columns(6).Visible = False
                Me.GridProjectControl.Columns(7).Visible = False

            End If

        ElseIf rbActivity.Checked Then
            Me.GridProjectControl.Columns(0).HeaderText = CType(Session("Activity_CustomLabel") & " ID", String)
            Me.GridProjectControl.Columns(1).HeaderText = CType(Session("Activity_CustomLabel") & " Description", String)
            Me.GridProjectControl.Columns(2).HeaderText = "Assign"
            Me.GridProjectControl.Columns(3).Visible = True
            Me.GridProjectControl.Columns(3).HeaderText = "Billable"
            Me.GridProjectControl.Columns(4).Visible = True
            Me.GridProjectControl.Columns(4).HeaderText = "Control Billable"
            Me.GridProjectControl.Columns(5).HeaderText = "Active"
            Me.GridProjectControl.Columns(6).Visible = False
            Me.GridProjectControl.Columns(7).Visible = False
        ElseIf rbExpense.Checked Then
            Me.GridProjectControl.Columns(0).HeaderText = CType(Session("EC_CustomLabel") & " ID", String)
            Me.GridProjectControl.Columns(1).HeaderText = CType(Session("EC_CustomLabel") & " Description", String)
            Me.GridProjectControl.Columns(2).HeaderText = "Assign"
            Me.GridProjectControl.Columns(3).Visible = True
            Me.GridProjectControl.Columns(3).HeaderText = "Billable"
            Me.GridProjectControl.Columns(4).Visible = True
            Me.GridProjectControl.Columns(4).HeaderText = "Control Billable"
            Me.GridProjectControl.Columns(5).HeaderText = "Active"
            Me.GridProjectControl.Columns(6).Visible = False
            Me.GridProjectControl.Columns(7).Visible = False

        End If
    End Sub


    ''' <summary>
    ''' Picks the list from the radios. rbEmployee's text separates an employee list (project mode)
    ''' from a project list (employee mode). With no radio checked nothing is reloaded.
    ''' </summary>
    Private Sub CallGrid_Load()

        If rbEmployee.Checked And rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then
            Grid_load(BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbEmployee.Checked And rbEmployee.Text = Session("gs_Project_CusLabels_0") Then

            Grid_load(BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbActivity.Checked Then
            Grid_load(BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbExpense.Checked Then
            Grid_load(BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        End If

    End Sub
    ''' <summary>
    ''' Called only on the first request. The clone script alerts when txtProject is blank;
    ''' otherwise it opens the copy dialog and returns false, so the link does not post back.
    ''' </summary>
    Private Sub AddControlAttributes()

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_assignment_tab.htm','false')")

            Me.lnkClone.Attributes.Add("onclick", "JavaScript:try{ if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Project_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('../Project/frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=230,scrollbars=0,resizable=0,width=460');Nwnd.focus();return false; }}catch(e){} ")
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then

            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
            Me.lnkClone.Attributes.Add("onclick", "JavaScript:try{if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Employee_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('../Project/frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=230,scrollbars=0,resizable=0,width=460');Nwnd.focus();return false; }}catch(e){} ")
        End If

    End Sub


    ''' <summary>
    ''' Builds Session("PCSecurity"), a Byte array with entries 0 to 4, each starting at 1. The
    ''' SUPERVISOR user gets all 1s and leaves early, skipping every check below. For other users
    ''' the stored setting string is read as one digit per entry.
    ''' </summary>
    Private Sub ProjectControlSecurity(ByVal UID As String)
        Dim Z As Int16
        Dim SPCSecurity(4) As Byte
        ''fill everything with '1'
        For Z = 0 To SPCSecurity.Length - 1
            SPCSecurity(Z) = "1"
        Next

        ' ToUpper makes the supervisor test ignore case.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            'supervisor has access
            SPCSecurity(0) = 1
            SPCSecurity(1) = 1
            SPCSecurity(2) = 1
            SPCSecurity(3) = 1
            SPCSecurity(4) = 1

            Session("PCSecurity") = SPCSecurity
            Exit Sub
        End If

        Dim SSecurityString As String
        Dim IStartPos As Int16

        ' The replaces below fill empty entries with 1. Replace does not rescan text it has just
        ' inserted, so a run of empties needs repeated passes: "|||" becomes "|1||" and then
        ' "|1|1|".
        SSecurityString = gf_GetSecuritySettings(31, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)

        'For those who were setup BEFORE the newly added 5th item
        SSecurityString = SSecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Try
            'See if we need to remove the leading delimiter
            If Left(SSecurityString, 1) = "|" Then SSecurityString = Mid(SSecurityString, 2, SSecurityString.Length - 2)

            ' The first and last characters were stripped, leaving digits at even positions:
            ' "|1|0|1|1|0|" becomes "1|0|1|1|0", which fills entries 0 to 4 with 1, 0, 1, 1, 0. An
            ' entry past index 4 or a non-digit raises an exception that the inner Try blocks
            ' swallow; a non-digit leaves its entry at 1.
            For Z = 0 To (Len(Trim(SSecurityString)) - 1) Step 2
                Try
                    SPCSecurity(IStartPos) = "1"
                Catch ex As Exception
                End Try

                Try
                    SPCSecurity(IStartPos) = CType(SSecurityString.Substring(Z, 1), Int16)
                Catch ex As Exception
                End Try
                IStartPos = IStartPos + 1
            Next Z
            Session("PCSecurity") = SPCSecurity

            ' With entry 4 at 0, Allow_View_all_proj is turned off on obj for the current user.
            If SPCSecurity(4) = 0 Then
                If obj Is Nothing Then obj = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), If(Session("gs_DataProvider").ToUpper = "JET", BQWS_DataBaseType.MSAccess, BQWS_DataBaseType.SQL))
                obj.Allow_View_all_proj = "False"
                obj.CurrentUserLoggedIn = Session("gs_UserID")
            End If

        Catch ex As Exception

        End Try

        ' These checks run only with security on in session. Entry 0 at 0 ends the response with
        ' the permission message, and entry 3 at 0 disables the clone link and removes its script.
        If Session("gb_SecurityOn") = True Then
            If SPCSecurity(0) = 0 Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If SPCSecurity(3) = 0 Then
                Me.lnkClone.Enabled = False
                lnkClone.Attributes.Remove("onclick")

            End If

        End If

    End Sub

    Private Sub ApplyToolTips()

        Me.chkOnlyAssigned.ToolTip = "Show only items assigned."
        ' Tooltips use the same session labels as the captions.
        Me.rbEmployee.ToolTip = "Show " & Session("gs_Employee_CusLabels_0") & "."
        Me.rbActivity.ToolTip = "Show " & Session("Activity_CustomLabel") & "."
        Me.rbExpense.ToolTip = "Show " & Session("EC_CustomLabel") & "."

        lnkClone.ToolTip = "Click to copy current settings"
        Me.lnkFromBudget.ToolTip = "Link a " & Session("Budget_CustomLabel") & " to a selected " & Session("gs_Project_CusLabels_0") & "."

        Me.lnkPrint.ToolTip = "Print The Report"
        Me.lnkSave.ToolTip = "Save Record"

    End Sub

    ''' <summary>
    ''' Handles a new ID, whether typed or sent by the picker postback. The list reloads from page 0
    ''' only for a non-empty ID. The ID and mode are saved in session, permissions are reapplied and
    ''' focus moves to rbEmployee.
    ''' </summary>
    Protected Sub txtProject_TextChanged(sender As Object, e As EventArgs) Handles txtProject.TextChanged


        Me.GridProjectControl.CurrentPageIndex = 0

        If txtProject.Text.Length > 0 Then
            CallGrid_Load()
        End If


        Session("ProjIdSelecte") = txtProject.Text.Trim


        If ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString() Then
            Session("Viewby") = CStr(Session("gs_Employee_CusLabels_0").ToString())
        ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString() Then

            Session("Viewby") = CStr(Session("gs_Project_CusLabels_0").ToString())

        End If

        Session("ProjIdSelecte") = txtProject.Text.Trim
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"

        ' Rerun here so PCSecurity is current for this request; Page_PreRender applies it again
        ' after any later handler.
        ProjectControlSecurity(CType(Session("gs_UserID"), String))
        fp_Bind_Security()

        rbEmployee.Focus()

    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click

        fp_Refresh()

    End Sub
    ''' <summary>
    ''' Reloads page 0 for the current ID; an empty ID leaves the grid as it was bound.
    ''' </summary>
    Private Sub fp_Refresh()

        Me.GridProjectControl.CurrentPageIndex = 0

        If txtProject.Text.Length > 0 Then
            CallGrid_Load()
        End If

    End Sub

    ''' <summary>
    ''' Hands GridProjectControl to BL_ProjectControl to save. A ProjectID leads to project control
    ''' and an EmployeeID to employee control, and the checked radio sets the list type written.
    ''' </summary>
    Private Sub fp_Save()
        Dim l_objProjCtrl As BL_ProjectControl

        If Session("gs_DataProvider").ToUpper = "JET" Then
            l_objProjCtrl = New BL_ProjectControl(BQWS_DataBaseType.MSAccess)
        Else
            l_objProjCtrl = New BL_ProjectControl(BQWS_DataBaseType.SQL)
        End If

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            If txtProject.Text.Length > 0 Then
                l_objProjCtrl.ProjectID = txtProject.Text.Trim
            End If
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            If txtProject.Text.Length > 0 Then
                l_objProjCtrl.EmployeeID = txtProject.Text.Trim
            End If
        End If

        l_objProjCtrl.PageSize = GridProjectControl.PageSize
        ' Saves use a fixed cap of 1000 with GetAllRows, unlike Grid_load, which uses the session
        ' cap.
        l_objProjCtrl.MaximumRecords = 1000
        l_objProjCtrl.GetAllRows = True

        ' ProjectID is tested first; in project mode only ProjectID is set, and in employee mode
        ' only EmployeeID.
        If Not l_objProjCtrl.ProjectID = "" Then


            If rbEmployee.Checked Then
                l_objProjCtrl.SaveProjectControl(GridProjectControl, BQWS_ProjectControlType.Employee)
            ElseIf rbActivity.Checked Then
                l_objProjCtrl.SaveProjectControl(GridProjectControl, BQWS_ProjectControlType.Activity)
            ElseIf rbExpense.Checked Then
                l_objProjCtrl.SaveProjectControl(GridProjectControl, BQWS_ProjectControlType.Expense)
            End If

            If l_objProjCtrl IsNot Nothing Then
                l_objProjCtrl = Nothing
            End If

        ElseIf Not l_objProjCtrl.EmployeeID = "" Then

            If rbEmployee.Checked Then
                l_objProjCtrl.SaveEmployeeControl(GridProjectControl, BQWS_EmployeeControlType.Project)
            ElseIf rbActivity.Checked Then
                l_objProjCtrl.SaveEmployeeControl(GridProjectControl, BQWS_EmployeeControlType.Activity)
            ElseIf rbExpense.Checked Then
                l_objProjCtrl.SaveEmployeeControl(GridProjectControl, BQWS_EmployeeControlType.Expense)
            End If
            If l_objProjCtrl IsNot Nothing Then
                l_objProjCtrl = Nothing
            End If

        End If

        ' The event log entry is written after either branch, and also when neither ID was set.
        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)

    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        Me.imgList.Attributes.Remove("onclick")

    End Sub

    ''' <summary>
    ''' Mirror of chkOnlyAssigned_CheckedChanged. Only checking this filter disables chkShowActive
    ''' and forces it on; unchecking it leaves that checkbox as it is.
    ''' </summary>
    Protected Sub chkUnAssigned_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnAssigned.CheckedChanged
        Me.chkOnlyAssigned.Checked = False

        Me.GridProjectControl.CurrentPageIndex = 0
        CallGrid_Load()

        If chkUnAssigned.Checked = True Then

            Me.chkShowActive.Enabled = False
            chkShowActive.Checked = True
        End If
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub


    ''' <summary>
    ''' Returns True as soon as any listed permission check passes for s_UserID, and False when none
    ''' does. The list holds pairs read as items x and x+1 and passed with 1 to
    ''' fp_GetSpecificSecurity, so it must keep an even count: the full list has 25 pairs and the
    ''' bTEELOnly list 2.
    ''' </summary>
    Public Function fp_IsEmployeeControlOn(ByVal s_UserID As String, Optional ByVal bTEELOnly As Boolean = False) As Boolean

        '*******************************NEW OBJECT CREATIONS************************************

        obj1 = New DL_ProjectControl

        '*******************************NEW OBJECT CREATIONS************************************
        Dim sSecurity, sArysSecurity() As String
        If bTEELOnly = False Then
            sSecurity = "1,11,2,5,4,12,5,8,6,15,8,22,10,22,11,6,12,6,13,11,14,10,16,14,21,11,23,8,24,1,25,1,33,8,34,4,39,1,41,5,44,6,46,5,19,4,18,4,17,12"
        Else
            sSecurity = "8,22,10,22"
        End If
        sArysSecurity = sSecurity.Split(CType(",", Char))

        For x As Int16 = 0 To sArysSecurity.Length - 1 Step 2
            If obj1.fp_GetSpecificSecurity(CType(Session("cnGlobal"), OleDbConnection), CType(sArysSecurity(x), Int16), CType(sArysSecurity(x + 1), Int16), 1, s_UserID) Then

                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Reruns the ID-change handling, which reloads page 0 with the new ShowActive value.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowActive.CheckedChanged
        txtProject_TextChanged(Nothing, Nothing)
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Rebinding replaces the posted checkbox states with what FillGrid returns. Nothing happens
    ''' when the ID box is empty.
    ''' </summary>
    Protected Sub lnkcancel_Click(sender As Object, e As EventArgs) Handles lnkcancel.Click

        If txtProject.Text <> "" Then
            If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then

                Grid_load(BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
            ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then

                Grid_load(BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Locks assign and control-billable checkboxes on the rows bound in this request, according to
    ''' entries 1 to 3 of PCSecurity. Grid items hold only the current page, so the loop stops once
    ''' ax reaches the item count, whatever the table's row count.
    ''' </summary>
    Public Sub fp_Bind_Security()

        Dim chk As CheckBox

        Dim ax As Integer = 0
        Dim dGridItem As DataGridItem = Nothing
        Dim strId As String = ""
        If Not ProjCtrl_Dt Is Nothing Then

            For ax = 0 To ProjCtrl_Dt.Rows.Count - 1
                If Me.GridProjectControl.Items.Count = ax Then
                    Exit For
                End If

                chk = CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox)
                If chk IsNot Nothing Then
                    ' With entry 2 at 0, boxes already checked are locked, so existing assignments
                    ' cannot be cleared.
                    If Session("PCSecurity")("2") = 0 Then

                        If CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Checked Then
                            CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If

                        If CType(Me.GridProjectControl.Items(ax).FindControl("chkCtrlBillable"), CheckBox).Checked Then
                            CType(Me.GridProjectControl.Items(ax).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        End If

                    End If
                    ' With entry 3 at 0, unchecked boxes are locked, so no new assignment can be
                    ' made.
                    If Session("PCSecurity")("3") = 0 Then

                        If Not CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Checked Then
                            CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If

                        If Not CType(Me.GridProjectControl.Items(ax).FindControl("chkCtrlBillable"), CheckBox).Checked Then
                            CType(Me.GridProjectControl.Items(ax).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        End If

                    End If
                    ' With entry 1 at 0, both boxes are locked on every row, checked or not.
                    If Session("PCSecurity")("1") = 0 Then

                        If CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Checked = True Or CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Checked = False Then
                            CType(Me.GridProjectControl.Items(ax).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If

                        CType(Me.GridProjectControl.Items(ax).FindControl("chkCtrlBillable"), CheckBox).Enabled = False


                    End If
                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Leaves for Re-AssignEmployee.aspx. Page_Load recognises the return through the referrer and
    ''' reselects the matching tab.
    ''' </summary>
    Protected Sub EmployeeReAssign_Click(sender As Object, e As EventArgs) Handles EmployeeReAssign.Click
        Response.Redirect("..\ProjectCenter\Re-AssignEmployee.aspx?pectrl=True")
    End Sub
End Class
