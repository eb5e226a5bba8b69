Option Explicit On
Imports System.data.SqlClient
Imports System.Text

''' <summary>
''' Lets a user apply one set of field changes to several expense records at once. On the first
''' request, Page_Load sets the custom labels, attaches client-side handlers, fills the account and
''' class lists, and stores the selected expense IDs from the query string in ViewState so they
''' survive postbacks. When Save is clicked, fp_ApplyBatchChange loads those expense rows and
''' overwrites only the fields whose checkbox is ticked. It then writes the rows back through a
''' command builder. Cost and markup are changed only when the session permission flag allows it,
''' and PreRender disables their text boxes under the same flag.
''' </summary>
Public Class ExpenseCodesBatchChange
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'If session variable is not set, then this window is opened from outside the application
        'so redirect to the login page after clearing the client script of any countdown ticks

        If Session("ID") <> Me.Session.SessionID Then
            ' A request whose session ID does not match the stored one gets the expiry message,
            ' and Response.End stops the page before any later code runs.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Me.Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' This is reloaded on every request, including postbacks, so client scripts always see the
        ' session's decimal-place setting.
        txtDecPlaces.Value = CStr(Session("No_Decimals"))
        gp_AddGlobalClientVar(Me.Page)
        If Not IsPostBack Then
            fp_ApplyCustomLabels()
            fp_ControlAttributes()
            fp_FillAccountCombos()
            ' The IDs arrive as one query-string value split on character code 254. A value that
            ' starts with the separator, such as sep+A+sep+B, yields "", A and B. The apply loop
            ' reads from index 1, so it uses only A and B.
            Me.ViewState("SelectedExpenseIDs") = Request.QueryString("EIDs").Split(Chr(254))
        End If

    End Sub

    Private Sub fp_ApplyCustomLabels()
        'Change the Page Title,Labels on the screen getting the Custom Labels from the DB
        Me.Page.Title = CStr(Session("EC_CustomLabel") & " Batch Change")
        lblChangeExpense.Text = CStr("Change " & Session("EC_CustomLabel") & "(s):")
        ' The three tax checkboxes take their captions from session custom labels, so they match
        ' the labels used elsewhere in the session.
        cHkTax1.Text = CStr(Session("EC_CustomLabel_1"))
        chkTax2.Text = CStr(Session("EC_CustomLabel_2"))
        ChkTax3.Text = CStr(Session("EC_CustomLabel_3"))
    End Sub

    Private Sub fp_FillAccountCombos()
        gp_FillClassList(ddClassChangeExp, False)
        ' Selects the first class entry so the class list never starts with no selection.
        ddClassChangeExp.SelectedIndex = 0
        Dim ls_SQL As String = ""
        ls_SQL = "SELECT AccountList.AccountID as ID, AccountList.AccountName AS ActName, AccountTypeList.AccountTypeName AS ActType "
        ls_SQL = ls_SQL & "FROM AccountTypeList INNER JOIN AccountList ON AccountTypeList.AccountTypeID = AccountList.AccountTypeID "
        ls_SQL = ls_SQL & "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"
        Dim dt_Accounts As DataTable
        Dim dr As DataRow = Nothing
        Try

            dt_Accounts = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session("MaximumRecords")), True)
            cmbChangeIncAccID.DataSource = dt_Accounts
            cmbChangeIncAccID.DataTextField = "ActName"
            cmbChangeIncAccID.DataValueField = "ID"
            dr = dt_Accounts.NewRow()
            ' A blank row goes in at position 0 before the first bind, so both account lists open
            ' with an empty choice. The expense list binds the same table afterwards, so it gets
            ' the blank row as well.
            dt_Accounts.Rows.InsertAt(dr, 0)
            cmbChangeIncAccID.DataBind()

            'now write the expense account list
            cmbChangeExpAccID.DataSource = dt_Accounts
            cmbChangeExpAccID.DataTextField = "ActName"
            cmbChangeExpAccID.DataValueField = "ID"
            cmbChangeExpAccID.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, String.Empty)
            ' Errors are logged without rethrowing, and the user sees an alert. The page stays
            ' open with whatever lists were bound.
            Alert.Show("An Unknown Error Occurred while loading the account list.Please Contact Technical Support for Assistance", "", False, "", Me.Page.Title)
        Finally
            dt_Accounts = Nothing
        End Try

    End Sub

    Private Sub fp_ApplyBatchChange()
        '*************************************************************
        'Procedure:      fp_ApplyBatchChange()
        'Date Created:  1/30/06
        '*************************************************************
        Dim ls_SQL As String = String.Empty
        Dim da_UpdateChanges As OleDbDataAdapter = Nothing
        Dim li_RowCount As Short
        Dim slSQL As New StringBuilder
        Dim dt_Expenses As New DataTable
        Dim lo_Command As OleDbCommandBuilder
        li_RowCount = 0
        Try
            slSQL.Append("SELECT Expense.* FROM Expense WHERE ExpID IN(")
            If Not ViewState("SelectedExpenseIDs") Is Nothing Then
                ' Each ID from index 1 on is URL-decoded, has its single quotes doubled and is
                ' quoted. Each one is followed by a comma, which the next step removes. For IDs A
                ' and B this gives IN('A','B').
                For li_RowCount = 1 To CType(ViewState("SelectedExpenseIDs"), Array).Length - 1
                    slSQL.Append("'" & Server.UrlDecode(ViewState("SelectedExpenseIDs")(li_RowCount)).ToString.Replace("'", "''") & "',")
                Next
                ' Drops the last trailing comma and closes the IN list. If ViewState holds no IDs,
                ' ls_SQL stays empty, and the failure that follows is handled by the outer Catch.
                ls_SQL = slSQL.ToString.Substring(0, slSQL.ToString.Length - 1) + ")"
            End If
            da_UpdateChanges = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            lo_Command = New OleDbCommandBuilder(da_UpdateChanges)
            ' OverwriteChanges makes the generated UPDATE match rows by primary key only. Edits
            ' made by others since the rows were loaded are therefore overwritten.
            lo_Command.ConflictOption = ConflictOption.OverwriteChanges
            da_UpdateChanges.SelectCommand.CommandText = ls_SQL

            ' The brackets wrap the table and column names in the generated UPDATE, so names that
            ' are reserved words still work.
            lo_Command.QuotePrefix = "["
            lo_Command.QuoteSuffix = "]"
            da_UpdateChanges.Fill(dt_Expenses)
            For li_RowCount = 0 To dt_Expenses.Rows.Count - 1
                'Make the particular change(s).
                If chkDescription.Checked = True And txtDescription.Text.Trim <> "" Then
                    dt_Expenses.Rows(li_RowCount)("ExpDescription") = txtDescription.Text
                End If
                If chkBillable.Checked Then
                    If chkBill1.Checked Then
                        ' The flags are stored as -1 for ticked and 0 for cleared, the same values
                        ' VB uses for True and False.
                        dt_Expenses.Rows(li_RowCount)("ExpBillable") = -1
                    Else
                        dt_Expenses.Rows(li_RowCount)("ExpBillable") = 0
                    End If
                End If
                ' Markup changes only when its checkbox is ticked, the text is non-blank and the
                ' session permission flag is True.
                If chkMU.Checked = True And txtMU.Text.Trim <> "" And CBool(Session("AllowAccessToCostRateMarkup_Exp")) Then
                    dt_Expenses.Rows(li_RowCount)("ExpMarkup") = txtMU.Text
                End If
                If chkCost.Checked = True And hdnOriginalExpCost.Value.Trim <> "" And CBool(Session("AllowAccessToCostRateMarkup_Exp")) Then
                    ' The new cost is read from the hidden field that the txtCost blur script is
                    ' given, not from txtCost itself. A non-numeric value makes CDbl throw, so no
                    ' row is saved, because Update runs only after the loop.
                    dt_Expenses.Rows(li_RowCount)("ExpCost") = CDbl(hdnOriginalExpCost.Value)
                End If
                If chkReimb.Checked Then
                    If chkRemb.Checked Then
                        dt_Expenses.Rows(li_RowCount)("Reimbursable") = -1
                    Else
                        dt_Expenses.Rows(li_RowCount)("Reimbursable") = 0
                    End If
                End If
                If cHkTax1.Checked = True And txtTax1.Text.Trim <> "" Then
                    dt_Expenses.Rows(li_RowCount)("tax1_Rate") = txtTax1.Text
                End If
                If chkTax2.Checked = True And txtTax2.Text.Trim <> "" Then
                    dt_Expenses.Rows(li_RowCount)("tax2_Rate") = txtTax2.Text
                End If
                If ChkTax3.Checked = True And txtTax3.Text.Trim <> "" Then
                    dt_Expenses.Rows(li_RowCount)("tax3_Rate") = txtTax3.Text
                End If
                ' Every loaded row gets a UTC timestamp, even when no change checkbox is ticked.
                dt_Expenses.Rows(li_RowCount)("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If chkPurchaseTax.Checked = True And txtPurchaseTax.Text.Trim <> "" Then
                    dt_Expenses.Rows(li_RowCount)("PurchaseTaxRate") = txtPurchaseTax.Text.Trim
                End If
                If chkInactive.Checked Then
                    If chkInactive1.Checked Then
                        dt_Expenses.Rows(li_RowCount)("IsInActive") = -1
                    Else
                        dt_Expenses.Rows(li_RowCount)("IsInActive") = 0
                    End If
                End If
                ' Because Not binds looser than =, this reads as "an item is selected and the
                ' checkbox is ticked". The blank first item still counts as selected.
                If Not cmbChangeIncAccID.SelectedIndex = -1 And chkIncAccID.Checked Then
                    dt_Expenses.Rows(li_RowCount)("IncomeAccountID") = cmbChangeIncAccID.SelectedItem.Value
                End If
                If Not cmbChangeExpAccID.SelectedIndex = -1 And chkExpAccID.Checked Then
                    dt_Expenses.Rows(li_RowCount)("ExpenseAccountID") = cmbChangeExpAccID.SelectedItem.Value
                End If
                If chkClassChange.Checked Then
                    ' A blank class choice is stored as the empty GUID rather than left unchanged.
                    If ddClassChangeExp.SelectedValue = String.Empty Then
                        dt_Expenses.Rows(li_RowCount)("ClassID") = System.Guid.Empty
                    Else
                        dt_Expenses.Rows(li_RowCount)("ClassID") = ddClassChangeExp.SelectedValue
                    End If
                End If
                'Expense Type 
                Try
                    ' ExpType stores the list position itself. Position 1 also marks the row as a
                    ' product (-1), and any other position clears that flag.
                    If uchkExpenseType.Checked AndAlso ucmbExpenseType.SelectedIndex <> -1 Then
                        dt_Expenses.Rows(li_RowCount)("ExpType") = ucmbExpenseType.SelectedIndex
                        If ucmbExpenseType.SelectedIndex = 1 Then
                            dt_Expenses.Rows(li_RowCount)("IsProduct") = -1
                        Else
                            dt_Expenses.Rows(li_RowCount)("IsProduct") = 0
                        End If
                    End If
                Catch ex As Exception

                End Try

                ' Each row is logged as user~Expense~Modify~ID while still inside the loop. The
                ' log entries are therefore written before Update runs, whether or not the update
                ' later succeeds.
                WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Expense" & "~" & "Modify" & "~" & dt_Expenses.Rows(li_RowCount)("ExpID"), "Expense Batch Update", "Update", CStr(dt_Expenses.Rows(li_RowCount)("ExpID")))
            Next li_RowCount

            'Update the database with the changes.
            da_UpdateChanges.UpdateCommand = lo_Command.GetUpdateCommand
            ' Update sends only the rows changed in the loop, using the generated UPDATE command.
            da_UpdateChanges.Update(dt_Expenses)

            ' The confirmation script is registered under the ActivityCodesBatchChange type and
            ' this key, and runs when the page next renders.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodesBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")
            dt_Expenses.Dispose()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, String.Empty)
            Alert.Show("An Unknown Error Occurred while applying the changes.Please Contact Technical Support for Assistance", "", False, "", Me.Page.Title)
        End Try
    End Sub

    Private Sub fp_ControlAttributes()
        ' Returning false stops the link's own navigation, so only the help window opens.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/expense_batch_change.htm',false);return false;")

        ' The cost box works with the hidden field hdnOriginalExpCost. Focus and blur scripts pass
        ' it that field's ID, and fp_ApplyBatchChange reads the value it saves from that field.
        txtCost.Attributes.Add("onfocus", "javascript:ShowActualCostOnFocus(this,true,'hdnOriginalExpCost')")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtCost.Attributes.Add("onblur", "javascript:UpdateExpenseCost('txtCost','hdnOriginalExpCost');")
        txtMU.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMU.Attributes.Add("onblur", "javascript:markupValid(this)")
        txtTax1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax1.Attributes.Add("onblur", "javascript:RatesEdited('txtTax1')")
        txtTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax2.Attributes.Add("onblur", "javascript:RatesEdited('txtTax2')")
        txtTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax3.Attributes.Add("onblur", "javascript:RatesEdited('txtTax3')")
        txtTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtPurchaseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPurchaseTax.Attributes.Add("onblur", "javascript:RatesEdited('txtPurchaseTax')")
        txtPurchaseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        ' The description box accepts only the keys that the client AlphaNumericOnly check lets
        ' through.
        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    Private Sub ExpenseCodesBatchChange_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        ' This runs on every render, so the cost and markup boxes always follow the same
        ' permission flag that fp_ApplyBatchChange checks before saving.
        txtCost.Enabled = CBool(Session("AllowAccessToCostRateMarkup_Exp"))
        txtMU.Enabled = CBool(Session("AllowAccessToCostRateMarkup_Exp"))
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' All work is done in fp_ApplyBatchChange, which handles and reports its own errors.
        fp_ApplyBatchChange()
    End Sub

End Class
