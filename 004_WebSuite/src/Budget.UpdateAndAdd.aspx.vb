Imports System.Web.UI.HtmlControls
Imports BQTimeLock2015Netx64
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Partial Public Class Budget
    Inherits BasePage
#Region "Global Varibles"
#End Region
#Region "Save and Update"

    ''' <summary>
    ''' Writes the edited activity line back to the BudgetActivity row keyed by Session("BAID"). The
    ''' custom fields are checked first against the types held in ViewState. If that check fails,
    ''' the method leaves without writing anything.
    ''' </summary>
    Private Sub fp_UpdateBudgetActivity()
        If Not gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Me.Page, False) Then
            Exit Sub
        End If
        ' The value returned by gf_IsGuidMalformed is what the WHERE clause below matches on. If
        ' Session("BAID") is missing, that call is skipped.
        Dim fs_guid As String = ""
        If Session("BAID") IsNot Nothing Then
            fs_guid = gf_IsGuidMalformed(Session("BAID"))
        End If
        ' Blank tax boxes are set to 0 in the text box itself. The SQL then always receives a
        ' number, and the form shows 0 after the postback.
        If txtTax1.Text = "" Then
            txtTax1.Text = 0
        End If
        If txtTax2.Text = "" Then
            txtTax2.Text = 0
        End If
        If txtTax3.Text = "" Then
            txtTax3.Text = 0
        End If
        ' At least one of ActivityID or activity group must be given. VB's And evaluates both
        ' sides. When both are empty, a modal alert is registered and no update runs.
        If txtact.Text.Trim = "" And ddAGID.SelectedValue = "" Then
            Dim stype As String = "You must enter a value for either " & Session("Activity_CustomLabel") & "ID or " & Session("Activity_CustomLabel") & " GroupID"
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & stype & "'); </script>")
            Exit Sub
        End If

        ' The LastUpdated literal takes the current UTC time. It is quoted for SQL and wrapped in
        ' # date delimiters for every other provider.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            fs_LastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
        Else
            fs_LastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If
        ' The two statements differ over PercentComplete. A blank txtDone leaves that column out
        ' of the SET, so the stored value is kept. Text values have apostrophes doubled, so
        ' O'Brien is sent as O''Brien and stored as O'Brien. Other1 to Other3 have apostrophes
        ' removed instead, so it's is stored as its. Blank hours, rate and cost rate become 0
        ' before the decimal conversion.
        If txtDone.Text.Trim = "" Then
            'doing this because while update it shows error for DB2
            fs_SQL = "UPDATE BudgetActivity SET EmployeeID='" & txtEmp.Text.Trim.Replace("'", "''") & "',EGID ='" & ddEmpGroupId.SelectedValue.Replace("'", "''") & "',ActivityID='" & txtact.Text.Replace("'", "''") & "',AGID='" & ddAGID.SelectedValue.Replace("'", "''") & "',BADescription='" & txtDesc.Text.Replace("'", "''") & "',BAHours=" & gf_ConvertNumToUSDecimal(IIf(txtHrs.Text.Trim = "", 0, txtHrs.Text)) & ",BARate=" & gf_ConvertNumToUSDecimal(IIf(txtRate.Text.Trim = "", 0, txtRate.Text)) & ",BACostRate=" & gf_ConvertNumToUSDecimal(IIf(TxtCostRate.Text.Trim = "", 0, TxtCostRate.Text)) & ",BATax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & ",BATax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & ",BATax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & ",Other1='" & TxtOther1.Text.Replace("'", "") & "',Other2='" & TxtOther2.Text.Replace("'", "") & "',Other3='" & TxtOther3.Text.Replace("'", "") & "',BAMemo='" & gf_CleanString(txtBudget_ItemMemo.Text.Trim) & "',LastUpdated=" & fs_LastUpdated & " where BAID ="
        Else
            ' This branch runs only when txtDone is not blank after trimming, so its IIf fallback
            ' for PercentComplete never applies. Unlike the other branch, txtHrs is passed to the
            ' conversion as typed, with no blank-to-0 default.
            fs_SQL = "UPDATE BudgetActivity Set EmployeeID='" & txtEmp.Text.Trim.Replace("'", "''") & "',EGID ='" & ddEmpGroupId.SelectedValue.Replace("'", "''") & "',ActivityID='" & txtact.Text.Replace("'", "''") & "',AGID='" & ddAGID.SelectedValue.Replace("'", "''") & "',BADescription='" & txtDesc.Text.Replace("'", "''") & "',BAHours=" & gf_ConvertNumToUSDecimal(txtHrs.Text) & ",BARate=" & gf_ConvertNumToUSDecimal(IIf(txtRate.Text.Trim = "", 0, txtRate.Text)) & ",BACostRate=" & gf_ConvertNumToUSDecimal(IIf(TxtCostRate.Text.Trim = "", 0, TxtCostRate.Text)) & ",BATax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & ",BATax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & ",BATax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & ",PercentComplete=" & gf_ConvertNumToUSDecimal(IIf(txtDone.Text.Trim = "", 0, txtDone.Text)) & ",Other1='" & TxtOther1.Text.Replace("'", "") & "',Other2='" & TxtOther2.Text.Replace("'", "") & "',Other3='" & TxtOther3.Text.Replace("'", "") & "',BAMemo='" & gf_CleanString(txtBudget_ItemMemo.Text.Trim) & "',LastUpdated=" & fs_LastUpdated & " where BAID ="
        End If
        ' The GUID literal syntax depends on the provider. A value g becomes " where BAID = {guid
        ' {g}};" for JET and " where BAID = '{g}';" otherwise.
        If UCase(Session("gs_DataProvider").ToString()) = "JET" Then
            fs_SQL &= " {guid {" & fs_guid & "}};"
        Else
            fs_SQL &= " '{" & fs_guid & "}';"
        End If

        ' fs_SQL and fs_LastUpdated are not declared locally, so every method here shares them.
        ' There is no Try here, so a failure goes to the caller, unlike in
        ' fp_UpdateExistingBudget.
        gf_ExecuteQuery(Session("cnGlobal"), fs_SQL)
    End Sub

    ''' <summary>
    ''' This is the expense counterpart of fp_UpdateBudgetActivity. It writes the BudgetExpense row
    ''' keyed by Session("BEID"), validated against the expense field types. Here the ID/group check
    ''' runs before the blank numbers are set to 0.
    ''' </summary>
    Private Sub fp_UpdateBudgetExpense()
        If Not gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Me.Page, False) Then
            Exit Sub
        End If
        Dim fs_guid As String = ""
        If Session("BEID") IsNot Nothing Then
            fs_guid = gf_IsGuidMalformed(Session("BEID"))
        End If

        If txtExp.Text.Trim = "" And ddXGID.SelectedValue = "" Then
            Dim stype As String = "You must enter a value for either " & Session("EC_CustomLabel") & "ID or " & Session("EC_CustomLabel") & " GroupID"
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & stype & "'); </script>")
            Exit Sub
        End If
        ' Units, cost and markup are set to 0 in the boxes when blank, because the statements
        ' below pass them to the decimal conversion with no fallback of their own.
        If txtUnit.Text = "" Then
            txtUnit.Text = 0
        End If
        If txtCost.Text = "" Then
            txtCost.Text = 0
        End If
        If txtMU.Text = "" Then
            txtMU.Text = 0
        End If
        If txtTax1.Text = "" Then
            txtTax1.Text = 0
        End If
        If txtTax2.Text = "" Then
            txtTax2.Text = 0
        End If
        If txtTax3.Text = "" Then
            txtTax3.Text = 0
        End If


        If UCase(Session("gs_DataProvider")) = "SQL" Then
            fs_LastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
        Else
            fs_LastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If
        ' As with activities, a blank txtDone omits PercentComplete from the SET. When txtDone has
        ' text, it is converted as typed.
        If txtDone.Text.Trim = "" Then
            'doing this because while update it shows error for DB2
            fs_SQL = "UPDATE BudgetExpense SET EmployeeID='" & txtEmp.Text.Replace("'", "''") & "', EGID ='" & ddEmpGroupId.SelectedValue.Replace("'", "''") & "',ExpID='" & txtExp.Text.Trim.Replace("'", "''") & "',XGID='" & ddXGID.SelectedValue.Replace("'", "''") & "',BEDescription='" & txtDesc.Text.Replace("'", "''") & "',BEUnits=" & gf_ConvertNumToUSDecimal(txtUnit.Text) & ",BEAmt=" & gf_ConvertNumToUSDecimal(txtCost.Text) & ",BEMarkup=" & gf_ConvertNumToUSDecimal(txtMU.Text) & ",BETax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & ",BETax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & ",BETax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & ",Other1='" & TxtOther1.Text.Replace("'", "") & "',Other2='" & TxtOther2.Text.Replace("'", "") & "',Other3='" & TxtOther3.Text.Replace("'", "") & "',BEMemo='" & gf_CleanString(txtBudget_ItemMemo.Text.Trim) & "',LastUpdated=" & fs_LastUpdated & " where BEID ="
        Else
            fs_SQL = "UPDATE BudgetExpense SET EmployeeID='" & txtEmp.Text.Replace("'", "''") & "', EGID ='" & ddEmpGroupId.SelectedValue.Replace("'", "''") & "',ExpID='" & txtExp.Text.Trim.Replace("'", "''") & "',XGID='" & ddXGID.SelectedValue.Replace("'", "''") & "',BEDescription='" & txtDesc.Text.Replace("'", "''") & "',BEUnits=" & gf_ConvertNumToUSDecimal(txtUnit.Text) & ",BEAmt=" & gf_ConvertNumToUSDecimal(txtCost.Text) & ",BEMarkup=" & gf_ConvertNumToUSDecimal(txtMU.Text) & ",BETax1_Rate=" & gf_ConvertNumToUSDecimal(txtTax1.Text) & ",BETax2_Rate=" & gf_ConvertNumToUSDecimal(txtTax2.Text) & ",BETax3_Rate=" & gf_ConvertNumToUSDecimal(txtTax3.Text) & ",Other1='" & TxtOther1.Text.Replace("'", "") & "',Other2='" & TxtOther2.Text.Replace("'", "") & "',Other3='" & TxtOther3.Text.Replace("'", "") & "', PercentComplete=" & gf_ConvertNumToUSDecimal(txtDone.Text) & ",BEMemo='" & gf_CleanString(txtBudget_ItemMemo.Text.Trim) & "',LastUpdated=" & fs_LastUpdated & " where BEID ="
        End If
        ' This uses the same provider-dependent GUID literal as the activity update.
        If UCase(Session("gs_DataProvider").ToString()) = "JET" Then
            fs_SQL &= " {guid {" & fs_guid & "}};"
        Else
            fs_SQL &= " '{" & fs_guid & "}';"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), fs_SQL)
    End Sub
    ''' <summary>
    ''' Updates the budget header row chosen in ddBudgetId. When approval is checked, IsLocked is
    ''' stored as -1, the VB value of True. Otherwise it is 0.
    ''' </summary>
    Private Sub fp_UpdateExistingBudget()
        Dim fl_locked As Int16
        If chkApprove.Checked = True Then
            fl_locked = -1
        Else
            fl_locked = 0
        End If
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            fs_LastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
        Else
            fs_LastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If
        ' Both branches build the same text. Only the LastUpdated literal, chosen above, differs
        ' by provider.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            fs_SQL = "UPDATE Budget " & "SET BudgetGroupDesc='" & txtBudgetDesc.Text.Replace("'", "''") & "',EmployeeID ='" & txtCreatedby.Text.Trim.Replace("'", "''") & "',Status='" & ddStatus.SelectedValue.Replace("'", "''") & "',FSID='" & ddSFS.SelectedValue.Replace("'", "''") & "',FSExpID='" & ddEFS.SelectedValue.Replace("'", "''") & "',IsLocked =" & fl_locked & ",BudgetMiscAmt =" & gf_ConvertNumToUSDecimal(txtMiscAmt.Text.Trim) & ",LastUpdated=" & fs_LastUpdated & " WHERE BudgetID ='" & ddBudgetId.SelectedValue.Replace("'", "''") & "'"
        Else
            fs_SQL = "UPDATE Budget " & "SET BudgetGroupDesc='" & txtBudgetDesc.Text.Replace("'", "''") & "',EmployeeID ='" & txtCreatedby.Text.Trim.Replace("'", "''") & "',Status='" & ddStatus.SelectedValue.Replace("'", "''") & "',FSID='" & ddSFS.SelectedValue.Replace("'", "''") & "',FSExpID='" & ddEFS.SelectedValue.Replace("'", "''") & "',IsLocked =" & fl_locked & ",BudgetMiscAmt =" & gf_ConvertNumToUSDecimal(txtMiscAmt.Text.Trim) & ",LastUpdated=" & fs_LastUpdated & " WHERE BudgetID ='" & ddBudgetId.SelectedValue.Replace("'", "''") & "'"
        End If
        ' Errors from the update go to gp_ExceptionHandler and are not rethrown.
        Try
            gf_ExecuteQuery(Session("cnGlobal"), fs_SQL)
        Catch OleDbErr As Exception
            gp_ExceptionHandler(OleDbErr, False, "")
        End Try
    End Sub
