' Serves a pop-up dialog that takes the project or employee ID held in Session("ProjIdSelecte")
' and hands it, with a target picked from one drop-down, to ProjectControl_Clone. The drop-down
' holds either groups (PopulateGroups) or active individual IDs (PopulateEmployeeProject), and
' toggling chkGroup swaps between them. Session keys Viewby, ChkGroup and ControlType are compared
' against the session custom labels to choose titles, queries, the target property and whether
' Clone or EClone runs. Session("gs_DataProvider") selects Access ("JET") or SQL Server for both
' the SQL syntax and the DatabaseType set on each helper object.
Imports System.Web
Imports WebSuite.BQWebSuite_ProjectControl
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.Page
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Environment
Partial Class Project_frmProjEmpCopyToDialog
    Inherits System.Web.UI.Page

    Private MaximumRecords As Integer
    Private ProjCtrl_Dt As DataTable

    ''' <summary>
    ''' Scratch table shared by both populate methods; each Finally sets it back to Nothing after
    ''' binding, so it holds nothing between requests.
    ''' </summary>
    Dim dt_Table As DataTable
    ''' <summary>
    ''' Created lazily in either populate method, with DatabaseType taken from the session provider
    ''' the same way as the clone object in fp_Save.
    ''' </summary>
    Dim _obj_DL_ProjCtrl As DL_ProjectControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the live SessionID means the session was lost or never set
        ' up; Response.End stops all further processing of the request.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Runs on every request, including postbacks, so titles follow the current checkbox state
        ' before any CheckedChanged handler overwrites lblGroupName.
        fp_CheckPageTitle()
        ' The list is filled only on the first request; on postbacks its items come back from view
        ' state. If Viewby matches neither label, the list starts empty.
        If Not Me.Page.IsPostBack Then
            If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
                Me.ddProjectGroup.DataTextField = "PGID"
                Me.ddProjectGroup.DataValueField = "ID"
                PopulateGroups()
            ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
                Me.ddProjectGroup.DataTextField = "EGID"
                Me.ddProjectGroup.DataValueField = "ID"
                PopulateGroups()
            End If
        End If

    End Sub

    Public Sub fp_CheckPageTitle()
        Try
            ' Each Case compares Viewby with a session label and the first match wins. Any
            ' exception, such as ToString on a missing label, is swallowed and leaves the title as
            ' it was.
            Select Case Session("Viewby")
                Case Session("gs_Employee_CusLabels_0")
                    Me.Page.Title = " Copy " & Session("gs_Employee_CusLabels_0").ToString & " Control"
                    Me.lblTitle.Text = " Copy " & Session("gs_Employee_CusLabels_0").ToString & " Control"
                    If Me.chkGroup.Checked Then
                        Me.lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString & " / " & Session("VNDRCustonLabel").ToString & " Group"
                    Else
                        Me.lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString & " / " & Session("VNDRCustonLabel").ToString
                    End If

                Case Session("gs_Project_CusLabels_0")
                    Me.Page.Title = " Copy " & Session("gs_Project_CusLabels_0").ToString & " Control"
                    Me.lblTitle.Text = " Copy " & Session("gs_Project_CusLabels_0").ToString & " Control"
                    If Me.chkGroup.Checked Then
                        Me.lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString & " Group"
                    Else
                        Me.lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString
                    End If
            End Select
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Which table is queried is decided by Session("ChkGroup"), not by Viewby; Viewby only picks
    ''' which column the list shows as text.
    ''' </summary>
    Private Sub PopulateGroups()
        If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
            Me.ddProjectGroup.DataTextField = "PGID"
            Me.ddProjectGroup.DataValueField = "ID"
        ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
            Me.ddProjectGroup.DataTextField = "EGID"
            Me.ddProjectGroup.DataValueField = "ID"
        End If
        If _obj_DL_ProjCtrl Is Nothing Then
            _obj_DL_ProjCtrl = New DL_ProjectControl
            ' ToUpper is called directly on the session value, so gs_DataProvider must be set
            ' before this runs.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
            Else
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
            End If
        End If

        Dim strSelect As String = String.Empty
        Me.dt_Table = New DataTable

        ' Jet SQL has no two-argument isnull, so the Access branch uses iif(isnull(x),'',x), while
        ' SQL Server uses isnull(x,''). Either way a group with PGID "A1" and no name gets an ID
        ' of "A1 |. ".
        If Session("gs_DataProvider").ToUpper = "JET" Then
            ' If ChkGroup is neither "Project" nor "Employee", strSelect stays empty and that
            ' empty text is what gets sent to gf_GetDataTable.
            Select Case Session("ChkGroup")
                Case "Project"
                    strSelect = "SELECT PGID,PGID +' |. '+ iif(isnull(PGName),'',PGName) as ID From ProjectGroup"

                Case "Employee"
                    strSelect = "SELECT EGID,EGID +' |. '+ iif(isnull(EGName),'',EGName) as ID FROM EmployeeGroup"
            End Select
        Else
            Select Case Session("ChkGroup")
                Case "Project"
                    strSelect = "SELECT PGID,PGID +' |. '+ isnull(PGName,'') as ID From ProjectGroup"
                Case "Employee"
                    strSelect = "SELECT EGID,EGID +' |. '+ isnull(EGName,'') as ID FROM EmployeeGroup"
            End Select
        End If

        Me.dt_Table = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), strSelect, _
                                              1, 100, HttpContext.Current.Session("MaximumRecords"), True)



        Dim dv_Grid As System.Data.DataRow = Nothing
        Try
            If dt_Table Is Nothing = False Then
                ' A blank row is put first so nothing is picked by default; only column 0 is set,
                ' so its ID value is DBNull. fp_Save treats the blank text as no selection.
                If Me.dt_Table.Rows.Count > 0 Then
                    dv_Grid = Me.dt_Table.NewRow
                    dv_Grid.BeginEdit()
                    dv_Grid(0) = ""
                    dv_Grid.EndEdit()
                    dt_Table.Rows.InsertAt(dv_Grid, 0)
                End If
                ' Binding happens even when the table has no rows, which clears the list.
                Me.ddProjectGroup.DataSource = dt_Table
                ddProjectGroup.DataBind()
            End If
        Catch ex As Exception

        Finally
            If Not Me.dt_Table Is Nothing Then
                Me.dt_Table = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' This handler runs after Page_Load on the postback, so its label text replaces the one
    ''' fp_CheckPageTitle set.
    ''' </summary>
    Protected Sub chkGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGroup.CheckedChanged
        If chkGroup.Checked = True Then
            PopulateGroups()
            If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
                Me.lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString & " Groups"
            ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
                Me.lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString & " Groups"
            End If
        ElseIf chkGroup.Checked = False Then
            PopulateEmployeeProject()
            If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
                Me.lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString
            ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
                Me.lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString
                ' The employee being copied is taken out of its own target list. Remove(String)
                ' matches an item whose text and value both equal the ID, which holds here because
                ' PopulateEmployeeProject binds ID to both.
                If Session("ProjIdSelecte") IsNot Nothing Then
                    Me.ddProjectGroup.Items.Remove(Session("ProjIdSelecte").ToString)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the list with individual IDs. Projects come only when ProjectStatus is 'Active' and
    ''' exclude the source project in SQL. Employees come only when Status is 'Active', and the
    ''' caller removes the source afterwards.
    ''' </summary>
    Private Sub PopulateEmployeeProject()
        Me.ddProjectGroup.DataTextField = "ID"
        Me.ddProjectGroup.DataValueField = "ID"

        If _obj_DL_ProjCtrl Is Nothing Then
            _obj_DL_ProjCtrl = New DL_ProjectControl
            If Session("gs_DataProvider").ToUpper = "JET" Then
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
            Else
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
            End If
        End If

        Dim strSQL As String = String.Empty
        Me.dt_Table = New DataTable

        If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
            ' Apostrophes are doubled before concatenation, so a source ID of O'Neil becomes
            ' 'O''Neil' inside the literal.
            strSQL = "SELECT ProjectID  AS ID FROM PROJECT   WHERE (ProjectID <>'" & Replace(CStr(Session("ProjIdSelecte")), "'", "''") & "' AND ProjectStatus = 'Active')"
        ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
            strSQL = "SELECT EmployeeID  as ID FROM Employee WHERE (Status = 'Active')"
        End If

        Me.dt_Table = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), strSQL, _
                                              1, 100, HttpContext.Current.Session("MaximumRecords"), True)
        If Me.dt_Table IsNot Nothing Then
            ' When no rows come back, the method returns before rebinding, so the drop-down keeps
            ' whatever items it already had.
            If Me.dt_Table.Rows.Count = 0 Then
                Exit Sub
            End If
        End If
        Dim dv_Grid As System.Data.DataRow = Nothing
        Try
            If dt_Table Is Nothing = False Then
                If Me.dt_Table.Rows.Count > 0 Then
                    dv_Grid = Me.dt_Table.NewRow
                    dv_Grid.BeginEdit()
                    dv_Grid(0) = ""
                    dv_Grid.EndEdit()
                End If
                ' Because empty results returned above, dv_Grid is always set by the time this
                ' insert runs.
                dt_Table.Rows.InsertAt(dv_Grid, 0)
                Me.ddProjectGroup.DataSource = dt_Table
                ddProjectGroup.DataBind()
            End If
        Catch ex As Exception

        Finally
            If Me.dt_Table Is Nothing = False Then
                Me.dt_Table = Nothing
            End If
        End Try


    End Sub

    Private Sub fp_Save()
        ' An empty selection is the blank first row. The message is chosen by ChkGroup, and
        ' nothing is cloned.
        If Me.ddProjectGroup.Text.Trim = "" Then
            If Session("ChkGroup") = "Employee" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select Employee/Group ID.'); </script>")
            ElseIf Session("ChkGroup") = "Project" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select Project/Group ID.'); </script>")
            End If
            Exit Sub
        End If
        ' The clone object receives the session connection string directly, unlike the populate
        ' methods, which pass cnGlobal to gf_GetDataTable.
        Dim _ProjectControl_Clone As ProjectControl_Clone = New ProjectControl_Clone(Session("gs_ConnectString"))
        If Session("gs_DataProvider").ToUpper = "JET" Then
            _ProjectControl_Clone.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            _ProjectControl_Clone.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
        End If

        ' ControlType decides whether the chosen item's text becomes ProjectGroupID or
        ' EmployeeGroupID. That text is PGID/EGID in group mode or the plain ID otherwise. Both
        ' branches need a non-empty list and a non-blank source ID, and they exit silently when
        ' the list is empty.
        If Session("ControlType") = "ProjectControl" Then
            If Not Me.ddProjectGroup.Items Is Nothing And Me.ddProjectGroup.Items.Count > 0 Then
                If Session("ProjIdSelecte") Is Nothing Then
                    Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select ID in Project/Employee Screen.'); </script>")
                    Exit Sub
                ElseIf Session("ProjIdSelecte").ToString.Trim.Length = 0 Then
                    Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select ID in Project/Employee Screen.'); </script>")
                    Exit Sub
                Else
                    _ProjectControl_Clone.ProjectGroupID = ddProjectGroup.SelectedItem.Text
                End If
            Else
                Exit Sub
            End If
        ElseIf Session("ControlType") = "EmployeeControl" Then
            If Not Me.ddProjectGroup.Items Is Nothing And Me.ddProjectGroup.Items.Count > 0 Then
                If Session("ProjIdSelecte") Is Nothing Then
                    Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select ID in Project/Employee Screen.'); </script>")
                    Exit Sub
                ElseIf Session("ProjIdSelecte").ToString.Trim.Length = 0 Then
                    Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select ID in Project/Employee Screen.'); </script>")
                    Exit Sub
                Else
                    _ProjectControl_Clone.EmployeeGroupID = ddProjectGroup.SelectedItem.Text
                End If
            Else
                Exit Sub
            End If
        End If

        ' Viewby picks Clone or EClone, and the first argument passes the group checkbox state.
        ' For an employee group copy the second argument is always False, whatever chkBasedOn
        ' shows.
        If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
            If Not Session("ProjIdSelecte") Is Nothing Then
                If Session("ProjIdSelecte").ToString.Length > 0 Then
                    _ProjectControl_Clone.ProjectID = Session("ProjIdSelecte").ToString.Trim
                    If Me.chkGroup.Checked Then
                        _ProjectControl_Clone.Clone(True, Me.chkBasedOn.Checked)
                    ElseIf Me.chkGroup.Checked = False Then
                        _ProjectControl_Clone.Clone(False, Me.chkBasedOn.Checked)
                    End If
                End If
            End If


        ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
            ' This branch reads ProjIdSelecte without a Nothing check, relying on the ControlType
            ' validation above having already exited when it is missing.
            If Session("ProjIdSelecte").ToString.Trim.Length > 0 Then
                _ProjectControl_Clone.EmployeeID = Session("ProjIdSelecte").ToString.Trim
                If Me.chkGroup.Checked = True Then
                    _ProjectControl_Clone.EClone(True, False)
                ElseIf Me.chkGroup.Checked = False Then
                    _ProjectControl_Clone.EClone(False, Me.chkBasedOn.Checked)
                End If
            End If


        End If
        If _ProjectControl_Clone IsNot Nothing Then
            _ProjectControl_Clone = Nothing
        End If
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        ' The registered block is written into the returned page, so the browser window closes as
        ' soon as that response loads.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjEmpCopyToDialog), "MyWin", "<script language=Javascript>window.close();</script>")
    End Sub

    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        ' OK only runs the save; alerts from fp_Save appear through startup scripts, and the
        ' dialog stays open afterwards.
        fp_Save()
    End Sub

End Class
