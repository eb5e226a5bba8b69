Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class EL1
    Inherits WebSuite.BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "Update Expense Log"
    '*******************************************************************************
    'Function:      fp_updateEL
    '
    'Description:   Saves a new or modifies the existing Expense Log entry
    '
    'Parameters:    pIsExisting - True to update the existing entry, False to add a new one
    '
    'Returns:       True - If successful
    '               False - If not successful
    '*******************************************************************************
    Private Function fp_updateEL(ByVal pIsExisting As Boolean) As Boolean

        Dim mID As String = String.Empty
        Dim mNewDate As String = String.Empty
        Dim mEmployeeID As String = String.Empty
        Dim oldExpID As String = String.Empty
        Dim strExp As String = String.Empty
        Dim mDescription As String = String.Empty
        Dim mExp_Memo As String = ""
        Dim mELMemo As String = ""
        Dim mMemoRTF As String = ""
        Dim mflag As Boolean = False
        Dim mDateDiff As Integer
        Dim mApprovedBy As String = String.Empty
        Dim mStatus As Boolean = False
        Dim mBudgeted As Boolean = False
        Dim mBillCode As Short = 0
        ' mApprovalStatus is the value written to ELPosted: -1 approved, 0 not. mApprovalFlag is
        ' the value written to the ApprovalStatus column. The code's own note gives 2 for
        ' approved, 1 for marked to approve and 0 for new or not approved, and the edit path below
        ' also uses 5 when an entry is moved back to unapproved.
        Dim mApprovalStatus As Short = 0
        Dim mApprovalFlag As Short = 0
        Dim mReimbursable As Short = 0
        Dim mPaid As Short = 0
        ' mELXtra is stored as ELXtra. It is set near the end from the billable flag, the contract
        ' setting and chkELXtra, so it must be computed after mBillCode is final.
        Dim mELXtra As Short = 0
        Dim mMemoRequired As Short
        Dim mELUnits As Decimal
        Dim mELCost As Decimal = 0
        Dim mELMarkup As Decimal
        Dim mMarkup As Decimal = 0
        Dim mExpCostCurrent As Decimal = 0
        Dim mELTax1 As Decimal = 0
        Dim mELTax2 As Decimal = 0
        Dim mELTax3 As Decimal = 0
        Dim mFeeScheduleTax1 As Decimal = 0
        Dim mFeeScheduleTax2 As Decimal = 0
        Dim mFeeScheduleTax3 As Decimal = 0
        Dim mELCostForeignNew As Decimal = 0
        Dim mCurrencyMultiplier As Decimal
        ' mELSales is built from the converted cost and mELGP from the foreign cost, both with
        ' purchase tax backed out. Only the value derived from mELSales, mELchgAmt_Test, is
        ' written to the database.
        Dim mELSales, mELGP, mChgAmt, mELchgAmt_Test As Decimal
        Dim mNewELUnits, mActualUnits, mAssignedUnits As Double
        Dim dblTotalAmount As Double
        Dim mControlHrsUnits As Boolean
        Dim mFoundRecord As Boolean
        Dim mAllowProcess As Boolean = False
        Dim strErrMessage As String = ""
        Dim sTempMsg As String = String.Empty
        Dim mMsg As String
        Dim mSQL2 As String = ""
        Dim msPQL As String
        Dim strUserName As String
        Dim strExpServiceID As String
        Dim mNotaxFlag As String
        Dim strNoTax As String = ""
        Dim strFSTaxRate As String = String.Empty
        Dim mForeignMU As String = ""
        Dim mCostRate As String
        Dim mFSExpID As String
        Dim rsFS As IDataReader = Nothing
        Dim mFeeScheduleQuery As String
        Dim mStrExpMarkup As String
        Dim strConCode As String = String.Empty
        Dim strOther1 As String = ""
        Dim strOther2 As String = ""
        Dim strOther3 As String = ""
        Dim strOther4 As String = ""
        Dim strOther5 As String = ""
        Dim strOther6 As String = ""
        Dim strClassification As String = String.Empty
        Dim ledgerAccID As String = ""
        Dim expenseAccID As String = ""
        Dim classID As String = String.Empty
        Dim strHidden As String
        Dim strSQL As String
        Dim strConTypeSQL As String
        Dim txtCustomFields() As TextBox
        Dim strCustomTypes() As String
        Dim strTotalAmtMsg As String = ""
        Dim strNewMonthPaid As String = String.Empty
        Dim mSQL1 As String
        Dim mSQL1a As String
        Dim ID As Guid
        Dim strUpdateLogID As String = String.Empty
        Dim strMessage As String

        ' The buffer flag is reset before any validation. Every path through the function,
        ' including the early returns, therefore leaves it at "0".
        txtBufferState.Value = "0"

        '*** Check required fields
        If txtExpense.Text = String.Empty Or txtEmpProj.Text = String.Empty Or txtEmpProj2.Text = String.Empty Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please enter required fields.'); </script>")
            Return False
        End If

        ' When the DCAA flag in ViewState is on, a user may only save entries for their own ID.
        ' The box holding the employee ID depends on the view mode: index 1 puts it in
        ' txtEmpProj2, the other modes in txtEmpProj. Exit Function leaves the default result,
        ' False.
        If Me.ViewState("DCAA_Compliant") = True Then
            If cmbViewBy.SelectedIndex <> 1 Then
                If Session("gs_UserID") <> txtEmpProj.Text.Trim And Me.ViewState("DCAA_Compliant") = True Then
                    Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save/modify time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "", False, "", Me.Page.Title)
                    Exit Function
                End If
            Else
                If Session("gs_UserID") <> txtEmpProj2.Text.Trim And Me.ViewState("DCAA_Compliant") = True Then
                    Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save/modify time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "", False, "", Me.Page.Title)
                    Exit Function
                End If
            End If
        End If

        mID = txtELID.Text
        Dim mParsedELID As Guid
        ' For an edit, a non-blank ID that does not parse as a GUID stops the save at once. The ID
        ' is later placed directly into the ELID literal of the WHERE clause.
        If pIsExisting AndAlso mID.Trim() <> "" AndAlso Not Guid.TryParse(mID, mParsedELID) Then
            Alert.Show("Lost pointer to record. Select data again from grid.", "", False, "", Me.Page.Title)
            Return False
        End If
        ' A blank ID in edit mode does not stop processing here. It only sets mAllowProcess and
        ' appends to strErrMessage, which later decides whether txtMsg is displayed.
        If mID.Trim() = "" And pIsExisting Then
            mAllowProcess = True
            strErrMessage += "Lost pointer to record. Select data again from grid." & vbCrLf
        End If

        '*** Check date format
        mNewDate = gf_ConvertDateToString(CDate(txtNewDate.Text).Day, CDate(txtNewDate.Text).Month, CDate(txtNewDate.Text).Year)
        mDateDiff = DateDiff(DateInterval.Day, CDate(mNewDate), CDate(Now.ToShortDateString()))

        ' *** Validate expense date
        ' *** Compare ExpenseLog date with Expense Older and GreaterThan date
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim mExpOlderThanDate As Integer = Session("DATE_ENT_OLDER_EXP")
            Dim mExpGreaterThanDate As Integer = Session("DATE_ENT_GREATER_EXP")
            Select Case mDateDiff
                Case Is = 0
                Case Is > 0
                    If mDateDiff > mExpOlderThanDate Then
                        mMsg = "Your security settings restrict you from recording a expense entry "
                        mMsg = mMsg & "that is more than " & mExpOlderThanDate & " days old."
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & mMsg & "'); </script>")
                        Return False
                    End If
                Case Is < 0
                    If (mDateDiff * -1) > mExpGreaterThanDate Then
                        mMsg = "Your security settings restrict you from recording a expense entry "
                        mMsg = mMsg & "that is more than " & mExpGreaterThanDate & " days in advance."
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & mMsg & "'); </script>")
                        Return False
                    End If
            End Select
        End If

        ' *** Get the ids from the text boxes
        mEmployeeID = ""
        oldExpID = ""

        ' The view mode decides which box holds which ID. Modes 0 and 2 read the employee from
        ' txtEmpProj and the project from txtEmpProj2, and mode 1 swaps them. From here on
        ' oldExpID carries the project ID. Any other index leaves both empty, and the next check
        ' exits with False.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            mEmployeeID = txtEmpProj.Text
            oldExpID = txtEmpProj2.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            mEmployeeID = txtEmpProj2.Text
            oldExpID = txtEmpProj.Text
        End If
        strExp = ""
        strExp = txtExpense.Text
        If mEmployeeID = "" Or oldExpID = "" Or strExp = "" Then Exit Function

        ' When the billable column is not user-editable, the flag comes from Expense.ExpBillable.
        ' It can then be overridden by the employee-control flag, or by the project-control flag
        ' when employee control is skipped and the project's ProjectControlOff is not "-1". Any
        ' failure in these lookups forces billable (-1). The checkbox is synced to the result.
        If Session("giELAccesBillCol") = False Then
            Try
                mBillCode = gf_ExecuteQueryScalar("SELECT ExpBillable FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';", Session("CnGlobal"))
                Dim mRecBFlag As String
                mRecBFlag = ""
                Dim mProjControl As String
                mProjControl = gf_ExecuteQueryScalar("SELECT ProjectControlOff FROM Project WHERE ProjectID = '" & ff_SqlText(oldExpID) & "';", Session("CnGlobal"))
                If Session("giTE_SkipEmployeeControl") = False Then
                    mRecBFlag = gf_GetControlBillableFlag("EMPLOYEECONTROL", mEmployeeID, strExp, 3)
                ElseIf mProjControl <> "-1" Then
                    mRecBFlag = gf_GetControlBillableFlag("PROJECTCONTROL", oldExpID, strExp, 3)
                End If
                ' A non-empty control flag replaces the expense default. The string is converted
                ' implicitly to the Short mBillCode, so a non-numeric value throws into the Catch
                ' and yields -1.
                If mRecBFlag <> "" Then mBillCode = mRecBFlag
            Catch ex As Exception
                mBillCode = -1
            End Try
            chkBillable.Checked = mBillCode <> 0
        Else
            ' In the editable case only a checked box sets -1; an unchecked box leaves the initial
            ' 0.
            If chkBillable.Checked Then mBillCode = -1
        End If

        ' When description editing is allowed, the typed text is trimmed, cut to its first 100
        ' characters and then passed through gf_CleanString. Otherwise the description is always
        ' copied from the Expense master row, so typed text is ignored.
        If Session("gi_ELAllowDescriptionEdit") = True Then
            mDescription = Me.txtELDescription.Text.Trim()
            If mDescription.Length > 100 Then
                '100 is a default value as mention in master table
                mDescription = mDescription.Substring(0, 100)
            End If
            mDescription = gf_CleanString(mDescription)
        Else
            ' Expense Log - allow description line item to be editable
            mSQL2 = "SELECT ExpDescription FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
            mDescription = gf_ExecuteQueryScalar(mSQL2, Session("CnGlobal"))
        End If

        ' The hidden hdnActualUnits value takes priority over the visible units box. When both are
        ' blank the entry defaults to one unit, and the result is converted from US number format
        ' to the local decimal format.
        Dim mUnit As String = String.Empty
        If Me.hdnActualUnits.Value.Trim() = "" Then
            mUnit = Me.txtUnits.Text.Trim()
        Else
            mUnit = Me.hdnActualUnits.Value.Trim()
        End If

        If mUnit = "" Then mUnit = "1"

        mELUnits = CType(gf_ConvertUSNumToGlobalDecimal(mUnit), Decimal)

        ' Both checks must pass before any figures are worked out: the project must exist, and
        ' budget-restricted projects only accept employees listed in the budget.
        If gf_IsProjectExists(oldExpID.Trim()) = False Then
            Alert.Show("Project ID does not exists", "", False, "", Me.Page.Title)
            Return False
        End If
        If ff_CheckBudgetedEmpsOnly(oldExpID, mEmployeeID) = False Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "BudgetMessage", "<script language=Javascript>BRINOMEXShowModalAlert('" & Me.Page.Title & "','You are not allowed to record expense(s) against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to expense entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted.') </script>")
            Return False
        End If

        mActualUnits = 0
        mNewELUnits = CDbl(mELUnits)
        mAssignedUnits = 0
        ' The call receives the project, employee, expense, record ID and date. After it, the code
        ' reads mActualUnits, mAssignedUnits and mControlHrsUnits to decide whether the entry fits
        ' the assigned units.
        gp_CheckControlHoursUnits(Session, oldExpID, mEmployeeID, strExp, -1, mActualUnits, mAssignedUnits, mControlHrsUnits, mID, mNewDate)

        ' The limit is only enforced when control is on, units are assigned and the project's
        ' StopatCtrlExp is "-1"; otherwise an overrun passes silently. Example: assigned 10,
        ' already used 8, new 3 gives 10 - 11 = -1, so the entry is rejected with the message
        ' "exceeded by 1 units".
        If mControlHrsUnits Then
            If mAssignedUnits > 0 Then
                If mAssignedUnits - (mActualUnits + mNewELUnits) < 0 Then
                    Dim mStopUnitHours As String
                    mStopUnitHours = gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & ff_SqlText(oldExpID) & "';", Session("cnGlobal"))
                    If mStopUnitHours = "-1" Then
                        sTempMsg = "By recording this expense you have exceeded the assigned " & _
                        mAssignedUnits.ToString & " units "
                        sTempMsg = sTempMsg & "by " & mActualUnits + mNewELUnits - mAssignedUnits & " units.\n"
                        sTempMsg += "The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                        sTempMsg += "assigned units. Please contact your supervisor.\n"
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & sTempMsg & "'); </script>")
                        Return False
                    End If
                End If
            End If
        End If

        ' Only new entries look at auto-approval. A non-zero Project.AutoApproveEL sets mStatus,
        ' and a non-zero Employee.AutoApproveExpense sets mBudgeted. Either makes the entry
        ' approved.
        If pIsExisting = False Then
            msPQL = "SELECT AutoApproveEL FROM Project WHERE ProjectID = '" & ff_SqlText(oldExpID) & "';"
            If CDbl(gf_ExecuteQueryScalar(msPQL, Session("CnGlobal"))) <> 0 Then
                mApprovalStatus = -1
                mStatus = True
            End If
            msPQL = "SELECT AutoApproveExpense FROM Employee WHERE EmployeeID = '" & ff_SqlText(mEmployeeID) & "';"
            strUserName = gf_ExecuteQueryScalar(msPQL, Session("CnGlobal"))
            If strUserName.Trim() <> "" Then
                If Integer.Parse(strUserName.Trim()) <> 0 Then
                    mApprovalStatus = -1
                    mBudgeted = True
                End If
            End If
        End If

        ' The order of these steps decides the outcome for a new entry. First the checkbox or
        ' auto-approval sets approved. Then the posting permission and the own-entry rule may
        ' reset it to 0. Finally, auto-approval from the project or employee forces approved with
        ' flag 2 again, so auto-approval wins over both restrictions.
        If pIsExisting = False Then
            If mApprovalStatus = 0 Then
                If chkApproved.Checked Then
                    mApprovalStatus = -1
                    mApprovalFlag = 2
                Else
                    mApprovalStatus = 0
                    mApprovalFlag = 0
                End If
            Else
                mApprovalStatus = -1
                mApprovalFlag = 2
            End If

            If Session("giELAllowPost") = False Then
                mApprovalStatus = 0
                mApprovalFlag = 0
            End If

            '***This condition to turn on/off approving its own entries.
            If Session("gs_UserID").ToUpper = mEmployeeID.ToUpper And Session("gi_ELAllowApproveMyExpenseEntries") = False Then
                mApprovalStatus = 0
                mApprovalFlag = 0
            End If

            If mStatus = True Or mBudgeted = True Then
                mApprovalStatus = -1
                mApprovalFlag = 2
            End If
        Else
            Dim mInitalApprovalStatus As Short = 0
            '*** Get the approval status from the check box
            If chkApproved.Checked = True Then
                mApprovalStatus = -1
            Else
                mApprovalStatus = 0
            End If

            ' When the user may not post, or is editing their own entry without permission, the
            ' stored ELPosted is compared with the checkbox. A change to unapproved sets flag 5
            ' and a change to approved sets flag 2. No change keeps the stored ApprovalStatus
            ' value.
            If Session("giELAllowPost") = False Or _
            (Session("gs_UserID").ToUpper = mEmployeeID.ToUpper And Session("gi_ELAllowApproveMyExpenseEntries") = False) Then
                Dim sql As String
                sql = "SELECT ELPosted FROM ExpenseLog WHERE "
                ' The GUID literal differs by provider: SQL gets a quoted braced string, other
                ' providers the {guid {...}} form. A failed read of ELPosted counts as 0
                ' (unapproved).
                If Session("gs_DataProvider") = "SQL" Then
                    sql = sql & " ELID = '{" & mID & "}';"
                Else
                    sql = sql & " ELID = {guid {" & mID & "}};"
                End If
                Try
                    mInitalApprovalStatus = gf_ExecuteQueryScalar(sql, Session("CnGlobal"))
                Catch ex As Exception
                    mInitalApprovalStatus = 0
                End Try

                If mInitalApprovalStatus <> mApprovalStatus Then
                    If mApprovalStatus = 0 Then
                        mApprovalStatus = 0
                        mApprovalFlag = 5
                    End If
                    If mApprovalStatus = -1 Then
                        mApprovalStatus = -1
                        mApprovalFlag = 2
                    End If
                Else
                    Dim sSQL As String = ""
                    '2 - Means approved and 1 - means marked to approve status and 0 - New or not approved status
                    If Session("gs_DataProvider") = "SQL" Then
                        sSQL = "SELECT ApprovalStatus FROM ExpenseLog WHERE ELID = '{" & mID & "}';"
                    Else
                        sSQL = "SELECT ApprovalStatus FROM ExpenseLog WHERE ELID = {guid {" & mID & "}};"
                    End If
                    strExpServiceID = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If strExpServiceID <> "" Then mApprovalFlag = CInt(strExpServiceID)
                End If
            End If
        End If

        ' Only edit mReimbursable field if there is no feescheduled attach to the project
        If chkReimb.Enabled = False Then
            Dim mSQLReimb As String
            Dim mRes As String
            mSQLReimb = "SELECT Reimbursable FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
            mRes = gf_ExecuteQueryScalar(mSQLReimb, Session("cnGlobal"))
            If mRes <> "" Then
                mReimbursable = mRes
            Else
                mReimbursable = 0
            End If
        Else
            mReimbursable = CShort(chkReimb.Checked)
        End If

        ' Marking the entry paid always makes it reimbursable as well.
        If chkPaid.Checked = True Then mPaid = -1 : mReimbursable = -1

        ' ApprovedBy is only filled for approved entries and uses the upper-cased current user ID;
        ' unapproved saves leave the column out.
        If mApprovalStatus = -1 Then ' Approved
            mApprovedBy = UCase(Session("gs_UserID"))
        End If

        mELTax1 = 0
        mELTax2 = 0
        mELTax3 = 0
        ' Project.NoTax is read once and used both here and in the fee-schedule tax logic below.
        mNotaxFlag = gf_ExecuteQueryScalar("SELECT NoTax FROM Project WHERE ProjectID='" & ff_SqlText(oldExpID) & "';", Session("cnGlobal"))

        Try
            'Check Taxflag and apply tax rate or not
            If mNotaxFlag <> "-1" OrElse pIsExisting Then
                If txtELTax1.Text.Trim = "" Then
                    Me.txtELTax1.Text = "0"
                    mELTax1 = 0
                Else
                    mELTax1 = gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text)
                End If
            Else
                mELTax1 = IIf(txtELTax1.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text)))
            End If

        Catch ex As System.Exception
        End Try

        Try
            If mNotaxFlag <> "-1" OrElse pIsExisting Then
                If txtELTax2.Text.Trim = "" Then
                    Me.txtELTax2.Text = "0"
                    mELTax2 = 0
                Else
                    mELTax2 = gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)
                End If
            Else
                mELTax2 = IIf(txtELTax2.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)))
            End If

        Catch ex As System.Exception
        End Try

        Try
            If mNotaxFlag <> "-1" OrElse pIsExisting Then
                If txtELTax3.Text.Trim = "" Then
                    Me.txtELTax3.Text = "0"
                    mELTax3 = 0
                Else
                    mELTax3 = gf_ConvertUSNumToGlobalDecimal(txtELTax3.Text)
                End If
            Else
                mELTax3 = IIf(txtELTax3.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax3.Text)))
            End If

        Catch ex As System.Exception
        End Try
        ' ELTaxFlag is "-1" when any of the three taxes is non-zero, and "0" only when all three
        ' are zero.
        If mELTax1 = CDec(0) And mELTax2 = CDec(0) And mELTax3 = CDec(0) Then
            strNoTax = "0"
        Else
            strNoTax = "-1"
        End If

        ' The hidden hdnActualMU value takes priority over the visible markup box. mMarkup keeps a
        ' copy of the parsed markup, which is used later as the fallback when a fee-schedule row
        ' has no markup. A failed parse leaves both at their initial value.
        If Me.hdnActualMU.Value.Trim() = "" Then
            mForeignMU = Me.txtMU.Text.Trim()
        Else
            mForeignMU = Me.hdnActualMU.Value.Trim()
        End If
        mForeignMU = gf_ConvertUSNumToGlobalDecimal(mForeignMU.Trim())

        Try
            mELMarkup = CType(mForeignMU, Decimal)
            mMarkup = mELMarkup
        Catch
        End Try

        Try
            If mForeignMU = "" Then
                mForeignMU = "0"
                txtMU.Text = "0"
                Me.hdnActualMU.Value = "0"
            End If

            ' If the markup differs from the PreviousMarkUP value kept in the session, the user
            ' changed it and the box value is used. Otherwise a blank box falls back to
            ' Expense.ExpMarkup, with blank meaning 0. Too large a value only flags the message
            ' panel.
            If Not Session("PreviousMarkUP") Is Nothing AndAlso Session("PreviousMarkUP") <> mForeignMU Then
                mELMarkup = CType(gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim()), Decimal)
                mMarkup = mELMarkup
            Else
                If txtMU.Text.Trim() = "" Then
                    Dim mSQL As String
                    Dim mStrELMarkupExp As String

                    mSQL = "SELECT ExpMarkup FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
                    mStrELMarkupExp = gf_ExecuteQueryScalar(mSQL, Session("cnGlobal"))

                    If mStrELMarkupExp = "" Then
                        mStrELMarkupExp = "0"
                    End If
                    mForeignMU = mStrELMarkupExp
                    mELMarkup = CType(mForeignMU, Decimal)
                    mMarkup = mELMarkup
                Else
                    mELMarkup = CType(mForeignMU, Decimal)
                    mMarkup = mELMarkup
                End If
            End If
        Catch ex As System.OverflowException
            mAllowProcess = True
            strErrMessage += "Value is too large for Mark Up field." & vbCrLf
        End Try

        'Checks whether project is fee schedule attached
        mFSExpID = String.Empty
        ' A non-empty FSExpID means the project has a fee schedule. This selects the fee-schedule
        ' branch below instead of the plain expense-rate branch.
        mFSExpID = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & ff_SqlText(oldExpID) & "';", Session("cnGlobal"))

        strTotalAmtMsg = String.Empty
        mCostRate = ""
        If Me.hdnActualMU.Value.Trim() = "" Then
            mCostRate = Me.txtCost.Text.Trim()
        Else
            mCostRate = Me.hdnActualForeignCost.Value.Trim()
        End If

        ' Fee-schedule rows match when the expense matches directly or through its expense group,
        ' and the employee matches directly or through its employee group. Rows are ordered by
        ' PriorityNumber ascending, and only the first row read is used, so the lowest number
        ' wins.
        If mFSExpID <> "" Then
            mFeeScheduleQuery = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
            mFeeScheduleQuery += "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID,fsd.Classification,"
            mFeeScheduleQuery += "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
            mFeeScheduleQuery += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            mFeeScheduleQuery += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            mFeeScheduleQuery += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            mFeeScheduleQuery += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            mFeeScheduleQuery += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            mFeeScheduleQuery = mFeeScheduleQuery & " WHERE ((FSExpID = '" & mFSExpID & "') "
            mFeeScheduleQuery = mFeeScheduleQuery & " AND ((fsd.ExpID = '" & ff_SqlText(Trim(strExp)) & "' OR "
            mFeeScheduleQuery = mFeeScheduleQuery & "ExpenseGroupDetail.ExpID = '" & ff_SqlText(Trim(strExp)) & "') AND "
            mFeeScheduleQuery = mFeeScheduleQuery & "(fsd.EmployeeID = '" & ff_SqlText(Trim(mEmployeeID)) & "' OR "
            mFeeScheduleQuery = mFeeScheduleQuery & "EmployeeGroupDetail.EmployeeID = '" & ff_SqlText(Trim(mEmployeeID)) & "'))) ORDER BY PriorityNumber ASC;"
            ' The reader is closed before it is reused and again in the Finally block, so it is
            ' released even when reading the row throws.
            gp_CloseReader(rsFS)
            rsFS = gf_ExecuteReader(mFeeScheduleQuery, Session("CnGlobal"))
            Try
            mFoundRecord = False
            If rsFS.Read() Then
                mFoundRecord = True
                ' For an edit, a blank or zero cost box means zero cost. Otherwise the rate in
                ' mCostRate is used, falling back to the schedule's ExpCost when that rate is
                ' blank or 0. A new entry takes the schedule ExpCost, or the expense table rate
                ' when the schedule leaves it null.
                If pIsExisting Then
                    If txtCost.Text.Trim() = "" Or txtCost.Text = "0" Then
                        mELCost = 0
                        txtCost.Text = "0"
                    Else
                        If Not IsDBNull(rsFS("ExpCost")) Then
                            If mCostRate.Trim() = "" Or mCostRate.Trim() = "0" Then
                                If rsFS("ExpCost") & "" <> "" AndAlso CDec(rsFS("ExpCost")) <> 0 Then
                                    mCostRate = rsFS("ExpCost") & ""
                                End If
                            End If
                        End If
                        If Not mCostRate.Trim() = "" And Not mCostRate.Trim() = "0" Then
                            mELCost = CDec(gf_ConvertUSNumToGlobalDecimal(mCostRate.Trim()))
                        End If
                    End If
                ElseIf Not IsDBNull(rsFS("ExpCost")) Then
                    If rsFS("ExpCost") & "" <> "" Then
                        mELCost = CDec(rsFS("ExpCost") & "")
                    End If
                Else
                    mELCost = ff_GetRatesFromExpenseTable(strExp)
                    mExpCostCurrent = mELCost
                End If
                ' If the expense or employee differs from the previous values kept in the session,
                ' the schedule ExpCost replaces any earlier result. A null ExpCost then gives
                ' mExpCostCurrent, which is only non-zero when it was filled just above.
                If Session("PreviousExpID") <> strExp Then
                    mELCost = IIf(IsDBNull(rsFS("ExpCost")), mExpCostCurrent, rsFS("ExpCost"))
                End If
                If Session("PreviousEmpID") <> mEmployeeID Then
                    mELCost = IIf(IsDBNull(rsFS("ExpCost")), mExpCostCurrent, rsFS("ExpCost"))
                End If
                ' A cost still at zero falls back to the cost box. For a new entry, any positive
                ' cost typed in the box overrides the schedule. For example, schedule 50 and box
                ' 60 gives 60.
                If mELCost = 0 Then
                    mELCost = CDec(txtCost.Text)
                End If
                If txtCost.Text.Trim() = "" Then
                    txtCost.Text = 0
                End If
                If Not pIsExisting And CDbl(txtCost.Text) > 0 Then
                    mELCost = CDec(txtCost.Text.Trim())
                End If

                ' Markup follows the same pattern as cost. An edit keeps the typed value, with
                ' blank or 0 meaning no markup. A new entry takes FSExpMarkup. A changed expense
                ' or employee re-applies FSExpMarkup, or mMarkup when that is null.
                If pIsExisting Then
                    If txtMU.Text.Trim() = "" Or txtMU.Text = "0" Then
                        mELMarkup = 0
                        txtMU.Text = "0"
                    ElseIf Not mForeignMU = "" And Not mForeignMU = "0" Then
                        mELMarkup = CDec(gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim()))
                    End If
                ElseIf Not IsDBNull(rsFS("FSExpMarkup")) AndAlso rsFS("FSExpMarkup") & "" <> "" Then
                    mELMarkup = CDec(rsFS("FSExpMarkup") & "")
                End If
                If Session("PreviousExpID") <> strExp Then
                    mELMarkup = IIf(IsDBNull(rsFS("FSExpMarkup")), mMarkup, rsFS("FSExpMarkup"))
                End If
                If Session("PreviousEmpID") <> mEmployeeID Then
                    mELMarkup = IIf(IsDBNull(rsFS("FSExpMarkup")), mMarkup, rsFS("FSExpMarkup"))
                End If
                If txtMU.Text.Trim() = "" Then
                    txtMU.Text = 0
                End If
                ' On a first save with no PreviousMarkUP in the session, a markup box that differs
                ' from Expense.ExpMarkup is treated as a user override and replaces the schedule
                ' markup.
                If Session("PreviousMarkUP") Is Nothing AndAlso Not pIsExisting Then
                    mStrExpMarkup = gf_ExecuteQueryScalar("SELECT ExpMarkup FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';", Session("cnGlobal"))
                    If mStrExpMarkup = "" Then
                        mStrExpMarkup = "0"
                    End If
                    If CDbl(mStrExpMarkup) <> CDbl(CDec(gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim()))) Then
                        mELMarkup = CDec(gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim()))
                    End If
                End If

                'Check Taxflag and apply the fee schedule tax rates or not
                If mNotaxFlag <> "-1" Then
                    If pIsExisting Then
                        If txtELTax1.Text.Trim() = "" Or txtELTax1.Text = "0" Then
                            mELTax1 = 0
                        ElseIf Not strFSTaxRate = "" And Not strFSTaxRate = "0" Then
                            mELTax1 = CDec(txtELTax1.Text)
                        End If
                    ElseIf Not IsDBNull(rsFS("Tax1_Rate")) AndAlso rsFS("Tax1_Rate") & "" <> "" Then
                        mELTax1 = CDec(rsFS("Tax1_Rate") & "")
                    End If
                    If txtELTax1.Text.Trim() = "" Then
                        txtELTax1.Text = 0
                    End If
                    If Not pIsExisting And CDbl(txtELTax1.Text) > 0 Then
                        mELTax1 = CDec(txtELTax1.Text.Trim())
                    End If

                    If pIsExisting Then
                        If txtELTax2.Text.Trim() = "" Or txtELTax2.Text = "0" Then
                            mELTax2 = 0
                        ElseIf Not strFSTaxRate = "" And Not strFSTaxRate = "0" Then
                            mELTax2 = CDec(txtELTax2.Text)
                        End If
                    ElseIf Not IsDBNull(rsFS("Tax2_Rate")) AndAlso rsFS("Tax2_Rate") & "" <> "" Then
                        mELTax2 = CDec(rsFS("Tax2_Rate") & "")
                    End If
                    If Session("PreviousExpID") <> strExp Then
                        mELTax2 = IIf(IsDBNull(rsFS("Tax2_Rate")), mFeeScheduleTax2, rsFS("Tax2_Rate"))
                    End If
                    If Session("PreviousEmpID") <> mEmployeeID Then
                        mELTax2 = IIf(IsDBNull(rsFS("Tax2_Rate")), mFeeScheduleTax2, rsFS("Tax2_Rate"))
                    End If
                    If txtELTax2.Text.Trim() = "" Then
                        txtELTax2.Text = 0
                    End If
                    If Not pIsExisting And CDbl(txtELTax2.Text) > 0 Then
                        mELTax2 = CDec(txtELTax2.Text.Trim())
                    End If

                    If pIsExisting Then
                        If txtELTax3.Text.Trim() = "" Or txtELTax3.Text = "0" Then
                            mELTax3 = 0
                        ElseIf Not strFSTaxRate = "" And Not strFSTaxRate = "0" Then
                            mELTax3 = CDec(txtELTax3.Text)
                        End If
                    ElseIf Not IsDBNull(rsFS("Tax3_Rate")) AndAlso rsFS("Tax3_Rate") & "" <> "" Then
                        mELTax3 = CDec(rsFS("Tax3_Rate") & "")
                    End If
                    If Session("PreviousExpID") <> strExp Then
                        mELTax3 = IIf(IsDBNull(rsFS("Tax3_Rate")), mFeeScheduleTax3, rsFS("Tax3_Rate"))
                    End If
                    If Session("PreviousEmpID") <> mEmployeeID Then
                        mELTax3 = IIf(IsDBNull(rsFS("Tax3_Rate")), mFeeScheduleTax3, rsFS("Tax3_Rate"))
                    End If
                    If txtELTax3.Text.Trim() = "" Then
                        txtELTax3.Text = 0
                    End If
                    If Not pIsExisting And CDbl(txtELTax3.Text) > 0 Then
                        mELTax3 = CDec(txtELTax3.Text.Trim())
                    End If
                End If

                ' A schedule Reimbursable value sets reimbursable, but an edit uses the checkbox
                ' instead. Reimbursable -1 ticks the Paid box, while anything else clears the box
                ' and mPaid. Ticking here does not change mPaid, which was fixed earlier.
                If Not IsDBNull(rsFS("Reimbursable")) AndAlso rsFS("Reimbursable") & "" <> "" Then
                    mReimbursable = CShort(rsFS("Reimbursable") & "")
                    If pIsExisting Then
                        If chkReimb.Checked Then
                            mReimbursable = -1
                        Else
                            mReimbursable = 0
                        End If
                    End If
                    If mReimbursable = -1 Then
                        chkPaid.Checked = True
                    Else
                        mPaid = 0
                        chkPaid.Checked = False
                    End If
                End If
                ' When a schedule row matched, the billable flag is taken from the checkbox.
                If chkBillable.Checked Then
                    mBillCode = -1
                Else
                    mBillCode = 0
                End If
            End If
            Finally
                gp_CloseReader(rsFS)
            End Try
            ' With no matching schedule row, a blank or zero rate gives 0 for an edit and the
            ' expense table rate for a new entry; otherwise the typed rate is parsed. For an edit,
            ' a cost that differs from PreviousELCost in the session is re-parsed. If the expense
            ' or employee changed instead, the expense rate is reloaded and shown.
            If Not mFoundRecord Then
                If mCostRate = "" Or mCostRate = "0" Then
                    mCostRate = "0"
                    If pIsExisting Then
                        mELCost = 0
                        mCostRate = "0"
                    Else
                        mELCost = ff_GetRatesFromExpenseTable(strExp)
                    End If
                Else
                    mELCost = CDec(gf_ConvertUSNumToGlobalDecimal(mCostRate))
                End If
                If pIsExisting Then
                    If Session("PreviousELCost") <> mELCost Then
                        Try
                            mELCost = CDec(gf_ConvertUSNumToGlobalDecimal(mCostRate))
                        Catch ex As System.OverflowException
                            mAllowProcess = True
                            strErrMessage += "Value is too large for Cost Rate field." & vbCrLf
                        End Try
                    ElseIf Session("PreviousExpID") <> strExp OrElse Session("PreviousEmpID") <> mEmployeeID Then
                        mELCost = ff_GetRatesFromExpenseTable(strExp)
                        txtCost.Text = mELCost
                    End If
                End If
            End If
        Else
            Session("OldExp") = strExp.ToString()
            If mCostRate = "" Then
                mCostRate = "0"
            End If
            ' With no fee schedule, a zero rate loads Expense.ExpCost (blank means 0) and shows it
            ' in the cost box; otherwise the typed rate is used. A rate too large for Decimal only
            ' flags the message panel.
            If CDec(gf_ConvertUSNumToGlobalDecimal(mCostRate)) = 0 Or mCostRate = "" Then
                Dim mSQLCost As String
                Dim mExpCost As String
                mSQLCost = "SELECT ExpCost FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
                mExpCost = gf_ExecuteQueryScalar(mSQLCost, Session("cnGlobal"))
                If mExpCost = "" Then
                    mExpCost = "0"
                End If
                mELCost = CDec(gf_ConvertUSNumToGlobalDecimal(mExpCost))
                txtCost.Text = mELCost
            Else
                Try
                    If Session("OldExp") = txtExpense.Text Then
                        mELCost = CDec(gf_ConvertUSNumToGlobalDecimal(mCostRate))
                    Else
                        Dim mSQLCost As String
                        Dim mExpCost As String
                        mSQLCost = "SELECT ExpCost FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
                        mExpCost = gf_ExecuteQueryScalar(mSQLCost, Session("cnGlobal"))
                        If mExpCost = "" Then
                            mExpCost = "0"
                        End If
                        mELCost = CDec(gf_ConvertUSNumToGlobalDecimal(mExpCost))
                        txtCost.Text = mELCost
                    End If
                Catch ex As System.OverflowException
                    mAllowProcess = True
                    strErrMessage += "Value is too large for Cost Rate field." & vbCrLf
                End Try
            End If
        End If

        ' A blank purchase tax rate is stored as 0 and normalized to the local number format,
        ' because it is used as a divisor term in the amount calculation below.
        If txtELPurchaseTaxRate.Text = "" Then
            txtELPurchaseTaxRate.Text = 0
        End If
        txtELPurchaseTaxRate.Text = gf_ConvertUSNumToGlobalDecimal(txtELPurchaseTaxRate.Text.Trim())

        'Marketing and overhead projects are never billable
        If mBillCode = -1 Then
            strConTypeSQL = "SELECT ProjectConType FROM PROJECT WHERE ProjectID = '" & ff_SqlText(oldExpID) & "';"
            mSQL2 = gf_ExecuteQueryScalar(strConTypeSQL, Session("cnGlobal"))
            Select Case mSQL2.ToLower()
                Case "marketing", "overhead"
                    mBillCode = 0
                    chkBillable.Checked = False
            End Select
        End If

        '*** Expense Log memo
        mELMemo = ""
        mflag = True
        mExp_Memo = ""
        mMemoRTF = ""
        strSQL = ""
        ' mflag True means no memo is saved. For a new entry a typed memo wins. Otherwise the
        ' expense's default memo is converted from RTF to text, saved and shown in the memo box.
        mELMemo = txtELMemo.Text.Trim()
        If Not pIsExisting Then
            If mELMemo <> "" Then
                mflag = False
                mExp_Memo = gf_CleanString(mELMemo)
            Else
                mflag = True
                mExp_Memo = ""
                strSQL = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
                mMemoRTF = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If mMemoRTF <> "" Then
                    mExp_Memo = gf_CleanString(CRTF2Text(mMemoRTF))
                    If mExp_Memo <> "" Then
                        mflag = False
                        txtELMemo.Text = mExp_Memo
                    End If
                End If
            End If
        Else
            strHidden = Request.Form("Hidden1") & ""
            strHidden = "True"
            If strHidden = "True" Then
                ' In practice, an edit with a blank memo box takes the expense's default RTF memo
                ' as text, and a typed memo is kept after gf_CleanString.
                strSQL = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & ff_SqlText(strExp) & "';"
                mMemoRTF = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If Not mMemoRTF = "" And mELMemo = "" Then
                    mflag = True
                    mExp_Memo = ""
                    mExp_Memo = gf_CleanString(CRTF2Text(mMemoRTF))
                    If mExp_Memo <> "" Then
                        mflag = False
                        txtELMemo.Text = mExp_Memo
                    End If
                Else
                    mflag = False
                    mExp_Memo = gf_CleanString(mELMemo)
                End If
            ElseIf mELMemo <> "" Then
                mflag = False
                mExp_Memo = gf_CleanString(mELMemo)
            Else
                mflag = True
                mExp_Memo = ""
            End If
        End If

        ' A non-zero ELMemoRequired on the project rejects a save that ends up with no memo text.
        mMemoRequired = gf_ExecuteQueryScalar("SELECT ELMemoRequired FROM Project WHERE ProjectID = '" & ff_SqlText(oldExpID) & "';", Session("cnGlobal"))
        If mMemoRequired <> 0 And mExp_Memo = "" And strConCode <> "P" Then
            Alert.Show("Expense Log Memo is required.", "", False, "", Me.Page.Title)
            Return False
        End If

        ' mAllowProcess only controls whether the message panel is shown; the save continues
        ' either way.
        If mAllowProcess Then
            txtMsg.Style.Add("display", "block")
        Else
            txtMsg.Style.Add("display", "none")
        End If

        'Validating custom field columns
        txtCustomFields = New TextBox() {TxtCstm1, TxtCstm2, TxtCstm3, TxtCstm4, TxtCstm5, TxtCstm6}
        strCustomTypes = New String() {Session("Other1TypeExpens").ToString(), Session("Other2TypeExpens").ToString(), Session("Other3TypeExpens").ToString(), Session("Other4TypeExpens").ToString(), Session("Other5TypeExpens").ToString(), Session("Other6TypeExpens").ToString()}
        If Not fp_ValidateExpense_CustomFields(txtCustomFields, strCustomTypes) Then
            TxtCstm1.Focus()
            Return False
        End If

        strOther1 = gf_CleanString(TxtCstm1.Text)
        strOther2 = gf_CleanString(TxtCstm2.Text)
        strOther3 = gf_CleanString(TxtCstm3.Text)
        strOther4 = gf_CleanString(TxtCstm4.Text)
        strOther5 = gf_CleanString(TxtCstm5.Text)
        strOther6 = gf_CleanString(TxtCstm6.Text)
        strClassification = gf_CleanString(txtClassification.Text)
        ' The income and expense accounts default to the project's accounts. A typed account in
        ' "ID . name" form overrides them with the text before " . ", with single quotes doubled
        ' for the SQL literal.
        ledgerAccID = gf_ExecuteQueryScalar("Select IncomeAccountID FROM Project WHERE ProjectID='" & ff_SqlText(oldExpID) & "'", Session("cnGlobal"))
        expenseAccID = gf_ExecuteQueryScalar("Select ExpenseAccountID FROM Project WHERE ProjectID='" & ff_SqlText(oldExpID) & "'", Session("cnGlobal"))
        If Not String.IsNullOrWhiteSpace(txtIncomeAccount.Text) Then
            ledgerAccID = Split(txtIncomeAccount.Text, " . ")(0).Replace("'", "''")
        End If
        If Not String.IsNullOrWhiteSpace(txtExpenseAccount.Text) Then
            expenseAccID = Split(txtExpenseAccount.Text, " . ")(0).Replace("'", "''")
        End If
        ' The class ID comes from the hidden field, and only when the class text box is non-empty;
        ' otherwise ClassID is saved as NULL.
        If txtClass.Text <> String.Empty Then
            classID = hdnClassID.Value.Trim()
        Else
            classID = ""
        End If
        If txtCost.Text.Trim() = "" Then
            mELCost = 0
        End If

        ' ExpPartofContract is reset and then set from the project. It feeds both the ELXtra rule
        ' below and the contract amount calculation.
        Session("ExpPartofContract") = False
        If oldExpID <> "" Then
            Dim mSQLContract As String
            Dim mPartofContract As String
            mSQLContract = "SELECT ExpPartofContract FROM Project WHERE ProjectID='" & ff_SqlText(oldExpID) & "';"
            mPartofContract = gf_ExecuteQueryScalar(mSQLContract, Session("CnGlobal"))
            If mPartofContract = "-1" Then
                Session("ExpPartofContract") = True
            Else
                Session("ExpPartofContract") = False
            End If
        End If

        ' For an edit, ELXtra is the checkbox value, but only for billable entries. For a new
        ' entry outside a contract, billable implies extra (-1); inside a contract, ELXtra is
        ' always 0.
        If pIsExisting Then
            If mBillCode = -1 Then
                If chkELXtra.Checked Then
                    mELXtra = -1
                Else
                    mELXtra = 0
                End If
            Else
                mELXtra = 0
            End If
        Else
            If Session("ExpPartofContract") = False Then
                If chkBillable.Checked = True Then
                    mBillCode = -1
                    mELXtra = -1
                Else
                    mELXtra = 0
                    mBillCode = 0
                End If
            ElseIf chkBillable.Checked = True Then
                mBillCode = -1
                mELXtra = 0
            Else
                mELXtra = 0
                mBillCode = 0
            End If
        End If

        ' The order of the array is the contract calculation's input: cost, units, markup, three
        ' taxes, extra flag and billable code. It is built before the currency conversion below
        ' replaces mELCost, so the contract check uses the earlier resolved cost.
        Dim param(7) As Object
        param(0) = mELCost
        param(1) = mELUnits
        param(2) = mELMarkup
        param(3) = mELTax1
        param(4) = mELTax2
        param(5) = mELTax3
        param(6) = mELXtra
        param(7) = mBillCode
        dblTotalAmount = 0
        dblTotalAmount = ff_ContractAmountSpentByCurrentEntry(Session("ExpPartofContract"), param, False)

        ' When the contract lock check returns True, the save stops if both ELStopAtLimit and
        ' IsContractAmtOver are set, or if PreventEL is set. These session flags are cleared after
        ' use so that the next postback starts clean.
        If gf_CheckLockContractAmount(Session, oldExpID, CType(Session("CnGlobal"), OleDbConnection), dblTotalAmount, CDbl(Session("ELOriginalTotalAmount")), mBillCode, strTotalAmtMsg, mFSExpID) = True Then
            If Session("ELStopAtLimit") = True And Session("IsContractAmtOver") = True Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & strTotalAmtMsg & "'); </script>")
                Session("ELStopAtLimit") = False
                Session("IsContractAmtOver") = False
                Return False
            Else
                If Session("PreventEL") = True Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & strTotalAmtMsg & "'); </script>")
                    Session("PreventEL") = False
                    Return False
                End If
            End If
        End If

