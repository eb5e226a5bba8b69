' Saves the project edit form by validating it, normalising its values and assembling one SQL
' UPDATE for the Project row whose ID is copied from lblID into Session("ProjectID"). fp_Update
' first refreshes values that depend on other fields, such as the client address, client tax
' settings, fee schedule and last invoice number. This must happen before the SET list reads the
' controls. It then updates phases and time-entry billable flags, runs the UPDATE, and writes the
' event log and history. After that it applies pending accounting changes and groups. Finally it
' resets the hidden change-tracking fields so the next postback compares against the values just
' saved. State passes between steps and requests through Session keys (cnGlobal, ProjectID,
' ls_ConType, LastInvNum, the custom label) and through hidden fields such as hdnOldClient and
' hdnTrackChangesInAccounting.
#Region "Imports"

Imports System.Data.OleDb

#End Region

Partial Public Class Project_ProjectEdit
    Inherits BasePage


#Region " Web Form Designer Generated Code "
    '*******************************************************************************
    '*******************************************************************************
    '*****************| START PROCEDURES FOR UPDATE BUTTON |**********************
    '*******************************************************************************
    '*******************************************************************************

    Private Sub fp_Update()
        ' The outermost Try only catches what escapes the inner blocks. The inner blocks are
        ' nested so that a failure while building or executing the UPDATE still lets the
        ' accounting, group and reset steps after them run.
        Try
#Region "Variables"
            Dim ls_str As String
            Dim ls_OldClienID As String
            Dim ls_TermID As String
            Dim ls_CurrencyID As String
            Dim ls_msg As String
            Dim ls_Val As String
            Dim lb_ProjectHistory As Boolean
