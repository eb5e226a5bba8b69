Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.UI.WebControls

Public Class AutoComplete
    Inherits BasePage

    ''' <summary>
    ''' Holds the table most recently loaded during the current request. fp_PopulateAutoCompGrid and
    ''' gridAutoComp_SortCommand overwrite it, and fp_NavigateToHome releases it.
    ''' </summary>
    Dim dt As New DataTable

    ''' <summary>
    ''' Set only by fp_GetLastUserInfo, which runs on the first load. Each request builds a new page
    ''' instance and this field is not kept in ViewState, so on postbacks it holds its Integer
    ''' default of 0.
    ''' </summary>
    Dim fs_MaxRecords As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Every request passes two checks that can end the response early. On the first load only, the
    ''' page is then set up in a fixed order: the rows dropdown is filled before
    ''' fp_PopulateAutoCompGrid reads it as the page size, and fp_GetLastUserInfo runs before it so
    ''' the record limit and the stored sort are in place.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A session whose stored ID no longer matches the current session ID is treated as
        ' expired. Response.End stops the page, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The whole page is refused when this session flag is False, again ending the response
        ' before any data is read.
        If Session("MainSecurity_AutoComplete") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then

            'Populate No. of Rows Dropdown
            Call gp_FillNumofGridRowsDropdown(CType(ddRows, DropDownList))
            ' Sets the AllowAutocomplete_* session flags that PreRender, the grid events,
            ' fp_DeleteEntry and fp_Save consult later. This call can itself end the response when
            ' use of the screen is refused.
            Call fp_AutoCompleteSecurity(Session("gs_UserID").ToString)
            Call fp_GetLastUserInfo()

            pnlMainContainer.Visible = True
            pnlGrid.Visible = True

            Call fp_PopulateAutoCompGrid()

            ' Non-supervisor users under active security start with a locked editor and must pick
            ' a row; gridAutoComp_SelectedIndexChanged then checks their rights for that row.
            ' Everyone else opens straight into new-entry mode.
            If Session("gs_UserID").ToString.ToUpper() <> "SUPERVISOR" And Session("gb_SecurityOn") = True Then
                txtAutoCompID.ReadOnly = True
                txtAutoCompText.ReadOnly = True
                chkEditIsShared.Enabled = False

                ' The hidden field tells client-side script whether the editor is editable (1) or
                ' locked (0).
                hdn_secruityshared.Value = 0
            Else
                fp_NewEntry()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs after the event handlers on every request, so the client handlers and the visibility of
    ''' the New link reflect the final state of the session flags.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/autocomplete.htm',false);")
        txtAutoCompText.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtAutoCompText.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        ' fp_AutoCompleteSecurity clears this flag when the New right is missing. Because the flag
        ' lives in the session, the link stays hidden on postbacks as well.
        If Not Session("AllowAutocomplete_new") Then
            lnkNew.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the record limit and the user's last grid sort from the settings store. The three sort
    ''' keys are read per user (upper-cased ID with the True flag), with ACompID ascending passed as
    ''' the default argument. Any exception is swallowed, which leaves the ViewState entries unset.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Try
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ' SQLOrderBy is the ORDER BY text for the query. LastSortedField and LastSortOrder
            ' drive the in-memory DataView sort and the ASC/DESC toggle in
            ' gridAutoComp_SortCommand.
            ViewState("SQLOrderBy") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOCOMP_GRID_ORDERBY", "ACompID ASC", True, Session("gs_UserID").ToUpper())
            ViewState("LastSortedField") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOCOMP_GRID_SORTFLD", "ACompID", True, Session("gs_UserID").ToUpper())
            ViewState("LastSortOrder") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOCOMP_GRID_SORTORDER", "ASC", True, Session("gs_UserID").ToUpper())
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes the three sort values back under the same keys and per-user scope that
    ''' fp_GetLastUserInfo reads, so the next visit restores them. Unlike the read, a failure here
    ''' is rethrown to the caller.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOCOMP_GRID_ORDERBY", Me.ViewState("SQLOrderBy"), True, Session("gs_UserID").ToUpper())
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOCOMP_GRID_SORTFLD", Me.ViewState("LastSortedField"), True, Session("gs_UserID").ToUpper())
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOCOMP_GRID_SORTORDER", Me.ViewState("LastSortOrder"), True, Session("gs_UserID").ToUpper())
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Turns the user's AutoComplete rights into session flags. The defaults allow use, update,
    ''' delete and new, and deny the two shared rights. The security string is read only when
    ''' security is on and the user is not SUPERVISOR, so those users keep the defaults. Any
    ''' exception, including one from a malformed string, is swallowed and leaves whatever flags
    ''' were already set.
    ''' </summary>
    Private Sub fp_AutoCompleteSecurity(ByVal UID As String)
        Dim s_SecStr As String
        ' One slot per module position from 0 to 6. Each slot starts at 1, so a position missing
        ' from the security string counts as allowed.
        Dim bytModules(6) As Byte
        Dim intCounter As Int16
        Dim intModuleCounter As Int16

        Try
            'Set the defaults. The security string below restricts them for other users
            Session("AllowToUse_AutoComplete") = True
            Session("AllowAutocomplete_delete") = True
            Session("AllowAutocomplete_update") = True
            Session("AllowAutocomplete_new") = True
            Session("AllowAutocomplete_updateshared") = False
            Session("AllowAutocomplete_deleteshared") = False
            For intCounter = 0 To 6
                bytModules(intCounter) = "1"
            Next

            If Session("gb_SecurityOn") = True And UID.ToUpper() <> "SUPERVISOR" Then
                s_SecStr = gf_GetSecuritySettings(SecurityModuleID.AutoComplete, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
                ' Empty fields become 1. Replace does not rescan the text it inserts, so a run of
                ' empties needs repeated passes: |||, for example, becomes |1|| after one pass and
                ' |1|1| after two.
                s_SecStr = s_SecStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' When the string starts with a delimiter, Mid drops both the first and the last
                ' character. For example, |1|0|1| (length 7) becomes 1|0|1 (start 2, length 5).
                If Left(s_SecStr, 1) = "|" Then
                    s_SecStr = Mid(s_SecStr, 2, (s_SecStr.Length - 2))
                End If

                ' Reads every second character. Positions 0, 2 and 4 of 1|0|1 give modules 0, 1
                ' and 2 the values 1, 0 and 1. This relies on each field being one character long.
                For intCounter = 0 To CType(Len(Trim(s_SecStr)) - 1, Int16) Step 2

                    Try
                        ' The slot is reset to 1 first, so if the Substring value cannot convert
                        ' to a Byte the slot stays allowed. Once the counter passes 6, both
                        ' assignments throw and are ignored, so extra fields are dropped.
                        bytModules(intModuleCounter) = "1"
                    Catch
                    End Try
                    Try
                        bytModules(intModuleCounter) = s_SecStr.Substring(intCounter, 1)
                    Catch
                    End Try
                    intModuleCounter = intModuleCounter + 1
                Next

                'module 0 = AutoComplete i.e. AutoComplete = -1 then AutoComplete
                If bytModules(0) = 0 Then Session("AllowToUse_AutoComplete") = False

                ' Refusal ends the response here, so the remaining flags are never updated for a
                ' user who cannot use the screen.
                If Session("AllowToUse_AutoComplete") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                'module 1 = AutoComplete Update
                If bytModules(1) = 0 Then Session("AllowAutocomplete_update") = False

                ' module 2 = AutoComplete Delete
                If bytModules(2) = 0 Then HttpContext.Current.Session("AllowAutocomplete_delete") = False

                ' module 3 = AutoComplete New
                If bytModules(3) = 0 Then
                    ' Disabling the link covers this request. The session flag also makes
                    ' Page_PreRender hide the link and fp_Refresh keep it disabled.
                    lnkNew.Enabled = False
                    Session("AllowAutocomplete_new") = False
                End If

                ' module 4 = AutoComplete Update Shared
                If bytModules(4) = 1 Then HttpContext.Current.Session("AllowAutocomplete_updateshared") = True
                ' module 5 = AutoComplete Delete Shared
                If bytModules(5) = 1 Then HttpContext.Current.Session("AllowAutocomplete_deleteshared") = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Binds a page of entries to the grid. Supervisors see every row; other users see their own
    ''' rows plus shared ones. VirtualItemCount comes from a count query, and gf_GetDataTable
    ''' receives the page number, the rows-per-page choice and fs_MaxRecords. Exceptions go to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Public Sub fp_PopulateAutoCompGrid(Optional ByVal PageNumber As Integer = 0)
        Dim dv As DataView = Nothing
        Dim strSQLQueryString As String = ""
        Dim strSQLQueryCountString As String
        Dim strRecordCount As String = ""

        Try
            '------Set the Grid Pagesize and Currentpage index.------
            If PageNumber = 0 Then
                gridAutoComp.CurrentPageIndex = 0
            Else
                gridAutoComp.CurrentPageIndex = PageNumber
            End If
            ' The page size follows the rows dropdown, so gp_FillNumofGridRowsDropdown must
            ' already have run on the first load.
            gridAutoComp.PageSize = CType(ddRows.SelectedValue, Integer)
            ' For the SQL provider the stored ORDER BY is replaced by ACOMPID on every call. The
            ' visible order still comes from the DataView sort set below.
            If Session("gs_DataProvider").ToUpper() = "SQL" Then
                ViewState("SQLOrderBy") = "ACOMPID" ' to sort the grid data in proper manner because cast AS NVARCAHR(MAX)) 
            End If
            If Session("gs_UserID").ToString.ToUpper() = "SUPERVISOR" Then
                strSQLQueryString = "SELECT * FROM AutoComplete ORDER BY " & ViewState("SQLOrderBy") & " ;"
            Else
                ' The user ID is upper-cased and has its quotes doubled by fp_SqlText before it
                ' goes into the literal. IsShared<>0 admits shared rows of any owner.
                strSQLQueryString = "SELECT * FROM AutoComplete WHERE EmployeeID='" & fp_SqlText(Session("gs_UserID").ToString.ToUpper()) & "' OR IsShared<>0 ORDER BY " & ViewState("SQLOrderBy") & ";"
            End If

            strSQLQueryCountString = "SELECT COUNT(*) FROM AutoComplete;"
            strRecordCount = gf_ExecuteQueryScalar(strSQLQueryCountString, CType(Session("cnGlobal"), OleDbConnection))

            ' An empty result from the count query is treated as 1, so CInt does not fail on an
            ' empty string.
            If String.IsNullOrEmpty(strRecordCount) Then strRecordCount = 1
            gridAutoComp.VirtualItemCount = CInt(strRecordCount)
            gridAutoComp.Visible = True
            ' Save stays disabled unless the bind further down takes place.
            lnkSave.Enabled = False

            'Set the datagrid datasource
            If Not Page.IsPostBack Then
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, True)
            Else
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, False)
            End If

            dv = dt.DefaultView
            ' Sorts in memory by the last clicked column and direction, for example ACompText
            ' DESC.
            dv.Sort = ViewState("LastSortedField") & " " & ViewState("LastSortOrder")
            gridAutoComp.DataSource = Nothing
            gridAutoComp.DataSource = dv
            ' Items.Count still reflects the previous binding here. When that page held at most
            ' one row and is not the first page, the index steps back one page (for example from 3
            ' to 2). This covers a page whose only row has just been removed.
            If gridAutoComp.Items.Count <= 1 AndAlso (gridAutoComp.CurrentPageIndex <= gridAutoComp.PageCount) And (gridAutoComp.CurrentPageIndex > 0) Then
                gridAutoComp.CurrentPageIndex = gridAutoComp.CurrentPageIndex - 1
            End If
            ' If the requested page came back empty and is not the first, the index steps back a
            ' page, that page is reloaded and the table is bound directly. For example, with 10
            ' rows per page and 20 rows, page index 2 returns nothing, so page index 1 is
            ' reloaded.
            If dv.Count = 0 AndAlso (gridAutoComp.CurrentPageIndex <= gridAutoComp.PageCount) And (gridAutoComp.CurrentPageIndex > 0) Then
                gridAutoComp.CurrentPageIndex = gridAutoComp.CurrentPageIndex - 1
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, gridAutoComp.CurrentPageIndex, CShort(ddRows.SelectedValue), fs_MaxRecords, True)
                gridAutoComp.DataSource = dt
                gridAutoComp.DataBind()
            End If

            ' Binds when the table has no rows at all, so the grid shows its empty state, or when
            ' the view has rows. Save is enabled only in these cases.
            If strRecordCount = "0" OrElse dv.Count <> 0 Then
                lnkSave.Enabled = True
                gridAutoComp.DataBind()
            End If
            Return
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Acts only when the clicked row's own checkbox is ticked. fp_DeleteEntry then deletes every
    ''' ticked row on the page, not just the clicked one.
    ''' </summary>
    Protected Sub gridAutoComp_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridAutoComp.DeleteCommand

        If e.CommandName.ToUpper() = "DELETE" Then
            If CType(e.Item.FindControl("chkSelected"), CheckBox).Checked = False Then Exit Sub

            fp_DeleteEntry()
        End If

    End Sub

    Protected Sub gridAutoComp_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAutoComp.ItemDataBound
        ' Rows whose Active box is cleared get a gray forecolor.
        If CType(e.Item.FindControl("chkActive"), CheckBox) IsNot Nothing Then
            If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = False Then
                e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
            End If
        End If
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If CType(e.Item.FindControl("chkSelectHeader"), CheckBox) Is Nothing Then Exit Select
                ' The header checkbox toggles every chkSelected box in gridAutoComp on the client.
                ' The final argument 3 is passed through unchanged.
                CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','gridAutoComp',3)")
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                If CType(e.Item.FindControl("imgDeleteButton"), LinkButton) IsNot Nothing Then
                    ' The delete link asks for confirmation on the client, keyed by the client ID
                    ' of the row's own checkbox.
                    CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return gfConfirm('" & CType(e.Item.FindControl("chkSelected"), CheckBox).ClientID & "');")
                End If
                If Session("gs_UserID") <> "SUPERVISOR" Then
                    ' Cell 7 carries the row owner's EmployeeID. fp_DeleteEntry,
                    ' gridAutoComp_SelectedIndexChanged and ff_Update read the same cell index, so
                    ' the grid's column order must keep the owner at this position.
                    Dim employeeID As String = e.Item.Cells(7).Text.Trim() 'Employee Id
                    'Disabling the Enable Controls if the Row dont Blongs to the User.
                    If employeeID.ToUpper() <> Session("gs_UserID").ToUpper() Then

                        ' A row owned by someone else can be deleted only with the delete-shared
                        ' right. The user's own rows keep the link as rendered.
                        CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = Session("AllowAutocomplete_deleteshared")

                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Moves to the clicked page, reloads it through fp_PopulateAutoCompGrid and clears the
    ''' selection. Errors are ignored.
    ''' </summary>
    Protected Sub gridAutoComp_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridAutoComp.PageIndexChanged
        Try
            gridAutoComp.CurrentPageIndex = e.NewPageIndex
            fp_PopulateAutoCompGrid(gridAutoComp.CurrentPageIndex)
            gridAutoComp.SelectedIndex = -1
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the same column again toggles the direction; a new column starts ascending. The
    ''' result is kept in ViewState for later paging, refreshes and fp_SaveDisplaySettings. For
    ''' example, with LastSortedField ACompID and LastSortOrder ASC, clicking ACompID gives ACompID
    ''' DESC and sets the order to DESC. Clicking ACompText next gives ACompText ASC, or the CAST
    ''' form on SQL.
    ''' </summary>
    Protected Sub gridAutoComp_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridAutoComp.SortCommand
        Dim strSortString As String = ""
        Dim strSQLQueryString As String = ""

        Try
            '------Build the Sort string in either Ascending or Descending order.------
            If ViewState("LastSortedField") = e.SortExpression.ToString() Then
                If ViewState("LastSortOrder") = "ASC" Then
                    ' On the SQL provider the text column is ordered through a cast to
                    ' NVARCHAR(MAX) instead of by the column itself.
                    If e.SortExpression.ToString() = "ACompText" AndAlso Session("gs_DataProvider").ToUpper() = "SQL" Then
                        strSortString = "CAST(" & e.SortExpression.ToString() & " AS NVARCHAR(MAX)) DESC"
                    Else
                        strSortString = e.SortExpression.ToString() + " DESC"
                    End If
                    ViewState("LastSortOrder") = "DESC"
                Else
                    If e.SortExpression.ToString() = "ACompText" AndAlso Session("gs_DataProvider").ToUpper() = "SQL" Then
                        strSortString = "CAST(" & e.SortExpression.ToString() & " AS NVARCHAR(MAX)) ASC"
                    Else
                        strSortString = e.SortExpression.ToString() + " ASC"
                    End If
                    ViewState("LastSortOrder") = "ASC"
                End If
            ElseIf e.SortExpression.ToString() = "ACompText" AndAlso Session("gs_DataProvider").ToUpper() = "SQL" Then
                strSortString = "CAST(" & e.SortExpression.ToString() & " AS NVARCHAR(MAX)) ASC"
            Else
                strSortString = e.SortExpression.ToString() + " ASC"
            End If
            ' Switching to a different column always resets the direction to ascending.
            If ViewState("LastSortedField") <> e.SortExpression.ToString() Then ViewState("LastSortOrder") = "ASC"
            ViewState("LastSortString") = strSortString
            ViewState("LastSortedField") = e.SortExpression.ToString()
            ' fp_PopulateAutoCompGrid appends this ORDER BY text on later calls, except on the SQL
            ' provider, where it replaces it with ACOMPID.
            ViewState("SQLOrderBy") = strSortString

            strSQLQueryString = ""
            If Session("gs_UserID").ToString.ToUpper() = "SUPERVISOR" Then
                strSQLQueryString = "SELECT * FROM AutoComplete ORDER BY " & ViewState("SQLOrderBy") & " ;"
            Else
                strSQLQueryString = "SELECT * FROM AutoComplete WHERE EmployeeID='" & fp_SqlText(Session("gs_UserID").ToString.ToUpper()) & "' OR IsShared <> 0 ORDER BY " & ViewState("SQLOrderBy") & ";"
            End If

            ' Reloads the current page in the new order, using the session's MaximumRecords as the
            ' limit.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, CShort(gridAutoComp.CurrentPageIndex), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)

            ' When the result is empty, the page is loaded again with the query stored in
            ' Session("fs_CliesSQL").
            If dt.Rows.Count = 0 Then
                strSQLQueryString = "SELECT * FROM AutoComplete ORDER BY " & ViewState("SQLOrderBy") & ";"
                dt = Nothing

                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_CliesSQL"), String), CShort(gridAutoComp.CurrentPageIndex), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)
            End If

            ' BindGrid skips DataBind for an empty table, so the grid keeps the rows it already
            ' had.
            BindGrid(gridAutoComp, dt)
            ViewState("LastSortedField") = e.SortExpression.ToString() ' this value already set in the other part
            gridAutoComp.SelectedIndex = -1
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Binding step used after a re-sort. It applies the same step-back rule as
    ''' fp_PopulateAutoCompGrid, based on the items from the previous binding, and binds only a
    ''' non-empty table.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        'Set the datagrid datasource
        grid.DataSource = Nothing
        grid.DataSource = pTable
        If grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount) And (grid.CurrentPageIndex > 0) Then
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
        End If
        If pTable IsNot Nothing AndAlso pTable.Rows.Count <> 0 Then
            grid.DataBind()
        End If
    End Sub

    'AutoComplete Selection Changes
    Protected Sub gridAutoComp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAutoComp.SelectedIndexChanged
        ' Copies the selected row into the editor: cell 1 is the ID, cell 3 the text (converted by
        ' CRTF2Text) and cell 7 the owner. A cell rendered as &nbsp; counts as an empty value. For
        ' non-supervisors the editor unlocks only with the update right plus either ownership or
        ' the update-shared right. For supervisors, the lock state of the editor is not changed
        ' here.
        Dim strEmployeeID As String
        Try
            ' Leaving new-entry mode makes fp_Save update the selected row instead of inserting a
            ' new one.
            ViewState("NewEntryMode") = False
            lnkSave.Enabled = True
            '---Set the Selected Row Values into Textboxes for Editing Purpose---'
            txtAutoCompID.Text = IIf(gridAutoComp.SelectedItem.Cells(1).Text.Trim() = "&nbsp;", "", gridAutoComp.SelectedItem.Cells(1).Text.Trim()) ' AutoCOmpID
            txtAutoCompText.Text = IIf(gridAutoComp.SelectedItem.Cells(3).Text.Trim() = "&nbsp;", "", CRTF2Text(gridAutoComp.SelectedItem.Cells(3).Text.Trim())) ' AutoComplete Text
            chkEditIsShared.Checked = CType(gridAutoComp.SelectedItem.FindControl("chkIsShared"), CheckBox).Checked
            txtAutoCompText.Focus()
            strEmployeeID = gridAutoComp.SelectedItem.Cells(7).Text.Trim()
            '---Disabling the Enable Controls if the Row dont Blongs to the User.  ---'
            If Session("gs_UserID").ToString.ToUpper() <> "SUPERVISOR" Then
                ' For example, a user with update but without update-shared can edit a row whose
                ' cell 7 matches their ID, ignoring case, but gets a locked editor on another
                ' user's shared row.
                If ((Session("AllowAutocomplete_update") = True And strEmployeeID.ToUpper() = Session("gs_UserID").ToUpper()) Or (Session("AllowAutocomplete_update") = True And Session("AllowAutocomplete_updateshared") = True)) Then
                    txtAutoCompID.ReadOnly = False
                    txtAutoCompText.ReadOnly = False
                    chkEditIsShared.Enabled = True

                    hdn_secruityshared.Value = 1
                Else
                    txtAutoCompID.ReadOnly = True
                    txtAutoCompText.ReadOnly = True
                    chkEditIsShared.Enabled = False

                    hdn_secruityshared.Value = 0
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    'this function returns the index of the record searched
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        ' Scans the first grdpagesize rendered items and returns the index of the first one whose
        ' cell 1 equals CliID exactly. grdpagesize must not exceed the number of items on the
        ' page, or Items() throws.
        Dim iCount As Integer
        For iCount = 0 To grdpagesize - 1
            If CliID = gridAutoComp.Items(iCount).Cells(1).Text Then
                Return iCount
            End If
        Next
    End Function

    'Clicks Event of AutoComplete

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewEntry()
    End Sub

    ''' <summary>
    ''' Puts the editor into insert mode: the fields are unlocked and cleared and the grid selection
    ''' is removed. NewEntryMode tells fp_Save to insert, and to run the duplicate check without
    ''' comparing against a selected row.
    ''' </summary>
    Private Sub fp_NewEntry()
        ViewState("NewEntryMode") = True
        txtAutoCompID.ReadOnly = False 'AutoCOmpID
        txtAutoCompText.ReadOnly = False
        chkEditIsShared.Enabled = True

        hdn_secruityshared.Value = 1

        lnkSave.Enabled = True
        lnkSave.Visible = True
        txtAutoCompText.Text = ""
        txtAutoCompID.Text = ""
        txtAutoCompID.Focus()
        gridAutoComp.SelectedIndex = -1
        chkEditIsShared.Checked = False

    End Sub

    ''' <summary>
    ''' Sort settings are saved before leaving. If fp_SaveDisplaySettings rethrows, the exception
    ''' leaves this handler and the navigation script is never registered.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Errors are ignored line by line. The actual navigation happens on the client, through the
    ''' LogoutNavigator script registered here.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        If dt IsNot Nothing Then dt = Nothing
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Deletes every ticked row on the current page with one DELETE per row, keyed by owner and ID.
    ''' Each success is logged to the event log and to the ID history (code 1). Supervisors can
    ''' delete any row. Other users need the delete right for their own rows and both delete rights
    ''' for other users' rows; rows failing these checks are skipped without counting as failures.
    ''' The grid is then reloaded and one summary alert is shown.
    ''' </summary>
    Private Sub fp_DeleteEntry()
        ' Both counters act as flags, not counts: -1 means at least one delete succeeded, or at
        ' least one failed.
        Dim iRecordsAffected As Int16 = 0
        Dim iRecordsNotAffected As Int16 = 0
        Dim strSQLQuery As String = ""
        Dim intRowCounter As Int16
        Dim s_selectedAutoComID As String = ""
        Dim s_selectedEmployeeID As String = ""

        Try
            For intRowCounter = 0 To (gridAutoComp.Items.Count - 1)
                If CType(gridAutoComp.Items(intRowCounter).Cells(0).FindControl("chkSelected"), CheckBox).Checked = True Then
                    s_selectedAutoComID = gridAutoComp.Items(intRowCounter).Cells(1).Text.Trim()
                    s_selectedEmployeeID = gridAutoComp.Items(intRowCounter).Cells(7).Text.Trim()
                    If Session("gs_UserID").ToString.ToUpper() = "SUPERVISOR" Then
                        ' The owner is upper-cased to match the way ff_Update stores EmployeeID.
                        strSQLQuery = "DELETE FROM AutoComplete WHERE EmployeeID='" & fp_SqlText(s_selectedEmployeeID.ToString.ToUpper()) + "' AND ACompID='" & fp_SqlText(s_selectedAutoComID) & "';"

                        If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery) > 0 Then
                            iRecordsAffected = -1
                            'Write to Event Log File 
                            Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Delete", s_selectedAutoComID)
                            gp_ChangeIDHistoryAddRecord(1, "AutoComplete", s_selectedAutoComID, s_selectedAutoComID, Session("gs_UserID").ToString)
                        Else
                            iRecordsNotAffected = -1
                        End If
                    Else
                        If s_selectedEmployeeID.ToUpper() = Session("gs_UserID").ToString().ToUpper() Then

                            If Session("AllowAutocomplete_delete") Then
                                strSQLQuery = "DELETE FROM AutoComplete WHERE EmployeeID='" & fp_SqlText(s_selectedEmployeeID.ToString.ToUpper()) + "' AND ACompID='" & fp_SqlText(s_selectedAutoComID) & "';"

                                If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery) > 0 Then
                                    iRecordsAffected = -1
                                    'Write to Event Log File 
                                    Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Delete", s_selectedAutoComID)
                                    gp_ChangeIDHistoryAddRecord(1, "AutoComplete", s_selectedAutoComID, s_selectedAutoComID, Session("gs_UserID").ToString)
                                Else
                                    iRecordsNotAffected = -1
                                End If
                            End If
                        ElseIf Session("AllowAutocomplete_delete") And Session("AllowAutocomplete_deleteshared") Then
                            strSQLQuery = "DELETE FROM AutoComplete WHERE EmployeeID='" & fp_SqlText(s_selectedEmployeeID.ToString.ToUpper()) + "' AND ACompID='" & fp_SqlText(s_selectedAutoComID) & "';"

                            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLQuery) > 0 Then
                                iRecordsAffected = -1
                                'Write to Event Log File 
                                Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Delete", s_selectedAutoComID)
                                gp_ChangeIDHistoryAddRecord(1, "AutoComplete", s_selectedAutoComID, s_selectedAutoComID, Session("gs_UserID").ToString)
                            Else
                                iRecordsNotAffected = -1
                            End If
                        End If
                    End If
                End If
            Next

            ' When only one row was on the page, the index is reset to page 0 before reloading.
            If gridAutoComp.Items.Count = 1 Then
                gridAutoComp.CurrentPageIndex = 0
            End If

            fp_PopulateAutoCompGrid(gridAutoComp.CurrentPageIndex)
            gridAutoComp.SelectedIndex = -1

            ' Mixed results give the partial-failure message. If no delete was attempted (nothing
            ' ticked, or no rights), no alert is shown.
            If iRecordsAffected = -1 And iRecordsNotAffected = -1 Then
                Alert.Show("Some of the selected rows were not deleted successfully.", "", False, "", Page.Title)

            ElseIf iRecordsAffected = -1 And iRecordsNotAffected = 0 Then
                Alert.Show("Selected row(s) deleted successfully.", "", False, "", Page.Title)
            ElseIf iRecordsAffected = 0 And iRecordsNotAffected = -1 Then
                Alert.Show("Could not delete the selected row(s).", "", False, "", Page.Title)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Calls VerifyRenderingInServerForm, which is overridden below to do nothing, then renders
    ''' normally. Any rendering exception is swallowed.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Try
            If Not Page Is Nothing Then
                Page.VerifyRenderingInServerForm(Me)
            End If
            MyBase.Render(writer)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Left empty, so the base-class check that a control sits inside a server form is never
    ''' applied on this page.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As System.Web.UI.Control)
        'Override the Render funtion to overcome Event Validation Error
        'Verifies that the control is rendered

    End Sub
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_ExportToSpreadSheet()

    End Sub

    ''' <summary>
    ''' Writes the entries as tab-separated text with a header row of the aliased column names, then
    ''' serves it as an attachment with an Excel content type. Response.End stops the page so
    ''' nothing else is appended. Any exception is swallowed.
    ''' </summary>
    Public Sub fp_ExportToSpreadSheet()
        Dim currentContext As HttpContext = HttpContext.Current
        currentContext.Response.Clear()
        Dim strSQLQueryString As String = ""
        Dim exportTabDataTable As DataTable = Nothing
        ' The aliases become the header row. isShared is stored as -1 for true, the way ff_Update
        ' writes it.
        strSQLQueryString = "SELECT ACompID as Shortcut, ACompText as Phrase, isShared as [Share this Shortcut]  FROM AutoComplete;"

        Try

            If gridAutoComp.Items.Count = 1 Then
                gridAutoComp.CurrentPageIndex = 0
            End If

            ' Uses the same paged loader as the grid, with the current page index and the rows
            ' setting.
            exportTabDataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, CShort(gridAutoComp.CurrentPageIndex), CShort(ddRows.SelectedValue), fs_MaxRecords, True)
            currentContext.Response.Clear()
            For Each column As DataColumn In exportTabDataTable.Columns
                currentContext.Response.Write(column.ColumnName + vbTab)
            Next
            currentContext.Response.Write(System.Environment.NewLine)
            For Each row As DataRow In exportTabDataTable.Rows
                For i As Integer = 0 To exportTabDataTable.Columns.Count - 1
                    If exportTabDataTable.Columns(i).ColumnName = "Share this Shortcut" Then
                        ' Only -1 prints True; 0 and any other value print False.
                        If row(i) = -1 Then
                            currentContext.Response.Write("True" + vbTab)
                        Else
                            currentContext.Response.Write("False" + vbTab)
                        End If
                    Else
                        currentContext.Response.Write(row(i).ToString().Replace(" ", " ") + vbTab)
                    End If

                Next
                currentContext.Response.Write(System.Environment.NewLine)
            Next
            currentContext.Response.ContentType = "application/vnd.ms-excel"
            currentContext.Response.AppendHeader("Content-Disposition", "attachment; Filename=WebSuite_AutoComplete.xls")
            currentContext.Response.Charset = ""
            currentContext.Response.End()
        Catch ex As Exception
        Finally
            If exportTabDataTable IsNot Nothing Then exportTabDataTable = Nothing
        End Try
    End Sub


    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

    End Sub

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' Validates the input, checks for a duplicate ID, then inserts or updates through ff_Update.
    ''' It then reloads the grid through fp_Refresh, which clears the editor. In edit mode nothing
    ''' is written when no row is selected.
    ''' </summary>
    Private Sub fp_Save()
        ' Blank or whitespace-only fields stop the save with a client alert. ff_Update checks
        ' again, on the untrimmed text.
        If txtAutoCompID.Text.Trim() = "" Or txtAutoCompText.Text.Trim() = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
            Exit Sub
        End If

        Try
            Dim strMsgString As String = ""

            ' check for existence of ID
            ' first when adding new entry
            If ViewState("NewEntryMode") = True Then
                ' Duplicates are checked per user: the cleaned ID is compared only against the
                ' current user's rows, with case-sensitive matching in fp_CheckForDupeID.
                If fp_CheckForDupeID(gf_CleanString(txtAutoCompID.Text.Trim()), Session("gs_UserID").ToString().ToUpper()) = True Then
                    ' HtmlEncode escapes the typed ID before it appears in the message.
                    strMsgString = "An Auto Complete entry for ''" & Server.HtmlEncode(txtAutoCompID.Text) & "'' already exists.\nPlease use a different ''Auto Complete ID'' or update an existing entry with the same ID."
                    Alert.Show(strMsgString, "", False, "", Page.Title)
                    Exit Sub
                End If
            ElseIf ViewState("NewEntryMode") = False Then
                ' When editing, the check runs only if the ID differs from the one in cell 1 of
                ' the selected row, so saving an entry under its own ID is not treated as a
                ' duplicate.
                If gridAutoComp.SelectedItem.Cells(1).Text.Trim() <> txtAutoCompID.Text.Trim() Then
                    If fp_CheckForDupeID(gf_CleanString(txtAutoCompID.Text.Trim()), Session("gs_UserID").ToString().ToUpper()) = True Then
                        strMsgString = "An Auto Complete entry for ''" & Server.HtmlEncode(txtAutoCompID.Text) & "'' already exists.\nPlease use a different ''Auto Complete ID'' or update an existing entry with the same ID."
                        Alert.Show(strMsgString, "", False, "", Page.Title)
                        Exit Sub
                    End If
                End If
            End If

            If ViewState("NewEntryMode") = True Then
                ff_Update(False)
            ElseIf gridAutoComp.SelectedIndex <> -1 Then
                ff_Update(True)
                gridAutoComp.SelectedIndex = -1
            End If
            fp_Refresh()
            Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds and runs one UPDATE (when pIsExisting is True) or one INSERT for the editor's values,
    ''' logs the change, registers a status message and returns whether it succeeded. The UPDATE
    ''' finds the originally selected row by cell 1 (the old ID) and cell 7 (the owner). It also
    ''' sets EmployeeID to the current user, so an edited shared row is reassigned to whoever edits
    ''' it.
    ''' </summary>
    Private Function ff_Update(ByVal pIsExisting As Boolean) As Boolean
        Dim s_SQLstmt As String = ""
        Dim s_Insert1 As String = ""
        Dim s_Insert2 As String = ""
        Dim s_Msg As String = ""

        If txtAutoCompID.Text = String.Empty Or txtAutoCompText.Text = String.Empty Then
            lnkSave.Enabled = False
            ff_Update = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
            Exit Function
        End If

        If pIsExisting = True Then 'Update
            ' Line breaks in the text become spaces, and the textbox is updated as well, so the
            ' stored phrase is a single line.
            txtAutoCompText.Text = txtAutoCompText.Text.Replace(Environment.NewLine, " ") ' Single line has to be replaced since running text cant hold multiline
            s_SQLstmt = "UPDATE AutoComplete SET "
            s_SQLstmt = s_SQLstmt & "EmployeeID = '" & fp_SqlText(Session("gs_UserID").ToString().ToUpper) & "', "
            s_SQLstmt = s_SQLstmt & "ACompID = '" & fp_SqlText(txtAutoCompID.Text.Trim()) & "', "
            s_SQLstmt = s_SQLstmt & "ACompText = '" & fp_SqlText(txtAutoCompText.Text.Trim()) & "', "
            If chkEditIsShared.Checked = True Then
                ' Shared is stored as -1 or 0, the Jet True and False values, and the export reads
                ' -1 back as True.
                s_SQLstmt = s_SQLstmt & "isShared = -1, "
            Else
                s_SQLstmt = s_SQLstmt & "isShared = 0, "
            End If

            ' LastUpdated is the current UTC time formatted by MakeUSDATE. Jet needs a #...# date
            ' literal, while the other provider takes a quoted string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                s_SQLstmt = s_SQLstmt & "LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "

            Else
                s_SQLstmt = s_SQLstmt & "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "

            End If

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' STRCOMP with compare mode 0 is a binary comparison, so the match on the old ID
                ' is case-sensitive on Jet, just as the COLLATE clause makes it on the other
                ' provider. As a result, abc and ABC can be separate rows.
                s_SQLstmt = s_SQLstmt & " WHERE STRCOMP(ACompID,'" & fp_SqlText(gridAutoComp.SelectedItem.Cells(1).Text.Trim()) & "',0)= 0 AND EmployeeID = '" & fp_SqlText(gridAutoComp.SelectedItem.Cells(7).Text.Trim()) & "';"
            Else
                s_SQLstmt = s_SQLstmt & " WHERE ACompID COLLATE SQL_Latin1_General_CP1_CS_AS = '" & fp_SqlText(gridAutoComp.SelectedItem.Cells(1).Text.Trim()) & "' AND EmployeeID = '" & fp_SqlText(gridAutoComp.SelectedItem.Cells(7).Text.Trim()) & "';"
            End If

            s_Msg = "Data Updated Successfully."
        Else
            'Insert
            txtAutoCompText.Text = txtAutoCompText.Text.Replace(Environment.NewLine, " ") ' Single line has to be replaced since running text cant hold multiline
            s_SQLstmt = "INSERT INTO AutoComplete ("
            s_SQLstmt = s_SQLstmt & "EmployeeID, "
            s_Insert1 = s_Insert1 & "'" & fp_SqlText(Session("gs_UserID").ToString().ToUpper) & "', "
            s_SQLstmt = s_SQLstmt & "ACompID, "
            s_Insert1 = s_Insert1 & "'" & fp_SqlText(txtAutoCompID.Text.Trim()) & "', "
            s_SQLstmt = s_SQLstmt & "ACompText, "
            s_Insert1 = s_Insert1 & "'" & fp_SqlText(txtAutoCompText.Text.Trim()) & "', "
            If chkEditIsShared.Checked = True Then
                s_SQLstmt = s_SQLstmt & "isShared, "
                s_Insert1 = s_Insert1 & "-1, "
            Else
                s_SQLstmt = s_SQLstmt & "isShared, "
                s_Insert1 = s_Insert1 & "0, "
            End If

            If UCase(Session("gs_DataProvider")) = "JET" Then
                s_SQLstmt = s_SQLstmt & "LastUpdated "
                s_Insert1 = s_Insert1 & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "

            Else
                s_SQLstmt = s_SQLstmt & "LastUpdated "
                s_Insert1 = s_Insert1 & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
            End If

            s_SQLstmt = s_SQLstmt & " ) VALUES ( " & s_Insert1 & " );"

            s_Msg = "Data Saved Successfully."
        End If

        Try
            If (pIsExisting = True) Then

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), s_SQLstmt)
                ff_Update = True
                'Write to Event Log File 
                Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Modify", txtAutoCompID.Text.Trim())
                ' The history record gets the old ID from cell 1 and then the new ID, with code 0,
                ' while deletes use code 1.
                gp_ChangeIDHistoryAddRecord(0, "AutoComplete", gridAutoComp.SelectedItem.Cells(1).Text.Trim(), txtAutoCompID.Text.Trim(), Session("gs_UserID").ToString)
                ' Don't set this variable before the History entry has been added. It will capture the updated ID.
                Exit Try
            End If

            'only new record:
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), s_SQLstmt) > 0 Then

                pIsExisting = True
            End If

            ff_Update = True
            'Write to Event Log File 
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "New", txtAutoCompID.Text.Trim())

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            ff_Update = False
        End Try

        ' When the TurnOffSaveUpdateMsgAlerts setting is -1, a successful save writes only to the
        ' browser status bar. Otherwise the message is shown through gf_DisplayUpdateAddMessage.
        If ff_Update = True And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='" & s_Msg & "' </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & s_Msg & "','MID'); </script>")
        End If
    End Function

    'Doubles the single quotes of a value that is placed inside a quoted SQL literal
    Private Function fp_SqlText(ByVal pValue As String) As String
        ' Nothing is passed through unchanged. For example, it's becomes it''s, which the SQL
        ' literal reads back as it's.
        If pValue Is Nothing Then Return pValue
        Return pValue.Replace("'", "''")
    End Function

    Public Function fp_CheckForDupeID(ByVal pACompID As String, ByVal pEmpID As String) As Boolean
        ' Loads the rows with this ID and owner, then filters them again in memory. With
        ' CaseSensitive set, Select matches only the exact case, so if the database comparison
        ' ignores case, abc is still not reported as a duplicate of ABC.
        Dim ldt_table As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM AutoComplete WHERE ACompID='" & fp_SqlText(pACompID) & "' AND EmployeeID='" & fp_SqlText(pEmpID) & "';", True)
        ldt_table.CaseSensitive = True ' Making case sensitive 'REDMINE:1967
        ' fp_SqlText also suits the DataTable filter syntax, which likewise escapes a quote by
        ' doubling it.
        Dim foundRows() As DataRow = ldt_table.Select("ACompID = '" + fp_SqlText(pACompID) + "'")
        If foundRows.Length > 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Changing the rows-per-page value reloads through fp_Refresh with a target, which also saves
    ''' the sort settings.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            fp_Refresh(CType(sender, DropDownList).ID.ToString())
        Catch
        End Try
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' Refresh discards the editor contents, reloads the current page and saves the sort
        ' settings.
        fp_Refresh(CType(sender, LinkButton).ID.ToString())
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        ' Cancel takes the same path as Refresh, so unsaved edits are discarded.
        fp_Refresh(CType(sender, LinkButton).ID.ToString())
    End Sub

    ''' <summary>
    ''' Reloads the current page, clears the selection and the editor, restores the panel and grid
    ''' top positions stored in their attributes, and reapplies the same editor lock as Page_Load.
    ''' Sort settings are saved only when a target is given, which happens from the dropdown,
    ''' Refresh and Cancel but not after fp_Save. Errors only set the status bar text.
    ''' </summary>
    Private Sub fp_Refresh(Optional target As String = "")
        Try
            '---Maintaining the Selected Record or Selectedpage---
            fp_PopulateAutoCompGrid(gridAutoComp.CurrentPageIndex)
            gridAutoComp.SelectedIndex = -1 ' Selection
            txtAutoCompID.Text = "" ' AutoCOmpID
            txtAutoCompText.Text = ""
            ViewState("NewEntryMode") = False
            '---If it is a Cancel or Refresh Click then set the pnlBottom in the Default Position & Size as saved in Grid Resizing Funtion.---
            If Not String.IsNullOrEmpty(pnlBottom.Attributes.Item("pnlInitialTop")) Then
                pnlBottom.Style.Item("top") = pnlBottom.Attributes.Item("pnlInitialTop")
            End If
            If Not String.IsNullOrEmpty(gridAutoComp.Attributes.Item("grdInitialTop")) Then
                gridAutoComp.Style.Item("top") = gridAutoComp.Attributes.Item("grdInitialTop")
            End If

            If Session("gs_UserID").ToString.ToUpper() <> "SUPERVISOR" And Session("gb_SecurityOn") = True Then
                txtAutoCompID.ReadOnly = True
                txtAutoCompText.ReadOnly = True
                chkEditIsShared.Enabled = False

                hdn_secruityshared.Value = 0
                ' Follows the New right set in fp_AutoCompleteSecurity.
                lnkNew.Enabled = Session("AllowAutocomplete_new")
            Else
                fp_NewEntry()
            End If

            If target <> "" Then fp_SaveDisplaySettings()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='Error Occurred!';</script>")
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Adds tooltips to header cells 2 to 4. ItemCreated runs whether or not the grid is data-bound
    ''' on this request, so the tooltips are present on every postback.
    ''' </summary>
    Private Sub gridAutoComp_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAutoComp.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = "AutoComplete ID"
            e.Item.Cells(3).ToolTip = "Auto Complete Text"
            e.Item.Cells(4).ToolTip = "Is Shared"
        End If
    End Sub

End Class
