' Lets the user pick discrete filter values for report fields 3 to 8 from a pop-up grid. Item
' button n (1 to 6) runs fp_ShowFilterGrid. That either hides the open grid and finalises the
' selection, or shows the grid bound to the table "_SelectItem"n in the session DataSet
' "ds_Filters", querying that table only when it is not already there. Ticks in the grid are
' written back to the table's Sel column by fp_StoreGridTicks before paging or closing.
' fp_FinalizeSelection then turns them into a count in txtDiscreten, or drops the table when
' nothing is ticked. Session("CurrentCombo") records which field the grid shows, and the paging
' handler reads it back.
Imports System.Web.UI.WebControls


Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs pSQL on pConn and returns the rows as a standalone DataTable that is not attached to
    ''' any DataSet, so the caller can name it and add it to one. An exception raised while filling
    ''' is discarded by the empty Catch, and the function then returns Nothing.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As System.Data.DataTable
        Dim da As OleDbDataAdapter
        Try
            Dim dtResult As New System.Data.DataTable
            da = New OleDbDataAdapter(pSQL, pConn)
            With dtResult
                ' BeginLoadData suspends notifications, index upkeep and constraint checks while
                ' Fill loads the rows; EndLoadData restores them.
                .BeginLoadData()
                da.Fill(dtResult)
                .EndLoadData()
            End With
            Return dtResult


        Catch Err As Exception
        Finally
            ' The adapter is disposed on both the success and the failure path; the returned table
            ' does not depend on it.
            da.Dispose()
        End Try
    End Function


    Protected Sub gridSI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridSI.ItemDataBound
        ' Only the header row is passed on, one cell text at a time; data rows are left exactly as
        ' bound.
        If e.Item.ItemType = ListItemType.Header Then
            For intCol As Integer = 0 To e.Item.Cells.Count - 1
                If e.Item.Cells(intCol).Text IsNot Nothing Then fp_CustomLabelFieldHeadings(e.Item.Cells(intCol).Text)
            Next
        End If
    End Sub
    Protected Sub Grid_SelectItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridSI.PageIndexChanged
        ' Every failing statement is skipped and the next one runs. If CurrentCombo is missing or
        ' not 1 to 6, TblString stays unset and the later table lookups get no table name.
        On Error Resume Next
        Dim TblString As String
        ' CurrentCombo holds the number stored by fp_ShowFilterGrid, so ToString yields "1" to "6"
        ' and picks the matching session table.
        Select Case Session("CurrentCombo").ToString
            Case "1" : TblString = "_SelectItem1"
            Case "2" : TblString = "_SelectItem2"
            Case "3" : TblString = "_SelectItem3"
            Case "4" : TblString = "_SelectItem4"
            Case "5" : TblString = "_SelectItem5"
            Case "6" : TblString = "_SelectItem6"
        End Select
        ' The ticks of the page being left are copied to the table before the page changes.
        fp_StoreGridTicks(TblString)
        ' This must follow fp_StoreGridTicks, which uses CurrentPageIndex to find the table rows
        ' of the page being left. Changing the page first would write the ticks into rows of the
        ' new page.
        gridSI.CurrentPageIndex = e.NewPageIndex
        ' Columns are rebuilt from the table before binding; fp_MakeGridColumns appends them to
        ' gridSI.Columns.
        fp_MakeGridColumns(CType(Session("ds_Filters"), System.Data.DataSet).Tables(TblString))
        gp_BindGrid(gridSI, CType(Session("ds_Filters"), System.Data.DataSet).Tables(TblString))
        ' Clears any highlighted row so that no selection carries over to the new page.
        gridSI.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Every item button shares fp_ShowFilterGrid, which takes the field number from the last
    ''' character of the sender's ID.
    ''' </summary>
    Protected Sub btnSelectItems1_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems1.Click
        fp_ShowFilterGrid(sender)
    End Sub
    Sub fp_ShowFilterGrid(ByVal Sender As Object)
        Dim ItemId = Sender.ID
        Dim ShowOnly As Boolean
        Dim fldcaption As String
        Dim FldId As String
        Dim TblString As String
        Dim Target As String
        Dim screenField As String
        Dim blnDateNoDay As Boolean
        Dim cmbFr As DropDownList
        Dim cmbT As DropDownList
        Dim blnNumeric As Boolean
        Dim dtRef As DataTable
        Dim SQLFld As String
        Dim SQL As String

        ' Takes the last character of the button ID. For example, "btnSelectItems3" gives "3",
        ' which stands for screen field cmbField5 (button n pairs with cmbField n+2).
        FldId = ItemId.Substring(Sender.ID.Length - 1, 1)
        ' The picker opens only when the paired field combo holds a real field; an empty text or
        ' "None" leaves the panel as it is.
        Select Case FldId
            Case "1" : If cmbField3.Text = "" Or cmbField3.Text = "None" Then Exit Sub
            Case "2" : If cmbField4.Text = "" Or cmbField4.Text = "None" Then Exit Sub
            Case "3" : If cmbField5.Text = "" Or cmbField5.Text = "None" Then Exit Sub
            Case "4" : If cmbField6.Text = "" Or cmbField6.Text = "None" Then Exit Sub
            Case "5" : If cmbField7.Text = "" Or cmbField7.Text = "None" Then Exit Sub
            Case "6" : If cmbField8.Text = "" Or cmbField8.Text = "None" Then Exit Sub
        End Select
        ' ShowOnly is True when a different button from the one currently shown was clicked. With
        ' no CurrentCombo in the session it stays False.
        If Session("CurrentCombo") IsNot Nothing Then ShowOnly = Not Sender.ID.ToString.EndsWith(Session("CurrentCombo").ToString)
        ' Clicking the same button while the panel is visible acts as a close: the panel is hidden
        ' and the ticks are counted, instead of reloading the grid.
        If pnlgrid.Style.Item("display") = "block" And ShowOnly = False Then
            pnlgrid.Style.Add("display", "none")
            Call fp_FinalizeSelection(Sender.ID)
            Exit Sub
        End If

        pnlgrid.Style.Add("display", "block")
        ' The panel position comes from hidden fields, and "px" is appended to each value.
        pnlgrid.Style.Add("top", hdnFieldPanelGridTop.Value.ToString & "px")
        pnlgrid.Style.Add("left", hdnFieldPanelGridLeft.Value.ToString & "px")
        gridSI.DataSource = Nothing
        ' Parms is sized 0 to 4 here, but the array returned by fp_SetSQL replaces it at the call
        ' below.
        Dim Parms() As String = New String(4) {}
        Select Case FldId
            Case "1"
                ' FldId is renumbered from the button number to the field number: button 1 becomes
                ' field "3", and fp_SetSQL receives that.
                FldId = "3"
                fldcaption = cmbField3.SelectedItem.Text.Trim
                screenField = cmbField3.ID
                TblString = "_SelectItem1"
                ' Stored as an Integer. The paging handler and the ShowOnly test compare it
                ' through ToString, as "1".
                Session("CurrentCombo") = 1
                ' When the table is already in ds_Filters, the grid is rebound to it without a new
                ' query. This keeps the Sel ticks made earlier for this field.
                If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "2"
                FldId = "4"
                fldcaption = cmbField4.SelectedItem.Text.Trim
                screenField = cmbField4.ID
                TblString = "_SelectItem2"
                Session("CurrentCombo") = 2
                If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "3"
                FldId = "5"
                fldcaption = cmbField5.SelectedItem.Text.Trim
                screenField = cmbField5.ID
                TblString = "_SelectItem3"
                Session("CurrentCombo") = 3
                If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "4"
                FldId = "6"
                fldcaption = cmbField6.SelectedItem.Text.Trim
                screenField = cmbField6.ID
                TblString = "_SelectItem4"
                Session("CurrentCombo") = 4
                If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "5"
                FldId = "7"
                fldcaption = cmbField7.SelectedItem.Text.Trim
                screenField = cmbField7.ID
                TblString = "_SelectItem5"
                Session("CurrentCombo") = 5
                If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "6"
                FldId = "8"
                fldcaption = cmbField8.SelectedItem.Text.Trim
                screenField = cmbField8.ID
                TblString = "_SelectItem6"
                Session("CurrentCombo") = 6
                If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") IsNot Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
        End Select
        Try
            ' An empty caption ends the method after the panel has already been shown with no data
            ' source.
            If fldcaption = "" Then Exit Sub
            ' Parms(0) is the query, Parms(1) a field name, Parms(2) the date-without-day flag and
            ' Parms(3) the numeric flag.
            Parms = fp_SetSQL(fldcaption, FldId)
            SQL = Parms(0)
            SQLFld = Parms(1)
            ' Parms(2) and Parms(3) are converted implicitly to Boolean. A value that cannot
            ' convert throws, and the Catch below passes the exception on.
            blnDateNoDay = Parms(2)
            blnNumeric = Parms(3)
            ' The field's From/To range drop-downs are disabled once its item list is loaded.
            ' OptRange1_CheckedChanged turns them back on for field 3.
            Select Case screenField.ToUpper
                Case "CMBFIELD3" : cmbFr = cmbFrom3 : cmbT = cmbTo3
                Case "CMBFIELD4" : cmbFr = cmbFrom4 : cmbT = cmbTo4
                Case "CMBFIELD5" : cmbFr = cmbFrom5 : cmbT = cmbTo5
                Case "CMBFIELD6" : cmbFr = cmbFrom6 : cmbT = cmbTo6
                ' Fields 7 and 8 have no range drop-downs on the page; lists of their own, never shown,
                ' leave field 6's drop-downs enabled.
                Case "CMBFIELD7" : cmbFr = New DropDownList : cmbT = New DropDownList
                Case "CMBFIELD8" : cmbFr = New DropDownList : cmbT = New DropDownList
            End Select
            cmbFr.Enabled = False : cmbT.Enabled = False
            Target = WebSuite.mdlReports.gf_GetReportFieldName(cmbField3.Text.Trim, "NA")
            ' The query runs on the OleDbConnection kept in Session("cnGlobal").
            dtRef = gf_GetDataTable_NoDataSet(SQL, CType(Session("cnGlobal"), OleDbConnection))
            ' The table name must equal TblString, because every later lookup in ds_Filters,
            ' including the cache check above, finds the table by this name.
            dtRef.TableName = TblString
            ' ds_Filters is created lazily the first time a list is loaded.
            If CType(Session("ds_Filters"), DataSet) Is Nothing Then Session("ds_Filters") = New System.Data.DataSet
            ' Tables.Add would throw on a second table with the same name. This point is reached
            ' only when the cache check above found no table of this name.
            CType(Session("ds_Filters"), DataSet).Tables.Add(dtRef)
            Dim i As Integer
            For i = 0 To dtRef.Columns.Count - 1
                ' The Sel column gets no BoundColumn. Its tick box is read by fp_StoreGridTicks
                ' from the first cell's second control, not from a bound field.
                If dtRef.Columns(i).Caption <> "Sel" Then
                    Dim bc As New BoundColumn
                    bc.HeaderText = dtRef.Columns(i).Caption
                    bc.DataField = dtRef.Columns(i).ColumnName
                    ' These three columns are bound but hidden, so their values travel with the
                    ' grid without being shown.
                    If dtRef.Columns(i).ColumnName = "ComboOrder" Or dtRef.Columns(i).ColumnName = "CustomValues" Or dtRef.Columns(i).ColumnName = "IsNumericValue" Then
                        bc.Visible = False
                    Else
                        bc.Visible = True
                    End If
                    ' Columns are appended after any already in gridSI.Columns. The index used
                    ' further down counts every column in that collection.
                    gridSI.Columns.Add(bc)
                End If
            Next
            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables(TblString)
            gridSI.DataBind()
            ' When fp_SetSQL reports a date field without a day part, the column at index 2 is
            ' hidden after binding.
            If blnDateNoDay = True Then gridSI.Columns(2).Visible = False
        Catch
            ' Rethrows with the original stack trace, so failures reach the page's own error
            ' handling.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Copies the ticks of the grid's page into the Sel column of the session table, grid item i
    ''' to the table row at the current page offset. A missing table or row skips only that item.
    ''' </summary>
    Private Sub fp_StoreGridTicks(ByVal pTable As String)
        Dim i As Integer
        Dim chk As Boolean
        For i = 0 To gridSI.Items.Count - 1
            ' The cast to CheckBox sits outside the Try, so a cell whose second control is not a
            ' CheckBox throws out of the loop.
            chk = CType(gridSI.Items(i).Cells(0).Controls(1), Web.UI.WebControls.CheckBox).Checked
            Try
                ' The row index is the page offset plus the item index. For example, with PageSize
                ' 10 on page index 2, grid item 3 writes row 23.
                CType(Session("ds_Filters"), DataSet).Tables(pTable).Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i).Item("Sel") = chk
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Sender is a button ID such as "btnSelectItems2". Any other string matches no case and
    ''' changes nothing.
    ''' </summary>
    Sub fp_FinalizeSelection(ByVal Sender As String)
        Select Case Sender
            Case "btnSelectItems1"
                If Session("ds_Filters") IsNot Nothing Then
                    ' The visible page's ticks are saved first, so the count below includes
                    ' changes made since the last page change.
                    fp_StoreGridTicks("_SelectItem1")
                    If CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem1") IsNot Nothing Then
                        ' Selects the rows whose Sel is not zero. With three such rows,
                        ' txtDiscrete1 reads "3 Items Selected".
                        Dim Rows() As Data.DataRow = CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem1").Select("Sel <> 0")
                        If Rows.Length > 0 Then
                            txtDiscrete1.Text = Rows.Length & " Items Selected"
                            ' chk3 belongs to field 3, in keeping with the button-n-to-field-n+2
                            ' pairing used in fp_ShowFilterGrid.
                            chk3.Checked = True
                        Else
                            txtDiscrete1.Text = "Select Items"
                            ' Removing the table forces the next open of this picker to query
                            ' afresh instead of reusing the cached list.
                            CType(Session("ds_Filters"), System.Data.DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                End If
            Case "btnSelectItems2"
                If Session("ds_Filters") IsNot Nothing Then
                    fp_StoreGridTicks("_SelectItem2")
                    If CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem2") IsNot Nothing Then
                        Dim Rows() As Data.DataRow = CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem2").Select("Sel <> 0")
                        If Rows.Length > 0 Then
                            txtDiscrete2.Text = Rows.Length & " Items Selected"
                            chk4.Checked = True
                        Else
                            txtDiscrete2.Text = "Select Items"
                            CType(Session("ds_Filters"), System.Data.DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                End If
            Case "btnSelectItems3"
                If Session("ds_Filters") IsNot Nothing Then
                    fp_StoreGridTicks("_SelectItem3")
                    If CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem3") IsNot Nothing Then
                        Dim Rows() As Data.DataRow = CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem3").Select("Sel <> 0")
                        If Rows.Length > 0 Then
                            txtDiscrete3.Text = Rows.Length & " Items Selected"
                            chk5.Checked = True
                        Else
                            txtDiscrete3.Text = "Select Items"
                            CType(Session("ds_Filters"), System.Data.DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If
                End If
            Case "btnSelectItems4"
                If Session("ds_Filters") IsNot Nothing Then
                    fp_StoreGridTicks("_SelectItem4")
                    If CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem4") IsNot Nothing Then
                        Dim Rows() As Data.DataRow = CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem4").Select("Sel <> 0")
                        If Rows.Length > 0 Then
                            txtDiscrete4.Text = Rows.Length & " Items Selected"
                            chk6.Checked = True
                        Else
                            txtDiscrete4.Text = "Select Items"
                            CType(Session("ds_Filters"), System.Data.DataSet).Tables.Remove("_SelectItem4")
                        End If
                    End If
                End If
            Case "btnSelectItems5"
                If Session("ds_Filters") IsNot Nothing Then
                    fp_StoreGridTicks("_SelectItem5")
                    If CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem5") IsNot Nothing Then
                        Dim Rows() As Data.DataRow = CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem5").Select("Sel <> 0")
                        If Rows.Length > 0 Then
                            txtDiscrete5.Text = Rows.Length & " Items Selected"
                            chk7.Checked = True
                        Else
                            txtDiscrete5.Text = "Select Items"
                            CType(Session("ds_Filters"), System.Data.DataSet).Tables.Remove("_SelectItem5")
                        End If
                    End If
                End If
            Case "btnSelectItems6"
                If Session("ds_Filters") IsNot Nothing Then
                    fp_StoreGridTicks("_SelectItem6")
                    If CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem6") IsNot Nothing Then
                        Dim Rows() As Data.DataRow = CType(Session("ds_Filters"), System.Data.DataSet).Tables("_SelectItem6").Select("Sel <> 0")
                        If Rows.Length > 0 Then
                            txtDiscrete6.Text = Rows.Length & " Items Selected"
                            chk8.Checked = True
                        Else
                            txtDiscrete6.Text = "Select Items"
                            CType(Session("ds_Filters"), System.Data.DataSet).Tables.Remove("_SelectItem6")
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Adds one BoundColumn to gridSI for each column of dt except one captioned Sel, using the
    ''' same visibility rules as the inline loop in fp_ShowFilterGrid. Existing grid columns are not
    ''' cleared first.
    ''' </summary>
    Sub fp_MakeGridColumns(ByVal dt As DataTable)
        Dim i As Integer
        For i = 0 To dt.Columns.Count - 1
            ' The test is on Caption, not ColumnName, so a Sel column whose caption was changed
            ' would get a bound column.
            If dt.Columns(i).Caption <> "Sel" Then
                Dim bc As New BoundColumn
                bc.HeaderText = dt.Columns(i).Caption
                bc.DataField = dt.Columns(i).ColumnName
                If dt.Columns(i).ColumnName = "ComboOrder" Or dt.Columns(i).ColumnName = "CustomValues" Or dt.Columns(i).ColumnName = "IsNumericValue" Then
                    bc.Visible = False
                Else
                    bc.Visible = True
                End If
                gridSI.Columns.Add(bc)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same routing as button 1: the ID's last character, "2", selects field 4 and table
    ''' "_SelectItem2".
    ''' </summary>
    Protected Sub btnSelectItems2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems2.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems3_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems3.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems4_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems4.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Choosing discrete disables the range text boxes and enables the item picker. OptRange1 is
    ''' kept opposite. The list images follow the radio state.
    ''' </summary>
    Protected Sub OptDiscrete1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete1.CheckedChanged
        TxtFrom1.Enabled = Not OptDiscrete1.Checked
        TxtTo1.Enabled = Not OptDiscrete1.Checked
        ImgListFrom1.Enabled = Not OptDiscrete1.Checked
        ImgListTo1.Enabled = Not OptDiscrete1.Checked
        OptRange1.Checked = Not OptDiscrete1.Checked
        ' The discrete text box and the item button are only usable while discrete is chosen.
        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
    End Sub

    ''' <summary>
    ''' Pair 2 works as pair 1 does: range inputs TxtFrom2/TxtTo2 against picker txtDiscrete2 and
    ''' btnSelectItems2, which serves field 4.
    ''' </summary>
    Protected Sub OptDiscrete2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete2.CheckedChanged
        TxtFrom2.Enabled = Not OptDiscrete2.Checked
        TxtTo2.Enabled = Not OptDiscrete2.Checked
        ImgListFrom2.Enabled = Not OptDiscrete2.Checked
        ImgListTo2.Enabled = Not OptDiscrete2.Checked
        OptRange2.Checked = Not OptDiscrete2.Checked
        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
    End Sub

    ''' <summary>
    ''' Pair 3 toggles between range inputs TxtFrom3/TxtTo3 and the picker for field 5.
    ''' </summary>
    Protected Sub OptDiscrete3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete3.CheckedChanged
        TxtFrom3.Enabled = Not OptDiscrete3.Checked
        TxtTo3.Enabled = Not OptDiscrete3.Checked
        ImgListFrom3.Enabled = Not OptDiscrete3.Checked
        ImgListTo3.Enabled = Not OptDiscrete3.Checked
        OptRange3.Checked = Not OptDiscrete3.Checked
        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
    End Sub

    ''' <summary>
    ''' Pair 4 toggles between range inputs TxtFrom4/TxtTo4 and the picker for field 6.
    ''' </summary>
    Protected Sub OptDiscrete4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete4.CheckedChanged
        TxtFrom4.Enabled = Not OptDiscrete4.Checked
        TxtTo4.Enabled = Not OptDiscrete4.Checked
        ImgListFrom4.Enabled = Not OptDiscrete4.Checked
        ImgListTo4.Enabled = Not OptDiscrete4.Checked
        OptRange4.Checked = Not OptDiscrete4.Checked
        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
    End Sub

    ''' <summary>
    ''' The mirror of OptDiscrete1_CheckedChanged: range inputs follow OptRange1, and the discrete
    ''' radio is forced to the opposite value.
    ''' </summary>
    Protected Sub OptRange1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange1.CheckedChanged
        TxtFrom1.Enabled = OptRange1.Checked
        TxtTo1.Enabled = OptRange1.Checked
        ImgListFrom1.Enabled = OptRange1.Checked
        ImgListTo1.Enabled = OptRange1.Checked
        OptDiscrete1.Checked = Not OptRange1.Checked
        ' These read OptDiscrete1 after it has been set on the line above, so they always end up
        ' the opposite of OptRange1.
        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
        ' fp_RemoveDataTbl receives the button number "1", not the field number 3.
        fp_RemoveDataTbl("1")
        chk3.Checked = True
        ' Re-enables the field 3 range drop-downs that fp_ShowFilterGrid disabled when the item
        ' list for button 1 was loaded.
        cmbFrom3.Enabled = True
        cmbTo3.Enabled = True
    End Sub
End Class
