' Saves the user preference page's choices. One routine reads each check box, drop-down, radio
' list and text box and writes a matching named setting through gf_WriteSettings, using the
' OleDbConnection held in Session("cnGlobal"). Most settings use one of two key styles: a fixed
' key passed with True plus the upper-cased user ID, or a key prefixed with the upper-cased user
' ID passed with False and no user argument. Some values are also copied into Session right after
' they are written. The calendar server settings come last and are checked before they are
' written, so a password problem skips only that block; everything above it has already been
' written.
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.HttpRequest
Imports System.Drawing.Color
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Web.UI.WebControls.ListItemCollection
Partial Public Class UserPreference
    Inherits System.Web.UI.Page

#Region "SAVE DATA"
    ''' <summary>
    ''' Writes every preference in one fixed top-to-bottom pass. Each call casts Session("cnGlobal")
    ''' to OleDbConnection and reads Session("gs_UserID"), so both must be set before this runs.
    ''' Only the calendar password checks near the end can leave the routine early.
    ''' </summary>
    Private Sub fp_SaveSettings()
        ' The check box state is stored as the text "1" or "0". The same Boolean is mirrored into
        ' Session("RBAddNewModeTE"), so code reading Session later in this session sees the new
        ' choice without rereading the setting.
        If ichkRBAddNewModeTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETURN_NEW_MODE_TE", "1", True, UCase(Session("gs_UserID")))
            Session("RBAddNewModeTE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETURN_NEW_MODE_TE", "0", True, UCase(Session("gs_UserID")))
            Session("RBAddNewModeTE") = False
        End If

        ' This follows the same "1"/"0" encoding as above, mirrored into
        ' Session("SHOW_START_STOP"). Note that the Session key matches the setting name here but
        ' not in the blocks around it.
        If chkStartStopTime.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_START_STOP", "1", True, UCase(Session("gs_UserID")))
            Session("SHOW_START_STOP") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_START_STOP", "0", True, UCase(Session("gs_UserID")))
            Session("SHOW_START_STOP") = False
        End If

        ' This is the EE counterpart of the TE block above, with the same "1"/"0" encoding and its
        ' own Session key.
        If ichkRBAddNewModeEE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETURN_NEW_MODE_EE", "1", True, UCase(Session("gs_UserID")))
            Session("RBAddNewModeEE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETURN_NEW_MODE_EE", "0", True, UCase(Session("gs_UserID")))
            Session("RBAddNewModeEE") = False
        End If

        ' SelectedValue is stored as-is when present. An empty selection falls back to "10" in
        ' both the setting and Session, so the row count is never saved blank. For example,
        ' choosing "25" stores "25", and no choice stores "10".
        Dim lsRowCount As String
        lsRowCount = ddAutoFillSimpleTECount.SelectedValue
        If lsRowCount <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOFILL_SIMPLE_ROWCOUNT", lsRowCount, True, UCase(Session("gs_UserID")))
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = lsRowCount
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, UCase(Session("gs_UserID")))
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = "10"
        End If


        ' This Session value is overwritten in both branches below, so after the If it reflects
        ' the check box.
        Session("AUTOFILL_SIMPLE_TC") = True
        If chkAutoFillSimpleTE.Checked = True Then
            ' This flag is encoded as "-1" for checked and "0" for unchecked. Code that reads
            ' AUTOFILL_SIMPLE_TC must expect "-1", not the "1" used by the mode flags above.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOFILL_SIMPLE_TC", "-1", True, UCase(Session("gs_UserID")))
            Session("AUTOFILL_SIMPLE_TC") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOFILL_SIMPLE_TC", "0", True, UCase(Session("gs_UserID")))
            Session("AUTOFILL_SIMPLE_TC") = False
        End If

        ' The tax field flags use yet another encoding, the text "True" or "False". Each tax key
        ' therefore needs a reader that parses that text rather than "1"/"0" or "-1"/"0".
        If ichkTax1FieldforTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX1_FLD_TE", "True", True, UCase(Session("gs_UserID")))
            Session("ShowTax1FieldforTE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX1_FLD_TE", "False", True, UCase(Session("gs_UserID")))
            Session("ShowTax1FieldforTE") = False
        End If

        If ichkTax2FieldforTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX2_FLD_TE", "True", True, UCase(Session("gs_UserID")))
            Session("ShowTax2FieldforTE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX2_FLD_TE", "False", True, UCase(Session("gs_UserID")))
            Session("ShowTax2FieldforTE") = False
        End If

        If ichkTax3FieldforTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX3_FLD_TE", "True", True, UCase(Session("gs_UserID")))
            Session("ShowTax3FieldforTE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX3_FLD_TE", "False", True, UCase(Session("gs_UserID")))
            Session("ShowTax3FieldforTE") = False
        End If

        ' The three EE tax flags repeat the TE pattern: a "True"/"False" text value plus a Boolean
        ' in the matching Session key.
        If ichkTax1FieldforEE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX1_FLD_EE", "True", True, UCase(Session("gs_UserID")))
            Session("ShowTax1FieldforEE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX1_FLD_EE", "False", True, UCase(Session("gs_UserID")))
            Session("ShowTax1FieldforEE") = False
        End If

        If ichkTax2FieldforEE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX2_FLD_EE", "True", True, UCase(Session("gs_UserID")))
            Session("ShowTax2FieldforEE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX2_FLD_EE", "False", True, UCase(Session("gs_UserID")))
            Session("ShowTax2FieldforEE") = False
        End If


        If ichkTax3FieldforEE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX3_FLD_EE", "True", True, UCase(Session("gs_UserID")))
            Session("ShowTax3FieldforEE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TAX3_FLD_EE", "False", True, UCase(Session("gs_UserID")))
            Session("ShowTax3FieldforEE") = False
        End If
        ' The "other" field flags are written only when their check box is enabled. A disabled box
        ' leaves both the stored setting and its Session value exactly as they were, instead of
        ' clearing them. Enabled boxes store "1" or "0".
        If chkbOther1FieldforEE.Enabled = True Then
            If chkbOther1FieldforEE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER1_FLD_EE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther1FieldforEE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER1_FLD_EE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther1FieldforEE") = False
            End If
        End If
        If chkbOther2FieldforEE.Enabled = True Then
            If chkbOther2FieldforEE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER2_FLD_EE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther2FieldforEE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER2_FLD_EE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther2FieldforEE") = False
            End If
        End If
        If chkbOther3FieldforEE.Enabled = True Then
            If chkbOther3FieldforEE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER3_FLD_EE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther3FieldforEE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER3_FLD_EE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther3FieldforEE") = False
            End If
        End If

        If chkbOther4FieldforEE.Enabled = True Then
            If chkbOther4FieldforEE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER4_FLD_EE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther4FieldforEE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER4_FLD_EE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther4FieldforEE") = False
            End If
        End If

        If chkbOther5FieldforEE.Enabled = True Then
            If chkbOther5FieldforEE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER5_FLD_EE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther5FieldforEE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER5_FLD_EE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther5FieldforEE") = False
            End If
        End If

        If chkbOther6FieldforEE.Enabled = True Then
            If chkbOther6FieldforEE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER6_FLD_EE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther6FieldforEE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER6_FLD_EE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther6FieldforEE") = False
            End If
        End If


        ' These are the TE versions of the six "other" field flags, with the same enabled-only
        ' rule and "1"/"0" encoding as the EE set above.
        If chkbOther1FieldforTE.Enabled = True Then
            If chkbOther1FieldforTE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER1_FLD_TE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther1FieldforTE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER1_FLD_TE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther1FieldforTE") = False
            End If
        End If
        If chkbOther2FieldforTE.Enabled = True Then
            If chkbOther2FieldforTE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER2_FLD_TE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther2FieldforTE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER2_FLD_TE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther2FieldforTE") = False
            End If
        End If
        If chkbOther3FieldforTE.Enabled = True Then
            If chkbOther3FieldforTE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER3_FLD_TE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther3FieldforTE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER3_FLD_TE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther3FieldforTE") = False
            End If
        End If

        If chkbOther4FieldforTE.Enabled = True Then
            If chkbOther4FieldforTE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER4_FLD_TE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther4FieldforTE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER4_FLD_TE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther4FieldforTE") = False
            End If
        End If

        If chkbOther5FieldforTE.Enabled = True Then
            If chkbOther5FieldforTE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER5_FLD_TE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther5FieldforTE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER5_FLD_TE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther5FieldforTE") = False
            End If
        End If

        If chkbOther6FieldforTE.Enabled = True Then
            If chkbOther6FieldforTE.Checked = True Then
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER6_FLD_TE", "1", True, UCase(Session("gs_UserID")))
                Session("ShowOther6FieldforTE") = True
            Else
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_OTHER6_FLD_TE", "0", True, UCase(Session("gs_UserID")))
                Session("ShowOther6FieldforTE") = False
            End If
        End If


        ' The notification keys are built per user by prefixing the upper-cased user ID. For
        ' example, user "abc" produces "ABC_NOTIFY_TNEAPPREJ_VIA_EMAIL". They are passed with
        ' False plus the user ID and are not mirrored into Session.
        If chkEmailMeTEApproval.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_NOTIFY_TNEAPPREJ_VIA_EMAIL", "-1", False, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_NOTIFY_TNEAPPREJ_VIA_EMAIL", "0", False, UCase(Session("gs_UserID")))
        End If

        If chkEmailMeTEReject.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_NOTIFY_TNEREJ_VIA_EMAIL", "-1", False, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_NOTIFY_TNEREJ_VIA_EMAIL", "0", False, UCase(Session("gs_UserID")))
        End If

        If chkEmailMeInvoiceApproval.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_NOTIFY_INV_VIA_EMAIL", "-1", False, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_NOTIFY_INV_VIA_EMAIL", "0", False, UCase(Session("gs_UserID")))
        End If



        ' This flag uses the fixed-key style with "-1"/"0" and has no Session copy, so the current
        ' session keeps whatever it had loaded before.
        If chkShowProjectAssignTab.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_PROJECT_ASSIGN_TAB", "-1", True, UCase(Session("gs_UserID")))

        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_PROJECT_ASSIGN_TAB", "0", True, UCase(Session("gs_UserID")))

        End If

        ' From here the user prefix comes from Session("gs_UserID").ToString.ToUpper rather than
        ' UCase. The call also drops the fifth argument, leaving only the prefixed key and False
        ' to tie the value to the user.
        If chkNotifyViaEmail.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_VIA_EMAIL", "0", False)
        End If

        If chkEmailMePOApproval.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PO_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PO_VIA_EMAIL", "0", False)
        End If

        If chkEmailMeVBApproval.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_VB_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_VB_VIA_EMAIL", "0", False)
        End If


        ' The three email bodies are saved after trimming, and they are saved even when empty. A
        ' cleared text box therefore overwrites any earlier body with an empty value.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EMAIL_MESSAGE", txtEmailBdyInvoices.Text.Trim, True, UCase(Session("gs_UserID")))

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EMAIL_MESSAGEREPORTS", txtEmailBdyReports.Text.Trim, True, UCase(Session("gs_UserID")))

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EMAIL_MESSAGESTATEMENTS", txtEmailBdyStatements.Text.Trim, True, UCase(Session("gs_UserID")))

        If chkEmailMePTORequestApprovalReject.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0", False)
        End If

        ' Each of these notification flags is saved as "-1" when checked and "0" otherwise, under
        ' the user-prefixed key.
        If chkEmailMePTORequestSubmitMe.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PTO_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_PTO_VIA_EMAIL", "0", False)
        End If

        ' Unlike its neighbours, this user-prefixed key is passed with True and no user argument.
        If chkToDoTasksAssignedToMe.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_TODO_VIA_EMAIL", "-1", True)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_TODO_VIA_EMAIL", "0", True)
        End If

        If chkAllocateHoursUnitsToMe.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ALLOCATE_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ALLOCATE_VIA_EMAIL", "0", False)
        End If

        ' The two check boxes combine into one code: both checked gives "3", messages only gives
        ' "2", email only gives "1", and neither gives "0". The combined case must be tested
        ' first, because either single-box branch would otherwise catch it. Because And is not
        ' short-circuiting, both boxes are read in every case.
        If chkSendEmail.Checked = True And chkSendWSMessages.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "3", False)
        ElseIf chkSendWSMessages.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "2", False)
        ElseIf chkSendEmail.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False)
        End If
        ' This is a per-user flag with "-1"/"0", keyed by the upper-cased user ID prefix.
        If chkRememberMyLastVisitedPage.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_REMEMBER_MY_LAST_VISITED_PAGE", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False)
        End If

        If chkDefaultCurrentWeekSimpleTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK", "0", False)
        End If

        ' As with AUTOFILL_SIMPLE_TC, the Session value set here is replaced by one of the
        ' branches below.
        Session("NOTIFY_PROJECT_DUE_DATE") = True
        If chkNotifyProjectDueDate.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NOTIFY_PROJECT_DUE_DATE", "-1", True, UCase(Session("gs_UserID")))
            Session("NOTIFY_PROJECT_DUE_DATE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NOTIFY_PROJECT_DUE_DATE", "0", True, UCase(Session("gs_UserID")))
            Session("NOTIFY_PROJECT_DUE_DATE") = False
        End If

        ' SelectedIndex is an Integer that is implicitly turned into text, so this stores the
        ' zero-based position of the chosen item rather than its value. For example, picking the
        ' third entry stores "2", and no selection stores "-1".
        Dim lsDays As String
        lsDays = ddNotifyProjectDueDate.SelectedIndex
        If lsDays <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NOTIFY_PROJECT_DUE_DATE_DAYS", lsDays, True, UCase(Session("gs_UserID")))
            Session("NOTIFY_PROJECT_DUE_DATE_DAYS") = lsDays
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NOTIFY_PROJECT_DUE_DATE_DAYS", "7", True, UCase(Session("gs_UserID")))
            Session("NOTIFY_PROJECT_DUE_DATE_DAYS") = "7"
        End If

        ' This fixed-key flag uses "-1"/"0" with the user ID argument and has no Session copy.
        If chkEmailMeMyInvoiceStatus.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NOTIFY_INVOICE_APPROVED_REJECTED", "-1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NOTIFY_INVOICE_APPROVED_REJECTED", "0", True, UCase(Session("gs_UserID")))
        End If

        ' The budget and estimate flags come in two pairs. The APPREJ keys cover the user's own
        ' submissions, while the VIA_EMAIL keys are tied to the chkMeSubmitted check boxes. All
        ' four use user-prefixed keys with False.
        If chkMySubmittedBudget.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_BUDGET_APPREJ", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_BUDGET_APPREJ", "0", False)
        End If

        If chkMySubmittedEstimate.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ESTIMATE_APPREJ", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ESTIMATE_APPREJ", "0", False)
        End If

        If chkMeSubmittedBudget.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_BUDGET_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_BUDGET_VIA_EMAIL", "0", False)
        End If

        If chkMeSubmittedEstimate.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ESTIMATE_VIA_EMAIL", "-1", False)
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_NOTIFY_ESTIMATE_VIA_EMAIL", "0", False)
        End If
        ' The default start and stop times are written only when a value is selected. An empty
        ' selection skips the write, so the previously stored time stays in place rather than
        ' being cleared.
        Dim lsStart, lsStop As String
        lsStart = ddStartTime.SelectedValue.ToString
        If lsStart <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DEFAULT_TC_START_TIME_VALUE", lsStart, True, UCase(Session("gs_UserID")))
        End If
        lsStop = ddStopTime.SelectedValue.ToString
        If lsStop <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DEFAULT_TC_STOP_TIME_VALUE", lsStop, True, UCase(Session("gs_UserID")))
        End If

        ' These three time flags use "-1"/"0" under fixed keys. Only their stored values change;
        ' nothing is copied into Session.
        If chkAutoFillStartTime.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOFILL_START_TIME_FLAG", "-1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTOFILL_START_TIME_FLAG", "0", True, UCase(Session("gs_UserID")))
        End If

        If chkDefaultStartTime.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DEFAULT_TC_START_TIME_FLAG", "-1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DEFAULT_TC_START_TIME_FLAG", "0", True, UCase(Session("gs_UserID")))
        End If

        If chkDefaultStopTime.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DEFAULT_TC_STOP_TIME_FLAG", "-1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DEFAULT_TC_STOP_TIME_FLAG", "0", True, UCase(Session("gs_UserID")))
        End If

        ' Autocomplete is the last flag here that is also mirrored into Session, as a Boolean.
        If chkAutoCompleteOff.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "-1", True, UCase(Session("gs_UserID")))
            Session("TURN_OFF_AUTOCOMPLETE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, UCase(Session("gs_UserID")))
            Session("TURN_OFF_AUTOCOMPLETE") = False
        End If


        ' Opacity and duration are stored straight from the selected drop-down item. These lines
        ' read SelectedItem.Value directly, so each list must have an item selected when the page
        ' posts back.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "OPACITY", ddMessageOpacity.SelectedItem.Value.ToString, True, UCase(Session("gs_UserID")))


        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DURATION", ddMessageDuration.SelectedItem.Value.ToString, True, UCase(Session("gs_UserID")))

        ' The radio value "AccountNameOnly" maps to "-1". Any other selected value maps to "0".
        ' SelectedItem is read without a check, so the list needs a selection.
        If radAccountDisplay.SelectedItem.Value = "AccountNameOnly" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DISPLAY_ACCOUNTBYNAME", "-1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DISPLAY_ACCOUNTBYNAME", "0", True, UCase(Session("gs_UserID")))
        End If

        Dim lsDefaultAppViewValue As String = ""

        ' An empty calendar view selection is stored as "0", so APPOINTMENT_DEFAULTVIEW always
        ' receives a value.
        If ddCalendarViews.SelectedValue = "" Then
            lsDefaultAppViewValue = "0"
        Else
            lsDefaultAppViewValue = ddCalendarViews.SelectedValue
        End If
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "APPOINTMENT_DEFAULTVIEW", lsDefaultAppViewValue, True, UCase(Session("gs_UserID")))

        '*********************************************************************************
        'START: Calendar Server Settings
        '*********************************************************************************
        Try

            ' The success message script is queued only when txtpnl's value is not 3. It is queued
            ' before the calendar checks below, so it is already registered if those checks later
            ' exit early.
            If txtpnl.Value <> 3 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(UserPreference), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Data Saved Successfully.','MID') ; </script>")
            End If


            ' The modification is logged with the user ID. Any exception from this line or from
            ' the script registration is swallowed by the empty Catch, so the calendar block still
            ' runs.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "User Preference")
        Catch ex As Exception

        End Try

        ' This variable carries the plain password that is later passed to DoEncrypt. If no login
        ' ID is entered, it stays Nothing when it reaches the write below.
        Dim lsEncPassword As String
        lsEncPassword = Nothing

        ' The password is validated only when a login ID is given. Each failed check shows an
        ' alert and leaves the routine, so none of the calendar server settings are written in
        ' that case.
        If txtLoginID.Text.Trim <> "" Then

            lsEncPassword = txtPassword.Text.Trim


            ' A blank password field means "keep the current one". The stored encrypted value is
            ' fetched and decrypted, so the single DoEncrypt call below can handle both a typed
            ' and a reused password the same way.
            If lsEncPassword = "" Then

                lsEncPassword = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_PASSWORD", "", True, Session("gs_UserID").ToUpper)

                If lsEncPassword <> "" Then
                    lsEncPassword = DoDecrypt(lsEncPassword)
                Else
                    ' A blank field with nothing stored leaves no password to reuse. The user is
                    ' asked to enter one, and the calendar settings are not saved.
                    Alert.Show("Please enter password", "Password", False, "", Page.Title)

                    Exit Sub
                End If

            ElseIf txtPassword.Text.Trim <> txtRetypePassword.Text.Trim Then
                ' A typed password must match the retype box after trimming both. For example,
                ' "pass " and "pass" match, while "pass" and "Pass" do not.
                Alert.Show("Passwords do not match", "Password", False, "", Page.Title)

                Exit Sub
            End If


        End If

        ' The calendar server settings are skipped for the user ID that upper-cases to
        ' "SUPERVISOR", so "supervisor" is skipped too. Every other user gets all seven written in
        ' this order.
        If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_VERSION", ddEWSVersion.SelectedValue, True, UCase(Session("gs_UserID")))

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_EMAIL_ADDRESS", txtCalendarEmailAddress.Text, True, UCase(Session("gs_UserID")))

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_LOGIN_ID", txtLoginID.Text, True, UCase(Session("gs_UserID")))

            ' The password is always stored in encrypted form. A reused password was decrypted
            ' above and is encrypted again here, keeping the stored format the same whichever way
            ' it was obtained.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_PASSWORD", DoEncrypt(lsEncPassword), True, UCase(Session("gs_UserID")))

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_DOMAIN", txtDomain.Text, True, UCase(Session("gs_UserID")))


            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_URL", txtURL.Text, True, UCase(Session("gs_UserID")))


            ' The time zone is taken from SelectedItem.Value, so the time zone list needs a
            ' selected item when this block runs.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALENDAR_SERVER_TIMEZONE", ddTimeZones.SelectedItem.Value, True, UCase(Session("gs_UserID")))

        End If

        '*********************************************************************************
        'END: Calendar Server Settings
        '*********************************************************************************

    End Sub


#End Region

End Class