#End Region

            ' This starting value is replaced by the FRMPROJECT_PROJECT_TRACKING setting in the
            ' trail block. It only stays True if the code never reaches that block.
            lb_ProjectHistory = True
            ' Storing the label's ID here is what scopes the WHERE clause of the UPDATE to this
            ' project.
            Session("ProjectID") = lblID.Text
            ls_msg = ""

            Try
                ' Return in a Sub leaves fp_Update entirely, so a partial entry also skips the
                ' accounting, group and hidden-field reset steps further down.
                If ff_IsPartialEntry() Then Return
                ls_str = ""
                Dim ClientID As String
                ls_OldClienID = hdnOldClient.Value
                ClientID = cmbStatus.SelectedValue

                ' A failed type-specific validation exits the whole method before anything is
                ' written or reset.
                If objCustomUIProject.ValidateOtherFieldsForTypes(Page) = False Then
                    Exit Sub
                End If

                'Checking whether Client Address is checked or not
                If ChkSameasClient.Checked = True Then
                    ' Copying the client address into the project address fields must happen
                    ' before the SET list reads txtStreet, txtCity and the other address fields.
                    fp_UseClientAddress()
                End If

                ' hdnOldClient holds the client saved on the previous update. Only a changed
                ' client triggers the refresh of client ID, tax exemption and fee schedule, so the
                ' values written below reflect the new client.
                If txtClientAjax.Text.Trim <> hdnOldClient.Value Then
                    fp_UpdatedClientID()

                    fp_UseClientTaxExp()
                    fp_SetClientFeeSchedule()
                End If

                ' The alerts in this part only inform the user; none of them stops the save. Every
                ' alert in the method is registered with the same type and key, "Alert Message".
                ' ClientScriptManager keeps only the first block registered for a given type and
                ' key, so later alerts in the same request are dropped.
                If cmbStatus.SelectedValue = "Main" And cmbContractType.SelectedValue = "Recurring" Then
                    ls_msg = "If you assign the status Main to a " & Session("gs_Project_CusLabels_0") & ", you will"
                    ls_msg = ls_msg & " not be able to record time and expenses against this " & Session("gs_Project_CusLabels_0") & " ID."
                    ls_msg = ls_msg & " When the contract type is specified recurring, you will need to specify the frequency at which you like to bill on the billing tab."
                    ls_msg = ls_msg & " See help file for more information for phased " & Session("gs_Project_CusLabels_0") & "s and "

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & ls_msg & "'); </script>")
                End If
                ' Check to see if there is a Phased project associated with this main project
                If cmbStatus.SelectedValue = "Main" And hiddenProjPhase.Value <> "Main" Then
                    ' hiddenProjPhase is compared with "Main", so this warning appears when the
                    ' status becomes Main while the form's phase marker does not already say Main.
                    ls_msg = "If you assign the status Main to a " & Session("gs_Project_CusLabels_0") & ", you will"
                    ls_msg = ls_msg & " not be able to record time and expenses against this " & Session("gs_Project_CusLabels_0") & " ID."
                    ls_msg = ls_msg & " See help file for more information for phased " & Session("gs_Project_CusLabels_0") & "s."

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & ls_msg & "'); </script>")

                End If

                ' This check covers the four recurring contract types and only warns. Val turns
                ' non-numeric text into 0, so an empty amount passes the amount test, and only a
                ' missing frequency triggers the alert.
                If (cmbContractType.SelectedValue = "Recurring" Or cmbContractType.SelectedValue = "Recurring With Cap" Or cmbContractType.SelectedValue = "Recurring + Expense" Or cmbContractType.SelectedValue = "Recurring + Hourly") And (Val(mskRecurring.Text) < 0 Or cmbFreq.SelectedValue = "" Or cmbFreq.Text = "") Then

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','The contract type selected is Recurring type. Please select the recurring amount and frequency at which you like to bill on the billing tab.' ); </script>")

                End If

                ' The term name chosen in the dropdown is looked up to its TermID. Single quotes
                ' are doubled so a name such as O'Neil stays inside the literal. If the dropdown
                ' is empty, ls_TermID stays unset and TermID is written as NULL further down.
                If ddProjectTerm.SelectedValue.ToString <> "" Then
                    ls_str = "Select TermID from TermsTable where Name = '" & ddProjectTerm.SelectedValue.Replace("'", "''") & "'"
                    ls_TermID = mdlGDataAccess.gf_ExecuteQueryScalar(ls_str, CType(Session("cnGlobal"), OleDbConnection))
                End If
                ' The currency ID is resolved from the selected country name in the same way. It
                ' is only used when a currency is selected.
                If ddProjectCurrency.SelectedValue <> "" Then
                    ls_str = "Select CurrencyID from CurrencyMultiplier where Country = '" & ddProjectCurrency.SelectedValue.Replace("'", "''") & "'"
                    ls_CurrencyID = mdlGDataAccess.gf_ExecuteQueryScalar(ls_str, CType(Session("cnGlobal"), OleDbConnection))
                End If

                ' When custom numbering is on and no number was typed, the number is taken from
                ' between the braces of Session("LastInvNum"). For example, "INV{1005}-A" becomes
                ' "1005}-A" after the Remove and "1005" after the Substring. A value with no "}"
                ' makes Substring throw, and the inner catch handles it.
                If chkCustInvoiceNo.Checked = True And txtLastInvNo.Text = "" Then
                    txtLastInvNo.Text = Session("LastInvNum").ToString
                    txtLastInvNo.Text = txtLastInvNo.Text.Remove(0, txtLastInvNo.Text.IndexOf("{") + 1)
                    txtLastInvNo.Text = txtLastInvNo.Text.Substring(0, txtLastInvNo.Text.IndexOf("}"))
                End If
                Dim strLastInvoiceNumber As String
                strLastInvoiceNumber = String.Empty
                ' The length limit applies to number, prefix and suffix together. For example, a
                ' 90-character number with a 3-character prefix and a 3-character suffix gives 96
                ' and blocks the save.
                strLastInvoiceNumber = txtLastInvNo.Text + txtLastInvNoPrefix.Text + txtLastInvNoSuffix.Text
                If strLastInvoiceNumber.Length > 95 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & "Last Invoice Number exceeds its maximum limit,please specify number within limits." & "' ); </script>")
                    ' Exit Sub here ends the method before the phases or the project row are
                    ' touched.
                    Exit Sub
                End If
                ' Phases are updated from the hierarchy data before the project UPDATE is built or
                ' executed, so phase changes are already applied even if the later UPDATE fails.
                fp_UpdateProjectPhases(fs_HierarchyData)
                ' Every fragment appended from here on ends with a comma, except the last one
                ' (ProjectOther7). That way the SET list joins directly to the WHERE clause.
                ls_str = "UPDATE Project SET "

                ' An empty start date passes an empty value with the "JET" provider. A filled date
                ' is parsed, split into day, month and year, rebuilt through
                ' gf_ConvertDateToString and formatted by MakeUSDATE, so the SQL literal does not
                ' depend on the user's date order.
                If txtStartDay.Text.Length < 1 Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStartDate", "", "Date", "JET") & ","
                Else
                    Dim ls_date, ls_y As String

                    ls_date = (CType(txtStartDay.Text, Date).Day)
                    ls_y = (CType(txtStartDay.Text, Date).Month)
                    Dim ldt_Date As Date = mdlGProc.gf_ConvertDateToString(ls_date, ls_y, (CType(txtStartDay.Text, Date).Year))
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStartDate", mdlGProc.MakeUSDATE(ldt_Date, False), "Date", Session("gs_DataProvider")) & ","
                End If

                ' LastUpdated is always sent with an empty value; what ends up stored depends on
                ' gf_AppendSQLUpdateString and the configured data provider.
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("LastUpdated", "", "Date", Session("gs_DataProvider")) & ","

                ' The due date follows the same empty-or-rebuilt pattern as the start date.
                If txtProjDueDate.Text.Length < 1 Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("DueDate", "", "Date", "JET") & ","
                Else
                    Dim ls_date_dd, ls_y_due As String

                    ls_date_dd = (CType(txtProjDueDate.Text, Date).Day)
                    ls_y_due = (CType(txtProjDueDate.Text, Date).Month)
                    Dim ldt_Date_due As Date = mdlGProc.gf_ConvertDateToString(ls_date_dd, ls_y_due, (CType(txtProjDueDate.Text, Date).Year))
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("DueDate", mdlGProc.MakeUSDATE(ldt_Date_due, False), "Date", Session("gs_DataProvider")) & ","
                End If

                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectCode", txtCode.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectPhase", txtPhase.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectName", txtName.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectPONum", txtPONumber.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStreet", txtStreet.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStreet2", txtStreet2.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectCity", txtCity.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectState", txtState.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectZip", txtZip.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectCountry", txtCountry.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther1", txtOther1.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther2", txtOther2.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther3", txtOther3.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther4", txtOther4.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectMemo", txtMemo.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ClientID", txtClientAjax.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("EmployeeID", txtMangr.Text, "String", "JET") & ","
                ' A message longer than 255 characters is cut to its first 254 characters. For
                ' example, 300 characters become 254. The shortened text is also written back to
                ' the textbox, so the user sees what was stored when MessageOnInvoice is appended
                ' below.
                If txtMenoOnInvoice.Text.Length > 255 Then
                    Dim strMsg As String
                    strMsg = txtMenoOnInvoice.Text
                    txtMenoOnInvoice.Text = strMsg.Substring(0, 254)
                End If
                ' CInt on a Boolean gives -1 for True and 0 for False, so these flags are stored
                ' as -1 or 0.
                ls_str = ls_str & "MSTNoItemTax = " & CInt(chkMSTExcServiceTax.Checked) & ", "
                ls_str = ls_str & "METNoItemTax = " & CInt(chkMETExcExpenseTax.Checked) & ", "
                ls_str = ls_str & "ExpPartofContract = " & CInt(chkExpensePartOfContract.Checked) & ", "
                ls_str = ls_str & "UseCustomInvNum = " & CInt(chkCustInvoiceNo.Checked) & ", "
                ls_str = ls_str & "ProjectControlOff = " & CInt(ChkPCOff.Checked) & ", "
                ls_str = ls_str & "TEMemoRequired = " & CInt(chkTEMemoRequired.Checked) & ", "
                ls_str = ls_str & "ELMemoRequired = " & CInt(chkELMemoRequired.Checked) & ", "
                ls_str = ls_str & "ShowGST = " & CInt(chkShowGSTOnInvoices.Checked) & ", "
                ls_str = ls_str & "ShowACTSummary = " & CInt(ChkShowAccountSummaryOnInvoices.Checked) & ", "
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("InvNum", txtLastInvNo.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("InvPrefix", txtLastInvNoPrefix.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("InvPostFix", txtLastInvNoSuffix.Text, "String", "JET") & ","

                ' Empty numeric boxes are filled with zero on the form itself before conversion,
                ' so the textbox shows 0 after the save.
                If txtRetainage.Text = "" Then txtRetainage.Text = CStr(0)
                If txtRetainageMaxAmt.Text = "" Then txtRetainageMaxAmt.Text = FormatNumber(0, gs_DecimalPlacesForAmounts)

                ' fs_NumericText normalises the entry through Decimal before
                ' gf_ConvertNumToUSDecimal turns it into the SQL number form.
                ls_str = ls_str & "RetainagePercent = " & mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(txtRetainage.Text)) & ", "
                ' The maximum retainage is first rounded to the configured number of decimal
                ' places for amounts, then converted to the US decimal form.
                ls_str = ls_str & "MaxRetainageAmt = " & mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(CDec(txtRetainageMaxAmt.Text), gs_DecimalPlacesForAmounts)) & ", "

                If txtMinRetainer.Text = "" Then txtMinRetainer.Text = CStr(0)
                ls_str = ls_str & "MinimumRetainer = " & mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(CDbl(txtMinRetainer.Text), gs_DecimalPlacesForAmounts)) & ", "
                If txtFixedFee.Text = "" Then txtFixedFee.Text = CStr(0)
                ls_str = ls_str & "FixedFee = " & mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(txtFixedFee.Text)) & ", "

                If txtFixedFeePercentage.Text = "" Then txtFixedFeePercentage.Text = CStr(0)
                ' Unlike the neighbouring numeric fields, this value is wrapped in single quotes
                ' inside the SQL.
                ls_str = ls_str & "FixedFeePercentage = '" & mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(txtFixedFeePercentage.Text)) & "', "

                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("MessageOnInvoice", txtMenoOnInvoice.Text, "String", "JET") & ","

                ' Index 0 of the trigger list is the no-selection entry, so the stored type is the
                ' index minus one. Index 1 stores "0" and index 3 stores "2". Any other selection
                ' stores an empty value.
                If ddlTriggerType.SelectedIndex > 0 Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("DelayFSTriggerType", CStr(ddlTriggerType.SelectedIndex - 1), "String", "JET") & ","
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("DelayFSTriggerType", "", "String", "JET") & ","
                End If
                ' An empty trigger value becomes 0 so it can be sent as a Number.
                If txtTriggerValue.Text = "" Then txtTriggerValue.Text = CStr(0)
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("DelayFSTriggerValue", fs_NumericText(txtTriggerValue.Text), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("PercentComplete", mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(txtProjPercentComplete.Text)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectConType", cmbContractType.SelectedValue, "String", "JET") & ","

                ' The contract amounts go through FormatNumber with the configured number of
                ' decimal places for amounts before the US decimal conversion.
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectConAmt", mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(txtContractAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectConSettlementPercent", mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(txtProjectSettelementAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ContractLaborAmount", mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(txtLaborAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ContractExpAmount", mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(txtExpAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStatus", cmbStatus.SelectedValue, "String", "JET") & ","
                ' The session status is updated as soon as the SQL fragment is built, before the
                ' UPDATE actually runs.
                Session("ProjectStatus") = cmbStatus.SelectedValue
                ' Each of these checkboxes picks between the literal types "Custom" and
                ' "Standard". The file name that follows is written whichever type is chosen.
                If ddInvType.Checked = True Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectInvoiceType", "Custom", "String", "JET") & ","
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectInvoiceType", "Standard", "String", "JET") & ","
                End If
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectInvoiceFile", txtInvFile.Text, "String", "JET") & ","
                If ddJointType.Checked = True Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectJointInvType", "Custom", "String", "JET") & ","
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectJointInvType", "Standard", "String", "JET") & ","
                End If
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectJointInvFile", txtJointFile.Text, "String", "JET") & ","
                If ddStatType.Checked = True Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStatementType", "Custom", "String", "JET") & ","
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStatementType", "Standard", "String", "JET") & ","
                End If
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectStatementFile", txtStatFile.Text, "String", "JET") & ","
                If ddMIType.Checked = True Then
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectMIType", "Custom", "String", "JET") & ","
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectMIType", "Standard", "String", "JET") & ","
                End If
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectMIFile", txtMIFile.Text, "String", "JET") & ","
                ' An empty recurring amount is set to "0" so FormatNumber gets a number.
                If mskRecurring.Text = "" Then mskRecurring.Text = "0"
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectBillSchedRecurrAmt", mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(mskRecurring.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectBillSchedFreq", cmbFreq.SelectedValue, "String", "JET") & ","
                ' With no term selected, a literal NULL is written. Otherwise the TermID found by
                ' the earlier lookup is appended as a guid for the session's data provider.
                If ddProjectTerm.SelectedValue = "" Then
                    ls_str = ls_str & "TermID = NULL , "
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("TermID", ls_TermID.ToString, "guid", Session("gs_DataProvider")) & ","
                End If
                ' Currency uses the same NULL-or-guid rule, based on the ID looked up earlier.
                If ddProjectCurrency.SelectedValue = "" Then
                    ls_str = ls_str & "CurrencyID = NULL , "
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("CurrencyID", ls_CurrencyID.ToString, "guid", Session("gs_DataProvider")) & ","
                End If

                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("BudgetID", cmbBudget.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("FSID", cmbFS2.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("FSExpID", cmbFSExp2.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("FSID2", cmbDFS2.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("EstimateID", ddlEstimate.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProfileCode", txtProfileCode.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("CliConID", cmbContact2.SelectedValue, "String", "JET") & ","
                ' The retainer text is passed through gf_ValidateConstraints before the US decimal
                ' conversion.
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectConRetainer", mdlGProc.gf_ConvertNumToUSDecimal(gf_ValidateConstraints(mskRetainerAmt.Text, "String")), "Number", "JET") & ","

                ' The flags in this group are also CInt of a Boolean, giving -1 or 0, but they
                ' pass through gf_AppendSQLUpdateString as Number values.
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectIsPhase", CInt(chkProjectIsPhase.Checked), "Number", "JET") + ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ParentProjectID", txtProjPhase.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("PhaseDescription", txtPhaseDescription.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("PhasePercent", gf_ConvertNumToUSDecimal(txtPhasePercent.Text), "String", "JET") & ","

                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("SendInvToContact", CInt(SendInvoiceToContacts.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("SkipTEEval", CInt(chkSkipTEEval.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("SkipELEval", CInt(chkSkipELEval.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("StopatLimit", CInt(chkStopatLimit.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("PreventTEEL", CInt(chkUnPostTEEL.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("PreventEL", CInt(chkUnPostEL.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("LinkTEToInvoices", CInt(chkTElnkInv.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("LinkELToInvoices", CInt(chkELlnkInv.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ACRateSwitch", CInt(chkACRateSwitch.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("Use_ACfromBudgetOnly", CInt(chkUse_ACfromBudgetOnly.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("Use_ECfromBudgetOnly", CInt(chkUse_ECfromBudgetOnly.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("Use_EmpfromBudgetOnly", CInt(chkUseEmpfromBudg.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("Email_Invoice", CInt(chkEmail_Invoice.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("Joint_Invoice", CInt(chkJoint_Invoice.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("AutoApproveTE", CInt(chkautoappTE.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("AutoApproveEL", CInt(chkautoappEL.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("UseProjectMemoOnInv", CInt(chkProjectMemo.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("AlwaysInBR", CInt(chkAlwaysShowBR.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("StopatCtrlHrs", CInt(chkCtrlHrs.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("StopatCtrlExp", CInt(chkCtrlUnits.Checked), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("NoTax", CInt(chkTaxExempted.Checked), "Number", "JET") & ","

                ' Appending "" turns a Nothing Text into an empty string, so one comparison covers
                ' both cases. An empty field stores 0 days.
                If txtInterestDays.Text & "" = "" Then
                    ls_str = ls_str & "ProjectIRateDays = 0,"
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectIRateDays", fs_NumericText(txtInterestDays.Text), "Number", "JET") & ","
                End If

                ' An empty monthly interest rate stores 0 in the same way as the interest days.
                If txtInterestMonthly.Text & "" = "" Then
                    ls_str = ls_str & "ProjectIRate = 0,"
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectIRate", mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(txtInterestMonthly.Text)), "Number", "JET") & ","
                End If
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("IncomeAccountID", ddIncomeAccount.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ExpenseAccountID", ddExpenseAccount.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ARAccountID", ddAccountsReceivable.SelectedValue, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("LiabilityAccountID", ddRetLiabilityAcct.SelectedValue, "String", "JET") & ","

                ' If no class is selected, the GENERAL_PROJECT_CLASS setting supplies a default
                ' class. If that setting is empty as well, ClassID is set to NULL.
                If ddClassList.SelectedValue = "" Then
                    ls_Val = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", "", False, "")
                    If ls_Val <> "" Then
                        ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ClassID", ls_Val, "guid", Session("gs_DataProvider")) & ","
                    Else
                        ls_str = ls_str & "ClassID = NULL , "
                    End If
                Else
                    ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ClassID", ddClassList.SelectedValue, "guid", Session("gs_DataProvider")) & ","
                End If

                ' Main service and expense tax values are normalised with fs_NumericText and
                ' converted to US decimal form, like the other rates.
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("MainServiceTax", mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(MainServiceTax.Text)), "Number", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("MainExpenseTax", mdlGProc.gf_ConvertNumToUSDecimal(fs_NumericText(MainExpenseTax.Text)), "Number", "JET") & ","

                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther5", txtOther5.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther6", txtOther6.Text, "String", "JET") & ","
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("DefaultGroupID", txtDefaultGroup.Text, "String", "JET") & ","
                ' This fragment has no trailing comma because it closes the SET list.
                ls_str = ls_str & mdlGProc.gf_AppendSQLUpdateString("ProjectOther7", txtOther7.Text, "String", "JET") & ""

                ' The WHERE clause uses the session project ID set at the top of the method, with
                ' single quotes doubled.
                ls_str += " WHERE ProjectID IN ('" & Replace(CStr(Session("ProjectID")), "'", "''") & "');"

                ' The confirmation uses its own key, "Confirmation Message", so an earlier "Alert
                ' Message" block does not suppress it. It is registered before the UPDATE
                ' executes.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully!'); </script>")

#Region "Write Billing Types to Event log"


                ' Session("ls_ConType") is compared as the contract type in effect before this
                ' edit. Leaving Marketing or Overhead for another type marks time entries billable. This
                ' happens before the UPDATE executes, so entries are re-marked even if the write fails.
                If Session("ls_ConType") <> cmbContractType.SelectedValue And (Session("ls_ConType") = "Marketing" Or Session("ls_ConType") = "Overhead") And Not (cmbContractType.SelectedValue = "Overhead" Or cmbContractType.SelectedValue = "Marketing") Then
                    ' The message is built from the custom project label, so the wording follows
                    ' the label configured for this installation.
                    Dim ls_msg1 As String
                    ls_msg1 = "Change detected to a marketing / overhead type " & Session("gs_Project_CusLabels_0") & ". "
                    ls_msg1 = ls_msg1 & " Time entries will automatically marked as Billable for this " & Session("gs_Project_CusLabels_0") & ""
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & ls_msg1 & "' ); </script>")

                    ' True marks this project's time entries as billable. The call runs before the
                    ' main UPDATE.
                    fp_MarkTEBillableStatus(True)
                End If
                ' This case is the reverse of the one above: changing to Overhead or Marketing
                ' from any other type. The two conditions cannot both be true, because one
                ' requires the new type to be Marketing or Overhead and the other excludes them.
                If Session("ls_ConType") <> cmbContractType.SelectedValue And (cmbContractType.SelectedValue = "Overhead" Or cmbContractType.SelectedValue = "Marketing") Then
                    Dim ls_msg1 As String
                    ls_msg1 = "Change detected to a marketing / overhead type " & Session("gs_Project_CusLabels_0") & ". "
                    ls_msg1 = ls_msg1 & " Time entries will automatically marked as NonBillable for this " & Session("gs_Project_CusLabels_0") & ""

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & ls_msg1 & "' ); </script>")
                    ' False marks the project's time entries as non-billable, again before the
                    ' UPDATE executes.
                    fp_MarkTEBillableStatus(False)

                End If
#End Region

                ' Failures from the UPDATE are handled here, so the trail and event log block
                ' below still runs.
                Try

                    ' The statement runs on the shared connection held in Session("cnGlobal").
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_str)

                    'If the Client is different from the last one, update the Client PO information
                    If txtClientAjax.Text <> hdnPrevClient.Value Then
                        ' hdnPrevClient is tracked separately from hdnOldClient. The client PO
                        ' update only runs after the UPDATE has succeeded, because both are in the
                        ' same Try.
                        fpUpdateClientPO()
                        hdnPrevClient.Value = txtClientAjax.Text
                    End If
                Catch Ex As Exception
                    ' Exceptions from the UPDATE or the client PO update are handled here without
                    ' stopping the method.
                    gp_ExceptionHandler(Ex, False, "")
                End Try

#Region "Project Trail"
                ' The tracking setting defaults to "-1". Assigning it to a Boolean turns "-1" into
                ' True, so project history is on unless the setting says otherwise.
                Try
                    'get setting from general settings
                    lb_ProjectHistory = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_PROJECT_TRACKING", "-1", False, "")
                    'Checking whether values are changed or not
                    If hdnContractAmountChanged.Value = "True" Or hdnContractTypeChanged.Value = "True" Or hdnProjectStatusChanged.Value = "True" Or hdnProjectChangeTrackFields.Value <> "False" Then
                        'Write Contract AmountModified in Eventlog...
                        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "Modify", "Contract Amount,type or Project Status Modified (" & lblID.Text.Trim & ")")
                        'Insert the project details in history table

                        If lb_ProjectHistory = True Then fp_InsertProjectJournalEntery()

                    End If
                    ' A general Modify entry with the project ID is logged whenever this block is
                    ' reached, whether or not the tracked fields changed.
                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "Modify", lblID.Text.Trim() & " ")
                Catch Ex As Exception
                    gp_ExceptionHandler(Ex, False, "")
                End Try
#End Region

            Catch Ex As Exception
                ' Anything thrown while validating or building the statement lands here. The
                ' accounting, group and reset steps below still run.
                gp_ExceptionHandler(Ex, False, "")
            End Try

            ' Accounting changes are applied outside the main block, so they run even when the
            ' project UPDATE failed.
            Try
                ' The hidden field carries pending accounting changes from the client. It is
                ' cleared only after fp_UpdateAccounting returns without an error, so a failed
                ' attempt leaves the value in place for the next postback.
                If hdnTrackChangesInAccounting.Value <> "" Then
                    fp_UpdateAccounting(hdnTrackChangesInAccounting.Value)
                    hdnTrackChangesInAccounting.Value = ""
                End If
            Catch Ex As Exception
                ' Errors from the accounting step are handled here so the group and reset steps
                ' below still run.
                gp_ExceptionHandler(Ex, False, "")
            End Try

            'Insert the group details when the project is null in group processing sub
            mdlGProc.gp_SetLstGroup(lblID.Text.Trim, "Project", lstGroups)
            'Setting variable values for tracking changes
            hdnOldClient.Value = txtClientAjax.Text.Trim
            ' The steps from here reset change-tracking state, so the next postback's comparisons
            ' start from what was just saved.
            txtContractAmt.Attributes.Remove("onchange")
            hiddenProjPhase.Value = ""
            hdnMainProjAddress.Value = ""
            ' Clearing FSChildNodes means the next request starts with an empty collection.
            FSChildNodes.Clear()
            ' ProjectID is set again here, so later code on this page uses the saved project's ID.
            Session("ProjectID") = lblID.Text
            ' Resetting the contract amount flag means the next save logs a contract change only
            ' if the client sets the flag again.
            hdnContractAmountChanged.Value = ""
            hdnPrjPhasesStatusChange.Value = ""
            ' The update flag is set on every path that reaches the end of the method, including
            ' after a failed UPDATE.
            fs_isUpdate = True
            ' Assigning False to the hidden field's Value stores the string "False".
            hdnPrjPhasesCustomInvoicenoChange.Value = False

        Catch Ex As Exception
            ' The outermost handler catches anything the reset steps throw.
            gp_ExceptionHandler(Ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing, empty or whitespace input unchanged. Any other text goes through CDec with
    ''' the current culture and back to a string, so "1,234.50" becomes "1234.50" under US settings.
    ''' Decimal keeps the trailing zero. Text that is not a number throws, and callers rely on their
    ''' catch blocks to handle it.
    ''' </summary>
    Private Function fs_NumericText(ByVal as_Value As String) As String
        If as_Value Is Nothing OrElse as_Value.Trim = "" Then Return as_Value
        Return CStr(CDec(as_Value))
    End Function
#End Region

End Class
