' Wires client-side script handlers onto the payment page's controls and fills two grids from the
' shared Obj_BL_Payment object: one of invoices with applied amounts, one of previous payments.
' Both loaders copy the lookup text boxes into Obj_BL_Payment according to the view mode, call a
' retrieval method, bind the result, and refresh the retainer and balance boxes from the same
' object. The choice of handlers depends on session values, ViewState("lsReferenceField"),
' ViewState("PayID"), hdnCompanyClosingDateExpired and the selected row of gridPreviousPayments.
' Later handlers can replace earlier ones, so the order of steps in AddAttributesToControls
' matters. The two layout routines rename headers by column index and assume the grids' columns
' come in that order.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Drawing
Imports WebSuite.BQENUMS

Namespace BQWS_Payments
Partial Public Class Payment
    Inherits BasePage
#Region "Variable Declarations"
    ''' <summary>
    ''' Passed as the status parameter in each project full-list query built below.
    ''' </summary>
    Dim liStatusProj As Int16
    ''' <summary>
    ''' Passed as ShowActiveClientsOnly in the client full-list query for view index 0.
    ''' </summary>
    Dim lstrShowActiveCli As String
#End Region

#Region "Controls"
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Read only when the invoice grid loads for an ordinary view. The previous-payment path
    ''' overrides it to False.
    ''' </summary>
    Protected WithEvents chkHidePaidInvoices As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAutoApply As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' This and the next two boxes are rewritten as currency on every load of either grid, with
    ''' Session("DecimalPlacesForAmounts") digits.
    ''' </summary>
    Protected WithEvents txtClientRetainerAvailable As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectRetainerAvailable As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBalance As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReference As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
#End Region

