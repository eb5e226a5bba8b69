Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls.HtmlControl
Imports System.IO
Imports System.Configuration.ConfigurationManager
Imports BQTimeLock2015Netx64.UserSecurity
Imports Path = System.IO.Path
Imports Directory = System.IO.Directory

Partial Public Class FileAttach_SelectedLinkedDocuments
    Inherits Page

    ''' <summary>
    ''' Every request passes two gates before any work is done: the session check and the session
    ''' permission flag. Response.End stops processing, so nothing after a failed gate runs. On the
    ''' first load only, the page also checks the attachments permission, copies the invoice keys
    ''' into ViewState and builds the tree. On postbacks the TreeView rebuilds its nodes and
    ''' checkbox states from view state, which fp_Save then reads.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' A stored session ID that differs from the current SessionID is treated as an expired
        ' session. The page writes the expire message and ends the response.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' This flag is tested on every request, postbacks included, so losing the permission
        ' mid-session blocks the save as well.
        If Session("MainSecurity_FileAttach") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The attachments-module setting (module Attachments, index 1) is checked only on the
        ' first load. A postback that passed the two gates above is not re-checked here.
        If Not IsPostBack Then
            If gf_GetSingleSecuritySetting(SecurityModuleID.Attachments, 1) = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' Postbacks read the invoice number from ViewState, not Session, so the page keeps
            ' working on the invoice it was opened with. All three queries in fp_FillTreeNode call
            ' ViewState("IR_InvNum").ToString, so they depend on this copy.
            If Not Session("IR_TransID") Is Nothing Then
                ViewState("IR_TransID") = Session("IR_TransID")
                ViewState("IR_InvNum") = Session("IR_InvNum")
            End If
            fp_FillTreeNode()

        End If
    End Sub

    ''' <summary>
    ''' Builds a three-section tree of files that can be attached to the invoice: per-project files,
    ''' then time entry files, then expense files. Each section runs in its own Try, so a failing
    ''' query shows only its own alert and the other sections still load. Every file node has a
    ''' checkbox, and its Value packs FileURL, Description and EmployeeID separated by Chr(254);
    ''' fp_Save splits that Value back apart. The method is called on first load and again after
    ''' each successful save.
    ''' </summary>
    Protected Sub fp_FillTreeNode()
        Dim ls_SQL As String = ""
        Dim ldt_Tmp As New DataTable
        Dim li_Index As Integer = 0
        Dim li_CurrPjtCount As Integer = 0
        Dim lb_IsWebLink As Boolean
        Dim lnd_INV As TreeNode
        Dim lnd_TE As TreeNode
        Dim lnd_EX As TreeNode
        ' The tree stays hidden unless at least one section returns rows, so an invoice with
        ' nothing to offer shows no empty tree.
        TreeView1.Visible = False

        lb_IsWebLink = False
        ' Clearing is required because fp_Save calls this method again on the same tree; without
        ' it every node would be duplicated after a save.
        TreeView1.Nodes.Clear()
        Try
            'Invoice
            ls_SQL = " SELECT ExistingLinkedFiles.*, Project.ProjectID as ProjectID, 0 as Sel"
            ' The inner LEFT JOIN ... IS NULL keeps only LinkedFiles rows whose FileURL is not
            ' already linked with EntryType 9 to this invoice number. Files already attached to
            ' the invoice therefore drop out of the list, including ones just saved by fp_Save.
            ' The remaining rows are matched to projects that have transactions on the invoice.
            ls_SQL = ls_SQL & " FROM (Project INNER JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID) " & _
                    "INNER JOIN (SELECT LinkedFiles.* FROM LinkedFiles LEFT JOIN (SELECT * FROM LinkedFiles WHERE EntryType=9 AND LinkedRecordID =" & _
                    gf_AppendSQLInsertString(ViewState("IR_InvNum").ToString, "String", CStr(Session("gs_DataProvider"))) & ") AS LF_Invs ON LinkedFiles.FileURL=LF_Invs.FileURL" & _
                    " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON Project.ProjectID = ExistingLinkedFiles.LinkedRecordID"
            ' Only transactions on this invoice number with no PayID are included. The ORDER BY
            ' ProjectID is required: the grouping loop below starts a new project node whenever
            ' ProjectID changes, so unsorted rows would split one project into several nodes.
            ls_SQL += " WHERE (((TransactionTable.TransactionInvNum)='" & Replace(CStr(ViewState("IR_InvNum")), "'", "''") & "') AND ((TransactionTable.PayID) Is Null)) ORDER BY Project.ProjectID;"

            ldt_Tmp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, True)

            If ldt_Tmp.Rows.Count > 0 Then
                TreeView1.Visible = True
                ' Add Project Line
                Dim ls_LastProject As String = ""

                ' This loop groups the rows into project nodes. For example, rows P1, P1, P2 give
                ' P1 "[1 item(s)]"; the second P1 row raises the count to 2; at P2 the P1 text is
                ' rewritten to "P1 [2 item(s)]" and P2 starts at "[1 item(s)]"; after the loop,
                ' the final fix-up sets P2 to "[1 item(s)]".
                For i As Integer = 0 To ldt_Tmp.Rows.Count - 1
                    ' Create the node for a project
                    If ldt_Tmp.Rows(i)("ProjectID") <> ls_LastProject Then
                        ' The count is zero only before the first project, so the first row skips
                        ' this rewrite and lnd_INV is never used before it is created.
                        If li_CurrPjtCount <> 0 Then lnd_INV.Text = HttpUtility.HtmlEncode(ls_LastProject) & " [" & CStr(li_CurrPjtCount) & " item(s)]"
                        lnd_INV = New TreeNode(HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("ProjectID"))) & " [1 item(s)]", "Project")
                        lnd_INV.SelectAction = TreeNodeSelectAction.None
                        ' Inserting at li_Index keeps project nodes ahead of the time entry and
                        ' expense group nodes added later.
                        TreeView1.Nodes.AddAt(li_Index, lnd_INV)
                        li_Index = li_Index + 1
                        li_CurrPjtCount = 0
                    End If

                    ' Create the node for a linked file
                    Dim ltn_LinkedFile As New TreeNode()
                    ltn_LinkedFile.SelectAction = TreeNodeSelectAction.None
                    ' A file path is shown by file name only and links through FileAttach.aspx by
                    ' LinkedFileID. A web link shows the raw URL and links to it directly through
                    ' fs_LinkHref.
                    lb_IsWebLink = gf_IsWebLink(ldt_Tmp.Rows(i)("FileURL"))
                    Dim ls_URL As String = ""
                    Dim ls_DES As String = ""
                    If lb_IsWebLink = False Then
                        ls_URL = Path.GetFileName(ldt_Tmp.Rows(i)("FileURL"))
                        ' Display text is cut to 25 characters for the name and 55 for the
                        ' description, plus "..". For example, a 30-character file name shows as
                        ' its first 25 characters followed by "..".
                        If ls_URL.Length > 25 Then
                            ls_URL = ls_URL.Substring(0, 25) & ".."
                        End If
                        ls_DES = Convert.ToString(ldt_Tmp.Rows(i)("Description"))
                        If ls_DES.Length > 55 Then
                            ls_DES = ls_DES.Substring(0, 55) & ".."
                        End If
                        ' TreeView renders node Text as markup, so each database value is
                        ' HTML-encoded here. The relative offset (top -19px, left 20px) moves the
                        ' table up beside the node's checkbox.
                        ltn_LinkedFile.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:780px; top:-19px; left:20px;'>" & _
                            "<tr><td style='width:160px;'><a target='_blank' href='FileAttach.aspx?FID=" & HttpUtility.HtmlAttributeEncode(ldt_Tmp.Rows(i)("LinkedFileID").ToString) & "'>" & _
                            HttpUtility.HtmlEncode(ls_URL) & "</a></td><td style='width:325px;'>" & HttpUtility.HtmlEncode(ls_DES) & "</td><td style='width:100px;'>" & _
                            HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("EmployeeID"))) & "</td><td style='width:100px;'>" & (CDate(ldt_Tmp.Rows(i)("LastUpdated"))).ToShortDateString & "</td></tr></table>"
                    Else
                        ls_URL = ldt_Tmp.Rows(i)("FileURL")
                        If ls_URL.Length > 25 Then
                            ls_URL = ls_URL.Substring(0, 25) & ".."
                        End If
                        ls_DES = ldt_Tmp.Rows(i)("Description")
                        If ls_DES.Length > 55 Then
                            ls_DES = ls_DES.Substring(0, 55) & ".."
                        End If
                        ' fs_LinkHref replaces links with unlisted schemes by "#" and
                        ' attribute-encodes the rest.
                        ltn_LinkedFile.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:780px; top:-19px; left:20px;'>" & _
                            "<tr><td style='width:160px;'><a target='_blank' href='" & fs_LinkHref(Convert.ToString(ldt_Tmp.Rows(i)("FileURL"))) & " '>" & _
                             HttpUtility.HtmlEncode(ls_URL) & "</a></td><td style='width:325px;'>" & HttpUtility.HtmlEncode(ls_DES) & "</td><td style='width:100px;'>" & _
                            HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("EmployeeID"))) & "</td><td style='width:100px;'>" & (CDate(ldt_Tmp.Rows(i)("LastUpdated"))).ToShortDateString & "</td></tr></table>"
                    End If
                    ' fp_Save splits this Value on Chr(254) and reads indexes 0, 1 and 2 as
                    ' FileURL, Description and EmployeeID, so this order must match there.
                    ltn_LinkedFile.Value = ldt_Tmp.Rows(i)("FileURL") & Chr(254) & ldt_Tmp.Rows(i)("Description") & _
                                Chr(254) & ldt_Tmp.Rows(i)("EmployeeID")
                    ltn_LinkedFile.Expanded = False
                    ' The checkbox is the only interaction, because SelectAction is None. Its
                    ' Checked state is posted back for fp_Save.
                    ltn_LinkedFile.ShowCheckBox = True
                    lnd_INV.ChildNodes.Add(ltn_LinkedFile)
                    ' Remembering the current ProjectID is what lets the next row detect a group
                    ' break.
                    ls_LastProject = ldt_Tmp.Rows(i)("ProjectID")
                    li_CurrPjtCount = li_CurrPjtCount + 1
                Next
                ' Closes the last group, whose count the in-loop break never reaches.
                If li_CurrPjtCount <> 0 Then lnd_INV.Text = HttpUtility.HtmlEncode(ls_LastProject) & " [" & CStr(li_CurrPjtCount) & " item(s)]"
                lnd_INV.Expanded = True
            End If
            ldt_Tmp = Nothing
        Catch ex As Exception
            ' Each section uses its own script key, so up to three different alerts can appear on
            ' one page.
            fp_ShowError("Err_Invoice", "Unable to load the invoice attachments.")
        End Try

        ' Time entry files sit under one group node, so its count is simply the row count.
        Try
            'Time Entry
            ls_SQL = "SELECT ExistingLinkedFiles.*, TimeEntry.ProjectID as ProjectID, 0 as Sel"
            ls_SQL += " FROM (TransactionTable INNER JOIN TimeEntry ON TransactionTable.TransactionID = TimeEntry.TransactionID) " & _
                    "INNER JOIN (SELECT LinkedFiles.*" & _
                    " FROM LinkedFiles LEFT JOIN (SELECT * FROM LinkedFiles WHERE EntryType=9 AND LinkedRecordID =" & _
                    gf_AppendSQLInsertString(ViewState("IR_InvNum").ToString, "String", CStr(Session("gs_DataProvider"))) & ") AS LF_Invs ON LinkedFiles.FileURL=LF_Invs.FileURL"

            ' For the SQL Server provider, TEID is cast to text and wrapped in braces before
            ' comparing with LinkedRecordID. Other providers compare the columns directly.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL += " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON '{' + CAST(TimeEntry.TEID AS Varchar(255)) + '}' = ExistingLinkedFiles.LinkedRecordID"
            Else
                ls_SQL += " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON TimeEntry.TEID = ExistingLinkedFiles.LinkedRecordID"
            End If

            ' Unlike the project query, this one has no PayID condition; it matches every
            ' transaction carrying the invoice number.
            ls_SQL += " WHERE TransactionTable.TransactionInvNum='" & Replace(CStr(ViewState("IR_InvNum")), "'", "''") & "';"

            ldt_Tmp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, True)

            If ldt_Tmp.Rows.Count > 0 Then
                TreeView1.Visible = True
                lnd_TE = New TreeNode("Time Entry [" & CStr(ldt_Tmp.Rows.Count) & " item(s)]", "Time Entry")
                lnd_TE.SelectAction = TreeNodeSelectAction.None
                ' The index is advanced so the expense group node is placed after this one.
                TreeView1.Nodes.AddAt(li_Index, lnd_TE)
                li_Index = li_Index + 1

                For i As Integer = 0 To ldt_Tmp.Rows.Count - 1
                    ' Create the node for a linked file
                    Dim ltn_LinkedFile As New TreeNode()
                    ltn_LinkedFile.SelectAction = TreeNodeSelectAction.None
                    lb_IsWebLink = gf_IsWebLink(ldt_Tmp.Rows(i)("FileURL"))
                    Dim ls_URL As String = ""
                    Dim ls_DES As String = ""
                    If lb_IsWebLink = False Then
                        ls_URL = Path.GetFileName(ldt_Tmp.Rows(i)("FileURL"))
                        If ls_URL.Length > 25 Then
                            ls_URL = ls_URL.Substring(0, 25) & ".."
                        End If
                        ls_DES = Convert.ToString(ldt_Tmp.Rows(i)("Description"))
                        If ls_DES.Length > 55 Then
                            ls_DES = ls_DES.Substring(0, 55) & ".."
                        End If
                        ltn_LinkedFile.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:780px; top:-19px; left:20px;'>" & _
                            "<tr><td style='width:160px;'><a target='_blank' href='FileAttach.aspx?FID=" & HttpUtility.HtmlAttributeEncode(ldt_Tmp.Rows(i)("LinkedFileID").ToString) & "'>" & _
                            HttpUtility.HtmlEncode(ls_URL) & "</a></td><td style='width:325px;'>" & HttpUtility.HtmlEncode(ls_DES) & "</td><td style='width:100px;'>" & _
                            HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("EmployeeID"))) & "</td><td style='width:100px;'>" & (CDate(ldt_Tmp.Rows(i)("LastUpdated"))).ToShortDateString & "</td></tr></table>"
                    Else
                        ls_URL = ldt_Tmp.Rows(i)("FileURL")
                        If ls_URL.Length > 25 Then
                            ls_URL = ls_URL.Substring(0, 25) & ".."
                        End If
                        ls_DES = ldt_Tmp.Rows(i)("Description")
                        If ls_DES.Length > 55 Then
                            ls_DES = ls_DES.Substring(0, 55) & ".."
                        End If
                        ltn_LinkedFile.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:780px; top:-19px; left:20px;'>" & _
                            "<tr><td style='width:160px;'><a target='_blank' href='" & fs_LinkHref(Convert.ToString(ldt_Tmp.Rows(i)("FileURL"))) & " '>" & _
                             HttpUtility.HtmlEncode(ls_URL) & "</a></td><td style='width:325px;'>" & HttpUtility.HtmlEncode(ls_DES) & "</td><td style='width:100px;'>" & _
                            HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("EmployeeID"))) & "</td><td style='width:100px;'>" & (CDate(ldt_Tmp.Rows(i)("LastUpdated"))).ToShortDateString & "</td></tr></table>"
                    End If
                    ltn_LinkedFile.Value = ldt_Tmp.Rows(i)("FileURL") & Chr(254) & ldt_Tmp.Rows(i)("Description") & _
                                Chr(254) & ldt_Tmp.Rows(i)("EmployeeID")
                    ltn_LinkedFile.Expanded = False
                    ltn_LinkedFile.ShowCheckBox = True
                    lnd_TE.ChildNodes.Add(ltn_LinkedFile)
                Next
                lnd_TE.Expanded = True
            End If
            ldt_Tmp = Nothing
        Catch ex As Exception
            fp_ShowError("Err_TimeEntry", "Unable to load the time entry attachments.")
        End Try

        ' Expense files follow the same pattern as time entries, joined through ExpenseLog.ELID.
        Try
            'Expense Entry
            ls_SQL = " SELECT ExistingLinkedFiles.*, ExpenseLog.ProjectID as ProjectID, 0 as Sel"
            ls_SQL += " FROM (TransactionTable INNER JOIN ExpenseLog ON TransactionTable.TransactionID = ExpenseLog.TransactionID) " & _
                        "INNER JOIN (SELECT LinkedFiles.*" & _
                        " FROM LinkedFiles LEFT JOIN (SELECT * FROM LinkedFiles WHERE EntryType=9 AND LinkedRecordID =" & _
                        gf_AppendSQLInsertString(ViewState("IR_InvNum").ToString, "String", CStr(Session("gs_DataProvider"))) & ") AS LF_Invs ON LinkedFiles.FileURL=LF_Invs.FileURL"


            ' The same provider split as for time entries: the braced text form of ELID on SQL
            ' Server, a direct comparison otherwise.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL += " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON '{' + CAST(ExpenseLog.ELID AS Varchar(255)) + '}' = ExistingLinkedFiles.LinkedRecordID"
            Else
                ls_SQL += " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON ExpenseLog.ELID = ExistingLinkedFiles.LinkedRecordID"
            End If

            ls_SQL += " WHERE TransactionTable.TransactionInvNum='" & Replace(CStr(ViewState("IR_InvNum")), "'", "''") & "';"

            ldt_Tmp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, True)

            If ldt_Tmp.Rows.Count > 0 Then
                TreeView1.Visible = True
                lnd_EX = New TreeNode("Expense Entry [" & CStr(ldt_Tmp.Rows.Count) & " item(s)]", "Expense Entry")
                lnd_EX.SelectAction = TreeNodeSelectAction.None
                ' This is the last section added, so li_Index is not advanced.
                TreeView1.Nodes.AddAt(li_Index, lnd_EX)

                For i As Integer = 0 To ldt_Tmp.Rows.Count - 1
                    ' Create the node for a linked file
                    Dim ltn_LinkedFile As New TreeNode()
                    ltn_LinkedFile.SelectAction = TreeNodeSelectAction.None
                    lb_IsWebLink = gf_IsWebLink(ldt_Tmp.Rows(i)("FileURL"))
                    Dim ls_URL As String = ""
                    Dim ls_DES As String = ""
                    If lb_IsWebLink = False Then
                        ls_URL = Path.GetFileName(ldt_Tmp.Rows(i)("FileURL"))
                        If ls_URL.Length > 25 Then
                            ls_URL = ls_URL.Substring(0, 25) & ".."
                        End If
                        ls_DES = Convert.ToString(ldt_Tmp.Rows(i)("Description"))
                        If ls_DES.Length > 55 Then
                            ls_DES = ls_DES.Substring(0, 55) & ".."
                        End If
                        ltn_LinkedFile.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:780px; top:-19px; left:20px;'>" & _
                            "<tr><td style='width:160px;'><a target='_blank' href='FileAttach.aspx?FID=" & HttpUtility.HtmlAttributeEncode(ldt_Tmp.Rows(i)("LinkedFileID").ToString) & "'>" & _
                            HttpUtility.HtmlEncode(ls_URL) & "</a></td><td style='width:325px;'>" & HttpUtility.HtmlEncode(ls_DES) & "</td><td style='width:100px;'>" & _
                            HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("EmployeeID"))) & "</td><td style='width:100px;'>" & (CDate(ldt_Tmp.Rows(i)("LastUpdated"))).ToShortDateString & "</td></tr></table>"
                    Else
                        ls_URL = ldt_Tmp.Rows(i)("FileURL")
                        If ls_URL.Length > 25 Then
                            ls_URL = ls_URL.Substring(0, 25) & ".."
                        End If
                        ls_DES = ldt_Tmp.Rows(i)("Description")
                        If ls_DES.Length > 55 Then
                            ls_DES = ls_DES.Substring(0, 55) & ".."
                        End If
                        ltn_LinkedFile.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:780px; top:-19px; left:20px;'>" & _
                            "<tr><td style='width:160px;'><a target='_blank' href='" & fs_LinkHref(Convert.ToString(ldt_Tmp.Rows(i)("FileURL"))) & " '>" & _
                             HttpUtility.HtmlEncode(ls_URL) & "</a></td><td style='width:325px;'>" & HttpUtility.HtmlEncode(ls_DES) & "</td><td style='width:100px;'>" & _
                            HttpUtility.HtmlEncode(Convert.ToString(ldt_Tmp.Rows(i)("EmployeeID"))) & "</td><td style='width:100px;'>" & (CDate(ldt_Tmp.Rows(i)("LastUpdated"))).ToShortDateString & "</td></tr></table>"
                    End If
                    ltn_LinkedFile.Value = ldt_Tmp.Rows(i)("FileURL") & Chr(254) & ldt_Tmp.Rows(i)("Description") & _
                                Chr(254) & ldt_Tmp.Rows(i)("EmployeeID")
                    ltn_LinkedFile.Expanded = False
                    ltn_LinkedFile.ShowCheckBox = True
                    lnd_EX.ChildNodes.Add(ltn_LinkedFile)
                Next
                lnd_EX.Expanded = True
            End If
            ldt_Tmp = Nothing
            ' ExpandAll runs in both the success and failure paths, so the sections that did load
            ' are shown open.
            TreeView1.ExpandAll()
        Catch ex As Exception
            TreeView1.ExpandAll()
            fp_ShowError("Err_Expense", "Unable to load the expense attachments.")
        End Try
    End Sub


    ''' <summary>
    ''' Strips control characters, then parses the result as an absolute URI. Http, https, ftp,
    ''' mailto and file links pass through; any other absolute scheme returns "#". A value that does
    ''' not parse as absolute, such as one with no scheme, falls through and is returned encoded.
    ''' The returned text is the original input attribute-encoded, not the stripped copy.
    ''' </summary>
    Private Shared Function fs_LinkHref(ByVal as_URL As String) As String
        Dim ls_Check As String = ""
        ' Removing control characters first means a scheme split by a tab or newline is still
        ' recognised and checked.
        For Each lc_Char As Char In as_URL
            If Not Char.IsControl(lc_Char) Then ls_Check &= lc_Char
        Next
        Dim lu_Link As Uri = Nothing
        If Uri.TryCreate(ls_Check.Trim(), UriKind.Absolute, lu_Link) Then
            Select Case lu_Link.Scheme
                Case Uri.UriSchemeHttp, Uri.UriSchemeHttps, Uri.UriSchemeFtp, Uri.UriSchemeMailto, Uri.UriSchemeFile
                Case Else
                    Return "#"
            End Select
        End If
        Return HttpUtility.HtmlAttributeEncode(as_URL)
    End Function

    Private Sub fp_ShowError(ByVal as_Key As String, ByVal as_Message As String)
        ' Registering with the same key twice in one request emits the alert once. The message
        ' goes unescaped into a single-quoted script string, so callers pass fixed text without
        ' apostrophes.
        Page.ClientScript.RegisterStartupScript(GetType(FileAttach_SelectedLinkedDocuments), as_Key, "alert('" & as_Message & "');", True)
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        ' Saving runs only from this button; checking boxes alone writes nothing.
        fp_Save()
    End Sub

    ''' <summary>
    ''' Inserts one LinkedFiles row per checked file node, linking that file to the invoice number.
    ''' It then rebuilds the tree, where the newly attached files no longer appear because of the
    ''' anti-join in each query.
    ''' </summary>
    Private Sub fp_Save()
        Dim lds_Attach As DataSet
        Dim lda_Attach As OleDbDataAdapter
        Dim lcb_Attach As OleDbCommandBuilder
        Dim lrw_Attach As DataRow
        Dim lsql As String
        Dim arrData() As String
        Try
            lds_Attach = New DataSet()
            ' The WHERE 1=2 query returns no rows, so FillSchema gets only the table structure and
            ' Update sends nothing but the new rows.
            lsql = "SELECT * FROM LinkEdFiles WHERE 1=2"
            lda_Attach = New OleDbDataAdapter(lsql, CType(Session("cnGlobal"), OleDbConnection))
            lda_Attach.FillSchema(lds_Attach, SchemaType.Source)

            lcb_Attach = New OleDbCommandBuilder(lda_Attach)
            ' The command builder derives the INSERT from the adapter's SELECT and the loaded
            ' schema.
            lda_Attach.InsertCommand = lcb_Attach.GetInsertCommand

            'Write the new row for all linked records should use the same link and project id.
            For Each lnd1 As TreeNode In TreeView1.Nodes
                ' Only two levels are walked, group nodes and their children, which matches the
                ' tree fp_FillTreeNode builds.
                For Each lnd As TreeNode In lnd1.ChildNodes
                    If lnd.Checked Then
                        arrData = lnd.Value.Split(Chr(254))
                        If arrData.Length > 0 Then
                            lrw_Attach = lds_Attach.Tables(0).NewRow()
                            lrw_Attach("LinkedFileID") = Guid.NewGuid
                            ' LinkedRecordID is set to the invoice number, the same value the
                            ' queries' anti-join looks up, which is what hides the saved files on
                            ' reload.
                            lrw_Attach("LinkedRecordID") = ViewState("IR_InvNum")
                            lrw_Attach("EntryType") = FileAttachmentEntryType.Invoice
                            lrw_Attach("FileURL") = arrData(0)
                            lrw_Attach("Description") = arrData(1)
                            lrw_Attach("EmployeeID") = arrData(2)
                            ' The local time is converted to UTC before it is stored.
                            lrw_Attach("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                            lds_Attach.Tables(0).Rows.Add(lrw_Attach)
                            ' The event log entry is written per row before Update runs, so
                            ' entries exist even if the later Update fails.
                            WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", Path.GetFileName(arrData(0)))
                        End If
                    End If
                Next
            Next

            ' Update sends one INSERT for each row added above; if no boxes were checked, nothing
            ' is sent.
            lda_Attach.Update(lds_Attach)

        Catch ex As Exception
            ' On failure the method exits without reloading, so the user's checked boxes stay as
            ' they were.
            fp_ShowError("Err_Save", "Unable to save the selected attachments.")
            Exit Sub
        End Try
        fp_FillTreeNode()
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        ' The script string includes its own script tags, and this overload does not add them.
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_SelectedLinkedDocuments), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub
End Class
