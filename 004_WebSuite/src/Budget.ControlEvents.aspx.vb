' Handles the budget page's postbacks: converting the selected budget to an estimate, printing it,
' sorting the service and expense grids, switching between those two tabs, cancelling, and filling
' rate fields when an employee, activity group or expense group changes. Most handlers read the
' mode in Session("BudgetMode") and, after redrawing, reopen the matching new-activity or
' new-expense form. When the query string has ProjectToBudget=true, the tab and sort handlers
' change: with pType=Main they load details for budProjectID instead of the SQL saved in session.
' Rates come from fee schedule rows that match the employee, or the employee group, together with
' the chosen group.
Imports System
Imports System.Data
Imports System.Data.odbc
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI

Partial Public Class Budget
	Inherits BasePage

#Region "Declarations"

#End Region

#Region "Create New Estimate "

	''' <summary>
	''' Opens the conversion page in a popup for the selected budget. The id is URL-encoded so it
	''' survives as a query string value. With no budget selected, an alert is shown instead.
	''' </summary>
	Private Sub lnkCreateEst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCreateEst.Click
		If ddBudgetId.SelectedValue <> "" Then
			Dim s As String = "<script language=Javascript> var Nwnd=window.open('../Budget/ConvertBudgettoEstimate.aspx?Budgetid=" & Server.UrlEncode(ddBudgetId.SelectedValue) & "','CreateNewEstimateFromBudget','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0, width=400');Nwnd.focus();</script>"
			Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", s)
		Else
			' The alert title is the custom budget label kept in session.
			Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','No budget to convert'); </script>")

		End If
	End Sub

#End Region

#Region "Show Vendors"

	''' <summary>
	''' Refills the employee list and reloads the selected budget. It then reopens the new activity
	''' or new expense form if session records that mode.
	''' </summary>
	Private Sub chkShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowVendors.CheckedChanged

		fp_FillEmpCombo()
		fp_FillEmpCombo()

		fp_SelectBudgetDetails()

		HideShowCombos()

		If Session("BudgetMode") = "New Activity" Then
			fp_AddActivity()
		ElseIf Session("BudgetMode") = "New Expense" Then
			fp_AddExpense()
		End If
	End Sub

#End Region

