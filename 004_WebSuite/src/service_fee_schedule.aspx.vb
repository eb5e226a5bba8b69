Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Math

Partial Public Class ServiceFeeSchedule
    Inherits BasePage

    ''' <summary>
    ''' Add a new record
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_NewRecord()

        'Reset the detail update flag
        Session("UpdateSFSDetail") = False

        'Reset the Add / Edit record controls
        Call fp_Reset_Add_Edit_Record_Controls()
        'Enable all controls
        Call fp_Hide_UnHideCombos(True)

        ' A new line has no selected row, so Delete and Update stay off until a row is chosen.
        lnkDelete.Enabled = False
        lnkUpdate.Enabled = False

        'Save the current Service Fee ID, to check later, if changed
        Session("CurrentFSID") = FSID.SelectedValue.Trim

        'We will fill with all the EGID(s) existing in the EMployeeGroup table
        Dim lcoDT As DataTable
        ' The group list is cached in Session, not just for one request. Groups added or
        ' deactivated later are not seen until the Session entry is cleared.
        Dim lstrSQL As String = ""
        lstrSQL = "Select EGID from EmployeeGroup where IsInActive <> -1;"

        'Fill the combo
        If Session("FSEmpGrp_Table") IsNot Nothing Then
            'Use the datatable in memory
            lcoDT = CType(Session("FSEmpGrp_Table"), DataTable)
        Else
            'We need to get the datatable from the db
            lcoDT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrSQL, 0, 10, 0, True)
            'Save in memory for the page cycle
            Session("FSEmpGrp_Table") = lcoDT
        End If

        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = lcoDT
        cboNewEmpGID.DataBind()
        ' The blank first item means no group is chosen by default.
        cboNewEmpGID.Items.Insert(0, "")

        ''We will fill with all the AGID(s) existing in the Activity table
        lstrSQL = "Select AGID from ActivityGroup where IsInActive <>-1;"

        'Fill the combo
        If Session("FSActivityGrp_Table") IsNot Nothing Then
            'Use the datatable in memory
            lcoDT = CType(Session("FSActivityGrp_Table"), DataTable)
        Else
            'We need to get the datatable from the db
            lcoDT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrSQL, 0, 10, 0, True)
            'Save in memory for the page cycle
            Session("FSActivityGrp_Table") = lcoDT
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = lcoDT
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")

        'Enable the Save link button
        lnkSave.Enabled = True

        'Call the procedure resetting the Add / Edit record controls
        Call fp_Reset_Add_Edit_Record_Controls()

        'Set the new record flag
        Session("NewRecord") = True

        ' Priority is not offered while adding a line.
        txtAddComboItem.Text = ""

        ddPriorityNum.Visible = False
        lblPriority.Visible = False

    End Sub

    ''' <summary>
    ''' The procedure performes the deletion of the 
    ''' selected record of the FeeScheduleDetail table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_DeleteRecord(Optional ByVal pItemID As String = "")

        Dim lda As OleDbDataAdapter = Nothing
        Dim dt As New DataTable
        Dim cb As OleDbCommandBuilder = Nothing


        Dim lstrItemID As String
        Dim lstrSQLQuery As String
        Dim intRecordsAffected As Integer


        lstrItemID = pItemID
        ' Deletes one detail line by its FSCounter, with single quotes doubled. If the id matches
        ' no row, nothing is deleted and no history record is written.
        lstrSQLQuery = "DELETE FROM FeeScheduleDetail WHERE FSCounter='" & Replace(lstrItemID, "'", "''") & "';"
        intRecordsAffected = gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lstrSQLQuery)

        ' The change history records only deletions that actually removed a row.
        If intRecordsAffected > 0 Then
            gp_ChangeIDHistoryAddRecord(1, "FeeScheduleDetail", lstrItemID, lstrItemID, Session("gs_UserID").ToString)
        End If

        ' Refreshing before renumbering means the grid shows the deletion even if renumbering
        ' fails, because the Catch below discards any error.
        Call fp_RefreshGrid("")

        'This code fixes the priority numbers in the dataGrid after deleting a row
        'Sort details by priority sequence
        'Verify the priority sequence of this detail against the next ones
        'For those that are not in sequence, then fix the row and the PriorityNumber field
        Try
            ' The rows are ordered by PriorityNumber so that the row at position i should hold
            ' priority i. FSCounter is selected with PriorityNumber so the command builder can
            ' produce the UPDATE that lda.Update needs.
            lda = New OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetail where FSID='" & Replace(FSID.SelectedValue, "'", "''") & "' ORDER BY PriorityNumber ASC", CType(Session("cnGlobal"), OleDbConnection))
            lda.Fill(dt)
            cb = New OleDbCommandBuilder(lda)
            With dt
                Dim i As Integer
                ' Closes gaps left by the deletion. For example, priorities 1, 2, 4, 5 become 1,
                ' 2, 3, 4. An empty schedule skips the loop.
                For i = 1 To .Rows.Count
                    'If a row in the list is out of sequence then fix it
                    If i <> .Rows.Item(i - 1)("PriorityNumber") Then
                        .Rows.Item(i - 1)("PriorityNumber") = i
                        ' Writes the table back after each renumbered row, not once after the
                        ' loop.
                        lda.Update(dt)
                    End If
                Next
            End With
            ' Refreshes again so the grid shows the new priority numbers.
            Call fp_RefreshGrid("")
        Catch ex As Exception
        Finally
            cb = Nothing
            dt = Nothing
            lda = Nothing
        End Try
        'End of code for fixing priority sequence in grid control

        'Write to eventlog table
        WriteToEventLogFile(Session("gs_UserID").ToString, "Service Fee Schedule", "Delete", Me.FSID.SelectedItem.Text.Trim)

        ' Returns the form to an empty add state after the deletion.
        Call fp_AddNewMode()

    End Sub

    ''' <summary>
    ''' 'This procedure deletes the whole Service Fee Schedule assigned to Projects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_DeleteSFS()
        Dim Sqlstr As String
        Dim lstrSQLDetail As String
        'Remove all assignments of this SFS to Projects
        Dim lstrSQL As String = String.Empty
        Dim pintItemsAffected As Integer
        Dim pintFileLinks As Integer

        ' All three statements use the combo's display text as the FSID, not its value.
        Sqlstr = "DELETE FROM FeeSchedule WHERE FSID='" & Replace(Me.FSID.SelectedItem.Text.Trim, "'", "''") & "';"

        'Also, delete all the Service Fee Schedule childs
        lstrSQLDetail = "DELETE FROM FeeScheduleDetail WHERE FSID='" & Replace(Me.FSID.SelectedItem.Text.Trim, "'", "''") & "';"

        'Also, Remove all assingments of this SFS to Projects
        lstrSQL = "UPDATE Project "
        ' Assigned projects keep their rows; only their FSID is blanked.
        lstrSQL = lstrSQL & "SET FSID = '' "
        lstrSQL = lstrSQL & "WHERE FSID = '" & Replace(Me.FSID.SelectedItem.Text.Trim(), "'", "''") & "';"

        ' Each statement runs on its own. A failure part-way leaves the earlier statements
        ' applied, and the user sees only the generic modal alert.
        Try

            pintItemsAffected = gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), Sqlstr)
            ' History is written only when the header row was actually removed. The detail and
            ' project statements run either way.
            If pintItemsAffected > 0 Then
                gp_ChangeIDHistoryAddRecord(1, "FeeSchedule", Me.FSID.SelectedItem.Text.Trim, Me.FSID.SelectedItem.Text.Trim, Session("gs_UserID").ToString)
            End If

            'Now, delete all the child records related to the Fee Schedule, now its parent
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lstrSQLDetail)

            'And, remove all the assingment of this SFS to Projects
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lstrSQL)

            ' The id goes into ViewState so it is still available on later postbacks of this page.
            Me.ViewState("sfsid") = Me.FSID.SelectedItem.Text.Trim
            'Removes any file linking so not left in the linking table as orphan links
            gf_GetLinkFilesCount(11, CStr(Me.ViewState("sfsid")), pintFileLinks)
            ' This only raises the client-side prompt. The link removal itself is not performed in
            ' this method.
            If pintFileLinks > 0 Then
                BQJavaScriptGlobalLib.Confirm("There are one or more files linked." & "\n" &
                                        "The links to the file(s) will be removed. ", "JSPromptReturnFlag_f")
            End If

            Call UpdatePage()
            ' Marks the session so later processing can tell that a whole schedule was deleted.
            Session("SFSDeleted") = True
            Call fp_AddNewMode()


        Catch ex As Exception
            'Show it in the ModalAlert
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & "SFS" & "','" & "Data Save / Update Error" & "'); </script>")
        End Try

    End Sub

    ''' <summary>
    ''' Cancel the current data entry and bring the page to reset.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_Cancel()

        If Session("SFS_AllowUpdate") = True Then
            'Value for Allow update over the Service Fee Schedule done by the Controller option in Security
            'No need to set anything
        End If

        ' Leaves detail update mode, so the next save is not treated as an update.
        Session("UpdateSFSDetail") = False

        Call fp_AddNewMode()

    End Sub

    ''' <summary>
    ''' Verify if the Service Fee schedule is being used by any project, to 
    ''' determine if there is allowed any modification on it
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_CheckifSFSAssigned()
        Dim lstrSQL As String
        Dim lintAssigned As Integer

        lstrSQL = "SELECT COUNT(*) FROM Project WHERE FSID='" & Replace(Me.FSID.SelectedItem.Text.Trim, "'", "''") & "';"

        ' The count comes back as a Double and is narrowed into the Integer.
        lintAssigned = gf_ExecuteQueryScalar(lstrSQL, Session("cnGlobal"), "Double")
        If lintAssigned > 0 Then
            'There are projects assigned to this SFS, then allow no direct modification
            Me.TxtFSAssigned.Text = True
        Else
            Me.TxtFSAssigned.Text = False
        End If


    End Sub

    ''' <summary>
    ''' Refilter the detail grid 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' Rebuilds the filter data, then unlocks and clears the entry form so it is not left
        ' locked from an earlier edit.
        fp_BuildAJAXDataTables()

        'Just in case, write enabled the form data entry fields
        Call fp_Hide_UnHideCombos(True)

        Call fp_AddNewMode()

    End Sub

    ''' <summary>
    ''' Procedure Enables the user to add a new mode.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_AddNewMode()
        'Show and clear the data entry controls
        txtEmp.Visible = True
        txtActivity.Visible = True
        cboNewEmpGID.Visible = True
        cboNewActivityGID.Visible = True

        txtEmp.Text = ""
        txtActivity.Text = ""
        txtAddComboItem.Text = ""

        cboNewEmpGID.SelectedIndex = -1
        cboNewActivityGID.SelectedIndex = -1

        txtNewBillRate.Text = ""
        txtNewBRMult.Text = ""
        txtNewCostRate.Text = ""
        txtNewCostRateMult.Text = ""
        txtNewOTMul.Text = ""
        txtNewMinHrs.Text = ""
        txtNewMemo.Text = ""

        ' Save is enabled only when the session grants update rights on schedules.
        If Session("SFS_AllowUpdate") = True Then
            'Value for Allow update over the Service Fee Schedule done by the Controller option in Security
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If

        lnkDelete.Enabled = False
        lnkUpdate.Enabled = False

        ' Rebinding sets both group combos back to the blank first item and records the current
        ' FSID.
        fp_FillEmployeeActivityDropDDS()
    End Sub

    ''' <summary>
    ''' Binds the active employee and activity groups to the entry combos, with a blank first item
    ''' selected. It reuses the lists cached in Session.
    ''' </summary>
    Private Sub fp_FillEmployeeActivityDropDDS()
        Dim lcoDT As DataTable
        Dim lstrSQL As String = String.Empty
        'We will fill with all the EGID(s) existing in the EMployeeGroup table
        lstrSQL = "SELECT EGID FROM EmployeeGroup WHERE IsInActive <> -1;"

        'Fill the combo
        If Session("FSEmpGrp_Table") IsNot Nothing Then
            'Use the datatable in memory
            lcoDT = CType(Session("FSEmpGrp_Table"), DataTable)
        Else
            'We need to get the datatable from the db
            lcoDT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrSQL, 0, 10, 0, True)
            'Save in memory for the page cycle
            Session("FSEmpGrp_Table") = lcoDT
        End If

        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = lcoDT
        cboNewEmpGID.DataBind()
        cboNewEmpGID.Items.Insert(0, "")
        cboNewEmpGID.SelectedIndex = 0

        'We will fill with all the AGID(s) existing in the Activity table
        lstrSQL = "SELECT AGID FROM ActivityGroup WHERE IsInActive <> -1;"

        'Fill the combo
        If Session("FSActivityGrp_Table") IsNot Nothing Then
            'Use the datatable in memory
            lcoDT = CType(Session("FSActivityGrp_Table"), DataTable)
        Else
            'We need to get the datatable from the db
            lcoDT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrSQL, 0, 10, 0, True)
            'Save in memory for the page cycle
            Session("FSActivityGrp_Table") = lcoDT
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = lcoDT
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")
        cboNewActivityGID.SelectedIndex = 0

        'Save the current Service Fee ID, to check later, if changed
        Session("CurrentFSID") = FSID.SelectedValue

    End Sub

    ''' <summary>
    ''' Check if the current Service Fee Schedule ID is 
    ''' set as Inactive 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ff_CheckInActiveScheduleID() As Boolean
        Dim pintNumRecs As Integer
        Dim lstrSQLString As String

        ' Any status other than exactly 'Active' counts as inactive. Rows with a NULL status are
        ' not counted, because the comparison is unknown for NULL.
        lstrSQLString = "SELECT Count(*) FROM FeeSchedule WHERE FSID='" & Replace(Me.FSID.SelectedItem.Text, "'", "''") & "' AND status<>'Active'"

        pintNumRecs = gf_ExecuteQueryScalar(lstrSQLString, Session("cnGlobal"), "Double")
        If pintNumRecs > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds the url to be passed to the File attachment page 
    ''' and opens the linked window for the selected schedule
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub lnkAttachFiles_Click(sender As Object, e As EventArgs) Handles lnkAttachFiles.Click

        Dim strextra As String = ""
        Dim strSFSID As String = ""

        'Get the selected SFS value
        If Not Me.FSID.SelectedIndex = -1 Then
            strSFSID = Me.FSID.SelectedItem.Text
            ' The schedule id is URL-escaped before it goes into the query string. Type 11 is the
            ' same table type used for the link count when a schedule is deleted.
            strextra = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Uri.EscapeDataString(strSFSID)
            'Add the table type to the URL
            strextra = strextra & "&Type=" & 11 & "'"
            If Not strSFSID = "" Then
                ' The window options are read from Session and inserted into the script as they
                ' are.
                ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", strextra & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' This procedure hides or un hides elemets in the page
    ''' depending on the value of the argument passed.
    ''' </summary>
    ''' <param name="pMode"></param>
    ''' <remarks></remarks>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")

        ' The mode is compared trimmed and in upper case. An unknown mode changes nothing.
        Select Case pMode.Trim.ToUpper

            ' Returns to the schedule list view, where file attachment, extra filters and schedule
            ' update are available.
            Case "Hide Edit Panel".Trim.ToUpper
                'Show the main panel
                pnlSchedule.Style.Add("display", "block")

                'Enable the schedule combo
                Me.FSID.Enabled = True

                'Show the schedule grid
                Me.SFSGrid.Style.Add("display", "block")
                Me.SFSGrid.Style.Add("top", "100px")

                'Hide the detail panel
                Me.PanelAdEditSFSdetail.Style.Add("display", "none")

                'Disable the Save link button
                Me.lnkSave.Enabled = False

                'Change help location
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/fee_schedule_list.htm','false')")

                lnkClose.Visible = False

                lnkNext.Visible = False
                lnkPrevious.Visible = False
                Me.lnkAttachFiles.Visible = True
                Me.DivMoreFilters.Visible = True
                Me.lnkUpdateSFS.Visible = True

            ' Switches to the detail editing view. The schedule combo is locked so the schedule
            ' cannot change while a line is open.
            Case "Hide Grid".Trim.ToUpper

                'Disable the schedule combo
                Me.FSID.Enabled = False

                'Hide the main panel
                pnlSchedule.Style.Add("display", "none")

                'Hide the existing schedule list
                Me.SFSGrid.Style.Add("display", "none")

                'Show the detail panel
                Me.PanelAdEditSFSdetail.Style.Add("display", "block")
                Me.PanelAdEditSFSdetail.Style.Add("top", "50px")

                'Change help location
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Fee_Schedule_Details.htm','false')")

                'Change close function label
                Me.lnkClose.Text = "Return"
                Me.lnkClose.Visible = True

                Me.lnkAttachFiles.Visible = False
                Me.DivMoreFilters.Visible = False
                Me.lnkUpdateSFS.Visible = False

        End Select

    End Sub

    Protected Sub lnkEmpProjFilters_Click(sender As Object, e As EventArgs) Handles lnkEmpProjFilters.Click

        Session("ReturnURL") = ""
        ' The filter window writes the chosen id back into the control named txtEmp.
        gp_OpenFilterWindow("Employee", Me.Page, "txtEmp")

    End Sub

    Protected Sub lnkActivityFilters_Click(sender As Object, e As EventArgs) Handles lnkActivityFilters.Click

        Session("ReturnURL") = ""
        gp_OpenFilterWindow("ACTIVITY", Me.Page, "txtActivity")

    End Sub

    '''<summary>
    ''' Move to the next record
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub lnkNext_Click(sender As Object, e As EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub

    Protected Sub lnkPrevious_Click(sender As Object, e As EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub


    '''<summary>
    ''' Previous record 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_MovePrevious()
        Dim lintItems As Integer
        lintItems = Me.SFSGrid.Items.Count
        ' And evaluates both sides. When no row is selected (index -1), Previous does nothing.
        If lintItems > 0 And Me.SFSGrid.SelectedIndex > 0 Then    'Some valid record
            Me.SFSGrid.SelectedIndex = Me.SFSGrid.SelectedIndex - 1
            ' The handler is called directly with Nothing arguments, so it must not rely on sender
            ' or e.
            Call SFSGrid_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    '''<summary>
    ''' Next record 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_MoveNext()
        Dim lintItems As Integer
        lintItems = Me.SFSGrid.Items.Count
        ' With 5 rows, index 4 stops here. With no selection (index -1), Next selects row 0.
        If lintItems > 0 And Me.SFSGrid.SelectedIndex < lintItems - 1 Then    'Some valid record
            Me.SFSGrid.SelectedIndex = Me.SFSGrid.SelectedIndex + 1
            Call SFSGrid_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Gets the tax values depending on the selected activity
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged

        'Load the tax values from the activity table
        fp_GetTaxesfromSelectedActivity()
        Me.txtAddComboItem.Focus()

    End Sub

    Public Sub fp_GetTaxesfromSelectedActivity()
        Dim dbrTax As IDataReader = Nothing
        Try
            Dim lstrActivityID As String
            Dim lstrSQL As String

            lstrActivityID = txtActivity.Text.Trim
            ' Loads the tax rates of the activity typed in txtActivity.
            lstrSQL = "SELECT Tax1_Rate,Tax2_Rate,Tax3_Rate FROM Activity WHERE ActivityID='" & Replace(lstrActivityID, "'", "''") & "';"

            dbrTax = gf_ExecuteReader(lstrSQL, Session("cnGlobal"))

            ' No matching activity, or a NULL rate, leaves the tax box holding its previous text.
            ' The boxes are never cleared here.
            If dbrTax.Read Then
                'Get first tax
                If IsDBNull(dbrTax("Tax1_Rate")) = False Then
                    Me.txtTax1.Text = dbrTax("Tax1_Rate")
                End If
                'Get second tax
                If IsDBNull(dbrTax("Tax2_Rate")) = False Then
                    Me.txtTax2.Text = dbrTax("Tax2_Rate")
                End If
                'Get third tax
                If IsDBNull(dbrTax("Tax3_Rate")) = False Then
                    Me.txtTax3.Text = dbrTax("Tax3_Rate")
                End If
            End If

        Catch ex As Exception
            ' Errors are passed to the shared handler instead of being raised, so the form keeps
            ' its earlier values.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The reader holds its own connection (gf_ExecuteReader) until it is closed.
            gp_CloseReader(dbrTax)
        End Try

    End Sub

    Protected Sub chkActiveSfs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActiveSfs.CheckedChanged
        ff_FillFeeScheduleCombo("")
    End Sub

    ''' <summary>
    '''  Procedure fills the PriorityNumber combo 
    ''' </summary>
    ''' <param name="pSelectedItem">Item to be set as selected in the combobox</param>
    ''' <remarks></remarks>
    Public Sub fp_PopulatePriorityNoDropdown(Optional ByVal pSelectedItem As String = "")
        Dim lstrSQL As String = ""

        ' DISTINCT lists a duplicated priority only once. The list only offers priorities already
        ' used in this schedule.
        lstrSQL = "SELECT DISTINCT(PriorityNumber) FROM "
        lstrSQL = lstrSQL & "FeeScheduleDetail WHERE FSID = '" & Replace(FSID.SelectedValue, "'", "''") & "' ORDER by PriorityNumber ASC"

        Me.ddPriorityNum.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lstrSQL, True)
        Me.ddPriorityNum.DataTextField = "PriorityNumber"
        Me.ddPriorityNum.DataValueField = "PriorityNumber"
        Me.ddPriorityNum.DataBind()

    End Sub

    ''' <summary>
    ''' Procedure fills the Classification combo
    ''' </summary>
    ''' <param name="pSelectedItem">Item to be set as selected</param>
    ''' <remarks></remarks>
    Public Sub fp_PopulateCmbClassification(Optional ByVal pSelectedItem As String = "")
        Dim lstrSQLString As String

        ' Jet filters out empty strings. Other providers filter out NULLs and need the derived
        ' table alias tblTemp.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            lstrSQLString = "SELECT DISTINCT Classification FROM"
            lstrSQLString += " ("
            ' Offers both employee titles and classifications already used on fee lines.
            lstrSQLString += " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            lstrSQLString += " UNION "
            lstrSQLString += " SELECT DISTINCT Classification FROM FeeScheduleDetail"
            lstrSQLString += " )"
            lstrSQLString += " WHERE Classification <> ''"
        Else
            lstrSQLString = "SELECT DISTINCT tblTemp.Classification FROM"
            lstrSQLString += " ("
            lstrSQLString += " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            lstrSQLString += " UNION "
            lstrSQLString += " SELECT DISTINCT Classification FROM FeeScheduleDetail"
            lstrSQLString += " ) as tblTemp"
            lstrSQLString += " WHERE Classification is not null"
        End If


        Me.cmboClassification.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lstrSQLString, True)
        Me.cmboClassification.DataTextField = "Classification"
        Me.cmboClassification.DataValueField = "Classification"
        Me.cmboClassification.DataBind()

        Me.cmboClassification.Items.Insert(0, "")
        ' Using Count as the index appends "Add New ..." as the last item, after the blank first
        ' item.
        Me.cmboClassification.Items.Insert(cmboClassification.Items.Count, "Add New ...")

    End Sub

    Private Sub fp_SetRatesByActivity()
        'Check security settings to see if rates can be read
        If gf_GetSingleSecuritySetting(SecurityModuleID.Activity, 10) Then

            Dim lrowList As DataRowCollection
            Dim lstrsql As String = ""

            lrowList = Nothing
            lstrsql = "SELECT ActivityID,AC_BillRate,AC_CostRate FROM Activity WHERE ActivityID= '" & Replace(txtActivity.Text.Trim, "'", "''") & "' ORDER BY ActivityID;"

            'Get the activity rates
            lrowList = gf_GetDataRows(lstrsql)

            If Not lrowList Is Nothing AndAlso lrowList.Count > 0 Then
                ' Concatenating "" turns a DBNull rate into an empty string.
                Me.txtNewBillRate.Text = lrowList(0)("AC_BillRate") & ""
                Me.txtNewCostRate.Text = lrowList(0)("AC_CostRate") & ""
            Else
                Me.txtNewBillRate.Text = ""
                Me.txtNewCostRate.Text = ""
            End If

            'Save the original values
            Session("OrgBR") = Me.txtNewBillRate.Text
            Session("OrgCR") = Me.txtNewCostRate.Text
        End If
    End Sub


    Private Sub cboNewEmpGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNewEmpGID.SelectedIndexChanged
        ' Choosing a group clears any single employee and the rates. Choosing the blank item
        ' leaves them as they are.
        If cboNewEmpGID.Text <> "" Then
            txtEmp.Text = ""
            txtNewBillRate.Text = ""
            txtNewCostRate.Text = ""
        End If
    End Sub


    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        Dim lstrFilterCriteria As String

        lstrFilterCriteria = fpGetFilterCriteria()

        If lstrFilterCriteria <> String.Empty Then
            fp_RefreshGrid(lstrFilterCriteria)
        Else
            fp_RefreshGrid("")
        End If
    End Sub

    ''' <summary>
    ''' Returns filter text without the word WHERE, with active filters joined by AND. For example,
    ''' employee E1 and activity A2 give "EmployeeID='E1' AND ActivityID='A2'". With no filter
    ''' active it returns an empty string.
    ''' </summary>
    Public Function fpGetFilterCriteria() As String
        'Here we will set/prepare all the criteria to be
        'passed to the datagrid
        Dim lstrCriteria As String = ""

        'Here select only those records that match with the filters selected
        If chkEmployee.Checked = True AndAlso txtEmployee.Text <> "" Then
            lstrCriteria = "EmployeeID='" & Replace(txtEmployee.Text.Trim, "'", "''") & "'"

        End If

        If chkEmployeeGrp.Checked = True AndAlso txtEmpGrpID.Text <> "" Then
            If lstrCriteria = String.Empty Then
                lstrCriteria = "EGID='" & Replace(txtEmpGrpID.Text.Trim, "'", "''") & "'"
            Else
                lstrCriteria = lstrCriteria & " AND EGID='" & Replace(txtEmpGrpID.Text.Trim, "'", "''") & "'"
            End If

        End If

        If chkFActivity.Checked = True AndAlso txtFActivity.Text <> "" Then
            If lstrCriteria = String.Empty Then
                lstrCriteria = "ActivityID='" & Replace(txtFActivity.Text.Trim, "'", "''") & "'"
            Else
                lstrCriteria = lstrCriteria & " AND ActivityID='" & Replace(txtFActivity.Text.Trim, "'", "''") & "'"
            End If

        End If

        If chkFActivityGrp.Checked = True AndAlso txtFActivityGrp.Text <> "" Then
            If lstrCriteria = String.Empty Then
                lstrCriteria = "AGID='" & Replace(txtFActivityGrp.Text.Trim, "'", "''") & "'"
            Else
                lstrCriteria = lstrCriteria & " AND AGID='" & Replace(txtFActivityGrp.Text.Trim, "'", "''") & "'"
            End If

        End If

        Return lstrCriteria

    End Function

    Private Sub lnkUpdateSFS_Click(sender As Object, e As EventArgs) Handles lnkUpdateSFS.Click
        Call UpdateMasterSFSTable("", True)

    End Sub
End Class
