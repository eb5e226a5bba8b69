Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Project_ProjectJournalCategory
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists, adds, edits and deletes project journal categories in a paged, sortable DataGrid; the
    ''' grid query leaves out rows whose IsSystemType is -1. Page_Load first checks the session and
    ''' the page-level view permission. On the first request it loads the per-user permission flags
    ''' into Session, applies them to the controls and fills the grid. Every grid handler then
    ''' rebinds through fp_FillGridJournal using the current page and the order kept in
    ''' ViewState("OrderBy"), so the sort survives postbacks. The shared lock makes reading the
    ''' highest JType and inserting the next one a single step, so concurrent adds in this
    ''' application cannot take the same number.
    ''' </summary>
    Friend Shared ReadOnly fo_JTypeLock As New Object


#Region "Page Load Code"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Checks for Session End
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        'If user does not have permission to view this page, transfer him to message page
        If Session("MainSecurity_ProjectJournalCategory") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Permissions and the first bind happen only on the first request; postbacks rely on the
        ' Session flags and ViewState set here.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()
            fp_FillGridJournal()
        End If

    End Sub

    ''' <summary>
    ''' Fetches one page of 15 rows in pOrderBy order, and separately counts all non-system rows for
    ''' VirtualItemCount so the pager can work out the page count. For example, 32 rows give pages
    ''' of 15, 15 and 2. pOrderBy defaults to JType and is saved in ViewState for the other
    ''' handlers.
    ''' </summary>
    Private Sub fp_FillGridJournal(Optional ByVal PageNumber As Integer = 0, Optional ByVal pOrderBy As String = "JType")
        Dim dtJournal As DataTable = Nothing
        Dim rowJournal As DataRow = Nothing

        Dim dr As Object = Nothing

        dtJournal = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select * from ProjectJournaltype where IsSystemType <> -1 order by " & pOrderBy, CShort(PageNumber), 15, Session("MaximumRecords"), False)
        dr = gf_ExecuteQueryScalar("SELECT count(JTypeID) FROM ProjectJournaltype where IsSystemType <> -1", Session("cnGlobal"))
        ' An empty scalar result is treated as zero rows, so the pager shows no extra pages.
        If dr <> "" Then
            gridJournalCategory.VirtualItemCount = CInt(dr)
        Else
            gridJournalCategory.VirtualItemCount = 0
        End If

        gridJournalCategory.DataSource = dtJournal
        gridJournalCategory.DataBind()
        ViewState("OrderBy") = pOrderBy
    End Sub


    Protected Sub gridJournalCategory_CancelCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.CancelCommand
        gridJournalCategory.EditItemIndex = -1
        ' Leaving edit mode restores the insert footer only if the user may add.
        gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")

        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub


    Protected Sub gridJournalCategory_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.DeleteCommand
        Try

            ' The numeric JType is read from the row's label; if it does not parse, the delete is
            ' silently skipped.
            Dim ls_JType As Object = CType(e.Item.FindControl("JType"), Label).Text
            Dim ll_JType As Long
            If Not Long.TryParse(CStr(ls_JType).Trim, ll_JType) Then
                Return
            End If

            ls_JType = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ProjectJournal WHERE JType = " & ll_JType & ";", Session("cnGlobal"))
            ' A category referenced by any ProjectJournal row is kept, and the user is told to
            ' mark it inactive instead.
            If ls_JType > 0 Then
                Alert.Show("Categories used in Notes cannot be deleted, you may make them inactive.", "", False, "", Page.Title)
                Return
            End If

            Dim ls_guid As String = ""
            ls_guid = CType(e.Item.FindControl("lblJTypeID"), Label).Text
            Dim lg_JTypeID As Guid
            ' The row's GUID must parse, or nothing is deleted.
            If Not Guid.TryParse(ls_guid, lg_JTypeID) Then
                Return
            End If
            gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM ProjectJournaltype WHERE JTypeID IN(" & gf_GetBackendCompatibleGuidString(lg_JTypeID.ToString("D")) & ")")
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")
            gridJournalCategory.EditItemIndex = -1
            gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")

            ' If the deleted row was the only one on its page, the grid returns to the first page,
            ' so it is not bound to a page index that no longer has rows.
            If gridJournalCategory.Items.Count = 1 Then
                gridJournalCategory.CurrentPageIndex = 0
            End If

            WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "Delete", CType(e.Item.FindControl("lblJournalDescription"), Label).Text)
            fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))

        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Page.Title)
        End Try

    End Sub

    Protected Sub gridJournalCategory_EditCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.EditCommand
        ' The footer is hidden while a row is being edited, so the insert row and the edit row
        ' never show together.
        gridJournalCategory.ShowFooter = False
        gridJournalCategory.EditItemIndex = e.Item.ItemIndex
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    Protected Sub gridJournalCategory_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.ItemCommand
        ' ItemCommand is raised for every grid command, including Edit, Delete and Cancel;
        ' doInsert acts only when the command is "Insert".
        doInsert(source, e)
    End Sub

    Protected Sub gridJournalCategory_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridJournalCategory.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ' System categories have cells 3, 5 and 6 disabled. Their stock names are replaced by
            ' the labels held in Session; each test reads the current label text.
            If CType(e.Item.FindControl("IsSystemType"), Label).Text = "-1" Then
                e.Item.Cells(3).Enabled = False
                e.Item.Cells(5).Enabled = False
                e.Item.Cells(6).Enabled = False

                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Time Entry" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("TECustomLabel")
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Expense Log" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("ELCustomLabel")
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Vendor Bill" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("VNDRCustonLabel") & " Bill"
                End If
            Else
                ' Only the text "0" leaves the inactive box unchecked; any other stored value,
                ' such as -1, checks it.
                If CType(e.Item.FindControl("lblisInActive"), Label).Text = "0" Then
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = False
                Else
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = True
                End If


                ' The browser asks for confirmation before posting the delete, and the delete cell
                ' is usable only when the user has delete permission.
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
                e.Item.Cells(6).Enabled = Session("giPJG_AllowDelete")
            End If
        End If

        Select Case e.Item.ItemType
            Case ListItemType.Footer
                ' The footer textbox's client ID is stored for setting focus; lnkPrint_Click
                ' overwrites this with "DoNotFocus".
                ViewState("PJCSetFocus") = CType(e.Item.FindControl("txtNewDescription"), TextBox).ClientID
        End Select

    End Sub

    ''' <summary>
    ''' Handles the footer's Insert command. It rejects an empty or duplicate description, then,
    ''' under the shared lock, inserts a new row with a fresh GUID and the next JType number,
    ''' rebinds, logs the event and shows a confirmation.
    ''' </summary>
    Sub doInsert(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)

        If e.CommandName = "Insert" Then
            Dim ls_Description As String = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
            Dim li_JType As Object
            Dim lds_JType As Object
            Dim li_InActive As Object = CType(e.Item.FindControl("chkNewInActive"), CheckBox).Checked
            Dim ls_guid As String = System.Guid.NewGuid.ToString()
            Dim ls_sql As String = ""

            If ls_Description.Trim <> "" Then

                Try
                    ' The duplicate check compares the trimmed description with single quotes
                    ' doubled; a count of "0" or an empty result means the description is free.
                    li_JType = gf_ExecuteQueryScalar("SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Trim(ls_Description).Replace("'", "''") & "';", Session("cnGlobal"))

                    If li_JType <> "0" And li_JType <> "" Then
                        Alert.Show(ls_Description & " already exists.", "", False, "", Page.Title)
                        Return
                    End If

                    SyncLock fo_JTypeLock
                    ' The new JType is MAX(JType) + 1, so if the highest is 7 the new row gets 8.
                    ' The read and the insert stay inside the lock so two adds cannot both read 7.
                    lds_JType = gf_ExecuteQueryScalar("SELECT MAX(JType) FROM ProjectJournaltype;", Session("cnGlobal"))

                    ls_sql = "INSERT INTO ProjectJournaltype (JTypeID,JType,Description,isInActive,isSystemType,LastUpdated)"
                    ls_sql = ls_sql & " VALUES("
                    ' GUID literal syntax depends on the provider: JET takes {guid {...}}, and any
                    ' other provider gets a quoted braced string.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_sql = ls_sql & " {guid {" & ls_guid & "}}, "
                    Else
                        ls_sql = ls_sql & " '{" & ls_guid & "}', "
                    End If
                    ls_sql = ls_sql & CInt(lds_JType) + 1 & ", '"
                    ls_sql = ls_sql & gf_CleanString(ls_Description) & "',"
                    ' CInt(True) is -1 in VB, so an inactive category is stored as -1 and an
                    ' active one as 0.
                    ls_sql = ls_sql & CInt(li_InActive) & ","
                    ' isSystemType is always 0 for user-added rows, so they pass the grid's
                    ' IsSystemType <> -1 filter.
                    ls_sql = ls_sql & "0,"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' Only the SQL provider gets a quoted date string; every other provider
                        ' gets # delimiters. The timestamp is the current time converted to UTC.
                        ls_sql = ls_sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                    Else
                        ls_sql = ls_sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                    End If

                    gf_ExecuteQuery(Session("cnGlobal"), ls_sql)
                    End SyncLock
                    gridJournalCategory.EditItemIndex = -1
                    fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))

                    WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "New", gf_CleanString(ls_Description))
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")

                Catch ex As Exception
                    Alert.Show(ex.Message, "", False, "", Page.Title)
                End Try

            Else
                Alert.Show("Please enter Description.", "", False, "", Page.Title)
            End If
        End If

    End Sub

    Protected Sub gridJournalCategory_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridJournalCategory.PageIndexChanged
        Try ' Handle paging
            ' Any exception while paging is swallowed, so the grid keeps whatever state it had
            ' reached.
            gridJournalCategory.CurrentPageIndex = e.NewPageIndex
            fp_FillGridJournal(e.NewPageIndex, ViewState("OrderBy"))
            gridJournalCategory.SelectedIndex = -1
        Catch
        End Try
    End Sub


    Protected Sub gridJournalCategory_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridJournalCategory.SortCommand
        Dim PJCFieldname As String = ""
        Dim lb_KnownSortField As Boolean = False

        ' Only a sort expression that matches one of the grid columns' SortExpression values is
        ' accepted; anything else is ignored.
        For Each col As DataGridColumn In gridJournalCategory.Columns
            If col.SortExpression <> "" AndAlso col.SortExpression = e.SortExpression Then
                lb_KnownSortField = True
                Exit For
            End If
        Next
        If Not lb_KnownSortField Then
            Return
        End If

        ' Clicking the same column again toggles between ASC and DESC, while a new column starts
        ' at ASC. For example, Description gives "Description ASC", a second click gives
        ' "Description DESC", and then JType gives "JType ASC". fp_FillGridJournal stores the
        ' result as the new OrderBy.
        If ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_PJC") = "ASC" Then
                PJCFieldname = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder_PJC") = "DESC"
            Else
                PJCFieldname = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder_PJC") = "ASC"
            End If
        Else
            PJCFieldname = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder_PJC") = "ASC"
        End If

        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, PJCFieldname)
    End Sub


    Protected Sub gridJournalCategory_UpdateCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.UpdateCommand

        Dim ls_Description As String = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
        Dim li_InActive As Object = CType(e.Item.FindControl("chkInActive"), CheckBox).Checked
        Dim ls_JTypeID As String = CType(e.Item.FindControl("lblJTypeID"), Label).Text
        Dim ls_sql As String = ""
        Dim li_JType As Object
        If ls_Description.Trim <> "" Then
            Try
                Dim lg_JTypeID As Guid
                If Not Guid.TryParse(ls_JTypeID, lg_JTypeID) Then
                    Return
                End If

                ' The duplicate check leaves out the row being edited, so saving with an unchanged
                ' description is allowed.
                ls_sql = "SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Trim(ls_Description).Replace("'", "''") & "' and JTypeID <>"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_sql = ls_sql & "{guid {" & ls_JTypeID & "}};"
                Else
                    ls_sql = ls_sql & "'{" & ls_JTypeID & "}';"
                End If

                li_JType = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))

                If li_JType <> "0" And li_JType <> "" Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.", "", False, "", Page.Title)
                    Return
                End If


                ' As on insert, a checked inactive box becomes -1 through CInt(True). The provider
                ' test here is for JET, which selects both the # date syntax and the {guid {...}}
                ' key syntax.
                ls_sql = "UPDATE ProjectJournaltype SET Description='" & gf_CleanString(ls_Description) & "', isInActive=" & CInt(li_InActive)
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_sql = ls_sql & ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    ls_sql = ls_sql & " WHERE (JTypeID = {guid {" & ls_JTypeID & "}})"
                Else
                    ls_sql = ls_sql & ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ls_sql = ls_sql & " WHERE (JTypeID = '{" & ls_JTypeID & "}')"
                End If

                gf_ExecuteQuery(Session("cnGlobal"), ls_sql)
                gridJournalCategory.EditItemIndex = -1
                gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")
                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))

                WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "Modify", gf_CleanString(ls_Description))
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.'); </script>")
            Catch ex As Exception
                Alert.Show(ex.Message, "", False, "", Page.Title)
            End Try
        Else
            Alert.Show("Please enter Description.", "", False, "", Page.Title)
        End If

    End Sub

    ''' <summary>
    ''' Sets every permission flag to True, then reads the pipe-separated settings for security id
    ''' 48. An empty field between pipes becomes 1. Three Replace passes are needed because each
    ''' pass skips overlapping matches: "0|||1" becomes "0|1||1" and then "0|1|1|1". Every second
    ''' character is then taken as one flag, so each field is assumed to be one character long.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim li_Increment As Short
        Dim li_Permission_Pos As Short
        Dim larr_Permissions(5) As Byte

        Dim ls_combined_Permissions As String


        Session("giPJG_AllowRead") = True
        Session("giPJG_AllowAdd") = True
        Session("giPJG_AllowUpdate") = True
        Session("giPJG_AllowDelete") = True
        Session("giPJG_AllowPrint") = True

        For li_Increment = 0 To 5
            larr_Permissions(li_Increment) = "1"
        Next

        ls_combined_Permissions = gf_GetSecuritySettings(48, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ls_combined_Permissions = ls_combined_Permissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        For li_Increment = 0 To CInt((Len(Trim(ls_combined_Permissions))) - 1) Step 2
            Try
                ' A character that does not convert to Byte, or a seventh field beyond the array,
                ' raises an error that is ignored, so that slot keeps its default of 1.
                larr_Permissions(li_Permission_Pos) = ls_combined_Permissions.Substring(li_Increment, 1)
            Catch
            End Try
            li_Permission_Pos = CShort(li_Permission_Pos + 1)
        Next

        'Other types of users have limited permissions
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If larr_Permissions(0) = 0 Then
                Session("giPJG_AllowRead") = False
            End If
            If larr_Permissions(1) = 0 Then
                Session("giPJG_AllowAdd") = False
            End If
            If larr_Permissions(2) = 0 Then
                Session("giPJG_AllowUpdate") = False
            End If
            If larr_Permissions(3) = 0 Then
                Session("giPJG_AllowDelete") = False
            End If
            If larr_Permissions(4) = 0 Then
                Session("giPJG_AllowPrint") = False
            End If
        End If

    End Function

    Private Sub fp_ImplementSecurities()
        'If user does not have permission to view this page, transfer him to message page
        If Session("giPJG_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giPJG_AllowAdd") = False Then
            lnkNew.Enabled = False
            gridJournalCategory.ShowFooter = False
        End If
        If Session("giPJG_AllowUpdate") = False Then
            lnkNew.Enabled = False
            gridJournalCategory.Columns(5).Visible = False
        End If
        If Session("giPJG_AllowPrint") = False Then
            lnkPrint.Enabled = False
        End If
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        gridJournalCategory.EditItemIndex = -1
        ' The footer is shown here without checking the add flag, so this relies on lnkNew having
        ' been disabled for users who may not add.
        gridJournalCategory.ShowFooter = True
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        ' The close link's href is reassigned on every render and points back to
        ' ProjectJournal.aspx.
        lnkClose.Attributes.Add("href", "Javascript:window.location='ProjectJournal.aspx';")
    End Sub

#End Region

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' Opens the category report, and the stored focus target is replaced so the footer textbox
        ' is not focused afterwards.
        gp_OpenReport("\Project\Project Journal Category.rpt", Session, Page, True, False)
        ViewState("PJCSetFocus") = "DoNotFocus"
    End Sub
End Class
