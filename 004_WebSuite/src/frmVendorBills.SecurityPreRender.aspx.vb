' Works out the current user's Vendor Bills permissions and wires the page's client-side behaviour
' just before it renders. fp_getUserSecurity_VB first marks every giVB_ Session flag as allowed.
' When security is on and the user is not SUPERVISOR, it narrows those flags from a pipe-delimited
' settings string, and it can end the response if reading is denied. Page_PreRender reads two of
' those Session flags into the full-list popup query strings, so the popups see whatever the last
' security call stored. The rest of PreRender attaches lookup, validation and navigation scripts,
' and sets link visibility from each link's Enabled state.
Imports System.Data.OleDb
Imports BQNet = Bqs.Net
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.UI.WebControls
Imports ExchangeMail

Partial Class frmVendorBills
    Inherits BasePage


#Region "Page Security"
    Private Function fp_getUserSecurity_VB(ByVal UID As String) As Boolean
        Dim lsBuffer As String
        ' Thirteen slots, indexes 0 to 12, one per permission position in the settings string.
        Dim lbArray(12) As Byte
        Dim liCt As Int16

        ' Every flag starts as granted, so users stay unrestricted when security is off or the
        ' user is SUPERVISOR.
        Session("giVB_AllowRead") = True
        Session("giVB_AllowUpdate") = True
        Session("giVB_AllowAddNew") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_AllowImport") = True
        Session("giVB_AllowSubmit") = True
        Session("giVB_AllowApprove") = True
        Session("giVB_AllowEditApproved") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_SkipEmployeeControl") = True
        Session("giVB_AllowPConEC") = True

        Try

            For liCt = 0 To 12
                ' The string "1" converts implicitly to the Byte 1, so later checks compare
                ' numbers against 0.
                lbArray(liCt) = "1"
            Next

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                'securityModule id 46 is for Vendor Bills Security screen from TL Admin
                lsBuffer = gf_GetSecuritySettings(46, UID, Session("cnGlobal"), True, False)

                ' Empty slots between pipes count as allowed. One Replace pass leaves runs half
                ' done: "|||" becomes "|1||", and a second pass gives "|1|1|".
                lsBuffer = lsBuffer.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading pipe means the string is wrapped, so Mid drops the first and last
                ' characters; for example "|1|0|1|" becomes "1|0|1".
                If Left$(lsBuffer, 1) = "|" Then
                    lsBuffer = Mid(lsBuffer, 2, lsBuffer.Length - 2)
                End If

                liCt = 0
                Dim SecCt As Int16
                ' Flags sit at even offsets with separators between them, so stepping by 2 reads
                ' one digit per permission: "1|0|1" puts 1, 0 and 1 into slots 0, 1 and 2.
                For SecCt = 0 To CShort(Len(Trim(lsBuffer)) - 1) Step 2
                    Try
                        ' Resetting to 1 first means a character that can't convert to Byte leaves
                        ' the slot allowed. An index past 12 throws in both Try blocks and is
                        ' swallowed, so extra flags are ignored.
                        lbArray(liCt) = "1"
                    Catch
                    End Try
                    Try
                        lbArray(liCt) = lsBuffer.Substring(SecCt, 1)
                    Catch

                    End Try
                    liCt = liCt + 1
                Next

                If lbArray(0) = 0 Then
                    Session("giVB_AllowRead") = False
                End If
                ' Without read access the permission message is written and the response is ended,
                ' so the page produces no further output.
                If Session("giVB_AllowRead") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If


                If lbArray(1) = 0 Then
                    Session("giVB_AllowUpdate") = False
                End If
                If lbArray(2) = 0 Then
                    Session("giVB_AllowAddNew") = False
                End If
                If lbArray(3) = 0 Then
                    Session("giVB_AllowDelete") = False
                End If
                If lbArray(4) = 0 Then
                    Session("giVB_AllowPrint") = False
                End If

                ' Position 7 also sets lnkTD's Enabled state; when the security branch is skipped,
                ' lnkTD keeps whatever Enabled value it already had.
                If lbArray(7) = 0 Then
                    Session("giVB_AllowImport") = False
                    lnkTD.Enabled = False
                Else
                    lnkTD.Enabled = True
                End If
                If lbArray(8) = 0 Then
                    Session("giVB_AllowSubmit") = False
                End If
                If lbArray(9) = 0 Then
                    Session("giVB_AllowApprove") = False
                End If
                If lbArray(10) = 0 Then
                    Session("giVB_AllowEditApproved") = False
                End If
                If lbArray(11) = 0 Then
                    Session("giVB_AllowPConEC") = False
                End If

                'Set this property to false if Employee Control is purchased and if you want to skip the Employee/AD filter
                If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                    ' BAS and LITE flavours always skip the employee filter; in other flavours a 0
                    ' at position 5 turns the filter on.
                    Session("giVB_SkipEmployeeControl") = True
                Else
                    Session("giVB_SkipEmployeeControl") = lbArray(5) <> 0
                End If
            End If

            ' Runs outside the security branch, so it is set for SUPERVISOR and when security is
            ' off.
            Session("AllowRead_Class") = gf_GetSingleSecuritySetting(SecurityModuleID.Classes, 0)

        Catch ex As Exception
            ' Exceptions go to the shared handler instead of propagating, so any flag not yet
            ' narrowed keeps its granted default.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function
