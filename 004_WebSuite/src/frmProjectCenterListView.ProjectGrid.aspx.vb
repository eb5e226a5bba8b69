Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits BasePage

    Private Function fp_GetProjectGridSQL(Optional ByVal PageNumber As Integer = 0) As String ':S Used in updateCP
        Dim lsCount As String = "" ':S
        Dim lsSQL As String = "" ':S
        Dim lssearchstring As String ':S S:20190611
        Dim lsOrderBy As String = "" ':S
        Dim liCount As Integer ':S
        ' Single quotes are doubled so the user ID can be embedded in SQL string literals.
        Dim lsUserID As String = Replace(Session("gs_UserID") & "", "'", "''") ':S

        If PageNumber = 0 Then ':S
            gridProject.CurrentPageIndex = 0 ':S
        Else
            gridProject.CurrentPageIndex = PageNumber ':S
        End If ':S
        gridProject.PageSize = ddRows.SelectedValue ':S

        If Session("AllowReadUpdateDeleteAll_Proj") = True Then ':S
            lsCount = "SELECT COUNT(*) FROM Project " ':S
            ' The EmployeeControl join (ControlType 1) limits rows to projects assigned to the
            ' user. It applies only when security is on, control is not skipped and the user is
            ' not SUPERVISOR, compared case-insensitively.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then ':S
                lsCount += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & lsUserID & "') EC " ':S
                lsCount += "ON Project.ProjectID = EC.ControlID " ':S
            End If ':S
            If chkShowActive.Checked = True Then ':S
                ' Rows with ProjectIsPhase = -1 are kept out of the top-level list. They are
                ' reached through their parent row.
                lsCount = lsCount + " WHERE (Project.ProjectStatus = 'Active' OR  Project.ProjectStatus = 'Main') AND Project.ProjectIsPhase <> -1 " ':S
            Else
                lsCount = lsCount + " WHERE Project.ProjectIsPhase <> -1 " ':S
            End If
        Else
            lsCount = "SELECT COUNT(*) FROM Project " ':S
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then ':S
                lsCount += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & lsUserID & "') EC " ':S
                lsCount += "ON Project.ProjectID = EC.ControlID " ':S
            End If
            lsCount += " WHERE 1=1 " ':S
        End If

        If Session("PROJECTMANAGERS_filters") = Nothing AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then ':S

            If Session("giProject_SkipEmployeeControl") = False Then ':S
                If Session("AllowReadUpdateDeleteAll_Proj") = False Then ':S
                    lsCount += IIf(lsCount.Contains("WHERE"), " AND project.EmployeeID  ='" & lsUserID & " ' ", "WHERE project.EmployeeID  ='" & lsUserID & " ' ") ':S remove AND add where needed
                End If ':S
            Else ':S
                If Session("AllowUpdate_FilterManagers") = False Then ':S
                    lsCount += IIf(lsCount.Contains("WHERE"), " AND project.EmployeeID ='" & lsUserID & "'", " WHERE project.EmployeeID ='" & lsUserID & "' ") ':S remove AND add where needed
                End If ':S
                lsCount += IIf(lsCount.Contains("WHERE"), " AND", " WHERE") & " Project.ProjectIsPhase <> -1 " ':S as the list
            End If ':S

        End If ':S
        If Session("PROJECTMANAGERS_filters") <> Nothing AndAlso (Session("giProject_SkipEmployeeControl") <> False Or Session("AllowReadUpdateDeleteAll_Proj") = False) Then lsCount += " AND project.EmployeeID in (" & CStr(Session("PROJECTMANAGERS_filters")).TrimEnd(","c) & ") AND Project.ProjectIsPhase <> -1 " ':S

        ' The same search text is applied to both the count and the list query, so both filter
        ' alike.
        lssearchstring = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString")) ':S Call AddWhereClause only if we have a criteria (search string) ':S
        If lssearchstring <> String.Empty Then ':S
            Dim lcls_Project As clsSearch.WSSearch ':S
            lcls_Project = New clsSearch.WSSearch(clsSearch.enModule.ProjectCenter) ':S
            lsCount = lcls_Project.AddWhereClause(lsCount, lssearchstring, True) ':S
        End If ':S

        liCount = mdlGDataAccess.gf_ExecuteQueryScalar(lsCount, Session("cnGlobal"), "Double") ':S
        ' The DataGrid uses custom paging, so this count sets the number of pages. For example 45
        ' rows with PageSize 20 gives 3 pages. The count query must apply the same filters as the
        ' list query, or the pages and the rows will disagree.
        gridProject.VirtualItemCount = liCount ':S
        Session("ProjectVirtualCount") = liCount ':S
        ' The grid is only made visible here and is never hidden in this method.
        If liCount > 0 Then ':S
            gridProject.Visible = True ':S
        End If ':S
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then ':S
            lsSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType ,percentcomplete,0.00 AS FLAG,UseBudgetComparison FROM Project " ':S
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then ':S
                lsSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & lsUserID & "') EC " ':S
                lsSQL += "ON Project.ProjectID = EC.ControlID " ':S
            End If
            If chkShowActive.Checked = True Then ':S
                lsSQL = lsSQL + " WHERE (Project.ProjectStatus = 'Active' OR Project.ProjectStatus = 'Main') AND Project.ProjectIsPhase <> -1" ':S
            Else
                lsSQL = lsSQL + " WHERE Project.ProjectIsPhase <> -1" ':S
            End If
        Else
            lsSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType,percentcomplete,0.00 AS FLAG,UseBudgetComparison  FROM Project " ':S
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then ':S
                lsSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & lsUserID & "') EC " ':S
                lsSQL += "ON Project.ProjectID = EC.ControlID " ':S
            End If
        End If

        'Code to allow Supervisor Level 1-5 to see only their managed projects on a field manager ': S : 20140917
        If Session("PROJECTMANAGERS_filters") <> Nothing Then ':S
            Dim lsFilteredUserIds As String = Session("PROJECTMANAGERS_filters") ':S
            Dim LastComma As Integer = lsFilteredUserIds.LastIndexOf(",") ':S
            ' The stored filter list is expected to end with a trailing comma, which is cut off
            ' here. For example "'a','b'," becomes "'a','b'" before it goes into IN (...).
            lsFilteredUserIds = lsFilteredUserIds.Remove(LastComma, 1) ':S
            If Session("gs_DataProvider").ToUpper = "JET" Then ':S
                If Session("giProject_SkipEmployeeControl") = False Then ':S
                    If Session("AllowReadUpdateDeleteAll_Proj") = False Then ':S
                        lsSQL += IIf(lsSQL.Contains("WHERE"), " AND project.EmployeeID in (" + lsFilteredUserIds + ")", " WHERE project.EmployeeID in (" + lsFilteredUserIds + ")") ':S
                    End If ':S
                Else ':S
                    lsSQL += IIf(lsSQL.Contains("WHERE"), " AND project.EmployeeID in (" + lsFilteredUserIds + ")", " WHERE project.EmployeeID in (" + lsFilteredUserIds + ")") ':S
                End If ':S
            Else ':S
                If Session("giProject_SkipEmployeeControl") = False Then ':S
                    If Session("AllowReadUpdateDeleteAll_Proj") = False Then ':S
                        lsSQL += IIf(lsSQL.Contains("WHERE"), " AND project.EmployeeID in (" + lsFilteredUserIds + ")", " WHERE project.EmployeeID in (" + lsFilteredUserIds + ")") ':S
                    End If ':S

                Else ':S
                    lsSQL += IIf(lsSQL.Contains("WHERE"), " AND project.EmployeeID in(" + lsFilteredUserIds + ")", " WHERE project.EmployeeID in(" + lsFilteredUserIds + ")") ':S
                End If ':S
            End If ':S
            ' A WHERE is always present by this point, either from the all-rights branch or from
            ' the IN clause just added, so a bare AND is valid here.
            lsSQL = lsSQL + " AND Project.ProjectIsPhase <> -1 " ':S
        ElseIf Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If Session("giProject_SkipEmployeeControl") = False Then ':S
                If Session("AllowReadUpdateDeleteAll_Proj") = False Then ':S
                    ' This branch runs only when AllowReadUpdateDeleteAll_Proj is False, and the
                    ' list query built for that case has no WHERE yet, so WHERE is written
                    ' directly.
                    lsSQL += "WHERE project.EmployeeID  ='" & lsUserID & " '"
                End If ':S
            Else ':S
                If Session("AllowUpdate_FilterManagers") = False Then ':S
                    lsSQL += IIf(lsSQL.Contains("WHERE"), " AND project.EmployeeID ='" & lsUserID & "'", " WHERE project.EmployeeID ='" & lsUserID & "'") ':S
                End If ':S
                lsSQL = lsSQL & IIf(lsSQL.Contains("WHERE"), " AND", " WHERE") & " Project.ProjectIsPhase <> -1 " 'Adding this filter to avoid displaying certain records on the grid for admin missing data
            End If ':S
        End If

        lssearchstring = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString")) ':S Call AddWhereClause only if we have a criteria (search string) ':S
        If lssearchstring <> String.Empty Then ':S
            Dim lcls_Project As clsSearch.WSSearch ':S
            lcls_Project = New clsSearch.WSSearch(clsSearch.enModule.ProjectCenter) ':S
            lsSQL = lcls_Project.AddWhereClause(lsSQL, lssearchstring, True) ':S
        End If ':S

        ' This stores the filtered SELECT without ORDER BY.
        Session("pfs_Select") = lsSQL ':S E:20181218
        ' A saved sort order replaces the default of most recently updated first.
        If Session("projcenter_OrderBy") <> "" Then ':S
            lsOrderBy = Session("projcenter_OrderBy") ':S
        Else ':S
            lsOrderBy = " ORDER BY Project.LastUpdated DESC" ':S
        End If ':S

        Session("pfs_sSQL") = lsSQL + lsOrderBy + ";" 'OrderBy so that the most recently updated projects appear first
        ' The slice keeps everything from the last "WHERE" onward. The ORDER BY trim only applies
        ' if the search clause added one. Note the session key starts with a space, so readers
        ' must use exactly " fs_GridWhereClause".
        fs_GridWhereClause = If(lsSQL.LastIndexOf("WHERE") >= 0, lsSQL.Substring(lsSQL.LastIndexOf("WHERE")), "WHERE 1=1 ")
        If (fs_GridWhereClause.Contains("ORDER BY")) Then
            fs_GridWhereClause = fs_GridWhereClause.Remove(fs_GridWhereClause.LastIndexOf("ORDER BY"))
            Session(" fs_GridWhereClause") = fs_GridWhereClause
        End If
        Return Session("pfs_sSQL") & "" ':S
    End Function

    Private Function fp_updateCP(ByVal percentcomplete As String) As Boolean '': E
        Dim lb_Ret As Boolean ':S
        Dim lsSQL As String = "" ':S
        Dim lsSelect As String ':S
        Dim ex As Exception ':S
        Dim ld_Percent As Double ':S

        fp_ComparisonDataTable(Session("comp_table"))
        percentcomplete = mdlGProc.gf_ConvertNumToUSDecimal(percentcomplete)
        ' The percent value is concatenated unquoted into the UPDATE, so it must parse as an
        ' invariant-culture number. If it does not, the method returns False and the database is
        ' not touched. It is converted to US decimal format first because the parse expects "." as
        ' the decimal separator.
        If Not Double.TryParse(percentcomplete, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, ld_Percent) Then Return False ':S
        lsSQL = "UPDATE Project SET PercentComplete=" + percentcomplete + " WHERE projectID='" + Replace(Trim(Session("ProjectCenter_projID")), "'", "''") + "';" ':S

        ' True is returned only when at least one row changed. The grid is then rebuilt from fresh
        ' SQL at the same page, so the new percent shows.
        If mdlGDataAccess.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL) > 0 Then
            Session("ProjectMode") = "" ':S
            lsSelect = fp_GetProjectGridSQL(gridProject.CurrentPageIndex) ':S
            fdt = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), lsSelect, 0, ddRows.SelectedValue, Session("MaximumRecords"), False) ':S
            mdlWebUI.gp_BindGrid(gridProject, fdt) ':S
            Try ': Begin eventlogging ':S
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Projectcenter", "Updated percentcomplete", Session("ProjectCenter_projID").ToString.Trim + " ") ': End eventlogging ':S
            Catch ex ':S
                'fail silently ':S
            End Try ':S
            Return True
        End If

    End Function

    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True) ':S
        fp_ComparisonDataTable(Session("comp_table"))

        ':S Code added to refresh the grid after entities have been added or deleted
        If pGetAll = True Then ':S
            fp_PopulateProjectGrid(gridProject.CurrentPageIndex) ':S
        ElseIf pCurrentPageIndex <> -1 Then
            gridProject.VirtualItemCount = Session("ProjectVirtualCount") ':S
            ' The page number from the request is used only when the caller passes page 0.
            If pCurrentPageIndex = 0 And Request.Params("CurrentPageNo") <> "" Then ':S
                gridProject.CurrentPageIndex = CInt(Request.Params("CurrentPageNo")) ':S
            Else ':S
                gridProject.CurrentPageIndex = pCurrentPageIndex ':S
            End If ':S
            gridProject.PageSize = ddRows.SelectedValue ':S
            mdlWebUI.gp_BindGrid(gridProject, pDataTable) ':S 
            fp_CopyProjectIDToTempTable(fdt) ':S
            If pSkipRowIndexing = False Then
                If Request.Params("rowIndex") <> "" Then ':S
                    ViewState("rowIndex") = Request.Params("rowIndex") ':S
                    ' rowIndex may arrive as an absolute row number and is converted to a position
                    ' on the current page. For example rowIndex 25 on page 1 with PageSize 20
                    ' gives SelectedIndex 5. Values below PageSize are used as they are.
                    If CInt(ViewState("rowIndex")) >= gridProject.PageSize Then ':S
                        gridProject.SelectedIndex = CInt(ViewState("rowIndex")) - (gridProject.CurrentPageIndex * gridProject.PageSize) ':S
                    Else
                        gridProject.SelectedIndex = ViewState("rowIndex") ':S
                    End If
                End If ':S
            End If
        End If
        ' This depends on pfs_sSQL having been set by fp_GetProjectGridSQL. That string ends in an
        ' ORDER BY clause and ";", which are cut off again here.
        fs_GridWhereClause = If(CStr(Session("pfs_sSQL")).LastIndexOf("WHERE") >= 0, CStr(Session("pfs_sSQL")).Substring(CStr(Session("pfs_sSQL")).LastIndexOf("WHERE")), "WHERE 1=1 ")

        If (fs_GridWhereClause.Contains("ORDER BY")) Then
            fs_GridWhereClause = fs_GridWhereClause.Remove(fs_GridWhereClause.LastIndexOf("ORDER BY"))
            Session(" fs_GridWhereClause") = fs_GridWhereClause
        End If
        fp_EfficiencyGridProjects()

    End Sub

    Private Sub fp_CopyProjectIDToTempTable(ByVal pdt As DataTable) ':S
        Dim ldt As New DataTable ':S
        Dim i As Integer ':S
        ldt.Columns.Add("ProjectID", System.Type.GetType("System.String")) ':S
        For i = 0 To pdt.Rows.Count - 1 ':S
            ' Appending "" turns DBNull into an empty string, so null and blank IDs are skipped.
            If pdt.Rows(i)("ProjectID") & "" <> "" Then ':S
                ldt.Rows.Add(pdt.Rows(i)("ProjectID")) ':S
            End If ':S
        Next ':S
        ' This replaces any previous list stored in the session.
        Session("TempTableProjectID") = ldt ':S
        ldt = Nothing ':S
    End Sub ':S

