' The code-behind for the service fee schedule page. It sorts the detail grid by rebuilding its
' SQL from Session values, turns edit, delete and print controls on or off, writes master
' FeeSchedule rows, applies security permissions read from a pipe-delimited setting string, and
' checks numeric input. State passes between methods through Session keys such as SFS_AllowUpdate,
' SFS_sSQL, FSID and FindMode, plus ViewState("SFS_AllowDelete"). fp_CheckSecurity has to run
' before the methods that read those permission flags. Assignvals has to run before a per-field
' UpdateMasterSFSTable call, because that call takes its WHERE key from Session("FSID").
Partial Public Class ServiceFeeSchedule
    Inherits BasePage

#Region " Code Used to Manually Sort SQL Via DataGrid "

    ''' <summary>
    ''' Returns True only when each grid row's PriorityNumber cell is non-empty and strictly greater
    ''' than the row before it. For example, 1, 2, 5 gives True, while 1, 1 or a blank cell gives
    ''' False. An empty grid gives True. Because lastPriority starts at -1, the first value must be
    ''' 0 or more. Non-numeric cell text makes CInt throw, and nothing here catches it.
    ''' </summary>
    Private Function ff_IsGridSortedByPriorityAsc() As Boolean
        Dim lastPriority As Integer = -1,
            iCol As Integer = -1,
            s As String = "",
            i As Integer

        iCol = mdlWebUI.GetDataGridBoundColumnIndexByName(SFSGrid, "PriorityNumber")

        '   Find all priority values
        For i = 0 To SFSGrid.Items.Count - 1

            s = SFSGrid.Items(i).Cells(iCol).Text

            ' AndAlso keeps CInt from running on an empty cell, so a blank ends the check with
            ' False instead of throwing.
            If s <> "" AndAlso CInt(s) > lastPriority Then
                lastPriority = CInt(s)
            Else
                Return False
            End If

        Next i
        Return True
    End Function

    ''' <summary>
    ''' Accepts a sort expression only if it matches, ignoring case, the SortExpression of some
    ''' column declared on SFSGrid. Null or empty input returns False. The sort handler relies on
    ''' this before it adds the expression to an ORDER BY clause.
    ''' </summary>
    Private Function fp_IsGridSortExpression(ByVal sExpr As String) As Boolean
        If String.IsNullOrEmpty(sExpr) Then Return False
        For Each col As System.Web.UI.WebControls.DataGridColumn In SFSGrid.Columns
            If String.Equals(col.SortExpression, sExpr, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

#End Region

    Private Sub GridSFS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles SFSGrid.SortCommand
        Dim dt As System.Data.DataTable
        Dim sFilter As String
        Dim sSortExpression As String
        Dim sFSID As String
        Dim sCurrentValue As String
        ' Ignores any sort request whose expression is not one of the grid's own column sort
        ' expressions.
        If Not fp_IsGridSortExpression(e.SortExpression) Then Exit Sub
        ' Reads the user's saved sort, which is a field name with an optional direction suffix
        ' such as "FSBillRate DESC". When nothing is saved, the default is "EmployeeID".
        sCurrentValue = gf_GetSettings(Session("cnGlobal"), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)
        ' Only a value ending in "DESC" counts as descending. Anything else, including " ASC" or
        ' no suffix at all, is treated as ascending.
        If Microsoft.VisualBasic.Right(sCurrentValue, 4) = "DESC" Then
            Session("SFS_LastSortOrder") = "DESC"
        Else
            Session("SFS_LastSortOrder") = "ASC"
        End If
        ' Removes every occurrence of the last four characters and trims the result. "FSBillRate
        ' DESC" becomes "FSBillRate" and "FSBillRate ASC" becomes "FSBillRate". The bare default
        ' "EmployeeID" loses "eeID" and becomes "Employ", which matches no column, so the next
        ' click sorts ascending.
        Session("SFS_LastSortField") = (Replace(sCurrentValue, Microsoft.VisualBasic.Right(sCurrentValue, 4), "")).Trim()
        ' Clicking the saved field again reverses its direction, and a different field always
        ' starts ascending. For example, a saved "FSCostRate ASC" followed by a click on
        ' FSCostRate yields "FSCostRate DESC".
        If Session("SFS_LastSortField") = e.SortExpression.ToString() Then
            If Session("SFS_LastSortOrder") = "ASC" Then
                sSortExpression = e.SortExpression.ToString() & " DESC"
            Else
                sSortExpression = e.SortExpression.ToString() & " ASC"
            End If
        Else
            sSortExpression = e.SortExpression.ToString() & " ASC"
        End If
        sFSID = FSID.SelectedValue
        Session("SFS_OrderBySFS") = "ORDER BY " & sSortExpression
        ' The query is rebuilt from scratch on every sort and kept in Session. The FSID comes from
        ' the dropdown with single quotes doubled, then the optional filter and the ORDER BY are
        ' appended.
        Session("SFS_sSQL") = "SELECT * FROM FeeScheduleDetail where FSID='" & Replace(sFSID, "'", "''") & "'"
        sFilter = fpGetFilterCriteria()
        If sFilter <> "" Then
            Session("SFS_sSQL") += " AND " & sFilter
        End If
        Session("SFS_sSQL") += Session("SFS_OrderBySFS") & ";"
        ' Fetches only the current page of rows, limited by the per-session maximum record count.
        dt = gf_GetDataTable(Session("cnGlobal"), Session("SFS_sSQL"), SFSGrid.CurrentPageIndex, CInt(Session("MaximumRecords_AC")), 0)
        gp_BindGrid(SFSGrid, dt)
        ' The saved sort is written only after the old value has been read and compared. The next
        ' click on the same column therefore sees this direction and reverses it.
        gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_SFS", sSortExpression, True, Session("gs_UserID").ToUpper)
        Session("SortField") = e.SortExpression
        ' Turns on find mode and disables Save. The column name itself does not change the
        ' outcome.
        fp_ChangeFindCaption(e.SortExpression.ToString)
    End Sub
    ''' <summary>
    ''' Deletes the whole schedule, then closes the edit panel.
    ''' </summary>
    Private Sub lnkDeleteSFS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteSFS.Click
        fp_DeleteSFS()
        HideControls("Hide Edit Panel")
    End Sub
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeleteRecord("")
    End Sub

