' Handles the payment page's lookup and grid events. The view-by dropdown switches among four
' lookup modes: client, project, invoice number and reference number. For each mode it enables or
' disables the inputs and caches the matching lookup list in Session through Obj_BL_Payment, whose
' filter properties must be set before each Get call. The invoice grid's row binding wires
' client-side script into each row's checkbox, amount box and journal link. Selecting a row in the
' previous-payments grid copies its cells into the entry fields, locks them, and then marks the
' matching invoice row through fp_SetClearSelection. Shared state includes Session keys, ViewState
' PayID, SelectedInvNum and lsReferenceField, and the obj_PreviousPayment flag.
#Region "Imports"
Imports System.Data.OleDb
Imports SSDateTime
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.DateTime
Imports BQWS = WebSuite.BQWS_Payments
#End Region


Namespace BQWS_Payments

    Partial Public Class Payment
        Inherits BasePage

#Region "Button Events"

        ''' <summary>
        ''' Reconfigures the lookup inputs for the selected view mode. The branch's Get call and
        ''' label show the mode: index 0 is client, 1 is project, 2 is invoice number and 3 is
        ''' reference number. Each branch stores its list in its own Session key: PayClients,
        ''' PayProjects, PayInvoices or PayReferenceNumbers. Both ID boxes are cleared first, so an
        ''' ID typed under one mode is not carried into another.
        ''' </summary>
        Private Sub ddViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged

            txtProjectID.Text = String.Empty
            txtInv_ClientID.Text = String.Empty

            If ddViewBy.SelectedIndex = 0 Then

                chkShowActiveClientOnly.Enabled = True
                txtInv_ClientID.Enabled = True
                lstclient.Enabled = True
                txtProjectID.Enabled = True

                'Rebind the Client List
                If chkShowActiveClientOnly.Checked Then
                    ' ShowActiveOnly follows the checkbox and must be set before GetClients,
                    ' because the list is fetched with whatever filter values Obj_BL_Payment holds
                    ' at that moment.
                    Obj_BL_Payment.ShowActiveOnly = True
                Else
                    Obj_BL_Payment.ShowActiveOnly = False
                End If

                ' Session("gs_UserID") must be present, because ToUpper on Nothing throws; the
                ' upper-cased ID is used as EmployeeID for the lookup.
                Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
                Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
                Session("PayClients") = Obj_BL_Payment.GetClients 'Rebind the client list

                ' Builds the caption from the session's custom client label; for example, a label
                ' of "Customer" gives "Customer ID:".
                lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"

                If txtInv_ClientID.Text.Trim <> "" Then
                    GridPLoad(BQENUMS.BQWS_ViewBY.Client, False)
                    GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
                End If
                txtInv_ClientID.Focus()

            ElseIf ddViewBy.SelectedIndex = 1 Then

                ' In project mode, the client box and list are disabled and the list's onclick
                ' attribute is removed, so clicking it runs no client script.
                chkShowActiveClientOnly.Enabled = False
                chkShowActiveProjectIDonly.Enabled = True
                txtInv_ClientID.Enabled = False
                lstclient.Enabled = False
                lstclient.Attributes.Remove("onclick")

                'Rebind the Project List
                If chkShowActiveProjectIDonly.Checked Then
                    Obj_BL_Payment.ShowActiveOnly = True
                Else
                    Obj_BL_Payment.ShowActiveOnly = False
                End If

                Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
                Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

                'Get Projects
                If CType(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then
                    ' When the character at index 4 of the PaymentSecurity string is "0",
                    ' RetrieveEmployeeProjectsOnly is set before fetching; otherwise the flag is
                    ' left at its current value, not reset. The string must have at least five
                    ' characters or Substring throws.
                    Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
                    Session("PayProjects") = Obj_BL_Payment.GetProjects
                Else
                    Session("PayProjects") = Obj_BL_Payment.GetProjects
                End If

                If txtProjectID.Text.Trim <> "" Then
                    GridPLoad(BQENUMS.BQWS_ViewBY.Project, False)
                    GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
                End If

                ' Project inputs are enabled only after any grid load in this branch has run.
                txtProjectID.Enabled = True
                lstproject.Enabled = True

                txtProjectID.Focus()
            ElseIf ddViewBy.SelectedIndex = 2 Then

                ' In invoice mode, both active-only checkboxes and the project inputs are
                ' disabled, and the shared txtInv_ClientID box takes an invoice number instead of
                ' a client ID.
                chkShowActiveClientOnly.Enabled = False
                chkShowActiveProjectIDonly.Enabled = False
                txtInv_ClientID.Enabled = True
                lstclient.Enabled = True
                txtProjectID.Enabled = False
                lstproject.Enabled = False
                lstproject.Attributes.Remove("onclick")

                Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
                Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")


                'Get Invoices
                Session("PayInvoices") = Obj_BL_Payment.GetInvoiceNumbers
                ' The same label that shows the client caption in mode 0 is relabelled for invoice
                ' entry.
                lblClient_Inv_ID.Text = "Invoice No.:"
                If txtInv_ClientID.Text.Trim <> "" Then
                    GridPLoad(BQENUMS.BQWS_ViewBY.Invoice, False)
                End If

                txtInv_ClientID.Focus()

            ElseIf ddViewBy.SelectedIndex = 3 Then

                ' Reference mode uses the same control layout as invoice mode and differs only in
                ' which list is fetched and how the label is chosen.
                chkShowActiveClientOnly.Enabled = False
                chkShowActiveProjectIDonly.Enabled = False
                txtInv_ClientID.Enabled = True
                lstclient.Enabled = True
                txtProjectID.Enabled = False
                lstproject.Enabled = False
                lstproject.Attributes.Remove("onclick")

                Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
                Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

                'Get Reference Numbers
                Dim sConCalcMethod As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", "137 Method", False, "")
                ' The setting defaults to "137 Method". A blank value or "137 Method" in any
                ' letter case becomes the field name "ReferenceNum", and exactly "RF Creditor
                ' Reference" becomes "RFNumber". That second test is case-sensitive, so "rf
                ' creditor reference" passes through unchanged, as does any other value.
                If (sConCalcMethod.Trim = "" Or sConCalcMethod.Trim.ToUpper = "137 METHOD") Then
                    sConCalcMethod = "ReferenceNum"
                ElseIf sConCalcMethod.Trim = "RF Creditor Reference" Then
                    sConCalcMethod = "RFNumber"
                End If
                ' The field name is kept in ViewState so the label choice below, and later
                ' postbacks, can see which reference field is in use.
                Me.ViewState("lsReferenceField") = sConCalcMethod
                Obj_BL_Payment.ReferenceMethod = sConCalcMethod
                Dim dtReferenceNumbers As DataTable = Obj_BL_Payment.GetReferenceNumbers
                'store in session
                Session("PayReferenceNumbers") = dtReferenceNumbers

                lblClient_Inv_ID.Text = "Reference No.:"
                If (Me.ViewState("lsReferenceField") & "") <> "" Then
                    ' The & "" turns a missing ViewState entry into an empty string before the
                    ' test. A value of "RFNUMBER" in any case gives "Referral No:", and anything
                    ' else keeps "Reference No.:".
                    lblClient_Inv_ID.Text = IIf(Me.ViewState("lsReferenceField").ToString.ToUpper = "RFNUMBER", "Referral No:", "Reference No.:")
                End If
                If txtInv_ClientID.Text.Trim <> "" Then
                    GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum, False)
                End If

                txtInv_ClientID.Focus()

            End If


        End Sub

        ''' <summary>
        ''' Rebinds the client list with the same property order as mode 0 of ddViewBy, but reloads
        ''' neither grid.
        ''' </summary>
        Private Sub chkShowActiveClientOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowActiveClientOnly.CheckedChanged
            'Rebind the Client List
            If chkShowActiveClientOnly.Checked Then
                Obj_BL_Payment.ShowActiveOnly = True
            Else
                Obj_BL_Payment.ShowActiveOnly = False
            End If
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            Session("PayClients") = Obj_BL_Payment.GetClients 'Rebind the client list

            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"


        End Sub

        ''' <summary>
        ''' Rebinds the project list. In client mode with an ID entered, it then reruns
        ''' txtInv_ClientID_TextChanged to refresh the data that depends on the client.
        ''' </summary>
        Private Sub chkShowActiveProjectIDonly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowActiveProjectIDonly.CheckedChanged
            'Rebind the Project List
            If chkShowActiveProjectIDonly.Checked Then
                Obj_BL_Payment.ShowActiveOnly = True
            Else
                Obj_BL_Payment.ShowActiveOnly = False
            End If

            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            'Get Projects
            If CType(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then
                Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
                Session("PayProjects") = Obj_BL_Payment.GetProjects
            Else
                Session("PayProjects") = Obj_BL_Payment.GetProjects
            End If
            'clientid textchanged
            If ddViewBy.SelectedIndex = 0 Then
                If txtInv_ClientID.Text.Trim <> "" Then
                    ' Sender and e are passed as Nothing, so the called handler must not
                    ' dereference them.
                    txtInv_ClientID_TextChanged(Nothing, Nothing)
                End If
            End If
        End Sub

#Region "Invoices"

        ''' <summary>
        ''' Runs at Init, before any data binding, so the formats apply to the first render. With
        ''' DecimalPlacesForAmounts of 2 the format is "{0:C2}", which renders currency with two
        ''' decimals in the current culture. A column whose header text is not found is skipped.
        ''' </summary>
        Private Sub grdApplyPayments_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdApplyPayments.Init
            Dim dgColumn As BoundColumn
            dgColumn = GetColumnByHeaderText(grdApplyPayments, "Net Bill")
            If Not dgColumn Is Nothing Then
                dgColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
            End If
            dgColumn = GetColumnByHeaderText(grdApplyPayments, "Paid")
            If Not dgColumn Is Nothing Then
                dgColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
            End If
            dgColumn = GetColumnByHeaderText(grdApplyPayments, "Balance")
            If Not dgColumn Is Nothing Then
                dgColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
            End If
            dgColumn = GetColumnByHeaderText(grdApplyPayments, "Foreign")
            If Not dgColumn Is Nothing Then
                dgColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
            End If
        End Sub

        ''' <summary>
        ''' Only the View_Details command is acted on; every other command name is ignored.
        ''' </summary>
        Private Sub grdApplyPayments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdApplyPayments.ItemCommand

            If e.CommandName = "View_Details" Then fp_GetDetails(e)


        End Sub

        ''' <summary>
        ''' After setting the new page and reloading through RefreshGridP, the selection is cleared,
        ''' so a row index from the old page is not highlighted on the new one.
        ''' </summary>
        Private Sub grdApplyPayments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdApplyPayments.PageIndexChanged
            grdApplyPayments.CurrentPageIndex = e.NewPageIndex
            RefreshGridP()
            grdApplyPayments.SelectedIndex = -1
        End Sub

        ''' <summary>
        ''' On Error Resume Next makes any failing statement skip to the next one. Examples are a
        ''' missing control, a non-numeric cell 9 in CDbl, or a short PaymentSecurity string.
        ''' Header, footer and pager rows exit before any script is attached.
        ''' </summary>
        Private Sub grdApplyPayments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdApplyPayments.ItemDataBound
            Dim ProjNum As String

            On Error Resume Next

            Select Case e.Item.ItemType
                Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item
                Case Else
                    Exit Sub
            End Select


            If e.Item.FindControl("chkSelInv") IsNot Nothing Then
                ' The checkbox click runs three steps in order. On uncheck only, it first calls
                ' ShowConfirmation with the amount box and cell 5. It then calls CheckApplyPayment
                ' with the checkbox id, cell 9 as a number, the page element txtrem's value, the
                ' amount box id and the details icon id, and finally ShowDetailsIcon. Cell 5 is
                ' the cell that fp_SetClearSelection matches against ViewState SelectedInvNum.
                CType(e.Item.FindControl("chkSelInv"), CheckBox).Attributes.Add("onclick", "javascript: if(this.checked==false)ShowConfirmation('" & CType(e.Item.FindControl("txtAmntApp"), TextBox).ClientID & "','" & e.Item.Cells(5).Text & "');CheckApplyPayment('" & CType(e.Item.FindControl("chkSelInv"), CheckBox).ClientID & "','" & CDbl(e.Item.Cells(9).Text) & "', document.getElementById('txtrem').value,'" & CType(e.Item.FindControl("txtAmntApp"), TextBox).ClientID & "','" & CType(e.Item.FindControl("imgDetails"), ImageButton).ClientID & "');ShowDetailsIcon();")
            End If

            If e.Item.FindControl("imgDetails") IsNot Nothing Then
                ' The details icon starts hidden; fp_SetClearSelection later shows it on the row
                ' that matches the selected payment.
                CType(e.Item.FindControl("imgDetails"), ImageButton).Style.Add("visibility", "hidden")
            End If

            If e.Item.FindControl("txtAmntApp") IsNot Nothing Then
                CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")
                CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onchange", "javascript:ShowConfirmation(this,'" & e.Item.Cells(5).Text & "')")
                CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onkeyup", "javascript:calculate()")
            End If

            ' The journal link is wired only when index 1 of PaymentSecurity is "1". Its href is
            ' removed and then rebuilt with cell 3 as jProjectID and cell 5 as jLinkID. JMode is
            ' Edit while a previous payment is selected (obj_PreviousPayment) and New otherwise.
            If CType(Session("PaymentSecurity"), String).Substring(1, 1) = "1" Then

                ProjNum = e.Item.Cells(5).Text
                CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")
                If obj_PreviousPayment Then
                    CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & e.Item.Cells(3).Text & "&jLinkID=" & ProjNum & "&JMode=Edit&JType=3','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=980,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
                Else
                    CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & e.Item.Cells(3).Text & "&jLinkID=" & ProjNum & "&JMode=New&JType=3','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=980,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
                End If

            End If
        End Sub

        ''' <summary>
        ''' Layout is applied on every render, and on the first request lnkRefresh_Click is invoked
        ''' with Nothing arguments to load the initial data.
        ''' </summary>
        Private Sub grdApplyPayments_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdApplyPayments.PreRender
            InitializeLayoutGridInvoices()
            If Not Page.IsPostBack Then
                lnkRefresh_Click(Nothing, Nothing)
            End If
        End Sub

