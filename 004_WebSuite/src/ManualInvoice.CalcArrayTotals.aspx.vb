' Recalculates a manual invoice's summary amounts from the per-line arrays and writes them into
' the page's text boxes and labels. One pass over the lines splits amounts and line taxes into
' service and expense sums. Unless the invoice is flagged old, it then works out the fixed fee and
' the project-level service and expense taxes, each capped by ceiling settings. After that it sets
' the subtotal, tax total, auto-applied retainer, invoice total, retainage and balance due, in
' that order. Later steps read the formatted text of fields set earlier, so lblTotal must be
' filled before retainage and balance due are worked out.
Imports System.Web
Imports System.Web.Mail
Imports Microsoft.VisualBasic

Imports System.Web.Configuration
Imports System.Data.OleDb
Imports System.Linq

Partial Public Class ManualInvoice
    Inherits BasePage


    ''' <summary>
    ''' Takes no arguments and returns nothing. It reads the class's line arrays and flags, and its
    ''' results are the text it writes into controls plus the fd_fixedfeeamount, MST, MET and
    ''' fs_GotFocusAmt fields.
    ''' </summary>
    Private Sub fp_CalcArrayTotsLoop()
        ' An error at any step ends the work and is reported, and fields keep what was written up
        ' to that point.
        Try

            ' i and k are kept as strings and accumulated through CDbl. k ends as the sum of
            ' fd_MIPercentCompleteToTal over filled lines and is shown as the subtotal.
            Dim i As String
            Dim k As String
            ' "WP-C8296"
            Dim counter As Short
            ' statictot4 collects non-expense line amounts, statictot2 expense line amounts,
            ' statictot3 non-expense line tax and statictotaltax2 expense line tax. statictotal
            ' starts as the sum of fd_MITot.
            Dim statictotal As Double
            Dim statictot2 As Double
            Dim statictot3 As Double
            Dim statictot4 As Double
            Dim statictotaltax As Double
            Dim statictotaltax2 As Double

            i = "0"
            k = "0"

            statictotaltax = 0 'Service Total tax
            statictotal = 0 'Service Total Tot


            ' The bound comes from fs_MIDescription, so every array read below must be at least
            ' that long. Lines with a blank fs_MIAmt add to no sum at all.
            For counter = 0 To fs_MIDescription.Count - 1
                If CStr(fs_MIAmt(counter)) <> "" Then
                    i = CDbl(i) + CDbl(fs_MIAmt(counter))
                    k = CDbl(k) + fd_MIPercentCompleteToTal(counter)
                    statictotaltax = statictotaltax + fd_MITaxAmt(counter)
                    statictotal = statictotal + fd_MITot(counter)

                    ' fb_ExpFlag picks the bucket: flagged lines go to the expense sums and all
                    ' other lines go to the service sums.
                    If fb_ExpFlag(counter) = True Then
                        statictot2 = statictot2 + fd_MIPercentCompleteToTal(counter)
                        statictotaltax2 = statictotaltax2 + fd_MITaxAmt(counter)
                    Else
                        statictot4 = statictot4 + fd_MIPercentCompleteToTal(counter)
                        statictot3 = statictot3 + fd_MITaxAmt(counter)
                    End If

                End If
            Next counter
            ' Line taxes come out here and go back in at 195, so the total carries statictot3 and
            ' statictotaltax2 as they stand after the ceiling block. If that block fails, the error
            ' is reported and both are kept.
            statictotal = statictotal - statictot3
            statictotal = statictotal - statictotaltax2

            ' For an old invoice this whole block is skipped, so the fixed fee, MST and MET fields
            ' keep whatever they already hold.
            If fb_IsoldInv = False Then

                fd_fixedfeeamount = CDec(0.0)
                If fb_isfixedfee = True Then

                    If fb_Expensepartofcontract = True Then
                        ' With expenses part of the contract, the fee base includes expense
                        ' amounts and their tax. Example: service 1,000, service tax 50, 10
                        ' percent gives a fee of 105.
                        fd_fixedfeeamount = CDec((statictot4 + statictot3 + statictot2 + statictotaltax2) * CDbl(fd_fixedfeepercent) / 100)
                    Else
                        fd_fixedfeeamount = CDec((statictot4 + statictot3) * CDbl(fd_fixedfeepercent) / 100)
                    End If

                    ' A max of 0 means no cap. Otherwise the fee is limited to what remains under
                    ' the max. Example: max 500 with 450 already billed gives 50.
                    If fd_Maxfixedfee <> CDec(0) Then
                        If fd_fixedfeeamount > fd_Maxfixedfee - fd_fixedfeeTillDate Then
                            fd_fixedfeeamount = fd_Maxfixedfee - fd_fixedfeeTillDate
                        End If

                    End If

                    ' The fee joins the service base here, so the service tax below is charged on
                    ' it too.
                    statictot4 = statictot4 + CDbl(fd_fixedfeeamount)
                    txtFixedFee.Text = FormatCurrency(fd_fixedfeeamount, gs_DecimalPlacesForAmounts)

                ElseIf fb_isfixedfee = False Then

                End If
                Dim msalias As Object

                ' A value of -1 (True in VB) means the discount is taken off the taxable base
                ' before tax; a blank value is read as 0.
                msalias = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, "")
                If msalias = "" Then
                    msalias = 0
                End If

                ' A blank discount becomes 0 so the CDbl calls below do not throw.
                If mskDisc.Text.Trim = "" Then
                    mskDisc.Text = 0
                End If

                ' In edit mode the project rates are not reread and MST and MET are not
                ' recomputed, so the stored tax amounts stay as entered.
                If ViewState("EditModeMI") <> True Then
                    Dim act As String
                    Dim strQueryStringAct As String
                    ' Single quotes in the project ID are doubled so the value stays inside the
                    ' SQL literal. An empty result leaves the MST field unchanged.
                    strQueryStringAct = "SELECT MainServiceTax FROM Project WHERE ProjectID='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "'"
                    act = gf_ExecuteQueryScalar(strQueryStringAct, CType(Session("cnGlobal"), OleDbConnection))
                    If act <> "" Then
                        MST = CDec(act)
                    End If

                    strQueryStringAct = "SELECT MainExpenseTax FROM Project WHERE ProjectID='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "'"
                    act = gf_ExecuteQueryScalar(strQueryStringAct, CType(Session("cnGlobal"), OleDbConnection))
                    If act <> "" Then
                        MET = CDec(act)

                    End If


                    ' The service tax is recomputed only while ViewState("fb_MSTEdit") is False;
                    ' otherwise the typed value stays.
                    If ViewState("fb_MSTEdit") = False Then
                        If CInt(fb_ExcludeServiceLineTaxes) = CInt(True) Then
                            If msalias = -1 Then
                                ' Example: base 1,000, discount 100 and MST 8 give 72. A discount
                                ' at or above the base gives 0.
                                If statictot4 > CDbl(mskDisc.Text) Then
                                    txtMST.Text = FormatNumber(((statictot4 - CDbl(mskDisc.Text)) * CDbl(MST) / 100), gs_DecimalPlacesForAmounts)
                                Else
                                    txtMST.Text = 0
                                End If
                            Else
                                txtMST.Text = FormatNumber(CDbl(((statictot4) * CDbl(MST)) / 100), gs_DecimalPlacesForAmounts)
                            End If
                        Else
                            If msalias = -1 Then
                                If statictot4 + statictot3 > CDbl(mskDisc.Text) Then
                                    txtMST.Text = FormatNumber(((statictot4 + statictot3 - CDbl(mskDisc.Text)) * CDbl(MST) / 100), gs_DecimalPlacesForAmounts)
                                Else
                                    txtMST.Text = 0
                                End If
                            Else
                                txtMST.Text = FormatNumber(CDbl((statictot4 + statictot3) * CDbl(MST) / 100), gs_DecimalPlacesForAmounts)
                            End If
                        End If
                    End If


                    If ViewState("fb_METEdit") = False Then
                        ' When the discount comes before tax and exceeds the service base, the
                        ' leftover discount reduces the expense base, never below 0. Example:
                        ' service 100, expense 500, discount 150 and MET 10 give 45.
                        If CInt(fb_ExcludeExpenseLineTaxes) = CInt(True) Then
                            If msalias = -1 Then
                                If statictot4 > CDbl(mskDisc.Text) Then
                                    txtMET.Text = FormatNumber(((statictot2) * CDbl(MET) / 100), gs_DecimalPlacesForAmounts)
                                Else
                                    txtMET.Text = FormatNumber(Math.Max(0.0, (statictot4 + statictot2 - CDbl(mskDisc.Text)) * CDbl(MET) / 100), gs_DecimalPlacesForAmounts)
                                End If
                            Else
                                txtMET.Text = statictot2 * CDbl(MET) / 100
                            End If
                        Else
                            If msalias = -1 Then
                                If statictot4 + statictot3 > CDbl(mskDisc.Text) Then
                                    txtMET.Text = FormatNumber(((statictot2 + statictotaltax2) * CDbl(MET) / 100), gs_DecimalPlacesForAmounts)
                                Else
                                    txtMET.Text = FormatNumber(Math.Max(0.0, (statictot4 + statictot3 + statictot2 + statictotaltax2 - CDbl(mskDisc.Text)) * CDbl(MET) / 100), gs_DecimalPlacesForAmounts)
                                End If
                            Else
                                txtMET.Text = FormatNumber(CDbl(((statictot2 + statictotaltax2) * CDbl(MET) / 100)), gs_DecimalPlacesForAmounts)
                            End If
                        End If

                    End If

                End If


                ' The ceilings have their own Try block, so a failed settings read is reported and
                ' the totals below are still set.
                Try


                    'Service Tax Ceiling
                    msalias = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTCEILING", "0", False, "")
                    If msalias = "" Then
                        msalias = 0
                    End If
                    ' A ceiling of 0 means none. Example: computed MST 120 with ceiling 100
                    ' becomes 100.
                    If msalias <> 0 Then
                        If CDbl(txtMST.Text) > msalias Then
                            txtMST.Text = msalias
                        End If
                    End If
                    'Expense Tax Ceiling
                    msalias = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METCEILING", "0", False, "")
                    If msalias = "" Then
                        msalias = 0
                    End If
                    If msalias <> 0 Then
                        If CDbl(txtMET.Text) > msalias Then
                            txtMET.Text = msalias
                        End If
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                End Try

            End If

            ' The tax total is the two line-tax sums, and putting them back into statictotal
            ' restores the line totals taken apart above.
            statictotaltax = statictot3 + statictotaltax2
            statictotal = statictotal + statictotaltax
            Me.txtServiceAmt.Text = FormatCurrency(CStr(CDec(statictot4)), gs_DecimalPlacesForAmounts)
            Me.txtServiceTaxAmt.Text = FormatCurrency(CStr(CDec(statictot3)), gs_DecimalPlacesForAmounts)
            Me.txtExpAmt.Text = FormatCurrency(CStr(CDec(statictot2)), gs_DecimalPlacesForAmounts)
            Me.txtExpTaxAmt.Text = FormatCurrency(CStr(CDec(statictotaltax2)), gs_DecimalPlacesForAmounts)
            Me.lblsubtotal.Text = FormatCurrency(CDbl(k), gs_DecimalPlacesForAmounts)
            Me.lblTaxTot.Text = FormatCurrency(statictotaltax, gs_DecimalPlacesForAmounts)

            ' Each blank field becomes 0 before formatting, so the CDbl reads of these controls
            ' further down get a number.
            If mskMisc.Text.Trim = "" Then
                mskMisc.Text = 0
            End If
            mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)

            If Me.mskDisc.Text.Trim = "" Then
                Me.mskDisc.Text = 0
            End If
            mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)

            If Me.mskRetainer.Text.Trim = "" Then
                Me.mskRetainer.Text = 0
            End If
            mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)

            If Me.txtRetainage.Text.Trim = "" Then
                Me.txtRetainage.Text = 0
            End If
            txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)

            If Me.mskPaidToday.Text.Trim = "" Then
                Me.mskPaidToday.Text = 0
            End If
            mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, gs_DecimalPlacesForAmounts)

            If Me.txtClientRetainer.Text.Trim = "" Then
                Me.txtClientRetainer.Text = 0
            End If
            txtClientRetainer.Text = FormatCurrency(txtClientRetainer.Text, gs_DecimalPlacesForAmounts)

            If Me.txtRetAva.Text.Trim = "" Then
                Me.txtRetAva.Text = 0
            End If
            txtRetAva.Text = FormatCurrency(txtRetAva.Text, gs_DecimalPlacesForAmounts)

            If Me.mskMisc.Text.Trim = "" Then
                Me.mskMisc.Text = 0
            End If
            mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)

            If Me.mskDisc.Text.Trim = "" Then
                Me.mskDisc.Text = 0
            End If
            mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)

            If Me.txtFixedFee.Text.Trim = "" Then
                Me.txtFixedFee.Text = 0
            End If
            ' When this setting is true and a project is chosen, available retainer funds are
            ' applied to the invoice automatically.
            Dim os As Object = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, "")

            If os = True And Me.txtProjectID.Text.Trim <> "" Then

                ' The retainer value from before the auto-apply is kept in fs_GotFocusAmt.
                fs_GotFocusAmt = mskRetainer.Text

                ' If client retainer plus available retainer covers the whole invoice, the
                ' retainer is set to that amount and the total drops to 0. Otherwise, outside edit
                ' mode, all available funds are used. Example: 300 available against 1,000 gives a
                ' retainer of 300 and a total of 700.
                If CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text) >= statictotal + CDbl(mskMisc.Text) + CDbl(txtMST.Text) + CDbl(txtMET.Text) + CDbl(txtFixedFee.Text) - CDbl(mskDisc.Text) Then

                    mskRetainer.Text = FormatCurrency((statictotal + CDbl(mskMisc.Text) + CDbl(txtMST.Text) + CDbl(txtMET.Text) + CDbl(txtFixedFee.Text) - CDbl(mskDisc.Text)), gs_DecimalPlacesForAmounts)

                ElseIf ViewState("EditModeMI") <> True Then
                    mskRetainer.Text = FormatCurrency((CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text)), gs_DecimalPlacesForAmounts)

                End If

            End If
            ' The total subtracts the retainer and adds misc, fixed fee and both project taxes. It
            ' uses the session's decimal places rather than gs_DecimalPlacesForAmounts.
            Me.lblTotal.Text = FormatCurrency(statictotal + CDbl(mskMisc.Text) - CDbl(mskDisc.Text) - CDbl(mskRetainer.Text) + CDbl(txtFixedFee.Text) + CDbl(txtMET.Text) + CDbl(txtMST.Text), CInt(Session("DecimalPlacesForAmounts")))
            txtMST.Text = FormatCurrency(CDbl(txtMST.Text), CInt(Session("DecimalPlacesForAmounts")))
            txtMET.Text = FormatCurrency(CDbl(txtMET.Text), CInt(Session("DecimalPlacesForAmounts")))
            txtFixedFee.Text = FormatCurrency(CDbl(txtFixedFee.Text), CInt(Session("DecimalPlacesForAmounts")))

            If ViewState("EditModeMI") <> True Then
                ' This first call runs once lblTotal is set, before retainage is recomputed.
                fp_RecalcAmountDue("None")
            End If

            If txtProjectID.Text.Trim <> "" Then


                Dim rows As DataRow()

                ' Retainage settings come from the session's project table. If the project is not
                ' listed there, txtRetainage keeps its current value.
                rows = DirectCast(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(Trim(txtProjectID.Text), "'", "''") & "'")

                Dim RetainagePercent As String
                Dim RetMaxRetAmt As String
                Dim RetAmt As String
                Dim decRetAmt As Decimal

                If rows.Length > 0 Then
                    ' This is the retainage already recorded on all of this project's invoices. A
                    ' blank result is read as 0.
                    RetAmt = gf_ExecuteQueryScalar("SELECT Sum(TransactionTable.RetainageAmount) FROM TransactionTable WHERE ProjectID='" + Replace(Me.txtProjectID.Text.Trim, "'", "''") + "'", CType(Session("cnGlobal"), OleDbConnection))
                    RetainagePercent = rows(0)("RetainagePercent")
                    RetMaxRetAmt = rows(0)("MaxRetainageAmt")
                    If RetMaxRetAmt.Trim = "" Then
                        RetMaxRetAmt = "0"
                    End If
                    If RetAmt.Trim = "" Then
                        RetAmt = "0"
                    End If
                    ' A stored invoice that is open has its own retainage in that sum: it is taken
                    ' out, so only the project's other invoices count as held.
                    Dim loOwnRet As Object = fp_RunWithParameters(True, Nothing, "SELECT SUM(RetainageAmount) FROM TransactionTable WHERE ProjectID = ? AND TransactionInvNum = ?", Me.txtProjectID.Text.Trim, Me.txtInv.Text.Trim)
                    If loOwnRet IsNot Nothing AndAlso Not IsDBNull(loOwnRet) Then RetAmt = CDec(RetAmt) - CDec(loOwnRet)
                    If RetainagePercent.Trim = "" Then
                        RetainagePercent = "0"
                    End If
                    ' lblTotal is currency text that is converted on multiplication. Example: 5
                    ' percent of 2,000 gives retainage of 100.
                    decRetAmt = Decimal.Parse(CDbl(Decimal.Parse(RetainagePercent, System.Globalization.NumberStyles.Currency) / 100) * lblTotal.Text, System.Globalization.NumberStyles.Currency)

                    ' A max of 0 means uncapped. When held plus this invoice's retainage passes the
                    ' max, retainage is the max less the RetainageAmount already held on this
                    ' project's other invoices, never below 0. Example: max 1,000, held 900, so 100.
                    If Decimal.Parse(RetMaxRetAmt, System.Globalization.NumberStyles.Currency) = 0 OrElse decRetAmt + Decimal.Parse(RetAmt, System.Globalization.NumberStyles.Currency) <= Decimal.Parse(RetMaxRetAmt, System.Globalization.NumberStyles.Currency) Then

                        txtRetainage.Text = FormatCurrency(decRetAmt, gs_DecimalPlacesForAmounts)
                    Else
                        txtRetainage.Text = FormatCurrency(Math.Max(0D, CDec(RetMaxRetAmt) - CDec(RetAmt)), gs_DecimalPlacesForAmounts)

                    End If
                End If
            End If

            ' Blank retainage becomes 0 so the balance below can be computed.
            If txtRetainage.Text.Trim = "" Then
                Me.txtRetainage.Text = 0
            End If
            txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)


            If ViewState("EditModeMI") <> True Then
                ' The call runs again here because retainage may have changed since the first
                ' call.
                fp_RecalcAmountDue("None")
            End If

            ' Example: a total of 2,000, 500 paid today and retainage of 100 leave a balance due
            ' of 1,400.
            lblBalDue.Text = FormatCurrency(CDbl(lblTotal.Text) - CDbl(mskPaidToday.Text) - CDbl(txtRetainage.Text), CInt(Session("DecimalPlacesForAmounts")))

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
End Class
