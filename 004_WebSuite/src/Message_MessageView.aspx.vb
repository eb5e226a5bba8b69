Imports System
Imports System.IO.Directory
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web

Imports MeldaZa
Imports BQTimeLock2015Netx64

Public Class Message_MessageView
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only during the first load, so it stays empty on postbacks; the click handlers read
    ''' MessageID from the request instead.
    ''' </summary>
    Private fs_MessageId As String = ""


  
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is compared with the live session id, so a new or expired session fails
        ' the test and the response ends with the timeout message before any message is read.
        If Session("ID") <> Session.SessionID Then    'session has expired
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The security flags must be written to Session before fp_ImplementSecurities reads them,
        ' so this call order matters.
        If Page.IsPostBack = False Then
            fp_getUserSecurityMessage()
            fp_ImplementSecurities()
            Dim lo_MessageGuid As Guid
            ' A MessageID that does not parse as a GUID leaves the page empty and skips every
            ' query below.
            If Request("MessageID") <> Nothing AndAlso Guid.TryParse(Request("MessageID"), lo_MessageGuid) Then
                fs_MessageId = Request("MessageID")
                fp_getMessage()
            End If
        End If

    End Sub

    Private Sub fp_getMessage()
        Dim lo_Datareader As IDataReader = Nothing
        Dim ls_Sql As String = ""
        Dim lo_Count As Object

        'get message info and display in the textbox
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ' SQL providers take a braced GUID string literal, while other providers need the
            ' ODBC-style guid escape; both get the same user filter.
            ls_Sql = "SELECT * FROM MessageTable WHERE (MessageID = '{" & fs_MessageId & "}')" & fs_getUserFilter()
        Else
            ls_Sql = "SELECT * FROM MessageTable WHERE (MessageID = {guid {" & fs_MessageId & "}})" & fs_getUserFilter()
        End If

        Try
            lo_Datareader = gf_ExecuteReader(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
            
            ' With no matching row the text boxes stay empty and nothing is marked read, but the
            ' inbox count below is still refreshed.
            If lo_Datareader.Read Then
                txtFromID.Text = lo_Datareader("MessageFrom")
                txtMessage.Text = "From : " & lo_Datareader("MessageFrom")
                txtMessage.Text += Environment.NewLine & "To : " & lo_Datareader("MessageTo")
                ' ViewState keeps the row's DeleteStatus across the postback, where
                ' lnkDelete_Click uses it to choose between a soft and a permanent delete.
                Me.ViewState("DeleteStatus") = lo_Datareader("DeleteStatus")
                ' An empty or "0" HasLinkedFiles flag skips the count query and shows zero links.
                If lo_Datareader("HasLinkedFiles").ToString = "" Or lo_Datareader("HasLinkedFiles").ToString = "0" Then
                    txtMessage.Text += (Environment.NewLine & "Link Files : 0")
                    lnkLinkFile.ToolTip = "(0) Link Files"
                Else
                    'get number of link file 
                    ls_Sql = "SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(FileAttachmentEntryType.Messaging, fs_MessageId) & " AND EntryType=" & FileAttachmentEntryType.Messaging & ";"
                    ' The scalar count feeds both the message text and the link tooltip, e.g. 2
                    ' gives "(2) Link Files".
                    lo_Count = gf_ExecuteQueryScalar(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
                    txtMessage.Text += (Environment.NewLine & "Link Files : " & lo_Count)
                    lnkLinkFile.ToolTip = "(" & lo_Count & ") Link Files"
                End If
                txtMessage.Text += (Environment.NewLine & "Date : " & lo_Datareader("MessageDate"))
                txtMessage.Text += (Environment.NewLine & Environment.NewLine & lo_Datareader("Message"))

            'SET Message to readed 
            If Session("gs_UserID").ToString.ToUpper = lo_Datareader("MessageTo").ToString.ToUpper Then

                ' Only the recipient, compared case-insensitively, marks the message read (-1); a
                ' sender opening their own sent message leaves the flag unchanged.
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ls_Sql = "UPDATE MessageTable SET MessageReaded = -1 WHERE MessageID ='{" & fs_MessageId & "}'"
                Else
                    ls_Sql = "UPDATE MessageTable SET MessageReaded = -1 WHERE MessageID = {guid {" & fs_MessageId & "}}"
                End If

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_Sql)
            End If
            End If

            ' Unread means MessageReaded = 0 and not soft-deleted with status 2; the user id has
            ' its quotes doubled before it goes into the literal.
            lo_Count = gf_ExecuteQueryScalar("SELECT count(*) FROM MessageTable where MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' and MessageReaded=0 AND DeleteStatus <> 2;", CType(Session("cnGlobal"), OleDbConnection))

            ' An empty or zero count shows plain "Inbox", while 3 unread shows "Inbox (3)".
            lnkInbox.Text = "Inbox" & IIf(Convert.ToString(lo_Count) = "" OrElse Convert.ToString(lo_Count) = "0", "", " (" & lo_Count & ")")


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            ' Runs on success and on failure, so the reader is closed even when a query throws.
            gp_CloseReader(lo_Datareader)
        End Try
    End Sub

    ''' <summary>
    ''' Appended to message queries so a row matches only when the current user is its sender or
    ''' recipient; another user's MessageID therefore finds nothing.
    ''' </summary>
    Private Function fs_getUserFilter() As String
        Dim ls_User As String = Replace(CStr(Session("gs_UserID")), "'", "''")
        Return " AND (MessageFrom = '" & ls_User & "' OR MessageTo = '" & ls_User & "')"
    End Function

    Private Sub fp_ImplementSecurities()
        ' Without read permission the response ends here, so the links below are never configured.
        If Session("giMS_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Compose and Reply (to the sender) open MessageCompose; Forward (lnkForward_Click) too.
        Me.lnkComposeMessage.Attributes.Add("onclick", "javascript:location.href='MessageCompose.aspx';return false;")
        ' Reply reads the sender id from the txtFromID box in the browser and URL-encodes it into
        ' the To parameter.
        Me.lnkReply.Attributes.Add("onclick", "javascript:location.href='MessageCompose.aspx?To='+encodeURIComponent(document.getElementById('txtFromID').value);return false;")
        ' Without send permission all three compose paths are both disabled and stripped of their
        ' client-side redirect.
        If Session("giMS_AllowSend") = False Then
            Me.lnkForward.Enabled = False
            Me.lnkForward.Attributes.Remove("onclick")

            Me.lnkReply.Enabled = False
            Me.lnkReply.Attributes.Remove("onclick")

            Me.lnkComposeMessage.Enabled = False
            Me.lnkComposeMessage.Attributes.Remove("onclick")

        End If
        If Session("giMS_AllowDelete") = False Then
            ' Only the link is disabled here; lnkDelete_Click checks the session flag again on the
            ' server.
            Me.lnkDelete.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Starts with every permission allowed and turns one off only when security is on, the user is
    ''' not SUPERVISOR, and the matching slot holds 0.
    ''' </summary>
    Private Function fp_getUserSecurityMessage() As Boolean
        Dim ls_SecurityString As String
        Session("giMS_AllowRead") = True
        Session("giMS_AllowSend") = True
        Session("giMS_AllowDelete") = True
        Dim rgb_sArray(3) As Byte
        Dim ln_index As Short = 0
        Dim ln_ctr As Short
        ' Each slot defaults to 1, so any position missing from the security string counts as
        ' allowed.
        For ln_ctr = 0 To 3
            rgb_sArray(ln_ctr) = CByte("1")
        Next ln_ctr
        'Get Security String
        ls_SecurityString = gf_GetSecuritySettings(37, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
        ' One pass turns "|||" into "|1||", a second into "|1|1|"; three passes fill runs of empty
        ' fields with 1.
        ls_SecurityString = ls_SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        'Place Security Values in Array
        ln_ctr = 0
        ' Reads every second character, treating the string as one-character values split by
        ' single delimiters, e.g. "1|0|1" gives 1, 0, 1 for read, send and delete.
        For ln_index = 0 To Len(Trim(ls_SecurityString)) - 1 Step 2
            ' The empty Catch silently skips values that do not convert to a byte and positions
            ' beyond the four slots.
            Try
                rgb_sArray(ln_ctr) = ls_SecurityString.Substring(ln_index, 1)
            Catch
            End Try
            ln_ctr += 1
        Next
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If rgb_sArray(0) = 0 Then
                Session("giMS_AllowRead") = False
            End If
            If rgb_sArray(1) = 0 Then
                Session("giMS_AllowSend") = False
            End If
            If rgb_sArray(2) = 0 Then
                Session("giMS_AllowDelete") = False
            End If

        End If
    End Function

    Protected Sub lnkLinkFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        Dim ls_ScriptString As String
        ' Builds a script that opens the file-attachment page in a named window for this message,
        ' using window options held in Session.
        ls_ScriptString = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.UrlEncode(Request("MessageID"))
        ls_ScriptString += "&Type=" & FileAttachmentEntryType.Messaging & "'"
        If ID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageView), "MyWin", ls_ScriptString + "," & "'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus();</script>")
        End If

    End Sub

    ' Forward hands the message's text to MessageCompose in Session("pForwardMessage").
    Protected Sub lnkForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkForward.Click
        ' The text already includes the From, To, link count and date header lines as well as the
        ' body.
        Session("pForwardMessage") = txtMessage.Text
        Response.Redirect("MessageCompose.aspx")
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Dim lo_MessageGuid As Guid

        If Request("MessageID") <> Nothing AndAlso Guid.TryParse(Request("MessageID"), lo_MessageGuid) Then
            ' Permission and ownership are checked again on the server; failing either returns
            ' silently without a redirect.
            If Session("giMS_AllowDelete") = False OrElse CInt(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable WHERE MessageID =" & gf_AppendSQLInsertString(Request("MessageID"), "GUID", Session("gs_DataProvider")) & fs_getUserFilter() & ";", CType(Session("cnGlobal"), OleDbConnection))) = 0 Then
                Exit Sub
            End If
            ' A message whose stored status is not "0" is removed permanently together with its
            ' attached files; a status-0 message is only flagged.
            If Me.ViewState("DeleteStatus") <> "0" Then
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM MessageTable WHERE MessageID IN('" & Request("MessageID") & "')")
                gp_DeleteAttachedFiles(Request("MessageID"), "Messaging", FileAttachmentEntryType.Messaging)
            Else

                ' A DeleteStatus in the query string is used as given, and a non-numeric value
                ' parses to 0; otherwise status 2 hides it from the unread count.
                If Request.QueryString("DeleteStatus") IsNot Nothing Then
                    Dim ln_DeleteStatus As Integer = 0
                    Integer.TryParse(Request.QueryString("DeleteStatus"), ln_DeleteStatus)
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE MessageTable SET DeleteStatus=" & ln_DeleteStatus & " WHERE MessageID =" & gf_AppendSQLInsertString(Request.QueryString("MessageID"), "GUID", Session("gs_DataProvider")))
                Else
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE MessageTable SET DeleteStatus=2 WHERE MessageID =" & gf_AppendSQLInsertString(Request.QueryString("MessageID"), "GUID", Session("gs_DataProvider")))
                End If

            End If

            ' Reached after either kind of delete, returning the user to the message list.
            Response.Redirect("MessageList.aspx")
        End If
    End Sub

End Class
