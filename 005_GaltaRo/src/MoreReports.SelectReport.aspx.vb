' The code-behind for the report-center page. It loads the report, favorite and memorized-query
' lists into session and view state, and it selects a report picked from the search box. It also
' clears saved filters and sends the export and email buttons to one print routine. A search goes
' from txtFind_TextChanged to fp_selectReport. That routine resolves the file name, checks rights,
' sets the path labels, restores the saved filter, then calls fp_SelectTreeNode to highlight the
' report in the tree chosen by txtpnl (1 report list, 2 memorized queries, 3 favorites). The steps
' share Session("LastSelectedReport"), ViewState("FilterSettingReportName") and
' ViewState("IsCustomReport").
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web.UI
Imports CrystalDecisions.Web
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Script.Serialization

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs in Init, so the encryption mode is already set when view state is saved later in the
    ''' page life cycle.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' gp_HandleSessionTimeout keeps the session's connection strings and passwords in the view
        ' state, so it is always sent encrypted.
        ViewStateEncryptionMode = ViewStateEncryptionMode.Always
    End Sub

#Region "Saved filters Code in Report Center "


#Region "Save Filters DropDown on ReportCenter"
    ''' <summary>
    ''' Save filters for Drop down list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SetSavedFiltersDataTable()
        ' Fills four lists, one query each. An exception stops the rest, so lists stored before
        ' the failure get new data and later ones keep whatever they held.
        Try
            'Set data table of all system filters
            ViewState("fdt_SavedFilers") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", True)

            'Set data table of all reports of which user have rights
            Dim lvs_SQL As String = ""
            ' Each ID joins the file name and report name with " |. ", for example "Pay.rpt |.
            ' Monthly Payroll". The SQL provider concatenates with +. Other providers use & and
            ' repeat the expression in ORDER BY instead of the alias. Only file names ending in
            ' ".rpt" are listed.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' The license flag is compared as the string "False". When it matches, reports
                    ' in the "Accounts Payable" group are left out.
                    If Session("gb_HasAPLicense") = "False" Then
                        lvs_SQL = "SELECT ReportFileName + ' |. ' + ReportName AS ID , ReportID FROM ReportList WHERE RIGHT(ReportFileName,4)='.rpt' AND ReportGroup <> 'Accounts Payable' ORDER BY ID;"
                    Else
                        lvs_SQL = "SELECT ReportFileName + ' |. ' + ReportName AS ID , ReportID FROM ReportList WHERE RIGHT(ReportFileName,4)='.rpt' ORDER BY ID;"
                    End If
                Case Else
                    If Session("gb_HasAPLicense") = "False" Then
                        lvs_SQL = "SELECT ReportFileName  & "" |. ""  & ReportName AS ID , ReportID FROM ReportList WHERE RIGHT(ReportFileName,4)='.rpt' AND ReportGroup <> 'Accounts Payable' ORDER BY ReportFileName  & "" |. ""  & ReportName;"
                    Else
                        lvs_SQL = "SELECT ReportFileName  & "" |. ""  & ReportName AS ID , ReportID FROM ReportList WHERE RIGHT(ReportFileName,4)='.rpt' ORDER BY ReportFileName  & "" |. ""  & ReportName;"
                    End If
            End Select
            Session("ReportCenterReportListDT") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lvs_SQL, True)

            'Set reprot Favorites
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' With security on and a user other than SUPERVISOR, the LEFT JOIN with
                ' CTRL.ReportID IS NULL keeps only favorites that have no ReportControl row for
                ' this user or for the gs_EmpNSS setting. A ReportControl row therefore hides a
                ' report, the same way fp_selectReport treats it as a denial.
                lvs_SQL = "SELECT ReportFileName  + ' |. '  + ReportName AS ID , ReportList.ReportID FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID) "
                'In below Subquery , All Report-ID in given query
                '(0) MyReports=> Each Employee/user can have his/her own 'ReportID's (Favorites Reports)
                lvs_SQL += "LEFT JOIN " & _
                "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' OR SettingName='" & Replace(Session("gs_EmpNSS") & "", "'", "''") & "') CTRL " & _
                " ON ReportList.ReportID= CTRL.ReportID "
                lvs_SQL += " WHERE MyReports.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' AND CTRL.ReportID IS NULL;"
            Else
                ' With security off, or for SUPERVISOR, every MyReports row of the user is listed.
                lvs_SQL = "SELECT ReportFileName  + ' |. '  + ReportName AS ID , ReportList.ReportID FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID) "
                lvs_SQL += " WHERE MyReports.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';"
            End If
            Session("ReportCenterFavDT") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lvs_SQL, True)

            'Set the memoraied reports
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Memorized queries are non-system Query rows owned by the user or marked
                ' IsPrivate=0. Under security, reports with a ReportControl row are again
                ' excluded.
                lvs_SQL = "SELECT QueryName  + ' |. '  + ReportFileName AS ID , QueryID FROM (ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID) "
                lvs_SQL += "LEFT JOIN " & _
                "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' OR SettingName='" & Replace(Session("gs_EmpNSS") & "", "'", "''") & "') CTRL " & _
                " ON ReportList.ReportID= CTRL.ReportID "
                lvs_SQL += " WHERE IsSystemFilter=0 AND (Query.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' OR IsPrivate=0) AND CTRL.ReportID IS NULL ORDER BY QueryName  + ' |. '  + ReportFileName;"
            Else
                lvs_SQL = "SELECT QueryName  + ' |. '  + ReportFileName AS ID , QueryID FROM (ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID) "
                lvs_SQL += " WHERE IsSystemFilter=0 AND (Query.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' OR IsPrivate=0) ORDER BY QueryName  + ' |. '  + ReportFileName ;"
            End If
            Session("ReportCenterMemDT") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lvs_SQL, True)
        Catch ex As Exception
            ' Failures are reported to the user through the alert panel instead of being thrown.
            Alert.Show("The report lists could not be loaded: " & ex.Message, "alert", False, "MID", "Alert Panel")
        End Try
    End Sub

#End Region


#Region "Clear Filter Click Event"

    Private Sub lnkClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        fp_ClearReportFilters()
    End Sub

    ''' <summary>
    ''' lb_IsSystem matches the IsSystemFilter column: 0 for custom-report filters, -1 for system
    ''' ones. Nothing happens unless a report is currently shown in lblReportName.
    ''' </summary>
    Private Sub fp_ClearReportFilters()
        Dim lb_IsSystem As Integer
        If ViewState("IsCustomReport") = True Then lb_IsSystem = 0 Else lb_IsSystem = -1
        If lblReportName.Text <> "" Then
            fp_ResetAll()
            ' All field combos go back to "None" and both date combos to their first item, leaving
            ' the on-screen filter empty.
            cmbField3.SelectedValue = "None"
            cmbField4.SelectedValue = "None"
            cmbField5.SelectedValue = "None"
            cmbField6.SelectedValue = "None"
            cmbField7.SelectedValue = "None"
            cmbField8.SelectedValue = "None"

            cmbField1.SelectedValue = "None"
            cmbField2.SelectedValue = "None"

            cmbDate1.SelectedIndex = 0
            cmbDate2.SelectedIndex = 0

            ' The delete runs only while FilterSettingReportName holds a name, and fp_selectReport
            ' resets it at the start of each selection. Setting it to Nothing afterwards makes a
            ' second click skip the delete.
            If ViewState("FilterSettingReportName") IsNot Nothing Then
                Dim gs_SQL As String = "DELETE FROM Query WHERE QueryReport ='" & Replace(ViewState("FilterSettingReportName") & "", "'", "''") & "' AND  IsSystemFilter=" & lb_IsSystem & " AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), gs_SQL)
                ViewState("FilterSettingReportName") = Nothing
            End If
        End If
    End Sub

#End Region

#Region "Clear Saved Filter Click Event"


    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        fp_ClearAllReportFilters()
    End Sub


    ''' <summary>
    ''' Clears the current report first. It then deletes every filter row of the same kind for this
    ''' user, across all reports, not only the one shown.
    ''' </summary>
    Private Sub fp_ClearAllReportFilters()
        fp_ClearReportFilters()

        Dim lb_IsSystem As Integer
        If ViewState("IsCustomReport") = True Then lb_IsSystem = 0 Else lb_IsSystem = -1
        Dim gs_SQL As String = "DELETE FROM Query WHERE  IsSystemFilter=" & lb_IsSystem & " AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';"
        Dim li_Result As Integer = gf_ExecuteQuery(Session("cnGlobal"), gs_SQL)
        ' The confirmation script is registered only when gf_ExecuteQuery returns more than zero.
        If li_Result > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('All Saved filters deleted successfully.'); </script>")
        End If
        ViewState("FilterSettingReportName") = Nothing
    End Sub


#End Region

#Region "Find Text Box Handlers"

    Private Sub txtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        ' Blank input and the placeholder text "Search" are ignored. HiddenFind.Value carries the
        ' display name that goes with the typed file name.
        If txtFind.Text.Trim <> "" AndAlso txtFind.Text.Trim <> "Search" Then
            fp_selectReport(txtFind.Text.Trim, HiddenFind.Value, txtFind.ID)
        End If
    End Sub

#End Region

#Region "select report from search box or tree "

    ''' <summary>
    ''' pReportFileName is the .rpt file name, or a query name when the memorized panel is active.
    ''' pReportName is used only to build the similar-reports list.
    ''' </summary>
    Protected Sub fp_selectReport(ByVal pReportFileName As String, ByVal pReportName As String, Optional ByVal pSender As String = "")
        Try

            ' On the memorized panel, the typed value is a query name, so it is swapped for that
            ' query's QueryReport file name.
            If txtpnl.Value = 2 Then
                pReportFileName = gf_ExecuteQueryScalar("SELECT QueryReport FROM Query WHERE QueryName='" & Replace(pReportFileName, "'", "''") & "';", Session("cnGlobal"))
            End If
            ViewState("FilterSettingReportName") = Nothing
            Dim lvs_ReportFilename As String = pReportFileName
            gs_ReportDir = Session("ReportsPath")

            ' The check is case-insensitive. A value such as a group name without ".rpt" clears
            ' the label and stops.
            If Not lvs_ReportFilename.ToLower.Contains(".rpt") Then
                lblReportName.Text = ""
                Exit Sub

            End If

            ' Re-selecting the same report is skipped, except on the memorized panel, where
            ' different queries can point at the same report file.
            If Session("LastSelectedReport") = lvs_ReportFilename AndAlso txtpnl.Value <> 2 Then
                Exit Sub
            End If

            'for security
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Dim lvs_SQL As String = ""
                ' Counts ReportControl rows linking this user to the report. Any count other than
                ' "0" or empty blocks access, which matches the list queries that hide reports
                ' with such rows.
                lvs_SQL = "SELECT COUNT(EmployeeID) FROM ReportControl, ReportList " &
                          "WHERE  ReportList.ReportFileName ='" & Replace(lvs_ReportFilename, "'", "''") & "' AND ReportControl.ReportID=ReportList.ReportID AND ReportControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';"
                Dim lvs_Result As Object = gf_ExecuteQueryScalar(lvs_SQL, Session("cnGlobal"))
                If lvs_Result <> "0" And lvs_Result <> "" Then
                    Alert.Show("You do not have permission to access this Report.", "alert", False, "MID", "Alert Panel")
                    lblReportName.Text = ""
                    Exit Sub
                End If
            End If
            ' isSystemReport is compared as "0" below. A non-system report in HOST mode is looked
            ' up under the custom reports folder.
            Dim alvs_Result = gf_ExecuteQueryScalar("SELECT  isSystemReport  FROM  ReportList  WHERE  ReportFileName='" & Replace(lvs_ReportFilename, "'", "''") & "'", Session("cnGlobal"))

            'for HOSTED licenses using customReport dir as BQODB 

            If Session("Mode") = "HOST" AndAlso alvs_Result = "0" Then

                ' If GetCorrectPath returned "C:\CR\Custom Reports\17\Pay.rpt" with DBID 17, the
                ' Remove would cut at the backslash before "17", giving "C:\CR\Custom
                ' Reports\Pay.rpt". The visible HOST label shows that path without the root. The
                ' hidden lblReportName keeps the full relative path.
                lblBQOnline_ReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports" & "\", "\" & lvs_ReportFilename)
                Dim CorrectPathLabel As String = lblBQOnline_ReportName.Text
                Dim ExractPathLabel As String = lblBQOnline_ReportName.Text.Remove((lblBQOnline_ReportName.Text.LastIndexOf("\" & Session("DBID") & "") + 1)) & lvs_ReportFilename
                lblReportName.Visible = False
                lblBQOnline_ReportName.Visible = True
                lblBQOnline_ReportName.Text = ExractPathLabel.Replace(Session("gs_CustomReportsPath"), "")
                lblReportName.Text = CorrectPathLabel.Replace(Session("gs_CustomReportsPath"), "")

            Else

                ' Outside that case the roles are swapped. The hidden lblBQOnline_ReportName keeps
                ' the full path, and the visible label shows it relative to gs_ReportDir.
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", "\" & lvs_ReportFilename)
                lblReportName.Visible = True
                lblBQOnline_ReportName.Visible = False
                lblBQOnline_ReportName.Text = lblReportName.Text
                lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
            End If

            ' Remembered for the repeat-selection check above.
            Session("LastSelectedReport") = lvs_ReportFilename

            ViewState("lvs_ReportName") = lvs_ReportFilename
            '--------------------------------------------------
            fp_CheckForFavoriteReport("")
            'set all of the filters or none
            fp_GetFilterListNET_v11(pSender)

            ' Controls are reset before fp_SetAll, so the restored filter is applied to a clean
            ' form. The filter loaded is the user's system filter (-1) for this report. Only in
            ' HOST mode, with a tree node under "Custom Reports" or "Custom", is the user's own
            ' non-system filter (0) used.
            fp_ResetAll()
            If Session("Mode") = "HOST" Then 'In HOST mode only selected that report or filter that is owned by logged on user except default filter
                If Not tv.SelectedNode Is Nothing Then
                    If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                        fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=0 AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' AND QueryReport='" & Replace(lvs_ReportFilename, "'", "''") & "';", Session("cnGlobal")))
                    Else
                        fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' AND QueryReport='" & Replace(lvs_ReportFilename, "'", "''") & "';", Session("cnGlobal")))
                    End If
                Else
                    fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' AND QueryReport='" & Replace(lvs_ReportFilename, "'", "''") & "';", Session("cnGlobal")))
                End If

            Else
                fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' AND QueryReport='" & Replace(lvs_ReportFilename, "'", "''") & "';", Session("cnGlobal")))
            End If
            ' Every tree is deselected so that fp_SelectTreeNode leaves exactly one highlighted
            ' node.
            If Not tvMemorized.SelectedNode Is Nothing Then tvMemorized.SelectedNode.Selected = False
            If Not tvFavorites.SelectedNode Is Nothing Then tvFavorites.SelectedNode.Selected = False
            If Not tv.SelectedNode Is Nothing Then tv.SelectedNode.Selected = False

            ' From here the variable holds the display name for fp_BuildSimilarReports. The tree
            ' lookup still receives the file name.
            lvs_ReportFilename = pReportName

            fp_BuildSimilarReports(lvs_ReportFilename)


            fp_SelectTreeNode(pReportFileName)

        Catch ex As Exception
            Alert.Show("The report could not be selected: " & ex.Message, "alert", False, "MID", "Alert Panel")
        End Try
    End Sub

    Private Sub fp_SelectTreeNode(ByVal pReportFileName As String)
        Try

            Dim TreeViewMainNode As System.Web.UI.WebControls.TreeView
            ' txtpnl picks the tree: 2 memorized, 3 favorites, anything else the main report list.
            If txtpnl.Value = 2 Then
                'Case of memorized query
                TreeViewMainNode = Me.tvMemorized
            ElseIf txtpnl.Value = 3 Then
                'Case of favorite reports
                TreeViewMainNode = Me.tvFavorites
            Else
                'Case of report list
                TreeViewMainNode = Me.tv
            End If

            Dim StrMain As String = "", AncestorNodeValue As String = ""
            ' The main tree in non-legacy view uses value paths such as "Reports/Payroll/Pay.rpt".
            If txtpnl.Value = 1 AndAlso chkLegacyView.Checked = False Then
                '"Reports/" & gs_ReportGroupname & "/" & ReportfileName

                AncestorNodeValue = "Reports/"
                AncestorNodeValue += gf_ExecuteQueryScalar("SELECT ReportGroup FROM ReportList WHERE ReportFileName='" & Replace(pReportFileName, "'", "''") & "';", Session("cnGlobal"))
                AncestorNodeValue = AncestorNodeValue & "/" & pReportFileName
            ElseIf txtpnl.Value = 3 Then
                AncestorNodeValue = "Reports/"
                AncestorNodeValue = AncestorNodeValue & gf_ExecuteQueryScalar("SELECT ReportGroup FROM ReportList WHERE ReportFileName='" & Replace(pReportFileName, "'", "''") & "';", Session("cnGlobal")) & "/"
                AncestorNodeValue += gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & Replace(pReportFileName, "'", "''") & "';", Session("cnGlobal"))
                AncestorNodeValue = AncestorNodeValue & "\" & pReportFileName
            ElseIf txtpnl.Value = 2 Then
                AncestorNodeValue = "Reports/"

                Dim dt As New DataTable, con As OleDbConnection

                con = Session("cnGlobal")
                ' The query is found from the search box text, not from pReportFileName. If the
                ' query has no row, the tree is left untouched.
                dt = gf_GetDataTable2(con, "SELECT QueryID,MemorizedGroup FROM Query WHERE QueryName='" & Replace(txtFind.Text.Trim, "'", "''") & "';", True)
                If dt.Rows.Count > 0 Then
                    ' For a grouped query, the largest QueryID in that group is the parent node's
                    ' value. For non-Jet providers the IDs are converted to text first, so they
                    ' compare as strings ("9" ranks above "10").
                    If dt.Rows(0)("MemorizedGroup") & "" <> "" Then
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            AncestorNodeValue += gf_ExecuteQueryScalar("SELECT MAX(QueryID) FROM Query  WHERE MemorizedGroup='" & Replace(dt.Rows(0)("MemorizedGroup").ToString(), "'", "''") & "';", Session("cnGlobal")) & "/"
                        Else
                            AncestorNodeValue += gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),QueryID)) FROM Query  WHERE MemorizedGroup='" & Replace(dt.Rows(0)("MemorizedGroup").ToString(), "'", "''") & "';", Session("cnGlobal")) & "/"
                        End If

                    End If
                    AncestorNodeValue += dt.Rows(0)("QueryID").ToString
                Else
                    Exit Sub
                End If

                AncestorNodeValue = AncestorNodeValue & "\" & pReportFileName
            Else
                '/Reports + gs_ReportGroupName + "/" + ReportFileName
                AncestorNodeValue = Server.HtmlEncode("Reports" + lblReportName.Text.Trim().Replace("\", "/"))
            End If
            ' Collapses the tree, then walks each prefix of the path ("Reports",
            ' "Reports/Payroll", ...). Each level is selected and expanded, so the last one
            ' selected is the leaf. A segment that is not found ends the walk in the empty Catch.
            TreeViewMainNode.CollapseAll()
            For Each Str As String In AncestorNodeValue.Split("/")
                Dim node As TreeNode = TreeViewMainNode.FindNode(StrMain + Str)
                node.Select()
                node.Expand()
                StrMain = StrMain + Str + "/"
            Next

            ' Sets the client-side variable gNode to true once the walk has finished.
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> gNode=true </script>")
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Clear countrol on navigate forword and backword on page"

    ''' <summary>
    ''' Clears the six session tables FilterComboTableAjax1 to FilterComboTableAjax6.
    ''' </summary>
    Private Sub fp_DisposeFilterSessions()
        Try
            Dim i As Integer
            For i = 1 To 6
                Session("FilterComboTableAjax" & i) = Nothing
            Next

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Export And Email Link Buttons Click Event"
    ''' <summary>
    ''' One handler serves ten buttons and maps each button ID to an export type. lnkPDF gives "PDF"
    ''' and lnkExportPDF gives "PDFEXPORT". An ID not listed does nothing.
    ''' </summary>
    Private Sub lnkPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPDF.Click, lnkExportPDF.Click, lnkExportExcel.Click, lnkExportWord.Click, lnkExportRTF.Click, lnkExportCSV.Click, lnkExportXML.Click, lnkEmailPDF.Click, lnkEmailExcel.Click, lnkEmailWord.Click
        Dim LinkButtonExportType As String = CType(sender, LinkButton).ID
        Select Case LinkButtonExportType.ToUpper
            Case Is = "LNKPDF"
                fp_ViewAsPDF_Click("PDF")
            Case Is = "LNKEXPORTEXCEL"
                fp_ViewAsPDF_Click("EXCEL")
            Case Is = "LNKEXPORTPDF"
                fp_ViewAsPDF_Click("PDFEXPORT")
            Case Is = "LNKEXPORTCSV"
                fp_ViewAsPDF_Click("CSV")
            Case Is = "LNKEXPORTRTF"
                fp_ViewAsPDF_Click("RTF")
            Case Is = "LNKEXPORTWORD"
                fp_ViewAsPDF_Click("DOC")
            Case Is = "LNKEXPORTXML"
                fp_ViewAsPDF_Click("XML")
            Case Is = "LNKEMAILPDF"
                fp_ViewAsPDF_Click("EMAILPDF")
            Case Is = "LNKEMAILEXCEL"
                fp_ViewAsPDF_Click("EMAILEXCEL")
            Case Is = "LNKEMAILWORD"
                fp_ViewAsPDF_Click("EMAILWORD")
        End Select

    End Sub

    ''' <summary>
    ''' The chosen type is kept in ViewState("ViewAs") before fp_Print runs, so it is still known on
    ''' later postbacks.
    ''' </summary>
    Private Sub fp_ViewAsPDF_Click(ByVal pExportType As String)
        ViewState("ViewAs") = pExportType

        fp_Print(pExportType)
    End Sub
#End Region

#End Region

End Class