#Region "Foreign cost and currency multiplier"
        mCurrencyMultiplier = 1
        mChgAmt = 0
        mELGP = 0
        mELSales = 0

        ' The foreign cost comes from the hidden field when it is set, but it is only used if the
        ' visible foreign cost box is non-blank; otherwise the foreign cost is 0.
        If hdnActualForeignCost.Value.Trim() = "" Then
            mForeignMU = txtForeignCost.Text.Trim()
        Else
            mForeignMU = Me.hdnActualForeignCost.Value.Trim()
        End If

        'Calculating ELCost and ELMarkup
        If txtForeignCost.Text.Trim() <> "" Then
            mELCostForeignNew = CType(gf_ConvertUSNumToGlobalDecimal(mForeignMU), Decimal)
        Else
            mELCostForeignNew = 0
        End If
        If txtCurrencyMultiplier.Text.Trim() <> "" Then
            mCurrencyMultiplier = CType(gf_ConvertUSNumToGlobalDecimal(txtCurrencyMultiplier.Text.Trim()), Decimal)
        Else
            mCurrencyMultiplier = Decimal.One
        End If

        ' A multiplier of zero or below is reset to 1, which keeps the division below defined. The
        ' same rule is used when the multiplier is written to the database.
        If Not mCurrencyMultiplier > 0 Then
            mCurrencyMultiplier = Decimal.One
        End If

        ' This replaces every cost worked out above: cost = foreign cost / multiplier. For
        ' example, 120 / 1.2 = 100. A blank foreign cost box therefore gives a saved cost of 0.
        mELCost = CType(mELCostForeignNew / mCurrencyMultiplier, Decimal)

        ' Purchase tax is backed out of the gross amount. Example: 2 units at 100 with 10%
        ' purchase tax gives 200 / 1.1 = 181.82. With 10% markup and taxes of 5, 0 and 0, the
        ' charge is 181.82 × 1.1 × 1.05 = 210.00.
        mELSales = mELUnits * mELCost / (1 + (gf_ConvertUSNumToGlobalDecimal(txtELPurchaseTaxRate.Text.Trim()) / 100))
        mELGP = mELUnits * mELCostForeignNew / (1 + (gf_ConvertUSNumToGlobalDecimal(txtELPurchaseTaxRate.Text.Trim()) / 100))

        'Calculating ELChgAmt
        mChgAmt = mELGP * (CDec(1) + (mELMarkup / CDec(100))) * (CDec(1) + ((mELTax1 + mELTax2 + mELTax3) / CDec(100)))

        'Get the exact calculating when applying tax
        mELchgAmt_Test = mELSales * (CDec(1) + (mELMarkup / CDec(100))) * (CDec(1) + ((mELTax1 + mELTax2 + mELTax3) / CDec(100)))

        ' The charge is rounded to the session's number of decimal places before it is compared
        ' and stored.
        mELchgAmt_Test = FormatNumber(mELchgAmt_Test, CInt(Session("DecimalPlacesForAmounts")))

        ' When both cost and computed charge are zero, the charge typed by the user is kept.
        ' Otherwise the computed charge is shown in the box and saved.
        If mELCost = 0 AndAlso mELchgAmt_Test = 0 Then
            mELchgAmt_Test = CDec(txtchgAmt.Text)
        Else
            txtchgAmt.Text = mELchgAmt_Test
        End If