#Region "Private Procedures"
    ''' <summary>
    ''' Reloads the schedule list and tries to keep the same dropdown position. It then fills the
    ''' name and status fields from the selected row and refreshes the detail grid.
    ''' </summary>
    Private Sub UpdatePage()

        Dim dt As DataTable
        Dim row As DataRow
        Dim position As Integer
        Dim sSQL As String
        Dim selectVal As String
        Dim sStatus As String
        Dim keys(0) As Object
        Dim pk(1) As DataColumn
        Dim sFSID As String

        ' If the last item is selected, the position steps back one so it stays in range after a
        ' delete shrinks the list. With five items and index 4 selected, position becomes 3.
        If (FSID.SelectedIndex + 1) = FSID.Items.Count Then
            position = FSID.SelectedIndex - 1
        Else
            position = FSID.SelectedIndex
        End If
        selectVal = Session("NewSFSID")

        sSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        dt = gf_GetDataTable2(Session("cnGlobal"), sSQL)

        ' The table is cached in Session("FSTable") before the empty check, so an empty result is
        ' cached as well.
        Session("FSTable") = dt
        ' With no schedules, the page switches to its no-records state and the rest of the method
        ' does not run.
        If dt.Rows.Count = 0 Then
            fp_NoRecordsFound()
            Exit Sub
        End If

        ' Setting FSID as the primary key is what lets Rows.Find below locate the selected
        ' schedule by its value.
        pk(0) = dt.Columns("FSID")
        dt.PrimaryKey = pk

        FSID.DataValueField = "FSID"
        FSID.DataSource = dt
        FSID.DataBind()
        FSID.SelectedIndex = position

        keys(0) = FSID.SelectedValue
        row = dt.Rows.Find(keys)

        TxtSFSName.Text = row("FSName").ToString
        sFSID = FSID.SelectedValue
        sStatus = row("Status").ToString
        ' Only the exact text "Active" selects the first status entry. Every other value,
        ' including an empty one, selects the second.
        If sStatus = "Active" Then
            SFSStatus.SelectedIndex = 0
        Else
            SFSStatus.SelectedIndex = 1
        End If

        fp_RefreshGrid("")
        fp_CheckifSFSAssigned()
    End Sub

    ''' <summary>
    ''' Clears every add/edit input. SelectedIndex = -1 removes the selection from both dropdowns.
    ''' </summary>
    Private Sub fp_Reset_Add_Edit_Record_Controls()

        cboNewEmpGID.SelectedIndex = -1
        cboNewActivityGID.SelectedIndex = -1
        txtEmp.Text = ""
        txtActivity.Text = ""
        txtNewBillRate.Text = ""
        txtNewBRMult.Text = ""
        txtNewCostRate.Text = ""
        txtNewCostRateMult.Text = ""
        txtNewOTMul.Text = ""
        txtNewMinHrs.Text = ""
        txtNewMemo.Text = ""
        txtAddComboItem.Text = ""
        txtTax1.Text = ""
        txtTax2.Text = ""
        txtTax3.Text = ""

    End Sub

    ''' <summary>
    ''' Only a True argument does anything. It shows the edit controls and enables Delete, Update
    ''' and Save according to the Session permissions set by fp_CheckSecurity. Passing False leaves
    ''' every control as it was.
    ''' </summary>
    Private Sub fp_Hide_UnHideCombos(ByVal value As Boolean)
        ' ------------------------------------------------------------------------
        ' The ComboBox txtEmp & Both Drop Downs are used to edit a record (Sel Row)
        ' ------------------------------------------------------------------------
        If value Then
            cboNewEmpGID.Visible = True
            cboNewActivityGID.Visible = True
            lnkCancel.Enabled = True
            txtEmp.Visible = True
            txtActivity.Visible = True
            If Session("SFS_AllowSFSRowDelete") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If
            If Session("SFS_AllowUpdate") = True Then
                lnkUpdate.Enabled = True
            Else
                lnkUpdate.Enabled = False
            End If
            ' ----------------------------------------------------------------------------------
            ' If Updata permission granted, allow modifications.
            ' ----------------------------------------------------------------------------------
            If Session("SFS_AllowUpdate") = True Then
                lnkSave.Enabled = True
            Else
                lnkSave.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the current name, status text and FSID item text in Session. UpdateMasterSFSTable
    ''' later keys its per-field update on Session("FSID").
    ''' </summary>
    Private Sub Assignvals()
        Session("OrgDesc") = TxtSFSName.Text.Trim
        Session("OrgStatus") = SFSStatus.SelectedItem.Text.Trim
        Session("FSID") = FSID.SelectedItem.Text.Trim
        ' ----------------------------------------------
        ' Tax is not allowed in this table anymore
        ' --------------------------------------------
        If Session("SFS_AllowUpdate") = True Then
        End If
    End Sub
    ''' <summary>
    ''' Writes changes to the master FeeSchedule row and does nothing without update permission.
    ''' With UpdateAll and an empty FieldName, it sets name, status and LastUpdated for the
    ''' dropdown's selected value. Otherwise it sets "Desc" or "Status" plus LastUpdated for the
    ''' FSID saved in Session. Any error is shown as a client alert and not rethrown.
    ''' </summary>
    Private Sub UpdateMasterSFSTable(ByVal FieldName As String, Optional ByVal UpdateAll As Boolean = False)

        '--------------------------
        ' Add - Modify - Delete SFS 
        '--------------------------
        If Session("SFS_AllowUpdate") = False Then Exit Sub
        Dim sSQL As String
        Dim lsFSID As String

        ' The date literal depends on the provider. "SQL" gets a quoted string, and any other
        ' provider gets a #-delimited date literal.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            fs_LastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
        Else
            fs_LastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
        End If
        lsFSID = Session("FSID")


        sSQL = "UPDATE FeeSchedule SET "
        Try

            ' The full update keys on FSID.SelectedValue, while the per-field branch keys on
            ' Session("FSID"). The two can differ if Assignvals has not run since the selection
            ' changed.
            If UpdateAll And FieldName = "" Then

                sSQL = sSQL & "FSName='" & Replace(TxtSFSName.Text.Trim, "'", "''") & "',Status='" & Replace(SFSStatus.SelectedItem.Text.Trim, "'", "''") & "',LastUpdated=" & fs_LastUpdated & " WHERE FSID=  '" & Replace(FSID.SelectedValue, "'", "''") & "'; "
            Else

                If FieldName = "Desc" Then
                    sSQL = sSQL & "FSName='" & Replace(TxtSFSName.Text.Trim, "'", "''") & "' "
                ElseIf FieldName = "Status" Then
                    sSQL = sSQL & "Status='" & Replace(SFSStatus.SelectedItem.Text.Trim, "'", "''") & "' "
                End If

                sSQL = sSQL & ",LastUpdated=" & fs_LastUpdated & ""
                sSQL = sSQL & " WHERE FSID=  '" & Replace(lsFSID, "'", "''") & "';"

            End If


            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)

        Catch ex As Exception

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('SFS','Data Save / Update Error.'); </script>")

        End Try

    End Sub

    Private Sub lnkPrintSFS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSFS.Click
        Dim RptLabel As String
        Dim sCompanyName As String

        ' Prints the fee schedule list report, passing an empty company name.
        RptLabel = "\Billing\Fee Schedule List.rpt"
        sCompanyName = ""
        gp_PrintReportWithFilters(RptLabel, sCompanyName)

    End Sub
    ''' <summary>
    ''' Each call flips the visibility of the report list. A call while the list is hidden only
    ''' shows it. A call while it is visible opens the report, the first entry opening the plain
    ''' report and any other entry the version with cost, and then hides the list again.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As Integer = -1)
        ' This function prints report and toggles the panel for selecting report
        If ls_report = -1 Then ls_report = LstReports.SelectedIndex
        If LstReports.Visible = True Then
            If LstReports.SelectedIndex = 0 Then
                gp_OpenReport("Service Fee Schedule Report", Session, Page, True)
            Else
                gp_OpenReport("Service Fee Schedule with cost", Session, Page, True)
            End If
        End If
        LstReports.Visible = Not LstReports.Visible
    End Sub
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' ------------------------------------------------------------------------------------
        ' If we are running in Browse Mode, and they click Close, close the SFS Edit Panel
        ' ------------------------------------------------------------------------------------
        Dim ls_temp As String


        ' A grid that is visible but styled display:none means the edit panel is open. In that
        ' case Close only closes the panel and disables Update. Otherwise it clears the page's
        ' Session keys and runs the client LogoutNavigator script.
        If SFSGrid.Visible = True Then
            ls_temp = SFSGrid.Style("display")

            ' Style returns Nothing when no display style was set, so that case falls through to
            ' the full close.
            If Not ls_temp Is Nothing Then
                If ls_temp.ToLower = "none" Then
                    HideControls("Hide Edit Panel")
                    lnkUpdate.Enabled = False
                    Exit Sub
                End If
            End If

        End If

        fp_ResetSessionVars()
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub
    ''' <summary>
    ''' Puts the page in its empty state. It disables the schedule controls, clears the dropdown and
    ''' name, hides the grid and edit panel, shows a warning and sets Session("NoRecords").
    ''' </summary>
    Private Sub fp_NoRecordsFound()

        lnkDeleteSFS.Enabled = False
        FSID.Enabled = False
        TxtSFSName.Enabled = False
        SFSStatus.Enabled = False
        lblScheduleID.Enabled = False
        lblScheduleDesc.Enabled = False
        lblScheduleStatus.Enabled = False
        lnkPrintSFS.Enabled = False
        FSID.Items.Clear()
        TxtSFSName.Text = ""
        SFSGrid.Visible = False
        lblWarning.Visible = True
        lblWarning.Text = "There are no existing Service Fee Schedule records in your datafile"
        PanelAdEditSFSdetail.Visible = False
        Session("NoRecords") = True

    End Sub
    ''' <summary>
    ''' Undoes the empty state. The schedule delete link follows ViewState("SFS_AllowDelete"), which
    ''' fp_CheckSecurity sets, rather than being enabled unconditionally.
    ''' </summary>
    Private Sub fp_ReverseNoRecordsFound()

        If Session("SFS_AddNew") = True Then
        End If
        If Me.ViewState("SFS_AllowDelete") = True Then
            lnkDeleteSFS.Enabled = True
        Else
            lnkDeleteSFS.Enabled = False
        End If
        FSID.Enabled = True
        TxtSFSName.Enabled = True
        SFSStatus.Enabled = True
        lblScheduleID.Enabled = True
        lblScheduleDesc.Enabled = True
        lblScheduleStatus.Enabled = True
        lnkPrintSFS.Enabled = True
        lblWarning.Visible = False
        lblWarning.Text = ""
        SFSGrid.Visible = True
        Session("NoRecords") = False
        Session("AlternateCheck") = False
    End Sub

    ''' <summary>
    ''' Every case branch is empty, so any column name has the same effect: FindMode is turned on
    ''' and Save is disabled.
    ''' </summary>
    Private Sub fp_ChangeFindCaption(ByVal setText As String)

        Select Case setText
            Case "EmployeeID"

            Case "EGID"

            Case "ActivityID"

            Case "AGID"

            Case "AC_CostRate"

            Case "FSBillRate"

            Case "FSBRMarkup"

            Case "FSCostRate"

            Case "FSDirectMulti"

            Case "FSOTMulti"

            Case "FSMinHours"

        End Select
        Session("FindMode") = True
        lnkSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Resets the sort field to EmployeeID only when find mode is not active.
    ''' </summary>
    Private Sub CheckFindMode()

        If Session("FindMode") = True Then
            Exit Sub
        End If
        Session("SortField") = "EmployeeID"

    End Sub

    ''' <summary>
    ''' Ends the response right away if the user lacks access to this tab. Otherwise it starts from
    ''' full permissions and, when security is on, lowers them from a pipe-delimited flag string.
    ''' The results go to controls and to the Session and ViewState keys that other methods read.
    ''' </summary>
    Private Sub fp_CheckSecurity(ByVal UID As String)

        ' Check to see if the user is allowed to see the tab

        If (Session("MainSecurity_SFS") = False) Then

            '   User is not allowed

            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()

        End If

        Try


            Dim sSetHideProc As String
            Dim bp(7) As Byte
            Dim i As Short
            Dim k As Short

            b_AllowRead = True
            b_AllowUpdate = True
            b_AllowDeleteSFS = True
            b_AllowDeleteSFS_Row = True
            Me.ViewState("SFS_AllowDelete") = True
            b_AllowAddNew = True
            b_AllowPrint = True
            Session("giSFS_SkipEmployeeControl") = True

            ' Every flag starts as 1 (allowed). The string "1" converts implicitly to Byte 1.
            For i = 0 To 7
                bp(i) = "1"
            Next

            sSetHideProc = gf_GetSecuritySettings(11, Session("gs_UserID"), Session("cnGlobal"))
            'SEC_TAG_NUMBER    1.  Allow Read
            '                  2.  Allow Update
            '                  3.  Allow Delete SFS
            '                  4.  Allow New SFS
            '                  5.  Allow Delete Row
            '                  6.  Allow Print
            '                  7.  Skip Employee ID Control
            '                  8.  Not currently used


            ' create set procs
            sSetHideProc = sSetHideProc.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Set val based on bool

            k = 0
            ' Reads every second character, which assumes single-digit flags separated by single
            ' pipes. For example, "1|0|1|1|1|1|0|0" sets bp to 1,0,1,1,1,1,0,0.
            For i = 0 To Len(Trim(sSetHideProc)) - 1 Step 2

                Try
                    ' Pre-sets the slot to 1, so a non-digit character leaves the flag allowed.
                    ' Once k passes 7, the index error is swallowed by these Try blocks.
                    bp(k) = "1"

                Catch

                End Try

                Try
                    ' A failed CByte leaves the 1 set just above, so unreadable flags count as
                    ' allowed.
                    bp(k) = CByte(sSetHideProc.Substring(i, 1))
                Catch

                End Try

                k = k + 1
            Next

            ' The flags apply only when security is switched on. Otherwise every default of True
            ' stays. The eighth flag, bp(7), is never read.
            If Session("gb_SecurityOn") = True Then


                If bp(0) = 0 Then b_AllowRead = False

                If bp(1) = 0 Then b_AllowUpdate = False
                If bp(2) = 0 Then b_AllowDeleteSFS = False
                If bp(3) = 0 Then b_AllowAddNew = False
                If bp(4) = 0 Then b_AllowDeleteSFS_Row = False
                If bp(5) = 0 Then b_AllowPrint = False

                ' BAS and LITE always skip employee control, whatever the seventh flag says.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then 'Employee Control feature is for Enterprise US and above.
                    Session("giSFS_SkipEmployeeControl") = True
                Else
                    Session("giSFS_SkipEmployeeControl") = CBool(bp(6))
                End If
            End If

            '   Delay this as late as possible in order
            '   To make sure that we set something up

            If b_AllowRead = False Then

                '   If the user doesn't have read access to this window

                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()

            End If

            '   Permission to Write New Records
            If b_AllowAddNew Then
                ' From here the flags become control states and the Session and ViewState keys
                ' read by fp_Hide_UnHideCombos, UpdateMasterSFSTable and fp_ReverseNoRecordsFound.
                ' The outer Catch swallows any error, leaving later settings at whatever they held
                ' before the failure.
                lnkAddNewSFS.Enabled = True
                Session("SFS_AddNew") = True
            Else
                lnkAddNewSFS.Enabled = False
                Session("SFS_AddNew") = False
            End If
            '   Permission to Update Data
            If b_AllowUpdate Then
            End If

            If b_AllowUpdate Then
                Session("SFS_AllowUpdate") = True
            Else
                Session("SFS_AllowUpdate") = False
            End If

            '   Permission to Delete SFS
            If b_AllowDeleteSFS Then
                lnkDeleteSFS.Enabled = True
                Me.ViewState("SFS_AllowDelete") = True
            Else
                lnkDeleteSFS.Enabled = False
                Me.ViewState("SFS_AllowDelete") = False
            End If

            '   Permission to Print Data
            If b_AllowPrint Then
                lnkPrintSFS.Enabled = True
            Else
                lnkPrintSFS.Enabled = False
            End If

            '   Permission to Delete a Row of Info
            If b_AllowDeleteSFS_Row Then
                Session("SFS_AllowSFSRowDelete") = True
            Else
                Session("SFS_AllowSFSRowDelete") = False
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Uses grid columns 1 and 3 as the employee and activity columns. A label changes only when
    ''' its custom text differs from the default word, and the word "Employee" or "Activity" inside
    ''' the group labels is replaced in place.
    ''' </summary>
    Private Sub fp_AssignCustomLabels()
        ' This is used to Assign all Custom Labels.

        If Session("gs_Employee_CusLabels_0") <> "Employee" Then
            SFSGrid.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0")
            LblEmp.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEGID.Text = lblEGID.Text.Replace("Employee", Session("gs_Employee_CusLabels_0"))
        End If

        If Session("Activity_CustomLabel") <> "Activity" Then
            SFSGrid.Columns(3).HeaderText = Session("Activity_CustomLabel")
            lblActivity.Text = Session("Activity_CustomLabel") & ":"
            lblAGID.Text = lblAGID.Text.Replace("Activity", Session("Activity_CustomLabel"))
        End If

    End Sub

#Region " Panels Controls "

    ''' <summary>
    ''' Opens a blank record and hides the grid.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_NewRecord()
        HideControls("Hide Grid")

    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_UpdateRecord()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_DeleteRecord("")

    End Sub

    ''' <summary>
    ''' Same as the delete-schedule link: it deletes the schedule and closes the edit panel.
    ''' </summary>
    Private Sub cmdDeleteSFS_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_DeleteSFS()
        HideControls("Hide Edit Panel")

    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Call gp_OpenReport("Service Fee Schedule Report", Session, Page, True)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_Cancel()
    End Sub

    ''' <summary>
    ''' Clears the page's Session keys when the page closes. Keys not listed here, such as SFS_sSQL,
    ''' SFS_LastSortOrder, SFS_AddNew and SFS_AllowDelete in ViewState, keep their values.
    ''' </summary>
    Private Sub fp_ResetSessionVars()
        Session("FSTable") = Nothing
        Session("OrgDesc") = Nothing
        Session("OrgStatus") = Nothing
        Session("FSID") = Nothing
        Session("NoRecords") = Nothing
        Session("AlternateCheck") = Nothing
        Session("ShowNewInfo") = Nothing
        Session("NewSFSID") = Nothing
        Session("FSTable") = Nothing
        Session("FindMode") = Nothing
        Session("SFSDeleted") = Nothing
        Session("UpdateSFSDetail") = Nothing
        Session("CurrentFSID") = Nothing
        Session("FSEmp_Table") = Nothing
        Session("FSEmpGrp_Table") = Nothing
        Session("FSActivityGrp_Table") = Nothing
        Session("FSActivityGrp_Table") = Nothing
        Session("FSActivity_Table") = Nothing
        Session("FSCounter") = Nothing
        Session("FSEmp_Table") = Nothing
        Session("FSEmpGrp_Table") = Nothing
        Session("SFS_LastSortField") = Nothing
        Session("SFS_OrderBySFS") = Nothing
        Session("SortField") = Nothing
        Session("SFS_AllowSFSRowDelete") = Nothing
        Session("SFS_AllowUpdate") = Nothing
        Session("OrgBR") = Nothing
        Session("OrgCR") = Nothing
        Session("FeeSchSEmpTable") = Nothing
        Session("FeeSch_EmployeeFilterList") = Nothing
        Session("FeeSchActivityTable") = Nothing
        Session("FeeSch_ACTFilterList") = Nothing
        Session("FeeSchEmployeeGrpTable") = Nothing
        Session("FeeSchActivityGrpTable") = Nothing

    End Sub

