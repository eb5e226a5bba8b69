' Restores the manual invoice form from values kept in session state, works out the next invoice
' number, and attaches client-side script to the page's controls. fp_getLastSettings clears cached
' session tables, refills the combos, and copies project, invoice and date values back from
' session. Its Finally block then zeroes the totals. fp_GetLastUserInfo replaces the build dates
' with the user's saved display settings when they hold a date pair. GetNewInvNumberMI takes the
' number from the global counter, or from the project's own prefix, counter and postfix.
' fp_AddControlAttributes wires key filters, postbacks, popups and a one-time overwrite warning
' tracked in view state.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Caching
Imports System.Web.HttpContext
Imports System.Math

Partial Public Class ManualInvoice
    Inherits BasePage

    ''' <summary>
    ''' Being Shared, these two fields hold one value per application domain, not one per request or
    ''' user; fp_getLastSettings resets both to "0".
    ''' </summary>
    Private Shared fs_CurrTaxAmt As String
    Private Shared fs_CurrTotal As String

    ''' <summary>
    ''' Backed by view state, so whether the overwrite warning was attached survives postbacks of
    ''' this page.
    ''' </summary>
    Private Property fb_WarningDisplayed As Boolean
        Get
            Dim oValue As Object = ViewState("fb_WarningDisplayed")
            ' On the first request the key is absent and the property reads False.
            Return oValue IsNot Nothing AndAlso CBool(oValue)
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_WarningDisplayed") = value
        End Set
    End Property

#Region "Declarations"

#End Region


