' Reads a user's expense-log permissions into session flags and applies them to the simple expense
' log page. It also loads per-user display settings, wires client-side script handlers and moves
' the page date forward by a week. fp_GetExpenseLogUserSecurity fills the session with mostly
' permissive defaults, then narrows them from the pipe-delimited string returned by
' gf_GetSecuritySettings when gb_SecurityOn is true. fp_SetExpenseLogUserSecurity reads those same
' session keys to enable or disable the option check boxes, so it depends on the former having run
' first in the session. fp_GetOtherSettings stores sort orders, date limits and the week start in
' the session and restores control states from a saved display string.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

    ''' <summary>
    ''' Moves the date in txtSimpleELDate forward seven days, then reloads the page data through
    ''' fp_Refresh; the text box must hold a parseable date or the implicit conversion throws.
    ''' </summary>
    Private Sub fp_NextWeek()
        Dim s As String
        Dim dd As Date
        dd = txtSimpleELDate.Text
        ' Rebuilds the date as text from its day, month and year through gf_ConvertDateToString,
        ' and DateValue parses it back, so the date that is advanced is the one in that helper's
        ' format.
        s = gf_ConvertDateToString(dd.Day, CDate(txtSimpleELDate.Text).Month, CDate(txtSimpleELDate.Text).Year)
        ' DateAdd rolls over month and year boundaries, e.g. day 28 of a 30-day month becomes day
        ' 5 of the next month.
        dd = DateAdd(DateInterval.Day, 7, DateValue(s))
        txtSimpleELDate.Text = dd
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Sets every expense-log permission flag in the session and applies the matching control
    ''' lockdowns. Defaults are written first, then overridden one bit at a time from the stored
    ''' security string. It ends the response when the user may not use the log.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean

        Dim sSecurityBits As String = String.Empty
        Dim lSecurity_Bits() As Byte
        Dim ix As Int16
        Dim iCtr As Int16

        ' Creates 45 slots, indexes 0 to 44, which covers the highest bit read below (44).
        ReDim lSecurity_Bits(44)
        ' These defaults are written before any check, so they are what a supervisor keeps, and
        ' what every user keeps when gb_SecurityOn is not true; the date adjustment,
        ' post-when-manager, self-editing-only and project-manager-only flags default to off, the
        ' rest to on.
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("giELAdjustDateBeyondSystemSettings") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True
        Session("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session("gi_ELAllowApproveMyExpenseEntries") = True
        Session("gi_ELAllowApproveOwnTime") = True
        Session("giEL_SkipEmployeeControl") = True
        Session("giEL_ApplyPConEC") = True
        Session("giEL_SelfEditingOnly") = False
        Session("gi_ELAllow_RUD_ProjMgrOnly") = False
        Session("gi_TEAllowMarkExpenseAsXtra") = True
        Session("gi_AllowEditSubmittedEL") = True

        ' Supervisor, in any letter case, leaves with the defaults above and never reads a
        ' security string.
        If (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
            Exit Function
        End If

        ' Prefilling every slot with 1 means any position the stored string does not supply counts
        ' as allowed.
        For iCtr = 0 To lSecurity_Bits.Length - 1
            lSecurity_Bits(iCtr) = CByte("1")
        Next iCtr

        sSecurityBits = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)

        'we need to replace 2 || -> |1|
        sSecurityBits = sSecurityBits.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' The triple Replace above fills empty fields with 1, and one pass is not enough for
        ' adjacent empties: "|||" becomes "|1||" after the first pass and "|1|1|" after the
        ' second. A leading pipe then causes the first and last characters to be cut, e.g.
        ' "|1|0|1|" becomes "1|0|1".
        If Left(sSecurityBits, 1) = "|" Then sSecurityBits = Mid(sSecurityBits, 2, sSecurityBits.Length - 2)

        ' Stepping by 2 reads only the characters at even positions, so each field is assumed to
        ' be one character; for "1|0|1" positions 0, 2 and 4 give bits 0, 1 and 2 the values 1, 0
        ' and 1.
        For iCtr = 0 To Len(Trim(sSecurityBits)) - 1 Step 2
            Try
                ' When more fields arrive than the array holds, ix passes 44 and the index error
                ' is swallowed here and in the next Try, so extra fields are ignored.
                lSecurity_Bits(ix) = CByte("1")
            Catch ex As Exception

            End Try

            Try
                ' A character that is not a digit fails CByte and the error is swallowed, leaving
                ' the slot at its prefilled 1.
                lSecurity_Bits(ix) = CByte(sSecurityBits.Substring(iCtr, 1))
            Catch ex As Exception

            End Try

            ix = ix + 1
        Next iCtr
        '0 = gs_UserCanUseEL_m
        '1 = gsUserCanDeleteELEntries_m
        '2 = gs_UserCanUpdateELEntries_m
        '3 = gs_UserCanEnterNewEL_m
        '4 = gs_UserCanReadAllEmpData_m
        '5 = gsPostweEntriesWhenEmpIsMng
        '6 = gs_UserCanPostEL
        '7 = gs_UserCanSeBilCol
        '8 = gsAccessWithLockPW
        '9 = gs_UserCanRem
        '10 = gs_UserCanMarkAsPaid
        '11 = gs_AccessToEmpHoldingTankAndAppExpenses
        '12 = gs_AccessToTopEval
        '13 = gs_AllowAdjustDates
        '14 = giELAdjustDateBeyondSystemSettings
        '15 = gi_ELAllowBilledEdit
        '16 = gi_AllowEditPostedPeriod
        '17 = gi_ELAccessMemo
        '18 = gi_ELAllowPrint
        '19 = gi_ELAllowDescriptionEdit
        '20 = gi_ELAllow_RUD_EmpMNGR 
        '21 = gi_ELShowSubmitoptionswhensubmitingExpense'
        '22 = gi_ELAllowApproveMyExpenseEntries'
        'gi_ELAllowApproveOwnTime = gi_ELAllowApproveMyExpenseEntries 
        '23 = giEL_SkipEmployeeControl'
        '24 = gi_SettingsShowMarkup'
        '25 = gi_SettingsShowChargeAmount'
        '26 = gi_SettingsShowCostAmount'
        '27 = gi_SettingsShowCost'
        '34 = giEL_ApplyPConEC'
        '35 = giEL_SelfEditingOnly'
        '38 = gi_ELAllow_RUD_ProjMgrOnly'

        If (Session("gb_SecurityOn") = True) Then
            'TEAccessExpenseLog
            If (lSecurity_Bits(0) = 0) Then
                Session("giAllowToUseEL") = False
            End If

            'gsUserCanDeleteELEntries
            If (lSecurity_Bits(1) = 0) Then Session("giELAllowUpdate") = False

            'gs_UserCanUpdateELEntries 
            If (lSecurity_Bits(2) = 0) Then Session("giELAllowDelete") = False

            'gs_UserCanEnterNewEL
            If (lSecurity_Bits(3) = 0) Then Session("giELAllowAddNew") = False

            'gs_UserCanReadAllEmpData
            If (lSecurity_Bits(4) = 0) Then
                ' Without the read-all-employees bit, the employee/project box is fixed to the
                ' user's own ID and the list, filter link and view-by selector are hidden or
                ' disabled.
                Session("giELReadAllEmpData") = False
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.Attributes.Add("style", "background-color: #f0f8ff !important; ")
                lstcmbEmp1.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If

            'gsPostweEntriesWhenEmpIsMng
            If (lSecurity_Bits(5) = 0) Then Session("giELPostWhenEmpIsMgr") = False

            'gs_UserCanPostEL
            If (lSecurity_Bits(6) = 0) Then Session("giELAllowPost") = False

            'gs_UserCanSeBilCol
            If (lSecurity_Bits(7) = 0) Then Session("giELAccesBillCol") = False

            'gs_UserCanRem 
            If (lSecurity_Bits(9) = 0) Then Session("giELAllowRemb") = False

            'gs_UserCanMarkAsPaid 
            If (lSecurity_Bits(10) = 0) Then Session("giELAllowMarkPaid") = False

            'gs_AccessToTopEval
            If (lSecurity_Bits(12) = 0) Then
                Session("giELAccesTopEval") = False
            End If

            'gs_AllowAdjustDates
            If (lSecurity_Bits(13) = 0) Then
                ' Both branches are set here because this flag's default is False, so a 1 must
                ' turn it on explicitly.
                Session("giELAllowAdjustDate") = False
            Else
                Session("giELAllowAdjustDate") = True
            End If

            'giELAdjustDateBeyondSystemSettings
            If (lSecurity_Bits(13) = 0) Then Session("giELAdjustDateBeyondSystemSettings") = False

            'gi_ELAllowBilledEdit
            If (lSecurity_Bits(14) = 0) Then Session("gi_ELAllowBilledEdit") = False

            'gi_AllowEditPostedPeriod
            If (lSecurity_Bits(15) = 0) Then Session("gi_ELAllowPostedEdit") = False

            'gi_ELAccessMemo
            If (lSecurity_Bits(16) = 0) Then Session("giELAllowMemo") = False

            'gi_ELAllowPrint 
            If (lSecurity_Bits(17) = 0) Then Session("giELAllowPrint") = False

            'gi_ELAllowDescriptionEdit 
            If (lSecurity_Bits(18) = 0) Then Session("gi_ELAllowDescriptionEdit") = False

            'gi_ELAllow_RUD_EmpMNGR 
            If (lSecurity_Bits(19) = 0) Then Session("gi_ELAllow_RUD_EmpMNGR") = False

            ' This runs after the bit 4 block, so a 1 here re-enables cmbViewBy and re-shows
            ' lstcmbEmp1 even when bit 4 disabled them; txtEmpProj and LnkEmpProjFilters stay
            ' locked.
            If (lSecurity_Bits(19) = 1) Then
                Session("gi_ELAllow_RUD_EmpMNGR") = True
                cmbViewBy.Enabled = True
                lstcmbEmp1.Visible = True
            End If

            'gi_ELShowSubmitoptionswhensubmitingExpense
            If (lSecurity_Bits(20) = 0) Then Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False

            'gi_ELAllowApproveMyExpenseEntries 
            If (lSecurity_Bits(21) = 0) Then Session("gi_ELAllowApproveMyExpenseEntries") = False
            ' Approving one's own time follows the expense approval flag rather than a bit of its
            ' own.
            Session("gi_ELAllowApproveOwnTime") = Session("gi_ELAllowApproveMyExpenseEntries")

            'giEL_SkipEmployeeControl
            If (TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE") Then
                Session("giEL_SkipEmployeeControl") = True
            Else
                ' For the BAS and LITE product flavors the flag is forced on; otherwise CBool
                ' turns any non-zero digit into True.
                Session("giEL_SkipEmployeeControl") = CBool(lSecurity_Bits(22))
            End If

            'gi_SettingsShowMarkup
            If (lSecurity_Bits(24) = 1) Then
                ' The checks from here on test for exactly 1, while the earlier ones test for 0,
                ' so a stored digit such as 2 leaves the earlier flags on but turns these off.
                Session("gi_ELShowMarkup") = True
            Else
                Session("gi_ELShowMarkup") = False
            End If

            'gi_SettingsShowChargeAmount
            If (lSecurity_Bits(25) = 1) Then
                Session("gi_ELShowChargeAmount") = True
            Else
                Session("gi_ELShowChargeAmount") = False
            End If

            'gi_SettingsShowCostAmount
            If (lSecurity_Bits(26) = 1) Then
                Session("gi_ELShowCostAmount") = True
            Else
                Session("gi_ELShowCostAmount") = False
            End If

            'gi_SettingsShowCost
            If (lSecurity_Bits(27) = 1) Then
                Session("gi_ELShowCost") = True
            Else
                Session("gi_ELShowCost") = False
            End If

            'giEL_ApplyPConEC
            If (lSecurity_Bits(34) = 1) Then
                Session("giEL_ApplyPConEC") = True
            Else
                Session("giEL_ApplyPConEC") = False
            End If

            'giEL_SelfEditingOnly
            If (lSecurity_Bits(35) = 1) Then
                Session("giEL_SelfEditingOnly") = True
            Else
                Session("giEL_SelfEditingOnly") = False
            End If

            'gi_ELAllow_RUD_ProjMgrOnly
            If (lSecurity_Bits(38) = 1) Then
                Session("gi_ELAllow_RUD_ProjMgrOnly") = True
            Else
                Session("gi_ELAllow_RUD_ProjMgrOnly") = False
            End If

            'gi_TEAllowMarkExpenseAsXtra
            If (lSecurity_Bits(42) = 1) Then
                Session("gi_TEAllowMarkExpenseAsXtra") = True
            Else
                Session("gi_TEAllowMarkExpenseAsXtra") = False
            End If

            'gi_AllowEditSubmittedEL 
            If (lSecurity_Bits(44) = 0) Then Session("gi_AllowEditSubmittedEL") = False

            ' Response.End stops the request after the permission message, so nothing further on
            ' the page runs for a user without expense-log access; this applies only when security
            ' is on.
            If (Session("giAllowToUseEL") = False) Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

        End If

    End Function

    ''' <summary>
    ''' Enables or disables the approved, billable, reimbursable, paid and extra check boxes from
    ''' the session flags. When security is off they keep their markup state.
    ''' </summary>
    Private Sub fp_SetExpenseLogUserSecurity()

        If (Session("gb_SecurityOn") = True) Then
            'gs_UserCanPostEL
            If (Session("giELAllowPost") = False) Then
                chkApproved.Enabled = False
            Else
                chkApproved.Enabled = True
            End If

            'gs_UserCanSeBilCol
            If (Session("giELAccesBillCol") = False) Then
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If
            'gs_UserCanRem 
            If (Session("giELAllowRemb") = False) Then
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If
            'gs_UserCanMarkAsPaid 
            If (Session("giELAllowMarkPaid") = False) Then
                chkPaid.Enabled = False
            Else
                chkPaid.Enabled = True
            End If
            'gi_TEAllowMarkExpenseAsXtra
            If (Session("gi_TEAllowMarkExpenseAsXtra") = False) Then
                chkELXtra.Enabled = False
            Else
                chkELXtra.Enabled = True
            End If

            ' Sends six flags to the client as "True"/"False" text joined by pipes, in the order
            ' memo, billing column, reimburse, mark paid, posted edit, post; script reading the
            ' hidden field depends on that order.
            hdnSELOPtionalPanelSecurity.Value = Session("giELAllowMemo") & "|" & Session("giELAccesBillCol") & "|" & Session("giELAllowRemb") & "|" & Session("giELAllowMarkPaid") & "|" & Session("gi_ELAllowPostedEdit") & "|" & Session("giELAllowPost")
        End If

    End Sub


    ''' <summary>
    ''' Loads sort fields, date limits, week start and saved display choices into the session and
    ''' page controls. On Error Resume Next means a failing line, such as a bad conversion or a
    ''' missing array element, is skipped and the rest still runs.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        On Error Resume Next
        Dim s As String
        Dim sUser As String
        Dim sar_SettingList() As String

        'Expense Log related code
        sUser = UCase(Session("gs_UserID"))

        ' The grid sort setting is keyed by "EL" plus the user ID, while the list sort settings
        ' below use the bare user ID.
        s = gf_GetSettings(Session("cnGlobal"), "EL_GRID_SORTFLD", "ELDate", True, "EL" & sUser)
        ' The trailing space lets further query text be appended after the sort field.
        Session("EL_OrderByEL") = "ORDER BY " & s & " "

        'Expense Log related settings
        Session("EL_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_EMP_SORTFLD", "EmployeeID", True, sUser)
        Session("EL_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_PROJ_SORTFLD", "ProjectID", True, sUser)
        Session("EL_ExpenseListSortField") = gf_GetSettings(Session("cnGlobal"), "EXPENSE_SORTFLD", "ExpID", True, sUser)
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, sUser))
        Session("RBAddNewModeEE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_EE", "False", True, sUser))

        'Timecard user control related setting - used in JS function OpenHrsToDate(ByVal nColIdx As Integer)
        System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        '1 defaultc check boxes for evaluate BT, ST, OT for hrs to date calulations. 0 they are not changed during tehrs to date calculations
        s = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        ' The fallback is "-1", so when the setting is absent billable-only evaluation is on; only
        ' a stored "0" turns it off.
        If s = "0" Then
            'evaluate billable hours only = not
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        Else 'evaluate billable hours only
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = True
        End If

        ' Both limits fall back to 365 days backward and forward and are stored as the raw setting
        ' text.
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")
        ' DayNames(0) is the current culture's name for Sunday, used when no week start day is
        ' stored.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        'Added to gather setting information as to whether to show weekends or not
        chkShowWeekends.Checked = CBool(gf_GetSettings(Session("cnGlobal"), "SEL_SHOW_WEEKENDS", "1", True, Session("gs_UserID").ToUpper))

        s = gf_GetSettings(Session("cnGlobal"), "SEL_DisplaySettings", "0", True, sUser)
        ' The saved string separates fields with " .| "; the fallback "0" gives a single element,
        ' so the block below is skipped and the controls keep their markup state.
        sar_SettingList = Split(s, " .| ")
        If UBound(sar_SettingList) > 2 Then
            cmbViewBy.SelectedIndex = CInt(sar_SettingList(0))
            chkFilters.Checked = CBool(sar_SettingList(5))
            If UBound(sar_SettingList) > 5 Then
                chkShowMemo.Checked = CBool(sar_SettingList(6))
            End If
            If UBound(sar_SettingList) > 6 Then
                chkMatchByName.Checked = CBool(sar_SettingList(7))
            End If
            If UBound(sar_SettingList) > 7 Then
                ' Field 8 set to "0" selects units and sets txtShowAmount to 0; any other value
                ' selects amount and sets it to -1.
                If (sar_SettingList(8) = "0") Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = 0
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = -1
                End If
            End If
            ' A length above 13 means at least 14 elements, so index 13 exists.
            If sar_SettingList.Length > 13 Then
                ddApplyFilters.SelectedIndex = CInt(sar_SettingList(13))
            End If
        End If

        ' A system-wide setting, not per user, with False as its fallback.
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))

    End Sub

    ''' <summary>
    ''' Attaches client-side script handlers and initial visibility to the page's controls.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false')")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        'remove any onclick event in case refresh button was just clicked 
        lnkSave.Attributes.Remove("onclick")
        lnkSave.Attributes.Add("onclick", "javascript:return DisableSave();")

        txtMemo.Attributes.Add("onchange", "javascript:txtMemoOnChangeEL(this);")
        txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnFocus(this);")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);txtMemoOnBlur(this);")
        txtMemo.Attributes.Add("onkeyup", "javascript:CloseFloatingMemoBoxKeyUp(this,event);")


        ' All five option check boxes share one handler, which receives the clicked box as its
        ' argument.
        chkReimb.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkPaid.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkBillable.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkApproved.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkCostIncludesPurchaseTax.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/simple_expense_log.htm','false')")

        ' With print permission lnkPrintEL2 gets the print handler; without it lnkPrint is
        ' disabled.
        If (Session("giELAllowPrint") = True) Then
            lnkPrintEL2.Attributes.Add("onclick", "javascript:return PrintELReport('SimpleEL')")
        Else
            lnkPrint.Enabled = False
        End If

        optAmount.Attributes.Add("onClick", "javascript:return ShowHideUnitCost('amount')")
        optUnits.Attributes.Add("onClick", "javascript:return ShowHideUnitCost('units')")

        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        ' display:none removes the attach link from the layout, whereas the workflow link below
        ' uses visibility:hidden and keeps its space.
        lnkAttachFiles.Style.Item("display") = "none"

        lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(1);return false;")
        lnkWorkFlow.Style.Item("visibility") = "hidden"

    End Sub
    ''' <summary>
    ''' Only the AddELRow command argument is acted on; any other row command is ignored.
    ''' </summary>
    Private Sub gridELSimple_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles gridELSimple.RowCommand
        If e.CommandArgument = "AddELRow" Then
            fp_AddNewRow2()
        End If

    End Sub
End Class