#End Region
#Region "New Activity"


    ''' <summary>
    ''' Prepares the form for a new activity line. Fields are cleared only when no mode is set, so
    ''' coming from "New Expense" keeps values such as the employee and description.
    ''' </summary>
    Private Sub fp_AddActivity()
        If Session("BudgetMode") = "" Then


            txtEmp.Text = ""
            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""
            txtTax1.Text = ""
            txtTax2.Text = ""
            txtTax3.Text = ""
            ddEmpGroupId.SelectedValue = ""
            txtact.Text = ""
            ddAGID.SelectedValue = ""
            txtDesc.Text = ""
            txtHrs.Text = ""
            txtRate.Text = ""
            TxtCostRate.Text = ""
            txtDone.Text = ""
            txtBudget_ItemMemo.Text = ""
        End If
        ' When the page was opened with ProjectToBudget=true, the button states are left as they
        ' are. Otherwise Service is disabled and Expense is enabled, so the user can switch to an
        ' expense line.
        If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" Then
        Else

            btnService.Enabled = False
            btnExpense.Enabled = True
        End If
        gridService.Visible = True
        GridExpense.Visible = False
        lnkCancel.Enabled = True
        ' lnkSave_Click later turns this mode into "Edit Activity".
        Session("BudgetMode") = "New Activity"
        HideShowCombos()
        ' Save follows the AllowUpdate_Budget permission. It is then forced off when the budget is
        ' approved and the user lacks AllowUpdateApproved_Budget.
        lnkSave.Enabled = Session("AllowUpdate_Budget")
        If Session("chkApproveChkd") = True And Session("AllowUpdateApproved_Budget") = False Then
            lnkSave.Enabled = False
        End If
        fp_ShowHideControls()
        fp_FillServiceGrid()
    End Sub
