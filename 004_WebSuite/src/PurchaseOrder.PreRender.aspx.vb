Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

    Protected WithEvents lnkOptions As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewGeneralPOTab As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewPreviousPOTab As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImgListShipToAddress As System.Web.UI.WebControls.Image
    Protected WithEvents imgListVendorID As System.Web.UI.WebControls.Image
    Protected WithEvents FilterClient As System.Web.UI.WebControls.LinkButton
    Protected WithEvents FilterProjAddrs As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImgListItemForPoDet As System.Web.UI.WebControls.Image
    Protected WithEvents pnlGridPreviousPOs As System.Web.UI.WebControls.Panel

#Region "Page PreRender"
    ''' <summary>
    ''' Runs after all control events and just before rendering, so it rebuilds the client-side
    ''' script attributes and the link visibility from the final state of checkboxes, dropdowns,
    ''' session and view state for this request. It runs on every request, so every attribute below
    ''' is set again each time.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' The PO-number picker's script only matters while its textbox is shown. Its onfocus
        ' handler posts back only when the hidden field HiddnDoPostBkPONO holds 1, so the server
        ' is called just when the client script has flagged a pending selection. The list image
        ' follows the textbox's visibility.
        If TxtBxAjxListPON.Visible = True Then
            TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
            ImgListPONOS.Visible = True
        Else
            ImgListPONOS.Visible = False
        End If
        ' Typing in the vendor box calls GetItems against the VendorIDsTableAjax source, and blur
        ' hides the lstMatch suggestion list. Browser autocomplete is turned off so its own
        ' dropdown does not cover that list.
        TxtAjxVendor.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorIDsTableAjax',true)")
        TxtAjxVendor.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtAjxVendor')")
        TxtAjxVendor.Attributes.Add("autocomplete", "off")
        ' Set elsewhere when the ship-to filter is changed to the company address; while it is
        ' true, fp_SetAjaxAttributes is applied on every request.
        If Session("SetShipToAddrs_AjxAttribs") = True Then '***/// if shipto is changed in filters to address of company then this will be true///***
            fp_SetAjaxAttributes()
        End If
        ' The two branches build the same GetFullList calls and differ only in the flts query
        ' value: True when filters are checked, false otherwise. A change to a URL in one branch
        ' normally needs the same change in the other.
        If chkFilters.Checked = True Then
            '///******* filters depend upon the selected shipto option ********///
            Select Case cmbShipTo.SelectedIndex
                ' The ship-to index picks which list the picker image opens and which filter link
                ' shows. Index 0 uses txtBx=5 with active clients only and shows FilterClient.
                ' Index 1 uses txtBx=12 and shows no filter link. Index 2 uses txtBx=1 and
                ' ReqObj=1 and shows FilterProjAddrs. Index 3 hides both links and adds no
                ' OnClick.
                Case 0
                    ' SkipEmployeeControl is copied from session into the query string. For
                    ' example, with filters checked and index 0 the call reads
                    ' GetFullList('txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&ShowActiveClientsOnly=yes&SkipEmployeeControl='
                    ' plus the session value, targeting divFullList and txtShipToAjx.
                    ImgListShipToAddress.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtShipToAjx');")
                    FilterClient.Visible = True
                    FilterProjAddrs.Visible = False
                Case 1
                    ImgListShipToAddress.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtShipToAjx');")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
                Case 2
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = True
                    ImgListShipToAddress.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtShipToAjx');")
                Case 3
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
            End Select

            ' The item and vendor full-list buttons depend only on the filter flag, not on the
            ' ship-to choice. The vendor list passes no SkipEmployeeControl value.
            ImgListItemForPoDet.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=19&ReqObj=0&reqtextbxName=txtItemIDajxForPoDet&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtItemIDajxForPoDet',true);")
            imgListVendorID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=True','divFullList','TxtAjxVendor');")

        Else
            ' Same index-to-list mapping as the filtered branch, with flts=False.
            Select Case cmbShipTo.SelectedIndex
                Case 0
                    ImgListShipToAddress.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtShipToAjx');")
                    FilterClient.Visible = True
                    FilterProjAddrs.Visible = False
                Case 1
                    ImgListShipToAddress.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtShipToAjx');")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
                Case 2
                    ImgListShipToAddress.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtShipToAjx');")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = True
                Case 3
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
            End Select
            ImgListItemForPoDet.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=19&ReqObj=0&reqtextbxName=txtItemIDajxForPoDet&flts=false&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','divFullList','txtItemIDajxForPoDet',true);")
            imgListVendorID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false','divFullList','TxtAjxVendor');")

        End If
        '@Ajax attributes for Project.....Item............2011.04.28
        txtItemIDajxForPoDet.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackActivity').value==1) __doPostBack('txtItemIDajxForPoDet','');")
        ' Each picker textbox posts back on focus only when its own hidden flag equals 1: Hidden3
        ' for ship-to and HiddencDoPostBackProject for project. The __doPostBack target is the
        ' textbox ID, so the server can tell which picker fired.
        txtShipToAjx.Attributes.Add("onfocus", "if(document.getElementById('Hidden3').value==1) __doPostBack('txtShipToAjx','');")
        txtProjectIDajxForPoDet.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProjectIDajxForPoDet','');")

        ' The item and project textboxes get the same keyup, blur and autocomplete trio as the
        ' vendor box, each pointed at its own lookup source.
        txtItemIDajxForPoDet.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ActivityExpenseTableAjx',true)")
        txtItemIDajxForPoDet.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtItemIDajxForPoDet')")
        txtItemIDajxForPoDet.Attributes.Add("autocomplete", "off")
        txtProjectIDajxForPoDet.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjaxForPoDetails',true)")
        txtProjectIDajxForPoDet.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectIDajxForPoDet')")
        txtProjectIDajxForPoDet.Attributes.Add("autocomplete", "off")
        '@ Ajax attributes for PO Number Select....2011.04.20
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItemsExistingPO(this,event,'POIDTableAjax',true)")
        ' These PO-number attributes are added whether or not the textbox is visible. Only the
        ' onfocus postback above depends on its visibility.
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
        ' The vendor box's focus postback is gated on the Hidden2 flag.
        TxtAjxVendor.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('TxtAjxVendor','');")
        '@Ajax attributes procedure for clone
        LnkClone.Attributes.Remove("href")
        ' Clone opens the POClone popup only when the link is enabled and a non-empty POID is in
        ' session; the href was stripped first, so the link acts through onclick alone. The PO
        ' number comes from the existing-PO picker when LnkBtnViewPO reads "Create New PO",
        ' otherwise from TxtPONOAjx. fp_AttributesForInactivatingPO uses the same rule.
        If LnkClone.Enabled Then
            If Session("POID") IsNot Nothing AndAlso (Not String.IsNullOrEmpty(Session("POID").ToString())) Then
                ' Each value is URL-escaped and then JavaScript-string-encoded, because it sits in
                ' a URL inside a single-quoted script string; a space, for instance, becomes %20
                ' before the script encoding.
                LnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../PurchaseOrder/POClone.aspx?PONumberToBeCloned=" + _
                                                             System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))) + "&POID=" + _
                                                             System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(Session("POID").ToString())) + _
                                                             "','POClone','status=0,top=300,left=250,toolbar=0,height=470,scrollbars=0,resizable=0, width=450'); Nwnd.focus();")
            End If
        Else
            LnkClone.Attributes.Remove("href")
        End If
        '@Inactivate Confirmation'2011.11.26
        If ChkIsActive.Checked = True Then
            ' The inactivation warning is wired only while the PO is marked active, so clicking
            ' the checkbox of an active PO can run it.
            fp_AttributesForInactivatingPO()
        End If

        ' Delete's client onclick is cleared on every request.
        lnkDelete.Attributes.Remove("onclick")

        Dim str As String = If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)
        ' Three outcomes follow. If the link is visible and view state allows history, the popup
        ' is wired when a POID is in session. If visible but not allowed, it gets an explanatory
        ' tooltip and no onclick. If hidden, it gets no onclick.
        If LnkBttnPOhistory.Visible = True Then
            If ViewState("giPO_AllowViewHistory") = True Then
                If Session("POID") IsNot Nothing Then
                    ' Opens POTransHistory with the session POID, the selected payment term and
                    ' ParamchkShowAll set to True.
                    LnkBttnPOhistory.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/POTransHistory.aspx?ParamPOID=" + Session("POID").ToString() + "&TermID=" + cmbPaymentTerm.SelectedValue & " &ParamchkShowAll=" + True.ToString + "','ReceiveItems','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=0');Nwnd.focus();")
                End If
            Else
                LnkBttnPOhistory.ToolTip = "Cannot view history due to Security Setting,please contact system administrator."
                LnkBttnPOhistory.Attributes.Remove("onclick")
            End If
        Else
            LnkBttnPOhistory.Attributes.Remove("onclick")
        End If
        ' Defaulting to an empty string keeps the ToString call below from failing on Nothing, and
        ' makes empty mean no PO guid is known.
        If ViewState("guidPOID") Is Nothing Then ViewState("guidPOID") = ""

        '@ Work Flow as an attribute
        If CStr(ViewState("guidPOID").ToString()) <> "" Then
            ' The workflow popup gets the PO guid as pTEID only when one is known. Otherwise any
            ' href set through Attributes is removed.
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" + _
                                        ViewState("guidPOID").ToString() + "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');" + _
                                        "Nwnd.focus();")
        Else
            lnkWorkFlow.Attributes.Remove("href")
        End If

        ' Each action link is shown only when enabled, so enablement set earlier in the request
        ' decides what the user sees.
        LnkSave.Visible = LnkSave.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled
        LinkBtnRI.Visible = LinkBtnRI.Enabled
        lnkSubmit.Visible = lnkSubmit.Enabled
        lnkDelete.Visible = lnkDelete.Enabled
        LnkClone.Visible = LnkClone.Enabled
        lnkAddLineItem.Visible = lnkAddLineItem.Enabled
        ' The detail grid's inline display style works as the mode switch. Unless it is "block"
        ' (compared in lower case), the options, receive, submit, add-line, clone, delete and
        ' print links are hidden, overriding the enabled-based visibility just set. Save and
        ' update are left as set.
        If GridPODetail.Style("display").ToString().ToLower() <> "block" Then
            lnkOptions.Visible = False
            LinkBtnRI.Visible = False
            lnkSubmit.Visible = False
            lnkAddLineItem.Visible = False
            LnkClone.Visible = False
            lnkDelete.Visible = False
            lnkPrint.Visible = False
        Else
            lnkOptions.Visible = True
            lnkPrint.Visible = True
        End If

        ' This check runs last, so a displayed previous-POs panel hides options and print even
        ' when the detail grid is shown.
        If pnlGridPreviousPOs.Style("display").ToString().ToLower() = "block" Then
            lnkOptions.Visible = False
            lnkPrint.Visible = False
        End If

        ' Each tab link posts back with its own ID as the event target.
        lnkViewPreviousPOTab.Attributes.Add("onclick", "javascript:__doPostBack('lnkViewPreviousPOTab','')")
        lnkViewGeneralPOTab.Attributes.Add("onclick", "javascript:__doPostBack('lnkViewGeneralPOTab','')")

    End Sub
#End Region
    '@ For Inactivating existing PO, 2011.11.26
    Public Sub fp_AttributesForInactivatingPO()
        ' Runs only when OprsnMode in session is anything other than "new".
        If Session("OprsnMode") <> "new" Then
            Dim strQrySelect As String = ""
            Dim indReceived As Integer
            ' Counts receipt rows reached through the PO's detail lines for the PO number, which
            ' is chosen by the same rule as the clone link. Apostrophes are doubled to stay inside
            ' the SQL literal, so AB'1 becomes AB''1.
            strQrySelect = "SELECT Count(PurchaseOrder.PONumber) FROM (PurchaseOrder " & _
                            " INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = " & _
                            " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID" & _
                            " = PurchaseOrderReceived.PODetailID WHERE PurchaseOrder.PONumber='" & _
                            If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text).Replace("'", "''") & "' ;"
            ' The scalar is requested with the "Double" type name and converted with CInt; any
            ' count above zero means at least one line has been received.
            indReceived = CInt(gf_ExecuteQueryScalar(strQrySelect, Session("cnGlobal"), "Double"))

            ' With receipts, clicking the checkbox runs MsgInCaseChangedToInactivePO with the
            ' session custom label. Any earlier onclick is removed first. Without receipts, the
            ' checkbox gets no onclick.
            If indReceived > 0 Then
                ChkIsActive.Attributes.Remove("onclick")
                ChkIsActive.Attributes.Add("onclick", "javascript:MsgInCaseChangedToInactivePO('" & Session("PurchaseOrder_CustomLabel") & "')")

            Else
                ChkIsActive.Attributes.Remove("onclick")
            End If

        End If
    End Sub

End Class
