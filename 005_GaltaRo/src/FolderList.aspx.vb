Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.IO
Imports System.Security.principal
Imports System.Security.permissions
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Popup page that shows a folder tree under a root chosen from query parameters and, when a node
''' is picked, passes its path to the page script updateWin and closes the window; settings survive
''' postbacks only through the Session keys prefixed "p" and "src".
''' </summary>
Public Class FolderList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'frm= (buscQty, txtPickerPicker from Statements.aspx)
        'FileType= "rpt" or "txt"
        'SelMode= "File", "Folder"
        'SelFolder= "HO"
        Session("srcForm") = Request("frm") & ""
        ' Appending "" turns a missing query parameter into an empty string, so the later
        ' comparisons and Substring calls never get Nothing.
        Session("srcTextBox") = Request("txtBox") & ""
        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""
        Session("pSelFolder") = Request("SelFolder") & ""
        ' IsAbsolutePath is only overwritten when it is sent, so a value from an earlier request
        ' stays in Session; text that CBool cannot parse becomes False.
        If Not Request("IsAbsolutePath") = "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath"))
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If
        If Session("pIsAbsolutePath") = True Then
            ' Keeps only the drive of the site folder, e.g. "C:\inetpub\site" gives "C:", so
            ' RootFolder "Data\Logs" becomes "C:\Data\Logs".
            Dim strCurrFolder As String = Server.MapPath(".") : strCurrFolder = strCurrFolder.Substring(0, strCurrFolder.IndexOf("\"))
            Session("pRootFolder") = strCurrFolder & "\" & Session("pRootFolder")
            'Global Settings browses from the folder of its log or file attachment path, or from the site's folder while that path is not set; no other root is listed
            If Not (ff_IsInFolder(Session("pRootFolder"), Server.MapPath(".")) OrElse ff_IsInFolder(Session("pRootFolder"), ff_SettingFolder("LogPath")) OrElse ff_IsInFolder(Session("pRootFolder"), ff_SettingFolder("FileAttachmentPath"))) Then
                ' With an empty root, listing fails and is swallowed, and ff_IsInFolder rejects
                ' every path, so the tree shows only an empty root node.
                Session("pRootFolder") = ""
            End If
        Else
            ' "REPORTS" and "INVOICES" are matched case-insensitively and map to paths already
            ' stored in Session; any other value is resolved under the page's folder.
            If Session("pRootFolder").ToString.ToUpper = "REPORTS" Then
                Session("pRootFolder") = Session("ReportsPath")
            ElseIf Session("pRootFolder").ToString.ToUpper = "INVOICES" Then
                Session("pRootFolder") = Session("InvoicesPath")
            Else
                Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
            End If
        End If
        If Me.Page.IsPostBack = False Then
            fp_subFillReportGrps(Session("pRootFolder"))
            If Session("pSelFolder") <> "" Then
                Try
                    ' The target is the root's drive plus SelFolder, compared exactly with a
                    ' node's ValuePath, whose levels the code joins with "/"; a miss returns
                    ' Nothing, and the failing Select call is swallowed.
                    GetNode(Session("pRootFolder").Substring(0, Session("pRootFolder").IndexOf("\")) & "\" & Session("pSelFolder"), tv.Nodes).Select()
                Catch ex As Exception

                End Try
            End If
        End If


    End Sub

    ''' <summary>
    ''' Depth-first search by ValuePath that expands each node it visits, collapses subtrees that
    ''' did not hold the match, and returns Nothing when no node matches.
    ''' </summary>
    Private Function GetNode(ByVal text As String, ByVal parentCollection As System.Web.UI.WebControls.TreeNodeCollection) As System.Web.UI.WebControls.TreeNode
        Dim n As System.Web.UI.WebControls.TreeNode
        For Each n In parentCollection
            n.Expand()
            If (n.ValuePath = text) Then
                Return n
            ElseIf (n.ChildNodes.Count > 0) Then
                Dim m As System.Web.UI.WebControls.TreeNode
                m = GetNode(text, n.ChildNodes)
                If (Not (m Is Nothing)) Then
                    Return m
                End If
            End If
            ' Reached only when neither this node nor its descendants matched, so the tree ends up
            ' opened along the path to the found node alone.
            n.CollapseAll()
        Next
    End Function

    'sub to get the directory listing
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        Dim strfolder As String
        ' The root node gets no Value, so its Value is its Text, the full root path, and every
        ' ValuePath starts with that path.
        tv.Nodes.Clear()
        Dim Node1 As New TreeNode
        Node1.Text = Session("pRootFolder")
        Node1.SelectAction = TreeNodeSelectAction.SelectExpand
        tv.Nodes.Add(Node1)

        Dim strDirs() As String
        ' Only the first level is read here; the subfolders are marked PopulateOnDemand so
        ' tv_TreeNodePopulate lists their content when they are expanded, and a missing or empty
        ' folder leaves just the root.
        Try
            strDirs = Directory.GetDirectories(strReportDir)
            For Each strfolder In strDirs
                Dim tn As New TreeNode
                tn.SelectAction = TreeNodeSelectAction.SelectExpand
                tn.Text = strfolder.Substring(strfolder.LastIndexOf("\") + 1, strfolder.Length - (strfolder.LastIndexOf("\") + 1))
                tn.Value = strfolder.Substring(strfolder.LastIndexOf("\") + 1, strfolder.Length - (strfolder.LastIndexOf("\") + 1))
                tn.Expanded = False
                tn.PopulateOnDemand = True
                Node1.ChildNodes.Add(tn)
            Next
        Catch ex As Exception
        End Try
        ' For Statements the same root node, still holding the children read above, is re-added
        ' with text "Reports" and value the last segment of ReportsPath, e.g. "D:\App\Reports"
        ' gives "Reports".
        If Session("srcForm") = "Statements" Then
            Session("pRootFolder") = Session("ReportsPath")
            tv.Nodes.Clear()
            Node1.Text = "Reports"
            Node1.Value = Session("ReportsPath").Substring(Session("ReportsPath").LastIndexOf("\") + 1, Session("ReportsPath").Length - (Session("ReportsPath").LastIndexOf("\") + 1))
            Node1.SelectAction = TreeNodeSelectAction.SelectExpand
            tv.Nodes.Add(Node1)
        End If

    End Sub
    Protected Sub tv_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.PreRender
    End Sub
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged
        Dim tn As TreeNode = Me.tv.SelectedNode
        Dim strNode As String

        ' Absolute mode returns the full path: "C:\Data\Logs/Sub/a.txt" becomes
        ' "C:\Data\Logs\Sub\a.txt".
        If Session("pIsAbsolutePath") = True Then
            strNode = tn.ValuePath
            strNode = strNode.Replace("/", "\")
            strNode = strNode.Replace("\\", "\")
            strNode = HttpUtility.JavaScriptStringEncode(strNode)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & strNode & "','" & HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "');window.close(); </script>")
        Else
            strNode = tn.ValuePath
            ' Relative mode strips the root, e.g. "D:\App\Reports/Sub/x.rpt" gives
            ' "Reports/Sub/x.rpt", then "Sub/x.rpt", then "Sub\x.rpt".
            strNode = strNode.Substring(strNode.LastIndexOf("\") + 1)
            strNode = strNode.Substring(strNode.IndexOf("/") + 1)
            strNode = strNode.Replace("/", "\")
            strNode = HttpUtility.JavaScriptStringEncode(strNode)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & strNode & "','" & HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "');window.close(); </script>")
            ' A second key lets this block register beside the first; it also asks the opener to
            ' refresh and closes the window whether or not that call succeeds.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        End If


    End Sub
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles tv.TreeNodePopulate
        Try
            Dim tn As New TreeNode
            tn = e.Node
            Dim str As String

            If Session("pSelMode") = "File" Then
                If Session("pIsAbsolutePath") = False Then
                    ' The root's own value is cut at the first "/" and replaced by the root
                    ' folder, e.g. "D:\App\Reports/Sub" gives "D:\App\Reports\Sub".
                    str = Session("pRootFolder") & "\" & e.Node.ValuePath.Substring(e.Node.ValuePath.IndexOf("/") + 1).Replace("/", "\")
                Else
                    str = e.Node.ValuePath
                    str = str.Replace("/", "\")
                    str = str.Replace("\\", "\")
                End If
                ' Nothing is listed unless the folder exists and lies inside the current root.
                If Directory.Exists(str) AndAlso ff_IsInFolder(str, Session("pRootFolder")) Then
                    Dim strfile As String
                    ' Matching files come before subfolders; in File mode the subfolders use
                    ' Select, so picking one also fires tv_SelectedNodeChanged with its path.
                    For Each strfile In Directory.GetFiles(str & "\", "*." & Session("pFileType"))
                        Dim tn1 As New TreeNode
                        tn1.SelectAction = TreeNodeSelectAction.[Select]
                        tn1.Text = Path.GetFileName(strfile)
                        tn1.Value = Path.GetFileName(strfile)
                        tn.ChildNodes.Add(tn1)
                    Next
                    Dim strDir As String
                    For Each strDir In Directory.GetDirectories(str)
                        Dim tn1 As New TreeNode
                        tn1.SelectAction = TreeNodeSelectAction.[Select]
                        tn1.Text = Path.GetFileName(strDir)
                        tn1.Value = Path.GetFileName(strDir)
                        tn1.PopulateOnDemand = True
                        tn.ChildNodes.Add(tn1)
                    Next
                End If
            ElseIf Session("pSelMode") = "Folder" Then
                ' Folder mode always builds the directory from the full ValuePath, whichever path
                ' mode is set.
                str = e.Node.ValuePath
                str = str.Replace("/", "\")
                str = str.Replace("\\", "\")

                If Directory.Exists(str) AndAlso ff_IsInFolder(str, Session("pRootFolder")) Then
                    Dim strDir As String
                    For Each strDir In Directory.GetDirectories(str)
                        Dim tn1 As New TreeNode
                        tn1.SelectAction = TreeNodeSelectAction.SelectExpand
                        tn1.Text = Path.GetFileName(strDir)
                        tn1.Value = Path.GetFileName(strDir)
                        tn1.PopulateOnDemand = True
                        tn.ChildNodes.Add(tn1)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown unchanged.
            Throw
        End Try
    End Sub
    'True when pPath is the folder pFolder or lies in it, both taken as full paths
    Private Function ff_IsInFolder(ByVal pPath As String, ByVal pFolder As String) As Boolean
        If pFolder = "" Then Return False
        ' The trailing "\" keeps siblings apart: "C:\Data\Logs2\" does not start with
        ' "C:\Data\Logs\"; GetFullPath also resolves "..", so "C:\Data\Logs\..\x" is checked as
        ' "C:\Data\x\".
        Return Path.GetFullPath(pPath & "\").StartsWith(Path.GetFullPath(pFolder & "\"), StringComparison.OrdinalIgnoreCase)
    End Function
    'The folder Global Settings opens this list on for one of its path settings: the setting up to its last "\"
    Private Function ff_SettingFolder(ByVal pKeyName As String) As String
        Dim strSetting As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", pKeyName, Session("gs_SettingPath"))
        If strSetting = "" Then Return ""
        ' "D:\Logs\app.log" gives "D:\Logs"; a drive root yields Nothing, which & "" turns into
        ' "".
        Return Path.GetDirectoryName(strSetting) & ""
    End Function


End Class
