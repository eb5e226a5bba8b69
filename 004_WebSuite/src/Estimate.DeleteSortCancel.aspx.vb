' Handles the delete, sort, cancel, code-lookup, print and convert actions of the estimate page.
' The page shows either the services grid (gridService, backed by BudgetActivity) or the expense
' grid (GridExpense, backed by BudgetExpense). Session keys carry state between postbacks:
' "EstimateMode" decides which table a row delete targets and is cleared after a delete or cancel,
' while separate keys per grid hold the base SQL, the ORDER BY clause and the last sort field and
' direction. Deletes go through gf_ExecuteQuery with single quotes in the ID doubled, call
' gp_ChangeIDHistoryAddRecord when rows were affected, then reset the grid to its first page and
' refill it. The delete, cancel and grid-switch handlers then call fp_AddExpense or
' fp_AddActivity, chosen by which grid is visible, so the form returns to its add-new layout.
Imports BQTimeLock2015Netx64
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MeldaZa
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.IO
Imports System.Web.HttpUtility
Imports System.web
Imports VB = Microsoft.VisualBasic
Imports System.Web.mail

Partial Public Class Estimate
    Inherits BasePage

#Region " Web Form Designer Generated Code "
#End Region

    ''' <summary>
    ''' Runs the delete only when Session("DeleteRow_Estimate") is true. Afterwards it picks the add
    ''' routine by grid visibility, so the form reopens on the same grid the user deleted from.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        If Not Session("DeleteRow_Estimate") Then
            Exit Sub
        End If

        '//Procedure to delete item from BudgetExpense or BudgetActivity table.
        fp_DeleteActivityExpense()
        ' The mode must be cleared only after fp_DeleteActivityExpense, because that method reads
        ' it to choose the table. Clearing it means a second Delete click without a new row
        ' selection falls through to the "select a row" alert.
        Session("EstimateMode") = ""
        '//check the Grid in teh current view
        If GridExpense.Visible Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub

    ''' <summary>
    ''' Chooses the target by Session("EstimateMode"). "Edit Expense" deletes from BudgetExpense by
    ''' BEID, "Edit Activity" deletes from BudgetActivity by BAID, and any other value, such as ""
    ''' or a "New ..." mode, shows an alert instead.
    ''' </summary>
    Private Sub fp_DeleteActivityExpense()
        Dim ls_ID As String
        Try
            '//If Previous buttonn is "Edit-Activity" or "Edit-Expense," then the item is to be deleted from Grid and
            '//deletion of the row from BudgetExpense or BudgetActivity table is done depending on the present grid view.

            If Session("EstimateMode") = "Edit Expense" Then
                ' Cell 0 holds the row's ID. If no row is selected, SelectedItem is Nothing, and
                ' the exception ends this method in the Catch, which reports it.
                If GridExpense.SelectedItem.Cells(0).Text <> "" Then
                    ls_ID = GridExpense.SelectedItem.Cells(0).Text
                    Dim ls_SQLString As String
                    ls_SQLString = ""
                    ' The cell text is placed inside braces within the quotes, so the key is
                    ' compared in braced form. Any quote in the cell text is doubled first.
                    ls_SQLString = "DELETE FROM BudgetExpense WHERE BEID ='{" & Replace(ls_ID.ToString, "'", "''") & "}'"
                    ' The history record is written only when at least one row was removed. With a
                    ' count of zero, for example when the row was already gone, the grid is still
                    ' refreshed and the event log is still written.
                    If gf_ExecuteQuery(Session("cnGlobal"), ls_SQLString) > 0 Then
                        gp_ChangeIDHistoryAddRecord(1, "BudgetExpense", ls_ID.ToString, ls_ID.ToString, Session("gs_UserID").ToString)
                    End If

                    '//This is to reset the Grid to display the first page
                    GridExpense.CurrentPageIndex = 0
                    ' Clearing the selection stops a row from staying highlighted at an index that
                    ' now points to a different record after the refill.
                    GridExpense.SelectedIndex = -1

                    '//This is to display the updated content of BudgetExpense table in Grid
                    fp_FillExpenseGrid()

                    '//Write into the eventlog
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Estimate", "Delete", ddEstimateId.SelectedValue)
                End If
            ElseIf Session("EstimateMode") = "Edit Activity" Then

                '//Check whether the Activity grid row selected has a valid entry.
                If gridService.SelectedItem.Cells(0).Text <> "" Then
                    ' Same flow as the expense branch, applied to the services grid and its
                    ' BudgetActivity rows.
                    ls_ID = gridService.SelectedItem.Cells(0).Text
                    Dim ls_SQLString As String
                    ls_SQLString = ""
                    ls_SQLString = "DELETE FROM BudgetActivity WHERE BAID  ='{" & Replace(ls_ID.ToString, "'", "''") & "}'"
                    If gf_ExecuteQuery(Session("cnGlobal"), ls_SQLString) > 0 Then
                        gp_ChangeIDHistoryAddRecord(1, "BudgetActivity", ls_ID.ToString, ls_ID.ToString, Session("gs_UserID").ToString)
                    End If

                    '//This is to reset the Grid to display the first page
                    gridService.CurrentPageIndex = 0
                    gridService.SelectedIndex = -1

                    '//This is to display the updated content of BudgetActivity table in Grid
                    fp_FillServiceGrid()

                    '//Write into the eventlog
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Estimate", "Delete", ddEstimateId.SelectedValue)
                End If
            Else
                ' The dialog title comes from Session("Estimate_CustomLabel"), so the alert
                ' carries the page's configured label.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','Please select a row to Delete.'); </script>")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ls_ID = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected estimate in this order: the budget row, the combo refill, then its
    ''' BudgetActivity and BudgetExpense rows, the grid refresh, the details reload, and finally the
    ''' Project references. Each statement runs on its own, so if a later step throws, the earlier
    ''' deletes stay done and the Catch reports the error.
    ''' </summary>
    Private Sub fp_DeleteEstimate()
        Dim ls_ID As String
        Dim intFilesCount As Integer

        ' An empty combo has SelectedIndex -1, and the method leaves before any database call.
        If ddEstimateId.SelectedIndex = -1 Then Exit Sub
        ls_ID = ddEstimateId.SelectedValue
        ' The item text is saved before fp_FillCombos rebuilds the list, because the deleted
        ' estimate is no longer in the combo afterwards. It is needed later for the linked-files
        ' count.
        ViewState("selctd_estimateId") = ddEstimateId.SelectedItem.Text.Trim
        Try
            Dim ls_SQLString As String
            ls_SQLString = ""
            ls_SQLString = "DELETE FROM budget WHERE BudgetID='" & Replace(ls_ID, "'", "''") & "'"
            ' The query result is used as a condition, so any nonzero count counts as True and
            ' writes the history record for the budget row.
            If gf_ExecuteQuery(Session("cnGlobal"), ls_SQLString) Then
                gp_ChangeIDHistoryAddRecord(1, "Budget", ls_ID, ls_ID, Session("gs_UserID").ToString)
            End If

            '//THIS SECTION IS REQUIRED TO REMOVE THE DELETED ITEM FROM THE COMBO
            fp_FillCombos()

            '//This is to update the BudgetActivity table
            ls_SQLString = "DELETE FROM BudgetActivity WHERE BudgetID='" & Replace(ls_ID, "'", "''") & "'"
            Dim li_status As Integer
            li_status = gf_ExecuteQuery(Session("cnGlobal"), ls_SQLString)

            ' Both grids go back to page one with no selection before their refill, because the
            ' estimate they showed is gone.
            gridService.CurrentPageIndex = 0
            gridService.SelectedIndex = -1
            fp_FillServiceGrid()

            '//This is to update the BudgetExpense table
            ls_SQLString = "DELETE FROM BudgetExpense WHERE BudgetID='" & Replace(ls_ID, "'", "''") & "'"
            li_status = gf_ExecuteQuery(Session("cnGlobal"), ls_SQLString)

            GridExpense.CurrentPageIndex = 0
            GridExpense.SelectedIndex = -1
            fp_FillExpenseGrid()

            txtDesc.Text = ""

            ' Reloads the detail fields for whatever estimate the refilled combo now has selected.
            fp_SelectEstimateDetails()

            ' Projects that pointed to the deleted estimate keep their own rows; only the
            ' EstimateID link is set to NULL.
            li_status = gf_ExecuteQuery(Session("cnGlobal"), "UPDATE Project SET EstimateID=NULL WHERE EstimateID='" & Replace(ls_ID, "'", "''") & "'")

            ' The count is looked up by the saved item text, not by the ID value. When it is above
            ' zero, a confirm box bound to hid_f tells the user the file links will be removed.
            gf_GetLinkFilesCount(14, ViewState("selctd_estimateId"), intFilesCount)

            If intFilesCount > 0 Then
                Call BQJavaScriptGlobalLib.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try

    End Sub

    Private Sub lnkDeleteEstimate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteEstimate.Click
        ' fp_DeleteEstimate already clears this selection on success. Clearing it here also covers
        ' the early exit and the path where an exception is caught.
        fp_DeleteEstimate()
        gridService.SelectedIndex = -1
    End Sub

    Private Sub lnkPrintEst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintEst.Click
        ' The report file is found under the folder in Session("ReportsPath"), in its Budget
        ' subfolder.
        Dim mstrRptName As String = Session("ReportsPath") & "\Budget" & "\" & "Estimate Details.rpt"
        Dim mstrRecordSelectionFormula As String = ""

        If ddEstimateId.SelectedValue IsNot Nothing Then
            ' Filters the report to the selected estimate's Budget.BudgetID. When the value is
            ' Nothing, an empty formula is passed.
            mstrRecordSelectionFormula = "({Budget.BudgetID}='" & ddEstimateId.SelectedValue & "')"
        End If
        gp_PrintReportWithFilters(mstrRptName, mstrRecordSelectionFormula, Nothing, Nothing)
    End Sub

    '*******************************************************************************************************
    'SUB:sorts the expense grid by the clicked column
    '*******************************************************************************************************
    Private Sub GridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridExpense.SortCommand
        ' Clicking the same column again flips the direction; a new column starts ascending.
        ' Example: clicking ExpCost three times gives "ExpCost ASC", then "ExpCost DESC", then
        ' "ExpCost ASC".
        Dim ls_SortOrder As String

        If Session("EstGridExp_LastSortField") = e.SortExpression.ToString Then
            If Session("EstGridExp_LastSortOrder") = "ASC" Then
                ls_SortOrder = e.SortExpression.ToString & " DESC"
                Session("EstGridExp_LastSortOrder") = "DESC"
            Else
                ls_SortOrder = e.SortExpression.ToString & " ASC"
                Session("EstGridExp_LastSortOrder") = "ASC"
            End If
        Else
            ls_SortOrder = e.SortExpression.ToString & " ASC"
            Session("EstGridExp_LastSortOrder") = "ASC"
        End If

        ' The clause is kept in session and appended to the base query stored in
        ' Session("ls_EstExpSql"), followed by a semicolon.
        Session("fs_EstExpOrderBy") = " ORDER BY " & ls_SortOrder

        Dim ls_Sql As String = ""
        ls_Sql = Session("ls_EstExpSql") & Session("fs_EstExpOrderBy") & ";"
        dt = gf_GetDataTable(Session("cnGlobal"), ls_Sql, 0, 10, Session("MaximumRecords"), True)
        gp_BindGrid(GridExpense, dt)
        ' The amount column is filled again after binding, because the rebind replaces the rows it
        ' was computed on.
        fp_FillAmtGridColumn("Expenses", Nothing)
        ' The last sort field is stored only after the grid is rebound, and the next click
        ' compares against it.
        Session("EstGridExp_LastSortField") = e.SortExpression.ToString
        GridExpense.SelectedIndex = -1
        '//Store the sort fields and order in the DB.
        gf_WriteSettings(Session("cnGlobal"), "ESTEXP_GRID_SORTFLD", ls_SortOrder, True, Session("gs_UserID").ToUpper)
    End Sub

    '*******************************************************************************************************
    'SUB:sorts the services grid by the clicked column
    '*******************************************************************************************************
    Private Sub gridService_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridService.SortCommand
        ' Mirrors the expense sort but uses its own session keys and setting name, so the two
        ' grids keep separate sort state.
        Dim ls_SortOrder As String

        If Session("EstGridServ_LastSortField") = e.SortExpression.ToString Then
            If Session("EstGridServ_LastSortOrder") = "ASC" Then
                ls_SortOrder = e.SortExpression.ToString & " DESC"
                Session("EstGridServ_LastSortOrder") = "DESC"
            Else
                ls_SortOrder = e.SortExpression.ToString & " ASC"
                Session("EstGridServ_LastSortOrder") = "ASC"
            End If
        Else
            ls_SortOrder = e.SortExpression.ToString & " ASC"
            Session("EstGridServ_LastSortOrder") = "ASC"
        End If
        Session("fs_EstServOrderBy") = " ORDER BY " & ls_SortOrder

        Dim ls_Sql As String = ""
        ls_Sql = Session("ls_EstServSql") & Session("fs_EstServOrderBy") & ";"
        dt = gf_GetDataTable(Session("cnGlobal"), ls_Sql, 0, 10, Session("MaximumRecords"), True)
        gp_BindGrid(gridService, dt)

        fp_FillAmtGridColumn("Services", Nothing)
        Session("EstGridServ_LastSortField") = e.SortExpression.ToString
        gridService.SelectedIndex = -1

        '//Store the sort fields and order in the DB.
        gf_WriteSettings(Session("cnGlobal"), "ESTSERV_GRID_SORTFLD", ls_SortOrder, True, Session("gs_UserID").ToUpper)
    End Sub

    '*******************************************************************************************************
    'SUB: Modify the appearence of screen to addnew items - used when you click Cancel
    '*******************************************************************************************************
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        '//Procedure to cancel the current action (Edit or Addnew) - Display the appropriate grid based on Activity/Expense.
        fp_CancelEst()

        '//check the Grid in teh current view
        If GridExpense.Visible Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub

    ''' <summary>
    ''' Puts the toolbar back in its idle state: Save and Cancel are disabled, New is enabled from
    ''' the session permission, and both grid selections are cleared.
    ''' </summary>
    Public Sub fp_CancelEst()
        lnkSave.Enabled = False
        lnkNew.Enabled = Session("AllowAddNew_Estimate")
        lnkCancel.Enabled = False
        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1
        Dim ActionCanceled As Boolean = False '//check if Add New is Cancelled or Selected Row is cancelled
        If chkApprove.Checked = False Then
            If Session("EstimateMode") = "New Expense" OrElse Session("EstimateMode") = "New Activity" Then
                ActionCanceled = True '//Add New is Cancelled
            End If
        Else
            If chkApprove.Checked = True And Session("AllowUpdateApproved_Estimate") = False Then
                ActionCanceled = True '//selected row is cancelled
            End If
        End If
        ' Clearing the mode here means that after a cancel, Delete shows the "select a row" alert
        ' until a row is chosen again.
        Session("EstimateMode") = ""
    End Sub

    Protected Sub lnkservices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkservices.Click
        ' When the page was opened from a project (ProjectToEstimate=true), pType decides how the
        ' estimate is loaded. "Main" loads it through estProjectID and disables the dropdowns.
        ' "NonMain" selects estimateVal and resets the form. In every case the services grid is
        ' forced visible.
        If Not Request.QueryString("ProjectToEstimate") Is Nothing AndAlso Request.QueryString("ProjectToEstimate") = "true" Then
            If Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "Main" Then
                fp_GetEstimateDetailsForMain(Request.QueryString("estProjectID").ToString)
                fp_disableDDsforMain()
            ElseIf Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "NonMain" Then
                ' FindByValue returns Nothing for a value that is not in the list, Contains then
                ' returns False, and the selection stays as it was.
                If ddEstimateId.Items.Contains(ddEstimateId.Items.FindByValue(Request.QueryString("estimateVal"))) = True Then
                    ddEstimateId.SelectedValue = Request.QueryString("estimateVal")
                End If
                fp_SelectEstimateDetails()
                fp_CancelEst()
                fp_AddActivity()
            End If
            ' Visibility is set here even when pType is neither "Main" nor "NonMain", so in that
            ' case the grid switches without the form being reset.
            GridExpense.Visible = False
            gridService.Visible = True
            fp_VisibleColumns()

        Else
            fp_CancelEst()
            fp_AddActivity()
        End If
    End Sub

    Protected Sub lnkExpenses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExpenses.Click
        ' Same flow as lnkservices_Click, but it resets to the expense form and shows GridExpense
        ' instead of the services grid.
        If Not Request.QueryString("ProjectToEstimate") Is Nothing AndAlso Request.QueryString("ProjectToEstimate") = "true" Then
            If Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "Main" Then
                fp_GetEstimateDetailsForMain(Request.QueryString("estProjectID").ToString)
                fp_disableDDsforMain()
            ElseIf Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "NonMain" Then
                If ddEstimateId.Items.Contains(ddEstimateId.Items.FindByValue(Request.QueryString("estimateVal"))) = True Then
                    ddEstimateId.SelectedValue = Request.QueryString("estimateVal")
                End If
                fp_SelectEstimateDetails()
                fp_CancelEst()
                fp_AddExpense()
            End If
            GridExpense.Visible = True
            gridService.Visible = False
            fp_VisibleColumns()

        Else
            fp_CancelEst()
            fp_AddExpense()
        End If
    End Sub

    ''' <summary>
    ''' Fills the activity form from the Activity row whose ActivityID equals the trimmed code. If
    ''' several rows match, the last one read wins. If none match, the description and memo keep
    ''' their old text.
    ''' </summary>
    Protected Sub txtact_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtact.TextChanged
        'Show the textboxes and related controls.
        'do not show the grid.
        HideControls("Hide Grid")
        '******************************************
        'check if a value is entered in the textbox
        'Retrieve the related values
        '******************************************
        If txtact.Text.Trim <> "" Then
            Try
                Dim ls_str As String
                ls_str = ""
                ls_str = "SELECT * FROM Activity WHERE ActivityID = '" & Replace(txtact.Text.Trim, "'", "''") & "'"
                f_Reader = gf_ExecuteReader(ls_str, Session("cnGlobal"))
                While f_Reader.Read
                    ' Appending "" turns a DBNull field into an empty string instead of raising an
                    ' error.
                    txtDesc.Text = f_Reader("ActivityDescription") & ""
                    txtHrs.Text = f_Reader("AC_MinHours") & ""
                    txtRate.Text = f_Reader("AC_BillRate") & ""
                    txtEstimateItemMemo.Text = CRTF2Text(f_Reader("AC_Memo") & "")
                End While
                ' Empty hours or rate are replaced with 0. For example, an activity with a null
                ' AC_BillRate shows a rate of 0.
                If txtHrs.Text = "" Then
                    txtHrs.Text = 0
                End If
                If txtRate.Text = "" Then
                    txtRate.Text = 0
                End If
                txtDone.Text = ""
                ' The percent-done box and the group dropdown are reset, so a new code never
                ' carries these values over from the previous item.
                ddAGID.SelectedIndex = 0

                gp_HandleInheritedCustomValuesAndTypes("SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = '" & Replace(txtact.Text.Trim, "'", "''") & "';", TxtOther1, ViewState("Other1TypeEstimateActivity"), TxtOther2, ViewState("Other2TypeEstimateActivity"), TxtOther3, ViewState("Other3TypeEstimateActivity"), "Activity Code")

                txtHrs.Focus()
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                ' The reader is closed in Finally, so it is also released when the lookup or the
                ' custom-value step throws.
                gp_CloseReader(f_Reader)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills the expense form from the Expense row matching the trimmed ExpID, with the same
    ''' last-row-wins rule as the activity lookup. The unit count always starts at 1.
    ''' </summary>
    Protected Sub txtExp_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtExp.TextChanged
        'Show the textboxes and related controls.
        'do not show the grid.
        HideControls("Hide Grid")
        '******************************************
        'check if a value is entered in the textbox
        'Retrieve the related values
        '******************************************
        If txtExp.Text.Trim <> "" Then
            Try
                Dim ls_str As String
                ls_str = ""
                ls_str = "SELECT * FROM Expense WHERE ExpID = '" & Replace(txtExp.Text.Trim, "'", "''") & "'"
                f_Reader = gf_ExecuteReader(ls_str, Session("cnGlobal"))
                While f_Reader.Read
                    txtDesc.Text = f_Reader("ExpDescription") & ""
                    txtCost.Text = f_Reader("ExpCost") & ""
                    txtMU.Text = f_Reader("ExpMarkup") & ""
                    txtTax1.Text = f_Reader("Tax1_Rate") & ""
                    txtTax2.Text = f_Reader("Tax2_Rate") & ""
                    txtTax3.Text = f_Reader("Tax3_Rate") & ""
                    txtEstimateItemMemo.Text = CRTF2Text(f_Reader("Exp_Memo") & "")
                End While
                txtUnit.Text = 1
                txtDone.Text = ""
                ddXGID.SelectedIndex = 0
                ' An empty cost becomes 0, the same way the activity lookup handles empty hours
                ' and rate.
                If txtCost.Text = "" Then
                    txtCost.Text = 0
                End If

                ' Percent boxes become fractions; for example, a markup of 15 gives 0.15, and an
                ' empty box gives 0. Non-numeric text makes CDbl throw, and the Catch reports it.
                Dim ldblMU, ldblTax1, ldblTax2, ldblTax3 As Double
                If txtMU.Text <> "" Then
                    ldblMU = CDbl(txtMU.Text) / 100
                Else
                    ldblMU = 0
                End If
                If txtTax1.Text <> "" Then
                    ldblTax1 = CDbl(txtTax1.Text) / 100
                Else
                    ldblTax1 = 0
                End If
                If txtTax2.Text <> "" Then
                    ldblTax2 = CDbl(txtTax2.Text) / 100
                Else
                    ldblTax2 = 0
                End If

                If txtTax3.Text <> "" Then
                    ldblTax3 = CDbl(txtTax3.Text) / 100
                Else
                    ldblTax3 = 0
                End If

                gp_HandleInheritedCustomValuesAndTypes("SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = '" & Replace(txtExp.Text, "'", "''") & "';", TxtOther1, ViewState("Other1TypeEstimateExpense"), TxtOther2, ViewState("Other2TypeEstimateExpense"), TxtOther3, ViewState("Other3TypeEstimateExpense"), "Expense Code")

                txtUnit.Focus()
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(f_Reader)
            End Try
        End If
    End Sub

    Protected Sub lnkCreatebudget_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCreatebudget.Click
        If ddEstimateId.SelectedValue <> "" Then
            ' Opens ConvertEstimateToBudget in a fixed-size popup, passing the URL-encoded
            ' estimate ID in the query string. With no estimate selected, a plain alert is shown
            ' instead.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> var Nwnd=window.open('../Estimate/ConvertEstimateToBudget.aspx?Estimateid=" & Server.UrlEncode(ddEstimateId.SelectedValue) & "','NewEstimateFrmBdgt','status=0,top=300,left=250,toolbar=0,height=275,scrollbars=0,resizable=0, width=405');Nwnd.focus(); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript>alert('No Estimate to convert'); </script>")
        End If
    End Sub

End Class