#Region " Print Reports "

	''' <summary>
	''' The report path is ReportsPath\Budget\Budget Details.rpt. The filter limits it to the
	''' selected budget, with single quotes doubled so an id such as O'Neil becomes 'O''Neil' and
	''' stays inside the literal. With no selection the formula stays empty.
	''' </summary>
	Private Sub lnkPrintBud_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintBud.Click
		Dim ls_report As String
		Dim ls_selectionformula As String

		ls_report = Session("ReportsPath") & "\" & "Budget" & "\" & "Budget Details.rpt"
		ls_selectionformula = ""
		If ddBudgetId.SelectedValue IsNot Nothing Then
			ls_selectionformula = "({Budget.BudgetID}='" & ddBudgetId.SelectedValue.Replace("'", "''") & "')"
		End If
		mdlReports.gp_PrintReportWithFilters(ls_report, ls_selectionformula, Nothing, Nothing)
	End Sub

#End Region

#Region "Sorting"

	''' <summary>
	''' Main project mode keeps one direction in ViewState for the whole grid and flips it on every
	''' click, whatever the column. It passes the clause as the third argument of
	''' fp_GetBudgetDetailsForMain, the slot the service handler leaves empty, and skips the
	''' saved-query path.
	''' </summary>
	Private Sub GridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridExpense.SortCommand
		Dim ls_sortfld As String
		Try
			'START TKT-3653 & TKT-3645
			If Request.QueryString("ProjectToBudget") IsNot Nothing Then
				If Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing Then
					If Request.QueryString("pType") = "Main" Then
						Dim orderClause As String
						orderClause = " ORDER BY "
						' On the first click the value starts as ASC and is flipped straight away,
						' so the first sort is descending. For example, clicking Amount gives "
						' ORDER BY Amount DESC".
						If Me.ViewState("MainSortOrderExp") Is Nothing Then
							Me.ViewState("MainSortOrderExp") = "ASC"
						End If
						If Me.ViewState("MainSortOrderExp") = "ASC" Then
							Me.ViewState("MainSortOrderExp") = "DESC"
						Else
							Me.ViewState("MainSortOrderExp") = "ASC"
						End If
						orderClause += e.SortExpression.ToString() + " " & Me.ViewState("MainSortOrderExp")
						fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString(), "", orderClause)
						fp_disableDDsforMain(True)
						Exit Sub
					End If
				End If
			End If
			'END TKT-3653 & TKT-3645
			If Session("BudgGridExp_LastSortField") = e.SortExpression.ToString() Then
				If Session("BudgGridExp_LastSortOrder") = "ASC" Then
					ls_sortfld = e.SortExpression.ToString() & " DESC"
					Session("BudgGridExp_LastSortOrder") = "DESC"
				Else
					ls_sortfld = e.SortExpression.ToString() & " ASC"
					Session("BudgGridExp_LastSortOrder") = "ASC"
				End If
			Else
				ls_sortfld = e.SortExpression.ToString() & " ASC"
				Session("BudgGridExp_LastSortOrder") = "ASC"
			End If

			' The clause is stored in session next to the base query ls_BudgExpSql, and the two
			' are joined into the statement that is run.
			Session("fs_BudgExpOrderBy") = " ORDER BY " + ls_sortfld
			fs_SQL = Session("ls_BudgExpSql") & Session("fs_BudgExpOrderBy") & ";"
			f_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 0, 10, Session("MaximumRecords"), True)
			gp_BindGrid(GridExpense, f_Dt)

			' Runs after binding so it works on the rows just bound.
			fp_FillAmtGridColumn("Expenses", Nothing)

			' Saved only after the grid is rebound. An exception before this point leaves the
			' previous field in session, while the order key is already updated.
			Session("BudgGridExp_LastSortField") = e.SortExpression.ToString()
			' Clears the selection because row positions now point to different records.
			GridExpense.SelectedIndex = -1
			' Saved per user, under the upper-cased user id, as BUDGEXP_GRID_SORTFLD.
			gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGEXP_GRID_SORTFLD", ls_sortfld, True, Session("gs_UserID").ToUpper)
		Catch ex As Exception
			gp_ExceptionHandler(ex, False, "")
		End Try
	End Sub

	''' <summary>
	''' Mirrors the expense sort, using its own ViewState and session keys so each grid keeps its
	''' own direction. In main project mode the clause goes in the second argument of
	''' fp_GetBudgetDetailsForMain.
	''' </summary>
	Private Sub gridService_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridService.SortCommand
		Dim ls_sortfld As String
		Try
			'START TKT-3653 & TKT-3645
			If Request.QueryString("ProjectToBudget") IsNot Nothing Then
				If Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing Then
					If Request.QueryString("pType") = "Main" Then
						Dim orderClause As String
						orderClause = " ORDER BY "
						If Me.ViewState("MainSortOrder") Is Nothing Then
							Me.ViewState("MainSortOrder") = "ASC"
						End If
						If Me.ViewState("MainSortOrder") = "ASC" Then
							Me.ViewState("MainSortOrder") = "DESC"
						Else
							Me.ViewState("MainSortOrder") = "ASC"
						End If
						orderClause += e.SortExpression.ToString() + " " & Me.ViewState("MainSortOrder")
						fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString(), orderClause, "")
						fp_disableDDsforMain(True)
						Exit Sub
					End If
				End If
			End If
			'END TKT-3653 & TKT-3645
			If Session("BudgGridServ_LastSortField") = e.SortExpression.ToString() Then
				If Session("BudgGridServ_LastSortOrder") = "ASC" Then
					ls_sortfld = e.SortExpression.ToString() & " DESC"
					Session("BudgGridServ_LastSortOrder") = "DESC"
				Else
					ls_sortfld = e.SortExpression.ToString() & " ASC"
					Session("BudgGridServ_LastSortOrder") = "ASC"
				End If
			Else
				ls_sortfld = e.SortExpression.ToString() & " ASC"
				Session("BudgGridServ_LastSortOrder") = "ASC"
			End If

			Session("fs_BudgServOrderBy") = " ORDER BY " + ls_sortfld
			fs_SQL = Session("ls_BudgServSql") & Session("fs_BudgServOrderBy") & ";"
			f_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 0, 10, Session("MaximumRecords"), True)
			gp_BindGrid(gridService, f_Dt)

			fp_FillAmtGridColumn("Services", Nothing)

			Session("BudgGridServ_LastSortField") = e.SortExpression.ToString()
			gridService.SelectedIndex = -1
			gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGSERV_GRID_SORTFLD", ls_sortfld, True, Session("gs_UserID").ToUpper)
		Catch ex As Exception
			gp_ExceptionHandler(ex, False, "")
		End Try
	End Sub

