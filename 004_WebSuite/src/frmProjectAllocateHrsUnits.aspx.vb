Imports WebSuite.BQENUMS
Imports WebSuite.BQWS_EmployeeProjectData
Imports WebSuite.AJAXEngine
Imports System.Web.UI.WebControls

Public Partial Class ProjectCenter_frmProjCenterAllocateHrsUnits
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the data component for employee/project allocation rows. Page_Load creates it when it
    ''' is Nothing, which happens on every request because ASP.NET builds a new page object each
    ''' time. The click handlers then fill its properties and call the insert, update or delete
    ''' method. Page_PreRender replaces it with a fresh instance before loading the grid, so values
    ''' the handlers set do not carry into the grid query.
    ''' </summary>
    Dim Obj_ProjCtrl2 As EmployeeProjectData

    ''' <summary>
    ''' Checks access against a session flag and builds the data component for the current provider.
    ''' On first load it fills the lookup tables and the view-by dropdown. On every load it rebuilds
    ''' captions and grid headers from the session custom labels and moves focus according to the
    ''' view mode.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the flag is False, the permission message is written and Response.End stops the
        ' request, so nothing below runs.
        If Session("MainSecurity_AllocateHoursAndUnits") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Conditionally read the data provider and instantiate the coponent
        If Obj_ProjCtrl2 Is Nothing Then
            ' "JET" in any letter case selects the Access database type, and any other provider
            ' string selects SQL. The same choice repeats in every method that builds a component.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_ProjCtrl2 = New EmployeeProjectData(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                Obj_ProjCtrl2 = New EmployeeProjectData(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
            End If
        End If

        mdlWebUI.gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then
            ' Security runs before fp_FillDataTable because the fill reads
            ' Session("Allocate_EmployeeControl"), which AllocateHrsAndUnitsSecurity sets.
            AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
            fp_FillDataTable()
            ControlAttributes()
            ' The two items are the session's project and employee custom labels. The whole page
            ' decides its mode by comparing ddViewBy.Text with these same session values, so they
            ' must not change while the session lasts.
            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))

            ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0").ToString
            If Not IsNothing(Session("ProjectID_projcenter")) OrElse Session("ProjectID_projcenter") <> "" Then
                ' Prefills the project box with the project id kept in the session.
                txtProject.Text = Session("ProjectID_projcenter").ToString
            End If
        Else
            ' Marks the rendered page as a postback through the hidden field, which travels to the
            ' client.
            postback.Value = 1
        End If

        ' Captions and grid headers are set on every request, not only the first, so they always
        ' follow the current session labels.
        lblActivity.Text = (Session("Activity_CustomLabel") & " ID:")
        lblEmployeeID.Text = (Session("gs_Employee_CusLabels_0") & " ID:")
        lblProjectID.Text = (Session("gs_Project_CusLabels_0") & " ID:")
        lblExpense.Text = (Session("EC_CustomLabel") & " ID:")
        With gridEmpControlData
            ' Grid columns are positional. Column 2 is the employee, 3 the project, 4 the activity
            ' or expense ID, 5 the hours or units value. The selection handler reads the same
            ' positions, plus cell 1 for the line key and cells 9 and 10 for dates. Reordering
            ' columns in the markup breaks both places.
            .Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            .Columns(4).HeaderText = "ID"
            .Columns(5).HeaderText = "Units"
            .Columns(6).HeaderText = " " & Session("EC_CustomLabel")

        End With

        Session("ViewbyReturn") = ddViewBy.Text

        ' In project view focus goes to the project box. In employee view it goes to the employee
        ' box, and currentDateString receives the culture's short date pattern in lower case with
        ' the four-digit year shortened. For example, "M/d/yyyy" becomes "m/d/yy".
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject.Focus()
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee.Focus()
            ' the following is needed to normalize client date format
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
        End If


    End Sub


    ''' <summary>
    ''' Inserts a new allocation row. Security is evaluated again first, because that is where
    ''' lnkNew is disabled for users without the New right. After that, employee and project must be
    ''' filled and any nonblank date must parse. Otherwise the handler returns silently without a
    ''' message.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim strStartDate As String
        Dim strEndDate As String

        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
        If Not lnkNew.Enabled Then Exit Sub

        If txtEmployee.Text = "" Or txtProject.Text = "" Then
            Exit Sub
        End If
        If (TxtStartDate.Text.Trim <> "" AndAlso Not IsDate(TxtStartDate.Text)) OrElse (TxtEndDate.Text.Trim <> "" AndAlso Not IsDate(TxtEndDate.Text)) Then
            Exit Sub
        End If
        'Convert Dates
        If TxtStartDate.Text.Trim = "" Then
            strStartDate = ""
        Else
            ' A nonblank date is parsed with CDate in the current culture and rebuilt from its
            ' day, month and year by gf_ConvertDateToString, so any time part is dropped. A blank
            ' date stays an empty string.
            strStartDate = gf_ConvertDateToString(CDate(TxtStartDate.Text).Day, CDate(TxtStartDate.Text).Month, CDate(TxtStartDate.Text).Year)
        End If

        If TxtEndDate.Text.Trim = "" Then
            strEndDate = ""
        Else
            strEndDate = gf_ConvertDateToString(CDate(TxtEndDate.Text).Day, CDate(TxtEndDate.Text).Month, CDate(TxtEndDate.Text).Year)
        End If

        ' Form text goes straight into the component. A blank expense or activity box is passed as
        ' an empty string.
        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        Obj_ProjCtrl2.ExpenseID = txtExpense.Text
        Obj_ProjCtrl2.ActivityID = txtActivity.Text
        Obj_ProjCtrl2.StartDate = strStartDate
        Obj_ProjCtrl2.EndDate = strEndDate

        ' The employee group flag is set only when an employee is entered: -1 for a group, 0 for a
        ' single item. hdnEmployee is compared with "IsGroup", the same marker
        ' fp_GetEmpVenWithGroups appends as the third segment of employee-group entries.
        If txtEmployee.Text <> "" Then
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = -1
            Else
                Obj_ProjCtrl2.IsEmpGroup = 0
            End If
        End If

        ' Same rule for the activity: the hdnActivity marker picks -1 or 0 for the component's
        ' IsGroup flag, and it is left unset when no activity is entered.
        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsGroup = -1
            Else
                Obj_ProjCtrl2.IsGroup = 0
            End If
        End If

        ' Same rule for the expense, using hdnExpense and IsExpGroup.
        If txtExpense.Text <> "" Then
            If hdnExpense.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsExpGroup = -1
            Else
                Obj_ProjCtrl2.IsExpGroup = 0
            End If
        End If

        ' Hours and units are assigned only when nonblank, so an empty box leaves the property
        ' unset. CDbl throws on non-numeric text. The IsNumeric2 onkeyup handler added in
        ' Page_PreRender checks these boxes on the client.
        If Not txtControlHours.Text.Trim.Equals(String.Empty) Then Obj_ProjCtrl2.ControlHours = CDbl(txtControlHours.Text)
        If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then Obj_ProjCtrl2.ControlUnits = CDbl(txtControlUnits.Text)

        ' A successful insert only disables Save, and a failure changes nothing here. In both
        ' cases the component's ConfirmationMessage is shown next.
        If Not Obj_ProjCtrl2.InsertRecord Then

        Else
            lnkSave.Enabled = False
        End If
        ' The message is placed inside a single-quoted JavaScript string. The fixed key
        ' "Alert1Message" means only one such alert registers per request.
        Page.ClientScript.RegisterStartupScript(Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
        ' Activity, expense, amounts and group markers are cleared, but employee, project and
        ' dates stay, so another row for the same pair can be entered at once.
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty
        hdnActivity.Value = String.Empty
        hdnExpense.Value = String.Empty
        hdnEmployee.Value = String.Empty

        ' The log entry is written whether or not the insert succeeded, with the project text as
        ' its subject.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "New", txtProject.Text)

    End Sub

    ''' <summary>
    ''' Points the help link at the help page through DisplayHelp and blanks both date boxes.
    ''' Page_Load calls this on the first load only.
    ''' </summary>
    Private Sub ControlAttributes()

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_allocate_tab.htm','false')")
        TxtStartDate.Text = ""
        TxtEndDate.Text = ""


    End Sub

    ''' <summary>
    ''' Loads the clicked grid row into the edit fields and switches the buttons to edit mode.
    ''' Security runs both at the start and at the end. The final call disables lnkUpdate and
    ''' lnkDelete again for users lacking those rights, undoing the enabling done just above it.
    ''' </summary>
    Protected Sub grdEmployeeProjectData_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridEmpControlData.SelectedIndexChanged
        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
        ' Cell 9 holds the start date. A DataGrid renders an empty cell as "&nbsp;", so that text
        ' means no date and leaves the box blank.
        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(9).Text) AndAlso gridEmpControlData.SelectedItem.Cells(9).Text.Trim <> "&nbsp;" Then
            Dim startDate As DateTime = CDate(gridEmpControlData.SelectedItem.Cells(9).Text)
            ' The parsed date is written back with CStr, which formats it in the current culture.
            ' This matches the CDate parsing done later in Save and Update.
            TxtStartDate.Text = CStr(startDate)
        Else
            TxtStartDate.Text = ""
        End If

        ' Cell 10 holds the end date and follows the same "&nbsp;" rule.
        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(10).Text) AndAlso gridEmpControlData.SelectedItem.Cells(10).Text.Trim <> "&nbsp;" Then
            Dim endDate As DateTime = CDate(gridEmpControlData.SelectedItem.Cells(10).Text)
            TxtEndDate.Text = CStr(endDate)
        Else
            TxtEndDate.Text = ""
        End If


        ' lineid keeps the row key from cell 1. lnkUpdate_Click and lnkDelete_Click exit at once
        ' while it is empty.
        lineid.Value = gridEmpControlData.SelectedItem.Cells(1).Text
        txtEmployee.Text = gridEmpControlData.SelectedItem.Cells(2).Text
        txtProject.Text = gridEmpControlData.SelectedItem.Cells(3).Text
        ' chkIsExpense decides which pair becomes editable. An expense row puts cells 4 and 5 into
        ' the expense and units boxes and locks activity and hours; any other row does the
        ' reverse. When the checkbox is not found, those four boxes keep their previous text and
        ' read-only state.
        Dim IsExpense As CheckBox = (gridEmpControlData.SelectedItem.FindControl("chkIsExpense"))
        If Not IsExpense Is Nothing Then
            If IsExpense.Checked = True Then
                txtExpense.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                txtControlUnits.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                txtActivity.Text = ""
                txtControlHours.Text = ""
                txtActivity.ReadOnly = True
                txtControlHours.ReadOnly = True
                txtExpense.ReadOnly = False
                txtControlUnits.ReadOnly = False
            Else
                txtActivity.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                txtControlHours.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                txtExpense.Text = ""
                txtControlUnits.Text = ""
                txtActivity.ReadOnly = False
                txtControlHours.ReadOnly = False
                txtExpense.ReadOnly = True
                txtControlUnits.ReadOnly = True
            End If
        End If

        ' Edit mode hides and disables Save and shows Update. lnkNew_Click switches back.
        lnkSave.Enabled = False
        lnkUpdate.Enabled = True
        lnkDelete.Enabled = True
        lnkUpdate.Visible = True
        lnkSave.Visible = False
        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
    End Sub

    ''' <summary>
    ''' Builds the lookup tables kept in session under ProjCtrl2Proj, ProjCtrl2Act, ProjCtrl2Exp and
    ''' ProjCtrl2EV. The GetItemsPC handlers wired in Page_PreRender name these keys. Which tables
    ''' load depends on the view mode and on whether the user is SUPERVISOR. The method also clears
    ''' the entry boxes and enables Save.
    ''' </summary>
    Private Sub fp_FillDataTable()
        Dim ObjDatTables As GetDataTables = Nothing
        If Session("gs_DataProvider").ToUpper = "JET" Then
            ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If
        ' Projects are listed as "id |. name", using the same " |. " separator as the employee
        ' entries built by fp_GetEmpVenWithGroups.
        ObjDatTables.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        'If Supervisor is logged in no employee security is applied.
        'in this case the control is used to display all 'active' projects and list all of it's
        'assigned employees/activities/expenses in the default ActiveGrid datatable.

        If ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            ' In employee view the project list is scoped to the employee id held in
            ' Session("ProjIdSelecte"). A non-supervisor gets projects scoped to their own user id
            ' with employee control skipped. A supervisor gets every active project.
            ObjDatTables.CurrentEmployeeID = Session("ProjIdSelecte").ToString.Trim
            Session("ProjCtrl2Proj") = ObjDatTables.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
        ElseIf Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ObjDatTables.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ObjDatTables.CurrentEmployeeID = Session("gs_UserID").ToString
            ObjDatTables.SkipEmployeeControl = True
            Session("ProjCtrl2Proj") = ObjDatTables.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
        Else
            Session("ProjCtrl2Proj") = ObjDatTables.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)

        End If

        ' A missing Session("ProjIdSelecte") is replaced by an empty string, so the ToString call
        ' in the project-control check below can run.
        If Session("ProjIdSelecte") IsNot Nothing Then
            ObjDatTables.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim
        Else
            Session("ProjIdSelecte") = String.Empty
        End If
        'the following returns "1|" if project is under control
        If mdlTimeExpense.gf_GetProjectCtrlItems(1, Session("ProjIdSelecte").ToString.Trim, Session("cnGlobal")).Trim <> "" Then
            ' Any nonblank reply counts as under control, not only "1|". This switches the
            ' component to project-control filtering for the activity and expense lists.
            ObjDatTables.ProjectControl = True
        Else
            ObjDatTables.ProjectControl = False
        End If


        ObjDatTables.GetAllEmployeeData = True

        txtExpense.Text = String.Empty
        txtActivity.Text = String.Empty
        txtEmployee.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtControlUnits.Text = String.Empty
        lnkSave.Enabled = True


        ' A non-supervisor gets activity and expense lists from the control tables, scoped to the
        ' logged-in user. Employee control is applied when Session("Allocate_EmployeeControl")
        ' holds False. A supervisor gets the full active activity and expense lists.
        If (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
            ObjDatTables.CurrentProjectID = Session("gs_UserID").ToString
            ObjDatTables.CurrentUserLoggedIn = Session("gs_UserID").ToString
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If Session("Allocate_EmployeeControl") = "False" Then
                    ObjDatTables.SkipEmployeeControl = False
                End If
            Else
                ObjDatTables.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = ObjDatTables.GetDataTable(BQWS_TableName.ControlActivity, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            Session("ProjCtrl2Exp") = ObjDatTables.GetDataTable(BQWS_TableName.ControlExpenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            ' The employee/vendor list depends only on the project box and chk_Vendor, so both
            ' branches build it the same way.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()


        Else
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            Session("ProjCtrl2Act") = ObjDatTables.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            Session("ProjCtrl2Exp") = ObjDatTables.GetDataTable(BQWS_TableName.Expenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)

        End If


    End Sub

    ''' <summary>
    ''' Runs after the event handlers, so the grid shows the data as it stands after any insert,
    ''' update or delete in this request. A new component is filtered by project or by employee
    ''' according to the view mode, sorted by Session("SortStr") and bound. Client handlers for the
    ''' lookup boxes and list buttons are attached here on every request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        If Not txtProject.Text = "" Then
            ' Session("UseProjectCtrl") is refreshed from the current project text. When the
            ' project box is blank, it keeps its previous value.
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtProject.Text.Trim, Session("cnGlobal"))
        End If

        ' Each lookup box passes GetItemsPC the session key that holds its source table. These
        ' names must match the keys filled in fp_FillDataTable, the two text-changed handlers and
        ' chk_Vendor_CheckedChanged. The browser's own autocomplete is switched off for these
        ' boxes.
        txtEmployee.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2EV',true)")
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtExpense.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Exp',true)")
        txtExpense.Attributes.Add("autocomplete", "off")
        txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Proj',true)")
        txtProject.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Act',true)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtControlHours.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlUnits.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlHours.Attributes.Add("onblur", "javascript:RatesEdited('txtControlHours');")
        txtControlUnits.Attributes.Add("onblur", "javascript:RatesEdited('txtControlUnits');")

        ' A fresh component is used, so the only filter is the ProjectID or EmployeeID set just
        ' below.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Obj_ProjCtrl2 = New EmployeeProjectData(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            Obj_ProjCtrl2 = New EmployeeProjectData(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If


        If Me.ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Obj_ProjCtrl2.ProjectID = txtProject.Text
        ElseIf Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        End If

        Dim dt_tempProjControl As DataTable = Obj_ProjCtrl2.GetEmployeeProjectData

        ' The page size is set to the row count, so every row appears on one page. With zero rows
        ' the previous page size stays, because a DataGrid page size must be at least 1.
        If dt_tempProjControl.Rows.Count <> 0 Then
            gridEmpControlData.PageSize = dt_tempProjControl.Rows.Count
        End If
        'keep sorting after postback
        If Session("SortStr") = Nothing Then
            Session("SortStr") = "ID"
        End If
        Obj_ProjCtrl2.SortString = Session("SortStr").ToString
        Dim s As String = Obj_ProjCtrl2.SortString
        ' If DataView.Sort rejects the stored expression, the exception is swallowed and the grid
        ' is not bound for this request.
        Try
            Dim dv As New DataView(dt_tempProjControl)
            dv.Sort = Obj_ProjCtrl2.SortString
            gridEmpControlData.DataSource = dv
            gridEmpControlData.DataBind()
        Catch ex As Exception

        End Try

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")
        ' The project list popup fills txtProject and sets hdn_doPostBackProject to 1. The onfocus
        ' handler on the next line then posts back for txtProject when focus returns. The
        ' view-mode branches below replace this click handler.
        imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&EmpMNGR=True&status=1&CRul=False&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
        txtProject.Attributes.Add("onfocus", "if(document.getElementById('hdn_doPostBackProject').value==1) __doPostBack('txtProject','');")
        imglstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
        imglstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")
        ' The employee popup URL depends on chk_Vendor. When checked it uses txtBx=2 and ReqObj=1;
        ' when unchecked it uses txtBx=1 with showConsultants=True. Both pass the current project
        ' text and returnPCVal().
        If chk_Vendor.Checked = True Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmployee&CRul=True&flts=False&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        ElseIf chk_Vendor.Checked = False Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmployee&CRul=True&flts=False&showConsultants=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        End If
        imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        ' In project view, the activity and expense buttons load into divFullList through
        ' GetFullList, scoped to the current project. The SkipEmployeeControl value in each query
        ' follows the role: the supervisor branch sends True for activities, the branch where
        ' Session("Allocate_EmployeeControl") is False sends False, and the remaining branch sends
        ' True.
        If Me.ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                imgLstAct.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=3&ReqObj=0&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject'),'divFullList','txtActivity',true);return false;")
                imgLstExp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=0&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject'),'divFullList','txtExpense',true);return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC='+returnPCVal()+ '&cPID='+returnValue('txtProject'),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            ElseIf Session("Allocate_EmployeeControl") = "False" Then 'This condition is when Allocate Hours and Unit is not Master
                imgLstExp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=0&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'divFullList','txtExpense',true);return false;")
                imgLstAct.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=3&ReqObj=0&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'divFullList','txtActivity',true);return false;")
                ' For non-supervisors the logged-in user id is concatenated into the popup URL on
                ' the server as cEID.
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=False&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus(); document.getElementById('hdn_doPostBackProject').value=1;")
            Else
                imgLstExp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=0&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'divFullList','txtExpense',true);return false;")
                imgLstAct.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=3&ReqObj=0&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'divFullList','txtActivity',true);return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=True&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            End If
        ElseIf Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                imgLstAct.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=23&ReqObj=0&CRul=False&flts=False&FromPC=False&PC=False&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee'),'divFullList','txtActivity',true);return false;")
                imgLstExp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=0&CRul=False&flts=False&FromPC=False&PC=False&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee'),'divFullList','txtExpense',true);return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC=False' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus(); document.getElementById('hdn_doPostBackProject').value=1;")
            Else
                imgLstAct.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=23&ReqObj=0&CRul=False&flts=False&FromPC=True&SkipEmployeeControl=True&cEID=" & Session("gs_UserID") & "' + '&PC='+returnPCVal(),'divFullList','txtActivity',true);return false;")
                imgLstExp.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=0&CRul=False&flts=False&FromPC=True&FromPC=True&cEID=" & Session("gs_UserID") & "' + '&PC='+returnPCVal(),'divFullList','txtExpense',true);return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=True&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")

            End If
            ' The delete confirmation is attached only in employee view while a row is selected.
            ' Otherwise the attribute is removed, and Delete posts back without asking.
            If gridEmpControlData.SelectedIndex <> -1 Then
                lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
            Else
                lnkDelete.Attributes.Remove("onclick")
            End If
        End If


    End Sub


    ''' <summary>
    ''' Writes the edited values to the row named by lineid. The guards match Save, plus a required
    ''' lineid: security, Update enabled, employee and project present, and valid dates. Any failed
    ''' guard returns silently.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click

        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
        If Not lnkUpdate.Enabled Then Exit Sub

        If lineid.Value.Length = 0 Then Exit Sub

        If txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then Exit Sub
        If (TxtStartDate.Text.Trim <> "" AndAlso Not IsDate(TxtStartDate.Text)) OrElse (TxtEndDate.Text.Trim <> "" AndAlso Not IsDate(TxtEndDate.Text)) Then Exit Sub

        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        Obj_ProjCtrl2.ExpenseID = txtExpense.Text
        Obj_ProjCtrl2.ActivityID = txtActivity.Text
        Obj_ProjCtrl2.LineID = lineid.Value
        ' IIf evaluates both branches and returns Object. A blank box gives 0.0, while text such
        ' as "7.5" is converted to 7.5 when assigned. Unlike Save, blank amounts are written as 0
        ' here instead of being left unset.
        Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, 0.0)
        Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, 0.0)

        Dim strStartDate As String
        Dim strEndDate As String
        'Convert Dates
        If TxtStartDate.Text.Trim = "" Then
            strStartDate = ""
        Else
            ' Dates are converted exactly as in lnkSave_Click: parsed in the current culture and
            ' rebuilt from day, month and year.
            strStartDate = gf_ConvertDateToString(CDate(TxtStartDate.Text).Day, CDate(TxtStartDate.Text).Month, CDate(TxtStartDate.Text).Year)
        End If

        If TxtEndDate.Text.Trim = "" Then
            strEndDate = ""
        Else
            strEndDate = gf_ConvertDateToString(CDate(TxtEndDate.Text).Day, CDate(TxtEndDate.Text).Month, CDate(TxtEndDate.Text).Year)
        End If

        Obj_ProjCtrl2.StartDate = strStartDate
        Obj_ProjCtrl2.EndDate = strEndDate

        ' The group flags follow the same hidden-field rule as Save, and each is set only when its
        ' box has text.
        If txtEmployee.Text <> "" Then
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = -1
            Else
                Obj_ProjCtrl2.IsEmpGroup = 0
            End If
        End If

        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsGroup = -1
            Else
                Obj_ProjCtrl2.IsGroup = 0
            End If
        End If

        If txtExpense.Text <> "" Then
            If hdnExpense.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsExpGroup = -1
            Else
                Obj_ProjCtrl2.IsExpGroup = 0
            End If
        End If

        ' After a successful update, the amounts, activity, expense and lineid are cleared.
        ' Another Update click then exits at the lineid check until a row is selected again.
        If Obj_ProjCtrl2.UpdateRecord(False) Then
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtActivity.Text = String.Empty
            txtExpense.Text = String.Empty
            lineid.Value = ""
        End If
        ' The confirmation alert and the log entry run whatever the update's outcome.
        Page.ClientScript.RegisterStartupScript(Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)
    End Sub

    ''' <summary>
    ''' Returns to add mode. All four id and amount boxes are unlocked and cleared, Update is hidden
    ''' and disabled, Delete is disabled, and Save is shown and enabled. Employee, project and dates
    ''' stay. Security is not checked here, but lnkSave_Click checks it again before inserting.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        lnkUpdate.Enabled = False
        txtActivity.ReadOnly = False
        txtControlHours.ReadOnly = False
        txtExpense.ReadOnly = False
        txtControlUnits.ReadOnly = False
        lnkDelete.Enabled = False
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty
        lnkUpdate.Visible = False
        lnkSave.Visible = True
        lnkSave.Enabled = True

    End Sub

    ''' <summary>
    ''' Deletes the row named by lineid. It requires Delete to remain enabled after the security
    ''' check and a non-empty lineid. On success the entry boxes, including the employee, are
    ''' cleared and Update is disabled. The log entry is written either way.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
        If Not lnkDelete.Enabled Then Exit Sub

        If lineid.Value.Length = 0 Then Exit Sub

        Obj_ProjCtrl2.LineID = lineid.Value
        If Obj_ProjCtrl2.DeleteRecord Then
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtExpense.Text = String.Empty
            lnkUpdate.Enabled = False
        End If
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Delete", txtProject.Text)
    End Sub


    ''' <summary>
    ''' In project view, rebuilds the employee, activity and expense lookups for the newly entered
    ''' project and sets Session("UseProjectCtrl") from the control check. Focus moves to the
    ''' employee box in either view. ddViewBy_SelectedIndexChanged also calls this with Nothing
    ''' arguments.
    ''' </summary>
    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged
        If Me.ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
            Dim ObjDatTables As GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
            End If

            ObjDatTables.CurrentProjectID = txtProject.Text.Trim
            'the following returns "1|" if project is under control
            If mdlTimeExpense.gf_GetProjectCtrlItems(1, txtProject.Text.Trim, Session("cnGlobal")).Trim <> "" Then
                ObjDatTables.ProjectControl = True
                Session("UseProjectCtrl") = True
            Else
                ObjDatTables.ProjectControl = False
                Session("UseProjectCtrl") = False
            End If

            ObjDatTables.GetAllEmployeeData = True

            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlUnits.Text = String.Empty
            ' Save is enabled only when ViewState("AllowAddNew") is True.
            ' AllocateHrsAndUnitsSecurity sets that value for supervisors.
            If ViewState("AllowAddNew") = True Then
                lnkSave.Enabled = True
            Else
                lnkSave.Enabled = False
            End If

            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            ' A non-supervisor gets activity and expense lists from the control tables scoped to
            ' the new project and the logged-in user. A supervisor gets the full active lists.
            If (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                ObjDatTables.CurrentProjectID = txtProject.Text.Trim
                ObjDatTables.CurrentUserLoggedIn = Session("gs_UserID").ToString
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    If Session("Allocate_EmployeeControl") = "False" Then
                        ObjDatTables.SkipEmployeeControl = False
                    End If
                Else
                    ObjDatTables.SkipEmployeeControl = True
                End If
                Session("ProjCtrl2Act") = ObjDatTables.GetDataTable(BQWS_TableName.ControlActivity, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
                Session("ProjCtrl2Exp") = ObjDatTables.GetDataTable(BQWS_TableName.ControlExpenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            Else
                Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
                Session("ProjCtrl2Act") = ObjDatTables.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
                Session("ProjCtrl2Exp") = ObjDatTables.GetDataTable(BQWS_TableName.Expenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            End If
        End If
        txtEmployee.Focus()

    End Sub


    ''' <summary>
    ''' Stores only the clicked column's sort expression, with no direction, so clicking the same
    ''' column again gives the same order. Page_PreRender applies it.
    ''' </summary>
    Protected Sub gridEmpControlData_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmpControlData.SortCommand
        Session("SortStr") = e.SortExpression.ToString
    End Sub

    ''' <summary>
    ''' Switching the view runs the matching text-changed handler, so the lookup tables are rebuilt
    ''' for the new mode.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        If Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee_TextChanged(Nothing, Nothing)
        ElseIf Me.ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject_TextChanged(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Builds seven permission flags, indexes 0 to 6, and applies them to buttons and state. A
    ''' supervisor gets every flag as 1, AllowAddNew True and employee control True, then returns
    ''' without touching any button. For other users the flags come from the security settings
    ''' string.
    ''' </summary>
    Private Sub AllocateHrsAndUnitsSecurity(ByVal UID As String)

        Dim SecurityArr(6) As Byte
        Dim i As Short
        ' Every flag starts at 1. The string "1" converts to the Byte 1, so any position the
        ' settings string does not cover counts as allowed.
        For i = 0 To SecurityArr.Length() - 1
            SecurityArr(i) = "1"
        Next
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            SecurityArr(0) = 1
            SecurityArr(1) = 1
            SecurityArr(2) = 1
            SecurityArr(3) = 1
            SecurityArr(4) = 1
            SecurityArr(5) = 1
            SecurityArr(6) = 1
            ViewState("AllowAddNew") = True
            Session("Allocate_EmployeeControl") = True
            Exit Sub
        End If

        Dim Settings As String = gf_GetSecuritySettings(54, UID, Session("cnGlobal"), True, False)

        ' Empty fields between separators become 1. Replace works left to right without overlap,
        ' so one pass turns "|||" into "|1||". For example, "0||||1" becomes "0|1||1|1" after one
        ' pass and "0|1|1|1|1" after two. Three passes cover longer runs.
        Settings = Settings.Replace("||", "|1|")
        Settings = Settings.Replace("||", "|1|")
        Settings = Settings.Replace("||", "|1|")

        Dim counter As Short
        Try
            ' A leading "|" is removed together with the last character: Mid from 2 for Length-2
            ' characters turns "|1|0|" into "1|0".
            If Left(Settings, 1) = "|" Then
                Settings = Mid(Settings, 2, Settings.Length - 2)
            End If
            ' Reads every second character, so flags must be single characters separated by "|".
            ' For example, "1|0" sets flag 0 to 1 and flag 1 to 0. Past index 6, the assignments
            ' throw and the inner Try blocks swallow them, so only the first seven flags count.
            For i = 0 To Len(Trim(Settings)) - 1 Step 2
                Try
                    ' Each slot is reset to 1 before the character is converted. A character that
                    ' fails to convert to Byte therefore leaves the slot allowed.
                    SecurityArr(counter) = "1"

                Catch
                End Try
                Try
                    SecurityArr(counter) = Settings.Substring(i, 1)
                Catch


                End Try

                counter = counter + 1

            Next
        Catch ex As Exception

        End Try

        ' Flags take effect only when Session("gb_SecurityOn") is True. Otherwise no button is
        ' disabled and the employee-control session value is left as it was. A 0 in the first flag
        ' ends the response.
        If Session("gb_SecurityOn") = True Then
            If SecurityArr(0) = 0 Then 'Access
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()

            End If

            If SecurityArr(1) = 0 Then 'New
                lnkNew.Enabled = False
                lnkSave.Enabled = False
                ViewState("AllowAddNew") = False
            End If

            If SecurityArr(2) = 0 Then 'Edit
                lnkUpdate.Enabled = False
            End If

            If SecurityArr(3) = 0 Then 'Delete
                lnkDelete.Enabled = False
            End If

            If SecurityArr(4) = 0 Then 'Print
                lnkPrint.Enabled = False
            End If

            If SecurityArr(5) = 0 Then


            End If

            ' Stored as a Boolean. Elsewhere it is compared with the string "False", which late
            ' binding converts for the comparison.
            If SecurityArr(6) = 0 Then 'Employee Control
                Session("Allocate_EmployeeControl") = False
            Else
                Session("Allocate_EmployeeControl") = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the employee/vendor lookup for the new checkbox state. Page_PreRender also switches
    ''' the employee popup URL to match.
    ''' </summary>
    Protected Sub chk_Vendor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Vendor.CheckedChanged

        Dim ObjDatTables As GetDataTables = Nothing
        If Session("gs_DataProvider").ToUpper = "JET" Then
            ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If

        Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
    End Sub

    ''' <summary>
    ''' Builds a provider-specific query that lists active employees as "id |. first last |. VEN" or
    ''' "|. EMP" (VEN when IsSub is -1), united with employee groups as "id |. name |. IsGroup".
    ''' When the project is under control and has ProjectControl rows with ControlType 1, employees
    ''' are limited to those ControlIDs. Callers store the result under Session("ProjCtrl2EV").
    ''' </summary>
    Private Function fp_GetEmpVenWithGroups() As DataTable
        Dim strSql As String
        Dim isUnderCtrl As Boolean
        Dim strcount As String = String.Empty
        strSql = ""

        isUnderCtrl = gf_IsProjectControlON(txtProject.Text.Trim, Session("cnGlobal"))

        ' The count is taken only when the project box has text and control is on; otherwise
        ' strcount becomes "0" and no restriction is added. Quotes in the project id are doubled
        ' before it goes into the SQL text.
        If txtProject.Text.Trim <> String.Empty And isUnderCtrl Then
            strcount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & txtProject.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal"))
        Else
            strcount = 0
        End If

        If chk_Vendor.Checked = "True" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' The Access form uses iif and isnull to turn missing names into empty strings.
                ' The SQL form below uses ISNULL and CASE to do the same.
                strSql = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' ))"
                If strcount <> "0" Then
                    strSql = strSql & " AND EmployeeID IN("
                    strSql = strSql & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"

                    strSql = strSql & ") "
                End If
                strSql = strSql & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "

            ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                strSql = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' ))"
                If strcount <> "0" Then
                    strSql = strSql & " AND EmployeeID IN("
                    strSql = strSql & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    strSql = strSql & ") "
                End If
                strSql = strSql & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "

            End If
        ElseIf chk_Vendor.Checked = "False" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' With vendors unchecked, an employee is kept when IsSub is 0 or null, or when
                ' VendorType is not 0 or is null. Groups with IsVendorGroup -1 are excluded.
                strSql = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & " OR VendorType IS NULL)))) "

                If strcount <> "0" Then
                    strSql = strSql & " AND EmployeeID IN("
                    strSql = strSql & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    strSql = strSql & ") "
                End If

                strSql = strSql & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "

            ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                strSql = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'')  + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & 0 & " OR VendorType IS NULL)))) "
                If strcount <> "0" Then
                    strSql = strSql & " AND EmployeeID IN("
                    strSql = strSql & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    strSql = strSql & ") "
                End If

                strSql = strSql & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "

            End If
        End If

        Return gf_GetDataTable(Session("cnGlobal"), strSql, 0, 10, Session("MaximumRecords"), True)

    End Function

    ''' <summary>
    ''' In employee view, rebuilds the project, activity and expense lookups for the entered
    ''' employee and clears the project and entry boxes. Save follows ViewState("AllowAddNew"), as
    ''' in txtProject_TextChanged. Supervisors get every active project; other users get projects
    ''' scoped to their own user id.
    ''' </summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmployee.TextChanged
        If Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Dim ObjDatTables As GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                ObjDatTables = New GetDataTables(Session("cnGlobal"), Global.WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
            End If
            ObjDatTables.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ObjDatTables.CurrentEmployeeID = txtEmployee.Text.Trim
            ObjDatTables.SkipEmployeeControl = True
            ObjDatTables.GetAllEmployeeData = True

            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtProject.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlUnits.Text = String.Empty
            If ViewState("AllowAddNew") = True Then
                lnkSave.Enabled = True
            Else
                lnkSave.Enabled = False
            End If

            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            If (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                ObjDatTables.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                ObjDatTables.CurrentEmployeeID = Session("gs_UserID").ToString
                ObjDatTables.SkipEmployeeControl = True
                Session("ProjCtrl2Proj") = ObjDatTables.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            Else
                Session("ProjCtrl2Proj") = ObjDatTables.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)
            End If
            ObjDatTables.CurrentProjectID = txtEmployee.Text.Trim

            ' For non-supervisors the component is scoped to the logged-in user id, and employee
            ' control is applied when Session("Allocate_EmployeeControl") holds False. Supervisors
            ' skip employee control.
            If (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                ObjDatTables.CurrentProjectID = Session("gs_UserID").ToString
                If Session("Allocate_EmployeeControl") = "False" Then
                    ObjDatTables.SkipEmployeeControl = False
                End If
            Else
                ObjDatTables.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = ObjDatTables.GetDataTable(BQWS_TableName.ControlActivity, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            Session("ProjCtrl2Exp") = ObjDatTables.GetDataTable(BQWS_TableName.ControlExpenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)

        End If
    End Sub

    ''' <summary>
    ''' Opens the allocation report that matches the view mode. If the mode matches neither label,
    ''' nothing happens.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If Me.ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Makes panelmain2 visible as a block and places the grid 208 pixels from the top.
    ''' </summary>
    Private Sub fp_SetControlLoc()
        panelmain2.Style("visibility") = "visible"
        panelmain2.Style("display") = "block"
        gridEmpControlData.Style("top") = "208px"
    End Sub

End Class
