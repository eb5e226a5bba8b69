' Builds SQL fragments for time-entry queries, restores a user's saved page layout into the
' time-entry form, and turns stored security strings into per-session permission flags.
' fp_GetTimeCardUserSecurity writes flags such as giTERUDNUrTEs and gi_TEAllow_RUD_EmpMNGR into
' Session. fp_GetLastUserInfo reads those same flags to decide which search boxes to fill and
' lock, so it relies on them being set first. fp_NavigateToHome removes most of those flags again
' when no other time-entry form is marked loaded. The SUBMIT select part and
' ff_GetTESubmittalWorkflow are designed to be concatenated, because the join supplies the closing
' parenthesis that the select part leaves open. Database access goes through the OleDbConnection
' kept in Session("cnGlobal").
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.Security
Imports System.io
Imports System.Web.Mail
Imports System.web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Math
Imports System.Configuration.ConfigurationSettings
Imports System.Configuration.ConfigurationManager
Imports System.Text.RegularExpressions
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns a SELECT ... FROM prefix for the requested purpose; the caller appends the rest of
    ''' the query. Any purpose not listed returns an empty string.
    ''' </summary>
    Private Function ff_GetSelectQueryPart(ByVal pSelectStatementFor As String) As String
        Dim ls_SelectQueryPart As String = ""
        ' ToUpper makes the purpose match case-insensitive, so "Load" and "LOAD" give the same
        ' text.
        Select Case pSelectStatementFor.ToUpper
            ' LOAD is the only variant without VendorBillID and TransactionInvNum, so its rows
            ' have two fewer columns than the other three.
            Case "LOAD"
                ls_SelectQueryPart = "SELECT TEID, TEDate, TimeEntry.ProjectID, TimeEntry.EmployeeID, ActivityID, aHours, TEHours, " _
             & "TEDescription, TimeEntry.ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,CreatedOn,TransactionID,ApprovalStatus " _
             & "FROM TimeEntry INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID "
            ' A blank TransactionInvNum is selected so the column list lines up with
            ' TIMEENTRYDETAILS without joining TransactionTable.
            Case "REFRESH"
                'view by employee or project *** SECURITY ***
                ls_SelectQueryPart = "SELECT TEID, TEDate, TimeEntry.ProjectID, TimeEntry.EmployeeID, ActivityID, aHours, TEHours, " _
              & "TEDescription, TimeEntry.ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,VendorBillID,CreatedOn," _
              & "'' AS [TransactionInvNum],TransactionID,ApprovalStatus  " _
              & "FROM TimeEntry INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID "
            Case "SUBMIT"
                'view by employee or project *** SECURITY ***
                ls_SelectQueryPart = " SELECT TEID, TEDate, TimeEntry.ProjectID, TimeEntry.EmployeeID, ActivityID, aHours, TEHours, " _
              & "TEDescription, TimeEntry.ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,VendorBillID,CreatedOn," _
              & "'' AS [TransactionInvNum],TransactionID,ApprovalStatus "
                ' The FROM clause opens two parentheses and closes only one. The remaining one is
                ' closed by the final ")" of ff_GetTESubmittalWorkflow, so this text is only valid
                ' with that join appended.
                ls_SelectQueryPart = ls_SelectQueryPart _
                        & " FROM (( TimeEntry " _
                        & " INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID ) "
            ' Inner-joins TransactionTable, so only entries whose TransactionID matches a
            ' transaction row are returned.
            Case "TIMEENTRYDETAILS"
                ls_SelectQueryPart = "SELECT TimeEntry.TEID, TimeEntry.TEDate, TimeEntry.ProjectID," _
            & "TimeEntry.EmployeeID,TimeEntry.ActivityID, TimeEntry.aHours, TimeEntry.TEHours, TimeEntry.TEDescription, " _
            & "TimeEntry.ProjectName, TimeEntry.TEBill, TimeEntry.TEPosted, TimeEntry.TEBillStatus, TimeEntry.TEMemoExists, " _
            & "TimeEntry.VendorBillID,TimeEntry.CreatedOn, TransactionTable.TransactionInvNum AS [TransactionInvNum], " _
            & "TransactionTable.TransactionID,TimeEntry.ApprovalStatus  AS [ApprovalStatus]" 'Added for Time Approval Enhancement
                ls_SelectQueryPart = ls_SelectQueryPart _
        & " FROM (TimeEntry INNER JOIN Project ON TimeEntry.ProjectID=Project.ProjectID) " _
        & " INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID "
        End Select
        'view by employee or project *** SECURITY ***

        Return ls_SelectQueryPart

    End Function

    ''' <summary>
    ''' Builds an INNER JOIN that keeps only the time entries whose most recent workflow row passes
    ''' the filter. The inner GROUP BY finds the latest LastUpdated for each LinkedRecordID and
    ''' WorkFlowType, and joining back retrieves those rows. Ties on LastUpdated can return more
    ''' than one row per entry.
    ''' </summary>
    Private Function ff_GetTESubmittalWorkflow() As String
        Dim ls_Join As String = ""
        ls_Join = " INNER JOIN "
        ls_Join = ls_Join & " (SELECT WorkFlow.LinkedRecordID, "
        ls_Join = ls_Join & " Workflow.WorkFlowType "
        ls_Join = ls_Join & " FROM WorkFlow "
        ls_Join = ls_Join & " INNER JOIN"
        ls_Join = ls_Join & " (SELECT WorkFlow.LinkedRecordID, "
        ls_Join = ls_Join & " WorkFlow.WorkFlowType, "
        ls_Join = ls_Join & " MAX(WorkFlow.LastUpdated) AS MaxOfLastUpdated "
        ls_Join = ls_Join & " FROM WorkFlow "
        ls_Join = ls_Join & " GROUP BY WorkFlow.LinkedRecordID, "
        ls_Join = ls_Join & " WorkFlow.WorkFlowType) LastWFItems ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID "
        ls_Join = ls_Join & " AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType "
        ls_Join = ls_Join & " AND WorkFlow.LastUpdated = LastWFItems.MaxofLastUpdated) "
        ' The EntryType and WorkFlowAction filters are applied after the latest row is picked. An
        ' entry whose newest row has another action is therefore dropped, even if an older row had
        ' action 1 or 3.
        ls_Join = ls_Join & " WHERE(WorkFlow.EntryType = 8) "
        ls_Join = ls_Join & " AND (WorkFlow.WorkFlowAction=1 "
        ls_Join = ls_Join & " OR WorkFlow.WorkFlowAction=3)) WorkFlow ON  "
        ' Any provider value other than "SQL" (compared case-insensitively) takes the Access
        ' branch. SQL Server casts TEID to text for the comparison. Access instead wraps
        ' LinkedRecordID in braces before comparing. Both branches end with the ")" that closes
        ' the SUBMIT FROM clause.
        If UCase(Session("gs_DataProvider")) = "SQL" Then 'if they are using SQL server
            ls_Join = ls_Join & " WorkFlow.LinkedRecordID = CAST(TimeEntry.TEID AS Varchar(255)) ) "

        Else 'MS Access
            ls_Join = ls_Join & " ('{' + WorkFlow.LinkedRecordID + '}') = TimeEntry.TEID )"
        End If
        Return ls_Join
    End Function

    ''' <summary>
    ''' Releases the cached tables, clears form state, saves display settings and asks the browser
    ''' to navigate away. The server does not redirect by itself; navigation happens only when the
    ''' registered script runs on the client.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        f_dt = Nothing
        fdt_Emp = Nothing
        fdt_Proj = Nothing
        fdt_Activity = Nothing
        fdt_Vendor = Nothing

        'clean up 

        If Session("IS_FRMTC2_LOADED") Is Nothing And Session("IS_FRMST_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
            'user is leaving the time entry forms so we empty out any security settings
            Session.Remove("giTEAllowUpdate")
            ' The permission flags are dropped only when none of the other time-entry forms is
            ' flagged as loaded, because those forms still read the same session keys.
            Session.Remove("giTEAllowDelete")
            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")
            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")
            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")
            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("HideTaxFieldforTE")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")
            Session.Remove("gi_TEAllow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")
            Session.Remove("giAllowEditSubmittedTE")
        End If
        ' The focus ID is removed on every exit, whether or not the permission flags are kept.
        Session.Remove("gs_TC1FocusID")
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMTC1_LOADED") 'to force page reload via Javascript upon cancel
        ' The script block runs only after this response reaches the browser, so any server code
        ' that follows still executes.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>") 'avod-6136
    End Sub
    '*****************************************************************************
    'Procedure:        fp_GetLastUserInfo
    'Purpose:          Get last user info for this user 
    '                       and populate on the form
    '*****************************************************************************
    Private Sub fp_GetLastUserInfo()
        '01/22/04    fix for invalid date format error
        On Error Resume Next

        ' The settings are a comma-separated list read by position: 0 view-by index, 1 employee or
        ' project ID, 2 period index, 3 include date, 6 rows index, 7 filters, 9 to 11 checkboxes,
        ' 12 apply-filters index, 13 and 14 custom dates. Positions 4, 5 and 8 are not read.
        ' Because of On Error Resume Next, a bad value just skips its statement and the remaining
        ' fields are still restored.
        Dim al_DisplaySettings() As String 'array to hold last user info
        Dim ls_DisplaySettings As String 'holds last user setings 
        Dim UID As String
        Dim ls_EmpStatus As String

        UID = UCase(Session("gs_UserID"))

        Dim l_conn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        ' "0" is passed as the default, so a user with no saved settings gets a one-item array.
        ls_DisplaySettings = mdlGProc.gf_GetSettings(l_conn, CType("TCSV_DisplaySettings", String), CType("0", String), CType(True, Boolean), UID)
        al_DisplaySettings = Split(ls_DisplaySettings, ",")
        ' UBound > 2 requires at least four items. For example, "1,P100,2,x" has UBound 3 and is
        ' restored, while the default "0" has UBound 0 and falls to the Else branch, which only
        ' sets today's date.
        If UBound(al_DisplaySettings, 1) > 2 Then
            ' The combo items are relabelled with the custom labels before the saved index is
            ' selected.
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")
            cmbViewBy.Items(2).Text = Session("VNDRCustonLabel")
            cmbViewBy.SelectedIndex = CInt(al_DisplaySettings(0)) 'view by value
            'chane according to selection
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
                lblEmpProj2.Text = (Session("gs_Project_CusLabels_0") & ":")
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                lblEmpProj.Text = Session("gs_Project_CusLabels_0")
                lblEmpProj2.Text = (Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":")
            Else
                lblEmpProj.Text = Session("VNDRCustonLabel")
                lblEmpProj2.Text = (Session("gs_Project_CusLabels_0") & ":")
            End If

            ' The saved ID is restored here only when giTERUDNUrTEs is true. Otherwise the
            ' restricted-user block below decides what goes into the box.
            If Session("giTERUDNUrTEs") = False Then
            Else
                txtEmpProj.Text = mdlTimeExpense.gf_ValidateLastUserInfo(al_DisplaySettings(1), cmbViewBy.SelectedIndex, False)
            End If

            'Disable a control for employee
            If Session("gs_UserID") <> "" And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                If Session("giTERUDNUrTEs") = False Then
                    If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Else
                        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                            txtEmpProj.Text = mdlTimeExpense.gf_ValidateLastUserInfo(Session("gs_UserID"), cmbViewBy.SelectedIndex, False)
                            'Blank for vendor view by
                            '113643 - A Vendor User cannot see employee time when in Express view.
                            If cmbViewBy.SelectedIndex = 0 And Session("gs_IsLoggedInUserVendor") = True Then
                                txtEmpProj.Text = ""
                            ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                                txtEmpProj.Text = ""
                            End If

                            txtEmpProj.ReadOnly = True
                            txtEmpProj2.ReadOnly = False

                        Else
                            txtEmpProj.Text = mdlTimeExpense.gf_ValidateLastUserInfo(al_DisplaySettings(1), cmbViewBy.SelectedIndex, False)
                            txtEmpProj2.ReadOnly = True
                            txtEmpProj.ReadOnly = False
                        End If
                    End If
                Else
                    txtEmpProj.Text = mdlTimeExpense.gf_ValidateLastUserInfo(al_DisplaySettings(1), cmbViewBy.SelectedIndex, False)
                End If
            End If


            ' In project view, the saved project is looked up. Appending "" turns a Nothing result
            ' into an empty string, and a missing project or a status of "MAIN" clears the box.
            ' Single quotes in the ID are doubled so they stay inside the SQL literal.
            If cmbViewBy.SelectedIndex = 1 And al_DisplaySettings(1) <> "" Then
                ls_EmpStatus = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID = '" & al_DisplaySettings(1).Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & ""
                If ls_EmpStatus = "" Or ls_EmpStatus.ToUpper = "MAIN" Then
                    txtEmpProj.Text = ""
                End If
            End If

            '4 COMBO BOXES **************
            cmbPeriod.SelectedIndex = CInt(al_DisplaySettings(2))

            ' A saved include date that is not a valid date is replaced with today, built by
            ' gf_ConvertDateToString from the day, month and year parts.
            If IsDate(al_DisplaySettings(3)) Then
                txtPeriodIncludeDate.Text = al_DisplaySettings(3)
            Else
                txtPeriodIncludeDate.Text = gf_ConvertDateToString(CStr(Now.Date.Day), CStr(Now.Date.Month), CStr(Now.Date.Year))
            End If

            ddRows.SelectedIndex = CInt(al_DisplaySettings(6))
            chkFilters.Checked = CBool(al_DisplaySettings(7))
            ' Positions 9 to 11 exist only in longer saved lists; shorter lists leave those three
            ' boxes unchecked.
            If UBound(al_DisplaySettings, 1) > 8 Then
                chkShowTotals.Checked = CBool(al_DisplaySettings(9))
                chkSetStartTime.Checked = CBool(al_DisplaySettings(10))
                chkShowControlHours.Checked = CBool(al_DisplaySettings(11))
            Else
                chkShowTotals.Checked = False
                chkSetStartTime.Checked = False
                chkShowControlHours.Checked = False
            End If

            'Added for TC3
            If al_DisplaySettings.Length > 12 Then
                ' Restored only when the list has at least 13 items, so older shorter lists keep
                ' the control's current selection.
                ddApplyFilters.SelectedIndex = CInt(al_DisplaySettings(12))
            End If

            ' The from and to dates are restored only when the restored period is "Custom". Other
            ' periods ignore positions 13 and 14 even if they are present.
            If cmbPeriod.SelectedValue = "Custom" Then
                If al_DisplaySettings.Length > 13 Then
                    txtDateFrom.Text = al_DisplaySettings(13)
                End If

                If al_DisplaySettings.Length > 14 Then
                    txtDateTo.Text = al_DisplaySettings(14)
                End If
            End If

        Else

            ' Without enough saved settings, only the include date is set, to today.
            txtPeriodIncludeDate.Text = gf_ConvertDateToString(CStr(Now.Date.Day), CStr(Now.Date.Month), CStr(Now.Date.Year))

        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Custom field 1 is shown only when the session flag is the string "True". Its label is
    ''' replaced only when a non-empty caption exists, otherwise the markup label stays. The six
    ''' Other fields are shown unconditionally.
    ''' </summary>
    Private Sub fp_ControlStylesforMAC()
        If Session("HasCustomField1") = "True" Then
            lblTEOther1.Visible = True
            txtTEOther1.Visible = True
            If Session("LabelCustomField1") <> "" Then
                lblTEOther1.Text = Session("LabelCustomField1")
            End If
        Else
            lblTEOther1.Visible = False
            txtTEOther1.Visible = False
        End If
        lblOther1.Visible = True
        txtOther1.Visible = True
        lblOther2.Visible = True
        txtOther2.Visible = True
        lblOther3.Visible = True
        txtOther3.Visible = True
        lblOther4.Visible = True
        txtOther4.Visible = True
        lblOther5.Visible = True
        txtOther5.Visible = True
        lblOther6.Visible = True
        txtOther6.Visible = True

    End Sub

    'Added for getting the user security info for TimeEntry.
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        ' Every flag starts at a default, most of them permissive, and SUPERVISOR keeps those
        ' defaults. For other users, the module 8 security string is parsed into 45 byte slots.
        ' When security is on, a 0 in a slot revokes a default-on flag and a 1 enables a
        ' default-off one. After that, a denied user has the response ended, and the module 31
        ' string can switch off project control.
        Dim licModuleSecurityArray() As Byte
        Dim modSecurityArray() As Byte
        Dim ls_Group As String = ""
        Dim l_UBound As Short
        Dim li_pos As Short

        ' ReDim (44) gives 45 elements, indices 0 to 44, which matches the highest slot read
        ' below.
        ReDim modSecurityArray(44)

        ' so we do not allow access deny (in therory should cause runtime errors )
        ' if licence does not have module we do not allow to use it ( should nto be using it any way )
        Session("giAllowToUseTC") = True
        Session("Module_AllowToUse_SV_Only") = True
        Session("Module_AllowToUse_STC_Only") = True

        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True

        Session("giAllowBN_NB") = True

        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True

        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("giTEAllowBatchChange") = True

        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True 'this was being set to false somwhere somehow but it should be true by default 


        Session("gi_TEShowClassification") = True
        Session("giTE_SkipEmployeeControl") = True
        Session("fbAllowCopyPate") = True

        ' These flags start off and are turned on only by a 1 in their slot.
        Session("gi_TEHideCostRate") = False
        Session("gi_TEShowCustom_1") = True
        Session("gi_TEShowCustom_2") = True
        Session("gi_TEShowCustom_3") = True
        Session("gi_TEShowCustom_4") = True
        Session("gi_TEShowCustom_5") = True
        Session("gi_TEShowCustom_6") = True
        Session("gi_TEAllowMarkTimeAsXtra") = True

        Session("giTE_ApplyPConEC") = False
        Session("giTE_SelfEditingOnly") = False
        '07/02/2012   *  Available for Login ClassTE_HideIncAcct
        ViewState("giTE_HideIncomeAccount") = False
        ' These two account-hiding flags live in ViewState, so they belong to this page rather
        ' than to the whole session.
        ViewState("giTE_HideExpenseAccount") = False
        Session("gi_TEAllow_RUD_ProjMgrOnly") = False
        Session("giAllowClassificationTE") = True

        Session("giAllowEditSubmittedTE") = True

        ' SUPERVISOR returns here with every default in place, which also skips the access check
        ' and the project-control string.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If

        'fill with 1s
        For l_UBound = 0 To modSecurityArray.Length - 1
            ' Every slot starts as 1, so a slot the string does not cover grants its permission.
            modSecurityArray(l_UBound) = CByte("1")
        Next l_UBound


        ls_Group = mdlGProc.gf_GetSecuritySettings(8, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)

        ' Empty fields between bars count as 1. One pass over "|||" gives "|1||" because matches
        ' do not overlap, and a second pass gives "|1|1|". That is why the Replace is repeated.
        ls_Group = ls_Group.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Mid drops both the first and the last character, so "|1|0|1|" becomes "1|0|1". This
        ' assumes the string also ends with a bar.
        If Left(ls_Group, 1) = "|" Then
            ls_Group = Mid(ls_Group, 2, ls_Group.Length - 2)
        End If

        ' Stepping by 2 reads only the digit characters, so each value must be one character. For
        ' "1|0|1", slots 0, 1 and 2 become 1, 0 and 1. li_pos starts at its default of 0.
        For l_UBound = 0 To Len(Trim(ls_Group)) - 1 Step 2
            Try
                ' Resetting the slot to 1 first means a character that CByte rejects leaves the
                ' slot at 1. Positions beyond 44 throw, and the empty Catch ignores them.
                modSecurityArray(CInt(li_pos)) = CByte("1")
            Catch
            End Try

            Try
                modSecurityArray(CInt(li_pos)) = CByte(ls_Group.Substring(l_UBound, 1))
            Catch
            End Try

            li_pos = CShort(li_pos + 1)


        Next l_UBound

        'security is ON
        If Session("gb_SecurityOn") = CBool(True) Then
            'security permissions for time entry form
            '/--------------------------------------------------------------------------/
            'reset access rights to app
            If modSecurityArray(0) = 0 Then
                Session("giAllowToUseTC") = False
            End If
            If modSecurityArray(1) = 0 Then
                Session("giTEAllowUpdate") = False
            End If
            If modSecurityArray(2) = 0 Then
                Session("giTEAllowDelete") = False
            End If
            If modSecurityArray(3) = 0 Then
                Session("giTEAllowAddNew") = False
            End If
            If modSecurityArray(4) = 0 Then
                Session("giTERUDNUrTEs") = False
            End If
            If modSecurityArray(6) = 0 Then
                Session("giAllowToApproveTEs") = False
            End If
            If modSecurityArray(7) = 0 Then
                Session("giAllowBN_NB") = False
            End If
            If modSecurityArray(8) = 0 Then
                Session("giTEAllowBatchChange") = False
            End If
            If modSecurityArray(9) = 0 Then
                Session("giTEAccesTopEval") = False
            End If
            If modSecurityArray(10) = 0 Then
                Session("giTEAllowPrint") = False
            End If

            If modSecurityArray(11) = 0 Then
                Session("fbAllowCopyPate") = False
            End If
            If modSecurityArray(12) = 0 Then
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If

            'added the gi_TEAllowBilledEdit flag
            If modSecurityArray(13) = 0 Then
                Session("gi_TEAllowBilledEdit") = False
            End If
            If modSecurityArray(14) = 0 Then
                Session("giTEAllowMemo") = False
            End If
            If modSecurityArray(15) = 0 Then
                Session("gi_TEShowBill_CostRates") = False
            End If
            If modSecurityArray(16) = 0 Then
                Session("gi_TEAllowPostedEdit") = False
            End If
            If modSecurityArray(17) = 0 Then
                Session("gi_TEAllowDescriptionEdit") = False
            End If
            If modSecurityArray(18) = 0 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If
            If modSecurityArray(19) = 0 Then
                Session("gi_TEAllow_OT") = False
            End If
            If modSecurityArray(20) = 0 Then
                Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            End If
            '07/25/2007 Added for TC2 project
            If modSecurityArray(21) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If
            If modSecurityArray(26) = 1 Then
                Session("gi_TEHideCostRate") = True
            End If
            If modSecurityArray(27) = 0 Then
                Session("gi_TEShowClassification") = False
            End If
            If modSecurityArray(28) = 0 Then 'activity 
                Session("gi_TEShowCustom_1") = False
            End If
            If modSecurityArray(29) = 0 Then 'state 
                Session("gi_TEShowCustom_2") = False
            End If
            If modSecurityArray(30) = 0 Then
                Session("gi_TEShowCustom_3") = False
            End If
            If modSecurityArray(31) = 0 Then
                Session("Module_AllowToUse_SV_Only") = False
            End If
            If modSecurityArray(32) = 0 Then
                Session("Module_AllowToUse_STC_Only") = False
            End If
            'Added to control to view
            If modSecurityArray(34) = 1 Then
                Session("giTE_ApplyPConEC") = True
            End If

            If modSecurityArray(35) = 1 Then
                Session("giTE_SelfEditingOnly") = True
            End If
            '07/02/2012   *  Available for Login ClassTE_HideIncAcct
            If modSecurityArray(36) = 1 Then
                ViewState("giTE_HideIncomeAccount") = True
            End If
            If modSecurityArray(37) = 1 Then
                ViewState("giTE_HideExpenseAccount") = True
            End If

            If modSecurityArray(38) = 1 Then
                Session("gi_TEAllow_RUD_ProjMgrOnly") = True
            End If

            If modSecurityArray(39) = 0 Then
                Session("gi_TEShowCustom_4") = False
            End If

            If modSecurityArray(40) = 0 Then
                Session("gi_TEShowCustom_5") = False
            End If

            If modSecurityArray(41) = 0 Then
                Session("gi_TEShowCustom_6") = False
            End If

            If modSecurityArray(42) = 0 Then
                Session("gi_TEAllowMarkTimeAsXtra") = False
            End If
            '08/08/2012 Maintenance release added again security
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(modSecurityArray(22))
            End If
            'Added for allowing change classification for time entry
            If modSecurityArray(43) = 0 Then
                Session("giAllowClassificationTE") = False
            End If

            If modSecurityArray(44) = 0 Then
                Session("giAllowEditSubmittedTE") = False
            End If

        End If

        ' This check runs whether security is on or off. Response.End stops the request, so
        ' nothing after this runs for a denied user.
        If Session("giAllowToUseTC") = CBool(False) OrElse Session("Module_AllowToUse_SV_Only") = CBool(False) Then
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
            'adding end here since response.write is not blocking any code
        End If

        ' The module 31 string is parsed the same way into five slots that start as 1.
        ReDim licModuleSecurityArray(4)
        'fill with 1s
        For l_UBound = 0 To licModuleSecurityArray.Length - 1
            licModuleSecurityArray(l_UBound) = CByte("1")
        Next l_UBound


        ls_Group = mdlGProc.gf_GetSecuritySettings(31, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)

        ls_Group = ls_Group.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If Left(ls_Group, 1) = "|" Then
            ls_Group = Mid(ls_Group, 2, ls_Group.Length - 2)
        End If

        ' li_pos is reset because it still holds the count from the first parse.
        li_pos = 0

        For l_UBound = 0 To Len(Trim(ls_Group)) - 1 Step 2
            Try
                licModuleSecurityArray(CInt(li_pos)) = CByte("1")
            Catch
            End Try

            Try
                licModuleSecurityArray(CInt(li_pos)) = CByte(ls_Group.Substring(l_UBound, 1))
            Catch
            End Try

            li_pos = CShort(li_pos + 1)
        Next l_UBound

        'project control permissions


        If licModuleSecurityArray(0) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If
        If licModuleSecurityArray(1) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If


    End Sub


End Class
