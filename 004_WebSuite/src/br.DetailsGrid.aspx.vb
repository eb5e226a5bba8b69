' Code-behind for the billing review details page, which lists either time entries or expense
' entries in one grid, depending on the hidden field currentMode. Two helpers read a project's tax
' codes and fixed-fee settings. fp_IsBRLocked checks whether another billing review session has
' stamped entries and asks the user to unlock them. The paging, sorting and rows-per-page events
' each re-run ShowTimeDetails or ShowExpenseDetails. RowDataBound wires up client script, applies
' security settings and adds each data row into f_UnitsOrHoursTotal and f_AmountTotal, which the
' footer row then prints.
Imports System.Web
Imports System.Web.UI
Imports System.Drawing.Color
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Data
Imports System.Math
Imports BQATimeEntryMgr
Imports Utility

Partial Public Class br
    Inherits BasePage

#Region " Page member variables "

    'These variables are used to display the totals
    '### 14-May-09. MR_UnitsOrHoursTotal --> f_UnitsOrHoursTotal

#End Region

#Region " Page events "

#End Region

    '### 14-May-09. Add "Amount" calculation when getting tax information.
#Region " Common Tax Framework. fp_GetProjectServiceTax(), fp_GetProjectExpenseTax() "

    ''' <summary>
    ''' Reads the project's service tax settings with one query. If no row comes back, every ByRef
    ''' argument keeps the caller's value. Null tax or fee columns become "0". FixedFeeRatio is set
    ''' only for the two contract types checked below; any other type leaves it as passed in.
    ''' </summary>
    Private Sub fp_GetProjectServiceTax(ByVal pProjectID As String,
                                     ByRef MSTNoItemTax As String,
                                     ByRef MainServiceTax As String,
                                     ByRef FixedFee As String,
                                     ByRef FixedFeeRatio As Decimal)

        'Declare String Varibles
        Dim lstr_NoItemTax As String = "0"
        Dim lstr_Tax As String = "0"
        Dim lstr_FixedFee As String = "0"

        Dim lrows_TaxInfo As DataRowCollection = Nothing

        ' Single quotes in the ID are doubled, so an ID like O'Neil becomes O''Neil and stays
        ' inside the SQL string literal.
        Dim lstr_TaxSQL As String = "SELECT MSTNoItemTax, MainServiceTax,FixedFee,FixedFeePercentage,ProjectConAmt,ProjectConType FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
        lrows_TaxInfo = gf_GetDataRows(lstr_TaxSQL)

        If Not lrows_TaxInfo Is Nothing AndAlso lrows_TaxInfo.Count > 0 Then
            If IsDBNull(lrows_TaxInfo(0)("MainServiceTax")) = False Then
                lstr_Tax = lrows_TaxInfo(0)("MainServiceTax") & ""
            Else
                lstr_Tax = "0"
            End If

            If IsDBNull(lrows_TaxInfo(0)("MSTNoItemTax")) = False Then
                lstr_NoItemTax = lrows_TaxInfo(0)("MSTNoItemTax") & ""
            Else
                lstr_NoItemTax = "0"
            End If

            If IsDBNull(lrows_TaxInfo(0)("FixedFee")) = False Then
                lstr_FixedFee = lrows_TaxInfo(0)("FixedFee") & ""
            Else
                lstr_FixedFee = "0"
            End If

            ' Appending "" turns a DBNull contract type into an empty string, so the comparison
            ' does not throw and falls through both branches.
            If (lrows_TaxInfo(0)("ProjectConType") & "") = "Cost + Fixed Fee" Then
                ' A null or zero contract amount skips the division, so the ratio stays as passed
                ' in rather than raising a divide-by-zero error. Example: fee 5000 on a 50000
                ' contract gives a ratio of 0.1.
                If IsDBNull(lrows_TaxInfo(0)("ProjectConAmt")) = False AndAlso lrows_TaxInfo(0)("ProjectConAmt") <> 0 Then
                    FixedFeeRatio = CDec(lstr_FixedFee) / lrows_TaxInfo(0)("ProjectConAmt")
                End If
            ElseIf (lrows_TaxInfo(0)("ProjectConType") & "") = "Cost + Percentage" Then
                ' A null percentage counts as 0. Example: a FixedFeePercentage of 12 gives a ratio
                ' of 0.12.
                FixedFeeRatio = If(IsDBNull(lrows_TaxInfo(0)("FixedFeePercentage")), 0, lrows_TaxInfo(0)("FixedFeePercentage")) / 100
                ' In percentage contracts the fee is carried by the ratio, so the fixed fee amount
                ' is reported as "0".
                lstr_FixedFee = "0"
            End If

            ' The outputs are assigned only here, after the ratio has been set, so the caller's
            ' values change only when a project row exists.
            MainServiceTax = lstr_Tax
            MSTNoItemTax = lstr_NoItemTax
            FixedFee = lstr_FixedFee
        End If
    End Sub

    ''' <summary>
    ''' Expense counterpart of fp_GetProjectServiceTax. It returns the fixed fee as a Decimal and
    ''' reads the expense tax columns. Any exception goes to gp_ExceptionHandler. Outputs assigned
    ''' before a failure keep their new values, while METNoItemTax and MainExpenseTax are written
    ''' last and then keep the caller's values.
    ''' </summary>
    Private Sub fp_GetProjectExpenseTax(ByVal pProjectID As String,
                                   ByRef METNoItemTax As String,
                                   ByRef MainExpenseTax As String,
                                   ByRef ld_FixedFee As Decimal,
                                   ByRef FixedFeeRatio As Decimal)

        Try

            'Declare String Varibles
            Dim lstr_NoItemTax As String = "0"
            Dim lstr_Tax As String = "0"

            Dim lrows_TaxInfo As DataRowCollection = Nothing

            Dim lstr_TaxSQL As String = "SELECT METNoItemTax, MainExpenseTax,FixedFee,ProjectConType,FixedFeePercentage,ProjectConAmt FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"

            lrows_TaxInfo = gf_GetDataRows(lstr_TaxSQL)

            If Not lrows_TaxInfo Is Nothing AndAlso lrows_TaxInfo.Count > 0 Then

                If IsDBNull(lrows_TaxInfo(0)("MainExpenseTax")) = False Then
                    lstr_Tax = lrows_TaxInfo(0)("MainExpenseTax") & ""
                Else
                    lstr_Tax = "0"
                End If

                If IsDBNull(lrows_TaxInfo(0)("METNoItemTax")) = False Then
                    lstr_NoItemTax = lrows_TaxInfo(0)("METNoItemTax") & ""
                Else
                    lstr_NoItemTax = "0"
                End If

                If IsDBNull(lrows_TaxInfo(0)("FixedFee")) = False Then
                    ld_FixedFee = lrows_TaxInfo(0)("FixedFee")
                Else
                    ' The string "0" is converted implicitly to the Decimal 0.
                    ld_FixedFee = "0"
                End If

                If lrows_TaxInfo(0)("ProjectConType") = "Cost + Fixed Fee" Then
                    ' The ratio is the fixed fee divided by the contract amount read straight from
                    ' the row. Example: 3000 / 60000 gives 0.05.
                    FixedFeeRatio = lrows_TaxInfo(0)("FixedFee") / lrows_TaxInfo(0)("ProjectConAmt")
                ElseIf lrows_TaxInfo(0)("ProjectConType") = "Cost + Percentage" Then
                    FixedFeeRatio = lrows_TaxInfo(0)("FixedFeePercentage") / 100
                    ' As in the service version, percentage contracts carry the fee in the ratio,
                    ' so the fixed fee amount is zeroed.
                    ld_FixedFee = 0
                End If

                MainExpenseTax = lstr_Tax
                METNoItemTax = lstr_NoItemTax
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try

    End Sub

#End Region

#Region "Unlock BR "

    'Creation Date: April 09
    'Purpose: To Show the Alert Message and Unlock all the BR locked Time and Expense entries

    Private Sub fp_IsBRLocked()
        ' Counts time and expense rows whose BRID is set to a GUID other than this session's
        ' BR_SessionGUID. This method does not unlock anything; it only registers a confirm dialog
        ' whose OK action runs UnlockTEELWithWait() on the client.
        Try
            Dim ls_TimeSQL As String = "SELECT COUNT(*) FROM TimeEntry WHERE BRID IS NOT NULL "
            Dim ls_ExpSQL As String = "SELECT COUNT(*) FROM ExpenseLog WHERE BRID IS NOT NULL "
            ' Compare the guid of Billing Review with the BRID and compare the number of records having BRID 

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' The Jet provider needs the {guid {...}} literal syntax to compare a GUID column;
                ' other providers receive the GUID as a quoted string in braces.
                ls_TimeSQL = ls_TimeSQL & " AND BRID <> {guid {" & Session("BR_SessionGUID").ToString & "}};"
                ls_ExpSQL = ls_ExpSQL & " AND BRID <> {guid {" & Session("BR_SessionGUID").ToString & "}};"
            Else
                ls_TimeSQL = ls_TimeSQL & " AND BRID <> '{" & Session("BR_SessionGUID").ToString & "}';"
                ls_ExpSQL = ls_ExpSQL & " AND BRID <> '{" & Session("BR_SessionGUID").ToString & "}';"
            End If

            'If BRID exists for any other session then display message

            If gf_ExecuteQueryScalar(ls_TimeSQL, Session.Item("cnGlobal"), "Double") > 0 Or gf_ExecuteQueryScalar(ls_ExpSQL, Session.Item("cnGlobal"), "Double") > 0 Then
                ' The checks on the preceding line use Or, which in VB does not short-circuit, so
                ' both count queries run even when the first one already finds locked rows.
                Dim s_message As String = "It appears someone else is using Billing Review and some of the time and expense entries you are about to review for billing may be locked."

                s_message &= vbNewLine & vbNewLine
                s_message &= "Please click on OK to unlock them and proceed to billing?"
                ' The message is JavaScript-encoded so that its quotes and line breaks survive
                ' inside the generated script string.
                BQJavaScriptGlobalLib.ConfirmWithactionScript(HttpUtility.JavaScriptStringEncode(s_message), "UnlockTEELWithWait()")

            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Any mode value other than "Time" is treated as expense mode.
    ''' </summary>
    Private Sub fp_UpdateTEEL()
        If currentMode.Value = "Time" Then
            fp_UpdateTimeEntries()
        Else
            fp_UpdateExpenseEntries()
        End If

    End Sub
    ''' <summary>
    ''' Unchecks the filter box, then lets fp_FillFromToAjaxText refill the from/to text boxes.
    ''' </summary>
    Private Sub fp_ClearAll()

        chkFilters.Checked = False
        fp_FillFromToAjaxText()

    End Sub

    ''' <summary>
    ''' Columns are addressed by position, so moving columns 8 and 9 in the markup would apply the
    ''' Amount and Rate formats to the wrong columns.
    ''' </summary>
    Private Sub gridTEDetails_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTEDetails.Init
        'Setup format for grid columns containing decimal values
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridTEDetails.Columns(8), gridTEDetails.Columns(9)}, New Object() {"Amount", "Rate"}, True)

    End Sub
    ''' <summary>
    ''' The new page index must be set before rebinding; otherwise the reload shows the old page.
    ''' </summary>
    Private Sub gridTEDetails_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridTEDetails.PageIndexChanging
        Try
            gridTEDetails.PageIndex = e.NewPageIndex
            If currentMode.Value = "Time" Then
                ShowTimeDetails(sender, e)
            Else
                ShowExpenseDetails(sender, e)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    Private Sub gridTEDetails_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridTEDetails.Sorting
        Try
            ' The sort expression is kept in ViewState so it survives postbacks. fp_toggle flips
            ' on every sort click, including a click on a different column.
            ViewState("SortField") = e.SortExpression
            fp_toggle = Not (fp_toggle)
            If currentMode.Value = "Time" Then
                ShowTimeDetails(sender, e)
            Else
                ShowExpenseDetails(sender, e)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs once per row while the grid binds. Data rows add to the shared totals, and the footer
    ''' prints them, so the footer shows only the rows bound in this pass, which is the current
    ''' page.
    ''' </summary>
    Private Sub gridTEDetails_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTEDetails.RowDataBound
        Dim TEID As String

        Select Case e.Row.RowType
            Case DataControlRowType.Header

            Case DataControlRowType.DataRow

                ' Browser autocomplete is turned off so that suggestion lists do not cover the
                ' editable hours and rate cells.
                CType(e.Row.FindControl("txtTEHours"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Row.FindControl("txtCostRate"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Row.FindControl("txtBillRate"), TextBox).Attributes.Add("autocomplete", "off")
                ' In Time and Expense modes a later Attributes.Add for onfocus on txtTEHours and
                ' txtBillRate replaces this Focused handler with saveTimeExpenseCellValues.
                CType(e.Row.FindControl("txtTEHours"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")

                ' RatesEdited receives the box's client ID and the rate decimal places; the hours
                ' box is also given the rate decimal places here.
                CType(e.Row.FindControl("txtTEHours"), TextBox).Attributes.Add("onblur", "javascript:RatesEdited('" + CType(e.Row.FindControl("txtTEHours"), TextBox).ClientID + "','" & gs_DecimalPlacesForRates & "');")
                CType(e.Row.FindControl("txtCostRate"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")
                CType(e.Row.FindControl("txtCostRate"), TextBox).Attributes.Add("onblur", "javascript:RatesEdited('" + CType(e.Row.FindControl("txtCostRate"), TextBox).ClientID + "','" & gs_DecimalPlacesForRates & "');")
                CType(e.Row.FindControl("txtBillRate"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")
                CType(e.Row.FindControl("txtBillRate"), TextBox).Attributes.Add("onblur", "javascript:RatesEdited('" + CType(e.Row.FindControl("txtBillRate"), TextBox).ClientID + "','" & gs_DecimalPlacesForRates & "');")

                ' NumericOnly's return value decides whether the keystroke is accepted in each of
                ' the three boxes.
                CType(e.Row.FindControl("txtTEHours"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Row.FindControl("txtCostRate"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Row.FindControl("txtBillRate"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

                'grab TEID value from the datarow
                TEID = e.Row.Cells(gp_GetCellIndex(gridTEDetails, "TEID")).Text
                ' TEID is read from the cell text at the index found by gp_GetCellIndex. Entries
                ' linked to AP have their cost rate and hours locked.
                If gf_TEELLinkedToAP(TEID, "") Then
                    CType(e.Row.FindControl("txtCostRate"), TextBox).Enabled = False
                    CType(e.Row.FindControl("txtTEHours"), TextBox).Enabled = False
                End If
                ' Without the AllowUpdate_BR session right, the billable checkbox is disabled in
                ' both modes.
                If Session("AllowUpdate_BR") = False Then
                    CType(e.Row.FindControl("chkBillable"), CheckBox).Enabled = False
                End If
                If currentMode.Value = "Time" Then

                    'Memo link functionality on TimeEnty page.
                    If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 14) = True Then
                        ' The second argument to ShowMemoOnClickBR is the result of TimeEntry
                        ' security setting 14.
                        CType(e.Row.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickBR(this,true);")
                    Else
                        CType(e.Row.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickBR(this,false);")
                    End If

                    ' The cost rate box is hidden when setting 15 is off or setting 26 is on.
                    If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 15) = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 26) = True Then
                        CType(e.Row.FindControl("txtCostRate"), TextBox).Visible = False
                    End If
                    If Not (DataBinder.Eval(e.Row.DataItem, "TECostRate")) Is Nothing Then
                        CType(e.Row.FindControl("txtCostRate"), TextBox).ReadOnly = True
                    End If

                    'Save ActionParam for Lock check
                    CType(e.Row.FindControl("txtTEHours"), TextBox).Attributes.Add("onfocus", "javascript:return saveTimeExpenseCellValues(this,'HiddenTEHours','Time');")
                    ' The hidden field names tell saveTimeExpenseCellValues which stored value
                    ' each box belongs to for the lock check.
                    CType(e.Row.FindControl("txtBillRate"), TextBox).Attributes.Add("onfocus", "javascript:return saveTimeExpenseCellValues(this,'HiddenTEBillRate','Time');")
                    ' Users without update rights get disabled boxes, and the memo onclick is
                    ' replaced with the false variant, overriding the choice made above.
                    If Session("AllowUpdate_BR") = False Then
                        CType(e.Row.FindControl("txtTEHours"), TextBox).Enabled = False
                        CType(e.Row.FindControl("txtBillRate"), TextBox).Enabled = False
                        CType(e.Row.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickBR(this,false);")
                    End If

                ElseIf currentMode.Value = "Expense" Then

                    ' Expense mode decides the memo link argument with ExpenseLog setting 16.
                    If gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 16) = True Then
                        CType(e.Row.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickBR(this,true);")
                    Else
                        CType(e.Row.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickBR(this,false);")
                    End If

                    If Not (DataBinder.Eval(e.Row.DataItem, "TECostRate")) Is Nothing Then
                        CType(e.Row.FindControl("txtCostRate"), TextBox).ReadOnly = False
                    End If
                    ' In expense mode the cost rate box is shown only when ExpenseLog setting 26
                    ' is on.
                    If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 26) = False Then
                        CType(e.Row.FindControl("txtCostRate"), TextBox).Visible = False
                    End If

                    ' In expense mode the three boxes hold units, markup and cost, so each one
                    ' saves into its own hidden field.
                    CType(e.Row.FindControl("txtTEHours"), TextBox).Attributes.Add("onfocus", "javascript:return saveTimeExpenseCellValues(this,'HiddenELUnits','Expense');")
                    CType(e.Row.FindControl("txtBillRate"), TextBox).Attributes.Add("onfocus", "javascript:return saveTimeExpenseCellValues(this,'HiddenELMarkup','Expense');")
                    CType(e.Row.FindControl("txtCostRate"), TextBox).Attributes.Add("onfocus", "javascript:return saveTimeExpenseCellValues(this,'HiddenELCost','Expense');")
                    If Session("AllowUpdate_BR") = False Then
                        CType(e.Row.FindControl("txtTEHours"), TextBox).Enabled = False
                        CType(e.Row.FindControl("txtBillRate"), TextBox).Enabled = False
                        CType(e.Row.FindControl("txtCostRate"), TextBox).Enabled = False
                        CType(e.Row.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return ShowMemoOnClickBR(this,false);")
                    End If

                End If

                'Calculate the total of   amount.

                If (CType(e.Row.FindControl("txtTEHours"), TextBox).Text <> "") Then
                    ' Blank hours are skipped. The text is converted from US number format before
                    ' it is added to the running total.
                    f_UnitsOrHoursTotal += gf_ConvertUSNumToGlobalDecimal(CType(e.Row.FindControl("txtTEHours"), TextBox).Text)
                End If

                ' The amount is read from the cell text, not from the data item. An empty result
                ' after purging counts as 0, so blank amounts leave the total unchanged.
                f_amount = e.Row.Cells(gp_GetCellIndex(gridTEDetails, "Amount")).Text
                '7012 (Remove * in the amount field and display the column total is  * in column global config decimal places for amounts )
                f_amount = ff_PurgeCellText(f_amount)
                If (f_amount = "") Then
                    f_amount = "0"
                End If
                f_AmountTotal += gf_ConvertUSNumToGlobalDecimal(f_amount)
            Case DataControlRowType.Footer


                ' Footer cell indexes 7 and 10 are fixed. Example: a total of 12.5 hours with 2
                ' decimal places for units shows as 12.50.
                e.Row.Cells(7).Text = FormatNumber(f_UnitsOrHoursTotal, gs_DecimalPlacesForUnits)

                e.Row.Cells(7).Style.Add("font-size", "9pt")
                e.Row.Cells(7).Style.Add("font-weight", "bold")

                'Display the Amount total of   amount.
                e.Row.Cells(10).Text = FormatCurrency(f_AmountTotal, gs_DecimalPlacesForAmounts)
                e.Row.Cells(10).Style.Add("font-size", "9pt")
                e.Row.Cells(10).Style.Add("font-weight", "bold")

        End Select

    End Sub

    ''' <summary>
    ''' Header rows only. A column gets the pointer cursor and the skipWarning onclick handler only
    ''' if it has a sort expression and its cell holds a LinkButton with the Sort command. This
    ''' assumes header cells line up one-to-one with grid columns.
    ''' </summary>
    Private Sub MakeGridViewHeaderClickable(ByVal pGridView As GridView, ByVal pGridViewRow As GridViewRow)
        If pGridViewRow.RowType <> DataControlRowType.Header Then
            Exit Sub
        End If

        For columnIndex As Integer = 0 To pGridView.Columns.Count - 1
            Dim sortExpression As String = pGridView.Columns(columnIndex).SortExpression
            Dim cell As TableCell = pGridViewRow.Cells(columnIndex)

            If String.IsNullOrEmpty(sortExpression) = False Then
                For Each ctl As Control In pGridViewRow.Cells(columnIndex).Controls
                    Dim lnk As LinkButton = TryCast(ctl, LinkButton)
                    If lnk IsNot Nothing AndAlso lnk.CommandName = "Sort" Then
                        cell.Attributes.Add("onclick", "JavaScript:skipWarning=true;")
                        cell.Style.Add(HtmlTextWriterStyle.Cursor, "hand")
                        cell.Style.Add(HtmlTextWriterStyle.Cursor, "pointer")
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub lnkClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClear.Click

        ' Clearing resets only the filter checkbox and the from/to text boxes.
        fp_ClearAll()


    End Sub

    ''' <summary>
    ''' Changing the rows-per-page dropdown rebinds the grid in the current mode, passing the grid
    ''' as the sender.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        If currentMode.Value = "Time" Then
            ShowTimeDetails(gridTEDetails, e)
        Else
            ShowExpenseDetails(gridTEDetails, e)
        End If
    End Sub

End Class
