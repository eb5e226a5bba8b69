' Lists the signed-in user's messages in a paged, sortable grid, switching between received and
' sent messages through the List query-string value, and lets the user open, delete and view
' attachments of them. Page_Load checks the session and module permission, turns the stored
' security string into three session flags, applies them to the controls and binds the first page.
' Every later action (paging, sorting, deleting, switching lists) ends by calling fp_BindGrid
' again, which rebuilds the query from the session user ID, the active list and the current sort.
' The sort expression lives in ViewState so paging keeps it, while the last sort field and
' direction live in Session. Client-side scripts added during item binding and PreRender keep the
' delete link disabled until a row is checked and ask for confirmation.
#Region "Imports"
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
#End Region


Partial Class Message_MessageList
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A Session "ID" that no longer matches the live session ID counts as an expired session;
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Checked on every request, postbacks included, before any permission flags are computed.
        If Session("MainSecurity_Message") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The order matters: the permission flags must be in Session before fp_ImplementSecurities
        ' reads them and before binding, whose item scripts embed giMS_AllowDelete.
        If IsPostBack = False Then
            fp_getUserSecurityMessage()
            fp_ImplementSecurities()
            fp_BindGrid()
            ' Any List value other than "SendItem" leaves the link weights as declared in markup;
            ' only a missing List bolds Inbox.
            If Request.QueryString("List") <> Nothing Then
                If Request.QueryString("List") = "SendItem" Then
                    lnkSendItem.Font.Bold = True
                    lnkInbox.Font.Bold = False
                End If
            Else
                lnkSendItem.Font.Bold = False
                lnkInbox.Font.Bold = True
            End If
        End If
    End Sub
#End Region

