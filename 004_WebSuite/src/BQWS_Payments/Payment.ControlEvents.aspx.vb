' Handles the payment page's button, checkbox, dropdown and text-box events: saving, deleting,
' starting a new payment, cancelling an edit, printing reports, refreshing grids and loading
' invoices and previous payments for the value typed in the lookup boxes. State carries across
' postbacks in ViewState (edit-mode flag, cached tables, reference field) and in Session (security
' string, custom labels, user ID, client and project lists). Single characters of the security
' string, read by position, enable or block actions. The lookup handlers branch on ddViewBy's
' index, which the code pairs with the Client (0), Project (1), Invoice (2) and ReferenceNum (3)
' view modes, and fill Obj_BL_Payment's properties before calling the grid loaders. Page_PreRender
' runs after the event handlers on every postback, so its resets of labels, amount, remainder and
' auto-apply take effect last.
Imports BQTimeLock2015Netx64
Imports MeldaZa
Imports System.Data.OleDb
Imports System.Math

Namespace BQWS_Payments

Partial Public Class Payment
    Inherits BasePage

    ''' <summary>
    ''' Fills an invalid date with today, blocks credit card saves by a flag in the security string,
    ''' and calls SavePayment. The cached tables and entry fields are cleared only when SavePayment
    ''' returns True, so a failed save leaves the user's input in place.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As System.EventArgs) Handles lnkSave.Click
        lnkNew.Enabled = True
        ' 1055: Check if Payment date is blank
        If Not IsDate(txtPaymentDate.Text) Then
            ' IsDate fails for both blank and unparseable text, so either case is replaced with
            ' today's date rather than rejected.
            txtPaymentDate.Text = Today
            Dim ldtPaymentDate As Date = Today
            mdlGProc.gf_ConvertDateToString(ldtPaymentDate.Day, Today.Month, Today.Year)
        End If

        If ddPayMethod.SelectedValue = "Credit Card" Then
            ' Substring(8, 1) is the ninth character, and it throws if the session value is
            ' Nothing or shorter than nine characters. A "0" there shows an alert through a
            ' startup script and returns before anything is saved.
            If CType(Session("PaymentSecurity"), String).Substring(8, 1) = "0" Then
                Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('Payment','Cannot save Payment, Please! check your security permissions'); </script>")
                Return
            End If
        End If

        If SavePayment() Then
            fp_PostSaveOperations()
            ' Setting these ViewState entries to Nothing stops the pre-save tables from travelling
            ' with later postbacks.
            ViewState("dt_TransactionTable") = Nothing
            ViewState("dt_PaymentTable") = Nothing
            txtAmount.Text = String.Empty
            lnkSave.Enabled = False
            txtReference.Text = String.Empty
            txtrem.Text = String.Empty
            txtPreviousPayment.Text = String.Empty
            txtMemo.Text = String.Empty
            lnkCancel.Enabled = False
            ' Records the saved state in a hidden field of the rendered page; lnkNew_Click sets it
            ' back to "False" when a new entry starts.
            hdnPaymentSavedMode.Value = "True"
            fp_SaveDisplaySettings()
        End If
    End Sub
    ''' <summary>
    ''' Both flags passed to DeletePayment are False.
    ''' </summary>
    Protected Sub lnkDelete_Click(sender As Object, e As System.EventArgs) Handles lnkDelete.Click
        DeletePayment(False, False)
    End Sub
    Private Sub chkHidePaidInvoices_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkHidePaidInvoices.CheckedChanged
        RefreshGridP()
    End Sub
    ''' <summary>
    ''' Starts a fresh entry. An edit in progress is first ended through fp_Cancel(True), which also
    ''' runs fp_SaveEditPayment and reloads the grids while the edit flag is still True. The entry
    ''' controls are then re-enabled, and the edit flag and previous payment ID are cleared.
    ''' </summary>
    Private Sub lnkNew_Click(sender As System.Object, e As System.EventArgs) Handles lnkNew.Click 'Mar 31, 2011: 6063
        ' ViewState returns Object, so this is a late-bound comparison; an unset entry does not
        ' equal True and skips the cancel.
        If ViewState("fb_IsInEditMode") = True Then
            fp_Cancel(True)
            ViewState("fb_IsInEditMode") = False
        End If

        If ddPayMethod.SelectedValue = "NSF" Then
            'Jun 21, 2012 : When Pay Method selected as "NSF", selecting any Previous Payment in grid, display correctly payment and invoice info correctly
            RefreshGridP() 'May 30, 2011
        End If

        ' UIChange(True) switches the page into entry mode; fp_Cancel calls it with False to
        ' switch back.
        UIChange(True)
        lnkSave.Enabled = True
        lnkCancel.Enabled = True
        chkApplyRet.Checked = False
        chkApplyRet.Enabled = True
        ddViewBy.Enabled = True
        txtInv_ClientID.Enabled = True
        txtProjectID.Enabled = True
        chkShowActiveClientOnly.Enabled = True
        lnkCancel.Enabled = True
        hdnPaymentSavedMode.Value = "False"

        ViewState("fb_IsInEditMode") = False
        ' Clears any previous-payment ID left in the session by an earlier selection.
        Session("PrevPayID") = Nothing
    End Sub
    Private Sub lnkcancel_Click(sender As System.Object, e As System.EventArgs) Handles lnkCancel.Click
        fp_SaveEditedPayment()
    End Sub
    ''' <summary>
    ''' Calls fp_Cancel(True) before clearing fb_IsInEditMode, and the order matters: fp_Cancel
    ''' saves the edited payment only while the flag is still True. Clearing it first would skip
    ''' that save. Afterwards the grid selection and the form selection are cleared.
    ''' </summary>
    Private Sub fp_SaveEditedPayment() 'Jun 09, 2012
        fp_Cancel(True)
        ViewState("fb_IsInEditMode") = False
        gridPreviousPayments.SelectedIndex = -1
        fp_SetClearSelection(True, False)
    End Sub
    ''' <summary>
    ''' Returns the form to its idle state. Save and New are enabled from the security characters at
    ''' index 1 and 3. The balance, retainer and remainder boxes are set to 0, and the detail table,
    ''' hidden JSON and payment IDs are cleared. When pSaveEditPayment is True, Cancel is disabled.
    ''' If edit mode is also on, the edited payment is saved and the grids are reloaded.
    ''' </summary>
    Private Sub fp_Cancel(Optional pSaveEditPayment As Boolean = False) 'Nov 15, 2010 : 4043
        If CType(Session("PaymentSecurity"), String).Substring(1, 1) = "1" Then 'Jun 09, 2012
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If
        ' The date is reset only outside edit mode, so an edited payment keeps the date it was
        ' loaded with.
        If ViewState("fb_IsInEditMode") = False Then
            txtPaymentDate.Text = Now.ToShortDateString
        End If
        txtMemo.Enabled = True
        lstbxmemo.Enabled = True
        txtAmount.Enabled = True
        ddPayMethod.Enabled = True
        txtReference.Enabled = True
        lstbxReference.Enabled = True
        chkApplyRet.Checked = False
        chkApplyRet.Enabled = True
        chkAutoApply.Checked = False
        chkAutoApply.Enabled = True
        txtReference.Text = ""
        txtMemo.Text = ""
        txtPreviousPayment.Text = ""
        If CType(Session("PaymentSecurity"), String).Substring(3, 1) = "1" Then
            lnkNew.Enabled = True
        Else
            lnkNew.Enabled = False
        End If

        txtBalance.Text = 0
        txtClientRetainerAvailable.Text = 0
        txtProjectRetainerAvailable.Text = 0
        txtrem.Text = 0
        If pSaveEditPayment = True Then
            lnkCancel.Enabled = False
        Else
            lnkCancel.Enabled = True
        End If
        UIChange(False)
        ' Uses And, not AndAlso, so both sides are evaluated. Callers clear fb_IsInEditMode only
        ' after this method returns, which is what lets this branch run.
        If pSaveEditPayment = True And ViewState("fb_IsInEditMode") = True Then
            fp_SaveEditPayment()
            RefreshGridP()
            ' Only the Client (0) and Project (1) views reload previous payments here; Invoice and
            ' ReferenceNum views are not reloaded by this branch.
            If ddViewBy.SelectedIndex = 0 Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client) 'Jan 28, 2011
            ElseIf ddViewBy.SelectedIndex = 1 Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            End If

        End If
        ' fdt_PayDetails must already exist here; removing its rows keeps the cancelled entry's
        ' detail lines out of the next entry.
        If fdt_PayDetails.Rows.Count > 0 Then
            fdt_PayDetails.Rows.Clear()
        End If
        If hdnjson.Value <> "" Then
            hdnjson.Value = ""
        End If
        ' Clearing PayID, the attachment mode flag and PrevPayID detaches the form from the
        ' payment that was being edited.
        ViewState("PayID") = Nothing
        Session("HasLinkedFiles") = False 'Feb 08,2012: 5697: Switching off the Attchment table updation mode when user clicks on Cancel button
        Session("PrevPayID") = Nothing

    End Sub
    Private Sub lnkPrint_Click(sender As System.Object, e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintDetails("")
    End Sub
    ''' <summary>
    ''' Acts as a toggle over two clicks. While lstReporttypes is hidden, a click fills it if empty
    ''' and makes it visible without printing. While visible, with a report chosen, a click builds
    ''' the Crystal-style selection formula, prints, and hides the list again.
    ''' </summary>
    Private Sub fp_PrintDetails(Optional ByVal ls_report As String = "")
        Try
            Dim ib_IsVoid As Boolean
            Dim ls_PayID As String = ""
            Dim ls_formula As String
            ' Choosing "Cancel" hides the list and resets the selection. It returns before
            ' printing or toggling.
            If lstReporttypes.SelectedValue.Trim() = "Cancel" Then
                lstReporttypes.Visible = False
                lstReporttypes.SelectedIndex = 0
                Exit Sub
            End If

            If gridPreviousPayments.SelectedIndex <> -1 AndAlso gridPreviousPayments.Items.Count <> 0 Then
                ' A "1" in cell 12 sets ib_IsVoid and takes the PayID from cell 7. That ID later
                ' becomes the only filter, against TransactionArchive.
                If gridPreviousPayments.SelectedItem.Cells(12).Text = "1" Then
                    ib_IsVoid = True
                    ls_PayID = gridPreviousPayments.SelectedItem.Cells(7).Text.Trim
                    ' Items are added only to an empty list, so whichever set is built first is
                    ' kept on later postbacks.
                    If lstReporttypes.Items.Count = 0 Then
                        lstReporttypes.Items.Add(Session("Client_CustomLabel") & " Payment Detail (Void)")
                        lstReporttypes.Items.Add("Payment Detail")
                        lstReporttypes.Items.Add("Cancel")
                    End If
                ElseIf lstReporttypes.Items.Count = 0 Then
                    lstReporttypes.Items.Add("Account Transaction Details")
                    lstReporttypes.Items.Add(Session("Client_CustomLabel") & " Payment Detail")
                    lstReporttypes.Items.Add("Cash Receipt")
                    lstReporttypes.Items.Add("Cancel")
                End If
            ElseIf lstReporttypes.Items.Count = 0 Then
                lstReporttypes.Items.Add("Account Transaction Details")
                lstReporttypes.Items.Add(Session("Client_CustomLabel") & " Payment Detail")
                lstReporttypes.Items.Add("Cash Receipt")
                lstReporttypes.Items.Add("Cancel")
            End If


            ' A non-empty ls_report argument takes precedence over the list. lnkPrint_Click passes
            ' "", so the list selection is used.
            If ls_report = "" Then
                ls_report = lstReporttypes.SelectedValue.Trim()
            End If

            If ls_report <> "" And lstReporttypes.Visible Then
                ls_formula = ""
                ' For a void payment the PayID is wrapped in braces inside the quotes. Otherwise
                ' the filter depends on the view mode.
                If ib_IsVoid Then
                    ls_formula = " {TransactionArchive.PayID} = '{" & ls_PayID & "}' "
                Else
                    ' Client and Project views filter by client, plus project when one is entered.
                    ' Invoice view filters by invoice number. ReferenceNum view filters by the
                    ' configured reference column or, when none is set, by the client stored for
                    ' reference mode. Example: client AB'C with project P1 gives
                    ' {TransactionTable.ClientID} = 'AB''C' and {TransactionTable.ProjectID} =
                    ' 'P1'.
                    Select Case ddViewBy.SelectedIndex
                        Case 0, 1
                            ls_formula = "{TransactionTable.ClientID} = '" & fp_FormulaText(Trim(txtInv_ClientID.Text)) & "'"
                            If Trim(txtProjectID.Text) <> "" Then
                                ls_formula &= " and {TransactionTable.ProjectID} = '" & fp_FormulaText(Trim(txtProjectID.Text)) & "'"
                            End If
                        Case 2
                            ls_formula = "{TransactionTable.TransactionInvNum} = '" & fp_FormulaText(Trim(txtInv_ClientID.Text)) & "'"
                        Case 3
                            'Jan 28, 2011
                            If ViewState("lsReferenceField") & "" <> "" Then
                                ls_formula = "{TransactionTable." & ViewState("lsReferenceField") & "} = '" & fp_FormulaText(Trim(txtInv_ClientID.Text)) & "'"
                            Else
                                ls_formula = "{TransactionTable.ClientID} = '" & fp_FormulaText(Session("Projects_ClientForReferenceMode") & "") & "'"
                            End If
                    End Select
                End If
                ' The formula is stored in Session and read back for the print call below.
                Session("ls_SelFormula") = ls_formula
                ' Display names map to report file paths by upper-case comparison. The
                ' custom-label cases are built from the same session label used when the items
                ' were added, so they match. A name with no matching case is passed on unchanged
                ' as the report path.
                Select Case ls_report.ToUpper
                    Case UCase("Account Transaction Details")
                        ls_report = "Billing\Account Transaction.rpt"
                    Case UCase(Session("Client_CustomLabel").ToString() & " Payment Detail")
                        ls_report = "Payment\Client Payment Details.rpt"
                    Case UCase("Cash Receipt")
                        ls_report = "Payment\Cash Receipt Journal.rpt"
                    Case UCase(Session("Client_CustomLabel").ToString() & " Payment Detail (Void)")
                        ls_report = "Payment\Void Client Payment Details.rpt"
                    Case UCase("Payment Detail")
                        ls_report = "Payment\Void Payment Details.rpt"
                End Select

                fp_PrintReport(ls_report, Session("ls_SelFormula"))
            End If
            ' Hides the list after printing, or shows it when the click only opened it.
            lstReporttypes.Visible = Not lstReporttypes.Visible 'Toggle mde screen
            lstReporttypes.SelectedIndex = 0 'Resetting to blank
        Catch ex As Exception
            ' Any exception while building the list, formula or report ends in this alert instead
            ' of an error page.
            Dim ls_message As String = "To display report, please re-select the payment or refresh the screen."
            Alert.Show(ls_message, "", False, "", Me.Page.Title)
        End Try
    End Sub
    ''' <summary>
    ''' Doubles single quotes so a value stays inside the formula's quoted literal: AB'C becomes
    ''' AB''C.
    ''' </summary>
    Private Shared Function fp_FormulaText(ByVal pValue As String) As String
        Return pValue.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Runs after the event handlers, so the values set here are the ones rendered. Labels,
    ''' tooltips and view names come from the session's custom labels. Auto-apply is unchecked on
    ''' every render, and it is disabled for Debit and NSF.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        SetPaymentSecurity()
        lblProjectID.Text = CType(Session("gs_Project_CusLabels_0"), String) & " ID:"
        lblClient_Inv_ID.Text = CType(Session("Client_CustomLabel"), String) & " ID:"
        lblClientRetainerAvailable.Text = CType(Session("Client_CustomLabel"), String) & " Retainer Available:"
        lblProjectRetainerAvailable.Text = CType(Session("gs_Project_CusLabels_0"), String) & " Retainer Available:"  '21 July 2014: 11232

        'Aug 18, 2010 : Payment entry #3805
        'July 17, 2010 : 2722
        If ViewState("fb_IsInEditMode") = False And obj_PM = False And obj_PreviousPayment = False Then txtAmount.Text = String.Empty 'Added fb_IsInEditMode condition: May 12, 2011: 6047
        chkAutoApply.Checked = False
        chkAutoApply.Enabled = True
        If ddPayMethod.SelectedValue() = "Debit" Or ddPayMethod.SelectedValue() = "NSF" Then
            chkAutoApply.Enabled = False
        End If
        ' In a single-line If, every colon-separated statement after Else belongs to the Else
        ' branch, including the nested If. A new entry with amount 150 gets txtrem "150". A loaded
        ' previous payment outside edit mode gets remainder and balance "0" and auto-apply
        ' unchecked and disabled. In edit mode both are zeroed, and auto-apply keeps the state set
        ' just above.
        If obj_PreviousPayment = False And ViewState("fb_IsInEditMode") = False Then txtrem.Text = txtAmount.Text Else txtrem.Text = "0" : txtBalance.Text = "0" : If ViewState("fb_IsInEditMode") = False Then chkAutoApply.Checked = False : chkAutoApply.Enabled = False 'Oct 11, 2011: 5414
        ' obj_PreviousPayment is used once per render and then reset, so the next postback starts
        ' with it False.
        obj_PreviousPayment = False 'Jul 23, 2014: 11225
        chkShowActiveClientOnly.ToolTip = "Choose the " & Session("Client_CustomLabel") & "Status." 'May 3, 2011: 6020

        chkShowActiveProjectIDonly.ToolTip = "Choose the " & Session("gs_Project_CusLabels_0") & "Status." 'May 3, 2011: 6020

        ' Items 0 and 1 are relabelled with the client and project custom labels, matching the 0 =
        ' client and 1 = project branches in the handlers.
        ddViewBy.Items(0).Text = CType(Session("Client_CustomLabel"), String)
        ddViewBy.Items(1).Text = CType(Session("gs_Project_CusLabels_0"), String)
        ' liStatusProj (1 or 0) and lstrShowActiveCli ("yes" or "no") copy the two active-only
        ' checkboxes into fields for use outside this handler.
        If chkShowActiveProjectIDonly.Checked Then liStatusProj = 1 Else liStatusProj = 0
        If chkShowActiveClientOnly.Checked Then lstrShowActiveCli = "yes" Else lstrShowActiveCli = "no"
        'Dec. 2, 2010: 4479: Assign Payment Amount: Passing it from Payment Request form 
        If Not IsNothing(Request.QueryString("PaymentcalledFrom")) Then
            If Request.QueryString("pPayAmount") IsNot Nothing Then
                If gridPreviousPayments.SelectedIndex = -1 Then
                    If Request.QueryString("pPayAmount") & "" <> "" Then txtAmount.Text = Request.QueryString("pPayAmount")
                End If
            End If
        End If
        AddAttributesToControls()
    End Sub
    ''' <summary>
    ''' Saves the chosen page-size index as the user's setting through the session connection. It
    ''' then returns the grid to page 0, since the old page index may not exist at the new row
    ''' count, and reloads the grids.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ddRows.SelectedIndexChanged 'May 26,2011: 6047: Code changed from Selectedvalue To SelectedIndex
        Dim lc_Connection As OleDbConnection = Session("cnGlobal")
        gf_WriteSettings(lc_Connection, "NUMBER_OF_ROWS_PAYMENT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        gridPreviousPayments.CurrentPageIndex = 0
        RefreshGridP()
        InitializeLayoutGridInvoices()
    End Sub
    ''' <summary>
    ''' Loads grids for the typed value according to the view mode. In Invoice and ReferenceNum
    ''' modes, if the matching transaction's TransactionJointInv is not "-1" and the apply grid has
    ''' rows, the project in cell 3 of the first row is copied to txtProjectID. The project handler
    ''' is then called directly to reload the grids for that project.
    ''' </summary>
    Protected Sub txtInv_ClientID_TextChanged(sender As Object, e As System.EventArgs) Handles txtInv_ClientID.TextChanged
        grdApplyPayments.Visible = True

        If ddViewBy.SelectedIndex = 2 Then
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            GridPLoad(BQENUMS.BQWS_ViewBY.Invoice, False)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice) '14 Apr 2011: 6123
            txtProjectID.Text = ""
            Session("Projects_ClientForInvoiceMode") = Nothing
            If txtInv_ClientID.Text.Trim() <> "" Then
                ' Doubling single quotes keeps a value such as 12'A inside the SQL literal as
                ' 12''A.
                Dim ls_Sql As String = "SELECT TransactionJointInv FROM TransactionTable WHERE (TransactionInvNum='" & txtInv_ClientID.Text.Trim().Replace("'", "''") & "');"
                Dim ls_JointIndicator As String = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
                ' The scalar is compared as text, so only a result of exactly "-1" skips the
                ' project lookup. And evaluates both sides.
                If ls_JointIndicator <> "-1" And grdApplyPayments.Items.Count > 0 Then
                    txtProjectID.Text = grdApplyPayments.Items(0).Cells(3).Text
                    txtProjectID_TextChanged(Nothing, Nothing)
                End If
            End If
            txtPaymentDate.Focus()
        ElseIf ddViewBy.SelectedIndex = 0 Then
            txtProjectID.Text = ""
            Obj_BL_Payment.ShowActiveOnly = chkShowActiveClientOnly.Checked
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            ' ShowActiveOnly takes the client checkbox for GetClients and is then overwritten with
            ' the project checkbox before GetProjects, so these assignments must stay in this
            ' order.
            Session("PayClients") = Obj_BL_Payment.GetClients

            Obj_BL_Payment.ClientID = txtInv_ClientID.Text
            Obj_BL_Payment.RetrieveClientProjects = True
            Obj_BL_Payment.ShowActiveOnly = chkShowActiveProjectIDonly.Checked
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            ' With "0" at index 4, RetrieveEmployeeProjectsOnly is set before GetProjects.
            ' Otherwise the flag keeps whatever value the object already had.
            If CType(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then
                'Feb 14, 2011 :5973: Retrieve only those Projects for which the user is assigned as employee 
                Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
                Session("PayProjects") = Obj_BL_Payment.GetProjects
            Else
                Session("PayProjects") = Obj_BL_Payment.GetProjects
            End If

            GridPLoad(BQENUMS.BQWS_ViewBY.Client, False)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client) 'Jan 28, 2011
            txtProjectID.Focus()
        ElseIf ddViewBy.SelectedIndex = 3 Then
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum, False)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.ReferenceNum) 'Jan 28, 2011
            txtProjectID.Text = ""
            Session("Projects_ClientForReferenceMode") = Nothing
            If txtInv_ClientID.Text.Trim() <> "" Then
                Dim ls_Sql As String
                ' The configured reference column name is placed into the SQL unquoted, and
                ' ReferenceNum is the fallback column.
                If Not IsNothing(ViewState("lsReferenceField")) AndAlso ViewState("lsReferenceField") <> "" Then
                    ls_Sql = "SELECT TransactionJointInv FROM TransactionTable WHERE (" & ViewState("lsReferenceField") & "='" & txtInv_ClientID.Text.Trim().Replace("'", "''") & "');"
                Else
                    ls_Sql = "SELECT TransactionJointInv FROM TransactionTable WHERE (ReferenceNum='" & txtInv_ClientID.Text.Trim().Replace("'", "''") & "');"
                End If

                Dim ls_JointIndicator As String = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
                If ls_JointIndicator <> "-1" And grdApplyPayments.Items.Count > 0 Then
                    txtProjectID.Text = grdApplyPayments.Items(0).Cells(3).Text
                    txtProjectID_TextChanged(Nothing, Nothing)
                End If
            End If
            txtPaymentDate.Focus()
        End If
        txtPreviousPayment.Text = String.Empty
    End Sub
    ''' <summary>
    ''' Always loads the invoice-mode grids. In Invoice view it first looks up the project's client
    ''' and keeps it in Session("Projects_ClientForInvoiceMode").
    ''' </summary>
    Public Sub fp_CallInvoiceMode()
        grdApplyPayments.Visible = True

        If ddViewBy.SelectedIndex = 2 Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
            Session("Projects_ClientForInvoiceMode") = Obj_BL_Payment.ClientID
        End If
        GridPLoad(BQENUMS.BQWS_ViewBY.Invoice, False)
        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice) '14 Apr 2011: 6123
        txtPreviousPayment.Text = String.Empty
    End Sub
    ''' <summary>
    ''' Sets client and project on Obj_BL_Payment for the current view mode, then loads both grids.
    ''' pPreviousPayment is passed on to GridPLoad. In Invoice and ReferenceNum views, a True value
    ''' also keeps the text in txtPreviousPayment.
    ''' </summary>
    Private Sub fp_LoadGridBySelection(ByVal pPreviousPayment As Boolean)

        If ddViewBy.SelectedIndex = 0 Then
            ' In Client view an entered project replaces the client box with that project's
            ' client, so both values agree before loading.
            If txtProjectID.Text.Trim() <> "" Then
                Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
                txtInv_ClientID.Text = Obj_BL_Payment.GetProjectClient
            End If
            Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim()
            Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim()
            GridPLoad(BQENUMS.BQWS_ViewBY.Client, pPreviousPayment)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client) 'Jan 28, 2011
            If txtInv_ClientID.Text = String.Empty Then Exit Sub

        ElseIf ddViewBy.SelectedIndex = 1 Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            txtInv_ClientID.Text = Obj_BL_Payment.GetProjectClient
            ' When no client is found, ClientID on the object keeps its earlier value.
            If txtInv_ClientID.Text <> String.Empty Then Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim()
            GridPLoad(BQENUMS.BQWS_ViewBY.Project, pPreviousPayment)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project) 'Jan 28, 2011
        ElseIf ddViewBy.SelectedIndex = 2 Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
            Session("Projects_ClientForInvoiceMode") = Obj_BL_Payment.ClientID
            GridPLoad(BQENUMS.BQWS_ViewBY.Invoice, pPreviousPayment)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice) '14 Apr 2011: 6123
            If pPreviousPayment = False Then
                txtPreviousPayment.Text = String.Empty
            End If
        ElseIf ddViewBy.SelectedIndex = 3 Then

            Obj_BL_Payment.ProjectID = txtProjectID.Text
            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
            ' The client found for the project is kept in Session for reference mode.
            ' fp_PrintDetails falls back to it when no reference field is configured.
            Session("Projects_ClientForReferenceMode") = Obj_BL_Payment.ClientID
            GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum, pPreviousPayment)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.ReferenceNum) 'Jan 28, 2011
            If pPreviousPayment = False Then txtPreviousPayment.Text = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' Reloads the grids through fp_LoadGridBySelection. It then registers a startup script that
    ''' attaches the jQuery calendar to txtPaymentDate again after this postback.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(sender As Object, e As System.EventArgs) Handles txtProjectID.TextChanged
        grdApplyPayments.Visible = True
        fp_LoadGridBySelection(False)
        txtPreviousPayment.Text = String.Empty
        Me.Page.ClientScript.RegisterStartupScript(GetType(Payment), "BindDateControl", "<script language=Javascript>  gf_AttachJQueryCalendar('#txtPaymentDate', false); </script>")
        txtPaymentDate.Focus()
    End Sub
    ''' <summary>
    ''' Saves display settings, ends any edit (which saves the edited payment) and then refreshes
    ''' everything.
    ''' </summary>
    Protected Sub lnkRefresh_Click(sender As System.Object, e As System.EventArgs) Handles lnkRefresh.Click
        fp_SaveDisplaySettings()
        If ViewState("fb_IsInEditMode") = True Then
            fp_Cancel(True)
            ViewState("fb_IsInEditMode") = False
        End If
        fp_RefreshAll()
    End Sub
    ''' <summary>
    ''' Previous payments are reloaded only when a client or project is entered and the view is
    ''' Client or Project. The apply grid is always reloaded, and display settings are saved again
    ''' afterwards.
    ''' </summary>
    Private Sub fp_RefreshAll()
        If txtInv_ClientID.Text.Trim <> "" Or txtProjectID.Text.Trim <> "" Then
            If ddViewBy.SelectedIndex = 0 Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client) 'Jan 28 2011
            ElseIf ddViewBy.SelectedIndex = 1 Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            End If
        End If

        RefreshGridP()
        fp_SaveDisplaySettings()
    End Sub
End Class
End Namespace
