Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Drawing
Imports BQTimeLock2015

Partial Public Class ManualInvoice
    Inherits BasePage

#Region "Page Variables"
#End Region


    ''' <summary>
    ''' Recomputes the invoice total and the balance due from the amount boxes, the subtotal and tax
    ''' labels, and the fixed fee and main tax boxes, and writes them into lblTotal and lblBalDue.
    ''' On the way it caps the retainer at what is available and splits it into fi_CurrentPRA and
    ''' fi_CurrentCRA, which fp_AddNewInv later stores on the header row and then resets.
    ''' </summary>
    Private Sub fp_RecalcAmountDue(ByVal pControlName As String)
        ' Any statement that throws is skipped and the next one runs, so a failed conversion
        ' leaves its assignment undone instead of ending the recalculation.
        On Error Resume Next

        Dim ldec_BalDue As Decimal
        Dim ldec_AmountDue As Decimal
        Dim ldec_DiscTot As Decimal
        Dim ldec_MiscTot As Decimal
        Dim ldec_RetainerTot As Decimal
        Dim ldec_RetainageTot As Decimal
        Dim ldec_PaidTodayTot As Decimal
        Dim ldec_SubTotal As Decimal
        Dim ldec_TaxTots As Decimal
        Dim ldbl_Retainer As Double = 0

        Dim ls_Message As String

        'print formatted versions to textboxes
        mskMisc.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskMisc.Text), gs_DecimalPlacesForAmounts)
        mskDisc.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskDisc.Text), gs_DecimalPlacesForAmounts)
        mskRetainer.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskRetainer.Text), gs_DecimalPlacesForAmounts)
        txtRetainage.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(txtRetainage.Text), gs_DecimalPlacesForAmounts)
        mskPaidToday.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskPaidToday.Text), gs_DecimalPlacesForAmounts)

        're-print the number zeros - this handles the best practice fix for if someone changes only whole numbers
        'in the text box and realizes that the cursor is move focus when you press enter, where it does not
        If IsNumeric(mskMisc.Text) = False Then mskMisc.Text = "0"
        ' A box still not numeric after the formatting above is reset to "0" here, so the CDbl and
        ' CDec calls further down get a number.
        If IsNumeric(mskDisc.Text) = False Then mskDisc.Text = "0"
        If IsNumeric(mskRetainer.Text) = False Then mskRetainer.Text = "0"
        If IsNumeric(txtRetainage.Text) = False Then txtRetainage.Text = "0"
        If IsNumeric(mskPaidToday.Text) = False Then mskPaidToday.Text = "0"

        're-print the leading zero if the value is 0 > x < 1
        mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)
        ' Formatting a second time turns a plain "0" set above into currency text with the
        ' configured number of decimal places.
        mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)
        mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
        txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)
        mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, gs_DecimalPlacesForAmounts)

        'add client retainer and retainer available
        If txtClientRetainer.Text.Trim = "" Then txtClientRetainer.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
        ' Both retainer sources must hold numbers, because they are added together with CDbl in
        ' the check below.
        If txtRetAva.Text.Trim = "" Then txtRetAva.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)

        'Process Retainer amount against the retainer avalable. 
        If CDbl(mskRetainer.Text) > (CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text)) Then

            ' For example, a client retainer of 100 and an available amount of 50 allow 150 in
            ' total. An entry of 200 shows 150 in this message, and the box is then set to 150.
            ls_Message = "The retainer amount available for this " & Session("gs_Project_CusLabels_0") & " is:" & FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), -1)
            ls_Message = ls_Message & "\n" & "You are trying to apply a retainer amount of:" & FormatCurrency(CDbl(mskRetainer.Text), -1)
            ls_Message = ls_Message & "\n" & "This amount is greater than the available retainer amount."
            ls_Message += "\n" + Session("gs_MyProductName") + " will adjust your entry to match the available retainer amount."
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & ls_Message & "'); </script>")


            mskRetainer.Text = FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), gs_DecimalPlacesForAmounts)
            mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
        End If

        ' The retainer is drawn from txtRetAva first, and only the rest comes from the client
        ' retainer. For example, a retainer of 150 with 50 available gives a PRA of 50 and a CRA
        ' of 100. A retainer of 30 gives a PRA of 30 and a CRA of 0.
        If CDbl(mskRetainer.Text) > CDbl(txtRetAva.Text) Then
            fi_CurrentPRA = FormatNumber(CDbl(txtRetAva.Text), gs_DecimalPlacesForAmounts)
            fi_CurrentCRA = FormatNumber(CDbl(mskRetainer.Text) - fi_CurrentPRA, gs_DecimalPlacesForAmounts)
        Else
            fi_CurrentPRA = FormatNumber(CDbl(mskRetainer.Text), gs_DecimalPlacesForAmounts)
            fi_CurrentCRA = 0
        End If

        'get subtotal amouts and total them
        If lblsubtotal.Text <> "" Then
            ' A blank subtotal label counts as zero, so a line-free invoice still gets a total.
            ldec_SubTotal = FormatNumber(CDec(lblsubtotal.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_SubTotal = 0
        End If

        ' Only the tax label is tested with IsNumeric here; the other boxes are tested only for
        ' blank text.
        If IsNumeric(lblTaxTot.Text) Then
            ldec_TaxTots = FormatNumber(CDec(lblTaxTot.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_TaxTots = 0
        End If


        If mskMisc.Text <> "" Then
            ldec_MiscTot = FormatNumber(CDec(mskMisc.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_MiscTot = 0
        End If

        If mskDisc.Text <> "" Then
            ldec_DiscTot = FormatNumber(CDec(mskDisc.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_DiscTot = 0
        End If


        If mskRetainer.Text <> "" Then
            ldec_RetainerTot = FormatNumber(CDec(mskRetainer.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_RetainerTot = 0
        End If
        If txtRetainage.Text <> "" Then
            ldec_RetainageTot = FormatNumber(CDec(txtRetainage.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_RetainageTot = 0
        End If
        If mskPaidToday.Text <> "" Then
            ldec_PaidTodayTot = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)
        Else
            ldec_PaidTodayTot = 0
        End If

        'build total amount due
        ldec_AmountDue = ldec_SubTotal + ldec_TaxTots + ldec_MiscTot - ldec_DiscTot - ldec_RetainerTot + If(IsNumeric(txtFixedFee.Text), CDbl(txtFixedFee.Text), 0) + If(IsNumeric(txtMET.Text), CDbl(txtMET.Text), 0) + If(IsNumeric(txtMST.Text), CDbl(txtMST.Text), 0)

        ' For example, a subtotal of 1000, tax of 80, misc of 20, a discount of 50, a retainer of
        ' 150 and no fixed fee or main taxes give an amount due of 900. A payment of 300 today
        ' then leaves 600.
        ldec_BalDue = ldec_AmountDue - ldec_PaidTodayTot

        lblTotal.Text = FormatCurrency(ldec_AmountDue, gs_DecimalPlacesForAmounts)
        ' Retainage is taken off only the displayed balance, not the total. In the example,
        ' retainage of 40 turns 600 into 560.
        lblBalDue.Text = FormatCurrency(ldec_BalDue - ldec_RetainageTot, gs_DecimalPlacesForAmounts)

        ' The name of the calling control picks the one box to normalise again. A blank box
        ' becomes 0 and is formatted as currency, and a name that matches no case changes nothing.
        Select Case pControlName
            Case "calTotalAmt_Misc"
                If mskMisc.Text.Trim = "" Then mskMisc.Text = 0
                mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_Disc"
                If mskDisc.Text.Trim = "" Then mskDisc.Text = 0
                mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_Retainer"
                If mskRetainer.Text.Trim = "" Then mskRetainer.Text = 0
                mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_PaidToday"
                If mskPaidToday.Text.Trim = "" Then mskPaidToday.Text = 0
                mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, gs_DecimalPlacesForAmounts)

            Case "calTotalAmt_Retainage"
                If txtRetainage.Text.Trim = "" Then txtRetainage.Text = 0
                txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)


        End Select
    End Sub
End Class