#Region "gridMessage_DeleteCommand"
    ''' <summary>
    ''' Deletes a single row through the grid's delete command; lnkDelete_Click applies the same
    ''' rules to every checked row.
    ''' </summary>
    Protected Sub gridMessage_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridMessage.DeleteCommand
        Dim MessageID As String = ""

        MessageID = e.Item.Cells(0).Text.Trim
        ' A non-"0" cell 11 removes the row outright. Otherwise the row is only flagged: 1 from
        ' the sent view, 2 from the inbox. Each list's WHERE clause in fp_BindGrid excludes its
        ' own flag, so a flagged row disappears only from the list it was deleted in.
        If e.Item.Cells(11).Text.Trim <> "0" Then
            Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM MessageTable WHERE MessageID IN('" & MessageID.Replace("'", "''") & "')")
        Else
            If Request.QueryString("List") IsNot Nothing Then
                Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE MessageTable SET DeleteStatus=1 WHERE MessageID =" & gf_AppendSQLInsertString(MessageID, "GUID", Session("gs_DataProvider")))
            Else
                Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE MessageTable SET DeleteStatus=2 WHERE MessageID =" & gf_AppendSQLInsertString(MessageID, "GUID", Session("gs_DataProvider")))
            End If
        End If

        ' Attachments are removed only together with a hard delete; a flagged row keeps them.
        If e.Item.Cells(11).Text.Trim <> "0" Then
            Call gp_DeleteAttachedFiles(MessageID, "Messaging", FileAttachmentEntryType.Messaging)
        End If
        Call gp_ChangeIDHistoryAddRecord(1, "MessageTable", MessageID, MessageID, Session("gs_UserID").ToString)
        Page.ClientScript.RegisterClientScriptBlock(GetType(Message_MessageList), "Alert Message",
                                            ("<script language=Javascript> gf_DisplayUpdateAddMessage('Message deleted successfully.'); </script>"))

        fp_BindGrid()
    End Sub
#End Region

#Region "gridMessage_ItemDataBound"
    Protected Sub gridMessage_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMessage.ItemDataBound
        Dim msgHyp As HyperLink
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    ' Not AllowDelete is rendered as a JavaScript literal. With AllowDelete True
                    ' it yields "false", so checking the header enables cmdDelete and lnkDelete,
                    ' while unchecking always disables both. The trailing 3 is passed through to
                    ' selectAllChk unchanged.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelect','gridMessage',3);if(document.getElementById('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "').checked==true){document.getElementById('cmdDelete').disabled=" & (Not Session("giMS_AllowDelete")).ToString.ToLower & ";document.getElementById('lnkDelete').disabled=" & (Not Session("giMS_AllowDelete")).ToString.ToLower & "; } else { document.getElementById('cmdDelete').disabled=true; document.getElementById('lnkDelete').disabled=true;}")
                End If
            Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item
                ' Checking a row enables the delete controls if allowed, but unchecking it does
                ' not disable them again.
                CType(e.Item.FindControl("chkSelect"), CheckBox).Attributes.Add("onclick", "javascript:if(document.getElementById('" & CType(e.Item.FindControl("chkSelect"), CheckBox).ClientID & "').checked==true){document.getElementById('cmdDelete').disabled=" & (Not Session("giMS_AllowDelete")).ToString.ToLower & "; document.getElementById('lnkDelete').disabled=" & (Not Session("giMS_AllowDelete")).ToString.ToLower & ";}")
                msgHyp = CType(e.Item.Cells(4).Controls(0), HyperLink)
                ' The DeleteStatus passed to the viewer matches the flag this list uses: 2 for the
                ' inbox (no List), 1 for the sent view.
                msgHyp.NavigateUrl = "MessageView.aspx?MessageID=" & e.Item.Cells(0).Text & "&DeleteStatus=" & IIf(Request.QueryString("List") Is Nothing, "2", "1")
                ' Only rows whose cell 10 reads "-1" are checked for attachments. The count text
                ' is fetched again for the tooltip, and the paper-clip icon and popup are added
                ' only when that text is not the "No file attached" message.
                If e.Item.Cells(10).Text = "-1" Then
                    'Attached Files Implementation
                    If gf_GetLinkFilesCount(FileAttachmentEntryType.Messaging, DataBinder.Eval(e.Item.DataItem, "MessageID").ToString, 0) <> "No file attached to this record." Then
                        CType(e.Item.FindControl("imgLinkFile"), LinkButton).ToolTip = gf_GetLinkFilesCount(FileAttachmentEntryType.Messaging, DataBinder.Eval(e.Item.DataItem, "MessageID").ToString, 0)
                        CType(e.Item.FindControl("imgLinkFile"), LinkButton).CssClass = "icon-paper-clip"
                        CType(e.Item.FindControl("imgLinkFile"), LinkButton).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx" & "?ID=" & DataBinder.Eval(e.Item.DataItem, "MessageID").ToString & "&Type=" & CStr(FileAttachmentEntryType.Messaging) & "',''," & Session("FileLinkingWindowsOpenParams") & ");Nwnd.focus(); return false;")
                    End If
                End If
        End Select
    End Sub
#End Region

#Region "lnkSendItem_Click"
    Protected Sub lnkSendItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSendItem.Click
        ' Rebinding still reads List from the request, so the rows shown follow the current URL;
        ' these handlers only change which link is bold.
        fp_BindGrid()
        lnkSendItem.Font.Bold = True
        lnkInbox.Font.Bold = False
    End Sub
#End Region

#Region "lnkInbox_Click"
    Protected Sub lnkInbox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkInbox.Click
        fp_BindGrid()
        lnkSendItem.Font.Bold = False
        lnkInbox.Font.Bold = True
    End Sub
#End Region

#Region "Grid Paging"
    Protected Sub gridMessage_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridMessage.PageIndexChanged
        Try
            ' When a sort is stored in ViewState it is reapplied, so page 2 of a date-ascending
            ' sort stays date-ascending; 15 matches fp_BindGrid's default page size.
            gridMessage.CurrentPageIndex = e.NewPageIndex
            If ViewState("SortExpr_Msg") Is Nothing Then
                fp_BindGrid(CShort(e.NewPageIndex))
            Else
                fp_BindGrid(CShort(e.NewPageIndex), 15, CStr(ViewState("SortExpr_Msg")))
            End If
            gridMessage.SelectedIndex = -1
        Catch
        End Try
    End Sub
