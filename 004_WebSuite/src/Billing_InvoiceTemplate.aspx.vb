' Serves a popup page that shows invoice template files (.rpc) as a tree of folders under the
' session's invoice path and returns the chosen file to the window that opened it. On first load,
' Page_Load builds the tree through fp_subFillReportGrps and preselects the folder and file named
' in the query string. Other folders are filled only when expanded, through tv_TreeNodePopulate.
' Selecting a file sets the preview image path, and the Ok and assign links call
' fp_AssignSelectedtemplate, which emits script that writes "folder\file" into an opener textbox
' and closes the popup. In HOST mode a "Custom Invoices" folder comes from a separate session path
' with a per-DBID subfolder, is written back as the [[CIOP]] token, and can have files added or
' deleted.
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports VB = Microsoft.VisualBasic

Partial Class Billing_InvoiceTemplate
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds no value between requests: every method that uses it first reloads it from
    ''' Session("InvoicesPath").
    ''' </summary>
    Dim fs_InvoiceDir As String = ""

#Region "Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsPostBack = False Then

            ' HOST mode may add and delete custom invoices, so its folder name is turned back from
            ' the [[CIOP]] token that fp_AssignSelectedtemplate writes for custom files. In other
            ' modes the query value is stored as it comes.
            If Session("Mode") = "HOST" Then
                lnkAddInvoice.Visible = True
                lnkDeleteCustomInvoices.Visible = True

                If Not Request.QueryString("pInvoiceFolder") Is Nothing AndAlso Request.QueryString("pInvoiceFolder") <> "" Then
                    ViewState("FolderName") = Request.QueryString("pInvoiceFolder").ToString.Replace("[[CIOP]]", "Custom Invoices")
                End If

            Else
                ViewState("CallingPage") = Request.QueryString("pCallingPage")
                ViewState("FolderName") = Request.QueryString("pInvoiceFolder")
                lnkAddInvoice.Visible = False
                lnkDeleteCustomInvoices.Visible = False
            End If

            fp_AddAttributes()

            ' The file name arrives URL-encoded. fp_CustomTreeNodePopulate compares it without
            ' regard to case to preselect the matching file node.
            ViewState("FileName") = HttpUtility.UrlDecode(Request.QueryString("pInvoiceFile"))
            fp_subFillReportGrps()
        End If
        ' The string "true" is converted to Boolean by VB. The setting is applied on every
        ' request, postbacks included.
        Page.MaintainScrollPositionOnPostBack = "true"
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub
    ''' <summary>
    ''' The assign handlers differ only in the opener textbox they target; fp_AssignSelectedtemplate
    ''' picks it from the key passed here.
    ''' </summary>
    Private Sub lnkAssignToStandard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssignToStandard.Click
        fp_AssignSelectedtemplate("ASSIGN_TO_STANDARD")
    End Sub

    Private Sub lnkAssignToManual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssignToManual.Click
        fp_AssignSelectedtemplate("ASSIGN_TO_MANUAL")
    End Sub

    Private Sub lnkAssignToJoint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssignToJoint.Click
        fp_AssignSelectedtemplate("ASSIGN_TO_JOINT")
    End Sub

    Private Sub lnkDeleteCustomInvoices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDeleteCustomInvoices.Click
        fp_DeleteCustomInvoice()
    End Sub

    Private Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        fp_AssignSelectedtemplate("ASSIGN_TO_OPENER")
    End Sub
#End Region

