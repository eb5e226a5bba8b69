' Fills the user-preference page's controls from stored settings for the current user, read
' through gf_GetSettings with the connection held in Session("cnGlobal") and the user ID taken
' from Session("gs_UserID"). One private routine does all the work from top to bottom. Each
' setting is fetched with a default that applies when nothing is stored, is often also cached in a
' Session entry, and is then mapped onto a check box, drop-down, radio list or text box. A few
' entries are loaded only when missing from the session, so a value already in the session wins
' over the stored one. The time drop-downs are filled before their defaults are selected, and the
' calendar fields fall back to site-wide Exchange settings when the user has none.
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Caching
Imports System.Data.OleDb
Imports MeldaZa

Partial Class UserPreference
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns nothing and runs in a fixed order. It reads session state and writes both Session
    ''' entries and control state, and one branch also writes a setting back to the store.
    ''' Session("gs_UserID") must hold the user ID, because nearly every lookup calls ToUpper or
    ''' UCase on it.
    ''' </summary>
    Private Sub fp_BindControlsToPage()
        ' A value already cached in the session takes precedence. The stored setting is read only
        ' when this entry is absent, and that read also fills the cache.
        If Not Session("RBAddNewModeTE") Is Nothing Then
            If Session("RBAddNewModeTE") Then
                ichkRBAddNewModeTE.Checked = True
            Else
                ichkRBAddNewModeTE.Checked = False
            End If
        Else
            ' The default "1" goes through CBool as True, so when no row is stored the TE check
            ' box starts checked and True is cached.
            Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "1", True, Session("gs_UserID").ToUpper))

            ichkRBAddNewModeTE.Checked = Session("RBAddNewModeTE")
        End If

        If Not Session("RBAddNewModeEE") Is Nothing Then
            If Session("RBAddNewModeEE") Then
                ichkRBAddNewModeEE.Checked = True
            Else
                ichkRBAddNewModeEE.Checked = False
            End If
        Else
            ' This is the EE counterpart, but its default "0" converts to False, so the box starts
            ' unchecked when nothing is stored.
            Session("RBAddNewModeEE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_EE", "0", True, Session("gs_UserID").ToUpper))

            ichkRBAddNewModeEE.Checked = Session("RBAddNewModeEE")
        End If

        ' Unlike the two entries above, this one is reloaded from the store on every call and
        ' overwrites whatever the session held.
        Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, Session("gs_UserID").ToUpper))

        If Session("SHOW_START_STOP") = True Then
            chkStartStopTime.Checked = True
        Else
            chkStartStopTime.Checked = False
        End If

        ' CBool makes the session value a Boolean, which the next test then compares with the text
        ' "False". Only a value equal to that clears the box, and any other result checks it.
        Session("ShowTax1FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", "False", True, Session("gs_UserID").ToUpper))

        If Session("ShowTax1FieldforTE") = "False" Then
            ichkTax1FieldforTE.Checked = False
        Else
            ichkTax1FieldforTE.Checked = True
        End If

        ' This follows the same pattern as the first tax field, with its own key and session
        ' entry.
        Session("ShowTax2FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", "False", True, Session("gs_UserID").ToUpper))

        If Session("ShowTax2FieldforTE") = "False" Then
            ichkTax2FieldforTE.Checked = False
        Else
            ichkTax2FieldforTE.Checked = True
        End If

        Session("ShowTax3FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", "False", True, Session("gs_UserID").ToUpper))

        If Session("ShowTax3FieldforTE") = "False" Then
            ichkTax3FieldforTE.Checked = False
        Else
            ichkTax3FieldforTE.Checked = True
        End If

        If Session("AUTOFILL_SIMPLE_TC") Is Nothing = False Then
            If Session("AUTOFILL_SIMPLE_TC") = True Then
                chkAutoFillSimpleTE.Checked = True
            Else
                chkAutoFillSimpleTE.Checked = False
            End If
        Else
            ' The default "-1" converts to True through CBool, so simple-timecard autofill starts
            ' checked when no setting exists.
            Session("AUTOFILL_SIMPLE_TC") = CBool(gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_TC", "-1", True, Session("gs_UserID").ToUpper))

            chkAutoFillSimpleTE.Checked = Session("AUTOFILL_SIMPLE_TC")
        End If

        If Session("AUTOFILL_SIMPLE_ROWCOUNT") Is Nothing = False Then
            ' An empty cached text falls back to 10. The cached or stored value must match an item
            ' in ddAutoFillSimpleTECount, because the ListControl SelectedValue setter rejects a
            ' value that is not in its items.
            If Session("AUTOFILL_SIMPLE_ROWCOUNT") <> "" Then
                ddAutoFillSimpleTECount.SelectedValue = Session("AUTOFILL_SIMPLE_ROWCOUNT")
            Else
                ddAutoFillSimpleTECount.SelectedValue = 10
            End If
        Else
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper)

            ddAutoFillSimpleTECount.SelectedValue = Session("AUTOFILL_SIMPLE_ROWCOUNT")
        End If

        If Session("NOTIFY_PROJECT_DUE_DATE") Is Nothing = False Then
            If Session("NOTIFY_PROJECT_DUE_DATE") = True Then
                chkNotifyProjectDueDate.Checked = True
            Else
                chkNotifyProjectDueDate.Checked = False
            End If
        Else
            ' There is no CBool here, so the session holds the raw setting text. The Checked
            ' assignment converts it implicitly, and the default "0" becomes False.
            Session("NOTIFY_PROJECT_DUE_DATE") = gf_GetSettings(Session("cnGlobal"), "NOTIFY_PROJECT_DUE_DATE", "0", True, Session("gs_UserID").ToUpper)

            chkNotifyProjectDueDate.Checked = Session("NOTIFY_PROJECT_DUE_DATE")
        End If

        If Session("NOTIFY_PROJECT_DUE_DATE_DAYS") Is Nothing = False Then
            If Session("NOTIFY_PROJECT_DUE_DATE_DAYS") <> "" Then
                ' The cached number is used as a list index, not as a value. With the default "7"
                ' the eighth item is selected, so the item order in ddNotifyProjectDueDate has to
                ' line up with the day counts.
                ddNotifyProjectDueDate.SelectedIndex = Session("NOTIFY_PROJECT_DUE_DATE_DAYS")
            Else
                ddNotifyProjectDueDate.SelectedIndex = 7
            End If
        Else
            ' This stores the raw text, which the next line converts to an index. For example, a
            ' stored "3" selects the fourth item.
            Session("NOTIFY_PROJECT_DUE_DATE_DAYS") = gf_GetSettings(Session("cnGlobal"), "NOTIFY_PROJECT_DUE_DATE_DAYS", "7", True, Session("gs_UserID").ToUpper)

            ddNotifyProjectDueDate.SelectedIndex = Session("NOTIFY_PROJECT_DUE_DATE_DAYS")
        End If


        ' The EE tax fields repeat the TE pattern: each is reloaded on every call, cached as a
        ' Boolean and compared with "False".
        Session("ShowTax1FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_EE", "False", True, Session("gs_UserID").ToUpper))

        If Session("ShowTax1FieldforEE") = "False" Then
            ichkTax1FieldforEE.Checked = False
        Else
            ichkTax1FieldforEE.Checked = True
        End If

        Session("ShowTax2FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_EE", "False", True, Session("gs_UserID").ToUpper))

        If Session("ShowTax2FieldforEE") = "False" Then
            ichkTax2FieldforEE.Checked = False
        Else
            ichkTax2FieldforEE.Checked = True
        End If

        Session("ShowTax3FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_EE", "False", True, Session("gs_UserID").ToUpper))

        If Session("ShowTax3FieldforEE") = "False" Then
            ichkTax3FieldforEE.Checked = False
        Else
            ichkTax3FieldforEE.Checked = True
        End If

        ' These keys embed the user ID in the key itself, so for user "abc" the key becomes
        ' "ABC_NOTIFY_BUDGET_APPREJ". The text result is converted to Boolean when it is assigned
        ' to Checked, so the default "0" leaves the box unchecked.
        chkMySubmittedBudget.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_BUDGET_APPREJ", "0", False, Session("gs_UserID").ToUpper)
        chkMySubmittedEstimate.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_ESTIMATE_APPREJ", "0", False, Session("gs_UserID").ToUpper)

        chkMeSubmittedBudget.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_BUDGET_VIA_EMAIL", "0", False, Session("gs_UserID").ToUpper)
        chkMeSubmittedEstimate.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_ESTIMATE_VIA_EMAIL", "0", False, Session("gs_UserID").ToUpper)

        ' Each Other field is reloaded on every call and cached as a Boolean before it sets its
        ' check box. The six EE fields and the six TE fields below share this form.
        Session("ShowOther1FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_EE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther1FieldforEE.Checked = Session("ShowOther1FieldforEE")

        Session("ShowOther2FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_EE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther2FieldforEE.Checked = Session("ShowOther2FieldforEE")

        Session("ShowOther3FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_EE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther3FieldforEE.Checked = Session("ShowOther3FieldforEE")

        Session("ShowOther4FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER4_FLD_EE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther4FieldforEE.Checked = Session("ShowOther4FieldforEE")

        Session("ShowOther5FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER5_FLD_EE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther5FieldforEE.Checked = Session("ShowOther5FieldforEE")

        Session("ShowOther6FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER6_FLD_EE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther6FieldforEE.Checked = Session("ShowOther6FieldforEE")


        Session("ShowOther1FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther1FieldforTE.Checked = Session("ShowOther1FieldforTE")

        Session("ShowOther2FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther2FieldforTE.Checked = Session("ShowOther2FieldforTE")

        Session("ShowOther3FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther3FieldforTE.Checked = Session("ShowOther3FieldforTE")

        Session("ShowOther4FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER4_FLD_TE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther4FieldforTE.Checked = Session("ShowOther4FieldforTE")

        Session("ShowOther5FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER5_FLD_TE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther5FieldforTE.Checked = Session("ShowOther5FieldforTE")

        Session("ShowOther6FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER6_FLD_TE", "0", True, Session("gs_UserID").ToUpper))

        chkbOther6FieldforTE.Checked = Session("ShowOther6FieldforTE")


        ' These are e-mail notification flags with user-prefixed keys, read without touching the
        ' session.
        chkEmailMeTEApproval.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_TNEAPPREJ_VIA_EMAIL", "0", False, Session("gs_UserID").ToUpper)
        chkEmailMeTEReject.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_TNEREJ_VIA_EMAIL", "0", False, Session("gs_UserID").ToUpper)
        chkEmailMeInvoiceApproval.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToUpper & "_NOTIFY_INV_VIA_EMAIL", "0", False, Session("gs_UserID").ToUpper)

        chkShowProjectAssignTab.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_PROJECT_ASSIGN_TAB", "0", True, Session("gs_UserID").ToUpper)

        ' The key is still built from the upper-cased user ID, but the last argument is an empty
        ' string, unlike the user-prefixed reads above that also pass the user ID.
        chkNotifyViaEmail.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_VIA_EMAIL", "0", False, "")
        chkEmailMePOApproval.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PO_VIA_EMAIL", "0", False, "")

        chkEmailMeVBApproval.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_VB_VIA_EMAIL", "0", False, "")

        ' Each stored message body is passed through CRTF2Text before it goes into its text box.
        ' An unset body arrives as the empty default.
        txtEmailBdyInvoices.Text = CRTF2Text(gf_GetSettings(Session("cnGlobal"), "EMAIL_MESSAGE", "", True, UCase(Session("gs_UserID"))))
        txtEmailBdyReports.Text = CRTF2Text(gf_GetSettings(Session("cnGlobal"), "EMAIL_MESSAGEREPORTS", "", True, UCase(Session("gs_UserID"))))
        txtEmailBdyStatements.Text = CRTF2Text(gf_GetSettings(Session("cnGlobal"), "EMAIL_MESSAGESTATEMENTS", "", True, UCase(Session("gs_UserID"))))


        chkEmailMePTORequestApprovalReject.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0", False, "")
        chkEmailMePTORequestSubmitMe.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PTO_VIA_EMAIL", "0", False, "")

        chkRememberMyLastVisitedPage.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "")

        chkToDoTasksAssignedToMe.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_TODO_VIA_EMAIL", "0", False, "")
        chkAllocateHoursUnitsToMe.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ALLOCATE_VIA_EMAIL", "0", False, "")


        ' This one setting drives two check boxes through the code value tested below.
        Dim sVal As String = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
        ' "3" checks both boxes, "2" checks only the WS-messages box, and "1" checks only the
        ' e-mail box. Any other value, including the default "0", checks both.
        If sVal = "3" Then
            chkSendEmail.Checked = True
            chkSendWSMessages.Checked = True
        ElseIf sVal = "2" Then
            chkSendEmail.Checked = False
            chkSendWSMessages.Checked = True
        ElseIf sVal = "1" Then
            chkSendEmail.Checked = True
            chkSendWSMessages.Checked = False
        Else
            chkSendEmail.Checked = True
            chkSendWSMessages.Checked = True
        End If

        chkDefaultCurrentWeekSimpleTE.Checked = gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK", "0", False, "")
        ' Unlike the other notification flags, this key is not user-prefixed. It is read with True
        ' and the upper-cased user ID.
        chkEmailMeMyInvoiceStatus.Checked = gf_GetSettings(Session("cnGlobal"), "NOTIFY_INVOICE_APPROVED_REJECTED", "0", True, UCase(Session("gs_UserID")))


        'POPULATE TIME COMBOBOXES
        mdlTimeExpense.PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, Session("SSTimeIncr"), True)

        'DEFAULT_TC_START_TIME_VALUE
        Dim sDefaultTCStartTimeValue As String = gf_GetSettings(Session("cnGlobal"), "DEFAULT_TC_START_TIME_VALUE", "", True, UCase(Session("gs_UserID")))
        ' The Nothing test comes first, so the empty-string comparison below only runs on a real
        ' value.
        If Not sDefaultTCStartTimeValue Is Nothing Then
            If sDefaultTCStartTimeValue <> "" Then
                'if there is a value in default start time setting then see if the combo has that value
                Call gf_HandleMissingComboItem(ddStartTime, sDefaultTCStartTimeValue, False, True)
                ' This selection has to come after the combo is populated above and after
                ' gf_HandleMissingComboItem, so that the value can exist in the list when
                ' SelectedValue is set.
                ddStartTime.SelectedValue = sDefaultTCStartTimeValue
            End If
        End If

        'DEFAULT_TC_STOP_TIME_VALUE
        Dim sDefaultTCStopTimeValue As String = gf_GetSettings(Session("cnGlobal"), "DEFAULT_TC_STOP_TIME_VALUE", "", True, UCase(Session("gs_UserID")))
        ' This mirrors the start-time handling for the stop-time combo and has the same ordering
        ' needs.
        If Not sDefaultTCStopTimeValue Is Nothing Then
            If sDefaultTCStopTimeValue <> "" Then
                'if there is a value in default stop time setting then see if the combo has that value
                Call gf_HandleMissingComboItem(ddStopTime, sDefaultTCStopTimeValue, False, True)
                ddStopTime.SelectedValue = sDefaultTCStopTimeValue
            End If
        End If


        'AUTOFILL_START_TIME_FLAG
        If gf_GetSettings(Session("cnGlobal"), "AUTOFILL_START_TIME_FLAG", "0", True, UCase(Session("gs_UserID"))) = True Then
            ' The setting text is compared with True, so the default "0" leaves the box unchecked.
            ' The two DEFAULT_TC flags below work the same way.
            chkAutoFillStartTime.Checked = True
        Else
            chkAutoFillStartTime.Checked = False
        End If

        'DEFAULT_TC_START_TIME_FLAG
        If gf_GetSettings(Session("cnGlobal"), "DEFAULT_TC_START_TIME_FLAG", "0", True, UCase(Session("gs_UserID"))) = True Then
            chkDefaultStartTime.Checked = True
        Else
            chkDefaultStartTime.Checked = False
        End If


        'DEFAULT_TC_STOP_TIME_FLAG
        If gf_GetSettings(Session("cnGlobal"), "DEFAULT_TC_STOP_TIME_FLAG", "0", True, UCase(Session("gs_UserID"))) = True Then
            chkDefaultStopTime.Checked = True
        Else
            chkDefaultStopTime.Checked = False
        End If

        'Off-On Auto-Completion feature
        Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
        ' The autocomplete flag is cached in the session as a Boolean and also drives this check
        ' box.
        chkAutoCompleteOff.Checked = Session("TURN_OFF_AUTOCOMPLETE")

        ' The defaults "100" and "10" must exist in these drop-downs. The user ID is passed here
        ' without upper-casing.
        ddMessageOpacity.SelectedValue = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "OPACITY", "100", True, Session("gs_UserID").ToString)
        ddMessageDuration.SelectedValue = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "DURATION", "10", True, Session("gs_UserID").ToString)

        txtCalendarEmailAddress.Text = gf_GetSettings(Session("cnGlobal"), "CALENDAR_SERVER_EMAIL_ADDRESS", "", True, Session("gs_UserID").ToUpper)
        ' An empty result here triggers the site-level read that follows.
        If txtCalendarEmailAddress.Text = "" Then
            'if no WS data has been explicitly entered then retrieve default from admin exchange settings
            txtCalendarEmailAddress.Text = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "EXCHANGE_EMAIL_ACCOUNT", "", False, "")
        End If

        ' The login ID has no site-level fallback and stays empty when the user has none stored.
        txtLoginID.Text = gf_GetSettings(Session("cnGlobal"), "CALENDAR_SERVER_LOGIN_ID", "", True, Session("gs_UserID").ToUpper)

        txtDomain.Text = gf_GetSettings(Session("cnGlobal"), "CALENDAR_SERVER_DOMAIN", "", True, Session("gs_UserID").ToUpper)
        If txtDomain.Text = "" Then
            'if no WS data has been explicitly entered then retrieve default from admin exchange settings
            txtDomain.Text = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "EXCHANGE_DOMAIN_NAME", "", False, "")
        End If

        txtURL.Text = gf_GetSettings(Session("cnGlobal"), "CALENDAR_SERVER_URL", "", True, Session("gs_UserID").ToUpper)
        If txtURL.Text = "" Then
            'if no WS data has been explicitly entered then retrieve default from admin exchange settings
            txtURL.Text = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "EXCHANGE_WEB_SERVICE_URL", "", False, "")
        End If

        Dim sCalSrrvVal As String
        sCalSrrvVal = gf_GetSettings(Session("cnGlobal"), "CALENDAR_SERVER_VERSION", "", True, Session("gs_UserID").ToUpper)
        ' The user's own version is tried first, then the site-level EXCHANGE_VERSION. If both are
        ' empty, ddEWSVersion keeps whatever selection it already had.
        If sCalSrrvVal <> "" Then
            ddEWSVersion.SelectedValue = sCalSrrvVal
        Else
            sCalSrrvVal = gf_GetSettings(Session("cnGlobal"), "EXCHANGE_VERSION", "", False, "")
            If sCalSrrvVal <> "" Then
                ddEWSVersion.SelectedValue = sCalSrrvVal
            End If
        End If

        ' The same variable is reused for the time zone. A non-empty value must match an item in
        ' ddTimeZones.
        sCalSrrvVal = gf_GetSettings(Session("cnGlobal"), "CALENDAR_SERVER_TIMEZONE", "", True, Session("gs_UserID").ToUpper)
        If sCalSrrvVal <> "" Then
            ddTimeZones.SelectedValue = sCalSrrvVal
        Else
            'default to central time
            ddTimeZones.SelectedIndex = 1
        End If

        'Populate the calendar views
        ViewState("ShowCalendarView") = "-1"

        'Default Account Display Mode
        Dim sAccountDisplayMode As String = gf_GetSettings(Session("cnGlobal"), "DISPLAY_ACCOUNTBYNAME", "", True, Session("gs_UserID").ToUpper)
        ' "-1" selects the first option. Any other non-empty value, for example "0", selects the
        ' second option.
        If sAccountDisplayMode = "-1" Then
            radAccountDisplay.SelectedIndex = 0
        ElseIf sAccountDisplayMode = "" Then
            ' An empty setting is written back as "0" before the second option is selected. Later
            ' loads therefore skip this write and go straight to the Else branch, with the same
            ' selection.
            Call gf_WriteSettings(Session("cnGlobal"), "DISPLAY_ACCOUNTBYNAME", "0", True, UCase(Session("gs_UserID")))
            radAccountDisplay.SelectedIndex = 1
        Else
            radAccountDisplay.SelectedIndex = 1
        End If

        'POpulate the DAYS to be displayed on the main calendar view
        ddCalendarViews.SelectedValue = gf_GetSettings(Session("cnGlobal"), "APPOINTMENT_DEFAULTVIEW", "", True, Session("gs_UserID").ToUpper)

    End Sub

End Class
