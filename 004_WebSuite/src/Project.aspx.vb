Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports LORLEDEX.Utility.Service.Trace
Imports System.Drawing.Color
Imports LORLEDEX.Utility.Excel

Partial Public Class Project
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page-level table that holds the rows most recently fetched for a grid. It is reassigned by
    ''' fp_PopulateProjectGrid, the paging, sorting, find and delete handlers, and also by
    ''' fp_fillChildGrid with child rows. fp_RefreshGrid copies project IDs from this field rather
    ''' than from its parameter, so the temp ID table reflects whatever was loaded here last.
    ''' </summary>
    Dim fdt As New DataTable
    ''' <summary>
    ''' Set only by fp_GetProjectSettings, which runs on the first GET. The page object is recreated
    ''' for every request, so on postbacks this keeps its default of zero when
    ''' fp_PopulateProjectGrid and fp_fillChildGrid pass it to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Filled only by fp_PopulateProjectDataTable with the Project row whose ID is in
    ''' Session("ProjectID"). It is refilled only when empty or when a refill is forced.
    ''' </summary>
    Dim f_dtProject As New DataTable
    ''' <summary>
    ''' Adapter created anew on each fill in fp_PopulateProjectDataTable. It uses the connection
    ''' string in Session("gs_ConnectString") rather than the shared cnGlobal connection.
    ''' </summary>
    Dim fdaDest As OleDbDataAdapter
    Dim fs_HierarchyData As String = String.Empty
    ''' <summary>
    ''' Cleared by fp_ProcessControlData whenever it resets the selection state.
    ''' </summary>
    Dim fs_ChildNodes As New ArrayList

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Order matters on every request. The session check runs first, then the module permission
    ''' check, then the global client variables. Grid and security setup runs only on the first GET.
    ''' The client, manager and project lookup lists and the column chooser are applied on every
    ''' request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A stored ID that differs from the current ASP.NET session ID is treated as an expired or
        ' unauthenticated session. Response.End stops the request here, so no grid, security or
        ' database code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Module-level permission gate. If it fails, only the permission message is written and
        ' processing stops before any grid work.
        If Session("MainSecurity_PROJECT") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Me.Page)
        txtFind.Focus()

        ' The first-load steps depend on each other. Permissions must be in the session before
        ' fp_ImplementProjectSecurity and fp_ControlAttributes read them. Saved settings (sort,
        ' active-only filter, row count) must be loaded before the grid SQL is built, because
        ' fp_GetProjectGridSQL reads chkShowActive and pfs_OrderBy.
        If Not Page.IsPostBack Then
            'Populate the number of rows dropdown
            gp_FillNumofGridRowsDropdown(Me.ddRows)
            ' Reads the project permission string into the Allow*_Proj session flags. If the user
            ' lacks use permission, this call writes the permission message and ends the response.
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            ' Reads client-module permissions; only the add-new client flag is derived from them
            ' on this page.
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectSecurity()
            fp_ControlAttributes()
            ' Seeds the sort direction that gridProject_SortCommand toggles when the same column
            ' header is clicked again.
            Session("pfs_LastSortOrder") = "ASC"

            fp_PopulateAjaxTable()

            ' Loads captions and types for the custom project fields into the session. Label 0,
            ' used for the entity name in headers and messages, is not assigned by that method; it
            ' is only read here when already present in the session.
            fp_GetProjectCustomLabel()
            ' Set Project ID Custom label in Grid
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                ' Column 2 of the top grid is the project ID column. Its header takes the custom
                ' entity name, for example "Job ID" when label 0 is "Job".
                gridProject.Columns.Item(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                lnkChange.Text = Session("gs_Project_CusLabels_0") & " Change"
            End If
            ' Loaded after the labels but before the grid is filled, so the saved sort order,
            ' active-only checkbox and row count drive the first query.
            fp_GetProjectSettings()
            ' CurrentPageNo arrives when the user comes back from ProjectEdit.aspx; the edit link
            ' built in gridProject_ItemDataBound carries it. The saved query in pfs_sSQL is then
            ' reused, so the user returns to the same result set and page rather than a fresh
            ' default list.
            If Request.Params("CurrentPageNo") <> "" Then
                ' Fetches one page of the saved query. This passes Session("MaximumRecords")
                ' rather than fs_MaxRecords, so the restore path does not depend on the
                ' MAX_RECORDS setting.
                fdt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), CShort(Request.Params("CurrentPageNo")), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                ' pop grids
                fp_RefreshGrid(fdt, False, CInt(Request.Params("CurrentPageNo")), False)
            Else
                ' Normal first visit: builds the query from the current filters and permissions,
                ' sets the virtual item count and binds the first page.
                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
            End If

            ' Applies the group-button state from AllowGroupToUse_Proj after the grid has been
            ' bound.
            fp_HideShowControls()

            gp_MessageAlert(5, Me.Page, False)
        ElseIf Session("NewPCloneID") <> "" Then
            'Refresh the grid after a project was saved from the details page
            fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
            ' Clearing the flag makes the refresh after a save from the details page happen only
            ' once, on the first postback that sees it.
            Session("NewPCloneID") = ""
        End If
        'Populate the ajax table 
        fp_PopulateAjaxTable()

        'Apply the column chooser settings of the grid
        gp_SetColumnChooserSettings(Me.gridProject, Me.Session, "Project")
        ' Rebuilt on every request because the entity name comes from session label 0, which can
        ' be blank. In that case the tooltip reads "Edit  Group".
        lnkGroup.ToolTip = "Edit " & Session("gs_Project_CusLabels_0") & " Group"

    End Sub

    ''' <summary>
    ''' Registers a client block under the key "Alert Message" for this page type.
    ''' ClientScriptManager keeps only the first block registered with a given type and key during a
    ''' request. On first load fp_ImplementProjectSecurity has already registered that key, so this
    ''' block does not replace it. lnkGroup is also set server-side.
    ''' </summary>
    Private Sub fp_HideShowControls()
        '8395: If AllowGroupToUse security is turned off for projects, disable the "Group" Button
        If Session("AllowGroupToUse_Proj") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled = false> </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled = true> </script>")
        End If
        lnkGroup.Enabled = Session("AllowGroupToUse_Proj")
    End Sub

    ''' <summary>
    ''' Reads per-user screen settings. Any failure is swallowed, so the controls keep their
    ''' designer defaults and pfs_OrderBy may stay unset. In that case fp_GetProjectGridSQL falls
    ''' back to ordering by LastUpdated descending.
    ''' </summary>
    Private Sub fp_GetProjectSettings()
        ' Description Get project Screen Settings
        Try
            ' The stored value is a full order expression written by gridProject_SortCommand. For
            ' example, a saved "ProjectName DESC" yields " ORDER BY ProjectName DESC". With no
            ' saved value the default field ProjectID is used.
            Session("pfs_OrderBy") = " ORDER BY " & gf_GetSettings(Session("cnGlobal"), "PROJ_GRID_SORTFLD", "ProjectID", True, Session("gs_UserID").ToUpper)
            ' MAX_RECORDS is read as a global setting (no user key), defaulting to the
            ' session-wide MaximumRecords.
            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

            ' The stored "0" or "1" string is converted to Boolean by late binding, so "1" checks
            ' the active-only box.
            Me.chkShowActive.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, Session("gs_UserID").ToUpper)
            ' The saved dropdown index was written by ddRows_SelectedIndexChanged. The current
            ' index is the default when nothing is stored.
            Me.ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PROJECT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)

        Catch ex As Exception
            'Ignore errors
        End Try
    End Sub

    ''' <summary>
    ''' Turns the stored permission string for module 16 into the *_Proj session flags. Every flag
    ''' starts True, and flags are only switched off by explicit zeros, so keys missing from an
    ''' older, shorter string stay granted. When security is off, or the user is SUPERVISOR, every
    ''' flag stays True.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        ' Description Get Security Permission for Current User

        'Make sure it is initialized to all 1 because the 
        'function gf_GetSecuritySettings can return something less than our max; this 
        'means the security settings were saved without new keys and you MUST turn on
        'all new permissions...

        Dim tmpBoolean(15) As Byte
        Dim idx As Short
        Dim sAllStr As String

        ' The string "1" converts implicitly to the byte 1. All 16 slots start as granted before
        ' parsing.
        For idx = 0 To tmpBoolean.Length - 1
            tmpBoolean(idx) = "1"
        Next

        Session("AllowToUse_Proj") = True
        Session("AllowUpdate_Proj") = True
        Session("AllowDelete_Proj") = True
        Session("AllowAddNew_Proj") = True
        Session("AllowReadUpdateDeleteAll_Proj") = True
        Session("AllowGroupToUse_Proj") = True
        Session("AllowGroupUpdate_Proj") = True
        Session("AllowGroupDelete_Proj") = True
        Session("AccessToAccTab_Proj") = True
        Session("AllowSetBillingInfo_Proj") = True
        Session("AccessToDetailTab_Proj") = True
        Session("Show_Proj_History") = True

        Session("giProject_SkipEmployeeControl") = True
        Session("Show_ContractAmount") = True

        Try
            ' Parsing applies only when security is on. The SUPERVISOR account is exempt and keeps
            ' every default.
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then

                ' The returned string separates one digit per permission with bars. An empty slot
                ' shows up as "||". The chained Replace fills those gaps with "1", and three
                ' passes are used because one pass skips overlapping matches: "|||" becomes "|1||"
                ' after the first pass and "|1|1|" after the second.
                sAllStr = gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True, False)
                'check sAllStr, if there are double bars then 
                'add a '1' in between. otherwise when vb.net splits
                'into an array you will get empty elements.
                'don't forget you have to run this 3 times
                sAllStr = sAllStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' need to chop the front and back bars off...
                If Left(sAllStr, 1) = "|" Then
                    ' Drops the first and the last character, assuming the string is wrapped in
                    ' bars on both ends. For example, "|1|0|1|" becomes "1|0|1".
                    sAllStr = Mid(sAllStr, 2, sAllStr.Length - 2)
                End If

                idx = 0
                ' After trimming, digits sit at even offsets, so stepping by 2 reads one digit per
                ' permission. For "1|0|1", offsets 0, 2 and 4 give 1, 0, 1. A position past slot
                ' 15 raises IndexOutOfRange, which the empty Catch absorbs, so extra digits are
                ' ignored.
                For tmpShort As Short = 0 To Len(Trim(sAllStr)) - 1 Step 2
                    Try
                        ' The slot is reset to granted before parsing. If the character at that
                        ' offset is not a digit, CByte throws, the error is swallowed, and the
                        ' permission stays on.
                        tmpBoolean(idx) = "1"
                    Catch
                    End Try
                    Try
                        tmpBoolean(idx) = CByte(sAllStr.Substring(tmpShort, 1))
                    Catch
                    End Try
                    idx += 1
                Next
                ' Slot 0 is the use permission. Without it the page stops here with the permission
                ' message, before the remaining flags are evaluated.
                If tmpBoolean(0) = 0 Then Session("AllowToUse_Proj") = False
                If Session("AllowToUse_Proj") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                ' Slots 1 to 7, 9 to 11, 13 and 15 map to the flags below. Slots 8 and 12 are not
                ' consulted by this page.
                If tmpBoolean(1) = 0 Then Session("AllowUpdate_Proj") = False
                If tmpBoolean(2) = 0 Then Session("AllowDelete_Proj") = False
                If tmpBoolean(3) = 0 Then Session("AllowAddNew_Proj") = False
                If tmpBoolean(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False
                If tmpBoolean(5) = 0 Then Session("AllowGroupToUse_Proj") = False
                If tmpBoolean(6) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If tmpBoolean(7) = 0 Then Session("AllowGroupDelete_Proj") = False
                If tmpBoolean(9) = 0 Then Session("AccessToAccTab_Proj") = False
                If tmpBoolean(10) = 0 Then Session("AllowSetBillingInfo_Proj") = False
                If tmpBoolean(11) = 0 Then Session("AccessToDetailTab_Proj") = False
                If tmpBoolean(13) = 0 Then Session("Show_Proj_History") = False

                ' For the BAS and LITE product flavors, the employee-control restriction is always
                ' skipped, whatever slot 14 holds.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    ' CBool on the byte gives False only for 0. A False value makes
                    ' fp_GetProjectGridSQL, fp_fillChildGrid and fp_PopulateAjaxTable join
                    ' EmployeeControl. That join limits the lists to projects assigned to the
                    ' current user.
                    Session("giProject_SkipEmployeeControl") = CBool(tmpBoolean(14))
                End If
                If tmpBoolean(15) = 0 Then Session("Show_ContractAmount") = False
            End If
        Catch ex As Exception
            ' Errors are rethrown only when security is on. With security off they are ignored and
            ' all permissions stay at their granted defaults.
            If Session("gb_SecurityOn") = True Then Throw
        End Try
    End Sub
    ''' <summary>
    ''' Applies the add-new and group permissions to the toolbar links. It also registers the
    ''' group-button script first under the shared "Alert Message" key, which later registrations
    ''' with the same key in this request cannot replace.
    ''' </summary>
    Private Sub fp_ImplementProjectSecurity()
        ' Description
        '   Check Security & Disable buttons according to permissions
        lnkNew.Enabled = Session("AllowAddNew_Proj")
        lnkGroup.Enabled = Session("AllowGroupToUse_Proj")
        '8395: If AllowGroupToUse security is turned off for projects, disable the "Group" Button
        If Session("AllowGroupToUse_Proj") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled = false> </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled = true> </script>")
        End If
    End Sub

    ''' <summary>
    ''' gets project Defined custom Label
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        'Assign Default Values to label
        Dim mdr As IDataReader = Nothing
        ' Every caption gets a default first, and every field type starts empty. Fields with no
        ' CustomLabel row, or with a NULL caption, therefore keep these values.
        Dim sSQL As String = String.Empty
        Session("gs_Project_CusLabels_1") = "Custom 1"
        Session("gs_Project_CusLabels_2") = "Custom 2"
        Session("gs_Project_CusLabels_3") = "Custom 3"
        Session("gs_Project_CusLabels_4") = "Custom 4"
        Session("gs_Project_CusLabels_5") = "Custom 5"
        Session("gs_Project_CusLabels_6") = "Custom 6"
        Session("gs_Project_CusLabels_7") = "Custom 7"
        Session("gs_Project_CusLabels_8") = "State"
        Session("gs_Project_CusLabels_9") = "Zip"
        Session("gs_Project_CusLabels_10") = "Main Service Tax"
        Session("gs_Project_CusLabels_11") = "Main Expense Tax"
        Session("gs_Project_CusLabels_12") = "Code"
        Session("gs_Project_CusLabels_13") = "Phase"
        Session("gs_Project_CusLabels_14") = "Due Date"
        Session("ProjOther1Type") = ""
        Session("ProjOther2Type") = ""
        Session("ProjOther3Type") = ""
        Session("ProjOther4Type") = ""
        Session("ProjOther5Type") = ""
        Session("ProjOther6Type") = ""
        Session("ProjOther7Type") = ""
        ' Only rows for the Project table are read. Each cFieldName selects which session label it
        ' overrides.
        sSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " &
                  "WHERE cTableName = 'Project'"
        Try
            ' --- Get Labels ---

            mdr = gf_ExecuteReader(sSQL, Session("cnGlobal"))
            ' Field names are compared in upper case, so "other1" and "OTHER1" both match. Names
            ' not listed are ignored. If two rows share a name, the later row wins.
            While mdr.Read
                Select Case CStr(mdr("cFieldName")).ToUpper
                    Case "OTHER1"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            ' The caption replaces the default only when it is not NULL. The field
                            ' type below is stored either way.
                            Session("gs_Project_CusLabels_1") = mdr("cFieldCaption")
                        End If

                        ' Concatenating with an empty string turns a NULL type into "".
                        ' fp_ValidateProjectOther switches on type strings such as NUMERIC, DATE
                        ' and CURRENCY.
                        Session("ProjOther1Type") = mdr("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_2") = mdr("cFieldCaption")
                        End If

                        Session("ProjOther2Type") = mdr("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_3") = mdr("cFieldCaption")
                        End If

                        Session("ProjOther3Type") = mdr("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_4") = mdr("cFieldCaption")
                        End If

                        Session("ProjOther4Type") = mdr("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_5") = mdr("cFieldCaption")
                        End If

                        Session("ProjOther5Type") = mdr("cFieldType") & ""
                    Case "OTHER6"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_6") = mdr("cFieldCaption")
                        End If

                        Session("ProjOther6Type") = mdr("cFieldType") & ""
                    Case "OTHER7"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_7") = mdr("cFieldCaption")
                        End If

                        Session("ProjOther7Type") = mdr("cFieldType") & ""
                    ' The fixed labels from here on carry only a caption; no type is recorded for
                    ' them.
                    Case "STATE LABEL"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_8") = mdr("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_9") = mdr("cFieldCaption")
                        End If
                    Case "MAIN SERVICE TAX (MST)"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_10") = mdr("cFieldCaption")
                        End If
                    Case "MAIN EXPENSE TAX (MET)"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_11") = mdr("cFieldCaption")
                        End If
                    Case "CODE"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_12") = mdr("cFieldCaption")
                        End If
                    Case "PHASE"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_13") = mdr("cFieldCaption")
                        End If
                    Case "DUE DATE"
                        If Not IsDBNull(mdr("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_14") = mdr("cFieldCaption")
                        End If
                End Select
            End While
            gp_CloseReader(mdr)
        Catch ex As Exception
            ' A failed query is passed to the shared handler without stopping the page, so the
            ' defaults set above stay in force.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(mdr)
            sSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Wires client-side behavior. The group link opens the grouping screen in a popup and returns
    ''' false, so no postback happens. The change link and the search box get the scripts that the
    ''' page's client code relies on.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Description This Routine Adds Client Side Script to Buttons
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Project','Project','status=0,top=05,left=212,toolbar=0,height=690,scrollbars=0,resizable=0, width=940');Nwnd.focus();return false;")

        ' Batch change is offered only with update permission. The popup receives the IDs held in
        ' the hidden field hidSelectedRow, which row clicks fill through SaveSelectedIds.
        If Session("AllowUpdate_Proj") = True Then
            lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Project/frmProjectChange.aspx?PIDs=' + document.getElementById('hidSelectedRow').value,'ProjectBatchChange',950,800,1); return false;")
        Else
            lnkChange.Enabled = False
        End If

        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' The search box starts gray; the onclick handler changeColor is attached above for when
        ' the user clicks into it.
        txtFind.ForeColor = System.Drawing.Color.LightGray
    End Sub

    ''' <summary>
    ''' Builds the grid query from the current filters and permissions. fp_GetProjectGridSQL also
    ''' updates VirtualItemCount, ProjectVirtualCount, pfs_Select and pfs_sSQL. Then only the
    ''' requested page is fetched, the grid is bound, and the page's project IDs are copied to the
    ''' session temp table.
    ''' </summary>
    Private Sub fp_PopulateProjectGrid(Optional ByVal PageNumber As Integer = 0)
        Dim sSQL As String
        sSQL = fp_GetProjectGridSQL()
        Session("pfs_sSQL") = sSQL
        ' Only one page of rows is fetched. The page index and the dropdown's row count are passed
        ' through, and the DataGrid pager uses the virtual count set while building the SQL.
        fdt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), PageNumber, CShort(Me.ddRows.SelectedValue), fs_MaxRecords, True)
        ' Bind grid to Datatable
        gridProject.PageSize = CInt(Me.ddRows.SelectedValue)

        ' populate grid with data
        gp_BindGrid(Me.gridProject, fdt)
        fp_CopyProjectIDToTempTable(fdt)

    End Sub
    ''' <summary>
    ''' Rebinds an already fetched page. pGetAll instead rebuilds everything from the database. A
    ''' page index of -1 does nothing. pSkipRowIndexing False lets a row highlight passed back in
    ''' the request be restored.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, _
                        Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)
        If pGetAll = True Then
            'call get data function
            fp_PopulateProjectGrid(Me.gridProject.CurrentPageIndex)
        Else
            ' The virtual count comes from the session value saved by the last count query,
            ' because a fresh page object has none. The pager then matches the query that produced
            ' pDataTable.
            If pCurrentPageIndex <> -1 Then
                gridProject.VirtualItemCount = CInt(Session("ProjectVirtualCount"))
                ' Bind grid to Datatable
                If pCurrentPageIndex = 0 AndAlso Request.Params("CurrentPageNo") <> "" Then
                    gridProject.CurrentPageIndex = CInt(Request.Params("CurrentPageNo"))
                Else
                    gridProject.CurrentPageIndex = pCurrentPageIndex
                End If
                ' pop grids
                gridProject.PageSize = CInt(Me.ddRows.SelectedValue)
                ' populate grid with data
                gp_BindGrid(Me.gridProject, pDataTable)
                ' Copy the selection of project ids from the current page to a temp table
                fp_CopyProjectIDToTempTable(fdt)
                ' rowIndex in the request asks for a row to be highlighted again. It is kept in
                ' ViewState so later postbacks can read it.
                If pSkipRowIndexing = False AndAlso Request.Params("rowIndex") <> "" Then
                    ViewState("rowIndex") = Request.Params("rowIndex")
                    ' When the active-only filter is on and the returned record's Status is not
                    ' Active, that record may no longer be listed, so no row is selected.
                    If Request.Params("Status") <> "Active" And chkShowActive.Checked Then
                        gridProject.SelectedIndex = -1
                    Else
                        ' An index at or beyond the page size is treated as absolute and converted
                        ' to a page-relative one. For example, with PageSize 10 on page 2,
                        ' rowIndex 23 selects row 23 - 20 = 3.
                        If CInt(ViewState("rowIndex")) >= gridProject.PageSize Then
                            Dim rows As Integer = gridProject.CurrentPageIndex * gridProject.PageSize
                            gridProject.SelectedIndex = CInt(ViewState("rowIndex")) - rows
                        Else
                            gridProject.SelectedIndex = CInt(ViewState("rowIndex"))
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces Session("TempTableProjectID") with a one-column table of the non-empty project IDs
    ''' on the current page. With no input table, an empty table is still stored, so the session
    ''' never keeps IDs from an earlier page.
    ''' </summary>
    Private Sub fp_CopyProjectIDToTempTable(ByVal pdt As DataTable)
        ' Description copy project Id values to temp table
        Dim dt As New DataTable
        Dim i As Integer
        dt.Columns.Add("ProjectID", Type.GetType("System.String"))
        If Not pdt Is Nothing Then
            For i = 0 To pdt.Rows.Count - 1
                ' Concatenating with an empty string makes NULL IDs compare as blank, so they are
                ' skipped.
                If pdt.Rows(i)("ProjectID") & "" <> "" Then
                    dt.Rows.Add(New Object() {pdt.Rows(i)("ProjectID")})

                End If
            Next
        End If
        Session("TempTableProjectID") = dt
        dt = Nothing
    End Sub
    Protected Sub gridProject_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridProject.DeleteCommand
        ' The permission is checked again on the server, because disabling the button in
        ' ItemDataBound only affects the rendered control.
        If Not Session("AllowDelete_Proj") Then
            Exit Sub
        End If

        ' Column 2 holds the project ID. It is passed through the session because fp_DeleteCP
        ' reads Session("ProjectID") rather than taking a parameter.
        Session("ProjectID") = e.Item.Cells(2).Text
        fp_DeleteCP()
    End Sub

    'JIRA 14805: Copy and Paste functionality in DataGrid Leaves No Traces behind
    Protected Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        ' Header tooltips use session label 0 as the entity name. Column 9 is the contract type,
        ' and columns 7 and 8 get no tooltip.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = Session("gs_Project_CusLabels_0") & " ID"
            e.Item.Cells(3).ToolTip = "Name of the " & Session("gs_Project_CusLabels_0")
            e.Item.Cells(4).ToolTip = "Manager of a " & Session("gs_Project_CusLabels_0")
            e.Item.Cells(5).ToolTip = "Client of a " & Session("gs_Project_CusLabels_0")
            e.Item.Cells(6).ToolTip = "Status of the " & Session("gs_Project_CusLabels_0")
            e.Item.Cells(9).ToolTip = "Contract Type of the " & Session("gs_Project_CusLabels_0")
        End If
        ' Data rows only: header, footer, pager and separator rows get no click handlers.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'Jira Tk#4581 - START (Changes related to Error while left clicking on any cell- Applied only for first cell) 
            'Jira Tk#4741  START 
            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim() <> "" Then
                ' Both click and hover pass the delete button's client ID and the row's project ID
                ' to SaveSelectedIds. The last argument tells a click (false) from a hover (true),
                ' which supports the CTRL+hover multi-select described in the row tooltip.
                e.Item.Attributes("onclick") = "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & e.Item.Cells(2).Text & "',event,false);"
                e.Item.Attributes("onmouseover") = "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & e.Item.Cells(2).Text & "',event,true);"
                e.Item.Style("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"
                ' RowIndexForSelection is the 1-based absolute row number. For example, PageSize
                ' 10, page 2, item 4 gives 10*2 + 4 + 1 = 25. CurrentPageNo and pRowindex let the
                ' edit page send the user back to the same page, and ProjectLevel=1 marks a
                ' top-level project.
                e.Item.Cells(2).Attributes("onclick") = "javascript:window.location.href='ProjectEdit.aspx?RowIndexForSelection=" & ((gridProject.PageSize * gridProject.CurrentPageIndex) + e.Item.ItemIndex + 1) & "&ProjectID=" & HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString) & "&CurrentPageNo=" & gridProject.CurrentPageIndex & "&pRowindex=" & e.Item.ItemIndex & "&ProjectLevel=1';"
                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(2).ToolTip = "Edit " & Session("gs_Project_CusLabels_0")
            Else
                e.Item.Cells(2).Attributes.Remove("onclick")
                e.Item.Cells(2).Attributes.Remove("onMouseOver")
                e.Item.Cells(2).ToolTip = ""
            End If
        End If
        'Jira Tk#4741  END 
        'Jira Tk#4581 - END
        If e.Item.Cells(6).Text.ToUpper = "INACTIVE" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = FromArgb(0, 128, 128, 128)
            e.Item.Font.Italic = True
        End If
        ' Canceled rows get the same gray with strike-through; inactive rows use italics instead.
        If e.Item.Cells(6).Text.ToUpper = "CANCELED" Then
            e.Item.ToolTip = "Canceled"
            e.Item.ForeColor = FromArgb(0, 128, 128, 128)
            e.Item.Font.Strikeout = True
        End If

        'Delete Button 
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The browser confirm runs before the postback; answering Cancel returns false and
            ' stops the DeleteCommand from firing.
            CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")

            If Not Session("AllowDelete_Proj") Then
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ToolTip = "Delete disabled due to security reason"
            End If
            ' One count query runs per row. A project with at least one phase (a child row with
            ' ProjectIsPhase = -1) gets the plus image that marks it as expandable.
            If gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ParentProjectID = '" & Trim(e.Item.Cells(2).Text) & "' AND ProjectIsPhase = -1;", Session("cnGlobal"), "Double") > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
            End If

            ' Blank padding rows lose the expand button's click handler, so they cannot post an
            ' expand for an empty ID.
            If e.Item.Cells(2).Text = "&nbsp;" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            End If

            ' The expand button is enabled only when the row shows a plus or minus image, meaning
            ' it has or has shown phases.
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Or CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True
            End If
        End If
    End Sub   'END PROC -- gridProject_ItemDataBound

    ''' <summary>
    ''' Fetches the requested page of the saved query. When a search is active, phases are included,
    ''' matching what cmdFind_Click shows for a search. The selection and session edit state are
    ''' then cleared.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        Dim sSQL As String
        gridProject.CurrentPageIndex = e.NewPageIndex
        Session("pPageNumber") = e.NewPageIndex
        ' Get the Current Page Datarows
        sSQL = Session("pfs_sSQL") & ""
        ' Where clause for data view
        If txtFind.Text.Trim <> "" Then
            ' Multiple spaces are collapsed first so the literal patterns below match. All three
            ' forms of the phase exclusion are then removed. For example, "WHERE
            ' Project.ProjectIsPhase <> -1 AND (x)" becomes "WHERE  (x)".
            sSQL = gf_ReplaceMultipleSpacesWithSingleSpace(Session("pfs_sSQL") & "")
            'Bug 5000: Always show phases for the details of a searched project
            sSQL = sSQL.Replace("Project.ProjectIsPhase <> -1 AND", "").Replace("AND Project.ProjectIsPhase <> -1", "").Replace("Project.ProjectIsPhase <> -1", "")
        End If
        ' Page size comes from the dropdown and the record cap from the session. The saved
        ' pfs_sSQL itself is not changed.
        fdt = gf_GetDataTable(Session("cnGlobal"), sSQL, CShort(Me.gridProject.CurrentPageIndex), CShort(Me.ddRows.SelectedValue), Session("MaximumRecords"), False)
        If Not fdt Is Nothing Then
            ' bind grid
            gp_BindGrid(Me.gridProject, fdt)
            ' Copy the selection of project ids from the current page to a temp table
            fp_CopyProjectIDToTempTable(fdt)
        End If

        'grid is not populated with child grids
        'only the top grid is populated
        gridProject.SelectedIndex = -1
        ' Clears the session project, client and mode so nothing stays selected after changing
        ' page.
        fp_ProcessControlData(True)
    End Sub  'END PROC -- gridProject_PageIndexChanged
    ''' <summary>
    ''' Clicking the header of the column already sorted flips the direction. A new column always
    ''' starts ascending. The new order is kept in the session for later query builds and saved as a
    ''' user setting, so the next visit opens with it.
    ''' </summary>
    Private Sub gridProject_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        ' Description Column Header Click for sorting
        Dim dt As DataTable
        Dim sOrderBy As String = ""
        Dim sWhere As String = ""
        Dim iCount As Double
        Dim sWhereFields As String

        ' Example: clicking ProjectName twice gives "ProjectName ASC" and then "ProjectName DESC".
        ' Clicking ClientID next resets to "ClientID ASC".
        If Session("pfs_LastSortField") = e.SortExpression.ToString() Then
            'Check For Sort Order
            If Session("pfs_LastSortOrder") = "ASC" Then
                'Change to descending order
                sOrderBy = e.SortExpression.ToString() & " DESC"
                Session("pfs_LastSortOrder") = "DESC"
            Else
                'Change to ascending order
                sOrderBy = e.SortExpression.ToString() & " ASC"
                Session("pfs_LastSortOrder") = "ASC"
            End If
        Else
            'Default Sort order with new Column
            sOrderBy = e.SortExpression.ToString() & " ASC"
            Session("pfs_LastSortOrder") = "ASC"
        End If
        Session("ProjectSortField") = e.SortExpression.ToString()

        'obtain only the existing table fields, avoid error for computed fields
        dt = gf_GetDataTable(Session("cnGlobal"), "SELECT ProjectID,ProjectName,EmployeeID,ClientID,ProjectStatus,ProjectConType FROM Project WHERE 1=2", CShort(gridProject.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
        sWhereFields = gf_GetSqlLIKESearchString(dt, txtFind.Text.Trim, False, "Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.ProjectStatus,Project.ProjectConType")
        dt = Nothing

        ' The base select is built with phases included (WHERE (1=1)) and without an ORDER BY, so
        ' a filter and a new order can be appended. "(1=1)" also leaves out the active-only
        ' condition.
        Session("pfs_sSQL") = fp_GetProjectGridSQL(True, True) 'Both hierarchy and flat views contains all phases in the order by clause
        ' Where clause for data view
        If txtFind.Text <> "" Then
            sWhere = " AND ( " & sWhereFields & " ) "
        Else
            ' With no search text, the phase exclusion is added back, so the sorted list shows
            ' only top-level projects.
            Session("pfs_sSQL") += " AND Project.ProjectIsPhase <> -1 "
        End If
        If sWhere <> "" Then
            ' The search clause is applied only if it matches rows. When the count is zero,
            ' nothing is appended, and the sort runs over the unfiltered base query.
            iCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Project " & sWhere.Replace("AND", "WHERE"), Session("cnGlobal"), "Double")
            If iCount > 0 Then
                Session("pfs_sSQL") += sWhere
                Me.gridProject.VirtualItemCount = CInt(iCount)
                Session("ProjectVirtualCount") = iCount
            End If
        End If
        ' Saved so fp_GetProjectGridSQL and fp_fillChildGrid use the same order on later requests.
        Session("pfs_OrderBy") = " ORDER BY " & sOrderBy

        ' concatenating where clause & Order by clause w/ the select search string
        Session("pfs_sSQL") += " " & Session("pfs_OrderBy") & ";"

        ' Get the Current Page Datarows
        fdt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), CShort(gridProject.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
        ' populate grid with data
        gp_BindGrid(Me.gridProject, fdt)
        Session("pfs_LastSortField") = e.SortExpression.ToString()

        ' RESET SELECTED INDEX VALUES
        gridProject.SelectedIndex = -1
        ' The order expression without the ORDER BY keyword is stored; fp_GetProjectSettings adds
        ' the keyword back on load.
        gf_WriteSettings(Session("cnGlobal"), "PROJ_GRID_SORTFLD", sOrderBy, True, Session("gs_UserID").ToUpper)
    End Sub

    ''' <summary>
    ''' Row binding for the first level of nested phase grids. Clicking the ID opens
    ''' ProjectEdit.aspx with ProjectLevel=2. Inactive and canceled rows get the same styling as the
    ''' top grid.
    ''' </summary>
    Protected Sub HprojGridChild_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(2).Attributes("onclick") = "javascript:window.location.href='ProjectEdit.aspx?pRowindex=" & e.Item.ItemIndex & "&ProjectID=" & HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString) & "&ProjectLevel=2';"
            e.Item.Cells(2).Style("cursor") = "hand"
            If e.Item.Cells(6).Text.ToUpper = "INACTIVE" Then
                e.Item.ToolTip = "Inactive"
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
                e.Item.Font.Italic = True
            End If
            If e.Item.Cells(6).Text.ToUpper = "CANCELED" Then
                e.Item.ToolTip = "Canceled"
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
                e.Item.Font.Strikeout = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same as the first-level handler, but marks the record as ProjectLevel=3 for the second
    ''' nested grid.
    ''' </summary>
    Protected Sub HprojGridChild2_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(2).Attributes("onclick") = "javascript:window.location.href='ProjectEdit.aspx?pRowindex=" & e.Item.ItemIndex & "&ProjectID=" & HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString) & "&ProjectLevel=3';"
            e.Item.Cells(2).Style("cursor") = "hand"
            If e.Item.Cells(6).Text.ToUpper = "INACTIVE" Then
                e.Item.ToolTip = "Inactive"
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
                e.Item.Font.Italic = True
            End If
            If e.Item.Cells(6).Text.ToUpper = "CANCELED" Then
                e.Item.ToolTip = "Canceled"
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
                e.Item.Font.Strikeout = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the other nested handlers, for the third nested grid, with ProjectLevel=4.
    ''' </summary>
    Protected Sub HprojGridChild3_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(2).Attributes("onclick") = "javascript:window.location.href='ProjectEdit.aspx?pRowindex=" & e.Item.ItemIndex & "&ProjectID=" & HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString) & "&ProjectLevel=4';"
            e.Item.Cells(2).Style("cursor") = "hand"
            If e.Item.Cells(6).Text.ToUpper = "INACTIVE" Then
                e.Item.ToolTip = "Inactive"
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
                e.Item.Font.Italic = True
            End If
            If e.Item.Cells(6).Text.ToUpper = "CANCELED" Then
                e.Item.ToolTip = "Canceled"
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
                e.Item.Font.Strikeout = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles a nested row between plus (collapsed) and minus (expanded). For projGridChild1, only
    ''' the visibility of the existing projGridChild2 changes, because fp_fillChildGrid already
    ''' filled it recursively. For projGridChild2, the third-level grid is filled before it is
    ''' shown. SelectedIndex must point at a real row.
    ''' </summary>
    Public Sub HprojGridChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(sender, DataGrid).ID = "projGridChild1" Then
            If Not CType(sender, DataGrid) Is Nothing Then
                If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild2"), DataGrid).Visible = True
                ElseIf CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Then
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild2"), DataGrid).Visible = False
                End If
            End If
        End If

        If CType(sender, DataGrid).ID = "projGridChild2" Then
            If Not CType(sender, DataGrid) Is Nothing Then
                If Not CType(sender, DataGrid) Is Nothing Then
                    If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                        ' The third-level grid is loaded only when a collapsed row is expanded.
                        ' Collapsing just hides it.
                        fp_fillChildGrid(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).Cells(2).Text, _
                                         CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid))
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid).Visible = True
                    ElseIf CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Then
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid).Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting a top row re-enables New according to permission. It then loads the project's ID,
    ''' name and client into the session in Edit mode.
    ''' </summary>
    Private Sub gridProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridProject.SelectedIndexChanged
        'reEnable New Button
        Dim sProjectID As String
        lnkNew.Enabled = Session("AllowAddNew_Proj")
        sProjectID = gridProject.SelectedItem.Cells(2).Text
        fp_ProcessControlData(True, True, sProjectID)
    End Sub

    ''' <summary>
    ''' Errors are ignored so the logout script is always registered. LogoutNavigator is client-side
    ''' code that runs when the page renders.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        fdt = Nothing
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Resets the screen to its default. The group button is disabled, the grid is rebuilt on page
    ''' 0 with the current filters, and the selection and edit mode are cleared.
    ''' </summary>
    Public Sub fp_CancelCP()
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled =true ></script>")
        lnkGroup.Enabled = False

        lnkNew.Enabled = Session("AllowAddNew_Proj")

        gridProject.Enabled = True
        fp_PopulateProjectGrid(0)
        gridProject.SelectedIndex = -1
        fp_ProcessControlData(True)
        Session("ProjectMode") = ""
    End Sub

    ''' <summary>
    ''' Refuses the delete when the project has time entries, expense entries, transactions or
    ''' phases; each check shows its own alert and stops at the first hit. Only when none exist, and
    ''' gf_DeleteRecord returns 0, are the dependent rows in the other tables removed and the grid
    ''' refreshed.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim sMsg As String
        Dim iResult As Short = 0
        Dim sSQL As String = "SELECT TimeEntry.ProjectID"
        sSQL &= " FROM TimeEntry"
        sSQL &= " WHERE TimeEntry.ProjectID = '" & Trim(Session("ProjectID")) & "';"

        Try
            'TimeLock 13945 - added a verification to see 
            'if a row was deleted then only do the delete code
            sMsg = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            'Only display the message without returning a confirmation,
            'otherwise the delete confirm does not work and the delete event fires
            If sMsg <> "" Then
                ' The alert is registered as a client block instead of returning a confirmation.
                ' The delete confirm on the button has already run client-side, and the mode is
                ' cleared so no edit state stays behind.
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Status: Cannot Delete, because possible time entries, expense entries or Invoices are associated with this project. It is recommended to delete the associated data first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            sSQL = "SELECT ExpenseLog.ProjectID"
            sSQL &= " FROM ExpenseLog"
            sSQL &= " WHERE ExpenseLog.ProjectID = '" & Trim(Session("ProjectID")) & "';"
            ' This check converts the result to Double and treats any nonzero value as related
            ' expense data, whereas the time-entry and transaction checks test for a non-empty
            ' string.
            If gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"), "Double") <> 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Status: Cannot Delete, because possible Expense entries or entries or Invoices are associated with this" & Session("gs_Project_CusLabels_0") & ". It is recommended to use the Archive module or delete the associated data first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            sSQL = "SELECT TransactionTable.ProjectID"
            sSQL &= " FROM TransactionTable"
            sSQL &= " WHERE TransactionTable.ProjectID = '" & Trim(Session("ProjectID")) & "';"

            sMsg = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If Not sMsg = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Status: Cannot Delete, because possible Expense entries or entries or Invoices are associated with this " & Session("gs_Project_CusLabels_0") & ".It is recommended to use the Archive module or delete the associated Transactions first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            ' Phases are child Project rows with ProjectIsPhase = -1. The parent cannot be removed
            ' while any remain.
            sSQL = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Trim(Session("ProjectID")) & "' AND ProjectIsPhase = -1;"
            Dim ipCount As Integer = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"), "Double")
            If ipCount > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Status: Cannot Delete, because It is recommended to first delete the phases for this " & Session("gs_Project_CusLabels_0") & ".'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            iResult = gf_DeleteRecord(Session("ProjectID"), _
            "ProjectID", _
            "Project", _
            Session("gs_DataProvider"), _
            Session("cnGlobal"))

            ' Cleanup runs only when the main delete returns 0. Any exception in the cleanup is
            ' caught by the outer empty Catch, so statements after the failing one are skipped,
            ' while rows already deleted stay deleted.
            If iResult = 0 Then

                'ID CHANGE HISTORY TABLE UPDATE
                gp_ChangeIDHistoryAddRecord(1, "Project", Session("ProjectID"), Session("ProjectID"), Session("gs_UserID").ToString)
                ' delete info from the project group details table
                sSQL = "DELETE FROM ProjectGroupDetail WHERE ProjectID = '" & Trim(Session("ProjectID")) & "'"
                ' Group membership rows for the deleted project are removed first among the
                ' dependent tables.
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)
                'delete info from Project Control Table
                sSQL = "DELETE FROM ProjectControl WHERE ProjectID = '" & Trim(Session("ProjectID")) & "';"
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                'delete info from Employee Control table
                sSQL = "DELETE FROM EmployeeControl WHERE ControlID = '" & Trim(Session("ProjectID")) & "';"
                ' EmployeeControl keys projects by ControlID. The delete does not filter on
                ' ControlType, so any control row with this ID is removed.
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                'delete info from EmployeeProjectData table
                sSQL = "DELETE FROM EmployeeProjectData WHERE ProjectID = '" & Trim(Session("ProjectID")) & "';"
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                'delete the project's to do list items
                sSQL = "DELETE FROM ToDoTable WHERE LinkedRecordID = '" & Trim(Session("ProjectID")) & "' AND EntryType=3;"
                ' Only to-do items of EntryType 3 linked to this ID are removed.
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                'delete info from Project Journal Table
                sSQL = "DELETE FROM ProjectJournal WHERE ProjectID = '" & Trim(Session("ProjectID")) & "';"
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                'delete info from RecurringSchedules Table
                sSQL = "DELETE FROM RecurringSchedules WHERE ProjectID = '" & Trim(Session("ProjectID")) & "';"
                Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                ' Refresh Grid on Delete record
                fdt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), CShort(gridProject.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                fp_RefreshGrid(fdt, False, gridProject.CurrentPageIndex, True)
                gridProject.SelectedIndex = -1
            End If
            Try
                ' Logged whenever none of the blocking checks stopped the delete, even when
                ' gf_DeleteRecord returned nonzero. Logging failures are ignored.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Delete", Session("ProjectID").ToString.Trim & " ")
            Catch ex As Exception
            End Try
        Catch
        Finally
            iResult = Nothing
            sSQL = Nothing
            sMsg = Nothing
        End Try
    End Sub
    ' Shows number of grid rows
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' A new page size changes how many pages exist, so paging restarts at page 0 before the
        ' index is saved and the grid rebuilt.
        gridProject.CurrentPageIndex = 0
        'Write Number of rows to user_screen_settingstable
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PROJECT", Me.ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        fp_ProcessControlData(True)
        Session("ProjectMode") = ""
        gridProject.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' Counts employees and clients whose Status is NULL or Active. When either count is zero, an
    ''' explanatory page with a retry link is written and the response ends.
    ''' </summary>
    Private Sub ff_Emp_Cli_Exists()

        Dim cmdObj As OleDbCommand
        Dim iExist As Integer

        'TimeLock 11922: only active employees count

        iExist = gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE Status Is NULL OR Status='Active';", Session("cnGlobal"), "Double")
        ' Only active or status-less employees count. If none exist, the page stops before the
        ' client check.
        If iExist = 0 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Employees " _
                           & "in your " + Session("gs_MyProductName") + " data file.</B></FONT><br><P><P>If Employee(s) exist then make sure at least one Employee " _
                           & "is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            cmdObj.Dispose()
            Response.End()
        End If

        iExist = gf_ExecuteQueryScalar("SELECT COUNT(ClientID) FROM Client WHERE Status IS Null OR Status='Active';", Session("cnGlobal"), "Double")
        If iExist = 0 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Clients " _
                           & "in your " + Session("gs_MyProductName") + " data file.</B></FONT><br><P><P>If Client(s) exist then make sure at least one Client " _
                           & "is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            cmdObj.Dispose()
            Response.End()
        End If
        cmdObj.Dispose()
    End Sub

    ''' <summary>
    ''' Opening the edit page with no ProjectID starts a new project.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        'Calls New Click Part of main click 
        Response.Redirect("ProjectEdit.aspx")
    End Sub

    ''' <summary>
    ''' Counts matching projects across all six searchable columns, then rebuilds pfs_Select and
    ''' pfs_sSQL with the search clause and binds page 0. With an empty box, it rebuilds the default
    ''' filtered list. With no matches, it shows the default grid and a message.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        ' Description Searches For The Given String In All Fields Of The Grid
        If Session("ProjectSortField") = "" Then
            Session("ProjectSortField") = "ProjectID"
        End If
        Session("ProjectMode") = ""
        Dim dt As DataTable = Nothing
        Dim sMsg As String
        Dim sSQLEnterprise As String
        Dim sWhere As String
        Dim iCount As Integer
        Dim iRows As Integer
        Dim sSQL As String = "SELECT COUNT(*) FROM Project "
        sWhere = ""
        iCount = 0
        iRows = 0
        ' The empty schema query gives gf_GetSqlLIKESearchString the column types for the six
        ' searchable fields. The resulting clause is then used in the count.
        If txtFind.Text <> "" Then
            dt = gf_GetDataTable(Session("cnGlobal"), "SELECT ProjectID,ProjectName,EmployeeID,ClientID,ProjectStatus,ProjectConType FROM Project WHERE 1=2;", CShort(gridProject.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
            sWhere = gf_GetSqlLIKESearchString(dt, txtFind.Text.Trim, False, "Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.ProjectStatus,Project.ProjectConType")
            dt = Nothing
            sSQL = sSQL & " WHERE (" & sWhere & ") "
        End If
        ' The count runs against the whole Project table. It does not apply the employee-control,
        ' active-only or own-projects filters that the grid query applies.
        iCount = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"), "Double")
        sMsg = ""
        sMsg = "Your search did not return any results." + "\n" + "\n" + _
             "Application only returns results that contain all of the words in your search text. Make sure you have entered the correct text." + "\n" + _
             "To display the data without any search criterion, leave the search box blank and click on the Find icon."
        Try
            If iCount > 0 Then
                iRows = iCount
                If iRows = 0 Then
                    Alert.Show(sMsg, "", False, "", Me.Page.Title)
                    'SELECT CLAUSE w/ order by clause
                    Session("pfs_sSQL") = Session("pfs_Select") & Session("pfs_OrderBy") & ";"
                    'call Navigate to Page 1
                    gridProject.CurrentPageIndex = 0
                    ' Get the Current Page Datarows
                    fdt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                    ' populate grid with data
                    gp_BindGrid(Me.gridProject, fdt)
                    gridProject.SelectedIndex = -1
                    Session("fs_ProjectWhere") = ""
                Else
                    ' The pager is sized from the search count before the page query runs.
                    gridProject.VirtualItemCount = iRows
                    If txtFind.Text <> "" Then
                        ' Spaces are collapsed so the " WHERE " tests below and the later
                        ' phase-filter replacements see a single form of the SQL.
                        Session("pfs_sSQL") = gf_ReplaceMultipleSpacesWithSingleSpace(Session("pfs_sSQL") & "")
                        Session("pfs_Select") = gf_ReplaceMultipleSpacesWithSingleSpace(Session("pfs_Select") & "")
                        If (Session("pfs_sSQL") & "".ToUpper).Contains(" WHERE ") = True Then
                            If (Session("pfs_Select") & "".ToUpper).Contains(" WHERE ") = True Then
                                ' When both the current query and the saved select already contain
                                ' a WHERE, the search is appended with AND. GoTo skips the
                                ' assignment that would start a new WHERE. Otherwise the clause
                                ' starts with WHERE, for example " WHERE (ProjectName LIKE ...) ".
                                Session("fs_ProjectWhere") = " AND (" & sWhere & " ) "
                                GoTo NavigatePage
                            End If
                        End If
                        Session("fs_ProjectWhere") = " WHERE (" & sWhere & " ) "
                    Else
                        'Stmt rewritten by adding phase where stmt, if no searchword is specified.
                        Session("pfs_Select") = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,"
                        Session("pfs_Select") += " Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType"
                        Session("pfs_Select") += " FROM Project"
                        If chkShowActive.Checked Then
                            Session("pfs_Select") += " WHERE (Project.ProjectStatus = 'Active' OR Project.ProjectStatus = 'Main') AND Project.ProjectIsPhase <> -1 "
                        Else
                            Session("pfs_Select") += " WHERE Project.ProjectIsPhase <> -1 "
                        End If
                        Session("fs_ProjectWhere") = ""
                    End If
NavigatePage:
                    'SELECT CLAUSE w/ order by clause
                    Session("pfs_sSQL") = Session("pfs_Select") & Session("fs_ProjectWhere") & Session("pfs_OrderBy") & ";"
                    'call Navigate to Page 1
                    sSQLEnterprise = Session("pfs_sSQL") & ""

                    gridProject.CurrentPageIndex = 0

                    ' For a search, every spacing variant of the phase exclusion is removed, so
                    ' phases of the matched projects are listed with them. The saved pfs_sSQL
                    ' keeps the exclusion, and gridProject_PageIndexChanged removes it again on
                    ' each page change.
                    If txtFind.Text.Trim <> "" Then
                        'Bug 7175: show phases of the searched projects
                        sSQLEnterprise = sSQLEnterprise.Replace("Project.ProjectIsPhase <> -1 AND", "").Replace("Project.ProjectIsPhase <> -1  AND", "").Replace("AND Project.ProjectIsPhase <> -1", "").Replace("Project.ProjectIsPhase <> -1", "")
                        fdt = gf_GetDataTable(Session("cnGlobal"), sSQLEnterprise, 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                    Else
                        ' With no search text, the grid SQL is rebuilt from scratch. This also
                        ' overwrites pfs_Select and pfs_sSQL and recounts the virtual items.
                        Dim sSQLFast As String = fp_GetProjectGridSQL()
                        fdt = gf_GetDataTable(Session("cnGlobal"), sSQLFast, 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                    End If
                    If Not txtFind.Text = ("") Then
                        If chkShowActive.Checked = True Then
                            Dim gValue As String
                            ' Looks up the status of the project whose ID equals the search text.
                            ' Single quotes are doubled, and a colon is appended when the text has
                            ' none. For example, "ABC" looks up ProjectID "ABC:", while "ABC:01"
                            ' is used as typed.
                            gValue = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID='" & IIf(txtFind.Text.Trim.Contains(":"), txtFind.Text.Trim.Replace("'", "''") & "'", txtFind.Text.Trim.Replace("'", "''") & ":'"), Session("cnGlobal"))
                            ' With the active-only filter on, searching for an inactive or
                            ' archived ID shows a message, and the unfiltered default list is
                            ' rebuilt in place of the search result.
                            If gValue.ToString = "Inactive" Or gValue.ToString = "Archived" Then
                                Alert.Show("The record you are looking for is either archived, inactive or does not exist. If you have set any filters, you may need to turn them off and try again.", "", False, "", Me.Page.Title)
                                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
                                Exit Sub
                            End If
                        End If
                    End If
                    gp_BindGrid(Me.gridProject, fdt)

                    gridProject.SelectedIndex = -1
                End If

            Else  ' No Results Returned from Query
                ' No matches: the default list is rebuilt on page 0 and then the explanatory
                ' message is shown.
                gridProject.CurrentPageIndex = 0
                gridProject.SelectedIndex = -1
                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
                Alert.Show(sMsg, "", False, "", Me.Page.Title)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

    ''' <summary>
    ''' pDoReset clears the session selection (mode, project, client). pDoFlood with a non-empty pID
    ''' loads that project's name, ID and client into the session and sets Edit mode. If no row
    ''' matches, the fields stay as they were, or cleared when reset was also requested.
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, _
                                      Optional ByVal pID As String = "")
        If pDoReset = True Then
            Try
                fs_ChildNodes.Clear()
                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                Session("pClientID") = ""
            Catch ex As Exception

            End Try
        End If
        If pDoFlood = True Then
            Dim mdr As IDataReader = Nothing
            Dim tmpdate As DateTime
            Dim sSQL As String = String.Empty
            Dim sDate As String = String.Empty
            If pID <> "" Then
                ' The ID is placed inside the quoted literal as given.
                sSQL = "SELECT * FROM Project WHERE ProjectID = '" & pID & "';"
                Try
                    mdr = gf_ExecuteReader(sSQL, Session("cnGlobal"))
                    If mdr.Read Then
                        ' Edit mode and the project's ID, name and client are set only when a row
                        ' was found.
                        Session("ProjectMode") = "Edit"
                        Session("ProjectName") = mdr("ProjectName")
                        Session("ProjectID") = mdr("ProjectID") & ""
                        Session("pClientID") = mdr("ClientID")
                        ' "0" is stored in CheckSameAsClient each time a project is loaded here.
                        Session("CheckSameAsClient") = "0"
                    End If

                    gp_CloseReader(mdr)
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    gp_CloseReader(mdr)
                    sSQL = Nothing
                    tmpdate = Nothing
                    sDate = Nothing

                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' fp_CancelCP registers the disabled group-button script first. The later registrations use
    ''' the same key in the same request, so that first block is the one kept, while lnkGroup is set
    ''' from the permission. Mode is set to New last, because the reset call before it clears
    ''' ProjectMode.
    ''' </summary>
    Private Sub fp_ClickNew()
        fp_CancelCP()
        If Session("AllowGroupToUse_Proj") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled = false> </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript document.getElementById('cmdGroup').disabled =true> </script>")
        End If
        lnkGroup.Enabled = Session("AllowGroupToUse_Proj")
        fp_ProcessControlData(True)
        Session("ProjectMode") = "New"
    End Sub

    ''' <summary>
    ''' Only clears the edit mode; the help content is shown by client-side markup.
    ''' </summary>
    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ProjectMode") = ""
    End Sub

    ''' <summary>
    ''' Any existing Project row with the trimmed ID counts as a duplicate. In that case an alert
    ''' naming the entity is registered and True is returned.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        Dim lMatch_Id As Integer
        lMatch_Id = gf_ExecuteQueryScalar("SELECT Count(*) FROM Project WHERE ProjectID='" & Trim(ProjID) & "'", Session("cnGlobal"), "Double")
        If lMatch_Id > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You have entered a duplicate " & Session("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Fills the page-level table only when it is empty or a refill is forced. The query uses the
    ''' ID currently in Session("ProjectID").
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        Dim sSQL As String
        If f_dtProject.Rows.Count < 1 Or FillTable = True Then
            sSQL = "SELECT Project.* FROM Project WHERE ProjectID='" & CStr(Session("ProjectID")) & "'"
            fdaDest = New OleDbDataAdapter(sSQL, CStr(Session("gs_ConnectString")))
            fdaDest.Fill(f_dtProject)
        End If
    End Sub

    ''' <summary>
    ''' True marks unbilled time entries of the session project as billable (TEBill -1), but only
    ''' for activities flagged billable. False clears the billable flag on all of its entries.
    ''' Errors are ignored.
    ''' </summary>
    Private Sub fp_MarkTEasBillable(ByVal blnBillable As Boolean)

        'BRINOMEX0013: ENH: Option to Mark Outstanding Time Entries Bill for a Project
        Dim sSQLRange As String = String.Empty
        If blnBillable Then
            sSQLRange = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = '" & Session("ProjectID")
            sSQLRange = sSQLRange & "') AND (TEBill = 0)  AND (ActivityID IN (SELECT ActivityID FROM "
            sSQLRange = sSQLRange & "Activity WHERE ActivityBillable = -1)));"

        ElseIf blnBillable = False Then
            sSQLRange = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = '" & Session("ProjectID")
            sSQLRange = sSQLRange & "') AND (TEBill = -1));"

        End If

        Try
            gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection),
                        sSQLRange)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Builds three lookup lists for the page's autocomplete controls and keeps them in the
    ''' session: clients, managers and projects. Each list has its own Try, so a failure in one
    ''' still lets the others load. FloodClientOnly stops after the client list.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)

        Dim drc As DataRow
        Dim dtc As DataTable
        Dim ssot As String

        Try
            ' get client list with ID and name
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ssot = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else

                'BQESV-784: Added additional fields
                ssot = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If
            'BQESV-595: allowing both types of clients, assigned to a timekeeper and unassigned
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ' When employee control applies, only clients that own at least one project
                ' assigned to the user (EmployeeControl with ControlType 1) are listed.
                ssot &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                ssot &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ssot += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                ssot &= "ON Project.ProjectID = EC2.ControlID) EC "
                ssot &= "ON Client.ClientID = EC.ClientID "
            End If

            ' Only active or status-less clients are listed.
            ssot &= " WHERE (Status = 'Active'  OR Status Is Null) "

            Dim sClientFilters As String = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
            ssot &= " ORDER BY Client.ClientID;"

            dtc = gf_GetDataTable(Session("cnGlobal"), ssot, 0, 10, CInt(Session("MaximumRecords")), True)

            ' Adding a null entry for the ajax control to work.
            ' This is because if a Project ID is to be copied as is from the clients list, and a blank entry
            ' is not available to begin with, the ajax control does not accept it as a valid project ID.
            drc = dtc.NewRow
            ' A blank first row is inserted so the autocomplete control can accept an ID copied in
            ' as typed, as the comment above explains.
            drc(0) = ""
            dtc.Rows.InsertAt(drc, 0)

            Session("ClientData") = dtc

        Catch ex As Exception
        End Try
        If FloodClientOnly = True Then Exit Sub
        Try
            'get manager list
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Manager entries use the same " |. " separated format as the client entries: ID,
                ' last name, first name, initial and title.
                ssot = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ssot = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            ssot &= " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            Dim sFilters As String = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' A trailing comma is trimmed from the saved employee filter string.
            If sFilters.EndsWith(",") Then sFilters = sFilters.Substring(0, sFilters.Length - 1)
            ssot &= " ORDER BY EmployeeID;"
            dtc = gf_GetDataTable(Session("CnGlobal"), ssot, 1, 100, CInt(Session("MaximumRecords")), True)
            Session("ManagerData") = dtc
            dtc.Dispose()
        Catch ex As Exception
        End Try
        'Get Project List for Project Copy Paste
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ssot = "SELECT ProjectID  AS ID FROM Project "
            Else
                ssot = "SELECT ProjectID  AS ID   FROM Project "
            End If
            ' The project list joins EmployeeControl whenever employee control is not skipped.
            ' Unlike the client list, it does not test whether security is on or whether the user
            ' is SUPERVISOR.
            If Session("giProject_SkipEmployeeControl") = False Then
                ssot += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                ssot &= " ON Project.ProjectID = EC.ControlID "
            End If
            'BQESV-595: allowing both types of projects, assigned to a timekeeper and unassigned
            ssot &= " WHERE ( ProjectStatus <> 'Inactive')"
            ' Without read-all permission, non-supervisors see only projects where they are the
            ' EmployeeID.
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                ssot += " AND EmployeeID='" & Session("gs_UserID") & "'"
            End If
            ssot &= "  ORDER BY ProjectID;"

            dtc = gf_GetDataTable(Session("CnGlobal"), ssot, 1, 100, CInt(Session("MaximumRecords")), True)

            Session("ProjPhaseData") = dtc
            dtc.Dispose()

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same bar-separated parsing as fp_GetProjectSecurity, for module 6 with 17 slots.
    ''' Only slot 3 is used, to allow or block adding a client from the project screen. All errors
    ''' are ignored, leaving the permission granted.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        ' Description Get Security Permission for Current User
        ' this code is for getting Client Security while loading the project 
        Dim tmpBoolean(16) As Byte
        Dim idx As Short
        Dim sAllStr As String
        Try
            Session("AllowAddNew_ClientProjScreen") = True
            'Make sure it is initialized to all 1 because the 
            'function gf_GetSecuritySettings can return something less than our max; this 
            'means the security settings were saved without new keys and you MUST turn on
            'all new permissions...

            For idx = 0 To tmpBoolean.Length - 1
                tmpBoolean(idx) = "1"
            Next
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                sAllStr = gf_GetSecuritySettings(6, UID, Session("cnGlobal"), True, False)
                'check sAllStr, if there are double bars then 
                'add a '1' in between. otherwise when vb.net splits
                'into an array you will get empty elements.
                'don't forget you have to run this 3 times
                sAllStr = sAllStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' need to chop the front and back bars off...
                If Left(sAllStr, 1) = "|" Then
                    sAllStr = Mid(sAllStr, 2, sAllStr.Length - 2)
                End If

                idx = 0
                For tmpShort As Short = 0 To Len(Trim(sAllStr)) - 1 Step 2
                    Try
                        tmpBoolean(idx) = "1"
                    Catch
                    End Try
                    Try
                        tmpBoolean(idx) = CByte(sAllStr.Substring(tmpShort, 1))
                    Catch
                    End Try
                    idx += 1
                Next
                If tmpBoolean(3) = 0 Then Session("AllowAddNew_ClientProjScreen") = False
            End If
        Catch ex As Exception
            'Ignore errors
        End Try
    End Sub
    ''' <summary>
    ''' chkShowActive_CheckedChanged
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged
        ' The grid is rebuilt through fp_CancelCP with the new checkbox state first. The choice is
        ' then saved as "1" or "0" for this user, so fp_GetProjectSettings restores it on the next
        ' visit.
        fp_CancelCP()
        If chkShowActive.Checked = True Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the project has time entries with TEBillStatus 'L' or NULL, or expense
    ''' entries with ELBilled 'L' or NULL. Otherwise it returns True. On an exception the function
    ''' ends without a Return, so it yields the Boolean default False.
    ''' </summary>
    Private Function cmdChageStatus(ByVal sProjectID As String) As Boolean
        Dim strSavedVal As String
        Dim sSQL As String
        Try

            sSQL = "SELECT TimeEntry.ProjectID"
            sSQL &= " FROM TimeEntry"
            sSQL &= " WHERE TimeEntry.ProjectID = '" & sProjectID & "' AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"
            strSavedVal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If Not strSavedVal = "" Then
                Return False
            End If

            sSQL = "SELECT ExpenseLog.ProjectID"
            sSQL &= " FROM ExpenseLog"
            sSQL &= " WHERE ExpenseLog.ProjectID = '" & sProjectID & "' AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"
            strSavedVal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If Not strSavedVal = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            'Ignore errors
        End Try
    End Function

    ''' <summary>
    ''' Walks the phase tree breadth first through ParentProjectID. The list grows while i moves
    ''' through it, so each discovered child is queried in turn. Example: A has B and C, B has D,
    ''' and the result is "'B','C','D'". The starting node is not included, and on an error the
    ''' function returns Nothing.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim sSQL As String = String.Empty
        Dim i As Integer = 1
        Dim mdrChild As IDataReader = Nothing
        Dim sTopNode As String
        Dim sbChildNodes As New System.Text.StringBuilder
        Dim sArrChildNodes As ArrayList

        sTopNode = pSelectedAccID.Trim
        sArrChildNodes = New ArrayList()
        sArrChildNodes.Add(sTopNode)

        Try
            ' i is a 1-based cursor into a list that keeps growing. The loop ends once every node
            ' added so far has been queried for children.
            While sArrChildNodes.Count >= i
                sSQL = "SELECT ProjectID from Project WHERE ParentProjectID = '" & sArrChildNodes(i - 1) & "';"
                mdrChild = gf_ExecuteReader(sSQL, Session("cnGlobal"))
                While mdrChild.Read
                    sArrChildNodes.Add(mdrChild("ProjectID"))
                    sbChildNodes.Append("'" & mdrChild("ProjectID") & "'" & ",")
                End While
                i += 1
                gp_CloseReader(mdrChild)
            End While
            'remove the last comma
            If sbChildNodes.Length Then
                sbChildNodes.Remove(sbChildNodes.Length - 1, 1)
            End If
            Return sbChildNodes.ToString
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(mdrChild)
        End Try
    End Function

    ''' <summary>
    ''' Checks parallel arrays of text boxes and type names. Empty boxes and unknown types pass. The
    ''' first invalid value registers an alert, clears that box and returns False. Currency values
    ''' are rewritten in place into the formatted currency form.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As WebControls.TextBox, ByVal othertype() As String) As Boolean

        Try
            'Description  ValidateProjectOther to assure correct data entry has taken
            ' place
            Dim i As Short
            For i = 0 To txtOther.Length - 1
                If Not txtOther(i).Text = "" Then
                    Dim strtype As String
                    strtype = othertype(i).ToUpper
                    Select Case strtype
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(i).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Please enter a valid Numeric Value.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(i).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Please enter a valid Date.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Currency style accepts symbols and thousands separators. Under
                                ' an en-US culture, "$1,234.5" parses to 1234.5, which is then
                                ' reformatted as currency.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")

                            Catch ex As Exception

                                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Please enter a valid Currency Value. '); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End Try
                    End Select

                End If

            Next

            Return True
        Catch ex As Exception
            ' Unexpected errors are passed on to the caller.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' used for both child and sub child grids
    ''' </summary>
    ''' <param name="pID">Project ID</param>
    ''' <param name="grdObj">Grid Object to be populated based on the calling parent</param>
    ''' <remarks></remarks>
    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid)
        ' Loads the phases (ProjectIsPhase = -1) of project pID into grdObj with the same
        ' permission and active-only filters as the top grid. It then recurses into each row's
        ' nested grid, so one call fills every level below. It also overwrites
        ' Session("pfs_Select") and the fdt field, which cmdFind_Click and fp_RefreshGrid read
        ' later.
        Dim sExecStmt As String
        'Rewritten the stmt for the Child grids to use LastRecUpdated
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            sExecStmt = "SELECT Project.ProjectID,Project.ProjectName," _
               & "Project.EmployeeID,Project.ClientID,Project.LastUpdated," _
               & "Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType" _
               & " FROM Project"
            'BQESV-595: fetch both types of projects, assigned to a timekeeper and unassigned
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ' Employee control restricts phases to those assigned to the user, unless security
                ' is off or the user is SUPERVISOR.
                sExecStmt += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sExecStmt &= "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                ' With active-only on, only Active or Main phases are listed.
                sExecStmt &= " WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                sExecStmt &= " WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 "
            End If
        Else
            sExecStmt = "SELECT Project.ProjectID,Project.ProjectName," _
               & "Project.EmployeeID,Project.ClientID,Project.LastUpdated," _
               & "Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType" _
               & " FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sExecStmt += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sExecStmt &= "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                ' Without read-all permission, only phases where the user is the EmployeeID are
                ' listed, with the same optional active-only condition.
                sExecStmt += "  WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Session("gs_UserID") & "' AND " _
                   & "(ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                sExecStmt += "  WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Session("gs_UserID") & "'"
            End If
        End If
        ' The shared select is replaced by this child query.
        Session("pfs_Select") = sExecStmt
        Dim sSoot As String
        ' Uses the user's saved grid order when there is one, otherwise LastUpdated descending,
        ' like the top grid.
        If Session("pfs_OrderBy") <> "" Then
            sSoot = Session("pfs_OrderBy")
        Else
            sSoot = " ORDER BY Project.LastUpdated DESC"
        End If
        sExecStmt = sExecStmt & sSoot & ";"

        fdt = gf_GetDataTable(Session("cnGlobal"), sExecStmt, 1, 0, fs_MaxRecords, True)
        ' A project with no phases leaves the grid untouched, so it keeps whatever it showed
        ' before.
        If fdt.Rows.Count > 0 Then

            Dim rowidx As Integer = 0
            grdObj.DataSource = Nothing

            ' Child grid headers take the custom entity name for the ID and Status columns and the
            ' client label from the session.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                grdObj.Columns.Item(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                grdObj.Columns.Item(5).HeaderText = Session("Client_CustomLabel")
                grdObj.Columns.Item(6).HeaderText = Session("gs_Project_CusLabels_0") & " Status"
            End If
            grdObj.DataSource = fdt

            ' populate grid with data (current contents)
            grdObj.DataBind()

            ' indent the rows
            Dim count As Object
            ' Each row costs one count query to decide whether it shows a plus image, and another
            ' fetch when it recurses. Deep or wide trees therefore issue many queries per expand.
            For rowidx = 0 To grdObj.Items.Count - 1
                If grdObj.Items.Count > 0 Then
                    count = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Trim(grdObj.Items(rowidx).Cells(2).Text) & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))
                    If CInt(count) > 0 Then
                        CType(grdObj.Items(rowidx).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                        'Fix BRINOMEX-2980 -Handle Object reference error
                        If Not gridProject.DataSource Is Nothing AndAlso CType(gridProject.Items(rowidx).FindControl("projGridChild1"), DataGrid).Items.Count > 0 AndAlso _
                            CType(gridProject.Items(rowidx).FindControl("projGridChild1"), DataGrid).Items.Count < rowidx Then
                            CType(CType(gridProject.Items(rowidx).FindControl("projGridChild1"), DataGrid).Items(rowidx).FindControl("projGridChild2"), DataGrid).Visible = False
                        End If
                        ' The row's expand button is enabled because it now shows the plus image.
                        If CType(grdObj.Items(rowidx).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Or CType(grdObj.Items(rowidx).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                            CType(grdObj.Items(rowidx).FindControl("ImageP"), ImageButton).Enabled = True
                        End If
                        'Bug#10573
                        If CType(grdObj.Items(rowidx).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                            If Not gridProject.DataSource Is Nothing AndAlso CType(gridProject.Items(rowidx).FindControl("projGridChild1"), DataGrid).Items.Count > 0 AndAlso _
                           CType(gridProject.Items(rowidx).FindControl("projGridChild1"), DataGrid).Items.Count < rowidx Then
                                CType(CType(gridProject.Items(rowidx).FindControl("projGridChild1"), DataGrid).Items(rowidx).FindControl("projGridChild2"), DataGrid).Visible = False
                            End If
                        End If

                        'jira tk# 3095 : To continue search if the loaded project item`s child item is not found in current page : only if current page count is less than total item count.
                        If Not CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid) Is Nothing Then
                            ' Recursion fills the next level at once. If the row is still
                            ' collapsed (plus image), that next-level grid is then hidden, so it
                            ' is only revealed by HprojGridChild_SelectedIndexChanged.
                            fp_fillChildGrid(CType(grdObj.Items(rowidx).Cells(2).Text.Trim, String), CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid))

                            If CType(grdObj.Items(rowidx).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                                If grdObj.Items.Count > 0 Then
                                    CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid).Visible = False
                                End If
                            End If
                        End If
                        'jira tk#3095 end
                        If Not CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid) Is Nothing Then
                            ' Looks at the next-level grid's row with the same index, when it
                            ' exists. If that row has phases and is collapsed, its third-level
                            ' grid is hidden too.
                            If rowidx < CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid).Items.Count Then
                                count = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Trim(CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid).Items(rowidx).Cells(2).Text) & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))
                                If CInt(count) > 0 Then
                                    If Not CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid).Items(rowidx).FindControl("projGridChild3") Is Nothing Then
                                        If CType(CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid).Items(rowidx).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                                            CType(CType(grdObj.Items(rowidx).FindControl("projGridChild2"), DataGrid).Items(rowidx).FindControl("projGridChild3"), DataGrid).Visible = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub



    ''' <summary>
    ''' Bound expand and collapse button
    ''' </summary>
    Protected Sub gridProject_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.ItemCommand

        ' DataGrid raises ItemCommand for every command posted from a row, including Delete, so
        ' this toggle runs for any row command when the expand image is present. Plus switches to
        ' minus and shows the first child grid; minus does the reverse.
        If Not CType(e.Item.FindControl("ImageP"), ImageButton) Is Nothing Then
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                ' The child grid is hidden with the CSS display style rather than Visible, so it
                ' is still rendered and keeps its rows in the page.
                CType(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "block"
            ElseIf CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                CType(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "none"
            End If

            If Not CType(e.Item.FindControl("projGridChild1"), DataGrid) Is Nothing Then
                ' The child grid is refilled on both expand and collapse, so its rows always
                ' reflect the current database and filters.
                fp_fillChildGrid(CType(e.Item.Cells(2).Text.Trim, String), CType(e.Item.FindControl("projGridChild1"), DataGrid))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds the report path from the session reports folder. The only filter passed is the
    ''' active-only condition, written in the report's {Table.Field} formula syntax, and only when
    ''' the box is checked.
    ''' </summary>
    Private Sub fp_PrintReport(ByVal reportName As String)
        Dim crReportPath As String
        Dim sCriteria As String
        Session("ProjectMode") = ""
        crReportPath = Session("ReportsPath") & reportName

        sCriteria = ""
        If chkShowActive.Checked = True Then
            sCriteria = "({Project.ProjectStatus}='Active' OR {Project.ProjectStatus}='Main')"
        End If
        gp_PrintReportWithFilters(crReportPath, sCriteria, Nothing, Nothing)

    End Sub

    Private Sub lnkPrintProjectDetailList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectDetailList.Click
        fp_PrintReport("\Project\Project Master File(detail).rpt")
    End Sub

    Private Sub lnkPrintProjectAcctTranDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectAcctTranDetails.Click
        fp_PrintReport("\Billing\Account Transaction.rpt")
    End Sub

    Private Sub lnkPrintProjectTEAcct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectTEAcct.Click
        fp_PrintReport("\Project\Project Account Details.rpt")
    End Sub

    Private Sub lnkPrintProjectExpenseByExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectExpenseByExp.Click
        fp_PrintReport("\Project\\Project Expense By Expense Code.rpt")
    End Sub

    Private Sub lnkPrintProjectGrps_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectGrps.Click
        fp_PrintReport("\Project\Project Groups.rpt")
    End Sub

    Private Sub lnkPrintProjectMgrBillngAnalys_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectMgrBillngAnalys.Click
        fp_PrintReport("\Project\Project Manager Billing Analysis.rpt")
    End Sub

    Private Sub lnkPrintProjectTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectTE.Click
        fp_PrintReport("\Project\Project Time & Expense.rpt")
    End Sub

    Private Sub lnkPrintProjectTimeRecords_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectTimeRecords.Click
        fp_PrintReport("\Project\Project Time Records.rpt")
    End Sub

    Private Sub lnkPrintProjectDueDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintProjectDueDate.Click
        fp_PrintReport("\Project\Project Due Date.rpt")
    End Sub

    ''' <summary>
    ''' Runs a count query, then builds the matching select. Both share the same filters:
    ''' employee-control join, active-only, phase exclusion, own-projects restriction and any
    ''' SearchString query parameter. The count sets the pager's virtual item count and the session
    ''' copy. The select is stored in pfs_Select, and the ordered form in pfs_sSQL.
    ''' </summary>
    Private Function fp_GetProjectGridSQL(Optional ByVal pWithoutOrderClause As Boolean = False, _
                                          Optional ByVal pIncludePhases As Boolean = False) As String

        Dim sSQL As String = ""
        Dim sGridSoot As String = ""
        Dim sExecStmt As String = ""
        Dim iCount As Integer
        sExecStmt = "SELECT COUNT(*) FROM Project "
        'TimeLock 13788: 'Show Active Project Only' checkbox also applies to 'Advanced Search'

        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            ' Employee control restricts the count to projects assigned to the user, using the
            ' same join as the select built below.
            sExecStmt += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
            sExecStmt &= " ON Project.ProjectID = EC.ControlID "
            If chkShowActive.Checked = True Then
                ' The count always excludes phases, even when the caller asks the select to
                ' include them with pIncludePhases.
                sExecStmt &= " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') AND ProjectIsPhase <> -1 "
            Else
                sExecStmt &= " WHERE ProjectIsPhase <> -1 "
            End If
        Else
            If chkShowActive.Checked = True Then
                sExecStmt &= " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') AND ProjectIsPhase <> -1"
            Else
                sExecStmt &= " WHERE ProjectIsPhase <> -1"
            End If
            ' The own-projects restriction is applied only in the branch without the
            ' employee-control join, in both the count and the select.
            If Session("AllowReadUpdateDeleteAll_Proj") = False Then
                sExecStmt += " AND EmployeeID= '" & Session("gs_UserID") & "' "
            End If
        End If
        Dim sSysSearchString As String
        ' An advanced search from another screen arrives as the SearchString query parameter.
        ' WSSearch appends its conditions to the count here and to the select below.
        sSysSearchString = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))
        If sSysSearchString <> String.Empty Then
            Dim clsSearchObj As New clsSearch.WSSearch(clsSearch.enModule.Project)
            sExecStmt = clsSearchObj.AddWhereClause(sExecStmt, sSysSearchString, True)
        End If

        iCount = gf_ExecuteQueryScalar(sExecStmt, Session("cnGlobal"), "Double")
        ' The pager uses this total to compute page numbers, while only one page of rows is
        ' fetched. The total is also kept in the session for fp_RefreshGrid.
        gridProject.VirtualItemCount = iCount
        Session("ProjectVirtualCount") = iCount
        If iCount > 0 Then
            gridProject.Visible = True
        End If

        sSQL = "SELECT Project.ProjectID,Project.ProjectName," _
           & "Project.EmployeeID,Project.ClientID,Project.LastUpdated," _
           & "Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType" _
           & " FROM Project "

        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            sSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
            sSQL &= " ON Project.ProjectID = EC.ControlID "
            If chkShowActive.Checked = True Then
                ' "(1=1)" drops both the phase and the active-only conditions, and still gives
                ' callers a WHERE to extend with " AND ...". gridProject_SortCommand relies on
                ' this.
                If pIncludePhases Then
                    sSQL &= " WHERE (1=1)"
                Else
                    sSQL &= " WHERE (Project.ProjectStatus = 'Active' OR Project.ProjectStatus = 'Main') AND Project.ProjectIsPhase <> -1"
                End If
            Else
                If pIncludePhases Then
                    sSQL &= " WHERE (1=1)"
                Else
                    sSQL &= " WHERE Project.ProjectIsPhase <> -1"
                End If
            End If
        Else
            If chkShowActive.Checked = True Then
                If pIncludePhases Then
                    sSQL &= " WHERE (1=1)"
                Else
                    sSQL &= " WHERE (Project.ProjectStatus = 'Active' OR Project.ProjectStatus = 'Main') AND Project.ProjectIsPhase <> -1"
                End If
            Else
                If pIncludePhases Then
                    sSQL &= " WHERE (1=1)"
                Else
                    sSQL &= " WHERE Project.ProjectIsPhase <> -1"
                End If
            End If
            ' Without read-all permission, the select is limited to projects where the user is the
            ' EmployeeID.
            If Session("AllowReadUpdateDeleteAll_Proj") = False Then
                sSQL += " AND Project.EmployeeID= '" & Session("gs_UserID") & "'"
            End If
        End If


        sSysSearchString = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))
        If sSysSearchString <> String.Empty Then
            Dim clsSearchObj As New clsSearch.WSSearch(clsSearch.enModule.Project)
            sSQL = clsSearchObj.AddWhereClause(sSQL, sSysSearchString, True)
        End If

        ' The select without ORDER BY is kept for cmdFind_Click, which appends a search clause and
        ' the order to it.
        Session("pfs_Select") = sSQL
        ' Callers that need to add a WHERE condition before the order ask for the select alone.
        If pWithoutOrderClause = True Then
            Return Session("pfs_Select")
        End If

        ' Falls back to the most recently updated projects first when no sort has been saved or
        ' chosen.
        If Session("pfs_OrderBy") <> "" Then
            sGridSoot = Session("pfs_OrderBy")
        Else
            sGridSoot = " ORDER BY Project.LastUpdated DESC"
        End If

        ' The full ordered query is stored for paging, refresh and delete, which reuse it without
        ' rebuilding.
        Session("pfs_sSQL") = sSQL & sGridSoot & ";"

        Return Session("pfs_sSQL") & ""

    End Function

End Class