#Region "General Routines"
    ''' <summary>
    ''' Sets up hidden list boxes, client handlers gated by the PaymentSecurity string, lookup
    ''' scripts for the current view mode, and the attachment link. Run it after ddViewBy, the grid
    ''' selection and ViewState are current, because it reads them to choose each script.
    ''' </summary>
    Private Sub AddAttributesToControls()
        ' The memo and reference list boxes start fully hidden. The page script ListBoxSelect
        ' copies a clicked entry into the matching text box.
        lstbxmemo.Style("visibility") = "hidden"
        lstbxmemo.Style("display") = "none"
        lstbxmemo.Style("overflow") = "hidden"

        lstbxReference.Style("visibility") = "hidden"
        lstbxReference.Style("display") = "none"
        lstbxReference.Style("overflow") = "hidden"

        lstbxmemo.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxmemo','txtMemo')")
        lstbxReference.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxReference','txtReference')")

        ' Character 2 of PaymentSecurity decides the void handler. "0" strips it. Otherwise the
        ' confirm script is added only while hdnCompanyClosingDateExpired is "False", and any
        ' existing attribute is left alone when it is not.
        If CType(Session("PaymentSecurity"), String).Substring(2, 1) = CStr(0) Then
            lnkVoid.Attributes.Remove("onclick")
        ElseIf hdnCompanyClosingDateExpired.Value = "False" Then
            lnkVoid.Attributes.Add("onclick", "javascript:return DeletePaymentRecord(false);")
        Else
            'do nothing
        End If
        ' The same character gates delete. Only "1" with an open closing date adds the script; any
        ' character other than "1" removes the handler. A value such as "2" can therefore leave
        ' void clickable while delete is stripped.
        If CType(Session("PaymentSecurity"), String).Substring(2, 1) = CStr(1) Then
            If hdnCompanyClosingDateExpired.Value = "False" Then
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePaymentRecord(true);")
            Else
                'do nothing
            End If

        Else
            lnkDelete.Attributes.Remove("onclick")
        End If

        ' On change, the amount is rounded to the global decimal setting before fillRemainder
        ' runs, so the remainder uses the rounded value.
        txtAmount.Attributes.Add("onchange", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount');fillRemainder();")
        txtAmount.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtAmount')")

        ' Character 3 must be "1" for the save link to get its client script. No attribute is
        ' removed otherwise.
        If CType(Session("PaymentSecurity"), String).Substring(3, 1) = CStr(1) Then
            lnkSave.Attributes.Add("onclick", "javascript:return SavePaymentRecord();")
        End If
        chkAutoApply.Attributes.Add("onclick", "javascript:AutoApply();ShowDetailsIcon();")
        chkApplyRet.Attributes.Add("onclick", "javascript:UseRetainer()")
        ' Choosing Debit or NSF as the pay method disables the auto-apply checkbox in the browser.
        ' Any other method enables it again.
        ddPayMethod.Attributes.Add("onchange", "javascript:UseRetainer();if(document.getElementById('ddPayMethod').value=='Debit' || document.getElementById('ddPayMethod').value=='NSF')document.getElementById('chkAutoApply').disabled=true; else document.getElementById('chkAutoApply').disabled=false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/payment.htm','false')")

        ' Both lookup boxes send each keystroke to GetItemsPayment with ddViewBy, and turn off
        ' browser autocomplete so it cannot cover the suggestion list.
        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItemsPayment(this,'ddViewBy',event)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:onclicklist2()")

        txtInv_ClientID.Attributes.Add("onkeyup", "javascript:GetItemsPayment(this,'ddViewBy',event);")
        txtInv_ClientID.Attributes.Add("autocomplete", "off")
        txtInv_ClientID.Attributes.Add("onblur", "javascript:onclicklist2()")

        ' Index 0 sets up client and project lookups, 2 invoice lookup and 3 reference lookup. Any
        ' other index, 1 included, sets only the project lookup, with an extra PCEmpMNGR flag
        ' taken from character 4 of PaymentSecurity.
        If ddViewBy.SelectedIndex = 0 Then
            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
            If txtInv_ClientID.Text <> "" Then
                ' With a client entered, the project list is limited to that client. The ID is
                ' JavaScript-string-encoded on the server and escaped again in the browser before
                ' it joins the query string. Each project list click also sets
                ' HiddenDoPostBackProj to 1.
                lstproject.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=False&CLPS=True&status=" & CStr(liStatusProj) & "&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "&ClntID='+escape('" & HttpUtility.JavaScriptStringEncode(txtInv_ClientID.Text) & "'),'divFullList','txtProjectID');document.getElementById('HiddenDoPostBackProj').value=1;")
            Else
                lstproject.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=False&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "&status=" & liStatusProj & "','divFullList','txtProjectID');document.getElementById('HiddenDoPostBackProj').value=1;")
            End If
            lstclient.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=5&ReqObj=0&CRul=True&flts=False&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "&ShowActiveClientsOnly=" & lstrShowActiveCli & "&Submit=true','divFullList','txtInv_ClientID',true)")
        ElseIf ddViewBy.SelectedIndex = 2 Then
            lblClient_Inv_ID.Text = "Invoice No:"
            lstclient.Attributes.Add("onclick", "javascript:GetFullList('txtBx=11&ReqObj=&reqtextbxName=txtInv_ClientID&CRul=True&flts=False&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "','divFullList','txtInv_ClientID')")
        ElseIf ddViewBy.SelectedIndex = 3 Then
            lblClient_Inv_ID.Text = "Reference No:"
            ' The label changes only when a reference field is stored. RFNUMBER, matched in any
            ' case, shows "Referral No:", and any other value shows "Reference No.:".
            If (ViewState("lsReferenceField") & "") <> "" Then
                lblClient_Inv_ID.Text = IIf(ViewState("lsReferenceField").ToString.ToUpper = "RFNUMBER", "Referral No:", "Reference No.:")
            Else
                'do nothing
            End If
            lstclient.Attributes.Add("onclick", "javascript:GetFullList('txtBx=30&ReqObj=&reqtextbxName=txtInv_ClientID&CRul=True&flts=False&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "&pReferenceField=" & ViewState("lsReferenceField") & "','divFullList','txtInv_ClientID')")
        Else
            lstproject.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=False&status=" & CStr(liStatusProj) & "&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "&PCEmpMNGR=" & IIf(CBool(CType(Session("PaymentSecurity"), String).Substring(4, 1)) = "0", True, False) & "','divFullList','txtProjectID');document.getElementById('HiddenDoPostBackProj').value=1;")
        End If
        ' Works with the project list scripts above: once they set the hidden flag to 1, returning
        ' focus to the project box triggers a server postback so the chosen project is processed.
        txtProjectID.Attributes.Add("onfocus", "if(document.getElementById('HiddenDoPostBackProj').value==1) __doPostBack('txtProjectID','');")
        ' Runs after the security-based handlers so it can replace them. When cell 12 of the
        ' selected previous payment is "1", delete asks for confirmation and void only shows an
        ' alert. Any exception while reading the cell leaves the earlier handlers unchanged.
        If gridPreviousPayments.SelectedIndex <> -1 Then
            Try
                If gridPreviousPayments.SelectedItem.Cells(12).Text = "1" Then
                    lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure to delete a void payment');")
                    lnkVoid.Attributes.Add("onclick", "javascript:alert('Payment Already Void.');return false;")
                End If
            Catch ex As Exception

            End Try

        End If
        ' A payment not yet saved has no ID, so its attachments are keyed by this fixed token
        ' until a real PayID is stored in ViewState.
        If ViewState("PayID") Is Nothing OrElse ViewState("PayID").ToString() = "" Then
            ViewState("PayID") = "{}UnSavedPaymentAttachments{}"
        End If
        Dim iEntity As Integer = 10
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment('" + iEntity.ToString + "','" + ViewState("PayID").ToString() + "');return false;")
    End Sub
    ''' <summary>
    ''' Fills grdApplyPayments for the given view mode. Filters are assigned only from non-empty
    ''' boxes, so a cleared box leaves the previous value on Obj_BL_Payment. pIsPreviousPayment
    ''' forces paid invoices to be included.
    ''' </summary>
    Private Sub GridPLoad(ByVal ViewBy As BQENUMS.BQWS_ViewBY, Optional ByVal pIsPreviousPayment As Boolean = False)
        Dim dt As DataTable = Nothing
        Try
            ' The filter properties are set in this first block and again in a fuller second block
            ' after paging. The second block adds the project filter for invoice and reference
            ' views.
            Obj_BL_Payment.ViewBy = ViewBy
            If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim()
                End If
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                Obj_BL_Payment.ReferenceMethod = ViewState("lsReferenceField")
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim()
                End If
            End If
            If pIsPreviousPayment Then
                Obj_BL_Payment.HidePaidInvoices = False
            Else
                Obj_BL_Payment.HidePaidInvoices = chkHidePaidInvoices.Checked
            End If
            Obj_BL_Payment.CurrentPage = grdApplyPayments.CurrentPageIndex
            ' The page size comes from the ddRows selection and is copied to Obj_BL_Payment so the
            ' server-side page matches the grid.
            grdApplyPayments.PageSize = ddRows.SelectedValue
            Obj_BL_Payment.PageSize = grdApplyPayments.PageSize
            Obj_BL_Payment.MaximumRecords = Session("MaximumRecords")
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim()
                End If
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Or ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                If ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                    Obj_BL_Payment.ReferenceMethod = ViewState("lsReferenceField")
                End If
                If txtInv_ClientID.Text <> String.Empty Then
                    If ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                        Obj_BL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim()
                    Else
                        Obj_BL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim()
                    End If
                End If
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                    ' In invoice or reference view with a project entered, a missing client is
                    ' looked up from the project through GetProjectClient.
                    If Obj_BL_Payment.ClientID = "" Or IsNothing(Obj_BL_Payment.ClientID) Then
                        Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
                    End If
                End If

            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                    ' In project view, a client typed in the shared box is used only when
                    ' Obj_BL_Payment has no client yet, so an existing client is kept.
                    If txtInv_ClientID.Text <> String.Empty And Obj_BL_Payment.ClientID = "" Then
                        Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim()
                    End If
                End If
            End If

            ' The retainer and balance values are read after all filters are set and before the
            ' detail rows are retrieved.
            txtProjectRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ProjectRetainerAvailable, Session("DecimalPlacesForAmounts"))
            txtClientRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ClientRetainerAvailable, Session("DecimalPlacesForAmounts"))
            txtBalance.Text = FormatCurrency(Obj_BL_Payment.NetBalance, Session("DecimalPlacesForAmounts"))

            dt = Obj_BL_Payment.RetrievePaymentDetails()
            ' Clearing the source first makes sure DataBind uses only the new table.
            grdApplyPayments.DataSource = Nothing
            grdApplyPayments.DataSource = dt
            grdApplyPayments.DataBind()
        Catch ex As Exception
            ' The exception goes to the shared handler with these arguments before the paging
            ' recovery check below.
            mdlGProc.gp_ExceptionHandler(ex, False, "")

            ' DataGrid raises HttpException when CurrentPageIndex is past the last page, for
            ' example after rows shrink. In that case it retrieves page 0 again and rebinds it.
            If TypeOf (ex) Is HttpException AndAlso grdApplyPayments.CurrentPageIndex >= grdApplyPayments.PageCount Then
                ' Both the grid and Obj_BL_Payment are reset so the second retrieval asks for the
                ' same first page that is shown.
                grdApplyPayments.CurrentPageIndex = 0
                Obj_BL_Payment.CurrentPage = 0
                dt = Obj_BL_Payment.RetrievePaymentDetails()
                grdApplyPayments.DataSource = dt
                grdApplyPayments.DataBind()
            End If
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Fills gridPreviousPayments. It uses the same filter rules as GridPLoad, and sets ViewBy only
    ''' inside a matching branch, so an unmatched mode keeps the earlier ViewBy. Paging uses the
    ''' grid's own PageSize, not ddRows.
    ''' </summary>
    Private Sub GridPreviousPaymentsLoad(ByVal ViewBy As BQENUMS.BQWS_ViewBY)
        Dim dt As DataTable = Nothing
        Try
            If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Client
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim()
                End If
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Invoice
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Project
                If txtProjectID.Text <> String.Empty Then
                    Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                End If
            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum
                Obj_BL_Payment.ReferenceMethod = ViewState("lsReferenceField")
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_BL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim()
                End If
            End If
            ' The void-payment checkbox filters only this grid. The invoice grid never reads it.
            Obj_BL_Payment.ShowVoidPayments = ChkShowVoidPayments.Checked
            Obj_BL_Payment.CurrentPage = gridPreviousPayments.CurrentPageIndex
            Obj_BL_Payment.PageSize = gridPreviousPayments.PageSize
            Obj_BL_Payment.MaximumRecords = Session("MaximumRecords")
            ' Unlike GridPLoad, this path retrieves and binds first and then reads the retainer
            ' and balance values. It has no page-reset retry, so an exception here is only passed
            ' to the handler.
            dt = Obj_BL_Payment.RetrievePreviousPayment()
            gridPreviousPayments.DataSource = Nothing
            gridPreviousPayments.DataSource = dt
            gridPreviousPayments.DataBind()
            txtProjectRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ProjectRetainerAvailable, Session("DecimalPlacesForAmounts"))
            txtClientRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ClientRetainerAvailable, Session("DecimalPlacesForAmounts"))
            txtBalance.Text = FormatCurrency(Obj_BL_Payment.NetBalance, Session("DecimalPlacesForAmounts"))
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
            ' Releases the local table reference. The grid has already bound its rows.
            If Not (dt Is Nothing) Then
                dt = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Renames headers by position from column 1 on, leaving column 0 as it is. Column 3 uses the
    ''' custom client label in the session.
    ''' </summary>
    Private Sub InitializeLayoutGridPayment()
        With gridPreviousPayments
            .Columns(1).HeaderText = "Invoice"
            .Columns(2).HeaderText = "Pay ID"
            .Columns(3).HeaderText = Session("Client_CustomLabel") & " ID"
            .Columns(4).HeaderText = "Date"
            .Columns(5).HeaderText = "Amount"
            .Columns(6).HeaderText = "Applied"
        End With
    End Sub

    ''' <summary>
    ''' Sets headers for twelve columns by index. Columns 3 and 4 take the project custom label from
    ''' the session, so a reordered grid would get wrong headers.
    ''' </summary>
    Private Sub InitializeLayoutGridInvoices()
        With grdApplyPayments
            .Columns(0).HeaderText = "Apply"
            .Columns(1).HeaderText = "Amount Applied"
            .Columns(2).HeaderText = "LateFee Applied"
            .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            .Columns(4).HeaderText = Session("gs_Project_CusLabels_0") & " Name"
            .Columns(5).HeaderText = "Invoice No"
            .Columns(6).HeaderText = "Invoice Date"
            ' Appending "" turns a missing session value into an empty string, so both null and
            ' empty fall back to "Net Bill".
            .Columns(7).HeaderText = IIf(Session("NetBill_CustomLabel") & "" = "", "Net Bill", Session("NetBill_CustomLabel"))
            .Columns(8).HeaderText = "Paid"
            .Columns(9).HeaderText = "Balance"
            .Columns(10).HeaderText = "Late Fee"
            .Columns(11).HeaderText = "Foreign"
        End With
    End Sub

#End Region

End Class
End Namespace
