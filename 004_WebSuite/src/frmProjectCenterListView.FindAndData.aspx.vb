Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits BasePage

#Region " Local Variable Declaration "

#End Region

#Region " Search Functions - Find and FindNext "
    Private Sub cmdFind_Click(sender As System.Object, e As System.EventArgs) Handles cmdFind.Click
        Dim dt As DataTable = Nothing
        Dim ls_SQL As String
        Dim ls_Find As String
        Dim li_RowCount As Integer
        Dim ls_NoResultsText As String
        Dim li_Count As Integer

        fp_ComparisonDataTable(Session("comp_table"))

        ' Assign 'Project' to ProjectSortfield
        If Session("ProjectSortField") = "" Then
            Session("ProjectSortField") = "ProjectID"
        End If

        Session("ProjectMode") = ""

        ls_SQL = "SELECT COUNT(*) FROM Project "
        ls_Find = ""
        li_RowCount = 0
        li_Count = 0

        'TASK: When Search box is blank, load gridview without any search criterion
        If txtFind.Text <> "" Then

            ' WHERE 1=2 matches no rows, so this call only yields the column structure of the five
            ' listed fields; gf_GetSqlLIKESearchString uses that structure together with the
            ' trimmed search text to produce the LIKE condition kept in ls_Find.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT ProjectID,ProjectName,EmployeeID,ClientID,PercentComplete FROM Project WHERE 1=2;", CShort(gridProject.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
            'Get the DataTable structure into the dataset
            ls_Find = gf_GetSqlLIKESearchString(dt, txtFind.Text.Trim, False, "Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.PercentComplete")
            'TASK: Close the DataTable
            dt = Nothing

            ' The count query becomes "SELECT COUNT(*) FROM Project  WHERE (<search condition>) ";
            ' when the box is blank it stays unfiltered and counts every project.
            ls_SQL = ls_SQL & " WHERE (" & ls_Find & ") "

        End If

        ' The scalar is requested as "Double" and stored in an Integer, so li_RowCount holds the
        ' number of matching projects.
        li_RowCount = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection), "Double")

        'See how many records were found. If none, let the user know.
        ls_NoResultsText = ""
        ' VB does not interpret "\n", so these separators reach Alert.Show as literal backslash-n
        ' pairs.
        ls_NoResultsText = "Your search did not return any results." & "\n" & _
           "\n" & "Application only returns results that contain all of the words in your search text. Make sure you have entered the correct text." & "\n" & _
           "To display the data without any search criterion, leave the search box blank and click on the Find icon."

        Try
            ' A positive count builds and binds the search result; a count of zero falls through
            ' to the Else branch, which reloads the normal grid and shows the no-results message.
            If li_RowCount > 0 Then
                li_Count = li_RowCount
                If li_Count = 0 Then
                    Alert.Show(ls_NoResultsText, "", False, "", Page.Title)
                    Session("pfs_sSQL") = Session("pfs_Select") & Session("projcenter_OrderBy") & ";"
                    'TASK: Reset the Grid's page index to 0
                    gridProject.CurrentPageIndex = 0
                    fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("pfs_sSQL")), 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                    gp_BindGrid(gridProject, fdt)
                    gridProject.SelectedIndex = -1
                    Session("fs_ProjectWhere") = ""
                    Return
                End If

                ' With custom paging the DataGrid builds its pager from VirtualItemCount rather
                ' than from the rows bound, e.g. 47 matches at 10 rows per page give 5 pages even
                ' though only the first 10 rows are fetched.
                gridProject.VirtualItemCount = li_Count

                '02192009 - get the sql first before any clicking anywhere in the datagrid

                If txtFind.Text <> "" Then

                    ' Appending "" turns a missing session value into an empty string, and
                    ' collapsing repeated spaces keeps the stored SQL in a single-spaced form
                    ' before it is checked and later edited.
                    Session("pfs_sSQL") = gf_ReplaceMultipleSpacesWithSingleSpace(Session("pfs_sSQL") & "")
                    Session("pfs_Select") = gf_ReplaceMultipleSpacesWithSingleSpace(Session("pfs_Select") & "")
                    ' The search condition must join any WHERE already present in the stored
                    ' select with AND; otherwise it has to open its own WHERE clause.
                    If (Session("pfs_sSQL") & "".ToUpper).Contains("WHERE") = True AndAlso (Session("pfs_Select") & "".ToUpper).Contains("WHERE") = True Then
                        Session("fs_ProjectWhere") = " AND (" & ls_Find & " ) "
                    Else
                        Session("fs_ProjectWhere") = " WHERE (" & ls_Find & " ) "
                    End If
                Else

                    ' A blank search rebuilds the base select from scratch: 0.00 AS FLAG adds a
                    ' constant numeric column, and the WHERE clause always excludes phases
                    ' (ProjectIsPhase = -1).
                    Session("pfs_Select") = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID," _
                            & "Project.ClientID,Project.LastUpdated,"

                    Session("pfs_Select") += " Project.ProjectStatus,Project.ParentProjectID," _
                            & "Project.ProjectIsPhase,Project.ProjectConType," _
                            & "percentcomplete,0.00 AS FLAG,UseBudgetComparison"

                    Session("pfs_Select") += " FROM Project "

                    'track if the isphase is not being filtered out.
                    If chkShowActive.Checked Then
                        ' With the active-only box ticked, only Active or Main projects are
                        ' listed, in addition to the phase exclusion.
                        Session("pfs_Select") += " WHERE (Project.ProjectStatus = 'Active' OR Project.ProjectStatus = 'Main') AND Project.ProjectIsPhase <> -1 "
                    Else
                        Session("pfs_Select") += " WHERE Project.ProjectIsPhase <> -1 "
                    End If


                    Session("fs_ProjectWhere") = ""
                End If

                ' The full statement is stored in session as select + search clause + order + ";",
                ' so later grid actions can reuse the same query.
                Session("pfs_sSQL") = Session("pfs_Select") & Session("fs_ProjectWhere") & Session("projcenter_OrderBy") & ";"
                Dim ls_tempSQL As String = Session("pfs_sSQL") & ""

                'TASK: Reset the Grid's page index to 0
                gridProject.CurrentPageIndex = 0

                ' For a text search, the phase filter is removed from a local copy only, so phases
                ' can also be found while the session SQL keeps the filter.
                If txtFind.Text.Trim <> "" Then
                    ' The forms with an attached AND are removed before the bare form so that no
                    ' dangling AND is left. For example, "WHERE Project.ProjectIsPhase <> -1  AND
                    ' (x)" contains a double space because the select ends in a space and the
                    ' search clause begins with one; the second Replace reduces it to "WHERE
                    ' (x)".
                    ls_tempSQL = ls_tempSQL.Replace("Project.ProjectIsPhase <> -1 AND", "").Replace("Project.ProjectIsPhase <> -1  AND", "").Replace("AND Project.ProjectIsPhase <> -1", "").Replace("Project.ProjectIsPhase <> -1", "")

                    fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_tempSQL, 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                Else
                    ' Without search text, the grid query comes from fp_GetProjectGridSQL for the
                    ' page index that was just reset to 0.
                    ls_SQL = fp_GetProjectGridSQL(gridProject.CurrentPageIndex)
                    fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                End If

                'Check if the record searched for was inactive if so display to the user and return to 
                If txtFind.Text <> "" AndAlso chkShowActive.Checked Then
                    ' The typed text is looked up as an exact ProjectID. A colon is appended when
                    ' the text has none, so "ABC" is looked up as "ABC:" while "ABC:01" is used
                    ' unchanged; single quotes are doubled before the text is placed in the SQL
                    ' literal.
                    Dim psProjFlag As String = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID='" & IIf(txtFind.Text.Trim.Contains(":"), txtFind.Text.Trim.Replace("'", "''") & "'", txtFind.Text.Trim.Replace("'", "''") & ":'"), CType(Session("cnGlobal"), OleDbConnection))
                    ' When the exact project is Inactive or Archived, the filtered result is
                    ' discarded and the default grid is shown instead, because the active-only
                    ' view would hide it.
                    If psProjFlag.ToString = "Inactive" Or psProjFlag.ToString = "Archived" Then
                        Alert.Show("The record you are looking for is either archived, inactive or does not exist. If you have set any filters, you may need to turn them off and try again.", "", False, "", Page.Title)
                        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
                        Exit Sub
                    End If
                End If

                gp_BindGrid(gridProject, fdt)
                gridProject.SelectedIndex = -1
            Else
                ' No match: the paging and selection are reset and the normal grid is reloaded
                ' before the message is shown, so the user is never left with an empty search
                ' grid.
                gridProject.CurrentPageIndex = 0
                gridProject.SelectedIndex = -1
                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
                Alert.Show(ls_NoResultsText, "", False, "", Page.Title)
                Exit Sub
            End If

        Catch ex As Exception
            'TASK: Send the exception to the general exception handler
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

