' Handles choosing a memorized report, switching one filter row to a list of picked values, and
' adding or removing a report as a favorite. Choosing a tree node parses the node's value, which
' is a query ID and a report file name separated by backslashes. GetCorrectPath then finds the
' .rpt file in a subfolder of a report root, and the page loads filters, settings and similar
' reports for that query. fp_SetDiscreteFilters loads a filter row's pick list into the session
' DataSet "ds_Filters" and marks the saved values in it. fp_BookmarkReport finds a report ID from
' the panel named by txtpnl, toggles its MyReports row and mirrors the change in the session table
' "ReportCenterFavDT".
Imports System.data
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.data.odbc
Imports System.Web.UI.Page
Imports System.Convert
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web
Imports System.IO
Imports System.Web.Configuration
Imports System.Web.UI.HtmlControls


Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles a node chosen in the memorized tree. The prompt on the delete link is updated before
    ''' any early exit, so it always matches the node just chosen.
    ''' </summary>
    Protected Sub tvMemorized_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvMemorized.SelectedNodeChanged
        ' Mono also raises this event when the code clears the tree's selection: then no node is chosen.
        If tvMemorized.SelectedNode Is Nothing Then Exit Sub

        Dim ls_Report As String
        Dim RptIDInfo() As String
        Dim Retrieve As String
        Dim TrimmedName As String

        ' Cleared so the filter loading further down starts without a report name kept from an
        ' earlier selection.
        ViewState("FilterSettingReportName") = Nothing
        gs_ReportDir = Session("ReportsPath")

        Dim nde As TreeNode = tvMemorized.SelectedNode
        ls_Report = ""
        ls_Report = nde.Value

        ' The root node "Reports" gets no prompt. A value containing ".rpt" is one memorized
        ' report. Any other value is treated as a group, and deleting it removes every report in
        ' it.
        If tvMemorized.SelectedNode.Value = "Reports" Then
            lnkDelete.Attributes.Remove("onclick")
        ElseIf ls_Report.Contains(".rpt") Then
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this Memorized Report?');")
        Else
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this Memorized Report Group? Clicking OK will delete all Memorized Reports in this group.');")
        End If

        ' Values without a backslash only blank the name label; nothing is looked up or loaded for
        ' them.
        If ls_Report.IndexOf("\") < 0 Then
            lblReportName.Text = ""
            Exit Sub
        End If

        ' Example: "17\Sales.rpt" splits into {"17","Sales.rpt"}, giving "\Sales.rpt";
        ' "17\Grp\Sales.rpt" has three parts, so the last one gives "\Sales.rpt". RptIDInfo(0) is
        ' always the query ID used below.
        RptIDInfo = ls_Report.Split("\")
        If RptIDInfo.Length > 2 Then
            ls_Report = "\" & RptIDInfo(RptIDInfo.Length - 1)
        Else
            ls_Report = "\" & RptIDInfo(1)
        End If

        ' Choosing the same node again skips all reloading. The key is written only after the
        ' labels are filled, so a node that exited earlier is not remembered.
        If Session("LastSelectedReport") = nde.Value Then
            Exit Sub
        End If

        ' Asks whether the query's report is a system report. The result is compared as the string
        ' "0" below. Quotes in the ID are doubled before it goes into the SQL text.
        Retrieve = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT  isSystemReport " & " FROM  ReportList INNER JOIN " & "Query ON ReportList.ReportID = Query.ReportID WHERE  QUERY.QueryID='" & RptIDInfo(0).ToString.Replace("'", "''") & "'", Session("cnGlobal"))

        ' Hosted, non-system reports are searched under "<custom path>\Custom Reports\"; all
        ' others under the session report directory.
        If Session("Mode") = "HOST" And Retrieve = "0" Then
            lblBQOnline_ReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports" & "\", ls_Report)
            Dim TT As String = lblBQOnline_ReportName.Text
            ' Cuts the found path just after the backslash that starts the last "\<DBID>" and
            ' appends the file name. Example: "...\Custom Reports\X\42\Sales.rpt" with DBID 42
            ' becomes "...\Custom Reports\X\Sales.rpt". If nothing was found, LastIndexOf gives
            ' -1, Remove(0) empties the text and only the file name remains.
            TrimmedName = (lblBQOnline_ReportName.Text).Remove(lblBQOnline_ReportName.Text.LastIndexOf(("\" & Session("DBID") & "")) + 1) + RptIDInfo(1)
            lblReportName.Visible = False
            lblBQOnline_ReportName.Visible = True
            ' Both labels drop the custom root prefix. The hidden lblReportName keeps the path as
            ' found, and the visible label shows the trimmed one.
            lblBQOnline_ReportName.Text = TrimmedName.Replace(Session("gs_CustomReportsPath"), "")
            lblReportName.Text = TT.Replace(Session("gs_CustomReportsPath"), "")
        Else
            ' Here the roles swap: lblBQOnline_ReportName keeps the full path while hidden, and
            ' the visible label shows the path relative to gs_ReportDir.
            lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", ls_Report)
            lblReportName.Visible = True
            lblBQOnline_ReportName.Visible = False
            lblBQOnline_ReportName.Text = lblReportName.Text
            lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
        End If

        Session("LastSelectedReport") = nde.Value

        fp_CheckForFavoriteReport("")
        fp_GetFilterListNET_v11(tvMemorized.ID)

        ' Settings are loaded from the query ID, not from the file name.
        fp_SetAll(RptIDInfo(0).ToString)

        ' The other two trees lose their selection, so a selected node can only be in this tree.
        If Not tv.SelectedNode Is Nothing Then
            tv.SelectedNode.Selected() = False
        End If

        If Not tvFavorites.SelectedNode Is Nothing Then
            tvFavorites.SelectedNode.Selected() = False
        End If

        fp_BuildSimilarReports("")

    End Sub
    ''' <summary>
    ''' Looks for FileName only in the immediate subfolders of RootDir, not in RootDir itself or
    ''' deeper. FileName must begin with "\" because folder names come back without a trailing one.
    ''' Example: "D:\Rpt\" and "\Sales.rpt" with a subfolder "D:\Rpt\Finance" gives
    ''' "D:\Rpt\Finance\Sales.rpt". If several subfolders hold the file, the first one enumerated
    ''' wins. A missing root or no match returns an empty string.
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String

        Dim ls_DirFileName As String = ""
        Dim ReturnVal As String = ""

        If Directory.Exists(RootDir) Then
            Dim FileFound As Boolean = False
            For Each dir As String In Directory.GetDirectories(RootDir)
                ls_DirFileName = dir
                ReturnVal = ls_DirFileName & FileName
                FileFound = File.Exists(ReturnVal)
                If FileFound = True Then Exit For
            Next
            If FileFound = True Then
                Return ReturnVal
            Else
                Return String.Empty
            End If
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Switches one of six filter rows to discrete mode. pFilterString(1) holds the saved values,
    ''' separated by commas when pIsLegacy is set and by Chr(254) otherwise.
    ''' </summary>
    Private Sub fp_SetDiscreteFilters(ByRef pFilterString() As String, ByRef pTxtEditor As TextBox, ByRef pDR As String, ByVal pOpt As RadioButton, ByRef pIsLegacy As Boolean)

        Dim ls_TablesUsed As String = ""
        Dim ls_Criteria As String = ""
        Dim ls_FieldList(4) As String
        Dim ls_FieldName As String = ""
        Dim ls_FieldID As String = ""
        Dim ls_OutputFieldID As String = ""
        Dim ls_NewFieldName As String = ""
        Dim li_NumOfItemsSelected, li_ListItemIdx, li_ValueItemIdx, li_DRCol As Int32
        Dim lb_RptField_Visible, lb_HideLookupCode As Boolean
        Dim ls_FieldEntryType As String
        Dim ls_SelectItemOrder As String = ""
        Dim lds_List As DataTable
        Dim lst_FilterList() As String


        pOpt.Checked = True
        ' The last character of the editor's ID picks the row, and the matching field combo is two
        ' numbers higher. Example: an ID ending in "3" uses cmbField5 and the table name
        ' "_SelectItem3". Any other character leaves ls_FieldName empty, so the method exits after
        ' only checking pOpt and enabling the editor.
        ls_OutputFieldID = pTxtEditor.ID.Substring(pTxtEditor.ID.Length - 1, 1)
        pTxtEditor.Enabled = True

        Select Case ls_OutputFieldID
            Case "1"
                ls_OutputFieldID = "3"
                ls_FieldName = cmbField3.SelectedItem.Text
                ls_FieldID = cmbField3.ID
                ls_SelectItemOrder = "_SelectItem1"
                OptRange1.Checked = False
                TxtFrom1.Enabled = False
                TxtTo1.Enabled = False
                ImgListFrom1.Enabled = False
                ImgListTo1.Enabled = False
                btnSelectItems1.Enabled = True
            Case "2"
                ls_OutputFieldID = "4"
                ls_FieldName = cmbField4.SelectedItem.Text
                ls_FieldID = cmbField4.ID
                ls_SelectItemOrder = "_SelectItem2"
                OptRange2.Checked = False
                TxtFrom2.Enabled = False
                TxtTo2.Enabled = False
                ImgListFrom2.Enabled = False
                ImgListTo2.Enabled = False
                btnSelectItems2.Enabled = True
            Case "3"
                ls_OutputFieldID = "5"
                ls_FieldName = cmbField5.SelectedItem.Text
                ls_FieldID = cmbField5.ID
                ls_SelectItemOrder = "_SelectItem3"
                OptRange3.Checked = False
                TxtFrom3.Enabled = False
                TxtTo3.Enabled = False
                ImgListFrom3.Enabled = False
                ImgListTo3.Enabled = False
                btnSelectItems3.Enabled = True
            Case "4"
                ls_OutputFieldID = "6"
                ls_FieldName = cmbField6.SelectedItem.Text
                ls_FieldID = cmbField6.ID
                ls_SelectItemOrder = "_SelectItem4"
                OptRange4.Checked = False
                TxtFrom4.Enabled = False
                TxtTo4.Enabled = False
                ImgListFrom4.Enabled = False
                ImgListTo4.Enabled = False
                btnSelectItems4.Enabled = True
            Case "5"
                ls_OutputFieldID = "7"
                ls_FieldName = cmbField7.SelectedItem.Text
                ls_FieldID = cmbField7.ID
                ls_SelectItemOrder = "_SelectItem5"
                OptRange5.Checked = False
                TxtFrom5.Enabled = False
                TxtTo5.Enabled = False
                ImgListFrom5.Enabled = False
                ImgListTo5.Enabled = False
                btnSelectItems5.Enabled = True
            Case "6"
                ls_OutputFieldID = "8"
                ls_FieldName = cmbField8.SelectedItem.Text
                ls_FieldID = cmbField8.ID
                ls_SelectItemOrder = "_SelectItem6"
                OptRange6.Checked = False
                TxtFrom6.Enabled = False
                TxtTo6.Enabled = False
                ImgListFrom6.Enabled = False
                ImgListTo6.Enabled = False
                btnSelectItems6.Enabled = True
        End Select

        Try
            If ls_FieldName = "" Then
                Exit Sub
            Else
                ' fp_SetSQL returns the list source, the criteria and two flags. An empty source
                ' ends the method before any query runs.
                ls_FieldList = fp_SetSQL(ls_FieldName, ls_OutputFieldID)
                ls_TablesUsed = ls_FieldList(0)
                ls_Criteria = ls_FieldList(1)
                lb_RptField_Visible = CBool(ls_FieldList(2))
                lb_HideLookupCode = CBool(ls_FieldList(3))
                If ls_TablesUsed = "" Then
                    Exit Sub
                End If
            End If
            Dim lo_Connection As OleDbConnection = Session("cnGlobal")
            lds_List = mdlGDataAccess.gf_GetDataTable2(lo_Connection, ls_TablesUsed, True)
            ' Naming each row's list "_SelectItemN" lets all six lists live side by side in the
            ' shared session DataSet.
            lds_List.TableName = ls_SelectItemOrder
            ds_Filters = Session("ds_Filters")

            If ds_Filters Is Nothing Then
                ds_Filters = New DataSet
            End If

            ' A copy is added. If a table with the same name is already in the DataSet, Tables.Add
            ' throws. The catch then ends the method before the session and the editor text are
            ' updated.
            ds_Filters.Tables.Add(lds_List.Copy)

            If pIsLegacy Then
                lst_FilterList = pFilterString(1).Split(",")
            Else
                lst_FilterList = pFilterString(1).Split(Chr(254))
            End If

            ' The visibility flag is read again from the next-to-last column of the first list
            ' row, replacing the value from fp_SetSQL. It decides whether values are matched
            ' against column 0 or column 1. An empty list makes Rows(0) throw, and the catch ends
            ' the method.
            lb_RptField_Visible = CBool(ds_Filters.Tables.Item(ls_SelectItemOrder).Rows(0).Item(ds_Filters.Tables.Item(ls_SelectItemOrder).Columns().Count - 2).ToString)

            If lb_RptField_Visible = False Then
                li_DRCol = 0
            Else
                li_DRCol = 1
            End If

            ' Every list row whose match column equals any saved value gets Sel set to -1. The
            ' inner loop stops at the first match for that row.
            For li_ListItemIdx = 0 To ds_Filters.Tables.Item(ls_SelectItemOrder).Rows.Count - 1
                For li_ValueItemIdx = 0 To lst_FilterList.Length - 1
                    If ds_Filters.Tables.Item(ls_SelectItemOrder).Rows(li_ListItemIdx).Item(li_DRCol) = lst_FilterList(li_ValueItemIdx) Then
                        ds_Filters.Tables.Item(ls_SelectItemOrder).Rows(li_ListItemIdx).Item("Sel") = -1
                        Exit For
                    End If
                Next
            Next

            Session("ds_Filters") = ds_Filters

            ' The count is the number of saved values, not the number of matched rows. Saved text
            ' "A,B,Z" shows "3 Items Selected" even if Z is not in the list.
            pTxtEditor.Text = lst_FilterList.Length & " Items Selected"

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Finds the report ID from the panel named by txtpnl (1 for the main tree tv, 2 for the
    ''' memorized tree, 3 for favorites), then inserts or deletes the user's MyReports row.
    ''' </summary>
    Private Sub fp_BookmarkReport()
        Dim lvs_ReportNameSearch As Integer
        Dim lvs_ReportName As String = ""
        Dim lvs_ReportID As String = ""
        Dim lb_IsNewMyReports As Boolean
        Dim lvs_QueryString As String = ""
        Dim lvo_Ret As Object
        Dim lvo_RetGV As Object
        Dim lvs_SQL As String
        Dim lvtl_Rows2Del As DataRow()
        Dim lvo_olDRD As DataRow
        Dim lvo_NewDRD As DataRow
        Dim lvdt_FavReports As DataTable

        Try
            If txtpnl.Value = 1 Then
                If Not tv.SelectedNode Is Nothing AndAlso tv.SelectedNode.Value.Contains(".rpt") Then
                    lvs_ReportNameSearch = 0
                Else
                    lvs_ReportNameSearch = 1
                End If

                ' Is binds tighter than And, so this is 1 And True, which is nonzero. The method
                ' therefore exits only when tv has no .rpt node selected and no report name is
                ' saved in ViewState.
                If lvs_ReportNameSearch And ViewState("lvs_ReportName") Is Nothing Then
                    Exit Sub
                End If

                If tv.SelectedNode Is Nothing Then
                    lvo_Ret = _
                        mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & ViewState("lvs_ReportName").ToString.Replace("'", "''") & "';", Session("cnGlobal"))
                    ' A lookup result of "0" or an empty one leaves the ID empty, which leads to
                    ' the alert below.
                    If (lvo_Ret.ToString <> "0") And (lvo_Ret.ToString <> "") Then
                        lvs_ReportID = lvo_Ret
                    End If
                Else
                    lvo_Ret = _
                    mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                    If (lvo_Ret.ToString <> "0") And (lvo_Ret.ToString <> "") Then
                        lvs_ReportID = lvo_Ret
                    End If
                End If
            ElseIf txtpnl.Value = 2 Then
                If tvMemorized.SelectedNode Is Nothing OrElse tvMemorized.SelectedNode.Value.Contains(".rpt") = False Then
                    Exit Sub
                End If
                lvs_ReportName = ""
                ' Keeps everything after the first backslash: "17\Sales.rpt" gives "Sales.rpt",
                ' and "17\Grp\Sales.rpt" gives "Grp\Sales.rpt".
                lvs_ReportName = tvMemorized.SelectedNode.Value.Substring(tvMemorized.SelectedNode.Value.IndexOf("\") + 1, tvMemorized.SelectedNode.Value.Length - (tvMemorized.SelectedNode.Value.IndexOf("\") + 1))
                lvo_Ret = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & lvs_ReportName.Replace("'", "''") & "';", Session("cnGlobal"))
                If (lvo_Ret.ToString <> "0") And (lvo_Ret.ToString <> "") Then
                    lvs_ReportID = lvo_Ret
                End If
            ElseIf txtpnl.Value = 3 Then

                If tvFavorites.SelectedNode Is Nothing OrElse tvFavorites.SelectedNode.Value.Contains(".rpt") = False Then
                    Exit Sub
                End If
                ' In the favorites tree the first part of the node value is used as the report ID
                ' directly, with no lookup.
                lvo_RetGV = tvFavorites.SelectedNode.Value.Split("\")(0)
                If (lvo_RetGV.ToString <> "0") And (lvo_RetGV.ToString <> "") Then
                    lvs_ReportID = lvo_RetGV
                End If
            End If

            If lvs_ReportID = "" Then
                Alert.Show("Please select a Report before marking it as a favorite", "alert", False, "MID", "Alert Panel")
                Exit Sub
            End If

            ' The ViewState flag picks insert or delete. It flips, and the tooltip changes, only
            ' when the query does not return -1.
            If ViewState("IsSelectedFavorite") = False Then
                lvs_SQL = "INSERT INTO MyReports (ReportID,EmployeeID) VALUES ("
                ' On JET the ID must parse as a Guid and is written as a {guid {...}} literal; if
                ' it does not parse, the method exits without a message. Other providers get a
                ' quoted, brace-wrapped string.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    Dim lvg_ReportID As Guid
                    If Not Guid.TryParse(lvs_ReportID, lvg_ReportID) Then
                        Exit Sub
                    End If
                    lvs_SQL += "{guid {" & lvg_ReportID.ToString("D") & "}},'"
                Else
                    lvs_SQL += "'{" & lvs_ReportID.Replace("'", "''") & "}','"
                End If
                lvs_SQL += Replace(CStr(Session("gs_UserID")), "'", "''") & "');"
                If mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), lvs_SQL) <> -1 Then
                    ViewState("IsSelectedFavorite") = True
                    lnkFavorite.ToolTip = "Remove report from a Favorite list"
                End If

                lb_IsNewMyReports = True
            Else
                lvs_SQL = "DELETE FROM MyReports WHERE ReportID='" & lvs_ReportID.Replace("'", "''") & "' AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
                If mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), lvs_SQL) <> -1 Then
                    ViewState("IsSelectedFavorite") = False
                    lnkFavorite.ToolTip = "Add report to a Favorite list"
                End If

            End If

            ' The favorites tree is rebuilt after either branch, whatever the query returned.
            fp_FillFavoriteReportTree()

            ' lb_IsNewMyReports is set whenever the insert branch ran, so the session table gains
            ' a row even when the insert returned -1.
            If lb_IsNewMyReports = True Then
                If Not Session("ReportCenterFavDT") Is Nothing Then
                    lvo_NewDRD = CType(Session("ReportCenterFavDT"), DataTable).NewRow
                Else
                    Dim ldt_FavReports As New DataTable
                    ldt_FavReports.Columns.Add("ID")
                    ldt_FavReports.Columns.Add("ReportID")
                    lvo_NewDRD = ldt_FavReports.NewRow()
                    Session("ReportCenterFavDT") = ldt_FavReports
                End If
                lvo_NewDRD(0) = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ReportFileName FROM ReportList WHERE ReportID='" & lvs_ReportID.ToString.Replace("'", "''") & "';", Session("cnGlobal")) & " |. " & mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ReportName FROM ReportList WHERE ReportID='" & lvs_ReportID.ToString.Replace("'", "''") & "';", Session("cnGlobal"))
                lvo_NewDRD(1) = lvs_ReportID.ToString & ""
                CType(Session("ReportCenterFavDT"), DataTable).Rows.Add(lvo_NewDRD)
            Else
                ' Matching rows are gathered with Select first and then removed, so the Rows
                ' collection is not changed while it is being walked.
                lvtl_Rows2Del = CType(Session("ReportCenterFavDT"), DataTable).Select("ReportID ='" & lvs_ReportID.ToString & "'")
                For Each lvo_olDRD In lvtl_Rows2Del
                    CType(Session("ReportCenterFavDT"), DataTable).Rows.Remove(lvo_olDRD)
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