#Region "Grid Functions"
    '----------------------------------------------------------------------------------------------
    ' Procedure:	grid_ItemDataBound
    ' Purpose	:	This procedure allows you to customize the items created in 
    '				the grid as they are being bound to the grid.
    '----------------------------------------------------------------------------------------------
    Protected Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound ':S Provides some custom processing based on where in the display process each item is. The e.Item.ItemType property of each item as it is being bound is examined:  
        If (e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.EditItem Or _
            e.Item.ItemType = ListItemType.AlternatingItem) Then ':S

            'Begin ': S : 20181026
            If fdt_ProjectFlags IsNot Nothing AndAlso fdt_ProjectFlags.Columns.Count > 0 Then
                Dim ldr_ProjectFlag As DataRow()
                ' Cells(2) holds the ProjectID text. Quotes are doubled because DataTable.Select
                ' takes a filter expression with quoted literals.
                ldr_ProjectFlag = fdt_ProjectFlags.Select("ID='" & Replace(e.Item.Cells(2).Text, "'", "''") & "'")
                If ldr_ProjectFlag IsNot Nothing AndAlso ldr_ProjectFlag.Length > 0 Then
                    If IsDBNull(ldr_ProjectFlag(0)("Profit")) = False Then
                        ' Only a negative Profit shows the red flag. Zero, positive, null, no
                        ' matching row or no flag table all hide it.
                        If ldr_ProjectFlag(0)("Profit") >= 0 Then
                            CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                        Else
                            CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = True
                            CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/Theme/CustomImages/red_flag_16.png"
                        End If
                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else
                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If
            'End ': S : 20181026

            If mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ParentProjectID = '" & Replace(Trim(e.Item.Cells(2).Text), "'", "''") & "' AND ProjectIsPhase = -1;", Session("cnGlobal"), "Double") > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" ':S E:20170128
            End If
            ' An empty cell renders as "&nbsp;", so this is how a row with no ProjectID is
            ' detected.
            If e.Item.Cells(2).Text = "&nbsp;" Then
                ': S E:20170108
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            End If
            If Not e.Item.DataItem Is Nothing Then
                ' Status checks are case-insensitive because of ToUpper.
                If DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "INACTIVE" Then
                    e.Item.ToolTip = "Inactive"
                    e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128) ': S E:20170202
                    e.Item.Font.Italic = True
                End If
                If DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "CANCELED" Then
                    e.Item.ToolTip = "Canceled"
                    e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128) ': S E:20170202
                    e.Item.Font.Strikeout = True
                End If
            End If
            ' The button is enabled only when it shows the plus or minus image, that is when the
            ' row has phases to expand.
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Or CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True

            End If

        End If
    End Sub
#End Region


End Class
