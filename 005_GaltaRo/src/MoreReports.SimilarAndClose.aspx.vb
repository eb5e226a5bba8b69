Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Data

Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Deletes the memorized report or group selected in tvMemorized, removes a deleted report's
    ''' rows from the cached session table, then rebuilds the tree and clears the report label.
    ''' </summary>
    Private Sub fp_DeleteQuery()
        Dim lrow As DataRow()
        Dim lCond As String

        ' A null selection or the root node (value "Reports") only shows a message, and nothing is
        ' deleted.
        If tvMemorized.SelectedNode Is Nothing OrElse tvMemorized.SelectedNode.Value = "Reports" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('You must select a report before attempting to delete.'); </script>")
        Else

            'perform the delete
            Dim lsNodeValue As String = tvMemorized.SelectedNode.Value
            lCond = ""

            ' Report nodes carry "QueryID\ReportFileName", as built in
            ' tvMemorized_TreeNodePopulate, so ".rpt" in the value marks one memorized report,
            ' deleted by the QueryID before the backslash. Group nodes lack it, and every Query
            ' row whose MemorizedGroup equals the node's text is deleted.
            If lsNodeValue.Contains(".rpt") Then
                lCond = "QueryID=" + "'" + gf_CleanString(lsNodeValue.Split("\")(0)) + "';"
            Else
                lCond = "MemorizedGroup=" + "'" + gf_CleanString(tvMemorized.SelectedNode.Text) + "';"
            End If

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM Query" + " WHERE " + lCond)

            'remove the row from the data table
            If lsNodeValue.Contains(".rpt") Then
                Dim row As DataRow
                ' The cached ReportCenterMemDT table is trimmed only for a single-report delete.
                ' Select returns a separate array, so removing rows from the table inside the loop
                ' does not disturb the iteration.
                lrow = CType(Session("ReportCenterMemDT"), DataTable).Select("QueryID='" + lsNodeValue.Split("\")(0) + "'")
                For Each row In lrow
                    CType(Session("ReportCenterMemDT"), DataTable).Rows.Remove(row)
                Next
            End If

            'rebuild the tree and clear the label
            fp_FillMemorizedReportTree()
            lblReportName.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The new legacy-view state is applied, the selected report label is cleared, and the checkbox
    ''' is saved so fp_GetLastUserInfo can restore it later.
    ''' </summary>
    Protected Sub chkLegacyView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLegacyView.CheckedChanged
        fp_CheckActiveView()
        lblReportName.Text = ""
        fp_SaveDisplaySettings()

    End Sub

    ''' <summary>
    ''' Fills an expanded memorized-group node with one child per query in that group whose report
    ''' file ends in ".rpt". Children are sorted by query name.
    ''' </summary>
    Protected Sub tvMemorized_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvMemorized.TreeNodePopulate
        'Purpose:
        '  Allows populating the tree one level at a time

        'Declare variables
        Dim i As Integer
        Dim lsSql As String = ""
        Dim node As TreeNode
        Dim ldt As New DataTable()

        'If security is on and the user is not a supervisor then restrict them to queries for reports that they have rights to view
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then


            ' The left join keeps every report and attaches a ReportControl row made for this user
            ' ID or gs_EmpNSS. Keeping only CTRL.ReportID IS NULL means any such row hides the
            ' report. A private query (IsPrivate=-1) appears only to the employee who owns it.
            lsSql = "SELECT QueryName,ReportName,ReportFileName,QueryID,ReportList.ReportID,"
            lsSql += "ReportGroup "
            lsSql += "FROM (ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID) LEFT JOIN "
            lsSql += " (SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Session("gs_UserID") & "' OR SettingName='" & Session("gs_EmpNSS") & "') CTRL "
            lsSql += " ON ReportList.ReportID= CTRL.ReportID "
            lsSql += " WHERE CTRL.ReportID IS NULL AND MemorizedGroup=" + "'" + gf_CleanString(e.Node.Text) + "'"
            lsSql += " AND RIGHT(ReportFileName,4)='.rpt' "
            lsSql += " AND ( IsPrivate=0 OR (Query.EmployeeID ='" & Session("gs_UserID") & "' AND IsPrivate=-1) ) "
            lsSql += " ORDER BY QueryName; "

        Else
            'Security is off or this is the supervisor
            lsSql = "SELECT QueryName,ReportName,ReportFileName,QueryID,ReportList.ReportID,"
            lsSql += "ReportGroup "
            lsSql += "FROM ReportList "

            ' Without security, or for a supervisor (matched in any case), every query in the
            ' group is listed, private ones included.
            lsSql += " INNER JOIN Query ON ReportList.ReportID=Query.ReportID "
            lsSql += "WHERE MemorizedGroup=" + "'" + gf_CleanString(e.Node.Text) + "'"

            lsSql += " AND RIGHT(ReportFileName,4)='.rpt' "
            lsSql += " ORDER BY QueryName;"

        End If

        ldt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSql, True)

        For i = 0 To ldt.Rows.Count - 1
            node = New TreeNode
            ' Columns are read by position: 0 QueryName, 1 ReportName, 2 ReportFileName, 3
            ' QueryID, 5 ReportGroup. Value becomes "QueryID\ReportFileName", for example
            ' "abc\Sales.rpt", which fp_DeleteQuery splits. ToolTip becomes
            ' "ReportGroup\ReportName", which fp_BuildSimilarReports splits.
            node.Value = CType(ldt.Rows(i).Item(3).ToString, String) + "\" + CType(ldt.Rows(i).Item(2).ToString, String)
            node.Text = CType(ldt.Rows(i).Item(0).ToString, String)
            node.ToolTip = CType(ldt.Rows(i).Item(5).ToString, String) + "\" + CType(ldt.Rows(i).Item(1).ToString, String)
            'Only load one level of nodes at a time
            node.PopulateOnDemand = False

            'add the child node
            e.Node.ChildNodes.Add(node)
        Next
        tvMemorized.SelectedNodeStyle.CssClass = "CurrentReportGroup"
        ldt = Nothing
    End Sub

    ''' <summary>
    ''' Fills a favorites group node with the user's MyReports entries whose ReportGroup equals the
    ''' node's value, limited to ".rpt" files and sorted by report name.
    ''' </summary>
    Protected Sub tvFavorites_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvFavorites.TreeNodePopulate
        'Purpose:
        '  Allows populating the tree one level at a time

        'Declare variables
        Dim i As Integer
        Dim lsSql As String = ""
        Dim node As TreeNode
        Dim ldt As New DataTable()

        'If security is on and the user is not a supervisor then restrict them to queries for reports that they have rights to view
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' The same ReportControl exclusion as the memorized tree applies here, plus the
            ' MyReports owner must be the current user.
            lsSql = "SELECT ReportName,ReportFileName,ReportList.ReportID "
            lsSql += "FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID) LEFT JOIN "
            lsSql += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Session("gs_UserID") & "' OR SettingName='" & Session("gs_EmpNSS") & "') CTRL "
            lsSql += " ON ReportList.ReportID= CTRL.ReportID "
            lsSql += "WHERE  MyReports.EmployeeID='" & Session("gs_UserID") & "'"
            lsSql += " AND CTRL.ReportID IS NULL AND (ReportGroup='" + gf_CleanString(e.Node.Value) + "'"
            lsSql += " AND RIGHT(ReportFileName,4)='.rpt') "
            lsSql += " ORDER BY ReportName;"
        Else
            lsSql = "SELECT ReportName,ReportFileName,ReportList.ReportID FROM ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID WHERE EmployeeID='" & Session("gs_UserID") & "' "
            lsSql += " AND ReportGroup='" + gf_CleanString(e.Node.Value) + "'"
            lsSql += " AND RIGHT(ReportFileName,4)='.rpt' "
            lsSql += " ORDER BY ReportName;"
        End If

        'Get all of the records in the data table
        ldt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSql, True)

        'Load the values into the tree
        For i = 0 To ldt.Rows.Count - 1
            node = New TreeNode
            ' Value is "ReportID\ReportFileName", with column 2 holding ReportID and column 1
            ' holding ReportFileName.
            node.Value = CType(ldt.Rows(i).Item(2).ToString, String) + "\" + CType(ldt.Rows(i).Item(1).ToString, String)
            node.Text = CType(ldt.Rows(i).Item(0).ToString, String)
            'Only load one level of nodes at a time
            node.PopulateOnDemand = False

            'add the child node
            e.Node.ChildNodes.Add(node)
        Next
        tvFavorites.SelectedNodeStyle.CssClass = "CurrentReportGroup"
    End Sub

    ''' <summary>
    ''' Ranks up to 20 other ".rpt" reports by how many words of the selected name they share, and
    ''' where. Each word found in a candidate scores 225 minus (word index + distance between its
    ''' position in the two names). Candidates must match some word or share the group. Any failure
    ''' is swallowed, so DataList1 keeps its previous contents.
    ''' </summary>
    Private Sub fp_BuildSimilarReports(Optional ByVal pReportName As String = "")
        Dim ldt As DataTable
        Dim lSQL As String
        Dim lSelect As String, lSelect2 As String
        Dim lsReportName As String
        Dim larrString() As String
        Dim lsConcat As String
        Dim lsGroup As String
        Dim lsReportIndex As String
        Dim lCnt As Integer
        Dim lWordCount As Integer

        Try
            lSQL = ""

            lsGroup = ""
            lsReportName = ""
            ' lWordCount is the TOP row limit, not a count of words.
            lWordCount = 20

            'set the report name from the parameter
            If pReportName <> "" Then
                lsReportName = pReportName
            Else
                'determine which tab is active in order to determine where to get report name/group from
                Select Case txtpnl.Value
                    ' The name and group come from the active tab's tree. Memorized nodes hold
                    ' "ReportGroup\ReportName" in their tooltip. The search tab (4) sets neither,
                    ' so the name stays empty.
                    Case 1
                        'Alphabetical tab active
                        lsReportName = tv.SelectedNode.Text
                        lsGroup = tv.SelectedNode.Parent.Text
                    Case 2
                        'Memorized tab active
                        lsReportName = tvMemorized.SelectedNode.ToolTip.Split("\")(1)
                        lsGroup = tvMemorized.SelectedNode.ToolTip.Split("\")(0)
                    Case 3
                        'Favorites tab active
                        lsReportName = tvFavorites.SelectedNode.Text
                        lsGroup = tvFavorites.SelectedNode.Parent.Text
                    Case 4
                        'Search tab active
                End Select
            End If

            ' Words are the cleaned, upper-cased name split on single spaces, so doubled spaces
            ' yield empty words.
            larrString = gf_CleanString(lsReportName.ToUpper).Split(" ")

            'loop through the words in the string and build the SQL string
            For lCnt = 0 To larrString.Length - 1
                lSelect = ""
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lSelect = "ABS(INSTR( UCASE (ReportName),'" + larrString(lCnt) + "') -INSTR( UCASE ('" + gf_CleanString(lsReportName) + "'),'" + larrString(lCnt) + "'))"

                    ' INSTR and CHARINDEX are 1-based and return 0 when the word is absent, which
                    ' scores 0. For "SALES SUMMARY" against "Monthly Sales Summary", SALES sits at
                    ' 9 and 1, scoring 225-(0+8)=217. SUMMARY sits at 15 and 7, scoring
                    ' 225-(1+8)=216, for a total of 433.
                    lsConcat += "IIF ( INSTR ( UCASE (ReportName),'" + larrString(lCnt) + "') > 0,225 - (" + CStr(lCnt) + "+(" + lSelect + " )),0 )"
                Else
                    'check to see if the string contains the word
                    lSelect = "ABS(CHARINDEX('" + larrString(lCnt) + "', UPPER (ReportName)) -CHARINDEX('" + larrString(lCnt) + "', UPPER ('" + gf_CleanString(lsReportName) + "')))"

                    lsConcat += "CASE "
                    lsConcat += "WHEN CHARINDEX('" + larrString(lCnt) + "',UPPER (ReportName)) > 0 "
                    lsConcat += "THEN 225 - (" + CStr(lCnt) + "+(" + lSelect + " )) "
                    lsConcat += "ELSE 0 "
                    lsConcat += "END"

                    lsReportIndex += "CHARINDEX('" + larrString(lCnt) + "',UPPER (ReportName)) > 0 "
                End If

                If lCnt <> larrString.Length - 1 Then
                    lsConcat += " , "
                    lsReportIndex += " OR "
                Else
                    ' After the last word, the per-word scores joined by " , " are turned into one
                    ' sum, aliased TotalIndex.
                    lSelect2 += "," + lsConcat.Replace(" , ", " + ") + " AS [TotalIndex] "
                End If

            Next lCnt

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                lSQL = "SELECT TOP " + CType(lWordCount, String) + " iif(LEN([ReportName])>51,MID([ReportName],1,50) + ' ...',ReportName) AS [ReportName], ReportName AS FullReportName,ReportFileName, "
            Else
                lSQL = "SELECT TOP " + CType(lWordCount, String) + " CASE WHEN LEN([ReportName])>51 THEN SUBSTRING([ReportName],1,50) + ' ...' ELSE ReportName END AS [ReportName], ReportName AS FullReportName,ReportFileName,"
            End If
            ' The select list holds each word's score as its own unnamed column, followed by
            ' TotalIndex.
            lSQL += lsConcat + lSelect2

            lSQL += "FROM ReportList WHERE ("

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Jet filters on the summed score, where any nonzero total counts as true. Other
                ' providers use the OR of CHARINDEX tests built in lsReportIndex.
                lSQL += lsConcat.Replace(" , ", " + ")
            Else
                lSQL += lsReportIndex
            End If
            ' The closing parenthesis groups the word matches with the same-group test. The
            ' selected report itself is excluded by name.
            lSQL += "OR ReportGroup ='" + gf_CleanString(lsGroup) + "') AND RIGHT(ReportFileName,4)='.rpt' AND ReportName <> '" + gf_CleanString(lsReportName) + "' "
            ' Sorting repeats the sum expression rather than the alias, then breaks ties by group
            ' and name.
            lSQL += "ORDER BY " + lsConcat.Replace(" , ", " + ") + " DESC,ReportGroup,ReportName"

            ldt = New DataTable
            ldt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lSQL, True)

            'load the datalist
            DataList1.DataSource = Nothing
            DataList1.DataSource = ldt
            DataList1.DataBind()

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub lnkSimilar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The clicked link's CommandArgument and ToolTip go to fp_selectReport, tagged with
        ' "lnkSimilar" as the source.
        fp_selectReport(CType(sender, LinkButton).CommandArgument, CType(sender, LinkButton).ToolTip, "lnkSimilar")
    End Sub

    Protected Sub lnkMemorizeCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorizeCancel.Click
        ' Hides the memorize panel, re-enables the main and bottom panels, and removes the
        ' overlay.
        pnlMemorizeReport.Visible = False
        Panelmorereports.Enabled = True
        pnlBottom.Enabled = True
        fp_overlayShowHide(False)
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_UpdateMemorizedReport("")
    End Sub

    Private Sub fp_SaveDisplaySettings()
        Dim lsUser As String, lsValue As String
        Try
            ' The legacy-view flag is stored as its Boolean text under
            ' MoreReports_DisplaySettings, keyed by the upper-cased user ID. Errors are ignored.
            lsUser = Session("gs_UserID").ToUpper
            lsValue = chkLegacyView.Checked

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MoreReports_DisplaySettings", lsValue, True, lsUser)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_GetLastUserInfo()
        On Error Resume Next

        Dim lsValue As String
        Dim larrSplit() As String
        Dim lsUserID As String

        ' Reads the setting back, with "0" as the default. A value with no comma, such as "True",
        ' sets the checkbox. Under On Error Resume Next, a value that fails conversion leaves the
        ' checkbox unchanged, and postback is still set to 1.
        lsUserID = UCase(CStr(Session("gs_UserID")))
        lsValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MoreReports_DisplaySettings", "0", True, lsUserID)

        larrSplit = Split(lsValue, ",")
        If UBound(larrSplit) = 0 Then
            chkLegacyView.Checked = CType(larrSplit(0), Boolean)
            postback.Value = 1
        Else
            postback.Value = 1
        End If
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub


    Private Sub fp_Close()
        'wipe out any variables that still exist in the session

        fp_DisposeFilterSessions()

        ' Filter session values are cleared and the display setting saved before the client script
        ' that runs LogoutNavigator is registered.
        fp_SaveDisplaySettings()

        Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub DataList1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles DataList1.ItemDataBound
        'set the mouse events for opening and closing the report descriptions
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Only data items carry the "link" button. Hover shows the hovered report's
            ' description, and mouse-out restores the current report's, taken from lblReportName
            ' after its last backslash. For example, "Sales\Summary.rpt" gives "Summary.rpt", and
            ' text with no backslash is used whole. Both values are URL-encoded before being
            ' placed in the quoted script argument.
            CType(e.Item.FindControl("link"), LinkButton).Attributes.Add("onmouseover", "javascript:getDescription('" + Server.UrlEncode(CType(e.Item.FindControl("link"), LinkButton).CommandArgument) + "');")
            CType(e.Item.FindControl("link"), LinkButton).Attributes.Add("onmouseout", "javascript:getDescription('" + Server.UrlEncode(lblReportName.Text.Substring(lblReportName.Text.LastIndexOf("\") + 1, lblReportName.Text.Length - (lblReportName.Text.LastIndexOf("\") + 1))) + "');")
        End If
    End Sub


End Class
