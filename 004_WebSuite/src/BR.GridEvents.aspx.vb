Imports System.Web.UI.WebControls
Imports WebSuite.mdlWebUI
Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Recomputes the footer from what the rows show now, reading the expenses and net bill text
    ''' boxes so that edited values count. The TextChanged handlers call it after each row update.
    ''' The four totals are not declared or zeroed here, so each pass adds to whatever they already
    ''' hold; RowDataBound adds to the same fields. A failure inside the loop jumps to the handler
    ''' before any footer cell is written, so the footer keeps its old values.
    ''' </summary>
    Protected Sub fp_UpdateGridTotals()
        'Updates Totals/Subtotals from grid HRS, BILLABLE, NETBILL(i-e AMOUNT) and EXPENSES

        Try
            Dim i As Integer

            For i = 0 To gridBR.Rows.Count - 1
                ' Columns are looked up by name through gp_GetCellIndex on every row rather than
                ' by fixed index. A blank reading becomes "0" before conversion.
                f_Hrs = gridBR.Rows.Item(i).Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Hrs")).Text
                f_Hrs = f_Hrs.Replace("&#160;", " ")
                If f_Hrs = "" Then f_Hrs = "0"

                f_Billable = gridBR.Rows.Item(i).Cells(mdlWebUI.gp_GetCellIndex(gridBR, "AmtBillable")).Text
                f_Billable = f_Billable.Replace("&#160;", " ")
                If f_Billable = "" Then f_Billable = "0"

                f_ExpAmount = (CType(gridBR.Rows.Item(i).FindControl("txtExpenses"), TextBox)).Text.Replace("&#160;", " ")
                f_ExpAmount = f_ExpAmount.Replace("&#160;", " ")
                If f_ExpAmount = "" Then f_ExpAmount = "0"

                ' Net bill comes from the editable txtAmtNextDue box rather than a bound cell, so
                ' an amount typed in this postback is part of the total.
                f_NetBill = (CType(gridBR.Rows.Item(i).FindControl("txtAmtNextDue"), TextBox)).Text.Replace("&#160;", " ")
                If f_NetBill = "" Then f_NetBill = "0"

                'Update totals in grid
                f_HrsTotal = f_HrsTotal + gf_ConvertUSNumToGlobalDecimal(f_Hrs)
                f_billableTotal = f_billableTotal + gf_ConvertUSNumToGlobalDecimal(f_Billable)
                f_expenseTotal = f_expenseTotal + gf_ConvertUSNumToGlobalDecimal(f_ExpAmount)
                f_netbillTotal = f_netbillTotal + gf_ConvertUSNumToGlobalDecimal(f_NetBill)

            Next i

            ' Hours use the units decimal setting, while the three amount columns use the amounts
            ' setting and currency format.
            gridBR.FooterRow.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Hrs")).Text = FormatNumber(f_HrsTotal, gs_DecimalPlacesForUnits)
            gridBR.FooterRow.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "AmtBillable")).Text = FormatCurrency(f_billableTotal, gs_DecimalPlacesForAmounts)
            gridBR.FooterRow.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Expenses")).Text = FormatCurrency(f_expenseTotal, gs_DecimalPlacesForAmounts)
            gridBR.FooterRow.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Net Bill")).Text = FormatCurrency(f_netbillTotal, gs_DecimalPlacesForAmounts)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' For each row of the given client, any retainer typed above that row's project retainer
    ''' available counts as drawn from the client retainer. The running sum is capped at that row's
    ''' client retainer available. Example: client available 500. A row with 300 typed against 100
    ''' project available adds 200. A second row with 450 against 50 adds 400, which makes 600, and
    ''' that is capped to 500.
    ''' </summary>
    Protected Function fp_GetClientRetainerUsed(ByVal pClientID As String, ByVal rowNumber As Integer) As String
        'Checks if the retainer being applied to this particular project is the client's last.
        'Looks at all the projects for the same client.

        Dim lTotalClientRetainerAmount As String = "0"
        Dim i As Integer
        Dim lClientID, lProjRetAvail, lClientRetAvail, lTxtRetainer As String

        For i = 0 To gridBR.Rows.Count - 1
            lClientID = gp_GetCellText(gridBR.Rows.Item(i), "ClientID")
            If lClientID = pClientID Then
                lProjRetAvail = gp_GetCellText(gridBR.Rows.Item(i), "RetAvail")
                lClientRetAvail = gp_GetCellText(gridBR.Rows.Item(i), "ClientRetAvail")

                lTxtRetainer = (CType(gridBR.Rows.Item(i).FindControl("txtRetainer"), TextBox)).Text
                ' A blank box counts as zero. Any other non-numeric text makes CDec throw, and
                ' nothing here catches it.
                If lTxtRetainer.Trim = "" Then lTxtRetainer = "0"
                If CDec(lTxtRetainer) > CDec(lProjRetAvail) Then
                    lTotalClientRetainerAmount = CDec(lTotalClientRetainerAmount) + (CDec(lTxtRetainer) - CDec(lProjRetAvail))
                    If CDec(lTotalClientRetainerAmount) > CDec(lClientRetAvail) Then
                        lTotalClientRetainerAmount = CDec(lClientRetAvail)
                    End If
                End If
            End If
        Next i

        Return lTotalClientRetainerAmount

    End Function

    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        fp_FillFromToAjaxText()

        'Clear the old search criteria
        txtIDFrom.Text = ""
        txtIDTo.Text = ""
    End Sub

    ''' <summary>
    ''' The link and the image button print the same report with the same arguments.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport("", False)
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_PrintReport("", False)
    End Sub

    Private Sub gridBR_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridBR.Init
        ' Twenty-five fixed column indexes are paired with twenty-five "Amount" entries at
        ' matching positions, so adding or moving a markup column means editing both arrays
        ' together. Column 16 is also the contract amount that txtPercentComplete_TextChanged
        ' reads by index. Running at Init applies this before any rows are bound.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridBR.Columns(4), gridBR.Columns(16), gridBR.Columns(18), gridBR.Columns(19), gridBR.Columns(20), gridBR.Columns(21), gridBR.Columns(22), gridBR.Columns(23), _
                                          gridBR.Columns(24), gridBR.Columns(25), gridBR.Columns(26), gridBR.Columns(28), gridBR.Columns(37), gridBR.Columns(38), gridBR.Columns(39), gridBR.Columns(40), gridBR.Columns(43), gridBR.Columns(44), _
                                          gridBR.Columns(47), gridBR.Columns(48), gridBR.Columns(55), gridBR.Columns(56), gridBR.Columns(58), gridBR.Columns(59), gridBR.Columns(60)}, _
                                      New Object() {"Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", _
                                          "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", _
                                          "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount"}, True)

    End Sub


    ''' <summary>
    ''' RowCreated runs whenever rows are built, including postbacks where the grid is rebuilt from
    ''' view state without rebinding. The script hooks and disabled states set here therefore hold
    ''' on every request, which is not true of what only RowDataBound sets.
    ''' </summary>
    Protected Sub gridBR_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridBR.RowCreated

        If (e.Row.RowType = DataControlRowType.DataRow) Then
            ' PURPOSE: Attaches various client side functions to different text boxes on the grid

            'To show updation of percent complete
            CType(e.Row.FindControl("txtPercentComplete"), TextBox).Attributes.Add("onblur", "javascript:textPercentComplete(this)")

            'While breaking down network TE by project - Auto check Bill
            If Request.QueryString("pCalledFromMI") IsNot Nothing Then
                CType(e.Row.FindControl("chkBill"), CheckBox).Checked = True
            End If

            ' Together with the checks below, the retainer box is disabled when either
            ' AllowUpdate_BR or ApplyRetainer_BR is False. The discount box is disabled when
            ' either AllowUpdate_BR or ApplyDiscount_BR is False. The null checks let rows whose
            ' template lacks one of these boxes pass.
            If Session("AllowUpdate_BR") = False Then
                If e.Row.FindControl("txtDiscount") IsNot Nothing Then
                    CType(e.Row.FindControl("txtDiscount"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtRetainer") IsNot Nothing Then
                    CType(e.Row.FindControl("txtRetainer"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtAmtNextDue") IsNot Nothing Then
                    CType(e.Row.FindControl("txtAmtNextDue"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtPercentComplete") IsNot Nothing Then
                    CType(e.Row.FindControl("txtPercentComplete"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtInvDate") IsNot Nothing Then
                    CType(e.Row.FindControl("txtInvDate"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtExpenses") IsNot Nothing Then
                    CType(e.Row.FindControl("txtExpenses"), TextBox).Enabled = False
                End If
            End If

            'In method fp_ApplyRetainer, when disabled txtRetainer's state is persisted in ViewState. So when it enableds here (as user might have
            ' changed the retainer threshold fom Web Settings, it's not reflected in grid
            If Session("ApplyRetainer_BR") = False Then
                If e.Row.FindControl("txtRetainer") IsNot Nothing Then
                    CType(e.Row.FindControl("txtRetainer"), TextBox).Enabled = False
                End If
            End If

            'Apply Discount checkbox
            If Session("ApplyDiscount_BR") = False Then
                If e.Row.FindControl("txtDiscount") IsNot Nothing Then
                    CType(e.Row.FindControl("txtDiscount"), TextBox).Enabled = False
                End If
            End If
        End If

        If (e.Row.RowType = DataControlRowType.Header) Then
            ' The caption goes into cell 8 by fixed position. It comes straight from session, with
            ' no fallback when the custom label is missing.
            e.Row.Cells(8).Text = Session("NetBill_CustomLabel")
            e.Row.Cells(8).ToolTip = "This is the amount due for this invoice"
        End If
    End Sub

    Private Sub lnkClose_ted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose_ted.Click
        fp_CloseTED()
    End Sub

    Protected Sub lnkWUD_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clientid As String
        Dim rowno As Integer
        Dim BRNumber As String
        ' As in the other row handlers, the row comes from the AutoID ClientID:
        ' "gridBR_ctl05_lnkWUD" gives 5 and then row 3. The string converts implicitly when
        ' assigned to the integer, so any other ID format throws.
        clientid = sender.clientid
        clientid = clientid.Replace("gridBR_ctl", "")
        clientid = clientid.Replace("_lnkWUD", "")
        rowno = clientid
        '-- The grid contains 2 extra rows as the header and footer row. To get the proper row index in the grid, subtract 2
        rowno = rowno - 2
        hdnSelectedRowNumber.Value = rowno
        gridBR.Rows(rowno).Style("background-color") = "#FFD9C6"  '-- Via Javascript function, this color is then saved depending upon the mouse click event

        BRNumber = ""
        Dim lSQLStr, lDateFrom, lDateTo, lCnt, lGUID As String
        lGUID = ""

        ' The project and the date range are stored in session, where they stay after this
        ' request, before the popup below may open.
        Session("BR_TEDProjectID") = gp_GetCellText(gridBR.Rows(rowno), "ProjectID")
        lGUID = Session("BR_SessionGUID").ToString
        Session("BR_WUDDateFrom") = txtDateFrom.Text
        Session("BR_WUDDateTo") = txtDateTo.Text
        ' Both dates go through FormatDateTime, so text that is not a date throws here, and this
        ' method has no Catch.
        lDateFrom = FormatDateTime(Session("BR_WUDDateFrom"), DateFormat.GeneralDate)
        lDateTo = FormatDateTime(Session("BR_WUDDateTo"), DateFormat.GeneralDate)

        ' The query counts time entries with bill status 'L' for this session's BRID and this
        ' project, with TEPosted and TEBill equal to -1, inside the date range. The popup opens
        ' only when that count is above zero.
        lSQLStr = "SELECT COUNT(TEID) FROM TimeEntry "

        lSQLStr += "WHERE (TEBillStatus='L' AND "

        lSQLStr += " BRID = " & gf_AppendSQLInsertString(Session("BR_SessionGUID").ToString, "GUID", UCase(Session("gs_DataProvider"))) & ")AND "

        ' The session project ID is HTML-decoded before its single quotes are doubled, so an
        ' entity such as &amp; reaches the query as the plain character.
        lSQLStr += "ProjectID='" & Replace(Server.HtmlDecode(Session("BR_TEDProjectID")).ToString, "'", "''") & "'"
        lSQLStr += " AND TEPosted=-1 AND TEBill=-1 AND "

        ' The SQL provider gets quoted date literals. Every other provider gets the #date# form.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                lSQLStr &= "((TimeEntry.TEDate) BETWEEN '" & MakeUSDATE(lDateFrom, False) & "' AND '" & MakeUSDATE(lDateTo, False) & "');"
            Case Else
                lSQLStr &= "((TimeEntry.TEDate) BETWEEN #" & MakeUSDATE(lDateFrom, False) & "# AND #" & MakeUSDATE(lDateTo, False) & "#);"
        End Select

        lCnt = gf_ExecuteQueryScalar(lSQLStr, Session("cnGlobal"))

        ' lCnt is a string compared with a number, so VB converts it implicitly. A non-numeric
        ' result would throw.
        If lCnt > 0 Then
            ClientScript.RegisterClientScriptBlock(GetType(br), "MyWin", "<script language=Javascript>window.open('../Billing/EditWUD.aspx','EditWUD','status=0,top=20,left=70,toolbar=0,height=700,scrollbars=1,resizable=1, width=935');</script>")
        Else
            Alert.Show("Either there are no " + Session("TECustomLabel") + "(s) associated with the selected " + Session("gs_Project_CusLabels_0").ToString.ToLower + " or your security or filter settings prevent you from viewing the Write-Up / Write-Down.", "", False, "", Page.Title)
        End If

    End Sub

    ''' <summary>
    ''' Example: "&amp;nbsp;" and "" both give "", "A&amp;amp;B" gives "A&amp;B", and "12.50" comes
    ''' back unchanged.
    ''' </summary>
    Private Function ff_PurgeCellText(ByVal pCellText As String) As String
        'Copy of gp_Clear_Cell (which modifies the passed string Cell) in WebSuite. We need to return the modified string
        If pCellText = "&nbsp;" OrElse pCellText = "" Then
            Return ""
        Else
            Return Server.HtmlDecode(pCellText)
        End If
    End Function

    ''' <summary>
    ''' Data rows add to the same running totals that fp_UpdateGridTotals uses, and the footer case
    ''' writes them out. This works because GridView binds the footer after every data row.
    ''' </summary>
    Private Sub gridBR_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridBR.RowDataBound
        Select Case e.Row.RowType
            Case DataControlRowType.DataRow
                f_Hrs = e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Hrs")).Text
                f_Hrs = ff_PurgeCellText(f_Hrs)
                If f_Hrs = "" Then f_Hrs = "0"

                If Session("AllowUpdate_BR") = True Then
                    ' The journal popup gets the project ID from cell 2 and a link ID from cell 32
                    ' with "{}" appended. Returning false cancels the postback. Without update
                    ' rights the handler only returns false, so the link does nothing.
                    CType(e.Row.FindControl("lnkProjJournal"), LinkButton).Attributes.Add("onclick", _
                        "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" _
                        & e.Row.Cells(2).Text & "&jLinkID=" & e.Row.Cells(32).Text & "{}&JType=1" _
                        & "','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=960,height=400,scrollbars=0,resizable=0');" _
                        & "Nwnd.focus();return false;")
                Else
                    CType(e.Row.FindControl("lnkProjJournal"), LinkButton).Attributes.Add("onclick", "javascript:return false;")
                End If

                f_ExpAmount = (CType(e.Row.FindControl("txtExpenses"), TextBox)).Text
                f_ExpAmount = ff_PurgeCellText(f_ExpAmount)
                If f_ExpAmount = "" Then f_ExpAmount = "0"

                'JointInvoicing
                CType(e.Row.FindControl("txtGrp"), TextBox).Attributes.Add("onblur", "javascript:ValidateJointInvoicing(this,'" & Server.HtmlDecode(e.Row.Cells(30).Text).Replace("\", "\\").Replace("'", "\'") & "','" & e.Row.RowIndex & "');")

                ' Save expense original amounts
                'to fix problem with the sum float compare
                CType(e.Row.FindControl("txtExpenses"), TextBox).Attributes.Add("onfocus", "javascript:SaveOriginalAmount(this,'" & CType(e.Row.FindControl("txtExpenses"), TextBox).Text & "');")

                f_Billable = e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "AmtBillable")).Text
                f_Billable = ff_PurgeCellText(f_Billable)
                If f_Billable = "" Then f_Billable = "0"

                f_NetBill = CType(e.Row.FindControl("txtAmtNextDue"), TextBox).Text.Trim
                f_NetBill = ff_PurgeCellText(f_NetBill)
                If f_NetBill = "" Then f_NetBill = "0"

                f_HrsTotal = f_HrsTotal + gf_ConvertUSNumToGlobalDecimal(f_Hrs)
                f_billableTotal = f_billableTotal + gf_ConvertUSNumToGlobalDecimal(f_Billable)
                f_expenseTotal = f_expenseTotal + gf_ConvertUSNumToGlobalDecimal(f_ExpAmount)
                f_netbillTotal = f_netbillTotal + gf_ConvertUSNumToGlobalDecimal(f_NetBill)

                ''------- Bind Class Dropdown---------------
                Dim tblEntryClassID As DropDownList = CType(e.Row.FindControl("ddClassID_BR"), DropDownList)

                ' The class table is fetched once and kept in ViewState, so later rows and
                ' postbacks reuse it instead of fetching again. The selection uses the cell value
                ' in lower case. A value missing from the bound list makes the SelectedValue
                ' assignment throw.
                If ViewState("ClassIDTable") Is Nothing Then ViewState("ClassIDTable") = gf_GetClassTable(False)

                With tblEntryClassID
                    .DataTextField = "ClassName"
                    .DataValueField = "ClassID"
                    .DataSource = ViewState("ClassIDTable")
                    .DataBind()
                    .SelectedValue = e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "ClassID")).Text.ToLower
                End With

                ''------- Bind AR Account Dropdown---------------
                Dim ddAccountID As DropDownList = CType(e.Row.FindControl("ddARAccountID_BR"), DropDownList)

                ' Cached the same way. Here the account ID is selected as it stands, without
                ' lowercasing.
                If ViewState("AccountsReceivable") Is Nothing Then
                    ViewState("AccountsReceivable") = gf_GetAccountsTable(1, "", False, False)
                End If

                With ddAccountID
                    .DataTextField = "AccountName"
                    .DataValueField = "AccountID"
                    .DataSource = ViewState("AccountsReceivable")
                    .DataBind()
                    .SelectedValue = e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "ARAccountID")).Text
                End With

                ' The two dropdowns are disabled only here at bind time, not in RowCreated
                ' alongside the text boxes.
                If Session("AllowUpdate_BR") = False Then
                    tblEntryClassID.Enabled = False
                    ddAccountID.Enabled = False
                End If

            Case DataControlRowType.Footer
                ' The footer shows the totals summed over the data rows bound above, with hours in
                ' the units format and amounts as currency.
                e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Hrs")).Text = FormatNumber(f_HrsTotal, gs_DecimalPlacesForUnits)
                e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "AmtBillable")).Text = FormatCurrency(f_billableTotal, gs_DecimalPlacesForAmounts)
                e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Expenses")).Text = FormatCurrency(f_expenseTotal, gs_DecimalPlacesForAmounts)
                e.Row.Cells(mdlWebUI.gp_GetCellIndex(gridBR, "Net Bill")).Text = FormatCurrency(f_netbillTotal, gs_DecimalPlacesForAmounts)

            Case DataControlRowType.Header
                If e.Row.FindControl("chkSelectHeader") IsNot Nothing Then
                    ' The select-all script receives the header checkbox's own ClientID, together
                    ' with the chkBill and gridBR names.
                    CType(e.Row.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" + (CType(e.Row.FindControl("chkSelectHeader"), CheckBox)).ClientID + "','chkBill','gridBR',2);")
                End If
        End Select
    End Sub

    Protected Sub lnkFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkFilter.Click
        ' ReturnURL is cleared before the filter window opens. Index 0 opens the client filter, 1
        ' the project filter, and 2 or 6 the employee filter. Any other view mode opens nothing.
        Session("ReturnURL") = ""
        Select Case cmbViewBy.SelectedIndex
            Case 0
                gp_OpenFilterWindow("CLIENT", Page, "txtIDFrom")
            Case 1
                gp_OpenFilterWindow("PROJECT", Page, "txtIDFrom")
            Case 2, 6
                gp_OpenFilterWindow("EMPLOYEE", Page, "txtIDFrom")
        End Select
    End Sub

    ''' <summary>
    ''' Sums TransactionPayAmtApplied over transactions whose invoice number is '0'. HAVING filters
    ''' after grouping, so all projects are grouped and only this project's group is returned. An
    ''' empty result becomes 0, and the string converts to Decimal on return.
    ''' </summary>
    Function gf_GetProjectRetainerPaid(ByVal pProjectID As String) As Decimal

        'Returns how much retainer amount used to pay for invoice/s so far
        Dim lSQLStr, f_RetAmtApplied As String

        'Purpose: Display a $ amount of retainer paid
        lSQLStr = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
        lSQLStr &= " From TransactionTable "
        lSQLStr &= " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
        lSQLStr = lSQLStr + " HAVING (((TransactionTable.ProjectID)= '" & Replace(pProjectID, "'", "''") & "'));"

        f_RetAmtApplied = gf_ExecuteQueryScalar(lSQLStr, Session("CnGlobal"))
        If f_RetAmtApplied = "" Then f_RetAmtApplied = "0"

        Return f_RetAmtApplied

    End Function

    ''' <summary>
    ''' Unlike gf_GetProjectRetainerPaid, this sums PRA over all of the project's transactions, with
    ''' no invoice-number filter. The ID has its single quotes doubled before it goes into the
    ''' literal. An empty result becomes 0, and the string converts to Decimal on return.
    ''' </summary>
    Function gf_GetProjectRetainerApplied(ByVal pProjectID As String) As Decimal

        'Returns how much retainer amount applied to invoice/s so far
        Dim lSQLStr, f_RetAmtApplied As String

        lSQLStr = "SELECT Sum(TransactionTable.PRA) "
        lSQLStr &= "AS RetAmtApplied From TransactionTable "
        lSQLStr &= "WHERE "
        lSQLStr = lSQLStr + " (((TransactionTable.ProjectID)= '" & Replace(pProjectID, "'", "''") & "'));"

        f_RetAmtApplied = gf_ExecuteQueryScalar(lSQLStr, Session("CnGlobal"))
        If f_RetAmtApplied = "" Then f_RetAmtApplied = "0"

        Return f_RetAmtApplied

    End Function

End Class
