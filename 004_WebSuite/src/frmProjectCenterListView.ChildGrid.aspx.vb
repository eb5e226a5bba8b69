' Supports the project list page: it reads the user's access flags, checks whether a project still
' has open time or expense entries, collects all descendant project IDs, validates custom "other"
' fields, and fills nested phase grids under each project row. A row command on gridProject flips
' the row's plus/minus image and calls fp_fillChildGrid, which binds phases of that project and
' recurses into each row's projGridChild2. The methods share state through Session: the connection
' in cnGlobal, the user in gs_UserID, the security switches, the sort in projcenter_OrderBy, and
' the last SELECT in pfs_Select. The show-active checkbox saves the user's choice and rebuilds the
' grid from page 0.
Imports System.Math
Imports System.Data.OleDb
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.WebControls.DataGrid
Imports System.Globalization.CultureInfo
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Drawing.Color

Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits BasePage


#Region " Global Declarations "

#Region "Private Declarations"

#End Region

#End Region


#Region " Security Settings "
    ''' <summary>
    ''' Sets Session("AllowAddNew_ClientProjScreen") from the fourth access flag of security group 6
    ''' for the given user. The session value is set to True before anything else, so an error
    ''' anywhere inside the Try leaves adding allowed.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)

        ' The flag array holds 17 entries (indexes 0 to 16), one byte per access right.
        Dim l_i_Right_Index As Short, _
            l_Cur_Access_Right_validate_char(16) As Byte, _
            l_s_Cur_Access_Right_Update As String, _
            l_i_validate_counter_16 As Short

        'Test security
        Try
            Session("AllowAddNew_ClientProjScreen") = True
            ' Every flag starts as 1 (granted), so any right the security string does not supply
            ' stays granted.
            For l_i_validate_counter_16 = 0 To l_Cur_Access_Right_validate_char.Length - 1
                l_Cur_Access_Right_validate_char(l_i_validate_counter_16) = CByte("1")
            Next
            ' Flags are only read from the database when security is on and the user is not
            ' SUPERVISOR; otherwise the defaults above stand.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' The returned rights are pipe-delimited, and empty slots are set to "1" by the
                ' three Replace passes. Each pass only replaces non-overlapping pairs, so "|||"
                ' becomes "|1||" after one pass and "|1|1|" after two.
                l_s_Cur_Access_Right_Update = gf_GetSecuritySettings(6, UID, Session("cnGlobal"), True, False)
                'Replace Unchecked access right chr(0) by char(1)
                l_s_Cur_Access_Right_Update = l_s_Cur_Access_Right_Update.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Mid with length Len-2 drops both the leading and the trailing character. For
                ' example "|1|0|" (length 5) becomes "1|0".
                If Left(l_s_Cur_Access_Right_Update, 1) = "|" Then
                    l_s_Cur_Access_Right_Update = Mid(l_s_Cur_Access_Right_Update, 2, l_s_Cur_Access_Right_Update.Length - 2)
                End If
                ' Stepping by 2 reads the characters at even positions, which assumes each right
                ' is a single character between pipes. For "1|0" it reads '1' at index 0 and '0'
                ' at index 2.
                For l_i_validate_counter_16 = 0 To Len(Trim(l_s_Cur_Access_Right_Update)) - 1 Step 2
                    Try
                        ' Setting 1 first means a slot whose character fails CByte stays granted.
                        ' The empty Catch absorbs index errors once more than 17 rights are
                        ' supplied.
                        l_Cur_Access_Right_validate_char(l_i_Right_Index) = CByte("1")
                    Catch
                    End Try
                    Try
                        l_Cur_Access_Right_validate_char(l_i_Right_Index) = CByte(l_s_Cur_Access_Right_Update.Substring(l_i_validate_counter_16, 1))
                    Catch
                    End Try
                    ' l_i_Right_Index counts slots, while l_i_validate_counter_16 counts
                    ' characters, so the two stay in a 1:2 ratio.
                    l_i_Right_Index = l_i_Right_Index + 1
                Next l_i_validate_counter_16

                ' Index 3 is the fourth right. For example "|1|1|1|0|" gives flags 1,1,1,0, so
                ' adding new is turned off.
                If l_Cur_Access_Right_validate_char(3) = 0 Then
                    Session("AllowAddNew_ClientProjScreen") = False
                Else
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Clears the cached chart binding flag and repopulates the grid from page 0. It then stores
    ''' the checkbox state as "1" or "0" under SHOW_ACTIVE_PROJECT for the upper-cased user ID.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged
        Session("bindchart") = Nothing

        fp_PopulateProjectGrid(0)
        If chkShowActive.Checked = True Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub

#Region "ProjectStatus Management"
    ''' <summary>
    ''' Returns True only when neither TimeEntry nor ExpenseLog has a row for the project whose bill
    ''' status is 'L' or NULL. An exception leaves the function at its default of False.
    ''' </summary>
    Private Function cmdChageStatus(ByVal sProjectID As String) As Boolean

        Dim l_s_sql As String
        Dim result As String

        Try

            l_s_sql = "SELECT TimeEntry.ProjectID"
            l_s_sql = l_s_sql + " FROM TimeEntry"
            ' Single quotes in the ID are doubled so the value stays inside the SQL string
            ' literal.
            l_s_sql = l_s_sql + " WHERE TimeEntry.ProjectID = '" & Replace(sProjectID, "'", "''") & "' AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"


            result = gf_ExecuteQueryScalar(l_s_sql, Session("cnGlobal"))

            ' A non-empty scalar means at least one matching time entry exists, so the status
            ' check fails before the expense query runs.
            If result <> "" Then
                cmdChageStatus = False
                Exit Function
            End If

            l_s_sql = "SELECT ExpenseLog.ProjectID"
            l_s_sql = l_s_sql + " FROM ExpenseLog"
            l_s_sql = l_s_sql + " WHERE ExpenseLog.ProjectID = '" & Replace(sProjectID, "'", "''") & "' AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"

            result = gf_ExecuteQueryScalar(l_s_sql, Session("cnGlobal"))

            ' The same test is applied to expense rows after time entries have passed.
            If result <> "" Then
                cmdChageStatus = False
                Exit Function
            End If

            cmdChageStatus = True


        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Walks the project tree breadth-first. arlGroupId works as a queue that grows while icounter,
    ''' a 1-based read position, moves through it. The loop ends once every queued ID has been
    ''' queried for children. For example, with root A, children B and C, and D under B, the result
    ''' is 'B','C','D'. The root itself is never in the output.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String

        Dim drAcc As IDataReader = Nothing
        Dim strSQL As String = String.Empty

        Dim oCommand As New OleDbCommand
        Dim strAccID As String

        Dim sbGroup As New System.Text.StringBuilder
        Dim icounter As Integer
        Dim arlGroupId As ArrayList
        strAccID = pSelectedAccID.Trim()
        icounter = 1
        arlGroupId = New ArrayList()
        arlGroupId.Add(strAccID)

        Try
            'Get all the child account ids
            While arlGroupId.Count >= icounter
                ' The `& ""` turns a Nothing entry into an empty string before quotes are escaped.
                strSQL = "SELECT ProjectID FROM Project WHERE ParentProjectID = '" & Replace(arlGroupId(icounter - 1) & "", "'", "''") & "';"
                drAcc = gf_ExecuteReader(strSQL, Session("cnGlobal"))

                Do While drAcc.Read()
                    arlGroupId.Add(drAcc("ProjectID"))
                    sbGroup.Append("'" & drAcc("ProjectID") & "',")
                Loop
                'Increment the Counter
                icounter = icounter + 1

                ' Each reader is closed before the next query is issued. The Finally block closes
                ' it again in case an exception stops the loop mid-read.
                gp_CloseReader(drAcc)

            End While

            'Form the Comma Seperated Values
            If sbGroup.Length <> 0 Then
                ' Removes the trailing comma left by the last appended ID. An empty tree returns
                ' an empty string.
                sbGroup = sbGroup.Remove(sbGroup.Length - 1, 1)
            End If

            ff_GetAllChildNodes = sbGroup.ToString()

        Catch ex As Exception
            ' Any database error yields an empty list rather than a partial one.
            ff_GetAllChildNodes = String.Empty
        Finally
            gp_CloseReader(drAcc)
            oCommand = Nothing
        End Try


    End Function


