' Maintains the project journal category list in a paged, sortable DataGrid, where rows can be
' listed, added through the footer row, edited in place and deleted. Page_Load checks the session
' and a page permission. On first load it then reads the user's rights into session flags, applies
' them to the controls and binds the grid. Each grid command resets edit state as needed and calls
' fp_FillGridJournal with the current page and the sort kept in ViewState("OrderBy"), so the grid
' is reloaded from the database after every change. Inserts and updates both reject duplicate
' descriptions and build provider-specific SQL: JET gets {guid {...}} and #date# literals, while
' other providers get quoted strings.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class ProjectCenter_frmProjCenterProjectJournalCategory
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        ' A mismatch between the stored and current session ID is treated as an expired session,
        ' and Response.End stops the request before any grid handler runs.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Response.End here keeps the grid from ever being built for users without this page
        ' permission.
        If Session("MainSecurity_ProjectJournalCategory") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)

        ' Rights are read only on first load, and the session flags they set serve later
        ' postbacks. Between postbacks the grid keeps its rows in view state until a handler
        ' rebinds it.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()
            fp_FillGridJournal()
        End If
    End Sub
    ''' <summary>
    ''' Binds one zero-based page of 15 rows. pOrderBy is concatenated into the ORDER BY clause, so
    ''' anything failing fp_IsValidOrderBy, such as "Description, JType" with its comma, falls back
    ''' to "JType".
    ''' </summary>
    Private Sub fp_FillGridJournal(Optional ByVal PageNumber As Integer = 0, Optional ByVal pOrderBy As String = "JType")
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Dim obj As Object
        If pOrderBy Is Nothing OrElse Not fp_IsValidOrderBy(pOrderBy) Then pOrderBy = "JType"
        'paging logic
        dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select * from ProjectJournaltype where IsSystemType <> -1 order by " & pOrderBy, PageNumber, 15, Session("MaximumRecords"), False)
        ' The total row count goes to VirtualItemCount, so the pager spans every matching row
        ' while dt holds only the current page.
        obj = gf_ExecuteQueryScalar("SELECT count(JTypeID) FROM ProjectJournaltype where IsSystemType <> -1", CType(Session("cnGlobal"), OleDbConnection))
        ' Nothing compares equal to "" in VB, so an empty or null scalar result gives a count of
        ' zero.
        If obj <> "" Then
            gridJournalCategory.VirtualItemCount = obj
        Else
            gridJournalCategory.VirtualItemCount = 0
        End If
        'end paging logic
        gridJournalCategory.DataSource = dt
        gridJournalCategory.DataBind()
        ' Stores the order actually used, after any fallback, so later handlers re-sort the same
        ' way.
        ViewState("OrderBy") = pOrderBy
    End Sub

    ''' <summary>
    ''' Accepts a single column token, optionally followed by ASC or DESC in any case. For example,
    ''' "[Description] desc" passes, while "JType ASC x" (three parts) and "" (no parts) fail.
    ''' </summary>
    Private Function fp_IsValidOrderBy(ByVal pOrderBy As String) As Boolean
        Dim parts() As String = pOrderBy.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length = 0 OrElse parts.Length > 2 Then Return False
        If parts.Length = 2 AndAlso Not (String.Equals(parts(1), "ASC", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(parts(1), "DESC", StringComparison.OrdinalIgnoreCase)) Then Return False
        For Each c As Char In parts(0)
            ' Column tokens may hold only letters, digits, underscore, dot and square brackets.
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = "["c OrElse c = "]"c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Leaves edit mode and restores the add footer according to the add right, since EditCommand
    ''' hid it.
    ''' </summary>
    Protected Sub gridJournalCategory_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.CancelCommand
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = CType(Session("giPJG_AllowAdd"), Boolean)
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, CStr(ViewState("OrderBy")))
    End Sub

    ''' <summary>
    ''' A category is deleted only when no ProjectJournal row refers to its numeric JType.
    ''' Categories in use are left in place and the user is told to mark them inactive.
    ''' </summary>
    Protected Sub gridJournalCategory_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.DeleteCommand
        Try
            Dim iID As Object
            ' CInt throws on non-numeric label text, and the outer Catch then shows the failure
            ' message.
            iID = CInt(CType(e.Item.FindControl("JType"), Label).Text)
            ' iID is reused to hold the count of referencing journal rows.
            iID = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ProjectJournal WHERE JType = " & iID & ";", CType(Session("cnGlobal"), OleDbConnection))
            If iID > 0 Then
                Alert.Show("Categories used in Journal cannot be deleted, you may make them inactive.", "", False, "", Page.Title)
            Else
                Dim sID As String = ""
                sID = CType(e.Item.FindControl("lblJTypeID"), Label).Text
                Dim parsedID As Guid
                ' Text that is not a GUID ends the handler without any message.
                If Not Guid.TryParse(sID, parsedID) Then Exit Sub
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM ProjectJournaltype WHERE JTypeID IN({guid {" & parsedID.ToString("D") & "}})")
                Else
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM ProjectJournaltype WHERE JTypeID IN('" & sID & "')")
                End If
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")

                gridJournalCategory.EditItemIndex = -1
                gridJournalCategory.ShowFooter = CType(Session("giPJG_AllowAdd"), Boolean)
                ' When the deleted row was the only one on its page, the grid returns to the first
                ' page, so it does not request a page that is now empty.
                If gridJournalCategory.Items.Count = 1 Then
                    gridJournalCategory.CurrentPageIndex = 0
                End If
                ' The description label is read from the row that was clicked, and the log entry
                ' is written before the grid is rebound.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "Delete", CType(e.Item.FindControl("lblJournalDescription"), Label).Text)
                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, CStr(ViewState("OrderBy")))
            End If
        Catch ex As Exception
            Alert.Show("The entry could not be deleted.", "", False, "", Page.Title)
        End Try
    End Sub

    ''' <summary>
    ''' The footer is hidden so the add row and the edit row never show at the same time. Rebinding
    ''' is what makes the chosen row render with its edit template.
    ''' </summary>
    Protected Sub gridJournalCategory_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.EditCommand
        gridJournalCategory.ShowFooter = False
        gridJournalCategory.EditItemIndex = e.Item.ItemIndex
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, CStr(ViewState("OrderBy")))
    End Sub

    ''' <summary>
    ''' ItemCommand fires for every grid command, including Edit and Delete. doInsert acts only on
    ''' the "Insert" command name.
    ''' </summary>
    Protected Sub gridJournalCategory_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.ItemCommand
        doInsert(source, e)
    End Sub

    Protected Sub gridJournalCategory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridJournalCategory.ItemDataBound
        ' Only data and edit rows hold these labels. Header, footer and pager rows are skipped
        ' here.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' For rows whose IsSystemType label reads -1, cells 3, 5 and 6 are disabled and
            ' built-in names are swapped for session labels. For example, "Vendor Bill" becomes
            ' the vendor label followed by " Bill".
            If CType(e.Item.FindControl("IsSystemType"), Label).Text = "-1" Then
                e.Item.Cells(3).Enabled = False
                e.Item.Cells(5).Enabled = False
                e.Item.Cells(6).Enabled = False
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Time Entry" Then CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("TECustomLabel")
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Expense Log" Then CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("ELCustomLabel")
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Vendor Bill" Then CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("VNDRCustonLabel") & " Bill"
            Else
                ' An isInActive value of "0" means active. Any other text, such as "-1", checks
                ' the box.
                If CType(e.Item.FindControl("lblisInActive"), Label).Text = "0" Then
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = False
                Else
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = True
                End If
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
                ' Cell 6 follows the delete right, so the link's confirm prompt is only reachable
                ' when deletion is allowed.
                e.Item.Cells(6).Enabled = CType(Session("giPJG_AllowDelete"), Boolean)
            End If
        End If
        With e.Item
            If .ItemType = ListItemType.Footer Then
                ' Records the client ID of the footer's new-description box in
                ' ViewState("PJCSetFocus").
                ViewState("PJCSetFocus") = CType(.FindControl("txtNewDescription"), TextBox).ClientID
            End If
        End With
    End Sub
    ''' <summary>
    ''' Reads the footer's description and inactive box. A blank description only shows a prompt.
    ''' Otherwise the duplicate check, the numbering and the INSERT run in order, and the grid is
    ''' rebound afterwards.
    ''' </summary>
    Public Sub doInsert(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Dim proposedServiceID As Object
        Dim lastServiceID As Object
        Dim sql As String

        If e.CommandName = "Insert" Then
            Dim jtype As String = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
            Dim isInactive As Object = CType(e.Item.FindControl("chkNewInActive"), CheckBox).Checked
            Dim JTypeID As String
            ' A fresh GUID in its hyphenated form, which the SQL below wraps in braces.
            JTypeID = Guid.NewGuid.ToString
            sql = ""
            If jtype.Trim() <> "" Then
                Try
                    ' The duplicate test uses the trimmed description with single quotes doubled
                    ' for the SQL literal.
                    proposedServiceID = gf_ExecuteQueryScalar("SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Replace(Trim(jtype), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                    ' A result of "0" or an empty result means the description is not yet in use.
                    If proposedServiceID <> "0" And proposedServiceID <> "" Then
                        Alert.Show(jtype & " already exists.", "", False, "", Page.Title)
                        Exit Sub
                    End If
                    ' The lock spans both reading MAX(JType) and the INSERT. Requests in this
                    ' process that hold the shared lock object therefore cannot both compute the
                    ' same next number.
                    SyncLock Project_ProjectJournalCategory.fo_JTypeLock
                    lastServiceID = gf_ExecuteQueryScalar("SELECT MAX(JType) FROM ProjectJournaltype;", CType(Session("cnGlobal"), OleDbConnection))
                    sql = "INSERT INTO ProjectJournaltype (JTypeID,JType,Description,isInActive,isSystemType,LastUpdated)"
                    sql = sql & " VALUES("
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sql = sql & " {guid {" + JTypeID + "}}, "
                    Else
                        sql = sql & " '{" + JTypeID + "}', "
                    End If
                    ' The new JType is one above the current maximum. For example, if MAX(JType)
                    ' is 12, the new row gets 13.
                    sql = sql & CInt(lastServiceID) + 1 & ", '"
                    sql = sql & gf_CleanString(jtype) & "',"
                    ' CInt(True) is -1 in VB and CInt(False) is 0, so a checked box stores -1.
                    sql = sql & CInt(isInactive) & ","
                    ' Categories added here always get isSystemType 0, so they show up in the grid
                    ' query.
                    sql = sql & "0,"
                    ' This test checks for "SQL", unlike the GUID test, so every provider other
                    ' than SQL gets the #date# form.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        sql = sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                    Else
                        sql = sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                    End If
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sql)
                    End SyncLock
                    ' Clears edit mode while leaving the footer visible, so further entries can be
                    ' typed.
                    gridJournalCategory.EditItemIndex = -1
                    fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, CStr(ViewState("OrderBy")))
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "New", gf_CleanString(jtype))
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")
                Catch ex As Exception
                    Alert.Show("The entry could not be saved.", "", False, "", Page.Title)
                End Try
            Else
                Alert.Show("Please enter Description.", "", False, "", Page.Title)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid's page index is set before rebinding, so the pager marks the right page. Any error
    ''' is swallowed and the grid stays as it was.
    ''' </summary>
    Protected Sub gridJournalCategory_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridJournalCategory.PageIndexChanged
        Try
            gridJournalCategory.CurrentPageIndex = e.NewPageIndex
            Call fp_FillGridJournal(e.NewPageIndex, CStr(ViewState("OrderBy")))
            gridJournalCategory.SelectedIndex = -1
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the same column again toggles the direction, and a new column starts ascending. For
    ''' example, clicking Description twice gives "Description ASC" and then "Description DESC". The
    ''' page index is kept, and fp_FillGridJournal saves the result as ViewState("OrderBy").
    ''' </summary>
    Protected Sub gridJournalCategory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridJournalCategory.SortCommand
        Dim columnname As String = ""
        If ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_PJC") = "ASC" Then
                columnname = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder_PJC") = "DESC"
            Else
                columnname = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder_PJC") = "ASC"
            End If
        Else
            columnname = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder_PJC") = "ASC"
        End If
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, columnname)
    End Sub


    ''' <summary>
    ''' Works like doInsert, but the duplicate check skips the row being edited by excluding its own
    ''' JTypeID.
    ''' </summary>
    Protected Sub gridJournalCategory_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.UpdateCommand
        Dim strDescription As String = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
        Dim isInactive As Object = CType(e.Item.FindControl("chkInActive"), CheckBox).Checked
        Dim ID As String = CType(e.Item.FindControl("lblJTypeID"), Label).Text
        Dim sql As String = ""
        If strDescription.Trim() <> "" Then
            Try
                Dim tmp As Object
                ' A malformed id makes New Guid throw. The Catch then skips the update with a
                ' message. ToString("D") gives the bare hyphenated form, which the braces below
                ' wrap.
                ID = New Guid(ID).ToString("D")
                sql = "SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Replace(Trim(strDescription), "'", "''") & "' and JTypeID <>"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sql = sql & "{guid {" + ID + "}};"
                Else
                    sql = sql & "'{" + ID + "}';"
                End If
                tmp = gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), OleDbConnection))
                ' The same duplicate test as for inserts: a result of "0" or an empty result lets
                ' the update go ahead.
                If tmp <> "0" And tmp <> "" Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.", "", False, "", Page.Title)
                    Exit Sub
                End If
                ' As in doInsert, a checked inactive box is stored as -1 and an unchecked one as
                ' 0.
                sql = "UPDATE ProjectJournaltype SET Description='" & gf_CleanString(strDescription) & "', isInActive=" & CInt(isInactive)
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sql = sql & ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    sql = sql & " WHERE (JTypeID = {guid {" + ID + "}})"
                Else
                    sql = sql & ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    sql = sql & " WHERE (JTypeID = '{" + ID + "}')"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sql)
                gridJournalCategory.EditItemIndex = -1
                ' Restores the footer that EditCommand hid, according to the add right.
                gridJournalCategory.ShowFooter = CType(Session("giPJG_AllowAdd"), Boolean)
                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, CStr(ViewState("OrderBy")))
                WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "Modify", gf_CleanString(strDescription))
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.'); </script>")
            Catch ex As Exception
                Alert.Show("The entry could not be saved.", "", False, "", Page.Title)
            End Try
        Else
            Alert.Show("Please enter Description.", "", False, "", Page.Title)
        End If
    End Sub
    ''' <summary>
    ''' Every right starts as allowed and each slot in arrByte starts at 1. The rights string for
    ''' form 48 then overrides them, but only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim sAccess As String
        Const FormID As Integer = 48
        Dim i As Short
        Dim arrByte(4) As Byte
        Session("giPJG_AllowRead") = True
        Session("giPJG_AllowAdd") = True
        Session("giPJG_AllowUpdate") = True
        Session("giPJG_AllowDelete") = True
        For i = 0 To 4
            arrByte(i) = "1"
        Next
        sAccess = gf_GetSecuritySettings(FormID, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
        ' Empty entries become "1". One pass only fills alternate gaps in a run, so "0|||1" needs
        ' a second pass: "0|1||1" then becomes "0|1|1|1".
        sAccess = sAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        Dim j As Integer = 0
        Dim an As Short
        ' Flag characters sit at the even positions of the string. For example, "1|0|1|1" gives
        ' arrByte 1,0,1,1, which allows read, add and update but not delete.
        For i = 0 To Len(Trim(sAccess)) - 1 Step 2
            Try
                ' A non-digit character, or any entry past the fifth, throws here and is ignored,
                ' so that slot keeps its default of 1.
                arrByte(an) = CType(sAccess.Substring(i, 1), Byte)
            Catch
            End Try
            an = an + 1
        Next
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If arrByte(0) = 0 Then Session("giPJG_AllowRead") = False
            If arrByte(1) = 0 Then Session("giPJG_AllowAdd") = False
            If arrByte(2) = 0 Then Session("giPJG_AllowUpdate") = False
            If arrByte(3) = 0 Then Session("giPJG_AllowDelete") = False
        End If
    End Function
    ''' <summary>
    ''' Without the read right the request ends. Without the add right the New link and the footer
    ''' are hidden. Without the update right column 5 is hidden and the New link is also disabled.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giPJG_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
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
    End Sub

    ''' <summary>
    ''' Cancels any edit and shows the footer row for a new entry, then rebinds so the footer
    ''' actually renders.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, CStr(ViewState("OrderBy")))
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Set on every request, so the Close link always returns to frmprojcenterJournal.aspx.
        lnkClose.Attributes.Add("href", "Javascript:window.location='frmprojcenterJournal.aspx';")
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Project Journal Category.rpt", Session, Me.Page, True, False)
        ' Replaces the footer textbox ID that ItemDataBound stored under this key, since printing
        ' does not rebind the grid.
        ViewState("PJCSetFocus") = "DoNotFocus"
    End Sub
End Class
