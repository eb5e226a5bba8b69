Imports System
Imports System.Web
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Security
    Inherits System.Web.UI.Page


#Region " Bind To Grid "

    ''' <summary>
    ''' Binds whatever source the caller passes to the access grid and renders it at once; the
    ''' argument is only read, never reassigned.
    ''' </summary>
    Public Sub BindGrid(ByRef obj As Object)
        grdAccessName.DataSource = obj
        grdAccessName.DataBind()

    End Sub

#End Region

#Region " SAVE "
    ''' <summary>
    ''' Builds a pipe-separated settings string from the password boxes, the module grid and the
    ''' access grid, and writes it to SecurityTable. A selected module row updates that module's
    ''' row; otherwise module 0, the password row, is used or defaults are seeded. A second UPDATE
    ''' always rewrites the employee's module-0 row with the encrypted password, the bit pattern and
    ''' the module bits. The Employee row may be marked 'Custom', and the change is logged. The
    ''' supervisor-editing-supervisor path returns early, before that second write and the log.
    ''' </summary>
    Sub fp_Save(ByVal isSup As Boolean)
        Dim lsTherightPass As String
        Dim lsSecSettings As String
        Dim lspwd As String
        Dim lspwdcfrm As String
        Dim lspass As String
        Dim i As Integer
        Dim sSQL As String
        Dim n As Short
        Dim Chk As System.Web.UI.WebControls.CheckBox
        Dim kk As Integer
        Dim lsSQl1, lspin As String
        Dim lssettingtobeupdate As String
        Dim lsSetting As String
        Dim lssecChkSettings As String
        Dim supFlag As Boolean

        Try
            lspwd = String.Empty
            lspwdcfrm = String.Empty
            lsSecSettings = ""
            lsSQl1 = ""
            lspin = String.Empty
            lssecChkSettings = ""
            lsSetting = ""
            lspwd = txtPassword.Text.Trim
            lspwdcfrm = txtReType.Text.Trim

            ' Cleared first so the comparison after the writes sees only the access string built
            ' during this save, not one left by an earlier postback.
            Me.ViewState("lsChangedSettingsrightgrd") = ""
            lsTherightPass = String.Empty


            '---- Checking if the user has chosen a different employee from dropdownlist

            If GrdModule.SelectedIndex = -1 Then
                '---- Checking if password has been changed 
                If Session("PwdChanged") <> Nothing Then
                    ' With a changed password, the result is set only when both boxes match. On a
                    ' mismatch lsTherightPass stays empty, so the module-0 update below stores an
                    ' empty Settings value.
                    If txtPassword.Text = txtReType.Text Then
                        If txtPassword.Text.Trim <> "" Then
                            lsTherightPass = DoEncrypt(txtPassword.Text.Trim)
                        Else
                            ' A cleared password is still stored encrypted: the encryption of the
                            ' empty string, not a blank field.
                            lsTherightPass = DoEncrypt("")

                        End If

                    End If
                Else
                    '-- Encrypting the password
                    lsTherightPass = DoEncrypt(fs_Pwd)
                    ' With the password unchanged, the stored fs_Pwd is re-encrypted into both the
                    ' settings string and lspin.
                    lspin = DoEncrypt(fs_Pwd)
                End If

            End If

            ' Case-insensitive, unlike the exact checks further down. The supervisor string
            ' becomes password, then the security flag, then a fixed run of "1|" entries. For
            ' example, encrypted "X" with the box ticked gives "X|1|1|1|...".
            If txtEmployee.Text.ToUpper = "SUPERVISOR" Then
                '-- Adding the securitychkbox value to the password
                If chkSecurity.Checked = True Then
                    lsTherightPass = lsTherightPass + "|1|"
                Else
                    lsTherightPass = lsTherightPass + "|0|"
                End If
                ' Forcing no selection sends the supervisor down the module-0 path, even if a
                ' module row was clicked.
                GrdModule.SelectedIndex = -1
                lsTherightPass = lsTherightPass & "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
            End If

            '-- If setting has been changed in grid 


            If GrdModule.SelectedIndex <> -1 Then

                ' Each access row that holds CheckBox2 adds one "1|" or "0|" in grid order; rows
                ' without it add nothing. For example, checked, unchecked, checked gives "1|0|1|".
                For n = 0 To grdAccessName.Rows.Count - 1
                    Chk = CType(grdAccessName.Rows(n).FindControl("CheckBox2"), System.Web.UI.WebControls.CheckBox)
                    If Not Chk Is Nothing Then

                        If Chk.Checked = True Then
                            ' For a user other than SUPERVISOR, access row 3 of module-grid row 60
                            ' is always written as "0|", even when its box is ticked.
                            If Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" And GrdModule.SelectedIndex = 60 And n = 3 Then
                                lsTherightPass = lsTherightPass + "0|"
                            Else
                                lsTherightPass = lsTherightPass + "1|"
                            End If

                        Else
                            lsTherightPass = lsTherightPass + "0|"
                        End If
                    End If

                Next
                ' Kept so the module-grid branch below can tell whether the access settings
                ' changed during this save.
                Me.ViewState("lsChangedSettingsrightgrd") = lsTherightPass
            End If

            '--To add the default setting if user has chosen to add New user to the system
            f_sSQl = String.Empty
            ' With no module selected, the employee's row count decides between seeding new rows
            ' and updating the module-0 row.
            If GrdModule.SelectedIndex = -1 Then

                ' Errors here are caught and dropped. f_sSQl then stays empty, and the execute
                ' below is skipped.
                Try
                    ' The scalar is fetched as a Double and truncated to an Integer count. The
                    ' employee text is trimmed, not upper-cased, here.
                    kk = CInt(mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM SecurityTable WHERE EmployeeID ='" & fp_SqlText(txtEmployee.Text.Trim) & "';", CType(Session("cnGlobal"), OleDbConnection), "Double"))

                    ' No rows at all means a new employee, so default settings are written for
                    ' each module index.
                    If kk = 0 Then
                        lssettingtobeupdate = ""

                        ' Runs from 0 through Items.Count inclusive. With three module rows, for
                        ' example, it writes indexes 0, 1, 2 and 3, so module 0 is included.
                        For i = 0 To GrdModule.Items.Count
                            ' Only the exact upper-case text picks the "S" defaults; any other
                            ' text, "supervisor" included, gets "H".
                            If txtEmployee.Text.Trim = "SUPERVISOR" Then
                                lssettingtobeupdate = gf_getDefaultSecuritySettings("", "S", i)
                            Else
                                lssettingtobeupdate = gf_getDefaultSecuritySettings("", "H", i)
                            End If

                            gf_setSecuritySettings(i, txtEmployee.Text, lssettingtobeupdate, lsSecSettings)

                        Next

                    Else
                        ' An existing employee gets the module-0 row replaced with the
                        ' password-based string built above.
                        f_sSQl = "UPDATE SecurityTable SET " & _
                                        "Settings='" & fp_SqlText(lsTherightPass) & "' "
                        ' LastUpdated is written as a quoted ISO string for the SQL provider and
                        ' as an unquoted decimal date otherwise, both from the current UTC time.
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                            f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                        Else
                            f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        End If

                        f_sSQl = f_sSQl & " WHERE ModuleID=0  AND EmployeeID='" & fp_SqlText(txtEmployee.Text.ToUpper) & "';"

                        ' A change record laid out as module id, Chr(254), settings, Chr(254),
                        ' "Custom"; here the module id is "0".
                        lssecChkSettings = "0" & Chr(254) & lsTherightPass & Chr(254) & "Custom"

                    End If

                Catch exp As Exception

                End Try

            Else
                '== To add when an existing user is to be updated ===
                f_sSQl = "UPDATE SecurityTable SET " & _
                                    "Settings='" & fp_SqlText(lsTherightPass) & "' "

                If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                    f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                Else
                    f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                End If

                ' The module id is the text of the selected item's second cell, placed into the
                ' SQL unquoted.
                f_sSQl = f_sSQl & " WHERE ModuleID=" & GrdModule.SelectedItem.Cells(1).Text & "  AND EmployeeID='" & fp_SqlText(txtEmployee.Text.ToUpper) & "';"
                ' Same record layout as the module-0 record, for the selected module. It becomes
                ' the first part of the session value built at the end.
                lsSetting = GrdModule.SelectedItem.Cells(1).Text & Chr(254) & lsTherightPass & Chr(254) & "Custom"

            End If

            ' Empty when new-employee defaults were written or the count query failed.
            If f_sSQl <> "" Then
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), f_sSQl)
            End If

            supFlag = False
            If Not GrdModule.SelectedIndex = -1 Then
                ' True only when both the new and the earlier access strings are non-empty and
                ' differ. An empty earlier value never counts as a change.
                If (Me.ViewState("lsChangedSettingsrightgrd") <> "" And Me.ViewState("lsPrevSettingsRightGrid") <> "") AndAlso Me.ViewState("lsChangedSettingsrightgrd") <> Me.ViewState("lsPrevSettingsRightGrid") Then
                    supFlag = True
                End If
            End If

            lspass = String.Empty

            '---- If it is Supervisor Settings

            If Session("gs_UserID").ToString() = "SUPERVISOR" Then
                '-- if user has changed the password
                If Session("PwdChanged") <> Nothing Then

                    ' A changed but blank password leaves lspass empty, so the settings start with
                    ' "|".
                    If txtPassword.Text.Trim() <> "" Then
                        lspass = DoEncrypt(txtPassword.Text.Trim)
                    End If
                Else
                    lspass = DoEncrypt(fs_Pwd)
                End If

                ' Supervisor editing their own row: the flag goes after the password, then the
                ' stored module string. For example "X|1|" followed by fs_pSettings.
                If txtEmployee.Text.ToUpper = "SUPERVISOR" Then
                    If chkSecurity.Checked = True Then
                        lspass = lspass + "|1"
                    Else
                        lspass = lspass + "|0"
                    End If

                    fs_pSettings = lspass + "|" + fs_pSettings
                    ' Saved through the helper as module "0". The grid is rebound and the method
                    ' returns, so the shared module-0 UPDATE and the log entry are not reached.
                    gf_setSecuritySettings("0", "SUPERVISOR", fs_pSettings, lsSecSettings)
                    If txtEmployee.Text.ToUpper = "SUPERVISOR" Then
                        GrdModule.DataSource = f_DtModule
                        GrdModule.DataBind()
                        Exit Sub
                    ElseIf HiddenField4.Value = 0 Then
                        GrdModule.DataSource = f_DV
                        GrdModule.DataBind()
                        Exit Sub
                    ElseIf HiddenField4.Value = 1 Then

                    End If
                    Exit Sub

                ElseIf Not GrdModule Is Nothing Then

                    ' Copies the module grid into a table keyed by MODID (cell 1), with the name
                    ' from cell 3 and the CheckBox1 state, so it can be looked up by module
                    ' number.
                    Dim dtGriddata As DataTable
                    dtGriddata = New DataTable
                    Dim rsData() As DataRow
                    Dim rsData1 As DataRow
                    Dim s_R As String
                    s_R = ""
                    dtGriddata.Columns.Add("MODID", Type.GetType("System.String"))
                    dtGriddata.Columns.Add("MODNAME", Type.GetType("System.String"))
                    dtGriddata.Columns.Add("Rights", Type.GetType("System.Boolean"))

                    If Not GrdModule Is Nothing Then

                        dtGriddata.Rows.Clear()
                        For j As Int16 = 0 To GrdModule.Items.Count - 1

                            ''CheckBox1
                            Dim chk2 As System.Web.UI.WebControls.CheckBox = CType(GrdModule.Items(j).FindControl("CheckBox1"), System.Web.UI.WebControls.CheckBox)
                            If Not chk2 Is Nothing Then

                                If chk2.Checked = True Then
                                    rsData1 = dtGriddata.NewRow()
                                    rsData1(0) = GrdModule.Items(j).Cells(1).Text
                                    rsData1(1) = GrdModule.Items(j).Cells(3).Text
                                    ' The string is converted by the Boolean column; the lookup
                                    ' below reads it back as "True" or "False".
                                    rsData1(2) = "True"
                                    dtGriddata.Rows.Add(rsData1)
                                Else
                                    rsData1 = dtGriddata.NewRow()
                                    rsData1(0) = GrdModule.Items(j).Cells(1).Text
                                    rsData1(1) = GrdModule.Items(j).Cells(3).Text
                                    rsData1(2) = "False"
                                    dtGriddata.Rows.Add(rsData1)
                                End If
                            End If
                        Next
                    End If

                    ' Walks module numbers 1 through f_DV.Count and appends one bit per number
                    ' found. Numbers missing from the grid add nothing. For example, 1 ticked, 2
                    ' absent and 3 unticked appends "1|0|".
                    For k As Integer = 1 To f_DV.Count
                        rsData = dtGriddata.Select("MODID= '" & k & "'")

                        If rsData.Length > 0 Then
                            ' Only the first row with that MODID is used.
                            s_R = rsData(0)("Rights")
                            If CBool(s_R) = True Then
                                fs_DataViewString = fs_DataViewString + "1|"
                            Else
                                fs_DataViewString = fs_DataViewString + "0|"
                            End If
                        End If
                    Next

                End If

                fs_pSettings = fs_DataViewString
                ' Pads with "1|" to the stored string's length. For example, stored "1|1|1|1|" (8
                ' characters) and built "1|0|" (4) become "1|0|1|1|". Each pad adds two
                ' characters.
                If fs_pSettings.Length < fs_Settings.Length Then
                    While fs_pSettings.Length <> fs_Settings.Length
                        fs_pSettings = fs_pSettings & "1|"
                    End While
                End If

                ' Uses non-short-circuit And. Any difference from the stored module string, or a
                ' changed access grid, marks the employee as 'Custom' and sets supFlag.
                If txtEmployee.Text <> _
                "SUPERVISOR" And (fs_Settings.Trim <> fs_pSettings.Trim Or supFlag = True) Then
                    supFlag = True
                    sSQl = ""
                    sSQl = "UPDATE Employee SET EmpNSS= 'Custom' "
                    If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                        sSQl = sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        sSQl = sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If

                    sSQl = sSQl & " WHERE EmployeeID='" & fp_SqlText(txtEmployee.Text.ToUpper) & "';"
                    mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQl)
                End If

                ' Final module-0 value: password, then the security bit pattern, then the module
                ' bits, joined by "|".
                fs_pSettings = lspass & "|" & fs_SecurityBitPattern & "|" & fs_pSettings


            Else
                ' Same grid-to-string steps as the supervisor branch. The difference is that the
                ' password part comes from the stored fs_Pwd, not the text boxes.
                If Not GrdModule Is Nothing Then

                    Dim dtGriddata As DataTable
                    dtGriddata = New DataTable
                    Dim rsData() As DataRow
                    Dim rsData1 As DataRow

                    Dim s_R As String
                    s_R = ""
                    dtGriddata.Columns.Add("MODID", Type.GetType("System.String"))
                    dtGriddata.Columns.Add("MODNAME", Type.GetType("System.String"))
                    dtGriddata.Columns.Add("Rights", Type.GetType("System.Boolean"))

                    If Not GrdModule Is Nothing Then

                        dtGriddata.Rows.Clear()
                        For j As Int16 = 0 To GrdModule.Items.Count - 1

                            ''CheckBox1
                            Dim chk2 As System.Web.UI.WebControls.CheckBox = CType(GrdModule.Items(j).FindControl("CheckBox1"), System.Web.UI.WebControls.CheckBox)
                            If Not chk2 Is Nothing Then

                                If chk2.Checked = True Then
                                    rsData1 = dtGriddata.NewRow()
                                    rsData1(0) = GrdModule.Items(j).Cells(1).Text
                                    rsData1(1) = GrdModule.Items(j).Cells(3).Text
                                    rsData1(2) = "True"
                                    dtGriddata.Rows.Add(rsData1)
                                Else
                                    rsData1 = dtGriddata.NewRow()
                                    rsData1(0) = GrdModule.Items(j).Cells(1).Text
                                    rsData1(1) = GrdModule.Items(j).Cells(3).Text
                                    rsData1(2) = "False"
                                    dtGriddata.Rows.Add(rsData1)
                                End If
                            End If
                        Next
                    End If

                    For k As Integer = 1 To f_DV.Count
                        rsData = dtGriddata.Select("MODID= '" & k & "'")

                        If rsData.Length > 0 Then
                            s_R = rsData(0)("Rights")
                            If CBool(s_R) = True Then
                                fs_DataViewString = fs_DataViewString + "1|"
                            Else
                                fs_DataViewString = fs_DataViewString + "0|"
                            End If
                        End If
                    Next

                End If

                fs_pSettings = fs_DataViewString
                If fs_pSettings.Length < fs_Settings.Length Then
                    While fs_pSettings.Length <> fs_Settings.Length
                        fs_pSettings = fs_pSettings & "1|"
                    End While
                End If

                If txtEmployee.Text <> _
                "SUPERVISOR" And (fs_Settings.Trim <> fs_pSettings.Trim Or supFlag = True) Then
                    supFlag = True
                    sSQl = ""
                    sSQl = "UPDATE Employee SET EmpNSS= 'Custom' "
                    If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                        sSQl = sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        sSQl = sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If

                    sSQl = sSQl & " WHERE EmployeeID='" & fp_SqlText(txtEmployee.Text.ToUpper) & "';"
                    mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQl)
                End If
                ' Users other than SUPERVISOR cannot change the password here: the stored password
                ' is re-encrypted whatever the boxes hold.
                lspin = DoEncrypt(fs_Pwd)
                fs_pSettings = lspin & "|" & fs_SecurityBitPattern & "|" & fs_pSettings
            End If

            ' Runs for every path that reaches it, so the module-0 row is written again even after
            ' the earlier module-0 update.
            f_sSQl = "UPDATE SecurityTable SET " & _
                                   "Settings='" & fp_SqlText(fs_pSettings) & "'"
            Try
                If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                    f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                Else
                    f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                End If

                f_sSQl = f_sSQl & " WHERE ModuleID=0  AND EmployeeID='" & fp_SqlText(txtEmployee.Text.ToUpper) & "';"
                ' The module-0 change record passed on with the session value below.
                lssecChkSettings = "0" & Chr(254) & fs_pSettings & Chr(254) & "Custom"
            Catch exp As Exception
            End Try
            ' Runs outside the try above. If building the SQL failed, f_sSQl still holds the
            ' partial UPDATE text.
            mdlGDataAccess.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), f_sSQl)
            If supFlag = True Then

                ' Set only when something changed. The layout is the selected-module record,
                ' Chr(251), the module-0 record, Chr(254), the hidden field's value. lsSetting is
                ' empty when no module row was selected.
                Session("Security_UpdateValues") = lsSetting & Chr(251) & lssecChkSettings & Chr(254) & Me.hddChangeUserSecurity.Value

            End If

            Try

                ' Logging failures are caught so they cannot turn a finished save into the error
                ' alert.
                Call mdlGProc.WriteToEventLogFile(CStr(Session("gs_UserID").ToString()), "Security", _
                                       "Modify", CStr(txtEmployee.Text.Trim + " "))

            Catch ex As Exception
            End Try

        Catch exc As Exception
            ' Any failure above shows only a generic alert. The grid rebinding below still runs.
            Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('ERROR.'); </script>")
        End Try
        ' Runs after both success and failure. SUPERVISOR text rebinds the module grid from
        ' f_DtModule; HiddenField4 equal to 0 rebinds from f_DV; 1 leaves the grid as posted.
        Me.HiddenField1.Value = 0
        If txtEmployee.Text = "SUPERVISOR" Then
            GrdModule.DataSource = f_DtModule
            GrdModule.DataBind()
        ElseIf HiddenField4.Value = 0 Then
            GrdModule.DataSource = f_DV
            GrdModule.DataBind()
        ElseIf HiddenField4.Value = 1 Then

        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a quoted SQL literal; Nothing is
    ''' returned unchanged. For example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Function fp_SqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function

#End Region

End Class
