''' <summary>
''' Lists clients in a grid, lets the user tick the clients to merge and name a target client, then
''' moves their related rows to the target and deletes them. On the first load, Page_Load sets the
''' labels, resets the sort state and binds the grid. It then caches the rows that are not InActive
''' in Session("ActiveClients"). Sorting and searching rebind the grid through fp_BindClientMerge,
''' with the sort field and order kept in session. The OK click must run fp_FillSelectedIDS before
''' fp_OperateClientMerge, because the merge reads the selectedIDS list that the first call builds.
''' </summary>
Public Class ClientMerge
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Stays Nothing until fp_FillSelectedIDS rebuilds it on each OK click.
    ''' </summary>
    Dim selectedIDS As ArrayList = Nothing
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            fp_customLabels()
            fp_sortSessionsInitialize()
            fp_BindClientMerge()
            ' If loading failed, fp_BindClientMerge never set DataSource, so this is Nothing and
            ' nothing is cached.
            Dim dtBound As DataTable = CType(gridClientMerge.DataSource, DataTable)
            If dtBound IsNot Nothing Then
                ' CopyToDataTable throws when there are no rows, so the Else branch stores an
                ' empty clone that keeps the column schema.
                Dim activeRows As DataRow() = dtBound.Select("Status <> 'InActive'")
                If activeRows.Length > 0 Then
                    ' The key matches the 'ActiveClients' argument passed to GetItemsGeneral in
                    ' Page_PreRender.
                    Session("ActiveClients") = activeRows.CopyToDataTable()
                Else
                    Session("ActiveClients") = dtBound.Clone()
                End If
            End If
        End If

    End Sub
    Private Sub fp_customLabels()
        ' The numbering tells the user the order of the steps, and the session label replaces the
        ' word client.
        lblMerge.Text = "2.Select the " & Session("Client_CustomLabel") & " to Merge into:"
        lblselclient.Text = "1.Select " & Session("Client_CustomLabel") & "(s) to Merge:"
    End Sub

    Private Sub fp_sortSessionsInitialize()
        ' A Nothing sort field makes fp_BindClientMerge add no ORDER BY clause.
        Session("fs_sortField") = Nothing
        Session("fs_sortOrder") = "ASC"
    End Sub
    Private Sub fp_BindClientMerge(Optional fromSearch As Boolean = False)
        Dim strSQLQuery As String = ""
        Try
            strSQLQuery = "SELECT Client.ClientID AS ID, ClientCompany AS Company, "
            ' The Jet query builds the name with iif, and other providers use two-argument ISNULL.
            ' For example, FName 'Ann' with a NULL LName gives 'Ann ' in both forms.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                strSQLQuery += "(iif(NOT ClientFName IS NULL,ClientFName + ' ','') + iif(NOT ClientLName IS NULL,ClientLName ,'')) AS Name,"
            Else
                strSQLQuery += "(ISNULL(ClientFName,'')  + ' ' +ISNULL(ClientLName,'') ) AS Name,"

            End If
            strSQLQuery += "QBLinkID,MYOBLinkID,PTLinkID,Status "
            strSQLQuery += "FROM Client "
            ' Unless the skip flag is set, security is off or the user is SUPERVISOR, the list is
            ' limited to clients that have a project listed for this user with ControlType 1.
            ' DISTINCT keeps a client with several such projects to one row.
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
               And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQLQuery += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                strSQLQuery += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                strSQLQuery += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                strSQLQuery += "ON Project.ProjectID = EC2.ControlID) EC "
                strSQLQuery += "ON Client.ClientID = EC.ClientID "
            End If

            ' The search matches any part of ClientID, so "AB" finds "XABY". Quotes are doubled to
            ' keep the literal intact.
            If fromSearch = True Then
                strSQLQuery += "WHERE (Client.ClientID  Like '%" + txtFind.Text.Trim.Replace("'", "''") + "%')"
            End If

            ' The field and order come from gridClientMerge_SortCommand.
            If Session("fs_sortField") IsNot Nothing Then
                strSQLQuery += " ORDER BY " & Session("fs_sortField") & " " & Session("fs_sortOrder") & ";"
            End If
            Dim myTable As DataTable = Nothing
            myTable = gf_GetDataTable2(Session("cnGlobal"), strSQLQuery, True)
            gridClientMerge.DataSource = myTable
            gridClientMerge.DataBind()

        Catch ex As Exception
            ' On failure the user sees only an alert, and the grid keeps whatever it held before.
            Page.ClientScript.RegisterStartupScript(GetType(ClientMerge), "BindClientMergeError", "alert('Unable to load the client list.');", True)

        End Try
    End Sub
 
    Private Sub gridClientMerge_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClientMerge.ItemDataBound
        ' Header, footer and pager rows are skipped because they have no checkbox.
        If e.Item.ItemType = ListItemType.EditItem Or _
          e.Item.ItemType = ListItemType.Item Or _
          e.Item.ItemType = ListItemType.AlternatingItem Or _
          e.Item.ItemType = ListItemType.SelectedItem Then
            Dim chkselectRow As CheckBox
            chkselectRow = e.Item.FindControl("chkselectRow")
            ' An empty cell renders as &nbsp;. Such rows lose their onclick handler, so no ID can
            ' be saved from them. The ID is JavaScript-encoded before it is placed in a
            ' single-quoted literal.
            If Not e.Item.Cells(0).Text.Replace("&nbsp;", "").Trim() = "" Then
                chkselectRow.Attributes.Add("onclick", "javascript:SaveSelectedIds('" + chkselectRow.ClientID + "','" + System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(0).Text) + "',event,false);")
                chkselectRow.Style("cursor") = "hand"
                chkselectRow.ToolTip = "Select this Client for Merge"
            Else
                chkselectRow.Attributes.Remove("onclick")
                chkselectRow.Style("cursor") = "pointer"
                chkselectRow.ToolTip = ""
            End If

        End If
        
    End Sub

    Private Sub gridClientMerge_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClientMerge.SortCommand
        Try
            ' Clicking the same column flips the order, and a new column starts at ASC. For
            ' example, Name gives ASC, Name again gives DESC, then Company gives ASC. Errors are
            ' ignored.
            If Session("fs_sortField") = e.SortExpression.ToString Then
                If Session("fs_sortOrder") = "ASC" Then
                    Session("fs_sortOrder") = "DESC"
                Else
                    Session("fs_sortOrder") = "ASC"
                End If
            Else
                Session("fs_sortField") = e.SortExpression
                Session("fs_sortOrder") = "ASC"
            End If
            ' The rebind passes no search flag, so an active ID filter is dropped when sorting.
            fp_BindClientMerge()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs on every request, so these client attributes are set again after each
        ' postback.
        txtMergeWith.Attributes.Add("onkeyup", "javascript:;GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ActiveClients',false);")
        txtMergeWith.Attributes.Add("autocomplete", "off")
        imgLstClient.Attributes.Add("onClick", "javascript:GetFullList('txtBx=5&ReqObj=&ShowActiveClientsOnly=yes&reqtextbxName=txtMergeWith&flts=True','divFullList','txtMergeWith',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/client_Merge.htm',false)")

    End Sub

    Private Sub lnkOK_Click(sender As Object, e As System.EventArgs) Handles lnkOK.Click
        fp_FillSelectedIDS()
        fp_OperateClientMerge()
    End Sub
    Private Sub fp_FillSelectedIDS()
        selectedIDS = New ArrayList
        For Each row As DataGridItem In gridClientMerge.Items
            Dim ischeck As CheckBox = CType(row.FindControl("chkselectRow"), CheckBox)
            If ischeck.Checked Then
                selectedIDS.Add(row.Cells(0).Text)
            End If
        Next
    End Sub

    Private Sub fp_OperateClientMerge()
        Try
            Dim strIds As String
            ' Builds a quoted, comma-separated list. For A and O'B this gives 'A','O''B',, and the
            ' trailing comma is cut below. With nothing selected, strIds stays Nothing.
            For Each strId As String In selectedIDS
                strIds += "'" & strId.Replace("'", "''") & "',"
            Next
            If selectedIDS.Count > 0 Then
                strIds = strIds.Substring(0, strIds.Length - 1)
            End If
            Dim strWith = txtMergeWith.Text.Trim()
            Dim strWithSql As String = strWith.Replace("'", "''")
            Dim blnTargetSelected As Boolean = False
            For Each selId As String In selectedIDS
                ' The trimmed, case-insensitive match stops a client from being merged into
                ' itself.
                If String.Equals(selId.Trim(), strWith, StringComparison.OrdinalIgnoreCase) Then blnTargetSelected = True
            Next
            ' OrElse short-circuits, so the database count runs only when the target is non-empty
            ' and not selected. The target must also exist in Client.
            If strWith = "" OrElse blnTargetSelected OrElse CInt(fp_RunWithParameters(True, Nothing, "SELECT COUNT(*) FROM Client WHERE ClientID = ?;", strWith)) = 0 Then
                Page.ClientScript.RegisterStartupScript(GetType(ClientMerge), "MergeTargetInvalid", "alert('Select a client to merge into that is not among the selected clients.');", True)
                Exit Sub
            End If
            Dim strSQL As String
            Dim arrTables As New ArrayList

            arrTables.Add("ClientContact")
            arrTables.Add("ClientGroupDetail")
            arrTables.Add("Payment")
            arrTables.Add("PaymentArchive")
            arrTables.Add("Project")
            arrTables.Add("PurchaseOrder")
            arrTables.Add("PurchaseOrderDetail")
            arrTables.Add("RetainerHistory")
            arrTables.Add("TransactionArchive")
            arrTables.Add("TransactionTable")
            ' Each listed table is repointed to the target, except ClientGroupDetail, whose rows
            ' for the sources are deleted. A result of -1 throws, which skips the remaining
            ' statements and ends in the Catch alert.
            For Each tb In arrTables
                If tb = "ClientGroupDetail" Then
                    strSQL = "DELETE FROM " & tb & " WHERE ClientID IN (" & strIds & ");"
                Else
                    strSQL = "UPDATE " & tb & " SET ClientID='" & strWithSql & "' WHERE ClientID IN (" & strIds & ");"
                End If
                If gf_ExecuteQuery(Session("cnGlobal"), strSQL) = -1 Then Throw New ApplicationException(strSQL)
            Next
            ' The client rows are deleted only after every dependent table has been moved.
            strSQL = "DELETE FROM Client  WHERE ClientID IN (" & strIds & ");"
            If gf_ExecuteQuery(Session("cnGlobal"), strSQL) = -1 Then Throw New ApplicationException(strSQL)
            ' Chr(44) is a comma. Each element loses its quotes, so 'A' is recorded as A, changed
            ' to the target.
            Dim arr As String() = strIds.Split(Chr(44))
            Dim str As String
            For Each str In arr
                gp_ChangeIDHistoryAddRecord(0, "Client", str.Replace("'", "").Replace("[", "").Replace("]", ""), strWith, Session("gs_UserID"))
            Next

            'Do stuff with Todo and Doclinks and Other Links '
            strSQL = "SELECT MAX(TaskNumber) FROM ToDoTable WHERE  LinkedRecordID ='" + strWithSql + "' AND EntryType=2;"
            ' This is the target's highest EntryType 2 task number. The moved tasks are shifted
            ' past it: with a maximum of 5, a source task 1 becomes 6.
            Dim TaskNumber As Integer = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), True)

            strSQL = "UPDATE ToDoTable "
            strSQL = strSQL & "SET LinkedRecordID = '" & strWithSql & "' ,TaskNumber = TaskNumber + " & TaskNumber & " "
            strSQL = strSQL + "WHERE LinkedRecordID IN (" + strIds + ") AND EntryType=2;"
            If gf_ExecuteQuery(Session("cnGlobal"), strSQL) = -1 Then Throw New ApplicationException(strSQL)

            'DocLinks
            strSQL = "UPDATE LinkedFiles SET LinkedRecordID = '" & strWithSql & "' WHERE LinkedRecordID  IN (" + strIds + ") AND EntryType=4;"
            If gf_ExecuteQuery(Session("cnGlobal"), strSQL) = -1 Then Throw New ApplicationException(strSQL)
            ' On success the window closes and the opener reloads. If reaching the opener fails,
            ' the window still closes.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientMerge), "MyClientMerge", "<script language=Javascript> window.close(); try{ parent.window.opener.document.location.reload(); }catch(e){window.close();};</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterStartupScript(GetType(ClientMerge), "ClientMergeError", "alert('Unable to merge the selected clients.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Rebinds with the ID filter and keeps the session sort.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        fp_BindClientMerge(True)
    End Sub

End Class
