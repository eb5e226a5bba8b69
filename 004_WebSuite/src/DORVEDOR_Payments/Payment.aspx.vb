' Code-behind for the payment page: it records a payment for a client, project, invoice or
' reference, applies it to the invoices ticked in grdApplyPayments, and can save an unused
' remainder or a whole payment as a retainer. Every step fills the page-level Obj_DL_Payment
' object field by field before calling its save methods, so values set in one method carry into
' the next. SavePayment does the saving and puts the new PayID in ViewState. fp_PostSaveOperations
' must run after it: it reads that PayID, relinks journal entries and attachments, saves
' disbursements, may email a receipt and reloads the grids. SQL text is built by doubling single
' quotes and run through the gf_ExecuteQuery helpers on Session("cnGlobal").
Imports WebSuite.BQENUMS
Imports System.Web.UI.WebControls
Imports System.Threading
Imports System.Data.OleDb

Namespace BQWS_Payments
Partial Public Class Payment
    Inherits BasePage

#Region "All Variables"


#End Region

#Region "All Functions"

    ''' --- <FunctionInfo> 
    ''' --- 	<Name>SavePayment</Name> 
    ''' --- 	<Summary>This function takes care of all the saving activities 
    ''' --- 	of this page.  
    ''' --- 	</Summary> 
    ''' --- 	<Params>Nothing</Params> 
    ''' --- </FunctionInfo> 
    Private Function SavePayment() As Boolean

        ' Returned to the caller; each save path sets it on success, and SavePmntTransactionTable
        ' receives it ByRef.
        Dim bln_HasRecordBeenSaved As Boolean = False
        Dim strQueryARAccount As String
        Dim strQueryIncomeAccount As String
        Dim strLiabilityAccount As String

        '*********************************************************************************
        'There are 4 Modes when saving Payment Transaction Data
        '   Client Mode - All Paid to this client is consolidated here ie Invoice AND Retainer for this Client. 
        '                 One Receipt is sent from this page for ALL transactions (retainer and invoice).
        '   Project Mode - All Paid to a SINGLE project under a manager here ie Invoice AND Retainer for this project.
        '                 One Receipt is sent from this page for all transactions (retainer and invoice) FOR THIS project only
        '   Invoice Mode - All Paid to a SINGLE Invoice ID for a Single client.  
        '                 One Receipt is sent from this page for all transactions (retainer and invoice) against this Invoice only.
        '   Reference Mode - All Paid to a SINGLE Reference ID for a Single client.  
        '                 One Receipt is sent from this page for all transactions (retainer and invoice) against this REFERENCE only.
        '*********************************************************************************

        '*********************************************************************************
        'Client Mode 
        'Invoice Mode
        'Reference Mode
        '*********************************************************************************
        Select Case ddViewBy.SelectedIndex

            ' SelectedIndex is compared with DORVEDOR_ViewBY values, so the order of the ddViewBy
            ' items must match that enum.
            Case BQENUMS.DORVEDOR_ViewBY.Client, BQENUMS.DORVEDOR_ViewBY.Project
                ' Client and Project modes take both IDs straight from the text boxes; an empty
                ' client box stops the save before any account lookup.
                Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
                If txtInv_ClientID.Text.Trim.Length <= 0 Then
                    ' The message goes to the browser status bar, not a dialog; Return Nothing
                    ' from a Boolean function gives False.
                    Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert Message", "<script language=Javascript>window.status='Please specify " & Session("Client_CustomLabel") & " ID or Invoice ID'</script>")
                    Return Nothing
                End If
            Case WebSuite.BQENUMS.DORVEDOR_ViewBY.Invoice
                ' The session value is cleared after it is read, so a later save in this mode
                ' without a fresh value keeps whatever client and project the object already
                ' holds.
                If Not IsNothing(Session("Projects_ClientForInvoiceMode")) Then
                    Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                    Obj_DL_Payment.ClientID = CType(Session("Projects_ClientForInvoiceMode"), String)
                    Session("Projects_ClientForInvoiceMode") = Nothing
                End If
                ' In Invoice mode the same text box holds an invoice number, not a client ID.
                If txtInv_ClientID.Text <> String.Empty Then Obj_DL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim
            Case WebSuite.BQENUMS.DORVEDOR_ViewBY.Reference
                If Not IsNothing(Session("Projects_ClientForReferenceMode")) Then
                    Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                    Obj_DL_Payment.ClientID = CType(Session("Projects_ClientForReferenceMode"), String)
                    Session("Projects_ClientForReferenceMode") = Nothing
                End If
                ' In Reference mode the text box holds a reference number instead.
                If txtInv_ClientID.Text <> String.Empty Then Obj_DL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim
        End Select
        '*********************************************************************************

        strQueryARAccount = gf_ExecuteQueryScalar("SELECT ARAccountID FROM PROJECT WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "';", Session("cnGlobal"))

        ' A VB string compare treats Nothing as "", so a project with no AR account and a project
        ' ID with no row both fall back to ccARAccount.
        If (CType(strQueryARAccount, String) <> "") Then
            Obj_DL_Payment.ARAccountID = CType(strQueryARAccount, String)
        Else
            Obj_DL_Payment.ARAccountID = ccARAccount
        End If

        ' Use Retainer, Credit and Debit post to the project's income account, or
        ' cDefaultIncomeAccount when it has none; any other method posts to
        ' cUnDepositedFundAccount.
        If PaymentMethod() = WebSuite.BQENUMS.BQWS_PayMethod.UseRetainer Or PaymentMethod() = WebSuite.BQENUMS.BQWS_PayMethod.Credit Or PaymentMethod() = WebSuite.BQENUMS.BQWS_PayMethod.Debit Then
            strQueryIncomeAccount = gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
            If (CType(strQueryIncomeAccount, String) <> "") Then
                Obj_DL_Payment.IncomeAccount = CType(strQueryIncomeAccount, String)
            Else
                Obj_DL_Payment.IncomeAccount = cDefaultIncomeAccount
            End If
        ElseIf PaymentMethod() = WebSuite.BQENUMS.BQWS_PayMethod.UseRetainer Then
            strLiabilityAccount = gf_ExecuteQueryScalar("SELECT LiabilityAccountID FROM PROJECT WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
            If (CType(strLiabilityAccount, String) <> "") Then
                Obj_DL_Payment.IncomeAccount = CType(strLiabilityAccount, String)
            Else
                Obj_DL_Payment.IncomeAccount = cDefaultRetainerLiabilityAccount
            End If
        Else
            Obj_DL_Payment.IncomeAccount = cUnDepositedFundAccount
        End If

        ' The user ID in the session is stamped as the modifier of every record saved below.
        Obj_DL_Payment.PayModifiedBy = CType(Session("gs_UserID"), String)

        Dim PayRetainerAmt As Double = 0

        ' An empty remainder box counts as zero, so only a positive remainder takes the split
        ' invoice-plus-retainer path.
        If txtrem.Text = "" Then
            PayRetainerAmt = 0
        Else
            PayRetainerAmt = Convert.ToDouble(gf_ConvertUSNumToGlobalDecimal(txtrem.Text))
        End If

        '****************************************************************
        ' Check If Enter amount is greater than available retainer amount
        '****************************************************************
        Dim strMessagee As String

        ' Before anything is written, a Use Retainer payment is checked against the retainer on
        ' hand.
        If PaymentMethod() = WebSuite.BQENUMS.BQWS_PayMethod.UseRetainer Then
            Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(txtAmount.Text.Trim)
            ' When the check fails, PayAmtApplied is read back as the available retainer: it goes
            ' into the message and replaces txtAmount. False is returned so the user can resubmit
            ' the adjusted figure.
            If Not Obj_DL_Payment.CheckRetainer() Then
                obj_PM = True
                strMessagee = "The retainer Amount available for this " & Session("gs_Project_CusLabels_0")
                strMessagee = strMessagee & " is " & CType(Obj_DL_Payment.PayAmtApplied, String) & " .You are trying to apply a retainer amount of " & System.Web.HttpUtility.HtmlEncode(txtAmount.Text) & "."
                strMessagee += " This Amount is greater than the available retainer Amount. System will "
                strMessagee += "adjust your entry to match the available retainer Amount."
                txtAmount.Text = CType(Obj_DL_Payment.PayAmtApplied, String)

                lnkCancel.Enabled = True
                chkApplyRet.Checked = False
                ' The message is JavaScript-string encoded before it goes inside the quoted
                ' argument; the script then ticks auto-apply and runs AutoApply to spread the new
                ' amount.
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Payment','" & System.Web.HttpUtility.JavaScriptStringEncode(strMessagee) & "');document.getElementById('chkAutoApply').checked=true; AutoApply()</script>")
                Return False
            End If
        End If

        '****************************************************************

        Try
            ' A ticked retainer box means the whole amount is a retainer payment: no invoice rows
            ' are saved and SaveRetainerTransactionTable gets True.
            If chkApplyRet.Checked Then
                Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(txtAmount.Text.Trim)
                Obj_DL_Payment.PayMethod = PaymentMethod()
                Obj_DL_Payment.PayRef = txtReference.Text
                Obj_DL_Payment.PayMemo = txtMemo.Text
                Obj_DL_Payment.PayDate = CDate(txtPaymentDate.Text)

                ' The event log entry is written only when the retainer row was saved.
                If Obj_DL_Payment.SaveRetainerTransactionTable(True) Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Payment), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Retainer recorded successfully','MID');if(document.getElementById('chkApplyRet') != undefined) {document.getElementById('chkApplyRet').checked=false;}</script>")
                    bln_HasRecordBeenSaved = True
                    Call WriteToEventLogFile(Session("gs_UserID").ToString, "Payment", "New", txtInv_ClientID.Text.Trim & ":" & txtProjectID.Text.Trim)
                End If
            ElseIf PayRetainerAmt > 0 Then
                'TransactionTable
                Call SavePmntTransactionTable(bln_HasRecordBeenSaved)
                'Retainer
                Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(txtrem.Text.Trim)
                ' Remainder path: invoice rows are saved first, then the remainder amount is
                ' stored both as applied amount and as PayRemainder for the retainer row saved
                ' with False.
                Obj_DL_Payment.PayRemainder = gf_ConvertUSNumToGlobalDecimal(txtrem.Text.Trim)
                Obj_DL_Payment.PayMethod = PaymentMethod()
                Obj_DL_Payment.PayRef = txtReference.Text
                Obj_DL_Payment.PayMemo = txtMemo.Text
                Obj_DL_Payment.PayDate = CDate(txtPaymentDate.Text)
                ' SavePmntTransactionTable empties ProjectID in Invoice and Reference modes, so
                ' for view-by indexes 2 and 3 the project box is copied back for the retainer
                ' save.
                If ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 3 Then
                    Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                End If
                If Obj_DL_Payment.SaveRetainerTransactionTable(False) Then
                    Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Payment','Payment recorded successfully with unused amount as retainer payment.'); </script>")
                    bln_HasRecordBeenSaved = True
                    Call WriteToEventLogFile(Session("gs_UserID").ToString, "Payment", "New", txtInv_ClientID.Text.Trim & ":" & txtProjectID.Text.Trim)
                End If
                ' ProjectID is emptied again afterwards to match what SavePmntTransactionTable
                ' leaves for these modes.
                If ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 3 Then
                    Obj_DL_Payment.ProjectID = String.Empty
                End If
            Else
                ' With no retainer box and no remainder, only the invoice rows and the payment
                ' header are saved.
                Call SavePmntTransactionTable(bln_HasRecordBeenSaved)
            End If
            ' fp_PostSaveOperations reads this value to relink attachments, so it must be set
            ' before that method runs.
            Me.ViewState.Item("PayID") = Obj_DL_Payment.PayID
        Catch ex As Exception
            ' An exception is handled here, and the function then returns whatever the flag held,
            ' e.g. True when invoice rows were saved before a later step threw.
            gp_ExceptionHandler(ex, False, "")
        End Try

        Return bln_HasRecordBeenSaved
    End Function

    ''' <summary>
    ''' Writes a centred loading panel straight into the response and flushes it, so the browser
    ''' shows it while the rest of the request is still being processed.
    ''' </summary>
    Protected Sub ShowWaitPanel(pTextToDiaplay As String)

        Response.Write("<div id='divProcessing' style='z-index: 5; left: 30%; visibility: visible; position: absolute;top: 5%'>")
        Response.Write("<table bordercolor='#999999' height='100' cellspacing='0' cellpadding='0' width='300' bgcolor='#FFFFFF' border='0'>")
        Response.Write("<tr>")
        Response.Write("<td valign='middle' align='center' width='100%' bgcolor='#FFFFFF' height='100%'>")
        Response.Write("<br>")
        Response.Write("<br>")
        Response.Write("<img src='../Theme/CustomImages/loadingBar.gif' align='middle'>")
        Response.Write("<br>")
        ' The given text is written into the markup exactly as passed.
        Response.Write("<font face='Lucida Grande, Verdana, Arial, sans-serif' color='#999999' size='2'><b>" & pTextToDiaplay & "</b></font>")
        Response.Write("<br>")
        Response.Write("<br>")
        Response.Write("</td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("</div>")
        Response.Write("<script> ")
        Response.Write(" var mydiv = document.getElementById('divProcessing'); ")
        Response.Write("</script>")
        Response.Write("<script language=javascript>")
        Response.Write("function ShowProcessingDiv() ")
        Response.Write("{ ")
        Response.Write(" mydiv.style.visibility = 'visible'; ")
        Response.Write("}")
        Response.Write("ShowProcessingDiv(); ")
        Response.Write("</script>")
        ' Flushing sends the panel at once instead of with the finished page.
        Response.Flush()
    End Sub

    ''' <summary>
    ''' Hides the panel by ID, so it only has an effect if ShowWaitPanel already wrote divProcessing
    ''' into the same response.
    ''' </summary>
    Protected Sub HideWaitPanel()

        Response.Write("<script language='javascript'>")
        Response.Write(" document.getElementById('divProcessing').style.visibility = 'hidden';")
        Response.Write("</script>")

    End Sub

    ''' <summary>
    ''' Runs after a successful save; the order matters because the ViewState PayID and edit-mode
    ''' flag are read before they are reset further down.
    ''' </summary>
    Public Function fp_PostSaveOperations()
        ' Journal links are renamed first; see fp_SaveJournal.
        Call fp_SaveJournal()
        'Save Disbursements in TE and EL
        Obj_DL_Payment.SaveTEAndELDisbursements(fdt_PayDetails, Obj_DL_Payment.PayID.ToString())

        'Clear Hidden field
        If hdnjson.Value <> "" Then
            ' The hidden JSON field is emptied so its contents are not posted again with the next
            ' request.
            hdnjson.Value = ""
        End If

        ' Attachments uploaded before the payment existed carry a placeholder record ID and are
        ' moved onto the new PayID.
        If Not Session("HasLinkedFiles") Is Nothing Then
            If Session("HasLinkedFiles") = True Then
                'Update the LinkedFiles table with the right PayID
                Call fp_UpdateLinkedFileRecords(Me.ViewState.Item("PayID").ToString)
            End If
        End If

        ' In edit mode, files linked to the earlier payment ID in Session("PrevPayID") are moved
        ' to the new PayID.
        If Me.ViewState.Item("fb_IsInEditMode") = True Then
            Call fp_UpdateLinkedFileRecords(Me.ViewState.Item("PayID").ToString, CType(Session.Item("PrevPayID"), String))
        End If

        ' Clearing the state here means a second call without a new save finds no PayID.
        Me.ViewState.Item("PayID") = Nothing
        Session("HasLinkedFiles") = False
        Me.ViewState.Item("fb_IsInEditMode") = False
        ' Blocks the request thread for four seconds before the receipt is sent.
        Thread.Sleep(4000)
        ' The test compares the displayed item text, so renaming a dropdown entry changes which
        ' methods send a receipt; the five listed never do.
        If ddPayMethod.SelectedItem.Text.Trim <> "Credit" And ddPayMethod.SelectedItem.Text.Trim <> "Writeoff" And ddPayMethod.SelectedItem.Text.Trim <> "Debit" And ddPayMethod.SelectedItem.Text.Trim <> "Use Retainer" And ddPayMethod.SelectedItem.Text.Trim <> "NSF" Then
            fp_SendPaymentReceipt(Obj_DL_Payment.PayID.ToString)
        End If

        Call RefreshGridP()

        ' Only the first two view-by indexes, Client and Project, reload the previous-payments
        ' grid.
        If ddViewBy.SelectedIndex = 0 Then
            Call GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
        ElseIf ddViewBy.SelectedIndex = 1 Then
            Call GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
        End If

    End Function

    ''' <summary>
    ''' Reassigns attachment rows of the payment entry type to a new record ID; with no old ID it
    ''' picks up the rows saved under the fixed unsaved-payment placeholder.
    ''' </summary>
    Private Sub fp_UpdateLinkedFileRecords(ByVal pNewLinkRecID As String, Optional ByVal OldlinkedRecID As String = "")
        Dim lsSQL As String

        ' With an old ID, e.g. an edited payment, only files linked to that ID are moved.
        If OldlinkedRecID <> "" Then
            lsSQL = "UPDATE LinkedFiles "
            lsSQL &= "SET LinkedRecordID = '" & Replace(pNewLinkRecID, "'", "''") & "' "
            lsSQL &= "WHERE (LinkedRecordID = '" & Replace(OldlinkedRecID, "'", "''") & "') "
            lsSQL &= "AND (EntryType = " & CInt(FileAttachmentEntryType.Payment) & ");"
        Else
            lsSQL = "UPDATE LinkedFiles "
            lsSQL &= "SET LinkedRecordID = '" & Replace(pNewLinkRecID, "'", "''") & "' "
            ' The placeholder is a fixed literal, so every pending payment attachment that still
            ' carries it is reassigned at once.
            lsSQL &= "WHERE (LinkedRecordID = '{}UnSavedPaymentAttachments{}') "
            lsSQL &= "AND (EntryType = " & CInt(FileAttachmentEntryType.Payment) & ");"
        End If

        ' Single quotes in both IDs were doubled above so the values stay inside their SQL
        ' literals.
        Call gf_ExecuteQuery(Session("cnGlobal"), lsSQL)

    End Sub

    'This procedure Prints Payment Details as a Receipt.
    Private Function fp_SendPaymentReceipt(ByVal pPayIDGUID As String)

        ' Emails a receipt report for the given PayID when the matching setting is on and an
        ' address can be found; otherwise it does nothing.
        Dim lsEmailText As String = ""
        Dim lsClientEmail As String = ""
        Dim ls_EmailFlag As String = ""
        Dim ls_strSQL As String
        Dim lsReport_name As String
        Dim v_GroupField As String()
        Dim v_GroupName As String()

        If chkApplyRet.Checked = True Then
            ' Retainer payments and invoice payments are switched on by two different settings,
            ' each defaulting to "0".
            ls_EmailFlag = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_RETAINER_RECEIPT", "0", False, "")
        Else
            ls_EmailFlag = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", "0", False, "")
        End If

        ' An empty or "0" setting skips the email; any other non-zero number turns it on.
        If ls_EmailFlag.ToString.Trim <> "" AndAlso CInt(ls_EmailFlag) <> 0 Then

            If txtInv_ClientID.Text.Trim <> "" Then
                ' The client's own address is tried first.
                lsClientEmail = gf_ExecuteQueryScalar("SELECT ClientEmail FROM Client WHERE ClientID = '" & Replace(txtInv_ClientID.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            End If

            ' If the client has none, the main contact's address is used; CliConMain = -1 is the
            ' stored true value.
            If lsClientEmail.Trim = "" Then
                'Get the email address of the contact.
                ls_strSQL = "SELECT CliConEmail FROM ClientContact WHERE ClientID='" & Replace(txtInv_ClientID.Text.Trim, "'", "''") & "' AND CliConMain=-1;"
                lsClientEmail = gf_ExecuteQueryScalar(ls_strSQL, Session("cnGlobal"))
            End If

            ' With no address found at all, no report is produced.
            If lsClientEmail.Trim <> "" Then

                Dim ls_appPath As String = String.Empty
                'Checking the pop plane it is retiner or not.

                If chkApplyRet.Checked = True Then
                    ls_appPath = Session("ReportsPath") & "Payment\Retainer Payment Receipt.rpl"
                    ' The text holds the address, then subject and body, separated by tabs for
                    ' gp_PrintReport to read; the amount is formatted with the global decimal
                    ' places.
                    lsEmailText = lsClientEmail & vbTab & vbTab
                    lsEmailText = lsEmailText & " Thank you for your retainer payment. " & vbTab & " Thank you for your retainer payment of " & FormatCurrency(txtAmount.Text, gs_DecimalPlacesForAmounts) & "."
                Else
                    ls_appPath = Session("ReportsPath") & "Payment\Invoice Payment Details.rpl"
                    lsEmailText = lsClientEmail & vbTab & vbTab
                    ' The invoice number comes from the shared object, i.e. whatever the save left
                    ' in it.
                    lsEmailText = lsEmailText & " Thank you for your payment " & vbTab & " Thank you for your payment of " & FormatCurrency(txtAmount.Text, gs_DecimalPlacesForAmounts) & " against the Invoice no. " & Obj_DL_Payment.InvoiceNo
                End If

                ' One-element group arrays are passed because the report call expects arrays, even
                ' though no grouping is set.
                ReDim v_GroupField(0)
                ReDim v_GroupName(0)
                lsReport_name = "EMAIL"


                'Calling the Print report with Email Text in Default Mode.
                Call gp_PrintReport(lsReport_name, ls_appPath, "{TransactionTable.PayID} = '{" & pPayIDGUID & "}'", 0, v_GroupField, v_GroupName, lsEmailText, False, "", False, Nothing, True, False, "", Obj_DL_Payment.InvoiceNo, "")

            End If
        End If

    End Function

    '************************************************************************************************************
    ' Purpose  	    : This Function saves the payment for this particular project and also the amounts for the 
    '                   invoices are applied for this payment paid.
    ' Inputs		: PayID,ClientID,ProjectID,ProjectNo,PayMethod,PayRef,PayAmtApplied,PayDate,
    '                    PayRetainagePayAmt,PayMemo 
    ' Returns		: True or False
    '************************************************************************************************************
    Private Sub SavePmntTransactionTable(ByRef _rtnstatus As Boolean)

        ' Saves one transaction row per ticked invoice in grdApplyPayments, then the payment
        ' header through UpdatePaymentTable, and reports the outcome through _rtnstatus.
        Dim int_GridNoOfRows As Integer
        Dim chk_FinvToPay As CheckBox
        Dim strInv_checkBox As String
        Dim int_GridRow As Integer
        Dim str_ItemNo As String = String.Empty
        Dim int_StartCount As Integer = 0

        '*****************************************************************************************************
        'Save Transaction Data Loop Level 1
        '*****************************************************************************************************
        Obj_DL_Payment.PayID = Guid.NewGuid()
        ' PayID was just set to a new GUID, so every invoice row saved below and the header share
        ' one payment ID.
        Obj_DL_Payment.PayMethod = PaymentMethod()
        '*****************************************************************************************************

        int_GridNoOfRows = Me.grdApplyPayments.Items.Count

        '**************************************************
        ' Save details for invoices in the Apply payments
        '**************************************************
        For int_GridRow = int_StartCount To (int_GridNoOfRows - 1)  ' check which invoices are checked
            ''''''***********************************************************************************
            ''''''This code builds the ID of the Checkbox in current user control row of the Grid
            ''''''***********************************************************************************
            If int_GridRow + 3 < 10 Then
                ' Builds a two-digit suffix from the row index plus three: row 0 gives "03", row 6
                ' "09", row 7 "10".
                str_ItemNo = "0" & CStr(int_GridRow + 3)
            Else
                str_ItemNo = CStr(int_GridRow + 3)
            End If

            ' This name is built, but the box is found below by FindControl on the row itself.
            strInv_checkBox = "grdApplyPayments$ctl" & str_ItemNo & "$chkSelInv"

            '************************************************
            ' Check If Invoices selected for applying payment
            '************************************************
            ' The row's own check box: the ctlNN name built above depends on how the grid numbers
            ' its rows (Mono's start one lower), so the page found no box and applied nothing.
            chk_FinvToPay = grdApplyPayments.Items(int_GridRow).FindControl("chkSelInv")

            ' Rows without the check box, or with it unticked, are skipped.
            If Not chk_FinvToPay Is Nothing Then
                If chk_FinvToPay.Checked = True Then

                    ' The amount to apply is read from the TextBox that is the second control in
                    ' cell 1 and converted from US number format.
                    Obj_DL_Payment.PayAmtApplied = CDbl(gf_ConvertUSNumToGlobalDecimal(CType(grdApplyPayments.Items(int_GridRow).Cells(1).Controls(1), TextBox).Text))

                    ' Retainage is the part of the amount that goes past cell 7 minus cell 13.
                    ' Example: cell 8 = 100, amount = 100, cell 7 = 200, cell 13 = 30 gives a
                    ' limit of 170; 200 > 170 and 100 − 170 < 0, so retainage is 30.
                    If CDbl(grdApplyPayments.Items(int_GridRow).Cells(8).Text) + Obj_DL_Payment.PayAmtApplied > (CDbl(grdApplyPayments.Items(int_GridRow).Cells(7).Text) - CDbl(grdApplyPayments.Items(int_GridRow).Cells(13).Text)) Then

                        If (CDbl(grdApplyPayments.Items(int_GridRow).Cells(8).Text) - (CDbl(grdApplyPayments.Items(int_GridRow).Cells(7).Text) - CDbl(grdApplyPayments.Items(int_GridRow).Cells(13).Text))) < 0 Then
                            Obj_DL_Payment.RetainagePayAmt = CDbl(grdApplyPayments.Items(int_GridRow).Cells(8).Text) + CDbl(Obj_DL_Payment.PayAmtApplied) - (CDbl(grdApplyPayments.Items(int_GridRow).Cells(7).Text) - CDbl(grdApplyPayments.Items(int_GridRow).Cells(13).Text))
                        Else
                            ' When cell 8 alone already reaches the limit, e.g. 180 against 170,
                            ' the whole applied amount counts as retainage.
                            Obj_DL_Payment.RetainagePayAmt = CDbl(Obj_DL_Payment.PayAmtApplied)
                        End If
                    Else
                        Obj_DL_Payment.RetainagePayAmt = "0"
                    End If
                    ' The applied amount is added to the object's running total for each saved
                    ' row.
                    Obj_DL_Payment.TotalPaid = Obj_DL_Payment.TotalPaid + Obj_DL_Payment.PayAmtApplied
                    ' Project, invoice number, invoice date and late-fee flag come from the
                    ' current row, replacing the object's previous values before Save.
                    Obj_DL_Payment.ProjectID = grdApplyPayments.Items(int_GridRow).Cells(3).Text
                    Obj_DL_Payment.InvoiceNo = grdApplyPayments.Items(int_GridRow).Cells(5).Text
                    Obj_DL_Payment.PayDate = CDate(txtPaymentDate.Text)
                    Obj_DL_Payment.PayInvDate = CDate(grdApplyPayments.Items(int_GridRow).Cells(6).Text)
                    Obj_DL_Payment.IsLateFeeInvoice = CInt(grdApplyPayments.Items(int_GridRow).Cells(14).Text)

                    ' The first failed row stops the loop and returns False, so later rows and the
                    ' header update are not saved.
                    If Obj_DL_Payment.Save() = False Then
                        _rtnstatus = False
                        Return
                    Else
                        _rtnstatus = True
                        Call WriteToEventLogFile(Session("gs_UserID").ToString, "Payment", "New", txtInv_ClientID.Text.Trim & ":" & txtProjectID.Text.Trim)
                    End If

                End If
            End If
        Next int_GridRow

#Region "Call Update Statement to update Invoice for the Transactions"

        ' After the loop the header fields are set again, since the row loop replaced project and
        ' invoice values on the shared object.
        Obj_DL_Payment.PayDate = CDate(txtPaymentDate.Text)
        Obj_DL_Payment.PayMethod = PaymentMethod()
        Obj_DL_Payment.PayRef = txtReference.Text
        Obj_DL_Payment.PayMemo = txtMemo.Text

        '*********************************************************************************
        'Client Mode   : TransactionTable.ClientID <- Client Entered
        'Project Mode  : TransactionTable.ClientID <- Client Entered
        '               : TransactionTable.ProjectID <- Product Entered
        'Invoice Mode  : TransactionTable.InvoiceNo <- Invoice Entered
        'Reference Mode: TransactionTable.ReferenceNum <- Reference Entered
        '*********************************************************************************
        Select Case ddViewBy.SelectedIndex
            ' Client and Project modes both take client and project from the text boxes.
            Case BQENUMS.DORVEDOR_ViewBY.Client
                Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
                Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
            Case DORVEDOR_ViewBY.Project
                Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
                Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
            Case BQENUMS.DORVEDOR_ViewBY.Invoice
                ' Invoice and Reference modes set the entered number and leave ProjectID empty;
                ' SavePayment relies on this when it saves a remainder.
                If txtInv_ClientID.Text <> String.Empty Then Obj_DL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim
                Obj_DL_Payment.ProjectID = String.Empty
            Case BQENUMS.DORVEDOR_ViewBY.Reference
                If txtInv_ClientID.Text <> String.Empty Then Obj_DL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim
                Obj_DL_Payment.ProjectID = String.Empty
        End Select
        '*********************************************************************************

#End Region

        ' If the header update fails, _rtnstatus keeps what the loop set: True if any row was
        ' saved, else the caller's value.
        If Obj_DL_Payment.UpdatePaymentTable() Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Payment), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Payment recorded successfully.','MID'); </script>")
            _rtnstatus = True
        End If

    End Sub

    ''' <summary>
    ''' For each ticked invoice row, renames ProjectJournal links from the invoice number plus "{}"
    ''' to the plain invoice number.
    ''' </summary>
    Private Sub fp_SaveJournal()

        Dim int_GridNoOfRows As Integer
        Dim chk_FinvToPay As CheckBox
        Dim strInv_checkBox As String
        Dim int_GridRow As Integer
        Dim lstrSQL As String = String.Empty
        Dim lOleDbCmd As OleDbCommand = Nothing
        Dim int_StartCount As Integer
        Dim str_ItemNo As String
        Dim lsNewLinkId As String

        ' Rows are walked the same way as in SavePmntTransactionTable, so both act on the same
        ' ticked invoices.
        int_StartCount = 0
        int_GridNoOfRows = grdApplyPayments.Items.Count
        str_ItemNo = String.Empty
        '**************************************************
        ' Save details for invoices in the Apply payments
        '**************************************************
        For int_GridRow = int_StartCount To (int_GridNoOfRows - 1)  ' check which invoices are checked
            ''''''***********************************************************************************
            ''''''This code builds the ID of the Checkbox in current user control row of the Grid
            ''''''***********************************************************************************
            If int_GridRow + 3 < 10 Then
                ' The same two-digit control suffix is built as in SavePmntTransactionTable, e.g.
                ' row 7 gives "10".
                str_ItemNo = "0" & CStr(int_GridRow + 3)
            Else
                str_ItemNo = CStr(int_GridRow + 3)
            End If

            strInv_checkBox = "grdApplyPayments$ctl" & str_ItemNo & "$chkSelInv"

            '************************************************
            'Check If Invoices selected for applying payment
            '************************************************
            chk_FinvToPay = grdApplyPayments.Items(int_GridRow).FindControl("chkSelInv")

            ' Unticked rows are left as they are.
            If Not chk_FinvToPay Is Nothing Then
                If chk_FinvToPay.Checked = True Then


                    ' Example: invoice "INV-7" matches journal rows linked as "INV-7{}", which are
                    ' then relinked as "INV-7".
                    lsNewLinkId = grdApplyPayments.Items(int_GridRow).Cells(5).Text & "{}"
                    lstrSQL = "UPDATE ProjectJournal Set LinkID='" & Replace(CType(grdApplyPayments.Items(int_GridRow).Cells(5).Text, String), "'", "''") & "' WHERE LinkID='" & Replace(lsNewLinkId, "'", "''") & "'"

                    ' One UPDATE is run per ticked row; rows with no matching link change nothing.
                    Call gf_ExecuteQuery(Session("cnGlobal"), lstrSQL)

                End If
            End If

        Next int_GridRow

    End Sub

    ''' <summary>
    ''' Reloads the grids under the new void-payments setting by re-running the handler of whichever
    ''' ID box drives the current view.
    ''' </summary>
    Protected Sub ChkShowVoidPayments_CheckedChanged(sender As Object, e As EventArgs) Handles ChkShowVoidPayments.CheckedChanged
        '***********************************************************************************************
        '//For Client or Reference or Invoice selection
        '***********************************************************************************************
        If ddViewBy.SelectedIndex = DORVEDOR_ViewBY.Client Or ddViewBy.SelectedIndex = DORVEDOR_ViewBY.Invoice Or ddViewBy.SelectedIndex = DORVEDOR_ViewBY.Reference Then
            ' Client, Invoice and Reference views all load from the first text box; sender and
            ' event args are passed as Nothing.
            Call txtInv_ClientID_TextChanged(Nothing, Nothing)

        ElseIf ddViewBy.SelectedIndex = DORVEDOR_ViewBY.Project Then
            ' Project view reloads from the project box instead.
            Call txtProjectID_TextChanged(Nothing, Nothing)

        End If


    End Sub

    ''' <summary>
    ''' Opens the named report from the reports folder through gp_PrintReportNET in "PV" mode with
    ''' the given selection formula; an empty report name does nothing.
    ''' </summary>
    Private Sub fp_PrintReport(ByVal ls_report As String, Optional ByVal ls_reportSelectioFormula As String = "")

        Dim ls_appPath As String
        Dim ls_unc As String
        Dim li_formulacount As Short
        Dim lsReport_name As String
        Dim s_Select As String
        Dim v_GroupField As String()
        Dim v_GroupName As String()
        Dim lsWhereCriFlds As String = ""

        ls_appPath = ""
        ls_unc = ""
        li_formulacount = 0
        v_GroupField = Nothing
        v_GroupName = Nothing
        s_Select = ""
        s_Select = "{?PARAM"

        lsReport_name = ""
        If ls_report <> "" Then
            Try
                ' A backslash is put between the session reports path and the report name.
                lsReport_name = Session("ReportsPath") & "\" & ls_report
                Call gp_PrintReportNET("PV", lsReport_name, ls_reportSelectioFormula, li_formulacount, v_GroupField, v_GroupName, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")

            Catch ex As Exception
                ' Report errors are handled here and do not reach the caller.
                gp_ExceptionHandler(ex, False, "")
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
