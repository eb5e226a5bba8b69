' Saves the report-filter screen as a new row in the Query table and keeps a session table of
' memorized reports in step with it. fp_savenew reads an empty result set to get the table's
' columns, fills one new row from the page controls, and writes it through a command-builder
' adapter on the connection held in Session("cnGlobal"). Discrete filter values are built from the
' filter tables in Session("ds_Filters"). The save path reads ViewState("SaveMemorizedReport") and
' then clears it. The group handlers keep the group dropdown, new-group textbox and checkboxes
' consistent with what the save reads.
Imports System.IO
Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds and inserts one Query row only when the trimmed report name is non-empty; with an
    ''' empty name nothing is read into a row, added to the session table or written. After a
    ''' successful insert it refreshes the memorized-report tree.
    ''' </summary>
    Sub fp_savenew()
        Dim strGroupName As String = ""
        Dim myData As New DataSet
        Dim strReportQuery As String = ""
        Dim strDBsels As String = "-1"
        Dim adp As OleDbDataAdapter
        Dim cb As OleDbCommandBuilder
        '   TRACKING OF SELECTIONS /////////////////////////////////////////
        strReportQuery = "SELECT * FROM Query WHERE 1 = 2 ;"
        ' The WHERE 1 = 2 select matches no rows, so Fill brings in only the column schema. The
        ' command builder also needs this select to derive the insert, update and delete commands.
        adp = New OleDbDataAdapter(strReportQuery, CType(Session("cnGlobal"), OleDbConnection))
        cb = New OleDbCommandBuilder(adp)
        ' OverwriteChanges makes the generated update and delete commands match rows on the key
        ' columns only, not on every original value.
        cb.ConflictOption = ConflictOption.OverwriteChanges
        adp.InsertCommand = cb.GetInsertCommand
        adp.UpdateCommand = cb.GetUpdateCommand
        adp.DeleteCommand = cb.GetDeleteCommand
        ' The "Qry" table ends up with the Query columns and zero rows, so NewRow below has the
        ' right shape.
        adp.Fill(myData, "Qry")
        strGroupName = Trim(txtMemorizeReportName.Text) & ""
        If strGroupName <> "" Then
            Dim drow As DataRow = myData.Tables("Qry").NewRow()
            ' Each save gets a fresh GUID key, so saving the same name twice creates two separate
            ' rows.
            drow("QueryID") = System.Guid.NewGuid()
            drow("QueryName") = strGroupName & ""
            drow("QueryString") = Trim(txtQuery.Text) & ""
            ' CInt on a Boolean gives -1 for True and 0 for False, so a checked box is stored as
            ' -1.
            drow("QueryAppend") = CInt(chkAppend.Checked)
            drow("Q1On") = CInt(chk1.Checked)
            drow("Q1And") = CInt(opt1a.Checked)
            ' The "None" entry of a field dropdown is stored as an empty string.
            drow("Q1Field") = IIf(cmbField1.SelectedValue = "None", "", cmbField1.SelectedValue)
            ' A date box whose text is empty or not a valid date is stored as an empty string.
            If IsDate(txtDateFrom1.Text) Then drow("Q1From") = gf_ConvertDateToString(CDate(txtDateFrom1.Text).Day, CDate(txtDateFrom1.Text).Month, CDate(txtDateFrom1.Text).Year) Else drow("Q1From") = ""
            If IsDate(txtDateTo1.Text) Then drow("Q1To") = gf_ConvertDateToString(CDate(txtDateTo1.Text).Day, CDate(txtDateTo1.Text).Month, CDate(txtDateTo1.Text).Year) Else drow("Q1To") = ""

            drow("Q2On") = CInt(chk2.Checked)
            drow("Q2And") = CInt(opt2a.Checked)
            drow("Q2Field") = IIf(cmbField2.SelectedValue = "None", "", cmbField2.SelectedValue)
            If IsDate(txtDateFrom2.Text) Then drow("Q2From") = gf_ConvertDateToString(CDate(txtDateFrom2.Text).Day, CDate(txtDateFrom2.Text).Month, CDate(txtDateFrom2.Text).Year) Else drow("Q2From") = ""
            If IsDate(txtDateTo2.Text) Then drow("Q2To") = gf_ConvertDateToString(CDate(txtDateTo2.Text).Day, CDate(txtDateTo2.Text).Month, CDate(txtDateTo2.Text).Year) Else drow("Q2To") = ""

            ' Only slots 1 and 2 have date boxes. Slots 3 to 8 store flags here and take their
            ' From and To values further down.
            drow("Q3On") = CInt(chk3.Checked)
            drow("Q4On") = CInt(chk4.Checked)
            drow("Q5On") = CInt(chk5.Checked)
            drow("Q6On") = CInt(chk6.Checked)
            drow("Q7On") = CInt(chk7.Checked)
            drow("Q8On") = CInt(chk8.Checked)

            drow("Q3And") = CInt(Opt3a.Checked)
            drow("Q4And") = CInt(Opt4a.Checked)
            drow("Q5And") = CInt(Opt5a.Checked)
            drow("Q6And") = CInt(Opt6a.Checked)
            drow("Q7And") = CInt(Opt7a.Checked)
            drow("Q8And") = CInt(Opt8a.Checked)
            drow("Q1Not") = CInt(chkNOT1.Checked)
            drow("Q2Not") = CInt(chkNOT2.Checked)
            drow("Q3Not") = CInt(chkNOT3.Checked)
            drow("Q4Not") = CInt(chkNOT4.Checked)
            drow("Q5Not") = CInt(chkNOT5.Checked)
            drow("Q6Not") = CInt(chkNOT6.Checked)
            drow("Q7Not") = CInt(chkNOT7.Checked)
            drow("Q8Not") = CInt(chkNOT8.Checked)
            drow("IsPrivate") = CInt(chkIsPrivate.Checked)
            drow("Q3Field") = IIf(cmbField3.SelectedValue = "None", "", cmbField3.SelectedValue)
            drow("Q4Field") = IIf(cmbField4.SelectedValue = "None", "", cmbField4.SelectedValue)
            drow("Q5Field") = IIf(cmbField5.SelectedValue = "None", "", cmbField5.SelectedValue)
            drow("Q6Field") = IIf(cmbField6.SelectedValue = "None", "", cmbField6.SelectedValue)

            Dim myStrArray() As String
            Dim strFieldName As String = ""
            ' Values look like "a^b^..."; the second segment is swapped for
            ' gf_GetReportFieldName's result. The other segments are kept as they are.
            If cmbField7.SelectedValue <> "None" AndAlso cmbField7.SelectedValue.Contains("^") Then
                myStrArray = cmbField7.SelectedValue.Split("^")
                myStrArray(1) = gf_GetReportFieldName(myStrArray(1), "")
                strFieldName = String.Join("^", myStrArray)
                drow("Q7Field") = strFieldName
            Else
                ' Any value without a caret is stored as empty, as well as "None".
                drow("Q7Field") = ""
            End If
            If cmbField8.SelectedValue <> "None" AndAlso cmbField8.SelectedValue.Contains("^") Then
                myStrArray = cmbField8.SelectedValue.Split("^")
                myStrArray(1) = gf_GetReportFieldName(myStrArray(1), "")
                strFieldName = String.Join("^", myStrArray)
                drow("Q8Field") = strFieldName
            Else
                drow("Q8Field") = ""
            End If

            ' Slots 3 to 6 read the dropdown when it is shown and otherwise the text box numbered
            ' two lower. For example, Q3 falls back to TxtFrom1. Slots 7 and 8 always read
            ' TxtFrom5 and TxtFrom6.
            If cmbFrom3.Visible = True Then
                drow("Q3From") = cmbFrom3.SelectedItem.Text
            Else
                drow("Q3From") = Trim(TxtFrom1.Text) & ""
            End If

            If cmbFrom4.Visible = True Then
                drow("Q4From") = cmbFrom4.SelectedItem.Text
            Else
                drow("Q4From") = Trim(TxtFrom2.Text) & ""
            End If

            If cmbFrom5.Visible = True Then
                drow("Q5From") = cmbFrom5.SelectedItem.Text
            Else
                drow("Q5From") = Trim(TxtFrom3.Text) & ""
            End If

            If cmbFrom6.Visible = True Then
                drow("Q6From") = cmbFrom6.SelectedItem.Text
            Else
                drow("Q6From") = Trim(TxtFrom4.Text) & ""
            End If
            drow("Q7From") = Trim(TxtFrom5.Text) & ""
            drow("Q8From") = Trim(TxtFrom6.Text) & ""

            ' This uses the same dropdown-or-textbox choice as the From values, with TxtTo1 to
            ' TxtTo4 as fallbacks.
            If cmbTo3.Visible = True Then
                drow("Q3To") = cmbTo3.SelectedItem.Text
            Else
                drow("Q3To") = Trim(TxtTo1.Text) & ""
            End If

            If cmbTo4.Visible = True Then
                drow("Q4To") = cmbTo4.SelectedItem.Text
            Else
                drow("Q4To") = Trim(TxtTo2.Text) & ""
            End If

            If cmbTo5.Visible = True Then
                drow("Q5To") = cmbTo5.SelectedItem.Text
            Else
                drow("Q5To") = Trim(TxtTo3.Text) & ""
            End If

            If cmbTo6.Visible = True Then
                drow("Q6To") = cmbTo6.SelectedItem.Text
            Else
                drow("Q6To") = Trim(TxtTo4.Text) & ""
            End If
            drow("Q7To") = Trim(TxtTo5.Text) & ""
            drow("Q8To") = Trim(TxtTo6.Text) & ""


            ' A From value is tagged only when it has text or the picker no longer reads "SELECT
            ' ITEMS" in any case. Range keeps the typed value, e.g. "BRINOMEX_RANGE^100"; discrete
            ' replaces it with the picked items. To columns are never tagged.
            If drow("Q3From") <> "" Or txtDiscrete1.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange1.Checked = True Then
                    drow("Q3From") = "BRINOMEX_RANGE^" & drow("Q3From")
                Else
                    ' The filter number is the slot number minus two, so Q3 reads "_SelectItem1".
                    ' If the helper returns Nothing, VB's & treats it as empty and the stored
                    ' value is just the prefix.
                    drow("Q3From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(1)
                End If
            End If

            If drow("Q4From") <> "" Or txtDiscrete2.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange2.Checked = True Then
                    drow("Q4From") = "BRINOMEX_RANGE^" & drow("Q4From")
                Else
                    drow("Q4From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(2)
                End If
            End If

            If drow("Q5From") <> "" Or txtDiscrete3.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange3.Checked = True Then
                    drow("Q5From") = "BRINOMEX_RANGE^" & drow("Q5From")
                Else
                    drow("Q5From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(3)
                End If
            End If

            If drow("Q6From") <> "" Or txtDiscrete4.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange4.Checked = True Then
                    drow("Q6From") = "BRINOMEX_RANGE^" & drow("Q6From")
                Else
                    drow("Q6From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(4)
                End If
            End If

            If drow("Q7From") <> "" Or txtDiscrete5.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange5.Checked = True Then
                    drow("Q7From") = "BRINOMEX_RANGE^" & drow("Q7From")
                Else
                    drow("Q7From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(5)
                End If
            End If

            If drow("Q8From") <> "" Or txtDiscrete6.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange6.Checked = True Then
                    drow("Q8From") = "BRINOMEX_RANGE^" & drow("Q8From")
                Else
                    drow("Q8From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(6)
                End If
            End If

            drow("QSand") = CInt(OptQSa.Checked)
            drow("QSOn") = CInt(OptQSo.Checked)
            ' LastUpdated and CreatedOn both come from the local clock converted to UTC.
            drow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            drow("Q1DateRange") = cmbDate1.SelectedValue
            drow("Q2DateRange") = cmbDate2.SelectedValue
            drow("IsLegacy") = 0
            drow("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' In SAVEAS mode the new row copies IsSystemFilter from the query being saved from.
            ' That query's ID is the selected node's parent value, unless the parent is the
            ' "Reports" root. In that case it is the selected value cut at its last backslash,
            ' e.g. "abc\x.rpt" becomes "abc".
            If Not ViewState("SaveMemorizedReport") Is Nothing AndAlso ViewState("SaveMemorizedReport") = "SAVEAS" Then
                Dim nodeValue As String = tvMemorized.SelectedNode.Parent.Value
                If nodeValue <> "Reports" Then
                    nodeValue = tvMemorized.SelectedNode.Parent.Value
                Else
                    nodeValue = tvMemorized.SelectedNode.Value.Remove(tvMemorized.SelectedNode.Value.LastIndexOf("\"))
                End If

                ' The "-1" default of strDBsels is replaced by whatever the scalar lookup returns.
                strDBsels = gf_ExecuteQueryScalar("SELECT  isSystemFilter  FROM  Query  WHERE  QueryID='" & nodeValue.Replace("'", "''") & "'", Session("cnGlobal"))
                drow("IsSystemFilter") = strDBsels
            ElseIf (Not ViewState("SaveMemorizedReport") Is Nothing AndAlso ViewState("SaveMemorizedReport") = "MEMORIZE_SEARCHED") Or _
                (Not ViewState("SaveMemorizedReport") Is Nothing AndAlso ViewState("SaveMemorizedReport") = "MEMORIZE_FAVORITE") Then
                drow("IsSystemFilter") = 0
            Else
                drow("IsSystemFilter") = 0
            End If
            drow("EmployeeID") = Session("gs_UserID")
            ' MemorizedGroup is assigned only when grouping is ticked. It takes the typed name for
            ' a new group and the dropdown value otherwise. When grouping is not ticked, the
            ' column is left unassigned.
            If chkMemorizeReportGroup.Checked Then
                If chkNewGroup.Checked Then
                    drow("MemorizedGroup") = txtMemorizeReportGroupName.Text
                ElseIf ddReportGroupList.SelectedValue IsNot Nothing Then
                    drow("MemorizedGroup") = ddReportGroupList.SelectedValue
                End If
            End If
            ' txtpnl picks which tree supplies the report. 1 is the report tree, or the ViewState
            ' report name when nothing is selected there. 2 is the memorized tree and 3 is
            ' favorites. Any other value leaves ReportID and QueryReport unassigned.
            If txtpnl.Value = 1 Then
                'get query repot name from node val only ELSE file path will be over 50 characters for db table
                If tv.SelectedNode Is Nothing Then
                    Dim lstrRptID As Object
                    lstrRptID = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & CStr(ViewState("lvs_ReportName") & "").Replace("'", "''") & "';", Session("cnGlobal"))
                    ' ReportID is set only when the lookup's result text is neither "0" nor empty.
                    ' Otherwise it stays unassigned.
                    If lstrRptID.ToString <> "0" And lstrRptID.ToString <> "" Then drow("ReportID") = lstrRptID
                    drow("QueryReport") = ViewState("lvs_ReportName")
                Else
                    Dim lstrRptID As Object
                    lstrRptID = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                    If lstrRptID.ToString <> "0" And lstrRptID.ToString <> "" Then drow("ReportID") = lstrRptID
                    ' Only the file name part of the node path is kept, e.g. "dir\rep.rpt" becomes
                    ' "rep.rpt".
                    drow("QueryReport") = System.IO.Path.GetFileName(tv.SelectedNode.Value.Trim)
                End If

            ElseIf txtpnl.Value = 2 Then
                Dim lstrRptID As Object
                ' In a memorized node value the second backslash segment is the report file name,
                ' e.g. "id\rep.rpt" gives "rep.rpt".
                lstrRptID = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & tvMemorized.SelectedNode.Value.Split("\")(1).Replace("'", "''") & "';", Session("cnGlobal"))
                If lstrRptID.ToString <> "0" And lstrRptID.ToString <> "" Then drow("ReportID") = lstrRptID
                drow("QueryReport") = tvMemorized.SelectedNode.Value.Split("\")(1)
            ElseIf txtpnl.Value = 3 Then 'fav
                Dim lstrRptID As Object
                ' For a favorite, the first segment of the node value is used directly as the
                ' ReportID, with no lookup.
                lstrRptID = tvFavorites.SelectedNode.Value.Split("\")(0)
                If lstrRptID.ToString <> "0" And lstrRptID.ToString <> "" Then drow("ReportID") = lstrRptID
                drow("QueryReport") = tvFavorites.SelectedNode.Value.Split("\")(1)
            End If
            ' Clearing the mode makes the next save start without SAVEAS or memorize state.
            ViewState("SaveMemorizedReport") = Nothing
            '--------------------- Update the ReportDatatable for all future memorized reports
            Dim mR As DataRow

            ' On first use the session table is created with ID and QueryID columns. It is stored
            ' in Session before the row is added, so the DirectCast below finds it.
            If Not Session("ReportCenterMemDT") Is Nothing Then
                mR = CType(Session("ReportCenterMemDT"), DataTable).NewRow
            Else
                Dim dtRptCenterMemFavorites As New DataTable
                dtRptCenterMemFavorites.Columns.Add("ID")
                dtRptCenterMemFavorites.Columns.Add("QueryID")
                mR = dtRptCenterMemFavorites.NewRow
                Session("ReportCenterMemDT") = dtRptCenterMemFavorites
            End If

            ' The display text joins the name and the report, e.g. "Sales |. rep.rpt".
            mR(0) = drow("QueryName") & " |. " & drow("QueryReport")

            mR(1) = drow("QueryID").ToString & ""

            ' The session row is added before the database write, so it remains even if the update
            ' below fails.
            DirectCast(Session("ReportCenterMemDT"), DataTable).Rows.Add(mR)
            '--------END
            myData.Tables("Qry").Rows.Add(drow)
            Try
                If myData.HasChanges(DataRowState.Added) Then
                    ' Update runs the generated insert for the single added row. The tree is
                    ' reloaded only when at least one row was written.
                    Dim rowsChanged As Integer = adp.Update(myData.Tables("Qry"))
                    If rowsChanged > 0 Then
                        fp_FillMemorizedReportTree()
                    End If
                End If
            Catch e As Exception
                ' Any failure from the adapter or the tree refresh goes to the shared handler with
                ' False, and the method then returns normally.
                gp_ExceptionHandler(e, False)
            End Try
        End If
    End Sub
    Protected Sub lnkMemorize_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkMemorize.Click
        ' Passing Nothing marks a plain memorize, as opposed to Save As.
        fp_MemorizeToolbarClick(Nothing)
    End Sub
    Protected Sub lnkSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveAs.Click
        ' The ID of the link that raised the event is passed on, so the toolbar routine receives
        ' "lnkSaveAs" for this button.
        Dim lstrMenuItem As String = DirectCast(sender, System.Web.UI.WebControls.LinkButton).ID.ToString()
        fp_MemorizeToolbarClick(lstrMenuItem)
    End Sub

    Protected Sub lnkMemorizeOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkMemorizeOk.Click
        fp_MemorizePanelOKClick()
    End Sub
    ''' <summary>
    ''' Reads table "_SelectItem" plus the number and joins the chosen value of every row whose Sel
    ''' is non-zero, separated by Chr(254). For example, selected A, B, C gives "A" &amp; Chr(254)
    ''' &amp; "B" &amp; Chr(254) &amp; "C". It returns an empty string when no row is selected. It
    ''' returns Nothing when the table is absent or any step throws, for example when the table has
    ''' no rows.
    ''' </summary>
    Function fp_MakeDiscreteFilterString(ByVal pFilterNum As String) As String
        Dim lInt As Integer
        Dim lStr As String
        Dim lStrSep As String
        Dim lInt2 As Integer
        Dim lDV As DataView
        Dim lDt As DataTable
        Dim c_aryFilterNumMapping(4) As String
        Dim lStrVal As String = ""
        lDt = New DataTable
        If Not Session("ds_Filters") Is Nothing Then
            ' Working on a copy keeps the RowFilter set below off the session's own tables.
            ' Without a session copy, the existing ds_Filters field is used.
            ds_Filters = CType(Session("ds_Filters"), DataSet).Copy
        End If
        lStr = "_SelectItem" & pFilterNum
        Try
            If Not ds_Filters.Tables(lStr) Is Nothing Then
                ' The first row's last two cells hold flags as text. "True" or "False" converts to
                ' Boolean, and any other text throws and is swallowed. The second-to-last cell
                ' picks the value column: False reads column 0 and True reads column 1.
                Dim lSelIsNum As Boolean = ds_Filters.Tables(lStr).Rows(0)(ds_Filters.Tables(lStr).Columns.Count - 2).ToString
                Dim lSelQuote As Boolean = ds_Filters.Tables(lStr).Rows(0)(ds_Filters.Tables(lStr).Columns.Count - 1).ToString
                lDV = ds_Filters.Tables(lStr).DefaultView
                lDV.RowFilter = "Sel <> 0"
                lDt = lDV.ToTable
                If lSelIsNum = False Then
                    lInt = 0
                Else
                    lInt = 1
                End If
                If lSelQuote = False Then
                    lStrSep = "'"
                Else
                    lStrSep = String.Empty
                End If

                For lInt2 = 0 To lDt.Rows.Count - 1
                    If lInt2 <> 0 Then
                        lStrVal += Chr(254) & lDt.Rows(lInt2)(lInt)
                    Else
                        lStrVal = lDt.Rows(lInt2)(lInt)
                    End If
                Next
                ' Resetting the filter restores the view to all rows after the values have been
                ' read.
                lDV.RowFilter = Nothing
                Return lStrVal
            End If
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reloads the distinct non-empty group names into the dropdown. If any exist, the first is
    ''' selected and existing-group mode is set. Otherwise the dialog starts in new-group mode.
    ''' Grouping is then unticked, the group controls are disabled and both name boxes are cleared,
    ''' so the dialog always starts ungrouped. Errors are silently ignored.
    ''' </summary>
    Private Sub fp_FillGroupCombo()
        Dim strQuery As String
        Try
            strQuery = ""
            strQuery = "SELECT DISTINCT MemorizedGroup FROM Query WHERE MemorizedGroup IS NOT NULL AND MemorizedGroup <> '' ORDER BY MemorizedGroup;"
            ddReportGroupList.DataValueField = "MemorizedGroup"
            ddReportGroupList.DataTextField = "MemorizedGroup"
            ddReportGroupList.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strQuery, True)
            ddReportGroupList.DataBind()
            If ddReportGroupList.Items.Count > 0 Then
                ddReportGroupList.SelectedIndex = 0
                chkNewGroup.Checked = False
            Else
                chkNewGroup.Checked = True
            End If
            chkMemorizeReportGroup.Checked = False

            ' Exactly one of the dropdown and the new-group textbox is visible at a time.
            ddReportGroupList.Visible = Not chkNewGroup.Checked
            txtMemorizeReportGroupName.Visible = chkNewGroup.Checked

            ddReportGroupList.Enabled = False
            txtMemorizeReportGroupName.Enabled = False
            chkNewGroup.Enabled = False
            txtMemorizeReportGroupName.Text = ""
            txtMemorizeReportName.Text = ""
        Catch ex As Exception
        End Try

    End Sub
    Protected Sub chkNewGroup_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNewGroup.CheckedChanged
        ' The grouping checkbox is left enabled only if it is currently ticked.
        chkMemorizeReportGroup.Enabled = chkMemorizeReportGroup.Checked
        ddReportGroupList.Visible = Not chkNewGroup.Checked
        txtMemorizeReportGroupName.Visible = chkNewGroup.Checked


    End Sub
    Protected Sub chkMemorizeReportGroup_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMemorizeReportGroup.CheckedChanged
        ' All three group controls are enabled or disabled together with the grouping checkbox,
        ' which is the same flag fp_savenew checks before reading them.
        ddReportGroupList.Enabled = chkMemorizeReportGroup.Checked
        txtMemorizeReportGroupName.Enabled = chkMemorizeReportGroup.Checked
        chkNewGroup.Enabled = chkMemorizeReportGroup.Checked
    End Sub

End Class
