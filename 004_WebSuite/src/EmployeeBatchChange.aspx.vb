#Region "  Imports  "
Imports System.Globalization
Imports System.Data.OleDb
Imports System.Text
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
#End Region

Partial Public Class EmployeeBatchChange
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Scratch field used only inside the row loop of fp_ApplyBatchChange, where it holds the tick
    ''' state of the grid row being read; its value carries no meaning outside that loop.
    ''' </summary>
    Private ls_Checked As Boolean
    ''' <summary>
    ''' Used as an inclusive upper bound in fp_SecuritySave, so the default-settings loop runs 73
    ''' times, for module IDs 0 through 72.
    ''' </summary>
    Public Const GI_TOTAL_SEC_MODULES As Short = 72

    ''' <summary>
    ''' Runs only on the first request. The order matters: fp_SecurityCheckEmp can write
    ''' AllowToUse_Emp into the session before fp_FillEmployeesForDD reads it to pick its query.
    ''' fp_FillEmpSecurity binds the template list before the security check decides whether that
    ''' list is enabled. fp_GetBatchEmpIDs must come last because it ticks rows in the grid that
    ''' fp_FillEmployeesForDD has just bound.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Execute this block only for the first time the page gets Loaded
        If Page.IsPostBack Then
            ' On postbacks the controls keep their state from view state, so the grid ticks and
            ' field values the user entered are not replaced by a fresh bind.
            Exit Sub
        End If

        fp_ApplyCustomLabels()
        fp_FillEmpSecurity()

        'Adding Global Client Variables to the current Page
        mdlWebUI.gp_AddGlobalClientVar(Page)

        ' Copies the session's No_Decimals value into txtDecPlaces so the page's client side can
        ' read it.
        txtDecPlaces.Value = Session("No_Decimals")

        fp_SecurityCheckEmp()
        fp_FillEmployeesForDD()

        ' Calling the handler directly with Nothing arguments puts the page in individual-employee
        ' mode at start. The selection box is enabled and the group box and its list image are
        ' turned off.
        optEmps_CheckedChanged(Nothing, Nothing)

        fp_SetMaxLength()

        ' Reads the EIDs query string and pre-ticks the matching grid rows. It also overwrites the
        ' selection label and count set by fp_FillEmployeesForDD.
        fp_GetBatchEmpIDs()

    End Sub

    ''' <summary>
    ''' Loads the distinct template names from EmpSecurityTemplate, leaving out 'Billing and AP',
    ''' into ddEmpSecurity. Text and value are both SettingName, so fp_SecuritySave can use
    ''' SelectedItem.Text directly as the template key in its WHERE clause.
    ''' </summary>
    Private Sub fp_FillEmpSecurity()

        Dim lsSQL As String = String.Empty
        Dim ldt_Security As DataTable = Nothing
        lsSQL = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"
        ldt_Security = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL, True)

        With ddEmpSecurity
            .DataTextField = "SettingName"
            .DataValueField = "SettingName"
            .DataSource = Nothing
            .DataSource = ldt_Security
            .DataBind()
        End With


    End Sub

    ''' <summary>
    ''' Picks one employee query from the user ID and the session permission flags, then binds the
    ''' result to gridEmployee. Every query adds a constant 0 AS SEL column, so each row starts out
    ''' unselected.
    ''' </summary>
    Private Sub fp_FillEmployeesForDD()

        Dim lsSQL As String = ""
        Dim lda_Employee As OleDbDataAdapter = Nothing
        Dim lds_Employee As New DataSet

        Try
            'We are Getting ALL Employee Data Here
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                lsSQL = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE (IsSub = 0  or IsSub Is NULL) "
            Else
                'If Not user is not a Super User then the  Filter is Applied.
                If (Session("AllowToUse_Emp") = True And UCase(Session("gs_UserID")) <> "SUPERVISOR") Then
                    lsSQL = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE IsSub <>  -1   "
                End If
                If (Session("AllowReadUpdate_Emp_whomIManage") = True And Session("AllowReadUpdateDeleteAll_Emp") = False) Then
                    ' In SQL, AND binds tighter than OR, so the user's own row matches through the
                    ' OR branch without the IsSub test. Single quotes in the user ID are doubled
                    ' before it is placed inside the literal.
                    lsSQL = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE IsSub <> -1 AND EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
                End If
                If Session("AllowReadUpdateDeleteAll_Emp") = True Then
                    lsSQL = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE  IsSub <> -1  "
                End If
                If Session("AllowReadUpdateDeleteAll_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = False Then
                    lsSQL = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub <> -1  "
                End If
            End If

            lda_Employee = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))

            If lds_Employee.Tables("EmployeeMgr") IsNot Nothing Then
                lds_Employee.Tables("EmployeeMgr").Rows.Clear()
            End If

            lda_Employee.Fill(lds_Employee, "EmployeeMgr")
            ' With zero rows returned, the grid is left unbound.
            If lds_Employee.Tables("EmployeeMgr").Rows.Count > 0 Then

                gridEmployee.DataSource = lds_Employee.Tables("EmployeeMgr")
                gridEmployee.DataBind()

            End If

            ' Counts rows whose SEL column is not false to set the label. The literal "Not Set" is
            ' the exact text fp_ApplyBatchChange checks to refuse a run with nothing selected.
            If lds_Employee.Tables("EmployeeMgr").Select("Sel <> False").Length = 0 Then
                txtSelectEmp.Text = "Not Set"
            Else
                txtSelectEmp.Text = CStr(lds_Employee.Tables("EmployeeMgr").Select("Sel <> False").Length) & " " & Session("gs_Employee_CusLabels_0") & " Selelcted"
                CountHiddenField.Value = CStr(lds_Employee.Tables("EmployeeMgr").Select("Sel <> False").Length)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            lda_Employee.Dispose()
            lds_Employee.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' For the supervisor, or when gb_SecurityOn is False, grants the four employee flags in the
    ''' session and returns, leaving every control enabled. Otherwise it narrows the controls
    ''' according to the individual flags.
    ''' </summary>
    Private Sub fp_SecurityCheckEmp()

        If Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Or Session("gb_SecurityOn") = False Then
            Session("AllowToUse_Emp") = 1
            Session("AllowUpdate_Emp") = 1
            Session("AllowGroupUpdate_Emp") = 1
            Session("AllowReadRate_Emp") = 1
            Exit Sub
        End If
        ' Individual controls are disabled only when AllowToUse_Emp is True; if it is not, none of
        ' the toggles below run.
        If Session("AllowToUse_Emp") = True Then
            'Enables/Disables Group Update
            If Session("AllowGroupUpdate_Emp") = False Then
                optEmpGrp.Enabled = False
                txtEmpGroups.Enabled = False
            End If
            'Enables/Disables Page Update
            If Session("AllowUpdate_Emp") = False Then
                chkSecurity.Enabled = False
                ddEmpSecurity.Enabled = False
                lnkSave.Enabled = False
            End If
            'Enables/Disables Rates,Accural Rate and OHF
            If Session("AllowReadRate_Emp") = False Then
                txtBillRate.Enabled = False
                txtCostRate.Enabled = False
                txtEmpOHF.Enabled = False
            End If

            ' Only non-supervisors reach this point, because the supervisor case returned above.
            If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ddEmpSecurity.Enabled = Session("MainSecurity_SECURITY") 'User is taken from the Main Security Setting
            End If

            'User property Overrides the General Settings(in the module Setup)
            'The security table is peeked into to get the usersettings for the Modules
            If Not gf_GetSingleSecuritySetting(SecurityModuleID.Security, 1) OrElse Not gf_GetSingleSecuritySetting(SecurityModuleID.Security, 0) Then
                ' Both setting 1 and setting 0 of the Security module must be granted, or template
                ' assignment is turned off. This test runs after the earlier toggles, so its
                ' outcome decides the final Enabled state of ddEmpSecurity and chkSecurity.
                ddEmpSecurity.Enabled = False
                chkSecurity.Enabled = False
            Else
                ddEmpSecurity.Enabled = True
                chkSecurity.Enabled = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Called from PreRender, so it runs on every request, including postbacks that Page_Load
    ''' skips. It attaches the client-side handlers: help, manager and group lookups, text cleaning,
    ''' and numeric checks.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        'Add help link
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_batch_change.htm',false);return false;")

        'Attaching a JavaScript to Manager List Box
        imgListMangr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr');")
        ' As the user types, the text is sent to EmpVen_Engine.aspx with the data set name
        ' EmpManagerData. Browser autocomplete is switched off so it does not compete with the
        ' match list.
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','EmpManagerData','false');")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        txtMangr.Attributes.Add("autocomplete", "off")

        'Attaching a JavaScript to Group List Box
        txtEmpGroups.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','EmployeeGroupDataTable','false');")
        txtEmpGroups.Attributes.Add("autocomplete", "off")
        txtEmpGroups.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpGroups');")
        imgListGroups.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=6&ReqObj=0&reqtextbxName=txtEmpGroups&flts=True','divFullList','txtEmpGroups');")

        'Attaching JavaScript to Just Text Fields -> Deptt and Title and City,State,County
        txtEmpDept.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Department, title, city, state and country get the same keypress filter and blur
        ' cleaner, so each field is filtered on the client as it is typed.
        txtEmpDept.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")


        'Adding JavaScript to Merge and Overwrite Option
        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        'These are for Hours,Days,Week Textboxs 
        txtVacHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' Each hours box pairs Focused on focus with RatesEdited on blur, passing its own control
        ' ID.
        txtVacHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtVacHrs')")
        txtCompTimeHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCompTimeHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtCompTimeHrs')")

        txtHolHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtHolHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtHolHrs')")
        txtSickHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtSickHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtSickHrs')")
        txtStanHrsDaily.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtStanHrsDaily.Attributes.Add("onblur", "javascript:RatesEdited('txtStanHrsDaily')")
        txtStanHrsWeekly.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtStanHrsWeekly.Attributes.Add("onblur", "javascript:RatesEdited('txtStanHrsWeekly')")

        'This is for Billing,Costing and Overhead
        txtBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtBillRate.Attributes.Add("onblur", "javascript:RatesEdited('txtBillRate');")
        ' The three money fields add a numeric check on keyup. On the server, their text is later
        ' parsed with NumberStyles.Currency.
        txtBillRate.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtBillRate')")

        txtCostRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCostRate.Attributes.Add("onblur", "javascript:RatesEdited('txtCostRate');")
        txtCostRate.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtCostRate')")

        txtEmpOHF.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpOHF.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpOHF')")
        txtEmpOHF.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpOHF')")

        lnkClose.Attributes.Add("onclick", "javascript:window.close()")


    End Sub

    ''' <summary>
    ''' Checks that a target is chosen, builds a SELECT of the target employees, and loads them into
    ''' a DataTable. It then edits each row for the ticked fields and writes the table back through
    ''' a command builder. On success it stamps a settings entry and shows a confirmation.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()

        If optEmps.Checked = True Then
            ' Any text other than the literal "Not Set" counts as a selection.
            If txtSelectEmp.Text.Trim = "Not Set" Then
                Alert.Show("Please select " & Session("gs_Employee_CusLabels_0") & "(s) to be changed", "", False, "", Page.Title)
                Exit Sub
            End If
        Else
            If txtEmpGroups.Text.Trim = "" Then
                Alert.Show("Please select " & Session("gs_Employee_CusLabels_0") & " Group to be changed", "", False, "", Page.Title)
                Exit Sub
            End If
        End If

        Dim lsSelectedEmps As String = String.Empty
        Dim lda_Employee As OleDbDataAdapter = Nothing

        Dim lsb_Emp As New StringBuilder
        Dim lcb_EmpUpdateData As OleDbCommandBuilder
        Dim ldt_Emp As New DataTable
        Dim liLoopCounter As Short = 0

        Try

            ' The IN list is filled either from the ticked grid rows or from a subquery on
            ' EmployeeGroupDetail.
            lsb_Emp.Append("SELECT Employee.* FROM Employee WHERE EmployeeID IN(")

            If optEmps.Checked = True Then

                For liLoopCounter = 0 To gridEmployee.Items.Count - 1
                    ' The checkbox is expected at Controls(1) of the first cell, and the
                    ' EmployeeID text in the second cell. Changing the grid's column layout breaks
                    ' this cast and the ID lookup.
                    ls_Checked = CType(gridEmployee.Items(liLoopCounter).Cells(0).Controls(1), CheckBox).Checked

                    If ls_Checked = True Then
                        lsb_Emp.Append("'" & gridEmployee.Items(liLoopCounter).Cells(1).Text.Trim.Replace("'", "''") & "',")
                    End If
                Next liLoopCounter

                ' Drops the trailing comma before closing the list. For example, ticked IDs A and
                ' B give "...IN('A','B'," and then "...IN('A','B')".
                lsSelectedEmps = lsb_Emp.ToString.Substring(0, lsb_Emp.ToString.Length - 1)
                lsSelectedEmps = lsSelectedEmps & ")"

            Else

                lsb_Emp.Append("SELECT EmployeeGroupDetail.EmployeeID")
                lsb_Emp.Append(" FROM EmployeeGroupDetail")
                ' For a group G1 the full text becomes "...EmployeeID IN(SELECT
                ' EmployeeGroupDetail.EmployeeID FROM EmployeeGroupDetail WHERE
                ' (EmployeeGroupDetail.EGID IN('G1')))". The last parenthesis closes the outer IN.
                ' The whole trimmed group box text is used as one quoted value.
                lsb_Emp.Append(" WHERE (EmployeeGroupDetail.EGID IN('" & txtEmpGroups.Text.Trim.Replace("'", "''") & "')))")
                lsSelectedEmps = lsb_Emp.ToString

            End If

            lda_Employee = New OleDbDataAdapter(lsSelectedEmps, CType(Session("cnGlobal"), OleDbConnection))
            ' The builder derives the UPDATE statement from this SELECT, so the table must expose
            ' a key. OverwriteChanges makes the UPDATE match rows by key only, so the last write
            ' wins. The bracket quotes protect column names.
            lcb_EmpUpdateData = New OleDbCommandBuilder(lda_Employee)
            lcb_EmpUpdateData.ConflictOption = ConflictOption.OverwriteChanges
            lda_Employee.SelectCommand.CommandText = lsSelectedEmps
            lcb_EmpUpdateData.QuotePrefix = "["
            lcb_EmpUpdateData.QuoteSuffix = "]"

            lda_Employee.Fill(ldt_Emp)

            ' A column is written only when its checkbox is ticked and its input is non-empty;
            ' unticked fields keep their stored values.
            For liLoopCounter = 0 To ldt_Emp.Rows.Count - 1
                If chkEmpStatus.Checked = True And ddEmpStatus.SelectedIndex <> -1 Then ldt_Emp.Rows(liLoopCounter)("Status") = ddEmpStatus.SelectedItem.Text
                If chkEmpDeptt.Checked = True And txtEmpDept.Text.Trim <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpDepartment") = txtEmpDept.Text.Trim
                ' The manager is set only when gf_IsEmployeeExists returns True for the typed ID.
                ' Otherwise the manager column is left unchanged, with no message.
                If chkEmpMgr.Checked = True And txtMangr.Text.Trim <> "" Then
                    If gf_IsEmployeeExists(txtMangr.Text.Trim) = True Then
                        ldt_Emp.Rows(liLoopCounter)("EmpManager") = txtMangr.Text.Trim
                    End If
                End If
                If chkEmpTitle.Checked = True And txtEmpTitle.Text.Trim <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpTitle") = txtEmpTitle.Text.Trim
                ' Role, SubmitTo and CompTimeFreq store the dropdown's SelectedIndex, not its
                ' text. The order of items in those lists is therefore the stored code: the third
                ' item saves 2.
                If chkEmpRole.Checked = True And ddEmpRole.SelectedItem.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpRole") = ddEmpRole.SelectedIndex
                If chkEmpSubmitTo.Checked = True And ddSubmitTo.SelectedItem.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("SubmitTo") = ddSubmitTo.SelectedIndex
                If chkEmpCity.Checked = True And txtEmpCity.Text.Trim <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpCity") = txtEmpCity.Text.Trim
                If chkEmpCountry.Checked = True And txtEmpCountry.Text.Trim <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpCountry") = txtEmpCountry.Text.Trim
                If chkEmpState.Checked = True And txtEmpState.Text.Trim <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpState") = txtEmpState.Text.Trim
                If chkEmpZIP.Checked = True And txtEmpZip.Text.Trim <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpZip") = txtEmpZip.Text.Trim
                If chkEmpConName.Checked = True And txtContactName.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpContact") = txtContactName.Text.Trim
                If chkEmpConRelation.Checked = True And txtContactRelationship.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpContactRelation") = txtContactRelationship.Text.Trim
                If chkEmpVaccHrs.Checked = True And txtVacHrs.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpVac") = txtVacHrs.Text.Trim
                If chkEmpHolHrs.Checked = True And txtHolHrs.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpHol") = txtHolHrs.Text.Trim
                If chkEmpSickHrs.Checked = True And txtSickHrs.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("EmpSick") = txtSickHrs.Text.Trim
                If chkStanHrsDaily.Checked = True And txtStanHrsDaily.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("StandardDayHours") = txtStanHrsDaily.Text.Trim
                If chkEmpStanHrsWeekly.Checked = True And txtStanHrsWeekly.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("StandardHours") = txtStanHrsWeekly.Text.Trim

                ' Unlike the other fields, AutoOTCheck has no enabling checkbox. Every run sets it
                ' on every selected employee: -1 when chkAutoOT is ticked, 0 otherwise.
                If chkAutoOT.Checked = True Then ldt_Emp.Rows(liLoopCounter)("AutoOTCheck") = -1 Else If chkAutoOT.Checked = False Then ldt_Emp.Rows(liLoopCounter)("AutoOTCheck") = 0

                If cmbEmpFrquency.Checked = True And ddCTFreq.SelectedItem.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("CompTimeFreq") = ddCTFreq.SelectedIndex
                If chkHrsCT.Checked = True And txtCompTimeHrs.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("CompTimeHours") = txtCompTimeHrs.Text.Trim
                ' The security rows are written for this employee before EmpNSS is set. A failure
                ' is rethrown to the outer Catch, which stops the batch before Update. Security
                ' rows already written for earlier employees stay in place.
                If chkSecurity.Checked = True And ddEmpSecurity.SelectedItem.Text.Trim <> "" Then
                    Try
                        fp_SecuritySave(ldt_Emp.Rows(liLoopCounter)("EmployeeID").ToString.Trim)
                        ldt_Emp.Rows(liLoopCounter)("EmpNSS") = ddEmpSecurity.SelectedItem.Text.Trim
                    Catch ex As Exception
                        Throw
                    End Try
                End If
                If chkEmpCostRate.Checked = True And txtCostRate.Text <> "" Then
                    ' NumberStyles.Currency accepts a currency symbol and group separators in the
                    ' current culture; under en-US, "$1,234.50" parses to 1234.50. Text that does
                    ' not parse throws, and the whole batch is abandoned before Update.
                    ldt_Emp.Rows(liLoopCounter)("EmpCostRate") = Decimal.Parse(txtCostRate.Text.Trim, NumberStyles.Currency)
                End If

                If chkEmpBillRate.Checked = True And txtBillRate.Text <> "" Then
                    ldt_Emp.Rows(liLoopCounter)("EmpBillRate") = Decimal.Parse(txtBillRate.Text.Trim, NumberStyles.Currency)
                End If

                If chkEmpOHF.Checked = True And txtEmpOHF.Text <> "" Then ldt_Emp.Rows(liLoopCounter)("OverheadFactor") = txtEmpOHF.Text.Trim

                ' A DBNull memo is treated as an empty string. "Append Bottom" puts the new text
                ' after the existing memo, "Overwrite" replaces it, and any other choice puts the
                ' new text first. With existing "A" and new "B", these give "AB", "B" and "BA".
                If chkMemo.Checked = True And txtEmpMemo.Text <> "" Then
                    Dim lsBatchGeneratedMemoText As String = ""
                    If MemoTextOptions.SelectedItem.Text = "Append Bottom" Then
                        lsBatchGeneratedMemoText = fp_MergeMemos(IIf(ldt_Emp.Rows(liLoopCounter)("EmpMemo") Is System.DBNull.Value, "", ldt_Emp.Rows(liLoopCounter)("EmpMemo")), gf_CleanString(txtEmpMemo.Text.Trim))
                        ldt_Emp.Rows(liLoopCounter)("EmpMemo") = gf_CleanString(lsBatchGeneratedMemoText)

                    ElseIf MemoTextOptions.SelectedItem.Text = "Overwrite" Then
                        ldt_Emp.Rows(liLoopCounter)("EmpMemo") = gf_CleanString(txtEmpMemo.Text.Trim)
                    Else
                        lsBatchGeneratedMemoText = fp_MergeMemos(txtEmpMemo.Text.Trim, IIf(ldt_Emp.Rows(liLoopCounter)("EmpMemo") Is System.DBNull.Value, "", ldt_Emp.Rows(liLoopCounter)("EmpMemo")))
                        ldt_Emp.Rows(liLoopCounter)("EmpMemo") = gf_CleanString(lsBatchGeneratedMemoText)
                    End If
                End If
                ''------Employee Updated LastUpdated fIELD------------
                ldt_Emp.Rows(liLoopCounter)("LastUpdated") = DateTime.UtcNow
                ' Logs one entry per employee, in the form USERID~Employee~Modify~ID. The entries
                ' are written before Update, so they exist even if the save later fails.
                WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Employee" & "~" & "Modify" & "~" & ldt_Emp.Rows(liLoopCounter)("EmployeeID"), "Employee Batch Update", "Update", ldt_Emp.Rows(liLoopCounter)("EmployeeID"))
            Next liLoopCounter

            ' Because LastUpdated is set on every row, every loaded row is modified and gets its
            ' own UPDATE.
            lda_Employee.UpdateCommand = lcb_EmpUpdateData.GetUpdateCommand
            lda_Employee.Update(ldt_Emp)

            ' Reached only after Update succeeds. It records the UTC time of this change under
            ' GENERAL/G_DTEMPLOYEE in the settings file at gs_SettingPath.
            TimeLockRegLic.ff_WriteSettings("GENERAL", "G_DTEMPLOYEE", DateTime.Now.ToUniversalTime, System.Web.HttpContext.Current.Session("gs_SettingPath"))

            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

            ' Hiding the grid after success stops the same ticks from being resubmitted on the
            ' next save.
            If gridEmployee.Visible = True Then
                gridEmployee.Visible = False
            End If

        Catch ex As Exception
            ' Any failure from query building, parsing, security saving or Update ends here. It is
            ' logged, then a generic alert is shown.
            gp_ExceptionHandler(ex, False, "")
            Alert.Show("An Unknown Error Occurred while applying the changes.Please Contact Technical Support for Assistance", "", False, "", Page.Title)
        End Try

    End Sub

    ''' <summary>
    ''' Plain concatenation with no separator; the argument order alone decides which text comes
    ''' first.
    ''' </summary>
    Private Function fp_MergeMemos(ByVal pExistingString As String, ByVal pNewString As String) As String
        Return (pExistingString + pNewString)
    End Function

    ''' <summary>
    ''' Index 0 of the custom labels is the employee noun, used for the title and the
    ''' individual-mode caption. The state and ZIP checkbox captions come from labels 10 and 11.
    ''' </summary>
    Private Sub fp_ApplyCustomLabels()

        Page.Title = Session("gs_Employee_CusLabels_0") & " Batch Change"
        optEmps.Text = Session("gs_Employee_CusLabels_0") & "(s):"
        chkEmpState.Text = Session("gs_Employee_CusLabels_10")
        chkEmpZIP.Text = Session("gs_Employee_CusLabels_11")

    End Sub

    ''' <summary>
    ''' These limits are applied through the rendered maxlength attribute of each text box.
    ''' </summary>
    Private Sub fp_SetMaxLength()
        txtEmpState.MaxLength = 3
        txtEmpCity.MaxLength = 45
        txtEmpCountry.MaxLength = 35
        txtEmpDept.MaxLength = 50
        txtEmpTitle.MaxLength = 30
        txtContactName.MaxLength = 50
        txtContactRelationship.MaxLength = 22
        txtVacHrs.MaxLength = 6
        txtHolHrs.MaxLength = 6
        txtSickHrs.MaxLength = 6
        txtStanHrsWeekly.MaxLength = 8
        txtStanHrsDaily.MaxLength = 8
        txtCostRate.MaxLength = 16
        txtBillRate.MaxLength = 16
        txtEmpOHF.MaxLength = 16
    End Sub

    ''' <summary>
    ''' Writes one employee's security rows through gf_setSecuritySettings. A "Default" or blank
    ''' choice generates settings for every module ID from 0 to GI_TOTAL_SEC_MODULES. A named
    ''' template writes only the modules present in that template.
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal pEmpID As String)
        Dim liLoopCount As Integer
        Dim lsSQL As String = String.Empty
        Dim IsSuccessfullyUpdated As String = String.Empty

        Dim sSettings As String = String.Empty


        Select Case ddEmpSecurity.SelectedItem.Text
            Case "Default", ""
                For liLoopCount = 0 To GI_TOTAL_SEC_MODULES
                    ' Each module's default is built from the encrypted employee ID, "H" and the
                    ' module number.
                    sSettings = gf_getDefaultSecuritySettings(mdlEncryption.DoEncrypt(pEmpID), "H", liLoopCount)
                    gf_setSecuritySettings(liLoopCount, pEmpID, sSettings, IsSuccessfullyUpdated)

                Next
            Case Else
                'based on the settings selected from the security template, update the security table settings entries

                Dim CurrentNSSTemplateSettings As String = ""
                Dim EmpNSSTemplateSettings As String

                Dim ldt_NSSTemplate As New DataTable
                Dim lda_NSSTemplate As OleDbDataAdapter



                Try
                    ' Called before the queries below that use Session("cnGlobal").
                    gp_cnGlobal(True)


                    lsSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = '" & pEmpID.Trim().Replace("'", "''") & "'"
                    CurrentNSSTemplateSettings = gf_ExecuteQueryScalar(lsSQL, CType(Session("cnGlobal"), OleDbConnection))

                    ' Module 0 keeps the employee's own leading part up to the first "|", or the
                    ' encrypted ID when there is no row. For example, current "P|x" with template
                    ' "T|y" becomes "P|y".
                    If CurrentNSSTemplateSettings.Trim = "" Then
                        CurrentNSSTemplateSettings = DoEncrypt(pEmpID) & "|"
                    Else
                        Dim EmpSecuritySettings() As String = Split(CurrentNSSTemplateSettings, "|")
                        CurrentNSSTemplateSettings = EmpSecuritySettings(0) & "|"
                    End If

                    lsSQL = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName='" & ddEmpSecurity.SelectedItem.Text.Trim.Replace("'", "''") & "';"
                    lda_NSSTemplate = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                    lda_NSSTemplate.Fill(ldt_NSSTemplate)

                    For liLoopCount = 0 To ldt_NSSTemplate.Rows.Count - 1

                        If CShort(ldt_NSSTemplate.Rows(liLoopCount).Item(0)) = 0 Then
                            EmpNSSTemplateSettings = ldt_NSSTemplate.Rows(liLoopCount).Item(1) & ""
                            ' When the template text has no "|", IndexOf returns -1 and
                            ' Substring(0) keeps the whole string.
                            EmpNSSTemplateSettings = EmpNSSTemplateSettings.Substring(EmpNSSTemplateSettings.IndexOf("|") + 1)
                            sSettings = CurrentNSSTemplateSettings & EmpNSSTemplateSettings & ""

                        Else
                            ' Every module other than 0 is copied from the template exactly as
                            ' stored.
                            sSettings = ldt_NSSTemplate.Rows(liLoopCount).Item(1) & ""

                        End If

                        gf_setSecuritySettings(ldt_NSSTemplate.Rows(liLoopCount).Item(0), pEmpID, sSettings, IsSuccessfullyUpdated)


                    Next
                Catch ex As Exception
                    Throw
                Finally
                    ' The null test covers the case where a query throws before the adapter is
                    ' created.
                    If lda_NSSTemplate IsNot Nothing Then lda_NSSTemplate.Dispose()
                    lda_NSSTemplate = Nothing

                    ldt_NSSTemplate.Dispose()
                    ldt_NSSTemplate = Nothing
                End Try
        End Select
    End Sub


    ''' <summary>
    ''' Sets both radio buttons explicitly, so only individual mode stays active. Page_Load also
    ''' calls this handler to set the starting state.
    ''' </summary>
    Protected Sub optEmps_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmps.CheckedChanged
        txtEmpGroups.Enabled = False
        Image1.Enabled = True
        txtSelectEmp.Enabled = True
        imgListGroups.Visible = False
        txtSelectEmp.BackColor = Drawing.Color.White
        optEmps.Checked = True
        optEmpGrp.Checked = False
    End Sub

    ''' <summary>
    ''' The mirror of the individual-mode handler: it enables the group box and its list image and
    ''' disables the selection box.
    ''' </summary>
    Protected Sub optEmpGrp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmpGrp.CheckedChanged
        txtSelectEmp.Enabled = False
        Image1.Enabled = False
        txtEmpGroups.Enabled = True
        imgListGroups.Visible = True
        txtEmpGroups.BackColor = Drawing.Color.White
        optEmpGrp.Checked = True
        optEmps.Checked = False
    End Sub

    ''' <summary>
    ''' fp_SecurityCheckEmp disables this link when AllowUpdate_Emp is False.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub

    ''' <summary>
    ''' PreRender fires after Load and any postback events on every request, so the client handlers
    ''' are attached each time the page renders.
    ''' </summary>
    Private Sub EmployeeBatchChange_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()

    End Sub

    ''' <summary>
    ''' Decodes EIDs, drops its first character, and splits the rest on Chr(254). For example,
    ''' "&lt;sep&gt;E1&lt;sep&gt;E2" gives two IDs and the label "2 Selected". Each ID is compared
    ''' with every row's second cell without trimming, and matching rows are ticked. IDs not found
    ''' in the grid still count toward the total.
    ''' </summary>
    Private Sub fp_GetBatchEmpIDs()
        Dim lstrempID() As String
        Dim ImSelEmployees As String = Uri.UnescapeDataString(Request.QueryString("EIDs"))
        Dim intStart As Integer
        Dim gridRow As Integer

        ImSelEmployees = ImSelEmployees.Remove(0, 1)

        lstrempID = ImSelEmployees.Split(Chr(254))
        CountHiddenField.Value = lstrempID.Length
        txtSelectEmp.Text = Convert.ToString(lstrempID.Length) + " Selected"
        For intStart = 0 To lstrempID.Length - 1
            For gridRow = 0 To gridEmployee.Items.Count - 1
                If lstrempID(intStart) = gridEmployee.Items(gridRow).Cells(1).Text Then
                    CType(gridEmployee.Items(gridRow).Cells(0).Controls(1), CheckBox).Checked = True
                End If
            Next gridRow
        Next intStart

    End Sub

End Class
