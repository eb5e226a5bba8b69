' Loads the global settings page from the settings store. fp_BindControlsToPage reads each key
' through gf_GetSettings on the connection kept in Session("cnGlobal"), passing a fallback as the
' third argument, and writes the result into a checkbox, text box or drop-down. Flags become
' checkbox states through CBool, while dates, decimals and time increments go through helper
' conversions first. Several flags are cached in session: an entry already present there wins over
' the store, and the store is read only to fill a missing entry. The two payment terms write a
' default back when none is stored, and the routine ends by calling fp_ChangePasswordLabels.
Imports System.Net.Mail
Imports System.Globalization
Imports pbs.Helper
Imports System.Web
Imports System.Runtime.Serialization
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQL

Partial Public Class GlobalSettings
    Inherits BasePage

    ''' <summary>
    ''' Preconditions: Session("cnGlobal") must hold an OleDbConnection, because CType throws for
    ''' any other object type. The drop-downs whose SelectedValue is assigned or searched below must
    ''' already have their items, since stored values are matched against existing items. Most
    ''' lookups are not wrapped in Try, so a conversion error stops binding at that point and leaves
    ''' the later controls as they were.
    ''' </summary>
    Private Sub fp_BindControlsToPage()
        Dim strValue As String = String.Empty

        ' Items 0 to 6 of chkDaysOfWeek follow these seven keys in order, Sunday through Saturday.
        ' Any stored value other than "0" selects the day, so "1", "-1" or "True" all tick it.
        ' When nothing is stored, Sunday and Saturday fall back to "0" (cleared) and the five
        ' weekdays fall back to "1" (ticked).
        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_SUN", "0", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(0).Selected = True
        Else
            chkDaysOfWeek.Items(0).Selected = False
        End If

        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_MON", "1", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(1).Selected = True
        Else
            chkDaysOfWeek.Items(1).Selected = False

        End If

        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_TUE", "1", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(2).Selected = True
        Else
            chkDaysOfWeek.Items(2).Selected = False

        End If

        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_WED", "1", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(3).Selected = True
        Else
            chkDaysOfWeek.Items(3).Selected = False

        End If

        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_THU", "1", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(4).Selected = True
        Else
            chkDaysOfWeek.Items(4).Selected = False

        End If

        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_FRI", "1", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(5).Selected = True
        Else
            chkDaysOfWeek.Items(5).Selected = False

        End If

        strValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CHK_SAT", "0", False, "")
        If strValue <> "0" Then
            chkDaysOfWeek.Items(6).Selected = True
        Else
            chkDaysOfWeek.Items(6).Selected = False
        End If

        ' CBool reads "0" as False and any other number, such as "-1" or "1", as True; it also
        ' accepts "True" and "False". Any other stored text raises InvalidCastException, which
        ' nothing here catches. The same holds for every CBool(gf_GetSettings(...)) line below.
        chkAllowZeroHrTE.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))

        'SD 53153
        'AutoCompleted Project (Settings)
        If Session("AutoCompleted") IsNot Nothing Then
            ' When the session value is present, it decides the checkbox without touching the
            ' store. A later change to FRMBILLREV_AUTO_COMPLETED shows here only after this
            ' session entry is cleared. The same cache-first pattern is used for AllowNegTE,
            ' DoNotShowTotalsSys, SortRecentProjectInSTC, ShowAHrs, ShowBHrs and
            ' AUTO_INCR_PROJ_CODE.
            If Session("AutoCompleted") = True Then
                ichkAutoCompleteProject.Checked = True
            Else
                ichkAutoCompleteProject.Checked = False
            End If
        Else
            ' On the first bind the store is read once and the Boolean result is cached in
            ' session, so later binds take the branch above.
            Session("AutoCompleted") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, ""))
            ichkAutoCompleteProject.Checked = CBool(Session("AutoCompleted"))
        End If
        'SD 53153
        If Session("MaximumRecords") IsNot Nothing Then
            ' A cached maximum fills the text box. When nothing is cached, the branch below only
            ' caches the stored value (fallback "10000") and does not write itxtMaxRecords on this
            ' bind.
            itxtMaxRecords.Text = Session("MaximumRecords")
        Else
            Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "10000", False, "")
        End If

        'SD 55570 - change location to GlobalSettings
        If (HttpContext.Current.Session("Mode") = "HOST") Then

        Else
            ' The Report Center URL is loaded only outside HOST mode; in HOST mode
            ' txtReportCenterURL keeps whatever it already held.
            If Session("ReportCenterURL") IsNot Nothing Then

            Else
                ' The fallback URL is the request scheme, "://", the request authority and the
                ' application's virtual path, with "/ReportCenter/Default.aspx" appended. For
                ' example, scheme https, authority server:8443 and virtual path /app are joined in
                ' that order ahead of the page path. If any step throws, the empty string stays as
                ' the fallback.
                Dim reportCenterURL = ""
                Try
                    Dim request As HttpRequest = HttpContext.Current.Request
                    Dim appUrl As String = HttpRuntime.AppDomainAppVirtualPath

                    ' An empty or whitespace-only virtual path gets "/" appended before the pieces
                    ' are joined.
                    If String.IsNullOrWhiteSpace(appUrl) Then
                        appUrl += "/"
                    End If

                    Dim baseUrl As String = [String].Format("{0}://{1}{2}", request.Url.Scheme, request.Url.Authority, appUrl)

                    reportCenterURL = baseUrl + "/ReportCenter/Default.aspx"
                Catch ex As Exception

                End Try

                ' A stored REPORTCENTER_URL wins over the computed one. Either way the result is
                ' cached in session, so later binds skip both the URL building and the store
                ' lookup.
                Session("ReportCenterURL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTCENTER_URL", reportCenterURL, False, "")
            End If
            txtReportCenterURL.Text = Session("ReportCenterURL")

        End If


        ' The stored number is read with the braced "{1000}" fallback, as VB_LASTVBNUM and
        ' PO_LASTPONUM below. The retainer invoice number is stored without braces, with its prefix
        ' and suffix kept as separate settings.
        If Session("LastInvNum") IsNot Nothing Then
            itxtLastPrintInvoice.Text = Session("LastInvNum").ToString
        Else
            ' gp_GetLastInvNum must leave a value in Session("LastInvNum"), because the next line
            ' reads it straight back and calls ToString on it.
            gp_GetLastInvNum(Session, -1)
            itxtLastPrintInvoice.Text = Session("LastInvNum").ToString
        End If


        ' These are four day windows, backward and forward, for time entry and expense entry
        ' dates, each falling back to "365". The text is shown as stored, with no numeric check.
        itxtDateEntOlder.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        itxtDateEntGreater.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
        itxtDateEntOlderexp.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        itxtDateEntGreaterexp.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")

        ' AllowNegTE
        If Session("AllowNegTE") IsNot Nothing Then
            If Session("AllowNegTE") = True Then
                ichkAllowNegTE.Checked = True
            Else
                ichkAllowNegTE.Checked = False
            End If
        Else
            Session("AllowNegTE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
            ichkAllowNegTE.Checked = CBool(Session("AllowNegTE"))
        End If

        'DoNotShowTotalsSys
        If Session("DoNotShowTotalsSys") IsNot Nothing Then
            If Session("DoNotShowTotalsSys") = True Then
                ichkDoNotShowTotals.Checked = True
            Else
                ichkDoNotShowTotals.Checked = False
            End If
        Else
            Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TOTALS_SYS", "1", False, ""))
            ichkDoNotShowTotals.Checked = CBool(Session("DoNotShowTotalsSys"))
        End If

        ' GlobalShowWeekends is set to "True" on every bind; no stored setting is consulted for
        ' it.
        Session("GlobalShowWeekends") = "True"
        'SortRecentProjectInSTC
        If Session("SortRecentProjectInSTC") IsNot Nothing Then
            If Session("SortRecentProjectInSTC") = True Then
                chkSortRecentProjectInSTC.Checked = True
            Else
                chkSortRecentProjectInSTC.Checked = False
            End If
        Else
            Session("SortRecentProjectInSTC") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GLOBAL_SORTPROJECTID_STC", "0", False, ""))
            chkSortRecentProjectInSTC.Checked = CBool(Session("SortRecentProjectInSTC"))
        End If

        'show ahrs and bhrs
        If Session("ShowAHrs") IsNot Nothing Then
            If Session("ShowAHrs") = True Then
                ichkShowAHrs.Checked = True
            Else
                ichkShowAHrs.Checked = False
            End If
        Else
            Session("ShowAHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "1", False, ""))
            ichkShowAHrs.Checked = CBool(Session("ShowAHrs"))
        End If
        'bhrs
        If Session("ShowBHrs") IsNot Nothing Then
            If Session("ShowBHrs") = True Then
                ichkShowBHrs.Checked = True
            Else
                ichkShowBHrs.Checked = False
            End If
        Else
            Session("ShowBHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_B_HRS", "1", False, ""))
            ichkShowBHrs.Checked = CBool(Session("ShowBHrs"))
        End If

        chkCompareAmountSpentWithBudget.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_COMPAREAMOUNTSPENTWITHBUDGET", "0", False, ""))

        chkTEMemoRequired.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, ""))

        chkAutoApproveTEEmp.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, ""))

        chkIgnoreOT.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_IGNORE_OT", "0", False, ""))
        chkAutoApproveELEmp.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, ""))

        chkELMemoRequired.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, ""))
        ' These two flags fall back to "-1" instead of "0". CBool turns that into True, so the
        ' checkboxes start ticked when the key has never been saved.
        chkELShowPurchaseTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_SHOWPURCHASETAX", "-1", False, ""))
        chkShowELForeignAmt.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_SHOWFOREIGNCOST", "-1", False, ""))

        chkPromptSubmitTEEntries.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, ""))
        chkShowXtra.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SHOW_XTRA", "0", False, ""))

        If Session("AUTO_INCR_PROJ_CODE") IsNot Nothing Then
            ' On the cached path, MODULE_LAST_PROJECTID is re-read from the store into
            ' Session("LastProjectID") whether the flag is on or off. The last project ID shown is
            ' therefore current even though the flag itself comes from the cache.
            If Session("AUTO_INCR_PROJ_CODE") = True Then
                chkAutoIncrProjCode.Checked = True
                Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", String.Empty, False, "")
                If Session("LastProjectID") IsNot Nothing Then
                    txtAutoIncrProjCode.Text = Session("LastProjectID").ToString
                Else
                    txtAutoIncrProjCode.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", String.Empty, False, "")
                End If
            Else
                chkAutoIncrProjCode.Checked = False
                Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", String.Empty, False, "")
                txtAutoIncrProjCode.Text = Session("LastProjectID").ToString
            End If
        Else
            ' On the first bind the flag is read from AUTO_PROJECTID and cached. The last project
            ' ID is loaded only when the flag is on; with the flag off, txtAutoIncrProjCode is not
            ' written on this bind.
            Session("AUTO_INCR_PROJ_CODE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "0", False, ""))
            chkAutoIncrProjCode.Checked = CBool(Session("AUTO_INCR_PROJ_CODE"))
            If Session("AUTO_INCR_PROJ_CODE") = True Then
                Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", String.Empty, False, "")
                txtAutoIncrProjCode.Text = Session("LastProjectID").ToString
            End If
        End If
        chkDuplicatePO.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PO_ALLOW_DUPLICATE_PO_NUMBER", "0", False, ""))
        chkDuplicateVB.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_ALLOW_DUPLICATE_VB_NUMBER", "0", False, ""))


        ' Standard weekly and daily hours have an empty fallback, so both boxes stay blank until
        ' values are saved.
        txtEmpStndHrsWeek.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDWEEKHRS", String.Empty, False, "")
        txtEmpStndHrsDay.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDDAYHRS", String.Empty, False, "")

        Dim strActVacTx As String = ""
        ' Each default activity code (vacation, sick, holiday and comp time) is read with its own
        ' "GEN:..." fallback and handed to gf_HandleMissingComboItem for its drop-down.
        ' strActVacTx is reused for all four reads.
        strActVacTx = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        gf_HandleMissingComboItem(ddVacationTime, strActVacTx, False, True)
        strActVacTx = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        gf_HandleMissingComboItem(ddSickTime, strActVacTx, False, True)
        strActVacTx = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        gf_HandleMissingComboItem(ddHolidayTime, strActVacTx, False, True)
        strActVacTx = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")
        gf_HandleMissingComboItem(ddCompTime, strActVacTx, False, True)

        ' The same four keys are read a second time and cached under the gs_DefaultGEN* session
        ' names, so readers of those entries do not have to go back to the store.
        ' HttpContext.Current.Session here is the same session as the page's Session.
        HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' On a populated DropDownList, assigning a SelectedValue that matches no item throws
        ' ArgumentOutOfRangeException. The stored decimal-place counts ("2" by default) and week
        ' start day must therefore equal item values.
        ddDecNo.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES", "2", False, "")
        ddDecNoUnits.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_UNITS", "2", False, "")
        ddDecNoRate.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_RATE", "2", False, "")
        ' The week-start fallback is the current culture's first day name in upper case, for
        ' example "SUNDAY" under en-US.
        ddDaysofWeek.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0).ToUpper, False, "")
        ' Tax rates 1 to 3 are shown as stored text with fallback "0". Unlike the interest and tax
        ' ceiling fields, they get no decimal conversion.
        txtRate1.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX1AMT", "0", False, "")
        txtRate2.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX2AMT", "0", False, "")
        txtRate3.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX3AMT", "0", False, "")

        ' The fallback is today's date ten years back, passed through MakeUSDATE. The stored text
        ' is split on "/" and its first two parts are swapped before gf_ConvertDateToString:
        ' "03/15/2020" becomes the arguments "15", "03", "2020". The result goes through CDate and
        ' back to text for the box.
        Dim strDate As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYBEGIN", MakeUSDATE(Now.AddYears(-10), False), False, "")
        ' Any failure, such as fewer than three parts or an unparsable date, is swallowed by the
        ' empty Catch, and the text box keeps its previous text.
        Try
            If strDate <> "" Then
                Dim strDateArr() As String = strDate.Split("/")
                txtYearFirstDay.Text = CDate(gf_ConvertDateToString(strDateArr(1), strDateArr(0), strDateArr(2)))
            Else
                txtYearFirstDay.Text = ""
            End If
        Catch
        End Try


        ' The fiscal year end is parsed the same way, with a fallback one year ahead of today.
        Dim strEndDate As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYEND", MakeUSDATE(Now.AddYears(1), False), False, "")
        Try
            If strEndDate <> "" Then
                Dim strDateArr() As String = strEndDate.Split("/")
                txtYearLastDay.Text = CDate(gf_ConvertDateToString(strDateArr(1), strDateArr(0), strDateArr(2)))
            Else
                txtYearLastDay.Text = ""
            End If
        Catch
        End Try

        ' The fallbacks "1.5" and "45" use a period as separator. Both values pass through
        ' gf_ConvertUSNumToGlobalDecimal before they reach the text boxes.
        txtInterestRate.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "INTEREST_RATE", "1.5", False, ""))
        txtIntrestDays.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "INTEREST_DAYS", "45", False, ""))
        ' The stored text, or the fallback, must equal an item value of ddCalculationMethod for
        ' the SelectedValue assignment to succeed.
        ddCalculationMethod.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", "137 Method", False, "")
        chkShowReferenceNoOnInvoices.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_SHOW_ELECTRONIC_REFERENCENO_ON_INVOICE", "0", False, ""))

        chkDCAACompliant.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CMPT", "0", False, ""))
        chkPwdClosingDate.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CLOSINGDATEPWD", "0", False, ""))

        'SD 39026
        txtMinBillAmt.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", "0", False, "")
        'SD 39026
        txtAgingPeriod.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMREPORTS_AGING", "30", False, "")
        chkContAmtIncTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "0", False, ""))
        ' This reads FRMBILLREV_AUTO_COMPLETED straight from the store. ichkAutoCompleteProject
        ' above uses the same key through Session("AutoCompleted"), so the two checkboxes can
        ' disagree when the session copy is older than the stored value.
        chkMrkProCompWenBilled.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, ""))
        chkRevWrtUpWrtDwnWenInvRev.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, ""))
        chkShowProjMemoOnInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "0", False, ""))
        ' This fallback is the text "False" rather than "0"; CBool reads both as False.
        chkShowBillingThruOnInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "False", False, ""))

        chkAutoApplyRet.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, ""))

        'Include Timeentry attachments
        chkTElnkInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_LINK_TEATTACHMENTS", "0", False, ""))
        'Include ExpenseLog attachments
        chkELlnkInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_LINK_ELATTACHMENTS", "0", False, ""))
        'BSW-3163 Auto-track project changes
        chkAutoTrackProjectChanges.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_PROJECT_TRACKING", "-1", False, ""))

        chkExpensePartOfContractAmt.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EXPENSE_PART_OF_CONTRACT", "0", False, ""))

        ' BQ-3099
        chkSkipWUDForExtraTE.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_WUD_XTRATIME", "0", False, ""))

        Try
            ' DisplayExceptions comes only from session and is never read from the store here.
            ' "-1" ticks the box, any other value unticks it, and if the comparison throws, the
            ' box is unticked.
            If Session("DisplayExceptions") = "-1" Then
                chkDisplayErrorMsg.Checked = True
            Else
                chkDisplayErrorMsg.Checked = False
            End If
        Catch ex As Exception
            chkDisplayErrorMsg.Checked = False
        End Try

        saveUpdateMsgAlerts.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE", "-1", False, ""))

        chkAllowZeroRatesSFS.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, ""))

        chkPreprintStatement.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_PREPRINTSTATEMENT", "0", False, ""))

        chkShowAccountSummary.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, ""))

        chkShowTEMemo.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_TE_MEMO", "0", False, ""))

        chkShowGST.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "0", False, ""))
        chkShowRetainerSummary.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RETAINER_SUMMARY", "0", False, ""))
        chkShowRates.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RATES", "-1", False, ""))

        chkPasswordRule.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, ""))

        chkHNBTEI.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "0", False, ""))
        chkHNBEEI.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "0", False, ""))

        chkShowCountryInClientAddress.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_SHOW_COUNTRY_IN_CLIENT_ADDRESS", "0", False, ""))

        chkUseRatesInActivityCodes.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))

        chkAllowReceiveUnapprovedPO.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, ""))

        'Discount (Settings)
        chkApplyDiscountToPreTaxAmount.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, ""))

        'BSW-2719 Email invoice on payment receive (Settings)
        chkEmailInvoiceOnPaymentReceive.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", "-1", False, ""))

        chkEmailRetainerReceipt.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_ON_RETAINER_RECEIVE", "-1", False, ""))

        ' The time increment fallback is built from gs_decChar, so it reads "0,25" where that
        ' separator is a comma and "0.25" where it is a period. The value is converted by
        ' gf_ConvertDecimalInToTime before display, and an empty stored value leaves the box as it
        ' was.
        Dim strVal As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", "0" & gs_decChar & "25", False, "")
        If strVal <> "" Then

            txtMinTIncVal.Text = gf_ConvertDecimalInToTime(strVal)
        End If

        chkTETax1.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX1HIDE", "0", False, ""))
        chkTETax2.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX2HIDE", "0", False, ""))
        chkTETax3.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX3HIDE", "0", False, ""))
        chkELTax1.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX1HIDE", "0", False, ""))
        chkELTax2.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX2HIDE", "0", False, ""))
        chkELTax3.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX3HIDE", "0", False, ""))

        chkTEAuto.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, ""))
        chkAppExpLog.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
        chkTnEentryEval.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))


        ' Each invoice type has its own template key holding a relative report path, and several
        ' types share the same fallback file.
        txtDIFixed.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtDIHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
        txtDIHnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
        txtDIMarketing.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
        txtDIOverhead.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
        txtDIPercent.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtRecurring.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtRecurringHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGPLUSHOURLYINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtDITnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtDIManual.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
        txtDIJoin.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
        txtCostPlus.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")

        ' Statement templates use the same scheme. Every type except the retainer invoice falls
        ' back to the same by-project statement report.
        txtDSFixed.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDST", "Billing\Statement(by project).rpt", False, "")
        txtDSHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYST", "Billing\Statement(by project).rpt", False, "")
        txtDSHnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEST", "Billing\Statement(by project).rpt", False, "")
        txtDSMarketing.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGST", "Billing\Statement(by project).rpt", False, "")
        txtDSOverhead.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADST", "Billing\Statement(by project).rpt", False, "")
        txtDSPercent.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEST", "Billing\Statement(by project).rpt", False, "")
        txtDSRecurring.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGST", "Billing\Statement(by project).rpt", False, "")
        txtDSRnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEST", "Billing\Statement(by project).rpt", False, "")
        txtDSManual.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALST", "Billing\Statement(by project).rpt", False, "")
        txtDSRetainer.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RETAINERINVOICE", "Payment\Retainer Invoice.rpt", False, "")

        'tax
        txtMainServiceTaxCT.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_MSTCEILING", "0", False, ""))
        ' The tax ceiling and apply values get the same decimal conversion as the interest rate,
        ' each with fallback "0".
        txtMainExpenseTaxCT.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_METCEILING", "0", False, ""))
        txtMainServiceTax.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_MSTAPPLY", "0", False, ""))
        txtMainExpenseTax.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_METAPPLY", "0", False, ""))


        ' Array order fixes the item indexes: Network, Specified Pickup Directory and Pickup from
        ' IIS are 0 to 2, and Anonymous, Basic and NTLM are 0 to 2. The stored codes below map
        ' onto these indexes, so reordering an array changes which option a stored code selects.
        Dim ddForDelMathod() As String = {"Network", "Specified Pickup Directory", "Pickup from IIS"}
        Dim ddAuthenMethod() As String = {"Anonymous", "Basic", "NTLM"}

        ddAuthenticate.DataSource = ddAuthenMethod
        ddDeliveryMethod.DataSource = ddForDelMathod

        ' Binding must come before the stored codes are applied, because SelectedIndex can only
        ' point at items that already exist.
        ddAuthenticate.DataBind()
        ddDeliveryMethod.DataBind()

        txtOutGoingMailServer.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingMailServer", String.Empty, False, "")

        txtLoginID.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", String.Empty, False, "")

        txtPassword.TextMode = TextBoxMode.Password
        ' The stored SMTP password is decrypted with DoDecrypt before it is assigned to a box
        ' switched to password mode.
        txtPassword.Text = DoDecrypt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", String.Empty, False, ""))


        chkUseSMTPServerAuth.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseAuthentication", "-1", False, ""))

        ' Stored codes "1", "2" and "3" select indexes 0, 1 and 2, so the fallback "2" selects
        ' Basic. Any other code matches no Case, and the list keeps its current selection.
        Dim strAuthenType As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpAuthType", "2", False, "")
        Select Case strAuthenType
            Case "1"
                ddAuthenticate.SelectedIndex = 0

            Case "2"
                ddAuthenticate.SelectedIndex = 1

            Case "3"
                ddAuthenticate.SelectedIndex = 2

        End Select

        ' BQ-3522
        'set up default value for the delivery method
        Dim strDMationType As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpDeliveryMethod", "1", False, "")
        ' Delivery codes use the same one-based mapping; the fallback "1" selects Network.
        Select Case strDMationType
            Case "1"
                ddDeliveryMethod.SelectedIndex = 0

            Case "2"
                ddDeliveryMethod.SelectedIndex = 1

            Case "3"
                ddDeliveryMethod.SelectedIndex = 2

        End Select

        txtUserName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserName", String.Empty, False, "")

        txtUserPassword.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserPassword", String.Empty, False, "")
        ' The SMTP port falls back to "25" and is shown as text without a range check; SSL falls
        ' back to "0", which leaves the box unticked.
        txtPortNo.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPortNo", "25", False, "")
        txtDirName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPickupDirname", String.Empty, False, "")
        chkUseSSL.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseSSL", "0", False, ""))


        txtYourName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTP_YOUR_NAME", String.Empty, False, "")
        txtEmlFrom.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", String.Empty, False, "")
        txtMailCC.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_CC", String.Empty, False, "")
        txtMailBCC.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_BCC", String.Empty, False, "")

        ' The self-service time increment falls back to "15" and is shown as stored text.
        txtSSTimeIncr.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SSTIMEINCR", "15", False, "")
        txtLstVB.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "{1000}", False, "")
        txtLastPurchaseOrderNo.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PO_LASTPONUM", "{1000}", False, "")

        txtRIPrefix.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_PREFIX", String.Empty, False, "")
        txtRISuffix.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_SUFIX", String.Empty, False, "")
        txtRetainerInvoiceNumber.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER", "1000", False, "")
        chkMSTExcludeServTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "0", False, ""))
        chkMETExcludeExpTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "0", False, ""))

        ' These "-1" fallbacks (billable-hours evaluation, start/stop B hours, and memo on
        ' invoices two lines down) leave the checkboxes ticked when the keys are absent.
        chkEvalTEBillableHrs.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, ""))
        chkBHrsOnly.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, ""))
        chkStartStopBHrs.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, ""))

        chkShowMemoOnInvoice.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, ""))
        chkShowMemoOnJournal.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, ""))

        txtShowPatchUpdate.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOWPATCHUPDATEMESSAGE", "", False, "")
        'BSW - 3016 - Add URL Address for Currency Exchange
        txtCurrencyExRatesURL.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CURRENCY_EXCHANGE_RATES_URL", "", False, "")

        'disclaimer
        chkGSDisclaimer.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SECURITY_CHKSHOWDISCLAIMER", "0", False, ""))
        txtGSDisclaimerMsg.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SECURITY_TXTDISCLAIMER", "By using this program, I certify all time reported to be complete and accurate.", False, "")


        ' The fallback above only covers a missing key. This check also restores the standard text
        ' when the stored message is empty or whitespace-only.
        If txtGSDisclaimerMsg.Text.Trim = "" Then
            txtGSDisclaimerMsg.Text = "By using this program, I certify all time reported to be complete and accurate."
        End If

        'BQ-3550 Exchange Web Service setting (Setting)
        txtEWSURL.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXCHANGE_WEB_SERVICE_URL", "", False, "")

        ' The Exchange version is applied only when one is stored. An empty value keeps
        ' ddEWSVersion's existing selection instead of attempting a SelectedValue match.
        Dim ewsVersion As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXCHANGE_VERSION", "", False, "")
        If ewsVersion <> "" Then
            Me.ddEWSVersion.SelectedValue = ewsVersion
        End If

        txtDomainName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXCHANGE_DOMAIN_NAME", "", False, "")
        txtEWSEmailAccount.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXCHANGE_EMAIL_ACCOUNT", "", False, "")
        txtEWSUserName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXCHANGE_LOGIN_ID", "", False, "")

        'Client Payment term (Default Settings)
        Dim strTerm As String = ""
        strTerm = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CLIENT_TERM", "", False, "")


        ' An empty term, or one equal to Guid.Empty's text, counts as unset. In that case the item
        ' whose text is "Net 30" is selected and its value is written back with gf_WriteSettings,
        ' so binding the page also saves this default. If no item has that text, IndexOf returns
        ' -1 and the selection is cleared. Any other stored term goes to
        ' gf_HandleMissingComboItem.
        Select Case strTerm
            Case System.Guid.Empty.ToString, String.Empty
                ddPaymentTermClient.SelectedIndex = ddPaymentTermClient.Items.IndexOf(ddPaymentTermClient.Items.FindByText("Net 30"))
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CLIENT_TERM", Me.ddPaymentTermClient.SelectedValue.ToString, False, "")
            Case Else
                gf_HandleMissingComboItem(ddPaymentTermClient, strTerm, False, False)
        End Select


        'Vendor Payment term (Default Settings)
        strTerm = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_VENDOR_TERM", "", False, "")
        ' The vendor term follows the same rule and writes GENERAL_VENDOR_TERM.
        Select Case strTerm
            Case System.Guid.Empty.ToString, String.Empty
                ddPaymentTermVendor.SelectedIndex = ddPaymentTermVendor.Items.IndexOf(ddPaymentTermVendor.Items.FindByText("Net 30"))
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_VENDOR_TERM", Me.ddPaymentTermVendor.SelectedValue.ToString, False, "")
            Case Else
                gf_HandleMissingComboItem(ddPaymentTermVendor, strTerm, False, False)
        End Select

        'Default Project Classification
        Dim strClassId As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", String.Empty, False, "")
        ' An empty class ID skips this block, leaving ddDefClass and txtInactiveDefClass as they
        ' were. A non-empty ID is kept in ViewState("DefClassID") so it survives postbacks.
        If strClassId <> String.Empty Then
            ViewState("DefClassID") = strClassId
            ' For an inactive class, the drop-down is reset to its first item and the class name
            ' appears in the read-only txtInactiveDefClass; ReadOnly is lifted only while the text
            ' is set. An active class goes to gf_HandleMissingComboItem, and the text box is
            ' hidden.
            If gf_IsClassInActive(strClassId) = True Then
                txtInactiveDefClass.Visible = True
                txtInactiveDefClass.ReadOnly = False
                txtInactiveDefClass.Text = gf_GetClassName(strClassId)
                txtInactiveDefClass.ReadOnly = True
                ddDefClass.SelectedIndex = 0
            Else
                gf_HandleMissingComboItem(ddDefClass, strClassId, False, True)
                txtInactiveDefClass.Visible = False
                txtInactiveDefClass.ReadOnly = True
            End If
        End If

        chkForceStrongPassword.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_STRONG_PWD", "0", False, ""))
        ' The password reset interval falls back to "30" and is shown as text.
        txtResetDays.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_STRONG_PWD_DAYS", "30", False, "")


        ' fp_ChangePasswordLabels runs last, after chkForceStrongPassword and every other control
        ' above has been set.
        fp_ChangePasswordLabels()
    End Sub

End Class
