Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Stops an expired session and a user without billing review. On the first request it gives
    ''' the review its own session key for the entries it locks, fills the view-by list with the
    ''' session's labels, builds the grid's table, restores the user's last selection and warns
    ''' about entries another review holds. Called from the memorized invoices (pCalledFromMI) it
    ''' reviews the one project named in the link up to the scheduled date and processes it, as a
    ''' draft when ProcessAsDraft is set. A postback from the write-up/down window refreshes the row
    ''' it changed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        fp_GetBRSecurity(CStr(Session("gs_UserID")))

        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower.Replace("yyyy", "yy")

        If Not Page.IsPostBack Then
            BR_SessionGUID = Guid.NewGuid
            Session("BR_SessionGUID") = BR_SessionGUID
            Session("RowsWithModifiedExp") = ""
            Session("MessageDisplayed") = False

            ' The order follows the indexes that fp_FillFromToAjaxText and fp_GenerateBills use.
            cmbViewBy.Items.Clear()
            cmbViewBy.Items.Add(Session("Client_CustomLabel") & "")
            cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0") & "")
            cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Manager")
            cmbViewBy.Items.Add(Session("Client_CustomLabel") & " Group")
            cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Group")
            cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Manager Group")
            cmbViewBy.Items.Add(Session("Client_CustomLabel") & " Manager")
            cmbViewBy.Items.Add("Contract Type")

            subInitiliazeForm()
            ' The global settings' minimum bill amount, below which fp_RetrieveBills leaves a row out.
            ViewState("GSMinimumBillAmount") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", "0", False, "")
            fp_GetLastUserInfo()
            fp_FillFromToAjaxText()
            fp_IsBRLocked()

            If Request.QueryString("pCalledFromMI") <> "" Then
                cmbViewBy.SelectedIndex = 1
                txtIDFrom.Text = Request.QueryString("ID")
                txtIDTo.Text = Request.QueryString("ID")
                cmbPeriod.Text = "Custom"
                fp_SetDateForAutoBilling()
                cmdBegin_Click(True)
                ' The list sends CInt(Checked): -1 for a draft, 0 otherwise.
                fb_DraftInvoice = (Val(Request.QueryString("ProcessAsDraft")) <> 0)
                fp_ProcessInvoices()
                fb_DraftInvoice = False
            End If
        ElseIf Request(postEventSourceID) = "UpdateBRGrid" AndAlso hdnSelectedRowNumber.Value <> "" Then
            fp_UpdateBRGridAfterWUD(CInt(hdnSelectedRowNumber.Value))
            fp_UpdateRowTotals(CInt(hdnSelectedRowNumber.Value), "AmtNextDue", True)
            fp_UpdateGridTotals()
        End If

        fp_SetDateTextBoxVisibility()
    End Sub

    ''' <summary>
    ''' Binds f_daTransaction to TransactionTable, with the insert, update and delete commands built
    ''' from its select, and loads it as the "Transaction" table of f_dsTransaction that the
    ''' processing adds the new invoices to.
    ''' </summary>
    Private Sub fp_InitializeDataAdapter()
        Dim lcb As OleDbCommandBuilder

        f_cmdTranSel = New OleDbCommand("SELECT TransactionTable.* FROM TransactionTable", CType(Session("cnGlobal"), OleDbConnection))
        f_daTransaction = New OleDbDataAdapter(f_cmdTranSel)
        lcb = New OleDbCommandBuilder(f_daTransaction)
        lcb.ConflictOption = ConflictOption.OverwriteChanges
        f_cmdTranIns = lcb.GetInsertCommand
        f_cmdTranUpd = lcb.GetUpdateCommand
        f_cmdTranDel = lcb.GetDeleteCommand
        f_daTransaction.InsertCommand = f_cmdTranIns
        f_daTransaction.UpdateCommand = f_cmdTranUpd
        f_daTransaction.DeleteCommand = f_cmdTranDel

        If f_dsTransaction.Tables("Transaction") IsNot Nothing Then
            f_dsTransaction.Tables("Transaction").Clear()
        End If
        f_daTransaction.Fill(f_dsTransaction, "Transaction")
    End Sub

    ''' <summary>
    ''' The row arrays live only for one request, so a postback builds them again from the grid:
    ''' the bound cells hold the values fp_AddData put in each row, the row's boxes, checks and
    ''' lists hold what the user changed. Arrays that no grid cell holds stay empty.
    ''' </summary>
    Private Sub fp_ReFillArrays()
        Dim i As Integer
        Dim li_Max As Integer = gridBR.Rows.Count - 1
        Dim lRow As GridViewRow

        ReDim fs_Grp(li_Max) : ReDim fs_ProjID(li_Max) : ReDim fs_Description(li_Max)
        ReDim fs_ConType(li_Max) : ReDim fs_ConAmt(li_Max) : ReDim fs_InvNum(li_Max)
        ReDim fs_DueDate(li_Max) : ReDim fs_VenServiceAmt(li_Max) : ReDim fs_VenServiceTaxAmt(li_Max)
        ReDim fs_VenExpAmt(li_Max) : ReDim fs_VenExpTaxAmt(li_Max) : ReDim fs_HasRules(li_Max)
        ReDim fs_WUD(li_Max) : ReDim fs_ExpMarkup(li_Max) : ReDim fs_ClientRetAvail(li_Max)
        ReDim fs_ClientRetApplied(li_Max) : ReDim fs_ActualServiceAmt(li_Max) : ReDim fs_PONum(li_Max)
        ReDim fs_Memo2(li_Max) : ReDim fs_TermID(li_Max) : ReDim fs_CurID(li_Max)
        ReDim fs_AmtBilled(li_Max) : ReDim fs_AmtPaid(li_Max) : ReDim fs_AmtOwed(li_Max)
        ReDim fs_Hrs(li_Max) : ReDim fs_AmtBillable(li_Max) : ReDim fs_Exp(li_Max)
        ReDim fs_Retainer(li_Max) : ReDim fs_Discount(li_Max) : ReDim fs_AmtNextDue(li_Max)
        ReDim fs_Bill(li_Max) : ReDim fs_Joint(li_Max) : ReDim fs_ClientID(li_Max)
        ReDim fs_ParentProject(li_Max) : ReDim fs_PhaseDescription(li_Max) : ReDim fs_ProjectStatus(li_Max)
        ReDim fs_ClassID(li_Max) : ReDim fs_ARAccountID(li_Max) : ReDim fs_IncomeAccountID(li_Max)
        ReDim fs_ProjMgr(li_Max) : ReDim fs_Row(li_Max) : ReDim fs_BillSched(li_Max)
        ReDim fs_BSDCounter(li_Max) : ReDim fs_Memo(li_Max) : ReDim fs_RetPaid(li_Max)
        ReDim fs_RetApply(li_Max) : ReDim fs_RetAvail(li_Max) : ReDim fs_ExtraAmount(li_Max)
        ReDim fs_ExtraAmountBilledToDate(li_Max) : ReDim fs_ServiceAmt(li_Max) : ReDim fs_ExpAmt(li_Max)
        ReDim fs_ServiceTaxAmt(li_Max) : ReDim fs_ExpTaxAmt(li_Max) : ReDim fs_ProjJointFlag(li_Max)
        ReDim fs_InvDate(li_Max) : ReDim fs_CliConID(li_Max) : ReDim fs_MainServiceTax(li_Max)
        ReDim fs_MainExpenseTax(li_Max) : ReDim fs_MainServiceTaxAmt(li_Max) : ReDim fs_MainExpenseTaxAmt(li_Max)
        ReDim fs_PercentComplete(li_Max) : ReDim fs_TotalLabour(li_Max) : ReDim fs_TotalExpense(li_Max)
        ReDim fs_ServiceAmtBilledtoDate(li_Max) : ReDim fs_ServiceTaxAmtBilledtoDate(li_Max) : ReDim fs_MSTBilledToDate(li_Max)
        ReDim fs_METBilledToDate(li_Max) : ReDim fs_ExpAmtBilledtoDate(li_Max) : ReDim fs_ExpTaxAmtBilledToDate(li_Max)
        ReDim fs_USEDWUD(li_Max) : ReDim fs_RetainageAmt(li_Max) : ReDim fs_retainageTillDate(li_Max)
        ReDim fs_MaxRetainageAmt(li_Max) : ReDim fs_fixedFee(li_Max) : ReDim fs_fixedFeeToDate(li_Max)
        ReDim fs_ProjectFixedFee(li_Max) : ReDim fs_ExcludeServiceLineTaxes(li_Max) : ReDim fs_ExcludeExpenseLineTaxes(li_Max)
        ReDim fs_ExpensesPartOfContract(li_Max) : ReDim fs_SkipCustomInvoiceUpdate(li_Max) : ReDim fs_RetainagePayAmtToDate(li_Max)
        ReDim fs_ExtraTaxAmount(li_Max) : ReDim fs_ExtraExpAmount(li_Max) : ReDim fs_ExtraExpTaxAmount(li_Max)
        ReDim fs_ExtraTaxAmtBilledToDate(li_Max) : ReDim fs_ExtraExpAmountBilledToDate(li_Max) : ReDim fs_ExtraExpTaxAmtBilledToDate(li_Max)
        ReDim gs_LinkTEAttachments(li_Max) : ReDim gs_LinkELAttachments(li_Max)

        If ViewState("PercentCompleteArrayWithoutRounding") IsNot Nothing Then
            fs_PercentCompleteValueWithoutRounding = ViewState("PercentCompleteArrayWithoutRounding")
        Else
            ReDim fs_PercentCompleteValueWithoutRounding(li_Max)
        End If

        fi_Rows = li_Max + 1
        For i = 0 To li_Max
            lRow = gridBR.Rows(i)
            fs_ProjID(i) = gp_GetCellText(lRow, "ProjectID")
            fs_Description(i) = gp_GetCellText(lRow, "Description")
            fs_ConType(i) = gp_GetCellText(lRow, "ContractType")
            fs_ConAmt(i) = ff_CellAmount(lRow, "ContractAmount")
            fs_PONum(i) = gp_GetCellText(lRow, "ProjectPONum")
            fs_DueDate(i) = gp_GetCellText(lRow, "DueDate")
            fs_ClientRetAvail(i) = ff_CellAmount(lRow, "ClientRetAvail")
            fs_AmtBilled(i) = ff_CellAmount(lRow, "AmtBilled")
            fs_AmtPaid(i) = ff_CellAmount(lRow, "AmtPaid")
            fs_AmtOwed(i) = ff_CellAmount(lRow, "AmtOwed")
            fs_Hrs(i) = ff_CellAmount(lRow, "Hrs")
            fs_AmtBillable(i) = ff_CellAmount(lRow, "AmtBillable")
            fs_RetainageAmt(i) = ff_CellAmount(lRow, "RetainageAmt")
            fs_retainageTillDate(i) = ff_CellAmount(lRow, "RetainageTillDate")
            fs_MaxRetainageAmt(i) = ff_CellAmount(lRow, "MaxRetainageAmt")
            fs_fixedFee(i) = ff_CellAmount(lRow, "FixedFeeAmt")
            fs_ClientID(i) = gp_GetCellText(lRow, "ClientID")
            fs_ParentProject(i) = gp_GetCellText(lRow, "ParentProject")
            fs_PhaseDescription(i) = gp_GetCellText(lRow, "PhaseDescription")
            fs_ProjectStatus(i) = gp_GetCellText(lRow, "ProjectStatus")
            fs_ProjMgr(i) = gp_GetCellText(lRow, "ProjMgr")
            fs_Row(i) = gp_GetCellText(lRow, "Row")
            fs_IncomeAccountID(i) = gp_GetCellText(lRow, "IncomeAccountID")
            fs_Joint(i) = ff_CellFlag(lRow, "Joint")
            fs_BillSched(i) = ff_CellFlag(lRow, "BillSched")
            fs_ProjJointFlag(i) = CBool(ff_CellFlag(lRow, "ProjJointFlag"))
            If gp_GetCellText(lRow, "BSDCounter") <> "" Then fs_BSDCounter(i) = New Guid(gp_GetCellText(lRow, "BSDCounter"))
            fs_Memo(i) = gp_GetCellText(lRow, "Memo")
            fs_Memo2(i) = gp_GetCellText(lRow, "Memo2")
            fs_RetPaid(i) = ff_CellAmount(lRow, "RetPaid")
            fs_RetApply(i) = ff_CellAmount(lRow, "RetApply")
            fs_RetAvail(i) = ff_CellAmount(lRow, "RetAvail")
            fs_ExtraAmount(i) = ff_CellAmount(lRow, "ExtraAmount")
            fs_ExtraAmountBilledToDate(i) = ff_CellAmount(lRow, "ExtraAmountBilledToDate")
            fs_ExtraTaxAmtBilledToDate(i) = ff_CellAmount(lRow, "ExtraTaxAmtBilledToDate")
            fs_ExtraExpAmountBilledToDate(i) = ff_CellAmount(lRow, "ExtraExpAmountBilledToDate")
            fs_ExtraExpTaxAmtBilledToDate(i) = ff_CellAmount(lRow, "ExtraExpTaxAmtBilledToDate")
            fs_ServiceAmt(i) = ff_CellAmount(lRow, "ServiceAmt")
            fs_ExpAmt(i) = ff_CellAmount(lRow, "ExpAmt")
            fs_ServiceTaxAmt(i) = ff_CellAmount(lRow, "ServiceTaxAmt")
            fs_ExpTaxAmt(i) = ff_CellAmount(lRow, "ExpTaxAmt")
            fs_CliConID(i) = gp_GetCellText(lRow, "CliConID")
            fs_MainServiceTaxAmt(i) = ff_CellAmount(lRow, "MainServiceTaxAmt")
            fs_MainExpenseTaxAmt(i) = ff_CellAmount(lRow, "MainExpenseTaxAmt")
            fs_MainServiceTax(i) = ff_CellAmount(lRow, "MST")
            fs_MainExpenseTax(i) = ff_CellAmount(lRow, "MET")
            fs_TotalLabour(i) = ff_CellAmount(lRow, "TotalLabour")
            fs_TotalExpense(i) = ff_CellAmount(lRow, "TotalExpense")
            fs_ServiceAmtBilledtoDate(i) = ff_CellAmount(lRow, "ServiceAmtBilledtoDate")
            fs_fixedFeeToDate(i) = ff_CellAmount(lRow, "FixedFeeAmtBilledtoDate")
            fs_ServiceTaxAmtBilledtoDate(i) = ff_CellAmount(lRow, "ServiceTaxAmtBilledtoDate")
            fs_MSTBilledToDate(i) = ff_CellAmount(lRow, "MSTBilledToDate")
            fs_METBilledToDate(i) = ff_CellAmount(lRow, "METBilledToDate")
            fs_ExpTaxAmtBilledToDate(i) = ff_CellAmount(lRow, "ExpTaxAmtBilledToDate")
            fs_ExpAmtBilledtoDate(i) = ff_CellAmount(lRow, "ExpAmtBilledtoDate")
            fs_WUD(i) = ff_CellAmount(lRow, "WUD")
            fs_ExtraTaxAmount(i) = ff_CellAmount(lRow, "ExtraTaxAmount")
            fs_ExtraExpAmount(i) = ff_CellAmount(lRow, "ExtraExpAmount")
            fs_ExtraExpTaxAmount(i) = ff_CellAmount(lRow, "ExtraExpTaxAmount")
            fs_TermID(i) = gp_GetCellText(lRow, "TermID")
            fs_CurID(i) = gp_GetCellText(lRow, "CurrencyID")

            ' What the user can change in the row.
            fs_Bill(i) = IIf(CType(lRow.FindControl("chkBill"), CheckBox).Checked, "-1", "0")
            fs_Grp(i) = CType(lRow.FindControl("txtGrp"), TextBox).Text.Trim
            fs_Discount(i) = ff_BoxAmount(lRow, "txtDiscount")
            fs_Retainer(i) = ff_BoxAmount(lRow, "txtRetainer")
            fs_Exp(i) = ff_BoxAmount(lRow, "txtExpenses")
            fs_AmtNextDue(i) = ff_BoxAmount(lRow, "txtAmtNextDue")
            fs_PercentComplete(i) = ff_BoxAmount(lRow, "txtPercentComplete")
            fs_InvDate(i) = CType(lRow.FindControl("txtInvDate"), TextBox).Text.Trim
            fs_ClassID(i) = CType(lRow.FindControl("ddClassID_BR"), DropDownList).SelectedValue
            fs_ARAccountID(i) = CType(lRow.FindControl("ddARAccountID_BR"), DropDownList).SelectedValue
        Next
    End Sub

    ''' <summary>
    ''' Works out a bill row again after one of its figures changed. PercentComplete bills that
    ''' share of the contract (PrintAmtPercent); Discount, Retainer and Expense take the amount due
    ''' from the row's service, expense and tax figures less discount and retainer, the sum the
    ''' detail windows use; AmtNextDue, set by the user or by the caller, works out the retainage
    ''' held from it. pFromDetails tells that the caller has already written the amount due.
    ''' </summary>
    Private Sub fp_UpdateRowTotals(ByVal pRowIndex As Integer, ByVal pColumn As String, ByVal pFromDetails As Boolean)
        Dim lRow As GridViewRow = gridBR.Rows(pRowIndex)
        Dim ldecAmtDue As Decimal

        Try
            fp_ReFillArrays()
            Select Case pColumn
                Case "PercentComplete"
                    PrintAmtPercent(pRowIndex)
                    lRow.Cells(gp_GetCellIndex(gridBR, "ServiceAmt")).Text = fs_ServiceAmt(pRowIndex)
                    lRow.Cells(gp_GetCellIndex(gridBR, "ServiceTaxAmt")).Text = fs_ServiceTaxAmt(pRowIndex)
                    lRow.Cells(gp_GetCellIndex(gridBR, "MainServiceTaxAmt")).Text = fs_MainServiceTaxAmt(pRowIndex)
                    lRow.Cells(gp_GetCellIndex(gridBR, "MainExpenseTaxAmt")).Text = fs_MainExpenseTaxAmt(pRowIndex)
                    lRow.Cells(gp_GetCellIndex(gridBR, "WUD")).Text = fs_WUD(pRowIndex)
                    CType(lRow.FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(fs_AmtNextDue(pRowIndex), gs_DecimalPlacesForAmounts)

                Case "Discount", "Retainer", "Expense"
                    ldecAmtDue = CDec(fs_ServiceAmt(pRowIndex)) + CDec(fs_ServiceTaxAmt(pRowIndex)) + CDec(fs_Exp(pRowIndex)) _
                        + CDec(fs_MainServiceTaxAmt(pRowIndex)) + CDec(fs_MainExpenseTaxAmt(pRowIndex)) _
                        - CDec(fs_Discount(pRowIndex)) - CDec(fs_Retainer(pRowIndex))
                    If fs_ConType(pRowIndex) = "Recurring + Hourly" Then
                        ldecAmtDue = ldecAmtDue + CDec(fs_fixedFee(pRowIndex))
                    End If
                    CType(lRow.FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(ldecAmtDue, gs_DecimalPlacesForAmounts)

                Case "AmtNextDue"
                    If Not pFromDetails Then
                        CType(lRow.FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(fs_AmtNextDue(pRowIndex), gs_DecimalPlacesForAmounts)
                    End If
                    fp_calculateRetainage(pRowIndex)
                    lRow.Cells(gp_GetCellIndex(gridBR, "RetainageAmt")).Text = FormatNumber(fs_RetainageAmt(pRowIndex), gs_DecimalPlacesForAmounts)
            End Select
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' A grid amount as a plain number: empty cells and the currency sign are dropped.
    ''' </summary>
    Private Function ff_CellAmount(ByVal pRow As GridViewRow, ByVal pField As String) As String
        Dim ls As String = gp_GetCellText(pRow, pField).Trim
        If ls = "" Then Return "0"
        Return CStr(Decimal.Parse(ls, System.Globalization.NumberStyles.Currency))
    End Function

    Private Function ff_BoxAmount(ByVal pRow As GridViewRow, ByVal pBoxID As String) As String
        Dim ls As String = CType(pRow.FindControl(pBoxID), TextBox).Text.Trim
        If ls = "" Then Return "0"
        Return CStr(Decimal.Parse(ls.Replace("%", ""), System.Globalization.NumberStyles.Currency))
    End Function

    ''' <summary>
    ''' A yes/no cell as the "-1"/"0" the arrays hold; an empty cell is "0".
    ''' </summary>
    Private Function ff_CellFlag(ByVal pRow As GridViewRow, ByVal pField As String) As String
        Dim ls As String = gp_GetCellText(pRow, pField).Trim
        If ls = "" Then Return "0"
        Return IIf(CBool(ls), "-1", "0")
    End Function

End Class
