Imports System.Data.OleDb

' The expense codes list and form (ExpenseCode/ExpenseCode.aspx; the menu's Expense entry, and
' Find's links with ?ExpenseID=), after its sibling ActivityCodes: the Expense table's codes in a
' grid, New/Save, Update and Delete of a code with the columns that the time, expense, fee
' schedule and purchase pages read (ExpID is Code:Sub), and the batch change of the codes picked
' in the grid (ExpenseCodesBatchChange.aspx?EIDs=), which reads the expense rights and tax
' captions this page leaves in the session.
Partial Public Class ExpenseCode_ExpenseCode
    Inherits BasePage

    ''' <summary>
    ''' Each request first checks that the session is live and that the user has the expense codes
    ''' right; Response.End stops the page on either failure, so nothing below runs. On first load
    ''' the order matters: the expense rights are put in the session before the controls read them,
    ''' and the lists are filled before the form picks their items.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Session("ID") = Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_EC") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Page.Title = CStr(Session("EC_CustomLabel"))
        gp_AddGlobalClientVar(Me.Page)
        If Not Page.IsPostBack Then
            ' Loads the AllowUpdate_Exp, AllowAddNew_Exp, AllowDelete_Exp and cost rights into the
            ' session. fp_setControlAttributes, fp_NewExpense and the grid's row binding read them
            ' there.
            gp_GetExpenseSecurity(CStr(Session("gs_UserID")), Me)
            fp_GetExpenseCustomLabels()
            fp_setControlAttributes()
            ' Must run before fp_NewExpense and fp_ShowExpense. Their SelectedIndex 0 relies on
            ' the blank item inserted here, and gf_HandleMissingComboItem needs the items present.
            fp_FillCombos()
            fp_BindGrid()
            fp_NewExpense()
            ' Find opens the code it found in the form.
            If Request.QueryString("ExpenseID") & "" <> "" Then fp_ShowExpense(Request.QueryString("ExpenseID"))
        End If
    End Sub

    ' The tax captions of the expense codes (the batch change shows them too).
    Private Sub fp_GetExpenseCustomLabels()
        Session("EC_CustomLabel_1") = gf_GetSingleCustomLabelSetting("Expense Code", "Tax1", "cFieldCaption", "Tax1")
        Session("EC_CustomLabel_2") = gf_GetSingleCustomLabelSetting("Expense Code", "Tax2", "cFieldCaption", "Tax2")
        Session("EC_CustomLabel_3") = gf_GetSingleCustomLabelSetting("Expense Code", "Tax3", "cFieldCaption", "Tax3")
        ' The captions keep their session copies, so the batch change window shows the same tax
        ' names as this form.
        lbtax1.Text = Session("EC_CustomLabel_1") & ":"
        lbtax2.Text = Session("EC_CustomLabel_2") & ":"
        lbtax3.Text = Session("EC_CustomLabel_3") & ":"
        lnkChange.Text = Session("EC_CustomLabel") & " Change"
    End Sub

    Private Sub fp_setControlAttributes()
        ' The batch change takes the IDs of the rows picked in the grid (hidSelectedRow).
        lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../ExpenseCode/ExpenseCodesBatchChange.aspx?EIDs=' + document.getElementById('hidSelectedRow').value,'ExpenseCodesBatchChange',550,330,0); return false;")
        lnkChange.Enabled = CBool(Session("AllowUpdate_Exp"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Exp"))
        ' Without the cost right both boxes are disabled, and fp_FillRow then leaves ExpCost and
        ' ExpMarkup untouched. A disabled box cannot overwrite stored values.
        txtexpcost.Enabled = CBool(Session("AllowAccessToCostRateMarkup_Exp"))
        txtexpmarkup.Enabled = CBool(Session("AllowAccessToCostRateMarkup_Exp"))
    End Sub

    Private Sub fp_FillCombos()
        ' Both account lists bind the same query, with AccountID as the value and the name as the
        ' text.
        Dim ls_SQL As String = "SELECT AccountID AS ID, AccountName AS ActName FROM AccountList ORDER BY AccountName;"
        For Each ldd As DropDownList In {DDIncAccntID, DDExpnseAccntID}
            ldd.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 10, CInt(Session("MaximumRecords")), True)
            ldd.DataValueField = "ID"
            ldd.DataTextField = "ActName"
            ldd.DataBind()
            ' The blank item at index 0 means no account. With it selected, fp_FillRow writes an
            ' empty account ID.
            ldd.Items.Insert(0, "")
        Next
        gp_FillClassList(ddClass)
    End Sub

    Private Sub fp_BindGrid()
        ' Rebound after every save, update and delete, so the grid shows the table as it now
        ' stands.
        gridExpense.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Expense ORDER BY ExpID;", 0, 10, CInt(Session("MaximumRecords")), True)
        gridExpense.DataBind()
    End Sub

    Private Sub gridExpense_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        ' Header, footer and other rows have no delete button or data row, so only data rows are
        ' wired.
        If e.Item.ItemType <> ListItemType.Item And e.Item.ItemType <> ListItemType.AlternatingItem Then Exit Sub
        Dim lnkDelete As LinkButton = CType(e.Item.FindControl("imgDeleteButton"), LinkButton)
        ' A click picks the row for the batch change.
        e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & lnkDelete.ClientID & "','" & Uri.EscapeDataString(CType(e.Item.DataItem, DataRowView)("ExpID") & "") & "',event,false);")
        lnkDelete.Enabled = CBool(Session("AllowDelete_Exp"))
        ' If the user cancels the confirm, the script returns false and the delete postback never
        ' happens.
        lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
    End Sub

    Private Sub gridExpense_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridExpense.ItemCommand
        ' The row's command argument is taken as its ExpID for both commands.
        Dim ls_ExpID As String = CStr(e.CommandArgument)
        If e.CommandName = "SelectRow" Then
            fp_ShowExpense(ls_ExpID)
        ElseIf e.CommandName = "DeleteRow" Then
            fp_DelRecord(ls_ExpID)
        End If
    End Sub

    ' The code's row, through an adapter whose command builder writes it back.
    Private Function ff_ExpenseAdapter(ByVal psExpID As String, ByVal pdt As DataTable) As OleDbDataAdapter
        ' OleDb parameters are positional, so the ? is filled by the first parameter added; its
        ' name is not used.
        Dim lda As New OleDbDataAdapter("SELECT * FROM Expense WHERE ExpID = ?;", CType(Session("cnGlobal"), OleDbConnection))
        lda.SelectCommand.Parameters.AddWithValue("@ExpID", psExpID)
        ' The builder is never read again, but creating it attaches it to the adapter. That lets
        ' lda.Update generate the insert and update commands from this select.
        Dim lcb As New OleDbCommandBuilder(lda)
        lda.Fill(pdt)
        ' The adapter is returned with the filled table, so the caller edits that table and writes
        ' it back through the same adapter.
        Return lda
    End Function

    Private Sub fp_NewExpense()
        ' Clearing the stored ID makes fp_UpdateRecord exit, so Update cannot write to the code
        ' that was last shown.
        ViewState("ExpID") = Nothing
        lblSelectedExpense.Text = ""
        txtexpcode.Enabled = True
        txtexpsub.Enabled = True
        For Each ltxt As TextBox In {txtexpcode, txtexpsub, txtexpdesc, TxtOther1, TxtOther2, TxtOther3, txtexpmemo}
            ltxt.Text = ""
        Next
        ' New codes start with the company's tax rates.
        txtexprat1.Text = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX1AMT", "0", False, "")
        txtexprat2.Text = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX2AMT", "0", False, "")
        txtexprat3.Text = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX3AMT", "0", False, "")
        txtexpcost.Text = "0"
        txtexpmarkup.Text = "0"
        txtPurchaseTax.Text = "0"
        chkBillable.Checked = True
        chkReimbursable.Checked = False
        chkinactive.Checked = False
        ddExpType.SelectedIndex = 0
        DDIncAccntID.SelectedIndex = 0
        DDExpnseAccntID.SelectedIndex = 0
        ddClass.SelectedIndex = 0
        ' Only Save can be used on a blank form, and only with the add right.
        lnkSave.Enabled = CBool(Session("AllowAddNew_Exp"))
        lnkUpdate.Enabled = False
    End Sub

    Private Sub fp_ShowExpense(ByVal psExpID As String)
        Dim ldt As New DataTable
        ff_ExpenseAdapter(psExpID, ldt)
        ' An ID that no longer exists, for example a stale Find link, leaves the form as it was.
        If ldt.Rows.Count = 0 Then Exit Sub
        Dim lrw As DataRow = ldt.Rows(0)
        ' The ID kept here is the row that Update writes back to.
        ViewState("ExpID") = lrw("ExpID") & ""
        lblSelectedExpense.Text = lrw("ExpID") & " - " & lrw("ExpDescription")
        txtexpcode.Text = lrw("ExpCode") & ""
        txtexpsub.Text = lrw("ExpSub") & ""
        txtexpdesc.Text = lrw("ExpDescription") & ""
        txtexpcost.Text = lrw("ExpCost") & ""
        txtexpmarkup.Text = lrw("ExpMarkup") & ""
        txtexprat1.Text = lrw("Tax1_Rate") & ""
        txtexprat2.Text = lrw("Tax2_Rate") & ""
        txtexprat3.Text = lrw("Tax3_Rate") & ""
        txtPurchaseTax.Text = lrw("PurchaseTaxRate") & ""
        ' A NULL flag reads as unchecked. Stored flags are -1 or 0 (see fp_FillRow), and CBool
        ' turns -1 into True.
        chkBillable.Checked = Not IsDBNull(lrw("ExpBillable")) AndAlso CBool(lrw("ExpBillable"))
        chkReimbursable.Checked = Not IsDBNull(lrw("Reimbursable")) AndAlso CBool(lrw("Reimbursable"))
        chkinactive.Checked = Not IsDBNull(lrw("IsInActive")) AndAlso CBool(lrw("IsInActive"))
        ' The stored number is used directly as the list index, so the order of ddExpType's items
        ' must match the stored type numbers.
        ddExpType.SelectedIndex = If(IsDBNull(lrw("ExpType")), 0, CInt(lrw("ExpType")))
        gf_HandleMissingComboItem(DDIncAccntID, lrw("IncomeAccountID") & "")
        gf_HandleMissingComboItem(DDExpnseAccntID, lrw("ExpenseAccountID") & "")
        ' ClassID is a Guid, so its text form is matched against the class list; no class selects
        ' the blank first item.
        If lrw("ClassID") & "" <> "" Then gf_HandleMissingComboItem(ddClass, lrw("ClassID").ToString) Else ddClass.SelectedIndex = 0
        TxtOther1.Text = lrw("Other1") & ""
        TxtOther2.Text = lrw("Other2") & ""
        TxtOther3.Text = lrw("Other3") & ""
        ' The memo is shown as plain text and saved back as plain text by fp_FillRow.
        txtexpmemo.Text = CRTF2Text(lrw("Exp_Memo") & "")
        ' The ID (Code:Sub) is the key an update keeps.
        txtexpcode.Enabled = False
        txtexpsub.Enabled = False
        lnkSave.Enabled = False
        lnkUpdate.Enabled = CBool(Session("AllowUpdate_Exp"))
    End Sub

    ' The form's values into the code's row.
    Private Sub fp_FillRow(ByVal prw As DataRow)
        ' Shared by Save and Update. ExpID, ExpCode and ExpSub are not written here, so an update
        ' never changes the key.
        prw("ExpDescription") = txtexpdesc.Text.Trim
        If CBool(Session("AllowAccessToCostRateMarkup_Exp")) Then
            ' Val reads the leading number with "." as the decimal point in any culture. For
            ' example, "12.5x" gives 12.5 and an empty box gives 0.
            prw("ExpCost") = Val(txtexpcost.Text)
            prw("ExpMarkup") = Val(txtexpmarkup.Text)
        End If
        prw("Tax1_Rate") = Val(txtexprat1.Text)
        prw("Tax2_Rate") = Val(txtexprat2.Text)
        prw("Tax3_Rate") = Val(txtexprat3.Text)
        prw("PurchaseTaxRate") = Val(txtPurchaseTax.Text)
        ' Flags are stored as -1 for true and 0 for false.
        prw("ExpBillable") = If(chkBillable.Checked, -1, 0)
        prw("Reimbursable") = If(chkReimbursable.Checked, -1, 0)
        prw("IsInActive") = If(chkinactive.Checked, -1, 0)
        ' Type 1 is a product.
        prw("ExpType") = ddExpType.SelectedIndex
        ' IsProduct is derived from the type on every write, so the two columns stay in step.
        prw("IsProduct") = If(ddExpType.SelectedIndex = 1, -1, 0)
        prw("IncomeAccountID") = DDIncAccntID.SelectedValue
        prw("ExpenseAccountID") = DDExpnseAccntID.SelectedValue
        ' A class value that is not a valid Guid throws here; the Try in the caller reports it.
        If ddClass.SelectedValue <> "" Then prw("ClassID") = New Guid(ddClass.SelectedValue) Else prw("ClassID") = DBNull.Value
        prw("Other1") = TxtOther1.Text.Trim
        prw("Other2") = TxtOther2.Text.Trim
        prw("Other3") = TxtOther3.Text.Trim
        prw("Exp_Memo") = txtexpmemo.Text.Trim
        ' The server's local clock converted to UTC.
        prw("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
    End Sub

    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        ' Only the code and description are required. An empty sub still makes an ID, for example
        ' "TRAVEL" and "" give "TRAVEL:".
        If txtexpcode.Text.Trim = "" Or txtexpdesc.Text.Trim = "" Then
            Alert.Show(Session("EC_CustomLabel") & " Code and Description are required fields.", "", False, "", Page.Title)
            Return False
        End If
        Return True
    End Function

    Private Sub fp_saveRecord()
        If Not ff_GeneralRequiredFieldsExists() Then Exit Sub
        ' The trimmed code and sub joined by a colon, for example TRAVEL and AIR give TRAVEL:AIR.
        Dim ls_ExpID As String = txtexpcode.Text.Trim & ":" & txtexpsub.Text.Trim
        If CInt(fp_RunWithParameters(True, Nothing, "SELECT COUNT(*) FROM Expense WHERE ExpID = ?;", ls_ExpID)) > 0 Then
            Alert.Show(Session("EC_CustomLabel") & " ID already exists.", "", False, "", Page.Title)
            Exit Sub
        End If
        Try
            Dim ldt As New DataTable
            ' The ID does not exist yet, so the fill returns an empty table with the Expense
            ' columns. The new row is built on that schema.
            Dim lda As OleDbDataAdapter = ff_ExpenseAdapter(ls_ExpID, ldt)
            Dim lrw As DataRow = ldt.NewRow
            lrw("ExpID") = ls_ExpID
            lrw("ExpCode") = txtexpcode.Text.Trim
            lrw("ExpSub") = txtexpsub.Text.Trim
            lrw("DefaultGroupID") = "ALL"
            fp_FillRow(lrw)
            ldt.Rows.Add(lrw)
            ' Inserts the one new row through the builder's generated insert command.
            lda.Update(ldt)
            ' The code joins the expense groups that include all codes.
            gp_UpdateGroupTables(Session("cnGlobal"), ls_ExpID, "Expense", Session("gs_DataProvider"), "")
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "New", ls_ExpID)
            fp_BindGrid()
            ' Reloads the saved row, which switches the form to update mode with the key locked.
            fp_ShowExpense(ls_ExpID)
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCode_ExpenseCode), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub fp_UpdateRecord()
        ' Update only applies after a code has been shown; a blank form has no stored ID.
        If ViewState("ExpID") & "" = "" Then Exit Sub
        If Not ff_GeneralRequiredFieldsExists() Then Exit Sub
        Try
            Dim ldt As New DataTable
            Dim lda As OleDbDataAdapter = ff_ExpenseAdapter(CStr(ViewState("ExpID")), ldt)
            ' If the row was deleted since it was shown, nothing is written and no message
            ' appears.
            If ldt.Rows.Count = 0 Then Exit Sub
            fp_FillRow(ldt.Rows(0))
            lda.Update(ldt)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Modify", CStr(ViewState("ExpID")))
            fp_BindGrid()
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCode_ExpenseCode), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub fp_DelRecord(ByVal psExpID As String)
        ' A code used in the expense log stays: it can be marked inactive instead.
        If CInt(fp_RunWithParameters(True, Nothing, "SELECT COUNT(*) FROM ExpenseLog WHERE ExpID = ?;", psExpID)) > 0 Then
            Alert.Show("You have used this " & Session("EC_CustomLabel") & " in " & Session("ELCustomLabel") & ". You cannot delete it. We recommend marking it as inactive.", "", False, "", Page.Title)
            Exit Sub
        End If
        ' A return of 0 is taken as success; only then are the ID history and the event log
        ' written.
        If gf_DeleteRecord(psExpID, "ExpID", "Expense", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection)) = 0 Then
            gp_ChangeIDHistoryAddRecord(1, "Expense", psExpID, psExpID, Session("gs_UserID").ToString)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Delete", psExpID)
        End If
        ' The grid and form reset whether or not the delete took place.
        fp_BindGrid()
        fp_NewExpense()
    End Sub

    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewExpense()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveRecord()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateRecord()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.MaintainScrollPositionOnPostBack = False
        ' Leaving is done by client script, registered to run when the page renders after this
        ' postback.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCode_ExpenseCode), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

End Class
