Imports System.data.oledb
Imports System.Math
Imports wscontrol
Imports wssettings.WSGlobalsettings
Imports System.IO
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Partial Public Class ServiceFeeSchedule
    Inherits BasePage

#Region " Other Procedures "

    ''' <summary>
    ''' Compares the name textbox and status dropdown with the baselines kept in Session("OrgDesc")
    ''' and Session("OrgStatus"). It returns early when neither changed. Otherwise, unless the
    ''' schedule is flagged deleted, it pushes only the changed parts to the master table through
    ''' UpdateMasterSFSTable.
    ''' </summary>
    Private Sub CheckNameStatusChange()
        Dim lsCurName As String
        Dim lsNewName As String
        Dim lsOrgName As String
        Dim lsCurStatus As String
        Dim lsNewStatus As String
        Dim lsOrgStatus As String

        lsOrgName = Session("OrgDesc")
        lsOrgStatus = Session("OrgStatus")
        lsNewName = TxtSFSName.Text.Trim
        lsNewStatus = SFSStatus.SelectedItem.Text.Trim
        'if there is no change don' go further
        If lsNewName = lsOrgName And lsNewStatus = lsOrgStatus Then Exit Sub
        'check deletion
        If Session("SFSDeleted") = False Then
            If lsNewName <> lsOrgName Or lsNewStatus <> lsOrgStatus Then
                ' A name change updates "Desc" and then also "Status" if that changed too; the
                ' Else branch covers a status-only change.
                If lsNewName <> lsOrgName Then
                    UpdateMasterSFSTable("Desc", False)
                    'Reset Status value For Master Grid
                    If lsNewStatus <> lsOrgStatus Then
                        UpdateMasterSFSTable("Status", False)
                    End If
                Else
                    UpdateMasterSFSTable("Status", False)

                End If
            End If
        End If
        ' Stores the current values as the new baseline, so the next call only reacts to edits
        ' made after this point.
        Session("OrgDesc") = TxtSFSName.Text.Trim
        Session("OrgStatus") = SFSStatus.Text.Trim
    End Sub

    ''' <summary>
    ''' Builds four lookup tables and caches them in Session for the page's AJAX pickers: active
    ''' employees, activities, employee groups and activity groups. Each query folds its fields into
    ''' one ID column joined by " |. ", so employee E01 with first name F and last name L gives "E01
    ''' |. F |. L". The SQL branch concatenates with + and coalesce, while the other provider
    ''' concatenates with &amp;.
    ''' </summary>
    Private Sub fp_BuildAJAXDataTables()
        Dim lsSQL As String
        Dim lDT As DataTable
        lsSQL = String.Empty
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"
        Else
            lsSQL = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"
        End If
        lsSQL &= " from Employee WHERE Status='Active'"
        ' The filter list is pasted straight into an IN clause, so the stored setting must already
        ' be a comma-separated list of quoted IDs; an empty setting leaves the query unfiltered.
        If chkFilters.Checked Then
            Session("FeeSch_EmployeeFilterList") = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If Session("FeeSch_EmployeeFilterList") <> "" Then
                lsSQL += "AND (EmployeeID IN (" & Session("FeeSch_EmployeeFilterList") & ")) "
            End If
        End If

        lDT = gf_GetDataTable(Session("cnGlobal"), lsSQL, 0, 10, 0, True)
        Session("FeeSchSEmpTable") = lDT
        lDT = Nothing

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSQL = "SELECT ActivityID + ' |. ' + ActivityDescription + ' |. ' + CAST([Tax1_Rate] as nvarchar(50)) + ' |. ' + CAST([Tax2_Rate] as nvarchar(50)) + ' |. ' + CAST([Tax3_Rate] as nvarchar(50)) as ID FROM Activity "
        Else
            lsSQL = "SELECT ActivityID + ' |. ' + ActivityDescription + ' |. ' & [Tax1_Rate] & ' |. ' & [Tax2_Rate] & ' |. ' & [Tax3_Rate] as ID FROM Activity "
        End If
        'The below If block was added for incorporating Employee Control Integration.
        If Session("giSFS_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            lsSQL += " ON Activity.ActivityID = EC.ControlID "
        End If
        ' The WHERE clause has to come after the optional join text, so the join is appended
        ' first.
        lsSQL += " WHERE IsInActive=0 "

        ' The activity filter setting is read on every call but only applied when the filters
        ' checkbox is ticked.
        Session("FeeSch_ACTFilterList") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))
        If chkFilters.Checked Then
            If Session("FeeSch_ACTFilterList") <> "" Then
                lsSQL += "AND (ActivityID IN(" & Session("FeeSch_ACTFilterList") & ")) "
            End If
        End If

        lDT = gf_GetDataTable(Session("cnGlobal"), lsSQL, 0, 10, 0, True)
        Session("FeeSchActivityTable") = lDT
        lDT = Nothing

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' The SQL branch flattens IsInActive to '-1' or '0' before concatenating; the other
            ' provider appends the raw value.
            lsSQL = "SELECT  EGID + ' |. ' + coalesce(EGNAME,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGNAME AS NAME from EmployeeGroup;"
        Else
            lsSQL = "SELECT  EGID & "" |. ""  & EGNAME& "" |. ""  & IsInActive AS ID, EGNAME AS NAME from EmployeeGroup;"
        End If

        lDT = gf_GetDataTable(Session("cnGlobal"), lsSQL, 0, 10, 0, True)
        Session("FeeSchEmployeeGrpTable") = lDT
        lDT = Nothing

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSQL = "SELECT AGID  + ' |. ' +  coalesce(AGDESC,'') + ' |. ' + (CASE WHEN ActivityGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID,AGDESC AS NAME from ActivityGroup;"
        Else
            lsSQL = "SELECT  AGID & "" |. ""  & AGDESC & "" |. ""  & IsInActive AS ID,AGDESC AS NAME from ActivityGroup;"
        End If

        lDT = gf_GetDataTable(Session("cnGlobal"), lsSQL, 0, 10, 0, True)
        Session("FeeSchActivityGrpTable") = lDT
        lDT = Nothing

    End Sub


    ''' <summary>
    ''' When the employee ID changes, this disables Delete and either Update or Save depending on
    ''' the detail-edit mode. It then looks the ID up in the cached employee table and fills the
    ''' rate boxes. A blank ID clears the bill rate, and an unknown ID clears the textbox; both exit
    ''' without filling anything.
    ''' </summary>
    Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmp.TextChanged
        Dim laKey(0) As Object
        Dim lRow As DataRow
        Dim lCol(1) As DataColumn
        Dim lTable As DataTable

        fp_Hide_UnHideCombos(True)
        lnkDelete.Enabled = False
        If Session("UpdateSFSDetail") = False Then
            lnkUpdate.Enabled = False
        Else
            lnkSave.Enabled = False
        End If

        If txtEmp.Text = "" Then
            txtNewBillRate.Text = ""

            Exit Sub
        End If

        lTable = ff_GetEmployeeSessionTable()
        lCol(0) = lTable.Columns("EmployeeID")
        ' Rows.Find needs a primary key; assigning EmployeeID as the key raises an exception if
        ' the cached table holds duplicate IDs.
        lTable.PrimaryKey = lCol
        laKey(0) = txtEmp.Text
        lRow = lTable.Rows.Find(laKey)
        If lRow Is Nothing Then
            txtEmp.Text = ""

            Exit Sub
        End If
        txtNewBillRate.Text = lRow("EmpBillRate").ToString
        txtNewCostRate.Text = lRow("CostRatewithOHF").ToString
        Session("OrgBR") = txtNewBillRate.Text
        ' The cost rate box shows the overhead-loaded rate, but the remembered original cost rate
        ' is the plain EmpCostRate.
        Session("OrgCR") = lRow("EmpCostRate").ToString
        txtNewBRMult.Text = ""
        txtNewCostRateMult.Text = ""

        ' An employee and an employee group are alternatives, so picking an employee resets the
        ' group combo to its first, no-selection entry. In new-record mode the chosen ID and rates
        ' are also kept in Session for recall.
        If cboNewEmpGID.Items.Count > 0 Then
            cboNewEmpGID.SelectedIndex = 0
            If Session("NewRecord") = True Then
                Session("RecallIndex") = txtEmp.Text
                Session("BRvalue") = txtNewBillRate.Text
                Session("CRvalue") = txtNewCostRate.Text
            End If
        End If
        txtActivity.Focus()
    End Sub


    ''' <summary>
    ''' Validates the inputs, then inserts one FeeScheduledetail row built from the entry fields. On
    ''' success it refreshes the grid, logs the action, resets to add mode and repopulates the
    ''' Classification combo.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim lsResult As String
        Dim lsMsg As String
        Dim lintResponse As Integer
        Dim ldblCRMult As Double       'DC Mult
        Dim ldblBillRate As Double
        Dim ldblBRMult As Double

        'Check Numeric Values
        lsMsg = fp_CheckNonNumericValues()
        If lsMsg <> "" Then
            ' The returned field names are placed inside the JavaScript alert text.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please enter a Numeric value for'+' " & lsMsg & "')</script>")
            fp_Hide_UnHideCombos(True)
            lnkUpdate.Enabled = False

            Exit Sub
        End If

        ' Index 0 of each group combo counts as no selection, so each side needs either a typed ID
        ' or a chosen group.
        If (txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0) Or (txtActivity.Text = "" And cboNewActivityGID.SelectedIndex = 0) Then
            If txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an " & Session("gs_Employee_CusLabels_0") & " or " & Session("gs_Employee_CusLabels_0") & " Group')</script>")
                fp_Hide_UnHideCombos(True)
                lnkUpdate.Enabled = False
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an  " & Session("Activity_CustomLabel") & " or " & Session("Activity_CustomLabel") & " Group')</script>")
                fp_Hide_UnHideCombos(True)
                lnkUpdate.Enabled = False
            End If
            Exit Sub

        End If

        
        ' The master schedule is updated before the detail insert is attempted.
        UpdateMasterSFSTable("", True)
        '***update table
        Try
            Dim lsSQL As String
            lsSQL = ""
            Dim larow As DataRow
            Dim ladapter As OleDbDataAdapter
            Dim latable As DataTable
            Dim lacmdbuilder As OleDbCommandBuilder
            Dim laguid As Guid
            Dim lB, lC As Double
            ' -999 marks a multiplier that was not entered; the rate helpers return the same value
            ' when no rate can be derived.
            lB = -999
            lC = -999
            Dim lintPriorNumber As Integer

            ' The condition 1=2 returns no rows but loads the column schema, which NewRow needs.
            ' The command builder also uses it to generate the INSERT that Update runs.
            lsSQL = "SELECT * FROM FeeScheduledetail WHERE 1=2 ;"

            ladapter = New OleDbDataAdapter(lsSQL, CType(Session("CnGlobal"), OleDbConnection))
            latable = New DataTable
            lacmdbuilder = New OleDbCommandBuilder(ladapter)
            ladapter.Fill(latable)
            larow = latable.NewRow
            'Add employee id 
            If txtEmp.Text <> "" Then
                larow("EmployeeId") = txtEmp.Text.Trim
                larow("EGID") = DBNull.Value
            Else
                larow("EGID") = cboNewEmpGID.SelectedValue.Trim
                larow("EmployeeId") = DBNull.Value
            End If

            If txtActivity.Text <> "" Then
                larow("ActivityId") = txtActivity.Text.Trim
                larow("AGID") = DBNull.Value
            Else
                larow("AGID") = cboNewActivityGID.SelectedValue.Trim
                larow("ActivityId") = DBNull.Value
            End If

            If txtNewBRMult.Text <> "" Then
                lB = gf_ConvertUSNumToGlobalDecimal(txtNewBRMult.Text.Trim)
            End If

            If txtNewCostRateMult.Text <> "" Then
                lC = gf_ConvertUSNumToGlobalDecimal(txtNewCostRateMult.Text.Trim)
            End If
            ' A typed bill rate always wins. If it is blank, the bill-rate multiplier is used
            ' first and the cost-rate multiplier second. A -999 result from either helper, or no
            ' input at all, stores NULL.
            If lB <> -999 And txtNewBillRate.Text.Trim = "" Then
                ' CRate = CostRate * Multiplier
                ldblBillRate = ff_OnChangeBillRateMultiplier()
                If ldblBillRate = -999 Then
                    larow("FSBillRate") = DBNull.Value
                Else
                    larow("FSBillRate") = ldblBillRate
                End If
            ElseIf lC <> -999 And txtNewBillRate.Text.Trim = "" Then

                ldblBillRate = ff_OnChangePayRateMultiplier()
                If ldblBillRate = -999 Then
                    larow("FSBillRate") = DBNull.Value
                Else
                    larow("FSBillRate") = ldblBillRate
                End If


                ' Rate = Cost Rate /  (1-Multiplier) 
            Else
                If txtNewBillRate.Text.Trim = "" Then
                    larow("FSBillRate") = DBNull.Value
                Else
                    larow("FSBillRate") = gf_ConvertUSNumToGlobalDecimal(txtNewBillRate.Text.Trim)
                End If
            End If

            ' The markup is stored only when the bill-rate multiplier is given alone. If both
            ' multipliers are entered, FSBRMarkup is NULL while FSDirectMulti below still keeps
            ' the cost multiplier.
            If txtNewBRMult.Text.Trim <> "" And txtNewCostRateMult.Text.Trim = "" Then
                larow("FSBRMarkup") = gf_ConvertUSNumToGlobalDecimal(txtNewBRMult.Text.Trim)
            Else
                larow("FSBRMarkup") = DBNull.Value
            End If

            If txtNewCostRate.Text.Trim <> "" Then
                larow("FSCostRate") = CDbl(gf_ConvertUSNumToGlobalDecimal(txtNewCostRate.Text.Trim))
            Else
                larow("FSCostRate") = DBNull.Value
            End If
            
            If txtNewOTMul.Text.Trim <> "" Then
                larow("FSOTMulti") = gf_ConvertUSNumToGlobalDecimal(txtNewOTMul.Text.Trim)
            Else
                larow("FSOTMulti") = DBNull.Value
            End If

            If txtNewMinHrs.Text.Trim <> "" Then
                larow("FSMinHours") = gf_ConvertUSNumToGlobalDecimal(txtNewMinHrs.Text.Trim)
            Else
                larow("FSMinHours") = DBNull.Value
            End If
            larow("FSID") = Session("CurrentFSID")
            ' LastUpdated is stored in UTC, converted from the server's local time.
            larow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            If txtNewMemo.Text.Trim <> "" Then
                larow("FSMemo") = txtNewMemo.Text.Trim
            Else
                larow("FSMemo") = DBNull.Value
            End If

            If txtNewCostRateMult.Text.Trim <> "" Then
                larow("FSDirectMulti") = gf_ConvertUSNumToGlobalDecimal(txtNewCostRateMult.Text.Trim)
            Else
                larow("FSDirectMulti") = DBNull.Value
            End If
            If txtTax1.Text.Trim <> "" Then
                larow("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax1.Text.Trim)
            Else
                larow("Tax1_Rate") = DBNull.Value
            End If
            If txtTax2.Text.Trim <> "" Then
                larow("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax2.Text.Trim)
            Else
                larow("Tax2_Rate") = DBNull.Value
            End If
            If txtTax3.Text.Trim <> "" Then
                larow("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtTax3.Text.Trim)
            Else
                larow("Tax3_Rate") = DBNull.Value
            End If

            ' Each inserted row gets a fresh GUID in FSCounter.
            laguid = Guid.NewGuid()
            larow("FSCounter") = laguid

            If txtAddComboItem.Text.Trim = "" Then
                larow("Classification") = DBNull.Value
            Else
                ' The combo's "Add New ..." placeholder is stored as NULL rather than as a
                ' classification.
                larow("Classification") = IIf(txtAddComboItem.Text.Trim = "Add New ...", DBNull.Value, txtAddComboItem.Text.Trim)
            End If

            ' A result of -1 means the priority lookup failed, and the column is then left unset.
            lintPriorNumber = ff_AssignPriority()
            If lintPriorNumber <> -1 Then larow("PriorityNumber") = lintPriorNumber

            latable.Rows.Add(larow)
            ' Update runs the generated INSERT for the single added row; any failure goes to the
            ' exception handler, and Save is still disabled afterwards.
            ladapter.Update(latable)
            fp_RefreshGrid("")

            'Write To Event Log File 

            mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Service Fee Schedule", "New", FSID.SelectedItem.Text.Trim)

            fp_AddNewMode()
            'Refresh Classification combo , so that it does not show the recently added value for selection
            fp_PopulateCmbClassification("")

            Alert.Show("Data saved successfully", "SFS_SaveRecord", True, "TOP", Page.Title)

        Catch ex As Exception
            'Handle processing error
            mdlGProc.gp_ExceptionHandler(ex, True, "")
        End Try
        lnkSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns one more than the highest priority number already used by the selected schedule. For
    ''' example, a max of 4 gives 5, and an empty result gives 1. Any exception, such as a
    ''' non-numeric result, yields -1.
    ''' </summary>
    Private Function ff_AssignPriority() As Integer
        Dim lsResult As String
        Try
            lsResult = gf_ExecuteQueryScalar("SELECT MAX(prioritynumber) FROM FeeScheduledetail WHERE FSID='" & FSID.SelectedValue.Replace("'", "''") & "'", Session("CnGlobal"))
            If lsResult = "" Then Return 1 Else Return CInt(lsResult) + 1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Runs the same numeric and selection checks as the save path, but its alerts use fixed labels
    ''' and it disables Save instead of Update. It then updates the master table and, only in
    ''' detail-edit mode, the detail table, and logs a Modify event.
    ''' </summary>
    Private Sub fp_UpdateRecord()
        'This procedure is called to update the record updated in the datagrid
        Dim lsResult As String
        Dim larow As DataRow
        Dim lsmsg As String

        '*** Check Numeric Values
        lsmsg = fp_CheckNonNumericValues()

        If lsmsg <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please enter a Numeric value for'+' " & lsmsg & "')</script>")
            fp_Hide_UnHideCombos(True)
            lnkSave.Enabled = False

            Exit Sub
        End If


        If (txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0) Or (txtActivity.Text = "" And cboNewActivityGID.SelectedIndex = 0) Then

            If txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an Employee or Employee Group ' )</script>")
                fp_Hide_UnHideCombos(True)
                Exit Sub

            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an Activity or Activity Group  ')</script>")
                fp_Hide_UnHideCombos(True)
                Exit Sub
            End If

        End If
        
        ' The master table is written before the detail table, and the event is logged whether or
        ' not the detail update ran.
        UpdateMasterSFSTable("", True)
        If Session("UpdateSFSDetail") = True Then
            UpdateSFSDetailTable()
        End If
        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Service Fee Schedule", "Modify", FSID.SelectedItem.Text.Trim)
        'Refresh Classification combo , so that it does not show the recently added value for selection
        fp_PopulateCmbClassification("")
    End Sub


#End Region 'Other Procedures
    
End Class
