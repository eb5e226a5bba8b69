Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web


Partial Public Class GlobalSettings
    Inherits BasePage


     ''' <summary>
     ''' Writes every global setting on the page through gf_WriteSettings on the connection in
     ''' Session("cnGlobal"), one key at a time in the order below, and copies some values into
     ''' Session so the running session sees them at once. Nothing here is wrapped in a transaction.
     ''' When a check further down returns early, or a conversion throws, the keys already written
     ''' stay written. Every later key, the success message, the event log entry and the decimal
     ''' place refresh are then skipped. Checkbox flags are not stored in one form: most use
     ''' "-1"/"0", some "1"/"0" and one "True"/"False", and whatever reads a key has to expect the
     ''' form written for it here.
     ''' </summary>
     Private Sub fp_SaveSettings()

        Dim lintCount As Integer = 0
        ' The three idtstrDate variables are Strings, so the Integer day, month and year that
        ' CDate yields are held as text such as "5" before they are passed to
        ' gf_ConvertDateToString, and idtstrDateYear later holds a whole date string.
        Dim idtstrDateYear As String
        Dim idtstrDateMonth As String
        Dim idtstrDateDay As String
        Dim lstrUTCMakeDate As String
        Dim lstrPOnum As String
        ' Holds the number written under MAX_RECORDS and copied to Session("MaximumRecords") near
        ' the end, after Val and the zero fallback have run.
        Dim intMaximumRecords As Integer
        Dim lstrVBnum As String
        Dim lstrInvNum As String
        ' Used only by the culture block further down, which opens the root web.config with
        ' OpenWebConfiguration("~") and saves it only when the culture selection differs from the
        ' current one.
        Dim objConfiguration As System.Configuration.Configuration
        Dim objGlobalizationSection As System.Web.Configuration.GlobalizationSection

        ' Items 0 to 6 of chkDaysOfWeek are read as Sunday to Saturday. Each day is saved as
        ' "1"/"0", and the matching AsWorkingDay property and the day count are updated for the
        ' running application as well.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_CHK_SUN", _
                                           IIf(chkDaysOfWeek.Items(0).Selected = True, "1", "0"), _
                                           False, "")
        ' The count restarts at zero here, and each of the seven day blocks adds one for a ticked
        ' item. Unticked days add nothing, so the total equals the number of ticked items whatever
        ' order the blocks run in.
        lintCount = 0
        If chkDaysOfWeek.Items(0).Selected = True Then
            lintCount = lintCount + 1
            ' The running AsWorkingDay value is set from the same Selected test that chose the
            ' stored "1"/"0" just above, so for each day the stored flag and the running value
            ' agree after this method.
            SunAsWorkingDay = True
        Else
            SunAsWorkingDay = False
        End If

        ' Monday is read from item 1. If the list items were reordered in the markup, each tick
        ' would be saved under another day's key and applied to another day's AsWorkingDay
        ' property.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_CHK_MON", _
                                           IIf(chkDaysOfWeek.Items(1).Selected = True, "1", "0"), _
                                           False, "")
        If chkDaysOfWeek.Items(1).Selected = True Then
            lintCount = lintCount + 1
            MonAsWorkingDay = True
        Else
            MonAsWorkingDay = False
        End If

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "GENERAL_CHK_TUE", _
                                            IIf(chkDaysOfWeek.Items(2).Selected = True, "1", "0"), _
                                            False, "")
        If chkDaysOfWeek.Items(2).Selected = True Then
            lintCount = lintCount + 1
            TueAsWorkingDay = True
        Else
            TueAsWorkingDay = False
        End If

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "GENERAL_CHK_WED", _
                                            IIf(chkDaysOfWeek.Items(3).Selected = True, "1", "0"), _
                                            False, "")
        If chkDaysOfWeek.Items(3).Selected = True Then
            lintCount = lintCount + 1
            WedAsWorkingDay = True
        Else
            WedAsWorkingDay = False
        End If

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "GENERAL_CHK_THU", _
                                            IIf(chkDaysOfWeek.Items(4).Selected = True, "1", "0"), _
                                            False, "")
        If chkDaysOfWeek.Items(4).Selected = True Then
            lintCount = lintCount + 1
            ThuAsWorkingDay = True
        Else
            ThuAsWorkingDay = False
        End If

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "GENERAL_CHK_FRI", _
                                            IIf(chkDaysOfWeek.Items(5).Selected = True, "1", "0"), _
                                            False, "")
        If chkDaysOfWeek.Items(5).Selected = True Then
            lintCount = lintCount + 1
            FriAsWorkingDay = True
        Else
            FriAsWorkingDay = False
        End If

        ' Saturday is item 6, so chkDaysOfWeek must hold at least seven items. With fewer,
        ' Items(6) throws at this call, and the Sunday to Friday keys already written stay
        ' written.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "GENERAL_CHK_SAT", _
                                            IIf(chkDaysOfWeek.Items(6).Selected = True, "1", "0"), _
                                            False, "")
        If chkDaysOfWeek.Items(6).Selected = True Then
            lintCount = lintCount + 1
            SatAsWorkingDay = True
        Else
            SatAsWorkingDay = False
        End If
        ' Number of ticked days, from 0 to 7; it is 0 when no day is ticked.
        NumberOfWorkingDays = lintCount

        ' These four flags are also copied to Session so the running session uses them without
        ' reloading settings.
        If ichkAllowNegTE.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", _
                                               "-1", _
                                               False, "")
            ' Session receives a Boolean here, while the store receives the string "-1" or "0".
            ' The two copies hold the same state in different types, so code reading the Session
            ' entry sees True/False, not "-1"/"0".
            Session("AllowNegTE") = True
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", _
                                                "0", _
                                                False, "")
            Session("AllowNegTE") = False
        End If

        ' The tick of ichkDoNotShowTotals is what is stored as "-1" under SHOW_TOTALS_SYS, and
        ' Session("DoNotShowTotalsSys") gets True. Whatever reads the key has to treat "-1" as the
        ' box being ticked.
        If ichkDoNotShowTotals.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "SHOW_TOTALS_SYS", _
                                               "-1", _
                                               False, "")
            Session("DoNotShowTotalsSys") = True
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "SHOW_TOTALS_SYS", _
                                                "0", _
                                                False, "")
            Session("DoNotShowTotalsSys") = False
        End If

        ' SHOW_A_HRS and SHOW_B_HRS below follow the same pattern as the two flags above: "-1"/"0"
        ' in the store and a Boolean in Session.
        If ichkShowAHrs.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "SHOW_A_HRS", _
                                               "-1", _
                                               False, "")
            Session("ShowAHrs") = True
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "SHOW_A_HRS", _
                                                "0", _
                                                False, "")
            Session("ShowAHrs") = False
        End If

        If ichkShowBHrs.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "SHOW_B_HRS", _
                                               "-1", _
                                               False, "")
            Session("ShowBHrs") = True
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "SHOW_B_HRS", _
                                                "0", _
                                                False, "")
            Session("ShowBHrs") = False
        End If

        Dim lstrOlderDate As String = itxtDateEntOlder.Text

        lstrOlderDate = itxtDateEntOlder.Text
        ' A blank box leaves the stored limit and its session copy unchanged rather than clearing
        ' them. The same holds for the forward limit and both expense limits below.
        If lstrOlderDate <> "" Then

            ' The older-date limit is stored exactly as typed, untrimmed and with no numeric
            ' check, so text such as "abc" is written and copied to Session("DATE_ENT_OLDER")
            ' unchanged.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TEDATELIMIT", _
                                           lstrOlderDate, _
                                           False, "")
            Session("DATE_ENT_OLDER") = lstrOlderDate
        End If
        ' Unlike the four flags above, the zero-hour flag is written to the store only and no
        ' Session entry is changed.
        If chkAllowZeroHrTE.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", _
                                           "0", _
                                           False, "")
        End If
        Dim lstrGreaterDate As String = itxtDateEntGreater.Text
        ' The test compares with "" without trimming, so a box holding only spaces counts as
        ' filled, and those spaces are written and copied to Session("DATE_ENT_GREATER").
        If lstrGreaterDate <> "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TEDATELIMITFORWARD", _
                                           lstrGreaterDate, _
                                           False, "")
            Session("DATE_ENT_GREATER") = lstrGreaterDate
        End If

        ' Expense
        Dim lstrOlderDateexp As String = itxtDateEntOlderexp.Text
        ' The two expense date limits use the same rule as the time entry limits: only a non-empty
        ' box is written and copied to its Session entry, and the text is not checked.
        If lstrOlderDateexp <> "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_ELDATELIMIT", _
                                           lstrOlderDateexp, _
                                           False, "")
            Session("DATE_ENT_OLDER_EXP") = lstrOlderDateexp

        End If
        Dim lstrGreaterDateexp As String = itxtDateEntGreaterexp.Text
        If lstrGreaterDateexp <> "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_ELDATELIMITFORWARD", _
                                           lstrGreaterDateexp, _
                                           False, "")
            Session("DATE_ENT_GREATER_EXP") = lstrGreaterDateexp
        End If

        ' From here on, most checkbox flags follow one pattern: a tick writes "-1" and no tick
        ' writes "0", with no Session copy. Comments below mark only the places that differ.
        If chkCompareAmountSpentWithBudget.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_COMPAREAMOUNTSPENTWITHBUDGET", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_COMPAREAMOUNTSPENTWITHBUDGET", _
                                           "0", _
                                           False, "")
        End If

        If chkTEMemoRequired.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMPROJECT_TE_MEMO_REQUIRED", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMPROJECT_TE_MEMO_REQUIRED", _
                                           "0", _
                                           False, "")
        End If
        ' The time entry and expense log auto-approval flags are separate keys, each written from
        ' its own checkbox. Ticking one has no effect on the other.
        If chkAutoApproveTEEmp.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEMP_AUTO_APPROVE_TE_EMP", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEMP_AUTO_APPROVE_TE_EMP", _
                                           "0", _
                                           False, "")
        End If
        If chkIgnoreOT.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMTIMECARD_IGNORE_OT",
                                              "-1",
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                           "FRMTIMECARD_IGNORE_OT",
                                           "0",
                                           False, "")
        End If
        If chkAutoApproveELEmp.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEMP_AUTO_APPROVE_EL_EMP", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEMP_AUTO_APPROVE_EL_EMP", _
                                           "0", _
                                           False, "")
        End If

        If chkELMemoRequired.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMPROJECT_EL_MEMO_REQUIRED", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMPROJECT_EL_MEMO_REQUIRED", _
                                           "0", _
                                           False, "")
        End If
        If chkELShowPurchaseTax.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_SHOWPURCHASETAX", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_SHOWPURCHASETAX", _
                                           "0", _
                                           False, "")
        End If

        'BQWS2009-65
        If chkShowELForeignAmt.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_SHOWFOREIGNCOST", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_SHOWFOREIGNCOST", _
                                           "0", _
                                           False, "")
        End If

        If chkPromptSubmitTEEntries.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", _
                                           "0", _
                                           False, "")
        End If

        ' FRMTIMECARD_SHOW_XTRA uses the "-1"/"0" form, while the MISC_ flags that follow switch
        ' to "1"/"0".
        If chkShowXtra.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_SHOW_XTRA", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_SHOW_XTRA", _
                                           "0", _
                                           False, "")
        End If

        ' Stored as "1"/"0", as are the other MISC_ flags below.
        If chkHNBTEI.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "MISC_HIDE_NO_CHARGE_TIMEENTRIES", _
                                           "1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "MISC_HIDE_NO_CHARGE_TIMEENTRIES", _
                                           "0", _
                                           False, "")
        End If

        If chkHNBEEI.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "MISC_HIDE_NO_CHARGE_EXPENTRIES", _
                                           "1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "MISC_HIDE_NO_CHARGE_EXPENTRIES", _
                                           "0", _
                                           False, "")
        End If

        If chkShowCountryInClientAddress.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "MISC_SHOW_COUNTRY_IN_CLIENT_ADDRESS", _
                                           "1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "MISC_SHOW_COUNTRY_IN_CLIENT_ADDRESS", _
                                           "0", _
                                           False, "")
        End If

        Dim lstrTimeIncrVal As String

        ' A value containing ":" is read as hours and minutes and converted to a decimal. Any
        ' other text is stored exactly as typed, with no zero check.
        If txtMinTIncVal.Text.Contains(":") Then
            ' The text is trimmed before conversion, while the branch without ":" below stores the
            ' untrimmed text. If the returned string cannot be read as a number, the comparison
            ' with 0.0 on the next line throws.
            lstrTimeIncrVal = mdlGProc.gf_ConvertTimeInToDecimal(txtMinTIncVal.Text.Trim, 8)
            ' The string result is compared numerically, so any result that converts to zero
            ' triggers the fallback.
            If lstrTimeIncrVal = 0.0 Then
                ' The fallback is a quarter hour: 15 minutes is 0.25 hours, and the textbox is
                ' reset to "0:15" to match. The separator comes from gs_DECIMALSEPERATOR, so with
                ' a comma set the stored text is "0,25".
                lstrTimeIncrVal = "0" & mdlGProc.gs_DECIMALSEPERATOR & "25"
                ' The textbox is rewritten so that after the postback the page shows the
                ' quarter-hour fallback that was actually stored, not the zero entry the user
                ' typed.
                txtMinTIncVal.Text = "0:15"
            End If
            ' Writes either the converted decimal or the fallback. Only a result that compares
            ' equal to zero is replaced, so any non-zero conversion result is stored as returned.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TIMEINCR", _
                                           lstrTimeIncrVal, _
                                           False, "")

        Else
            ' Text without ":" is stored verbatim, untrimmed, with no conversion and no zero
            ' fallback. So "0.25", "15" and an empty box are all written exactly as typed.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "FRMTIMECARD_TIMEINCR", _
                                         txtMinTIncVal.Text, _
                                         False, "")

        End If

        ' The time entry and expense log autopost flags are separate keys, each written as
        ' "-1"/"0" from its own checkbox.
        If chkTEAuto.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_AUTOPOST", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_AUTOPOST", _
                                           "0", _
                                           False, "")
        End If
        If chkAppExpLog.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_AUTOPOST", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_AUTOPOST", _
                                           "0", _
                                           False, "")
        End If

        If chkTnEentryEval.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_SKIP_EVAL", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_SKIP_EVAL", _
                                           "0", _
                                           False, "")
        End If
        ' Memo on journal and memo on invoices are independent keys. Either, both or neither can
        ' be "-1".
        If chkShowMemoOnJournal.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARDMEMO_MEMOONJOURNAL", _
                                           "-1", _
                                           False, "")

        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARDMEMO_MEMOONJOURNAL", _
                                           "0", _
                                           False, "")
        End If
        If chkShowMemoOnInvoice.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARDMEMO_MEMOONINVOICES", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARDMEMO_MEMOONINVOICES", _
                                           "0", _
                                           False, "")
        End If

        ' Stored as "-1"/"0". The B-hours flags just below mix "1"/"0" and "-1"/"0".
        If chkEvalTEBillableHrs.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_EVALTEBILLABLEHRSONLY", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_EVALTEBILLABLEHRSONLY", _
                                           "0", _
                                           False, "")
        End If

        'BQWS2009-54 Start Time and Stop Time for "B" hours
        If chkBHrsOnly.Checked = True Then
            ' Stored as "1"/"0", while the start/stop flag next to it uses "-1"/"0".
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_B_HOURS_ONLY", _
                                           "1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_B_HOURS_ONLY", _
                                           "0", _
                                           False, "")
        End If

        If chkStartStopBHrs.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_START_STOP_B_HOURS_ONLY", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_START_STOP_B_HOURS_ONLY", _
                                           "0", _
                                           False, "")
        End If

        ' Val reads only a leading number and treats only a period as the decimal separator.
        ' Blank, "0" or text such as "abc" gives 0, and the increment is forced to 1. The text
        ' then goes through the US-to-global conversion, so it is expected in US number form.
        If Val(txtSSTimeIncr.Text) = 0.0 Then
            ' Assigning the Integer 1 sets the box text to "1", and that text is what the
            ' conversion below receives. For example, "0,5" stops Val at the comma, gives 0 and is
            ' replaced by 1, while "2.5" gives 2.5 and is kept.
            txtSSTimeIncr.Text = 1
        End If

        ' FRMTIMECARD_SSTIMEINCR is written on every save, after the zero fallback has had its
        ' chance to change the box.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "FRMTIMECARD_SSTIMEINCR", _
                                       gf_ConvertUSNumToGlobalDecimal(txtSSTimeIncr.Text), _
                                       False, "")

        ' Each activity key takes its dropdown's SelectedValue. An empty dropdown yields "", and
        ' that empty text is written.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "ACTIVITY_VAC", _
                                       ddVacationTime.SelectedValue, _
                                       False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "ACTIVITY_SICK", _
                                       ddSickTime.SelectedValue, _
                                       False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "ACTIVITY_HOL", _
                                       ddHolidayTime.SelectedValue, _
                                       False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "ACTIVITY_COMP", _
                                       ddCompTime.SelectedValue, _
                                       False, "")
        'BQWS2009-10 Gets updated Activities
        HttpContext.Current.Session("gs_DefaultGENVAC") = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        HttpContext.Current.Session("gs_DefaultGENSICK") = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        HttpContext.Current.Session("gs_DefaultGENHOL") = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        HttpContext.Current.Session("gs_DefaultGENCOMP") = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' Both standard-hours values are trimmed text with no numeric or range check, so a blank
        ' box writes an empty value.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "FRMEMP_STDWEEKHRS", _
                                         txtEmpStndHrsWeek.Text.Trim, _
                                         False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "FRMEMP_STDDAYHRS", _
                                       txtEmpStndHrsDay.Text.Trim, _
                                       False, "")
        ' The three decimal-place values written here are converted with Convert.ToInt16 at the
        ' very end, so each dropdown value must be whole-number text for the method to finish.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "MISC_DECIMAL_PLACES", _
                             ddDecNo.SelectedValue, _
                             False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                            "MISC_DECIMAL_PLACES_UNITS", _
                            ddDecNoUnits.SelectedValue, _
                            False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                          "MISC_DECIMAL_PLACES_RATE", _
                          ddDecNoRate.SelectedValue, _
                          False, "")
        'BQWS2009-10 - WeekBeginDay
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                         "WEEK_WEEKBEGINDAY", _
                         ddDaysofWeek.SelectedValue, _
                         False, "")

        ' The three tax rates are stored untrimmed and unchecked, so a blank box writes an empty
        ' value. The tax ceilings near the end work differently and turn a blank into "0".
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "TAXES_TAX1AMT", _
                             txtRate1.Text, _
                             False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "TAXES_TAX2AMT", _
                             txtRate2.Text, _
                             False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "TAXES_TAX3AMT", _
                             txtRate3.Text, _
                             False, "")

        lstrUTCMakeDate = String.Empty
        ' CDate parses the text with the current culture. An unparseable date throws, and nothing
        ' here catches it, which stops the save at this point. Day, month and year go to
        ' gf_ConvertDateToString, and that result is parsed again before MakeUSDATE.
        ' idtstrDateYear is reused to hold that whole date string, not just the year.
        idtstrDateDay = CDate(txtYearFirstDay.Text).Day
        ' The same text is parsed three times. Text that fails to parse already throws at the Day
        ' call above, so the save stops before DATE_FYBEGIN is written.
        idtstrDateMonth = CDate(txtYearFirstDay.Text).Month
        idtstrDateYear = CDate(txtYearFirstDay.Text).Year
        ' The result is a String, so the next line parses it once more with CDate under the
        ' current culture before MakeUSDATE gets a Date.
        idtstrDateYear = mdlGProc.gf_ConvertDateToString(idtstrDateDay, idtstrDateMonth, idtstrDateYear)
        ' What is stored under DATE_FYBEGIN is MakeUSDATE's text for the date, not the textbox
        ' text.
        lstrUTCMakeDate = MakeUSDATE(CDate(idtstrDateYear), False)
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "DATE_FYBEGIN", _
                             lstrUTCMakeDate, _
                             False, "")


        ' Same steps as the fiscal year start, applied to the fiscal year end.
        idtstrDateDay = CDate(txtYearLastDay.Text).Day
        ' The end date is not compared with the start date, so an end before the start is stored
        ' as entered. A parse failure here stops the save after DATE_FYBEGIN has already been
        ' written.
        idtstrDateMonth = CDate(txtYearLastDay.Text).Month
        idtstrDateYear = CDate(txtYearLastDay.Text).Year
        idtstrDateYear = mdlGProc.gf_ConvertDateToString(idtstrDateDay, idtstrDateMonth, idtstrDateYear)
        lstrUTCMakeDate = MakeUSDATE(CDate(idtstrDateYear), False)
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "DATE_FYEND", _
                             lstrUTCMakeDate, _
                             False, "")
        ' Interest rate and interest days are stored as raw, untrimmed text with no numeric check.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "INTEREST_RATE", _
                             txtInterestRate.Text, _
                             False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "INTEREST_DAYS", _
                             txtIntrestDays.Text, _
                             False, "")

        ' Saves the item's display text, not its value, so renaming an item changes what is
        ' stored. With an empty list, SelectedItem is Nothing and this line throws.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", _
                             ddCalculationMethod.SelectedItem.Text, _
                             False, "")

        If chkShowReferenceNoOnInvoices.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_SHOW_ELECTRONIC_REFERENCENO_ON_INVOICE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_SHOW_ELECTRONIC_REFERENCENO_ON_INVOICE", _
                                           "0", _
                                           False, "")
        End If

        ' GENERAL_CMPT follows the usual "-1"/"0" form and has no Session copy.
        If chkDCAACompliant.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "GENERAL_CMPT", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "GENERAL_CMPT", _
                                               "0", _
                                               False, "")
        End If

        If chkPwdClosingDate.Checked = True Then

            ' Ticking this box also stamps LastModifiedOn on every employee row where it is NULL.
            ' The stamp is Now() turned into text with the current culture. The update runs on
            ' every save while the box is ticked, but rows that already have a date are left
            ' alone.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "GENERAL_CLOSINGDATEPWD", _
                                                "-1", _
                                                False, "")
            'Updating the LastModifiedOn Field for the users for the first time so that Last Changed Password is Filled in User Profiles screen
            'and when password rule alert is toggled.
            gf_ExecuteQueryScalar("UPDATE EMPLOYEE SET LastModifiedOn='" & Now() & "' WHERE LastModifiedOn IS NULL", CType(Session("cnGlobal"), OleDbConnection))

        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_CLOSINGDATEPWD", _
                                           "0", _
                                           False, "")
        End If



        If chkForceStrongPassword.Checked = True Then

            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "GENERAL_STRONG_PWD", _
                                                "-1", _
                                                False, "")

        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "GENERAL_STRONG_PWD", _
                                           "0", _
                                           False, "")
        End If

        ' The reset-days text is written whether or not strong passwords are switched on,
        ' untrimmed and with no numeric check.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                               "GENERAL_STRONG_PWD_DAYS", _
                               txtResetDays.Text, _
                               False, "")

        'BQWS2009-48 Culture Settings changed to the globalization section of the web.config file instead of appSettings
        If ddCulture.SelectedValue <> System.Globalization.CultureInfo.CurrentCulture.Name Then
            ' Compared with the culture of the running thread, not a stored value. So web.config
            ' is written only when the selection differs from the culture this request runs under.
            ' Any failure, such as no write access to the file, raises an alert in the Catch,
            ' and the rest of the settings still save.
            Try
                'Code to update the web.config file
                objConfiguration = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("~")
                ' GetSection returns Nothing when no section exists at that path, and the check
                ' below then skips the write. A section of another type would make CType throw,
                ' and the Catch would handle it.
                objGlobalizationSection = CType(objConfiguration.GetSection("system.web/globalization"), System.Web.Configuration.GlobalizationSection)

                If Not objGlobalizationSection Is Nothing Then

                    ' A locked globalization section is skipped silently.
                    If Not objGlobalizationSection.SectionInformation.IsLocked Then

                        ' Only Culture is set; UICulture keeps its value.
                        objGlobalizationSection.Culture = ddCulture.SelectedValue
                        ' Saving web.config makes ASP.NET restart the application, and in-process
                        ' session state does not survive that.
                        objConfiguration.Save()
                    End If

                End If

            Catch ex As Exception
                ' This alert takes the shared "Alert Message" key. When it fires, the success
                ' message at the end is not shown, even though every other setting is still saved.
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','The culture setting could not be saved.'); </script>")
            End Try

        End If

        ' The minimum bill amount and aging period are trimmed but not checked, so a blank box
        ' writes an empty value.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                "FRMBILLREV_MINAMT", _
                                txtMinBillAmt.Text.Trim, _
                                False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                "FRMREPORTS_AGING", _
                                txtAgingPeriod.Text.Trim, _
                                False, "")

        Try   'BQWS2009-19 - Curly brackets should be handled for Po,VB AND INVOICE.
            ' The textbox is changed before validation. If a check below refuses the number, the
            ' page still shows any braces this block added.
            lstrPOnum = txtLastPurchaseOrderNo.Text.Trim

            ' Missing braces are added around the whole entry and written back to the textbox, so
            ' "123" is checked and stored as "{123}". A prefix or suffix only stays outside the
            ' number if the user typed the braces. "PO123" becomes "{PO123}" and then fails the
            ' numeric check.
            If lstrPOnum.IndexOf("{") < 0 Then
                lstrPOnum = "{" + lstrPOnum
                ' Writing the braced text back to the textbox matters, because the value finally
                ' stored is read again from this textbox, not from lstrPOnum.
                txtLastPurchaseOrderNo.Text = lstrPOnum
            End If

            If lstrPOnum.IndexOf("}") < 0 Then
                lstrPOnum = lstrPOnum + "}"
                txtLastPurchaseOrderNo.Text = lstrPOnum
            End If

            If lstrPOnum.IndexOf("{") < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose Purchase Order Number in curly brackets.'); </script>")
                Return
            Else
                ' Both braces can be present yet out of order, as in "}12{". The closing brace has
                ' to come after the opening one.
                If lstrPOnum.IndexOf("}", lstrPOnum.IndexOf("{") + 1) < 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose Purchase Order Number in curly brackets.'); </script>")
                    Return
                End If
            End If

            ' Takes the text between the first "{" and the first "}" after it. For "PO-{0042}-A",
            ' "{" is at 3 and "}" at 8, so the start is 4 and the length is 8 - 3 - 1 = 4, giving
            ' "0042".
            lstrPOnum = lstrPOnum.Substring(lstrPOnum.IndexOf("{") + 1, lstrPOnum.IndexOf("}", lstrPOnum.IndexOf("{") + 1) - lstrPOnum.IndexOf("{") - 1)

            ' Integer.Parse also accepts spaces around the digits. So "{ 12 }" passes this check
            ' and the sign check, and it is stored with the spaces inside the braces.
            Try
                ' Integer.Parse rejects "{}" (empty text) and numbers beyond the Integer range,
                ' and either case lands in the Catch and stops the save. A sign is accepted, so
                ' "{-5}" passes here and is refused by the check below.
                Integer.Parse(lstrPOnum)
            Catch exc As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Invalid Purchase Order Number within curly brackets.'); </script>")
                Return
            End Try

            ' Zero is accepted; only negative numbers are refused.
            If CInt(lstrPOnum) < 0 Then
                ' A negative number inside the braces leaves the method here, so none of the
                ' settings after the purchase order number are written on this save.
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a Purchase Order Number.'); </script>")
                Return
            End If


            ' The full entry, with prefix, braces and suffix, is what gets stored. The extracted
            ' digits serve only for validation.
            lstrPOnum = txtLastPurchaseOrderNo.Text.Trim
            ' The value is stored exactly as the trimmed textbox holds it, braces included. So
            ' "123" typed by the user is saved as "{123}".
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "PO_LASTPONUM", _
                                            lstrPOnum, _
                                            False, "")
        Catch ex As Exception
            ' Errors other than the checks above go to gp_ExceptionHandler, and the save continues
            ' with the vendor bill number. The Return statements above leave the whole method, not
            ' just this block.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try

        ' Same brace handling and checks as the purchase order number, applied to the vendor bill
        ' number.
        Try

            ' A refused number returns from the whole method, so the retainer settings, the
            ' tax-hide flags and everything after them are not written. Other exceptions go to the
            ' Catch, and the save continues.
            lstrVBnum = txtLstVB.Text.Trim
            If lstrVBnum.IndexOf("{") < 0 Then
                lstrVBnum = "{" + lstrVBnum
                txtLstVB.Text = lstrVBnum
            End If

            If lstrVBnum.IndexOf("}") < 0 Then
                lstrVBnum = lstrVBnum + "}"
                txtLstVB.Text = lstrVBnum
            End If

            If lstrVBnum.IndexOf("{") < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose the Vendor Bill Number in curly brackets.'); </script>")
                Return
            Else
                If lstrVBnum.IndexOf("}", lstrVBnum.IndexOf("{") + 1) < 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose the Vendor Bill Number in curly brackets.'); </script>")
                    Return
                End If
            End If

            ' For "VB{17}", "{" is at 2 and "}" at 5, so the call is Substring(3, 5 - 2 - 1) and
            ' gives "17".
            lstrVBnum = lstrVBnum.Substring(lstrVBnum.IndexOf("{") + 1, lstrVBnum.IndexOf("}", lstrVBnum.IndexOf("{") + 1) - lstrVBnum.IndexOf("{") - 1)

            Try
                Integer.Parse(lstrVBnum)
            Catch exc As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Invalid Vendor Bill Number within curly brackets.'); </script>")
                Return
            End Try

            If CInt(lstrVBnum) < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Vendor Bill Number.'); </script>")
                Return
            End If

            lstrVBnum = txtLstVB.Text.Trim
            ' As with the purchase order number, the trimmed textbox text is stored with its
            ' braces. The digits extracted above were used only for the checks.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "VB_LASTVBNUM", _
                                           lstrVBnum, _
                                           False, "")
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
        '*** Retainer Invoice
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                   "RETAINER_INV_NUMBER_PREFIX", _
                                   txtRIPrefix.Text.Trim, _
                                   False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                              "RETAINER_INV_NUMBER_SUFIX", _
                              txtRISuffix.Text.Trim, _
                              False, "")

        ' The retainer invoice number gets no brace or numeric check, unlike the purchase order,
        ' vendor bill and invoice numbers around it. Its trimmed text is stored as typed.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                               "RETAINER_INV_NUMBER", _
                               txtRetainerInvoiceNumber.Text.Trim, _
                               False, "")

        ' The six tax-hide flags, three for time entries and three for the expense log, are
        ' written one after another, each as "-1"/"0" from its own checkbox.
        If chkTETax1.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TAX1HIDE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TAX1HIDE", _
                                           "0", _
                                           False, "")
        End If
        If chkTETax2.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TAX2HIDE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TAX2HIDE", _
                                           "0", _
                                           False, "")
        End If
        If chkTETax3.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TAX3HIDE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMTIMECARD_TAX3HIDE", _
                                           "0", _
                                           False, "")
        End If
        If chkELTax1.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_TAX1HIDE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_TAX1HIDE", _
                                           "0", _
                                           False, "")
        End If
        If chkELTax2.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_TAX2HIDE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_TAX2HIDE", _
                                           "0", _
                                           False, "")
        End If
        If chkELTax3.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_TAX3HIDE", _
                                           "-1", _
                                           False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "FRMEXPLOG_TAX3HIDE", _
                                           "0", _
                                           False, "")
        End If

        ' Same brace handling as the purchase order and vendor bill numbers. This block sits
        ' outside any Try, so an unexpected error here is not passed to gp_ExceptionHandler.
        lstrInvNum = itxtLastPrintInvoice.Text.Trim
        ' If this block returns, the purchase order and vendor bill numbers and the tax-hide flags
        ' above are already stored. The project code, payment terms, SMTP, tax ceiling and later
        ' keys are not written.
        If lstrInvNum.IndexOf("{") < 0 Then
            lstrInvNum = "{" + lstrInvNum
            itxtLastPrintInvoice.Text = lstrInvNum
        End If

        If lstrInvNum.IndexOf("}") < 0 Then
            lstrInvNum = lstrInvNum + "}"
            itxtLastPrintInvoice.Text = lstrInvNum
        End If

        If lstrInvNum.IndexOf("{") < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose the numerical part in curly brackets.'); </script>")
            Return
        Else
            ' A "{" as the last character makes the search start at the string's length. IndexOf
            ' then returns -1 rather than throwing, so "}{" is refused here instead of failing in
            ' Substring.
            If lstrInvNum.IndexOf("}", lstrInvNum.IndexOf("{") + 1) < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose the numerical part in curly brackets.'); </script>")
                Return
            End If
        End If

        ' For "{1005}" the text between the braces is "1005". Only these digits are validated. The
        ' value passed on below keeps its braces.
        lstrInvNum = lstrInvNum.Substring(lstrInvNum.IndexOf("{") + 1, lstrInvNum.IndexOf("}", lstrInvNum.IndexOf("{") + 1) - lstrInvNum.IndexOf("{") - 1)

        Try
            Integer.Parse(lstrInvNum)
        Catch exc As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Invalid Number within curly brackets.'); </script>")
            Return
        End Try

        If CInt(lstrInvNum) < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter a valid Invoice Number.'); </script>")
            Return
        End If

        ' Session("LastInvNum") must already be set, because ToString on a missing entry throws.
        ' gp_UpdateInvoiceNum runs only when the trimmed text differs from it, so saving the page
        ' again with an unchanged number does not renumber.
        If CType(Session("LastInvNum").ToString.Trim, String) <> itxtLastPrintInvoice.Text.Trim Then
            ' Session takes the new text first, and that Session value is what gp_UpdateInvoiceNum
            ' receives. A later save with the same text then matches and skips the update.
            Session("LastInvNum") = itxtLastPrintInvoice.Text.Trim
            mdlGProc.gp_UpdateInvoiceNum(Session, "INV", Session("LastInvNum"))
        End If

        ' The project code gets only the brace order checks. Unlike the other numbers, it is not
        ' wrapped in braces automatically and its digits are not parsed.
        If chkAutoIncrProjCode.Checked = True Then
            ' The code is read before the empty check, so when the box is blank LAST_PROJECTID
            ' below receives "" and no brace check runs.
            lstrInvNum = txtAutoIncrProjCode.Text

            If txtAutoIncrProjCode.Text <> "" Then
                ' lstrInvNum is reused from the invoice block. From here on it holds the project
                ' code text, braces included.
                lstrInvNum = txtAutoIncrProjCode.Text
                If lstrInvNum.IndexOf("{") < 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose the numerical part in curly brackets.'); </script>")
                    Return
                End If

                If lstrInvNum.IndexOf("}", lstrInvNum.IndexOf("{") + 1) < 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enclose the numerical part in curly brackets.'); </script>")
                    Return
                End If

            End If
            ' AUTO_PROJECTID uses "1"/"0", and Session("AUTO_INCR_PROJ_CODE") gets the matching
            ' Boolean.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "AUTO_PROJECTID", _
                                                "1", _
                                                False, "")
            Session("AUTO_INCR_PROJ_CODE") = True

            ' Session takes the raw text, even when it is empty.
            Session("LastProjectID") = txtAutoIncrProjCode.Text

            ' This runs on every save while the box is ticked, even when the code has not changed.
            ' The invoice number, by contrast, is passed on only when it differs from Session.
            mdlGProc.gp_UpdateInvoiceNum(Session, "PROJ", Session("LastProjectID"))


            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "LAST_PROJECTID", _
                                            lstrInvNum, _
                                            False, "")
        Else
            ' With auto-increment off, the project code text is still stored under LAST_PROJECTID,
            ' untrimmed and with no brace check.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "AUTO_PROJECTID", _
                                               "0", _
                                               False, "")
            Session("AUTO_INCR_PROJ_CODE") = False
            lstrInvNum = txtAutoIncrProjCode.Text
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "LAST_PROJECTID", _
                                            lstrInvNum, _
                                            False, "")
        End If


        ' The duplicate purchase order and vendor bill flags are written even when a number check
        ' above has refused. They are skipped only by an early return, since they come after those
        ' checks.
        If chkDuplicatePO.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "PO_ALLOW_DUPLICATE_PO_NUMBER", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "PO_ALLOW_DUPLICATE_PO_NUMBER", _
                                               "0", _
                                               False, "")
        End If

        If chkDuplicateVB.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "VB_ALLOW_DUPLICATE_VB_NUMBER", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "VB_ALLOW_DUPLICATE_VB_NUMBER", _
                                               "0", _
                                               False, "")
        End If

        ' SelectedValue is already a String. An empty dropdown gives "", and that empty term is
        ' written.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "GENERAL_CLIENT_TERM", _
                                       ddPaymentTermClient.SelectedValue.ToString, _
                                       False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "GENERAL_VENDOR_TERM", _
                                      ddPaymentTermVendor.SelectedValue.ToString, _
                                      False, "")

        ' Only the class id held in ViewState is checked, not the ddDefClass value written next.
        ' The marker is only ever hidden here, never shown again.
        If Not (Me.ViewState("DefClassID") Is Nothing) Then
            If mdlGProc.gf_IsClassInActive(Me.ViewState("DefClassID")) = True Then
                txtInactiveDefClass.Visible = False
            End If
        End If

        ' The default project class is written from the dropdown whatever the inactive check above
        ' found.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "GENERAL_PROJECT_CLASS", _
                                      ddDefClass.SelectedValue.ToString, _
                                      False, "")

        If chkContAmtIncTax.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_CONTRACT_AMOUNT_TAX", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_CONTRACT_AMOUNT_TAX", _
                                               "0", _
                                               False, "")
        End If

        ' Stored as "1"/"0", unlike the neighbouring billing flags.
        If chkMrkProCompWenBilled.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_AUTO_COMPLETED", _
                                               "1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_AUTO_COMPLETED", _
                                               "0", _
                                               False, "")
        End If

        ' FRMINVREV_REVERSE_WUD returns to the "-1"/"0" form after the "1"/"0" flag just above.
        If chkRevWrtUpWrtDwnWenInvRev.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMINVREV_REVERSE_WUD", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMINVREV_REVERSE_WUD", _
                                               "0", _
                                               False, "")
        End If
        If chkShowProjMemoOnInv.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_USEMEMO2", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_USEMEMO2", _
                                               "0", _
                                               False, "")
        End If
        ' This flag is stored as the text "True"/"False", not "-1"/"0".
        If chkShowBillingThruOnInv.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_BILLINGTHROUGH", _
                                               "True", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_BILLINGTHROUGH", _
                                               "False", _
                                               False, "")
        End If

        ' FRMBILLREV_AUTOAPPLYRETAINER uses "-1"/"0", unlike FRMBILLREV_BILLINGTHROUGH just above,
        ' which stores "True"/"False".
        If chkAutoApplyRet.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_AUTOAPPLYRETAINER", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "FRMBILLREV_AUTOAPPLYRETAINER", _
                                               "0", _
                                               False, "")
        End If

        ' Kept only in Session and never written to the settings store, so it lasts only for this
        ' session.
        If chkDisplayErrorMsg.Checked = True Then
            Session("DisplayExceptions") = "-1"
        Else
            Session("DisplayExceptions") = "0"
        End If

        ' Both the stored key and Session take the strings "-1"/"0".
        If saveUpdateMsgAlerts.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE", _
                                               "-1", _
                                               False, "")
            Session("TurnOffSaveUpdateMsgAlerts") = "-1"
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE", _
                                               "0", _
                                              False, "")
            Session("TurnOffSaveUpdateMsgAlerts") = "0"
        End If

        ' The zero-rates and preprint statement flags below use "-1"/"0" with no Session copy.
        If chkAllowZeroRatesSFS.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                               "GENERAL_ALLOW_ZERO_RATES_IN_SFS",
                                               "-1",
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                               "GENERAL_ALLOW_ZERO_RATES_IN_SFS",
                                               "0",
                                               False, "")
        End If

        'BQWS2009-62
        If chkPreprintStatement.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                               "FRMINVREV_PREPRINTSTATEMENT",
                                               "-1",
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                               "FRMINVREV_PREPRINTSTATEMENT",
                                               "0",
                                               False, "")
        End If

        ' GENERAL_MPCS comes from chkPasswordRule and is written independently of
        ' GENERAL_STRONG_PWD and GENERAL_CLOSINGDATEPWD above.
        If chkPasswordRule.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "GENERAL_MPCS", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "GENERAL_MPCS", _
                                              "0", _
                                              False, "")
        End If

        ' The four FRMPROJECT_SHOW_ summary flags below each store "-1"/"0" from their own
        ' checkbox.
        If chkShowAccountSummary.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMPROJECT_SHOW_ACCOUNT_SUMMARY",
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", _
                                              "0", _
                                              False, "")
        End If
        If chkShowTEMemo.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_TE_MEMO", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_TE_MEMO", _
                                              "0", _
                                              False, "")
        End If
        If chkShowGST.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_GST", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_GST", _
                                              "0", _
                                              False, "")
        End If

        If chkShowRetainerSummary.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_RETAINER_SUMMARY", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_RETAINER_SUMMARY", _
                                              "0", _
                                              False, "")
        End If

        'BQWS2009-9 Rates in contract
        If chkShowRates.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_RATES", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_SHOW_RATES", _
                                              "0", _
                                              False, "")
        End If

        '******************Apply Discount on Pre Tax Amount To All Reports********************

        If chkApplyDiscountToPreTaxAmount.Checked Then
            ' Checked is a Boolean, so testing it without "= True" behaves the same as in the
            ' other blocks.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", _
                                         "-1", _
                                         False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", _
                                         "0", _
                                         False, "")
        End If

        '******************Allow Receiving of Purchase Orders that are not yet approved********************
        If chkAllowReceiveUnapprovedPO.Checked Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", _
                                         "-1", _
                                         False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", _
                                         "0", _
                                         False, "")
        End If

        ' These two exclusion flags are separate from the TAXES_METCEILING/TAXES_METAPPLY and
        ' TAXES_MSTCEILING/TAXES_MSTAPPLY values written near the end.
        If chkMETExcludeExpTax.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "METEXCLUDEEXPENSESTAX", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "METEXCLUDEEXPENSESTAX", _
                                              "0", _
                                              False, "")
        End If

        If chkMSTExcludeServTax.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "MSTEXCLUDESERVICETAX", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "MSTEXCLUDESERVICETAX", _
                                              "0", _
                                              False, "")
        End If

        ' The two email flags, on payment receipt and on retainer receipt, are independent
        ' "-1"/"0" keys.
        If chkEmailInvoiceOnPaymentReceive.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", _
                                              "0", _
                                              False, "")
        End If

        'BQWS2009-11 - Rates in Activity code
        If chkUseRatesInActivityCodes.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES",
                                              "-1",
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", _
                                              "0", _
                                              False, "")
        End If
        If chkEmailRetainerReceipt.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "GENERAL_EMAIL_ON_RETAINER_RECEIVE",
                                              "-1",
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "GENERAL_EMAIL_ON_RETAINER_RECEIVE", _
                                              "0", _
                                              False, "")
        End If
        'BQWS2009-46 - Link and One Schedule Many Projects
        If chkTElnkInv.Checked = True Then
            ' The attachment link flags and FRMBILLREV_WUD_XTRATIME are stored as "1"/"0".
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMBILLREV_LINK_TEATTACHMENTS",
                                              "1",
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMBILLREV_LINK_TEATTACHMENTS",
                                              "0",
                                              False, "")
        End If

        If chkELlnkInv.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMBILLREV_LINK_ELATTACHMENTS", _
                                              "1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMBILLREV_LINK_ELATTACHMENTS", _
                                              "0", _
                                              False, "")
        End If

        'BQWS2009-48 - will Enable or disable option for Automatically track project changes depending on admin settings
        If chkAutoTrackProjectChanges.Checked = True Then
            ' Project tracking is stored as "-1"/"0", between the "1"/"0" attachment flags above
            ' and FRMBILLREV_WUD_XTRATIME below.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMPROJECT_PROJECT_TRACKING",
                                              "-1",
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_PROJECT_TRACKING", _
                                              "0", _
                                              False, "")
        End If

        If chkExpensePartOfContractAmt.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_EXPENSE_PART_OF_CONTRACT", _
                                              "-1", _
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMPROJECT_EXPENSE_PART_OF_CONTRACT", _
                                              "0", _
                                              False, "")
        End If

        If chkSkipWUDForExtraTE.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "FRMBILLREV_WUD_XTRATIME",
                                              "1",
                                              False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "FRMBILLREV_WUD_XTRATIME", _
                                              "0", _
                                              False, "")
        End If

        ' Each invoice template key takes the raw, untrimmed textbox text. A blank box writes an
        ' empty value, so clearing a box clears that template setting.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_FIXEDINV", _
                                           txtDIFixed.Text, _
                                           False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_HOURLYINV", _
                                           txtDIHourly.Text, _
                                           False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_HNTEINV", _
                                           txtDIHnte.Text, _
                                           False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_MARKETINGINV", _
                                           txtDIMarketing.Text, _
                                           False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_OVERHEADINV", _
                                           txtDIOverhead.Text, _
                                           False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_PERCENTAGEINV", _
                                           txtDIPercent.Text, _
                                           False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_RECURRINGINV", _
                                          txtRecurring.Text, _
                                           False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                            "REPORTS_RECURRINGPLUSHOURLYINV", _
                                            txtRecurringHourly.Text, _
                                            False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_RNTEINV", _
                                           txtDITnte.Text, _
                                           False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_MANUALINV", _
                                           txtDIManual.Text, _
                                           False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "REPORTS_JOINTINV", _
                                           txtDIJoin.Text, _
                                           False, "")

        'BQWS2009-9 Rates in contract - Cost Plus report in Invoice Template
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_COSTPLUSINV", _
                                          txtCostPlus.Text, _
                                          False, "")
        ' The statement template keys follow the same rule as the invoice template keys above.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                   "REPORTS_FIXEDST", _
                                   txtDSFixed.Text, _
                                   False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_HOURLYST", _
                                          txtDSHourly.Text, _
                                          False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_HNTEST", _
                                          txtDSHnte.Text, _
                                          False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_MARKETINGST", _
                                          txtDSMarketing.Text, _
                                          False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_OVERHEADST", _
                                          txtDSOverhead.Text, _
                                          False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_PERCENTAGEST", _
                                          txtDSPercent.Text, _
                                          False, "")


        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_RECURRINGST", _
                                          txtDSRecurring.Text, _
                                          False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_RNTEST", _
                                          txtDSRnte.Text, _
                                          False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_MANUALST", _
                                          txtDSManual.Text, _
                                          False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "REPORTS_RETAINERINVOICE", _
                                          txtDSRetainer.Text, _
                                          False, "")

        ' SMTP text settings are written untrimmed even when blank. The passwords below are the
        ' exception: there a blank keeps the stored value.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "smtpOutGoingMailServer", _
                                         txtOutGoingMailServer.Text, _
                                         False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "smtpLoginID", _
                                         txtLoginID.Text, _
                                         False, "")

        ' A password of exactly one space raises the alert but does not stop the save; the Trim
        ' check below then skips the write. Any blank value leaves the stored password as it was.
        ' Because the alert shares the page's script key, the success message is not shown in that
        ' case.
        If txtPassword.Text = " " Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Password cannot be blank.'); </script>")
        End If
        If txtPassword.Text.Trim <> "" Then
            ' Encrypted as typed, so leading and trailing spaces are kept in the stored value.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "smtpPassword", _
                                              DoEncrypt(txtPassword.Text), _
                                              False, "")

        End If

        ' smtpUseAuthentication is stored as "-1"/"0" regardless of which authentication type is
        ' chosen below.
        If chkUseSMTPServerAuth.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "smtpUseAuthentication", _
                                               "-1", _
                                               False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                               "smtpUseAuthentication", _
                                               "0", _
                                               False, "")
        End If

        ' Stored as the item's position plus one, so the first item saves 1 and no selection
        ' (index -1) saves 0. Reordering the dropdown's items changes what each stored number
        ' means.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "smtpAuthType", _
                                           ddAuthenticate.SelectedIndex + 1, _
                                           False, "")

        ' Same position-plus-one rule as smtpAuthType.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                        "smtpDeliveryMethod", _
                                        ddDeliveryMethod.SelectedIndex + 1, _
                                        False, "")
        ' The user name, sender name and the from, CC and BCC addresses are stored as raw text
        ' with no format check.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "smtpUserName", _
                                      txtUserName.Text, _
                                      False, "")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                    "SMTP_YOUR_NAME", _
                                    txtYourName.Text, _
                                    False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                "SMTP_EMAIL_FROM", _
                                txtEmlFrom.Text, _
                                False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                              "SMTP_EMAIL_CC", _
                              txtMailCC.Text, _
                              False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                             "SMTP_EMAIL_BCC", _
                             txtMailBCC.Text, _
                             False, "")
        ' Same blank handling as the SMTP password above.
        If txtUserPassword.Text = " " Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Password cannot be blank.'); </script>")
        End If
        If txtUserPassword.Text.Trim <> "" Then
            ' Trimmed before encryption.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                             "smtpUserPassword", _
                                             DoEncrypt(txtUserPassword.Text.Trim), _
                                             False, "")
        End If

        ' Port and pickup directory are stored as text with no numeric or path check, so a blank
        ' box clears them.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                       "smtpPortNo", _
                       txtPortNo.Text, _
                       False, "")
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                               "smtpPickupDirname", _
                               txtDirName.Text, _
                               False, "")

        ' smtpUseSSL follows the "-1"/"0" form.
        If chkUseSSL.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "smtpUseSSL", _
                                         "-1", _
                                         False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                         "smtpUseSSL", _
                                         "0", _
                                         False, "")
        End If

        ' A blank ceiling is stored as "0", unlike the date limits above, where a blank keeps the
        ' old value. The three tax fields below follow the same rule.
        If txtMainServiceTaxCT.Text.Trim = "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "TAXES_MSTCEILING", _
                                          "0", _
                                          False, "")

        Else
            ' A non-blank value is stored untrimmed, so the Trim only decides between "0" and the
            ' text as typed. The same holds for the three tax fields below.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "TAXES_MSTCEILING", _
                                      txtMainServiceTaxCT.Text, _
                                      False, "")
        End If

        If txtMainExpenseTaxCT.Text.Trim = "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                           "TAXES_METCEILING", _
                                           "0", _
                                           False, "")

        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "TAXES_METCEILING", _
                                       txtMainExpenseTaxCT.Text, _
                                       False, "")
        End If

        If txtMainServiceTax.Text.Trim = "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "TAXES_MSTAPPLY", _
                                      "0", _
                                      False, "")
        Else

            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "TAXES_MSTAPPLY", _
                                      txtMainServiceTax.Text, _
                                      False, "")
        End If

        If txtMainExpenseTax.Text.Trim = "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "TAXES_METAPPLY", _
                                       "0", _
                                      False, "")
        Else

            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "TAXES_METAPPLY", _
                                       txtMainExpenseTax.Text, _
                                      False, "")
        End If
        ' SHOWPATCHUPDATEMESSAGE takes the raw textbox text, and a blank box writes an empty
        ' value.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                     "SHOWPATCHUPDATEMESSAGE", _
                                     txtShowPatchUpdate.Text, _
                                     False, "")

        '***BQWS2009-10 Added URL in GS.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                    "CURRENCY_EXCHANGE_RATES_URL", _
                                    txtCurrencyExRatesURL.Text.Trim, _
                                   False, "")

        ' A blank box falls back to the current session value. When that is missing too, CStr
        ' gives "" and the zero rule below applies.
        If itxtMaxRecords.Text = "" Then
            itxtMaxRecords.Text = CStr(Session("MaximumRecords"))
        End If

        ' Val keeps only the leading number, and the assignment rounds to Integer. So "1500.7"
        ' becomes 1501 and "250rows" becomes 250. Anything that yields 0 is replaced with 1000.
        intMaximumRecords = Val(itxtMaxRecords.Text)

        ' Only exactly 0 is replaced. A negative entry such as "-5" is stored as -5, a value past
        ' the Integer range makes the assignment above throw, and "1500.5" rounds to even, giving
        ' 1500.
        If intMaximumRecords = 0 Then
            intMaximumRecords = 1000
        End If

        ' The Integer is passed here, while the neighbouring calls pass text.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "MAX_RECORDS", _
                                       intMaximumRecords, _
                                       False, "")

        '******************978 OPEN IN REPORT CENTER***************************************
        Session("MaximumRecords") = intMaximumRecords

        ' In "HOST" mode the report center URL is neither written nor copied into Session.
        If HttpContext.Current.Session("Mode") = "HOST" Then
        Else
            ' A blank URL keeps the stored one, yet Session below still takes the blank text. So
            ' the session copy can differ from the stored value until the settings are loaded
            ' again.
            If txtReportCenterURL.Text <> "" Then
                mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "REPORTCENTER_URL", _
                                              txtReportCenterURL.Text, _
                                              False, "")
            End If
            Session("ReportCenterURL") = txtReportCenterURL.Text

        End If

        If chkGSDisclaimer.Checked = True Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                             "SECURITY_CHKSHOWDISCLAIMER", _
                                             "-1", _
                                             False, "")
        Else
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                             "SECURITY_CHKSHOWDISCLAIMER", _
                                             "0", _
                                             False, "")
        End If

        Dim strMsg As String
        ' The message is trimmed before its quotes are doubled, so the stored text has no
        ' surrounding spaces.
        strMsg = txtGSDisclaimerMsg.Text.Trim
        ' This is the only value on the page whose single quotes are doubled, so "it's" is passed
        ' on as "it''s". All other text reaches gf_WriteSettings unchanged.
        strMsg = strMsg.Replace("'", "''")

        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                          "SECURITY_TXTDISCLAIMER", _
                                          strMsg, _
                                          False, "")

        ' A box holding only spaces passes the "" test and is handed to gf_IsWebLink. The value
        ' written is the trimmed text.
        If txtEWSURL.Text <> "" Then
            ' The URL is written only if gf_IsWebLink accepts it. Otherwise the old value stays,
            ' and no message is shown.
            If mdlGProc.gf_IsWebLink(txtEWSURL.Text) = True Then
                mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "EXCHANGE_WEB_SERVICE_URL",
                                              txtEWSURL.Text.Trim,
                                              False, "")
            End If

        End If
        ' EXCHANGE_VERSION is written on every save, even when the Exchange URL above was blank or
        ' refused.
        mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "EXCHANGE_VERSION",
                                              ddEWSVersion.SelectedValue,
                                              False, "")

        'BQWS2009-89 Test Emailability using Exchange account.
        If txtDomainName.Text <> String.Empty Then
            ' Written only when the box is not empty, as are the Exchange account and login below,
            ' so clearing a box keeps the stored value. The check uses the untrimmed text, so a
            ' box holding only spaces writes an empty value.
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "EXCHANGE_DOMAIN_NAME",
                                              txtDomainName.Text.Trim,
                                              False, "")
        End If

        If txtEWSEmailAccount.Text <> String.Empty Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "EXCHANGE_EMAIL_ACCOUNT",
                                              txtEWSEmailAccount.Text.Trim,
                                              False, "")
        End If

        If txtEWSUserName.Text <> String.Empty Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                                              "EXCHANGE_LOGIN_ID",
                                              txtEWSUserName.Text.Trim,
                                              False, "")
        End If

        Dim lstrUserPWD As String = txtEWSPassword.Text.Trim

        ' A blank box keeps the existing password. The stored value is read and decrypted here,
        ' then written back encrypted again below. A non-blank entry replaces it.
        If lstrUserPWD = "" Then

            ' This reads the value the store held before this save, since nothing earlier in this
            ' method writes EXCHANGE_EMAIL_PASSWORD.
            lstrUserPWD = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), _
                                    "EXCHANGE_EMAIL_PASSWORD", "", False, "")

            If lstrUserPWD <> "" Then
                ' The stored value is decrypted so that the single DoEncrypt call below handles
                ' both a kept password and a newly typed one.
                lstrUserPWD = mdlEncryption.DoDecrypt(lstrUserPWD)
            End If

        End If

        ' Nothing is written when both the box and the stored value are empty.
        If lstrUserPWD <> "" Then
            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                              "EXCHANGE_EMAIL_PASSWORD", _
                                              mdlEncryption.DoEncrypt(lstrUserPWD), _
                                              False, "")
        End If


        ' ClientScriptManager emits only the first script block registered for a given type and
        ' key. Every alert on this page uses GetType(GlobalSettings) with "Alert Message". If a
        ' blank-password alert was registered above, this success message is dropped and the user
        ' sees only that alert.
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Data Saved Successfully.','MID') ; </script>")
        ' Session("gs_UserID") must be set, because ToString on a missing entry throws, and by
        ' then every setting is already saved.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Global Settings")
        'BQWS2009-154 - Decimal no can be **
        gs_DecimalPlacesForRates = Convert.ToInt16(ddDecNoRate.SelectedValue)
        ' The decimal places written near the start are applied to the running values and Session
        ' only here. An early return leaves the stored values changed while these keep their old
        ' values. Convert.ToInt16 throws if a dropdown value is not a whole number.
        HttpContext.Current.Session("DecimalPlacesForRates") = gs_DecimalPlacesForRates

        ' Units and amounts follow the rates pattern. The dropdown text is converted to Int16 and
        ' kept both in the running value and in Session.
        gs_DecimalPlacesForUnits = Convert.ToInt16(ddDecNoUnits.SelectedValue)
        HttpContext.Current.Session("DecimalPlacesForUnits") = gs_DecimalPlacesForUnits

        ' Amount places are applied last. If the conversion throws for rates or units above, this
        ' value and its Session entry keep their earlier state.
        gs_DecimalPlacesForAmounts = Convert.ToInt16(ddDecNo.SelectedValue)
        HttpContext.Current.Session("DecimalPlacesForAmounts") = gs_DecimalPlacesForAmounts

    End Sub


End Class