#End Region

#Region "fp_SetGridReadUnRead"
    ''' <summary>
    ''' Bolds each item whose cell 9 is "0" and unbolds the rest. It must run after DataBind,
    ''' because before that gridMessage.Items is empty.
    ''' </summary>
    Private Sub fp_SetGridReadUnRead()
        Dim intCounter As Short
        Dim intRecordCount As Integer = gridMessage.Items.Count
        For intCounter = 0 To intRecordCount - 1
            Dim strStatus As String = gridMessage.Items(intCounter).Cells(9).Text
            If strStatus = "0" Then
                gridMessage.Items(intCounter).Font.Bold = True
            Else
                gridMessage.Items(intCounter).Font.Bold = False
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Uses custom paging: VirtualItemCount comes from a separate COUNT(*) with the same WHERE
    ''' clause, and gf_GetDataTable is asked only for the requested page and size. The default sort
    ''' puts the newest message first.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = " ORDER BY MessageDate DESC;")
        Dim objResults As New DataTable
        Try
            Dim intRecordCount As Integer
            Dim strSQLQuery As String = ""
            Dim strWhereCriteria As String = ""
            gridMessage.CurrentPageIndex = pCurrentPage
            gridMessage.PageSize = pPageSize
            ' With List present, the grid shows messages sent by the user that are not flagged 1,
            ' with column 3 visible instead of column 2; otherwise it shows messages received and
            ' not flagged 2. The user ID's quotes are doubled before it is placed in the literal.
            If Request("List") <> Nothing Then
                strWhereCriteria = "WHERE MessageFrom='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND DeleteStatus <> 1 "
                gridMessage.Columns(2).Visible = False
                gridMessage.Columns(3).Visible = True
            Else
                strWhereCriteria = "WHERE MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND DeleteStatus <> 2 "
                gridMessage.Columns(2).Visible = True
                gridMessage.Columns(3).Visible = False
            End If
            strSQLQuery = "SELECT MessageID, MessageDate, MessageFrom, MessageTo, MessageReaded, HasLinkedFiles, DeleteStatus, "
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strSQLQuery = strSQLQuery & "Message AS [Message] FROM MessageTable " & strWhereCriteria & pSortField
            Else
                strSQLQuery = strSQLQuery & "Message AS [Message] FROM MessageTable " & strWhereCriteria & pSortField
            End If
            Dim lngMsgCount As Object = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable " & strWhereCriteria & ";", CType(Session("cnGlobal"), OleDbConnection))
            ' An empty scalar result is treated as zero rows, so the pager shows no pages rather
            ' than failing on CInt.
            If lngMsgCount <> "" Then
                intRecordCount = CInt(lngMsgCount)
            Else
                intRecordCount = 0
            End If
            gridMessage.VirtualItemCount = intRecordCount
            objResults = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQLQuery, pCurrentPage, pPageSize, CInt(Session("MaximumRecords")), False)
            ' txtMsg (the empty-list notice) is hidden while rows exist and shown otherwise;
            ' binding Nothing clears rows left from an earlier bind.
            If Not objResults Is Nothing AndAlso objResults.Rows.Count > 0 Then
                txtMsg.Style.Add("display", "none")
                gridMessage.DataSource = objResults
                gridMessage.DataBind()
                fp_SetGridReadUnRead()
                ' The unread count always covers the inbox, whichever list is shown. For 3 unread
                ' messages the link reads "Inbox (3)"; zero or empty leaves "Inbox". The label is
                ' refreshed only when the current list has rows.
                Dim intMessagesUnread As Object = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable WHERE MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND MessageReaded=0 AND DeleteStatus <> 2;", CType(Session("cnGlobal"), OleDbConnection))
                lnkInbox.Text = "Inbox" & IIf(intMessagesUnread = "" Or intMessagesUnread = 0, "", " (" & intMessagesUnread & ")")
            Else
                gridMessage.DataSource = Nothing
                gridMessage.DataBind()
                txtMsg.Style.Add("display", "block")
            End If
        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        Finally
            ' objResults starts as a new DataTable and is replaced only by the call's result; the
            ' Finally disposes whatever it then refers to.
            objResults.Dispose()
        End Try
    End Sub

