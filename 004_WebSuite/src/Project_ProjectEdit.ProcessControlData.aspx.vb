' Clears the project edit page back to defaults and/or fills it from one row of the Project table.
' A single routine does both: the reset branch runs first when asked, then the load branch reads
' the row for the given ID. The load branch writes to page controls and also to Session keys
' ("ProjectMode", "ProjectID", "ProjectName", "ls_ConType", "CheckSameAsClient") and to ViewState
' keys for the original account and class IDs. While loading, it gathers address parts, account
' IDs, tax and interest values into the page-level FSChildNodes list. That list is bound to
' ddHddAddLst only when the project status is "Main".
Imports BaseClass
Imports BQImportFromNetSuite
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography.X509Certificates
Partial Public Class Project_ProjectEdit
    Inherits BasePage
    ''' <summary>
    ''' pDoReset and pDoFlood are independent, so a caller can pass both: the reset runs first and
    ''' the load then overwrites what it finds in the row. When pDoFlood is True, pID names the
    ''' project; an empty pID loads nothing.
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        'Perform reset operation
        'Perform flood operation
        'Dimension variables
        Dim ls_Sql As String
        ' The reader is opened only in the load branch. The Finally block closes it, whether or
        ' not the loop finished.
        Dim lo_Read As IDataReader
        ' Reused for both the start date and the due date. Each is converted from the row before
        ' it is written to its text box.
        Dim ld_Date As Date
        ' Holds the raw memo text from the row while its length is checked and before it is
        ' converted for display.
        Dim ls_TxtControlCaption As String
        If pDoReset Then
            Try
                ' Emptying the collected list first means values from a previously shown project
                ' cannot carry into the next load.
                FSChildNodes.Clear()
                txtCode.Enabled = False

                'Clear data member controls

                chkCtrlHrs.Checked = False
                chkCtrlUnits.Checked = False
                ' Blank mode and ID mean that no project is loaded. The load branch sets these to
                ' "Edit" and the project ID.
                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                hdnOldClient.Value = ""
                lblID.Text = ""
                txtCode.Text = ""
                txtPhase.Text = ""
                txtName.Text = ""
                hdnMainProjAddress.Value = ""
                txtStreet.Text = ""
                txtStreet2.Text = ""
                txtCity.Text = ""
                txtState.Text = ""
                txtZip.Text = ""
                txtCountry.Text = ""
                txtOther1.Text = ""
                txtOther2.Text = ""
                txtOther3.Text = ""
                txtOther4.Text = ""
                txtClientAjax.Text = ""
                ' Setting SelectedValue to a value that is not among the list's items raises an
                ' exception when the list has items. Any such failure jumps to the Catch, so every
                ' assignment after it in this block is skipped.
                cmbContractType.SelectedValue = "Hourly"
                ' The amount fields start as a formatted zero. For example, with 2 decimal places
                ' and an en-US culture, the text becomes "$0.00".
                txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)

                txtLaborAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                txtExpAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                ' Decimal.Zero is converted to its string form, so the box shows "0" and not a
                ' currency format.
                txtProjectSettelementAmt.Text = Decimal.Zero
                txtProjPercentComplete.Text = Decimal.Zero
                txtMangr.Text = ""
                cmbStatus.SelectedValue = "Active"
                txtPONumber.Text = ""
                ' The start day defaults to today, written as a date string in the current
                ' culture.
                txtStartDay.Text = Today.Date

                txtMemo.Text = ""
                ChkSameasClient.Checked = False
                ddInvType.Checked = False
                txtInvFile.Text = ""
                ddJointType.Checked = False
                txtJointFile.Text = ""
                ddStatType.Checked = False
                txtStatFile.Text = ""
                ddMIType.Checked = False
                txtMIFile.Text = ""
                ' Both combos are refilled before any selection is set, because a selection can
                ' only match items that are already present.
                gp_FillCurrencyCombo(ddProjectCurrency)
                gp_FillTermsCombo(ddProjectTerm, False, True)
                ddProjectTerm.SelectedValue = ""
                ddProjectCurrency.SelectedValue = ""
                mskRecurring.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)

                ' gf_HandleMissingComboItem is the helper used throughout this method to select a
                ' stored value in a combo. Here it is called only when the frequency combo has no
                ' current selection.
                If cmbFreq.SelectedValue = "" Then gf_HandleMissingComboItem(cmbFreq, cmbFreq.SelectedValue, False, True)
                cmbBudget.SelectedValue = ""
                cmbFS2.SelectedValue = ""
                cmbFSExp2.SelectedValue = ""
                cmbDFS2.SelectedValue = ""
                ddlEstimate.SelectedValue = ""
                txtTriggerValue.Text = 0.0

                chkMSTExcServiceTax.Checked = False
                chkMETExcExpenseTax.Checked = False

                chkExpensePartOfContract.Checked = False

                chkCustInvoiceNo.Checked = False
                ChkPCOff.Checked = False
                txtLastInvNo.Text = ""
                txtLastInvNoPrefix.Text = ""
                txtLastInvNoSuffix.Text = ""
                txtRetainage.Text = ""
                txtRetainageMaxAmt.Text = ""
                txtFixedFee.Text = ""
                txtFixedFeePercentage.Text = ""
                ddlTriggerType.SelectedValue = ""

                txtProfileCode.Text = ""
                cmbContact2.SelectedValue = ""
                mskRetainerAmt.Text = Decimal.Zero
                chkProjectIsPhase.Checked = False
                txtProjPhase.Text = ""
                txtPhaseDescription.Text = ""
                txtPhasePercent.Text = 0
                SendInvoiceToContacts.Checked = False

                chkSkipTEEval.Checked = False
                chkSkipELEval.Checked = False
                chkStopatLimit.Checked = False
                chkUnPostTEEL.Checked = False
                chkUnPostEL.Checked = False
                chkProjectMemo.Checked = False
                chkAlwaysShowBR.Checked = False
                chkACRateSwitch.Checked = False
                chkUse_ACfromBudgetOnly.Checked = False
                chkUse_ECfromBudgetOnly.Checked = False
                chkUseEmpfromBudg.Checked = False

                chkEmail_Invoice.Checked = False
                chkJoint_Invoice.Checked = False

                chkautoappTE.Checked = False
                chkautoappEL.Checked = False

                chkTElnkInv.Checked = False
                chkELlnkInv.Checked = False

                chkShowGSTOnInvoices.Checked = False
                ' These three boxes take their defaults from stored settings, not from a fixed
                ' False. If gf_GetSettings returns the given default, VB Boolean conversion turns
                ' "-1" into Checked = True and "0" into False.
                ChkShowAccountSummaryOnInvoices.Checked = gf_GetSettings(Session("cnGlobal"), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, "")
                chkELMemoRequired.Checked = gf_GetSettings(Session("cnGlobal"), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, "")
                chkTEMemoRequired.Checked = gf_GetSettings(Session("cnGlobal"), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, "")
                txtInterestDays.Text = 0
                txtInterestMonthly.Text = 0
                MainServiceTax.Text = 0
                MainExpenseTax.Text = 0
                chkTaxExempted.Checked = False
                txtOther5.Text = ""
                txtOther6.Text = ""
                txtOther7.Text = ""
                txtMenoOnInvoice.Text = ""
                txtDefaultGroup.Text = ""
                ' This assignment comes last, so the stored setting decides the final state of
                ' this box and replaces the False set earlier in the block.
                chkExpensePartOfContract.Checked = gf_GetSettings(Session("cnGlobal"), "FRMPROJECT_EXPENSE_PART_OF_CONTRACT", "0", False, "")
            Catch ex As Exception
                ' The exception is passed to the shared handler and not rethrown, so the load
                ' branch below still runs after a failed reset.
                gp_ExceptionHandler(ex, False, "")
            End Try
        End If

        If pDoFlood Then       'Fill the controls from the project record
            lo_Read = Nothing
            ls_Sql = String.Empty
            ls_TxtControlCaption = String.Empty

            ' With no ID there is nothing to load. Whatever the reset (or an earlier state) left
            ' in place stays as it is.
            If pID = "" Then Return

            ' Each single quote in the ID is doubled so the value stays inside the quoted literal;
            ' for example, O'Neil becomes O''Neil.
            ls_Sql = "SELECT * FROM Project WHERE ProjectID = '" & pID.Replace("'", "''") & "';"

            Try
                lo_Read = gf_ExecuteReader(ls_Sql, Page.Session("CnGlobal"))

                ' The loop body runs once for each returned row. If no row matches, none of the
                ' assignments below happen, and Session keeps its earlier mode and ID.
                While lo_Read.Read
                    Session("ProjectMode") = "Edit"
                    Session("ProjectID") = pID
                    Session("ProjectName") = lo_Read("ProjectName")
                    lblSelectedProject.Visible = True
                    ' The label shows the ID and name joined by " - ". For example, ID "P100" with
                    ' name "Main Office" shows "P100 - Main Office".
                    lblSelectedProject.Text = Session("ProjectID") & " - " & Session("ProjectName")
                    ' Concatenating with "" turns a DBNull column into an empty string. This
                    ' pattern is used for most plain text columns below.
                    lblID.Text = lo_Read("ProjectID") & ""

                    txtCode.Text = lo_Read("ProjectCode") & ""
                    txtPhase.Text = lo_Read("ProjectPhase") & ""
                    txtName.Text = lo_Read("ProjectName") & ""
                    ' Each address part that is not null is appended to FSChildNodes in this
                    ' order: street, street 2, city, state, zip, country. Later steps add the
                    ' financial statement IDs, tax values and interest values.
                    If Not IsDBNull(lo_Read("ProjectStreet")) Then FSChildNodes.Add(lo_Read("ProjectStreet"))
                    txtStreet.Text = lo_Read("ProjectStreet") & ""
                    If Not IsDBNull(lo_Read("ProjectStreet2")) Then FSChildNodes.Add(lo_Read("ProjectStreet2"))
                    txtStreet2.Text = lo_Read("ProjectStreet2") & ""
                    If Not IsDBNull(lo_Read("ProjectCity")) Then FSChildNodes.Add(lo_Read("ProjectCity"))
                    txtCity.Text = lo_Read("ProjectCity") & ""
                    If Not IsDBNull(lo_Read("ProjectState")) Then FSChildNodes.Add(lo_Read("ProjectState"))
                    txtState.Text = lo_Read("ProjectState") & ""
                    ' The zip code is formatted with the pattern held in Session("Pro_Zip"). The
                    ' formatted text, not the raw column, is what goes into the list on the next
                    ' line.
                    txtZip.Text = gf_FormatPhoneNumber2(lo_Read("ProjectZip") & "", Session("Pro_Zip"), "Zip")
                    If Not IsDBNull(lo_Read("ProjectZip")) Then FSChildNodes.Add(txtZip.Text)
                    txtDefaultGroup.Text = lo_Read("DefaultGroupID") & ""
                    txtCountry.Text = lo_Read("ProjectCountry") & ""
                    If Not IsDBNull(lo_Read("ProjectCountry")) Then FSChildNodes.Add(lo_Read("ProjectCountry"))
                    txtOther1.Text = lo_Read("ProjectOther1") & ""
                    txtOther2.Text = lo_Read("ProjectOther2") & ""
                    txtOther3.Text = lo_Read("ProjectOther3") & ""
                    txtOther4.Text = lo_Read("ProjectOther4") & ""
                    txtClientAjax.Text = lo_Read("ClientID") & ""
                    ' A trimmed copy of the loaded client ID is kept in a hidden field, separate
                    ' from the editable client box.
                    hdnOldClient.Value = txtClientAjax.Text.Trim
                    ' The contract type combo is changed only when the column holds text. The same
                    ' value is also kept in Session("ls_ConType").
                    If lo_Read("ProjectConType") & "" <> "" Then
                        gf_HandleMissingComboItem(cmbContractType, lo_Read("ProjectConType"), False, True)
                        Session("ls_ConType") = lo_Read("ProjectConType")
                    End If
                    ' A null or empty contract amount is shown as a formatted zero. Any other
                    ' value goes through CDec and is then formatted as currency.
                    If (lo_Read("ProjectConAmt") & "") = "" Then
                        txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                    Else
                        txtContractAmt.Text = FormatCurrency(CDec(lo_Read("ProjectConAmt")), gs_DecimalPlacesForAmounts)
                    End If
                    ' The hidden field receives the formatted currency text, not the raw number.
                    hiddenProPercentComp.Value = txtContractAmt.Text
                    If Session("Show_ContractAmount") = False Then
                        txtContractAmt.Visible = False
                        txtContAmtHide.Visible = True
                        txtContAmtHide.Enabled = False
                        txtContAmtHide.Text = 0
                    End If
                    ' The settlement percent is shown as a plain number without currency
                    ' formatting.
                    If (lo_Read("ProjectConSettlementPercent") & "") = "" Then
                        txtProjectSettelementAmt.Text = 0
                    Else
                        txtProjectSettelementAmt.Text = CDec(lo_Read("ProjectConSettlementPercent"))
                    End If
                    If (lo_Read("ContractLaborAmount") & "") = "" Then
                        txtLaborAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                    Else
                        txtLaborAmt.Text = FormatCurrency(CDec(lo_Read("ContractLaborAmount")), gs_DecimalPlacesForAmounts)
                    End If
                    If (lo_Read("ContractExpAmount") & "") = "" Then
                        txtExpAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                    Else
                        txtExpAmt.Text = FormatCurrency(CDec(lo_Read("ContractExpAmount")), gs_DecimalPlacesForAmounts)
                    End If

                    txtMangr.Text = lo_Read("EmployeeID") & ""
                    If lo_Read("ProjectStatus") & "" <> "" Then
                        gf_HandleMissingComboItem(cmbStatus, lo_Read("ProjectStatus"), False, True)
                    End If
                    hiddenProjPhase.Value = lo_Read("ProjectStatus") & ""
                    txtProjPercentComplete.Text = lo_Read("PercentComplete") & ""
                    txtPONumber.Text = lo_Read("ProjectPONum") & ""
                    ' A "Main" status ticks the cumulative data box. The same status also decides,
                    ' at the end of the row, whether the collected list is bound.
                    If lo_Read("ProjectStatus") & "" = "Main" Then
                        chkCumulativeData.Checked = True
                    Else
                        chkCumulativeData.Checked = False
                    End If
                    ' AndAlso makes sure CBool is never called on DBNull, which would throw an
                    ' invalid cast. A null column therefore leaves the box unchecked.
                    chkMSTExcServiceTax.Checked = Not IsDBNull(lo_Read("MSTNoItemTax")) AndAlso CBool(lo_Read("MSTNoItemTax"))

                    chkMETExcExpenseTax.Checked = Not IsDBNull(lo_Read("METNoItemTax")) AndAlso CBool(lo_Read("METNoItemTax"))

                    chkExpensePartOfContract.Checked = Not IsDBNull(lo_Read("ExpPartofContract")) AndAlso CBool(lo_Read("ExpPartofContract"))

                    chkCustInvoiceNo.Checked = Not IsDBNull(lo_Read("UseCustomInvNum")) AndAlso CBool(lo_Read("UseCustomInvNum"))
                    ChkPCOff.Checked = Not IsDBNull(lo_Read("ProjectControlOff")) AndAlso CBool(lo_Read("ProjectControlOff"))

                    txtLastInvNo.Text = lo_Read("InvNum") & ""
                    txtLastInvNoPrefix.Text = lo_Read("InvPrefix") & ""
                    txtLastInvNoSuffix.Text = lo_Read("InvPostFix") & ""
                    txtRetainage.Text = lo_Read("RetainagePercent") & ""
                    ' If() evaluates only the chosen branch, so FormatCurrency is not reached for
                    ' a null maximum retainage.
                    txtRetainageMaxAmt.Text = If(IsDBNull(lo_Read("MaxRetainageAmt")), "", FormatCurrency(lo_Read("MaxRetainageAmt") & "", gs_DecimalPlacesForAmounts))
                    ' The reset block never clears this box. When the column is blank, the box
                    ' keeps whatever text it already held.
                    If lo_Read("MinimumRetainer") & "" <> "" Then
                        txtMinRetainer.Text = FormatCurrency(lo_Read("MinimumRetainer") & "", gs_DecimalPlacesForAmounts)
                    End If
                    txtFixedFee.Text = lo_Read("FixedFee") & ""
                    txtFixedFeePercentage.Text = lo_Read("FixedFeePercentage") & ""
                    ' The date is read into ld_Date and its date part is written as text. Any
                    ' exception from that assignment is discarded so the rest of the row still
                    ' loads.
                    If Not IsDBNull(lo_Read("ProjectStartDate")) Then
                        ld_Date = CDate(lo_Read("ProjectStartDate"))
                        Try
                            txtStartDay.Text = ld_Date.Date
                        Catch ex As Exception

                        End Try
                    End If

                    ' Same handling as the start date. A null due date leaves txtProjDueDate
                    ' unchanged, because the reset block does not clear it.
                    If Not IsDBNull(lo_Read("DueDate")) Then
                        ld_Date = CDate(lo_Read("DueDate"))
                        Try
                            txtProjDueDate.Text = ld_Date.Date
                        Catch ex As Exception

                        End Try
                    End If
                    ' The memo is stored as RTF and is converted to plain text with CRTF2Text. An
                    ' empty memo leaves the text box as it was.
                    ls_TxtControlCaption = lo_Read("ProjectMemo") & ""
                    If ls_TxtControlCaption.Length > 0 Then
                        txtMemo.Text = CRTF2Text(ls_TxtControlCaption)
                    End If
                    ls_TxtControlCaption = lo_Read("MessageOnInvoice") & ""
                    If ls_TxtControlCaption.Length > 0 Then
                        txtMenoOnInvoice.Text = CRTF2Text(ls_TxtControlCaption)
                    End If
                    ' Only the exact value "Custom" ticks the box. A null or any other stored
                    ' value leaves it unchecked. The three report types below follow the same
                    ' rule.
                    If lo_Read("ProjectInvoiceType") IsNot System.DBNull.Value Then
                        If lo_Read("ProjectInvoiceType") = "Custom" Then
                            ddInvType.Checked = True
                        Else
                            ddInvType.Checked = False
                        End If
                    Else
                        ddInvType.Checked = False
                    End If
                    txtInvFile.Text = lo_Read("ProjectInvoiceFile") & ""
                    If lo_Read("ProjectJointInvType") IsNot System.DBNull.Value Then
                        If lo_Read("ProjectJointInvType") = "Custom" Then
                            ddJointType.Checked = True
                        Else
                            ddJointType.Checked = False
                        End If
                    Else
                        ddJointType.Checked = False
                    End If
                    txtJointFile.Text = lo_Read("ProjectJointInvFile") & ""
                    If lo_Read("ProjectStatementType") IsNot System.DBNull.Value Then
                        If lo_Read("ProjectStatementType") = "Custom" Then
                            ddStatType.Checked = True
                        Else
                            ddStatType.Checked = False
                        End If
                    Else
                        ddStatType.Checked = False
                    End If
                    txtStatFile.Text = lo_Read("ProjectStatementFile") & ""
                    If lo_Read("ProjectMIType") IsNot System.DBNull.Value Then
                        If lo_Read("ProjectMIType") = "Custom" Then
                            ddMIType.Checked = True
                        Else
                            ddMIType.Checked = False
                        End If
                    Else
                        ddMIType.Checked = False
                    End If
                    txtMIFile.Text = lo_Read("ProjectMIFile") & ""
                    ' A null recurring amount leaves the box empty, unlike the reset, which shows
                    ' a formatted zero.
                    If IsDBNull(lo_Read("ProjectBillSchedRecurrAmt")) Then
                        mskRecurring.Text = ""
                    Else
                        mskRecurring.Text = FormatCurrency(lo_Read("ProjectBillSchedRecurrAmt") & "", gs_DecimalPlacesForAmounts)
                    End If
                    If IsDBNull(lo_Read("ProjectBillSchedFreq")) Then
                        cmbFreq.SelectedValue = ""
                    Else
                        gf_HandleMissingComboItem(cmbFreq, lo_Read("ProjectBillSchedFreq"), False, True)
                    End If
                    ' The term name is looked up by TermID. For the "SQL" provider the ID is
                    ' written as '{id}'; for any other provider it is written as {id}. The combo
                    ' is then selected by name, so its item values must be term names.
                    If Not IsDBNull(lo_Read("TermID")) Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_Sql = "Select Name from TermsTable where TermID = '{" & lo_Read("TermID").ToString & "}'"
                        Else
                            ls_Sql = "Select Name from TermsTable where TermID = {" & lo_Read("TermID").ToString & "}"
                        End If
                        Dim TermName As String = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
                        ddProjectTerm.SelectedValue = TermName.ToString
                    Else
                        ddProjectTerm.SelectedValue = ""
                    End If
                    ' The same provider-dependent lookup as for terms, here returning the Country
                    ' column from CurrencyMultiplier. The combo is selected by that country text.
                    If Not IsDBNull(lo_Read("CurrencyID")) Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_Sql = "Select Country  from CurrencyMultiplier  where CurrencyID= '{" & lo_Read("CurrencyID").ToString & "}'"
                        Else
                            ls_Sql = "Select Country  from CurrencyMultiplier  where CurrencyID = {" & lo_Read("CurrencyID").ToString & "}"
                        End If
                        Dim CurrencyName As String = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
                        ddProjectCurrency.SelectedValue = CurrencyName.ToString
                    Else
                        ddProjectCurrency.SelectedValue = ""
                    End If
                    If Not IsDBNull(lo_Read("BudgetID")) Then
                        gf_HandleMissingComboItem(cmbBudget, lo_Read("BudgetID"), False, True)
                    Else
                        cmbBudget.SelectedValue = ""
                    End If
                    ' Each of FSID, FSExpID and FSID2 is both selected in its combo and, when not
                    ' null, appended to the collected list.
                    If Not IsDBNull(lo_Read("FSID")) Then
                        gf_HandleMissingComboItem(cmbFS2, lo_Read("FSID"), False, True)
                    Else
                        cmbFS2.SelectedValue = ""
                    End If
                    If Not IsDBNull(lo_Read("FSID")) Then
                        FSChildNodes.Add(lo_Read("FSID"))
                    End If
                    If Not IsDBNull(lo_Read("FSExpID")) Then
                        gf_HandleMissingComboItem(cmbFSExp2, lo_Read("FSExpID"), False, True)
                    Else
                        cmbFSExp2.SelectedValue = ""
                    End If
                    If Not IsDBNull(lo_Read("FSExpID")) Then
                        FSChildNodes.Add(lo_Read("FSExpID"))
                    End If
                    If Not IsDBNull(lo_Read("FSID2")) Then
                        gf_HandleMissingComboItem(cmbDFS2, lo_Read("FSID2"), False, True)
                    Else
                        cmbDFS2.SelectedValue = ""
                    End If
                    If Not IsDBNull(lo_Read("FSID2")) Then
                        FSChildNodes.Add(lo_Read("FSID2"))
                    End If
                    If Not IsDBNull(lo_Read("EstimateID")) Then
                        gf_HandleMissingComboItem(ddlEstimate, lo_Read("EstimateID"), False, True)
                    Else
                        ddlEstimate.SelectedValue = ""
                    End If
                    txtProfileCode.Text = lo_Read("ProfileCode") & ""
                    If Not IsDBNull(lo_Read("CliConID")) Then
                        gf_HandleMissingComboItem(cmbContact2, lo_Read("CliConID"), False, True)
                    Else
                        cmbContact2.SelectedValue = ""
                    End If

                    ' The retainer is shown as a plain decimal, not formatted as currency.
                    If (lo_Read("ProjectConRetainer") & "") = "" Then
                        mskRetainerAmt.Text = 0
                    Else
                        mskRetainerAmt.Text = CDec(lo_Read("ProjectConRetainer"))
                    End If

                    If (lo_Read("DelayFSTriggerValue") & "") = "" Then
                        txtTriggerValue.Text = 0
                    Else
                        txtTriggerValue.Text = CDbl(lo_Read("DelayFSTriggerValue"))
                    End If

                    ' A stored trigger type n of 0 or more selects index n+1, so 0 selects index 1
                    ' and 2 selects index 3. A negative value is used as the index directly, and
                    ' -1 clears the selection. A null value leaves the current selection
                    ' unchanged.
                    If Not IsDBNull(lo_Read("DelayFSTriggerType")) Then
                        If lo_Read("DelayFSTriggerType") >= 0 Then
                            ddlTriggerType.SelectedIndex = (lo_Read("DelayFSTriggerType") + 1)
                        Else
                            ddlTriggerType.SelectedIndex = (lo_Read("DelayFSTriggerType"))
                        End If
                    End If

                    If Not IsDBNull(lo_Read("ProjectIsPhase")) Then
                        chkProjectIsPhase.Checked = CBool(lo_Read("ProjectIsPhase"))
                    Else
                        chkProjectIsPhase.Checked = False
                    End If

                    txtProjPhase.Text = lo_Read("ParentProjectID") & ""
                    txtPhaseDescription.Text = lo_Read("PhaseDescription") & ""
                    ' A null phase percent shows 0. Otherwise the stored value is written to the
                    ' box as is.
                    If Not IsDBNull(lo_Read("PhasePercent")) Then
                        txtPhasePercent.Text = lo_Read("PhasePercent")
                    Else
                        txtPhasePercent.Text = 0
                    End If

                    If Not IsDBNull(lo_Read("SendInvToContact")) Then
                        SendInvoiceToContacts.Checked = CBool(lo_Read("SendInvToContact"))
                    Else
                        SendInvoiceToContacts.Checked = False
                    End If

                    ' Each flag below follows one rule: a null column unchecks its box, and any
                    ' other value goes through CBool.
                    If Not IsDBNull(lo_Read("SkipTEEval")) Then
                        chkSkipTEEval.Checked = CBool(lo_Read("SkipTEEval"))
                    Else
                        chkSkipTEEval.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("SkipELEval")) Then
                        chkSkipELEval.Checked = CBool(lo_Read("SkipELEval"))
                    Else
                        chkSkipELEval.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("StopatLimit")) Then
                        chkStopatLimit.Checked = CBool(lo_Read("StopatLimit"))
                    Else
                        chkStopatLimit.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("PreventTEEL")) Then
                        chkUnPostTEEL.Checked = CBool(lo_Read("PreventTEEL"))
                    Else
                        chkUnPostTEEL.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("PreventEL")) Then
                        chkUnPostEL.Checked = CBool(lo_Read("PreventEL"))
                    Else
                        chkUnPostEL.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("ShowGST")) Then
                        chkShowGSTOnInvoices.Checked = CBool(lo_Read("ShowGST"))
                    Else
                        chkShowGSTOnInvoices.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("ShowACTSummary")) Then
                        ChkShowAccountSummaryOnInvoices.Checked = CBool(lo_Read("ShowACTSummary"))
                    Else
                        ChkShowAccountSummaryOnInvoices.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("TEMemoRequired")) Then
                        chkTEMemoRequired.Checked = CBool(lo_Read("TEMemoRequired"))
                    Else
                        chkTEMemoRequired.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("ELMemoRequired")) Then
                        chkELMemoRequired.Checked = CBool(lo_Read("ELMemoRequired"))
                    Else
                        chkELMemoRequired.Checked = False
                    End If

                    If Not IsDBNull(lo_Read("UseProjectMemoOnInv")) Then
                        chkProjectMemo.Checked = CBool(lo_Read("UseProjectMemoOnInv"))
                    Else
                        chkProjectMemo.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("AlwaysInBR")) Then
                        chkAlwaysShowBR.Checked = CBool(lo_Read("AlwaysInBR"))
                    Else
                        chkAlwaysShowBR.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("ACRateSwitch")) Then
                        chkACRateSwitch.Checked = CBool(lo_Read("ACRateSwitch"))
                    Else
                        chkACRateSwitch.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("Use_ACfromBudgetOnly")) Then
                        chkUse_ACfromBudgetOnly.Checked = CBool(lo_Read("Use_ACfromBudgetOnly"))
                    Else
                        chkUse_ACfromBudgetOnly.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("Use_ECfromBudgetOnly")) Then
                        chkUse_ECfromBudgetOnly.Checked = CBool(lo_Read("Use_ECfromBudgetOnly"))
                    Else
                        chkUse_ECfromBudgetOnly.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("Use_EmpfromBudgetOnly")) Then
                        chkUseEmpfromBudg.Checked = CBool(lo_Read("Use_EmpfromBudgetOnly"))
                    Else
                        chkUseEmpfromBudg.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("Email_Invoice")) Then
                        chkEmail_Invoice.Checked = CBool(lo_Read("Email_Invoice"))
                    Else
                        chkEmail_Invoice.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("Joint_Invoice")) Then
                        chkJoint_Invoice.Checked = CBool(lo_Read("Joint_Invoice"))
                    Else
                        chkJoint_Invoice.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("AutoApproveTE")) Then
                        chkautoappTE.Checked = CBool(lo_Read("AutoApproveTE"))
                    Else
                        chkautoappTE.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("AutoApproveEL")) Then
                        chkautoappEL.Checked = CBool(lo_Read("AutoApproveEL"))
                    Else
                        chkautoappEL.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("LinkTEToInvoices")) Then
                        chkTElnkInv.Checked = CBool(lo_Read("LinkTEToInvoices"))
                    Else
                        chkTElnkInv.Checked = False
                    End If
                    If Not IsDBNull(lo_Read("LinkELToInvoices")) Then
                        chkELlnkInv.Checked = CBool(lo_Read("LinkELToInvoices"))
                    Else
                        chkELlnkInv.Checked = False
                    End If
                    ' Null or empty tax values show 0; other values go through CDbl. When not
                    ' null, the raw value is also appended to the collected list.
                    If (lo_Read("MainServiceTax") & "") = "" Then
                        MainServiceTax.Text = 0
                    Else
                        MainServiceTax.Text = CDbl(lo_Read("MainServiceTax"))
                    End If
                    If Not IsDBNull(lo_Read("MainServiceTax")) Then
                        FSChildNodes.Add(lo_Read("MainServiceTax"))
                    End If
                    If (lo_Read("MainExpenseTax") & "") = "" Then
                        MainExpenseTax.Text = 0
                    Else
                        MainExpenseTax.Text = CDbl(lo_Read("MainExpenseTax"))
                    End If
                    If Not IsDBNull(lo_Read("MainExpenseTax")) Then
                        FSChildNodes.Add(lo_Read("MainExpenseTax"))
                    End If
                    If Not IsDBNull(lo_Read("ProjectIRate")) Then
                        FSChildNodes.Add(lo_Read("ProjectIRate"))
                    End If

                    ' The rate is read as text in US number form and converted by
                    ' gf_ConvertUSNumToGlobalDecimal before display. Its raw value and the day
                    ' count are both collected when they are not null.
                    txtInterestMonthly.Text = gf_ConvertUSNumToGlobalDecimal(lo_Read("ProjectIRate") & "")
                    txtInterestDays.Text = lo_Read("ProjectIRateDays") & ""
                    If Not IsDBNull(lo_Read("ProjectIRateDays")) Then
                        FSChildNodes.Add(lo_Read("ProjectIRateDays"))
                    End If
                    txtOther5.Text = lo_Read("ProjectOther5") & ""
                    txtOther6.Text = lo_Read("ProjectOther6") & ""
                    txtOther7.Text = lo_Read("ProjectOther7") & ""
                    ' Each account combo is selected from its stored ID, and that ID is also kept
                    ' in ViewState so it survives postbacks. A null ID selects the first item and
                    ' stores an empty string.
                    If Not IsDBNull(lo_Read("IncomeAccountID")) Then
                        gf_HandleMissingComboItem(ddIncomeAccount, lo_Read("IncomeAccountID"), False, True)
                        ViewState("OldIncomeAccountID") = lo_Read("IncomeAccountID")
                    Else
                        ddIncomeAccount.SelectedIndex = 0
                        ViewState("OldIncomeAccountID") = String.Empty
                    End If
                    If Not IsDBNull(lo_Read("ExpenseAccountID")) Then
                        gf_HandleMissingComboItem(ddExpenseAccount, lo_Read("ExpenseAccountID"), False, True)
                        ViewState("OldExpenseAccountID") = lo_Read("ExpenseAccountID")
                    Else
                        ddExpenseAccount.SelectedIndex = 0
                        ViewState("OldExpenseAccountID") = String.Empty
                    End If
                    If Not IsDBNull(lo_Read("ARAccountID")) Then
                        gf_HandleMissingComboItem(ddAccountsReceivable, lo_Read("ARAccountID"), False, True)
                        ViewState("OldARAccountID") = lo_Read("ARAccountID")
                    Else
                        ddAccountsReceivable.SelectedIndex = 0
                        ViewState("OldARAccountID") = String.Empty
                    End If
                    If Not IsDBNull(lo_Read("LiabilityAccountID")) Then
                        gf_HandleMissingComboItem(ddRetLiabilityAcct, lo_Read("LiabilityAccountID"), False, True)
                        ViewState("OldLiabilityAccountID") = lo_Read("LiabilityAccountID")
                    Else

                        ddRetLiabilityAcct.SelectedIndex = 0
                        ViewState("OldLiabilityAccountID") = String.Empty
                    End If

                    ' A class is used only when its ID is not null and gf_IsClassFound accepts it.
                    ' An inactive class is shown by name in a read-only text box, not selected in
                    ' the class list.
                    If Not IsDBNull(lo_Read("ClassID")) AndAlso gf_IsClassFound(lo_Read("ClassID").ToString) Then
                        If gf_IsClassInActive(lo_Read("ClassID").ToString) Then
                            txtInactiveClass.Visible = True
                            txtInactiveClass.ReadOnly = False
                            txtInactiveClass.Text = gf_GetClassName(lo_Read("ClassID").ToString)
                            txtInactiveClass.ReadOnly = True
                        Else
                            gf_HandleMissingComboItem(ddClassList, lo_Read("ClassID").ToString, False, True)
                            txtInactiveClass.Visible = False
                            txtInactiveClass.ReadOnly = True
                        End If

                        ' The original class ID is recorded whether the class is active or
                        ' inactive.
                        ViewState("OldClassID") = lo_Read("ClassID")
                    Else
                        ' If the ID is null or the class is not found, the first list item is
                        ' selected and an empty original ID is stored.
                        ddClassList.SelectedIndex = 0
                        ViewState("OldClassID") = String.Empty
                    End If

                    If Not IsDBNull(lo_Read("StopatCtrlHrs")) Then
                        chkCtrlHrs.Checked = CBool(lo_Read("StopatCtrlHrs"))
                    Else
                        chkCtrlHrs.Checked = False
                    End If
                    ' The StopatCtrlExp column drives the units checkbox.
                    If Not IsDBNull(lo_Read("StopatCtrlExp")) Then
                        chkCtrlUnits.Checked = CBool(lo_Read("StopatCtrlExp"))
                    Else
                        chkCtrlUnits.Checked = False
                    End If
                    chkTaxExempted.Checked = Not IsDBNull(lo_Read("NoTax")) AndAlso CBool(lo_Read("NoTax"))
                    Session("CheckSameAsClient") = "0"

                    ' Only a "Main" project binds the collected values to ddHddAddLst. Any other
                    ' status empties the list again, so those values are not shown.
                    If lo_Read("ProjectStatus") & "" = "Main" Then
                        ddHddAddLst.DataSource = FSChildNodes
                        ddHddAddLst.DataBind()
                    Else
                        FSChildNodes.Clear()
                    End If

                End While
            Catch ex As Exception
                ' A failure at any step stops loading the row. Controls set before the failure
                ' keep their new values, and later controls keep what they had.
                gp_ExceptionHandler(ex, False, "")
            Finally
                'Close open data objects
                gp_CloseReader(lo_Read)
                ' Assigning Nothing to a Date sets it to the default Date value, since Date is a
                ' value type.
                ls_Sql = Nothing
                ld_Date = Nothing
                ls_TxtControlCaption = Nothing
            End Try
        End If
    End Sub
End Class