#End Region
#Region "New Expense"


    ''' <summary>
    ''' Mirrors fp_AddActivity for expense lines. It also clears txtact, even though the expense
    ''' statements never read it.
    ''' </summary>
    Private Sub fp_AddExpense()
        If Session("BudgetMode") = "" Then
            txtEmp.Text = ""
            ddEmpGroupId.SelectedValue = ""
            txtExp.Text = ""
            txtact.Text = ""
            ddXGID.SelectedValue = ""
            txtDesc.Text = ""
            txtUnit.Text = ""
            txtCost.Text = ""
            txtMU.Text = ""
            txtTax1.Text = ""
            txtTax2.Text = ""
            txtTax3.Text = ""
            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""
            txtBudget_ItemMemo.Text = ""
        End If

        ' With ProjectToBudget=true the buttons are untouched. Otherwise Service is enabled and
        ' Expense is disabled.
        If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" Then
        Else
            btnService.Enabled = True
            btnExpense.Enabled = False
        End If


        ' Only the expense grid is shown, and it is filled at the end, after the controls are
        ' shown or hidden.
        gridService.Visible = False
        GridExpense.Visible = True
        lnkCancel.Enabled = True
        Session("BudgetMode") = "New Expense"
        HideShowCombos()
        lnkSave.Enabled = Session("AllowUpdate_Budget")
        If Session("chkApproveChkd") = True And Session("AllowUpdateApproved_Budget") = False Then
            lnkSave.Enabled = False
        End If
        fp_ShowHideControls()
        fp_FillExpenseGrid()
    End Sub
#End Region

#Region "Saving"
    'save on add and update clicks
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        ' fp_SaveActivityExpense does the write. In ProjectToBudget mode with pType=Main, the
        ' budget for budProjectID is reloaded and its dropdowns are disabled, with True passed for
        ' activity lines.
        fp_SaveActivityExpense()

        If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" Then
            If Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then
                fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString, "", "")
                If Session("BudgetMode") = "New Activity" Then
                    fp_disableDDsforMain(True)
                Else
                    fp_disableDDsforMain(False)
                End If
            End If
        End If
        ' After a save, both add buttons are available, Save is off, and Update follows the
        ' permission.
        btnExpense.Enabled = True
        btnService.Enabled = True
        lnkSave.Enabled = False
        lnkUpdate.Enabled = Session("AllowUpdate_Budget")
        ' Any mode other than "New Activity" becomes "Edit Expense". For example, "New Expense"
        ' becomes "Edit Expense".
        If Session("BudgetMode") = "New Activity" Then
            Session("BudgetMode") = "Edit Activity"
        Else
            Session("BudgetMode") = "Edit Expense"
        End If
    End Sub
#End Region

End Class
