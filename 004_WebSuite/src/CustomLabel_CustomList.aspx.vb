Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGDataAccess
Imports WebSuite.mdlGAuditTrail
Partial Public Class CustomLabel_CustomList
    Inherits System.Web.UI.Page

#Region "  Web Form Designer Generated Code  "

#End Region

    ''' <summary>
    ''' Runs on every request, and the order matters. The session check comes first. On first load
    ''' the dropdown is bound before the grid, because fp_FillGridList reads
    ''' ddItemList.SelectedValue. On a delete postback, a list that is in use is converted here,
    ''' before lnkDelete_Click runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s As String

        ' Check session
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Browse mode is set first. fp_AddAttributes runs last because it checks usage of
        ' whichever list the freshly bound dropdown selected.
        If Not IsPostBack Then
            fp_SetNewMode(False)
            fp_FillList()
            fp_FillGridList()
            fp_AddAttributes()
        End If
        ' The value read through postEventSourceID names the control that raised the postback. It
        ' is compared against the two delete control IDs.
        If Not Request.Form(postEventSourceID) Is Nothing Then
            s = Request.Form(postEventSourceID)
            If s = "lnkDelete" Or s = "cmdDelete" Then
                ' The flag was stored by fp_AddAttributes for the list that was selected when the
                ' page was last rendered. It is absent until fp_AddAttributes has run at least
                ' once.
                If Not ViewState("IsCustomListAssociated") Is Nothing Then
                    If ViewState("IsCustomListAssociated") = True Then
                        ' Page_Load runs before the click handler. A delete of an in-use list
                        ' therefore goes: labels are converted and the list is removed here,
                        ' Session("CustomListDeleted") becomes True, then fp_DeleteCustList sees
                        ' that flag and skips a second delete and log entry.
                        Call fp_ChangeCustomListToList()
                    End If
                End If

            End If
        End If

    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Shows a different confirm prompt depending on whether any CustomLabel row uses the selected
    ''' list. It records the same answer in ViewState for Page_Load on the next postback, and
    ''' re-arms the session guard used by fp_DeleteCustList.
    ''' </summary>
    Private Sub fp_AddAttributes()
        If fp_IsCustomlistAssociated() = False Then
            ' The old onclick is removed first, so the button carries only the prompt that matches
            ' the current selection.
            lnkDelete.Attributes.Remove("onclick")
            lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected list?');")
            ViewState("IsCustomListAssociated") = False
        Else

            ViewState("IsCustomListAssociated") = True
            lnkDelete.Attributes.Remove("onclick")
            lnkDelete.Attributes.Add("onclick", "javascript: return confirm('The custom list is in use.\nAre you sure you want to delete it?\nUI type will be set to List wherever this custom label is used');")
        End If
        ' Attach help link to button.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/custom_list.htm',false);return false;")
        ' The guard stays True after an in-use list is deleted and is reset only here, on first
        ' load or a dropdown change.
        Session("CustomListDeleted") = False

    End Sub

    ''' <summary>
    ''' Counts the CustomLabel rows whose ListID matches the selected list. For example, a scalar of
    ''' "3" gives True, while "0" or an empty result gives False.
    ''' </summary>
    Private Function fp_IsCustomlistAssociated() As Boolean
        Dim lsID As Object
        lsID = ddItemList.SelectedValue

        ' lsID is reused as an Object to hold the scalar result. That is why the next line
        ' compares it to strings through late binding.
        lsID = gf_ExecuteQueryScalar("SELECT COUNT(ListID) FROM CustomLabel WHERE ListID = " & gf_AppendSQLInsertString(lsID.ToString, "GUID", Session("gs_DataProvider")) & ";", CType(Session("cnGlobal"), OleDbConnection))
        If lsID = "0" Or lsID = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Deletes a list that no label uses. Detail rows are deleted before the header row. Any
    ''' exception is shown as an alert, and the page is not rebound.
    ''' </summary>
    Private Sub fp_DeleteCustList()
        Dim lsID As Object

        Try
            lsID = ddItemList.SelectedValue
            ' Check if the custom list is used by any custom Label
            lsID = gf_ExecuteQueryScalar("SELECT COUNT(ListID) FROM CustomLabel WHERE ListID = " & gf_AppendSQLInsertString(lsID.ToString, "GUID", Session("gs_DataProvider")) & ";", CType(Session("cnGlobal"), OleDbConnection))
            ' After fp_ChangeCustomListToList has run in the same request, no label references the
            ' ID any more, so this check passes. The session guard below is what stops a repeat.
            If fp_IsCustomlistAssociated() = False Then
                'the custom list is not in use. Delete the list.
                If Session("CustomListDeleted") = False Then
                    ' Detail rows are removed here only when the provider is SQL. For any other
                    ' provider only the CustomddList row is deleted by this method.
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM CustomddListDetail WHERE ListID =" & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")) & ";")
                    End If
                    Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM CustomddList WHERE ListID =" & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")) & ";")

                    ' The log entry is written before rebinding, so SelectedItem still names the
                    ' list that was just deleted.
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Custom List", "Delete", ddItemList.SelectedItem.Text)
                    ' After rebinding, the dropdown falls back to its first remaining list, and
                    ' the grid is refilled for that list.
                    fp_FillList()
                    fp_FillGridList()

                End If
            End If
        Catch ex As Exception
            Alert.Show("The selected list could not be deleted.", "", False, "", Me.Page.Title)
        End Try
    End Sub

    ''' <summary>
    ''' Switches between entry mode (name textbox with Save and Cancel) and browse mode (dropdown,
    ''' grid, New and Delete). The default of True lets lnkNew_Click call it with no argument. Only
    ''' browse mode rebinds the grid.
    ''' </summary>
    Protected Sub fp_SetNewMode(Optional ByVal pFlag As Boolean = True)

        If pFlag = True Then
            lnkNew.Visible = False
            lnkDelete.Visible = False
            ' The grid is disabled in entry mode so its values cannot be edited while a new list
            ' name is being typed.
            gridList.Enabled = False
            ddItemList.Visible = False
            txtItemName.Visible = True
            txtItemName.Text = ""
            lnkSave.Visible = True
            lnkCancel.Visible = True
            lblListName.Text = "New List:"
        Else

            lnkNew.Visible = True
            lnkDelete.Visible = True
            gridList.Enabled = True
            ddItemList.Visible = True
            txtItemName.Visible = False
            lnkSave.Visible = False
            lnkCancel.Visible = False
            lblListName.Text = "List Name:"
            fp_FillGridList()
        End If

    End Sub

    ''' <summary>
    ''' Binds the detail values of the currently selected list, sorted by Description. It must run
    ''' after the dropdown has been bound and a selection set, or it shows values for a stale or
    ''' first list.
    ''' </summary>
    Private Sub fp_FillGridList()
        Dim adtItemList As DataTable = Nothing
        Dim strSQL As String

        strSQL = "SELECT * FROM CustomddListDetail WHERE ListID = " & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")) & " ORDER BY Description"
        adtItemList = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), strSQL, True)

        gridList.DataSource = adtItemList
        gridList.DataBind()
    End Sub

    ''' <summary>
    ''' Binds every list ordered by name, with ListName as the text and ListID as the value. With no
    ''' prior selection, the first list alphabetically becomes SelectedValue.
    ''' </summary>
    Private Sub fp_FillList()
        Dim adtItemList As DataTable = Nothing
        Dim strSQL As String

        strSQL = "SELECT * FROM CustomddList ORDER BY ListName;"

        adtItemList = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), strSQL, True)

        ddItemList.DataTextField = "ListName"
        ddItemList.DataValueField = "ListID"
        ddItemList.DataSource = adtItemList
        ddItemList.DataBind()

    End Sub

    ''' <summary>
    ''' Removes a list that labels still use. Four statements run in order: every label using it
    ''' becomes ddListAuto, those labels lose their ListID, the detail rows are deleted, and finally
    ''' the list itself is deleted.
    ''' </summary>
    Private Sub fp_ChangeCustomListToList()
        Dim strSQl As String = ""
        Dim strDate As String = "LastUpdated="
        ' Parsing through Guid fails on a value that is not a GUID. Otherwise it yields the
        ' 36-character hyphenated form without braces, which the code wraps in braces below.
        Dim sListID As String = New Guid(ddItemList.SelectedValue.ToString()).ToString()

        '-- to get the current date
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strDate = strDate + "'" + mdlGProc.MakeUSDATE(Date.UtcNow, True) + "'"
        Else
            strDate = strDate + " #" + mdlGProc.MakeUSDATE(Date.UtcNow, True) + "# "
        End If
        '-- change the custom list to UI type list
        strSQl = "UPDATE CustomLabel SET UIType = 'ddListAuto', cFieldType = 'String', FieldSize = NULL," & strDate & " WHERE ListID="
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ' The same ID formatting repeats for each statement: a quoted '{id}' string for SQL,
            ' and the {guid {id}} literal for any other provider.
            strSQl = strSQl + "  '{" + sListID + "}'"
        Else
            strSQl = strSQl + " {guid {" + sListID + "}}"
        End If
        ' This must run before ListID is set to NULL. The update is matched by ListID, so
        ' reversing the two statements would convert no labels.
        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQl)

        '-- remove the list details from the Customlabel table.
        strSQl = "UPDATE CustomLabel SET ListID = NULL WHERE ListID="
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            strSQl = strSQl + "  '{" + sListID + "}'"
        Else
            strSQl = strSQl + " {guid {" + sListID + "}}"
        End If
        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQl)

        '-- delete the custom list values.
        strSQl = "DELETE FROM CustomddListDetail WHERE ListID="
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            strSQl = strSQl + "  '{" + sListID + "}'"
        Else
            strSQl = strSQl + " {guid {" + sListID + "}}"
        End If
        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQl)
        '-- delete the custom list .
        strSQl = "DELETE FROM CustomddList WHERE ListID="
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            strSQl = strSQl + "  '{" + sListID + "}'"
        Else
            strSQl = strSQl + " {guid {" + sListID + "}}"
        End If
        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQl)
        ' fp_DeleteCustList reads this flag later in the same request and skips its own delete.
        Session("CustomListDeleted") = True

        ' The first argument here is a tilde-joined string, unlike the plain user ID passed by the
        ' other WriteToEventLogFile calls.
        WriteToEventLogFile(Session("gs_UserID") & "~" & "~Custom List~" & "~" & "Delete" & "~" & "~" & ddItemList.SelectedItem.Text.ToString(), "Custom List", "Delete", ddItemList.SelectedItem.Text)

        ' Rebinding drops the deleted list. The grid then shows the first remaining list.
        fp_FillList()
        fp_FillGridList()
        'If no list is there in custom list set the mode to New
        If ddItemList.Items.Count > 0 Then
            fp_SetNewMode(False)
        Else
            fp_SetNewMode(True)
        End If


    End Sub

#End Region

#Region "Control Events"
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        ' Cancelling returns to browse mode, which also rebinds the grid.
        fp_SetNewMode(False)
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Called with no argument, so it takes the default of True and switches to entry mode.
        fp_SetNewMode()
    End Sub

    ''' <summary>
    ''' Creates a list. The name must not be blank and must not already exist. A new GUID and a UTC
    ''' timestamp are inserted, and the new list is then selected so the grid shows its (empty)
    ''' values.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim strSQL As String
        Dim sListID As String
        Dim adbRowCount As Double

        ' Gen a unique ID
        sListID = Guid.NewGuid.ToString

        ' Make sure list name is filled in
        If txtItemName.Text.Trim <> "" Then
            ' Make sure list name does not already exist
            adbRowCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM CustomddList WHERE ListName='" & Replace(txtItemName.Text.Trim, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection), "Double")
            If adbRowCount > 0 Then
                Alert.Show("You have entered a duplicate list name. List name must be a unique value.", "", False, "", Me.Page.Title)
                Exit Sub
            End If

            strSQL = "INSERT INTO CustomddList (ListID,ListName,LastUpdated) VALUES("
            strSQL = strSQL + gf_AppendSQLInsertString(sListID, "GUID", Session("gs_DataProvider")) + ",'"
            strSQL = strSQL + Replace(txtItemName.Text.Trim, "'", "''") + "',"
            ' The local time is converted to UTC, formatted by MakeUSDATE, and then passed with
            ' the "date" type tag for provider-specific formatting.
            strSQL = strSQL + gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "date", Session("gs_DataProvider")) + ");"

            Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

            WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "New", txtItemName.Text.Trim)
            fp_FillList()
            ' This must follow fp_FillList. Setting SelectedValue to an ID that is not among the
            ' bound items throws.
            ddItemList.SelectedValue = sListID
            ' Switching back to browse mode rebinds the grid for the newly selected list.
            fp_SetNewMode(False)
        Else
            Alert.Show("List Name cannot be blank. Please enter List Name.", "", False, "", Me.Page.Title)
            txtItemName.Focus()
        End If
    End Sub

    Protected Sub gridList_CancelCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridList.CancelCommand
        ' The footer is hidden while a row is being edited and is shown again here. The grid must
        ' be rebound for the edit template to go away.
        gridList.EditItemIndex = -1
        gridList.ShowFooter = True
        fp_FillGridList()
    End Sub

    ''' <summary>
    ''' Deletes one value using the ID held in the row's hidden lblListDetailID label. The ID is
    ''' placed as a quoted literal inside IN(...) rather than through gf_AppendSQLInsertString.
    ''' </summary>
    Protected Sub gridList_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridList.DeleteCommand
        Dim strSQL As String
        Dim slbl As Label
        Dim strListDetailID As String = ""

        Try
            slbl = e.Item.FindControl("lblListDetailID")
            strListDetailID = slbl.Text

            'Delete the custom ddl values
            strSQL = "DELETE FROM CustomddListDetail WHERE ListDetailID IN('" & strListDetailID & "')"
            Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Modify", ddItemList.SelectedItem.Text)

            'Set the Datagrid
            gridList.EditItemIndex = -1
            gridList.ShowFooter = True
            fp_FillGridList()
        Catch ex As Exception
            ' On failure the edit state is reset but the grid is not rebound.
            gridList.EditItemIndex = -1
            gridList.ShowFooter = True
            Alert.Show("The selected value could not be deleted.", "", False, "", Me.Page.Title)
        End Try
    End Sub

    Protected Sub gridList_EditCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridList.EditCommand
        ' The footer is hidden during an edit, and the rebind renders the chosen row with its edit
        ' template.
        gridList.ShowFooter = False
        gridList.EditItemIndex = e.Item.ItemIndex
        fp_FillGridList()
    End Sub

    ''' <summary>
    ''' Only the "Insert" command is handled here. It reads txtNewDescription from the row that
    ''' raised it. An empty description, or an empty SelectedValue (meaning no list exists), is
    ''' rejected.
    ''' </summary>
    Protected Sub gridList_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridList.ItemCommand
        Dim strSQL As String
        Dim adbRowCount As Double
        Dim sText As String
        Dim sList As String
        Dim sID As String

        If e.CommandName = "Insert" Then
            sText = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
            sList = ddItemList.SelectedValue.ToString
            sID = Guid.NewGuid.ToString
            strSQL = ""

            If sText.Trim <> "" And sList <> "" Then
                Try
                    ' Check for duplicate list detail
                    adbRowCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM CustomddListDetail WHERE ListID = " & gf_AppendSQLInsertString(sList, "GUID", Session("gs_DataProvider")) & " AND Description='" & Replace(Trim(sText), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection), "Double")
                    If adbRowCount > 0 Then
                        Alert.Show(sText + " already exists.", "", False, "", Me.Page.Title)
                        Exit Sub
                    Else
                        ' Insert into db
                        strSQL = "INSERT INTO CustomddListDetail (ListDetailID,ListID,Description,LastUpdated)"
                        strSQL = strSQL + " VALUES("
                        strSQL = strSQL + gf_AppendSQLInsertString(sID, "GUID", Session("gs_DataProvider")) + ", "
                        strSQL = strSQL + gf_AppendSQLInsertString(sList, "GUID", Session("gs_DataProvider")) + ", "
                        strSQL = strSQL + "'" + gf_CleanString(sText) + "', "
                        strSQL = strSQL + gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "DATE", Session("gs_DataProvider")) + ");"

                        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

                        ' ShowFooter is left unchanged, so the insert row stays available for the
                        ' next value.
                        gridList.EditItemIndex = -1
                        fp_FillGridList()
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Modify", ddItemList.SelectedItem.Text)
                    End If
                Catch ex As Exception
                    Alert.Show(sText + " could not be added.", "", False, "", Me.Page.Title)
                End Try
            Else
                Alert.Show("Description and List name are required fields.", "", False, "", Me.Page.Title)
                CType(e.Item.FindControl("txtNewDescription"), TextBox).Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing the list refreshes the grid. It also refreshes the delete prompt and the usage flag
    ''' for the new selection.
    ''' </summary>
    Protected Sub ddItemList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddItemList.SelectedIndexChanged
        fp_FillGridList()
        fp_AddAttributes()
    End Sub

    ''' <summary>
    ''' Saves an edited description. The duplicate check excludes the row being edited through
    ''' ListDetailID &lt;&gt;, so saving an unchanged description passes.
    ''' </summary>
    Protected Sub gridList_UpdateCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridList.UpdateCommand
        Dim strSQL As String
        Dim strCount As Object
        Dim slbl As Label
        Dim strListDetailID As String

        Dim sText As String = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
        slbl = e.Item.FindControl("lblListDetailID")
        strListDetailID = slbl.Text
        strSQL = ""

        If sText.Trim <> "" Then
            Try
                ' Check to make sure there are no duplicates
                strSQL = "SELECT COUNT(*) FROM CustomddListDetail WHERE ListID = " & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")) & " AND Description='" & Replace(Trim(sText), "'", "''") & "' and ListDetailID <>"
                ' Unlike the other methods, this one tests for "JET" rather than "SQL". Any
                ' provider other than JET gets the quoted '{id}' form here.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = strSQL + "{guid {" & strListDetailID & "}};"
                Else
                    strSQL = strSQL & "'{" & strListDetailID & "}';"
                End If

                strCount = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                ' The scalar comes back as an Object. "0" or an empty result means no other row in
                ' this list has the same description.
                If strCount <> "0" And strCount <> "" Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If

                strSQL = "UPDATE CustomddListDetail SET Description='" & gf_CleanString(sText) & "' "
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' JET receives a #-delimited UTC timestamp, while the other branch uses a
                    ' quoted string.
                    strSQL = strSQL + ", LastUpdated =#" + mdlGProc.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "#"
                    strSQL = strSQL + " WHERE (ListDetailID = {guid {" & strListDetailID & "}})"
                Else
                    strSQL = strSQL + ", LastUpdated ='" + mdlGProc.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) + "'"
                    strSQL = strSQL & " WHERE (ListDetailID = '{" & strListDetailID & "}')"
                End If

                Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

                ' Leaving edit mode restores the footer and rebinds the grid so the updated value
                ' appears in order.
                gridList.EditItemIndex = -1
                gridList.ShowFooter = True
                fp_FillGridList()
                WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Modify", ddItemList.SelectedItem.Text)
            Catch ex As Exception
                Alert.Show("The Description could not be updated.", "", False, "", Me.Page.Title)
            End Try

        Else
            Alert.Show("Please enter Description.", "", False, "", Me.Page.Title)
            CType(e.Item.FindControl("txtEditDescription"), TextBox).Focus()
        End If
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' The script tries to move focus to cmdHelp on the opener window before closing. The catch
        ' still closes the window if the opener is gone.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CustomLabel_CustomList), "MyWin", "<script language=Javascript>try{opener.document.getElementById('cmdHelp').focus();window.close(); }catch(e){window.close();};</script>")
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ' This runs after Page_Load, so an in-use list has already been removed by
        ' fp_ChangeCustomListToList before this call.
        Call fp_DeleteCustList()
    End Sub

#End Region

End Class
