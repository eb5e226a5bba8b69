Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Data.OleDb

Partial Class frmNotificationSubscribers
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Built fresh in every Page_Load from the session connection. chkShowVendors_CheckedChanged
    ''' runs after Load and reuses it, so it must already exist when that handler fires.
    ''' </summary>
    Dim obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables
    ''' <summary>
    ''' Not reassigned anywhere on this page, so every read, filter and inserted row in this page
    ''' uses entry type 0.
    ''' </summary>
    Dim fi_EntryType As Integer = 0
    ''' <summary>
    ''' Filled from the LineID query-string value on each request, because page fields do not
    ''' survive between requests. It scopes the grid query, stamps inserted rows and keys the
    ''' HasNotification update on close.
    ''' </summary>
    Dim fs_LinkedRecordID As String = ""
    ''' <summary>
    ''' Runs on every request, before any grid or checkbox event handler. It sets up the data helper
    ''' and the session lookup table those handlers depend on.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Check that the user is logged in
        If Session("ID") <> Session.SessionID Then
            '*** User is not logged in
            Me.MaintainScrollPositionOnPostBack = False
            ' Response.End stops the request here, so nothing below runs for a user whose session
            ' ID marker does not match.
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Request.QueryString IsNot Nothing Then
            ' When any query-string value is present, LineID is expected to be among them, because
            ' its value is converted with ToString.
            If Request.QueryString.Count > 0 Then
                fs_LinkedRecordID = System.Web.HttpContext.Current.Request.QueryString("LineID").ToString
            End If

        End If
        ' A provider of JET selects the Access database type for the helper. Every other provider
        ' value is treated as SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        ' Caps the helper's result size with the session setting, falling back to 1000 when the
        ' session has none.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' Mirrors chkActive, which is passed to the helper as the active-only switch for the
        ' lookup table.
        Dim blnActive As Boolean = False
        If chkActive.Checked Then
            blnActive = True

        Else
            blnActive = False
        End If
        ' The result is stored under the session key NotificationEmpVenTable, which the
        ' client-side GetItemsGeneral calls in RowDataBound name explicitly. Checked loads the
        ' employee and vendor table. Unchecked loads the employee table with consultants included.
        If chkShowVendors.Checked Then
            Session("NotificationEmpVenTable") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVenGroup, blnActive, BQENUMS.BQWS_CallingPage.None, "", 999)
        Else
            obj_GetDataTable.showConsultants = True
            Session("NotificationEmpVenTable") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpGroup, blnActive, BQENUMS.BQWS_CallingPage.None, "", 999)
        End If
        ' Only the first request sets the default ORDER BY and binds the grid. On postbacks each
        ' grid handler rebinds through fp_GetData after changing its own state.
        If Not Page.IsPostBack Then
            '***Store original SQL order by clause in viewstate
            ViewState("orderby") = "EmployeeID  ASC"
            ' Prefixes the checkbox caption with a session-held custom label.
            chkShowVendors.Text = "Show " & Session("VNDRCustonLabel")

            fp_GetData(fi_EntryType, fs_LinkedRecordID)
        End If
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/notifications_list.htm',false);return false;")
        ' Reasserted on every load because RowEditing hides the footer and only cancel, delete and
        ' update restore it.
        grdNotification.ShowFooter = True
    End Sub
    ''' <summary>
    ''' Builds the SELECT for the members of the current linked record and entry type, then binds
    ''' the result to the grid. Sort order comes from ViewState("orderby"), so sorting, paging,
    ''' editing and saving all rebind through this one method.
    ''' </summary>
    Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "")
        Dim ls_SQL As String
        Dim lo_ds As DataTable = Nothing
        Dim lo_LinkedID As Guid
        ' An unparsable or empty ID falls back to Guid.Empty, so the query always gets a
        ' well-formed GUID literal. The value is also normalised to the hyphenated form without
        ' braces.
        If Guid.TryParse(pLinkedRecordID, lo_LinkedID) Then
            pLinkedRecordID = lo_LinkedID.ToString
        Else
            pLinkedRecordID = Guid.Empty.ToString
        End If
        ls_SQL = "SELECT * FROM NotificationMembers "
        ls_SQL += "WHERE (EntryType = " & pEntryType & ") "
        ' Jet expects a {guid {...}} literal. The other provider compares against the braced GUID
        ' as a quoted string.
        If Session("gs_DataProvider").ToString().Trim.ToUpper() = "JET" Then
            ls_SQL += " AND LinkedRecordID={guid {" & pLinkedRecordID & "}}"
        Else
            ls_SQL += " AND LinkedRecordID='{" & pLinkedRecordID & "}'"
        End If
        ' Uses the stored sort clause as is, for example "EmployeeID  ASC" on first load or
        ' "EmployeeID DESC" after fp_Sort toggles it.
        ls_SQL += " ORDER BY " & ViewState("orderby") & ";"
        lo_ds = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, True)

        ' Clears the old source before assigning the new table, then binds so the grid rebuilds
        ' its rows, including edit and footer templates.
        grdNotification.DataSource = Nothing
        grdNotification.DataSource = lo_ds
        grdNotification.DataBind()
    End Sub
    ''' <summary>
    ''' Rebuilds the same session lookup that Page_Load fills, reading chkActive directly. This
    ''' keeps the autocomplete source in step with the vendor toggle.
    ''' </summary>
    Protected Sub chkShowVendors_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowVendors.CheckedChanged
        If chkShowVendors.Checked Then
            Session("NotificationEmpVenTable") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVenGroup, chkActive.Checked, BQENUMS.BQWS_CallingPage.None, "", 999)
        Else
            Session("NotificationEmpVenTable") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpGroup, chkActive.Checked, BQENUMS.BQWS_CallingPage.None, "", 999)
        End If
    End Sub
    ''' <summary>
    ''' Sets the new page index first, so the rebind renders that page. A load failure shows a modal
    ''' alert instead of an error page.
    ''' </summary>
    Private Sub grdNotification_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdNotification.PageIndexChanging
        Try

            grdNotification.PageIndex = e.NewPageIndex
            fp_GetData(fi_EntryType, fs_LinkedRecordID)
        Catch
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','The data could not be loaded.') ; </script>")
        End Try
    End Sub
    ''' <summary>
    ''' Leaving edit mode restores the insert footer that RowEditing hid, then rebinds so the row
    ''' shows its read-only template again.
    ''' </summary>
    Private Sub grdNotification_RowCancelingEdit(ByVal sender As Object, ByVal e As GridViewCancelEditEventArgs) Handles grdNotification.RowCancelingEdit

        grdNotification.EditIndex = -1
        grdNotification.ShowFooter = True
        fp_GetData(fi_EntryType, fs_LinkedRecordID)
    End Sub
    ''' <summary>
    ''' Command names are compared upper-cased. The footer's insert command goes to
    ''' fp_SaveNotification with the row that holds the clicked control. Saving an edit is done here
    ''' through fp_UpdateNotification, not in grdNotification_RowUpdating.
    ''' </summary>
    Private Sub grdNotification_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles grdNotification.RowCommand
        If e.CommandName.ToUpper = "INSERTNOTIFICATION" Then
            ' The command source's naming container is the footer row, whose controls hold the new
            ' subscriber's values.
            Dim ObjRow As GridViewRow = DirectCast(DirectCast(e.CommandSource, Control).NamingContainer, GridViewRow)
            fp_SaveNotification(sender, e, ObjRow)
        End If
        If e.CommandName.ToUpper = "UPDATE" Then
            fp_UpdateNotification(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Turns stored codes into display text and wires the autocomplete textboxes for both the
    ''' insert row and the edit row. NotifyUpon 1 shows "Upon Update" and 2 shows "Upon Completion".
    ''' NotificationMethod 0, 1 and 2 show Message, Email and Both. Any other code leaves the label
    ''' as the template set it.
    ''' </summary>
    Private Sub grdNotification_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdNotification.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            If e.Row.FindControl("imgDeleteButton") IsNot Nothing Then
                ' Adds a browser confirm dialog, so the delete postback only happens when the user
                ' accepts.
                CType(e.Row.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
            End If
        End If
        If e.Row.RowType = DataControlRowType.DataRow Then
            If e.Row.FindControl("lblWhen") IsNot Nothing AndAlso e.Row.FindControl("lblHow") IsNot Nothing Then
                If e.Row.DataItem("NotifyUpon") IsNot Nothing Then
                    If e.Row.DataItem("NotifyUpon") = 1 Then
                        CType(e.Row.FindControl("lblWhen"), Label).Text = "Upon Update"
                    ElseIf e.Row.DataItem("NotifyUpon") = 2 Then
                        CType(e.Row.FindControl("lblWhen"), Label).Text = "Upon Completion"
                    End If
                End If
                If e.Row.DataItem("NotificationMethod") IsNot Nothing Then
                    If e.Row.DataItem("NotificationMethod") = 0 Then
                        CType(e.Row.FindControl("lblHow"), Label).Text = "Message"
                    ElseIf e.Row.DataItem("NotificationMethod") = 1 Then
                        CType(e.Row.FindControl("lblHow"), Label).Text = "Email"
                    ElseIf e.Row.DataItem("NotificationMethod") = 2 Then
                        CType(e.Row.FindControl("lblHow"), Label).Text = "Both"
                    End If
                End If
            End If
        End If
        ' Found in the insert row. Browser autocomplete is turned off so only the page's own match
        ' list appears. Typing queries the EmpVen engine against the NotificationEmpVenTable
        ' session table and names hdnIsGroup, which the save code later reads for the value
        ' "Group".
        If e.Row.FindControl("txtNewEmpID") IsNot Nothing Then

            CType(e.Row.FindControl("txtNewEmpID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtNewEmpID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','NotificationEmpVenTable',false,'','','hdnIsGroup',1);skipWarning=true;")
            CType(e.Row.FindControl("txtNewEmpID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtNewEmpID');")

        End If
        ' Found only in the row being edited. Dropdown indexes are derived from stored codes: When
        ' uses NotifyUpon minus one and How uses NotificationMethod as is. This is the inverse of
        ' what save and update write back.
        If e.Row.FindControl("txtEditEmpID") IsNot Nothing Then
            If e.Row.DataItem("NotifyUpon") IsNot Nothing Then
                If e.Row.DataItem("NotifyUpon") = 1 Then
                    CType(e.Row.FindControl("ddlEditWhen"), DropDownList).SelectedIndex = 0
                ElseIf e.Row.DataItem("NotifyUpon") = 2 Then
                    CType(e.Row.FindControl("ddlEditWhen"), DropDownList).SelectedIndex = 1
                End If
            End If
            If e.Row.DataItem("NotificationMethod") IsNot Nothing Then
                If e.Row.DataItem("NotificationMethod") = 0 Then
                    CType(e.Row.FindControl("ddlEditHow"), DropDownList).SelectedIndex = 0
                ElseIf e.Row.DataItem("NotificationMethod") = 1 Then
                    CType(e.Row.FindControl("ddlEditHow"), DropDownList).SelectedIndex = 1
                ElseIf e.Row.DataItem("NotificationMethod") = 2 Then
                    CType(e.Row.FindControl("ddlEditHow"), DropDownList).SelectedIndex = 2
                End If
            End If
            CType(e.Row.FindControl("txtEditEmpID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtEditEmpID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','NotificationEmpVenTable',false,'','','hdnIsGroup',1);skipWarning=true;")
            CType(e.Row.FindControl("txtEditEmpID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEditEmpID');")
        End If
    End Sub
    ''' <summary>
    ''' Inserts one subscriber row for the current linked record through a DataAdapter. The whole
    ''' NotificationMembers table is filled so the new row gets the table's schema, and the command
    ''' builder generates the INSERT used by Update. The grid is rebound afterwards whether or not
    ''' the save succeeded.
    ''' </summary>
    Private Sub fp_SaveNotification(sender As Object, e As GridViewCommandEventArgs, ObjRow As GridViewRow)

        Dim ls_SQL As String
        Dim lo_da As OleDbDataAdapter
        Dim loNewRow As DataRow
        Dim lo_dt As DataTable
        Dim lo_Bld As OleDbCommandBuilder
        Dim fbIsGroup As Short
        Dim ls_EmpID As String = CType(ObjRow.FindControl("txtNewEmpID"), TextBox).Text
        ' The stored NotifyUpon code is the dropdown index plus one. For example, selecting the
        ' second item gives index 1, which stores 2 and later displays "Upon Completion".
        Dim ls_When As String = CType(ObjRow.FindControl("ddlNewWhen"), DropDownList).SelectedIndex + 1
        ' The notification method code is the dropdown index itself, so index 2 is stored as 2
        ' ("Both").
        Dim ls_How As String = CType(ObjRow.FindControl("ddlNewHow"), DropDownList).SelectedIndex

        ' A blank or whitespace-only employee ID stops the insert with an alert and focus on the
        ' field. The grid is not rebound.
        If ls_EmpID.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter all the required fields.') ; </script>")
            CType(ObjRow.FindControl("txtNewEmpID"), TextBox).Focus()
            Exit Sub
        End If
        Try
            ls_SQL = Nothing
            ls_SQL = "SELECT * FROM NotificationMembers;"
            lo_da = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            lo_dt = New DataTable
            lo_Bld = New OleDbCommandBuilder(lo_da)
            lo_da.Fill(lo_dt)
            'Create New Row and add it to the table
            loNewRow = lo_dt.NewRow()
            Dim gs_NeweditID As String = String.Empty
            gs_NeweditID = System.Guid.NewGuid().ToString
            ' The primary key is generated here rather than by the database.
            loNewRow.Item("NotificationID") = gs_NeweditID
            ' Uses the query-string value as given, wrapped in braces, matching the braced form
            ' fp_GetData queries with.
            loNewRow.Item("LinkedRecordID") = "{" & fs_LinkedRecordID & "}"
            loNewRow.Item("EmployeeID") = ls_EmpID
            ' The hidden field is set by the autocomplete script. "Group" is stored as -1 and
            ' anything else as 0, the same encoding used by the update path.
            If hdnIsGroup.Value <> "" AndAlso hdnIsGroup.Value = "Group" Then
                fbIsGroup = -1
            Else
                fbIsGroup = 0
            End If
            loNewRow.Item("IsGroup") = fbIsGroup
            loNewRow.Item("NotificationMethod") = ls_How
            loNewRow.Item("EntryType") = fi_EntryType
            loNewRow.Item("NotifyUpon") = ls_When
            ' Stored as UTC, the same as the update path.
            loNewRow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            lo_dt.Rows.Add(loNewRow)
            ' Only the single added row is pending, so Update issues one INSERT.
            lo_da.Update(lo_dt)
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','The record could not be saved.') ; </script>")
        End Try

        ' Leaves any edit mode and reloads so the new row appears in the current sort order.
        grdNotification.EditIndex = -1
        fp_GetData(fi_EntryType, fs_LinkedRecordID)

    End Sub
    Private Sub grdNotification_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdNotification.RowDeleting
        ' Stashes the ID in ViewState because fp_DeleteNotification reads it from there rather
        ' than from the event args.
        ViewState("NotificationID") = CType(grdNotification.Rows(e.RowIndex).Cells(0).FindControl("lblNotificationID"), Label).Text.Trim
        fp_DeleteNotification(sender, e)
    End Sub
    ''' <summary>
    ''' Deletes the member whose ID was stashed by RowDeleting. Only a successful delete of at least
    ''' one row shows the status text, restores the footer, writes the change-history record and
    ''' rebinds. An unparsable ID or any exception leaves the grid as it was.
    ''' </summary>
    Private Sub fp_DeleteNotification(ByVal sender As Object, ByVal e As GridViewDeleteEventArgs)
        Dim ls_SQL As String = ""
        Dim lo_NotificationID As Guid
        Try
            If Guid.TryParse(Convert.ToString(ViewState("NotificationID")).Trim, lo_NotificationID) Then
                ' The test here is for "SQL". Every other provider uses the Jet GUID literal.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQL = "DELETE FROM NotificationMembers WHERE NotificationID ='{" & lo_NotificationID.ToString & "}'"
                Else
                    ls_SQL = "DELETE FROM NotificationMembers WHERE NotificationID ={guid {" & lo_NotificationID.ToString & "}}"
                End If
            End If
            If ls_SQL <> "" AndAlso gf_ExecuteQuery(Session("cnGlobal"), ls_SQL) > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "Alert Message", "<script language=Javascript> window.status='Data Deleted Successfully.' ; </script>")
                grdNotification.EditIndex = -1
                grdNotification.ShowFooter = True
                If ViewState("NotificationID") & "" <> "" Then
                    gp_ChangeIDHistoryAddRecord(BQENUMS.ActionType.Delete, "NotificationMembers", ViewState("NotificationID"), ViewState("NotificationID"), System.Web.HttpContext.Current.Session("gs_UserID").ToString)
                End If
                fp_GetData(fi_EntryType, fs_LinkedRecordID)
            End If
        Catch ex As Exception
        End Try
        ' Cleared on every path, so a stale ID cannot carry into a later delete or update.
        ViewState("NotificationID") = ""
    End Sub
    ''' <summary>
    ''' Hiding the footer keeps the insert row out of view while a row is edited. The row's ID and
    ''' employee are kept in ViewState for fp_UpdateNotification, and the rebind renders the edit
    ''' template for the new index.
    ''' </summary>
    Private Sub grdNotification_RowEditing(ByVal sender As Object, ByVal e As GridViewEditEventArgs) Handles grdNotification.RowEditing

        grdNotification.ShowFooter = False
        grdNotification.EditIndex = e.NewEditIndex      'the row that is highlighted can be edited
        ViewState("NotificationID") = CType(grdNotification.Rows(e.NewEditIndex).Cells(0).FindControl("lblNotificationID"), Label).Text.Trim
        ViewState("EmpID") = CType(grdNotification.Rows(e.NewEditIndex).Cells(0).FindControl("lblEmpID"), Label).Text.Trim
        fp_GetData(fi_EntryType, fs_LinkedRecordID)
    End Sub
    Private Sub grdNotification_RowUpdating(ByVal sender As Object, ByVal e As GridViewUpdateEventArgs) Handles grdNotification.RowUpdating

    End Sub
    ''' <summary>
    ''' Writes the edited row back with a hand-built UPDATE. When both IDs parse, it rebinds and
    ''' clears the stashed ViewState values whether or not a row changed. It logs change history
    ''' only when a row is affected.
    ''' </summary>
    Protected Sub fp_UpdateNotification(ByVal sender As Object, ByVal e As GridViewCommandEventArgs)
        Try
            Dim fbIsGroup As Short
            Dim ls_SQL As String = ""
            ' Walks from the clicked LinkButton to its cell and then to its row. This requires the
            ' button to sit directly inside a grid cell.
            Dim lo_row As GridViewRow = CType(DirectCast(e.CommandSource, LinkButton).Parent.Parent, GridViewRow)
            Dim ls_EmpID As String = CType(grdNotification.Rows(lo_row.RowIndex).FindControl("txtEditEmpID"), TextBox).Text.Trim
            ' Same index-to-code mapping as inserting: When is the index plus one and How is the
            ' index itself.
            Dim ls_When As String = CType(grdNotification.Rows(lo_row.RowIndex).FindControl("ddlEditWhen"), DropDownList).SelectedIndex + 1
            Dim ls_How As String = CType(grdNotification.Rows(lo_row.RowIndex).FindControl("ddlEditHow"), DropDownList).SelectedIndex

            If ls_EmpID.Trim = "" Then 'TT# 5578 : visitors filled vendor textboxes with a whitespace

                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "Alert Message", "<script language=Javascript>  BRINOMEXShowModalAlert('" & Page.Title & "','Please enter all the required fields.') ; </script>")
                Exit Sub
            End If
            Dim ID As Guid
            Dim lo_NotificationID As Guid
            If hdnIsGroup.Value <> "" AndAlso hdnIsGroup.Value = "Group" Then
                fbIsGroup = -1
            Else
                fbIsGroup = 0
            End If
            ' LinkedRecordID must be in exact hyphenated "D" format and the stashed NotificationID
            ' must parse. Otherwise no query runs, no message is shown and the row stays in edit
            ' mode.
            If System.Guid.TryParseExact(fs_LinkedRecordID, "D", ID) = True AndAlso Guid.TryParse(Convert.ToString(ViewState("NotificationID")).Trim, lo_NotificationID) Then
                ls_SQL = "UPDATE NotificationMembers SET "
                ' Single quotes are doubled for the SQL literal. For example, O'Brien becomes
                ' O''Brien.
                ls_SQL += " NotificationMembers.EmployeeID='" & ls_EmpID.Replace("'", "''") & "' ,"
                ls_SQL += " NotificationMethod=" & ls_How & ","
                ls_SQL += " NotifyUpon=" & ls_When & ","
                ls_SQL += " IsGroup=" & fbIsGroup & ","
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ' The SQL provider takes the date as a quoted string. Jet, in the else branch,
                    ' wraps it in # delimiters.
                    ls_SQL = ls_SQL + " LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ls_SQL += " WHERE (NotificationID = '{" & lo_NotificationID.ToString & "}')"
                Else
                    ls_SQL = ls_SQL + " LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    ls_SQL += " WHERE NotificationID = {guid {" & lo_NotificationID.ToString & "}}"
                End If

                If gf_ExecuteQuery(Session("cnGlobal"), ls_SQL) > 0 Then
                    If ViewState("NotificationID") & "" <> "" Then
                        gp_ChangeIDHistoryAddRecord(BQENUMS.ActionType.Update, "NotificationMembers", ViewState("NotificationID"), ViewState("NotificationID"), System.Web.HttpContext.Current.Session("gs_UserID").ToString)
                    End If
                End If
                ' Runs after the query whether or not a row was affected, returning the grid to
                ' read-only mode with the footer shown.
                grdNotification.EditIndex = -1
                grdNotification.ShowFooter = True
                fp_GetData(fi_EntryType, fs_LinkedRecordID)
                ViewState("NotificationID") = ""
                ViewState("EmpID") = ""

            End If
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','The changes could not be saved.') ; </script>")
        End Try
    End Sub
    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub
    ''' <summary>
    ''' Updates the linked record's HasNotification flag before emitting the close script. With any
    ''' query string the script calls LogoutNavigator(true), and otherwise LogoutNavigator().
    ''' </summary>
    Private Sub fp_Close()
        fp_UpdateHasNotifications()

        If Request.QueryString IsNot Nothing Then
            If Request.QueryString.Count > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "CloseMe", "<script language=Javascript>LogoutNavigator(true);</script>")
                Exit Sub
            End If

        End If
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmNotificationSubscribers), "CloseMe", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    ''' <summary>
    ''' Sets EmployeeProjectData.HasNotification to -1 when the grid currently shows any rows and to
    ''' 0 when it shows none. It is skipped when there is no linked record ID, and any failure is
    ''' ignored so closing still proceeds.
    ''' </summary>
    Private Sub fp_UpdateHasNotifications()
        Try

            Dim ls_SQL As String = ""
            Dim lb As Short
            ' Counts the rows the grid holds on this postback, so with paging only the current
            ' page's rows are checked.
            If grdNotification.Rows.Count > 0 Then
                lb = -1
            Else
                lb = 0
            End If
            If fs_LinkedRecordID <> "" Then
                ls_SQL = "UPDATE EmployeeProjectData SET HasNotification= " & lb
                ls_SQL = ls_SQL & " WHERE EmployeeProjectData.LineID="
                ls_SQL = ls_SQL & gf_AppendSQLInsertString(fs_LinkedRecordID, "GUID", Session("gs_DataProvider")) & ";"

                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
            End If

        Catch ex As Exception
        End Try
    End Sub
    Private Sub grdNotification_Sorting(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdNotification.Sorting
        fp_Sort(e)
    End Sub
    ''' <summary>
    ''' Toggles ASC and DESC when the same column is clicked again and starts at ASC for a new
    ''' column, then rebinds. Because the initial "EmployeeID  ASC" order is set without
    ''' fs_LastSortField, the first click on EmployeeID yields ASC again and the second gives DESC.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As GridViewSortEventArgs)
        '' Sort grid into order selected from available column headings
        If Not fp_IsSortableColumn(e.SortExpression.ToString) Then
            ' Unknown expressions leave both the order and the grid unchanged.
            Exit Sub
        End If
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then        ' current sort field
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " " & "DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString & " " & "ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else ' new field to be sorted

            ViewState("orderby") = e.SortExpression.ToString & " " & "ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If
        fp_GetData(fi_EntryType, fs_LinkedRecordID)
    End Sub
    ''' <summary>
    ''' Returns True only when the expression exactly matches, ordinal and case-sensitive, a
    ''' non-empty SortExpression declared on one of the grid's columns. Only those values reach the
    ''' ORDER BY clause built in fp_GetData.
    ''' </summary>
    Private Function fp_IsSortableColumn(ByVal pSortExpression As String) As Boolean
        If String.IsNullOrEmpty(pSortExpression) Then Return False
        For Each lo_Column As DataControlField In grdNotification.Columns
            If Not String.IsNullOrEmpty(lo_Column.SortExpression) AndAlso String.Equals(lo_Column.SortExpression, pSortExpression, StringComparison.Ordinal) Then
                Return True
            End If
        Next
        Return False
    End Function


End Class
