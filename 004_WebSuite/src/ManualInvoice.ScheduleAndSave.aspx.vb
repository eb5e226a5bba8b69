' Builds a one-line invoice from a billing schedule row, saves and processes manual invoices from
' a confirmation panel, adds grid lines, and rebalances the displayed totals when either of two
' amount boxes changes. Invoice lines live in the session DataTable "MInvmyTable" and schedules in
' "MInvdtBS", and the first line is also copied into per-row arrays (fs_MIAmt, fd_MITax and
' others) under the same row index. fp_GeneralSave is the shared step before processing or adding
' a row: it recalculates row and array totals, then rebinds the grid. The Yes and No buttons
' either print or save and process, depending on the "ProcessAndPreview" ViewState flag, and both
' end by re-enabling the page.
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class ManualInvoice
    Inherits BasePage

    ''' <summary>
    ''' Replaces all invoice lines with a single "Services" line taken from the schedule row whose
    ''' BSDBillNum matches BSID. It can then add time and expense lines and set the retainer, and it
    ''' finishes by recalculating totals and redrawing the grid.
    ''' </summary>
    Private Sub CreateInvoiceFromBS(ByVal BSID As String, ByVal ProjectID As String)
        Dim sSql As String
        Dim sBuildDateFrom As String
        Dim sBuildDateTo As String
        Dim AmtDue As Double
        Dim FinalAmtToTaxPercentage As Double
        Dim mainTaxpercent As Double
        Dim sAcctIDs As DataTable
        Dim dRowManInv As DataRow
        Dim iBSExpFlag As Short
        Dim iBSExtraFlag As Short

        Try

            ' The time and expense markers start at 0 and are set to -1 below only when their
            ' processing steps run.
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = -1

            ' Each date box is parsed with CDate, rebuilt from its day, month and year parts, and
            ' then converted to the US form used by the period processing calls.
            sBuildDateFrom = gf_ConvertDateToString(CStr(CDate(txtBuildDateFrom.Text).Day), CStr(CDate(txtBuildDateFrom.Text).Month), CStr(CDate(txtBuildDateFrom.Text).Year))
            sBuildDateTo = gf_ConvertDateToString(CStr(CDate(txtBuildDateTo.Text).Day), CStr(CDate(txtBuildDateTo.Text).Month), CStr(CDate(txtBuildDateTo.Text).Year))
            sBuildDateFrom = MakeUSDATE(CDate(sBuildDateFrom), False)
            sBuildDateTo = MakeUSDATE(CDate(sBuildDateTo), False)

            ' The time and expense steps are skipped only when fb_IsTEELEdited is set, and the
            ' next line clears it, so the skip applies to this one call.
            If Not fb_IsTEELEdited Then
                fp_ProcessTEELforN()
                fi_CurrTEProcessed = -1
                fp_CurrTEProcessedForL(sBuildDateFrom, sBuildDateTo)
                fi_CurrExpProcessed = -1
                fp_CurrExpProcessedForL(sBuildDateFrom, sBuildDateTo)
            End If
            fb_IsTEELEdited = False

            ' Single quotes in the project ID are doubled so they stay inside the SQL literal. A
            ' blank result leaves mainTaxpercent at 0.
            sSql = "SELECT MainServiceTax FROM Project WHERE ProjectID='" & ProjectID.Trim.Replace("'", "''") & "'"
            Dim strRetVal As String = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            If strRetVal <> "" Then
                mainTaxpercent = CDbl(strRetVal)
            End If


            Dim iRect As Integer = 0
            dtBS.Clear()
            dtBS = CType(Session("MInvdtBS"), DataTable)
            Dim drBS As DataRow()
            ' Only the first matching schedule row, drBS(0), is read from here on.
            drBS = dtBS.Select("BSDBillNum='" & BSID.Trim & "'")

            ' Concatenating with "" turns DBNull into "", so a missing amount or retainer value
            ' becomes "0".
            Dim _strBSDAmount As String = IIf(drBS(0)("BSDAmount") & "" = "", "0", drBS(0)("BSDAmount"))
            Dim _strBSDRetainerAppliedAmt As String = IIf(drBS(0)("BSDRetainerAppliedAmt") & "" = "", "0", drBS(0)("BSDRetainerAppliedAmt"))

            ' Notes are copied into the memo only when BSShowNotesonInv holds -1, the numeric form
            ' of True.
            If Not IsDBNull(drBS(0)("BSShowNotesonInv")) Then
                If drBS(0)("BSShowNotesonInv") = -1 Then
                    If Not IsDBNull(drBS(0)("BSDNotes")) Then
                        txtMemo.Text = CType(drBS(0)("BSDNotes"), String)
                    End If
                End If
            End If

            ' When BSDInclExp is DBNull the flag keeps its default of 0, which makes the expense
            ' grid load further down. The same holds for BSDInclExtra.
            If Not IsDBNull(drBS(0)("BSDInclExp")) Then
                iBSExpFlag = drBS(0)("BSDInclExp")
            End If


            If Not IsDBNull(drBS(0)("BSDInclExtra")) Then
                iBSExtraFlag = drBS(0)("BSDInclExtra")
            End If

            AmtDue = CDbl(_strBSDAmount)
            FinalAmtToTaxPercentage = 0.0
            Dim FinalTaxAmt As Double = 0.0

            Dim FinalAmtToTax As Double = mainTaxpercent

            FinalAmtToTax = ((AmtDue + FinalTaxAmt) * FinalAmtToTax) / 100

            ' The zero check avoids dividing by zero. Because FinalTaxAmt is 0.0 here, the
            ' percentage works out to 0 for any amount.
            If AmtDue = 0 Then
                FinalAmtToTaxPercentage = 0.0
            Else
                FinalAmtToTaxPercentage = FinalTaxAmt / AmtDue * 100
            End If

            ' FormatNumber returns a string rounded to Session("No_Decimals") places, which is
            ' stored back as a Double. For example, 1234.567 with 2 places becomes 1234.57.
            AmtDue = FormatNumber(AmtDue, CInt(Session("No_Decimals")), , , )
            FinalTaxAmt = FormatNumber(FinalTaxAmt, CInt(Session("No_Decimals")), , , )

            ' f_dtManInv refers to the session table itself, so clearing it here drops every
            ' existing line before the schedule line is added.
            f_dtManInv = CType(Session("MInvmyTable"), DataTable)
            f_dtManInv.Clear()

            dRowManInv = f_dtManInv.NewRow

            dRowManInv.Item("Description") = "Services"
            ' OrElse stops at DBNull, so the comparison with "0" only ever sees a real value.
            ' fb_ExpFlag(0) mirrors the flag for row 0.
            If IsDBNull(drBS(0)("BSDInclExp")) OrElse drBS(0)("BSDInclExp") = "0" Then
                dRowManInv.Item("ExpFlag") = False
                fb_ExpFlag(0) = False
            Else
                dRowManInv.Item("ExpFlag") = True
                fb_ExpFlag(0) = True
            End If


            dRowManInv.Item("Amount") = AmtDue
            dRowManInv.Item("PercentComplete") = DBNull.Value

            dRowManInv.Item("Taxpercent") = FinalAmtToTaxPercentage
            dRowManInv.Item("TaxAmt") = FinalTaxAmt

            ' Rate equals the amount and units are 1, so rate × units reproduces the line amount.
            dRowManInv.Item("ItemRate") = AmtDue
            dRowManInv.Item("ItemUnits") = 1
            dRowManInv.Item("TotalAmt") = AmtDue + FinalTaxAmt
            dRowManInv.Item("ArrayNum") = iRect
            dRowManInv.Item("ManInvItemID") = DBNull.Value
            dRowManInv.Item("ManInvItemType") = DBNull.Value

            ' The project's accounts are copied only when exactly one project row is returned.
            sAcctIDs = gf_GetDataTable2(Session("cnGlobal"), "SELECT IncomeAccountID, ExpenseAccountID, ClassID FROM Project WHERE ProjectID='" & ProjectID.Trim.Replace("'", "''") & "'", True)
            If Not sAcctIDs Is Nothing Then
                If sAcctIDs.Rows.Count = 1 Then
                    dRowManInv.Item("IncomeAccountID") = sAcctIDs.Rows(0)("IncomeAccountID")
                    dRowManInv.Item("ExpenseAccountID") = sAcctIDs.Rows(0)("ExpenseAccountID")
                    If Not sAcctIDs.Rows(0)("ClassID") Is Nothing Then
                        dRowManInv.Item("ClassID") = sAcctIDs.Rows(0)("ClassID")
                    End If
                End If
            End If


            f_dtManInv.Rows.Add(dRowManInv)

            ' These arrays mirror the row just added, at index 0, with its full amount as the
            ' percent-complete total.
            fs_MIDescription(iRect) = "Services"
            fs_MIAmt(iRect) = AmtDue
            fs_PercentComplete(iRect) = ""
            fd_MITax(iRect) = FinalAmtToTaxPercentage
            fd_MITaxAmt(iRect) = FinalTaxAmt
            fd_MITot(iRect) = AmtDue + FinalTaxAmt
            fd_MIPercentCompleteToTal(iRect) = AmtDue
            iRect = iRect + 1

            ' Both counters become 1, the number of lines written so far.
            fi_RowNum = iRect
            fi_LastRowNum = fi_RowNum

            ' A flag of 0, which includes a DBNull column, loads the time grid; iBSExpFlag
            ' controls the expense grid the same way.
            If iBSExtraFlag = 0 Then
                fp_PopupateGridTE(True)
            End If

            If iBSExpFlag = 0 Then
                fp_PopupateGridEL(True)
            End If

            ' The applied retainer is capped at the available amount. With 500 applied and 300
            ' available the box shows 300, with 200 applied it shows 200, and 0 or less gives 0.
            If CDbl(_strBSDRetainerAppliedAmt) > 0 Then
                If CDbl(_strBSDRetainerAppliedAmt) > CDbl(txtRetAva.Text) Then
                    mskRetainer.Text = txtRetAva.Text
                Else
                    mskRetainer.Text = _strBSDRetainerAppliedAmt
                End If
            Else
                mskRetainer.Text = 0
            End If

            ' Array totals are recalculated first, then project details are loaded, and only then
            ' is the grid repopulated.
            fp_CalcArrayTotsLoop()
            fs_getSelProjectDetail(False)
            fp_PopulateManualInvoiceGrid(0, False)
        Catch ex As Exception
        Finally
            dRowManInv = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Processing is refused with a client alert when no project is entered. The true passed to
    ''' ff_process matches the Yes path.
    ''' </summary>
    Private Sub fp_SaveAndProcessInvoice()
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an " & Session("Invoice_CustomLabel") & ".'); </script>")
            Exit Sub
        End If

        ' The totals are worked out again from the lines just read, so the invoice is saved with
        ' the total of the lines it is saved with.
        fp_GeneralSave()

        ' On success Response.Redirect ends the current response and reloads the page from
        ' scratch.
        If ff_process(True) = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & Session("Invoice_CustomLabel") & " was Successfully Processed.'); </script>")
            Response.Redirect("ManualInvoice.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Runs from the confirmation panel. If ViewState "ProcessAndPreview" is True it prints,
    ''' otherwise it saves and processes; either way it passes True, and it always re-enables the
    ''' page afterwards.
    ''' </summary>
    Protected Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click

        If Not Me.ViewState("ProcessAndPreview") Is Nothing AndAlso Me.ViewState("ProcessAndPreview") = True Then
            fp_PrintManualInv("Print", True)
        Else
            fp_SaveAndProcessInvoice()
        End If
        DiablePageControls(True)
    End Sub

    ''' <summary>
    ''' Mirrors the Yes button but passes False, checks the project itself and does the save and
    ''' process inline.
    ''' </summary>
    Protected Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.'); </script>")
        ElseIf Not Me.ViewState("ProcessAndPreview") Is Nothing AndAlso Me.ViewState("ProcessAndPreview") = True Then
            fp_PrintManualInv("Print", False)
        Else
            fp_GeneralSave()
            If ff_process(False) = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & Session("Invoice_CustomLabel") & " was Successfully Processed.'); </script>")
                Response.Redirect("ManualInvoice.aspx")
            End If
        End If

        DiablePageControls(True)
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DiablePageControls(True)
    End Sub

    ''' <summary>
    ''' One flag drives both states. True enables the panels and grid and hides the confirmation
    ''' panel, while False disables them and shows the panel.
    ''' </summary>
    Private Sub DiablePageControls(ByVal EnableDisable As Boolean)
        Panel1.Enabled = EnableDisable
        pnlBottom.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        pnlMain.Enabled = EnableDisable
        conformationPanel.Visible = Not EnableDisable
    End Sub

    ''' <summary>
    ''' ReturnURL is cleared before the project filter window opens, and that window targets
    ''' txtProjectID.
    ''' </summary>
    Protected Sub lnkProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("PROJECT", Page, "txtProjectID")
    End Sub

    Protected Sub lnkMemorize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click
        Dim link As String
        ' Passes the selected invoice's ID and number, the displayed total and CalledFrom=MI to
        ' the memorized invoice page.
        link = "TransactionID=" & ddInvNum.SelectedItem.Value & "&TransactionInvNum=" & (ddInvNum.SelectedItem.Text) & "&TransactionInvBillAmt=" & (lblTotal.Text) & "&CalledFrom=" & ("MI")
        Response.Redirect("MemorizedInvoicesMain.aspx?" & link)
    End Sub

    ''' <summary>
    ''' Swaps the old amount out of both totals and the new one in. For example, a total of 1000,
    ''' fs_GotFocusAmt of 50 and a new entry of 80 give a total of 1030, and the balance due shifts
    ''' by the same +30. Non-numeric input is treated as 0.
    ''' </summary>
    Protected Sub txtMST_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMST.TextChanged
        Dim l_sDueAfterRetTemp As String
        Dim l_sBalDueTemp As String
        Dim lsRetainer As String
        Try
            If txtMST.Text <> "" Then
                txtMST.Text = txtMST.Text.Replace("$", "")
                If Not IsNumeric(txtMST.Text) Then
                    txtMST.Text = "0"
                End If
            End If

            ' Appending "" turns Nothing into "", so the check that follows can default it to "0".
            fs_GotFocusAmt &= ""
            If fs_GotFocusAmt = "" Then fs_GotFocusAmt = "0"
            If lblTotal.Text = "" Then lblTotal.Text = FormatCurrency("0", Session("DecimalPlacesForAmounts"))

            l_sDueAfterRetTemp = CDbl(lblTotal.Text) - CDbl(fs_GotFocusAmt)
            If lblBalDue.Text = "" Then lblBalDue.Text = 0
            l_sBalDueTemp = CDbl(lblBalDue.Text) - CDbl(fs_GotFocusAmt)

            lsRetainer = Trim(txtMST.Text) & ""
            If lsRetainer = "" Then lsRetainer = "0"

            l_sDueAfterRetTemp = CDbl(l_sDueAfterRetTemp) + CDbl(lsRetainer)
            l_sBalDueTemp = CDbl(l_sBalDueTemp) + CDbl(lsRetainer)

            lblTotal.Text = FormatCurrency(l_sDueAfterRetTemp, gs_DecimalPlacesForAmounts)
            lblBalDue.Text = FormatCurrency(l_sBalDueTemp, gs_DecimalPlacesForAmounts)

            If txtMST.Text = "" Then
                txtMST.Text = 0
            End If
            txtMST.Text = FormatCurrency(txtMST.Text, gs_DecimalPlacesForAmounts)

            If txtProjectID.Text <> "" Then
                fp_ShowAvailableRetainer()
            End If

            ' The edit flag is set only when the new value differs from fs_GotFocusAmt.
            If CDbl(fs_GotFocusAmt) <> CDbl(txtMST.Text) Then
                Me.ViewState("fb_MSTEdit") = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same rebalancing as txtMST_TextChanged, except the new value is not trimmed and is rounded
    ''' with FormatNumber before it is added. This one sets the "fb_METEdit" flag.
    ''' </summary>
    Protected Sub txtMET_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMET.TextChanged
        Dim l_sDueAfterRetTemp As String
        Dim l_sBalDueTemp As String
        Dim lsRetainer As String
        Try
            If txtMET.Text <> "" Then
                txtMET.Text = txtMET.Text.Replace("$", "")
                If Not IsNumeric(txtMET.Text) Then
                    txtMET.Text = "0"
                End If
            End If

            fs_GotFocusAmt &= ""
            If fs_GotFocusAmt = "" Then fs_GotFocusAmt = "0"
            If lblTotal.Text = "" Then lblTotal.Text = FormatCurrency("0", Session("DecimalPlacesForAmounts"))

            l_sDueAfterRetTemp = CDbl(lblTotal.Text) - CDbl(fs_GotFocusAmt)
            If lblBalDue.Text = "" Then lblBalDue.Text = 0
            l_sBalDueTemp = CDbl(lblBalDue.Text) - CDbl(fs_GotFocusAmt)

            lsRetainer = txtMET.Text & ""
            If lsRetainer = "" Then lsRetainer = "0"
            ' Rounds to gs_DecimalPlacesForAmounts places, so 12.3 with 2 places becomes "12.30"
            ' before it is added.
            lsRetainer = FormatNumber(lsRetainer, gs_DecimalPlacesForAmounts)

            l_sDueAfterRetTemp = CDbl(l_sDueAfterRetTemp) + CDbl(lsRetainer)
            l_sBalDueTemp = CDbl(l_sBalDueTemp) + CDbl(lsRetainer)

            lblTotal.Text = FormatCurrency(l_sDueAfterRetTemp, gs_DecimalPlacesForAmounts)
            lblBalDue.Text = FormatCurrency(l_sBalDueTemp, gs_DecimalPlacesForAmounts)

            If txtMET.Text = "" Then
                txtMET.Text = 0
            End If
            txtMET.Text = FormatCurrency(txtMET.Text, gs_DecimalPlacesForAmounts)

            If txtProjectID.Text <> "" Then
                fp_ShowAvailableRetainer()
            End If

            If CDbl(fs_GotFocusAmt) <> CDbl(txtMET.Text) Then
                Me.ViewState("fb_METEdit") = True
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves and recalculates the current lines before a blank line is appended, unless the
    ''' postback argument is "DontAddRow".
    ''' </summary>
    Private Sub fp_AddNewRow()
        fp_GeneralSave()

        If Request(postEventArgumentID).ToString <> "DontAddRow" Then
            Dim dr As DataRow
            dr = CType(Session("MInvmyTable"), DataTable).NewRow()
            ' Column 6 gets the row count before the add, so a table with three rows gives the new
            ' row 3.
            dr.Item(6) = CType(Session("MInvmyTable"), DataTable).Rows.Count
            dr.Item(7) = "False"
            CType(Session("MInvmyTable"), DataTable).Rows.Add(dr)
        End If
        Session("MInvmyTable") = CType(Session("MInvmyTable"), DataTable)
        grdManualInv.DataSource = CType(Session("MInvmyTable"), DataTable)
        grdManualInv.DataBind()

        ' A missing ViewState value compares as False, so the flag is set only when EditModeMI is
        ' True.
        If Me.ViewState("EditModeMI") <> False Then
            Me.ViewState("ADDLineItemINEditMode") = True
        End If

    End Sub
    Protected Sub lnkAddItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddItem.Click
        fp_AddNewRow()
    End Sub

    ''' <summary>
    ''' Both branches recalculate the rows and then redraw the grid with no row in edit mode.
    ''' Outside edit mode, project details load first and the array totals can be skipped. In edit
    ''' mode, the row totals run with True, the array totals always run, and project details load
    ''' afterwards.
    ''' </summary>
    Protected Sub fp_GeneralSave(Optional ByVal pSkipCalcTotals As Boolean = False)
        f_dtManInv = CType(Session("MInvmyTable"), DataTable)
        Dim price As Double = 0

        ' A missing EditModeMI is not True, so it takes the non-edit branch.
        If Me.ViewState("EditModeMI") <> True Then
            fs_getSelProjectDetail(False)


            fp_CalcRowTot(False)
            grdManualInv.Columns(1).Visible = True
            If Not pSkipCalcTotals Then
                fp_CalcArrayTotsLoop()

            End If
        Else
            fp_CalcRowTot(True)
            fp_CalcArrayTotsLoop()

            fs_getSelProjectDetail(False)
            grdManualInv.Columns(1).Visible = True

        End If


        grdManualInv.EditItemIndex = -1
        fp_PopulateManualInvoiceGrid(0, False)
    End Sub
End Class
