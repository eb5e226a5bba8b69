' Creates a new project record from the edit form and inserts it into the Project table. It exits
' without saving for any of these: a partial entry, a duplicate ID, a failed custom-field check, a
' recurring contract with no amount or frequency, or an over-long invoice number. Blank fields are
' filled from the client's row in the Client table or from global settings before a single DataRow
' is built. The row is inserted through an OleDb adapter and command builder. After the insert, it
' refreshes group and employee-control tables, logs the event, optionally advances the
' project-code counter and redirects to the edit page for the new ID. Session carries the shared
' state: the connection in "cnGlobal", the new ID in "ProjectID" and several values read back
' while the row is built.
Imports System.Diagnostics
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Math
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports BQDecisionSupport
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Web.Mail
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.DataVisualization


Partial Public Class Project_ProjectEdit
    Inherits BasePage
    ''' <summary>
    ''' Runs the whole save as one pass: checks, then defaults copied into the form controls, then
    ''' row assembly, then insert and follow-up. Because defaults are written back into the
    ''' controls, the page keeps the values that were actually saved. Any exception not caught by an
    ''' inner block goes to the shared exception handler at the end, and the row is not inserted if
    ''' the failure comes before the adapter update.
    ''' </summary>
    Private Sub fp_SaveRecord()
        '-------------------------------------------------------------------
        ' PURPOSE: Adds the record to the Table
        ' ACCEPTS: Nothing
        ' RETURNS: Nothing
        '-------------------------------------------------------------------
        Dim drSelect As System.Data.IDataReader
        ' strValue is reused: first it holds the composed project ID, then the client tax values,
        ' then the client invoice message.
        Dim strSQL, strValue, strAutoID As String
        Dim lcRate As Decimal
        Dim lsDaysTerms As Short
        Dim strLastInvNo, strHints As String
        ' Receives a Boolean setting converted to Integer, so it is -1 when the setting is on and
        ' 0 when it is off.
        Dim iSkipEval As Integer
        Dim bAutoApp1, bAutoApp2 As Boolean
        ' Holds the client's default fee-schedule IDs when the form leaves those dropdowns blank.
        Dim strProjectAutoID As String = String.Empty
        Dim LastInvNoLen As Integer
        ' Set before the Try so that both Finally blocks can pass the reader to the close routine
        ' even when no query ran.
        drSelect = Nothing
        Try
            Dim cbProject As OleDbCommandBuilder
            Dim daProject As OleDbDataAdapter
            Dim drProject As DataRow
            Dim dtProject As DataTable
            Dim dtStartDate, dtDueDate As DateTime
            ' On a partial entry the code and phase boxes are shown again and focus moves to the
            ' code box, so the user can finish the ID. Nothing is written in this case.
            If ff_IsPartialEntry() Then
                lblID.Visible = False
                btnCreatePhase.Visible = False
                txtCode.Visible = True
                txtPhase.Visible = True
                txtCode.Focus()
                Exit Sub

            End If
            ' Defaults are applied first, so the later checks and fallbacks see filled-in
            ' controls.
            fp_defaultValues()
            strSQL = ""
            ' The project ID is the code and phase joined by a colon. For example, code "ACME" and
            ' phase "01" give "ACME:01".
            strValue = txtCode.Text & ":" & txtPhase.Text
            ' The True argument is passed to the duplicate check. If the ID already exists, the
            ' method stops before any row is built.
            If ff_IsDuplicateProjectID(strValue, True) Then
                Exit Sub
            End If

            ' Custom validation for type-specific fields runs against the whole page. A False
            ' result aborts the save.
            If objCustomUIProject.ValidateOtherFieldsForTypes(Me.Page) = False Then
                Exit Sub
            End If
            ' The new ID is stored in session here and read back later for the ProjectID column,
            ' the group-table update, employee control, the event log, the clone ID and the
            ' redirect URL.
            Session("ProjectID") = strValue
            lblID.Text = Session("ProjectID")
            ' When the same-as-client box is ticked, the client's address is copied into the
            ' address fields before they are read into the row.
            If ChkSameasClient.Checked Then
                fp_UseClientAddress()
            End If
            '' if interest rate is zero, use the interest rate set in global settings
            If txtInterestMonthly.Text = "0" Then
                ' Only the exact text "0" triggers this fallback, not a blank box. The global
                ' MODULE_INTEREST_RATE setting, default "1.5", is converted from US number format.
                ' It is used only if it is non-zero.
                lcRate = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_INTEREST_RATE", "1.5", False, "")))
                If lcRate <> 0 Then
                    txtInterestMonthly.Text = CStr(lcRate)
                End If
            End If
            '' if ProjectTerm dropdown selected, Excute elow when from "CLIENT" click"Save changes" ProjectEdit page not update addProject
            If ddProjectTerm.SelectedValue.ToString() <> "" Then
                '' Copy the Term text in DDl to InterestDays text field(Value from DB will be replaced 'Net 30' to 30 & copy to TextBox-txtInterestDays)
                txtInterestDays.Text = ddProjectTerm.Text.Replace("Net ", "")

            Else
                ''if not selected, use the interest days set in global settings
                If txtInterestDays.Text = "0" Then
                    ' Reached only when no term is selected and the box holds exactly "0". The
                    ' MODULE_INTEREST_DAYS setting, default "45", is applied if it is non-zero.
                    lsDaysTerms = CShort(mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_INTEREST_DAYS", "45", False, ""))
                    If lsDaysTerms <> 0 Then
                        txtInterestDays.Text = CStr(lsDaysTerms)
                    End If
                End If
            End If
            '' Bills in Billing PM screen are grouped using the group on BQ
            '' If group on BQ and Taxable selected, save for all of TE, EL, ulf_date BT entries
            '' If group not and taxable selected, save for EL, ulf_date BT entries
            '' So always take the client taxable service based on its forth option
            '' Take client taxable expenses if 3rd and 4th option selected

            fp_UseClientTaxExp()
            '' some times the save does not happen as contract amt text field has no validation
            If (cmbContractType.SelectedValue = "Recurring" Or cmbContractType.SelectedValue = "Recurring With Cap" Or cmbContractType.SelectedValue = "Recurring + Expense" Or cmbContractType.SelectedValue = "Recurring + Hourly") And (mskRecurring.Text = "0" Or mskRecurring.Text = "" Or cmbFreq.Text = "") Then
                ' A recurring contract type with an amount of "0" or blank, or with no frequency,
                ' shows a modal alert and exits. This happens before the insert, so nothing is
                ' saved.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','The contract type selected is Recurring type. Please select the recurring amount and frequency at which you like to bill on the billing tab.' ); </script>")
                Exit Sub
            End If
            '' the hint should be updated before saving the record
            strHints = String.Empty
            ' Status "Main" only raises an informational alert about phased projects. The save
            ' continues.
            If cmbStatus.SelectedValue = "Main" Then
                strHints = "If you assign the status Main to a " & Session("gs_Project_CusLabels_0") & ", you will"
                strHints = strHints & " not be able to record time and expenses against this " & Session("gs_Project_CusLabels_0") & " ID."
                strHints = strHints & " See help file for more information for phased " & Session("gs_Project_CusLabels_0") & "s."
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & strHints & "'); </script>")
            End If
            ' Runs only when custom invoice numbering is on and the last-number box is empty.
            If (chkCustInvoiceNo.Checked = True And txtLastInvNo.Text = "") Then
                Dim strLastInvNbr As String
                strLastInvNbr = String.Empty
                strLastInvNbr = Session("LastInvNum").ToString().Trim()
                If (Session("LastInvNum").ToString().Trim() <> "") Then
                    ' Takes the text between the last "{" and the last "}" of the session value.
                    ' For example, "INV{1045}X" gives indexes 3 and 8, so Substring(4, 4) yields
                    ' "1045". The session value is therefore expected to contain both braces.
                    txtLastInvNo.Text = (strLastInvNbr.Substring(strLastInvNbr.LastIndexOf("{") + 1, strLastInvNbr.LastIndexOf("}") - strLastInvNbr.LastIndexOf("{") - 1))
                End If

            End If

            '' populates default MainServiceTax from client MainServiceTax if empty
            strLastInvNo = "SELECT MainServiceTax, MainExpenseTax FROM Client WHERE ClientID = '" & txtClientAjax.Text.Replace("'", "''") & "'"
            ' Looks up the client's default service and expense tax rates so that empty or zero
            ' tax boxes on the form can inherit them.
            Try
                drSelect = gf_ExecuteReader(strLastInvNo, Session("cnGlobal"))
                If drSelect.Read Then
                    ' Appending an empty string turns a DBNull column into "", which is then
                    ' treated as "0".
                    strValue = drSelect.Item("MainServiceTax") & ""
                    If strValue = "" Then
                        strValue = "0"
                    End If
                    If (MainServiceTax.Text.Trim() <> "") Then
                        ' A filled-in box is replaced only when it reads zero and the client's
                        ' rate is positive. For example, form "0" and client "7.5" give 7.5, while
                        ' form "5" keeps 5.
                        If (mdlGProc.gf_ConvertUSNumToGlobalDecimal(MainServiceTax.Text) = 0 AndAlso mdlGProc.gf_ConvertUSNumToGlobalDecimal(strValue) > 0) Then
                            MainServiceTax.Text = strValue
                        End If
                    Else
                        MainServiceTax.Text = strValue
                    End If
                    strValue = drSelect.Item("MainExpenseTax") & ""
                    If strValue = "" Then
                        strValue = "0"
                    End If
                    If (MainExpenseTax.Text.Trim() <> "") Then
                        If (mdlGProc.gf_ConvertUSNumToGlobalDecimal(MainExpenseTax.Text) = 0 AndAlso mdlGProc.gf_ConvertUSNumToGlobalDecimal(strValue) > 0) Then

                            MainExpenseTax.Text = strValue
                        End If
                    Else
                        MainExpenseTax.Text = strValue

                    End If

                End If
                ' The reader is closed here and again in Finally, so it is released on both the
                ' normal and the exception path.
                mdlGProc.gp_CloseReader(drSelect)
            Catch ex As Exception
                ' A failed client tax lookup is reported without stopping the save. The tax boxes
                ' keep whatever they held.
                mdlGProc.gp_ExceptionHandler(ex, False, "")
            Finally
                mdlGProc.gp_CloseReader(drSelect)
            End Try
            ' Any error in this block is swallowed, leaving the auto-approve and skip-evaluation
            ' boxes as they were.
            Try
                '   ''used to get only when the phase is not selected
                If chkautoappTE.Checked = True Then

                Else
                    ' The FRMTIMECARD_AUTOPOST setting, default "0", is implicitly converted to
                    ' Boolean. It is read only when the time-entry auto-approve box is unticked,
                    ' so a ticked box is never cleared.
                    bAutoApp1 = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_AUTOPOST", "0", False, "")
                    If bAutoApp1 = True Then
                        chkautoappTE.Checked = True
                    Else
                        chkautoappTE.Checked = False
                    End If
                End If
                If chkautoappEL.Checked = True Then

                Else
                    ' The same rule applies to expense-log auto-approval through
                    ' FRMEXPLOG_AUTOPOST.
                    bAutoApp2 = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "FRMEXPLOG_AUTOPOST", "0", False, "")
                    If bAutoApp2 = True Then
                        chkautoappEL.Checked = True
                    Else
                        chkautoappEL.Checked = False
                    End If
                End If

                'If the project is new then get the setting from the global settings
                'In case of phases , the values will be over written from the parent project
                iSkipEval = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))
                ' A true global skip-evaluation setting can only tick these boxes, never untick
                ' them. One setting drives both the time-entry and expense-log flags.
                If chkSkipTEEval.Checked = False AndAlso iSkipEval <> 0 Then
                    chkSkipTEEval.Checked = True
                End If
                'If the project is new then get the setting from the global settings
                'In case of phases , the values will be overwirrten from the parent project
                If chkSkipELEval.Checked = False AndAlso iSkipEval <> 0 Then
                    chkSkipELEval.Checked = True
                End If
            Catch ex As Exception
            End Try

            '''' to check the last invoice field length is greter than allowed length
            strLastInvNo = txtLastInvNo.Text & txtLastInvNoPrefix.Text & txtLastInvNoSuffix.Text
            LastInvNoLen = strLastInvNo.Length
            ' The limit covers the number, prefix and suffix together. For example, a 90-character
            ' number with a 4-character prefix and a 2-character suffix totals 96, so the save is
            ' refused.
            If LastInvNoLen > 95 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Last Invoice Number exceeds its maximum limit,please specify number within limits.' ); </script>")
                Exit Sub
            Else
            End If
            '' Create a SELECT command.
            strSQL = "SELECT Project.* FROM Project WHERE 1 = 2 ;"
            ' The query's "1 = 2" condition returns no rows, so the adapter yields only the
            ' Project table's column schema. The session connection is cast to OleDbConnection.
            daProject = New OleDbDataAdapter(strSQL, CType(Session("CnGlobal"), OleDbConnection))
            dtProject = New DataTable()
            ' Create the CommandBuilder - to INSERT a new record into the table
            cbProject = New OleDbCommandBuilder(daProject)
            ' Fill creates the columns in the empty table, so NewRow has every Project field
            ' available.
            daProject.Fill(dtProject)

            ' Columns left unassigned stay DBNull or take the column's default when inserted.
            drProject = dtProject.NewRow()
            ' Column: ProjectStartDate
            If txtStartDay.Text.Length < 1 Then
                drProject.Item("ProjectStartDate") = System.DBNull.Value
            Else
                ' The day, month and year are parsed from the text and passed to the conversion
                ' helper, which yields a date without the time part. Text that is not a date
                ' throws here and goes to the outer handler.
                dtStartDate = gf_ConvertDateToString(CDate(txtStartDay.Text).Day, CDate(txtStartDay.Text).Month, CDate(txtStartDay.Text).Year)
                drProject.Item("ProjectStartDate") = dtStartDate
            End If
            ' Column - DueDate
            If txtProjDueDate.Text.Length < 1 Then
                drProject.Item("DueDate") = DBNull.Value
            Else
                dtDueDate = gf_ConvertDateToString(CDate(txtProjDueDate.Text).Day, CDate(txtProjDueDate.Text).Month, CDate(txtProjDueDate.Text).Year)
                drProject.Item("DueDate") = dtDueDate
            End If
            ' Column: LastUpdated
            drProject.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

            ' Column: ProjectID
            drProject.Item("ProjectID") = Session("ProjectID").ToString().Trim()


            ' Each text value goes through the constraint helper with type "String" before it is
            ' stored.
            drProject.Item("ProjectCode") = mdlGProc.gf_ValidateConstraints(txtCode.Text.Trim(), "String")
            drProject.Item("ProjectPhase") = mdlGProc.gf_ValidateConstraints(txtPhase.Text.Trim(), "String")
            drProject.Item("ProjectName") = mdlGProc.gf_ValidateConstraints(txtName.Text.Trim(), "String")
            drProject.Item("ProjectStreet") = mdlGProc.gf_ValidateConstraints(txtStreet.Text.Trim(), "String")
            drProject.Item("ProjectStreet2") = mdlGProc.gf_ValidateConstraints(txtStreet2.Text.Trim(), "String")
            drProject.Item("ProjectCity") = mdlGProc.gf_ValidateConstraints(txtCity.Text.Trim(), "String")
            drProject.Item("ProjectState") = mdlGProc.gf_ValidateConstraints(txtState.Text.Trim(), "String")
            ' The zip code is passed through the phone-number cleaner before storing.
            drProject.Item("ProjectZip") = mdlGProc.gf_ValidateConstraints(mdlWebUI.gf_CleanPhoneNumber(txtZip.Text), "String")
            drProject.Item("ProjectCountry") = mdlGProc.gf_ValidateConstraints(txtCountry.Text.Trim(), "String")
            drProject.Item("ClientID") = mdlGProc.gf_ValidateConstraints(txtClientAjax.Text.Trim(), "String")
            drProject.Item("EmployeeID") = mdlGProc.gf_ValidateConstraints(txtMangr.Text.Trim(), "String")
            drProject.Item("ProjectMemo") = mdlGProc.gf_ValidateConstraints(txtMemo.Text, "String")

            ' An empty invoice message inherits the client's MessageOnInvoice. An empty client
            ' value leaves the box blank.
            If txtMenoOnInvoice.Text.Trim() = String.Empty Then
                strSQL = "SELECT MessageOnInvoice FROM Client WHERE ClientID='" & txtClientAjax.Text.Replace("'", "''") & "'"
                strValue = ""
                strValue = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

                If Not String.IsNullOrEmpty(strValue) Then
                    txtMenoOnInvoice.Text = strValue
                End If
            End If
            If (txtMenoOnInvoice.Text.Length > 255) Then
                Dim strProjMemoInv As String = txtMenoOnInvoice.Text
                ' Text longer than 255 characters is cut to its first 254 characters before
                ' cleaning and storing.
                txtMenoOnInvoice.Text = strProjMemoInv.Substring(0, 254)
            End If
            drProject.Item("MessageOnInvoice") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanString(txtMenoOnInvoice.Text), "String")
            drProject.Item("DelayFSTriggerValue") = mdlGProc.gf_ValidateConstraints(txtTriggerValue.Text, "String")
            ' CInt of a Boolean gives -1 for True and 0 for False. Every checkbox column in this
            ' row is stored that way.
            drProject.Item("MSTNoItemTax") = CInt(chkMSTExcServiceTax.Checked)
            drProject.Item("METNoItemTax") = CInt(chkMETExcExpenseTax.Checked)

            drProject.Item("ExpPartofContract") = CInt(chkExpensePartOfContract.Checked)

            drProject.Item("UseCustomInvNum") = CInt(chkCustInvoiceNo.Checked)

            drProject.Item("ProjectControlOff") = CInt(ChkPCOff.Checked)

            drProject.Item("TEMemoRequired") = CInt(chkTEMemoRequired.Checked)
            drProject.Item("ELMemoRequired") = CInt(chkELMemoRequired.Checked)
            drProject.Item("ShowGST") = CInt(chkShowGSTOnInvoices.Checked)
            drProject.Item("ShowACTSummary") = CInt(ChkShowAccountSummaryOnInvoices.Checked)
            drProject.Item("InvNum") = mdlGProc.gf_ValidateConstraints(Me.txtLastInvNo.Text, "String")
            drProject.Item("InvPrefix") = mdlGProc.gf_ValidateConstraints(txtLastInvNoPrefix.Text, "String")
            drProject.Item("InvPostFix") = mdlGProc.gf_ValidateConstraints(txtLastInvNoSuffix.Text, "String")
            If txtRetainage.Text = "" Then
                ' A blank box is set to 0 so that the CDbl below does not fail on an empty string.
                txtRetainage.Text = 0
            End If
            If txtRetainageMaxAmt.Text = "" Then
                txtRetainageMaxAmt.Text = FormatNumber(0, gs_DecimalPlacesForAmounts)
            End If
            drProject.Item("RetainagePercent") = CDbl(txtRetainage.Text)
            ' Amounts are rounded by FormatNumber to the configured number of amount decimals
            ' before assignment.
            drProject.Item("MaxRetainageAmt") = FormatNumber(CDbl(txtRetainageMaxAmt.Text), gs_DecimalPlacesForAmounts)
            ' Column: MinimumRetainer
            If txtMinRetainer.Text = "" Then
                drProject.Item("MinimumRetainer") = FormatNumber(0.0, gs_DecimalPlacesForAmounts)
            Else
                drProject.Item("MinimumRetainer") = FormatNumber(CDbl(txtMinRetainer.Text), gs_DecimalPlacesForAmounts)
            End If

            ' Column: FixedFee
            If txtFixedFee.Text = "" Then
                txtFixedFee.Text = 0
            End If
            drProject.Item("FixedFee") = CDbl(txtFixedFee.Text)
            ' Column: FixedFeePercentage
            If txtFixedFeePercentage.Text = "" Then
                txtFixedFeePercentage.Text = 0
            End If
            drProject.Item("FixedFeePercentage") = CDbl(txtFixedFeePercentage.Text)
            ' Column: DelayFSTriggerType
            If ddlTriggerType.SelectedIndex > 0 Then
                ' The first list entry is treated as "none" and stored as NULL. Any other entry is
                ' stored shifted down by one, so index 1 stores 0 and index 2 stores 1.
                drProject.Item("DelayFSTriggerType") = ddlTriggerType.SelectedIndex - 1
            Else
                drProject.Item("DelayFSTriggerType") = DBNull.Value
            End If
            If cmbContractType.SelectedValue <> "" Then
                ' Makes sure the posted contract type exists as an item in the combo before its
                ' value is stored.
                mdlWebUI.gf_HandleMissingComboItem(cmbContractType, cmbContractType.SelectedValue, False, True)
            End If
            drProject.Item("ProjectConType") = cmbContractType.SelectedValue
            drProject.Item("ProjectStatus") = cmbStatus.SelectedValue
            ' so that the status can be inherited by the phases
            Session("ProjectStatus") = cmbStatus.SelectedValue
            If Not IsDBNull(txtProjPercentComplete.Text) Then
                ' Column: PercentComplete
                drProject.Item("PercentComplete") = txtProjPercentComplete.Text
            End If

            ' Column: TermID
            If ddProjectTerm.SelectedValue.ToString() <> "" Then
                ' A selected term is resolved to its TermID through a lookup by name in
                ' TermsTable.
                strSQL = "SELECT TermID FROM TermsTable WHERE Name = '" & ddProjectTerm.SelectedValue.Replace("'", "''") & "'"
                strAutoID = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                drProject.Item("TermID") = strAutoID
            Else
                ' With no term selected, the client's TermID is used. Any failure here is
                ' swallowed and leaves TermID unset.
                Try
                    Dim strSQLQuery As String
                    Dim dt As DataTable

                    strSQLQuery = "SELECT  TermID, CurrencyID "
                    strSQLQuery = strSQLQuery & "FROM Client WHERE ClientID = '" & Trim(txtClientAjax.Text).Replace("'", "''") & "';"
                    dt = New DataTable
                    dt = gf_GetDataTable(Session("cnGlobal"), strSQLQuery, 1, 10, 10, True)


                    If dt.Rows.Count > 0 Then

                        If Not IsDBNull(dt.Rows(0)("TermID")) Then
                            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                                ' Both provider branches wrap the client's ID in braces the same
                                ' way.
                                drProject.Item("TermID") = "{" & dt.Rows(0)("TermID").ToString() & "}"
                            Else
                                drProject.Item("TermID") = "{" & dt.Rows(0)("TermID").ToString() & "}"
                            End If
                        End If

                    End If

                Catch objException As Exception

                End Try
            End If


            ' Column: CurrencyID
            If ddProjectCurrency.SelectedValue.ToString() <> "" Then
                ' A selected currency is resolved to a CurrencyID by matching the Country column
                ' of CurrencyMultiplier.
                strSQL = "SELECT CurrencyID FROM CurrencyMultiplier WHERE Country = '" & ddProjectCurrency.SelectedValue.Replace("'", "''") & "'"
                strAutoID = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                drProject.Item("CurrencyID") = strAutoID
            Else
                ' With no currency selected, the client's CurrencyID is used, in braces. Errors
                ' are swallowed.
                Try
                    Dim strSQLQuery As String
                    Dim dt As DataTable

                    strSQLQuery = "SELECT   CurrencyID "
                    strSQLQuery = strSQLQuery & "FROM Client WHERE ClientID = '" & Trim(txtClientAjax.Text).Replace("'", "''") & "';"
                    dt = New DataTable
                    dt = gf_GetDataTable(Session("cnGlobal"), strSQLQuery, 1, 10, 10, True)


                    If dt.Rows.Count > 0 Then

                        If Not IsDBNull(dt.Rows(0)("CurrencyID")) Then
                            If (UCase(Session("gs_DataProvider")) = "SQL") Then
                                drProject.Item("CurrencyID") = "{" & dt.Rows(0)("CurrencyID").ToString() & "}"
                            Else
                                drProject.Item("CurrencyID") = "{" & dt.Rows(0)("CurrencyID").ToString() & "}"
                            End If
                        End If

                    End If

                Catch objException As Exception

                End Try
            End If

            Try
                ' A positive phase percent recomputes the contract amount from the parent
                ' project's amount. For example, 25 percent of a parent amount of 8000 gives 2000,
                ' rounded to the amount decimals. Lookup errors leave the typed amount.
                If Val(txtPhasePercent.Text) > 0 Then
                    strSQL = "SELECT Project.ProjectConAmt FROM Project WHERE ProjectID = '" & txtProjPhase.Text.Replace("'", "''") & "'"
                    Dim dblProjectConAmt As Double = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"), "Double")
                    txtContractAmt.Text = Decimal.Round(CDec(CDbl(txtPhasePercent.Text) * dblProjectConAmt / 100), gs_DecimalPlacesForAmounts)
                End If
            Catch ex As Exception
            End Try

            ' Contract Amount


            If txtContractAmt.Text <> "" Then
                ' Non-empty budget amounts are converted with CDec and rounded to the amount
                ' decimals. Blank boxes leave the column unset.
                If IsNumeric(Val(txtContractAmt.Text)) Then drProject.Item("ProjectConAmt") = FormatNumber(CDec(txtContractAmt.Text), gs_DecimalPlacesForAmounts)
            End If

            'Settlement %
            If txtProjectSettelementAmt.Text <> "" Then
                If IsNumeric(Val(txtProjectSettelementAmt.Text)) Then drProject.Item("ProjectConSettlementPercent") = Val(txtProjectSettelementAmt.Text)
            End If
            'Labor Budget
            If txtLaborAmt.Text <> "" Then
                If IsNumeric(Val(txtLaborAmt.Text)) Then drProject.Item("ContractLaborAmount") = FormatNumber(CDec(txtLaborAmt.Text), gs_DecimalPlacesForAmounts)
            End If
            'Expense Budget
            If txtExpAmt.Text <> "" Then
                If IsNumeric(Val(txtExpAmt.Text)) Then drProject.Item("ContractExpAmount") = FormatNumber(CDec(txtExpAmt.Text), gs_DecimalPlacesForAmounts)
            End If
            ' Project Retainer
            If mskRetainerAmt.Text <> "" Then
                If IsNumeric(Val(mskRetainerAmt.Text)) Then drProject.Item("ProjectConRetainer") = Val(mskRetainerAmt.Text)
            End If

            drProject.Item("ProjectOther1") = mdlGProc.gf_ValidateConstraints(txtOther1.Text, "String")
            drProject.Item("ProjectOther2") = mdlGProc.gf_ValidateConstraints(txtOther2.Text, "String")
            drProject.Item("ProjectOther3") = mdlGProc.gf_ValidateConstraints(txtOther3.Text, "String")
            drProject.Item("ProjectOther4") = mdlGProc.gf_ValidateConstraints(txtOther4.Text, "String")
            drProject.Item("ProjectPONum") = mdlGProc.gf_ValidateConstraints(txtPONumber.Text, "String")
            drProject.Item("ProfileCode") = mdlGProc.gf_ValidateConstraints(txtProfileCode.Text, "String")

            If cmbBudget.SelectedValue = "" Then
                ' Runs only when nothing is selected, passing the empty value to the missing-item
                ' helper.
                mdlWebUI.gf_HandleMissingComboItem(cmbBudget, cmbBudget.SelectedValue, False, True)
            End If
            drProject.Item("BudgetID") = mdlGProc.gf_ValidateConstraints(cmbBudget.SelectedValue, "String")

            drProject.Item("CliConID") = mdlGProc.gf_ValidateConstraints(cmbContact2.SelectedValue, "String")


            ' An empty fee-schedule choice falls back to the client's FSID. The dropdown is
            ' updated so that the page shows the inherited value, and the row stores whatever the
            ' dropdown then holds.
            If cmbFS2.SelectedValue = "" Then
                strSQL = "SELECT FSID FROM Client WHERE ClientID = '" & txtClientAjax.Text.Trim().Replace("'", "''") & "';"
                strProjectAutoID = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If strProjectAutoID <> "" Then
                    cmbFS2.SelectedValue = strProjectAutoID
                End If
                drProject.Item("FSID") = mdlGProc.gf_ValidateConstraints(cmbFS2.SelectedValue, "String")
            Else
                drProject.Item("FSID") = mdlGProc.gf_ValidateConstraints(cmbFS2.SelectedValue, "String")
            End If

            ' The expense fee schedule follows the same client fallback using the client's
            ' FSExpID.
            If cmbFSExp2.SelectedValue = "" Then
                strSQL = "SELECT FSExpID FROM CLient WHERE ClientID = '" & txtClientAjax.Text.Trim().Replace("'", "''") & "';"
                strProjectAutoID = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If strProjectAutoID <> "" Then
                    cmbFSExp2.SelectedValue = strProjectAutoID
                End If

                drProject.Item("FSExpID") = mdlGProc.gf_ValidateConstraints(cmbFSExp2.SelectedValue, "String")
            Else
                drProject.Item("FSExpID") = mdlGProc.gf_ValidateConstraints(cmbFSExp2.SelectedValue, "String")
            End If

            drProject.Item("FSID2") = mdlGProc.gf_ValidateConstraints(cmbDFS2.SelectedValue, "String")

            drProject.Item("EstimateID") = mdlGProc.gf_ValidateConstraints(ddlEstimate.SelectedValue, "String") 'added rev636

            drProject.Item("ProjectBillSchedFreq") = mdlGProc.gf_ValidateConstraints(cmbFreq.SelectedValue, "String")
            ' The recurring amount is converted with CDec, so the box must hold a number. It is
            ' stored as formatted text.
            drProject.Item("ProjectBillSchedRecurrAmt") = mdlGProc.gf_ValidateConstraints(FormatNumber(CDec(mskRecurring.Text), gs_DecimalPlacesForAmounts), "String")


            ' Tax rates are stored as absolute values, so a negative entry is saved as positive.
            drProject.Item("MainExpenseTax") = System.Math.Abs(CDbl(MainExpenseTax.Text))
            drProject.Item("MainServiceTax") = System.Math.Abs(CDbl(MainServiceTax.Text))

            drProject.Item("Joint_Invoice") = CInt(chkJoint_Invoice.Checked)
            drProject.Item("Email_Invoice") = CInt(chkEmail_Invoice.Checked)
            drProject.Item("ACRateSwitch") = CInt(chkACRateSwitch.Checked)

            drProject.Item("Use_ACfromBudgetOnly") = CInt(chkUse_ACfromBudgetOnly.Checked)
            drProject.Item("Use_EmpfromBudgetOnly") = CInt(chkUseEmpfromBudg.Checked)
            drProject.Item("Use_ECfromBudgetOnly") = CInt(chkUse_ECfromBudgetOnly.Checked)

            drProject.Item("ProjectOther5") = mdlGProc.gf_ValidateConstraints(txtOther5.Text, "String")
            drProject.Item("ProjectOther6") = mdlGProc.gf_ValidateConstraints(txtOther6.Text, "String")
            drProject.Item("ProjectOther7") = mdlGProc.gf_ValidateConstraints(txtOther7.Text, "String")
            drProject.Item("SendInvToContact") = CInt(SendInvoiceToContacts.Checked)

            ' Column: SkipTEEval
            drProject.Item("SkipTEEval") = CInt(chkSkipTEEval.Checked)
            ' Column: SkipELEval
            drProject.Item("SkipELEval") = CInt(chkSkipELEval.Checked)
            ' Column: AutoApproveTE
            drProject.Item("AutoApproveTE") = CInt(chkautoappTE.Checked)
            ' Column: AutoApproveEL
            drProject.Item("AutoApproveEL") = CInt(chkautoappEL.Checked)
            ' Column: LinkTEToInvoices
            drProject.Item("LinkTEToInvoices") = CInt(chkTElnkInv.Checked)
            ' Column: LinkELToInvoices
            drProject.Item("LinkELToInvoices") = CInt(chkELlnkInv.Checked)


            drProject.Item("IncomeAccountID") = mdlGProc.gf_ValidateConstraints(ddIncomeAccount.SelectedValue, "String")
            drProject.Item("ExpenseAccountID") = mdlGProc.gf_ValidateConstraints(ddExpenseAccount.SelectedValue, "String")
            drProject.Item("ARAccountID") = mdlGProc.gf_ValidateConstraints(ddAccountsReceivable.SelectedValue, "String")
            drProject.Item("LiabilityAccountID") = mdlGProc.gf_ValidateConstraints(ddRetLiabilityAcct.SelectedValue, "String")

            If ddClassList.SelectedValue <> "" Then
                drProject.Item("ClassID") = mdlGProc.gf_ValidateConstraints(ddClassList.SelectedValue, "String")
            Else
                ' An empty class falls back to the GENERAL_PROJECT_CLASS setting, parsed as a
                ' GUID. A value that is not a GUID throws and sends control to the outer handler
                ' before the insert.
                Dim strClassID As String = gf_GetSettings(Session("cnGlobal"), "GENERAL_PROJECT_CLASS", "", False, "")
                If (strClassID <> "") Then
                    drProject.Item("ClassID") = Guid.Parse(strClassID)
                Else
                    drProject.Item("ClassID") = DBNull.Value
                End If
            End If

            drProject.Item("StopatLimit") = CInt(chkStopatLimit.Checked)
            drProject.Item("UseProjectMemoOnInv") = CInt(chkProjectMemo.Checked)
            drProject.Item("AlwaysInBR") = CInt(chkAlwaysShowBR.Checked)
            drProject.Item("NoTax") = CInt(chkTaxExempted.Checked)


            ' A project named as its own parent is saved as a stand-alone project: the parent ID
            ' is cleared and the phase flag is unticked.
            If Session("ProjectID") = txtProjPhase.Text Then
                txtProjPhase.Text = ""
                chkProjectIsPhase.Checked = False
            End If
            drProject.Item("ParentProjectID") = mdlGProc.gf_ValidateConstraints(txtProjPhase.Text, "String")
            drProject.Item("ProjectIsPhase") = CInt(chkProjectIsPhase.Checked)
            drProject.Item("PhasePercent") = mdlGProc.gf_ValidateConstraints(txtPhasePercent.Text, "String")
            drProject.Item("PreventTEEL") = CInt(chkUnPostTEEL.Checked)
            drProject.Item("PreventEL") = CInt(chkUnPostEL.Checked)


            drProject.Item("PhaseDescription") = mdlGProc.gf_ValidateConstraints(txtPhaseDescription.Text, "String")
            ' The separate-phase-invoice flag comes from session, not from a control on this form.
            drProject.Item("SeparatePhaseInvoice") = CInt(Session("SeparatePhaseInvoice"))
            If lblNetLaborCost.Text <> "" Then
                ' Each calculated total is copied from its display label when the label is
                ' non-empty. Val reads the leading numeric part of the text.
                If IsNumeric(Val(lblNetLaborCost.Text)) Then drProject.Item("calc_TotLaborCostWOExtra") = Val(lblNetLaborCost.Text)
            End If
            If lblExtraLaborCost.Text <> "" Then
                If IsNumeric(Val(lblExtraLaborCost.Text)) Then drProject.Item("calc_TotLaborCostExtra") = Val(lblExtraLaborCost.Text)
            End If
            If lblTotLbrCostAmt.Text <> "" Then
                If IsNumeric(Val(lblTotLbrCostAmt.Text)) Then drProject.Item("calc_TotalLaborCostAmt") = Val(lblTotLbrCostAmt.Text)
            End If
            If lblNetLaborBillAmt.Text <> "" Then
                If IsNumeric(Val(lblNetLaborBillAmt.Text)) Then drProject.Item("calc_TotalLaborBillAmtWOExtra") = Val(lblNetLaborBillAmt.Text)
            End If
            If lblExtraLaborAmt.Text <> "" Then
                If IsNumeric(Val(lblExtraLaborAmt.Text)) Then drProject.Item("calc_TotalExtraLaborBillAmt") = Val(lblExtraLaborAmt.Text)
            End If
            If lblTotLbrCostAmt.Text <> "" Then
                If IsNumeric(Val(lblTotLbrCostAmt.Text)) Then drProject.Item("calc_TotalLaborBillAmt") = Val(lblTotLbrCostAmt.Text)
            End If
            If lblNonReimbExpCost.Text <> "" Then
                If IsNumeric(Val(lblNonReimbExpCost.Text)) Then drProject.Item("calc_TotNonReimbExpCost") = Val(lblNonReimbExpCost.Text)
            End If
            If lblReimbExpCost.Text <> "" Then
                If IsNumeric(Val(lblReimbExpCost.Text)) Then drProject.Item("calc_TotReimbExpCost") = Val(lblReimbExpCost.Text)
            End If
            If lblTotExpCostAmt.Text <> "" Then
                If IsNumeric(Val(lblTotExpCostAmt.Text)) Then drProject.Item("calc_TotalExpCostAmt") = Val(lblTotExpCostAmt.Text)
            End If
            ' The project cost is taken from session rather than from a label.
            If Session("ProjectCost") <> "" Then
                If IsNumeric(Val(Session("ProjectCost"))) Then drProject.Item("ProjectCost") = Val(Session("ProjectCost"))
            End If
            If lblTotExpBillAmt.Text <> "" Then
                If IsNumeric(Val(lblTotExpBillAmt.Text)) Then drProject.Item("calc_TotalExpBillAmt") = Val(lblTotExpBillAmt.Text)
            End If
            If lblTotAmtBillable.Text <> "" Then
                If IsNumeric(Val(lblTotAmtBillable.Text)) Then drProject.Item("calc_TotalAmtBillable") = Val(lblTotAmtBillable.Text)
            End If
            If lblTotAmtBilled.Text <> "" Then
                If IsNumeric(Val(lblTotAmtBilled.Text)) Then drProject.Item("calc_TotalAmtBilled") = Val(lblTotAmtBilled.Text)
            End If
            If lblTotAmtPaid.Text <> "" Then
                If IsNumeric(Val(lblTotAmtPaid.Text)) Then drProject.Item("calc_TotalAmtPaid") = Val(lblTotAmtPaid.Text)
            End If
            If lblTotalAmtOwed.Text <> "" Then
                If IsNumeric(Val(lblTotalAmtOwed.Text)) Then drProject.Item("calc_TotalAmtOwed") = Val(lblTotalAmtOwed.Text)
            End If
            If lblRetainerPaid.Text <> "" Then
                If IsNumeric(Val(lblRetainerPaid.Text)) Then drProject.Item("calc_RetainerPaid") = Val(lblRetainerPaid.Text)
            End If
            If LblTotalBHours.Text <> "" Then
                If IsNumeric(Val(LblTotalBHours.Text)) Then drProject.Item("calc_Total_bHours") = Val(LblTotalBHours.Text)
            End If
            If LblTotalAHours.Text <> "" Then
                If IsNumeric(Val(LblTotalAHours.Text)) Then drProject.Item("calc_Total_aHours") = Val(LblTotalAHours.Text)
            End If
            If Session("SendInvToContact") <> "" Then
                ' A non-empty session value overrides the SendInvToContact checkbox value assigned
                ' earlier, because it is written later.
                If IsNumeric(Val(Session("SendInvToContact"))) Then drProject.Item("SendInvToContact") = Val(Session("SendInvToContact"))
            End If
            ' The interest rate is converted from US number format and stored as an absolute
            ' value.
            drProject.Item("ProjectIRate") = System.Math.Abs(CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtInterestMonthly.Text)))

            drProject.Item("ProjectIRateDays") = mdlGProc.gf_ValidateConstraints(txtInterestDays.Text, "String")

            drProject.Item("StopatCtrlHrs") = CInt(chkCtrlHrs.Checked)
            drProject.Item("StopatCtrlExp") = CInt(chkCtrlUnits.Checked)

            ' Set custom reports
            If txtInvFile.Text.Trim() = "" AndAlso drProject.Item("ProjectConType") IsNot DBNull.Value Then

                ' An empty invoice report file is filled from the defaults list for the selected
                ' contract type. Passing False requests the invoice list.
                txtInvFile.Text = gf_GetDefaultInvoices(cmbContractType.SelectedValue.ToString(), False)
            End If
            If txtMIFile.Text.Trim() = "" Then

                ' Manual and joint invoice reports fall back to global settings, each with a
                ' built-in default path.
                txtMIFile.Text = gf_GetSettings(Session("cnGlobal"), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
            End If
            If txtJointFile.Text.Trim() = "" Then
                txtJointFile.Text = gf_GetSettings(Session("cnGlobal"), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
            End If
            If txtStatFile.Text.Trim() = "" AndAlso drProject.Item("ProjectConType") IsNot DBNull.Value Then
                'Load from reports from the defaults list
                txtStatFile.Text = gf_GetDefaultInvoices(cmbContractType.SelectedValue.ToString(), True)
                ' When the defaults list has no statement for the contract type, a fixed statement
                ' report path is used.
                If txtStatFile.Text = "" Then txtStatFile.Text = "Billing\Statement(by project).rpt"
            End If

            ' A ticked box marks the invoice type as "Custom". Otherwise an empty validated string
            ' is stored. The three report types below follow the same pattern.
            If ddInvType.Checked Then
                drProject.Item("ProjectInvoiceType") = "Custom"
            Else
                drProject.Item("ProjectInvoiceType") = mdlGProc.gf_ValidateConstraints("", "String")
            End If
            drProject.Item("ProjectInvoiceFile") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanString(txtInvFile.Text), "String")

            If ddJointType.Checked Then
                drProject.Item("ProjectJointInvType") = "Custom"
            Else
                drProject.Item("ProjectJointInvType") = mdlGProc.gf_ValidateConstraints("", "String")
            End If
            drProject.Item("ProjectJointInvFile") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanString(txtJointFile.Text), "String")

            If ddStatType.Checked Then
                drProject.Item("ProjectStatementType") = "Custom"
            Else
                drProject.Item("ProjectStatementType") = mdlGProc.gf_ValidateConstraints("", "String")
            End If
            drProject.Item("ProjectStatementFile") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanString(txtStatFile.Text), "String")

            If ddMIType.Checked Then
                drProject.Item("ProjectMIType") = "Custom"
            Else
                drProject.Item("ProjectMIType") = mdlGProc.gf_ValidateConstraints("", "String")
            End If
            drProject.Item("ProjectMIFile") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanString(txtMIFile.Text), "String")

            If txtDefaultGroup.Text.Trim() <> "" Then
                drProject.Item("DefaultGroupID") = mdlGProc.gf_ValidateConstraints(txtDefaultGroup.Text.Trim(), "String")
            Else
                ' An empty default group is set to "ALL" both on the form and in the row.
                txtDefaultGroup.Text = "ALL"
                drProject.Item("DefaultGroupID") = mdlGProc.gf_ValidateConstraints(txtDefaultGroup.Text.Trim(), "String")
            End If

            ' Add row to DataTable, the CommandBuilder will INSERT the new row
            dtProject.Rows.Add(drProject)
            ' The command builder generates an INSERT from the table schema. Update sends the
            ' single added row to the database.
            daProject.Update(dtProject)
            dtProject = Nothing
            ' The success message is registered before the follow-up steps. A failure in those
            ' steps is handled after the row has already been inserted.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Saved successfully!'); </script>")
            '' Added to update the timestamp for a project (master and phases) when an update is made
            mdlGProc.gp_UpdateGroupTables(Session("cnGlobal"), Session("ProjectID").ToString(), "Project", Session("gs_DataProvider"), "")
            ' The employee-control table is updated only when all three hold: security is on, the
            ' project does not skip employee control, and the user is not SUPERVISOR.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And CStr(Session("gs_UserID") & "").ToUpper() <> "SUPERVISOR" Then
                gp_UpdateEmployeeControlTable(Session("ProjectID").ToString(), "Project", "", False)
            End If
            ''''''''''''''''''' Added for EventLog table records Rev 637 starts
            Try
                ' Event log write failures are ignored so that they cannot affect the completed
                ' save.
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "New", Session("ProjectID") & " ")
            Catch ex As Exception

            End Try
            ''''''''''''''''''' Added for EventLog table records Rev 637 ends
            If (Session("chk_Auto_Inc_Proj_Code") = True) Then
                Dim strAutoNumber As String = String.Empty
                ' The project-code counter is advanced only when auto-increment is on and the
                ' session holds the IncrProjectCode value. The new number is then saved under the
                ' "PROJ" key.
                If (Not Session("IncrProjectCode") Is Nothing) Then
                    strAutoNumber = mdlGProc.gf_AutoIncrement(Session, mdlGProc.gs_LastProjectID, "LAST_PROJECTID", False, "PROJ")
                    mdlGProc.gp_UpdateInvoiceNum(Session, "PROJ", strAutoNumber)
                    mdlGProc.AutoProjectID = False
                End If
            End If   'changes for Auto increase project code
            ' The saved ID is kept in session as the source ID for cloning.
            Session("NewPCloneID") = Session("ProjectID")
            lblID.Visible = True
            lblProject.Visible = True
            lblProjCode.Visible = False
            txtPhase.Visible = False
            lblProjPhase.Visible = False
            txtCode.Visible = False
            ' Sets the phase button to open the phase window in a popup and cancel its postback.
            btnCreatePhase.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmProjectPhase.aspx','ProjectPhase','status=0,top=230,left=250,toolbar=0,scrollbars=0,resizable=0,width=661,Height=500'); Nwnd.focus();return false;")
            ' Reloads the edit page for the new project at level 1, with the ID URL-encoded
            ' because it contains a colon.
            Response.Redirect("ProjectEdit.aspx?ProjectID=" & System.Web.HttpUtility.UrlEncode(Session("ProjectID")) & "&ProjectLevel=1 ")
            fp_ClickNew()
            Chk_Auto_Inc()
        Catch ex As Exception
            ' Errors from validation, parsing or the insert are passed to the shared handler
            ' instead of propagating.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closes the client reader on every exit path of the outer block, including the early
            ' Exit Sub returns.
            mdlGProc.gp_CloseReader(drSelect)
        End Try

    End Sub



End Class