#End Region

#Region " Function/Procedures "

#Region " Cancel "

	''' <summary>
	''' fp_CancelBud moves the mode from session into ViewState, so this check sees the mode that
	''' was active. Its &amp; "" makes ViewState hold a string, so ToString does not meet Nothing.
	''' For anything but an edit, a blank new form reopens for the visible grid and the saved mode
	''' is cleared.
	''' </summary>
	Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
		fp_CancelBud()

		If ViewState("BudgetMode").ToString.Contains("Edit") = False Then
			If GridExpense.Visible = True Then
				fp_AddExpense()
			Else
				fp_AddActivity()
			End If
			ViewState("BudgetMode") = ""
		End If
	End Sub

	''' <summary>
	''' Resets the toolbar: Save and Cancel are turned off, and New and Create Estimate follow the
	''' AllowAddNew_Budget permission. It also clears the selection in both grids.
	''' </summary>
	Public Sub fp_CancelBud()
		lnkSave.Enabled = False
		lnkNew.Enabled = Session("AllowAddNew_Budget")
		lnkCreateEst.Enabled = Session("AllowAddNew_Budget")
		lnkCancel.Enabled = False

		HideShowCombos()

		gridService.SelectedIndex = -1

		GridExpense.SelectedIndex = -1

		If Session("BudgetMode") = "New Expense" Then
		ElseIf Session("BudgetMode") = "New Activity" Then
		End If

		' Copied before session is cleared. Appending "" turns a missing session value into an
		' empty string.
		ViewState("BudgetMode") = Session("BudgetMode") & ""
		Session("BudgetMode") = ""

	End Sub

	Private Sub fp_EnableControls()

	End Sub

#End Region

#Region " Service "
	''' <summary>
	''' Shows and fills the service grid, then restores a pending new entry from the session mode.
	''' </summary>
	Private Sub pf_btnserviceClick()
		fp_EnableControls()
		GridExpense.Visible = False
		gridService.Visible = True
		fp_ShowHideControls()
		HideShowCombos()

		fp_FillServiceGrid()

		If Session("BudgetMode") = "New Activity" Then
			fp_AddActivity()
		ElseIf Session("BudgetMode") = "New Expense" Then
			fp_AddExpense()
		End If
	End Sub

	''' <summary>
	''' With ProjectToBudget=true, pType Main loads the project's details and disables the
	''' dropdowns, while NonMain selects the budget given in budgetVal, reloads it and opens a new
	''' activity form. In both cases the service grid is shown and its columns are adjusted. In
	''' every other case the form is reset and a new activity form opens.
	''' </summary>
	Protected Sub btnService_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnService.Click
		If Request.QueryString("ProjectToBudget") IsNot Nothing Then
			If (Request.QueryString("ProjectToBudget") = "true") Then
				If (Request.QueryString("pType") IsNot Nothing) Then
					If (Request.QueryString("pType") = "Main") Then
						fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString(), "", "")
						fp_disableDDsforMain(True)
					ElseIf (Request.QueryString("pType") = "NonMain") Then
						' FindByValue returns Nothing for an unknown value, and Contains(Nothing)
						' is false. So a budgetVal missing from the list keeps the current
						' selection rather than setting SelectedValue to a value that isn't there,
						' which would throw.
						If (ddBudgetId.Items.Contains(ddBudgetId.Items.FindByValue(Request.QueryString("budgetVal")))) Then
							ddBudgetId.SelectedValue = Request.QueryString("budgetVal")

						End If
						fp_SelectBudgetDetails()
						fp_CancelBud()
						fp_EnableControls()
						fp_AddActivity()

					End If
				End If

				GridExpense.Visible = False
				gridService.Visible = True
				fp_VisibleColumns()
			Else
				fp_CancelBud()
				fp_EnableControls()
				fp_AddActivity()
			End If
		Else
			fp_CancelBud()
			fp_EnableControls()
			fp_AddActivity()
		End If
	End Sub

#End Region

#Region " Expense "

	''' <summary>
	''' Expense counterpart of pf_btnserviceClick: shows and fills the expense grid, then restores a
	''' pending new entry.
	''' </summary>
	Private Sub pf_btnExpenseClick()
		fp_EnableControls()
		GridExpense.Visible = True
		gridService.Visible = False
		fp_ShowHideControls()
		HideShowCombos()

		fp_FillExpenseGrid()

		If Session("BudgetMode") = "New Activity" Then
			fp_AddActivity()
		ElseIf Session("BudgetMode") = "New Expense" Then
			fp_AddExpense()
		End If
	End Sub

	''' <summary>
	''' Records the current tab in a hidden field, then branches the same way as btnService_Click.
	''' For pType Main it passes False to fp_disableDDsforMain, and it opens expense forms and shows
	''' the expense grid.
	''' </summary>
	Protected Sub btnExpense_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExpense.Click
		hdnCurrentTab.Value = "btnExpense"
		If Request.QueryString("ProjectToBudget") IsNot Nothing Then
			If (Request.QueryString("ProjectToBudget") = "true") Then
				If (Request.QueryString("pType") IsNot Nothing) Then
					If (Request.QueryString("pType") = "Main") Then
						fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString(), "", "")
						fp_disableDDsforMain(False)
					ElseIf (Request.QueryString("pType") = "NonMain") Then
						If (ddBudgetId.Items.Contains(ddBudgetId.Items.FindByValue(Request.QueryString("budgetVal")))) Then
							ddBudgetId.SelectedValue = Request.QueryString("budgetVal")
						End If
						fp_SelectBudgetDetails()
						fp_CancelBud()
						fp_EnableControls()
						fp_AddExpense()
					End If
				End If
				GridExpense.Visible = True
				gridService.Visible = False
				fp_VisibleColumns()
			Else
				fp_CancelBud()
				fp_EnableControls()
				fp_AddExpense()
			End If
		Else
			fp_CancelBud()
			fp_EnableControls()
			fp_AddExpense()
		End If
	End Sub