#End Region
    ''' <summary>
    ''' Returns an empty string when every non-blank numeric field parses. Otherwise it returns the
    ''' label of the first field that fails, because ls_temp is set just before each parse. Blank
    ''' fields are skipped.
    ''' </summary>
    Private Function fp_CheckNonNumericValues() As String

        Dim ls_temp As String = String.Empty
        Dim ls_ErrMsg As String = String.Empty

        Try
            If txtNewBillRate.Text.Trim <> "" Then
                ls_temp = "Bill Rate"
                ' Rates are parsed with the Currency style, so "$1,250.00" passes. The multiplier
                ' and hour fields use Convert.ToDecimal, where a currency symbol fails; for
                ' example, "1.5x" in the overtime field returns "Over Time Multiplier".
                Dim lcurBillRate As Decimal = Decimal.Parse(txtNewBillRate.Text.Trim, System.Globalization.NumberStyles.Currency)
                Dim Bill As Decimal = Convert.ToDecimal(lcurBillRate)

            End If

            If txtNewBRMult.Text.Trim <> "" Then
                ls_temp = "Bill Rate Multiplier"
                Dim Recdecimal As Decimal = Convert.ToDecimal(txtNewBRMult.Text.Trim)
            End If

            If txtNewCostRateMult.Text.Trim <> "" Then
                ls_temp = "Cost Rate Multiplier"
                Dim CostRec As Decimal = Convert.ToDecimal(txtNewCostRateMult.Text.Trim)
            End If

            If txtNewCostRate.Text.Trim <> "" Then
                ls_temp = "Cost Rate"
                Dim lcurCostRate As Decimal = Decimal.Parse(txtNewCostRate.Text.Trim, System.Globalization.NumberStyles.Currency)
                Dim Bill As Decimal = Convert.ToDecimal(lcurCostRate)
            End If

            If txtNewMinHrs.Text.Trim <> "" Then
                ls_temp = "Minimum Hours"
                Dim MinHours As Decimal = Convert.ToDecimal(txtNewMinHrs.Text.Trim)
            End If

            If txtNewOTMul.Text.Trim <> "" Then
                ls_temp = "Over Time Multiplier"
                Dim OverTime As Decimal = Convert.ToDecimal(txtNewOTMul.Text.Trim)
            End If


        Catch ex As Exception
            Return ls_temp

        End Try


        Return ls_ErrMsg
    End Function

    Private Sub LnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
    End Sub

    ''' <summary>
    ''' Looks up an employee's rates. "BR" returns the bill rate and any other RateType returns the
    ''' cost rate. A missing employee, a null rate or a non-numeric rate is swallowed and returns 0.
    ''' </summary>
    Private Function fp_GetRateforEmp(ByVal Emp As String, ByVal RateType As String) As Double

        Dim lsEmp As String = Emp.Trim
        Dim sSQL As String = "Select EmpBillRate,EmpCostRate from Employee where EmployeeID='" & Replace(lsEmp, "'", "''") & "';"
        Dim dtEmp As System.Data.DataTable
        Dim temp As Double
        Dim EmpBillRate As Double
        Dim EmpCostRate As Double
        Try
            dtEmp = gf_GetDataTable2(Session("cnGlobal"), sSQL)
            ' Both rates go through ToString and an implicit conversion to Double. If the cost
            ' rate fails after the bill rate has parsed, the result is still 0, because temp is
            ' assigned only after both conversions succeed.
            EmpBillRate = dtEmp.Rows(0)("EmpBillRate").ToString
            EmpCostRate = dtEmp.Rows(0)("EmpCostRate").ToString

            If RateType = "BR" Then
                temp = EmpBillRate
            Else : temp = EmpCostRate
            End If
        Catch ex As Exception
        End Try

        Return temp
    End Function

#End Region

End Class
