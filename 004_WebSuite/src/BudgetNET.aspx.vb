' Fills the budget line-item fields from activity, expense, employee and fee schedule records, and
' deletes budget lines or whole budgets. Activity and expense lookups first load defaults from the
' Activity or Expense row, then scan the selected fee schedule's detail rows, and matching rows
' override rate, hours, markup and taxes. The shared fields fs_SQL, f_Reader and f_Dt carry the
' current query, reader and table between methods, so each method closes the reader before opening
' another. Deletion removes rows, records ID history only when a row was actually deleted, writes
' an event log entry, then resets grid paging and selection before refilling the grids. Session
' supplies the "cnGlobal" connection, "gs_UserID" and the "BudgetMode" string that chooses which
' grid a delete targets.
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Math
Imports System
Imports System.IO

Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Configuration.ConfigurationManager
Imports Microsoft.office.Interop
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices
Imports Microsoft.Exchange.WebServices.Get
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports System.Web.UI.HtmlControls

Partial Public Class Budget
    Inherits BasePage
    ''' <summary>
    ''' Fills rate, cost rate, hours, description, taxes and memo for the activity in txtact.
    ''' Sources are applied in a fixed order: employee defaults, then activity values when
    ''' chkGetRatesFromActivity is checked, then fee schedule matches, then an employee fallback
    ''' when nothing matched. Each later step overwrites earlier ones.
    ''' </summary>
    Private Sub fp_ActivityCode()
        Dim HasRate As Boolean = False

        Try

            Dim FE_EmpGrp As Boolean
            Dim FE_Emp As Boolean
            FE_EmpGrp = False
            FE_Emp = False
            ' A Double set to Nothing holds 0, so 0 stands for "no activity rate". The later
            ' checks therefore copy only nonzero activity rates.
            Dim objdtlBillRate As Double = Nothing
            Dim objdtCostRate As Double = Nothing
            Dim strAllowZeroRateSettings As String
            ' The rate checks further down compare this value with "-1" to decide whether an exact
            ' "0" fee schedule rate may be copied. The default is "0".
            strAllowZeroRateSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")

            If txtact.Text.Trim() <> "" Then
                ddAGID.SelectedValue = ""
                If Not (txtEmp.Text = "") Then
                    ' Clearing the employee group when an employee is typed means the second
                    ' alternative of the fee schedule match cannot apply. That alternative needs a
                    ' non-empty EGID equal to this selection.
                    ddEmpGroupId.SelectedValue = ""
                    Try
                        fs_SQL = "Select * from Employee where EmployeeID = '" & txtEmp.Text.Trim().Replace("'", "''") & "'"

                        f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        ' If several rows come back, the last one read wins. If none come back,
                        ' the rate boxes keep whatever they held.
                        While f_Reader.Read
                            txtRate.Text = f_Reader.Item("EmpBillRate") & ""
                            TxtCostRate.Text = f_Reader.Item("EmpCostRate") & ""
                        End While

                        gp_CloseReader(f_Reader)
                        txtHrs.Text = 0
                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")
                    Finally
                        gp_CloseReader(f_Reader)
                    End Try
                End If

                fs_SQL = "SELECT * FROM Activity WHERE ActivityID = '" & txtact.Text.Trim().Replace("'", "''") & "'"

                f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                While f_Reader.Read
                    txtDesc.Text = f_Reader.Item("ActivityDescription") & ""
                    ' Activity hours and rates are read only when the checkbox is checked. DBNull
                    ' rates become 0 so they fall through to the nonzero test below.
                    If chkGetRatesFromActivity.Checked = True Then
                        txtHrs.Text = f_Reader.Item("AC_MinHours") & ""
                        objdtlBillRate = IIf(IsDBNull(f_Reader.Item("AC_BillRate")), 0, f_Reader.Item("AC_BillRate") & "")
                        objdtCostRate = IIf(IsDBNull(f_Reader.Item("AC_CostRate")), 0, f_Reader.Item("AC_CostRate") & "")
                    End If

                    txtTax1.Text = f_Reader.Item("Tax1_Rate") & ""
                    txtTax2.Text = f_Reader.Item("Tax2_Rate") & ""
                    txtTax3.Text = f_Reader.Item("Tax3_Rate") & ""
                    txtBudget_ItemMemo.Text = CRTF2Text(f_Reader.Item("AC_Memo") & "")
                End While

                gp_CloseReader(f_Reader)
                If Not IsDBNull(objdtlBillRate) Then
                    ' Example: employee bill rate 90 and activity bill rate 0 leaves 90. An
                    ' activity rate of 120 replaces it with 120.
                    If objdtlBillRate <> 0.0 Then
                        txtRate.Text = objdtlBillRate
                    End If
                End If

                If Not IsDBNull(objdtCostRate) Then
                    If objdtCostRate <> 0.0 Then
                        TxtCostRate.Text = objdtCostRate
                    End If
                End If

                If ddSFS.SelectedValue <> "" Then
                    ' Fee schedule rows are read positionally: 0 ActivityID, 1 FSBillRate, 2
                    ' EmployeeID, 3 EGID, 4 AGID, 5 FSMinHours, 6 FSCostRate. The Item indexes
                    ' below must follow this SELECT order.
                    fs_SQL = "SELECT ActivityID,FSBillRate,EmployeeID,EGID,AGID,FSMinHours,FSCostRate " & "FROM FeeScheduleDetail where FSID = '" & ddSFS.SelectedValue.Replace("'", "''") & "'"
                    f_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, CType(Session("MaximumRecords"), Integer), True)
                    Dim ds_RowCount As Integer = f_Dt.Rows.Count
                    Dim fs_ActivityID As String = ""
                    Dim fs_Rate As String = ""
                    Dim fs_GrpId As String = ""
                    Dim fs_FSCostRate As String = ""
                    If ds_RowCount > 0 Then
                        ' The row counter is Int16, so the loop's range is bounded by 32767 rows.
                        Dim ds_RowNo As Int16 = 0
                        While ds_RowNo < ds_RowCount
                            Dim fs_FSActivityID As String
                            Dim fs_FSHrs As String
                            Dim fs_FSRate As String
                            Dim fs_FSGrpID As String
                            Dim fs_FSGrpEmployeeId As String
                            Dim fs_FSEmployeeCostRate As String
                            Dim fs_FSAGID As String

                            fs_FSActivityID = f_Dt.Rows(ds_RowNo).Item(0).ToString.Trim()
                            fs_FSRate = f_Dt.Rows(ds_RowNo).Item(1).ToString()
                            fs_FSEmployeeCostRate = f_Dt.Rows(ds_RowNo).Item(6).ToString()
                            fs_FSGrpEmployeeId = f_Dt.Rows(ds_RowNo).Item(2).ToString().Trim()
                            fs_FSGrpID = f_Dt.Rows(ds_RowNo).Item(3).ToString().Trim()
                            fs_FSAGID = f_Dt.Rows(ds_RowNo).Item(4).ToString().Trim()
                            fs_FSHrs = f_Dt.Rows(ds_RowNo).Item(5).ToString()
                            ds_RowNo = ds_RowNo + 1

                            ' A row with no EmployeeID is a group row, and it applies when the
                            ' employee belongs to its EGID. A row with an EmployeeID applies only
                            ' to that exact employee. Each flag is set in the branch whose value
                            ' the IIf below reads for this row, so stale values from earlier rows
                            ' are not used.
                            If fs_FSGrpEmployeeId = "" Then
                                If CType(gf_ExecuteQueryScalar("Select count(*) from EmployeeGroupDetail where EGID= '" & fs_FSGrpID.Replace("'", "''") & "' and EmployeeID='" & txtEmp.Text.Trim().Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)), Double) > 0 Then
                                    FE_EmpGrp = True
                                Else
                                    FE_EmpGrp = False
                                End If
                            ElseIf fs_FSGrpEmployeeId = txtEmp.Text.Trim() Then
                                FE_Emp = True
                            Else
                                FE_Emp = False
                            End If

                            ' A row matches when it applies to the employee and either names this
                            ' activity or lists it in its activity group. It also matches when its
                            ' non-empty EGID equals the chosen employee group and its ActivityID
                            ' equals this activity. IIf and And evaluate every operand, so the
                            ' ActivityGroupDetail count query runs for every row.
                            If ((IIf(fs_FSGrpEmployeeId = "", FE_EmpGrp, FE_Emp)) And (fs_FSActivityID = txtact.Text.Trim() Or CType(gf_ExecuteQueryScalar("Select count(*) from ActivityGroupDetail where AGID= '" & fs_FSAGID.Replace("'", "''") & "' and ActivityID='" & txtact.Text.Trim().Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)), Double) > 0)) Or ((fs_FSGrpID = ddEmpGroupId.SelectedValue) And fs_FSGrpID <> "" And fs_FSActivityID = txtact.Text.Trim()) Then

                                ' Later matches overwrite earlier ones, so the last matching row
                                ' in table order decides. Example: a group row at 80 followed by
                                ' an employee row at 95 gives 95.
                                HasRate = True
                                If fs_FSHrs = "" Then
                                    txtHrs.Text = 0
                                Else
                                    txtHrs.Text = fs_FSHrs
                                End If

                                fs_Rate = fs_FSRate
                                fs_FSCostRate = fs_FSEmployeeCostRate

                            End If
                        End While
                    End If
                    If HasRate = True Then
                        ' Empty rates are never copied. Only the exact text "0" counts as zero.
                        ' Example: rate "0" with setting "0" keeps the previous rate, while
                        ' setting "-1" writes 0; "0.00" is always copied.
                        If fs_Rate <> "" AndAlso ((fs_Rate = "0" And strAllowZeroRateSettings = "-1") Or Not (fs_Rate = "0")) Then
                            txtRate.Text = fs_Rate
                        End If
                        If fs_FSCostRate <> "" AndAlso ((fs_FSCostRate = "0" And strAllowZeroRateSettings = "-1") Or Not (fs_FSCostRate = "0")) Then
                            TxtCostRate.Text = fs_FSCostRate 'this is employee's cost rate.
                        End If

                    End If
                    ' With no fee schedule match and the activity checkbox off, employee rates are
                    ' reloaded and hours reset to 0.
                    If HasRate = False Then
                        If chkGetRatesFromActivity.Checked = False Then
                            fs_SQL = "SELECT * FROM Employee WHERE EmployeeID = '" & txtEmp.Text.Trim().Replace("'", "''") & "'"
                            f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                            While f_Reader.Read
                                txtRate.Text = f_Reader.Item("EmpBillRate") & ""
                                TxtCostRate.Text = f_Reader.Item("EmpCostRate") & ""
                            End While
                            gp_CloseReader(f_Reader)
                            txtHrs.Text = 0
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The reader is closed here too, so an exception between opening and the explicit
            ' close still releases it.
            gp_CloseReader(f_Reader)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a single rate through pRate. The project's ACRateSwitch picks the activity rate when
    ''' it is set and true; otherwise the employee rate is used. When no row matches, or any step
    ''' throws, pRate keeps the value the caller passed in.
    ''' </summary>
    Private Sub fp_GetCostRateBillRateFromActEmp(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef pRate As Double, ByVal pIsBillRate As Boolean)
        Dim lReader As System.Data.IDataReader = Nothing

        Try
            Dim lsSQL As String
            Dim ACRateSwitch As Object

            lsSQL = "select ACRateSwitch from project where ProjectID='" & sProjectID.Trim().Replace("'", "''") & "'"
            ACRateSwitch = gf_ExecuteQueryScalar(lsSQL, CType(Session("cnGlobal"), OleDbConnection))

            ' Employee or Activity rate can be used
            If ACRateSwitch & "" <> "" AndAlso CType(ACRateSwitch, Boolean) Then
                ' If() turns a Nothing ActivityId into an empty string, so Replace does not fail.
                lsSQL = "SELECT AC_CostRate, AC_BillRate FROM Activity " & "WHERE ActivityID='" & If(ActivityId, "").Replace("'", "''") & "'"
                lReader = gf_ExecuteReader(lsSQL, CType(Session("cnGlobal"), OleDbConnection))

                While lReader.Read
                    If pIsBillRate = True Then
                        ' CDbl on a DBNull column throws. The empty Catch then leaves pRate at its
                        ' last assigned value.
                        pRate = CDbl(lReader!AC_BillRate)
                    Else
                        pRate = CDbl(lReader!AC_CostRate)
                    End If
                End While
            Else
                ' Only employees with IsSub = -1 are found. For others pRate is left unchanged.
                lsSQL = "SELECT EmpCostRate, EmpBillRate FROM Employee " & "WHERE IsSub=-1 AND EmployeeID='" & sEmployeeID.Trim().Replace("'", "''") & "'"

                lReader = gf_ExecuteReader(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                While lReader.Read
                    If pIsBillRate = True Then
                        pRate = CDbl(lReader!EmpBillRate)
                    Else
                        pRate = CDbl(lReader!EmpCostRate)
                    End If
                End While
            End If

        Catch ex As Exception
        Finally
            gp_CloseReader(lReader)
        End Try
    End Sub
    ''' <summary>
    ''' Fills description, cost, markup, taxes and memo for the expense in txtExp. Expense defaults
    ''' come first, and matching fee schedule rows from the selected expense schedule override them.
    ''' Units are then reset to 1 and Done is cleared.
    ''' </summary>
    Private Sub fp_ExpenseCode()
        Dim FE_EmpGrp As Boolean
        FE_EmpGrp = False
        Dim FE_Emp As Boolean
        FE_Emp = False
        If txtExp.Text.Trim() <> "" Then

            ddXGID.SelectedValue = ""

            Try
                ' Defaults come from the Expense row. If it is missing, the fields keep their
                ' previous text.
                fs_SQL = "SELECT * FROM Expense WHERE ExpID = '" & txtExp.Text.Trim().Replace("'", "''") & "'"
                f_Reader = gf_ExecuteReader(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                While f_Reader.Read

                    txtDesc.Text = f_Reader.Item("ExpDescription") & ""
                    txtCost.Text = f_Reader.Item("ExpCost") & ""
                    txtMU.Text = f_Reader.Item("ExpMarkup") & ""
                    txtTax1.Text = f_Reader.Item("Tax1_Rate") & ""
                    txtTax2.Text = f_Reader.Item("Tax2_Rate") & ""
                    txtTax3.Text = f_Reader.Item("Tax3_Rate") & ""
                    txtBudget_ItemMemo.Text = CRTF2Text(f_Reader.Item("Exp_Memo") & "")
                End While
                gp_CloseReader(f_Reader)

                If ddEFS.SelectedValue <> "" Then
                    ' Rows come in ExpID descending order. Since every match overwrites the
                    ' fields, the last matching row in that order wins.
                    fs_SQL = "Select ExpID,ExpCost,Amount,EmployeeID,FSExpMarkup,EGID,XGID,Tax1_Rate,Tax2_Rate,Tax3_Rate " & "from FeeScheduleDetailExp where FSExpID = '" & ddEFS.SelectedValue.Replace("'", "''") & "' order by ExpID desc"
                    f_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, CType(Session("MaximumRecords"), Integer), True)
                    Dim ds_RowCount As Integer = f_Dt.Rows.Count
                    If ds_RowCount > 0 Then
                        Dim ds_RowNo As Int16 = 0
                        While ds_RowNo < ds_RowCount
                            Dim fs_EXID As String
                            Dim fs_Rate As String
                            Dim fs_Hrs As String
                            Dim fs_GrpID As String
                            Dim fs_GrpEmployeeId As String
                            Dim fs_FSMarkUp As String
                            Dim fs_XGID As String
                            Dim fs_TAX1 As String
                            Dim fs_TAX2 As String
                            Dim fs_TAX3 As String

                            ' Positions follow the SELECT list: 0 ExpID, 1 ExpCost, 2 Amount, 3
                            ' EmployeeID, 4 FSExpMarkup, 5 EGID, 6 XGID, 7 to 9 the three tax
                            ' rates.
                            fs_EXID = f_Dt.Rows(ds_RowNo).Item(0).ToString.Trim()
                            fs_Rate = f_Dt.Rows(ds_RowNo).Item(1).ToString()
                            fs_Hrs = f_Dt.Rows(ds_RowNo).Item(2).ToString()
                            fs_GrpEmployeeId = f_Dt.Rows(ds_RowNo).Item(3).ToString().Trim()
                            fs_FSMarkUp = f_Dt.Rows(ds_RowNo).Item(4).ToString()
                            fs_GrpID = f_Dt.Rows(ds_RowNo).Item(5).ToString().Trim()
                            fs_XGID = f_Dt.Rows(ds_RowNo).Item(6).ToString().Trim()

                            fs_TAX1 = f_Dt.Rows(ds_RowNo).Item(7).ToString()
                            fs_TAX2 = f_Dt.Rows(ds_RowNo).Item(8).ToString()
                            fs_TAX3 = f_Dt.Rows(ds_RowNo).Item(9).ToString()

                            ds_RowNo = ds_RowNo + 1

                            ' Same employee and group test as for activities: a blank EmployeeID
                            ' row applies by EGID membership, otherwise only to the named
                            ' employee.
                            If fs_GrpEmployeeId = "" Then
                                If CType(gf_ExecuteQueryScalar("Select count(*) from EmployeeGroupDetail where EGID= '" & fs_GrpID.Replace("'", "''") & "' and EmployeeID='" & txtEmp.Text.Trim().Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)), Double) > 0 Then
                                    FE_EmpGrp = True
                                Else
                                    FE_EmpGrp = False
                                End If
                            ElseIf fs_GrpEmployeeId = txtEmp.Text.Trim() Then
                                FE_Emp = True
                            Else
                                FE_Emp = False
                            End If

                            ' A match requires the employee test plus either the same ExpID or
                            ' membership in the row's expense group. A non-empty EGID equal to the
                            ' chosen employee group with the same ExpID also matches.
                            If ((IIf(fs_GrpEmployeeId = "", FE_EmpGrp, FE_Emp)) And (fs_EXID = txtExp.Text.Trim() Or CType(gf_ExecuteQueryScalar("Select count(*) from ExpenseGroupDetail where XGID= '" & fs_XGID.Replace("'", "''") & "' and ExpID='" & txtExp.Text.Trim().Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)), Double) > 0)) Or ((fs_GrpID = ddEmpGroupId.SelectedValue) And fs_GrpID <> "" And fs_EXID = txtExp.Text.Trim()) Then
                                txtCost.Text = fs_Rate
                                txtMU.Text = fs_FSMarkUp
                                txtTax1.Text = fs_TAX1
                                txtTax2.Text = fs_TAX2
                                txtTax3.Text = fs_TAX3

                            End If
                        End While
                    End If
                End If

                txtUnit.Text = 1
                txtDone.Text = ""

                Dim InstrMU, lInstrTax1, lInstrTax2, InstrTax3, ExpCost As Double

                If txtCost.Text = "" Then
                    txtCost.Text = 0
                End If

                If txtMU.Text <> "" Then
                    ' Percent text is converted implicitly and divided by 100. Non-numeric text
                    ' throws, the empty Catch ends the method, and the remaining fields stay as
                    ' set.
                    InstrMU = (txtMU.Text) / 100
                Else
                    InstrMU = 0
                End If
                If txtTax1.Text <> "" Then
                    lInstrTax1 = (txtTax1.Text) / 100
                Else
                    lInstrTax1 = 0
                End If
                If txtTax2.Text <> "" Then
                    lInstrTax2 = (txtTax2.Text) / 100
                Else
                    lInstrTax2 = 0
                End If
                If txtTax3.Text <> "" Then
                    InstrTax3 = (txtTax3.Text) / 100
                Else
                    InstrTax3 = 0
                End If
                ' Markup is applied first, and the three taxes are summed rather than compounded.
                ' Example: 1 unit at cost 100, markup 10, tax1 5, tax2 0, tax3 0 gives 1 × 100 ×
                ' 1.1 × 1.05 = 115.5.
                ExpCost = (Convert.ToDouble(txtUnit.Text) * Convert.ToDouble(txtCost.Text) * (1 + InstrMU) * (1 + lInstrTax1 + lInstrTax2 + InstrTax3))
            Catch ex As Exception
            Finally
                gp_CloseReader(f_Reader)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected line, clears the edit mode, then puts the visible grid's side back into
    ''' add mode.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As System.Object,
                               ByVal e As System.EventArgs) Handles lnkDelete.Click

        fp_DeleteActivityExpense()

        ' Clearing the mode before the add call means a second click finds neither edit mode and
        ' shows the select-a-row alert.
        Session("BudgetMode") = ""

        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If

    End Sub
    ''' <summary>
    ''' Session "BudgetMode" decides whether the selected expense or activity row is deleted. Cell 0
    ''' of the selected grid item holds the line ID, which is wrapped in braces to match the stored
    ''' GUID text.
    ''' </summary>
    Private Sub fp_DeleteActivityExpense()

        Dim Itm As String

        Try
            If Session("BudgetMode") = "Edit Expense" Then
                If GridExpense.SelectedItem.Cells(0).Text <> "" Then
                    Itm = GridExpense.SelectedItem.Cells(0).Text
                    fs_SQL = "DELETE FROM BudgetExpense WHERE BEID ='{" & Itm.ToString().Replace("'", "''") & "}'"

                    ' History is recorded only when the DELETE reports at least one affected row.
                    If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), fs_SQL) > 0 Then
                        gp_ChangeIDHistoryAddRecord(1, "BudgetExpense", Itm.ToString(), Itm.ToString(), Session("gs_UserID").ToString())
                    End If

                    Try
                        ' A failure while writing the event log is swallowed so it cannot undo or
                        ' block the delete.
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "Delete", ddBudgetId.SelectedValue.Trim() & " " & txtExp.Text.Trim() & " " & ddXGID.SelectedValue.Trim())
                    Catch ex As Exception
                    End Try

                    ' The page and selection are reset before refilling, so the grid does not
                    ' point at the removed row or at a page that may no longer exist.
                    GridExpense.CurrentPageIndex = 0
                    GridExpense.SelectedIndex = -1
                    fp_FillExpenseGrid()
                    HideShowCombos()

                End If
            ElseIf Session("BudgetMode") = "Edit Activity" Then
                If gridService.SelectedItem.Cells(0).Text <> "" Then
                    Itm = gridService.SelectedItem.Cells(0).Text
                    fs_SQL = "DELETE FROM BudgetActivity WHERE BAID  ='{" & Itm.ToString().Replace("'", "''") & "}'"

                    If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), fs_SQL) > 0 Then
                        gp_ChangeIDHistoryAddRecord(1, "BudgetActivity", Itm.ToString(), Itm.ToString(), Session("gs_UserID").ToString())
                    End If

                    Try
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "Delete", ddBudgetId.SelectedValue.Trim() & " " & txtact.Text.Trim() & " " & ddAGID.SelectedValue.Trim())
                    Catch ex As Exception
                    End Try

                    gridService.CurrentPageIndex = 0
                    gridService.SelectedIndex = -1
                    fp_FillServiceGrid()
                    HideShowCombos()

                End If
            Else
                ' Neither edit mode is active, so no row is selected and an alert is shown instead
                ' of deleting.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','Please select a row to delete.'); </script>")
                Exit Sub
            End If

        Catch ex As Exception
        Finally
            Itm = Nothing
        End Try
    End Sub

    Private Sub lnkDeleteBudget_Click(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs) Handles lnkDeleteBudget.Click
        ' Nothing is deleted unless a budget is selected.
        If ddBudgetId.SelectedIndex <> -1 Then fp_DeleteBudget()
    End Sub
    ''' <summary>
    ''' Deletes the selected budget and then its activity and expense lines. Each grid is refilled
    ''' after its lines go, the budget details are reloaded, projects are unlinked, and linked files
    ''' are checked.
    ''' </summary>
    Private Sub fp_DeleteBudget()
        Dim budgetid As String = ddBudgetId.SelectedValue
        ' The item text is saved before fp_FillCombos rebuilds the list, because the linked-file
        ' count below needs it after the budget is gone.
        ViewState("budgIdSelItem") = ddBudgetId.SelectedItem.Text.Trim()
        Dim Result As Integer

        Try

            fs_SQL = "DELETE FROM budget WHERE BudgetID='" & budgetid.Replace("'", "''") & "'"

            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), fs_SQL) > 0 Then
                ' History is written only when the budget row was actually deleted. The line
                ' deletes that follow run either way.
                gp_ChangeIDHistoryAddRecord(1, "budget", budgetid, budgetid, Session("gs_UserID").ToString())
            End If
            fp_FillCombos()

            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "Delete", budgetid & " ")
            Catch ex As Exception
            End Try

            fs_SQL = "DELETE FROM BudgetActivity WHERE BudgetID='" & budgetid.Replace("'", "''") & "'"

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), fs_SQL)

            gridService.CurrentPageIndex = 0
            gridService.SelectedIndex = -1
            fp_FillServiceGrid()

            fs_SQL = "DELETE FROM BudgetExpense WHERE BudgetID='" & budgetid.Replace("'", "''") & "'"

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), fs_SQL)

            GridExpense.CurrentPageIndex = 0
            GridExpense.SelectedIndex = -1
            fp_FillExpenseGrid()

            fp_SelectBudgetDetails()

            ' Projects that referenced this budget get a NULL BudgetID, so none keeps an ID that
            ' no longer exists.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Update Project set BudgetID=NULL WHERE BudgetID='" & budgetid.Replace("'", "''") & "'")

            ' Result is filled by reference with the number of files linked to the saved budget
            ' text.
            gf_GetLinkFilesCount(13, Me.ViewState("budgIdSelItem"), Result)
            If Result > 0 Then
                ' The confirm message is shown only when at least one file was linked. The
                ' response goes to the "hid_f" field.
                BQJavaScriptGlobalLib.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")
            End If

        Catch ex As Exception
        Finally
        End Try
    End Sub
End Class
