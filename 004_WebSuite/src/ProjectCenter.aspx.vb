' Code-behind for a project list page: it shows projects in a paged, sortable DataGrid whose rows
' hold nested child grids. The paging, sorting, rows-per-page and radio-list handlers share state
' through Session: the query text in pfs_sSQL, the ORDER BY in projcenter_OrderBy, the last sort
' field and direction, and comp_table, which each handler passes to fp_ComparisonDataTable before
' it rebinds. Child-grid handlers flag rows by looking up a Profit value in fdt_ProjectFlags and
' restyle inactive or canceled projects. The selection handler expands or collapses a nested grid
' by swapping a plus/minus image. Other handlers save sort and page-size choices as per-user
' settings, submit percent-complete edits and open the project editor.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Drawing

Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits BasePage

    ''' <summary>
    ''' Set by the sort handler to the SQL tail from the last WHERE, with any ORDER BY removed. It
    ''' is a page field, so the value lasts only for the current request.
    ''' </summary>
    Private fs_GridWhereClause As String

    Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' gridProject's paging, sorting and selection events are attached below through Handles
    ''' clauses. The child-grid handlers have no Handles clause, so they must be attached elsewhere.
    ''' </summary>
    Protected WithEvents gridProject As Global.System.Web.UI.WebControls.DataGrid


    ''' <summary>
    ''' Paging reuses the SQL cached in Session instead of rebuilding it, so the sort order and
    ''' filters from earlier requests still apply.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        Dim fs_sSQL As String

        ' Like every grid handler here, this is called before rebinding, using the radio value
        ' that rbl_rbllHeaderText last stored.
        fp_ComparisonDataTable(Session("comp_table"))

        gridProject.CurrentPageIndex = e.NewPageIndex
        ' The new page index goes into Session so later requests can find it.
        Session("pPageNumber") = e.NewPageIndex

        ' Appending an empty string turns a missing session value into an empty string rather than
        ' Nothing.
        fs_sSQL = Session("pfs_sSQL") & ""

        ' With a find term, the phase filter is removed so phases appear in the results. Spaces
        ' are collapsed first so the three literal patterns match: condition first, later, or
        ' alone. For example, "WHERE Project.ProjectIsPhase <> -1 AND Name LIKE 'x%'" becomes
        ' "WHERE  Name LIKE 'x%'". Only this query changes; Session("pfs_sSQL") keeps the filter.
        If txtFind.Text.Trim() <> "" Then
            fs_sSQL = gf_ReplaceMultipleSpacesWithSingleSpace(Session("pfs_sSQL") & "")
            fs_sSQL = fs_sSQL.Replace("Project.ProjectIsPhase <> -1 AND", "")
            fs_sSQL = fs_sSQL.Replace("AND Project.ProjectIsPhase <> -1", "")
            fs_sSQL = fs_sSQL.Replace("Project.ProjectIsPhase <> -1", "")
        End If

        ' The query runs for the new page index, using the page size chosen in ddRows and the
        ' session's MaximumRecords value. The result is kept in fdt.
        fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_sSQL, _
           gridProject.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        gp_BindGrid(gridProject, fdt)

        ' The bound table is passed on after binding. The sort handler does not make this call.
        fp_CopyProjectIDToTempTable(fdt)

        ' The selection is cleared because row indexes refer to the previous page.
        gridProject.SelectedIndex = -1
        fp_ProcessControlData(True, False, "")

    End Sub


    Private Sub gridProject_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        fp_ComparisonDataTable(Session("comp_table"))

        Dim fs_OrderBy As String = ""

        ' for SortDirection The first Click gives Ascending order
        ' consequent clicks reversing the Sort Order
        If Session("pfs_LastSortField") = e.SortExpression.ToString() Then
            ' For example, the first click on Name gives "Name ASC", the second "Name DESC" and
            ' the third "Name ASC" again. Clicking a different column always starts at ASC.
            If Session("projectcenterlist_LastSortOrder") = "ASC" Then
                Session("projectcenterlist_LastSortOrder") = "DESC"
                fs_OrderBy = e.SortExpression.ToString() & " DESC"
            Else
                Session("projectcenterlist_LastSortOrder") = "ASC"
                fs_OrderBy = e.SortExpression.ToString() & " ASC"
            End If
        Else
            ' For the first time
            Session("projectcenterlist_LastSortOrder") = "ASC"
            fs_OrderBy = e.SortExpression.ToString() & " ASC"
        End If
        ' The ORDER BY text is written to Session before the SQL is rebuilt into pfs_sSQL, and
        ' later paging requests reuse that SQL.
        Session("projcenter_OrderBy") = " ORDER BY " & fs_OrderBy
        Session("pfs_sSQL") = fp_GetProjectGridSQL(0)

        ' The grid rebinds at the current page index, since sorting does not reset the page.
        fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), _
            gridProject.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        gp_BindGrid(gridProject, fdt)

        gridProject.SelectedIndex = -1

        ' The last sort field is updated only after the comparison above, so the next click on the
        ' same column reverses the order.
        Session("pfs_LastSortField") = e.SortExpression.ToString()

        ' The order is saved without the " ORDER BY " prefix, under the upper-cased user ID.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", fs_OrderBy, True, Session("gs_UserID").ToUpper)

        ' The SQL must contain WHERE, because LastIndexOf returns -1 otherwise and Substring
        ' rejects that. For example, "SELECT ... WHERE A=1 ORDER BY Name ASC" yields "WHERE A=1 ".
        fs_GridWhereClause = Session("pfs_sSQL").Substring(Session("pfs_sSQL").LastIndexOf("WHERE"))
        If fs_GridWhereClause.Contains("ORDER BY") Then
            fs_GridWhereClause = fs_GridWhereClause.Remove(fs_GridWhereClause.LastIndexOf("ORDER BY"))
        End If
    End Sub


    ''' <summary>
    ''' The radio value is used at once for the comparison call, then stored as comp_table so later
    ''' paging, sorting and selection handlers reuse it.
    ''' </summary>
    Protected Sub rbl_rbllHeaderText(ByVal sender As Object, ByVal e As EventArgs)

        fp_ComparisonDataTable(DirectCast(sender, RadioButtonList).SelectedItem.Value)

        Session("comp_table") = DirectCast(sender, RadioButtonList).SelectedItem.Value

        'Persist the user-selected item.
        DirectCast(sender, RadioButtonList).SelectedItem.Selected = True

        'Refer http://www.codeproject.com/KB/aspnet/GridView_RadioBtnSel.aspx


        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)

    End Sub

    Protected Sub HprojGridChild_ItemCommand(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        ' The project ID in the third cell goes into Session before fp_updateCP runs. A blank
        ' percent-complete box skips the update entirely.
        If (e.CommandName = "UPDATE") Then
            Session("ProjectCenter_projID") = e.Item.Cells(2).Text

            If ((CType(e.Item.FindControl("txtPercentComplete"), TextBox).Text & "") <> "") Then
                Dim tf_updateCP As Boolean = fp_updateCP(CType(e.Item.FindControl("txtPercentComplete"), TextBox).Text)
                If (Not tf_updateCP) Then
                    ' The confirmation script is registered only when fp_updateCP returns False.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully','MID'); </script>")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each data row is matched to fdt_ProjectFlags by the ID in its second cell. Quotes are
    ''' doubled so an apostrophe cannot break the DataTable.Select filter. The red flag appears only
    ''' when Profit is negative, such as -250. It is hidden when Profit is zero or positive, when
    ''' Profit is null, or when no row matches.
    ''' </summary>
    Protected Sub HprojGridChild_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)

        If e.Item.ItemType = ListItemType.Header Then

        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim TR_Project() As DataRow = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(1).Text.Replace("'", "''") & "'")
            If TR_Project.Length > 0 Then
                If Not IsDBNull(TR_Project(0)("Profit")) Then
                    If TR_Project(0)("Profit") >= 0 Then
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/Theme/CustomImages/red_flag_16.png"
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else
                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If

            ' Status checks ignore case through ToUpper. Inactive rows turn gray and italic, and
            ' canceled rows turn gray with strikeout. Both set a tooltip.
            If (e.Item.DataItem IsNot Nothing) Then
                If (DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "INACTIVE") Then
                    e.Item.ToolTip = "Inactive"
                    e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
                    e.Item.Font.Italic = True
                End If
                If (DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "CANCELED") Then
                    e.Item.ToolTip = "Canceled"
                    e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
                    e.Item.Font.Strikeout = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same flag and status styling as HprojGridChild_ItemDataBound, for rows of the
    ''' second nesting level.
    ''' </summary>
    Protected Sub HprojGridChild2_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim TR_Project() As DataRow = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(1).Text.Replace("'", "''") & "'")
            If TR_Project.Length > 0 Then
                If Not IsDBNull(TR_Project(0)("Profit")) Then
                    If TR_Project(0)("Profit") >= 0 Then
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/Theme/CustomImages/red_flag_16.png"
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else
                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If

            If (e.Item.DataItem IsNot Nothing) Then
                If (DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "INACTIVE") Then
                    e.Item.ToolTip = "Inactive"
                    e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
                    e.Item.Font.Italic = True
                End If
                If (DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "CANCELED") Then
                    e.Item.ToolTip = "Canceled"
                    e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
                    e.Item.Font.Strikeout = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same flag and status styling again, for rows of the third nesting level.
    ''' </summary>
    Protected Sub HprojGridChild3_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim TR_Project() As DataRow = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(1).Text.Replace("'", "''") & "'")
            If TR_Project.Length > 0 Then
                If Not IsDBNull(TR_Project(0)("Profit")) Then
                    If TR_Project(0)("Profit") >= 0 Then
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/Theme/CustomImages/red_flag_16.png"
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else
                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If

            If (e.Item.DataItem IsNot Nothing) Then
                    If (DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "INACTIVE") Then
                        e.Item.ToolTip = "Inactive"
                        e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
                        e.Item.Font.Italic = True
                    End If
                    If (DataBinder.Eval(e.Item.DataItem, "ProjectStatus").ToString().ToUpper() = "CANCELED") Then
                        e.Item.ToolTip = "Canceled"
                        e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
                        e.Item.Font.Strikeout = True
                    End If
                End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both nested levels and branches on the sender's ID. The expanded state
    ''' lives only in the ImageP URL: tplus means collapsed and tminus means expanded. A row with
    ''' any other URL is left unchanged.
    ''' </summary>
    Public Sub HprojGridChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        fp_ComparisonDataTable(Session("comp_table"))

        ' At the first level, expanding only shows projGridChild2. That grid is not refilled here.
        If (CType(sender, DataGrid).ID = "projGridChild1") Then
            If (CType(sender, DataGrid) IsNot Nothing) Then
                If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild2"), DataGrid).Visible = True


                ElseIf (CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif") Then
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild2"), DataGrid).Visible = False

                End If
            End If
        End If

        ' At the second level, expanding refills projGridChild3 with the project ID from cell 2
        ' before showing it. The refill happens on every expand.
        If CType(sender, DataGrid).ID = "projGridChild2" Then
            If (CType(sender, DataGrid) IsNot Nothing) Then
                If (CType(sender, DataGrid) IsNot Nothing) Then
                    If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                        fp_fillChildGrid(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).Cells(2).Text, CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid))

                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid).Visible = True

                    ElseIf (CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif") Then
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid).Visible = False


                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting a row enables printing and sets the New link from the session permission. The
    ''' project ID comes from the third cell, as in the update command.
    ''' </summary>
    Private Sub gridProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridProject.SelectedIndexChanged
        Dim fs_ProjectID As String

        lnkPrint.Enabled = True
        lnkNew.Enabled = Session("AllowAddNew_Proj")

        'Project ID 
        fs_ProjectID = gridProject.SelectedItem.Cells(2).Text

        fp_ProcessControlData(True, True, fs_ProjectID)
    End Sub

    Private Sub fp_NavigateToHome()
        ' On Error Resume Next ignores a failure in any of the three steps below, so the logout
        ' script is still attempted.
        On Error Resume Next
        fdt = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRows.SelectedIndexChanged
        'Save the current row selected

        fp_ComparisonDataTable(Session("comp_table"))

        ' The page index resets to 0 because the old page may not exist under the new page size.
        gridProject.CurrentPageIndex = 0
        ' The saved value is the dropdown's index, not its value.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PROJECT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        fp_ProcessControlData(True, False, "")
        ' The project mode and the grid selection are cleared after the rebind.
        Session("ProjectMode") = ""
        gridProject.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' A null Status counts as active. Response.End stops the request, so clients are counted only
    ''' when at least one active employee exists.
    ''' </summary>
    Private Sub ff_Emp_Cli_Exists()
        Dim tf_EmpExists = gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE Status Is NULL OR Status='Active';", Session("cnGlobal"), "Double")

        ' The count comes back as a Double, and only 0 writes the message page.
        If tf_EmpExists = 0 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>" & _
                           "There are no Employees " & _
                           "in your " + Session("gs_MyProductName") + " data file.</B></FONT>" & _
                           "<br><P><P>If Employee(s) exist then make sure at least one Employee " & _
                           "is having Status: Active prior to using Webi Project<BR> " & _
                           "<P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            Response.End()
        End If

        Dim tf_CliExists = gf_ExecuteQueryScalar("SELECT COUNT(ClientID) FROM Client WHERE Status IS Null OR Status='Active';", Session("cnGlobal"), "Double")

        If tf_CliExists = 0 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>" & _
                           "There are no Clients " & _
                           "in your " + Session("gs_MyProductName") + " data file.</B></FONT>" & _
                           "<br><P><P>If Client(s) exist then make sure at least one Client " & _
                           "is having Status: Active prior to using Webi Project<BR> " & _
                           "<P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' The New link always opens the project editor.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        Response.Redirect("../Project/ProjectEdit.aspx")
    End Sub

End Class
