' Saves the filter settings of a memorized report back to its row in the Query table, and tracks
' whether the selected report is in the current user's favorites. fp_UpdateMemorizedReport takes a
' query ID from its argument or from the selected memorized node, loads that one row through an
' OleDbDataAdapter with a command builder, copies the state of each filter control into it and
' writes it back. fp_CheckForFavoriteReport finds a report ID from the tree chosen by txtpnl or
' from its argument, stores it in ViewState("pReportID"), and sets ViewState("IsSelectedFavorite")
' and the lnkFavorite link from a count in MyReports. Selecting a favorites node fills the report
' name labels, records Session("LastSelectedReport"), runs that check, reloads the filter list,
' calls fp_ResetAll and clears the other trees' selections. The favorite and delete links pass
' straight on to fp_BookmarkReport and fp_DeleteQuery.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region "Memorized report"

    ''' <summary>
    ''' When pQueryID is empty the ID comes from the selected memorized node; with no selection the
    ''' user is alerted, the report name label is cleared and nothing is saved.
    ''' </summary>
    Sub fp_UpdateMemorizedReport(Optional pQueryID As String = "")

        Dim dtrSC As System.Data.DataRow()
        Dim dadSC As OleDbDataAdapter
        Dim commandBuilder As OleDbCommandBuilder
        Dim dstSC As New System.Data.DataSet
        Dim sSQL As String = ""
        Dim sQueryID As String = ""

        If pQueryID = "" Then
            If tvMemorized.SelectedNode Is Nothing Then
                Alert.Show("Please select a report before saving it.", "alert", False, "MID", "Alert Panel")
                lblReportName.Text = ""
                Exit Sub
            End If
            ' The node value holds the query ID before the first backslash, e.g. "id\folder\a.rpt"
            ' gives "id", and it is passed through gf_AppendSQLInsertString as a GUID for the
            ' session's data provider.
            sSQL = "SELECT * FROM Query WHERE QueryID = " & gf_AppendSQLInsertString(tvMemorized.SelectedNode.Value.Split("\")(0), "GUID", Session("gs_DataProvider")) & " ;"

            sQueryID = tvMemorized.SelectedNode.Value.Split("\")(0)

        Else
            sSQL = "SELECT * FROM Query WHERE QueryID = " & gf_AppendSQLInsertString(pQueryID, "GUID", Session("gs_DataProvider")) & " ;"
            sQueryID = pQueryID
        End If

        ' The command builder derives the UPDATE that dadSC.Update runs later from this SELECT, so
        ' the selected columns must include a primary key or unique column.
        dadSC = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        commandBuilder = New OleDbCommandBuilder(dadSC)

        dadSC.Fill(dstSC, "Qry")
        ' The filled table is searched again by QueryID; if no row matches, dtrSC is empty and the
        ' whole save is skipped without a message.
        dtrSC = dstSC.Tables("Qry").Select("QueryID='" & sQueryID & "'")

        If dtrSC.Length > 0 Then
            dtrSC(0).BeginEdit()
            ' Trim followed by & "" always stores a string.
            dtrSC(0)("QueryString") = Trim(txtQuery.Text) & ""
            ' CInt of a Boolean gives -1 for True and 0 for False, so each checked box or option
            ' is stored as -1.
            dtrSC(0)("QueryAppend") = CInt(chkAppend.Checked)
            dtrSC(0)("Q1On") = CInt(chk1.Checked)
            dtrSC(0)("Q1And") = CInt(opt1a.Checked)
            ' The "None" choice in a field list is stored as an empty string.
            dtrSC(0)("Q1Field") = IIf(cmbField1.SelectedValue = "None", "", cmbField1.SelectedValue)
            ' A date box whose text is empty or not a valid date is stored as an empty string.
            If IsDate(txtDateFrom1.Text) Then dtrSC(0)("Q1From") = gf_ConvertDateToString(CDate(txtDateFrom1.Text).Day, CDate(txtDateFrom1.Text).Month, CDate(txtDateFrom1.Text).Year) Else dtrSC(0)("Q1From") = ""
            If IsDate(txtDateTo1.Text) Then dtrSC(0)("Q1To") = gf_ConvertDateToString(CDate(txtDateTo1.Text).Day, CDate(txtDateTo1.Text).Month, CDate(txtDateTo1.Text).Year) Else dtrSC(0)("Q1To") = ""
            dtrSC(0)("Q2On") = CInt(chk2.Checked)
            dtrSC(0)("Q2And") = CInt(opt2a.Checked)

            dtrSC(0)("Q2Field") = IIf(cmbField2.SelectedValue = "None", "", cmbField2.SelectedValue)
            If IsDate(txtDateFrom2.Text) Then dtrSC(0)("Q2From") = gf_ConvertDateToString(CDate(txtDateFrom2.Text).Day, CDate(txtDateFrom2.Text).Month, CDate(txtDateFrom2.Text).Year) Else dtrSC(0)("Q2From") = ""
            If IsDate(txtDateTo2.Text) Then dtrSC(0)("Q2To") = gf_ConvertDateToString(CDate(txtDateTo2.Text).Day, CDate(txtDateTo2.Text).Month, CDate(txtDateTo2.Text).Year) Else dtrSC(0)("Q2To") = ""

            dtrSC(0)("Q3On") = CInt(chk3.Checked)
            dtrSC(0)("Q4On") = CInt(chk4.Checked)
            dtrSC(0)("Q5On") = CInt(chk5.Checked)
            dtrSC(0)("Q6On") = CInt(chk6.Checked)
            dtrSC(0)("Q7On") = CInt(chk7.Checked)
            dtrSC(0)("Q8On") = CInt(chk8.Checked)

            dtrSC(0)("Q3And") = CInt(Opt3a.Checked)
            dtrSC(0)("Q4And") = CInt(Opt4a.Checked)
            dtrSC(0)("Q5And") = CInt(Opt5a.Checked)
            dtrSC(0)("Q6And") = CInt(Opt6a.Checked)
            dtrSC(0)("Q7And") = CInt(Opt7a.Checked)
            dtrSC(0)("Q8And") = CInt(Opt8a.Checked)

            dtrSC(0)("Q1Not") = CInt(chkNOT1.Checked)
            dtrSC(0)("Q2Not") = CInt(chkNOT2.Checked)
            dtrSC(0)("Q3Not") = CInt(chkNOT3.Checked)
            dtrSC(0)("Q4Not") = CInt(chkNOT4.Checked)
            dtrSC(0)("Q5Not") = CInt(chkNOT5.Checked)
            dtrSC(0)("Q6Not") = CInt(chkNOT6.Checked)
            dtrSC(0)("Q7Not") = CInt(chkNOT7.Checked)
            dtrSC(0)("Q8Not") = CInt(chkNOT8.Checked)


            dtrSC(0)("Q3Field") = IIf(cmbField3.SelectedValue = "None", "", cmbField3.SelectedValue)
            dtrSC(0)("Q4Field") = IIf(cmbField4.SelectedValue = "None", "", cmbField4.SelectedValue)
            dtrSC(0)("Q5Field") = IIf(cmbField5.SelectedValue = "None", "", cmbField5.SelectedValue)
            dtrSC(0)("Q6Field") = IIf(cmbField6.SelectedValue = "None", "", cmbField6.SelectedValue)

            Dim _filterFieldName As String = ""
            Dim _elements As String()
            ' Only values containing "^" are stored. Element 1 is swapped for
            ' gf_GetReportFieldName's result, e.g. "A^B^C" becomes "A^" & name & "^C". The other
            ' elements are kept as they are.
            If cmbField7.SelectedValue <> "None" AndAlso cmbField7.SelectedValue.Contains("^") Then
                _elements = cmbField7.SelectedValue.Split("^")
                _elements(1) = gf_GetReportFieldName(_elements(1), "")
                _filterFieldName = String.Join("^", _elements)
                dtrSC(0)("Q7Field") = _filterFieldName
            Else
                dtrSC(0)("Q7Field") = ""
            End If
            If cmbField8.SelectedValue <> "None" AndAlso cmbField8.SelectedValue.Contains("^") Then
                _elements = cmbField8.SelectedValue.Split("^")
                _elements(1) = gf_GetReportFieldName(_elements(1), "")
                _filterFieldName = String.Join("^", _elements)
                dtrSC(0)("Q8Field") = _filterFieldName
            Else
                dtrSC(0)("Q8Field") = ""
            End If


            ' Fields 3 to 6 take their From bound from the drop-down when it is visible, otherwise
            ' from the text box numbered two lower (TxtFrom1 for field 3); fields 7 and 8 always
            ' use TxtFrom5 and TxtFrom6.
            If cmbFrom3.Visible = True Then
                dtrSC(0)("Q3From") = cmbFrom3.SelectedItem.Text
            Else
                dtrSC(0)("Q3From") = Trim(TxtFrom1.Text) & ""
            End If
            If cmbFrom4.Visible = True Then
                dtrSC(0)("Q4From") = cmbFrom4.SelectedItem.Text
            Else
                dtrSC(0)("Q4From") = Trim(TxtFrom2.Text) & ""
            End If
            If cmbFrom5.Visible = True Then
                dtrSC(0)("Q5From") = cmbFrom5.SelectedItem.Text
            Else
                dtrSC(0)("Q5From") = Trim(TxtFrom3.Text) & ""
            End If
            If cmbFrom6.Visible = True Then
                dtrSC(0)("Q6From") = cmbFrom6.SelectedItem.Text
            Else
                dtrSC(0)("Q6From") = Trim(TxtFrom4.Text) & ""
            End If

            dtrSC(0)("Q7From") = Trim(TxtFrom5.Text) & ""
            dtrSC(0)("Q8From") = Trim(TxtFrom6.Text) & ""

            ' The To bounds follow the same rule as the From bounds, with TxtTo1 to TxtTo6.
            If cmbTo3.Visible = True Then
                dtrSC(0)("Q3To") = cmbTo3.SelectedItem.Text
            Else
                dtrSC(0)("Q3To") = Trim(TxtTo1.Text) & ""
            End If
            If cmbTo4.Visible Then
                dtrSC(0)("Q4To") = cmbTo4.SelectedItem.Text
            Else
                dtrSC(0)("Q4To") = Trim(TxtTo2.Text) & ""
            End If
            If cmbTo5.Visible Then
                dtrSC(0)("Q5To") = cmbTo5.SelectedItem.Text
            Else
                dtrSC(0)("Q5To") = Trim(TxtTo3.Text) & ""
            End If
            If cmbTo6.Visible Then
                dtrSC(0)("Q6To") = cmbTo6.SelectedItem.Text
            Else
                dtrSC(0)("Q6To") = Trim(TxtTo4.Text) & ""
            End If

            dtrSC(0)("Q7To") = Trim(TxtTo5.Text) & ""
            dtrSC(0)("Q8To") = Trim(TxtTo6.Text) & ""
            ' This runs only after all From values are set. A prefix is added when the From value
            ' is not empty or the discrete box text, upper-cased, is not "SELECT ITEMS". With
            ' OptRange1 checked the From text is kept behind the RANGE prefix, e.g. "10" becomes
            ' the prefix, "^" and "10"; otherwise it is replaced by the DISCRETE prefix and
            ' fp_MakeDiscreteFilterString(1). An empty From with "SELECT ITEMS" stays "".
            If (dtrSC(0)("Q3From") <> "" Or (txtDiscrete1.Text.ToUpper <> "SELECT ITEMS")) Then
                If OptRange1.Checked = True Then
                    dtrSC(0)("Q3From") = "BRINOMEX_RANGE^" & dtrSC(0)("Q3From")
                Else
                    dtrSC(0)("Q3From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(1)
                End If
            End If
            ' Fields 4 to 8 repeat this, each paired with the discrete box and index numbered two
            ' lower (field 4 uses 2, field 8 uses 6).
            If (dtrSC(0)("Q4From") <> "" Or (txtDiscrete2.Text.ToUpper <> "SELECT ITEMS")) Then
                If OptRange2.Checked = True Then
                    dtrSC(0)("Q4From") = "BRINOMEX_RANGE^" & dtrSC(0)("Q4From")
                Else
                    dtrSC(0)("Q4From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(2)
                End If
            End If

            If (dtrSC(0)("Q5From") <> "" Or (txtDiscrete3.Text.ToUpper <> "SELECT ITEMS")) Then
                If OptRange3.Checked = True Then
                    dtrSC(0)("Q5From") = "BRINOMEX_RANGE^" & dtrSC(0)("Q5From")
                Else
                    dtrSC(0)("Q5From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(3)
                End If
            End If

            If (dtrSC(0)("Q6From") <> "" Or (txtDiscrete4.Text.ToUpper <> "SELECT ITEMS")) Then
                If OptRange4.Checked = True Then
                    dtrSC(0)("Q6From") = "BRINOMEX_RANGE^" & dtrSC(0)("Q6From")
                Else
                    dtrSC(0)("Q6From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(4)
                End If
            End If

            If (dtrSC(0)("Q7From") <> "" Or (txtDiscrete5.Text.ToUpper <> "SELECT ITEMS")) Then
                If OptRange5.Checked = True Then
                    dtrSC(0)("Q7From") = "BRINOMEX_RANGE^" & dtrSC(0)("Q7From")
                Else
                    dtrSC(0)("Q7From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(5)

                End If
            End If

            If (dtrSC(0)("Q8From") <> "" Or (txtDiscrete6.Text.ToUpper <> "SELECT ITEMS")) Then
                If OptRange6.Checked = True Then
                    dtrSC(0)("Q8From") = "BRINOMEX_RANGE^" & dtrSC(0)("Q8From")
                Else
                    dtrSC(0)("Q8From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(6)
                End If
            End If

            dtrSC(0)("QSand") = CInt(OptQSa.Checked)
            dtrSC(0)("QSOn") = CInt(OptQSo.Checked)
            ' LastUpdated is stored as the current local time converted to UTC.
            dtrSC(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            dtrSC(0)("Q1DateRange") = cmbDate1.SelectedValue
            dtrSC(0)("Q2DateRange") = cmbDate2.SelectedValue
            ' Saving through this method always sets IsLegacy to 0.
            dtrSC(0)("IsLegacy") = 0
            ' IsPrivate is written only for the SUPERVISOR user or when the user matches
            ' ViewState("EmployeeID"); for anyone else the stored flag is left as it is. In that
            ' case the page also runs the client function fp_makeIsPrivateVisible at startup.
            If Session("gs_UserID").ToString = "SUPERVISOR" Or (Not ViewState("EmployeeID") Is Nothing AndAlso Session("gs_UserID").ToString = ViewState("EmployeeID").ToString) Then
                dtrSC(0)("IsPrivate") = CInt(chkPrivateMEMReport.Checked)
                Me.Page.ClientScript.RegisterStartupScript(GetType(MoreReports), "PrivateVisible", "fp_makeIsPrivateVisible();", True)
            End If
            dtrSC(0).EndEdit()

            Try
                ' The update is sent only when HasChanges reports a modified row, and a failure is
                ' shown as an alert instead of being thrown.
                If dstSC.HasChanges(DataRowState.Modified) Then
                    dadSC.Update(dstSC.Tables("Qry"))
                End If
            Catch ex As Exception
                Alert.Show("The report could not be saved: " & ex.Message, "alert", False, "MID", "Alert Panel")
            End Try
        End If
    End Sub

#End Region

    Protected Sub lnkFavorite_Click(sender As Object, e As EventArgs) Handles lnkFavorite.Click
        fp_BookmarkReport()
    End Sub

    ''' <summary>
    ''' With no pReportID, txtpnl.Value picks the source: 1 the main tree, 2 the memorized tree, 3
    ''' the favorites tree, and each looks up ReportID and Description in ReportList. A given
    ''' pReportID only loads its description.
    ''' </summary>
    Protected Sub fp_CheckForFavoriteReport(Optional pReportID As String = "")
        Try
            Dim dr As DataRowCollection
            If pReportID = "" Then
                If txtpnl.Value = 1 Then
                    ' Stops when there is neither a selected .rpt node nor a report name kept in
                    ' ViewState("lvs_ReportName"); with no node selected, the kept name is used.
                    If (tv.SelectedNode Is Nothing OrElse tv.SelectedNode.Value.Contains(".rpt") = False) And ViewState("lvs_ReportName") Is Nothing Then
                        Exit Sub
                    Else
                        If tv.SelectedNode Is Nothing Then
                            ' Quotes are doubled for the SQL literal. A Nothing result sets
                            ' fb_ReportNotInDB and returns before ViewState is touched; zero rows
                            ' leave pReportID empty and carry on to the favorite check.
                            dr = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportFileName='" & Replace(CStr(ViewState("lvs_ReportName")), "'", "''") & "';")

                            If dr Is Nothing Then
                                fb_ReportNotInDB = True
                                Exit Sub
                            ElseIf dr.Count > 0 Then
                                pReportID = dr(0)(0).ToString & ""
                                txtReportDescription.Text = dr(0)(1) & ""


                            End If

                        Else
                            dr = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportFileName='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';")
                            If dr Is Nothing Then
                                fb_ReportNotInDB = True
                                Exit Sub
                            ElseIf dr.Count > 0 Then
                                pReportID = dr(0)(0).ToString & ""
                                txtReportDescription.Text = dr(0)(1) & ""
                            End If
                        End If

                    End If
                ElseIf txtpnl.Value = 2 Then
                    If tvMemorized.SelectedNode Is Nothing OrElse tvMemorized.SelectedNode.Value.Contains(".rpt") = False Then
                        Exit Sub
                    End If
                    Dim rptFileName As String = ""

                    ' Takes everything after the first backslash as the file name, e.g.
                    ' "id\sub\a.rpt" gives "sub\a.rpt".
                    rptFileName = tvMemorized.SelectedNode.Value.Substring(tvMemorized.SelectedNode.Value.IndexOf("\") + 1, tvMemorized.SelectedNode.Value.Length - (tvMemorized.SelectedNode.Value.IndexOf("\") + 1))
                    dr = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportFileName='" & rptFileName.Replace("'", "''") & "';")
                    If dr IsNot Nothing AndAlso dr.Count > 0 Then
                        pReportID = dr(0)(0).ToString & ""
                        txtReportDescription.Text = dr(0)(1) & ""
                    End If
                ElseIf txtpnl.Value = 3 Then
                    If tvFavorites.SelectedNode Is Nothing OrElse tvFavorites.SelectedNode.Value.Contains(".rpt") = False Then
                        Exit Sub
                    End If

                    ' A favorites node keeps the report ID before its first backslash.
                    dr = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportID=" & gf_AppendSQLInsertString(tvFavorites.SelectedNode.Value.Split("\"c)(0), "GUID", Session("gs_DataProvider")) & ";")
                    If dr.Count > 0 Then
                        pReportID = dr(0)(0).ToString & ""
                        txtReportDescription.Text = dr(0)(1) & ""
                    End If
                End If
                dr = Nothing
            Else
                txtReportDescription.Text = gf_ExecuteQueryScalar("SELECT Description FROM ReportList WHERE ReportID=" & gf_AppendSQLInsertString(pReportID, "GUID", Session("gs_DataProvider")) & ";", CType(Session("cnGlobal"), OleDbConnection)) & ""
            End If
            ' Stored even when empty, so ViewState always holds the ID from the latest check.
            ViewState("pReportID") = pReportID
            ' Counts MyReports rows for this report and the session user; a count above zero marks
            ' it as a favorite, bolds the link and changes its tooltip to the remove action.
            Dim specReportIDForExec As Object = gf_ExecuteQueryScalar("SELECT count(*) FROM MyReports WHERE ReportID=" & gf_AppendSQLInsertString(pReportID, "GUID", Session("gs_DataProvider")) & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            If specReportIDForExec <> "" AndAlso specReportIDForExec > 0 Then
                ViewState("IsSelectedFavorite") = True
                lnkFavorite.ToolTip = "Remove report from Favorite list"
                lnkFavorite.Style.Add("font-weight", "bold")
            Else
                ViewState("IsSelectedFavorite") = False
                lnkFavorite.ToolTip = "Add report to Favorite list"
                lnkFavorite.Style.Remove("font-weight")

            End If
        Catch ex As Exception
            ' On any error the state falls back to no report ID and not a favorite, and the
            ' message is shown.
            ViewState("pReportID") = ""
            ViewState("IsSelectedFavorite") = False
            lnkFavorite.ToolTip = "Add report to Favorite list"
            lnkFavorite.Style.Remove("font-weight")
            Alert.Show("The report details could not be loaded: " & ex.Message, "alert", False, "MID", "Alert Panel")
        End Try
    End Sub

    Protected Sub tvFavorites_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tvFavorites.SelectedNodeChanged
        ' Mono also raises this event when the code clears the tree's selection: then no node is chosen.
        If tvFavorites.SelectedNode Is Nothing Then Exit Sub
        ' Any report name saved for filter settings is cleared before the new selection is
        ' handled.
        ViewState("FilterSettingReportName") = Nothing
        gs_ReportDir = Session("ReportsPath")
        Dim ls_ReportName As String = ""

        Dim nodVal As TreeNode = tvFavorites.SelectedNode
        ls_ReportName = ""

        ls_ReportName = nodVal.Value
        ' A value with no backslash is not a report node, so the label is cleared and nothing else
        ' happens.
        If ls_ReportName.IndexOf("\") < 0 Then
            lblReportName.Text = ""
            Exit Sub
        End If
        ' Part 0 is the report ID, and the file name is the last part: "id\sub\a.rpt" and
        ' "id\a.rpt" both give "\a.rpt".
        Dim arrVals As String() = ls_ReportName.Split("\")
        If arrVals.Length > 2 Then
            ls_ReportName = "\" & arrVals(arrVals.Length - 1)
        Else
            ls_ReportName = "\" & arrVals(1)
        End If
        ' Choosing the same node again stops here, before any label changes or reload.
        If Session("LastSelectedReport") = nodVal.Value Then
            Exit Sub
        End If
        ' In HOST mode a favorite under the "Custom Reports" parent is resolved under the
        ' session's custom reports path. The BQOnline label keeps that path up to and including
        ' the backslash before the last DBID folder and appends arrVals(1); both labels then have
        ' the custom path prefix removed.
        If Session("Mode") = "HOST" AndAlso tvFavorites.SelectedNode.Parent.Value = "Custom Reports" Then
            lblBQOnline_ReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports" & "\", ls_ReportName)
            Dim s As String = lblBQOnline_ReportName.Text
            Dim sTmp As String = s.Remove(lblBQOnline_ReportName.Text.LastIndexOf("\" & Session("DBID") & "") + 1) & arrVals(1)
            lblReportName.Visible = False
            lblBQOnline_ReportName.Visible = True
            lblBQOnline_ReportName.Text = sTmp.Replace(Session("gs_CustomReportsPath"), "")
            lblReportName.Text = s.Replace(Session("gs_CustomReportsPath"), "")
        Else
            ' Otherwise the full path from GetCorrectPath goes to the hidden BQOnline label and
            ' the visible label shows it without the reports directory.
            lblReportName.Text = GetCorrectPath(gs_ReportDir.ToString & "\", ls_ReportName)
            lblReportName.Visible = True
            lblBQOnline_ReportName.Visible = False
            lblBQOnline_ReportName.Text = lblReportName.Text
            lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
        End If
        ' Recorded before the follow-up calls so that the check above can skip a repeated
        ' selection.
        Session("LastSelectedReport") = nodVal.Value
        ' arrVals(0) is passed as the report ID, so the favorite check takes its argument branch
        ' and only loads the description.
        fp_CheckForFavoriteReport(arrVals(0).ToString)
        fp_GetFilterListNET_v11(tvFavorites.ID)
        fp_ResetAll()
        ' Clearing the other trees' selections leaves the favorites node as the only selected one.
        If tvMemorized.SelectedNode IsNot Nothing Then
            tvMemorized.SelectedNode.Selected = False
        End If
        If tv.SelectedNode IsNot Nothing Then
            tv.SelectedNode.Selected = False
        End If

        fp_BuildSimilarReports("")
    End Sub

    Protected Sub lnkDelete_Click(sender As Object, e As EventArgs) Handles lnkDelete.Click
        fp_DeleteQuery()
    End Sub

End Class
