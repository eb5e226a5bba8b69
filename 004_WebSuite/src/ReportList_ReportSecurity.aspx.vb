Imports System
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BusinessObject.BO

Partial Class ReportList_ReportSecurity
    Inherits System.Web.UI.Page
#Region "Page Level Variables"
    ''' <summary>
    ''' Filled on the first request from the MAX_RECORDS setting, read through the shared session
    ''' connection; being an instance field, it does not carry over to postbacks.
    ''' </summary>
    Dim fs_MaxRecords As Integer
#End Region
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the stored ID differs from the current session ID, the timeout message is written
        ' and Response.End stops the request, so no other handler of this request runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Setup runs only on the first request; postbacks go straight to the event handlers.
        If Not IsPostBack Then
            mdlWebUI.gp_FillNumofGridRowsDropdown(ddRows)
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ' Starting at ASC means that clicking the column stored as the last sort field next
            ' flips it to DESC in the sort handler.
            Session("fs_LastSortOrder_RepSecurity") = "ASC"
            If Request.QueryString("VWBY") IsNot Nothing Then 'View By Parameter
                ' The label is HTML-encoded before display. The VWBY value goes into txtEmpID,
                ' which every query and the save read as the employee or profile key.
                Label1.Text = Server.HtmlEncode(Request.QueryString("Label").Trim) & " : "
                txtEmpID.Text = Request.QueryString("VWBY").Trim()
                ' CurrentPageIndex is still 0 here, so the first page is loaded.
                fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
                fp_SetControlAttributes()
            End If
        End If
    End Sub

    Public Sub fp_SetControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/report_security.htm',false);")
    End Sub

    ''' <summary>
    ''' Changing the rows-per-page choice rebuilds the grid from the first page, but only when the
    ''' grid already shows rows. Any error is swallowed and leaves the grid as it was.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try

            ' Going back to page 0 keeps the index valid. For example, 50 reports at 10 per page
            ' could be on index 4, but at 25 per page only indexes 0 and 1 exist.
            gridReportSecurity.CurrentPageIndex = 0
            gridReportSecurity.PageSize = ddRows.SelectedValue
            If gridReportSecurity.Items.Count > 0 Then
                fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
                gridReportSecurity.SelectedIndex = -1
            End If
        Catch
            'Do Nothing
        End Try
    End Sub

    Protected Sub gridReportSecurity_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridReportSecurity.ItemDataBound

        ' For the SUPERVISOR id, cell 4 is disabled in every item, header included. fp_Save also
        ' returns early for this id, though there the match ignores case.
        If txtEmpID.Text.Trim = "SUPERVISOR" Then
            e.Item.Cells(4).Enabled = False
        End If

        Select Case e.Item.ItemType

            Case ListItemType.Header
                ' The header check box gets a client click handler that passes its own client ID,
                ' the row check box ID ChkAsn, the grid ID and 3 to selectAllChk.
                If e.Item.FindControl("chkHeader") IsNot Nothing Then
                    CType(e.Item.FindControl("chkHeader"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & _
                    CType(e.Item.FindControl("chkHeader"), CheckBox).ClientID & "','ChkAsn','gridReportSecurity',3);")
                End If
        End Select

    End Sub

    'Page Index Changed Event of Datagrid gridReportSecurity
    Protected Sub gridReportSecurity_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridReportSecurity.PageIndexChanged
        ' Paging reruns the query stored in Session("fs_AssignFS_RepSecurity") by fp_PopulateGrid
        ' or the sort handler, so the current id filter and ordering carry over. It passes the new
        ' index and the page size from ddRows.
        gridReportSecurity.CurrentPageIndex = e.NewPageIndex
        Dim dt As DataTable
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_AssignFS_RepSecurity"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        fp_BindReportGrid(gridReportSecurity, dt)
    End Sub

    'This event bind the reports based on sorting order
    Private Sub gridReportSecurity_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridReportSecurity.SortCommand
        Dim sSQL As String
        Dim fs_OrderBy As String = String.Empty
        Dim dt As New DataTable
        Try
            ' For example, if the last sort was ReportName ASC, clicking ReportName gives
            ' "ReportName DESC" and stores DESC. Clicking ReportGroup instead gives "ReportGroup
            ' ASC".
            If Session("fs_LastSortField_RepSecurity") = e.SortExpression.ToString Then
                If Session("fs_LastSortOrder_RepSecurity") = "ASC" Then
                    fs_OrderBy = e.SortExpression.ToString + " DESC"
                    Session("fs_LastSortOrder_RepSecurity") = "DESC"
                Else
                    fs_OrderBy = e.SortExpression.ToString + " ASC"
                    Session("fs_LastSortOrder_RepSecurity") = "ASC"
                End If
            Else
                fs_OrderBy = e.SortExpression.ToString + " ASC"
                Session("fs_LastSortOrder_RepSecurity") = "ASC"
            End If
            'For View by Form
            Session("SortField_RepSecurity") = e.SortExpression.ToString

            ' Reports that have a ReportControl row for the id, as either EmployeeID or
            ' SettingName, get Allow 0. All others get Allow -1, so each report appears once.
            ' Quotes in the id are doubled so it stays inside one SQL literal.
            sSQL = "SELECT 0 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            sSQL += " WHERE ReportID IN(Select ReportID FROM ReportControl WHERE EmployeeID='"
            sSQL += txtEmpID.Text.Trim.Replace("'", "''") + "' OR SettingName='" + txtEmpID.Text.Trim.Replace("'", "''") + "') "
            sSQL += "UNION SELECT -1 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            sSQL += " WHERE ReportID NOT IN(Select ReportID FROM ReportControl WHERE EmployeeID='"
            sSQL += txtEmpID.Text.Trim.Replace("'", "''") + "' OR SettingName='" + txtEmpID.Text.Trim.Replace("'", "''") + "') "

            ' ORDER BY comes after the UNION, so it sorts the combined result. The final text
            ' becomes the paging query, so later page changes keep this sort.
            Session("fs_OrderBy_RepSecurity") = "ORDER BY " + fs_OrderBy
            Session("fs_sSQL_RepSecurity") = sSQL
            Session("fs_sSQL_RepSecurity") = Session("fs_sSQL_RepSecurity") & " " & Session("fs_OrderBy_RepSecurity") & ";"
            Session("fs_AssignFS_RepSecurity") = Session("fs_sSQL_RepSecurity")
            'Fill the Datagrid.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_sSQL_RepSecurity"), gridReportSecurity.CurrentPageIndex, CInt(Session("MaximumRecords_AC")), 0, False)
            gridReportSecurity.DataSource = dt
            gridReportSecurity.DataBind()

            ' The field is recorded only after the query succeeds, so after a failed sort the
            ' previous field stays the comparison point for the next click.
            Session("fs_LastSortField_RepSecurity") = e.SortExpression.ToString
            gridReportSecurity.SelectedIndex = 0
        Catch ex As Exception
            ' Failures reach the user only as a client-side alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Sort Error Message", "<script language=Javascript> alert('Unable to load the report list.'); </script>")
        End Try
    End Sub

    'Function to bind the grid with the data table in to Datagrid
    Public Sub fp_BindReportGrid(ByRef grid As DataGrid, ByRef dt As DataTable)
        ' The old source is cleared before the new table is bound, and DataBind then rebuilds the
        ' items from dt.
        grid.DataSource = Nothing
        grid.DataSource = dt
        grid.DataBind()

    End Sub

    'Event which works on save button
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveReportSecurity()
    End Sub

    Private Sub fp_SaveReportSecurity()
        ' An empty id skips saving. After a save, the grid reloads the same page so the check
        ' boxes reflect the stored rows.
        If txtEmpID.Text <> "" Then
            fp_Save()
            fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
        End If
    End Sub

    Private Sub fp_ImpementCutombels()
    End Sub

    ''' <summary>
    ''' Function to bind data into the Datagrid Below
    ''' </summary>
    ''' <param name="PageNumber">Page Number</param>
    Public Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)

        Dim dt As DataTable
        Dim fs_sSQL As String = ""
        Try
            ' Both branches leave CurrentPageIndex equal to PageNumber.
            If PageNumber = 0 Then
                gridReportSecurity.CurrentPageIndex = 0
            Else
                gridReportSecurity.CurrentPageIndex = PageNumber
            End If

            gridReportSecurity.PageSize = Me.ddRows.SelectedValue

            ' Every report falls into exactly one half of the UNION below, so the plain ReportList
            ' count equals the number of rows the query yields. It is handed to the grid as
            ' VirtualItemCount.
            Dim li_NumOfRows As Integer = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM REPORTLIST;", CType(Session("cnGlobal"), OleDbConnection), "Double")


            gridReportSecurity.VirtualItemCount = li_NumOfRows

            ' With no reports, the grid stays visible but is disabled.
            If li_NumOfRows > 0 Then
                gridReportSecurity.Visible = True
                gridReportSecurity.Enabled = True
            Else
                gridReportSecurity.Visible = True
                gridReportSecurity.Enabled = False
            End If

            ' The query is the same as in the sort handler but ordered by REPORTNAME. Storing it
            ' replaces any user-chosen sort in the paging query, while the sort toggle state in
            ' session is left as it was.
            fs_sSQL = "SELECT 0 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            fs_sSQL += " WHERE ReportID IN (SELECT ReportID FROM ReportControl WHERE EmployeeID='"
            fs_sSQL += txtEmpID.Text.Trim.Replace("'", "''")
            fs_sSQL += "' OR SettingName='" & txtEmpID.Text.Trim.Replace("'", "''") & "') "
            fs_sSQL += "UNION SELECT -1 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            fs_sSQL += " WHERE ReportID NOT IN (SELECT ReportID FROM ReportControl WHERE EmployeeID='"
            fs_sSQL += txtEmpID.Text.Trim.Replace("'", "''")
            fs_sSQL += "' OR SettingName='" & txtEmpID.Text.Trim.Replace("'", "''") & "') ORDER BY REPORTNAME"

            Session("fs_AssignFS_RepSecurity") = fs_sSQL
            ' The inner Catch alerts on load failures. The outer Catch silently absorbs anything
            ' else, such as a failing count query.
            Try
                'fill the Datagrid.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_AssignFS_RepSecurity"), PageNumber, ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_BindReportGrid(gridReportSecurity, dt)
            Catch Ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Load Error Message", "<script language=Javascript> alert('Unable to load the report list.'); </script>")
            Finally
                fs_sSQL = Nothing
                li_NumOfRows = 0
            End Try
        Catch
        End Try
    End Sub

    Private Sub fp_Save()
        Dim li_Loop As Integer
        Dim li_NumOfGrdItms As Integer
        Dim fs_ReportID As String = String.Empty
        Dim fs_NewReportID As String = String.Empty
        Dim ChkBox As CheckBox
        Dim fs_sSQL As String
        Dim fs_FormID As String
        Dim lo_Trans As OleDbTransaction = Nothing

        Try
            ' The SUPERVISOR id, in any letter case, leaves before a transaction starts, so
            ' nothing is written.
            If txtEmpID.Text.ToUpper = "SUPERVISOR" Then
                Exit Sub
            End If

            txtEmpID.Focus()

            ' The deletes and inserts below stand or fall together: a failing one undoes the others.
            If CType(Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then CType(Session("cnGlobal"), OleDbConnection).Open()
            ' Each statement below is run with lo_Trans on the same session connection, which is
            ' opened first if it is closed.
            lo_Trans = CType(Session("cnGlobal"), OleDbConnection).BeginTransaction()

            fs_sSQL = String.Empty

            ' The hidden field's string is converted to Boolean. When it is true, the employee's
            ' EmpNSS is set to 'Custom' inside the same transaction. A value that cannot convert
            ' raises an exception, and the save is rolled back.
            If hdnUpdateSecurityTemplate.Value Then
                fs_sSQL = "UPDATE Employee SET EmpNSS = 'Custom' WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "';"
                ff_ExecuteQueryTransaction(fs_sSQL, lo_Trans, Session("cnGlobal"))
            End If

            li_NumOfGrdItms = gridReportSecurity.Items.Count()

            fs_FormID = String.Empty

            ' The list covers only the rows on the current grid page. For IDs A and B it builds
            ' "'{A}' ,'{B}' ,", and the TrimEnd below leaves "'{A}' ,'{B}' ".
            For li_Loop = 0 To li_NumOfGrdItms - 1
                ChkBox = CType(gridReportSecurity.Items(li_Loop).FindControl("ChkAsn"), CheckBox)
                fs_ReportID += "'{" & gridReportSecurity.Items(li_Loop).Cells(0).Text & "}' ,"
            Next

            'Remove Extra comma
            If fs_ReportID <> "" Then
                fs_ReportID = fs_ReportID.TrimEnd(",")
            End If
            If fs_NewReportID <> "" Then
                fs_NewReportID = fs_NewReportID.TrimEnd(",")
            End If
            ' The delete applies to the EmployeeID or the SettingName column depending on
            ' IsViewByProfile. It is limited to the reports on this page, so rows for reports on
            ' other pages stay.
            If fs_ReportID.Length > 5 Then
                fs_sSQL = "DELETE FROM ReportControl WHERE "
                If Session("IsViewByProfile") = False Then
                    fs_sSQL += " EmployeeID='"
                Else
                    fs_sSQL += " SettingName='"
                End If
                fs_sSQL += txtEmpID.Text.Trim.Replace("'", "''") & "' AND ReportID IN(" & fs_ReportID & ");"
            End If
            ff_ExecuteQueryTransaction(fs_sSQL, lo_Trans, Session("cnGlobal"))

            li_NumOfGrdItms = gridReportSecurity.Items.Count()

            ' Each unchecked row gets a new ReportControl row with a fresh GUID. On reload, a
            ' stored row shows as Allow 0 for that report.
            For li_Loop = 0 To li_NumOfGrdItms - 1
                ChkBox = CType(gridReportSecurity.Items(li_Loop).FindControl("ChkAsn"), CheckBox)
                If ChkBox IsNot Nothing Then
                    If ChkBox.Checked = False Then
                        fs_ReportID += "'" & gridReportSecurity.Items(li_Loop).Cells(0).Text & "',"
                        ' Other providers get the UTC timestamp as a quoted string. JET gets it
                        ' between # marks as a date literal.
                        If UCase(Session("gs_DataProvider")) <> "JET" Then 'create for sql and oraqacle
                            fs_sSQL = "INSERT INTO ReportControl(ReportControlID,ReportID,EmployeeID, LastUpdated,SettingName) VALUES "
                            fs_sSQL += " ( '{" & Guid.NewGuid.ToString & "}','{" & gridReportSecurity.Items(li_Loop).Cells(0).Text.ToString & "}',"
                            ' When IsViewByProfile is false, the id goes into EmployeeID;
                            ' otherwise it goes into SettingName. The other column is given
                            ' DBNull.Value in the concatenation.
                            fs_sSQL += "'" & If(Not CBool(Session("IsViewByProfile")), txtEmpID.Text.Trim.Replace("'", "''"), DBNull.Value) & "', '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "','"
                            fs_sSQL += If(Session("IsViewByProfile") = False, DBNull.Value, txtEmpID.Text.Trim.Replace("'", "''")) & "');"
                            ff_ExecuteQueryTransaction(fs_sSQL, lo_Trans, Session("cnGlobal"))
                        Else
                            fs_sSQL = "INSERT INTO ReportControl (ReportControlID,ReportID,EmployeeID, LastUpdated,SettingName)  VALUES  "
                            fs_sSQL += " ('{" & Guid.NewGuid.ToString & "}','{" & gridReportSecurity.Items(li_Loop).Cells(0).Text.ToString & "}',"
                            fs_sSQL += "'" & If(Not CBool(Session("IsViewByProfile")), txtEmpID.Text.Trim.Replace("'", "''"), DBNull.Value) & "', #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,'"
                            fs_sSQL += If(Session("IsViewByProfile") = False, DBNull.Value, txtEmpID.Text.Trim.Replace("'", "''")) & "');"
                            ff_ExecuteQueryTransaction(fs_sSQL, lo_Trans, Session("cnGlobal"))
                        End If
                    End If
                End If
            Next
            ' The commit happens only after every delete and insert has run. Any exception before
            ' it rolls the whole set back and passes the error to gp_ExceptionHandler.
            lo_Trans.Commit()
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
        Catch ex As Exception
            If lo_Trans IsNot Nothing Then lo_Trans.Rollback()
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub

End Class
