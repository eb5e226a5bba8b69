' Handles the page load for allocating hours and units. Each request first checks the session and
' the allocate permission, and stops the response if either check fails. It then creates the
' shared employee-project data object if none exists yet and resets the view-state totals. On the
' first request it fills the combos and saved settings, and can switch to employee view from the
' query string. Later steps run on every request: they save the calendar settings, set focus, and
' react to two posted values, one updating predecessor tasks and one copying budget lines into
' EmployeeProjectData.
Imports WebSuite.BQWS_EmployeeProjectData
Imports WebSuite.BQENUMS
Imports System.Math
Imports System.Exception

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

    Private Property lblExpense As Object
#Region " Page Load - Includes variable declaration for Cache Data "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the stored session ID differs from the current one, the expiry message is written
        ' and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A False permission flag ends the response the same way, before any data object is
        ' created.
        If Session("MainSecurity_AllocateHoursAndUnits") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Obj_ProjCtrl2 Is Nothing Then
            ' The "JET" provider, in any letter case, maps to MSAccess; any other provider value
            ' maps to SQL.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_ProjCtrl2 = New EmployeeProjectData(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                Obj_ProjCtrl2 = New EmployeeProjectData(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
        End If

        gp_AddGlobalClientVar(Page)
        ' This runs on every request, postbacks included, so Actualhours, Scheduledhours and Week1
        ' to Week7 are zero at the start of each load.
        fp_ResetViewstates()

        If Not Page.IsPostBack Then

            ' The autocomplete setting is read from stored settings only once per session, then
            ' reused from Session.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").toupper))

            fp_fillPriorityCombo()

            fp_AllocateHrsAndUnitsSecurity(CType(Session("gs_UserID"), String))
            fp_FillDataTable()

            fp_ControlAttributes()
            ' The labels must be in ddViewBy before the query-string branch below selects the
            ' employee entry.
            fp_AddDropdownItems()
            chk_Conflict.Checked = gf_GetSettings(Session("cnGlobal"), "CHECK_CONFLICT_ALLOCATE", "0", True, Session("gs_UserID").toupper)
            chk_Vendor.Checked = gf_GetSettings(Session("cnGlobal"), "CHECK_SHOW_VENDOR_ALLOCATE", "0", True, Session("gs_UserID").toupper)
            If chk_Vendor.Checked = True Then
                ' The handler is called directly so a saved "show vendor" setting takes effect on
                ' first display.
                chk_Vendor_CheckedChanged(Nothing, Nothing)
            End If
            txtPeriodIncluding.Text = Now.Date
            fp_GetCalViewUserSettings()
            Me.ViewState.Item("AllocationViewMode") = "New"
            fp_ImplementCustomLabels()
            ' A request with FromEmployee=True prefills the employee box and switches the view to
            ' employee by calling the change handler directly.
            If Not Request.QueryString("FromEmployee") Is Nothing Then
                If Request.QueryString("FromEmployee") = "True" Then
                    txtEmployee.Text = Request.QueryString("EmployeeID")
                    ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString
                    ddViewBy_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If

        Else
            postback.Value = 1
        End If

        fp_SaveCalViewUserSettings()
        Session("ViewbyReturn") = ddViewBy.Text

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject.Focus()
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee.Focus()
        End If

        ' Comparing a string with Nothing in VB treats Nothing as empty, so a missing field and an
        ' empty one both skip this block.
        If Request.Form("hid_UpdateDependentTasks") <> Nothing Then

            If Request.Form("hid_UpdateDependentTasks") = "1" Then
                fp_ChangePredecessorTask()
            End If

        End If

        ImgNotifications.Visible = False
        If Request.Form(postEventArgumentID) IsNot Nothing Then
            ' The event argument is upper-cased first, so "GetBudgetedHours" also triggers the
            ' budget copy for the current project and budget ID.
            If Request.Form(postEventArgumentID).ToUpper = "GETBUDGETEDHOURS" Then
                fp_getBudgetedHrsToEmpProjData(txtProject.Text, hdnAssociatedBudgetID.Value)
            End If
        End If

        ' For example, a pattern of "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy" after the next
        ' line.
        currentDateCulture.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateCulture.Value = currentDateCulture.Value.Replace("yyyy", "yy")

    End Sub

    ''' <summary>
    ''' Reads a budget's expense and activity lines and inserts each one as a new
    ''' EmployeeProjectData row for the given project.
    ''' </summary>
    Private Sub fp_getBudgetedHrsToEmpProjData(ByVal strProjectID As String, ByVal lsBudgetID As String)
        Dim odbdaBudgetedData As OleDbDataAdapter = Nothing
        Dim odtEmployeeData As DataTable = Obj_ProjCtrl2.GetEmployeeProjectData
        Dim sSelectBudgetedData As String = String.Empty
        Dim drNewBudgetRow As DataRow = Nothing
        Dim dr As IDataReader = Nothing
        Dim oCommandBuilder As OleDbCommandBuilder
        Dim isExpense As Integer = 0
        Dim bdtEmpOrGrp As String
        ' Single quotes are doubled so the ID stays inside the quoted SQL literal, for example a'b
        ' becomes a''b.
        Dim sSafeBudgetID As String = Replace(lsBudgetID, "'", "''")
        Try
            ' Expense lines carry IsExpense '-1' and activity lines carry '0'. UNION also drops
            ' rows that are identical across both parts.
            sSelectBudgetedData = "SELECT BudgetExpense.BEUnits AS Units, BudgetExpense.EmployeeID AS EmployeeID, " & _
                  "BudgetExpense.EGID as EGID, BudgetExpense.ExpID AS ID,BudgetExpense.BEDescription AS Description, " & _
                  " '-1' AS IsExpense,  BudgetExpense.EGID  as EG, BudgetExpense.XGID as GID FROM Budget INNER  JOIN " & _
                  "BudgetExpense ON Budget.BudgetID = BudgetExpense.BudgetID where  BudgetExpense.BudgetID='" & sSafeBudgetID & "' UNION " & _
                   "SELECT BudgetActivity.BAHours AS Units, BudgetActivity.EmployeeID AS EmployeeID, " & _
                   "BudgetActivity.EGID as EGID, BudgetActivity.ActivityID AS ID, BudgetActivity.BADescription AS Description, " & _
                   " '0' AS IsExpense, BudgetActivity.EGID as EG, BudgetActivity.AGID as GID  FROM Budget INNER JOIN " & _
                   "BudgetActivity ON Budget.BudgetID =  BudgetActivity.BudgetID where BudgetActivity.BudgetID='" & sSafeBudgetID & "';"
            ' WHERE 1=2 returns no rows. The adapter is used only for the table schema, which the
            ' command builder needs to generate the insert command.
            odbdaBudgetedData = New OleDbDataAdapter("Select * FROM EmployeeProjectData WHERE 1=2", CType(Session("CnGlobal"), OleDbConnection))
            oCommandBuilder = New OleDbCommandBuilder(odbdaBudgetedData)
            odbdaBudgetedData.InsertCommand = oCommandBuilder.GetInsertCommand
            oCommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
            oCommandBuilder = Nothing
            dr = gf_ExecuteReader(sSelectBudgetedData, Session("cnGlobal"))
            While dr.Read
                ' A non-blank EmployeeID makes an employee row, flag 0. A blank one takes EGID as
                ' a group, flag -1. Despite its name, isExpense holds the employee-group flag
                ' here; the expense flag comes from the query column.
                If dr("EmployeeID").ToString.Trim <> String.Empty Then
                    isExpense = 0
                    bdtEmpOrGrp = "EmployeeID"
                Else
                    isExpense = -1
                    bdtEmpOrGrp = "EGID"
                End If

                drNewBudgetRow = odtEmployeeData.NewRow
                drNewBudgetRow.Item("LineID") = Guid.NewGuid
                drNewBudgetRow.Item("EmployeeID") = dr(bdtEmpOrGrp)
                drNewBudgetRow.Item("IsEmployeeGroup") = isExpense
                drNewBudgetRow.Item("ProjectID") = strProjectID
                ' Appending "" turns a null ID into an empty string, so a missing item ID falls
                ' back to the group ID GID and sets IsItemGroup to -1.
                If (dr("ID") & "") = "" Then
                    drNewBudgetRow.Item("ID") = dr("GID")
                    drNewBudgetRow.Item("IsItemGroup") = -1
                Else
                    drNewBudgetRow.Item("ID") = dr("ID")
                    drNewBudgetRow.Item("IsItemGroup") = 0
                End If
                drNewBudgetRow.Item("Units") = dr("Units")
                drNewBudgetRow.Item("IsExpense") = dr("IsExpense")
                drNewBudgetRow.Item("Description") = dr("Description")
                odtEmployeeData.Rows.Add(drNewBudgetRow)
                ' Only rows in the Added state are sent. By default the adapter accepts changes
                ' after a successful update, so each pass inserts just the row added in that pass.
                odbdaBudgetedData.Update(odtEmployeeData.Select(Nothing, Nothing, DataViewRowState.Added))
            End While
            dr.Close()
        Catch ex As Exception
            ' An exception stops the loop, but rows already inserted stay in the database and in
            ' the table.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closes the reader when an exception skipped the normal close.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
    End Sub

    Private Sub fp_AddDropdownItems()
        Try
            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
            ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0").ToString
            ddViewByCalView.Items.Add(Session("gs_Project_CusLabels_0") & ", Hours")
            ddViewByCalView.Items.Add(Session("gs_Project_CusLabels_0") & ", Amounts")
            ddViewByCalView.Items.Add(Session("gs_Employee_CusLabels_0") & ", Hours")
            ddViewByCalView.Items.Add(Session("gs_Employee_CusLabels_0") & ", Amounts")
            ddViewByCalView.SelectedValue = Session("gs_Project_CusLabels_0") & ", Hours"
            ddMode.Items.Add("Distributive View")
            ' "Smart View" is offered only when the provider is exactly "SQL", in any letter case,
            ' and it sits between the other two modes.
            If Session("gs_DataProvider").ToUpper = "SQL" Then ddMode.Items.Add("Smart View")
            ddMode.Items.Add("Start Week View")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Zeroes the hour and seven weekly totals held in view state.
    ''' </summary>
    Private Sub fp_ResetViewstates()
        Me.ViewState.Item("Actualhours") = 0
        Me.ViewState.Item("Scheduledhours") = 0
        Me.ViewState.Item("Week1") = 0
        Me.ViewState.Item("Week2") = 0
        Me.ViewState.Item("Week3") = 0
        Me.ViewState.Item("Week4") = 0
        Me.ViewState.Item("Week5") = 0
        Me.ViewState.Item("Week6") = 0
        Me.ViewState.Item("Week7") = 0
    End Sub
#End Region


End Class
End Namespace
