Partial Public Class ManualInvoice
    Inherits BasePage


#Region " Load Old Invoice "
    ''' <summary>
    ''' Loads a saved manual invoice into the page: its detail lines go into the parallel per-line
    ''' arrays and into the grid table kept in Session("MInvdtInvoice")'s sibling
    ''' Session("MInvmyTable"), then the header fields and client come from the TransactionTable
    ''' row. ddPrevInvoice_SelectedIndexChanged calls it with the TransactionID it finds for the
    ''' chosen invoice number. Any error stops the load and shows one generic alert, so lines and
    ''' header may be left partly filled.
    ''' </summary>
    Private Sub fp_GetOldInv(ByVal TransactionID As System.Guid)

        Dim dtInv As New DataTable("Trans")
        Dim dr As IDataReader = Nothing
        Dim sSQL, sClass As String
        Dim i, iCount As Integer
        Dim drManInv As DataRow
        Dim drRows As DataRow()
        Dim drRow As DataRow

        Try
            ' Reads every manual-invoice transaction (TransactionManInv = -1) joined to its detail
            ' lines. The filter by TransactionID is applied afterwards, in memory.
            sSQL = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionInvNum, "
            sSQL += "TransactionTable.InvoiceDate, TransactionTable.ProjectID,TransactionTable.TransactionManInv, "
            sSQL += "TransactionTable.TransactionManInvMiscAmt, TransactionTable.TransactionManInvPaidToday, "
            sSQL += "TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvDiscount, ManInvDetail.ManInvDetailDesc, "
            sSQL += "ManInvDetail.ManInvDetailAmt, ManInvDetail.PercentComplete, ManInvDetail.ManInvDetailTaxPerc, "
            sSQL += "ManInvDetail.ManInvDetailTaxAmt, ManInvDetail.ManInvDetailTot, ManInvDetail.ManInvItemID, ManInvDetail.ManInvItemType,ItemUnits,ItemRate,ManInvDetail.IncomeAccountID,ExpenseAccountID, "
            sSQL += "TransactionInvDateFrom,TransactionInvDateTo,"
            sSQL += "TransactionTable.FixedFee,TransactionTable.MainserviceTaxamt,TransactionTable.MainexpenseTaxamt, "
            sSQL += "TransactionTable.ServiceAmt, TransactionTable.ServiceTaxAmt, TransactionTable.ExpAmt, TransactionTable.ExpTaxAmt, "
            sSQL += "ManInvDetail.ClassID,"
            sSQL += "ManInvDetail.ExpFlag, ManInvDetail.ManInvLineNum, TransactionTable.TransactionMemo "
            sSQL += "FROM TransactionTable INNER JOIN ManInvDetail ON TransactionTable.TransactionID = ManInvDetail.TransactionID "
            sSQL += "WHERE (TransactionTable.TransactionManInv= -1) ;"
            dtInv.Clear()
            dtInv.Load(gf_ExecuteReader(sSQL, Session("cnGlobal")))
            ' Keeps only the requested transaction, ordered by ManInvLineNum, so array index i
            ' follows the saved line order. With no match the array is empty: the loop is skipped
            ' and the grid is cleared.
            drRows = dtInv.Select("TransactionID = '" & TransactionID.ToString & "'", "ManInvLineNum ASC")

            If drRows.Length > 0 Then
                ' The closing-date check runs only when both the invoice date and
                ' Session("gs_ClosingDate") are non-empty. Because the test is <=, an invoice
                ' dated exactly on the closing date is also locked.
                If drRows(0)("InvoiceDate").ToString() <> "" Then
                    If Session("gs_ClosingDate").ToString.Trim <> "" Then

                        If CDate(drRows(0)("InvoiceDate").ToString()) <= CDate(Session("gs_ClosingDate")) Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & Session("Invoice_CustomLabel") & "with date prior to the closing date cannot be updated.'); </script>")
                            ' Locks the page for a closed period. Loading still continues, so the
                            ' invoice is shown read-only.
                            DisableManualInvoice(False)
                        End If
                    End If
                End If

            End If

            fp_ResetGlobalVariables(False)

            ' Reuses the grid table held in Session("MInvmyTable"). If that session value is
            ' Nothing, Clear throws and the Catch shows the load-error alert.
            f_dtManInv = Session("MInvmyTable")
            f_dtManInv.Clear()

            For i = 0 To drRows.Length - 1
                drRow = drRows(i)

                ' Each line calls fp_AddListEntry first and then fills slot i of every array. The
                ' grid row gets ArrayNum = i, so a grid row and its array entries share one index.
                fp_AddListEntry()
                fs_MIDescription(i) = drRow("ManInvDetailDesc") & ""
                fs_ItemID(i) = drRow("ManInvItemID") & ""
                fs_ItemType(i) = drRow("ManInvItemType") & ""
                fs_MIAmt(i) = drRow("ManInvDetailAmt") & ""
                ' A null tax value becomes "" here, and CDbl("") throws. That ends the load at the
                ' Catch.
                fd_MITax(i) = CDbl(drRow("ManInvDetailTaxPerc") & "")
                fd_MITaxAmt(i) = CDbl(drRow("ManInvDetailTaxAmt") & "")
                fd_MITot(i) = CDbl(drRow("ManInvDetailTot") & "")

                If Not IsDBNull(drRow("ClassID")) Then
                    f_AL_ClassID(i) = drRow("ClassID")
                End If
                ' Null units default to 1 and a null rate defaults to 0, so the arrays always hold
                ' numbers. The grid row further down still receives the raw DBNull.
                If Not IsDBNull(drRow("ItemUnits")) Then
                    fd_Units(i) = CDbl(drRow("ItemUnits") & "")
                Else
                    fd_Units(i) = 1
                End If

                If Not IsDBNull(drRow("ItemRate")) Then
                    fd_Rate(i) = CDbl(drRow("ItemRate") & "")
                Else
                    fd_Rate(i) = 0
                End If

                ' Null accounts fall back to ccDefaultIncomeAccount or ccDefaultExpenseAccount in
                ' the arrays only.
                If Not IsDBNull(drRow("IncomeAccountID")) Then
                    f_AL_IncomeAccountID(i) = drRow("IncomeAccountID") & ""
                Else
                    f_AL_IncomeAccountID(i) = ccDefaultIncomeAccount
                End If

                If Not IsDBNull(drRow("ExpenseAccountID")) Then
                    f_AL_ExpenseAccountID(i) = drRow("ExpenseAccountID") & ""
                Else
                    f_AL_ExpenseAccountID(i) = ccDefaultExpenseAccount
                End If

                ' With a percent, the completed total is amount × percent / 100; for example, an
                ' amount of 200 at 25 percent gives 50. Without a percent, the full amount is
                ' used, or 0 when the amount is empty.
                If drRow("PercentComplete") & "" <> "" Then
                    fs_PercentComplete(i) = CDbl(drRow("PercentComplete") & "")
                    fd_MIPercentCompleteToTal(i) = CDbl(fs_MIAmt(i)) * (CDbl(fs_PercentComplete(i)) / 100)
                Else
                    fs_PercentComplete(i) = ""
                    If CStr(fs_MIAmt(i)) & "" <> "" Then
                        fd_MIPercentCompleteToTal(i) = CDbl(fs_MIAmt(i))
                    Else
                        fd_MIPercentCompleteToTal(i) = 0
                    End If
                End If

                ' A null ExpFlag becomes "", and CBool("") throws, which ends the load.
                fb_ExpFlag(i) = CBool(drRow("ExpFlag") & "")
                ' The memo comes from TransactionTable, so every line receives the same memo text.
                fb_Memo(i) = drRow("TransactionMemo") & ""


                'bindgrid
                drManInv = f_dtManInv.NewRow()
                ' The grid row copies the database values as they are, DBNulls included, unlike
                ' the defaulted array values above.
                drManInv("Description") = drRow("ManInvDetailDesc")
                drManInv("Amount") = drRow("ManInvDetailAmt")
                drManInv("PercentComplete") = drRow("PercentComplete")
                drManInv("Taxpercent") = drRow("ManInvDetailTaxPerc")
                drManInv("TaxAmt") = drRow("ManInvDetailTaxAmt")
                drManInv("TotalAmt") = drRow("ManInvDetailTot")
                drManInv("ArrayNum") = i

                drManInv("ExpFlag") = drRow("ExpFlag")

                drManInv("ItemUnits") = drRow("ItemUnits")
                drManInv("ItemRate") = drRow("ItemRate")
                drManInv("IncomeAccountID") = drRow("IncomeAccountID")
                drManInv("ExpenseAccountID") = drRow("ExpenseAccountID")
                drManInv("ClassID") = drRow("ClassID")

                ' A missing item type is derived from ExpFlag: True gives 0 and False gives 1.
                If IsDBNull(drRow("ManInvItemType")) Then
                    If drRow("ExpFlag") = True Then
                        drManInv("ManInvItemType") = 0
                    Else
                        drManInv("ManInvItemType") = 1
                    End If
                Else
                    drManInv("ManInvItemType") = drRow("ManInvItemType")
                End If

                drManInv("ManInvItemID") = drRow("ManInvItemID") & ""
                ' The memo is written once per line, and the last write wins. A conversion failure
                ' is ignored so that it cannot stop the load.
                Try
                    txtMemo.Text = mdlGProc.CRTF2Text(drRow("TransactionMemo") & "")
                Catch ex As Exception
                End Try
                ' After the loop both counters equal the number of lines. For example, three lines
                ' leave both at 3.
                fi_LastRowNum = i + 1
                fi_RowNum = i + 1
                f_dtManInv.Rows.Add(drManInv)

            Next

            ' The grid is rebuilt unsorted and with nothing selected, and the refilled table is
            ' stored back in the session for later postbacks.
            sortField = ""
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
            Session("MInvmyTable") = f_dtManInv

            'Header info
            sSQL = "SELECT * FROM TransactionTable WHERE TransactionID ='" & TransactionID.ToString & "';"
            ' The same DataTable is reused for the header query. Clear removes the detail rows
            ' before the full TransactionTable row is loaded.
            dtInv.Clear()
            dtInv.Load(gf_ExecuteReader(sSQL, Session("cnGlobal")))
            If dtInv.Rows.Count > 0 Then

                txtProjectID.Text = dtInv.Rows(0)("ProjectID")

                txtFixedFee.Text = FormatCurrency(dtInv.Rows(0)("FixedFee") & "", gs_DecimalPlacesForAmounts)
                txtMST.Text = FormatCurrency(dtInv.Rows(0)("MainserviceTaxamt") & "", gs_DecimalPlacesForAmounts)
                txtMET.Text = FormatCurrency(dtInv.Rows(0)("MainexpenseTaxamt") & "", gs_DecimalPlacesForAmounts)

                txtInv.Text = dtInv.Rows(0)("TransactionInvNum") & ""
                Dim dtTemp As String = dtInv.Rows(0)("InvoiceDate") & ""
                ' A non-empty invoice date is parsed and turned back into a string in the current
                ' culture's date format.
                If dtTemp <> "" Then dtTemp = CDate(dtTemp)
                txtDateFrom.Text = dtInv.Rows(0)("TransactionInvDateFrom") & ""
                txtDateTo.Text = dtInv.Rows(0)("TransactionInvDateTo") & ""
                txtInvDate.Text = dtTemp

                mskMisc.Text = FormatCurrency(dtInv.Rows(0)("TransactionManInvMiscAmt") & "", gs_DecimalPlacesForAmounts)
                mskDisc.Text = FormatCurrency(dtInv.Rows(0)("TransactionInvDiscount") & "", gs_DecimalPlacesForAmounts)
                mskPaidToday.Text = FormatCurrency(dtInv.Rows(0)("TransactionManInvPaidToday") & "", gs_DecimalPlacesForAmounts)

                ' The client is looked up from the stored ClientID and CliConID, and both IDs are
                ' then kept in fs_CurrClientID and fs_CurrCliConID.
                fp_GetClientInfo(dtInv.Rows(0)("ClientID") & "", dtInv.Rows(0)("CliConID") & "")

                fs_CurrClientID = dtInv.Rows(0)("ClientID") & ""
                fs_CurrCliConID = dtInv.Rows(0)("CliConID") & ""

                txtRetainage.Text = FormatCurrency(dtInv.Rows(0)("RetainageAmount") & "", gs_DecimalPlacesForAmounts)
                mskRetainer.Text = FormatCurrency(dtInv.Rows(0)("InvRetainerAmtApplied") & "", gs_DecimalPlacesForAmounts)


            End If

            ' An empty client ID shows a placeholder label in place of client details.
            If fs_CurrClientID.Trim() = "" Then
                lblClient.Text = " Missing Client Info"
            End If

            ' Runs last, after txtProjectID holds the invoice's project.
            fs_getSelProjectDetail(True)

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Load Error Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','The selected invoice could not be loaded completely.'); </script>")
        Finally
            ' The Finally releases the row references whether or not the load succeeded.
            drRow = Nothing
            drRows = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' mblnEnableDisableControls is raised after an old invoice is loaded. The lock is applied here
    ''' at PreRender, after the postback's other handlers have run, and the flag is lowered so the
    ''' lock is applied once.
    ''' </summary>
    Protected Sub ddPrevInvoice_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPrevInvoice.PreRender
        If mblnEnableDisableControls = True Then
            DisableManualInvoice(False)
            mblnEnableDisableControls = False
        End If
    End Sub

    ''' <summary>
    ''' A blank selection starts a new invoice. A chosen invoice number loads that saved invoice and
    ''' marks the page for locking at PreRender. fp_SetPannelLoadFromVisible runs in both cases.
    ''' </summary>
    Protected Sub ddPrevInvoice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPrevInvoice.SelectedIndexChanged
        Dim sSQL As String = ""
        Dim drInv() As DataRow
        Dim selProjectID As String = ""


        If Trim(ddPrevInvoice.SelectedValue) = "" Then
            ' The typed project ID is saved before fp_NewMInvoice and written back after it, so it
            ' survives the reset.
            selProjectID = txtProjectID.Text.Trim
            fp_NewMInvoice()
            txtProjectID.Text = selProjectID
            mblnEnableDisableControls = False
        Else
            ' Finds the TransactionID by invoice number in the cached Session("MInvdtInvoice")
            ' list. If several rows match, the first is used. If none match, drInv(0) throws and
            ' the error leaves this handler, which has no Catch.
            drInv = CType(Session("MInvdtInvoice"), DataTable).Select("TransactionInvNum = '" & ddPrevInvoice.SelectedValue.Trim & "'")
            fp_GetOldInv(drInv(0)("TransactionID"))
            mblnEnableDisableControls = True
        End If
        fp_SetPannelLoadFromVisible()

    End Sub
#End Region

    ''' <summary>
    ''' True enables and False disables the grid, the action links and the budget and estimate
    ''' modes. The budget and estimate selections are cleared in both cases. Only False writes the
    ''' "return false" onclick and onblur handlers; True leaves earlier attribute values as they
    ''' were.
    ''' </summary>
    Private Sub DisableManualInvoice(ByVal EnableDisable As Boolean)

        ddBudget.SelectedValue = ""
        ddEstimate.SelectedValue = ""

        fb_IsInvByBudget = EnableDisable
        fb_IsInvByEstimate = EnableDisable
        grdManualInv.Enabled = EnableDisable
        lnkProcess.Enabled = EnableDisable
        lnkRefreshTE.Enabled = EnableDisable
        lnkTD.Enabled = EnableDisable
        lnkPP.Enabled = EnableDisable
        lnkExpDetails.Enabled = EnableDisable
        lnkProjJournal.Enabled = EnableDisable
        If EnableDisable = False Then
            lnkProcess.Attributes.Add("onclick", "javascript:return false;")
            lnkRefreshTE.Attributes.Add("onclick", "javascript:return false;")
            lnkTD.Attributes.Add("onclick", "javascript:return false;")
            lnkExpDetails.Attributes.Add("onclick", "javascript:return false;")
            lnkPP.Attributes.Add("onclick", "javascript:return false;")
            lnkProjJournal.Attributes.Add("onclick", "javascript:return false;")
            lnkProjJournal.Attributes.Add("onclick", "javascript:return false;")

            ' Attributes.Add replaces the blur handlers set in fp_AddControlAttributes, so leaving
            ' an amount field no longer posts back to recalculate totals.
            mskMisc.Attributes.Add("onblur", "javascript:return false;")
            mskDisc.Attributes.Add("onblur", "javascript:return false;")
            mskRetainer.Attributes.Add("onblur", "javascript:return false;")
            mskPaidToday.Attributes.Add("onblur", "javascript:return false;")
            txtRetainage.Attributes.Add("onblur", "javascript:return false;")

        End If
        ' The memo can be edited only while the invoice is enabled.
        txtMemo.ReadOnly = Not EnableDisable

        ' When fb_DeleteJournalEntries is set, removes this user's type-5 journal entries that
        ' still carry the "ManInv{}" link ID, which the journal link uses while no invoice number
        ' exists. The flag is then cleared so the delete runs once.
        If fb_DeleteJournalEntries = True Then
            Dim sSQL As String = "DELETE FROM ProjectJournal WHERE JType = 5 AND LinkID Like 'ManInv{}' AND EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "'"
            gf_ExecuteQuery(Session("cnGlobal"), sSQL)
            fb_DeleteJournalEntries = False

        End If


    End Sub

    ''' <summary>
    ''' Marks the project's posted time entries whose bill status is null, empty or 'N' with status
    ''' 'L', and tags them with Session("ManInv_SessionGUID") in BRID. Session("ResetTEEL") is set
    ''' even when the method exits early. An empty startDate means no date filter, and endDate is
    ''' then ignored. A startDate given with either date unparseable exits without updating.
    ''' </summary>
    Private Sub fp_CurrTEProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        Dim sSQL As String
        Session("ResetTEEL") = True
        Try
            If startDate <> "" AndAlso Not (IsDate(startDate) AndAlso IsDate(endDate)) Then
                Exit Sub
            End If
            Select Case UCase(Session("gs_DataProvider"))
                ' For the "SQL" provider, dates are quoted and posted is -1 or 1. Any other
                ' provider uses # date delimiters and True.
                Case "SQL"
                    sSQL = "UPDATE TimeEntry SET TEBillStatus = 'L', "
                    sSQL += "BRID='" & Session("ManInv_SessionGUID").ToString() & "'  "
                    sSQL += "WHERE (((TEBillStatus) IS NULL Or (TEBillStatus)='' "
                    sSQL += "Or (TEBillStatus)='N') AND "
                    If startDate <> "" Then
                        sSQL = sSQL & "((TEDate >= '" & startDate & "') AND (TEDate <= '" & endDate & "')) AND "
                    End If
                    sSQL = sSQL & "((ProjectID)= '" & txtProjectID.Text.Trim.Replace("'", "''") & "') AND "
                    sSQL += "(TEPosted = -1 or TEPosted = 1));"
                Case Else
                    sSQL = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'L' ,"
                    sSQL += "TE.BRID='" & Session("ManInv_SessionGUID").ToString() & "' "
                    sSQL += "WHERE (((TE.TEBillStatus) Is Null Or (TE.TEBillStatus)='' "
                    sSQL += "Or (TE.TEBillStatus)='N') AND "
                    If startDate <> "" Then
                        sSQL = sSQL & "((TEDate >= #" & startDate & "#) AND (TEDate <= #" & endDate & "#)) AND "
                    End If
                    sSQL = sSQL & "((TE.ProjectID)= '" & txtProjectID.Text.Trim.Replace("'", "''") & "') AND "
                    sSQL += "((TE.TEPosted)=True or TE.TEPosted = 1));"

            End Select
            gf_ExecuteQuery(Session("cnGlobal"), sSQL)
        Catch ex As Exception
            ' Errors are passed to gp_ExceptionHandler, so the caller continues as if the update
            ' had run.
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Does the same as fp_CurrTEProcessedForL for ExpenseLog rows: the same status values, date
    ''' rule, project filter and BRID tag, using the ELBilled and ELPosted columns.
    ''' </summary>
    Private Sub fp_CurrExpProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        Dim sSQL As String
        Session("ResetTEEL") = True
        Try
            If startDate <> "" AndAlso Not (IsDate(startDate) AndAlso IsDate(endDate)) Then
                Exit Sub
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    sSQL = "UPDATE ExpenseLog SET ELBilled = 'L', "
                    sSQL = sSQL & "BRID='" & Session("ManInv_SessionGUID").ToString() & "' "
                    sSQL += "WHERE (((ELBilled) Is Null Or (ELBilled)='' "
                    sSQL += "Or (ELBilled)='N') AND "
                    If startDate <> "" Then
                        sSQL = sSQL & "((ELDate >= '" & startDate & "') AND (ElDate <= '" & endDate & "')) AND "
                    End If
                    sSQL = sSQL & "((ProjectID)= '" & txtProjectID.Text.Trim.Replace("'", "''") & "') AND "
                    sSQL += "((ELPosted)= -1 Or (ELPosted)=1 ));"
                Case Else
                    sSQL = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'L' ,"
                    sSQL = sSQL & "EL.BRID='" & Session("ManInv_SessionGUID").ToString() & "' "
                    sSQL += "WHERE (((EL.ELBilled) Is Null Or (EL.ELBilled)='' "
                    sSQL += "Or (EL.ELBilled)='N') AND "
                    If startDate <> "" Then
                        sSQL = sSQL & "((ELDate >= #" & startDate & "#) AND (ElDate <= #" & endDate & "#)) AND "
                    End If
                    sSQL = sSQL & "((EL.ProjectID)= '" & txtProjectID.Text.Trim.Replace("'", "''") & "') AND "
                    sSQL += "((EL.ELPosted)=True Or (EL.ELPosted)=1 ));"
            End Select
            gf_ExecuteQuery(Session("cnGlobal"), sSQL)
        Catch ex As Exception
            ' Failures are passed to gp_ExceptionHandler rather than thrown to the caller.
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

End Class
