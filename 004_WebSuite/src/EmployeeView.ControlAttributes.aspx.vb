' Attaches client-side JavaScript handlers and attributes to the employee page's server controls,
' so most editing feedback runs in the browser without a round trip. Panel buttons switch panels
' in script and record the chosen panel number in a hidden element. Links that open popups or
' start actions are enabled or cleared according to permission values read from Session and
' ViewState. Text fields get keypress filters and blur clean-up, numeric fields get focus and blur
' formatting, and phone, zip, mobile and fax fields get input masks, whose settings are stored
' back into Session.
#Region "Imports"
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
#End Region

#Region "EmployeeView"
Partial Public Class Employee_EmployeeView
    Inherits BasePage

    ''' <summary>
    ''' Every handler here is rendered as an HTML attribute. AttributeCollection.Add overwrites an
    ''' existing key instead of appending, so when the same event is set twice on a control, only
    ''' the later script is rendered.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Concatenating with & turns a missing session label into an empty string, so the tooltip
        ' then reads just "Clone Current ".
        lnkClone.ToolTip = "Clone Current " & Session("gs_Employee_CusLabels_0") & ""
        ' Each panel button runs its show function, stores its panel number in the PanelToShow
        ' element and returns false to cancel the postback. The numbers are 1 general, 2 rate, 3
        ' detail, 4 tax, 5 allowance and 7 performance.
        btnEmpGeneral.Attributes.Add("onclick", "javascript: showGeneralPanel();document.getElementById('PanelToShow').value=1;return false;")
        ' Session("AllowReadRate_Emp") must be present and its text must be "True" or "False". A
        ' missing value fails on ToString, and any other text fails in CBool.
        If CBool(Session("AllowReadRate_Emp").ToString) Then
            btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
        Else
            ' Without read permission, any onclick attribute is removed, including one kept in
            ' view state from an earlier request, so the rate panel cannot be opened by script.
            btnEmpRate.Attributes.Remove("onclick")
        End If
        btnEmpTax.Attributes.Add("onclick", "javascript: showTaxPanel();document.getElementById('PanelToShow').value=4;return false;")
        btnEmpDetail.Attributes.Add("onclick", "javascript: showDetailPanel();document.getElementById('PanelToShow').value=3;return false;")
        btnEmpAllowance.Attributes.Add("onclick", "javascript: showAllowancePanel();document.getElementById('PanelToShow').value=5;return false;")


        btnPerformance.Attributes.Add("onclick", "javascript: showPerformancePanel();document.getElementById('PanelToShow').value=7;return false;")


        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Employee_Details.htm',false);return false;")
        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, 1) Then
            ' The popup URL carries the employee task entry type and the URL-encoded session
            ' employee ID. The window is named 'TasksNew', so repeated clicks reuse the same
            ' browser window.
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & EnumTaskVoucherType.Employee & "&pLinkedrecordID=" & Server.UrlEncode(Session("txtEmpID")) & "','TasksNew','status=0,top=20,left=212,toolbar=0,height=650,scrollbars=0,resizable=0, width=810');Nwnd.focus();return false;")
        End If
        ' Any value that does not compare equal to True takes the Else branch and leaves the clone
        ' link with no client handler.
        If Session("AllowAddNew_Emp") = True Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Employee/EmployeeClone.aspx','EmployeeClone','status=0,top=300,left=250,toolbar=0,height=250,scrollbars=0,resizable=0, width=442');Nwnd.focus();return false;")
        Else
            lnkClone.Attributes.Remove("onclick")
        End If
        'Zip
        txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        ' The mask for the employee zip field is fetched and cached in Session under Emp_Zip. The
        ' keypress filter set just above acts as the default.
        Session("Emp_Zip") = gf_chkMask("Employee", "Zip")
        ' When gf_SetMaskAttributes returns False, the digit filter is set again, so the zip field
        ' always ends with checkPhoneFax on keypress.
        If Not gf_SetMaskAttributes(txtEmpZip, Session("Emp_Zip")) Then
            txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ' The SS field gets only the phone-style key filter and no mask.
        txtEmpSS.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        'mobile
        Session("EmpMobile") = gf_chkMask("Employee", "Mobile")
        ' The mobile field has no default filter. It receives checkPhoneFax only when no mask was
        ' applied.
        If Not gf_SetMaskAttributes(txtMobNo, Session("EmpMobile")) Then
            txtMobNo.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        'phone 
        txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        ' As with zip, the phone field sets the filter first and repeats it only when the mask
        ' call returns False.
        Session("EmpPhone") = gf_chkMask("Employee", "Phone")
        If Not gf_SetMaskAttributes(txtEmpPhone, Session("EmpPhone")) Then
            txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        'Fax
        Session("EmpFax") = gf_chkMask("Employee", "Fax")
        ' The fax field has no default filter, the same as mobile.
        If Not gf_SetMaskAttributes(txtEmpFax, Session("EmpFax")) Then
            txtEmpFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' On each key release, a value containing '[' is cleared before the lookup runs.
        ' GetItemsGeneral then queries the EmpVen_Engine page for EmployeeGroupDataTable, and
        ' hdnEmpViewFocus is set to 4.
        txtEmployeeDefaultGroup.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','EmployeeGroupDataTable','false');document.getElementById('hdnEmpViewFocus').value=4;")
        ' Turning off autocomplete stops the browser's own suggestion list from appearing
        ' alongside the lstMatch lookup list.
        txtEmployeeDefaultGroup.Attributes.Add("autocomplete", "off")
        ' Leaving the field hides the lstMatch suggestion list tied to this textbox.
        txtEmployeeDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmployeeDefaultGroup');")
        ' The image opens the full group list in divFullList. The query string selects list 6, and
        ' the chosen item is written back into txtEmployeeDefaultGroup.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=6&ReqObj=0&reqtextbxName=txtEmployeeDefaultGroup&flts=True','divFullList','txtEmployeeDefaultGroup');")

        ' Double-click validates the address with a single true flag, while blur passes an extra
        ' false.
        txtEmpEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmpEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        ' This keypress handler is replaced further down, where the email field's onkeypress is
        ' set again.
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmpEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmpEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

        ' The extension field gets Focused on focus and the phone-style key filter, but no blur
        ' clean-up.
        txtEmpExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpExt.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        ' General text fields follow one pattern: AlphaNumericOnly filters keystrokes and
        ' CleanString tidies the value on blur. The order of the two Add calls does not matter
        ' because they use different events.
        txtEmpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpDept.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpDept.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpStreet.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpstreet2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' This overwrites the earlier email keypress handler. The key must pass AlphaNumericOnly,
        ' and the && short-circuits, so OpenDefaultEmailClient only runs for keys that pass.
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event) && OpenDefaultEmailClient(this,event)")
        txtEmpOther1.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpStreet.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpstreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' The memo gets its own blur clean-up function and no keypress filter, so any character
        ' can be typed.
        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        ' Tax amount fields call Focused on focus and RatesEdited with their own id on blur. The
        ' allowance fields also pass an empty second argument and a third argument.
        txtEmpFedAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpFedAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpFedAllow','',True)")
        txtEmpFedExtra.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpFedExtra.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpFedExtra')")
        txtEmpStateAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateAllow','',True)")
        txtEmpStateExtra.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateExtra.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateExtra')")
        txtEmpLocalAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpLocalAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpLocalAllow','',True)")
        txtEmpStateDis.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateDis.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateDis')")
        txtEmpStateUnemp.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateUnemp.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateUnemp')")
        txtEmpStateWith.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateWith.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateWith')")
        txtEmpStateMisc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateMisc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateMisc')")
        ' State and local identifier fields are text, not numbers, so they use the alphanumeric
        ' filter and CleanString instead of RatesEdited.
        txtEmpStateDI.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtStateUnemp.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpStateW2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtStateWith.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLocalW2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpStateDI.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStateUnemp.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpStateW2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStateWith.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpLocalW2.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtEmpBR.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' On blur the base rate is formatted with the rate precision, then FillEmpOTRates is
        ' called with the base field and its OT field. Formatting runs first, so the OT step sees
        ' the formatted value.
        txtEmpBR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpBR','txtEmpBROT')")
        ' ValidateForNumerical runs on every key release. Only the rate, overhead, pay amount,
        ' pension and medical percentage fields get this keyup check; the later deduction fields
        ' rely on blur alone.
        txtEmpBR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBR')")
        txtOverHeadMult.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The overhead multiplier is checked by chkOverHeadMult instead of RatesEdited, so it gets
        ' no decimal-place argument.
        txtOverHeadMult.Attributes.Add("onblur", "javascript:chkOverHeadMult('txtOverHeadMult')")
        txtOverHeadMult.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtOverHeadMult')")
        txtEmpBROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' OT rate fields format with gs_DecimalPlacesForRates but do not trigger FillEmpOTRates
        ' themselves.
        txtEmpBROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpBROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBROT')")
        txtEmpCR.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpCR','txtEmpCROT')")
        txtEmpCR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCR')")
        txtEmpCROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpCROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCROT')")
        txtEmpPayAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' Amount fields pass gs_DecimalPlacesForAmounts. Percentage fields pass no precision,
        ' leaving RatesEdited to its own default.
        txtEmpPayAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPayAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpPayAmt.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpPayAmt')")
        txtEmpPensPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPensPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPensPerc')")
        txtEmpPensPerc.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpPensPerc')")
        txtEmpPensAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPensAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPensAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpPensAmt.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpPensAmt')")
        txtEmpMedPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpMedPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpMedPerc')")
        txtEmpMedPerc.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpMedPerc')")
        txtEmpMedAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpMedAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpMedAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpDentalPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDentalPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDentalPerc')")
        txtEmpDentalAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDentalAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDentalAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpVisionPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpVisionPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpVisionPerc')")
        txtEmpVisionAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpVisionAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpVisionAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpDeferPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDeferPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDeferPerc')")
        txtEmpDeferAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDeferAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDeferAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpCafPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCafPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCafPerc')")
        txtEmpCafAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCafAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCafAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpDedAmt1Perc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt1Perc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt1Perc')")
        txtEmpDedAmt1Amt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt1Amt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt1Amt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpDedAmt2Perc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt2Perc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt2Perc')")
        txtEmpDedAmt2Amt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt2Amt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt2Amt','" & gs_DecimalPlacesForAmounts & "')")

        ' The pay period and bank fields are treated as text: filtered keystrokes and CleanString
        ' on blur.
        txtEmpPayPeriod.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpAccNo.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpBankRoute.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpPayPeriod.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpAccNo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpBankRoute.Attributes.Add("onblur", "javascript:CleanString(this)")


        ' txtEmpPh gets only the phone-style key filter. The fields after it use Focused and
        ' RatesEdited without a precision argument.
        txtEmpPh.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        txtEmpVacc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpVacc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpVacc')")
        txtCTHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCTHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtCTHrs')")
        txtEmpHol.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpHol.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpHol')")
        txtEmpSick.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpSick.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpSick')")
        txtEmpOthHour1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpOthHour1.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpOthHour1')")
        txtEmpOthHour2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpOthHour2.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpOthHour2')")
        txtEmpPerDay.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerDay')")
        txtEmpPerWeek.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerWeek')")

        ' Detail-panel text fields repeat the pattern: keypress filters first, then the matching
        ' blur clean-up below.
        txtEmpDetFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpRelation.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpRemindMess.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther3.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther4.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther5.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtEmpDetFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRelation.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRemindMess.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther5.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' A True value makes GiveConfirmation receive 'true', and a False value makes it receive
        ' 'false'. In the last branch only ConfirmUnmarkingWebUser runs. None of the three returns
        ' false, so the save click is not cancelled here.
        If ViewState("SFSUpdateSecurity") = True Then
            lnkSave.Attributes.Add("onclick", "javascript:GiveConfirmation('true');ConfirmUnmarkingWebUser();")
        ElseIf ViewState("SFSUpdateSecurity") = False Then
            lnkSave.Attributes.Add("onclick", "javascript:GiveConfirmation('false');ConfirmUnmarkingWebUser();")
        Else
            lnkSave.Attributes.Add("onclick", "javascript:ConfirmUnmarkingWebUser();")
        End If
        ' The timestamp is inserted into txtEmpMemo using the session's short date-time pattern,
        ' embedded as a quoted script string.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtEmpMemo','" & Session("ShortDateTimePattern") & "');")
        Dim ls_url As String

        ' ls_url is reused for both popups. The employee ID from Session is concatenated into each
        ' URL as is.
        ls_url = "../Project/AllocateHrsUnits.aspx?FromEmployee=True&EmployeeID=" & Session("txtEmpID")
        ' Each popup has a fixed window name ('AllocateLink' and 'SecurityLink'), so clicking
        ' again loads into the already open window, and focus() brings it forward. Returning false
        ' cancels the image's own postback.
        imgAllocateUnitsHours.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('" & ls_url & "','AllocateLink','status=0,top=180,left=212,toolbar=0,height=680,scrollbars=1,resizable=0, width=950');Nwnd.focus();return false;")

        ls_url = "../Security/FrmSecurity.aspx?FromEmployee=True&EmployeeID=" & Session("txtEmpID")
        imgEditSecurity.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('" & ls_url & "','SecurityLink','status=0,top=180,left=212,toolbar=0,height=680,scrollbars=1,resizable=0, width=950');Nwnd.focus();return false;")

    End Sub

End Class
#End Region