#End Region

#End Region

#Region "Grid Events"

        ''' <summary>
        ''' Uses the same currency format rule as grdApplyPayments_Init, driven by
        ''' DecimalPlacesForAmounts.
        ''' </summary>
        Private Sub gridPreviousPayments_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPreviousPayments.Init
            Dim dgColumn As BoundColumn
            dgColumn = GetColumnByHeaderText(gridPreviousPayments, "Amount")
            If Not dgColumn Is Nothing Then
                dgColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
            End If
            dgColumn = GetColumnByHeaderText(gridPreviousPayments, "Applied")
            If Not dgColumn Is Nothing Then
                dgColumn.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
            End If
        End Sub

        Protected Sub gridPreviousPayments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPreviousPayments.ItemDataBound
            ' The row is greyed only when cell 12's text is exactly "1".
            If e.Item.Cells(12).Text = "1" Then
                e.Item.ForeColor = System.Drawing.Color.Gray
            End If

        End Sub

        ''' <summary>
        ''' Reinitializes the layout each time the grid binds, before its items are created.
        ''' </summary>
        Private Sub gridPreviousPayments_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPreviousPayments.DataBinding
            InitializeLayoutGridPayment()
        End Sub

        Private Sub gridPreviousPayments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridPreviousPayments.PageIndexChanged
            gridPreviousPayments.CurrentPageIndex = e.NewPageIndex
            ' Chooses the load mode for the new page. In client, invoice and reference modes, a
            ' non-empty project ID takes precedence and loads by project. For example, index 2
            ' with an empty project box loads by invoice. Index 0 trims the box before testing,
            ' while indexes 2 and 3 do not.
            If ddViewBy.SelectedIndex = 0 And txtProjectID.Text.Trim = "" Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
            ElseIf ddViewBy.SelectedIndex = 0 And txtProjectID.Text.Trim <> "" Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            ElseIf ddViewBy.SelectedIndex = 1 Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            ElseIf ddViewBy.SelectedIndex = 2 And txtProjectID.Text <> "" Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            ElseIf ddViewBy.SelectedIndex = 2 And txtProjectID.Text = "" Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice)
            ElseIf ddViewBy.SelectedIndex = 3 And txtProjectID.Text <> "" Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            ElseIf ddViewBy.SelectedIndex = 3 And txtProjectID.Text = "" Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.ReferenceNum)
            End If


            ' After paging, the selection is cleared and the previous-payments panel is made
            ' visible and inline.
            gridPreviousPayments.SelectedIndex = -1
            divPreviousPayment.Style("visibility") = "visible"
            divPreviousPayment.Style("display") = "inline"

        End Sub

        ''' <summary>
        ''' Loads the chosen previous payment into the entry form in read-only state. If the ID box
        ''' is empty, it instead shows a modal alert naming the dropdown's selected value, focuses
        ''' whichever ID box is enabled, clears the selection and stops.
        ''' </summary>
        Private Sub gridPreviousPayments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPreviousPayments.SelectedIndexChanged
            If txtInv_ClientID.Text.Trim = "" Then

                Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Payment','Please! mention " & ddViewBy.SelectedValue & " ID first \nbefore selecting any previous payment.'); </script>")

                If txtInv_ClientID.Enabled Then
                    txtInv_ClientID.Focus()
                Else
                    txtProjectID.Focus()
                End If
                gridPreviousPayments.SelectedIndex = -1
                Exit Sub
            End If
            ' The flag makes grdApplyPayments_ItemDataBound build journal links in Edit mode. Cell
            ' 7's payment id is kept in three places: Obj_DL_Payment, Session PrevPayID and
            ' ViewState PayID.
            obj_PreviousPayment = True
            Obj_DL_Payment.PreviousPayId = gridPreviousPayments.SelectedItem.Cells(7).Text
            Session("PrevPayID") = gridPreviousPayments.SelectedItem.Cells(7).Text

            Me.ViewState("PayID") = gridPreviousPayments.SelectedItem.Cells(7).Text
            txtPreviousPayment.Text = gridPreviousPayments.SelectedItem.Cells(2).Text
            txtPaymentDate.Text = gridPreviousPayments.SelectedItem.Cells(4).Text
            ' DataGrid renders an empty cell as "&nbsp;", so that text means no value, not a
            ' literal reference.
            If gridPreviousPayments.SelectedItem.Cells(8).Text <> "&nbsp;" Then
                txtReference.Text = gridPreviousPayments.SelectedItem.Cells(8).Text
            Else
                txtReference.Text = ""
            End If

            If gridPreviousPayments.SelectedItem.Cells(10).Text <> "&nbsp;" Then
                txtMemo.Text = gridPreviousPayments.SelectedItem.Cells(10).Text
            Else
                txtMemo.Text = ""
            End If

            ' The amount is overwritten only when the cell has a value; an empty cell leaves the
            ' box's current text.
            If gridPreviousPayments.SelectedItem.Cells(6).Text <> "&nbsp;" Then
                txtAmount.Text = gridPreviousPayments.SelectedItem.Cells(6).Text
            End If

            Dim PayMethodcode As Object = gridPreviousPayments.SelectedItem.Cells(9).Text

            ' Code "A" maps to list index 9, and any other code is read as a number minus one; for
            ' example, "3" gives index 2. A non-numeric code other than "A" makes CType throw.
            If PayMethodcode = "A" Then
                ddPayMethod.SelectedIndex = 9
            Else
                ddPayMethod.SelectedIndex = CType(PayMethodcode, Integer) - 1
            End If

            ' ViewBy and the IDs are set before GetRetainerPaymentApplied. An ID is assigned only
            ' when its box is non-empty, so otherwise the object keeps its earlier value.
            Obj_DL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Client
            If txtInv_ClientID.Text <> String.Empty Then
                Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
            End If
            If txtProjectID.Text <> String.Empty Then
                Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
            End If
            Dim retainerAmount As Double = Obj_DL_Payment.GetRetainerPaymentApplied
            lblJsRtn.Text = retainerAmount
            ' Cell 1 is saved so that fp_SetClearSelection can match it against cell 5 of the
            ' invoice grid.
            Me.ViewState("SelectedInvNum") = gridPreviousPayments.SelectedItem.Cells(1).Text

            hdnPaymentSavedMode.Value = False
            lnkDeleteAndReenter.Enabled = True

            ' Cell 4 is parsed by CDate in the current culture and compared with the session
            ' closing date. On or before that date, Void and Delete show an alert and return
            ' false, which cancels their postback. Later dates get the DeletePaymentRecord script,
            ' and Delete is enabled only when index 2 of PaymentSecurity is "1".
            If CDate(gridPreviousPayments.SelectedItem.Cells(4).Text) <= Session("gs_ClosingDate") Then
                lnkDelete.Attributes.Remove("onclick")
                lnkVoid.Attributes.Remove("onclick")
                lnkVoid.Attributes.Add("onclick", "javascript:alert('Payments with date prior to the closing date cannot be made Void.');return false;")
                lnkDelete.Attributes.Add("onclick", "javascript:alert('Payments with date prior to the closing date cannot be deleted.');return false;")
                hdnCompanyClosingDateExpired.Value = True
            Else
                lnkVoid.Attributes.Add("onclick", "javascript:return DeletePaymentRecord(false);")
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePaymentRecord(true);")
                If CType(Session("PaymentSecurity"), String) IsNot Nothing AndAlso CType(Session("PaymentSecurity"), String).Substring(2, 1) = "1" Then
                    lnkDelete.Enabled = True
                End If

            End If

            ' The checkbox is ticked only when cell 1 trims to "0"; for example, "0" ticks it and
            ' "1024" leaves it unticked.
            chkApplyRet.Checked = If(gridPreviousPayments.SelectedItem.Cells(1).Text.Trim <> "0", False, True)
            chkApplyRet.Enabled = False
            txtMemo.Enabled = False
            lstbxmemo.Enabled = False
            txtAmount.Enabled = False
            ddPayMethod.Enabled = False
            txtReference.Enabled = False
            lstbxReference.Enabled = False

            ' Of New, Save and Cancel, only Cancel stays usable. Auto-apply is cleared and
            ' disabled, the panel is hidden and the report list is emptied.
            lnkNew.Enabled = False
            lnkSave.Enabled = False
            lnkCancel.Enabled = True
            chkAutoApply.Checked = False
            chkAutoApply.Enabled = False
            divPreviousPayment.Style("visibility") = "hidden"
            divPreviousPayment.Style("display") = "none"
            lstReporttypes.Items.Clear()
            lstReporttypes.Visible = False
            ' fp_SetClearSelection must run after fp_LoadGridBySelection, so it marks rows of the
            ' freshly bound grid. Its default pEnableGridCheckbox of False then disables every row
            ' checkbox.
            fp_GetLinkedFilesCount()
            fp_LoadGridBySelection(True)
            fp_SetClearSelection(False)

        End Sub

        ''' <summary>
        ''' With pClear True, every row is unchecked, enabled and has its icon hidden, and
        ''' pEnableGridCheckbox is ignored. With pClear False and SelectedInvNum set, each row whose
        ''' cell 5 equals it is checked, shows its icon and receives the cleaned payment amount, and
        ''' all other rows are unchecked and hidden.
        ''' </summary>
        Private Sub fp_SetClearSelection(ByVal pClear As Boolean, Optional ByVal pEnableGridCheckbox As Boolean = False)
            Dim ct As Integer
            If pClear Then
                For ct = 0 To grdApplyPayments.Items.Count - 1
                    CType(grdApplyPayments.Items(ct).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "hidden")
                    CType(grdApplyPayments.Items(ct).FindControl("chkSelInv"), CheckBox).Checked = False
                    CType(grdApplyPayments.Items(ct).FindControl("chkSelInv"), CheckBox).Enabled = True
                Next
            Else
                For ct = 0 To grdApplyPayments.Items.Count - 1
                    If Me.ViewState("SelectedInvNum") IsNot Nothing AndAlso Me.ViewState("SelectedInvNum") <> String.Empty Then
                        If Me.ViewState("SelectedInvNum") = grdApplyPayments.Items(ct).Cells(5).Text Then
                            CType(grdApplyPayments.Items(ct).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "visible")
                            CType(grdApplyPayments.Items(ct).FindControl("chkSelInv"), CheckBox).Checked = True
                            ' The amount text goes through gf_CleanNumber before it is placed in
                            ' the row's amount box.
                            CType(grdApplyPayments.Items(ct).FindControl("txtAmntApp"), TextBox).Text = gf_CleanNumber(txtAmount.Text)
                        Else
                            CType(grdApplyPayments.Items(ct).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "hidden")
                            CType(grdApplyPayments.Items(ct).FindControl("chkSelInv"), CheckBox).Checked = False
                        End If
                    End If
                    ' This runs for each row even when no invoice number is stored, so checkbox
                    ' enablement always follows pEnableGridCheckbox while check states stay
                    ' untouched.
                    If Not pEnableGridCheckbox Then
                        CType(grdApplyPayments.Items(ct).FindControl("chkSelInv"), CheckBox).Enabled = False
                    Else
                        CType(grdApplyPayments.Items(ct).FindControl("chkSelInv"), CheckBox).Enabled = True
                    End If
                Next
            End If

        End Sub


#End Region
    End Class
End Namespace
