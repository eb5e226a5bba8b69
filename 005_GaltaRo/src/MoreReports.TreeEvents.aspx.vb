' Handles the report tree on the MoreReports page. tv_TreeNodePopulate fills a group node with its
' reports when the node is first expanded. The reports come either from .rpt files on disk (legacy
' view) or from the ReportList table. tv_SelectedNodeChanged turns a chosen report node into a
' backslash path, checks permissions, shows the name and loads the matching saved query. Both
' handlers read Session values such as Mode, ReportsPath, DBID and gs_UserID, and in HOST mode
' nodes under a "Custom Reports" or "Custom" parent map to a per-database folder. The
' chkLegacyView checkbox decides which source and which permission route both handlers take.
Imports System.Data.OleDb
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Ends early when nothing is selected, when a root or folder node is picked, or when the last
    ''' loaded report is picked again; otherwise it leaves the report's path in lblReportName and
    ''' loads its saved query.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged
        ' Mono also raises this event when the code clears the tree's selection: then no node is chosen.
        If tv.SelectedNode Is Nothing Then Exit Sub


        ' Nodes without a parent are top-level and are never reports, so nothing is loaded for
        ' them.
        If tv.SelectedNode.Parent Is Nothing Then
            Exit Sub
        End If

        If Session("Mode") = "HOST" Then
            ' In HOST mode the delete link is hidden on every selection and is shown again only
            ' for a custom report in the non-legacy view.
            lnkDeleteCustomReports.Visible = False
        End If

        gs_ReportDir = Session("ReportsPath")
        Dim ls_CurrentFile As String
        Dim lnode As TreeNode = tv.SelectedNode
        ls_CurrentFile = ""
        gp_cnGlobal(True)
        fp_SaveReportFilters()

        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Reports" Or tv.SelectedNode.Parent.Value = "Custom" Then
                ' Custom reports sit in a per-database subfolder, so DBID goes before the file
                ' name: a ValuePath of Root/Custom Reports/Daily.rpt with DBID 42 becomes
                ' /Root/Custom Reports/42/Daily.rpt.
                ls_CurrentFile = "/" & lnode.ValuePath.Remove(lnode.ValuePath.LastIndexOf("/") + 1) & Session("DBID") & "/" & tv.SelectedNode.Value
                lblReportName.Visible = False
                lblBQOnline_ReportName.Visible = True
                lblBQOnline_ReportName.Text = lnode.ValuePath.Replace("/", "\")
                ' IsCustomReport later picks the IsSystemFilter value used in the saved query
                ' lookup.
                ViewState("IsCustomReport") = True
            Else
                ls_CurrentFile = lnode.ValuePath
                lblReportName.Visible = True
                lblBQOnline_ReportName.Visible = False
                lblBQOnline_ReportName.Text = ""
                ViewState("IsCustomReport") = False
            End If
        Else
            ls_CurrentFile = lnode.ValuePath
            lblReportName.Visible = True
            lblBQOnline_ReportName.Visible = False
            lblBQOnline_ReportName.Text = ""
            ViewState("IsCustomReport") = False
        End If

        If ls_CurrentFile.ToLower.Contains(".rpt") = False Then 'if does not contain ".rpt" so that it doesn't set values only if it is a report file name
            ' Folder nodes have no .rpt in their path, so the label and FilterSettingReportName
            ' are cleared and nothing further runs.
            lblReportName.Text = ""
            ViewState("FilterSettingReportName") = Nothing
            Exit Sub
        End If


        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Reports" Or tv.SelectedNode.Parent.Value = "Custom" Then
                Try
                    ' Cuts everything before "Custom Reports": /Root/Custom Reports/42/Daily.rpt
                    ' becomes \Custom Reports/42/Daily.rpt, and after the slash swap below \Custom
                    ' Reports\42\Daily.rpt, whose index-3 segment is the file name.
                    ls_CurrentFile = "\" & ls_CurrentFile.Substring(ls_CurrentFile.IndexOf("Custom Reports"))
                Catch ex As Exception
                    ' Under a "Custom" parent IndexOf returns -1 and Substring throws, so this
                    ' path renames the folder instead and rebuilds the label without the DBID:
                    ' /Root/Custom/42/Daily.rpt gives /Root/Custom Reports/42/Daily.rpt and the
                    ' label /Root/Custom Reports/Daily.rpt.
                    ls_CurrentFile = ls_CurrentFile.Replace("Custom", "Custom Reports")
                    lblBQOnline_ReportName.Text = ls_CurrentFile.Remove(ls_CurrentFile.LastIndexOf(Session("DBID") & "" & "/")) & tv.SelectedNode.Value
                End Try
            Else
                ' Drops the first path segment: Root/Sales/Daily.rpt becomes /Sales/Daily.rpt, so
                ' after the slash swap Split index 2 is the file name.
                ls_CurrentFile = ls_CurrentFile.Substring(ls_CurrentFile.IndexOf("/"))
                lblBQOnline_ReportName.Text = ""
            End If
        Else
            ' Same trim as the HOST non-custom branch.
            ls_CurrentFile = ls_CurrentFile.Substring(ls_CurrentFile.IndexOf("/"))
            lblBQOnline_ReportName.Text = ""
        End If

        ' From here the path uses backslashes only, which every Split below relies on.
        ls_CurrentFile = ls_CurrentFile.Replace("/", "\")

        ' Picking the report already loaded only restores the label; security checks and query
        ' loading are skipped.
        If Session("LastSelectedReport") = ls_CurrentFile Then
            lblReportName.Text = Session("LastSelectedReport")
            Exit Sub
        End If

        If chkLegacyView.Checked Then
            'Security-----------------------------------------------------------------------------------------------
            ' If security is on and the user id is not supervisor then check for clearance else show the report
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Dim ls_SQLQuery As String = ""
                Dim ls_ReportFileName As String = ""
                Dim lo_SecurityReports As DataTable
                If Session("Mode") = "HOST" Then
                    If tv.SelectedNode.Parent.Value = "Custom Reports" Or tv.SelectedNode.Parent.Value = "Custom" Then
                        ' A ReportControl row for this user and file name denies access, so any
                        ' count above zero blocks the report.
                        ls_SQLQuery += "SELECT COUNT(EmployeeID) FROM ReportControl, ReportList " & _
                                             "WHERE  ReportList.ReportFileName ='" & ls_CurrentFile.Split("\")(3).Replace("'", "''") & "' " & _
                                             "AND ReportControl.ReportID=ReportList.ReportID " & _
                                             "AND ReportControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
                        ' Custom reports in host mode are checked against ReportControl only, without
                        ' consulting the template security table.
                        If CInt(gf_ExecuteQueryScalar(ls_SQLQuery, Session("cnGlobal"))) > 0 Then
                            Alert.Show("You do not have permission to access this Report.", "alert", False, "MID", "Alert Panel")
                            ' Deselecting the node lets a later click on the same report raise
                            ' SelectedNodeChanged again.
                            tv.SelectedNode.Selected = False
                            lblReportName.Text = ""
                            Exit Sub
                        End If
                        ' Skips the template security lookup, which only the non-custom reports go
                        ' through.
                        GoTo CheckPermissions
                    End If
                End If

                ' Index 2 is the file name in paths like \Sales\Daily.rpt.
                ls_ReportFileName = Path.GetFileName(Split(ls_CurrentFile, "\")(2))

                lo_SecurityReports = GetReportTemplateSecurity()

                If lo_SecurityReports IsNot Nothing Then
                    If lo_SecurityReports.Rows.Count > 0 Then
                        Dim Rows() As DataRow
                        ' If Select throws, it is treated as finding no rows, and the report is
                        ' then allowed.
                        Try
                            ' The leading % matches any stored ReportFileName ending in this name,
                            ' whatever folder prefix it has. Only the first match is checked, and
                            ' Allow = 0 denies.
                            Rows = lo_SecurityReports.Select("ReportFileName LIKE '%" & ls_ReportFileName.Replace("'", "''") & "'")
                            If Rows IsNot Nothing Then
                                If Rows.Length > 0 Then
                                    If Rows(0).Item("Allow") = 0 Then
                                        Alert.Show("You do not have permission to access this Report.", "alert", False, "MID", "Alert Panel")
                                        tv.SelectedNode.Selected = False
                                        lblReportName.Text = ""
                                        lo_SecurityReports = Nothing
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            'no rows
                        End Try
                    End If
                End If
                lo_SecurityReports = Nothing
            End If
CheckPermissions:
            ' Reached after a passed check and also when security is off or the user is
            ' SUPERVISOR; the label then holds a path such as \Sales\Daily.rpt.
            lblReportName.Text = ls_CurrentFile
        Else
            ' No permission check runs in this view, because tv_TreeNodePopulate already leaves
            ' out reports with a ReportControl row for the user under the same security condition.
            Dim ls_ViewStateGUI() As String = ls_CurrentFile.Split("\")
            If Session("Mode") = "HOST" Then
                If tv.SelectedNode.Parent.Value = "Custom Reports" Or tv.SelectedNode.Parent.Value = "Custom" Then

                    ' More than three segments means the custom form \Custom Reports\42\Daily.rpt,
                    ' where the last segment is the file.
                    If ls_ViewStateGUI.Length > 3 Then
                        lblReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports", "\" & ls_ViewStateGUI(ls_ViewStateGUI.Length - 1))
                    Else
                        lblReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports", "\" & ls_ViewStateGUI(2))
                    End If

                    ' Keeps only what follows gs_CustomReportsPath, so the label holds a relative
                    ' path.
                    lblReportName.Text = lblReportName.Text.Replace(Session("gs_CustomReportsPath"), "")

                    lnkDeleteCustomReports.Visible = True
                    GoTo l_GetFilter
                End If
            End If
            ' Same segment choice for standard reports, resolved under gs_ReportDir and then
            ' stripped of it.
            If ls_ViewStateGUI.Length > 3 Then
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", "\" & ls_ViewStateGUI(ls_ViewStateGUI.Length - 1))
            Else
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", "\" & ls_ViewStateGUI(2))
            End If
            lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
            GoTo l_GetFilter
        End If

l_GetFilter:
        ' Stored only once a report passes every check, so a blocked report is checked in full
        ' again on its next selection.
        Session("LastSelectedReport") = ls_CurrentFile
        fp_CheckForFavoriteReport("")
        fp_GetFilterListNET_v11(tv.ID)
        fp_ResetAll()
        Dim li_isSystemFilterValue As Integer
        ' Custom reports look up queries stored with IsSystemFilter 0; all others use -1, the
        ' value VB's True converts to.
        If ViewState("IsCustomReport") = True Then
            li_isSystemFilterValue = 0
        Else
            li_isSystemFilterValue = -1
        End If
        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Reports" Or tv.SelectedNode.Parent.Value = "Custom" Then
                ' Only this branch uses the IsCustomReport-based value; the other branches set -1
                ' again. The QueryID stored for this user and report file name is passed to
                ' fp_SetAll.
                fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=" & li_isSystemFilterValue _
                                                & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND QueryReport='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", _
                                                Session("cnGlobal")))
            Else
                li_isSystemFilterValue = -1
                fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=" & li_isSystemFilterValue _
                                                & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND QueryReport='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", _
                                                Session("cnGlobal")))
            End If
        Else
            li_isSystemFilterValue = -1
            fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=" & li_isSystemFilterValue _
                                            & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND QueryReport='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", _
                                            Session("cnGlobal")))
        End If
        fb_saveFilterSettings = True
        ' The name saved for filter settings is the node's trimmed value, which is the bare file
        ' name.
        ViewState("FilterSettingReportName") = tv.SelectedNode.Value.Trim
        'clear their favorite and memorized report trees so that a user cannot select an item in this tree and the 
        'previously selected item in the favorite or memorized trees from causing the page to get stuck in a loop on postback.
        If tvMemorized.SelectedNode IsNot Nothing Then
            tvMemorized.SelectedNode.Selected = False
        End If
        If tvFavorites.SelectedNode IsNot Nothing Then
            tvFavorites.SelectedNode.Selected = False
        End If
        fp_BuildSimilarReports("")
    End Sub


    ''' <summary>
    ''' Fills a group node's children when it is first expanded. Any exception is swallowed, so the
    ''' node keeps whatever children were added before it.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tv.TreeNodePopulate
        gs_ReportDir = Session("ReportsPath")
        Try
            If chkLegacyView.Checked Then
                Dim nd As New TreeNode
                ' nd refers to e.Node itself, so children added to nd appear under the node being
                ' expanded.
                nd = e.Node

                Dim ls_Folder As String = gs_ReportDir & "\" & e.Node.Value

                'If custom report folder then -->  custom reports folder is to be with DB name
                If Session("Mode") = "HOST" AndAlso ls_Folder.EndsWith("\Custom Reports") Then
                    ' HOST mode sends the Custom Reports group to that database's own subfolder,
                    ' for example gs_CustomReportsPath\Custom Reports\42 for DBID 42.
                    ' tv_SelectedNodeChanged builds its paths with the same layout.
                    ls_Folder = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                End If


                If Directory.Exists(ls_Folder) Then
                    ' A missing folder adds no children. Each node value is the bare file name,
                    ' and the selection handler rebuilds the full path from ValuePath.
                    For Each File As String In Directory.GetFiles(ls_Folder & "\", "*.rpt")
                        Dim newchild As New TreeNode
                        newchild.SelectAction = TreeNodeSelectAction.Select
                        newchild.Value = Path.GetFileName(File)

                        Dim ldr_FavRpts() As DataRow
                        If ViewState("fdt_SavedFilers") IsNot Nothing Then
                            ' A file is shown in bold when the saved-query table in ViewState has
                            ' a row whose QueryReport equals its name.
                            ldr_FavRpts = CType(ViewState("fdt_SavedFilers"), DataTable).Select("QueryReport='" & Path.GetFileName(File).Replace("'", "''") & "'")

                            If ldr_FavRpts.Length > 0 Then
                                newchild.Text = "<b>" & Path.GetFileName(File) & "</b>"
                            Else
                                newchild.Text = Path.GetFileName(File)
                            End If
                        Else
                            newchild.Text = Path.GetFileName(File)
                        End If

                        ' TEMPLATE.RPT, in any letter case, is never added; the check comes after
                        ' the text is set, so that node is simply dropped.
                        If newchild.Value.ToUpper = "TEMPLATE.RPT" Then Continue For

                        ' Report nodes are leaves and never raise this event themselves.
                        newchild.PopulateOnDemand = False
                        nd.ChildNodes.Add(newchild)
                    Next
                End If
            Else
                Dim lsSQL As String = ""
                Dim ldt_Reports As New DataTable

                If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsSQL = "SELECT ReportName,ReportFileName,ReportList.ReportID FROM ReportList LEFT JOIN  "
                    ' The LEFT JOIN with CTRL.ReportID IS NULL keeps only reports with no
                    ' ReportControl row for the user's ID or for a SettingName equal to gs_EmpNSS;
                    ' any such row hides the report.
                    lsSQL += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR SettingName='" & Replace(CStr(Session("gs_EmpNSS")), "'", "''") & "') CTRL ON ReportList.ReportID=CTRL.ReportID "
                    lsSQL += "WHERE CTRL.ReportID IS NULL AND (ReportGroup='" & gf_CleanString(e.Node.Value) & "' AND RIGHT(ReportFileName,4)='.rpt') "
                    lsSQL += " ORDER BY ReportName;"
                Else
                    lsSQL = "SELECT ReportName,ReportFileName,ReportID FROM ReportList WHERE ReportGroup='" & gf_CleanString(e.Node.Value) & "' AND RIGHT(ReportFileName,4)='.rpt' "
                    lsSQL += " ORDER BY ReportName;"
                End If

                ldt_Reports = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL, True)

                For lnx_Counter As Integer = 0 To ldt_Reports.Rows.Count - 1
                    Dim newchild As New TreeNode

                    newchild.PopulateOnDemand = False
                    ' Column order follows the SELECT: 0 is ReportName (shown), 1 is
                    ' ReportFileName (value, used to build the path), 2 is ReportID.
                    newchild.Value = ldt_Reports.Rows(lnx_Counter).Item(1).ToString()

                    ' An empty ReportID skips the saved-query lookup and shows the plain name.
                    If ldt_Reports.Rows(lnx_Counter).Item(2).ToString <> "" Then
                        Dim ldr_FavRpts() As DataRow
                        If ViewState("fdt_SavedFilers") IsNot Nothing Then
                            ' In this view a report is bold when a saved row has the same
                            ' ReportID.
                            ldr_FavRpts = CType(ViewState("fdt_SavedFilers"), DataTable).Select("ReportID='" & ldt_Reports.Rows(lnx_Counter).Item(2).ToString & "'")

                            If ldr_FavRpts.Length > 0 Then
                                newchild.Text = "<b>" & ldt_Reports.Rows(lnx_Counter).Item(0).ToString() & "</b>"
                            Else
                                newchild.Text = ldt_Reports.Rows(lnx_Counter).Item(0).ToString()
                            End If
                        Else
                            newchild.Text = ldt_Reports.Rows(lnx_Counter).Item(0).ToString()
                        End If
                    Else
                        newchild.Text = ldt_Reports.Rows(lnx_Counter).Item(0).ToString()
                    End If

                    e.Node.ChildNodes.Add(newchild)
                Next
                ldt_Reports = Nothing
            End If
            ' The style class applies to whichever node is selected in tv.
            tv.SelectedNodeStyle.CssClass = "CurrentReportGroup"
        Catch ex As Exception
            'no folders just ignore
        End Try
    End Sub

End Class