#End Region

    ''' <summary>
    ''' PreRender runs after postback event handlers, so the attributes and visibility set here
    ''' reflect the final control state of the request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Typing calls GetItems with a key naming the lookup source. Browser autocomplete is off
        ' so it doesn't cover the shared 'lstMatch' list, which blur hides.
        txtVendorID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsVendor',true)")
        txtVendorID.Attributes.Add("autocomplete", "off")
        txtVendorID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorID')")

        txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsProject',true)")
        txtProj.Attributes.Add("autocomplete", "off")
        txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")

        txtActivity.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VBActivityExpense',true)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivity')")
        If txtVendorID.Enabled Then
            ' Picking from the full list sets HiddenField1 to 1; the vendor box's onfocus handler
            ' then clears it and posts back. When the vendor box is disabled, the popup handler is
            ' removed.
            imgListVendorID.Attributes.Add("onclick", "JavaScript:GetFullList('txtBx=1&ReqObj=2&reqtextbxName=txtVendorID&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked & "&pFromVB=1','divFullList','txtVendorID');document.getElementById('HiddenField1').value=1;return false;")
        Else
            imgListVendorID.Attributes.Remove("onclick")
        End If

        ' The popup query passes the trimmed, URL-encoded project and vendor text plus the filter
        ' checkbox and Session flags. The Booleans concatenate as "True" or "False".
        imgListPro.Attributes.Add("onclick", "JavaScript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProj&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "&pProjectID=" & HttpUtility.UrlEncode(txtProj.Text.Trim) & "&pVendorID=" & HttpUtility.UrlEncode(txtVendorID.Text.Trim) & "&pfrmVendorBills=true','divFullList','txtProj');document.getElementById('HiddencDoPostBackProject').value=1;")
        ImgListActivity.Attributes.Add("onclick", "javascript:GetFullList('txtBx=19&ReqObj=0&reqtextbxName=txtActivity&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "&pProjectID=" & HttpUtility.UrlEncode(txtProj.Text.Trim) & "&pVendorID=" & HttpUtility.UrlEncode(txtVendorID.Text.Trim) & "&pgiVB_AllowPConEC=" & Session("giVB_AllowPConEC") & "&pfrmVendorBills=true','divFullList','txtActivity');document.getElementById('HiddnDoPostBkActivity').value=1;")

        ' Keystrokes are filtered to numbers; on blur, CheckOverFlow and then calcAmount run, and
        ' calcAmount is passed the name of the field that changed.
        txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMarkUp.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtAmount.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtUnits');")
        txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtrate');")
        txtMarkUp.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtMarkUp');")

        ' The amount can't be typed into.
        txtAmount.ReadOnly = True
        lnkOk.Attributes.Add("onclick", "javascript:return chkUnbilledRI('" & Session("VNDRCustonLabel") & "')")
        ' The unbilled time and expense confirmation is attached only when the grid has rows;
        ' otherwise any earlier handler is removed.
        If grdFrmTE.Items.Count <> 0 Then
            lnkOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTEConfirm();")
        Else
            lnkOkTE.Attributes.Remove("onclick")
        End If

        ' Clearing the flag before __doPostBack stops each later focus from posting back again.
        txtVendorID.Attributes.Add("onfocus", "if(document.getElementById('HiddenField1').value==1){getElementById('HiddenField1').value=0;__doPostBack('txtVendorID','');}")

        txtBillNo.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        imgBillNo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
        imgBillNo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")

        lnkHelpTE.Attributes.Add("href", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")
        lnkPORecvHelp.Attributes.Add("href", "javascript:DisplayHelp('/purchase_order_without_bill.htm',false)")

        ' Unlike the vendor handler, these handlers don't reset their hidden flag on the client.
        txtActivity.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkActivity').value==1) __doPostBack('txtActivity','');")
        txtProj.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProj','');")
        ' Submit appears only while the items grid is displayed. Style("display") must hold a
        ' value, or ToString is called on Nothing.
        If gridVendorBillsItems.Style("display").ToString.ToLower = "block" Then
            lnkSubmit.Visible = True
        Else
            lnklistProjJournal.Visible = False
            lnkSubmit.Visible = False
        End If
        ' Each action link shows only when enabled, so disabling one of these links is enough to
        ' hide it.
        lnkCancel.Visible = lnkCancel.Enabled
        lnkSave.Visible = lnkSave.Enabled
        lnkDelete.Visible = lnkDelete.Enabled
        lnkPrint.Visible = lnkPrint.Enabled

        ' The service-or-expense state is baked into the script as "True" or "False" at render
        ' time, so it reflects the server state, not later client clicks.
        chkBillable.Attributes.Add("onclick", "javascript:UnchkXtraForNonBillablItms('" & chkdServiceOrExp.Checked & "');")

        ' Attach and journal links follow their Enabled state only when item details are displayed
        ' and Save is visible. Otherwise attach stays visible and journal is hidden, which
        ' overrides the earlier Submit branch.
        If pnlVBItemDetails.Style("display").ToString.ToLower = "block" And lnkSave.Visible Then
            lnkAttachFiles.Visible = lnkAttachFiles.Enabled
            lnklistProjJournal.Visible = lnklistProjJournal.Enabled
        Else
            lnkAttachFiles.Visible = True
            lnklistProjJournal.Visible = False
        End If

        ' The workflow popup is linked only while the vendor box is disabled. It uses the bill
        ' GUID from ViewState, passed through gf_IsGuidMalformed.
        If txtVendorID.Enabled = False Then
            'View the Vendor Bill guid id from the view state
            Dim lsVendorBillId As String = gf_IsGuidMalformed(ViewState("VendorBillGuidID"))
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & lsVendorBillId & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            lnkWorkFlow.Attributes.Remove("href")
        End If

        'TSOT-262 When we delete the bill the trailing whitespaces will be added while saving it into VB table so we decided to TRIM while selecting the VendorID. Since i converted vendorID into string and passing to view journal, passing wtihout trailing whitespaces will reflect the vendorID exists or not.
        Dim lsCurrentVEndorID As String = txtVendorID.Text
        'switching view by on view journal link
        lnkViewjournal.Attributes.Remove("disabled")
        'The Propert value 6 is set for Billing journal data based on txtVendorID
        lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jVendorID=" & HttpUtility.UrlEncode(lsCurrentVEndorID) & "&ViewBy=6','BillingJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');  Nwnd.focus(); return false;")

        ' Each tab link posts back with its own ID as the event target, so the server handles the
        ' tab switch.
        lnkViewGeneralTab.Attributes.Add("onclick", "Javascript:__doPostBack('lnkViewGeneralTab','')")
        lnkEPreviousBillsTab.Attributes.Add("onclick", "Javascript:__doPostBack('lnkEPreviousBillsTab','')")

    End Sub

End Class
