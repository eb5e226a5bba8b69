Imports System.Web.Script.Serialization
Imports WebSuite.BQWS_Payments
Partial Public Class PaymentDisbursement
    Inherits BasePage
    ''' <summary>
    ''' Holds the serialized rows that startup script writes into the opener window's hdnjson field.
    ''' If no table is available it stays empty, and the script then writes an empty value.
    ''' </summary>
    Dim gs_JsonString As String = ""
    Dim objJS = New JavaScriptSerializer

    ''' <summary>
    ''' Only a cross-page arrival (PreviousPage set) initializes the page. The order matters:
    ''' fp_GetAmountAvailability stores the payment method and the project and invoice keys before
    ''' the totals and grid read them. The ViewState totals are zeroed before binding adds to them.
    ''' The ratio is computed only after the session balances exist.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored session ID that differs from the current one means the session expired. The
        ' timeout message is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        mdlWebUI.gp_AddGlobalClientVar(Me.Page)
        ' Postbacks raised by this page's own controls (save, cancel, paging, row count) skip this
        ' block and keep the ViewState and grid state set up on the first request.
        If PreviousPage IsNot Nothing Then


            If Session("PaymentSecurity") IsNot Nothing AndAlso Session("PrevPayID") IsNot Nothing Then
                ' The second character of the PaymentSecurity string acts as a flag, so the string
                ' needs at least two characters. When that flag is "0" and a previous payment ID
                ' exists, the alert is shown and fp_Cancel closes the window before any data is
                ' read.
                If DirectCast(Session("PaymentSecurity"), String).Substring(1, 1) = "0" AndAlso Session("PrevPayID") IsNot Nothing Then
                    Alert.Show("You do not have proper permissions to update Payment", "", False, "", Page.Title)
                    fp_Cancel()
                    Exit Sub
                End If
            End If


            ' The dropdown must be filled before its saved per-user selection is restored, because
            ' fp_BindGrid later takes the grid's PageSize from ddRows.SelectedItem.
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_GetAmountAvailability()
            ddRows.SelectedIndex = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PAYMENT_DISBURSEMENT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)) 'read setting from DB
            fp_AddAttributes()
            fp_ResetViewstates()
            fp_EnableDisableControls()
            ' Zeroing both balances first means they stay 0 when fp_GetTotalServiceAndExpense
            ' finds no table, and the ratio step then applies everything to services.
            Session("ExpenseBalance") = 0 'reset total unpaid expense
            Session("ServiceBalance") = 0 'reset total unpaid sevice
            fp_GetTotalServiceAndExpense()
            fp_BindGrid(Me.ViewState("fs_ProjectID"), Me.ViewState("fs_InvNo"))
            fp_CalculateServiceExpenseRatio()
        End If
    End Sub

    ''' <summary>
    ''' Picks the source table the same way fp_BindGrid does. When the referrer is this page, the
    ''' referrer saved in ViewState chooses between the Payment and CreditMemo tables; otherwise the
    ''' live referrer does. An empty or missing table falls back to Session("PreviousPayment"). The
    ''' result goes into Session("ServiceBalance") and Session("ExpenseBalance"), not into the
    ''' return value.
    ''' </summary>
    Private Function fp_GetTotalServiceAndExpense() As String
        Dim dtTotalServiceExpense As DataTable = Nothing
        If Request.UrlReferrer.ToString.Contains("PaymentDisbursement.aspx") Then
            ' Any URL containing "Payment.aspx" selects Payment.fdt_PayDetails, and every other
            ' URL selects CreditMemo.fdt_PayDetails.
            If IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails) IsNot Nothing AndAlso IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows.Count > 0 Then
                dtTotalServiceExpense = CType(IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable)
            Else
                dtTotalServiceExpense = CType(Session("PreviousPayment"), DataTable)
            End If
        Else
            ' The RowFilter narrows the shared table's DefaultView to this invoice and project,
            ' and ToTable copies only the matching rows. Single quotes are doubled so a key such
            ' as O'Neil becomes the literal 'O''Neil'.
            If IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails) IsNot Nothing AndAlso IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows.Count > 0 Then
                'when url is Payment.aspx
                IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).DefaultView.RowFilter = "[Inv #] = '" & CStr(Me.ViewState("fs_InvNo")).Trim.Replace("'", "''") & "' AND [ProjectID] = '" & CStr(Me.ViewState("fs_ProjectID")).Trim.Replace("'", "''") & "'"
                dtTotalServiceExpense = CType(IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).DefaultView.ToTable()

            Else
                'Coming from Credit memo
                dtTotalServiceExpense = CType(Session("PreviousPayment"), DataTable)
                Dim dtTempServiceExpense As DataTable = CType(Session("PreviousPayment"), DataTable)
            End If
        End If
        If dtTotalServiceExpense IsNot Nothing Then
            ' For NSF and Debit methods the amounts already Paid are summed instead of the
            ' remaining Balance. Type '1' rows are services and Type '0' rows are expenses, the
            ' same split ItemDataBound shows as time and expense icons. When no row matches,
            ' Compute returns DBNull, which & "" turns into "" and Val turns into 0.
            If hdnPaymentMethod.Value = "NSF" OrElse hdnPaymentMethod.Value = "Debit" Then
                Session("ServiceBalance") = Val(dtTotalServiceExpense.Compute("SUM(Paid)", "Type='1'") & "")
                Session("ExpenseBalance") = Val(dtTotalServiceExpense.Compute("SUM(Paid)", "Type='0'") & "")
            Else
                Session("ServiceBalance") = Val(dtTotalServiceExpense.Compute("SUM(Balance)", "Type='1'") & "")
                Session("ExpenseBalance") = Val(dtTotalServiceExpense.Compute("SUM(Balance)", "Type='0'") & "")
            End If
        End If
    End Function

    ''' <summary>
    ''' mdbServiceRatio is the expense share: expense / (service + expense). For example, services
    ''' 300 and expenses 100 give 0.25, so an applied 200 puts 50.00 on expenses. Services receive
    ''' the remainder, 150.00, so the two parts always add up to the applied amount despite
    ''' rounding. A zero total leaves the ratio at 0, which sends everything to services.
    ''' </summary>
    Private Sub fp_CalculateServiceExpenseRatio()
        lblTotalUnPaidServicesDisplay.Text = FormatCurrency(CDec(Session("ServiceBalance")), 2)
        lblTotalUnPaidExpensesDisplay.Text = FormatCurrency(CDec(Session("ExpenseBalance")), 2)
        Dim mdbServiceRatio As Double
        If (CDec(Session("ServiceBalance")) + CDec(Session("ExpenseBalance"))) > 0 Then
            mdbServiceRatio = CDec(CDec(Session("ExpenseBalance")) / (CDec(Session("ServiceBalance")) + CDec(Session("ExpenseBalance"))))
        End If
        If lblAmountAppliedDisplay.Text <> "" Then
            txtApplyToExpenses.Text = FormatCurrency((CDec(lblAmountAppliedDisplay.Text) * mdbServiceRatio), 2)
            txtApplyToServices.Text = FormatCurrency(CDec(lblAmountAppliedDisplay.Text) - CDec(txtApplyToExpenses.Text), 2)
        End If
    End Sub

    ''' <summary>
    ''' Reads the payment method and the available amount from controls on PreviousPage, so it only
    ''' works on a cross-page post. The project and invoice keys from the query string are kept in
    ''' ViewState so later postbacks, which have no query values here, can still match rows.
    ''' </summary>
    Private Sub fp_GetAmountAvailability()
        If CType(PreviousPage.FindControl("ddPayMethod"), DropDownList) IsNot Nothing Then
            hdnPaymentMethod.Value = (CType(PreviousPage.FindControl("ddPayMethod"), DropDownList)).SelectedItem.Text
        End If
        Me.ViewState("fs_ProjectID") = IIf(Request.QueryString("pProjectId") = "", "", Request.QueryString("pProjectId").Trim())
        Me.ViewState("fs_InvNo") = IIf(Request.QueryString("pInvNum") = "", "", Request.QueryString("pInvNum").Trim())
        lblIvoiceNoDisplay.Text = Server.HtmlEncode(CStr(Me.ViewState("fs_InvNo")))
        Dim ls_Replace As String = String.Empty
        ' For NSF and Debit the available amount is negated before display, so a hidden value of
        ' -250 shows as 250. The HTML non-breaking-space entity is replaced with a plain space
        ' before the text is used as the applied amount.
        If hdnPaymentMethod.Value = "NSF" Or hdnPaymentMethod.Value = "Debit" Then
            ls_Replace = CDbl(CType(PreviousPage.FindControl("hdnAmountAvailable"), HiddenField).Value) * -1
            lblAmountAppliedDisplay.Text = ls_Replace.Replace("&#160;", " ")
            lblUnusedPaymentDisplay.Text = FormatCurrency(CDbl(CType(PreviousPage.FindControl("hdnAmountAvailable"), HiddenField).Value) * -1, 2)
        Else
            ls_Replace = CType(PreviousPage.FindControl("hdnAmountAvailable"), HiddenField).Value
            lblAmountAppliedDisplay.Text = ls_Replace.Replace("&#160;", " ")
            lblUnusedPaymentDisplay.Text = FormatCurrency(lblAmountAppliedDisplay.Text, 2)
        End If

    End Sub

    ''' <summary>
    ''' Save is enabled only when the chosen Payment or CreditMemo table has rows, because
    ''' fp_SaveDetails writes only into those tables and never into the session fallback.
    ''' </summary>
    Private Sub fp_EnableDisableControls()
        If IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails) IsNot Nothing AndAlso IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows.Count > 0 Then
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only the first bind (isPreviousPage True) records the referrer in ViewState. Paging and
    ''' row-count changes pass False, and later requests report this page as the referrer, so they
    ''' rely on the saved value to find the same table. Their empty key arguments go unused in that
    ''' branch.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pProjectID As String = "", Optional ByVal pInvNo As String = "", Optional ByVal isPreviousPage As Boolean = True)
        If isPreviousPage = True Then
            'Viewstate will be used for future purpose 
            Me.ViewState("UrlReferrer") = Request.UrlReferrer.ToString
        End If
        ' On postbacks the filter set during the first bind is still on the shared table's
        ' DefaultView. A DataGrid bound to a DataTable renders through that DefaultView, so the
        ' grid keeps showing only this invoice's rows.
        If Request.UrlReferrer.ToString.Contains("PaymentDisbursement.aspx") Then
            If IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails) IsNot Nothing AndAlso IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows.Count > 0 Then
                'Previous page was payment page (grid already reflects current paymentscreen values)

                gridDetails.DataSource = IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)
            Else
                'Coming from Credit memo
                gridDetails.DataSource = CType(Session("PreviousPayment"), DataTable)
            End If
        Else
            If IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails) IsNot Nothing AndAlso IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows.Count > 0 Then
                'Normal workflow when url is Payment.aspx / CreditMemo.aspx
                IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).DefaultView.RowFilter = "[Inv #] = '" & pInvNo.Trim.Replace("'", "''") & "' AND [ProjectID] = '" & pProjectID.Trim.Replace("'", "''") & "'"
                ' The table itself is bound, but binding goes through its DefaultView, so the
                ' RowFilter set just above decides which rows appear.
                gridDetails.DataSource = IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)
            Else
                'Coming from Credit memo but data cannot be reverted back from original grid because of removed grid filter
                gridDetails.DataSource = CType(Session("PreviousPayment"), DataTable)
                ' In the fallback case the session rows are pushed into the opener's hdnjson field
                ' at once. This uses the same script key, WriteJSONString, as fp_SaveDetails.
                If CType(Session("PreviousPayment"), DataTable) IsNot Nothing Then
                    gs_JsonString = objJS.Serialize(JSONHelper.DataTableToJson(CType(Session("PreviousPayment"), DataTable)))
                End If
                Page.ClientScript.RegisterStartupScript(GetType(PaymentDisbursement), "WriteJSONString", "<script language=Javascript>opener.document.getElementById('hdnjson').value='" & gs_JsonString & "';</script>")
            End If
        End If
        ' PageSize must be set before DataBind, because paging is applied during binding.
        gridDetails.PageSize = ddRows.SelectedItem.Value
        gridDetails.DataBind()
    End Sub

    Private Sub fp_AddAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Payment_Disbursement.htm','false')") 'opens Help 
    End Sub

    ''' <summary>
    ''' Runs once per row and then for the footer. Each data row gets its type icon, client handlers
    ''' built from its controls' client IDs, formatted amounts and a blue colour when
    ''' PreviousApplied is nonzero. Its values are also added to the ViewState totals. The footer is
    ''' bound after all items, so it shows totals for the current page only; fp_ResetViewstates must
    ''' zero those totals before every bind.
    ''' </summary>
    Private Sub gridDetails_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDetails.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.Item, ListItemType.EditItem
                If e.Item.FindControl("imgType") IsNot Nothing Then
                    ' Cell 12 carries the row's Type: "1" shows the time icon and anything else
                    ' shows the expense icon. fp_SaveDetails turns the time icon URL back into
                    ' Type 1, so the two URLs must stay in step.
                    If e.Item.Cells(12).Text = "1" Then
                        CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ImageUrl = "../Theme/CustomImages/time16x16.png"
                    Else
                        CType(e.Item.FindControl("imgType"), System.Web.UI.WebControls.Image).ImageUrl = "../Theme/CustomImages/expenselog16x16.png"
                    End If
                End If
                CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                If e.Item.FindControl("chkApply") IsNot Nothing Then
                    CType(e.Item.FindControl("chkApply"), CheckBox).Attributes.Add("onclick", "javascript:AutoApplyPaymentDisbursement('" + CType(e.Item.FindControl("AmountApplied"), TextBox).ClientID + "','" + CType(e.Item.FindControl("lblBalance"), Label).ClientID + "','" + CType(e.Item.FindControl("chkApply"), CheckBox).ClientID + "','" + CType(e.Item.FindControl("lblPaid"), Label).ClientID + "','" + CType(e.Item.FindControl("lblAmount"), Label).Text + "')")
                End If
                If e.Item.FindControl("AmountApplied") IsNot Nothing Then
                    CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("autocomplete", "off")
                    CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")
                    CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onblur", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount');Validate(this,'" + CType(e.Item.FindControl("lblBalance"), Label).ClientID + "','" + CType(e.Item.FindControl("chkApply"), CheckBox).ClientID + "','" + CType(e.Item.FindControl("lblPaid"), Label).ClientID + "','" + CType(e.Item.FindControl("lblAmount"), Label).Text + "')")
                    CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onchange", "javascript:UpdateUnusedPayment();")
                End If
                If CType(e.Item.FindControl("lblAmount"), Label) IsNot Nothing Then
                    CType(e.Item.FindControl("lblAmount"), Label).Text = FormatNumber(e.Item.DataItem("Amount"), gs_DecimalPlacesForAmounts)
                End If
                If CType(e.Item.FindControl("lblPaid"), Label) IsNot Nothing Then
                    CType(e.Item.FindControl("lblPaid"), Label).Text = FormatNumber(e.Item.DataItem("Paid"), gs_DecimalPlacesForAmounts)
                End If
                If CType(e.Item.FindControl("lblBalance"), Label) IsNot Nothing Then
                    CType(e.Item.FindControl("lblBalance"), Label).Text = FormatNumber(e.Item.DataItem("Balance"), gs_DecimalPlacesForAmounts)
                End If
                Try
                    ' A missing PreviousApplied column or a value that cannot be compared raises
                    ' an exception that is ignored, and the row keeps its default colour.
                    If e.Item.DataItem("PreviousApplied") <> 0 Then
                        e.Item.ForeColor = Drawing.Color.Blue
                    End If
                Catch ex As Exception
                End Try
                ' The totals are summed from the formatted label text, so they add values already
                ' rounded to gs_DecimalPlacesForAmounts, starting from the 0 set by
                ' fp_ResetViewstates.
                Me.ViewState("AmountSummary") += CDbl((CType(e.Item.FindControl("lblAmount"), Label).Text))
                Me.ViewState("PaidSummary") += CDbl((CType(e.Item.FindControl("lblPaid"), Label).Text))
                Me.ViewState("BalanceSummary") += CDbl((CType(e.Item.FindControl("lblBalance"), Label).Text))
                Me.ViewState("AmountAppliedSummary") += CDbl((CType(e.Item.FindControl("AmountApplied"), TextBox).Text))
            Case ListItemType.Footer

                CType(e.Item.FindControl("lblAmountFooter"), Label).Text = FormatNumber(Me.ViewState("AmountSummary").ToString, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("lblPaidFooter"), Label).Text = FormatNumber(Me.ViewState("PaidSummary").ToString, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("lblBalanceFooter"), Label).Text = FormatNumber(Me.ViewState("BalanceSummary").ToString, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("lblAmountAppliedFooter"), Label).Text = FormatNumber(Me.ViewState("AmountAppliedSummary").ToString, gs_DecimalPlacesForAmounts)
                ' Unused payment is the amount to apply minus what this page's rows apply. For
                ' example, 500 available with 320 applied on the page shows 180.
                lblUnusedPaymentDisplay.Text = FormatCurrency(CDec(lblAmountAppliedDisplay.Text) - CDec(Me.ViewState("AmountAppliedSummary")), 2)
            Case ListItemType.Header
                ' Column headers take their custom labels from the session.
                e.Item.Cells(1).Text = Session("gs_Project_CusLabels_0") & " ID" 'set value from db
                e.Item.Cells(2).Text = Session("gs_Employee_CusLabels_0") & " ID" 'set value from db
        End Select
    End Sub

    ''' <summary>
    ''' Copies the current page's inputs back into the shared table and sends the whole table as
    ''' JSON to the opener. li_Rows starts at the index of the page's first row (PageSize ×
    ''' CurrentPageIndex) and grows by one for each non-matching row. CI − li_Rows therefore equals
    ''' the matching row's position minus that start. With PageSize 10 on page 1, the eleventh
    ''' matching row maps to grid item 0. This relies on the grid listing matching rows in table
    ''' order.
    ''' </summary>
    Private Sub fp_SaveDetails()
        Try
            Dim CI As Object
            Dim li_Rows As Integer = gridDetails.PageSize * gridDetails.CurrentPageIndex

            For CI = 0 To CType(IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows.Count - 1
                If CType(IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI)("Inv #") = CStr(Me.ViewState("fs_InvNo").ToString) Then
                    If CType(IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI)("ProjectID") = CStr(Me.ViewState("fs_ProjectID").ToString) Then
                        ' Only matching rows that fall on the displayed page are written, because
                        ' grid items exist only for that page.
                        If (CI > (li_Rows - 1)) AndAlso (CI - li_Rows) < gridDetails.Items.Count Then
                            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI).BeginEdit()
                            Dim ls_Replace As Decimal = gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(CType(gridDetails.Items(CI - li_Rows).FindControl("AmountApplied"), TextBox).Text.Trim))
                            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI)("AmountApplied") = ls_Replace
                            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI)("Apply") = IIf(CType(gridDetails.Items(CI - li_Rows).FindControl("chkApply"), CheckBox).Checked = True, 1, 0)
                            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI)("Type") = IIf(CType(gridDetails.Items(CI - li_Rows).FindControl("imgType"), System.Web.UI.WebControls.Image).ImageUrl = "../Theme/CustomImages/time16x16.png", 1, 0)
                            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).Rows(CI).EndEdit()
                            ' AcceptChanges commits each edited row, so a later RejectChanges in
                            ' fp_Cancel no longer reverts it.
                            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).AcceptChanges()
                        End If
                        ' Continue For skips the increment, because matching rows are already
                        ' counted by their position in the grid.
                        Continue For
                    End If
                End If
                li_Rows += 1
            Next
            If CType(IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable) IsNot Nothing Then
                gs_JsonString = objJS.Serialize(JSONHelper.DataTableToJson(CType(IIf(Me.ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable)))
            End If
            ' After saving, the JSON reaches the opener's hdnjson field and the popup closes. Any
            ' exception instead shows the alert and leaves the window open.
            Page.ClientScript.RegisterStartupScript(GetType(PaymentDisbursement), "WriteJSONString", "<script language=Javascript>opener.document.getElementById('hdnjson').value='" & gs_JsonString & "';window.close();</script>")
        Catch ex As Exception
            Alert.Show("Error occurred while saving data !", "Disbursement Error Alert", False, "", Page.Title)
        End Try
    End Sub

    ''' <summary>
    ''' RejectChanges discards uncommitted edits in the shared table. When called from Page_Load's
    ''' permission check, the saved referrer has not been stored yet, so only the window is closed.
    ''' </summary>
    Private Sub fp_Cancel()
        If Me.ViewState("UrlReferrer") IsNot Nothing Then
            CType(IIf(Me.ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails), DataTable).RejectChanges()
            Page.ClientScript.RegisterClientScriptBlock(GetType(PaymentDisbursement), "MyWin", "<script language=Javascript> try{window.close();}catch(e){window.close();};</script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(PaymentDisbursement), "MyWin", "<script language=Javascript> try{window.close();}catch(e){window.close();};</script>")
        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveDetails()
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub

    ''' <summary>
    ''' Totals are zeroed first because the new page's ItemDataBound adds to them again.
    ''' </summary>
    Private Sub gridDetails_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDetails.PageIndexChanged
        fp_ResetViewstates()
        gridDetails.CurrentPageIndex = e.NewPageIndex
        fp_BindGrid(isPreviousPage:=False)
    End Sub

    Private Sub fp_ResetViewstates()
        Me.ViewState("AmountSummary") = 0
        Me.ViewState("PaidSummary") = 0
        Me.ViewState("BalanceSummary") = 0
        Me.ViewState("AmountAppliedSummary") = 0
    End Sub

    ''' <summary>
    ''' The new row count is saved for the user, and the grid is rebound with fresh totals and the
    ''' new PageSize.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        fp_ResetViewstates()
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PAYMENT_DISBURSEMENT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID"))) 'save setting to DB
        fp_BindGrid(isPreviousPage:=False)
    End Sub

    Private Sub PaymentDisbursement_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' These two functions preform automatic applying to services or expenses and moved here from
        ' the page load function because in the page load function the "onchange" event fired after
        ' the button was clicked.
        btnApplyServices.Attributes.Add("onclick", "JavaScript:AutoApplyServicesAndExpenses('True');return false;")
        ' Both handlers end with return false, so the buttons run only client script and never
        ' post back. 'True' applies to services and 'False' to expenses.
        btnApplyExpenses.Attributes.Add("onclick", "JavaScript:AutoApplyServicesAndExpenses('False');return false;")
    End Sub

End Class