#Region "TreeView"
    ''' <summary>
    ''' Rebuilds the whole tree from scratch: a root, one child per folder, and the files of the
    ''' preselected folder. fp_DeleteCustomInvoice also calls it to refresh after a deletion.
    ''' </summary>
    Private Sub fp_subFillReportGrps()
        fs_InvoiceDir = Session("InvoicesPath")
        tv.Nodes.Clear()
        Dim lo_RootNode As New TreeNode

        lo_RootNode.Text = "Invoices"
        ' The root value is the last segment of the invoice path. For "C:\Data\Invoices",
        ' LastIndexOf gives 7, so Substring(8, 16 - 8) returns "Invoices". A path with no
        ' backslash gives -1 and keeps the whole string. This value starts every node's ValuePath.
        lo_RootNode.Value = fs_InvoiceDir.Substring(fs_InvoiceDir.LastIndexOf("\") + 1, fs_InvoiceDir.Length - (fs_InvoiceDir.LastIndexOf("\") + 1))
        lo_RootNode.SelectAction = TreeNodeSelectAction.SelectExpand
        tv.Nodes.Add(lo_RootNode)

        Try
            Dim lo_InvoiceDirs As String = ""
            ' An exception anywhere in this block is caught and ignored, leaving only the nodes
            ' already added.
            Dim ls_Dirs As String() = IO.Directory.GetDirectories(fs_InvoiceDir)

            ' When custom invoices live under a different root, only its subfolders whose path
            ' ends with "Custom Invoices" are appended to the folder list.
            If Session("Mode") = "HOST" AndAlso Session("gs_CustomInvoicesPath") <> Session("InvoicesPath") Then
                Dim ls_lastFolder As String = Session("gs_CustomInvoicesPath")
                Dim ls_newDirs As String() = IO.Directory.GetDirectories(ls_lastFolder)

                For Each ls_dir As String In ls_newDirs
                    If ls_dir.EndsWith("Custom Invoices") Then
                        ' ReDim takes an upper bound, so passing the current count grows the array
                        ' by one. With 3 folders, ReDim (3) makes 4 slots and index 3 receives the
                        ' new folder.
                        ReDim Preserve ls_Dirs(ls_Dirs.Count)
                        ls_Dirs(ls_Dirs.Count - 1) = ls_dir
                    End If
                Next
            End If

            For Each lo_InvoiceDirs In ls_Dirs

                Dim lo_DirNode As New TreeNode
                lo_DirNode.SelectAction = TreeNodeSelectAction.SelectExpand
                lo_DirNode.Text = Path.GetFileName(lo_InvoiceDirs)
                lo_DirNode.Value = Path.GetFileName(lo_InvoiceDirs)
                lo_DirNode.Expanded = False
                ' Unmatched folders get a placeholder that raises TreeNodePopulate when expanded,
                ' so their files are listed only on demand.
                lo_DirNode.PopulateOnDemand = True
                lo_RootNode.ChildNodes.Add(lo_DirNode)

                ' In HOST mode FolderName already reads "Custom Invoices", so a returned [[CIOP]]
                ' value matches the custom folder here.
                If ViewState("FolderName") = Path.GetFileName(lo_InvoiceDirs) Then
                    lo_DirNode.Selected = True
                    ' fp_CustomTreeNodePopulate reads tv.SelectedNode, so Selected must be set
                    ' first. Turning PopulateOnDemand off afterwards stops TreeNodePopulate from
                    ' adding the files a second time.
                    fp_CustomTreeNodePopulate()
                    lo_DirNode.Expanded = True
                    lo_DirNode.PopulateOnDemand = False
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Folder and root selections leave the preview unchanged; only paths containing ".rpc"
    ''' proceed.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tv.SelectedNodeChanged
        If tv.SelectedNode.ValuePath.Contains(".rpc") = False Then
            Exit Sub
        End If

        Dim ls_nodePath As String
        Dim lo_node As TreeNode = tv.SelectedNode
        ls_nodePath = lo_node.ValuePath
        ViewState("InvoiceTemplateName") = lo_node.Text


        ' The preview image sits beside the template with a .jpg extension. For example, ValuePath
        ' "Invoices/Standard/A.rpc" becomes "Invoices/Standard/A.jpg". Replace changes every
        ' ".rpc" in the path.
        ls_nodePath = ls_nodePath.Replace(".rpc", ".jpg")
        ' The info panel is shown only to HOST users for files inside the custom folder, matching
        ' what the delete link can act on.
        If Session("Mode") = "HOST" AndAlso tv.SelectedNode.Parent.Value = "Custom Invoices" Then
            divInfo.Style.Add("display", "block")
        Else
            divInfo.Style.Add("display", "none")
        End If

        hdnSelectedInvoiceImage.Value = Uri.EscapeUriString(ls_nodePath)
        txtFind.Text = ls_nodePath
    End Sub

    ''' <summary>
    ''' Fires when the client expands a folder node that still has PopulateOnDemand set. The
    ''' folder's .rpc files are added as selectable leaves.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(sender As Object, e As TreeNodeEventArgs) Handles tv.TreeNodePopulate
        fs_InvoiceDir = Session("InvoicesPath")
        Try
            Dim lo_parentNode As New TreeNode
            lo_parentNode = e.Node

            ' Folder nodes carry only the folder name, so the disk path is rebuilt from the
            ' session root. In HOST mode the custom folder is redirected to its per-DBID subfolder
            ' under the custom path.
            Dim ls_DirPath As String = fs_InvoiceDir & "\" & e.Node.Text
            If Session("Mode") = "HOST" Then
                If ls_DirPath.EndsWith("\Custom Invoices") Then
                    ls_DirPath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                    divInfo.Style.Add("display", "block")
                Else
                    divInfo.Style.Add("display", "none")
                End If
            End If

            If System.IO.Directory.Exists(ls_DirPath) Then
                ' Only *.rpc files are listed. The .jpg previews in the same folder are not shown
                ' as nodes.
                For Each ls_file As String In System.IO.Directory.GetFiles(ls_DirPath & "\", "*.rpc")
                    Dim lo_DirNode As New TreeNode
                    lo_DirNode.SelectAction = TreeNodeSelectAction.Select
                    lo_DirNode.Text = Path.GetFileName(ls_file)
                    lo_DirNode.PopulateOnDemand = False
                    lo_parentNode.ChildNodes.Add(lo_DirNode)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected custom template from the per-DBID custom folder, shows a confirmation
    ''' script, and rebuilds the tree. Outside HOST mode it only rebuilds the tree.
    ''' </summary>
    Private Sub fp_DeleteCustomInvoice()
        Dim ls_InvoicePath As String = String.Empty
        Dim ls_InvoiceImagePath As String = String.Empty
        Try
            If Session("Mode") = "HOST" Then
                If ViewState("InvoiceTemplateName") IsNot Nothing Then
                    ' Path.GetFileName keeps only the file name from the stored node text, so the
                    ' delete path always stays inside this DBID's custom folder.
                    ls_InvoicePath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID") & "\" & Path.GetFileName(ViewState("InvoiceTemplateName").ToString())
                End If

                ' With no template selected the path stays empty, and File.Exists returns False
                ' for it, so nothing is deleted.
                If System.IO.File.Exists(ls_InvoicePath) = True Then
                    System.IO.File.Delete(ls_InvoicePath)
                End If

                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Custom Invoice deleted successfully','MID'); </script>")
            End If
            ' The rebuild reuses the FolderName and FileName kept in ViewState, so the same folder
            ' is reopened after the deletion.
            fp_subFillReportGrps()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the add link open the upload page in a small popup instead of posting back; the
    ''' trailing "return false" cancels the link's own postback.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Dim ls_onClick As String = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?Source=GlobalSettings&Type=" & CStr(22) & "'"
        ls_onClick += ",'FileUpload',"
        ls_onClick += "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
        ls_onClick += "Height = 225 '); Nwnd.focus();return false;"

        lnkAddInvoice.Attributes.Add("onclick", ls_onClick)
    End Sub

    ''' <summary>
    ''' Fills the node selected by fp_subFillReportGrps with its .rpc files, selects the file
    ''' matching ViewState("FileName"), and sets the preview path for it.
    ''' </summary>
    Protected Sub fp_CustomTreeNodePopulate()
        fs_InvoiceDir = Session("InvoicesPath")
        Try
            Dim lo_parentNode As New TreeNode
            lo_parentNode = tv.SelectedNode

            Dim ls_DirPath As String = fs_InvoiceDir & "\" & tv.SelectedNode.Text
            Dim ls_ImagePath As String

            If Session("Mode") = "HOST" AndAlso ls_DirPath.EndsWith("\Custom Invoices") Then
                ls_DirPath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
            End If

            If System.IO.Directory.Exists(ls_DirPath) Then
                For Each ls_file As String In System.IO.Directory.GetFiles(ls_DirPath & "\", "*.rpc")
                    Dim lo_DirNode As New TreeNode
                    lo_DirNode.SelectAction = TreeNodeSelectAction.Select
                    lo_DirNode.Text = Path.GetFileName(ls_file)
                    lo_DirNode.Value = Path.GetFileName(ls_file)
                    lo_DirNode.PopulateOnDemand = False
                    lo_parentNode.ChildNodes.Add(lo_DirNode)

                    ' A missing or empty FileName fails the first test, so ToString is never
                    ' called on Nothing.
                    If ViewState("FileName") <> "" AndAlso ViewState("FileName").ToString.ToLower = Path.GetFileName(ls_file).ToString.ToLower Then
                        lo_DirNode.Selected = True

                        If ls_DirPath.Contains("\Custom Invoices") Then
                            divInfo.Style.Add("display", "block")
                            ls_ImagePath = lo_DirNode.ValuePath
                            ' Custom files are stored one level deeper under the DBID folder than
                            ' the tree shows. The ValuePath "Invoices/Custom Invoices/A.rpc"
                            ' therefore becomes "Invoices/Custom Invoices/<DBID>/A.rpc", and the
                            ' .rpc extension is kept.
                            hdnSelectedInvoiceImage.Value = ls_ImagePath.Replace("Custom Invoices", "Custom Invoices/" & Session("DBID"))
                        Else
                            divInfo.Style.Add("display", "none")
                            ' Standard previews get a "../" prefix and the .jpg extension, for
                            ' example "../Invoices/Standard/A.jpg".
                            hdnSelectedInvoiceImage.Value = "../" & lo_DirNode.ValuePath.Replace(".rpc", ".jpg")
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "User defined functions"
    ''' <summary>
    ''' Does nothing unless a file node (.rpc) is selected. Otherwise it registers script that sets
    ''' the opener textbox to "parent\file", calls the opener's GetCallingObject with that textbox
    ''' id, focuses it, and closes the popup. Errors in the script still close the window.
    ''' </summary>
    Protected Sub fp_AssignSelectedtemplate(ByVal AssignTo As String)
        If tv.SelectedNode IsNot Nothing Then
            Select Case AssignTo
                ' ASSIGN_TO_OPENER takes the textbox id from the pTextBox query value, encoded for
                ' a JavaScript string. The other keys use fixed ids.
                Case "ASSIGN_TO_OPENER"
                    If tv.SelectedNode.ValuePath.Contains(".rpc") Then
                        ' Custom files are written with the [[CIOP]] token instead of the folder
                        ' name, and Page_Load turns the token back when the page is reopened.
                        If tv.SelectedNode.Parent.Value <> "Custom Invoices" Then
                            ' "\\" in the VB literal becomes a single backslash once the script
                            ' runs, so the opener receives, for example, "Standard\A.rpc".
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{ var callingObject= window.opener.document.getElementById('" + HttpUtility.JavaScriptStringEncode(Request.QueryString("pTextBox")) + "');callingObject.value = '" + tv.SelectedNode.Parent.Value + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('" + HttpUtility.JavaScriptStringEncode(Request.QueryString("pTextBox")) + "');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        Else
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{var callingObject=window.opener.document.getElementById('" + HttpUtility.JavaScriptStringEncode(Request.QueryString("pTextBox")) + "');callingObject.value = '" + "[[CIOP]]" + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('" + HttpUtility.JavaScriptStringEncode(Request.QueryString("pTextBox")) + "');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        End If
                    End If
                Case "ASSIGN_TO_STANDARD"
                    If tv.SelectedNode.ValuePath.Contains(".rpc") Then
                        If tv.SelectedNode.Parent.Value <> "Custom Invoices" Then
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{ var callingObject= window.opener.document.getElementById('txtInvFile');callingObject.value = '" + tv.SelectedNode.Parent.Value + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('txtInvFile');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        Else
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{var callingObject=window.opener.document.getElementById('txtInvFile');callingObject.value = '" + "[[CIOP]]" + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('txtInvFile');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        End If
                    End If
                Case "ASSIGN_TO_JOINT"
                    If tv.SelectedNode.ValuePath.Contains(".rpc") Then
                        If tv.SelectedNode.Parent.Value <> "Custom Invoices" Then
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{ var callingObject= window.opener.document.getElementById('txtJointFile');callingObject.value = '" + tv.SelectedNode.Parent.Value + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('txtJointFile');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        Else
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{var callingObject=window.opener.document.getElementById('txtJointFile');callingObject.value = '" + "[[CIOP]]" + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('txtJointFile');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        End If
                    End If
                Case "ASSIGN_TO_MANUAL"
                    If tv.SelectedNode.ValuePath.Contains(".rpc") Then
                        If tv.SelectedNode.Parent.Value <> "Custom Invoices" Then
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{ var callingObject= window.opener.document.getElementById('txtMIFile');callingObject.value = '" + tv.SelectedNode.Parent.Value + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('txtMIFile');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        Else
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{var callingObject=window.opener.document.getElementById('txtMIFile');callingObject.value = '" + "[[CIOP]]" + "\\" + tv.SelectedNode.Value + "';window.opener.GetCallingObject('txtMIFile');callingObject.focus();window.close();}catch(e){window.close();};</script>")
                        End If
                    End If
            End Select
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Cancel sets the opener's hidden field, whose id comes from the query string, to 'false' and
    ''' closes the popup without assigning a template.
    ''' </summary>
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCancel.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript> try{window.opener.document.getElementById('" + HttpUtility.JavaScriptStringEncode(Request.QueryString("pHdn_ChkTemplateCahnge")) + "').value='false';window.close();}catch(e){window.close();};</script>")
    End Sub


End Class
