' Lets the user pick a schedule kind (service fee schedule, expense fee schedule, budget or
' estimate) and a schedule ID, lists projects in a paged DataGrid, and writes or clears that
' kind's column on the Project table for the projects ticked in the grid. Page_Load checks the
' session and main permission, loads this page's own permission flags into ViewState and fills
' lookup tables in Session. Edits to the schedule box, the filters or the view-by combo go through
' fp_PopulateGrid, which builds the SQL. fp_UpdateDtableFields then flags and sorts the fetched
' rows, binds them and disables rows held by other schedules. Session keys such as
' fs_AssignFSSelect, fs_AssignFS_SQL, dvSortFld and AssignedDetDV carry the query and sorted view
' across postbacks, so paging, sorting and saving reuse them. The index of cmbViewBy picks the
' Project column (FSID, FSExpID, BudgetID, EstimateID) in the Select Case blocks throughout, so
' the item order set in fp_FillViewByCombo must stay in step with them.
Partial Public Class Project_Assign
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page fields are rebuilt on each request, so this table only lives for one postback; state
    ''' that must persist is kept in Session or ViewState instead.
    ''' </summary>
    Dim dt As New DataTable
    Dim fs_MaxRecords As Integer


    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim inx As Short
        ' The login stores the session ID under "ID"; a new or expired session lacks it, so the
        ' check fails and Response.End stops the rest of Page_Load after writing the timeout
        ' message.
        If Session.Item("ID") <> Session.SessionID Then  'Check for session expired
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Main-menu permission for this page; when it is False the request ends here with the
        ' permission message, before any data is loaded.
        If Session.Item("MainSecurity_Assign") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' First-load setup: resets the per-page Session keys, reads security and the user's saved
        ' grid sort, fills the combo and lookup tables, and leaves the grid empty and disabled
        ' until a schedule is chosen.
        If Not Page.IsPostBack Then
            ' Clearing prevpage makes lnkClose navigate home, unless a VWBY link from a parent
            ' page sets it again below.
            Session.Item("prevpage") = Nothing
            fp_GetAssignsOwnSecurity()
            Session("ScheduleID") = ""
            Session("fs_AssignFSWhere") = ""
            ' Session("MaximumRecords") is passed as the default for the MAX_RECORDS setting.
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ' The per-user saved sort (default "projectID") is stored with its ORDER BY prefix;
            ' fp_PopulateGrid uses it only when no group filter box is ticked.
            Session("fs_AssignFSOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AssgnFS_GRID_SORTFLD", "projectID", True, Session("gs_UserID").ToUpper)
            fp_FillViewByCombo()
            fp_FillAjax()
            fp_ImpementCutombels()
            ' fp_SaveFS exits while the grid is disabled, so nothing can be saved before a
            ' schedule has been loaded.
            gridAssignFS.DataSource = ""
            gridAssignFS.DataBind()
            gridAssignFS.Enabled = False
            Try

                ' A VWBY query string means another page opened this one for a given schedule;
                ' fp_HandleParentPageClick preselects the kind and ID and loads the grid.
                If Not IsNothing(Request.QueryString("VWBY")) Then
                    fp_HandleParentPageClick()
                End If

                Dim Form As Page = PreviousPage
            Catch ex As Exception

            End Try
            ' Control attributes are kept in view state, so adding them once on first load carries
            ' them across later postbacks.
            fp_SetControlAttributes()
        End If

    End Sub
    ''' <summary>
    ''' Reads the project-screen security string (ID 16) for UID into Session flags, with the same
    ''' parsing as fp_GetAssignsOwnSecurity; every flag defaults to True when security is off.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim inx As Short
        Dim Posn As Short
        Dim strSecurityOptions(15) As Byte
        Session.Item("AllowToUse_ProjThruAssign") = True
        Session.Item("AllowUpdate_ProjThruAssign") = True
        Session.Item("AccessToDetailTab_ProjThruAssign") = True

        ' Slots default to 1 so that positions missing from the security string count as allowed.
        For inx = 0 To 15
            strSecurityOptions(inx) = "1"
        Next

        If Session.Item("gb_SecurityOn") = True Then
            Dim szSecurity As String = gf_GetSecuritySettings(16, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' Empty slots between pipes become "1"; three passes are needed because Replace does
            ' not overlap matches, e.g. "|||" becomes "|1||" on the first pass and "|1|1|" on the
            ' second.
            szSecurity = szSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(szSecurity, 1) = "|" Then
                ' Drops the first and last character, assuming the string is wrapped in pipes:
                ' "|1|0|1|" (length 7) gives Mid(s, 2, 5) = "1|0|1".
                szSecurity = Mid(szSecurity, 2, szSecurity.Length - 2)
            End If
            ' Steps over every second character, so single-character flags are read at 0, 2, 4...:
            ' "1|0|1" yields slots 1, 0, 1.
            For inx = 0 To Len(Trim(szSecurity)) - 1 Step 2
                Try
                    ' Writing past the last array slot throws and is swallowed, so flags beyond
                    ' the array are ignored rather than failing the page.
                    strSecurityOptions(Posn) = "1"
                Catch : End Try
                Try
                    strSecurityOptions(Posn) = szSecurity.Substring(inx, 1)
                Catch : End Try
                Posn += 1
            Next
            ' Slot 0 is the use permission; when it is 0 the request ends right after with the
            ' permission message.
            If strSecurityOptions(0) = 0 Then
                Session.Item("AllowToUse_ProjThruAssign") = False
            End If
            If Session.Item("AllowToUse_ProjThruAssign") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' Slot 1 controls update rights and slot 11 access to the detail tab; the other slots
            ' are not read here.
            If strSecurityOptions(1) = 0 Then
                Session.Item("AllowUpdate_ProjThruAssign") = False
            End If
            If strSecurityOptions(11) = 0 Then
                Session.Item("AccessToDetailTab_ProjThruAssign") = False
            End If

        End If
    End Sub
    Private Sub fp_ImplementSecurity()

    End Sub
    ''' <summary>
    ''' Maps the VWBY code to a combo index and remembers the calling page in prevpage, which makes
    ''' lnkClose close the window instead of navigating home.
    ''' </summary>
    Sub fp_HandleParentPageClick()
        Try
            Select Case Request.QueryString("VWBY")
                Case "SFS"

                    ' The grid is populated first with the new index and ID, then fp_Handle_List
                    ' refreshes the lookup table and label for that kind.
                    Set_ComboSelectedItems(Request.QueryString("SchdlID"), 0)
                    fp_Handle_List()
                    ' Any non-Nothing prevpage is enough for lnkClose to close the window; the
                    ' path itself is not read in this class.
                    Session("prevpage") = "../FeeSchedule/servicefeeschedule.aspx"
                Case "EFS"
                    Set_ComboSelectedItems(Request.QueryString("SchdlID"), 1)
                    fp_Handle_List()
                    Session("prevpage") = "../FeeSchedule/expensefeeschedule.aspx"
                Case "Budget"
                    Set_ComboSelectedItems(Request.QueryString("SchdlID"), 2)
                    fp_Handle_List()
                    Session("prevpage") = "../Budget/Budget.aspx"
                Case "Estimate"
                    Set_ComboSelectedItems(Request.QueryString("SchdlID"), 3)
                    fp_Handle_List()
                    Session("prevpage") = "../Estimate/Estimate.aspx"

            End Select

        Catch ex As Exception

        End Try
    End Sub
    Sub fp_Handle_List()
        Try
            fp_FillAjax()
            fp_ToggleLabels()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Selects a kind by index, puts the ID in the schedule box and Session("ScheduleID"), and
    ''' loads the grid with assigned rows first.
    ''' </summary>
    Sub Set_ComboSelectedItems(ByVal SCHDLID As String, ByVal Index As Short)
        Try
            cmbViewBy.SelectedIndex = Index
            txtAssignFS.Text = SCHDLID
            ' "Assign DESC" sorts the view so rows flagged 1 by fp_UpdateDtableFields (already on
            ' this schedule) come before 0.
            Session("dvSortFld") = "Assign" & " " & "DESC"
            Session("ScheduleID") = txtAssignFS.Text
            ' On first load the page index is still 0, so the first page is loaded.
            fp_PopulateGrid(gridAssignFS.CurrentPageIndex)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Wires the client-side autocomplete and full-list pickers; when hdnListPostback is 1,
    ''' focusing a box posts back so the server TextChanged handlers run.
    ''' </summary>
    Sub fp_SetControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/assign.htm',false)")
        ' Typing '[' empties the box before the lookup script runs.
        txtPG.Attributes.Add("onkeyup", "if(this.value.indexOf('[')>=0)this.value='';GetItemsProjAssign(this,event)")
        txtPG.Attributes.Add("autocomplete", "off")
        txtPG.Attributes.Add("onblur", "javascript:hideListboxAssign('lstMatch','txtPG')")
        imgLstPG.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=9&ReqObj=0&reqtextbxName=txtPG&flts=True','divFullList','txtPG',true);swapDivFullList('#txtPG');")
        txtPG.Attributes.Add("onfocus", "if( document.getElementById('hdnListPostback').value==1) __doPostBack('txtAssignFS','');")

        txtCG.Attributes.Add("onkeyup", "if(this.value.indexOf('[')>=0)this.value='';GetItemsProjAssign(this,event)")
        txtCG.Attributes.Add("autocomplete", "off")
        txtCG.Attributes.Add("onblur", "javascript:hideListboxAssign('lstMatch','txtCG')")
        imgLstCG.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=10&ReqObj=0&reqtextbxName=txtCG&flts=True','divFullList','txtCG');swapDivFullList('#txtCG');")
        txtCG.Attributes.Add("onfocus", "if( document.getElementById('hdnListPostback').value==1) __doPostBack('txtCG','');")
        txtAssignFS.Attributes.Add("onkeyup", "if(this.value.indexOf('[')>=0)this.value='';GetItemsProjAssign(this,event)")
        txtAssignFS.Attributes.Add("autocomplete", "off")
        txtAssignFS.Attributes.Add("onblur", "javascript:hideListboxAssign('lstMatch','txtAssignFS')")
        ' Clicking the schedule box clears it on the client, so picking a new value raises
        ' TextChanged.
        txtAssignFS.Attributes.Add("onclick", "javascript:document.getElementById('txtAssignFS').value=''")
        txtAssignFS.Attributes.Add("onfocus", "if( document.getElementById('hdnListPostback').value==1) __doPostBack('txtAssignFS','');")
        ' SetList builds the full-list request from the schedule box and the combo's current kind.
        imgListSchdlID.Attributes.Add("OnClick", "javascript:GetFullList(SetList('txtAssignFS','cmbViewBy'),'divFullList','txtAssignFS', 'true');swapDivFullList('#txtAssignFS');")
    End Sub
    ''' <summary>
    ''' Refreshes Session("AssignTableAjax") for the selected kind, then the client and project
    ''' group lookup tables in Session("CGs") and Session("PGs"); each ID value has the form "id |.
    ''' name |. inactive flag".
    ''' </summary>
    Sub fp_FillAjax()
        '**************** Filling Global Table 
        Dim strGlobalCGOpts As String
        Try
            ' Session("ViewBy") holds the selected ListItem itself, not its text or index.
            Session("ViewBy") = cmbViewBy.SelectedItem
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    fp_Build_ddTables("FeeSchedule", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case 1
                    fp_Build_ddTables("FeeScheduleExp", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case 2
                    fp_Build_ddTables("Budget", False, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case 3
                    fp_Build_ddTables("BudgetEst", False, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
            End Select
        Catch ex As Exception
        End Try

        strGlobalCGOpts = ""

        ' SQL Server concatenates with + and needs COALESCE and CASE; any other provider gets the
        ' Jet form, which concatenates with &.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strGlobalCGOpts = "SELECT  CGID + ' |. ' + coalesce(CGNAME,'') + ' |. ' + (CASE WHEN ClientGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, CGNAME AS NAME from ClientGroup WHERE ClientGroup.IsInActive <> -1;"

        Else

            ' Doubled quotes inside the VB string become literal double quotes, so Jet receives
            ' CGID & " |. " & CGNAME.
            strGlobalCGOpts = "SELECT  CGID & "" |. ""  & CGNAME & "" |. ""  & IsInActive AS ID, CGNAME AS NAME from ClientGroup WHERE ClientGroup.IsInActive <> -1;"
        End If

        '    Filling CG Filters Global Table

        Session("CGs") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strGlobalCGOpts, True)

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strGlobalCGOpts = "SELECT  PGID + ' |. ' + coalesce(PGNAME,'') + ' |. ' + (CASE WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME from ProjectGroup WHERE ProjectGroup.IsInActive <> -1 ;"

        Else

            strGlobalCGOpts = "SELECT  PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME from ProjectGroup WHERE ProjectGroup.IsInActive <> -1;"
        End If

        '    Filling PG Filters Global Table

        Session("PGs") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strGlobalCGOpts, True)

    End Sub
    ''' <summary>
    ''' The typed schedule ID belongs to the previous kind, so a kind change clears it, empties the
    ''' grid and reloads the lookup list and label for the new kind.
    ''' </summary>
    Sub fp_Set_Grid()
        fp_ImplementSecurity()
        txtAssignFS.Text = ""
        gridAssignFS.VirtualItemCount = 0
        gridAssignFS.DataSource = Nothing
        gridAssignFS.DataBind()
        fp_Handle_List()

    End Sub

    ''' <summary>
    ''' A new rows-per-page value restarts at page 0; the grid is reloaded only when it already
    ''' shows rows, otherwise the new size waits for the next populate.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            gridAssignFS.CurrentPageIndex = 0
            gridAssignFS.PageSize = ddRows.SelectedValue
            If gridAssignFS.Items.Count > 0 Then
                fp_PopulateGrid(gridAssignFS.CurrentPageIndex, False)
                gridAssignFS.SelectedIndex = -1
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Header cells get tooltips built from the custom project and client labels; the select-all
    ''' box gets a script that toggles the ChkAsn boxes in gridAssignFS.
    ''' </summary>
    Private Sub gridAssignFS_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAssignFS.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = Session.Item("gs_Project_CusLabels_0") & " ID"
            e.Item.Cells(1).ToolTip = Session.Item("gs_Project_CusLabels_0") & " Name"
            e.Item.Cells(2).ToolTip = Session.Item("Client_CustomLabel") & " Name"
            e.Item.Cells(3).ToolTip = "Contract type of the " & Session.Item("gs_Project_CusLabels_0")
            e.Item.Cells(4).ToolTip = "Whether a " & Session.Item("gs_Project_CusLabels_0") & " is Assigned/Unassigned"

            If Not e.Item.FindControl("chkSelectAllAssign") Is Nothing Then
                CType(e.Item.FindControl("chkSelectAllAssign"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectAllAssign"), CheckBox).ClientID & "','ChkAsn','gridAssignFS',3)")


            End If
        End If
    End Sub


    ''' <summary>
    ''' Paging reruns the stored fs_AssignFS_SQL with the new page index and page size, then goes
    ''' through the same flag, sort and bind path as a fresh load.
    ''' </summary>
    Protected Sub gridAssignFS_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridAssignFS.PageIndexChanged
        Try
            gridAssignFS.CurrentPageIndex = e.NewPageIndex
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_AssignFS_SQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            fp_UpdateDtableFields(dt)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the four listed sort expressions are accepted; any other exits with no change. Clicking
    ''' the same column again flips its direction, a new column starts at ASC.
    ''' </summary>
    Private Sub gridAssignFS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridAssignFS.SortCommand
        Try
            Dim SortBy As String
            Select Case e.SortExpression.ToString().ToUpperInvariant()
                Case "PROJECTID", "PROJECTNAME", "CLIENTID", "PROJECTCONTYPE"
                Case Else
                    Exit Sub
            End Select
            ' Example: clicking ProjectName twice gives "ProjectName ASC" first; the second click
            ' finds ProjectName as the last field with order ASC and produces "ProjectName DESC".
            If Session("fs_AssignFSLastSortField") = e.SortExpression.ToString() Then
                If Session("fs_AssignFSLastSortOrder") = "ASC" Then
                    SortBy = e.SortExpression.ToString() & " DESC"
                    Session("fs_AssignFSLastSortOrder") = "DESC"
                Else
                    SortBy = e.SortExpression.ToString() & " ASC"
                    Session("fs_AssignFSLastSortOrder") = "ASC"
                End If
            Else
                ' For a new column the last order is not written here; fp_UpdateDtableFields sets
                ' it from dvSortFld after the fetch.
                SortBy = e.SortExpression.ToString() & " ASC"
            End If
            Session("AssignFSSortField") = e.SortExpression.ToString()
            Session("ProjSortField") = e.SortExpression.ToString()

            Select Case Session("ProjSortField")
                Case "ProjectID"
                Case "ProjectName"
                Case "ClientID"
                Case "ProjectConType"

            End Select
            ' The order clause goes both into the SQL and into dvSortFld, so rows come back
            ' ordered and the DataView is sorted the same way.
            Session("fs_projOrderBy") = " ORDER BY " & SortBy
            Session("dvSortFld") = SortBy
            ' Rebuilds the full query from the select stored by fp_PopulateGrid, the where part
            ' cleared on first load, and the new order.
            Session("fs_AssignFS_SQL") = Session("fs_AssignFSSelect") & Session("fs_AssignFSWhere") & Session("fs_projOrderBy") & ";"
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_AssignFS_SQL"), gridAssignFS.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            Session("fs_AssignFSLastSortField") = e.SortExpression.ToString()
            gridAssignFS.SelectedIndex = -1
            ' Saves the choice per user, so the next first load (Page_Load) starts with this sort.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AssgnFS_GRID_SORTFLD", SortBy, True, Session("gs_UserID").ToUpper)
            fp_UpdateDtableFields(dt)


        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Adds an Int32 Assign column set to 1 where the row's column for the current kind equals the
    ''' trimmed schedule ID, else 0, then sorts by dvSortFld, binds the grid and disables rows held
    ''' by other schedules.
    ''' </summary>
    Sub fp_UpdateDtableFields(ByRef dt As DataTable)
        Try
            Dim inx As Integer
            Try
                ' Checked before adding because callers may pass a table that already has the
                ' column.
                If Not dt.Columns.Contains("Assign") Then
                    dt.Columns.Add("Assign", Type.GetType("System.Int32"))
                End If
                For inx = 0 To dt.Rows.Count - 1
                    Select Case cmbViewBy.SelectedIndex
                        Case 0
                            ' Example: with Budget selected and the box holding "B01 ", a row with
                            ' BudgetID "B01" gets Assign 1 since both sides are trimmed.
                            If dt.Rows(inx).Item("FSID").ToString.Trim = Me.txtAssignFS.Text.Trim Then
                                dt.Rows(inx).Item("Assign") = 1
                            Else
                                dt.Rows(inx).Item("Assign") = 0
                            End If
                        Case 1
                            If dt.Rows(inx).Item("FSExpID").ToString.Trim = Me.txtAssignFS.Text.Trim Then
                                dt.Rows(inx).Item("Assign") = 1
                            Else
                                dt.Rows(inx).Item("Assign") = 0
                            End If
                        Case 2
                            If dt.Rows(inx).Item("BudgetID").ToString.Trim = Me.txtAssignFS.Text.Trim Then
                                dt.Rows(inx).Item("Assign") = 1
                            Else
                                dt.Rows(inx).Item("Assign") = 0
                            End If
                        Case 3
                            If dt.Rows(inx).Item("EstimateID").ToString.Trim = Me.txtAssignFS.Text.Trim Then
                                dt.Rows(inx).Item("Assign") = 1
                            Else
                                dt.Rows(inx).Item("Assign") = 0
                            End If
                    End Select
                Next
                Dim dv As DataView = dt.DefaultView

                ' IIf evaluates both arguments, so the saved-sort lookup runs on each call even
                ' when dvSortFld is already set.
                Session("dvSortFld") = IIf(IsNothing(Session("dvSortFld")) = True, gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AssgnFS_GRID_SORTFLD", "projectID", True, Session("gs_UserID").ToUpper), Session("dvSortFld"))
                ' A sort with a direction word records that word as the last order; a bare field
                ' name gets " DESC" appended, e.g. "projectID" becomes "projectID DESC" with last
                ' order DESC.
                If Session("dvSortFld").ToString().Split(" ").Length > 1 Then
                    Session("fs_AssignFSLastSortOrder") = Session("dvSortFld").ToString().Split(" ")(1)
                ElseIf Session("dvSortFld").ToString().Split(" ").Length <= 1 Then
                    'apply desc as last order
                    Session("dvSortFld") = Session("dvSortFld") & " DESC"
                    Session("fs_AssignFSLastSortOrder") = Session("dvSortFld").ToString().Split(" ")(1)
                End If
                ' DataView.Sort needs column names present in the table; "Assign" works because
                ' the column was added above.
                dv.Sort = Session("dvSortFld")
                BindGrid_FS(gridAssignFS, dv)
                ' The sorted view is stored so fp_HideAlreadyAllocatedProjects can read row inx of
                ' the view for grid item inx; that depends on the grid being bound to this same
                ' view just before.
                Session("AssignedDetDV") = dv
                fp_HideAlreadyAllocatedProjects()

            Catch ex As Exception

            End Try
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' For each grid item: an empty or null ID for the current kind (unassigned) or one equal to
    ''' the schedule box stays enabled; any other ID disables the row with a tooltip. An error stops
    ''' the loop and leaves the remaining items as bound.
    ''' </summary>
    Private Sub fp_HideAlreadyAllocatedProjects()
        Try
            Dim inx As Integer
            For inx = 0 To gridAssignFS.Items.Count - 1
                Select Case cmbViewBy.SelectedIndex
                    Case 0
                        ' Or evaluates both sides, but DBNull.ToString returns "" so the second
                        ' test does not fail on null.
                        If IsDBNull(CType(Session("AssignedDetDV"), DataView).Item(inx).Item("FSID")) Or CType(Session("AssignedDetDV"), DataView).Item(inx).Item("FSID").ToString = "" Then
                            gridAssignFS.Items(inx).Enabled = True
                        ElseIf CType(Session("AssignedDetDV"), DataView).Item(inx).Item("FSID") = txtAssignFS.Text Then
                            gridAssignFS.Items(inx).Enabled = True
                        Else
                            gridAssignFS.Items(inx).Enabled = False
                            gridAssignFS.Items(inx).ToolTip = "Project already allocated to some other Service Fee Schedule "
                        End If
                    Case 1
                        If IsDBNull(CType(Session("AssignedDetDV"), DataView).Item(inx).Item("FSExpID")) Or CType(Session("AssignedDetDV"), DataView).Item(inx).Item("FSExpID").ToString = "" Then
                            gridAssignFS.Items(inx).Enabled = True
                        ElseIf CType(Session("AssignedDetDV"), DataView).Item(inx).Item("FSExpID") = txtAssignFS.Text Then
                            gridAssignFS.Items(inx).Enabled = True
                        Else
                            gridAssignFS.Items(inx).Enabled = False
                            gridAssignFS.Items(inx).ToolTip = "Project already allocated to some other Expense Fee Schedule "
                        End If
                    Case 2
                        If IsDBNull(CType(Session("AssignedDetDV"), DataView).Item(inx).Item("BudgetID")) Or CType(Session("AssignedDetDV"), DataView).Item(inx).Item("BudgetID").ToString = "" Then
                            gridAssignFS.Items(inx).Enabled = True
                        ElseIf CType(Session("AssignedDetDV"), DataView).Item(inx).Item("BudgetID") = txtAssignFS.Text Then
                            gridAssignFS.Items(inx).Enabled = True
                        Else
                            gridAssignFS.Items(inx).Enabled = False
                            gridAssignFS.Items(inx).ToolTip = "Project already allocated to some other Budget "
                        End If
                    Case 3
                        If IsDBNull(CType(Session("AssignedDetDV"), DataView).Item(inx).Item("EstimateID")) Or CType(Session("AssignedDetDV"), DataView).Item(inx).Item("EstimateID").ToString = "" Then
                            gridAssignFS.Items(inx).Enabled = True
                        ElseIf CType(Session("AssignedDetDV"), DataView).Item(inx).Item("EstimateID") = txtAssignFS.Text Then
                            gridAssignFS.Items(inx).Enabled = True
                        Else
                            gridAssignFS.Items(inx).Enabled = False
                            gridAssignFS.Items(inx).ToolTip = "Project already allocated to some other Estimate "
                        End If
                End Select
            Next
        Catch : End Try
    End Sub

    ''' <summary>
    ''' The source is cleared before the new view is assigned and bound.
    ''' </summary>
    Public Sub BindGrid_FS(ByRef grid As DataGrid, ByRef dv As DataView)
        grid.DataSource = Nothing
        grid.DataSource = dv
        grid.DataBind()
    End Sub

    ''' <summary>
    ''' When another page opened this one (prevpage set) the browser window is closed; otherwise the
    ''' user is sent home through a client script.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        If Not Session("prevpage") Is Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> window.close(); </script>")
            Exit Sub
        End If
        fp_NavigateToHome()

    End Sub

    ''' <summary>
    ''' Nothing is saved without a schedule ID; fp_SaveSettings writes the ID kept in
    ''' Session("ScheduleID").
    ''' </summary>
    Protected Sub lnkSaveFS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveFS.Click
        If Me.txtAssignFS.Text <> "" Then
            fp_SaveFS()
        End If
    End Sub


    ''' <summary>
    ''' Changing the kind clears the grid and schedule box through fp_Set_Grid.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        fp_Set_Grid()


    End Sub

    ''' <summary>
    ''' A new schedule ID is stored in Session("ScheduleID"), which fp_SaveSettings writes; a blank
    ''' entry leaves the grid and stored ID unchanged.
    ''' </summary>
    Protected Sub txtAssignFS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAssignFS.TextChanged
        Try


            fp_ImplementSecurity()
            If txtAssignFS.Text.Trim <> "" Then
                Session("ScheduleID") = txtAssignFS.Text
                gridAssignFS.CurrentPageIndex = 0
                fp_PopulateGrid(gridAssignFS.CurrentPageIndex, False)
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the stored schedule and registers a script that calls LogoutNavigator on the client.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        ' On Error Resume Next lets the script still be registered if the Session calls fail.
        On Error Resume Next
        Session("ScheduleID") = Nothing
        Session.Remove("ScheduleID")
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Sets the schedule label for the selected kind; budget and estimate use the custom labels
    ''' from Session.
    ''' </summary>
    Private Sub fp_ToggleLabels()
        Try
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    lblSFS.Text = "Service Fee Schedule:"
                Case 1
                    lblSFS.Text = "Expense Fee Schedule:"
                Case 2
                    lblSFS.Text = Session("Budget_CustomLabel") & ":"
                Case 3
                    lblSFS.Text = Session("Estimate_CustomLabel") & ":"
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the custom project and client labels to the group checkboxes and the first three
    ''' grid column headers.
    ''' </summary>
    Private Sub fp_ImpementCutombels()
        chkProjectGrp.Text = Session("gs_Project_CusLabels_0").ToString + " Groups:"
        chkClientGrp.Text = Session("Client_CustomLabel").ToString + " Groups:"
        gridAssignFS.Columns(0).HeaderText = Session("gs_Project_CusLabels_0").ToString
        gridAssignFS.Columns(1).HeaderText = Session("gs_Project_CusLabels_0").ToString + " Name"
        gridAssignFS.Columns(2).HeaderText = Session("Client_CustomLabel").ToString + " Name"
        gridAssignFS.DataBind()
    End Sub

    ''' <summary>
    ''' Builds and runs the project query for the current filters and page: sets page size and row
    ''' count, picks the show-assigned query or a filtered Project query, stores the SQL in Session
    ''' for paging and sorting, then passes the table to fp_UpdateDtableFields.
    ''' </summary>
    Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Dim sqlCmd, strOrderBy As String, TR, iRowCount As Integer
        Dim ClientFltrOn As Boolean = False
        Try

            ' Both branches set the page index to PageNumber.
            If PageNumber = 0 Then
                gridAssignFS.CurrentPageIndex = 0
            Else
                gridAssignFS.CurrentPageIndex = PageNumber
            End If

            ' ddRows values are numeric strings converted to the Integer page size.
            gridAssignFS.PageSize = ddRows.SelectedValue

            ' The virtual row count comes from all active projects, whatever filter applies below;
            ' a count of 0 is raised to 1.
            TR = CInt(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM project where ProjectStatus = 'Active'", CType(Session("cnGlobal"), OleDbConnection), "Double"))
            If TR > 0 Then iRowCount = TR Else iRowCount = 1

            gridAssignFS.VirtualItemCount = iRowCount
            Session("liTotalRows") = iRowCount

            '*****************************  hide grid 

            If iRowCount > 0 Then
                ' iRowCount is at least 1 here, so the grid is shown and enabled by this branch.
                gridAssignFS.Visible = True
                gridAssignFS.Enabled = True
            Else
                gridAssignFS.Visible = True
                gridAssignFS.Enabled = False
            End If

            '*******************************

            If chkShowAssigned.Checked Then
                ' Show Assigned uses only projects whose column for the current kind equals the
                ' schedule ID (and Active when that box is ticked); the group filters are not
                ' applied.
                sqlCmd = fp_ScheduleID_Count(False, True)

            Else
                ' The select list includes all four schedule columns, which fp_UpdateDtableFields
                ' and fp_HideAlreadyAllocatedProjects read by name.
                sqlCmd = "SELECT DISTINCT Project.ProjectID, Project.ProjectName, Project.ClientID,Project.ProjectConType,Project.FSID ,Project.FSExpID,Project.BudgetID,Project.EstimateID" &
                                 " FROM Project "

                ' The project group filter wins over the client group filter, so at most one join
                ' is added; ClientFltrOn records that a WHERE now exists so later clauses use AND.
                If chkProjectGrp.Checked = True AndAlso Not txtPG.Text.Trim = "" Then
                    sqlCmd &= " INNER JOIN ProjectGroupDetail ON Project.ProjectID = ProjectGroupDetail.ProjectID " &
                    " WHERE ProjectGroupDetail.PGID = '" & Replace(txtPG.Text.Trim, "'", "''") & "'"
                    ClientFltrOn = True
                ElseIf chkClientGrp.Checked = True AndAlso Not txtCG.Text.Trim = "" Then
                    sqlCmd &= " INNER JOIN  ClientGroupDetail ON  ClientGroupDetail.ClientID = Project.ClientID  " &
                    " WHERE ClientGroupDetail.CGID = '" & Replace(txtCG.Text.Trim, "'", "''") & "'"
                    ClientFltrOn = True
                End If

                ' The Active clause starts its own WHERE only when neither group box is ticked.
                ' Example: project group ticked with an empty txtPG and Active ticked adds no
                ' Active clause, and the query ends " WHERE Project.ProjectStatus <> 'Main'".
                If (Me.ChckActiveProject.Checked = True And Not chkProjectGrp.Checked And Not Me.chkClientGrp.Checked) Then
                    sqlCmd &= " WHERE Project.ProjectStatus = 'Active'"
                    ClientFltrOn = True
                Else

                    Dim AnyFilterOn As Integer
                    ' Convert.ToInt32(True) is 1, so the Or gives 1 when either group box is
                    ' ticked with text and 0 otherwise.
                    AnyFilterOn = Convert.ToInt32(chkClientGrp.Checked = True AndAlso Not txtCG.Text.Trim = "") Or _
                                  Convert.ToInt32(chkProjectGrp.Checked = True AndAlso Not txtPG.Text.Trim = "")

                    ' With a group filter already in the WHERE, Active is appended with AND.
                    If AnyFilterOn = 1 AndAlso Me.ChckActiveProject.Checked = True Then
                        sqlCmd &= " AND Project.ProjectStatus = 'Active'"
                    End If
                End If

                ' 'Main' projects are excluded every time; ClientFltrOn chooses AND or WHERE, e.g.
                ' active-only with no groups ends "WHERE Project.ProjectStatus = 'Active' AND
                ' Project.ProjectStatus <> 'Main'".
                If ClientFltrOn Then
                    sqlCmd &= " AND Project.ProjectStatus <> 'Main'"
                Else
                    sqlCmd &= " WHERE Project.ProjectStatus <> 'Main'"
                End If

            End If

            Dim dtTable As New DataTable
            Try
                Session("fs_AssignFSSelect") = sqlCmd
                ' The user's saved order (which carries its own ORDER BY) is used only without
                ' group filters; otherwise the list is ordered by project ID.
                If Session("fs_AssignFSOrderBy") <> "" And chkProjectGrp.Checked = False And chkClientGrp.Checked = False Then
                    strOrderBy = Session("fs_AssignFSOrderBy")
                Else
                    strOrderBy = "  ORDER BY Project.projectID ASC"
                End If
                ' The unordered select and the full SQL are both stored: the sort handler rebuilds
                ' from the first, paging reruns the second.
                Session("fs_AssignFS_SQL") = sqlCmd & " " & strOrderBy & ";"
                ' PageNumber and the rows-per-page value are passed with the query, together with
                ' Session("MaximumRecords").
                dtTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_AssignFS_SQL"), PageNumber, ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_UpdateDtableFields(dtTable)
            Catch ex As Exception
            Finally
                dtTable = Nothing
                strOrderBy = Nothing
                sqlCmd = Nothing
                iRowCount = 0
            End Try
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' With count True returns a COUNT query, with Query True the show-assigned select for the
    ''' current kind; schedule IDs are embedded with single quotes doubled, e.g. A'B becomes
    ''' FSID='A''B'.
    ''' </summary>
    Private Function fp_ScheduleID_Count(ByVal count As Boolean, ByVal Query As Boolean) As String
        Dim strSelect As String
        strSelect = ""
        Select Case cmbViewBy.SelectedIndex
            Case 0

                ' The count form checks Show Assigned itself, falling back to an active-only or
                ' unfiltered count.
                If count Then
                    Return IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where FSID='" & Replace(txtAssignFS.Text, "'", "''") & "' ", IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))
                End If
                If Query Then
                    strSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where FSID='" & Replace(txtAssignFS.Text, "'", "''") & "' "
                    If ChckActiveProject.Checked Then
                        strSelect = strSelect & " AND projectStatus = 'Active' "
                    End If
                    Return strSelect
                End If

            Case 1
                If count Then
                    Return IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where FSExpID='" & Replace(txtAssignFS.Text, "'", "''") & "' ", IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))
                End If
                If Query Then
                    strSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where FSExpID='" & Replace(txtAssignFS.Text, "'", "''") & "'"
                    If ChckActiveProject.Checked Then
                        strSelect = strSelect & " AND  projectStatus = 'Active' "
                    End If
                    Return strSelect
                End If

            Case 2
                If count Then
                    Return IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where BudgetID='" & Replace(txtAssignFS.Text, "'", "''") & "' ", IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))
                End If
                If Query Then
                    strSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where BudgetID='" & Replace(txtAssignFS.Text, "'", "''") & "'"
                    If ChckActiveProject.Checked Then
                        strSelect = strSelect & " AND  projectStatus = 'Active' "
                    End If
                    Return strSelect
                End If
            Case 3
                If count Then
                    Return IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where EstimateID='" & Replace(txtAssignFS.Text, "'", "''") & "'  ", IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))
                End If
                If Query Then
                    strSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where EstimateID='" & Replace(txtAssignFS.Text, "'", "''") & "'"
                    If ChckActiveProject.Checked Then
                        strSelect = strSelect & " AND  projectStatus = 'Active' "
                    End If
                    Return strSelect
                End If

        End Select
        ' Reached when neither flag is set or the index is outside 0–3; the 1 is converted to the
        ' string "1".
        Return 1
    End Function
    ''' <summary>
    ''' Collects the project IDs of ticked and unticked grid rows into two quoted, comma-separated
    ''' lists, hands them to fp_SaveSettings and reloads the current page.
    ''' </summary>
    Private Sub fp_SaveFS()

        Dim mcurrent As Integer
        Dim mtotal As Integer
        Try
            Dim strSelectedPIDS As String = String.Empty
            Dim strUnSelectedPIDS As String = String.Empty
            ' A disabled grid means no schedule has been loaded, so there is nothing to save.
            If gridAssignFS.Enabled = False Then
                Exit Sub
            End If
            mtotal = gridAssignFS.Items.Count

            Dim strStopEntery As String = String.Empty

            For mcurrent = 0 To mtotal - 1

                ' Rows without a ChkAsn checkbox are left out of both lists.
                Dim chkSelect As CheckBox = CType(gridAssignFS.Items(mcurrent).FindControl("ChkAsn"), CheckBox)
                If Not chkSelect Is Nothing Then
                    If chkSelect.Checked Then
                        ' Cell 0 holds the project ID; quotes are doubled and each ID is wrapped,
                        ' e.g. P1 and O'Neil give 'P1','O''Neil', after the trailing comma is
                        ' trimmed below.
                        strSelectedPIDS &= Chr(39) & Replace(gridAssignFS.Items(mcurrent).Cells(0).Text, "'", "''") & Chr(39) & ","
                    Else
                        strUnSelectedPIDS &= Chr(39) & Replace(gridAssignFS.Items(mcurrent).Cells(0).Text, "'", "''") & Chr(39) & ","
                    End If
                End If
            Next

            If Not strSelectedPIDS = "" Then strSelectedPIDS = strSelectedPIDS.TrimEnd(",")
            If Not strUnSelectedPIDS = "" Then strUnSelectedPIDS = strUnSelectedPIDS.TrimEnd(",")
            fp_SaveSettings(strSelectedPIDS, strUnSelectedPIDS)
            ' Reloading reflects the saved columns and re-disables rows now held by other
            ' schedules.
            fp_PopulateGrid(gridAssignFS.CurrentPageIndex)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Unassigns first, then assigns, in separate Try blocks so a failure in the first still lets
    ''' the second run; both use Session("ScheduleID") and the kind from cmbViewBy.
    ''' </summary>
    Private Sub fp_SaveSettings(ByVal selectedPIDS As String, ByVal unSelectedPIDS As String)
        Dim ErrMessag As Boolean = False
        Dim UnAssignMessage As Boolean = False
        Dim AssignQuery As String = ""
        Dim UnassignQuery As String = ""
        Dim ew As Exception
        Try

            ' Unassigning clears the column only where it still equals this schedule, so unticked
            ' projects held by other schedules are left untouched.
            If unSelectedPIDS.Length > 0 Then

                UnassignQuery = "UPDATE Project"

                Select Case cmbViewBy.SelectedIndex
                    Case 0
                        UnassignQuery = UnassignQuery & " " & "SET FSID=NULL WHERE FSID='" & Replace(Session("ScheduleID"), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ")"
                    Case 1
                        UnassignQuery = UnassignQuery & " " & "set FSExpID=NULL WHERE FSExpID='" & Replace(Session("ScheduleID"), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ")"
                    Case 2
                        UnassignQuery = UnassignQuery & " " & "set BudgetID=NULL WHERE BudgetID='" & Replace(Session("ScheduleID"), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ")"
                    Case 3
                        UnassignQuery = UnassignQuery & " " & " set EstimateID=NULL WHERE EstimateID='" & Replace(Session("ScheduleID"), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ") "
                End Select
                ' The unassign update runs only when the ViewState flag from
                ' fp_GetAssignsOwnSecurity allows it.
                If CBool(ViewState("AllowUnAssign")) = True Then
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), UnassignQuery)
                Else
                    UnAssignMessage = True
                End If

            End If
        Catch ex As Exception
        End Try

        Try

            ' Assigning sets the column for every ticked project, overwriting any earlier value of
            ' that column.
            If selectedPIDS.Length > 0 Then

                AssignQuery = "UPDATE Project"

                Select Case cmbViewBy.SelectedIndex
                    Case 0
                        AssignQuery = AssignQuery & " " & "set FSID='" & Replace(Session("ScheduleID"), "'", "''") & "'"
                    Case 1
                        AssignQuery = AssignQuery & " " & "set FSExpID='" & Replace(Session("ScheduleID"), "'", "''") & "'"
                    Case 2
                        AssignQuery = AssignQuery & " " & "set BudgetID='" & Replace(Session("ScheduleID"), "'", "''") & "'"

                    Case 3
                        AssignQuery = AssignQuery & " " & " set EstimateID='" & Replace(Session("ScheduleID"), "'", "''") & "'"

                End Select

                AssignQuery = AssignQuery & " WHERE ProjectID IN(" & selectedPIDS & ")"
                Dim AllowassignFlag As Boolean
                ' Requires both the general assign flag and the flag for the current kind.
                AllowassignFlag = ff_IsAssignAllowable()

                If AllowassignFlag Then
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), AssignQuery)
                Else
                    ErrMessag = True
                End If
            End If
        Catch ex As Exception
            ew = ex
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Item order fixes the indexes 0–3 that every kind-dependent Select Case in this class relies
    ''' on.
    ''' </summary>
    Private Sub fp_FillViewByCombo()
        cmbViewBy.Items.Clear()
        cmbViewBy.Items.Add("Service Fee Schedule")
        cmbViewBy.Items.Add("Expense Fee Schedule")
        cmbViewBy.Items.Add(Session("Budget_CustomLabel"))
        cmbViewBy.Items.Add(Session("Estimate_CustomLabel"))

    End Sub

    ''' <summary>
    ''' Builds the lookup table for one kind, skipping InActive rows, and stores it in
    ''' Session("AssignTableAjax"); the ID value has the form "id |. name |. status", or "id |.
    ''' status" for budgets.
    ''' </summary>
    Private Sub fp_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection)
        Dim sSQLQuery As String = String.Empty
        Dim t As New DataTable
        Try
            Select Case pTableName.ToUpper
                Case "FEESCHEDULE"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Jet has a one-argument ISNULL, so IIF(ISNULL(x),'',x) replaces null;
                        ' other providers use ISNULL(x,''). A provider that is neither gets the
                        ' Jet form in fp_FillAjax but this form here.
                        sSQLQuery = "SELECT FSID + ' |. ' + IIF(ISNULL(FSNAME),'',FSNAME) + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM FeeSchedule where status <> 'InActive' "
                    Else
                        sSQLQuery = "SELECT FSID + ' |. ' + ISNULL(FSNAME,'') + ' |. ' + ISNULL(Status,'') as ID FROM FeeSchedule where status <> 'InActive' "
                    End If
                    'This Line Bind Data With Global Datatable
                    t = gf_GetDataTable(CN, sSQLQuery, 0, 10, MaxRecords, True)
                    Session("AssignTableAjax") = t
                    '***************
                Case "FEESCHEDULEEXP"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSQLQuery = "SELECT FSExpID + ' |. ' + IIF(ISNULL(FSNAME),'',FSNAME)  + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM FeeScheduleExp where status <> 'InActive' "
                    Else
                        sSQLQuery = "SELECT FSExpID + ' |. ' + ISNULL(FSNAME,'')  + ' |. ' + ISNULL(Status,'') as ID FROM FeeScheduleExp where status <> 'InActive' "
                    End If
                    'This Line Bind Data With Global Datatable
                    t = gf_GetDataTable(CN, sSQLQuery, 0, 10, MaxRecords, True)
                    Session("AssignTableAjax") = t
                    '***************
                Case "BUDGET"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Budgets and estimates share the Budget table and differ by IsEstimate: 0
                        ' for budgets, -1 (Jet's True) for estimates.
                        sSQLQuery = "SELECT  BudgetID + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM Budget where status <> 'InActive' "
                        sSQLQuery &= " and IsEstimate=0 "
                    Else
                        sSQLQuery = "SELECT BudgetID + ' |. ' + ISNULL(Status,'') as ID FROM Budget where status <> 'InActive' "
                        sSQLQuery &= " and IsEstimate=0 "
                    End If
                    'This Line Bind Data With Global Datatable
                    t = gf_GetDataTable(CN, sSQLQuery, 0, 10, MaxRecords, True)
                    Session("AssignTableAjax") = t
                    '***************
                Case "BUDGETEST"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSQLQuery = "SELECT  BudgetID + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM Budget where status <> 'InActive' "
                        sSQLQuery &= " and IsEstimate=-1"
                    Else
                        sSQLQuery = "SELECT BudgetID + ' |. ' + ISNULL(Status,'') as ID FROM Budget where status <> 'InActive' "
                        sSQLQuery &= " and IsEstimate=-1"
                    End If
                    'This Line Bind Data With Global Datatable
                    t = gf_GetDataTable(CN, sSQLQuery, 0, 10, MaxRecords, True)
                    Session("AssignTableAjax") = t
                    '***************
            End Select

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Show Assigned and Active Only are exclusive: ticking this one unticks the other. The grid is
    ''' reloaded only once a schedule ID is set.
    ''' </summary>
    Protected Sub chkShowAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowAssigned.CheckedChanged

        If chkShowAssigned.Checked Then
            Me.ChckActiveProject.Checked = False
        End If
        If Me.txtAssignFS.Text <> "" Then
            fp_PopulateGrid()
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored where part, prefixed with an AND on the current kind's column when Show
    ''' Assigned is ticked; an index outside 0–3 returns 0, which converts to "0".
    ''' </summary>
    Private Function fp_GetPartOfSearchString() As String
        Select Case cmbViewBy.SelectedIndex
            Case 0
                Return IIf(chkShowAssigned.Checked, " AND FSID='" & txtAssignFS.Text & "'" & Session("fs_AssignFSWhere"), Session("fs_AssignFSWhere"))
            Case 1
                Return IIf(chkShowAssigned.Checked, " AND FSExpID='" & txtAssignFS.Text & "'" & Session("fs_AssignFSWhere"), Session("fs_AssignFSWhere"))
            Case 2
                Return IIf(chkShowAssigned.Checked, " AND BudgetID='" & txtAssignFS.Text & "'" & Session("fs_AssignFSWhere"), Session("fs_AssignFSWhere"))
            Case 3
                Return IIf(chkShowAssigned.Checked, " AND EstimateID='" & txtAssignFS.Text & "'" & Session("fs_AssignFSWhere"), Session("fs_AssignFSWhere"))
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Mirror of chkShowAssigned_CheckedChanged: ticking Active Only unticks Show Assigned before
    ''' reloading.
    ''' </summary>
    Protected Sub ChckActiveProject_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChckActiveProject.CheckedChanged
        If ChckActiveProject.Checked Then
            Me.chkShowAssigned.Checked = False
        End If

        If Me.txtAssignFS.Text <> "" Then
            fp_PopulateGrid()

        End If
    End Sub

    ''' <summary>
    ''' Setting Checked on the server raises no CheckedChanged event, so the handler is called
    ''' directly; it does not read sender or e.
    ''' </summary>
    Protected Sub lnkAssigned_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssigned.Click
        chkShowAssigned.Checked = True
        chkShowAssigned_CheckedChanged(Nothing, Nothing)
    End Sub

    Protected Sub lnkUnAssigned_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUnAssigned.Click
        chkShowAssigned.Checked = False
        chkShowAssigned_CheckedChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Example: AllowAssignBudget True with AllowAssign False returns False. A missing ViewState
    ''' key gives CBool(Nothing) = False.
    ''' </summary>
    Private Function ff_IsAssignAllowable() As Boolean

        Dim AllowAssignFlag As Boolean
        Select Case cmbViewBy.SelectedIndex

            Case 0
                AllowAssignFlag = CBool(ViewState("AllowAssignSfs"))

            Case 1
                AllowAssignFlag = CBool(ViewState("AllowAssignEfs"))

            Case 2
                AllowAssignFlag = CBool(ViewState("AllowAssignBudget"))

            Case 3
                AllowAssignFlag = CBool(ViewState("AllowAssignEstimate"))

        End Select
        ' The general assign flag overrides the flag for the kind.
        If ViewState("AllowAssign") = False Then
            AllowAssignFlag = False
        End If
        Return AllowAssignFlag
    End Function

    ''' <summary>
    ''' Reads this page's security string (ID 52) into ViewState flags kept across postbacks; each
    ''' flag defaults to True when security is off. Slots 0–6 map to read, assign, unassign, then
    ''' assign for service fee schedules, expense fee schedules, budgets and estimates.
    ''' </summary>
    Private Sub fp_GetAssignsOwnSecurity()
        Dim szPrevSecurity As String
        Dim inx As Short
        Dim Posn As Short
        ' Eight slots (0–7); only 0–6 are read below.
        Dim strSecurityOptions(7) As Byte
        ViewState("AllowRead") = True
        ViewState("AllowAssign") = True
        ViewState("AllowUnAssign") = True
        ViewState("AllowAssignSfs") = True
        ViewState("AllowAssignEfs") = True
        ViewState("AllowAssignBudget") = True
        ViewState("AllowAssignEstimate") = True
        For inx = 0 To 7
            strSecurityOptions(inx) = "1"
        Next

        If Session.Item("gb_SecurityOn") = True Then
            ' Parsed the same way as in fp_GetProjectSecurity: empty slots become 1, the outer
            ' pipes are dropped and every second character is a flag.
            Dim szSecurity As String = gf_GetSecuritySettings(52, Session("gs_UserID").ToString(), CType(Session("cnGlobal"), OleDbConnection), True, False)
            szSecurity = szSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(szSecurity, 1) = "|" Then
                szSecurity = Mid(szSecurity, 2, szSecurity.Length - 2)
            End If
            For inx = 0 To Len(Trim(szSecurity)) - 1 Step 2
                Try
                    strSecurityOptions(Posn) = "1"
                Catch : End Try
                Try
                    strSecurityOptions(Posn) = szSecurity.Substring(inx, 1)
                Catch : End Try
                Posn += 1
            Next

            If strSecurityOptions(0) = 0 Then
                ViewState("AllowRead") = False
            End If
            If ViewState("AllowRead") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' These flags only gate fp_SaveSettings through ViewState; the grid still shows with
            ' them off.
            If strSecurityOptions(1) = 0 Then
                ViewState("AllowAssign") = False
            End If
            If strSecurityOptions(2) = 0 Then
                ViewState("AllowUnAssign") = False
            End If

            If strSecurityOptions(3) = 0 Then
                ViewState("AllowAssignSfs") = False
            End If
            If strSecurityOptions(4) = 0 Then
                ViewState("AllowAssignEfs") = False
            End If

            If strSecurityOptions(5) = 0 Then
                ViewState("AllowAssignBudget") = False
            End If

            If strSecurityOptions(6) = 0 Then
                ViewState("AllowAssignEstimate") = False
            End If


        End If
    End Sub

    ''' <summary>
    ''' Entering a client group ID ticks its checkbox; the grid reloads even with empty text, and a
    ''' ticked project group filter still takes precedence.
    ''' </summary>
    Private Sub txtCG_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCG.TextChanged
        If txtCG.Text <> "" Then
            chkClientGrp.Checked = True
        End If

        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' Entering a project group ID ticks its checkbox and reloads the grid, with or without a
    ''' schedule ID.
    ''' </summary>
    Private Sub txtPG_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPG.TextChanged
        If txtPG.Text <> "" Then
            chkProjectGrp.Checked = True
        End If
        fp_PopulateGrid()
    End Sub

End Class