#End Region

#Region " Control Data Functions "
    ''' <summary>
    ''' pDoReset clears the selected project, child nodes and client from the page state; pDoFlood
    ''' with a ProjectID loads that project into session and switches to Edit mode. Both can be
    ''' requested in one call, and the reset runs first.
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        Dim ls_Find As String = ""
        Dim ldt_Orderdate As DateTime = Nothing
        Dim ls_maxduration As String = ""
        Dim ldr_Project As IDataReader = Nothing

        ' Errors during the reset are ignored, so a failure part-way leaves the session keys that
        ' were already cleared in their cleared state.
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

            If pID <> "" Then
                ls_Find = "SELECT * FROM Project WHERE ProjectID = '" & pID.Replace("'", "''") & "';"
                Try
                    ldr_Project = gf_ExecuteReader(ls_Find, CType(Session("cnGlobal"), OleDbConnection))
                    ' When no project has this ID, the session values stay as they were, which
                    ' means empty if a reset was also requested.
                    If ldr_Project.Read Then
                        Session("ProjectMode") = "Edit"
                        Session("ProjectName") = ldr_Project("ProjectName")
                        Session("ProjectID") = ldr_Project("ProjectID") & ""
                        Session("pClientID") = ldr_Project("ClientID")
                        Session("CheckSameAsClient") = "0"
                    End If
                    gp_CloseReader(ldr_Project)
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    ' The Finally block closes the reader on the exception path as well, including
                    ' when the query or Read throws.
                    gp_CloseReader(ldr_Project)
                    ls_Find = Nothing
                    ldt_Orderdate = Nothing
                    ls_maxduration = Nothing
                End Try

            End If

        End If
    End Sub

