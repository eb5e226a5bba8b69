' Loads a user's time-card permissions and display preferences into session state and wires the
' simple time-entry page's controls to client-side script. fp_GetTimeCardUserSecurity first sets
' every permission to a default. It then parses two pipe-delimited flag strings, clears or sets
' permissions from them, and ends the response when time-card use is denied. fp_GetOtherSettings
' copies stored settings into session keys and restores checkbox and list state.
' fp_ControlAttributes reads giTEAllowPrint, so it depends on the security method having run
' first; the row-command handler passes "AddTERow" commands to fp_AddNewRow2.
Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.Page
Imports System.Net.Mail
Imports System.Globalization
Partial Public Class TimeExpense_SimpleTE
  Inherits System.Web.UI.Page

  ' gets the security settings for time card
  Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
    ' i is the read position in the flag string and Iand1 the write position in the flag array.
    Dim i, Iand1 As Short
    Dim sSecurityFlags As String = String.Empty
    ' There are 45 slots (indices 0 to 44), one per flag position; a slot the string never
    ' supplies keeps 1, meaning allowed.
    Dim sEncrArray() As Byte = New Byte(44) {}              ' encrypted byte array
    Dim sEncrArray1() As Byte = New Byte(4) {}
    ' Most permissions default to allowed. The four set False below are restrictions that are
    ' turned on only by an explicit flag value of 1.
    Session("giAllowToUseTC") = True ' General Security for TimeCard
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
    Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
    Session("giTE_SkipEmployeeControl") = True
    ' Copy/paste is kept in ViewState, so it belongs to this page rather than to the whole
    ' session.
    ViewState("giTE_AllowCopyPaste") = True
    Session("giTE_ApplyPConEC") = False
    Session("giTE_SelfEditingOnly") = False
    ' RUD of TEs belonging to Projects Manager is under a separate check box 
    Session("gi_TEAllow_RUD_ProjMgrOnly") = False
    Session("giAllowEditSubmittedTE") = True

    ' performance mod for supervisor having no access to time & expense
    If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Return

    ' Pre-filling every slot with 1 makes a flag missing from a short string count as allowed; the
    ' string "1" converts to the byte 1.
    For i = 0 To sEncrArray.Length - 1
      sEncrArray(i) = "1"
    Next
    sSecurityFlags = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
    ' One Replace pass rewrites non-overlapping "||" pairs, so runs of empty fields need repeated
    ' passes, as in "|||" becoming "|1||" and then "|1|1|". Empty fields therefore read as 1.
    sSecurityFlags = sSecurityFlags.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
    ' A leading pipe is assumed to come with a trailing one, and Mid drops both, so "|1|0|"
    ' becomes "1|0".
    If Left(sSecurityFlags, 1) = "|" Then sSecurityFlags = Mid(sSecurityFlags, 2, sSecurityFlags.Length - 2)
    ' Each flag is one character followed by a pipe, so every second character is a flag. For
    ' example, "|1||0|" becomes "|1|1|0|" and then "1|1|0", which gives slots 0, 1 and 2 the
    ' values 1, 1 and 0; with security on, giTEAllowDelete becomes False.
    For i = 0 To Len(Trim(sSecurityFlags)) - 1 Step 2
      ' Setting the slot to 1 first means a character that can't convert to a byte leaves 1. Both
      ' Try blocks also swallow writes past slot 44, so extra flags are ignored.
      Try : sEncrArray(Iand1) = "1" : Catch : End Try
      Try : sEncrArray(Iand1) = sSecurityFlags.Substring(i, 1) : Catch : End Try
      Iand1 = Iand1 + 1
    Next
    ' Flags change permissions only while gb_SecurityOn is True. Slots 5, 8, 23 to 33, 36, 37 and
    ' 39 to 43 are not read here.
    If Session("gb_SecurityOn") = True Then
      If sEncrArray(0) = 0 Then Session("giAllowToUseTC") = False
      If sEncrArray(1) = 0 Then Session("giTEAllowUpdate") = False
      If sEncrArray(2) = 0 Then Session("giTEAllowDelete") = False
      If sEncrArray(3) = 0 Then Session("giTEAllowAddNew") = False
      ' Without the right over other users' entries, the employee box is locked to the user's own
      ' ID and the other employee pickers are hidden or disabled.
      If sEncrArray(4) = 0 Then
        Session("giTERUDNUrTEs") = False
        txtEmpProj.Text = Session("gs_UserID")
        txtEmpProj.Enabled = False
        txtEmpProj.BackColor = Color.AliceBlue
        lstcmbEmp1.Visible = False
        LnkEmpProjFilters.Visible = False
        cmbViewBy.Enabled = False
      End If
      If sEncrArray(6) = 0 Then Session("giAllowToApproveTEs") = False
      If sEncrArray(7) = 0 Then Session("giAllowBN_NB") = False
      If sEncrArray(9) = 0 Then Session("giTEAccesTopEval") = False
      If sEncrArray(10) = 0 Then Session("giTEAllowPrint") = False
      If sEncrArray(11) = 0 Then ViewState("giTE_AllowCopyPaste") = False
      If sEncrArray(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
      If sEncrArray(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
      If sEncrArray(14) = 0 Then Session("giTEAllowMemo") = False
      If sEncrArray(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
      If sEncrArray(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
      If sEncrArray(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
      If sEncrArray(18) = 0 Then
        Session("gi_TEAllow_RUD_EmpMNGR") = False
      End If
      ' A 1 in slot 18 re-enables cmbViewBy and shows lstcmbEmp1 after the slot-4 block may have
      ' hidden them, so this block must stay after that one; txtEmpProj and LnkEmpProjFilters stay
      ' locked.
      If sEncrArray(18) = 1 Then
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        cmbViewBy.Enabled = True
        lstcmbEmp1.Visible = True
      End If
      If sEncrArray(19) = 0 Then Session("gi_TEAllow_OT") = False
      If sEncrArray(20) = 0 Then Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
      If sEncrArray(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
      ' The BAS and LITE flavors always skip employee control whatever slot 22 holds; other
      ' flavors skip it unless slot 22 is 0.
      If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
        Session("giTE_SkipEmployeeControl") = True
      Else
        Session("giTE_SkipEmployeeControl") = (sEncrArray(22) <> 0)
      End If
      ' These three slots switch restrictions on, so they act only on an explicit 1, unlike the
      ' slots above that act on 0.
      If sEncrArray(34) = 1 Then Session("giTE_ApplyPConEC") = True
      If sEncrArray(35) = 1 Then Session("giTE_SelfEditingOnly") = True
      If sEncrArray(38) = 1 Then Session("gi_TEAllow_RUD_ProjMgrOnly") = True
      If sEncrArray(44) = 0 Then Session("giAllowEditSubmittedTE") = False
    End If
    ' This check is reached with security off as well, where the value is still True. A denied
    ' user gets the message, and Response.End stops the page.
    If Session("giAllowToUseTC") = False Then Response.Write(gs_SecurityPermissionMessage) : Response.End()
    ' The second flag string uses the same parsing into five slots and is not gated by
    ' gb_SecurityOn.
    For i = 0 To sEncrArray1.Length - 1
      sEncrArray1(i) = "1"
    Next
    sSecurityFlags = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
    sSecurityFlags = sSecurityFlags.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
    If Left(sSecurityFlags, 1) = "|" Then sSecurityFlags = Mid(sSecurityFlags, 2, sSecurityFlags.Length - 2)
    ' The reset is needed because the first loop left Iand1 past its last flag.
    Iand1 = 0
    For i = 0 To Len(Trim(sSecurityFlags)) - 1 Step 2
      Try : sEncrArray1(Iand1) = "1" : Catch : End Try
      Try : sEncrArray1(Iand1) = sSecurityFlags.Substring(i, 1) : Catch : End Try
      Iand1 = Iand1 + 1
    Next
    ' A 0 in either of the first two slots clears gi_AllowProjectControl; this method only ever
    ' clears it.
    If sEncrArray1(0) = 0 Then Session("gi_AllowProjectControl") = False
    If sEncrArray1(1) = 0 Then Session("gi_AllowProjectControl") = False
  End Sub

  ' populates the timecard session variables with values
  ' from the database settings
  Sub fp_GetOtherSettings()
    ' On Error Resume Next skips any failing lookup or conversion, such as CBool on a non-boolean
    ' string. The affected key keeps its prior value and the remaining settings still load.
    On Error Resume Next
    ' Lookups that pass True also pass the upper-cased user ID; the rest pass False and an empty
    ' string.
    Session("TCWV_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_EMP_SORTFLD", "EmployeeID", True, UCase(Session("gs_UserID")))
    Dim sSortOrder As String = gf_GetSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", "ASC", True, UCase(Session("gs_UserID")))
    Session("TCWV_GridSortOrder") = sSortOrder
    Session("TCWV_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_PROJ_SORTFLD", "ProjectID", True, UCase(Session("gs_UserID")))
    Session("TCWV_ActivityListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_ACTIVITY_SORTFLD", "ActivityID", True, UCase(Session("gs_UserID")))
    Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "TCWV_SHOW_VENDORS", "True", True, UCase(Session("gs_UserID"))))
    Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, UCase(Session("gs_UserID"))))
    Session("ShowBHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False, ""))
    ' visibility:hidden keeps the text box's space in the layout, while display:none removes the
    ' label entirely; both are restored when ShowBHrs is True.
    If Session("ShowBHrs") = False Then txtBHrs.Style("visibility") = "hidden" : lblBHrs.Style("display") = "none" _
                                    Else txtBHrs.Style("visibility") = "visible" : lblBHrs.Style("display") = "block"
    Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))
    Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", "1000", False, "")
    Session("UseProjectCtrl") = True
    ' The default, DayNames(0), is the current culture's name for Sunday;
    ' gf_ConvertWeekDayToNumber turns the name into a number.
    Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY",
                                    CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
    ' The default "0.25" uses a period as decimal separator and passes through
    ' gf_ConvertUSNumToGlobalDecimal before it is stored.
    Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(Session("cnGlobal"),
                                    "FRMTIMECARD_TIMEINCR", "0.25", False, ""))
    Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
    Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
    ' The default "1" converts to True through CBool, and the weekends checkbox below mirrors the
    ' result.
    Session("ShowWeekEnds") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "1", True, Session("gs_UserID").ToUpper))
    chkShowWeekends.Checked = Session("ShowWeekEnds")
    Session("GlobalShowWeekends") = CBool(gf_GetSettings(Session("cnGlobal"), "GLOBAL_SHOW_WEEKENDS", "True", False, ""))
    Session("SortRecentProjectInSTC") = CBool(gf_GetSettings(Session("cnGlobal"), "GLOBAL_SORTPROJECTID_STC", "0", False, ""))
    Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, UCase(Session("gs_UserID"))))
    Session("AllowNegTE") = CBool(gf_GetSettings(Session("cnGlobal"),
                                   "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
    Dim sSTCDisplaySettings As String = gf_GetSettings(Session("cnGlobal"), "TCST_DisplaySettings", "0", True, UCase(Session("gs_UserID")))
    ' Split with a multi-character delimiter breaks only on the whole " .| " sequence. Parts 0, 5,
    ' 6, 7 and 11 are used; the others are ignored here.
    Dim SettingsValues() As String = Split(sSTCDisplaySettings, " .| ")

    ' The stored default "0" yields a single part, so nothing is restored until a longer value has
    ' been saved.
    If UBound(SettingsValues) > 2 Then
      cmbViewBy.SelectedIndex = SettingsValues(0)
      chkFilters.Checked = SettingsValues(5)
      If UBound(SettingsValues) > 5 Then chkShowMemo.Checked = SettingsValues(6)
      If UBound(SettingsValues) > 6 Then chkMatchByName.Checked = SettingsValues(7)
      If SettingsValues.Length > 11 Then ddApplyFilters.SelectedIndex = SettingsValues(11)

    End If

  End Sub
  ''' <summary>
  ''' Hides the calendar, workflow and attachment links, attaches client-script handlers to the
  ''' entry controls, and picks the save button's click script from appSettings.
  ''' </summary>
  Private Sub fp_ControlAttributes()
    Calendar1.Style.Add("visibility", "hidden")
    txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false')")
    txtEmpProj.Attributes.Add("autocomplete", "off")
    txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

    ' Temp. code to allow hourly validation through web.config
    Session("UseCustomJSValidation") = False
    Session("UseCustomJSValidationHoursLimit") = ""
    ' Without the UseCustomJSValidation key, or when it is false, saving goes through DisableSave.
    ' CBool or CInt on a value that can't convert throws, because this sub has no error handler.
    If Not ConfigurationManager.AppSettings("UseCustomJSValidation") Is Nothing Then
      Dim JSValidationHoursLimit As Integer = 100

      ' With validation on, a limit key of "80" produces "javascript:return
      ' CalcColumnTotals('gridTESimple',80);"; without the limit key, 100 is used.
      If CBool(ConfigurationManager.AppSettings("UseCustomJSValidation")) Then
        Session("UseCustomJSValidation") = True
        ' Get any Hours Limit custom settings
        If Not ConfigurationManager.AppSettings("UseCustomJSValidationHoursLimit") Is Nothing Then
          JSValidationHoursLimit = CInt(ConfigurationManager.AppSettings("UseCustomJSValidationHoursLimit"))
          ' The session value stays "" when no limit key is given, even though the script uses
          ' 100.
          Session("UseCustomJSValidationHoursLimit") = JSValidationHoursLimit
        End If

        lnkSave.Attributes.Add("onclick", "javascript:return CalcColumnTotals('gridTESimple'," & CStr(JSValidationHoursLimit) & ");")
      Else
        lnkSave.Attributes.Remove("onclick")
        lnkSave.Attributes.Add("onclick", "javascript:return DisableSave();")
      End If
    Else
      lnkSave.Attributes.Add("onclick", "javascript:return DisableSave();")
    End If

    lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(2);return false;")
    lnkWorkFlow.Style("visibility") = "hidden"
    lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
    lnkAttachFiles.Style("display") = "none"
    txtMemo.Attributes.Add("onchange", "javascript:txtMemoOnChange(this);")
    txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnFocus(this);")
    txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);txtMemoOnBlur(this);")
    txtMemo.Attributes.Add("onkeyup", "javascript:CloseFloatingMemoBoxKeyUp(this,event);")
    chkBillable.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
    chkXtra.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
    chkOT.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
    txtBHrs.Attributes.Add("onchange", "javascript:chkOnClickSTCMoreOptions();")
    txtBHrs.Attributes.Add("onblur", "javascript:IsNumeric2(this);")
    txtBHrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
    lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/simple_time_card.htm','false'); return false;")
    ' When printing is allowed, the handler goes on lnkPrintSV2; otherwise lnkPrint is disabled.
    If Session("giTEAllowPrint") = True Then
      lnkPrintSV2.Attributes.Add("onclick", "javascript:return PrintTEReport('SimpleTE','TC1');")
    Else
      lnkPrint.Enabled = False
    End If
  End Sub


  ''' <summary>
  ''' Only the "AddTERow" command argument is acted on; other row commands do nothing here.
  ''' </summary>
  Private Sub gridTESimple_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridTESimple.RowCommand
    If e.CommandArgument = "AddTERow" Then fp_AddNewRow2()
  End Sub


End Class