#End Region

#Region " New Activity "

	''' <summary>
	''' Starts a fresh activity entry with the grid hidden. Update is disabled because there is no
	''' existing row to update.
	''' </summary>
	Protected Sub lnkAddNewAct_Click(ByVal sender As Object, ByVal e As EventArgs)
		fp_CancelBud()
		fp_EnableControls()
		fp_AddActivity()
		HideControls("Hide Grid", "New")
		lnkUpdate.Enabled = False
	End Sub

#End Region

#Region " New Expense "

	''' <summary>
	''' Starts a fresh expense entry with the grid hidden. Update is disabled for the same reason.
	''' </summary>
	Protected Sub lnkAddNewExp_Click(ByVal sender As Object, ByVal e As EventArgs)
		fp_CancelBud()
		fp_EnableControls()
		fp_AddExpense()
		HideControls("Hide Grid", "New")
		lnkUpdate.Enabled = False
	End Sub

#End Region

	''' <summary>
	''' An employee and an employee group are alternatives, so entering an employee clears the
	''' group. For services, bill and cost rates come from the Employee row, and if no row is found
	''' the fields keep their previous values. Hours reset to 0 before the activity code is
	''' refreshed. Focus then goes to whichever code box is visible.
	''' </summary>
	Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmp.TextChanged
		If txtEmp.Text <> "" Then
			ddEmpGroupId.SelectedValue = ""

			Try
				If gridService.Visible = True Then
					fs_SQL = "SELECT * FROM Employee WHERE EmployeeID = '" + txtEmp.Text.Trim.Replace("'", "''") + "'"
					f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
					' If several rows come back, the last one's rates remain.
					Do While f_Reader.Read
						txtRate.Text = f_Reader.Item("EmpBillRate") & ""
						TxtCostRate.Text = f_Reader.Item("EmpCostRate") & ""
					Loop
					txtHrs.Text = 0
					gp_CloseReader(f_Reader)
					fp_ActivityCode()
				Else
					fp_ExpenseCode()
				End If
				If txtExp.Visible = True Then
					txtExp.Focus()
				Else
					txtact.Focus()
				End If
			Catch ex As Exception
				gp_ExceptionHandler(ex, False, "")
			Finally
				gp_CloseReader(f_Reader)
			End Try
		End If
	End Sub

	'*********************  Text changed events   ********************************

#Region "Text Changed"

	''' <summary>
	''' After the activity code changes, fills the three Other fields from the Activity row, using
	''' the field types held in ViewState, then moves focus to hours.
	''' </summary>
	Protected Sub txtact_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtact.TextChanged
		fp_ActivityCode()
		gp_HandleInheritedCustomValuesAndTypes("SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = '" & txtact.Text.Replace("'", "''") & "';", TxtOther1, ViewState("Other1TypeBudgetActivity"), TxtOther2, ViewState("Other2TypeBudgetActivity"), TxtOther3, ViewState("Other3TypeBudgetActivity"), "Activity Code")
		txtHrs.Focus()
	End Sub

	''' <summary>
	''' Same as the activity case, for expense codes, then moves focus to units.
	''' </summary>
	Protected Sub txtExp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExp.TextChanged
		fp_ExpenseCode()
		gp_HandleInheritedCustomValuesAndTypes("SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = '" & txtExp.Text.Replace("'", "''") & "';", TxtOther1, ViewState("Other1TypeBudgetExpense"), TxtOther2, ViewState("Other2TypeBudgetExpense"), TxtOther3, ViewState("Other3TypeBudgetExpense"), "Expense Code")
		txtUnit.Focus()
	End Sub

