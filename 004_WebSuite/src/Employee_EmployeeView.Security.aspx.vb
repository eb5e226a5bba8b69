' Turns stored permission strings into per-session flags for the vendor and employee modules,
' applies those flags to this page's controls, and loads the user's saved employee-view settings.
' The two fp_Get...Security routines fetch a pipe-delimited flag string, convert it to a byte
' array, and set Session flags that default to True. fp_ImplementEmployeeSecurity only reads those
' Session keys, so it must run after fp_GetEmployeeSecurity. fp_GetEmployeeSettings fills Session
' values, fs_MaxRecords and the date-filter controls.
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Partial Public Class Employee_EmployeeView
    Inherits BasePage

#Region "DECLARATIONS"
#End Region

#Region "CONTROLS"
#End Region

#Region "CLASS SPECIFIC ROUTINES"
    ''' <summary>
    ''' Sets only Session("AllowAddNew_Vend"), using position 3 of the settings for module 29; when
    ''' gb_SecurityOn is not True, the flag stays True.
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        Dim ls_LicenseeSecurity As String
        Dim li_SecurityID As Short
        Dim li_BitPosition As Short
        Dim lb_SecurityBits(13) As Byte
        Dim i As Short

        Session("AllowAddNew_Vend") = True

        ' Every position starts as allowed (1), so missing or unreadable fields never deny access.
        For i = 0 To 13
            lb_SecurityBits(i) = CByte("1")
        Next i

        If Session("gb_SecurityOn") = True Then
            ls_LicenseeSecurity = mdlGProc.gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True, False)

            ' Empty fields become 1. Replace does not match overlapping text, so "|||" becomes
            ' "|1||" on the first pass and "|1|1|" on the second; hence the repeated calls.
            ls_LicenseeSecurity = ls_LicenseeSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(ls_LicenseeSecurity, 1) = "|" Then
                ' Drops both the first and the last character, so "|1|0|1|" (7 characters) becomes
                ' "1|0|1" (5 characters).
                ls_LicenseeSecurity = Mid(ls_LicenseeSecurity, 2, ls_LicenseeSecurity.Length - 2)
            End If

            li_SecurityID = 0
            ' Reads every second character, skipping the separators: "1|0|1" gives slot 0 = 1,
            ' slot 1 = 0, slot 2 = 1.
            For i = 0 To Len(Trim(ls_LicenseeSecurity)) - 1 Step 2
                Try
                    ' Resets the slot to allowed before it is overwritten, so a failed conversion
                    ' on the next assignment leaves 1. Writes past the array's end are swallowed
                    ' by the empty Catch.
                    lb_SecurityBits(li_SecurityID) = CByte("1")
                Catch
                End Try
                Try
                    ' The single character is converted implicitly to Byte; "0" gives 0, which is
                    ' the only value the checks below treat as denied.
                    lb_SecurityBits(li_SecurityID) = ls_LicenseeSecurity.Substring(i, 1)
                Catch
                End Try
                li_SecurityID = li_SecurityID + 1
            Next i

            li_BitPosition = 3
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowAddNew_Vend") = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same parsing as fp_GetVendorSecurity, for module 9 with 15 slots. Each Session flag maps to
    ''' a fixed position, and positions 8 and 9 are not read.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)
        Dim ls_LicenseeSecurity As String
        Dim li_SecurityID As Short
        Dim li_BitPosition As Short
        Dim lb_SecurityBits(14) As Byte
        Dim i As Short

        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True
        Session("showCostOnPerformanceTab") = True

        For i = 0 To 14
            lb_SecurityBits(i) = CByte("1")
        Next i

        If Session("gb_SecurityOn") = True Then
            ls_LicenseeSecurity = mdlGProc.gf_GetSecuritySettings(9, UID, Session("cnGlobal"), True, False)

            ls_LicenseeSecurity = ls_LicenseeSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(ls_LicenseeSecurity, 1) = "|" Then
                ls_LicenseeSecurity = Mid(ls_LicenseeSecurity, 2, ls_LicenseeSecurity.Length - 2)
            End If

            li_SecurityID = 0
            For i = 0 To Len(Trim(ls_LicenseeSecurity)) - 1 Step 2
                Try
                    lb_SecurityBits(li_SecurityID) = CByte("1")
                Catch
                End Try
                Try
                    lb_SecurityBits(li_SecurityID) = ls_LicenseeSecurity.Substring(i, 1)
                Catch
                End Try
                li_SecurityID = li_SecurityID + 1
            Next i

            li_BitPosition = 0
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowToUse_Emp") = False
            End If

            ' With no use permission, the page writes the permission message and Response.End
            ' stops the request, so the flags below are never set.
            If Session("AllowToUse_Emp") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            ElseIf Session("AllowToUse_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = True Then

            End If

            li_BitPosition = 1
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowUpdate_Emp") = False
            End If

            li_BitPosition = 2
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowDelete_Emp") = False
            End If

            li_BitPosition = 3
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowAddNew_Emp") = False
            End If

            li_BitPosition = 4
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowReadUpdateDeleteAll_Emp") = False
            End If

            li_BitPosition = 5
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowGroupToUse_Emp") = False
            End If

            li_BitPosition = 6
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowGroupUpdate_Emp") = False
            End If

            li_BitPosition = 7
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowGroupDelete_Emp") = False
            End If

            li_BitPosition = 10
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowReminders_Emp") = False
            End If

            li_BitPosition = 11
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowReadRate_Emp") = False
            End If

            li_BitPosition = 12
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("AllowReadUpdate_Emp_whomIManage") = False
            End If

            li_BitPosition = 13
            If lb_SecurityBits(li_BitPosition) = 0 Then
                Session("showCostOnPerformanceTab") = False
            End If

        End If

        ' Evaluated whether or not gb_SecurityOn is True, and stored in ViewState as the string
        ' "True" or "False" rather than a Boolean.
        If gf_GetSingleSecuritySetting(SecurityModuleID.ServiceFeeSchedule, SecurityRowID.rowRead) And gf_GetSingleSecuritySetting(SecurityModuleID.ServiceFeeSchedule, SecurityRowID.rowUpdate) Then
            ViewState("SFSUpdateSecurity") = "True"
        Else
            ViewState("SFSUpdateSecurity") = "False"
        End If

    End Sub

    ''' <summary>
    ''' Reads the Session flags set by fp_GetEmployeeSecurity and enables or hides controls to
    ''' match.
    ''' </summary>
    Private Sub fp_ImplementEmployeeSecurity()
        lnkNew.Enabled = Session("AllowAddNew_Emp")

        ' An enabled ID box means saving needs add-new permission. Otherwise saving needs update
        ' permission.
        If txtEmpID.Enabled Then
            lnkSave.Enabled = Session("AllowAddNew_Emp")
        Else
            lnkSave.Enabled = Session("AllowUpdate_Emp")
        End If

        lnkClone.Enabled = Session("AllowAddNew_Emp")
        ' Cloning needs both add-new and the read-update-delete-all permission.
        lnkClone.Enabled = lnkClone.Enabled AndAlso CBool(Session("AllowReadUpdateDeleteAll_Emp"))

        td_cost.Visible = Session("showCostOnPerformanceTab")
        td_billablecost.Visible = Session("showCostOnPerformanceTab")
        td_billedcost.Visible = Session("showCostOnPerformanceTab")

        If Session("showCostOnPerformanceTab") Then
            table_grossmargins.Style.Add("width", "790px")
        End If

        ' Clears the rate boxes as well as disabling them, so rates already loaded are not shown.
        If Session("AllowReadRate_Emp") = False Then
            txtEmpBR.Text = ""
            txtEmpBR.Enabled = False
            txtEmpBROT.Text = ""
            txtEmpBROT.Enabled = False
            txtEmpCR.Text = ""
            txtEmpCR.Enabled = False
            txtEmpCROT.Text = ""
            txtEmpCROT.Enabled = False

        End If

        ' Leaves the default-group controls in their current state when the key has never been set
        ' in this session.
        If Session("AllowGroupUpdate_Emp") IsNot Nothing Then

            If Session("AllowGroupUpdate_Emp") = True Then
                txtEmployeeDefaultGroup.Enabled = True
                imgLstDefaultGroup.Enabled = True
            Else
                txtEmployeeDefaultGroup.Enabled = False
                imgLstDefaultGroup.Enabled = False
                ' Removing onclick stops the picker's client-side handler as well as disabling the
                ' control.
                imgLstDefaultGroup.Attributes.Remove("onclick")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Settings are looked up per user by the upper-cased gs_UserID, with a default passed in case
    ''' none is stored.
    ''' </summary>
    Private Sub fp_GetEmployeeSettings()
        'Get Employee Settings
        Session("fs_EmpOrderBy") = "ORDER BY " & mdlGProc.gf_GetSettings((Session("cnGlobal")), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)

        ' Falls back to Session("MaximumRecords") as the default when MAX_RECORDS has no stored
        ' value.
        fs_MaxRecords = CInt(mdlGProc.gf_GetSettings((Session("cnGlobal")), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, ""))

        ' Loaded only once per session; later calls keep the cached value.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(mdlGProc.gf_GetSettings((Session("cnGlobal")), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
        End If

        If Session("LAST_FILTER_EMP_PERFORMANCE") Is Nothing Then
            If String.IsNullOrEmpty(Session("LAST_FILTER_EMP_PERFORMANCE")) Then
                Session("LAST_FILTER_EMP_PERFORMANCE") = mdlGProc.gf_GetSettings((Session("cnGlobal")), "LAST_FILTER_EMP_PERFORMANCE", "This Year", True, Session("gs_UserID").ToUpper)
            End If
        End If

        ' A custom filter is stored as three pipe-separated fields: shortcut text, start date, end
        ' date. Those dates are restored as typed.
        If Session("LAST_FILTER_EMP_PERFORMANCE").ToString.Contains("Custom") Then
            Dim lastFilter() As String = Session("LAST_FILTER_EMP_PERFORMANCE").ToString.Split("|")
            ' IndexOf returns -1 when no item has that text, which clears the selection.
            cmbDateShortCuts.SelectedIndex = cmbDateShortCuts.Items.IndexOf(cmbDateShortCuts.Items.FindByText(lastFilter(0)))
            txtStartDate.Text = lastFilter(1)
            txtEndDate.Text = lastFilter(2)
        Else
            cmbDateShortCuts.SelectedIndex = cmbDateShortCuts.Items.IndexOf(cmbDateShortCuts.Items.FindByText(Session("LAST_FILTER_EMP_PERFORMANCE")))
            ' For a named shortcut, the dates are recalculated through gp_selStaticDate from the
            ' selected text and then read back from fs_StartDate and fs_EndDate.
            mdlGProc.gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)
            txtStartDate.Text = fs_StartDate
            txtEndDate.Text = fs_EndDate
        End If


    End Sub

#End Region

End Class
