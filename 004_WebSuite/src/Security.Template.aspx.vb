' Manages security templates (profiles) and per-employee permission settings, all stored as
' '|'-delimited flag strings. Module 0 holds the password, a security switch field and one flag
' per module, while other modules hold one flag per access right. fp_ReadShownSettings loads the
' module 0 string into page fields and the module grid. fp_UpdateTemplate later writes both grids
' back to EmpSecurityTemplate and leaves a Chr(254)/Chr(251)-delimited record in
' Session("Security_UpdateValues"). When that record is set, the save handlers register a call to
' the client-side UpdateEmployeeSecurity function. fp_GetSecurity works out the viewer's own
' rights on this page from module 28.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Class Security
    Inherits System.Web.UI.Page

#Region "Module level variables declaration"

#End Region

#Region "Update Template"

    ''' <summary>
    ''' Writes the selected module's access-right flags and module 0's per-module flags to the
    ''' template named pID, and records what changed. It needs fs_Settings, fs_Pwd and
    ''' fs_SecurityBitPattern already filled by fp_ReadShownSettings for the same name, because
    ''' module 0 is rebuilt from them.
    ''' </summary>
    Private Sub fp_UpdateTemplate(ByVal pID As String)
        Dim bChanged As Boolean = False
        Dim ls_pSettings As String = ""
        Dim s_OnesysSettingLeftgrid As String = ""

        Try
            Dim lintI As Short
            ' The right grid is written only when a module row is selected; otherwise only module
            ' 0 is saved.
            If Not GrdModule.SelectedIndex = -1 Then
                Dim chk_rightgrd As CheckBox
                ' Adds one flag per right-grid row that has CheckBox2, in row order, and rows
                ' without it add nothing. For example, rows that are ticked, clear and ticked give
                ' "1|0|1|".
                For lintI = CShort(0) To CShort(grdAccessName.Rows.Count - 1)

                    chk_rightgrd = CType(grdAccessName.Rows(lintI).FindControl("CheckBox2"), CheckBox)
                    If Not chk_rightgrd Is Nothing Then
                        If chk_rightgrd.Checked Then
                            ' For anyone but SUPERVISOR, the fourth right (row 3) of the module at
                            ' grid index 27 is always saved as cleared, whatever its box shows.
                            If ((Not Session("gs_UserID").ToString.ToUpper() = "SUPERVISOR")) And (GrdModule.SelectedIndex = 27 And lintI = 3) Then
                                ls_pSettings &= "0|"
                            Else
                                ls_pSettings &= "1|"
                            End If
                        Else
                            ls_pSettings &= "0|"
                        End If
                    End If
                Next
                ViewState("lsChangedSettingsrightgrd") = ls_pSettings

                ' Marked as changed only when the new and previous right-grid strings are both
                ' present and differ; a missing previous value never counts as a change.
                If CBool((ViewState("lsChangedSettingsrightgrd") <> "") And (ViewState("lsPrevSettingsRightGrid") <> "")) AndAlso (ViewState("lsChangedSettingsrightgrd") <> ViewState("lsPrevSettingsRightGrid")) Then
                    bChanged = True
                End If


                If Not CBool(ls_pSettings = "") Then
                    ' The flag string holds only "0|" and "1|". The module ID comes from the
                    ' selected row's second cell, and the name has its quotes doubled.
                    f_sSQl = "UPDATE EmpSecurityTemplate SET Settings='" & ls_pSettings & "' "
                    'Update latest date time
                    If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                        ' The SQL provider stores LastUpdated as a quoted ISO date string, and any
                        ' other provider gets an unquoted numeric date; both use the current UTC
                        ' time.
                        f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now)) & "'"
                    Else
                        f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now))

                    End If
                    f_sSQl = f_sSQl & " WHERE ModuleID =" & GrdModule.SelectedItem.Cells(1).Text & "  AND SettingName ='" & pID.Replace("'", "''") & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)
                End If
                ' Record for this module: module ID, flags and template name joined by Chr(254).
                ' Module 0's record is added below.
                s_OnesysSettingLeftgrid = GrdModule.SelectedItem.Cells(1).Text & Chr(254) & ls_pSettings & Chr(254) & pID
            End If

            ' The module 0 part runs whenever the module grid exists, even when no module row is
            ' selected.
            If Not (GrdModule Is Nothing) Then
                '-- Loop thru the datagrid and get all the rows
                Dim dr As DataRow
                ' Collects each module row that has CheckBox1 as its MODID, name and ticked state,
                ' so that flags can be looked up by module number.
                Dim dt As New DataTable()
                Dim lVS1 As String = ""
                Dim lintJ As Integer
                Dim DR2 As DataRow()
                Dim lintK As Short
                '-- Dimension the data table
                dt.Columns.Add("MODID", System.Type.GetType("System.String"))
                dt.Columns.Add("MODNAME", System.Type.GetType("System.String"))
                dt.Columns.Add("Rights", System.Type.GetType("System.Boolean"))
                dt.Rows.Clear()
                Dim chk_leftgrd As CheckBox
                For lintK = CShort(0) To CShort(GrdModule.Items.Count - 1)
                    chk_leftgrd = CType(GrdModule.Items(lintK).FindControl("CheckBox1"), CheckBox)
                    If Not chk_leftgrd Is Nothing Then
                        If chk_leftgrd.Checked Then
                            dr = dt.NewRow()
                            dr(0) = GrdModule.Items(lintK).Cells(1).Text
                            dr(1) = GrdModule.Items(lintK).Cells(3).Text
                            dr(2) = "True"
                            dt.Rows.Add(dr)
                        Else
                            dr = dt.NewRow()
                            dr(0) = GrdModule.Items(lintK).Cells(1).Text
                            dr(1) = GrdModule.Items(lintK).Cells(3).Text
                            dr(2) = "False"
                            dt.Rows.Add(dr)
                        End If
                    End If
                Next
                ' Looks up module numbers 1 to f_DV.Count by MODID, so flags come out in
                ' module-number order rather than grid order. A number with no grid row adds no
                ' flag.
                For lintJ = 1 To f_DV.Count
                    DR2 = dt.Select("MODID= '" & lintJ & "'")
                    If DR2.Length > 0 Then
                        lVS1 = DR2(0)("Rights")
                        If CBool(lVS1) = True Then
                            ' fs_DataViewString is a page field; it is appended to here and not
                            ' cleared in this method.
                            fs_DataViewString &= "1|"
                        Else
                            fs_DataViewString &= "0|"
                        End If

                    End If
                Next
                fs_pSettings = fs_DataViewString

                ' For example, "1|0|" checked against a stored "1|0|1|1|" becomes "1|0|1|1|".
                If fs_pSettings.Length < fs_Settings.Length Then
                    ' Each pass adds two characters, so this loop ends once the new string is at
                    ' least as long as the stored one. Modules missing from the grid are padded as
                    ' allowed.
                    Do While fs_pSettings.Length < fs_Settings.Length
                        fs_pSettings &= "1|"
                    Loop
                End If

                '--- Check if settings are changed
                If Not CBool(fs_Settings.Trim = fs_pSettings.Trim) Then
                    bChanged = True
                End If
                ' Module 0 is stored as password, security switch, then the module flags, for
                ' example "pw|1|1|0|1|"; the change check above compares only the flag part.
                fs_pSettings = fs_Pwd & "|" & fs_SecurityBitPattern & "|" & fs_pSettings
                f_sSQl = "UPDATE EmpSecurityTemplate SET Settings='" & fs_pSettings & "'"

                'Update latest date time
                If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                    f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now)) & "'"
                Else
                    f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now))

                End If

                ' Module 0's row carries the per-module flags for the whole template.
                f_sSQl = f_sSQl & " WHERE ModuleID=0  AND SettingName='" & pID.Replace("'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)

                ' Records for several modules are separated by Chr(251).
                If Not s_OnesysSettingLeftgrid = "" Then
                    s_OnesysSettingLeftgrid = s_OnesysSettingLeftgrid & Chr(251) & "0" & Chr(254) & fs_pSettings & Chr(254) & pID
                Else
                    s_OnesysSettingLeftgrid = s_OnesysSettingLeftgrid & "0" & Chr(254) & fs_pSettings & Chr(254) & pID
                End If

            End If


            ' The session value is written only when something changed; callers check it to decide
            ' whether to call UpdateEmployeeSecurity.
            If bChanged = True Then
                If Not (s_OnesysSettingLeftgrid = "") Then
                    Session("Security_UpdateValues") = s_OnesysSettingLeftgrid
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

#End Region

#Region "Save Template"

    ''' <summary>
    ''' Copies an employee's current settings into a new template named by txtTemplateName. It adds
    ''' one row per distinct ModuleId in SecurityTable that has non-empty settings, then lets
    ''' fp_UpdateTemplate overwrite those rows with what the grids show.
    ''' </summary>
    Private Sub fp_SaveTemplate()
        Dim dbAdapter As OleDbDataAdapter
        Dim drTmp As IDataReader
        Dim DtEmployee As DataTable
        Try
            Dim ls_SQL As String = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate"
            ' The command builder derives the INSERT from this SELECT so that dbAdapter.Update can
            ' add rows. Filling the table first gives NewRow the table's columns.
            dbAdapter = New OleDbDataAdapter(ls_SQL, CType(Session("CnGlobal"), OleDbConnection))
            Dim dbCmdBldr As New OleDbCommandBuilder(dbAdapter)
            Dim row As DataRow
            DtEmployee = New DataTable
            dbAdapter.Fill(DtEmployee)

            ls_SQL = "SELECT DISTINCT ModuleId FROM SecurityTable;"
            drTmp = gf_ExecuteReader(ls_SQL, Session("cnGlobal"))
            Do While drTmp.Read
                Dim lsSetting As String = gf_GetSecuritySettings(CInt(drTmp("ModuleID")), Me.txtEmployee.Text.Trim, Session("CnGlobal"), False, True)
                If lsSetting = "" Then
                Else
                    ' Columns are set by position, so this relies on EmpSecurityTemplate's column
                    ' order: module ID, setting name, settings, last updated.
                    row = DtEmployee.NewRow
                    row(0) = drTmp("ModuleID")
                    row(1) = txtTemplateName.Text.Trim()
                    row(2) = lsSetting
                    row(3) = TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now)
                    DtEmployee.Rows.Add(row)
                End If
            Loop
            gp_CloseReader(drTmp)
            ' Only the rows added in the loop are pending, so Update inserts just those.
            dbAdapter.Update(DtEmployee)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            If Not (dbAdapter Is Nothing) Then
                dbAdapter.Dispose()
            End If
            gp_CloseReader(drTmp)
        End Try
        ' Runs even when the copy above failed and its exception was handled.
        Call fp_UpdateTemplate(Me.txtTemplateName.Text.Trim())
        If Session("Security_UpdateValues") IsNot Nothing Then
            ' The employee ID is appended as a last Chr(254) field. UpdateEmployeeSecurity is then
            ' called with SAVE_UPDATE and the employee text, escaped by JavaScriptStringEncode.
            Session("Security_UpdateValues") += (Chr(254) & txtEmployee.Text.Trim())
            Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('SAVE_UPDATE','" & System.Web.HttpUtility.JavaScriptStringEncode(txtEmployee.Text) & "'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Saves the grids under the name typed in txtEmployee, unless that name is empty or is a
    ''' built-in profile name.
    ''' </summary>
    Protected Sub fp_SaveUpdateTemplate()
        Dim temName As String = txtEmployee.Text.ToUpper.Trim
        If temName = "" Then
            Exit Sub
        End If

        ' Built-in profile names, compared in upper case, are not overwritten; instead the
        ' template-name panel is shown and the main area is disabled.
        If temName = "BILLING ONLY" OrElse temName = "DEFAULT" OrElse temName = "FULL ACCESS" OrElse temName = "MANAGER LEVEL ACCESS" OrElse temName = "PRINCIPAL" OrElse temName = "TIME AND EXPENSE ONLY" OrElse temName = "TIME ENTRY ONLY" OrElse temName = "BILLING AND AP" Then
            pnlTemplateName.Visible = True
            pnlTemplateName.Style.Add("top", "250px")
            mainDiv.Enabled = False
            Exit Sub
        End If

        fp_UpdateTemplate(Me.txtEmployee.Text.Trim())

        If Session("Security_UpdateValues") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('UPDATE','" & System.Web.HttpUtility.JavaScriptStringEncode(txtEmployee.Text) & "'); </script>")
        End If
    End Sub

#End Region

    'Set security settings for each employee
    Private Sub setSettings()
        ' Writes each row of the Security table in f_dsSecurity through gf_setSecuritySettings.
        ' For module 0, the password field is replaced by its encrypted form when it matches
        ' txtPassword, ignoring case.
        Dim li_Loop As Integer
        Dim ls_Settings As String = String.Empty
        Dim ls_SettingName As String = String.Empty
        gp_cnGlobal(True)
        With f_dsSecurity.Tables("Security")
            For li_Loop = 0 To .Rows.Count - 1
                ls_Settings = .Rows(li_Loop).Item("Settings")
                If .Rows(li_Loop).Item("ModuleID") = 0 Then
                    Dim ls_Pwd As String
                    ' Module 0 settings must contain a "|". The password is everything before the
                    ' first one, and the rest, including that "|", is kept as it is.
                    ls_Pwd = ls_Settings.Substring(0, ls_Settings.IndexOf("|"))
                    If ls_Pwd.ToUpper = txtPassword.Text.ToUpper Then
                        ls_Pwd = DoEncrypt(ls_Pwd)
                    End If
                    ls_Settings = ls_Pwd & ls_Settings.Substring(ls_Settings.IndexOf("|"))
                End If
                ' ls_SettingName stays empty here.
                gf_setSecuritySettings(.Rows(li_Loop).Item("ModuleID"), .Rows(li_Loop).Item("EmployeeID"), ls_Settings, ls_SettingName)
            Next
        End With
    End Sub

#Region "Resetting User Password"

    'Resetting user password set to employee based module
    Public Sub fp_ReSet()
        ' Rewrites every module of the employee in txtEmployee with default settings and resets
        ' EmpNSS to 'Default'. SUPERVISOR, in any case, is left untouched.
        Dim li_Loop As Short
        If txtEmployee.Text.ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If

        Dim ModuleNames As String = ""
        ' Runs from 0 to Items.Count inclusive, so it writes module 0 plus one module per grid
        ' row; for example, 25 rows give modules 0 to 25.
        For li_Loop = 0 To GrdModule.Items.Count
            ' The 'S' defaults apply only when the trimmed text is exactly "SUPERVISOR". Otherwise
            ' 'H' defaults are used, and module 0 is prefixed with the encrypted employee ID in
            ' its password position.
            If txtEmployee.Text.Trim = "SUPERVISOR" Then
                ModuleNames = gf_getDefaultSecuritySettings("", "S", li_Loop)
            Else
                ModuleNames = gf_getDefaultSecuritySettings("", "H", li_Loop)
                If li_Loop = 0 Then
                    ModuleNames = DoEncrypt(txtEmployee.Text.Trim) & ModuleNames
                End If
            End If
            gf_setSecuritySettings(li_Loop, txtEmployee.Text, ModuleNames, "")
        Next

        '--- Reset Product Configuration to Default
        f_sSQl = "UPDATE Employee SET EmpNSS= 'Default' "
        'Update latest date time
        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
            f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now)) & "'"
        Else
            f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(System.DateTime.Now))

        End If
        ' EmployeeID is matched in upper case, with quotes doubled.
        f_sSQl = f_sSQl & " WHERE EmployeeID='" & txtEmployee.Text.Trim.ToUpper().Replace("'", "''") & "';"
        gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)

        txtPassword.Text = ""
        txtReType.Text = ""

    End Sub

#End Region

    ''' <summary>
    ''' Works out what the signed-in user may do on this page from module 28 of UID's settings. It
    ''' stores read, update, change-password, switch and self-only flags in Session, and enables
    ''' Save and Reset from the update flag.
    ''' </summary>
    Private Sub fp_GetSecurity(ByVal UID As String)
        Dim i As Short
        Dim lsTemp As String
        ' Six slots (0 to 5), all starting at 1, so a flag that is missing allows the action.
        Dim liSecurityOptions(5) As Byte ' Permission bit array for selected employee
        Dim liIndex As Short

        For i = 0 To liSecurityOptions.Length - 1
            liSecurityOptions(i) = CByte("1")
        Next i

        Session("AllowRead_Sec") = True
        Session("AllowUpdate_Sec") = True
        Session("AllowChangePwd_Sec") = True
        Session("AllowTurnSecOnOff_Sec") = True
        Session("AllowForSelfOnly_Sec") = True

        ' Host-mode owners keep full rights but lose the self-only flag before the module 28
        ' check.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            If System.Web.HttpContext.Current.Session("IsOwner") = "-1" Then
                Session("AllowRead_Sec") = True
                Session("AllowUpdate_Sec") = True
                Session("AllowChangePwd_Sec") = True
                Session("AllowTurnSecOnOff_Sec") = True
                Session("AllowForSelfOnly_Sec") = False
            End If
        End If

        'This is the insure that the super user can read the security
        Try
            ' SUPERVISOR, and sessions with security off, keep the defaults set above.
            If (Session("gb_SecurityOn") = True And (Not Session("gs_UserID").ToString.ToUpper() = "SUPERVISOR")) Then
                lsTemp = gf_GetSecuritySettings(28, UID, Session("cnGlobal"), True, False)
                ' Empty fields become "1". Three passes are used because a single Replace leaves
                ' empty fields between the ones it replaced: "||||" becomes "|1||1|" after one
                ' pass.
                lsTemp = lsTemp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(lsTemp, 1) = "|" Then
                    ' A leading "|" means the string is wrapped, so its first and last characters
                    ' are dropped; "|1|0|" becomes "1|0".
                    lsTemp = Mid(lsTemp, 2, lsTemp.Length - 2)
                End If
                ' Reads every second character as one flag; for example, "1|0|1|1|0" sets slots 0
                ' to 4 to 1, 0, 1, 1, 0. Non-digit characters and flags beyond slot 5 raise errors
                ' that are skipped, leaving the slot at 1.
                For i = 0 To Len(Trim(lsTemp)) - 1 Step 2
                    Try
                        liSecurityOptions(liIndex) = CByte("1")
                    Catch
                    End Try
                    Try
                        liSecurityOptions(liIndex) = CByte(lsTemp.Substring(i, 1))
                    Catch
                    End Try
                    liIndex = liIndex + 1
                Next i
                If liSecurityOptions(0) = 0 Then
                    Session("AllowRead_Sec") = False
                End If
                ' Without read access, the message is written and the response ended. Response.End
                ' raises ThreadAbortException, so the Catch below also runs.
                If Session("AllowRead_Sec") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If liSecurityOptions(1) = 0 Then
                    Session("AllowUpdate_Sec") = False
                End If
                If liSecurityOptions(2) = 0 Then
                    Session("AllowChangePwd_Sec") = False
                End If
                If liSecurityOptions(3) = 0 Then
                    Session("AllowTurnSecOnOff_Sec") = False
                End If
                If liSecurityOptions(4) = 0 Then
                    Session("AllowForSelfOnly_Sec") = False
                End If
            End If
        Catch ex As Exception
            ' Any failure denies read, update, password change and the switch; the self-only flag
            ' keeps its value.
            Session("AllowRead_Sec") = False
            Session("AllowUpdate_Sec") = False
            Session("AllowChangePwd_Sec") = False
            Session("AllowTurnSecOnOff_Sec") = False
        End Try

        lnkSave.Enabled = CBool(Session("AllowUpdate_Sec"))
        lnkReset.Enabled = CBool(Session("AllowUpdate_Sec"))
    End Sub

    ''' <summary>
    ''' Switches between editing profiles and employees: it sets the label, the enabled controls and
    ''' the type-ahead list in Session("SecManagerData"). It then reloads settings, rebinds the
    ''' module grid to f_DV with its first row selected, and reruns the name handler.
    ''' </summary>
    Private Sub ddShowList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddShowList.SelectedIndexChanged

        If ddShowList.SelectedValue = "Security Profiles" Then
            Me.lblEmployee.Text = "Profiles:"
            Me.txtEmployee.Text = "Full Access"
            txtPassword.Enabled = False
            txtReType.Enabled = False
            lnkChange.Enabled = False
            lnkReset.Enabled = False
            GrdModule.Enabled = True
            grdAccessName.Enabled = True
            chkSelect.Enabled = True
            ' The box's type-ahead list (GetItems 'SecManagerData'): the profiles, as the template's
            ' save reloads it; the employees in the other view.
            Session("SecManagerData") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT DISTINCT SettingName AS ID FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP' ORDER BY SettingName;", True)
        Else
            Me.lblEmployee.Text = ddShowList.SelectedItem.Text & ":"
            ' The employee view starts on the signed-in user, and Change and Reset follow the
            ' rights that fp_GetSecurity stored.
            Me.txtEmployee.Text = Session("gs_UserID")
            txtPassword.Enabled = True
            txtReType.Enabled = True
            lnkChange.Enabled = CBool(Session("AllowChangePwd_Sec"))
            lnkReset.Enabled = CBool(Session("AllowUpdate_Sec"))
            Session("SecManagerData") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT EmployeeID AS ID FROM Employee ORDER BY EmployeeID;", True)
        End If

        fp_ReadShownSettings(True)

        If Not f_DV Is Nothing Then
            GrdModule.DataSource = f_DV
            GrdModule.DataBind()
            GrdModule.SelectedIndex = 0
        End If

        txtEmployee_TextChanged(Nothing, Nothing)
    End Sub

    ' The shown name's settings that the handlers read (fs_Pwd, fs_Settings, fs_SecurityBitPattern and
    ' the module view f_DV): page fields, so made again on each postback (Page_Load) as the list's
    ' load makes them; the security box keeps what the user ticked then.
    Private Sub fp_ReadShownSettings(ByVal pSetSecurityBox As Boolean)
        If ddShowList.SelectedValue = "Security Profiles" Then
            ' Profiles are read with the last argument True, employees with False.
            fs_Settings = gf_GetSecuritySettings(0, txtEmployee.Text.Trim, Session("cnGlobal"), False, True)
        Else
            fs_Settings = gf_GetSecuritySettings(0, txtEmployee.Text.Trim, Session("cnGlobal"), False, False)
        End If


        ' Empty or blank fields count as allowed, so "a||b" becomes "a|1|b". The loop repeats
        ' because one Replace pass can leave neighbouring fields empty.
        Do While fs_Settings.Contains("||") OrElse fs_Settings.Contains("| |") OrElse fs_Settings.Contains("|  |")
            fs_Settings = fs_Settings.Replace("||", "|1|").Replace("| |", "|1|").Replace("|  |", "|1|")
        Loop
        If fs_Settings <> "" Then
            ' An empty settings string leaves the previous fs_Pwd in place.
            fs_Pwd = fs_Settings.Substring(0, fs_Settings.IndexOf("|"))
        End If

        ' The first field of module 0 is the password. For users other than SUPERVISOR the next
        ' field is the security switch, kept for the save, and the module flags follow from module
        ' 1 on, as the module grid lists them. For example, "abc|1|0|1|" gives "1" and "0|1|" and
        ' the box is ticked.
        If Me.txtEmployee.Text.ToUpper <> "SUPERVISOR" Then
            fs_Settings = fs_Settings.Remove(0, fs_Settings.IndexOf("|") + 1)
            ' The box is set only when requested and when HiddenField1 is not 1; a pattern that
            ' starts with "0" clears it.
            If pSetSecurityBox AndAlso Val(HiddenField1.Value) <> 1 Then
                Me.chkSecurity.Checked = (fs_Settings.IndexOf("0") <> 0)
            End If
            ' The remaining string must still contain a "|".
            fs_SecurityBitPattern = fs_Settings.Substring(0, fs_Settings.IndexOf("|"))
            fs_Settings = fs_Settings.Remove(0, fs_Settings.IndexOf("|") + 1)
        Else
            'VS 2015 (SP1) Change
            fs_SecurityBitPattern = fs_Settings.Substring(0, fs_Settings.IndexOf("|") + 2)
            ' For SUPERVISOR, the pattern is the single character after the first "|", and index+3
            ' characters are then removed. For example, "pw|1|0|1|" gives "1" and "0|1|".
            fs_SecurityBitPattern = fs_SecurityBitPattern.Substring(fs_SecurityBitPattern.IndexOf("|") + 1)
            fs_Settings = fs_Settings.Remove(0, fs_Settings.IndexOf("|") + 3)
            'VS 2015 (SP1) Change
        End If

        ' Builds the module grid from the module ID and name lists and the remaining flags.
        Call fp_CreateleftGrid(GS_SEC_MODULE_IDS, GS_SEC_MODULE_NAMES, fs_Settings)
    End Sub

    ''' <summary>
    ''' Saves the template named in hddChangeUserSecurity. When that changed something, it counts
    ''' the other employees whose EmpNSS holds that profile and asks the client whether to update
    ''' them too, or passes an empty message when there are none.
    ''' </summary>
    Protected Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        Call fp_UpdateTemplate(hddChangeUserSecurity.Value)

        If Session("Security_UpdateValues") IsNot Nothing Then
            Dim ls_SQL As String
            Dim li_cntr As Integer

            ls_SQL = "SELECT COUNT(*) FROM Employee WHERE EmployeeID <>'" & txtEmployee.Text.Trim.Replace("'", "''") & "' AND EmpNSS='" & hddChangeUserSecurity.Value.Replace("'", "''") & "';"
            li_cntr = CInt(gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"), ""))
            ' The current employee is appended as a final Chr(254) field, as in fp_SaveTemplate.
            Session("Security_UpdateValues") += (Chr(254) & txtEmployee.Text.Trim())
            If li_cntr > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE','System has detected that there are " & li_cntr & " users who have the `" & System.Web.HttpUtility.JavaScriptStringEncode(hddChangeUserSecurity.Value) & "` profile assigned. Would you like to update their security too?'); </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE',''); </script>")
            End If
        End If

        ' Both confirmation buttons re-enable the main area and hide the confirmation panel;
        ' Cancel only hides it.
        mainDiv.Style.Add("disabled", "false")
        conformationPanel.Style.Add("display", "none")
    End Sub

    Protected Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        ' Declining calls fp_Save(True) instead of updating the template.
        Call fp_Save(True)
        mainDiv.Style.Add("disabled", "false")
        conformationPanel.Style.Add("display", "none")
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        conformationPanel.Style.Add("display", "none")
    End Sub

    ''' <summary>
    ''' Asks the client to leave through LogoutNavigator, passing true when the page was opened with
    ''' a non-empty FromEmployee query value.
    ''' </summary>
    Private Sub fp_Close()

        MaintainScrollPositionOnPostBack = False
        If Not Request.QueryString("FromEmployee") Is Nothing AndAlso Request.QueryString("FromEmployee") <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Changes the password only when HiddenField3 holds a value that converts to True, telling
    ''' fp_changePassword whether the name is SUPERVISOR in any case. Session("PwdChanged") is
    ''' cleared either way.
    ''' </summary>
    Private Sub fp_Change()
        Dim pblnSupervisor As Boolean
        If txtEmployee.Text.ToUpper = "SUPERVISOR" Then
            pblnSupervisor = True
        End If
        If HiddenField3.Value = True Then
            fp_changePassword(pblnSupervisor)
        End If
        Session("PwdChanged") = Nothing
    End Sub

End Class
