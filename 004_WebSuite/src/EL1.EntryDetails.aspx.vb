' Loads one expense log entry into the page's edit panel and sets which actions the user may take
' on it. GetExpenseEntryDetails takes the entry ID from the ELID query string or from the grid's
' selected row. It queries ExpenseLog joined to Project with literal syntax chosen by the
' session's data provider, and copies the row into text boxes, check boxes, hidden fields and
' Previous* session keys. It then turns the save, delete, approve and attach links on or off from
' the row's billed, posted and approval values, the session permission flags and the closing date.
' Finally it registers client script when the entry is linked to AP or already carries a
' TransactionID.
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Jayrock.Json.Conversion

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "Procedures for grdExpense Details: Selection, Undo, KeyDown, SeletectedIndex"
    Private Sub GetExpenseEntryDetails()
        ' Cleared first so that an early exit below never leaves the previous entry's linked-to-AP
        ' flag in place.
        ViewState("ELLinkedToAP") = Nothing
        Session("ViewMode") = "Edit"
        fp_HideEditPanel(False)
        Dim dtTemp As DataTable
        Dim sELID As String
        Dim bIsActionSelectEntry As Boolean = False

        ' A SELECTENTRY operation lets the entry load even when no employee or project is chosen
        ' in txtEmpProj.
        If Not Request.QueryString("operation") Is Nothing Then
            If Request.QueryString("operation").ToString.ToUpper = "SELECTENTRY" Then
                bIsActionSelectEntry = True
            End If
        End If

        ' With no employee/project filter and no select-entry request, the grid and totals panel
        ' are hidden and nothing is loaded.
        If txtEmpProj.Text = String.Empty And bIsActionSelectEntry = False Then
            gridEL.Visible = False
            'started using style... must use between 'visible' and 'display' good rulee ;)
            gridEL.Style.Add("display", "none")
            gridEL.Style.Add("top", "640px")

            pnlTotal.Style.Item("visibility") = "hidden"
            pnlTotal.Style.Item("display") = "none"
            chkShowTotals.Checked = False

            Exit Sub
        End If

        ' Defaults the selection to the first row so a selected item exists when the ID is read
        ' from the grid below.
        If gridEL.Items.Count > 0 Then
            If gridEL.SelectedItem Is Nothing Then
                gridEL.SelectedIndex = 0
            End If
        End If
        gridEL.PageSize = CInt(ddRows.SelectedValue)


        'is the query string available or should we use selectedItem index
        If Not Request.QueryString("ELID") Is Nothing Then
            ' An ELID in the query string takes precedence over the grid; otherwise the ID is read
            ' from cell 2 of the selected row.
            sELID = Request.QueryString("ELID")
        Else
            sELID = gridEL.SelectedItem.Cells(2).Text
        End If

        If sELID = String.Empty Then Exit Sub
        Dim gELID As Guid
        ' Only a string in GUID form goes on; anything else ends the method silently. The string
        ' sELID, not the parsed value, is what goes inside the braces of the query text.
        If Not Guid.TryParse(sELID, gELID) Then Exit Sub
        dtTemp = New DataTable()

        Dim dDate As Date
        Dim dDatePaid As Date
        Dim sIncomeAccount As String
        Dim sExpenseAccount As String
        Dim sELMemo As String = String.Empty
        Dim sProj As String = String.Empty
        Dim sSQL As String = ""

        '----------------------------------------------------------------------------------------------------        
        'prepare a query statement
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' JET compares ELID against a {guid {...}} literal and aliases EmployeeID and
            ' ProjectID explicitly; the other branch compares against a quoted '{...}' string and
            ' picks those columns up through the *.
            sSQL = "SELECT Project.ProjectName," _
            & "ExpenseLog.EmployeeID AS EmployeeID, " _
            & "ExpenseLog.ProjectID AS ProjectID, " _
            & "ExpenseLog.CurrencyID AS CurrencyID, " _
            & "ExpenseLog.IncomeAccountID AS IncomeAccountID, " _
            & "ExpenseLog.ExpenseAccountID AS ExpenseAccountID," _
            & "ExpenseLog.ClassID AS ClassID, " _
            & "* FROM ExpenseLog " _
            & "INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID " _
            & "WHERE ExpenseLog.ELID={guid {" & sELID _
            & "}};"
            dtTemp = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), False)
        Else
            sSQL = "SELECT Project.ProjectName, " _
            & "ExpenseLog.CurrencyID AS CurrencyID, " _
            & "ExpenseLog.IncomeAccountID AS IncomeAccountID, " _
            & "ExpenseLog.ExpenseAccountID AS ExpenseAccountID," _
            & "ExpenseLog.ClassID AS ClassID, " _
            & "* FROM ExpenseLog " _
            & "INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID " _
            & "WHERE ExpenseLog.ELID='{" & sELID _
            & "}';"
            dtTemp = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), False)
        End If
        '-----------------------------------------------------------------------------------------------------

        txtELID.Text = sELID
        sIncomeAccount = ""
        sExpenseAccount = ""


        ' With no table or no row, the method returns and every other field keeps the values it
        ' had before.
        If dtTemp Is Nothing Then
            Exit Sub
        ElseIf dtTemp.Rows.Count < 1 Then
            Exit Sub
        End If
        ' An entry saved without a foreign cost (the simple expense log's) costs its ELCost.
        If IsDBNull(dtTemp.Rows(0).Item("ELCostForeign")) Then dtTemp.Rows(0).Item("ELCostForeign") = dtTemp.Rows(0).Item("ELCost")

        ' If ELDate is null, dDate keeps Date's default of 01/01/0001. That value is what appears
        ' in txtNewDate, and it also falls on or before any closing date in the check near the
        ' end, which turns Save off.
        If Not IsDBNull(dtTemp.Rows(0).Item("ELDate")) Then
            dDate = CDate(dtTemp.Rows(0).Item("ELDate"))
        End If

        txtNewDate.Text = CStr(dDate)

        If Not IsDBNull(dtTemp.Rows(0).Item("DatePaid")) Then
            dDatePaid = CDate(dtTemp.Rows(0).Item("DatePaid"))
            txtddMonthPaid.Text = CStr(dDatePaid)
        Else
            ' A null DatePaid shows the date-format placeholder instead of a date.
            txtddMonthPaid.Text = "MM/DD/YYYY"
        End If

        sProj = CStr(dtTemp.Rows(0).Item("ProjectID"))

        ' For view index 0 or 2, txtEmpProj holds the employee and txtEmpProj2 the project; for
        ' any other index the two are swapped. The project name is filled in either way.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtEmpProj2.Text = CStr(dtTemp.Rows(0).Item("ProjectID"))
            txtProjectName.Text = CStr(dtTemp.Rows(0).Item("ProjectName"))
            txtEmpProj.Text = CStr(dtTemp.Rows(0).Item("EmployeeID"))
        Else
            txtEmpProj2.Text = CStr(dtTemp.Rows(0).Item("EmployeeID"))
            txtEmpProj.Text = CStr(dtTemp.Rows(0).Item("ProjectID"))
            txtProjectName.Text = CStr(dtTemp.Rows(0).Item("ProjectName"))
        End If
        ' The Previous* session keys hold the employee, expense, units, cost and markup exactly as
        ' loaded from the row.
        Session("PreviousEmpID") = dtTemp.Rows(0).Item("EmployeeID")

        txtExpense.Text = CStr(dtTemp.Rows(0).Item("ExpID"))
        Session("PreviousExpID") = dtTemp.Rows(0).Item("ExpID")

        ' Appending "" turns a DBNull into an empty string before it reaches the text box.
        txtELDescription.Text = dtTemp.Rows(0).Item("ELDescription") & "" 'Description

        txtUnits.Text = CStr(dtTemp.Rows(0).Item("ELUnits"))
        Session("PreviousELUnits") = dtTemp.Rows(0).Item("ELUnits")
        hdnActualUnits.Value = CStr(dtTemp.Rows(0).Item("ELUnits"))

        txtCost.Text = CStr(dtTemp.Rows(0).Item("ELCost"))
        Session("PreviousELCost") = dtTemp.Rows(0).Item("ELCost")

        txtMU.Text = CStr(dtTemp.Rows(0).Item("ELMarkup"))
        Session("PreviousMarkUP") = dtTemp.Rows(0).Item("ELMarkup")
        hdnActualMU.Value = CStr(dtTemp.Rows(0).Item("ELMarkup"))

        'Enhancement 1383
        If Session("gi_ELShowCostAmount") = True Then
            ' The cost amount is foreign cost times units, for example 12.50 × 4 = 50.00,
            ' formatted to gs_DecimalPlacesForAmounts. The box is read-only in both branches and
            ' is left empty when the session flag is off.
            txtCostAmt.Text = FormatNumber(dtTemp.Rows(0).Item("ELCostForeign") * dtTemp.Rows(0).Item("ELUnits"), gs_DecimalPlacesForAmounts)
            txtCostAmt.Attributes.Add("readonly", "readonly")
        Else
            txtCostAmt.Text = ""
            txtCostAmt.Attributes.Add("readonly", "readonly")
        End If


        ' The hidden fields keep the unformatted values next to the formatted text shown to the
        ' user.
        txtchgAmt.Text = FormatNumber(dtTemp.Rows(0).Item("ELChgAmt"), gs_DecimalPlacesForAmounts)
        hdnActualChargeAmt.Value = CStr(dtTemp.Rows(0).Item("ELChgAmt"))

        txtELTax1.Text = FormatNumber(dtTemp.Rows(0).Item("ELTax1"), gs_DecimalPlacesForAmounts)
        txtELTax2.Text = FormatNumber(dtTemp.Rows(0).Item("ELTax2"), gs_DecimalPlacesForAmounts)
        txtELTax3.Text = FormatNumber(dtTemp.Rows(0).Item("ELTax3"), gs_DecimalPlacesForAmounts)
        txtELPurchaseTaxRate.Text = FormatNumber(dtTemp.Rows(0).Item("PurchaseTaxRate"), gs_DecimalPlacesForAmounts)

        sELMemo = CStr(dtTemp.Rows(0).Item("ELMemo") & "")

        If sELMemo <> "" Then
            ' The memo is stored as RTF and shown as plain text; an empty memo skips the
            ' conversion.
            sELMemo = CRTF2Text(sELMemo)
        End If
        txtELMemo.Text = sELMemo

        If Not IsDBNull(dtTemp.Rows(0).Item("ELBillable")) Then
            chkBillable.Checked = CBool(dtTemp.Rows(0).Item("ELBillable"))
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ELPosted")) Then
            chkApproved.Checked = CBool(dtTemp.Rows(0).Item("ELPosted"))
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("Reimbursable")) Then
            chkReimb.Checked = CBool(dtTemp.Rows(0).Item("Reimbursable"))
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ELPaid")) Then
            chkPaid.Checked = CBool(dtTemp.Rows(0).Item("ELPaid"))
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ELFlag1")) Then
            chkFlag1.Checked = CBool(dtTemp.Rows(0).Item("ELFlag1"))
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ELFlag2")) Then
            chkFlag2.Checked = CBool(dtTemp.Rows(0).Item("ELFlag2"))
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ELFlag3")) Then
            chkFlag3.Checked = CBool(dtTemp.Rows(0).Item("ELFlag3"))
        End If
        ' A paid entry locks the reimbursable box.
        If chkPaid.Checked Then
            chkReimb.Enabled = False
        Else
            chkReimb.Enabled = True
        End If

        ' Any nonzero ApprovalStatus ticks the submit box; a null value clears it.
        If Not IsDBNull(dtTemp.Rows(0).Item("ApprovalStatus")) Then
            chkSubmit.Checked = CBool(dtTemp.Rows(0).Item("ApprovalStatus"))
        Else
            chkSubmit.Checked = False
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ELBilled")) Then
            ' For ELBilled "P", Save and Delete follow gi_ELAllowBilledEdit. In the other branches
            ' the links are only ever turned on, so when a permission flag is false they keep
            ' their earlier state until the update check near the end.
            If dtTemp.Rows(0).Item("ELBilled") = "P" Then
                chkBillStatus.Checked = True
                If Session("gi_ELAllowBilledEdit") = False Then
                    lnkSave.Enabled = False
                    lnkDelete.Enabled = False
                Else
                    lnkSave.Enabled = True
                    lnkDelete.Enabled = True
                End If
            Else
                chkBillStatus.Checked = False
                If Session("giELAllowUpdate") = True Then
                    lnkSave.Enabled = True
                End If
                If Session("giELAllowDelete") = True Then
                    lnkDelete.Enabled = True
                End If
            End If
        Else
            If Session("giELAllowUpdate") = True Then
                lnkSave.Enabled = True
            End If
            If Session("giELAllowDelete") = True Then
                lnkDelete.Enabled = True
            End If
        End If

        ' A posted entry locks Save, Delete and Approve unless posted entries may be edited.
        If chkApproved.Checked = True AndAlso Session("gi_ELAllowPostedEdit") = False Then
            lnkSave.Enabled = False
            lnkDelete.Enabled = False
            lnkApprove.Enabled = False
        End If

        If chkApproved.Checked = True Then
            ' Example: a posted entry with ELBilled "B", posted edit off, and both billed edit and
            ' update on. The line above disables Save and Approve, the ElseIf here turns them back
            ' on, and Delete stays off.
            If Not IsDBNull(dtTemp.Rows(0).Item("ELBilled")) AndAlso (dtTemp.Rows(0).Item("ELBilled") <> "P" And dtTemp.Rows(0).Item("ELBilled") <> "B") Then
                If Session("gi_ELAllowPostedEdit") = False Then
                    lnkSave.Enabled = False
                    lnkApprove.Enabled = False
                End If
            ElseIf Not IsDBNull(dtTemp.Rows(0).Item("ELBilled")) AndAlso (Session("gi_ELAllowBilledEdit") = True And Session("giELAllowUpdate") = True) Then
                lnkSave.Enabled = True
                lnkApprove.Enabled = True
            End If
        End If

        'Additional Levels of Taxes
        If Session("ShowTax1FieldforEE") = False Then
            ' Each tax field sets both display and visibility so that the box stays hidden or
            ' shown whichever style the client checks.
            txtELTax1.Style.Add("display", "none")
            txtELTax1.Style.Add("visibility", "hidden")
            lblELTax1.Visible = False
        Else
            txtELTax1.Style.Add("display", "block")
            txtELTax1.Style.Add("visibility", "visible")
            lblELTax1.Visible = True
        End If
        If Session("ShowTax2FieldforEE") = False Then
            txtELTax2.Style.Add("display", "none")
            txtELTax2.Style.Add("visibility", "hidden")
            lblELTax2.Visible = False
        Else
            txtELTax2.Style.Add("display", "block")
            txtELTax2.Style.Add("visibility", "visible")
            lblELTax2.Visible = True
        End If
        If Session("ShowTax3FieldforEE") = False Then
            txtELTax3.Style.Add("display", "none")
            txtELTax3.Style.Add("visibility", "hidden")
            lblELTax3.Visible = False
        Else
            txtELTax3.Style.Add("display", "block")
            txtELTax3.Style.Add("visibility", "visible")
            lblELTax3.Visible = True
        End If


        'Although, the field was converted to allow classifications (Various Presentations of Expenses,
        '       Labor by Employee, Material and Subs, etc) the label in the record was left as "Billable"
        If Not IsDBNull(dtTemp.Rows(0).Item("ELBillable")) Then chkBillable.Checked = dtTemp.Rows(0).Item("ELBillable") & ""
        ' A null classification becomes an empty string.
        txtClassification.Text = dtTemp.Rows(0).Item("Classification") & ""

        ' ELBilled "L" locks the panel. fp_SetSecurity runs after the lock in both branches, and
        ' in this branch the flag boxes and Approve are then disabled individually.
        If Not IsDBNull(dtTemp.Rows(0).Item("ELBilled")) AndAlso dtTemp.Rows(0).Item("ELBilled") = "L" Then
            fp_LockForEdit(True)
            fp_SetSecurity()
            '#2397
            chkBillable.Enabled = False
            chkPaid.Enabled = False
            chkApproved.Enabled = False
            chkReimb.Enabled = False
            lnkApprove.Enabled = False
        Else
            fp_LockForEdit(False)
            fp_SetSecurity()

            'Disabling New button while in ShowExpenseEntryDetails mode
            If Not Request.QueryString("ShowExpenseEntryDetails") Is Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                lnkNew.Enabled = False
            End If
        End If

        If Not IsDBNull(dtTemp.Rows(0).Item("IncomeAccountID")) Then
            sIncomeAccount = CStr(dtTemp.Rows(0).Item("IncomeAccountID"))
        Else
            sIncomeAccount = ""
        End If
        If Not IsDBNull(dtTemp.Rows(0).Item("ExpenseAccountID")) Then
            sExpenseAccount = CStr(dtTemp.Rows(0).Item("ExpenseAccountID"))
        Else
            sExpenseAccount = ""
        End If


        ' When the session account table has rows, the income and expense boxes show that table's
        ' ID column for the stored AccountID. If Select finds no match, indexing (0) throws, and
        ' the catch shows the raw AccountID instead. An empty ID or "12000" leaves its box blank.
        If Not Session("ELIncomeExpenseAccountTableAJAX") Is Nothing Then
            '"2 Digit" Scenario
            Dim dtiectemp As DataTable
            Dim drCodes As DataRow
            dtiectemp = CType(Session("ELIncomeExpenseAccountTableAJAX"), DataTable)
            If Not dtiectemp Is Nothing Then
                If dtiectemp.Rows.Count > 0 Then
                    txtIncomeAccount.Text = ""
                    txtExpenseAccount.Text = ""

                    If sIncomeAccount <> "" AndAlso sIncomeAccount <> "12000" Then
                        Try
                            drCodes = dtiectemp.Select("AccountID='" & sIncomeAccount & "'")(0)
                            txtIncomeAccount.Text = drCodes("ID") 'Acct ID 2 Digit
                        Catch ex As Exception
                            txtIncomeAccount.Text = sIncomeAccount 'Acct Id
                        End Try
                    End If

                    If sExpenseAccount <> "" AndAlso sExpenseAccount <> "12000" Then
                        Try
                            drCodes = dtiectemp.Select("AccountID='" & sExpenseAccount & "'")(0)
                            txtExpenseAccount.Text = drCodes("ID") 'Acct ID 2 Digit
                        Catch ex As Exception
                            txtExpenseAccount.Text = sExpenseAccount 'Acct Id
                        End Try
                    End If
                    drCodes = Nothing
                End If
            End If
            dtiectemp = Nothing
        End If
        'End 2-Digit case

        hdnClassID.Value = dtTemp.Rows(0).Item("ClassID").ToString()
        txtClass.Text = gf_GetClassName(hdnClassID.Value)


        'cstm1..6
        TxtCstm1.Text = dtTemp.Rows(0).Item("Other1") & ""
        TxtCstm2.Text = dtTemp.Rows(0).Item("Other2") & ""
        TxtCstm3.Text = dtTemp.Rows(0).Item("Other3") & ""
        TxtCstm4.Text = dtTemp.Rows(0).Item("Other4") & ""
        TxtCstm5.Text = dtTemp.Rows(0).Item("Other5") & ""
        TxtCstm6.Text = dtTemp.Rows(0).Item("Other6") & ""

        ' Everything from here to the Catch shares one handler. A failure anywhere inside is only
        ' traced. The remaining fields in the
        ' block stay as they were, and the permission checks below still run.
        Try
            ' Only the exact text "0" clears these boxes; a null value becomes "" and so leaves
            ' the box ticked.
            If dtTemp.Rows(0).Item("ELXtra") & "" = "0" Then
                chkELXtra.Checked = False
            Else
                chkELXtra.Checked = True
            End If

            'Field to display or hide Expense Comments on Invoice
            If dtTemp.Rows(0).Item("ShowMemoOnInvoice") & "" = "0" Then
                chkShowELMemoOnInvoice.Checked = False
            Else
                chkShowELMemoOnInvoice.Checked = True
            End If

            'Field to display or hide Expense Comments on Journal
            If dtTemp.Rows(0).Item("ShowMemoOnJournal") & "" = "0" Then
                chkShowELMemoOnJournal.Checked = False
            Else
                chkShowELMemoOnJournal.Checked = True
            End If

            Dim dForeignEntryTotal As Decimal = 0
            Dim dtCMTemp As DataRowCollection
            Dim sCountry As String = ""
            Dim sCurrSym2 As String = ""
            Dim sCurrID2 = ""
            Dim sCurrMult2 As String = ""

            'multi-currencies
            If Not IsDBNull(dtTemp.Rows(0).Item("CurrencyID")) Then
                sSQL = "SELECT Country,CurrencySymbol,CurrencyID,CurrentMultiplier FROM CurrencyMultiplier WHERE "

                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    sSQL &= " CurrencyID = '{" & dtTemp.Rows(0).Item("CurrencyID").ToString & "}';"
                Else
                    sSQL &= " CurrencyID = {guid {" & dtTemp.Rows(0).Item("CurrencyID").ToString & "}};"
                End If
                dtCMTemp = Nothing
                dtCMTemp = gf_GetDataRows(sSQL)
                sCurrID2 = dtTemp.Rows(0).Item("CurrencyID").ToString
                ' With no CurrencyMultiplier row, the multiplier and symbol stay empty and the
                ' selection below is cleared.
                If dtCMTemp IsNot Nothing AndAlso dtCMTemp.Count > 0 Then
                    sCurrMult2 = dtCMTemp(0).Item("CurrentMultiplier") & ""
                    sCurrSym2 = dtCMTemp(0).Item("CurrencySymbol") & ""
                    sCountry = dtCMTemp(0).Item("Country") & ""
                End If

                ddELCurrency.SelectedIndex = ddELCurrency.Items.IndexOf(ddELCurrency.Items.FindByValue(sCurrID2 & "|" & sCurrMult2 & "|" & sCurrSym2))
                dtCMTemp = Nothing
                sSQL = ""
            Else
                ddELCurrency.SelectedIndex = 0
            End If

            hdnActualForeignCost.Value = dtTemp.Rows(0).Item("ELCostForeign") & ""
            txtForeignCost.Text = FormatNumber(dtTemp.Rows(0).Item("ELCostForeign") & "", gs_DecimalPlacesForRates)

            ' Units times foreign cost has the purchase tax removed, then markup and the three
            ' taxes are applied. Example: 2 × 110 = 220, divided by 1.10 for a 10% purchase tax
            ' gives 200; a 10% markup gives 220, and taxes of 5 + 0 + 0 give 231.
            dForeignEntryTotal = CDec((dtTemp.Rows(0).Item("ELUnits") * dtTemp.Rows(0).Item("ELCostForeign")) / (1 + (CDbl(gf_ConvertNumToUSDecimal(txtELPurchaseTaxRate.Text.Trim())) / 100)))
            txtForeignAmount.Text = FormatNumber(dForeignEntryTotal * (1 + (dtTemp.Rows(0).Item("ELMarkup") / 100)) * (1 + (dtTemp.Rows(0).Item("ELTax1") + dtTemp.Rows(0).Item("ELTax2") + dtTemp.Rows(0).Item("ELTax3")) / 100), gs_DecimalPlacesForAmounts)

            ' Holds the same result unrounded, so client-side figures start from the full value
            ' rather than the formatted text.
            hdnActualForeignAmount.Value = dForeignEntryTotal * (1 + (dtTemp.Rows(0).Item("ELMarkup") / 100)) * (1 + (dtTemp.Rows(0).Item("ELTax1") + dtTemp.Rows(0).Item("ELTax2") + dtTemp.Rows(0).Item("ELTax3")) / 100)

            'End Multi-currencies

            If Not IsDBNull(dtTemp.Rows(0).Item("CurrencyMultiplier")) Then
                ' When the row's multiplier is null, the box keeps whatever text it had.
                txtCurrencyMultiplier.Text = CDbl(dtTemp.Rows(0).Item("CurrencyMultiplier"))
            End If

            ' Cleared first so that a failure in the call below leaves Nothing instead of the
            ' previous entry's total. The eight parameters are cost, units, markup, tax 1 to 3,
            ' ELXtra and ELBillable, in that order.
            Session("ELOriginalTotalAmount") = Nothing
            Dim dtParam As Object()
            ReDim dtParam(7)
            dtParam(0) = dtTemp.Rows(0).Item("ELCost")
            dtParam(1) = dtTemp.Rows(0).Item("ELUnits")
            dtParam(2) = dtTemp.Rows(0).Item("ELMarkup")
            dtParam(3) = dtTemp.Rows(0).Item("ELTax1")
            dtParam(4) = dtTemp.Rows(0).Item("ELTax2")
            dtParam(5) = dtTemp.Rows(0).Item("ELTax3")
            dtParam(6) = dtTemp.Rows(0).Item("ELXtra")
            dtParam(7) = dtTemp.Rows(0).Item("ELBillable")

            Session("ELOriginalTotalAmount") = ff_ContractAmountSpentByCurrentEntry(Session("ExpPartofContract"), dtParam, True)


        Catch exHandled As Exception
            System.Diagnostics.Trace.Write(exHandled.Message)
        End Try

        'If expense entry is submitted (1) or rejected (3), only allow save/approve when editing submitted entries is allowed
        If dtTemp.Rows(0).Item("ApprovalStatus") & "" = "1" OrElse dtTemp.Rows(0).Item("ApprovalStatus") & "" = "3" Then
            If Session("gi_AllowEditSubmittedEL") = False Then
                lnkSave.Enabled = False
                lnkApprove.Enabled = False
            End If
        End If

        '#2349
        If Session("gs_ClosingDate") IsNot Nothing AndAlso Not (Session("gs_ClosingDate").ToString().Trim() = "") Then
            If Date.Compare(dDate, CDate(Session("gs_ClosingDate"))) <= 0 Then
                lnkSave.Enabled = False
            End If
        End If
        ' Runs last among the Save rules, so no earlier branch can leave Save enabled without
        ' update permission.
        If Session("giELAllowUpdate") = False Then
            lnkSave.Enabled = False
        End If

        ' Ticks the chkSelected box in the first cell of the loaded row.
        If Not gridEL.SelectedItem Is Nothing Then
            CType(gridEL.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True
        End If

        dtTemp.Dispose()

        If sELID.ToString() <> "" Then
            ' The workflow link opens a popup that receives the entry's ID as pTEID.
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" + sELID.ToString() + "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        fp_PopulateClassification()

        'Get Linked Files Count
        Dim iLinkFilesCount2 As Integer = 0
        ' The string returned by the linked-files count call becomes the attach link's tooltip.
        Dim sLinkFilesProcessId = mdlGProc.gf_GetLinkFilesCount(1, txtELID.Text.Trim(), iLinkFilesCount2)
        lnkAttachFiles.ToolTip = sLinkFilesProcessId
        ' An entry linked to AP gets the 'LinkedToAP' client disable and returns at once. In that
        ' case the TransactionID check is skipped and hdnisBilledSelected is not set.
        ViewState("ELLinkedToAP") = gf_TEELLinkedToAP(sELID, "")
        If ViewState("ELLinkedToAP") = True Then
            Page.ClientScript.RegisterStartupScript(GetType(EL1), "Alert1Message", "<script language=Javascript>disableElementsOnBilledEntry('LinkedToAP'); </script>")
            Exit Sub
        Else
            ' A non-empty TransactionID marks the entry as billed. Without billed edit, the client
            ' script disables everything; with billed edit and update permission it runs with an
            ' empty argument; otherwise no script is registered. Every branch uses the key
            ' "Alert1Message", so at most one of these scripts is registered per request.
            If Not String.IsNullOrEmpty(dtTemp.Rows(0)("TransactionID").ToString()) Then '"1": Transcation was already Billed out to customer
                hdnisBilledSelected.Value = "True"
                If Session("gi_ELAllowBilledEdit") = False Then
                    lnkAttachFiles.Enabled = True
                    Page.ClientScript.RegisterStartupScript(GetType(EL1), "Alert1Message", "<script language=Javascript>disableElementsOnBilledEntry('Disable All'); </script>")
                ElseIf Session("giELAllowUpdate") = True Then
                    lnkAttachFiles.Enabled = True
                    Page.ClientScript.RegisterStartupScript(GetType(EL1), "Alert1Message", "<script language=Javascript>disableElementsOnBilledEntry(''); </script>")
                End If
            Else
                hdnisBilledSelected.Value = "False"
            End If
        End If

    End Sub
#End Region

End Class
