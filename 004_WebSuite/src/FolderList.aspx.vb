Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports BQAccounting
Imports System.IO
''' <summary>
''' Page showing a folder tree rooted at a folder named in the query string. On selection it sends
''' the chosen folder or file back to the opening window through an updateWin script and closes
''' itself.
''' </summary>
Public Class FolderList
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents LinkButton1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Query-string values are copied into the session so that postbacks and TreeNodePopulate
        ' callbacks, which may not carry them, can still read them. Appending "" turns a missing
        ' value into an empty string.
        Session("srcForm") = Request("frm") & ""
        Session("srcTextBox") = Request("txtBox") & ""
        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""
        Session("pSelFolder") = Request("SelFolder") & ""
        ' pIsAbsolutePath changes only when the request carries IsAbsolutePath, so a request
        ' without it keeps the session's earlier value. A value CBool cannot parse becomes False.
        If Request("IsAbsolutePath") <> "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath"))
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If
        If Session("pIsAbsolutePath") = True Then
            'Convert to nesscary as absolute path value from Client Script is not visible, also we can use relative file path in attachment
            Dim strPath As String = Server.MapPath(".")
            ' Only the drive part before the first "\" is kept. For example, "C:\inetpub\site"
            ' becomes "C:", so a RootFolder of "Data" becomes "C:\Data".
            strPath = strPath.Substring(0, strPath.IndexOf("\"))
            Session("pRootFolder") = strPath & "\" & Session("pRootFolder")
            'Global Settings browses from the folder of its log or file attachment path, or from the site's folder while that path is not set; no other root is listed
            If Not (ff_IsInFolder(Session("pRootFolder"), Server.MapPath(".")) OrElse ff_IsInFolder(Session("pRootFolder"), ff_SettingFolder("LogPath")) OrElse ff_IsInFolder(Session("pRootFolder"), ff_SettingFolder("FileAttachmentPath"))) Then
                ' With an empty root, Directory.GetDirectories("") throws, so the tree shows only
                ' the root node and an error node. ff_IsInFolder also rejects every path, so nodes
                ' populate nothing.
                Session("pRootFolder") = ""
            End If
        Else
            ' The keywords REPORTS and INVOICES match in any case and map to paths already held in
            ' the session. Any other value is resolved under the page's own folder.
            If Session("pRootFolder").ToString.ToUpper = "REPORTS" Then
                Session("pRootFolder") = Session("ReportsPath")
            ElseIf Session("pRootFolder").ToString.ToUpper = "INVOICES" Then
                Session("pRootFolder") = Session("InvoicesPath")
            Else
                Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
            End If
        End If

        ' The tree is built only on the first request. On postbacks the TreeView brings its nodes
        ' back from view state.
        If Page.IsPostBack = False Then
            fp_subFillReportGrps(Session("pRootFolder"))
            If Session("pSelFolder") <> "" Then
                Try
                    ' The search text is the root's drive, then "\", then SelFolder. With root
                    ' "C:\Data", a SelFolder of "Data/Logs" yields "C:\Data/Logs", which matches a
                    ' child ValuePath. If nothing matches, GetNode returns Nothing and the
                    ' exception from Select is caught, so no node is selected.
                    GetNode(Session("pRootFolder").Substring(0, Session("pRootFolder").IndexOf("\")) & "\" & Session("pSelFolder"), tv.Nodes).Select()
                Catch ex As Exception
                Finally
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search by ValuePath. Each visited node is expanded so the match stays visible. A
    ''' branch is collapsed again once it yields no match, and Nothing is returned when no node
    ''' matches.
    ''' </summary>
    Private Function GetNode(ByVal text As String, _
                       ByVal parentCollection As TreeNodeCollection) _
                       As TreeNode

        Dim FoundNode As TreeNode = Nothing
        For Each n As TreeNode In parentCollection
            n.Expand()
            If n.ValuePath = text Then
                FoundNode = n
            ElseIf n.ChildNodes.Count() > 0 Then
                FoundNode = GetNode(text, n.ChildNodes)
            End If
            If FoundNode IsNot Nothing Then Exit For
            n.CollapseAll()
        Next
        Return FoundNode
    End Function

    ''' <summary>
    ''' Builds one root node and a lazily populated child for each immediate subfolder of
    ''' strReportDir. No files are listed at this level.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        Dim resultstr As String
        Dim allresults() As String

        Dim nd As New TreeNode
        Dim subnd As TreeNode
        tv.Nodes.Clear()
        ' Value is not set, so it defaults to Text, the full root path. That path then begins
        ' every ValuePath, and both the populate and selection handlers rely on it.
        nd.Text = Session("pRootFolder")
        nd.SelectAction = TreeNodeSelectAction.SelectExpand
        tv.Nodes.Add(nd)
        Try
            allresults = Directory.GetDirectories(strReportDir)
            For Each resultstr In allresults
                subnd = New TreeNode
                subnd.SelectAction = TreeNodeSelectAction.SelectExpand
                subnd.Text = Path.GetFileName(resultstr)
                subnd.Value = Path.GetFileName(resultstr)
                subnd.Expanded = False
                subnd.PopulateOnDemand = True
                nd.ChildNodes.Add(subnd)
            Next
        Catch ex As Exception
            ' A missing or unreadable folder adds an error node instead of failing the page.
            AddErrorNode(nd)
        End Try
        ' For the Statements caller, the same root node, with the subfolder children already
        ' attached, is re-added as "Reports". Its value is the last segment of ReportsPath, so
        ' ValuePaths look like "Reports/Sub".
        If Session("srcForm") = "Statements" Then
            Session("pRootFolder") = Session("ReportsPath")
            tv.Nodes.Clear()
            nd.Text = "Reports"
            nd.Value = Path.GetFileName(Session("ReportsPath"))
            nd.SelectAction = TreeNodeSelectAction.SelectExpand
            tv.Nodes.Add(nd)
        End If
    End Sub

    Protected Sub tv_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.PreRender

    End Sub

    ''' <summary>
    ''' Turns the selected ValuePath into a path string and registers a script that passes it and
    ''' the caller's text box id to updateWin.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged
        Dim nodvalue As String
        Dim tmpstr As String

        Dim nd As TreeNode
        nd = tv.SelectedNode

        If Session("pIsAbsolutePath") = True Then
            nodvalue = nd.ValuePath
            ' For example, "C:\Data/Logs" becomes "C:\Data\Logs". Collapsing "\\" handles a root
            ' that ends in "\", so "C:\/x" becomes "C:\x".
            nodvalue = nodvalue.Replace("/", "\")
            nodvalue = nodvalue.Replace("\\", "\")
            ' Escapes quotes and backslashes so the value fits inside the single-quoted JavaScript
            ' literal.
            nodvalue = HttpUtility.JavaScriptStringEncode(nodvalue)
            tmpstr = "<script language=Javascript> updateWin('" & nodvalue & "','"
            tmpstr = tmpstr & HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "');window.close(); </script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", tmpstr)
        Else
            nodvalue = nd.ValuePath
            ' The value is cut after the last "\" and then after the first "/", giving a path
            ' relative to the root. For example, "C:\site\Reports/Sub/a.pdf" becomes
            ' "Reports/Sub/a.pdf", then "Sub/a.pdf", then "Sub\a.pdf".
            nodvalue = nodvalue.Substring(nodvalue.LastIndexOf("\") + 1)
            nodvalue = nodvalue.Substring(nodvalue.IndexOf("/") + 1)
            nodvalue = nodvalue.Replace("/", "\")
            nodvalue = HttpUtility.JavaScriptStringEncode(nodvalue)
            tmpstr = "<script language=Javascript> updateWin('" & nodvalue & "','"
            tmpstr = tmpstr & HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "');window.close(); </script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", tmpstr)
            ' A second script also tries the opener's RefreshOpener and ignores any error from it.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        End If

    End Sub

    ''' <summary>
    ''' Fills a node the first time it is expanded. In File mode it adds matching files and then
    ''' subfolders; in Folder mode it adds subfolders only. Each added folder populates on demand in
    ''' turn.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tv.TreeNodePopulate
        Dim Node As New TreeNode
        Try
            Dim subNode, subNode1 As TreeNode
            Dim strpath As String
            Dim resFile As String, resDir As String, localFolder As String

            Node = e.Node
            If Session("pSelMode") = "File" Then
                If Session("pIsAbsolutePath") = False Then
                    ' In relative mode, the text up to the first "/" is dropped and the rest is
                    ' placed under pRootFolder. For example, "Reports/Sub" under root "D:\R" gives
                    ' "D:\R\Sub".
                    strpath = Session("pRootFolder") & "\" & e.Node.ValuePath.Substring(e.Node.ValuePath.IndexOf("/") + 1).Replace("/", "\")
                Else
                    strpath = e.Node.ValuePath
                    strpath = strpath.Replace("/", "\")
                    strpath = strpath.Replace("\\", "\")
                End If
                ' Listing happens only for an existing folder inside pRootFolder. Any other path
                ' leaves the node empty.
                If Directory.Exists(strpath) AndAlso ff_IsInFolder(strpath, Session("pRootFolder")) Then
                    ' The file type becomes a wildcard, so "pdf" gives "*.pdf".
                    For Each resFile In Directory.GetFiles(strpath & "\", "*." & Session("pFileType"))
                        localFolder = resFile
                        subNode = New TreeNode
                        subNode.SelectAction = TreeNodeSelectAction.Select
                        subNode.Text = Path.GetFileName(resFile)
                        subNode.Value = Path.GetFileName(resFile)
                        Node.ChildNodes.Add(subNode)
                    Next
                    For Each resDir In Directory.GetDirectories(strpath)
                        localFolder = resDir
                        subNode1 = New TreeNode
                        subNode1.SelectAction = TreeNodeSelectAction.Select
                        subNode1.Text = Path.GetFileName(localFolder)
                        subNode1.Value = Path.GetFileName(localFolder)
                        subNode1.PopulateOnDemand = True
                        Node.ChildNodes.Add(subNode1)
                    Next
                End If
            ElseIf Session("pSelMode") = "Folder" Then
                strpath = e.Node.ValuePath
                strpath = strpath.Replace("/", "\")
                strpath = strpath.Replace("\\", "\")
                If Directory.Exists(strpath) AndAlso ff_IsInFolder(strpath, Session("pRootFolder")) Then
                    For Each resDir In Directory.GetDirectories(strpath)
                        localFolder = resDir
                        subNode1 = New TreeNode
                        subNode1.SelectAction = TreeNodeSelectAction.SelectExpand
                        subNode1.Text = Path.GetFileName(localFolder)
                        subNode1.Value = Path.GetFileName(localFolder)
                        subNode1.PopulateOnDemand = True
                        Node.ChildNodes.Add(subNode1)
                    Next
                End If

            End If

        Catch x As Exception
            ' Any failure while reading adds an error node under the node being expanded.
            AddErrorNode(Node)
        End Try
    End Sub

    'True when pPath is the folder pFolder or lies in it, both taken as full paths
    Private Function ff_IsInFolder(ByVal pPath As String, ByVal pFolder As String) As Boolean
        If pFolder = "" Then Return False
        ' A "\" is appended before comparing, so "C:\Data2" is not taken as lying in "C:\Data".
        ' GetFullPath resolves ".." segments first, and the comparison ignores case.
        Return Path.GetFullPath(pPath & "\").StartsWith(Path.GetFullPath(pFolder & "\"), StringComparison.OrdinalIgnoreCase)
    End Function

    'The folder Global Settings opens this list on for one of its path settings: the setting up to its last "\"
    Private Function ff_SettingFolder(ByVal pKeyName As String) As String
        ' Reads the setting from the APPSETTINGS section at the session's settings path. An empty
        ' setting gives "", which ff_IsInFolder rejects. "D:\Logs\app.log" gives "D:\Logs".
        Dim strSetting As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", pKeyName, Session("gs_SettingPath"))
        If strSetting = "" Then Return ""
        Return Path.GetDirectoryName(strSetting) & ""
    End Function

    Private Sub AddErrorNode(ByVal parent As TreeNode)
        ' SelectAction None keeps the error node from raising the selection handler.
        Dim errNode As New TreeNode("Folder could not be read.")
        errNode.SelectAction = TreeNodeSelectAction.None
        parent.ChildNodes.Add(errNode)
    End Sub
End Class