#End Region

#Region "Manageable Fields "


    ''' <summary>
    ''' txtOther and othertype are parallel arrays matched by index. Blank boxes are skipped, and
    ''' types other than NUMERIC, DATE and CURRENCY are not checked. On the first bad value it shows
    ''' a modal alert, clears that box and returns False without checking the rest. An exception
    ''' goes to gp_ExceptionHandler and leaves the result False.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther As TextBox(), ByVal othertype As String()) As Boolean

        Dim l_i_Counter As Short
        Dim l_s_date As String

        Try

            For l_i_Counter = 0 To CType(txtOther.Length - 1, Short)
                If txtOther(l_i_Counter).Text <> "" Then

                    Select Case othertype(l_i_Counter).ToUpper
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(l_i_Counter).Text.Trim()) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please enter a valid Numeric Value.'); </script>")
                                txtOther(l_i_Counter).Text = ""
                                fp_ValidateProjectOther = False
                                Exit Function
                            End If

                        Case "DATE"

                            l_s_date = txtOther(l_i_Counter).Text.Trim()

                            If Not IsDate(l_s_date) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please enter a valid Date.'); </script>")
                                txtOther(l_i_Counter).Text = ""
                                fp_ValidateProjectOther = False
                                Exit Function
                            End If

                        Case "CURRENCY"
                            Try
                                ' Parsing with NumberStyles.Currency accepts symbols and group
                                ' separators such as "$1,234.50" and turns them into a plain
                                ' number (1234.5). The next line then applies the Currency named
                                ' format to that text.
                                txtOther(l_i_Counter).Text = System.Convert.ToString(Double.Parse(txtOther(l_i_Counter).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(l_i_Counter).Text = Format(txtOther(l_i_Counter).Text.Trim, "Currency")
                            Catch ex As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please enter a valid Currency Value.'); </script>")
                                txtOther(l_i_Counter).Text = ""
                                fp_ValidateProjectOther = False
                                Exit Function
                            End Try
                    End Select

                End If
            Next l_i_Counter

            fp_ValidateProjectOther = True

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Binds the phase projects (ProjectIsPhase = -1) whose parent is pID into grdObj. It then
    ''' calls itself for each row that has its own phases, which fills nested projGridChild2 grids
    ''' level by level.
    ''' </summary>
    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid)
        ' Each call overwrites Session("gridobj"), so after recursion it holds whichever grid was
        ' filled last.
        Session("gridobj") = grdObj

        Dim l_sSQL As String
        Dim l_s_OrderBy As String

        ' Users with read/update/delete-all rights see every phase. Others see only phases whose
        ' EmployeeID is their own user ID, as the WHERE clauses in the Else branch show.
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            l_sSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus," & _
                                       "Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType,percentcomplete,0.00 AS FLAG,UseBudgetComparison  " & _
                                       "FROM Project"

            ' The EmployeeControl join limits rows to projects listed for the user with
            ' ControlType 1. It applies only when security is on, the control step is not skipped,
            ' and the user is not SUPERVISOR.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                l_sSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                l_sSQL = l_sSQL & "ON Project.ProjectID = EC.ControlID "
            End If

            ' With the checkbox set, only phases whose status is Active or Main are returned.
            If chkShowActive.Checked Then
                l_sSQL = l_sSQL & " WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                l_sSQL = l_sSQL & " WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 "
            End If


        Else
            l_sSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus," & _
                     "Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType,percentcomplete,0.00 AS FLAG,UseBudgetComparison " & _
                     "FROM Project "

            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                l_sSQL = l_sSQL & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                l_sSQL = l_sSQL & "ON Project.ProjectID = EC.ControlID "
            End If

            If chkShowActive.Checked Then
                l_sSQL = l_sSQL & "  WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Replace(Session("gs_UserID") & "", "'", "''") & "' AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                l_sSQL = l_sSQL & "  WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Replace(Session("gs_UserID") & "", "'", "''") & "'"
            End If

        End If


        ' The query is saved without its ORDER BY, so the saved text can be reused with a
        ' different sort.
        Session("pfs_Select") = l_sSQL

        ' A sort chosen earlier in the session wins; otherwise the most recently updated phases
        ' come first.
        If Session("projcenter_OrderBy") <> "" Then
            l_s_OrderBy = Session("projcenter_OrderBy")
        Else
            l_s_OrderBy = " ORDER BY Project.LastUpdated DESC"
        End If
        l_sSQL = l_sSQL & l_s_OrderBy & ";"

        Try

            fp_ComparisonDataTable(Session("comp_table"))
            ' fdt is not a local variable, so the recursive calls below replace it. Binding
            ' happens before that, so this level's rows are already on the grid. Row count is
            ' capped by fs_MaxRecords.
            fdt = gf_GetDataTable(Session("cnGlobal"), l_sSQL, 1, 0, fs_MaxRecords, True)

            If Not fdt Is Nothing Then
                If fdt.Rows.Count > 0 Then


                    Dim i As Integer
                    Dim theCount As Object

                    i = 0
                    grdObj.DataSource = Nothing
                    ' Custom labels, when present, rename column 2 to "<label> ID" and column 4 to
                    ' the client label.
                    If Session("gs_Project_CusLabels_0") & "" <> "" Then
                        grdObj.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                        grdObj.Columns(4).HeaderText = Session("Client_CustomLabel")
                    End If

                    grdObj.DataSource = fdt
                    grdObj.DataBind()

                    ' Cell 2 of each row holds the ProjectID, which serves as the parent key for
                    ' the child count and the recursive fill.
                    For i = 0 To grdObj.Items.Count - 1

                        If grdObj.Items.Count > 0 Then

                            ' if the current item has more child projects enable foldout image
                            theCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Replace(Trim(grdObj.Items(i).Cells(2).Text), "'", "''") & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))
                            If CInt(theCount) > 0 Then

                                CType(grdObj.Items(i).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"

                                ' Uses the same index i to reach the i-th top-level row of
                                ' gridProject and then the i-th row of its projGridChild1. The
                                ' Items.Count > i test keeps that second index in range.
                                If gridProject.DataSource IsNot Nothing Then
                                    If CType(CType(gridProject.Items(i).FindControl("projGridChild1"), DataGrid).Items.Count, Integer) > 0 Then
                                        If CType(CType(gridProject.Items(i).FindControl("projGridChild1"), DataGrid).Items.Count, Integer) > i Then
                                            CType(CType(CType(gridProject.Items(i).FindControl("projGridChild1"), DataGrid).Items(i).FindControl("projGridChild2"), DataGrid), DataGrid).Visible = False
                                        End If
                                    End If
                                End If

                                If CType(grdObj.Items(i).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Or CType(grdObj.Items(i).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                                    CType(grdObj.Items(i).FindControl("ImageP"), ImageButton).Enabled = True
                                End If

                                'hide child folder div element if childgrid has no details.
                                If CType(grdObj.Items(i).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                                    If gridProject.DataSource IsNot Nothing Then
                                        If CType(CType(gridProject.Items(i).FindControl("projGridChild1"), DataGrid).Items.Count, Integer) > 0 Then
                                            If CType(CType(gridProject.Items(i).FindControl("projGridChild1"), DataGrid).Items.Count, Integer) > i Then
                                                CType(CType(CType(gridProject.Items(i).FindControl("projGridChild1"), DataGrid).Items(i).FindControl("projGridChild2"), DataGrid), DataGrid).Visible = False
                                            End If
                                        End If
                                    End If

                                End If

                                ' The recursive fill uses this row's ID as the new parent. Since
                                ' the image was just set to plus, the filled grid is then hidden
                                ' until the row is expanded.
                                If CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid) IsNot Nothing Then

                                    fp_fillChildGrid(grdObj.Items(i).Cells(2).Text.Trim, grdObj.Items(i).FindControl("projGridChild2"))
                                    If CType(grdObj.Items(i).FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                                        If grdObj.Items.Count > 0 Then
                                            CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid).Visible = False
                                        End If
                                    End If

                                End If

                                ' Child Grid 3

                                If CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid) IsNot Nothing Then
                                    ' The index i is reused inside the child grid, so this only
                                    ' runs when that grid has more than i rows. It hides
                                    ' projGridChild3 under that child row when the row's image is
                                    ' plus.
                                    If i < CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid).Items.Count Then
                                        theCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Replace(Trim(CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid).Items(i).Cells(2).Text), "'", "''") & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))
                                        If CInt(theCount) > 0 Then
                                            If CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid).Items(i).FindControl("projGridChild3") IsNot Nothing Then
                                                If CType(CType(CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid).Items(i).FindControl("ImageP"), ImageButton), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                                                    CType(CType(grdObj.Items(i).FindControl("projGridChild2"), DataGrid).Items(i).FindControl("projGridChild3"), DataGrid).Visible = False
                                                End If

                                            End If
                                        End If
                                    End If
                                End If


                            End If


                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try

    End Sub

    ''' <summary>
    ''' For any row command, it flips the row's image between plus and minus and sets
    ''' projGridChild1's CSS display to block or none to match. It then refills projGridChild1 from
    ''' the row's ProjectID in cell 2.
    ''' </summary>
    Protected Sub gridProject_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.ItemCommand

        If CType(e.Item.FindControl("ImageP"), ImageButton) IsNot Nothing Then
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                CType(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "block"

            ElseIf CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                CType(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "none"
            End If

            If CType(e.Item.FindControl("projGridChild1"), DataGrid) IsNot Nothing Then
                fp_fillChildGrid(e.Item.Cells(2).Text.Trim, CType(e.Item.FindControl("projGridChild1"), DataGrid))
            End If

        End If
        ' Commands raised from grids other than gridProject still get the expand/collapse above
        ' but stop here.
        If CType(source, DataGrid).ID <> "gridProject" Then Exit Sub


        ' On UPDATE, the row's ProjectID is stored for later use before manager filters are
        ' loaded. Percent complete is only saved when its box is not blank, and the alert appears
        ' only if fp_updateCP reports success.
        If e.CommandName = "UPDATE" Then
            Session("ProjectCenter_projID") = e.Item.Cells(2).Text
            fp_GetManagers_filters()


            If CType(e.Item.FindControl("txtPercentComplete"), TextBox).Text & "" <> "" Then
                Dim isUpdate As Boolean = fp_updateCP(CType(e.Item.FindControl("txtPercentComplete"), TextBox).Text)
                If isUpdate Then
                    Alert.Show("Data Updated successfully", System.Guid.NewGuid().ToString, True, "MID", Me.Page.Title)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds two pipe-terminated lists of header texts. Columns 7 and 8 form the selected list,
    ''' and columns 2 through 5 form the available list, for example "ID|Name|Client|Status|". Both
    ''' lists go to gp_OpenColumnChooser for gridProject under the "Project" key with 300 as its
    ''' last argument.
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        '/*
        '   function to show column chooser
        '*/
        Dim l_sSelectedListCols As String
        Dim l_sAvailListCols As String

        l_sSelectedListCols = ""
        l_sSelectedListCols = gridProject.Columns.Item(7).HeaderText & "|"
        l_sSelectedListCols = l_sSelectedListCols & gridProject.Columns.Item(8).HeaderText & "|"

        l_sAvailListCols = ""
        l_sAvailListCols = gridProject.Columns.Item(2).HeaderText & "|"
        l_sAvailListCols = l_sAvailListCols & gridProject.Columns.Item(3).HeaderText & "|"
        l_sAvailListCols = l_sAvailListCols & gridProject.Columns.Item(4).HeaderText & "|"
        l_sAvailListCols = l_sAvailListCols & gridProject.Columns.Item(5).HeaderText & "|"
        gp_OpenColumnChooser(gridProject, Session, Me.Page, "Project", l_sAvailListCols, l_sSelectedListCols, 300)

    End Sub

End Class
