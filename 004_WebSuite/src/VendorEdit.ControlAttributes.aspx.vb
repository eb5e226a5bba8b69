' Attaches client-side JavaScript handlers to the vendor edit page's server controls so that panel
' switching, input filtering, masking, lookups and save confirmation run in the browser.
' fp_ControlAttributes reads permission flags from Session and ViewState to decide which buttons
' and links get handlers. It looks up the Zip, Mobile, Phone and Fax input masks with gf_chkMask
' and stores them in Session. It applies each mask with gf_SetMaskAttributes and falls back to a
' keypress filter when that returns False. Handlers added here only reach the browser if the
' method runs before the page renders.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64

Partial Public Class Vendor_VendorEdit
    Inherits BasePage

    ''' <summary>
    ''' Several handlers share hidden elements: the panel buttons write 1 to 4 into PanelToShow, and
    ''' print and the group lookup write 1 or 4 into hdnVenEditFocus, so the number records the last
    ''' action.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' referring to methods which are used to add attributes for all the controls of the current page 
        ' which are placed on different panels present in this page such as General panel,Detail panel,
        ' Rates and Allowances panel,Account panel,the links in the tasks panel,Save,Print .

        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        ' The General and Account buttons are wired without a permission check. The "return false"
        ' stops the button from posting back, so the panel change happens only on the client.
        btnVenGeneral.Attributes.Add("onclick", "javascript: showGeneralPanel();document.getElementById('PanelToShow').value=1;return false;")

        ' The Session value is turned into a string and then implicitly into a Boolean. It must
        ' read "True" or "False"; other text throws InvalidCastException, and a missing key throws
        ' on ToString.
        If Session("AllowReadRate").ToString() Then
            btnVenRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
        Else
            ' Without the handler the button keeps its default behaviour and does not switch to
            ' the rates panel on the client.
            btnVenRate.Attributes.Remove("onclick")
        End If

        If Session("AllowToReadDetailTab").ToString() Then
            btnVenDetail.Attributes.Add("onclick", "javascript: showDetailPanel();document.getElementById('PanelToShow').value=3;return false;")
        Else
            btnVenDetail.Attributes.Remove("onclick")
        End If

        btnVenAccount.Attributes.Add("onclick", "javascript: showAccountPanel();document.getElementById('PanelToShow').value=4;return false;")

        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Vendor_Details.htm',false); return false;")
        If Session("AllowAddNew_Vendor") = True Then
            ' Opens the clone page in a fixed-size popup named VendorClone. Reusing that window
            ' name means a second click reloads the same window instead of opening another.
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Vendor/VendorClone.aspx','VendorClone','status=0,top=300,left=250,toolbar=0,height=250,scrollbars=0,resizable=0, width=437');Nwnd.focus();return false;")
        Else
            lnkClone.Attributes.Remove("onclick")
        End If

        ' Unlike the checks above, there is no Else branch here. When the setting is False, any
        ' existing onclick on lnkTasks is left as it is.
        If (gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, 1)) Then
            ' The task entry type is fixed at 1, and the current vendor ID from Session is
            ' URL-encoded into the query string.
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 1 & "&pLinkedrecordID=" & Server.UrlEncode(Session("txtEmpID")) & "','TasksNew','status=0,top=20,left=212,toolbar=0,height=650,scrollbars=0,resizable=0, width=810');Nwnd.focus();return false;")
        End If

        'cheking the sage mask from db for zip
        Session("Ven_Zip") = gf_chkMask("Vendor", "Zip")
        ' A True result means a mask was applied to the field. On False, the field only gets the
        ' checkPhoneFax keystroke filter.
        If Not gf_SetMaskAttributes(txtEmpZip, Session("Ven_Zip")) Then
            txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ' The SS field has no mask lookup and always gets the keystroke filter.
        txtEmpSS.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        'cheking the saga mask from db for mobile
        Session("VenMobile") = gf_chkMask("Vendor", "Mobile")
        If Not gf_SetMaskAttributes(txtMobNo, Session("VenMobile")) Then
            txtMobNo.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        'cheking the saga mask from db for phone
        Session("VenPhone") = gf_chkMask("Vendor", "Phone")
        If Not gf_SetMaskAttributes(txtEmpPhone, Session("VenPhone")) Then
            txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        'cheking the sage mask from db for fax
        Session("VenFax") = gf_chkMask("Vendor", "Fax")
        If Not gf_SetMaskAttributes(txtEmpFax, Session("VenFax")) Then
            txtEmpFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ' Double-click and blur both call validateEmail; blur passes an extra false argument. A
        ' keypress may open the default mail client. The mouse handlers only change the cursor.
        txtEmpEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmpEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmpEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmpEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

        txtEmpPerDay.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerDay')")

        txtEmpPerWeek.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerWeek')")

        txtEmpExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpExt.Attributes.Add("onblur", "javascript:return checkPhoneFax(event)")

        ' Each key release queries EmpVen_Engine.aspx for matches from VendorGroupDataTable and
        ' marks the group field in hdnVenEditFocus with 4.
        txtVendorDefaultGroup.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','VendorGroupDataTable',false);document.getElementById('hdnVenEditFocus').value=4;")
        ' Turning off browser autocomplete keeps the browser's own suggestion list from covering
        ' the lstMatch list.
        txtVendorDefaultGroup.Attributes.Add("autocomplete", "off")
        txtVendorDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorDefaultGroup')")

        ' The query string passes parameters to GetFullList and names txtVendorDefaultGroup as the
        ' target text box. The full list is shown in divFullList.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=26&ReqObj=0&reqtextbxName=txtVendorDefaultGroup&flts=True','divFullList','txtVendorDefaultGroup');")

        txtEmpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtEmpLName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpLName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCompany.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtEmpStreet.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpStreet.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpstreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpstreet2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")

        txtEmpOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther2.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtEmpBR.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' gs_DecimalPlacesForRates is put into the script as a quoted literal. For example, a
        ' value of 2 gives RatesEdited('txtEmpBR','2'). FillEmpOTRates then works from the base
        ' rate to fill the overtime box txtEmpBROT.
        txtEmpBR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpBR','txtEmpBROT')")
        txtEmpBR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBR')")

        txtOverHeadMult.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The overhead multiplier is checked by chkOverHeadMult instead of RatesEdited, so no
        ' decimal-place argument is passed.
        txtOverHeadMult.Attributes.Add("onblur", "javascript:chkOverHeadMult('txtOverHeadMult')")
        txtOverHeadMult.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtOverHeadMult')")

        txtEmpBROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpBROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpBROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBROT')")
        txtEmpCR.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The customer rate follows the same pattern as the base rate: it is rounded on blur and
        ' then drives its overtime box, txtEmpCROT.
        txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpCR','txtEmpCROT')")
        txtEmpCR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCR')")
        txtEmpCROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpCROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCROT')")

        txtEmpPh.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        txtEmpDetFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRelation.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRemindMess.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtEmpOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther5.Attributes.Add("onblur", "javascript:CleanString(this)")

        lnkPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnVenEditFocus').value=1;")

        ' ViewState returns Object, so VB compares it late-bound. An unset value (Nothing) equals
        ' False, which means the ElseIf branch also covers a missing flag and passes 'false' to
        ' GiveConfirmation.
        If Me.ViewState("SFSUpdateSecurity") = True Then

            lnkSave.Attributes.Add("onclick", "javascript:return GiveConfirmation('true');")

        ElseIf Me.ViewState("SFSUpdateSecurity") = False Then

            lnkSave.Attributes.Add("onclick", "javascript:return GiveConfirmation('false');")

        End If

        ' The Session date-time pattern is placed into the script as the format that
        ' insertTimeStamp uses when stamping the memo box.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtEmpMemo','" & Session("ShortDateTimePattern") & "');")

    End Sub

End Class
