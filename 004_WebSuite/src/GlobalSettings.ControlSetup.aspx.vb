Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Class GlobalSettings : Inherits BasePage

    ''' <summary>
    ''' The DCAA and closing-date links read "Set" when the stored password setting comes back empty
    ''' and "Change" once a password exists, so the two settings are checked separately and each
    ''' link can show a different wording.
    ''' </summary>
    Private Sub fp_ChangePasswordLabels()
        Dim myConnection As OleDbConnection
        Dim ls_Password As String
        myConnection = Session("cnGlobal")
        ls_Password = gf_GetSettings(myConnection, "GENERAL_DCAAPASSWORD", "", False, "")
        If ls_Password = String.Empty Then
            lnkChangeDCAAPassword.Text = "Set DCAA Password"
        Else
            lnkChangeDCAAPassword.Text = "Change DCAA Password"
        End If

        myConnection = Session("cnGlobal")
        ls_Password = gf_GetSettings(myConnection, "GENERAL_CLOSINGPASSWORD", "", False, "")
        If ls_Password = String.Empty Then
            lnkSetClosingDatePassword.Text = "Set Closing Date Password"
        Else
            lnkSetClosingDatePassword.Text = "Change Closing Date Password"
        End If
    End Sub

    'The access permissions for each web control on this page will be verified at runtime. 
    Public Sub fp_ImplementSettingSecurity()
        ' Every control listed here takes its Enabled state from the AllowUpdate_Setting session
        ' flag that fp_GetSettingSecurity stores; the read and delete flags from that method are
        ' not used here.
        lnkSave.Enabled = Session("AllowUpdate_Setting")
        cmdTEMemoRequired.Enabled = Session("AllowUpdate_Setting")
        cmdAutoApproveTEEmp.Enabled = Session("AllowUpdate_Setting")
        cmdELMemoRequired.Enabled = Session("AllowUpdate_Setting")
        cmdAutoApproveELEmp.Enabled = Session("AllowUpdate_Setting")
        lnkChangeDCAAPassword.Enabled = Session("AllowUpdate_Setting")
        cmdUseRatesInActivityCodes.Enabled = Session("AllowUpdate_Setting")
        cmdApplyAutoApproveTE.Enabled = Session("AllowUpdate_Setting")
        cmdApplyAutoApproveEL.Enabled = Session("AllowUpdate_Setting")
    End Sub

    Private Sub fp_GetSettingSecurity(ByVal UID As String)
        ' The Classes read permission is fetched for item 0 and kept in the session on its own,
        ' apart from the flags for this page that follow.
        Session("AllowRead_Class") = gf_GetSingleSecuritySetting(SecurityModuleID.Classes, 0)
        Dim li_MainCounter As Short
        Dim la_SecuritySetting(4) As Byte
        ' All three flags start as True and stay True when security is switched off, because the
        ' block that can clear them runs only when gb_SecurityOn is True.
        Session("AllowRead_Setting") = True : Session("AllowUpdate_Setting") = True : Session("AllowDelete_Setting") = True
        Dim ls_SecurityString As String
        Dim li_Counter As Short
        ' Each of the five slots defaults to 1 (the string "1" converts to Byte 1), so a position
        ' the settings string does not supply counts as allowed.
        For li_Counter = 0 To 4
            la_SecuritySetting(li_Counter) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            ls_SecurityString = gf_GetSecuritySettings(20, UID, Session("cnGlobal"), True, False)
            ' One Replace pass does not fill runs of empty positions, because matches do not
            ' overlap: "1|||0|" becomes "1|1||0|" after one pass and "1|1|1|0|" after two. The
            ' three passes fill short runs with "1", which means allowed.
            ls_SecurityString = ls_SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Mid from position 2 with length Length - 2 drops the leading "|" and also the last
            ' character, so "|1|0|" (length 5) becomes "1|0".
            If Left(ls_SecurityString, 1) = "|" Then ls_SecurityString = Mid(ls_SecurityString, 2, ls_SecurityString.Length - 2)
            ' Stepping by 2 reads every other character, which fits only single-digit values
            ' between "|" signs: "1|0|1|" yields 1, 0 and 1 at indexes 0, 2 and 4. li_MainCounter
            ' starts at 0 as a default Short.
            For li_Counter = 0 To Len(Trim(ls_SecurityString)) - 1 Step 2
                Try
                    ' Past the fifth slot both assignments raise an index error that is swallowed,
                    ' so only the first five values count. A non-digit character makes CByte
                    ' throw, and the slot keeps the 1 written just before.
                    la_SecuritySetting(li_MainCounter) = "1"
                Catch
                End Try
                Try
                    la_SecuritySetting(li_MainCounter) = CByte(ls_SecurityString.Substring(li_Counter, 1))
                Catch
                End Try
                li_MainCounter += 1
            Next
            ' Slot 0 is read, slot 1 is update and slot 2 is delete. Without read access the page
            ' writes the permission message and ends the response, so the update and delete flags
            ' below are never checked.
            If la_SecuritySetting(0) = 0 Then Session("AllowRead_Setting") = False
            If Session("AllowRead_Setting") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If
            If la_SecuritySetting(1) = 0 Then Session("AllowUpdate_Setting") = False
            If la_SecuritySetting(2) = 0 Then Session("AllowDelete_Setting") = False
        End If
    End Sub

    Private Sub fp_ControlAttributes()
        ' The upload window opens with Source=GlobalSettings and Type=22 in its query string, and
        ' the trailing return false stops lnkAddInvoice from posting back.
        Dim ls_Command As String = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?Source=GlobalSettings&Type=" & 22 & "'"
        ls_Command = ls_Command & ",'FileUpload',"
        ls_Command = ls_Command & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
        ls_Command = ls_Command & "Height = 225 '); Nwnd.focus();return false;"
        lnkAddInvoice.Attributes.Add("onclick", ls_Command)

        ' Each browse button passes openInvoiceTemplate the id of the textbox it belongs to, so
        ' adding a template type means adding a button and textbox pair here.
        cmdBrowseFixed.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIFixed');")
        cmdBrowseHourly.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIHourly');")
        cmdBrowseHnte.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIHnte');")
        cmdBrowseMarketing.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIMarketing');")
        cmdBrowseOverhead.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIOverhead');")
        cmdBrowsePercent.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIPercent');")
        cmdBrowseRecurring.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtRecurring');")
        cmdBrowseRecurrHourly.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtRecurringHourly');")
        cmdBrowseTnte.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDITnte');")
        cmdBrowseManual.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIManual');")
        cmdBrowseJoint.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIJoin');")
        cmdBrowseCostPlus.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtCostPlus');")

        ' These buttons open folderlist.aspx in file mode under the Reports root, limited to rpt
        ' files with relative paths. txtBox names the field for the choice, and every call uses
        ' the window name List_Form, so the browser reuses one popup.
        cmdBrowseSFixed.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSFixed&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSHourly.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSHourly&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSHnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSHnte&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSMarketing.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSMarketing&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSOverhead.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSOverhead&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSPercent.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSPercent&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSRecurring.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRecurring&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSRnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRnte&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSManual.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSManual&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseRetainer.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRetainer&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        ' Each tab shows its panel and passes its number, 1 to 10, to setTextValue; return false
        ' keeps the click on the client with no postback.
        pnlTabTimeExp.Attributes.Add("onclick", "javascript: showPanel('pnlTE','pnlTabTimeExp');setTextValue('1');return false;")
        pnlTabActivity.Attributes.Add("onclick", "javascript: showPanel('pnlActivity','pnlTabActivity');setTextValue('2');return false;")
        pnlTabTemplate.Attributes.Add("onclick", "javascript: showPanel('pnlTemplate','pnlTabTemplate');setTextValue('3');return false;")
        pnlTabOptions.Attributes.Add("onclick", "javascript: showPanel('pnlOptions','pnlTabOptions');setTextValue('4');return false;")
        pnlTabMisc.Attributes.Add("onclick", "javascript: showPanel('pnlMisc','pnlTabMisc');setTextValue('5');return false;")
        pnlTabMore.Attributes.Add("onclick", "javascript: showPanel('pnlMore','pnlTabMore');setTextValue('6');return false;")
        pnlTabMailSettings.Attributes.Add("onclick", "javascript: showPanel('pnlMail','pnlTabMailSettings');setTextValue('7');return false;")
        pnlTabSecurity.Attributes.Add("onclick", "javascript: showPanel('pnlSecurity','pnlTabSecurity');setTextValue('8');return false;")
        pnlTabAccounting.Attributes.Add("onclick", "javascript: showPanel('pnlAccounting','pnlTabAccounting');setTextValue('9');return false;")
        pnlCalendarSettings.Attributes.Add("onclick", "javascript: showPanel('pnlCalendar','pnlCalendarSettings');setTextValue('10');return false;")

        ' The record limit is checked with IsValidNo and the two date-range boxes with IsNumeric2,
        ' when focus leaves each box.
        itxtMaxRecords.Attributes.Add("onblur", "javascript:IsValidNo(this)")
        itxtDateEntOlder.Attributes.Add("onblur", "javascript:IsNumeric2(this)")
        itxtDateEntGreater.Attributes.Add("onblur", "javascript:IsNumeric2(this)")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/global_settings.htm',false)")
        ' Both hour checkboxes share one handler, chkHrs, and its return value decides whether the
        ' click goes through.
        ichkShowAHrs.Attributes.Add("onclick", "javascript:return chkHrs()")
        ichkShowBHrs.Attributes.Add("onclick", "javascript:return chkHrs()")
        ddVacationTime.Attributes.Add("onclick", "javascript:return VacVal()")
        ddSickTime.Attributes.Add("onclick", "javascript:return SickVal()")
        ddHolidayTime.Attributes.Add("onclick", "javascript:return HoliVal()")
        ddCompTime.Attributes.Add("onclick", "javascript:return CompVal()")
        ' txtMinTIncVal filters keys with MinTimeFormat and, on blur, passes its value to
        ' SetDefaltValue.
        txtMinTIncVal.Attributes.Add("onblur", "javascript:SetDefaltValue(this.value);")
        txtMinTIncVal.Attributes.Add("onKeyPress", "javascript:return MinTimeFormat(event);")

        ' The rate and standard-hours boxes filter keys with NumericOnly and, on blur, call
        ' RatesEdited with their own id.
        txtRate1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate1.Attributes.Add("onblur", "javascript:RatesEdited('txtRate1');")
        txtRate2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate2.Attributes.Add("onblur", "javascript:RatesEdited('txtRate2');")
        txtRate3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate3.Attributes.Add("onblur", "javascript:RatesEdited('txtRate3');")

        txtEmpStndHrsWeek.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmpStndHrsWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStndHrsWeek');")
        txtEmpStndHrsDay.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmpStndHrsDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStndHrsDay');")

        ' Whole-number fields use NumericPhoneOnly, while rate and tax fields use NumericOnly.
        ' Grace days are still converted with CInt on the server in cmdApplyRates_Click, which
        ' shows an alert if the conversion fails.
        txtRetainerInvoiceNumber.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        txtIntrestDays.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        txtInterestRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtAgingPeriod.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        txtMinBillAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMainServiceTaxCT.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMainExpenseTaxCT.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        ' The path boxes are filled and their browse buttons set up before key presses in them are
        ' blocked, so their text can change only through script, not by typing.
        fp_GetLogLinkPath()
        txtLogPath.Attributes.Add("onKeyDown", "javascript:return false;")
        txtLinkFilePath.Attributes.Add("onKeyDown", "javascript:return false;")

        ' On blur the exchange-rate URL is checked by ValidateUrlOnly, a double-click goes to
        ' ValidateUrl, and key presses go through OpenURL. The hand cursor shows while the mouse
        ' is over the box.
        txtCurrencyExRatesURL.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtCurrencyExRatesURL.Attributes.Add("onblur", "javascript:ValidateUrlOnly(this,true)")
        txtCurrencyExRatesURL.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
        txtCurrencyExRatesURL.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCurrencyExRatesURL.Attributes.Add("onmouseout", "this.style.cursor='default'")

        txtOutGoingEmailAdd.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")

        ' These checkboxes post back to handlers that call fp_SetSpecificSecurity. If
        ' chkTEAutoConfirmation returns false, the click is cancelled, so the box stays as it was
        ' and no security rows are rewritten.
        chkTEAuto.Attributes.Add("onclick", "javascript:return chkTEAutoConfirmation('TIME');")
        chkAppExpLog.Attributes.Add("onclick", "javascript:return chkTEAutoConfirmation('EXPENSE');")

        txtRIPrefix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtRISuffix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' All four optimize links share this warning, and a Cancel in confirm stops the postback
        ' before its handler can run.
        Dim ls_message As String = ""
        ls_message = "Prior to optimizing your data, please make sure no one else is using your company file. Click OK to begin."
        LnkOptimizeOtherTables.Attributes.Add("onclick", "javascript:return confirm('" & ls_message & "');")
        LnkOptimizeTimeEntryTable.Attributes.Add("onclick", "javascript:return confirm('" & ls_message & "');")
        LnkOptimizeExpLogTable.Attributes.Add("onclick", "javascript:return confirm('" & ls_message & "');")
        LnkOptimizeViews.Attributes.Add("onclick", "javascript:return confirm('" & ls_message & "');")

        txtResetDays.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmlFrom.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtMailCC.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtMailBCC.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
    End Sub

    Private Sub fp_GetLogLinkPath()
        Try

            ' The log path comes from the settings file named in gs_SettingPath. When it is empty,
            ' the folder of the current page, from Server.MapPath("."), is shown.
            txtLogPath.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", CType(Session("gs_SettingPath"), String))
            If txtLogPath.Text = "" Then
                txtLogPath.Text = Server.MapPath(".")
            Else
                txtLogPath.Text = txtLogPath.Text
            End If
            Dim ls_LogEvents As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", CType(Session("gs_SettingPath"), String))
            ' An empty LogEvents value leaves the box unchecked. Any other text must convert to
            ' Boolean; text that cannot be converted throws, goes to the catch below and leaves
            ' the attachment path and its browse button unset.
            chkLogPath.Checked = (ls_LogEvents <> "" AndAlso CType(ls_LogEvents, Boolean))

            Dim li_i As Integer
            Dim ls_localPath As String = ""
            ' Everything up to and including the first backslash is dropped, then backslashes
            ' become slashes: "C:\Data\Logs" becomes "Data/Logs". A path with no backslash gives
            ' IndexOf -1, so the whole string is kept.
            Dim ls_CurrFile As String = txtLogPath.Text.Substring(txtLogPath.Text.IndexOf("\") + 1)
            ls_CurrFile = ls_CurrFile.Replace("\", "/")
            ' CInt(True) is -1, which If treats as true. With a slash, the part before the last
            ' one becomes the root, so "Data/Logs" gives "Data", the parent folder. Without one,
            ' the whole text is used, so "C:\Logs" gives "Logs".
            li_i = CInt(ls_CurrFile.Contains("/"))
            If li_i Then ls_localPath = ls_CurrFile.Substring(0, ls_CurrFile.LastIndexOf("/")) Else ls_localPath = ls_CurrFile

            ' The log browser opens in folder mode with absolute paths and the mdb file type,
            ' rooted at the folder worked out above.
            cmdBrowseLogPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtLogPath&RootFolder=" & ls_localPath & "&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

            ' The attachment path follows the same steps as the log path: it falls back to the
            ' page folder, is trimmed to a root folder, and is browsed in folder mode with the txt
            ' file type.
            txtLinkFilePath.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", CType(Session("gs_SettingPath"), String))
            If txtLinkFilePath.Text = "" Then
                txtLinkFilePath.Text = Server.MapPath(".")
            Else
                txtLinkFilePath.Text = txtLinkFilePath.Text
            End If
            ls_CurrFile = txtLinkFilePath.Text.Substring(txtLinkFilePath.Text.IndexOf("\") + 1)
            ls_CurrFile = ls_CurrFile.Replace("\", "/")
            li_i = CInt(ls_CurrFile.Contains("/"))

            If li_i Then ls_localPath = ls_CurrFile.Substring(0, ls_CurrFile.LastIndexOf("/")) Else ls_localPath = ls_CurrFile

            cmdBrowseLinkFilePath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtLinkFilePath&RootFolder=" & ls_localPath & "&FileType=txt&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        Catch ex As Exception
            ' An error is passed to gp_ExceptionHandler, and any boxes already filled keep their
            ' values.
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The views are rebuilt only after fp_SaveSettings returns; if that call throws, the rebuild
    ''' does not run.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveSettings()
        gp_RebuildEPDViews(Nothing)
    End Sub
End Class 'GlobalSettings
