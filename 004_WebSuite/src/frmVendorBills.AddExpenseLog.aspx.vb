Partial Public Class frmVendorBills
    Inherits BasePage


    ''' <summary>
    ''' Saves the expense-log row linked to the vendor bill item being edited. If a row already
    ''' exists for the bill, it builds and runs a single UPDATE statement. Otherwise it inserts a
    ''' new row through a data adapter, then refreshes the previous-bill grid and hides the edit
    ''' panel. The optional flag only matters when a grid row is selected: in that case nothing is
    ''' saved and control passes to btnAdd_Click.
    ''' </summary>
    Private Sub fp_AddNew2EL(Optional ByVal lb_IsEntryBilled As Boolean = False)

        ' A selected grid row plus a billed entry means the entry is not edited. The selection is
        ' cleared first so that btnAdd_Click starts from an unselected grid, and the method leaves
        ' before any permission check or database work.
        If gridVendorBillsItems.SelectedIndex <> -1 Then
            If lb_IsEntryBilled Then
                gridVendorBillsItems.SelectedIndex = -1
                btnAdd_Click(Nothing, Nothing)
                Exit Sub
            End If
        End If
        ' Editing needs the update right from the session, but new mode bypasses that check. When
        ' blocked, a client-side modal alert is registered on the page and the edit panel is
        ' hidden, so the caller sees no save and no exception.
        If Session("giVB_AllowUpdate") = False AndAlso Not Session("NewMode") = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have  permission to Update Record, Please contact your System Administrator.'); </script>")
            HideControls("Hide Edit Panel")
            Exit Sub
        End If

        Dim ls_sql As String = ""
        Dim ls_ExID As String = ""
        Dim ls_ClassID As String = ""
        Dim ld_CostRate As Double
        Dim ld_ChargeRate As Double
        Dim ld_PurchaseTaxRate As Double
        Dim ld_MiscRate1 As Double
        Dim ld_MiscRate2 As Double
        Dim ld_MiscRate3 As Double
        Dim ld_default_ELChgAmount As Double
        ' Starting at 0 means an empty markup box turns into a factor of exactly 1 in the update
        ' branch below, so no markup is applied.
        Dim ld_markup As Double = 0
        Dim ld_DefaultMarkup As Double
        Dim ls_oldBillable As Boolean = False
        Dim ls_ExRateID As String = ""
        Dim lb_TaxExempt As Boolean = False
        Dim ls_IncomeAccountID As String = ""
        Dim ls_ExpenseAccountID As String = ""
        Dim ls_TmpClassID As String = String.Empty
        Dim ls_oldExID As String = ""
        Dim ls_CostRate As String = "0"
        Dim ls_AutoApproveExpense As String = String.Empty
        Dim ls_MarkupCompare As String
        Dim ls_TaxAllowBill As String

        Dim ld_amt As Double
        Dim ld_ELCost As Double
        Dim ld_Units As Double
        Dim ld_PurchaseTaxRateT As Double
        Dim lb_IsGuidMalformed As String
        Dim lb_IsGuidMalformedel As String
        Dim lb_Reimbursable As Integer
        Dim ld_tax1, ld_tax2, ld_tax3 As Double
        Dim ld_sum As Double = 0
        Dim ls_ProjTax As String

        Try
            'CHECK IF THIS IS MALFORMED
            lb_IsGuidMalformed = mdlGProc.gf_IsGuidMalformed(Session("ls_GridVBGuid"))
            lb_IsGuidMalformedel = mdlGProc.gf_IsGuidMalformed(Session("ls_GridGuid"))

            ' The session GUIDs are rewritten in place: braces for JET, single quotes for other
            ' providers. The grid GUID is wrapped only when the vendor-bill GUID is present. The
            ' later UPDATE statements read Session("ls_GridGuid") in this wrapped form for their
            ' WHERE clause.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                If Session("ls_GridVBGuid") IsNot Nothing Then
                    Session("ls_GridVBGuid") = "{" & Session("ls_GridVBGuid").ToString & "}"
                    If Session("ls_GridGuid") IsNot Nothing Then
                        Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                    End If
                End If
            Else
                If Session("ls_GridVBGuid") IsNot Nothing Then
                    Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                    If Session("ls_GridGuid") IsNot Nothing Then
                        Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                    End If
                End If
            End If
            'get the guid edited
            If lb_IsGuidMalformed <> "" Then
                ' This first query only checks whether an expense-log row exists for the bill. The
                ' SQL provider gets a quoted, braced literal; every other provider gets the {guid
                ' {...}} escape form.
                ls_sql = "SELECT ELID FROM ExpenseLog WHERE VendorBillID="

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_sql = ls_sql & "'{" & lb_IsGuidMalformed & "}';"
                Else
                    ls_sql = ls_sql & "{guid {" & lb_IsGuidMalformed & "}};"
                End If
                ls_ExID = mdlGDataAccess.gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
                ' The insert branch is reached only when ls_ExID is empty, so its adapter always
                ' fills from a WHERE 1 = 2 query. That query returns no rows but still carries the
                ' ExpenseLog schema, which the command builder needs. In the update branch, ls_sql
                ' is replaced before it is run.
                If ls_ExID.Trim <> "" Then
                    ls_sql = "SELECT * FROM ExpenseLog WHERE VendorBillID="
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_sql = ls_sql & "'{" & lb_IsGuidMalformed & "}';"
                    Else
                        ls_sql = ls_sql & "{guid {" & lb_IsGuidMalformed & "}};"
                    End If
                Else
                    ls_sql = "SELECT * FROM ExpenseLog WHERE 1 = 2 ;"
                End If
            Else
                ls_sql = "SELECT * FROM ExpenseLog WHERE 1=2;"
            End If


            ' Strips the display suffix the lookups append, so only the code is saved. For
            ' example, "P100 |. Design" becomes "P100". Because the test is IndexOf > 0, a
            ' separator at position 0 is left untouched.
            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))


            ' ls_VBdate is a class-level field. The insert branch converts it with CDate, while
            ' the update branch rewrites it into a provider-specific literal.
            ls_VBdate = txtDate.Text.Trim

            'condition to see if the project autoapprove is checked .. then update fields in EL
            ls_ProjTax = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
            ' An empty purchase-tax box falls back to the rate stored on the Expense row for the
            ' chosen activity. Otherwise the box text is converted to Double implicitly, so
            ' non-numeric text throws into the outer Catch.
            If txtPurchaseTax.Text.Trim = String.Empty Then
                ld_PurchaseTaxRate = Me.fp_getELMarkup("PurchaseTaxRate", "Expense", "ExpID", txtActivity.Text)
            Else
                ld_PurchaseTaxRate = txtPurchaseTax.Text
            End If

            'condition to see if the time sheet is already exists then update it else insert a new time sheet
            If ls_ExID.Trim <> "" Then
                'update 
                'Convert ls_VBDate into US date format
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_VBdate = " #" & MakeUSDATE(CDate(ls_VBdate), False) & "# "
                Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate), False) & "'"
                End If

                'Bug # 4509  -- Need to get Expense Details from Class Rates Table.
                mdlTimeExpense.gp_GetCorrectExpenseRates(txtProj.Text.Trim, txtVendorID.Text.Trim, txtActivity.Text.Trim, ld_CostRate, ld_ChargeRate, ld_DefaultMarkup, ld_MiscRate1, ld_MiscRate2, ld_MiscRate3, lb_Reimbursable, ls_TmpClassID, ls_ExRateID)
                lb_Reimbursable = lb_Reimbursable
                ld_tax1 = ld_MiscRate1
                ld_tax2 = ld_MiscRate2
                ld_tax3 = ld_MiscRate3

                'mantis bug #0003803
                If txtMarkUp.Text <> "" Then
                    ' The markup text passes through both number converters before CDec, so the
                    ' digits are read with the app's decimal convention whatever the user's
                    ' locale.
                    ld_markup = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlGProc.gf_ConvertNumToUSDecimal(txtMarkUp.Text)))
                End If
                ld_markup = ld_markup
                ' Turns the percentage into a multiplier. For example, a markup of 15 becomes 1 +
                ' 15/100 = 1.15.
                ld_markup = 1 + ld_markup / 100
                If txtrate.Text <> "" Then
                    ' Rate and units left empty stay at 0, which makes the charge amount below 0
                    ' as well.
                    ld_ELCost = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlGProc.gf_ConvertNumToUSDecimal(txtrate.Text)))
                End If
                If txtUnits.Text <> "" Then
                    ld_Units = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlGProc.gf_ConvertNumToUSDecimal(txtUnits.Text)))
                End If
                ld_sum = ld_MiscRate1 + ld_MiscRate2 + ld_MiscRate3
                ld_sum = 1 + ld_sum / 100
                'If Project is marked Tax Exempt then make the taxes 0.
                If ff_IsProjectTaxExempted(txtProj.Text) Then
                    ld_tax1 = 0
                    ld_tax2 = 0
                    ld_tax3 = 0
                    ' The amount is rounded twice, once before and once after the markup
                    ' multiplication, both times away from zero at gs_DecimalPlacesForAmounts
                    ' places. Changing either rounding point can shift cents.
                    ld_default_ELChgAmount = Decimal.Round((ld_ELCost * ld_Units) / (1 + ld_PurchaseTaxRateT / 100), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero) * ld_markup
                    ld_default_ELChgAmount = Decimal.Round(ld_default_ELChgAmount, gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)
                    lb_TaxExempt = True
                Else
                    ld_tax1 = ld_MiscRate1
                    ld_tax2 = ld_MiscRate2
                    ld_tax3 = ld_MiscRate3
                    ' Worked example with two decimal places: cost 50, units 3, markup 1.10 and
                    ' taxes 5 + 2 + 0. The tax factor is 1.07, so the charge is round(150) × 1.10
                    ' × 1.07 = 176.55.
                    ld_sum = ld_tax1 + ld_tax2 + ld_tax3
                    ld_sum = 1 + ld_sum / 100
                    ld_default_ELChgAmount = (Decimal.Round((ld_ELCost * ld_Units) / (1 + ld_PurchaseTaxRateT / 100), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero) * ld_markup) * ld_sum
                    ld_default_ELChgAmount = Decimal.Round(ld_default_ELChgAmount, gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)
                    lb_TaxExempt = False
                End If

                ' The JET and non-JET statements differ in three ways: JET passes a CDec value
                ' into the cost converter, writes NULL for an empty memo, and quotes the session
                ' grid GUID directly in the WHERE clause. The non-JET statement passes raw text,
                ' writes an empty string for the memo, and routes the GUID through
                ' gf_GetBackendCompatibleGuidString.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_sql = "UPDATE ExpenseLog SET "
                    ls_sql = ls_sql & "EmployeeID = '" & fp_SqlText(txtVendorID.Text) & "', "
                    ls_sql = ls_sql & "ELDescription = '" & mdlGProc.gf_CleanString(TxtDescription.Text) & "', "
                    ls_sql = ls_sql & "ExpID = '" & mdlGProc.gf_CleanString(txtActivity.Text) & "', "
                    ' A non-zero rate is written in US decimal form and kept in ls_CostRate, which
                    ' ELCostForeign reuses later. A zero rate writes literal 0 and resets
                    ' ls_CostRate to "0".
                    If CDbl(txtrate.Text) <> 0 And txtrate.Text <> "Infinity" Then
                        If IsNumeric(CDec(txtrate.Text)) Then
                            ls_CostRate = mdlGProc.gf_ConvertNumToUSDecimal(CDec(txtrate.Text.Trim))
                            ls_sql = ls_sql & "ELCost = " & ls_CostRate & ", "
                        End If
                    ElseIf CDbl(txtrate.Text) = 0 Or txtrate.Text = "" Then
                        ls_CostRate = "0"
                        ls_sql = ls_sql & "ELCost = 0 , "
                    End If
                    ' The old expense ID is the grid cell-4 text before the "|." separator. If the
                    ' cell has no separator, IndexOf returns -1, Substring throws, and the outer
                    ' Catch abandons the save.
                    ls_oldExID = Me.gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.Substring(0, Me.gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    ' Flags use the -1/0 convention throughout this method: -1 for checked and 0
                    ' for unchecked.
                    ls_sql = ls_sql & "ELBillable = " & IIf(chkBillable.Checked, -1, 0) & ", "
                    ls_sql = ls_sql & "ELUnits = '" & mdlGProc.gf_ConvertNumToUSDecimal(mdlGProc.gf_CleanString(txtUnits.Text)) & "', "
                    ls_sql = ls_sql & "isSub ='" & -1 & "',"
                    'You cannot omit Guid from the WHERE Clause so we convert the string to Guid before calling this function from
                    'The backend function for standard casting. Please do not change this call to avoid the error: Undiscovered parameter 'type'.
                    ls_sql = ls_sql & "VendorBillID = " & mdlGProc.gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ", "
                    ls_sql = ls_sql & "ExpType ='" & "0" & "',"
                    ls_sql = ls_sql & "ProjectID = '" & fp_SqlText(txtProj.Text) & "', "
                    'Add Code to Update PurchaseTaxRate bug #0003370
                    ls_TaxAllowBill = Me.fp_CheckAllowUpdateTheseFileds(ls_oldBillable, txtProj.Text.Trim, txtActivity.Text.Trim, Me.gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim, ls_oldExID, lb_TaxExempt)
                    If ls_TaxAllowBill = "ExemptTaxReimbChrgAmnt" OrElse ls_TaxAllowBill = "ReimbChrgAmnt" Then
                        ls_sql = ls_sql & "Reimbursable = " & lb_Reimbursable & ", "
                        ls_sql = ls_sql & "ELTax1 = " & ld_tax1 & ", "
                        ls_sql = ls_sql & "ELTax2 = " & ld_tax2 & ", "
                        ls_sql = ls_sql & "ELTax3 = " & ld_tax3 & ", "
                    ElseIf ls_TaxAllowBill = "ExemptTax" Then
                        If txtProj.Text.Trim <> Me.gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim Then
                            ls_sql = ls_sql & "ELTax1 = " & ld_tax1 & ", "
                            ls_sql = ls_sql & "ELTax2 = " & ld_tax2 & ", "
                            ls_sql = ls_sql & "ELTax3 = " & ld_tax3 & ", "
                        End If
                    ElseIf ls_TaxAllowBill = "" Then

                    End If
                    ' The computed charge is always written, even when the tax columns themselves
                    ' are left unchanged.
                    ls_sql = ls_sql & "ELChgAmt = " & mdlGProc.gf_ConvertNumToUSDecimal(ld_default_ELChgAmount) & ", "
                    ' A zero purchase-tax rate leaves the stored rate as it was, rather than
                    ' overwriting it with 0.
                    If ld_PurchaseTaxRate <> 0 Then
                        ls_sql = ls_sql & "PurchaseTaxRate = " & ld_PurchaseTaxRate & ", "
                    End If
                    If txtMarkUp.Text.Trim() <> "" Then
                        ls_sql = ls_sql & "ELMarkup = " & mdlGProc.gf_ConvertNumToUSDecimal(txtMarkUp.Text) & ", "
                    End If
                    ' A project auto-approve flag of "-1" leaves approval untouched. Otherwise, a
                    ' blank grid cell 17 (shown as &nbsp;) or "0" resets the row: unapproved,
                    ' unposted, with the project's EmployeeID as approver. Any other status in
                    ' that cell is kept.
                    If ls_ProjTax.Trim = "-1" Then
                        'If ls_ProjTax Is matched these conditions skip the process
                    ElseIf Me.gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse Me.gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim = "0" Then
                        ls_sql = ls_sql & "ApprovalStatus ='" & "0" & "',"
                        ls_sql = ls_sql & "ApprovedBy = '" & mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal")) & "', "
                        ls_sql = ls_sql & "ELPosted ='" & "0" & "',"
                    End If
                    ' A non-empty memo sets the flag to -1. An empty memo clears the memo and sets
                    ' the flag to 0, so the two columns stay consistent.
                    If txtNewMemo.Text.Trim() <> "" Then
                        ls_sql = ls_sql & "ELMemo = '" & fp_SqlText(txtNewMemo.Text) & "', "
                        ls_sql = ls_sql & "ELMemoFlag ='" & -1 & "',"
                    Else
                        ls_sql = ls_sql & "ELMemo = NULL, "
                        ls_sql = ls_sql & "ELMemoFlag ='" & 0 & "',"
                    End If
                    ' CInt(True) is -1 in Visual Basic, so this stores the same -1/0 flag values
                    ' as the other checkboxes.
                    ls_sql = ls_sql & "ELXtra = '" & CInt(chkXtra.Checked) & "', "
                    ' The six Other columns are copied from the Expense row only when the activity
                    ' changed. If the activity is the same, values already on the row are kept.
                    If ls_oldExID <> txtActivity.Text.Trim Then
                        ls_sql = ls_sql & "Other1 = '" & Me.fp_getELMarkup("Other1", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other2 = '" & Me.fp_getELMarkup("Other2", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other3 = '" & Me.fp_getELMarkup("Other3", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other4 = '" & Me.fp_getELMarkup("Other4", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other5 = '" & Me.fp_getELMarkup("Other5", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other6 = '" & Me.fp_getELMarkup("Other6", "Expense", "ExpID", txtActivity.Text) & "', "
                    End If
                    ' Classification is recalculated only when the project or activity changed.
                    ' The order of preference is: the classification box, then the class ID from
                    ' the rate lookup, then gf_GetClassification for the project and vendor.
                    If Me.gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_oldExID <> txtActivity.Text.Trim Then
                        'Added code to check that Classification control is set before
                        'taking Classification value from the grid. If it is available, it 
                        'should be saved as the Classification.
                        If txtClassification.Text.Trim = "" Then
                            If ls_TmpClassID = "" Then
                                ls_sql = ls_sql & "Classification = '" & mdlTimeExpense.gf_GetClassification("", txtProj.Text, txtVendorID.Text) & "', "
                            Else
                                ls_sql = ls_sql & "Classification = '" & ls_TmpClassID & "', "
                            End If
                        Else
                            ls_sql = ls_sql & "Classification = '" & fp_SqlText(txtClassification.Text) & "', "
                        End If
                    End If
                    ' The foreign cost is computed by the database from the row's existing
                    ' CurrencyMultiplier times the new cost. That is why ls_CostRate must be set
                    ' before this line.
                    ls_sql = ls_sql & "ELCostForeign = CurrencyMultiplier*" & ls_CostRate & ","

                    ' Accounts are refreshed only on an activity change. Each account comes from
                    ' the Project first, then from the Expense, and is written as NULL when both
                    ' are empty.
                    If ls_oldExID <> txtActivity.Text.Trim Then
                        ls_IncomeAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID = '" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                        ls_ExpenseAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM PROJECT WHERE ProjectID = '" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                        If ls_IncomeAccountID <> "" Then
                            ls_sql = ls_sql & " IncomeAccountID = '" & ls_IncomeAccountID & "',"
                        Else
                            ls_IncomeAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_IncomeAccountID <> "" Then
                                ls_sql = ls_sql & " IncomeAccountID = '" & ls_IncomeAccountID & "',"
                            Else
                                ls_sql = ls_sql & " IncomeAccountID=NULL,"
                            End If
                        End If
                        If ls_ExpenseAccountID <> "" Then
                            ls_sql = ls_sql & " ExpenseAccountID = '" & ls_ExpenseAccountID & "',"
                        Else
                            ls_ExpenseAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_ExpenseAccountID <> "" Then
                                ls_sql = ls_sql & " ExpenseAccountID = '" & ls_ExpenseAccountID & "',"
                            Else
                                ls_sql = ls_sql & " ExpenseAccountID=NULL,"
                            End If
                        End If
                    End If

                    ' A class chosen in the dropdown always wins. Otherwise the project's ClassID
                    ' is used, then the expense's, then NULL. For JET, fp_GuidText normalises the
                    ' value before it goes inside the guid escape.
                    If ddClassList.SelectedValue = String.Empty Then
                        ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID = '" & fp_SqlText(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                        If ls_ClassID <> "" Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_sql = ls_sql & " ClassID = {guid {" & fp_GuidText(ls_ClassID) & "}},"
                            Else
                                ls_sql = ls_sql & " ClassID = '" & fp_SqlText(ls_ClassID) & "',"
                            End If
                        Else
                            ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_ClassID <> "" Then
                                If UCase(Session("gs_DataProvider")) = "JET" Then
                                    ls_sql = ls_sql & " ClassID = {guid {" & fp_GuidText(ls_ClassID) & "}},"
                                Else
                                    ls_sql = ls_sql & " ClassID = '" & fp_SqlText(ls_ClassID) & "',"
                                End If
                            Else
                                ls_sql = ls_sql & " ClassID=NULL,"
                            End If
                        End If
                    Else
                        ls_ClassID = ddClassList.SelectedValue
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_sql = ls_sql & " ClassID = {guid {" & fp_GuidText(ls_ClassID) & "}},"
                        Else
                            ls_sql = ls_sql & " ClassID = '" & fp_SqlText(ls_ClassID) & "',"
                        End If
                    End If
                    ' LastUpdated is stored in UTC and is the only fragment without a trailing
                    ' comma. That is why every earlier SET fragment must end with one.
                    ls_sql = ls_sql & "LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    ls_sql = ls_sql & " WHERE ELID ='" & Session("ls_GridGuid").ToString & "';"
                Else
                    ' This non-JET statement repeats the JET logic step for step. Any change to
                    ' one branch must be mirrored in the other.
                    ls_sql = "UPDATE ExpenseLog SET "
                    ls_sql = ls_sql & "EmployeeID = '" & fp_SqlText(txtVendorID.Text) & "', "
                    ls_sql = ls_sql & "ELDescription = '" & mdlGProc.gf_CleanString(TxtDescription.Text) & "', "
                    ls_sql = ls_sql & "ExpID = '" & mdlGProc.gf_CleanString(txtActivity.Text) & "', "
                    If CDbl(txtrate.Text) <> 0 And txtrate.Text <> "Infinity" Then
                        If IsNumeric(CDec(txtrate.Text)) Then
                            ' Unlike the JET branch, the trimmed text itself is passed to the
                            ' converter, not its CDec value.
                            ls_CostRate = mdlGProc.gf_ConvertNumToUSDecimal(txtrate.Text.Trim)
                            ls_sql = ls_sql & "ELCost = " & ls_CostRate & ", "
                        End If
                    ElseIf CDbl(txtrate.Text) = 0 Or txtrate.Text = "" Then
                        ls_CostRate = "0"
                        ls_sql = ls_sql & "ELCost = 0 , "
                    End If
                    ls_oldExID = Me.gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.Substring(0, Me.gridVendorBillsItems.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    ls_sql = ls_sql & "ELBillable = " & IIf(chkBillable.Checked, -1, 0) & ", "
                    ls_sql = ls_sql & "ELUnits = '" & mdlGProc.gf_ConvertNumToUSDecimal(mdlGProc.gf_CleanString(txtUnits.Text)) & "', "
                    ls_sql = ls_sql & "isSub ='" & -1 & "',"
                    'You cannot omit Guid from the WHERE Clause so we convert the string to Guid before calling this function from
                    'The backend function for standard casting. Please do not change this call to avoid the error: Undiscovered parameter 'type'.
                    ls_sql = ls_sql & "VendorBillID = " & mdlGProc.gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID")) & ", "
                    ls_sql = ls_sql & "ExpType ='" & "0" & "',"
                    ls_sql = ls_sql & "ProjectID = '" & fp_SqlText(txtProj.Text) & "', "
                    'Add Code to Update PurchaseTaxRate bug #0003370
                    ls_TaxAllowBill = Me.fp_CheckAllowUpdateTheseFileds(ls_oldBillable, txtProj.Text.Trim, txtActivity.Text.Trim, Me.gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim, ls_oldExID, lb_TaxExempt)
                    If ls_TaxAllowBill = "ExemptTaxReimbChrgAmnt" OrElse ls_TaxAllowBill = "ReimbChrgAmnt" Then
                        ls_sql = ls_sql & "Reimbursable = " & lb_Reimbursable & ", "
                        ls_sql = ls_sql & "ELTax1 = " & ld_tax1 & ", "
                        ls_sql = ls_sql & "ELTax2 = " & ld_tax2 & ", "
                        ls_sql = ls_sql & "ELTax3 = " & ld_tax3 & ", "
                    ElseIf ls_TaxAllowBill = "ExemptTax" Then
                        If txtProj.Text.Trim <> Me.gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim Then
                            ls_sql = ls_sql & "ELTax1 = " & ld_tax1 & ", "
                            ls_sql = ls_sql & "ELTax2 = " & ld_tax2 & ", "
                            ls_sql = ls_sql & "ELTax3 = " & ld_tax3 & ", "
                        End If
                    ElseIf ls_TaxAllowBill = "" Then

                    End If
                    ls_sql = ls_sql & "ELChgAmt = " & mdlGProc.gf_ConvertNumToUSDecimal(ld_default_ELChgAmount) & ", "
                    If ld_PurchaseTaxRate <> 0 Then
                        ls_sql = ls_sql & "PurchaseTaxRate = " & ld_PurchaseTaxRate & ", "
                    End If
                    If txtMarkUp.Text.Trim() <> "" Then
                        ls_sql = ls_sql & "ELMarkup = " & mdlGProc.gf_ConvertNumToUSDecimal(txtMarkUp.Text) & ", "
                    End If
                    If ls_ProjTax.Trim = "-1" Then
                        'If ls_ProjTax Is matched these conditions skip the process
                    ElseIf Me.gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse Me.gridVendorBillsItems.SelectedItem.Cells(17).Text.Trim = "0" Then
                        ls_sql = ls_sql & "ApprovalStatus ='" & "0" & "',"
                        ls_sql = ls_sql & "ApprovedBy = '" & mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal")) & "', "
                        ls_sql = ls_sql & "ELPosted ='" & "0" & "',"
                    End If
                    If txtNewMemo.Text.Trim() <> "" Then
                        ls_sql = ls_sql & "ELMemo = '" & fp_SqlText(txtNewMemo.Text) & "', "
                        ls_sql = ls_sql & "ELMemoFlag ='" & -1 & "',"
                    Else
                        ' An empty memo is stored as an empty string here, not as NULL.
                        ls_sql = ls_sql & "ELMemo = '', "
                        ls_sql = ls_sql & "ELMemoFlag ='" & 0 & "',"
                    End If

                    ls_sql = ls_sql & "ELXtra = '" & CInt(chkXtra.Checked) & "', "
                    If ls_oldExID <> txtActivity.Text.Trim Then
                        ls_sql = ls_sql & "Other1 = '" & Me.fp_getELMarkup("Other1", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other2 = '" & Me.fp_getELMarkup("Other2", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other3 = '" & Me.fp_getELMarkup("Other3", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other4 = '" & Me.fp_getELMarkup("Other4", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other5 = '" & Me.fp_getELMarkup("Other5", "Expense", "ExpID", txtActivity.Text) & "', "
                        ls_sql = ls_sql & "Other6 = '" & Me.fp_getELMarkup("Other6", "Expense", "ExpID", txtActivity.Text) & "', "
                    End If
                    If Me.gridVendorBillsItems.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_oldExID <> txtActivity.Text.Trim Then
                        'Added code to check that Classification control is set before
                        'taking Classification value from the grid. If it is available, it 
                        'should be saved as the Classification.
                        If txtClassification.Text.Trim = "" Then
                            If ls_TmpClassID = "" Then
                                ls_sql = ls_sql & "Classification = '" & mdlTimeExpense.gf_GetClassification("", txtProj.Text, txtVendorID.Text) & "', "
                            Else
                                ls_sql = ls_sql & "Classification = '" & ls_TmpClassID & "', "
                            End If
                        Else
                            ls_sql = ls_sql & "Classification = '" & fp_SqlText(txtClassification.Text) & "', "
                        End If
                    End If
                    ls_sql = ls_sql & "ELCostForeign = CurrencyMultiplier*" & ls_CostRate & ","
                    If ls_oldExID <> txtActivity.Text.Trim Then
                        ls_IncomeAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID = '" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                        ls_ExpenseAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM PROJECT WHERE ProjectID = '" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                        If ls_IncomeAccountID <> "" Then
                            ls_sql = ls_sql & " IncomeAccountID = '" & ls_IncomeAccountID & "',"
                        Else
                            ls_IncomeAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_IncomeAccountID <> "" Then
                                ls_sql = ls_sql & " IncomeAccountID = '" & ls_IncomeAccountID & "',"
                            Else
                                ls_sql = ls_sql & " IncomeAccountID=NULL,"
                            End If
                        End If
                        If ls_ExpenseAccountID <> "" Then
                            ls_sql = ls_sql & " ExpenseAccountID = '" & ls_ExpenseAccountID & "',"
                        Else
                            ls_ExpenseAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_ExpenseAccountID <> "" Then
                                ls_sql = ls_sql & " ExpenseAccountID = '" & ls_ExpenseAccountID & "',"
                            Else
                                ls_sql = ls_sql & " ExpenseAccountID=NULL,"
                            End If
                        End If
                    End If

                    If ddClassList.SelectedValue = String.Empty Then
                        ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID = '" & fp_SqlText(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                        If ls_ClassID <> "" Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_sql = ls_sql & " ClassID = {guid {" & fp_GuidText(ls_ClassID) & "}},"
                            Else
                                ls_sql = ls_sql & " ClassID = '" & fp_SqlText(ls_ClassID) & "',"
                            End If
                        Else
                            ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                            If ls_ClassID <> "" Then
                                If UCase(Session("gs_DataProvider")) = "JET" Then
                                    ls_sql = ls_sql & " ClassID = {guid {" & fp_GuidText(ls_ClassID) & "}},"
                                Else
                                    ls_sql = ls_sql & " ClassID = '" & fp_SqlText(ls_ClassID) & "',"
                                End If
                            Else
                                ls_sql = ls_sql & " ClassID=NULL,"
                            End If
                        End If
                    Else
                        ls_ClassID = ddClassList.SelectedValue
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_sql = ls_sql & " ClassID = {guid {" & fp_GuidText(ls_ClassID) & "}},"
                        Else
                            ls_sql = ls_sql & " ClassID = '" & fp_SqlText(ls_ClassID) & "',"
                        End If
                    End If
                    ls_sql = ls_sql & "LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    ls_sql = ls_sql & " WHERE ELID =" & mdlGProc.gf_GetBackendCompatibleGuidString(Session("ls_GridGuid").ToString) & ";"
                End If
                ' The statement is executed through the shared session connection. Exit Sub then
                ' skips the grid refresh and the panel hiding that the insert branch performs.
                mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), ls_sql)
                Exit Sub

            Else
                'insert new time sheet into EL

                Dim oleDBDataAdapExpLog As New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
                Dim oleDBDSExpLog As New DataTable
                Dim oleDBDSExpLogBackup As New DataTable
                ' The command builder derives the INSERT command from the adapter's SELECT. This
                ' only works after Fill has loaded the ExpenseLog schema into the empty table.
                Dim oleDBCMDBExpLog As New OleDbCommandBuilder(oleDBDataAdapExpLog)
                Dim oleDBDRExpLog As DataRow
                oleDBDataAdapExpLog.Fill(oleDBDSExpLog)
                oleDBDRExpLog = oleDBDSExpLog.NewRow

                ' The primary key is generated in code, so the new row is complete before Update
                ' sends it.
                oleDBDRExpLog("ELID") = System.Guid.NewGuid()

                'Fill New time sheet Record
                Dim crCurrID As String
                ' The vendor's currency sets the multiplier. With no currency the multiplier is 1
                ' and CurrencyID is left unset. With a currency whose multiplier is missing, it
                ' also falls back to 1. For example, a multiplier of 1.35 and a cost of 100 later
                ' give ELCostForeign = 135.
                crCurrID = "" & mdlGDataAccess.gf_ExecuteQueryScalar("SELECT CurrencyID FROM Employee WHERE EmployeeID='" & fp_SqlText(txtVendorID.Text.Trim) & "'", Session("cnGlobal")) & ""
                If crCurrID = "" Then
                    oleDBDRExpLog("CurrencyMultiplier") = 1
                Else
                    oleDBDRExpLog("CurrencyID") = crCurrID
                    Dim crCurrSql As String = "SELECT CurrentMultiplier FROM CurrencyMultiplier WHERE "
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        crCurrSql = crCurrSql & "CurrencyID=" & "{guid {" & crCurrID & "}}"
                    Else
                        crCurrSql = crCurrSql & "CurrencyID=" & "'{" & crCurrID & "}'"
                    End If
                    Dim crCurrMul As String = "" & mdlGDataAccess.gf_ExecuteQueryScalar(crCurrSql, Session("cnGlobal")) & ""

                    If crCurrMul.Trim = "" Then
                        crCurrMul = 1
                    End If
                    oleDBDRExpLog("CurrencyMultiplier") = CDbl(crCurrMul)
                End If

                oleDBDRExpLog("EmployeeID") = Me.txtVendorID.Text.Trim
                oleDBDRExpLog("ExpID") = txtActivity.Text.Trim
                oleDBDRExpLog("ELDescription") = Me.TxtDescription.Text.Trim
                ' Rate and units are converted with CDec, so empty or non-numeric boxes throw into
                ' the outer Catch and nothing is inserted.
                oleDBDRExpLog("ELCost") = CDec(txtrate.Text)
                oleDBDRExpLog("ELBillable") = IIf(chkBillable.Checked, -1, 0)

                ' ls_VBdate still holds the raw box text here, because only the update branch
                ' turns it into a literal.
                oleDBDRExpLog("ELDate") = CDate(ls_VBdate)

                oleDBDRExpLog("ELUnits") = CDec(txtUnits.Text)
                oleDBDRExpLog("isSub") = -1
                ' The insert stores the string form of the bill GUID kept in ViewState, whereas
                ' the update statements format VendorBillGuidID through the backend helper.
                oleDBDRExpLog("VendorBillID") = ViewState("VendorBillGuidID_AsString")
                oleDBDRExpLog("ExpType") = 0
                oleDBDRExpLog("ProjectID") = txtProj.Text
                oleDBDRExpLog("LastUpdated") = DateTime.UtcNow()
                'Add Code to Update PurchaseTaxRate bug #0003197
                oleDBDRExpLog("PurchaseTaxRate") = ld_PurchaseTaxRate
                ' The purchase-tax rate is read back from the row so that the charge calculation
                ' below uses the same value that will be stored.
                ld_PurchaseTaxRateT = oleDBDRExpLog("PurchaseTaxRate")
                oleDBDRExpLog("ELBilled") = "N"

                'Write code for approval stuff
                'autoapproved if employee that was added is a subContractor (Employee.IsSub = -1)
                ls_AutoApproveExpense = mdlGDataAccess.gf_ExecuteQueryScalar("select AutoApproveExpense from employee WHERE employeeID='" & fp_SqlText(txtVendorID.Text) & "' and Employee.IsSub=-1 AND Employee.Status='Active';", Session("cnGlobal"))
                If ls_AutoApproveExpense <> "0" Then
                    oleDBDRExpLog("ApprovalStatus") = 2
                    oleDBDRExpLog("ApprovedBy") = Session("gs_UserID")
                    oleDBDRExpLog("ELPosted") = -1
                Else
                    'condition added to check if the project has autoapprove set then update the fields in EL  .. bug Id 9364
                    If ls_ProjTax <> "0" Then
                        oleDBDRExpLog("ApprovalStatus") = 2
                        oleDBDRExpLog("ApprovedBy") = Session("gs_UserID")
                        oleDBDRExpLog("ELPosted") = -1
                    Else
                        oleDBDRExpLog("ApprovalStatus") = 0
                        oleDBDRExpLog("ApprovedBy") = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                        oleDBDRExpLog("ELPosted") = 0
                    End If
                End If

                'Add Code to Update Memo bug #0003197
                If txtNewMemo.Text.Trim() <> "" Then
                    oleDBDRExpLog("ELMemo") = txtNewMemo.Text
                    oleDBDRExpLog("ELMemoFlag") = -1
                Else
                    oleDBDRExpLog("ELMemoFlag") = 0
                End If

                ' The expense type now comes from the activity and replaces the 0 set earlier.
                oleDBDRExpLog("ExpType") = Me.fp_getExpenseType(txtActivity.Text)
                'Add Code to Update Billable Xtra bug #0003197
                Try
                    oleDBDRExpLog("ELXtra") = IIf(chkXtra.Checked, -1, 0)
                Catch ex As Exception
                End Try
                ' The six Other columns are copied from the Expense row matching the row's ExpID.
                oleDBDRExpLog("Other1") = Me.fp_getELMarkup("Other1", "Expense", "ExpID", oleDBDRExpLog("ExpID"))
                oleDBDRExpLog("Other2") = Me.fp_getELMarkup("Other2", "Expense", "ExpID", oleDBDRExpLog("ExpID"))
                oleDBDRExpLog("Other3") = Me.fp_getELMarkup("Other3", "Expense", "ExpID", oleDBDRExpLog("ExpID"))
                oleDBDRExpLog("Other4") = Me.fp_getELMarkup("Other4", "Expense", "ExpID", oleDBDRExpLog("ExpID"))
                oleDBDRExpLog("Other5") = Me.fp_getELMarkup("Other5", "Expense", "ExpID", oleDBDRExpLog("ExpID"))
                oleDBDRExpLog("Other6") = Me.fp_getELMarkup("Other6", "Expense", "ExpID", oleDBDRExpLog("ExpID"))

                'Bug # 4509  -- Need to get Expense Details from Class Rates Table.
                mdlTimeExpense.gp_GetCorrectExpenseRates(txtProj.Text.Trim, oleDBDRExpLog("EmployeeID") & "", oleDBDRExpLog("ExpID") & "", ld_CostRate, ld_ChargeRate, ld_DefaultMarkup, ld_MiscRate1, ld_MiscRate2, ld_MiscRate3, lb_Reimbursable, ls_TmpClassID, ls_ExRateID)
                oleDBDRExpLog("Reimbursable") = lb_Reimbursable
                oleDBDRExpLog("ELTax1") = ld_MiscRate1
                oleDBDRExpLog("ELTax2") = ld_MiscRate2
                oleDBDRExpLog("ELTax3") = ld_MiscRate3
                oleDBDRExpLog("ELMarkup") = ld_DefaultMarkup
                ' A typed markup different from the default is stored instead of the default. CDbl
                ' on an empty markup box throws into the outer Catch.
                ls_MarkupCompare = ld_DefaultMarkup
                If CDbl(ls_MarkupCompare) <> CDbl(txtMarkUp.Text) Then
                    oleDBDRExpLog("ELMarkup") = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtMarkUp.Text))
                Else
                    oleDBDRExpLog("ELMarkup") = ls_MarkupCompare
                End If

                ' When the postback came from lnkOk, the default markup is stored whatever was
                ' typed in the box.
                If Not Request(postEventSourceID) Is Nothing Then
                    If Request(postEventSourceID).Equals("lnkOk") Then
                        oleDBDRExpLog("ELMarkup") = ld_DefaultMarkup
                    End If
                End If
                ' The markup and tax factors are taken back from the row, so the charge matches
                ' exactly what is stored.
                ld_markup = oleDBDRExpLog("ELMarkup")
                ld_markup = 1 + ld_markup / 100
                ld_ELCost = oleDBDRExpLog("ELCost")
                ld_Units = oleDBDRExpLog("ELUnits")
                Dim ld_ELTaxSum As Double = oleDBDRExpLog("ELTax1") + oleDBDRExpLog("ELTax2") + oleDBDRExpLog("ELTax3")
                ld_ELTaxSum = 1 + ld_ELTaxSum / 100
                'If Project is marked Tax Exempt then make the taxes 0.
                If ff_IsProjectTaxExempted(txtProj.Text) Then
                    oleDBDRExpLog("ELTax1") = 0
                    oleDBDRExpLog("ELTax2") = 0
                    oleDBDRExpLog("ELTax3") = 0
                    ld_amt = Decimal.Round((ld_ELCost * ld_Units) / (1 + ld_PurchaseTaxRateT / 100), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero) * ld_markup
                    ld_amt = Decimal.Round(ld_amt, gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)
                    oleDBDRExpLog("ELChgAmt") = ld_amt
                Else
                    'Mantis#3987 The multiple handling is added since the sum yields multiple values on the last row.
                    ld_ELTaxSum = IIf(oleDBDRExpLog("ELTax1") Is DBNull.Value, 0, oleDBDRExpLog("ELTax1")) + IIf(oleDBDRExpLog("ELTax2") Is DBNull.Value, 0, oleDBDRExpLog("ELTax2")) + IIf(oleDBDRExpLog("ELTax3") Is DBNull.Value, 0, oleDBDRExpLog("ELTax3"))
                    ld_ELTaxSum = 1 + ld_ELTaxSum / 100
                    ld_default_ELChgAmount = (Decimal.Round((ld_ELCost * ld_Units) / (1 + ld_PurchaseTaxRateT / 100), gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero) * ld_markup) * ld_ELTaxSum
                    ld_default_ELChgAmount = Decimal.Round(ld_default_ELChgAmount, gs_DecimalPlacesForAmounts, MidpointRounding.AwayFromZero)
                    oleDBDRExpLog("ELChgAmt") = ld_default_ELChgAmount
                End If
                'Write code to update Purchase tax rate
                oleDBDRExpLog("PurchaseTaxRate") = ld_PurchaseTaxRate

                ' The three general-purpose flags start cleared on every inserted row.
                oleDBDRExpLog("ELFlag1") = 0
                oleDBDRExpLog("ELFlag2") = 0
                oleDBDRExpLog("ELFlag3") = 0
                'Done compute the amount which is qual to the total of sum of PurchaseTaxRate, Tax1, Tax2 and Tax3
                'and changed the values of PurchaseTaxRate and ELTax1, ELTax2 and ELTax3 to the current values.
                'The current values at the time of insert are used, not the default values.
                'BUG# 9041
                If mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1") Then
                    oleDBDRExpLog("ShowMemoOnInvoice") = -1
                Else
                    oleDBDRExpLog("ShowMemoOnInvoice") = 0
                End If

                If mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0") Then
                    oleDBDRExpLog("ShowMemoOnJournal") = -1
                Else
                    oleDBDRExpLog("ShowMemoOnJournal") = 0
                End If
                'Added code to check that Classification control is set before
                'taking Classification value from the grid. If it is available, it 
                'should be saved as the Classification.
                If Me.txtClassification.Text = "" Then
                    If ls_TmpClassID = "" Then
                        oleDBDRExpLog("Classification") = mdlTimeExpense.gf_GetClassification("", oleDBDRExpLog("ProjectID") & "", txtVendorID.Text)
                    Else
                        oleDBDRExpLog("Classification") = ls_TmpClassID
                    End If
                Else
                    oleDBDRExpLog("Classification") = Me.txtClassification.Text
                End If
                ' Each account comes from the Project first, then from the Expense, and is stored
                ' as DBNull when neither has one.
                ls_IncomeAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID = '" & fp_SqlText(oleDBDRExpLog("ProjectID").ToString) & "';", Session("cnGlobal"))
                ls_ExpenseAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM PROJECT WHERE ProjectID = '" & fp_SqlText(oleDBDRExpLog("ProjectID").ToString) & "';", Session("cnGlobal"))
                If ls_IncomeAccountID <> "" Then
                    oleDBDRExpLog("IncomeAccountID") = ls_IncomeAccountID
                Else
                    ls_IncomeAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(oleDBDRExpLog("ExpID")) & "';", Session("cnGlobal"))
                    If ls_IncomeAccountID = "" Then
                        oleDBDRExpLog("IncomeAccountID") = DBNull.Value
                    Else
                        oleDBDRExpLog("IncomeAccountID") = ls_IncomeAccountID
                    End If
                End If
                If ls_ExpenseAccountID <> "" Then
                    oleDBDRExpLog("ExpenseAccountID") = ls_ExpenseAccountID
                Else
                    ls_ExpenseAccountID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(oleDBDRExpLog("ExpID")) & "';", Session("cnGlobal"))
                    If ls_ExpenseAccountID = "" Then
                        oleDBDRExpLog("ExpenseAccountID") = DBNull.Value
                    Else
                        oleDBDRExpLog("ExpenseAccountID") = ls_ExpenseAccountID
                    End If
                End If

                ' The dropdown class wins; otherwise the project's ClassID is used, then the
                ' expense's, then DBNull.
                If ddClassList.SelectedValue = String.Empty Then
                    ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Project WHERE ProjectID = '" & fp_SqlText(txtProj.Text.Trim) & "';", Session("cnGlobal"))
                    If ls_ClassID <> "" Then
                        oleDBDRExpLog("ClassID") = ls_ClassID
                    Else
                        ls_ClassID = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClassID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                        If ls_ClassID <> "" Then
                            oleDBDRExpLog("ClassID") = ls_ClassID
                        Else
                            oleDBDRExpLog("ClassID") = DBNull.Value
                        End If
                    End If
                Else
                    ls_ClassID = ddClassList.SelectedValue
                    oleDBDRExpLog("ClassID") = ls_ClassID
                End If

                ' CurrencyMultiplier and ELCost have both been set above, so this product always
                ' has both operands.
                oleDBDRExpLog("ELCostForeign") = oleDBDRExpLog("CurrencyMultiplier") * oleDBDRExpLog("ELCost")
                ' CreatedOn is stored in UTC, like LastUpdated in the update statements.
                oleDBDRExpLog("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                oleDBDRExpLog("ELPaid") = 0
                oleDBDRExpLog("ELTaxFlag") = 0
                oleDBDRExpLog("IsProduct") = 0
                oleDBDRExpLog("WUD") = 1
                oleDBDRExpLog("HasLinkedFiles") = 0
                ' The row must be added to the table before Update, because the adapter only sends
                ' rows in the Added state. The adapter and table are disposed only when no
                ' exception occurs before these lines.
                oleDBDSExpLog.Rows.Add(oleDBDRExpLog)
                oleDBDataAdapExpLog.Update(oleDBDSExpLog)
                oleDBDataAdapExpLog.Dispose()
                oleDBDSExpLog.Dispose()
            End If

            'Mantis 3993 updates grid when clicking on add/cancel.
            fp_fillGridPreviousVendorBill(0, "", 10)

            ' Resets the first-click flag so the previous-bills tab behaves as on first use after
            ' a save.
            ViewState("CheckPreviousTab_IsClickedFirstTime") = 0

            Me.HideControls("Hide Edit Panel")

        Catch ex As Exception
            ' Any failure, including a conversion or lookup throwing partway, ends up here. In the
            ' update branch an exception before execution means nothing is written; in the insert
            ' branch nothing is sent before adapter Update.
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    'Doubles single quotes so that a value can be placed inside a quoted SQL literal.
    Private Function fp_SqlText(ByVal lo_Value As Object) As String
        Return Replace(CStr(lo_Value & ""), "'", "''")
    End Function

    'Returns the value as a GUID string for use inside a {guid {...}} literal.
    Private Function fp_GuidText(ByVal ls_Value As String) As String
        Return New Guid(ls_Value).ToString()
    End Function

End Class