#End Region

#Region "Print"
    Private Sub lnkPrint_Click(sender As System.Object, e As System.EventArgs) Handles lnkPrint.Click
        '*** open report in Crystal Reports Viewer

        Session("ProjectMode") = ""

        ' Clearing ProjectMode before opening the report means the page is not left in Edit mode;
        ' the report path is relative and is resolved by gp_OpenReport.
        gp_OpenReport("\Project\Project Master File(detail).rpt", Session, Page, True, False)

    End Sub
#End Region

#Region "Help"
    Private Sub lnkHelp_Click(sender As System.Object, e As System.EventArgs) Handles lnkHelp.Click

        Session("ProjectMode") = ""
    End Sub
#End Region

#Region " Is Duplicate Project "
    ''' <summary>
    ''' Counts projects whose ID equals the trimmed input. When any exist, it queues a client-side
    ''' modal alert that uses the custom project label and returns True, so the caller should stop
    ''' saving.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        'check to see if Project ID was changed and if the new ProjectID exists

        'check if the Project is Duplicated
        Dim li_Duplicate As Integer
        li_Duplicate = gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project " _
            & "WHERE ProjectID='" & Trim(ProjID).Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection), "Double")

        If li_Duplicate > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", _
                "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','You have entered a duplicate " & Session("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")

            Return True
        End If

        Return False
    End Function

#End Region

#Region " PopulateProjectDataTable "
    ''' <summary>
    ''' Loads the row for the session ProjectID into f_dtProject through its own adapter built on
    ''' the connection string rather than cnGlobal. This happens only when the table is empty or
    ''' FillTable forces it, and Fill does not clear f_dtProject first.
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)

        Dim ls_Sql As String

        If f_dtProject.Rows.Count < 1 Or FillTable = True Then

            ls_Sql = "SELECT Project.* FROM Project WHERE ProjectID='" & CStr(Session("ProjectID") & "").Replace("'", "''") & "'"

            da_Dest = New OleDbDataAdapter(ls_Sql, CStr(Session("gs_ConnectString")))
            da_Dest.Fill(f_dtProject)

        End If

        Return

    End Sub
#End Region

