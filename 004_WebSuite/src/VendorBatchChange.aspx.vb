Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class VendorBatchChange
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the tick state of the grid row currently being examined in fp_ApplyBatchChange; it is
    ''' overwritten for each row, so its value only means something inside that loop.
    ''' </summary>
    Private ls_Checked As Boolean
    ''' <summary>
    ''' Used as an inclusive upper bound in fp_SecuritySave, so the Default reset loop runs for
    ''' indexes 0 through 72, which is 73 calls.
    ''' </summary>
    Public Const GI_TOTAL_SEC_MODULES As Short = 72
#Region "Page Load"
    ''' <summary>
    ''' Setup runs only on the first request; on postbacks the controls keep their state through
    ''' view state. The order matters: fp_SecurityCheckVendor may grant the session flags that
    ''' fp_FillVendorForDD reads, and the grid must be bound before fp_GetBatchVendorIDs ticks its
    ''' rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            'Retrieve custom labels
            fp_ApplyCustomLabels()
            'Fill Employee Security drop down
            fp_FillEmpSecurity()
            'Add Global Client Variable i.e. Date Format
            gp_AddGlobalClientVar(Page)
            ' Copies the session's decimal-place setting into a hidden value on the page.
            txtDecPlaces.Value = Session("No_Decimals")
            fp_SecurityCheckVendor()
            fp_FillVendorForDD()
            ' Calling the handler directly with Nothing arguments puts the page into
            ' individual-vendor mode by default, with the group box disabled.
            optEmps_CheckedChanged(Nothing, Nothing)
            fp_SetMaxLength()
            ' Must follow fp_FillVendorForDD because it ticks checkboxes in already bound grid
            ' rows. It also overwrites the selection label and counter set there.
            fp_GetBatchVendorIDs()
            fp_GetVendorGroups()

        End If 'Not IsPostBack
    End Sub
    ''' <summary>
    ''' Both the text and value fields are SettingName, so the selected text is the template name
    ''' that fp_SecuritySave later looks up in EmpSecurityTemplate.
    ''' </summary>
    Private Sub fp_FillEmpSecurity()
        Dim ldtb_EmpNSS As DataTable
        Dim ls_Sql As String = ""
        ldtb_EmpNSS = Nothing
        ls_Sql = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate " & _
        "WHERE SettingName <>'Billing and AP';"
        ldtb_EmpNSS = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_Sql, True)
        ddEmpSecurity.DataTextField = "SettingName"
        ddEmpSecurity.DataValueField = "SettingName"
        ddEmpSecurity.DataSource = Nothing
        ddEmpSecurity.DataSource = ldtb_EmpNSS
        ddEmpSecurity.DataBind()
    End Sub
    ''' <summary>
    ''' Each later If assigns ls_sql again, so the last matching condition wins. When both employee
    ''' flags hold Booleans, the last three checks cover every combination, so the AllowRead_Vendor
    ''' query is always replaced. If DeleteAll is true, every vendor is loaded. If it is false and
    ''' the manage flag is true, vendors the user manages are loaded. If both are false, only the
    ''' user's own record is loaded.
    ''' </summary>
    Private Sub fp_FillVendorForDD()
        Dim ls_sql As String = ""
        Dim lobjADP_Emp As OleDbDataAdapter = Nothing
        Dim ds As New DataSet
        Try
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                ' The supervisor query accepts rows where IsSub is -1 or NULL. The other queries
                ' use IsSub <> 0, which under SQL comparison rules excludes NULL rows.
                ls_sql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE (IsSub = -1  or IsSub Is NULL) "

            Else
                If Session("AllowRead_Vendor") = True And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                    ls_sql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE IsSub <>  0  "
                End If

                If Session("AllowReadUpdate_Vendor_whomIManage") = True And Session("AllowReadUpdateDeleteAll_Emp") = False Then
                    ' AND binds tighter than OR, so this reads as (IsSub <> 0 AND EmpManager =
                    ' user) OR EmployeeID = user.
                    ls_sql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL" & _
                                " FROM Employee" & _
                                " WHERE IsSub <> 0" & _
                                " AND EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & _
                                " OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"


                End If

                If Session("AllowReadUpdateDeleteAll_Emp") = True Then
                    ls_sql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL" & _
                                " FROM Employee" & _
                                " WHERE  IsSub <> 0  "
                End If

                If Session("AllowReadUpdateDeleteAll_Emp") = False And Session("AllowReadUpdate_Vendor_whomIManage") = False Then
                    ls_sql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL" & _
                               " FROM Employee" & _
                               " WHERE Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & _
                               " AND IsSub <> 0  "

                End If

            End If
            lobjADP_Emp = New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
            If Not ds.Tables("EmployeeMgr") Is Nothing Then
                ds.Tables("EmployeeMgr").Rows.Clear()
            End If
            ' Fill creates the EmployeeMgr table from the query's columns, including the constant
            ' SEL column.
            lobjADP_Emp.Fill(ds, "EmployeeMgr")
            ' The grid is bound only when rows came back; with zero rows it keeps its previous
            ' contents.
            If ds.Tables("EmployeeMgr").Rows.Count > 0 Then
                gridEmployee.DataSource = ds.Tables("EmployeeMgr")
                gridEmployee.DataBind()
            End If
            ' "Not Set" is the sentinel text that fp_ApplyBatchChange checks before doing
            ' anything. Otherwise the label shows the count and custom label, and the same count
            ' goes to CountHiddenField.
            If ds.Tables("EmployeeMgr").Select("Sel <> False").Length = 0 Then
                txtSelectEmp.Text = "Not Set"
            Else
                txtSelectEmp.Text = ds.Tables("EmployeeMgr").Select("Sel <> False").Length & " " & Session("VNDRCustonLabel") & " Selelcted"
                CountHiddenField.Value = ds.Tables("EmployeeMgr").Select("Sel <> False").Length
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            lobjADP_Emp.Dispose()
            ds.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Supervisors, and every user when security is off, get every vendor flag set true in the
    ''' session, which later code reads. For other users, controls are disabled only when
    ''' AllowRead_Vendor is true. Without read permission, this method disables nothing.
    ''' </summary>
    Private Sub fp_SecurityCheckVendor()
        If Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Or Session("gb_SecurityOn") = False Then
            Session("AllowRead_Vendor") = True
            Session("AllowUpdate_Vendor") = True
            Session("AllowDelete_Vendor") = True
            Session("AllowAddNew_Vendor") = True
            Session("AllowReadUpdateDel_For_Emp") = True
            Session("AllowGroupToUse_Vendor") = True
            Session("AllowGroupUpdate_Vendor") = True
            Session("AllowGroupDelete_Vendor") = True
            Session("AllowReminders_Vendor") = True
            Session("AllowReadRate_Vendor") = True
            Session("AllowReadUpdate_Vendor_whomIManage") = True
        Else
            If Session("AllowRead_Vendor") = True Then
                If Session("AllowGroupUpdate_Vendor") = False Then
                    optEmpGrp.Enabled = False
                    txtVendorGroups.Enabled = False
                End If

                If Session("AllowUpdate_Vendor") = False Then
                    chkSecurity.Enabled = False
                    ddEmpSecurity.Enabled = False
                    lnkSave.Enabled = False
                End If

                If Session("AllowReadRate_Vendor") = False Then
                    txtBillRate.Enabled = False
                    txtCostRate.Enabled = False
                    txtEmpOHF.Enabled = False

                End If

                If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                    ' Runs after the AllowUpdate_Vendor check, so this flag alone decides whether
                    ' the security drop-down is enabled. It can re-enable a drop-down that was
                    ' disabled a few lines above.
                    ddEmpSecurity.Enabled = Session("MainSecurity_SECURITY")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Called from PreRender on every request, postbacks included, so the client-side handlers are
    ''' present on each render.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/vendor_batch_change.htm',false);return false;")
        ' The manager and group lookup buttons differ only in the txtBx code and the target
        ' textbox passed to GetFullList.
        imgListMangr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr');")
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','EmpManagerData','false');")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        txtMangr.Attributes.Add("autocomplete", "off")
        ' The keyup lookup passes VendorGroupDataTable, the same name under which
        ' fp_GetVendorGroups stores its table in the session.
        txtVendorGroups.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','VendorGroupDataTable','false');")
        txtVendorGroups.Attributes.Add("autocomplete", "off")
        txtVendorGroups.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorGroups');")
        imgListGroups.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=26&ReqObj=0&reqtextbxName=txtVendorGroups&flts=True','divFullList','txtVendorGroups');")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtStanHrsDaily.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtStanHrsDaily.Attributes.Add("onblur", "javascript:RatesEdited('txtStanHrsDaily')")
        txtStanHrsWeekly.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtStanHrsWeekly.Attributes.Add("onblur", "javascript:RatesEdited('txtStanHrsWeekly')")
        txtBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtBillRate.Attributes.Add("onblur", "javascript:RatesEdited('txtBillRate');")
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
    ''' Validates that a target was chosen, builds a query for the target Employee rows, and loads
    ''' them into a DataTable. It then applies each ticked field to every row, writes the rows back
    ''' through a command builder, records a settings timestamp and shows a confirmation. An
    ''' exception anywhere before Update leaves the database rows unchanged.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()

        If optEmps.Checked = True Then
            ' Compares against the sentinel set by fp_FillVendorForDD when no vendor is selected.
            If txtSelectEmp.Text.Trim = "Not Set" Then
                Alert.Show("Please select " & Session("VNDRCustonLabel") & "(s) to be changed", "", False, "", Page.Title)
                Exit Sub
            End If
        Else
            If txtVendorGroups.Text.Trim = "" Then
                Alert.Show("Please select " & Session("VNDRCustonLabel") & " Group to be changed", "", False, "", Page.Title)
                Exit Sub
            End If
        End If

        Dim ls_Sql As String = String.Empty
        Dim lobjADP_EmployeeMaster As OleDbDataAdapter = Nothing
        Dim lobjCMD_Builder As OleDbCommandBuilder
        Dim ldtb_Empl As DataTable
        Dim ls_EmpStr As New StringBuilder
        Dim li_j As Short = 0

        Try
            ldtb_Empl = New DataTable

            ' In individual mode, each ticked row adds a quoted ID and a comma, and the Substring
            ' drops the final comma. For example, ticking V1 and V2 gives ...IN('V1','V2', and
            ' then ...IN('V1','V2').
            ls_EmpStr.Append("SELECT Employee.* FROM Employee WHERE EmployeeID IN(")
            If optEmps.Checked = True Then
                For li_j = 0 To gridEmployee.Items.Count - 1
                    ls_Checked = CType(gridEmployee.Items(li_j).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                    If ls_Checked = True Then
                        ls_EmpStr.Append("'" & gridEmployee.Items(li_j).Cells(1).Text.Trim.Replace("'", "''") & "',")
                    End If
                Next

                ls_Sql = ls_EmpStr.ToString.Substring(0, ls_EmpStr.ToString.Length - 1) & ")"
            Else
                ' In group mode, the subquery follows the "IN(" already written, giving EmployeeID
                ' IN(SELECT ... WHERE (EGID IN('grp'))). The three closing parentheses balance the
                ' three opened. The whole group textbox text is used as one EGID.
                ls_EmpStr.Append("SELECT EmployeeGroupDetail.EmployeeID")
                ls_EmpStr.Append(" FROM EmployeeGroupDetail")
                ls_EmpStr.Append(" WHERE (EmployeeGroupDetail.EGID IN('" & Me.txtVendorGroups.Text.Trim.Replace("'", "''") & "')))")
                ls_Sql = ls_EmpStr.ToString
            End If

            lobjADP_EmployeeMaster = New OleDbDataAdapter(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
            ' The builder derives the UPDATE from this SELECT. With OverwriteChanges, the
            ' generated WHERE matches on key columns only, so edits made by others since the load
            ' are overwritten rather than raising a concurrency error.
            lobjCMD_Builder = New OleDbCommandBuilder(lobjADP_EmployeeMaster)
            lobjCMD_Builder.ConflictOption = ConflictOption.OverwriteChanges
            lobjADP_EmployeeMaster.SelectCommand.CommandText = ls_Sql
            ' Brackets quote table and column names in the generated SQL.
            lobjCMD_Builder.QuotePrefix = "["
            lobjCMD_Builder.QuoteSuffix = "]"
            lobjADP_EmployeeMaster.Fill(ldtb_Empl)
            With ldtb_Empl
                For li_j = 0 To .Rows.Count - 1
                    ' Each field is written only when its checkbox is ticked and its input is
                    ' non-empty, so unticked fields keep their stored values. AutoOTCheck is the
                    ' exception and is written for every row.
                    If chkEmpStatus.Checked = True And ddEmpStatus.SelectedIndex <> -1 Then
                        .Rows(li_j).Item("Status") = ddEmpStatus.SelectedItem.Text()
                    End If
                    If chkEmpMgr.Checked = True And txtMangr.Text.Trim <> "" Then
                        ' The manager is assigned only if gf_IsEmployeeExists accepts the typed
                        ' ID; otherwise the field is left as it was, with no message.
                        If gf_IsEmployeeExists(txtMangr.Text.Trim) Then
                            .Rows(li_j).Item("EmpManager") = txtMangr.Text.Trim()
                        End If
                    End If
                    If chkEmpTitle.Checked = True And txtEmpTitle.Text.Trim <> "" Then
                        .Rows(li_j).Item("EmpTitle") = txtEmpTitle.Text.Trim()
                    End If
                    If chkEmpRole.Checked = True And ddEmpRole.SelectedItem.Text <> "" Then
                        ' Role and SubmitTo store the selected index, not the text. For example,
                        ' the third item stores 2.
                        .Rows(li_j).Item("EmpRole") = ddEmpRole.SelectedIndex
                    End If
                    If chkEmpSubmitTo.Checked = True And ddSubmitTo.SelectedItem.Text <> "" Then
                        .Rows(li_j).Item("SubmitTo") = ddSubmitTo.SelectedIndex
                    End If
                    If chkEmpCity.Checked = True And txtEmpCity.Text.Trim <> "" Then
                        .Rows(li_j).Item("EmpCity") = txtEmpCity.Text.Trim()
                    End If
                    If chkEmpCountry.Checked = True And txtEmpCountry.Text.Trim <> "" Then
                        .Rows(li_j).Item("EmpCountry") = txtEmpCountry.Text.Trim()
                    End If
                    If chkEmpState.Checked = True And txtEmpState.Text.Trim <> "" Then
                        .Rows(li_j).Item("EmpState") = txtEmpState.Text.Trim()
                    End If
                    If chkEmpZIP.Checked = True And txtEmpZip.Text.Trim <> "" Then
                        .Rows(li_j).Item("EmpZip") = txtEmpZip.Text.Trim()
                    End If
                    If chkEmpConName.Checked = True And txtContactName.Text <> "" Then
                        .Rows(li_j).Item("EmpContact") = txtContactName.Text.Trim()
                    End If
                    If chkEmpConRelation.Checked = True And txtContactRelationship.Text <> "" Then
                        .Rows(li_j).Item("EmpContactRelation") = txtContactRelationship.Text.Trim()
                    End If

                    If chkStanHrsDaily.Checked = True And txtStanHrsDaily.Text <> "" Then
                        ' Hours, overhead and text values are assigned as strings, and the DataRow
                        ' converts them to the column type. A value that does not convert throws
                        ' to the outer Catch, so no row is saved.
                        .Rows(li_j).Item("StandardDayHours") = txtStanHrsDaily.Text.Trim()
                    End If

                    If chkEmpStanHrsWeekly.Checked = True And txtStanHrsWeekly.Text <> "" Then
                        .Rows(li_j).Item("StandardHours") = txtStanHrsWeekly.Text.Trim()
                    End If

                    ' This is written only when ticked, and CInt(True) is -1 in VB, so the stored
                    ' value is always -1. This page cannot clear the flag.
                    If chkAutoApproveTime.Checked = True Then
                        .Rows(li_j).Item("AutoApproveTime") = CInt(chkAutoApproveTime.Checked)
                    End If

                    If chkAutoApproveExp.Checked = True Then
                        .Rows(li_j).Item("AutoApproveExpense") = CInt(chkAutoApproveExp.Checked)
                    End If
                    ' AutoOTCheck has no enabling checkbox; every target row gets -1 when ticked
                    ' and 0 when not.
                    If chkAutoOT.Checked = True Then
                        .Rows(li_j).Item("AutoOTCheck") = -1
                    ElseIf chkAutoOT.Checked = False Then
                        .Rows(li_j).Item("AutoOTCheck") = 0
                    End If
                    ' If fp_SecuritySave throws for one vendor, the EmpNSS assignment is skipped
                    ' for that row only, and the loop goes on to the next row.
                    If chkSecurity.Checked = True And ddEmpSecurity.SelectedItem.Text.Trim <> "" Then
                        Try
                            fp_SecuritySave(.Rows(li_j).Item("EmployeeID").ToString.Trim)
                            .Rows(li_j).Item("EmpNSS") = ddEmpSecurity.SelectedItem.Text.Trim

                        Catch ex As Exception
                            gp_ExceptionHandler(ex, False, "")
                        End Try
                    End If
                    If chkEmpCostRate.Checked = True And txtCostRate.Text <> "" Then
                        ' NumberStyles.Currency accepts a currency symbol and group separators in
                        ' the current culture, so "$1,250.50" parses to 1250.50 under US settings.
                        ' A parse failure aborts the whole batch through the outer Catch.
                        .Rows(li_j).Item("EmpCostRate") = Decimal.Parse(Me.txtCostRate.Text.Trim, NumberStyles.Currency)
                    End If
                    If chkEmpBillRate.Checked = True And txtBillRate.Text <> "" Then
                        .Rows(li_j).Item("EmpBillRate") = Decimal.Parse(Me.txtBillRate.Text.Trim, NumberStyles.Currency)
                    End If
                    If chkEmpOHF.Checked = True And txtEmpOHF.Text <> "" Then
                        .Rows(li_j).Item("OverheadFactor") = txtEmpOHF.Text.Trim()
                    End If

                    ' With existing "A" and new "B", Append Bottom gives "A B", Overwrite gives
                    ' "B", and any other option prepends to give "B A". A NULL memo is treated as
                    ' empty.
                    If chkMemo.Checked = True And txtEmpMemo.Text <> "" Then

                        Dim ls_MemoUp As String = ""

                        If MemoTextOptions.SelectedItem.Text = "Append Bottom" Then
                            ls_MemoUp = fp_MergeMemos((IIf(.Rows(li_j).Item("EmpMemo") Is DBNull.Value, "", .Rows(li_j).Item("EmpMemo"))), " " & gf_CleanString(Me.txtEmpMemo.Text.Trim))
                            .Rows(li_j).Item("EmpMemo") = gf_CleanString(ls_MemoUp)
                        ElseIf MemoTextOptions.SelectedItem.Text = "Overwrite" Then
                            .Rows(li_j).Item("EmpMemo") = gf_CleanString(Me.txtEmpMemo.Text.Trim)
                        Else
                            ls_MemoUp = fp_MergeMemos(txtEmpMemo.Text.Trim & " ", (IIf(.Rows(li_j).Item("EmpMemo") Is DBNull.Value, "", .Rows(li_j).Item("EmpMemo"))))
                            .Rows(li_j).Item("EmpMemo") = gf_CleanString(ls_MemoUp)
                        End If
                    End If
                    ' Every row is marked as modified here, so each loaded row is included in
                    ' Update. The log entry is written before Update runs, so it is recorded even
                    ' if the save later fails.
                    .Rows(li_j).Item("LastUpdated") = DateTime.UtcNow()
                    WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Employee" & "~" & "Modify" & "~" & .Rows(li_j).Item("EmployeeID"), "Employee Batch Update", "Update", .Rows(li_j).Item("EmployeeID"))
                Next
            End With
            ' GetUpdateCommand needs the SELECT to return a key column, which Employee.* supplies
            ' if the table defines one. Update then sends one UPDATE per modified row.
            lobjADP_EmployeeMaster.UpdateCommand = lobjCMD_Builder.GetUpdateCommand()
            lobjADP_EmployeeMaster.Update(ldtb_Empl)

            ' Reached only after Update succeeds; it stores the current UTC time under
            ' GENERAL/G_DTEMPLOYEE in the settings file.
            TimeLockRegLic.ff_WriteSettings("GENERAL", "G_DTEMPLOYEE", Now.ToUniversalTime, System.Web.HttpContext.Current.Session("gs_SettingPath"))

            ' The confirmation is registered only when every step above completed without an
            ' exception.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

            ' Hides the grid after a successful save, so the page no longer lists the vendors.
            If gridEmployee.Visible = True Then
                gridEmployee.Visible = False
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    ''' <summary>
    ''' Plain concatenation; the separating space is supplied by each caller.
    ''' </summary>
    Private Function fp_MergeMemos(ByVal pExistingString As String, ByVal pNewString As String) As String
        Return pExistingString & pNewString
    End Function

    ''' <summary>
    ''' Page title and option captions come from session custom labels, so they follow the site's
    ''' chosen name for vendors.
    ''' </summary>
    Private Sub fp_ApplyCustomLabels()
        Page.Title = Session("VNDRCustonLabel") & " Batch Change"
        optEmps.Text = Session("VNDRCustonLabel") & "(s):"
        chkEmpState.Text = Session("gs_Employee_CusLabels_10")
        chkEmpZIP.Text = Session("gs_Employee_CusLabels_11")
    End Sub
    ''' <summary>
    ''' Server-side maximum lengths, set once on the first load and kept through view state.
    ''' </summary>
    Private Sub fp_SetMaxLength()

        txtEmpState.MaxLength = 3
        txtEmpCity.MaxLength = 45
        txtEmpCountry.MaxLength = 35
        txtEmpTitle.MaxLength = 30
        txtContactName.MaxLength = 50
        txtContactRelationship.MaxLength = 22
        txtStanHrsWeekly.MaxLength = 8
        txtStanHrsDaily.MaxLength = 8
        txtCostRate.MaxLength = 16
        txtBillRate.MaxLength = 16
        txtEmpOHF.MaxLength = 16

    End Sub

    ''' <summary>
    ''' For "Default" or a blank selection, it writes default settings for every index from 0 to
    ''' GI_TOTAL_SEC_MODULES. For a named template, it copies each template row to the vendor,
    ''' except that for module 0 the part before the first "|" is replaced with the vendor's own
    ''' existing prefix. For example, existing "X|old" and template "T|abc" give "X|abc".
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal pEmpID As String)
        Dim li_row As Integer
        Dim ls_settingStr As String = String.Empty
        Dim ls_Msg As String = String.Empty
        Dim ls_sql As String = String.Empty
        Select Case ddEmpSecurity.SelectedItem.Text
            Case "Default", ""
                'Fill Row Index Number with the Module Security 
                For li_row = 0 To GI_TOTAL_SEC_MODULES
                    'Reset the security Settings
                    ls_settingStr = gf_getDefaultSecuritySettings(DoEncrypt(pEmpID), "H", li_row)
                    gf_setSecuritySettings(li_row, pEmpID, ls_settingStr, ls_Msg)
                Next li_row
            Case Else
                Dim ls_PwdEmpId As String = ""
                Dim ldtb_EmpNSS As DataTable
                Dim ldbtAdp As OleDbDataAdapter = Nothing
                ldtb_EmpNSS = New DataTable

                Try
                    gp_cnGlobal(True)
                    ' Reads the vendor's current module-0 settings so that its prefix before the
                    ' first "|" survives the template copy.
                    ls_sql = "SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = '" & pEmpID.Trim.Replace("'", "''") & "'"
                    ls_PwdEmpId = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))

                    ' With no existing row, a new prefix is built from DoEncrypt of the ID
                    ' followed by "|".
                    If ls_PwdEmpId.Trim = "" Then
                        ls_PwdEmpId = DoEncrypt(pEmpID) & "|"
                    Else
                        Dim TempString() As String
                        TempString = Split(ls_PwdEmpId, "|")
                        ls_PwdEmpId = TempString(0) & "|"
                    End If

                    ls_sql = "SELECT ModuleID, Settings From EmpSecurityTemplate " &
                   "Where SettingName='" & ddEmpSecurity.SelectedItem.Text.Trim.Replace("'", "''") & "';"
                    ldbtAdp = New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
                    ldbtAdp.Fill(ldtb_EmpNSS)
                    For li_row = 0 To ldtb_EmpNSS.Rows.Count - 1
                        If CType(ldtb_EmpNSS.Rows(li_row).Item(0), Short) = 0 Then
                            Dim StringAll As String = ""
                            StringAll = ldtb_EmpNSS.Rows(li_row).Item(1) & ""
                            ' IndexOf returns -1 when there is no "|", so Substring(0) keeps the
                            ' whole template string, and "abc" becomes prefix & "abc".
                            StringAll = StringAll.Substring(StringAll.IndexOf("|") + 1)
                            ls_settingStr = ls_PwdEmpId & StringAll & ""

                        Else
                            ls_settingStr = ldtb_EmpNSS.Rows(li_row).Item(1) & ""
                        End If
                        ' The module ID comes from the template row, so only modules present in
                        ' the template are written; others keep their current settings.
                        gf_setSecuritySettings(ldtb_EmpNSS.Rows(li_row).Item(0), pEmpID, ls_settingStr, ls_Msg)
                    Next li_row

                Catch ex As Exception
                    ' Errors are handled here and not rethrown, so the caller's EmpNSS assignment
                    ' still runs for a named template even when copying failed.
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    ldbtAdp.Dispose()
                    ldbtAdp = Nothing
                    ldtb_EmpNSS.Dispose()
                    ldtb_EmpNSS = Nothing
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' Both option states are set explicitly so that exactly one is checked, because
    ''' fp_ApplyBatchChange branches only on optEmps.Checked.
    ''' </summary>
    Protected Sub optEmps_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmps.CheckedChanged
        txtVendorGroups.Enabled = False
        Image1.Enabled = True
        txtSelectEmp.Enabled = True
        imgListGroups.Visible = False
        txtSelectEmp.BackColor = System.Drawing.Color.White
        optEmps.Checked = True
        optEmpGrp.Checked = False
    End Sub
    ''' <summary>
    ''' Mirror of optEmps_CheckedChanged: it enables group entry and its lookup button, and disables
    ''' individual selection.
    ''' </summary>
    Protected Sub optEmpGrp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmpGrp.CheckedChanged
        txtSelectEmp.Enabled = False
        Image1.Enabled = False
        txtVendorGroups.Enabled = True
        imgListGroups.Visible = True
        txtVendorGroups.BackColor = System.Drawing.Color.White
        optEmpGrp.Checked = True
        optEmps.Checked = False

    End Sub
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub
    ''' <summary>
    ''' Attributes are reattached on every render because fp_ControlAttributes runs only from here.
    ''' </summary>
    Private Sub EmployeeBatchChange_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
    End Sub
    ''' <summary>
    ''' The VIDs query value is unescaped, its first character is dropped, and the rest is split on
    ''' Chr(254). For example, Chr(254)&amp;"V1"&amp;Chr(254)&amp;"V2" yields V1 and V2, a count of
    ''' 2 and the label "2 Selected". IDs not shown in the grid are still counted.
    ''' </summary>
    Private Sub fp_GetBatchVendorIDs()
        Dim ls_EncodedIds As String
        ls_EncodedIds = System.Uri.UnescapeDataString(Request.QueryString("VIDs"))
        ls_EncodedIds = ls_EncodedIds.Remove(0, 1)
        Dim ls_ids = ls_EncodedIds
        Dim larr_VendorIds As String()
        larr_VendorIds = ls_ids.Split(Chr(254))

        CountHiddenField.Value = larr_VendorIds.Length
        txtSelectEmp.Text = Convert.ToString(larr_VendorIds.Length) & " Selected"

        For j As Integer = 0 To larr_VendorIds.Length - 1
            For i As Integer = 0 To gridEmployee.Items.Count - 1
                ' Matches the grid's ID cell text exactly, with no trimming or case folding.
                If larr_VendorIds(j) = gridEmployee.Items(i).Cells(1).Text Then
                    CType(gridEmployee.Items(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked = True
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' Builds each group's ID as EGID, name and inactive flag joined by " |. ". SQL Server syntax
    ''' uses + and COALESCE, and the other provider uses &amp;. The result is stored in the session
    ''' for the client lookup.
    ''' </summary>
    Private Sub fp_GetVendorGroups()
        Dim ls_sql As String = String.Empty
        Dim ldtb_VendorGroupDataTable As DataTable
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = "SELECT  EGID + ' |. ' +coalesce(EGName,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=-1;"
        Else
            ls_sql = "SELECT  EGID & "" |. ""  & EGName& "" |. ""  & IsInActive AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=-1;"
        End If

        Try
            ldtb_VendorGroupDataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 0, 100, Session("MaximumRecords"), False)

            Session("VendorGroupDataTable") = ldtb_VendorGroupDataTable

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            ' On failure it returns, leaving any earlier session table in place.
            Exit Sub
        Finally
        End Try

    End Sub
#End Region
End Class