#End Region

        '*** Attaches variables to the SQL statement
        mSQL1 = ""
        mSQL1a = ""
        ' The new GUID is only used on the insert path, as the ELID and later as the page's record
        ' pointer.
        ID = Guid.NewGuid
        strMessage = ""

        If pIsExisting Then
            '*** To update
            mSQL1 = "UPDATE ExpenseLog SET "
            ' JET needs #...# date literals and other providers quoted strings. LastUpdated is
            ' stored in UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                mSQL1 = mSQL1 & "ELDate = #" & MakeUSDATE(CDate(mNewDate), False) & "#, "
                mSQL1 = mSQL1 & "LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
                If mPaid = -1 Then
                    If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        strNewMonthPaid = txtddMonthPaid.Text
                    Else
                        strNewMonthPaid = txtddMonthPaid.Text
                    End If
                    ' DatePaid is only changed for paid entries with a real date. The "MM/DD/YYYY"
                    ' placeholder or a blank box leaves the stored date as it is.
                    If strNewMonthPaid <> "MM/DD/YYYY" AndAlso strNewMonthPaid <> "" Then
                        mSQL1 = mSQL1 & "DatePaid = #" & MakeUSDATE(CDate(strNewMonthPaid), False) & "#, "
                    End If
                End If
            Else
                mSQL1 = mSQL1 & "ELDate = '" & MakeUSDATE(CDate(mNewDate), False) & "', "
                mSQL1 = mSQL1 & "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
                If mPaid = -1 Then
                    If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        strNewMonthPaid = txtddMonthPaid.Text
                    Else
                        strNewMonthPaid = txtddMonthPaid.Text
                    End If
                    If strNewMonthPaid <> "MM/DD/YYYY" AndAlso strNewMonthPaid <> "" Then
                        mSQL1 = mSQL1 & "DatePaid = '" & MakeUSDATE(CDate(strNewMonthPaid), False) & "', "
                    End If
                End If
            End If

            mSQL1 = mSQL1 & "EmployeeID = '" & ff_SqlText(mEmployeeID) & "', "
            mSQL1 = mSQL1 & "ProjectID = '" & ff_SqlText(oldExpID) & "', "
            mSQL1 = mSQL1 & "ExpID = '" & ff_SqlText(strExp) & "', "
            mSQL1 = mSQL1 & "ELDescription = '" & mDescription & "', "
            If mApprovedBy <> "" Then
                mSQL1 = mSQL1 & "ApprovedBy = '" & mApprovedBy & "', "
            End If

            'Save the memo only if it is not empty
            If mflag = False And mExp_Memo <> "" Then
                mSQL1 = mSQL1 & "ELMemo = '" & mExp_Memo & "', "
                mSQL1 = mSQL1 & "ELMemoFlag = -1, "
            Else
                mSQL1 = mSQL1 & "ELMemo=NULL,"
                mSQL1 = mSQL1 & "ELMemoFlag = 0, "
            End If
            mSQL1 = mSQL1 & "ELUnits = " & gf_ConvertNumToUSDecimal(CStr(mELUnits)) & ", "
            mSQL1 = mSQL1 & "ELCost = " & gf_ConvertNumToUSDecimal(CStr(mELCost)) & ", "
            mSQL1 = mSQL1 & "ELMarkUP = " & gf_ConvertNumToUSDecimal(CStr(mELMarkup)) & ", "
            mSQL1 = mSQL1 & "ElchgAmt = " & gf_ConvertNumToUSDecimal(CStr(mELchgAmt_Test)) & ", "

            ' A tax box reading zero stores 0 even if mELTax1 holds a fee-schedule rate; otherwise
            ' the computed rate is stored.
            If txtELTax1.Text = 0 Then
                mSQL1 = mSQL1 & "ELTax1 = 0, "
            Else
                mSQL1 = mSQL1 & "ELTax1 = " & gf_ConvertNumToUSDecimal(CStr(mELTax1)) & ", "
            End If

            If txtELTax2.Text = 0 Then
                mSQL1 = mSQL1 & "ELTax2 = 0, "
            Else
                mSQL1 = mSQL1 & "ELTax2 = " & gf_ConvertNumToUSDecimal(CStr(mELTax2)) & ", "
            End If

            If txtELTax3.Text = 0 Then
                mSQL1 = mSQL1 & "ELTax3 = 0, "
            Else
                mSQL1 = mSQL1 & "ELTax3 = " & gf_ConvertNumToUSDecimal(CStr(mELTax3)) & ", "
            End If
            mSQL1 = mSQL1 & "ELTaxFlag = " & strNoTax & ", "
            mSQL1 = mSQL1 & "ELBillable = " & CStr(mBillCode) & ", "
            ' ELPosted receives the -1/0 approval state, while the ApprovalStatus column receives
            ' the flag (2, 5, the stored value, or 0).
            mSQL1 = mSQL1 & "ELPosted = " & CStr(mApprovalStatus) & ", "
            mSQL1 = mSQL1 & "Reimbursable = " & CStr(mReimbursable) & ", "
            mSQL1 = mSQL1 & "ELPaid = " & CStr(mPaid) & ", "

            'Adding custom field columns
            mSQL1 = mSQL1 + "Other1 = '" + strOther1 + "',"
            mSQL1 = mSQL1 + "Other2 = '" + strOther2 + "',"
            mSQL1 = mSQL1 + "Other3 = '" + strOther3 + "',"
            mSQL1 = mSQL1 + "Other4 = '" + strOther4 + "',"
            mSQL1 = mSQL1 + "Other5 = '" + strOther5 + "',"
            mSQL1 = mSQL1 + "Other6 = '" + strOther6 + "',"
            mSQL1 = mSQL1 + "ELXtra = " + CStr(mELXtra) + ","
            ' The three flags are written as quoted '-1' or '0'. CInt of a checkbox gives -1 for
            ' checked and 0 for unchecked.
            mSQL1 += "ELFlag1 = '" & IIf(chkFlag1.Checked, -1, 0) & "',"
            mSQL1 += "ELFlag2 = '" & IIf(chkFlag2.Checked, -1, 0) & "',"
            mSQL1 += "ELFlag3 = '" & IIf(chkFlag3.Checked, -1, 0) & "',"
            mSQL1 = mSQL1 + "ShowMemoOnInvoice = '" & CStr(CInt(chkShowELMemoOnInvoice.Checked)) & "',"
            mSQL1 = mSQL1 + "ShowMemoOnJournal = '" & CStr(CInt(chkShowELMemoOnJournal.Checked)) & "',"

            mSQL1 = mSQL1 & "ApprovalStatus = " & CStr(mApprovalFlag) & ","
            mSQL1 = mSQL1 & "PurchaseTaxRate = " & gf_ConvertNumToUSDecimal(txtELPurchaseTaxRate.Text.Trim()) & ", "
            If strClassification <> "" Then
                mSQL1 = mSQL1 & " Classification = '" & strClassification & "',"
            Else
                mSQL1 = mSQL1 & " Classification=NULL,"
            End If

            If ledgerAccID <> "" Then
                mSQL1 = mSQL1 & " IncomeAccountID = '" & ledgerAccID & "',"
            Else
                mSQL1 = mSQL1 & " IncomeAccountID=NULL,"
            End If

            If expenseAccID <> "" Then
                mSQL1 = mSQL1 & " ExpenseAccountID = '" & expenseAccID & "',"
            Else
                mSQL1 = mSQL1 & " ExpenseAccountID=NULL,"
            End If

            ' The class GUID goes through gf_IsGuidMalformed and is written in the provider's GUID
            ' literal form.
            If classID = "" Then
                mSQL1 = mSQL1 & " ClassID=NULL,"
            Else
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    mSQL1 = mSQL1 & " ClassID = {guid {" & gf_IsGuidMalformed(classID) & "}},"
                Else
                    mSQL1 = mSQL1 & " ClassID = '" & gf_IsGuidMalformed(classID) & "',"
                End If
            End If

            '*** Foreign cost
            If mELCostForeignNew <> 0 Then
                mSQL1 = mSQL1 & " ELCostForeign = " & gf_ConvertNumToUSDecimal(CStr(mELCostForeignNew)) & ", "
            Else
                mSQL1 = mSQL1 & " ELCostForeign=0,"
            End If

            ' isSub follows the view mode: index 2 stores -1, index 0 stores 0, and index 1 copies
            ' the employee's isSub value from the Employee table.
            mSQL1 = mSQL1 & "isSub = "
            If cmbViewBy.SelectedIndex = 2 Then
                mSQL1 = mSQL1 & "-1, "
            ElseIf cmbViewBy.SelectedIndex = 0 Then
                mSQL1 = mSQL1 & "0, "
            Else
                Dim SQL As String
                Dim subID As String
                SQL = "SELECT isSub FROM Employee WHERE EmployeeID = '" & ff_SqlText(mEmployeeID) & "'"
                subID = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
                mSQL1 = mSQL1 & subID & ", "
            End If

            Dim SQLselection1, ExpType1 As String
            SQLselection1 = "SELECT ExpType FROM Expense WHERE ExpID = '" + ff_SqlText(strExp) + "'"
            ExpType1 = gf_ExecuteQueryScalar(SQLselection1, Session("cnGlobal"))
            mSQL1 = mSQL1 + "ExpType =  '" + ExpType1 + "', "

            ' A blank or "0" multiplier box stores 1, matching the clamp used in the calculation.
            If txtCurrencyMultiplier.Text = "" OrElse txtCurrencyMultiplier.Text = "0" Then
                mSQL1 = mSQL1 + "CurrencyMultiplier = 1, "
            Else
                mSQL1 = mSQL1 + "CurrencyMultiplier = " & gf_ConvertNumToUSDecimal(CStr(mCurrencyMultiplier)) & ", "
            End If

            ' The currency list value has the form "id|...", and only the part before the first
            ' "|" is used. This is the last SET item and has no trailing comma, so new columns
            ' must be added before it.
            Dim ELCurId As String = ""
            ELCurId = ddELCurrency.SelectedItem.Value.Split("|"c)(0)
            If ELCurId = "" Then
                mSQL1 = mSQL1 + " CurrencyID=NULL"
            Else
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    mSQL1 = mSQL1 & " CurrencyID= {guid {" & ELCurId & "}}"
                Else
                    mSQL1 = mSQL1 & " CurrencyID='" & ELCurId & "'"
                End If
            End If

            If strConCode = "" Then strConCode = "N"
            ' The update is keyed on ELID, using the provider's GUID literal form.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                mSQL1 = mSQL1 & " WHERE ELID = {guid {" & mID & "}};"
            Else
                mSQL1 = mSQL1 & " WHERE ELID = '{" & mID & "}';"
            End If

            strUpdateLogID = mID.ToString()
            strMessage = "Data Updated Successfully"
        Else
            '*** To insert
            mSQL1 = "INSERT INTO ExpenseLog ("

            If UCase(Session("gs_DataProvider")) = "JET" Then
                mSQL1 = mSQL1 & "ELID,"
                mSQL1a = "{guid {" & ID.ToString() & "}},"
                strUpdateLogID = ID.ToString()

                mSQL1 = mSQL1 & "LastUpdated,"
                mSQL1a = mSQL1a & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"

                mSQL1 = mSQL1 & "ELDate,"
                mSQL1a = mSQL1a & "#" & MakeUSDATE(CDate(mNewDate), False) & "#,"

                ' On insert, DatePaid is only added for paid entries whose box holds a valid date.
                ' The non-JET path first normalizes it through gf_ConvertDateToString.
                If mPaid = -1 AndAlso IsDate(txtddMonthPaid.Text) Then
                    If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        strNewMonthPaid = txtddMonthPaid.Text
                    Else
                        strNewMonthPaid = txtddMonthPaid.Text
                    End If

                    mSQL1 = mSQL1 & "DatePaid,"
                    mSQL1a = mSQL1a & "#" & MakeUSDATE(CDate(strNewMonthPaid), False) & "#, "
                End If
            Else
                mSQL1 = mSQL1 & "ELID,"
                mSQL1a = "'{" & ID.ToString() & "}',"
                strUpdateLogID = ID.ToString()

                mSQL1 = mSQL1 & "LastUpdated,"
                mSQL1a = mSQL1a & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"

                mSQL1 = mSQL1 & "ELDate,"
                mSQL1a = mSQL1a & "'" & MakeUSDATE(CDate(mNewDate), False) & "',"

                If mPaid = -1 AndAlso IsDate(txtddMonthPaid.Text) Then
                    strNewMonthPaid = gf_ConvertDateToString(CDate(txtddMonthPaid.Text).Day, CDate(txtddMonthPaid.Text).Month, CDate(txtddMonthPaid.Text).Year)

                    mSQL1 = mSQL1 + "DatePaid,"
                    mSQL1a = mSQL1a + "'" & MakeUSDATE(CDate(strNewMonthPaid), False) & "', "
                End If
            End If

            mSQL1 = mSQL1 & "EmployeeID,"
            mSQL1a = mSQL1a & "'" & ff_SqlText(mEmployeeID) & "',"

            mSQL1 = mSQL1 & "ProjectID,"
            mSQL1a = mSQL1a & "'" & ff_SqlText(oldExpID) & "',"

            mSQL1 = mSQL1 & "ExpID,"
            mSQL1a = mSQL1a & "'" & ff_SqlText(strExp) & "',"

            mSQL1 = mSQL1 & "ELDescription,"
            mSQL1a = mSQL1a & "'" & mDescription & "',"

            If mApprovedBy <> "" Then
                mSQL1 = mSQL1 & "ApprovedBy,"
                mSQL1a = mSQL1a & "'" & mApprovedBy & "',"
            End If

            ' New entries always start with ELBilled 'N'.
            mSQL1 = mSQL1 & "ELBilled,"
            mSQL1a = mSQL1a & "'" & "N" & "',"

            ' When there is no memo, ELMemo is left out of the insert entirely and only the flag 0
            ' is written.
            If mflag = False Then
                mSQL1 = mSQL1 & "ELMemo,"
                mSQL1a = mSQL1a & "'" & mExp_Memo & "',"
                mSQL1 = mSQL1 & "ELMemoFlag,"
                mSQL1a = mSQL1a & "-1,"
            Else
                mSQL1 = mSQL1 & "ELMemoFlag,"
                mSQL1a = mSQL1a & "0,"
            End If

            mSQL1 = mSQL1 & "ELUnits,"
            mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELUnits)) & ","
            mSQL1 = mSQL1 & "ELCost,"
            mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELCost)) & ","
            mSQL1 = mSQL1 & "ELMarkup,"
            mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELMarkup)) & ","
            mSQL1 = mSQL1 & "ELchgAmt,"
            mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELchgAmt_Test)) & ","

            'If the tax is 0 then store 0
            mSQL1 = mSQL1 & "ELTax1,"
            ' A hidden tax box stores the computed rate. A visible box reading zero stores 0.
            If txtELTax1.Visible = False Then
                mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELTax1)) & ","
            Else
                If txtELTax1.Text = 0 Then
                    mSQL1a = mSQL1a & "0,"
                Else
                    mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELTax1)) & ","
                End If
            End If

            mSQL1 = mSQL1 & "ELTax2,"
            If txtELTax2.Visible = False Then
                mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELTax2)) & ","
            Else
                If txtELTax2.Text = 0 Then
                    mSQL1a = mSQL1a & "0,"
                Else
                    mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELTax2)) & ","
                End If
            End If
            mSQL1 = mSQL1 & "ELTax3,"
            If txtELTax3.Visible = False Then
                mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELTax3)) & ","
            Else
                If txtELTax3.Text = 0 Then
                    mSQL1a = mSQL1a & "0,"
                Else
                    mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELTax3)) & ","
                End If
            End If
            mSQL1 = mSQL1 & "ELTaxFlag,"
            mSQL1a = mSQL1a & strNoTax & ","

            mSQL1 = mSQL1 & "ELBillable,"
            mSQL1a = mSQL1a & CStr(mBillCode) & ","
            mSQL1 = mSQL1 & "ApprovalStatus,"
            mSQL1a = mSQL1a & CStr(mApprovalFlag) & ","
            mSQL1 = mSQL1 & "Reimbursable,"
            mSQL1a = mSQL1a & CStr(mReimbursable) & ","
            mSQL1 = mSQL1 & "ELPaid,"
            mSQL1a = mSQL1a & CStr(mPaid) & ","

            mSQL1 = mSQL1 & "ShowMemoOnInvoice,"
            mSQL1a = mSQL1a & CStr(CInt(chkShowELMemoOnInvoice.Checked)) & ","
            mSQL1 = mSQL1 & "ShowMemoOnJournal,"
            mSQL1a = mSQL1a & CStr(CInt(chkShowELMemoOnJournal.Checked)) & ","

            'Adding custom field columns
            mSQL1 = mSQL1 + "Other1,"
            mSQL1a = mSQL1a + "'" + strOther1 + "',"
            mSQL1 = mSQL1 + "Other2,"
            mSQL1a = mSQL1a + "'" + strOther2 + "',"
            mSQL1 = mSQL1 + "Other3,"
            mSQL1a = mSQL1a + "'" + strOther3 + "',"
            mSQL1 = mSQL1 + "Other4,"
            mSQL1a = mSQL1a + "'" + strOther4 + "',"
            mSQL1 = mSQL1 + "Other5,"
            mSQL1a = mSQL1a + "'" + strOther5 + "',"
            mSQL1 = mSQL1 + "Other6,"
            mSQL1a = mSQL1a + "'" + strOther6 + "',"

            mSQL1 = mSQL1 + "PurchaseTaxRate, "
            mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(txtELPurchaseTaxRate.Text.Trim()) & ", "
            If strClassification <> "" Then
                mSQL1 = mSQL1 & "Classification,"
                mSQL1a = mSQL1a & "'" & strClassification & "',"
            Else
                mSQL1 = mSQL1 & "Classification,"
                mSQL1a = mSQL1a & "NULL,"
            End If

            If ledgerAccID <> "" Then
                mSQL1 = mSQL1 & "IncomeAccountID,"
                mSQL1a = mSQL1a & "'" & ledgerAccID & "',"
            Else
                mSQL1 = mSQL1 & "IncomeAccountID,"
                mSQL1a = mSQL1a & "NULL,"
            End If
            If expenseAccID <> "" Then
                mSQL1 = mSQL1 & "ExpenseAccountID,"
                mSQL1a = mSQL1a & "'" & expenseAccID & "',"
            Else
                mSQL1 = mSQL1 & "ExpenseAccountID,"
                mSQL1a = mSQL1a & "NULL,"
            End If
            If classID = "" Then
                mSQL1 = mSQL1 & "ClassID,"
                mSQL1a = mSQL1a & "NULL,"
            Else
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    mSQL1 = mSQL1 & "ClassID,"
                    mSQL1a = mSQL1a & "{guid {" & gf_IsGuidMalformed(classID) & "}},"
                Else
                    mSQL1 = mSQL1 & "ClassID,"
                    mSQL1a = mSQL1a & "'" & gf_IsGuidMalformed(classID) & "',"
                End If
            End If
            mSQL1 = mSQL1 + "ELXtra,"
            mSQL1a = mSQL1a + CStr(mELXtra) + ","

            mSQL1 = mSQL1 + "ELFlag1,"
            mSQL1a += "'" & IIf(chkFlag1.Checked, -1, 0) & "',"
            mSQL1 = mSQL1 + "ELFlag2,"
            mSQL1a += "'" & IIf(chkFlag2.Checked, -1, 0) & "',"
            mSQL1 = mSQL1 + "ELFlag3,"
            mSQL1a += "'" & IIf(chkFlag3.Checked, -1, 0) & "',"

            ' CreatedOn is stamped in UTC, the same way as LastUpdated.
            If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                mSQL1 = mSQL1 & "CreatedOn,"
                mSQL1a = mSQL1a & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                mSQL1 = mSQL1 & "CreatedOn,"
                mSQL1a = mSQL1a & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
            End If

            '***Taking the ELPosted from the approval status
            mSQL1 = mSQL1 + "ELPosted,"
            mSQL1a = mSQL1a + CStr(mApprovalStatus) + ","

            '*** Foreign cost
            If mELCostForeignNew <> 0 Then
                mSQL1 = mSQL1 & "ELCostForeign,"
                mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mELCostForeignNew)) & ","
            Else
                mSQL1 = mSQL1 & "ELCostForeign,"
                mSQL1a = mSQL1a & "0,"
            End If

            mSQL1 = mSQL1 + "CurrencyMultiplier,"
            mSQL1a = mSQL1a & gf_ConvertNumToUSDecimal(CStr(mCurrencyMultiplier)) & ","

            mSQL1 = mSQL1 + "isSub, "
            If cmbViewBy.SelectedIndex = 2 Then
                mSQL1a = mSQL1a & "-1, "
            ElseIf cmbViewBy.SelectedIndex = 0 Then
                mSQL1a = mSQL1a & "0, "
            Else
                Dim SQL As String
                Dim subID As String
                SQL = "SELECT isSub FROM Employee WHERE EmployeeID = '" & ff_SqlText(mEmployeeID) & "'"
                subID = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
                mSQL1a = mSQL1a & subID & ", "
            End If

            mSQL1 = mSQL1 + "ExpType,"
            Dim SQLselection As String = "SELECT ExpType FROM Expense WHERE ExpID = '" + ff_SqlText(strExp) + "'"
            Dim ExpType As String = gf_ExecuteQueryScalar(SQLselection, Session("cnGlobal"))
            If ExpType <> "" Then
                mSQL1a = mSQL1a + ExpType + ", "
            Else
                mSQL1a = mSQL1a + "NULL" + ", "
            End If

            Dim ELCurrencyId As String = ""
            ' The dropdown is checked for a selection before it is split. CurrencyID is the final
            ' column and value with no trailing comma, closing both lists.
            If Not ddELCurrency.SelectedValue Is Nothing Then
                ELCurrencyId = ddELCurrency.SelectedItem.Value.Split("|"c)(0)
            End If
            If ELCurrencyId = "" Then
                mSQL1 = mSQL1 + "CurrencyID"
                mSQL1a = mSQL1a + "NULL"
            Else
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    mSQL1 = mSQL1 & "CurrencyID"
                    mSQL1a = mSQL1a & "{guid {" & ELCurrencyId.ToString() & "}}"
                Else
                    mSQL1 = mSQL1 & "CurrencyID"
                    mSQL1a = mSQL1a & "'" & ELCurrencyId.ToString() & "'"
                End If
            End If

            mSQL1 = mSQL1 & ") VALUES ( " & mSQL1a & ");"

            strMessage = "Data Saved Successfully"
        End If

        '*** Runs the SQL statement
        Try
            ' An edit is only written when the entry date is strictly after the session closing
            ' date. After the update it records the reimbursable audit, adds the journal and
            ' writes the event log. A workflow entry is added for approval (flag 2) or un-approval
            ' (flag 5 with status 0).
            If pIsExisting Then
                'Checking for closing date
                If CDate(mNewDate) > Session("gs_ClosingDate") Then
                    gf_ExecuteQuery(Session("cnGlobal"), mSQL1)
                    'Audit the reimbursable field
                    Dim lstrecords As New ArrayList
                    lstrecords.Add(mID.ToString())
                    Call gp_InsertReimbursableVB(lstrecords, False)
                    fp_updateEL = True

                    Call fp_AddJournal(strUpdateLogID, mflag, True)

                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Log", "Modify", txtEmpProj.Text)

                    'Adding Work Flow.
                    If mApprovalFlag = 2 Then
                        gf_WriteToWorkFlow(mID.ToString, 7, 2, Session("gs_UserID"), mEmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                    ElseIf (mApprovalFlag = 5) And (mApprovalStatus = 0) Then
                        gf_WriteToWorkFlow(mID.ToString, 7, 5, Session("gs_UserID"), mEmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                    End If
                Else
                    fp_updateEL = False
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Expense Log entries with date prior to the closing date cannot be updated.'); </script>")
                End If

            Else
                'Checking the expense date with the closing date
                If CDate(mNewDate) <> Date.MinValue AndAlso CDate(Session("gs_ClosingDate")) <> Date.MinValue AndAlso CDate(mNewDate) <= CDate(Session("gs_ClosingDate")) Then
                    fp_updateEL = False
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Expense entry date cannot be set to a date older than the closing date.'); </script>")
                Else
                    '****Create Reimbursable Batch for Insert
                    If gf_ExecuteQuery(Session("cnGlobal"), mSQL1) > 0 Then
                        pIsExisting = True
                        txtELID.Text = ID.ToString
                        Dim lstrecords As New ArrayList
                        lstrecords.Add(ID.ToString())
                        Call gp_InsertReimbursableVB(lstrecords, False)
                        'Adding Work Flow.
                        If mApprovalFlag = 2 Then
                            gf_WriteToWorkFlow(ID.ToString, 7, 2, Session("gs_UserID"), mEmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                        End If
                    End If
                    fp_updateEL = True
                    Call fp_AddJournal(strUpdateLogID, mflag, False)

                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Log", "New", txtEmpProj.Text)

                    ' In add-new mode the form is reset for another entry; otherwise the
                    ' attachment and workflow links become available for the saved record.
                    If Session("RBAddNewModeEE") = True Then
                        Call fp_NewEL()
                    ElseIf fp_updateEL = True Then
                        lnkAttachFiles.Visible = True
                        lnkWorkFlow.Visible = True
                    End If
                End If
            End If
        Catch e As Exception
            ' On any exception the result is False. A custom exception message is shown if one can
            ' be extracted; otherwise the exception is passed to the shared handler and a generic
            ' message is shown.
            fp_updateEL = False
            strMessage = gf_ExtractCustomExceptionMessage(e)
            If strMessage <> "" Then
            Else
                gp_ExceptionHandler(e, False, "")
                strMessage = "Error occurred while saving or updating data."
            End If
        End Try

        ' The result is reported in one of three ways. With save alerts turned off, a success only
        ' sets the browser status text. Other successes show the standard add/update message.
        ' Failures show the message in an alert.
        If fp_updateEL = True AndAlso Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript>window.status='" & strMessage & "' </script>")
        ElseIf fp_updateEL = True AndAlso (strMessage.Contains("Data Saved Successfully") Or strMessage.Contains("Data Updated Successfully")) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & strMessage & "','MID'); </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript>alert('" & strMessage & "') </script>")
        End If

    End Function

#End Region
End Class