#Region "Private Procedures"

    Private Sub fp_getLastSettings()
        ' **********************************************************************************
        '   Function:   fp_getLastSettings
        '
        '   Purpose:    This Procedure will set the controls as last settings
        '
        '   Added:      04/08/2018
        ' **********************************************************************************
        Try
            'Clear all sessions
            Session("MInvdtBudget") = Nothing
            ' Cleared before the combos below are filled; 'MInvdtProject' is also the key the
            ' project textbox's GetItems script passes on keyup.
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtBS") = Nothing

            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()
            ' Leaves no budget, estimate or previous invoice selected after the refill.
            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ddPrevInvoice.SelectedValue = ""

            fp_ResetGlobalVariables(False)
            fb_IsTEELEdited = True
            ' Project, invoice number and transaction are restored from session, and the braced
            ' invoice number goes back into the InvNoWithBraces attribute that GetNewInvNumberMI
            ' also sets.
            txtProjectID.Text = Session("TEProjID")
            txtInv.Text = Session("TEInvNO")
            ddInvNum.SelectedValue = Session("TransID")
            txtInv.Attributes("InvNoWithBraces") = Session("TEInvNoBraces")
            ' Each checkbox restore has its own Try, so a stored value that CBool cannot convert
            ' leaves only that box unchanged and the rest of the restore continues.
            Try
                If Session("chkNonBilllableItems") IsNot Nothing Then
                    chkNonBilllableItems.Checked = CBool(Session("chkNonBilllableItems"))
                End If
            Catch ex As Exception
            End Try
            Try
                If Session("chkShowDates") IsNot Nothing Then
                    chkShowDates.Checked = CBool(Session("chkShowDates"))
                End If
            Catch ex As Exception
            End Try

            ' CDate(Nothing) gives the default date rather than throwing. A non-date string throws
            ' to the outer Catch, and the totals and amount fields are still reset in Finally.
            Dim dBillDFrom As Date = CDate(Session("TEdtFrom"))
            Dim dBillDTo As Date = CDate(Session("TEdtTo"))

            ' Appending "" turns a missing session value (Nothing) into an empty string.
            lblClient.Text = Session("Clientaddress") & ""

            txtClientRetainer.Text = Session("MIClientRet") & ""

            txtRetAva.Text = Session("MIProjRetAva") & ""

            ' Today and the two parsed dates become text through VB's implicit Date-to-String
            ' conversion, so they follow the current culture's short date format.
            txtInvDate.Text = Today
            txtBuildDateFrom.Text = dBillDFrom
            txtBuildDateTo.Text = dBillDTo

            ddPrevInvoice.SelectedValue = ""
            ''populate controls

        Catch ex As Exception
        Finally
            ' Finally runs whether the restore finished or threw, so the totals always start as
            ' zero currency with gs_DecimalPlacesForAmounts decimals, and the amount fields start
            ' blank.
            lblTotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            lblsubtotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            lblTaxTot.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""
            txtRetAva.Text = ""
            txtClientRetainer.Text = ""
            txtServiceAmt.Text = ""
            txtExpAmt.Text = ""
            lblBalDue.Text = ""
            ' Resets the shared running tax and total together with the labels above.
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
        End Try
    End Sub

    Private Sub fp_GetLastUserInfo()
        ' **********************************************************************************
        '   Function:   fp_GetLastUserInfo
        '
        '   Purpose:    This Procedure will get the last building dates
        '
        '   Added:      04/08/2018
        ' **********************************************************************************
        Dim sReturn() As String
        Dim sUser As String
        Dim sSettings As String
        Dim lp_BuildDateFrom As Date
        Dim lp_BuildDateTo As Date
        Try
            sUser = UCase(Session("gs_UserID"))
            ' Reads the upper-cased user's "MI_DisplaySettings" value, with "0" as the default;
            ' the expected form is "fromDate,toDate".
            sSettings = gf_GetSettings(Session("cnGlobal"), "MI_DisplaySettings", "0", True, sUser)

            sReturn = Split(sSettings, ",")
            ' Needs at least two comma-separated parts, and parts past the second are ignored. The
            ' default "0" gives UBound 0 and leaves the dates unchanged. An unparsable date throws
            ' into the empty Catch before either textbox is written, so both keep their values.
            If UBound(sReturn) > 0 Then
                lp_BuildDateFrom = CDate(sReturn(0))
                lp_BuildDateTo = CDate(sReturn(1))

                txtBuildDateFrom.Text = lp_BuildDateFrom
                txtBuildDateTo.Text = lp_BuildDateTo

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub GetNewInvNumberMI()
        ' gp_GetLastInvNum puts the last number into Session("LastInvNum"), which gf_AutoIncrement
        ' then advances under the "INV_NEXT" key.
        gp_GetLastInvNum(System.Web.HttpContext.Current.Session, -1)
        gs_LastInvNum = Session("LastInvNum")
        Dim sInvNum As String
        sInvNum = gf_AutoIncrement(Session, Session("LastInvNum").ToString(), "LastInvNum", False, "INV_NEXT")
        If sInvNum <> "" Then
            ' Truncated to 95 characters while still braced, so the displayed number may end up
            ' shorter once the braces are removed.
            If sInvNum.Length > 95 Then
                sInvNum = Left(sInvNum, 95)
            End If
        End If
        ' The braced form is kept as an attribute and the textbox shows it without braces; e.g.
        ' "A{12}" is stored as is and displayed as "A12".
        txtInv.Attributes.Add("InvNoWithBraces", sInvNum)
        sInvNum = Replace(Replace(sInvNum, "{", ""), "}", "")
        txtInv.Text = sInvNum
        Session("CustomInvoiceNumber") = False
        If txtProjectID.Text.Trim <> "" Then
            Dim drTmpData As DataRow
            ' The project ID is embedded with single quotes doubled; the first returned row
            ' supplies the numbering and memo flags.
            drTmpData = gf_GetDataTable(Session("cnGlobal"), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix, UseProjectMemoOnInv, ProjectMemo  FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", 0, 0, 0, True).Rows(0)

            ' A flag value of "-1" counts as set. The custom number is prefix + (InvNum + 1) +
            ' postfix: prefix "P-", InvNum 41 and postfix "/A" give "P-42/A". The attribute keeps
            ' the bare "42", and this replaces the global number.
            If drTmpData("UseCustomInvNum").ToString.Trim = "-1" Then
                sInvNum = drTmpData("InvPrefix") & "" & (Convert.ToInt64(drTmpData("InvNum")) + 1).ToString & "" & "" + drTmpData("InvPostfix") & ""

                txtInv.Attributes("CustomInvoiceNumber") = (Convert.ToInt64(drTmpData("InvNum")) + 1).ToString
                txtInv.Text = sInvNum.Trim
                txtInv.Attributes("InvNoWithBraces") = txtInv.Text
                Session("CustomInvoiceNumber") = True
            End If

            If drTmpData("UseProjectMemoOnInv").ToString.Trim = "-1" Then
                ' The project memo goes through CRTF2Text before it is shown, and only for
                ' projects with the memo flag set.
                txtMemo.Text = CRTF2Text(drTmpData("ProjectMemo").ToString() & "")

                ' A memo that converts to "&nbsp;" alone counts as empty.
                If txtMemo.Text = "&nbsp;" Then
                    txtMemo.Text = ""
                End If
            End If
        End If

    End Sub

    Private Sub fp_Addnew()
        ' **********************************************************************************
        '   Function:   fp_Addnew
        '
        '   Purpose:    This Procedure will clear the datagrid selection for a new row
        '
        '   Added:      04/08/2018
        ' **********************************************************************************

        grdManualInv.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' URL-encodes the value, then escapes it for a JavaScript string literal, so it can be spliced
    ''' into the quoted window.open URLs below; e.g. "A B&amp;C" becomes "A+B%26C".
    ''' </summary>
    Private Shared Function fp_JsUrlValue(ByVal sValue As String) As String
        Return HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(sValue))
    End Function

    Private Sub fp_AddControlAttributes()
        ' **********************************************************************************
        '   Function:   fp_AddControlAttributes
        '
        '   Purpose:    This Procedure will add Control Attributes       
        '
        '   Added:      04/08/2018
        ' **********************************************************************************

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/manual_invoice.htm',false)")

        lblClient.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        mskDisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskMisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskPaidToday.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskRetainer.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtInv.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MInvdtProject',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        ' Leaving each amount field posts back with its own event target name, which tells the
        ' server which amount changed.
        mskMisc.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Misc','');")
        mskDisc.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Disc','');")
        mskRetainer.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Retainer','');")
        mskPaidToday.Attributes.Add("onblur", "__doPostBack('calTotalAmt_PaidToday','');")
        txtRetainage.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Retainage','');")
        Dim strWarningMsg As String = ""
        Try
            ' The confirm is attached only when the total is a positive number, the warning has
            ' not been shown, and no previous invoice is selected. AndAlso keeps CDbl from running
            ' on an empty total. Once the flag is True, later renders take the Else branch and
            ' drop the onclick, so the confirm appears on one render only. A total CDbl cannot
            ' parse throws into the empty Catch.
            If (lblTotal.Text <> "" AndAlso CDbl(lblTotal.Text) > 0) And Not fb_WarningDisplayed And ddPrevInvoice.Text.Trim = "" Then

                ' "\n" is passed literally in the VB string and becomes a line break inside the
                ' JavaScript confirm text.
                strWarningMsg = "Creating a Manual Invoice from Time and Expense data will\n"
                strWarningMsg += "delete the contents of this invoice and fill it with matching "
                strWarningMsg += "time and expense data.\n"
                strWarningMsg += "Are you sure you want to do that?"
                fb_WarningDisplayed = True
                lnkRefreshTE.Attributes.Add("onclick", "return confirm('" & strWarningMsg & "')")
            Else
                lnkRefreshTE.Attributes.Remove("onclick")

                ' A selected previous invoice means edit mode, so manual entry is switched off
                ' through DisableManualInvoice(False).
                If ddPrevInvoice.Text.Trim <> "" Then
                    'Edit Mode, disable ManualInvoice
                    DisableManualInvoice(False)
                End If
            End If
        Catch ex As Exception

        End Try
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "')")
        ' Focusing the project box posts back only when the hidden field hdnPostback holds 1.
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('hdnPostback').value==1) __doPostBack('txtProjectID','');")

        ' The two full-list URLs differ only in the flts flag, which follows chkFilters.
        If chkFilters.Checked = True Then
            imgListProjectID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&showMain=true&reqtextbxName=txtProjectID&flts=True&MIProjStat=True&status=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") & "&AllowBillingOtherMngrData=" & Session("AllowBillOtherMgrs_BR") & "','divFullList','txtProjectID');")
        Else
            imgListProjectID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&showMain=true&reqtextbxName=txtProjectID&flts=False&MIProjStat=True&status=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") & "&AllowBillingOtherMngrData=" & Session("AllowBillOtherMgrs_BR") & "','divFullList','txtProjectID');")
        End If

        If txtProjectID.Text <> "" Then
            Dim sInvID As String
            ' With no invoice number yet, the journal link uses the placeholder link ID
            ' "ManInv{}".
            If txtInv.Text.Trim = "" Then
                sInvID = "ManInv{}"
            Else
                sInvID = txtInv.Text.Trim
            End If
            lnkProjJournal.Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & fp_JsUrlValue(txtProjectID.Text) & "&jLinkID=" + fp_JsUrlValue(sInvID) & "&JType=5','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');Nwnd.focus();")
        End If

        Dim sProjectID As String
        ' Paid Today is usable only when both the payment security setting and
        ' Session("MainSecurity_PAYMENT") are True. In every other case, clicking the label shows
        ' a permission alert and the amount field is disabled.
        If gf_GetSingleSecuritySetting(SecurityModuleID.Payment, 1) = True Then
            If Session("MainSecurity_PAYMENT") = True Then
                lblPaidToday.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/frmPaymentDetail.aspx?pPaidToday=" + fp_JsUrlValue(mskPaidToday.Text) + "&pTotal=" & fp_JsUrlValue(lblTotal.Text) & "','PaymentDetail','status=0,top=230,left=250,toolbar=0,scrollbars=0,resizable=0,width=660,Height=390'); Nwnd.focus();")
                mskPaidToday.Enabled = True
            Else
                lblPaidToday.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this page.Please contact your System Administrator.');return false;")
                mskPaidToday.Enabled = False
            End If
        Else
            lblPaidToday.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this page.Please contact your System Administrator.');return false;")
            mskPaidToday.Enabled = False
        End If

        fp_ImplementSecurity()

        sProjectID = txtProjectID.Text
        ' Returning false cancels the link's own navigation, so only the popup opens.
        lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jProjectID=" & fp_JsUrlValue(sProjectID) & "&ViewBy=4','BillingJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');" & _
                 "  Nwnd.focus(); return false;")

    End Sub

#End Region

#Region "Control Events"
    ''' <summary>
    ''' Clears the edit-mode flag before fp_NewMInvoice runs, then puts the cursor in the project
    ''' box for the new invoice.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' **********************************************************************************
        '   Function:   lnkNew_Click
        '
        '   Added:      04/08/2018
        ' **********************************************************************************

        ViewState("EditModeMI") = False
        fp_NewMInvoice()
        txtProjectID.Focus()
    End Sub

#End Region

End Class