#End Region


	''' <summary>
	''' Choosing an expense group clears the expense code and sets the description to the group
	''' name. It resets units to 1 and cost, markup and taxes to 0.
	''' </summary>
	Private Sub fp_EFSExpGrp()
		Dim InExpID As String
		Dim InExpCost As String
		Dim InAmount As String
		Dim InEmpID As String
		Dim InExpMarkup As String
		Dim InEGID As String
		Dim InXgid As String
		Dim InTax1Rate As String
		Dim InTax2Rate As String
		Dim InTax3Rate As String

		If Not ddXGID.SelectedValue = "" Then
			txtExp.Text = ""

			fs_SQL = "SELECT * FROM ExpenseGroup WHERE XGID = '" + ddXGID.SelectedValue.Replace("'", "''") + "'"
			Try
				f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
				Do While f_Reader.Read
					txtDesc.Text = f_Reader.Item("XGName") & ""
				Loop
				gp_CloseReader(f_Reader)

				txtUnit.Text = 1
				txtCost.Text = 0
				txtMU.Text = 0
				txtTax1.Text = 0
				txtTax2.Text = 0
				txtTax3.Text = 0
				txtDone.Text = ""

				'Based on the Schedule Name
				If Not ddEFS.SelectedValue = "" Then
					fs_SQL = "SELECT ExpID,ExpCost,Amount,EmployeeID,FSExpMarkup,EGID,XGID,Tax1_Rate,Tax2_Rate,Tax3_Rate FROM FeeScheduleDetailExp where FSExpID = '" + ddEFS.SelectedValue.Replace("'", "''") + "'"
					f_Dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)

					Dim noofrows As Integer
					noofrows = f_Dt.Rows.Count
					Dim rowsAffected As Short
					rowsAffected = 0
					If noofrows > 0 Then
						Do While rowsAffected < noofrows
							InExpID = f_Dt.Rows(rowsAffected).Item(0).ToString.Trim()
							InExpCost = f_Dt.Rows(rowsAffected).Item(1).ToString()
							InAmount = f_Dt.Rows(rowsAffected).Item(2).ToString()
							InEmpID = f_Dt.Rows(rowsAffected).Item(3).ToString.Trim()
							InExpMarkup = f_Dt.Rows(rowsAffected).Item(4).ToString()
							InEGID = f_Dt.Rows(rowsAffected).Item(5).ToString.Trim()
							InXgid = f_Dt.Rows(rowsAffected).Item(6).ToString.Trim()
							InTax1Rate = f_Dt.Rows(rowsAffected).Item(7).ToString()
							InTax2Rate = f_Dt.Rows(rowsAffected).Item(8).ToString()
							InTax3Rate = f_Dt.Rows(rowsAffected).Item(9).ToString()
							rowsAffected = rowsAffected + 1

							If InEmpID = txtEmp.Text.Trim() And InEmpID <> "" And InXgid = ddXGID.SelectedValue And InXgid <> "" Or InEGID = ddEmpGroupId.SelectedValue And InEGID <> "" And InXgid = ddXGID.SelectedValue And InXgid <> "" Then
								txtCost.Text = InExpCost
								txtMU.Text = InExpMarkup
								txtTax1.Text = InTax1Rate
								txtTax2.Text = InTax2Rate
								txtTax3.Text = InTax3Rate
							End If
						Loop
					End If
					txtUnit.Text = 1
					txtDone.Text = ""
				End If

			Catch ex As Exception
				gp_ExceptionHandler(ex, False, "")
			Finally
				gp_CloseReader(f_Reader)
			End Try
		End If
	End Sub

	Protected Sub ddXGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddXGID.SelectedIndexChanged

		fp_EFSExpGrp()

	End Sub

	''' <summary>
	''' Choosing a group clears the employee. For services, rates and hours are zeroed before the
	''' activity code is refreshed.
	''' </summary>
	Protected Sub ddEmpGroupId_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmpGroupId.SelectedIndexChanged
		If ddEmpGroupId.SelectedValue <> "" Then
			txtEmp.Text = ""

			If gridService.Visible = True Then
				txtRate.Text = 0
				TxtCostRate.Text = 0
				txtHrs.Text = 0
				fp_ActivityCode()
			Else
				fp_ExpenseCode()
			End If
		End If
	End Sub

	''' <summary>
	''' Activity-group counterpart of fp_EFSExpGrp: clears the activity code and sets the
	''' description from the group. It then scans the selected service fee schedule with the same
	''' employee-or-group rule, and each matching row sets the bill and cost rates and zeroes hours,
	''' so the last match wins. Nothing is reset when there is no match.
	''' </summary>
	Private Sub fp_SFS_ActGrp()
		Dim InActivityID As String
		Dim InFSBillRate As String
		Dim InEmployeeID As String
		Dim InEGID As String
		Dim InAGID As String
		Dim InFSCostRate As String
		If Not ddAGID.SelectedValue = "" Then
			txtact.Text = ""

			fs_SQL = "SELECT * FROM ActivityGroup WHERE AGID = '" + ddAGID.SelectedValue.Replace("'", "''") + "'"
			Try
				f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
				Do While f_Reader.Read
					txtDesc.Text = f_Reader.Item("AGDesc") & ""
				Loop
				gp_CloseReader(f_Reader)

				If Not ddSFS.SelectedValue = "" Then
					fs_SQL = "Select ActivityID,FSBillRate,EmployeeID,EGID,AGID,FSCostRate from FeeScheduleDetail where FSID = '" + ddSFS.SelectedValue.Replace("'", "''") + "'"
					f_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)

					Dim noofrows As Integer
					noofrows = f_Dt.Rows.Count
					Dim rowsAffected As Short
					rowsAffected = 0
					If noofrows > 0 Then
						Do While rowsAffected < noofrows
							InActivityID = f_Dt.Rows(rowsAffected).Item(0).ToString.Trim()
							InFSBillRate = f_Dt.Rows(rowsAffected).Item(1).ToString()
							InEmployeeID = f_Dt.Rows(rowsAffected).Item(2).ToString.Trim()
							InEGID = f_Dt.Rows(rowsAffected).Item(3).ToString.Trim()
							InAGID = f_Dt.Rows(rowsAffected).Item(4).ToString.Trim()
							InFSCostRate = f_Dt.Rows(rowsAffected).Item(5).ToString()
							rowsAffected = rowsAffected + 1
							If InEmployeeID = txtEmp.Text.Trim() And InEmployeeID <> "" And InAGID = ddAGID.SelectedValue And InAGID <> "" Or InEGID = ddEmpGroupId.SelectedValue And InEGID <> "" And InAGID = ddAGID.SelectedValue And InAGID <> "" Then
								txtHrs.Text = 0
								txtRate.Text = InFSBillRate
								TxtCostRate.Text = InFSCostRate
							End If
						Loop
					End If
				End If
			Catch ex As Exception
				gp_ExceptionHandler(ex, False, "")
			Finally
				gp_CloseReader(f_Reader)
			End Try
		End If
	End Sub

	Protected Sub ddAGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddAGID.SelectedIndexChanged

		fp_SFS_ActGrp()

	End Sub

#End Region

End Class