#Region "Implement Security"
    Private Sub fp_ImplementSecurities()
        ' Lacking read permission ends the response here, before the grid is bound.
        If Session("giMS_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giMS_AllowSend") = False Then
            lnkComposeMessage.Enabled = False
        Else
            lnkComposeMessage.Attributes.Add("onclick", "javascript:location.href='MessageCompose.aspx';return false;")
        End If
        ' Without delete permission, column 8 is hidden along with disabling lnkDelete, and the
        ' item scripts keep the delete controls disabled.
        If Session("giMS_AllowDelete") = False Then
            lnkDelete.Enabled = False
            gridMessage.Columns(8).Visible = False
        End If
    End Sub
#End Region

    Private Function fp_getUserSecurityMessage() As Boolean
        Dim intSecurityPosition As Short
        Dim intCharacter As Short
        Dim aryUserPermission(3) As Byte
        Dim strSecurityString As String

        ' All three flags start allowed and are cleared only when security is on and the user is
        ' not SUPERVISOR.
        Session("giMS_AllowRead") = True
        Session("giMS_AllowSend") = True
        Session("giMS_AllowDelete") = True

        For intSecurityPosition = 0 To 3 Step 1
            aryUserPermission(intSecurityPosition) = "1"
        Next

        strSecurityString = gf_GetSecuritySettings(37, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
        ' Each Replace pass fills empty fields between pipes with 1. "|||" becomes "|1||" after
        ' the first pass and "|1|1|" after the second, so repeating the call covers runs of empty
        ' fields.
        strSecurityString = strSecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        intSecurityPosition = 0
        ' Reads every second character, assuming one-character fields separated by single pipes.
        ' Example: "1|1|0" gives read 1, send 1, delete 0. A non-digit, or a position past the
        ' fourth slot, throws inside the Try and leaves that slot at its default of 1.
        For intCharacter = 0 To Len(Trim(strSecurityString)) - 1 Step 2
            Try
                aryUserPermission(intSecurityPosition) = CByte(strSecurityString.Substring(intCharacter, 1))
            Catch
            End Try
            intSecurityPosition += 1
        Next

        If Session("gb_SecurityOn") = True And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
            'Read Permission
            If aryUserPermission(0) = 0 Then
                Session("giMS_AllowRead") = False
            End If
            'Insert Permission
            If aryUserPermission(1) = 0 Then
                Session("giMS_AllowSend") = False
            End If
            'Delete Permission
            If aryUserPermission(2) = 0 Then
                Session("giMS_AllowDelete") = False
            End If
        End If
    End Function


    Protected Sub gridMessage_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridMessage.SortCommand
        Dim strSQLSort As String
        Dim strSortField As String = e.SortExpression.ToString
        ' Only providers other than JET have the Message column wrapped in a CAST before sorting;
        ' JET sorts on the raw field.
        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper <> "JET" Then
            If strSortField.ToUpper = "MESSAGE" Then strSortField = "CAST([Message] AS NVARCHAR(MAX))"
        End If
        ' Clicking the same column again flips its direction; a new column always starts
        ' ascending. Example: MessageDate, MessageDate, MessageFrom gives ASC, DESC, then ASC.
        If Session("LastSortField_Msg") = strSortField Then
            If Session("LastSortOrder_Msg") = "ASC" Then
                strSQLSort = " ORDER BY " & strSortField & " DESC"
                Session("LastSortOrder_Msg") = "DESC"
            Else
                strSQLSort = " ORDER BY " & strSortField & " ASC"
                Session("LastSortOrder_Msg") = "ASC"
            End If
        Else
            strSQLSort = " ORDER BY " & strSortField & " ASC"
            Session("LastSortOrder_Msg") = "ASC"
        End If
        Session("LastSortField_Msg") = strSortField
        ' Stored in ViewState so gridMessage_PageIndexChanged can reuse it on later pages.
        ViewState("SortExpr_Msg") = strSQLSort

        fp_BindGrid(gridMessage.CurrentPageIndex, 15, strSQLSort)
    End Sub

#Region " Delete records "
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        Dim lngRecordIndex As Integer
        Dim intCount As Integer = 0

        Dim strDeleteIds As String = ""
        intCount = 0
        For lngRecordIndex = 0 To gridMessage.Items.Count - 1
            ' Each checked row goes through the same routing as the single-row delete: hard-delete
            ' IDs are quoted and collected for one IN list, and flag updates run immediately, row
            ' by row.
            If CType(gridMessage.Items(lngRecordIndex).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True Then
                If gridMessage.Items(lngRecordIndex).Cells(11).Text.Trim <> "0" Then
                    strDeleteIds = strDeleteIds & "'" & gridMessage.Items(lngRecordIndex).Cells(0).Text.Trim.Replace("'", "''") & "', "
                Else
                    If Request.QueryString("List") IsNot Nothing Then
                        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE MessageTable SET DeleteStatus=1 WHERE MessageID =" & gf_AppendSQLInsertString(gridMessage.Items(lngRecordIndex).Cells(0).Text.Trim, "GUID", Session("gs_DataProvider")))
                    Else
                        Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE MessageTable SET DeleteStatus=2 WHERE MessageID =" & gf_AppendSQLInsertString(gridMessage.Items(lngRecordIndex).Cells(0).Text.Trim, "GUID", Session("gs_DataProvider")))
                    End If
                End If
                ' The count includes both removed and flagged rows, so the message reports every
                ' checked row.
                intCount = intCount + 1
                If gridMessage.Items(lngRecordIndex).Cells(11).Text.Trim <> "0" Then
                    Call gp_DeleteAttachedFiles(gridMessage.Items(lngRecordIndex).Cells(0).Text.Trim, "Messaging", FileAttachmentEntryType.Messaging)
                End If
                Call gp_ChangeIDHistoryAddRecord(1, "MessageTable", gridMessage.Items(lngRecordIndex).Cells(0).Text.Trim, gridMessage.Items(lngRecordIndex).Cells(0).Text.Trim, Session("gs_UserID").ToString)
            End If
        Next

        If intCount > 0 Then
            If strDeleteIds <> "" Then
                ' Cuts off the trailing ", ": "'A', 'B', " becomes "'A', 'B'".
                strDeleteIds = strDeleteIds.Substring(0, strDeleteIds.LastIndexOf(","))
                Dim strSQLStr As String
                strSQLStr = "DELETE FROM MessageTable WHERE MessageID IN(" & strDeleteIds & ")"
                Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLStr)
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(Message_MessageList), "Alert Message",
                                                           ("<script language=Javascript> gf_DisplayUpdateAddMessage('" & intCount & " " & "Message(s)" & " deleted successfully.'); </script>"))
            fp_BindGrid()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Message_MessageList), "Alert Message",
                                                        ("<script language=Javascript> gf_DisplayUpdateAddMessage('Please select message(s) '); </script>"))
        End If

    End Sub
#End Region

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Added on every request so the confirmation survives postbacks. If cmdDelete is still
        ' disabled (nothing checked, or no delete permission) the click is cancelled without
        ' asking.
        lnkDelete.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDelete').disabled==true){return false;} else{ " & _
                                            "return confirm('Are you sure you want to delete the message(s)?');}")
    End Sub
End Class