#Region " Update Time Entries "
    ''' <summary>
    ''' Brings time entries for the session project in line with its billable flag, where -1 means
    ''' yes and 0 means no. Turning billing on sets TEBill only for unbilled entries whose activity
    ''' is billable, so entries on non-billable activities stay at 0; turning it off clears every
    ''' billed entry. Any database error is ignored.
    ''' </summary>
    Private Sub fp_MarkTEasBillable(ByVal blnBillable As Boolean)

        'This sub will go through all of the Time Entries for the current project to determine if
        'The data is correct given the current project setting
        Dim lssql As String = String.Empty

        If blnBillable = True Then
            'This first update will update all the time that is no currently marked as billable
            'that are assigned to billable activities.
            lssql = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = '" & CStr(Session("ProjectID") & "").Replace("'", "''")
            lssql = lssql & "') AND (TEBill = 0)  AND (ActivityID IN (SELECT ActivityID FROM "
            lssql = lssql & "Activity WHERE ActivityBillable = -1)));"

        ElseIf blnBillable = False Then
            'This first update will update all the time that is no currently marked as non billable
            'since the project is set to non billable
            lssql = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = '" & CStr(Session("ProjectID") & "").Replace("'", "''")
            lssql = lssql & "') AND (TEBill = -1));"
        End If

        Try
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lssql)
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region " Data Functions - Table population and bind grid "

    ''' <summary>
    ''' Builds three lookup tables in session (ClientData, ManagerData, ProjPhaseData), each inside
    ''' its own Try so a failure in one still lets the next be built; FloodClientOnly stops after
    ''' the clients.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)

        Dim ls_SQL As String
        Dim lo_Row As DataRow
        Dim lo_DtSource As DataTable

        Dim ls_FilterSubQry As String

        Try

            '' populate client dropdown
            If UCase(Session("gs_DataProvider")) = "SQL" Then ' if the data provider is SQL then
                ' Each ID column is a display string of the form "ID |. last |. first |. company
                ' |. employee". SQL Server joins the parts with + and needs coalesce so a NULL
                ' part does not blank the whole string, while Jet joins them with &.
                ls_SQL = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                ls_SQL = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If

            'Selecting only Projects which the user has access to
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ls_SQL = ls_SQL & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                ls_SQL = ls_SQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ls_SQL += "EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID") & "").Replace("'", "''") & "') EC2 "
                ls_SQL = ls_SQL & "ON Project.ProjectID = EC2.ControlID) EC "
                ls_SQL = ls_SQL & "ON Client.ClientID = EC.ClientID "

            End If

            ' The WHERE clause has to follow the optional join, so it is appended only after the
            ' join text.
            ls_SQL += " WHERE (Status = 'Active'  OR Status Is Null) "

            'add client filters
            ls_FilterSubQry = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' The CLIENT_FILTERS setting for the upper-cased user ID is inserted as an IN list;
            ' when the setting is empty, no client filter applies.
            If ls_FilterSubQry <> "" Then ls_SQL += " AND Client.ClientID IN (" & ls_FilterSubQry & ") "
            ls_SQL += " ORDER BY Client.ClientID;"

            lo_DtSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 10, Session("MaximumRecords"), True)
            ' A blank row is inserted at index 0 with an empty first column, giving the client
            ' list an empty first choice.
            lo_Row = lo_DtSource.NewRow()
            lo_Row(0) = ""
            lo_DtSource.Rows.InsertAt(lo_Row, 0)
            Session("ClientData") = lo_DtSource

        Catch ex As Exception
        End Try

        'we are only populating the client drop down
        If FloodClientOnly Then Exit Sub

        '' populate Manager dropdown
        Try

            If UCase(Session("gs_DataProvider")) = "SQL" Then 'if SQL Data Provider

                'SQL Data Provider
                ls_SQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"

            Else

                'MDB Data Provider
                ls_SQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            'does not work with & in MDB when connect to OLEDB
            ls_SQL += " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "

            ''get employee filters
            ls_FilterSubQry = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' A trailing comma would break the IN list, so "A,B," becomes "A,B".
            If ls_FilterSubQry.EndsWith(",") Then ls_FilterSubQry = ls_FilterSubQry.Substring(0, ls_FilterSubQry.Length - 1)
            If ls_FilterSubQry <> "" Then ls_SQL += " AND EmployeeID IN (" & ls_FilterSubQry & ") "

            ls_SQL += " ORDER BY EmployeeID;"

            lo_DtSource = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 100, Session("MaximumRecords"), True)
            Session("ManagerData") = lo_DtSource
            lo_DtSource.Dispose()

        Catch ex As Exception
        End Try

        '' populate proj/phase dropdown
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT ProjectID  AS ID FROM Project "
            Else
                ls_SQL = "SELECT ProjectID  AS ID   FROM Project "
            End If
            '--- following code added 8-4-05
            'if employee controls is ON, then user is non-admin and
            'should see only projects/phases assigned to their employee id.

            If Session("giProject_SkipEmployeeControl") = False Then
                ls_SQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID") & "").Replace("'", "''") & "') EC "
                ls_SQL = ls_SQL + " ON Project.ProjectID = EC.ControlID "
            End If

            ' Only Inactive projects are excluded, so Archived and other statuses still appear.
            ls_SQL += " WHERE ( ProjectStatus <> 'Inactive')"


            'filter project if priv project!!
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                ls_SQL += " AND EmployeeID='" & CStr(Session("gs_UserID") & "").Replace("'", "''") & "'"
            End If
            '--- end of code added 8-4-05

            ls_SQL += "  ORDER BY ProjectID;"

            lo_DtSource = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 100, Session("MaximumRecords"), True)
            Session("ProjPhaseData") = lo_DtSource
            lo_DtSource.Dispose()

        Catch ex As Exception

        End Try

    End Sub
#End Region

End Class
