' The partial Budget page's expense grid lists a budget's BudgetExpense rows one page at a time
' and shows a currency total for all of the budget's rows. When the page is opened from a project,
' the list can also include actual amounts summed from ExpenseLog. Row commands store an action
' flag in ViewState, and the selection handler reads that flag to either load the row into the
' edit fields or delete it. The query string keys pType, ProjectToBudget and budProjectID decide
' which query, which sort and which footer links apply. Session holds the connection, the
' provider, the permissions, the base query and the saved sort between postbacks. The service
' grid's init and command handlers work the same way as the expense grid's.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Math
Imports System.Web.UI.DataVisualization.Charting
Imports System.Configuration
Imports System.Web.Configuration
Imports System.Web.HttpServerUtility
Imports System.Web.Security

Partial Public Class Budget
    Inherits BasePage

    ''' <summary>
    ''' Builds the expense query in fs_SQL piece by piece, runs it for the current page only, caches
    ''' the result and binds it, then refreshes the total. The shared f_Reader is closed in Finally
    ''' because fp_calctotalExpAmt opens it.
    ''' </summary>
    Private Sub fp_FillExpenseGrid()
        Dim mlngRecordCount As Integer

        ' With pType=Main the method returns before any query runs, so the grid keeps whatever it
        ' already showed.
        If Not Request.QueryString("pType") Is Nothing Then
            If Request.QueryString("pType") = "Main" Then
                Exit Sub
            End If
        End If
        Try
            ' The row count goes to VirtualItemCount so the DataGrid pager knows how many pages
            ' there are while only one page of rows is fetched. Single quotes are doubled so the
            ' budget id stays inside the SQL literal.
            mlngRecordCount = gf_ExecuteQueryScalar("Select COUNT(*) FROM BudgetExpense where BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "';", Session("cnGlobal"), "Number")
            Me.GridExpense.VirtualItemCount = mlngRecordCount

            ' CASE is used for the SQL provider and IIf for the other provider. In both, Employee
            ' falls back to EGID and Expense to XGID when the direct id is empty, or NULL because
            ' a NULL comparison is not true. This gives one sortable column whether a row names a
            ' person or a group.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                'modifid the query so records could be sorted ascending by alphanumeric.
                Me.fs_SQL = "SELECT CASE WHEN(BudgetExpense.EmployeeID <> '') THEN BudgetExpense.EmployeeID ELSE BudgetExpense.EGID END AS Employee, "
                Me.fs_SQL &= "CASE WHEN(BudgetExpense.ExpID <> '') THEN BudgetExpense.ExpID ELSE BudgetExpense.XGID END AS Expense, "
            Else
                'modifid the query so records could be sorted ascending by alphanumeric.
                Me.fs_SQL = "SELECT IIf(BudgetExpense.EmployeeID <> '', BudgetExpense.EmployeeID, BudgetExpense.EGID) AS Employee,"
                Me.fs_SQL &= "IIf(BudgetExpense.ExpID <> '', BudgetExpense.ExpID, BudgetExpense.XGID) AS Expense, "
            End If
            ' The raw id columns are still selected so the grid can bind to them alongside the
            ' combined Employee and Expense columns.
            Me.fs_SQL &= "BudgetExpense.EmployeeID, BudgetExpense.EGID, BudgetExpense.ExpID, BudgetExpense.XGID, BudgetExpense.BEDescription, "

            Me.fs_SQL &= "BudgetExpense.BEUnits, BudgetExpense.BEAmt, BudgetExpense.BEMarkup, BudgetExpense.BETax1_Rate, BudgetExpense.BETax2_Rate, " &
                         "BudgetExpense.BETax3_Rate, BudgetExpense.BudgetID, BudgetExpense.BEID, BudgetExpense.LastUpdated, BudgetExpense.QBLinkID, " &
                         "BudgetExpense.PercentComplete, BudgetExpense.BEMemo, "
            Me.fs_SQL &= "BudgetExpense.Other1, BudgetExpense.Other2, BudgetExpense.Other3 "
            'modified query by adding additional fields.
            Dim strFrom As String = ""
            ' ProjectID stays empty unless budProjectID is present and non-blank. It is emitted as
            ' a constant column in both branches below, so the grid always has a ProjectID field.
            Dim ProjectID As String = ""
            If Not Request.QueryString("budProjectID") Is Nothing Then
                If Request.QueryString("budProjectID").ToString <> "" Then
                    ProjectID = Request.QueryString("budProjectID").ToString().Replace("'", "''")
                End If
            End If
            ' Actuals are joined only when ProjectToBudget=true and pType=NonMain. Every other
            ' case takes the Else branch, which gives the same three columns as zeros so the grid
            ' binds the same way.
            If Not Request.QueryString("ProjectToBudget") Is Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "NonMain" Then
                '*11-17-2008 added additional fields from actual.
                Me.fs_SQL &= ",BActual.ELChargeAmount,BActual.ELCostAmount,BActual.ActualUnits, '" & ProjectID & "' AS ProjectID "
                strFrom = " FROM BudgetExpense  "
                Me.fs_SQL &= strFrom
                Me.fs_SQL &= "LEFT JOIN ("
                ' The outer derived table, BActual, collapses the per-employee and per-expense
                ' sums into one row per BEID.
                Me.fs_SQL &= "Select  BEID,SUM(BDF.CostAmount) AS ELCostAmount,SUM(BDF.ChargeAmount) AS ELChargeAmount, SUM(BDF.ActualUnits) AS ActualUnits  "
                Me.fs_SQL &= "FROM ("
                ' The inner table, BDF, totals log entries for each resolved employee and expense
                ' pair of a budget row. CostAmount is the sum of ELCost*ELUnits, while
                ' ChargeAmount and ActualUnits are plain sums.
                Me.fs_SQL &= "Select BD.EmployeeID,BD.ExpID,BD.EGID,XGID,BEID,SUM(ELCost*ELUnits) as CostAmount,"
                Me.fs_SQL &= "Sum(ELChgAmt) AS ChargeAmount,SUM(ELUnits) AS ActualUnits  FROM ExpenseLog EL INNER JOIN "
                ' BD turns each budget row into concrete employee and expense ids. A group id is
                ' expanded through EmployeeGroupDetail or ExpenseGroupDetail into one row per
                ' member, and a direct id wins when it is filled. For example, a row with a
                ' 3-member employee group and a direct ExpID gives 3 BD rows, and each is matched
                ' against the log.
                Me.fs_SQL &= "(Select "
                'modified the query so records could be sorted alphanumerically.
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    Me.fs_SQL &= " CASE WHEN BA.EmployeeID='' OR BA.EmployeeID IS null THEN EGD.EmployeeID  ELSE BA.EmployeeID END AS EmployeeID,"
                    Me.fs_SQL &= "CASE WHEN BA.ExpID='' OR BA.ExpID IS NUll THEN XGD.ExpID ELSE BA.ExpID END AS ExpID,"
                Else
                    Me.fs_SQL &= " IIF ( BA.EmployeeID='' OR ISNULL(BA.EmployeeID ) , EGD.EmployeeID  , BA.EmployeeID ) AS EmployeeID,"
                    Me.fs_SQL &= "IIF ( BA.ExpID='' OR ISNULL(BA.ExpID) , XGD.ExpID , BA.ExpID ) AS ExpID,"
                End If
                Me.fs_SQL &= "EGD.EGID,XGD.XGID, BA.BEID "
                Me.fs_SQL &= "FROM ((BudgetExpense BA  LEFT JOIN   EmployeeGroupDetail EGD ON BA.EGID=EGD.EGID ) "
                Me.fs_SQL &= "LEFT JOIN ExpenseGroupDetail XGD ON  XGD.XGID =BA.XGID) "
                ' A log entry counts toward a budget row only when both its EmployeeID and its
                ' ExpID match one resolved BD pair.
                Me.fs_SQL &= "WHERE BudgetID='" & ddBudgetId.SelectedValue.Replace("'", "''") & "') BD ON EL.EmployeeID=BD.EmployeeID  AND EL.ExpID=BD.ExpID "
                'added the condition to match the ProjectID
                Me.fs_SQL &= " WHERE EL.ProjectID='" & Request.QueryString("budProjectID").ToString().Replace("'", "''") & "' "
                Me.fs_SQL &= "Group BY BD.EmployeeID,BD.ExpID,BD.EGID,XGID,BEID) BDF  Group BY BEID "
                ' A LEFT JOIN keeps budget rows that have no matching log entries; their actual
                ' columns come back NULL.
                Me.fs_SQL &= ") BActual ON BudgetExpense.BEID=BActual.BEID "
            Else
                '*11-17-2008 added additional fields from actual.
                Me.fs_SQL &= ",0 AS ELChargeAmount,0 AS ELCostAmount, 0 AS ActualUnits, '" & ProjectID & "' AS ProjectID "
                strFrom = "FROM BudgetExpense  "
                Me.fs_SQL &= strFrom
            End If
            ' The budget filter goes after any join, so it applies to the outer BudgetExpense
            ' rows.
            fs_SQL &= " WHERE BudgetExpense.BudgetID = '" & ddBudgetId.SelectedValue.Replace("'", "''") & "'"
            ' added session state for dynamic sorting
            Session("ls_BudgExpSql") = fs_SQL
            ' The saved sort text is appended as it stands, so it must carry its own leading "
            ' ORDER BY". When it is empty or rejected, the newest LastUpdated rows come first.
            If Session("fs_BudgExpOrderBy") <> "" Then 'Sort Column and Order
                ' False selects the expense-grid column names for the check.
                If fp_ValidSortExpression(Session("fs_BudgExpOrderBy").ToString(), False) Then
                    fs_SQL &= Session("fs_BudgExpOrderBy")
                Else
                    fs_SQL &= " ORDER BY LastUpdated DESC"
                End If
            Else
                fs_SQL &= " ORDER BY LastUpdated DESC"
            End If

            ' Fetches page CurrentPageIndex with 10 rows per page, capped by MaximumRecords. The
            ' table is also kept in Session("ExpenseTb").
            f_Dt = gf_GetDataTable(Session("cnGlobal"), fs_SQL, Me.GridExpense.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            Session("ExpenseTb") = f_Dt
            gp_BindGrid(Me.GridExpense, f_Dt)
            ' The total is computed over every row of the budget, not just the page being shown.
            fp_calctotalExpAmt()
            fp_FillAmtGridColumn("Expenses", Nothing)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)

        End Try
    End Sub
    ''' <summary>
    ''' Sums the cost of each row as units * amount * (1 + markup%) * (1 + tax1% + tax2% + tax3%).
    ''' The three taxes are added together rather than compounded. For example, 2 units at 50 with
    ''' 10% markup and taxes of 5% and 3% give 100 * 1.10 * 1.08 = 118.8. The result is stored in
    ''' totalExp and shown in txtExpTotal with gs_DecimalPlacesForAmounts decimals.
    ''' </summary>
    Private Sub fp_calctotalExpAmt()
        Dim TotalCost As Double = 0
        Dim currentCost As Double = 0
        Dim currentmarkup As Double
        Dim currentTax1, currentTax2, currentTax3 As Double
        currentmarkup = 0
        currentTax1 = 0
        currentTax2 = 0
        currentTax3 = 0
        Dim currentReg As Double
        Dim currentUnit As Double

        ' If anything inside the Try throws, the method exits without output, and txtExpTotal and
        ' totalExp keep their previous values.
        Try
            fs_SQL = "SELECT BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate from BudgetExpense where BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "'"
            f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))

            While f_Reader.Read
                ' A NULL becomes 0, so a missing unit count or amount zeroes that row and a
                ' missing rate adds nothing.
                currentUnit = IIf(IsDBNull(f_Reader("BEUnits")), 0, f_Reader("BEUnits"))
                currentReg = IIf(IsDBNull(f_Reader("BEAmt")), 0, f_Reader("BEAmt"))
                currentmarkup = IIf(IsDBNull(f_Reader("BEMarkup")), 0, f_Reader("BEMarkup"))
                currentTax1 = IIf(IsDBNull(f_Reader("BETax1_Rate")), 0, f_Reader("BETax1_Rate"))
                currentTax2 = IIf(IsDBNull(f_Reader("BETax2_Rate")), 0, f_Reader("BETax2_Rate"))
                currentTax3 = IIf(IsDBNull(f_Reader("BETax3_Rate")), 0, f_Reader("BETax3_Rate"))
                ' Rates are stored as percentages and are turned into fractions here, so 10
                ' becomes 0.10.
                If Not IsDBNull(currentmarkup) Then
                    currentmarkup = currentmarkup / 100
                End If
                If Not IsDBNull(currentTax1) Then
                    currentTax1 = currentTax1 / 100
                End If
                If Not IsDBNull(currentTax2) Then
                    currentTax2 = currentTax2 / 100
                End If
                If Not IsDBNull(currentTax3) Then
                    currentTax3 = currentTax3 / 100
                End If
                currentCost = currentUnit * currentReg * (1 + currentmarkup) * (1 + currentTax1 + currentTax2 + currentTax3)
                TotalCost += currentCost
            End While
            gp_CloseReader(f_Reader)
            totalExp = TotalCost
            txtExpTotal.Text = FormatCurrency(TotalCost, gs_DecimalPlacesForAmounts)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether a saved sort may be reused. With ProjectToBudget=true every sort is
    ''' accepted. Otherwise a sort that names an actuals column or ProjectID is rejected.
    ''' IsServiceGrid picks the service names, such as ActualHours, or the expense names, such as
    ''' ActualUnits. The check is a case-sensitive substring match.
    ''' </summary>
    Private Function fp_ValidSortExpression(ByVal savedSortExpression As String, ByVal IsServiceGrid As Boolean) As Boolean
        If Not Request.QueryString("ProjectToBudget") Is Nothing Then
            If Request.QueryString("ProjectToBudget") = "true" Then
                Return True
            End If
        End If
        If IsServiceGrid Then
            If savedSortExpression.Contains("CostAmount") Or savedSortExpression.Contains("ChargeAmount") Or savedSortExpression.Contains("ActualHours") Or savedSortExpression.Contains("ProjectID") Then
                Return False
            Else
                Return True
            End If
        Else
            If savedSortExpression.Contains("ELCostAmount") Or savedSortExpression.Contains("ELChargeAmount") Or savedSortExpression.Contains("ActualUnits") Or savedSortExpression.Contains("ProjectID") Then
                Return False
            Else
                Return True
            End If

        End If
    End Function

    ''' <summary>
    ''' Passes Nothing for both arguments, so lnkDelete_Click must not depend on its sender or event
    ''' args.
    ''' </summary>
    Protected Sub GridExpense_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.DeleteCommand
        Me.lnkDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Only records the requested action in ViewState("ActionExpense"). The DataGrid raises
    ''' ItemCommand before SelectedIndexChanged, so GridExpense_SelectedIndexChanged sees the flag
    ''' and chooses between edit and delete.
    ''' </summary>
    Protected Sub GridExpense_ItemCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.ItemCommand
        Dim strCommand As String = e.CommandArgument.ToString()
        Select Case strCommand
            Case "SelectRow"
                Me.ViewState("ActionExpense") = "Select"
            Case "DeleteRow"
                Me.ViewState("ActionExpense") = "Delete"
            ' Clears the form and opens it in New mode. Update is disabled because no existing row
            ' is loaded.
            Case "AddExpense"
                Me.fp_CancelBud()
                Me.fp_EnableControls()
                Me.fp_AddExpense()
                Me.HideControls("Hide Grid", "New")
                lnkUpdate.Enabled = False
        End Select
    End Sub

    Protected Sub GridExpense_ItemDataBound(sender As System.Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridExpense.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' The DataGrid renders an empty cell as &nbsp;. A row with no BEID in cell 0 gets its
            ' delete link disabled, and other rows get a confirm prompt.
            If e.Item.Cells.Item(0).Text.Replace("&nbsp;", "").Trim <> "" Then
                CType(e.Item.FindControl("imgDeleteButtonExpense"), System.Web.UI.WebControls.LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")
            Else
                CType(e.Item.FindControl("imgDeleteButtonExpense"), System.Web.UI.WebControls.LinkButton).Enabled = False
            End If
            'disable deleting from expense grid if the user has no delete right
            If Not Session("DeleteRow_Budget") Then
                CType(e.Item.FindControl("imgDeleteButtonExpense"), System.Web.UI.WebControls.LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButtonExpense"), System.Web.UI.WebControls.LinkButton).ToolTip = "Delete disabled due to security reason, please contact system administrator!!."
            End If

        End If

        ' In ProjectToBudget Main mode the footer's add link is hidden, and the permission and
        ' visibility logic below is skipped.
        If e.Item.ItemType = ListItemType.Footer Then
            If Not Request.QueryString("ProjectToBudget") Is Nothing Then
                If Request.QueryString("ProjectToBudget") = "true" Then
                    If Not Request.QueryString("pType") Is Nothing Then
                        If Request.QueryString("pType") = "Main" Then
                            CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).Visible = False
                            Return
                        End If
                    End If
                End If
            End If
            If Session("AllowUpdate_Budget") = True Then
                CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).Enabled = True
                CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).ToolTip = "Add new " & Session("EC_CustomLabel")
            Else
                CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).Enabled = False
                CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).ToolTip = "Add is disabled due to security reason"
            End If
            ' The edit panel's add link is shown only when the footer link was enabled.
            lnkAddNewExpPnlEdit.Visible = CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).Enabled

            ' The footer link is forced visible only when btnService is enabled as well.
            If btnService.Enabled And CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).Enabled Then
                CType(e.Item.FindControl("lnkAddNewExp"), System.Web.UI.WebControls.LinkButton).Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the grid for the new page index. Any exception is swallowed, so the page stays as it
    ''' was.
    ''' </summary>
    Protected Sub GridExpense_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridExpense.PageIndexChanged
        Try
            Me.GridExpense.CurrentPageIndex = e.NewPageIndex
            Me.fp_FillExpenseGrid()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected BudgetExpense row, found by the BEID in cell 0, into the edit controls.
    ''' It then either deletes the row or switches to Edit mode, depending on the flag set by
    ''' GridExpense_ItemCommand.
    ''' </summary>
    Private Sub GridExpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridExpense.SelectedIndexChanged
        Dim strmemo As String = ""
        Dim strTax1, strTax2, strTax3, strMU As Double
        lnkSave.Enabled = False
        lnkCancel.Enabled = True
        Me.HideShowCombos()
        Me.fp_ShowHideControls()
        Session("BudgetMode") = "Edit Expense"

        ' BEID is kept in Session so later update or delete handlers can find the row.
        Session("BEID") = GridExpense.SelectedItem.Cells(0).Text
        fs_SQL = "Select * from BudgetExpense where BEID ='" & CStr(Session("BEID")).Replace("'", "''") & "'"
        Try
            f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))

            Do While f_Reader.Read
                ' Appending "" turns a DBNull field into an empty string before it reaches a
                ' control.
                txtEmp.Text = f_Reader("EmployeeID") & ""
                ddEmpGroupId.SelectedValue = f_Reader("EGID") & ""
                txtExp.Text = f_Reader("ExpID") & ""
                ddXGID.SelectedValue = f_Reader("XGID") & ""

                txtDesc.Text = f_Reader("BEDescription") & ""
                txtUnit.Text = f_Reader("BEUnits") & ""
                txtCost.Text = f_Reader("BEAmt") & ""
                txtMU.Text = f_Reader("BEMarkup") & ""
                txtTax1.Text = f_Reader("BETax1_Rate") & ""
                txtTax2.Text = f_Reader("BETax2_Rate") & ""
                txtTax3.Text = f_Reader("BETax3_Rate") & ""
                txtDone.Text = f_Reader("PercentComplete") & ""
                TxtOther1.Text = f_Reader("Other1") & ""
                TxtOther2.Text = f_Reader("Other2") & ""
                TxtOther3.Text = f_Reader("Other3") & ""

                Try
                    ' Any exception from validating the custom fields is ignored, so loading the
                    ' row continues.
                    gf_ValidateCustomFields(TxtOther1, _
                          TxtOther2, _
                          TxtOther3, _
                          ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Me.Page, True)
                Catch ex As Exception
                End Try

                If txtDone.Text = "" Then
                End If
                ' A percentage is divided by 100 through VB's implicit string-to-Double
                ' conversion, which throws on non-numeric text; empty text gives 0.
                If txtMU.Text <> "" Then
                    strMU = txtMU.Text / 100
                Else
                    strMU = 0
                End If

                If txtTax1.Text <> "" Then
                    strTax1 = txtTax1.Text / 100
                Else
                    strTax1 = 0
                End If
                If txtTax2.Text <> "" Then
                    strTax2 = txtTax2.Text / 100
                Else
                    strTax2 = 0
                End If
                If txtTax3.Text <> "" Then
                    strTax3 = txtTax3.Text / 100
                Else
                    strTax3 = 0
                End If

                strmemo = f_Reader("BEMemo") & ""
                If strmemo <> "" Then
                    ' The memo column holds RTF, which CRTF2Text turns into plain text for the
                    ' textbox.
                    strmemo = CRTF2Text(strmemo)
                End If
                txtBudget_ItemMemo.Text = strmemo

            Loop
            gp_CloseReader(f_Reader)
            btnExpense.Enabled = True
            ' A Delete flag set by ItemCommand sends the freshly loaded row to lnkDelete_Click
            ' instead of opening the editor.
            If Me.ViewState("ActionExpense") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                HideControls("Hide Grid", "Edit")
                ' The Update link's state follows the AllowUpdate_Budget session flag.
                lnkUpdate.Enabled = Session("AllowUpdate_Budget") 'disable Update button when the user has no update rights
                fp_ProjectInCumulative()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)

        End Try
    End Sub

    ''' <summary>
    ''' Service-grid deletes share the same handler as the expense grid and pass no arguments.
    ''' </summary>
    Protected Sub gridService_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridService.DeleteCommand
        lnkDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Grid columns 7 and 8 are paired by position with the labels "Unit" and "Rate", so the
    ''' indexes must match the grid's column order.
    ''' </summary>
    Private Sub gridExpense_Init(sender As System.Object, e As System.EventArgs) Handles GridExpense.Init
        'format amount fields to have the same decimal places as set in application wide setting.
        Dim colRate() As Object = {GridExpense.Columns(7), GridExpense.Columns(8)}
        Dim colName() As Object = {"Unit", "Rate"}
        gf_ApplyDecimalFormatterToGridColumn(colRate, colName, False)
    End Sub

    ''' <summary>
    ''' Service-grid columns 8 and 9 are both formatted with the "Rate" label.
    ''' </summary>
    Private Sub gridService_Init(sender As System.Object, e As System.EventArgs) Handles gridService.Init
        'format amount fields to have the same decimal places as set in application wide setting.
        Dim colRate() As Object = {gridService.Columns(8), gridService.Columns(9)}
        Dim colName() As Object = {"Rate", "Rate"}
        gf_ApplyDecimalFormatterToGridColumn(colRate, colName, False)
    End Sub

    ''' <summary>
    ''' Same pattern as GridExpense_ItemCommand, but the flag goes to ViewState("ActionSrvc") and
    ''' the add branch prepares a new activity.
    ''' </summary>
    Protected Sub gridService_ItemCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridService.ItemCommand
        Dim strCommand As String = e.CommandArgument.ToString
        Select Case strCommand
            Case "SelectRow"
                Me.ViewState("ActionSrvc") = "Select"
            Case "DeleteRow"
                Me.ViewState("ActionSrvc") = "Delete"
            Case "AddActivity"
                Me.fp_CancelBud()
                Me.fp_EnableControls()
                Me.fp_AddActivity()
                Me.HideControls("Hide Grid", "New")
                lnkUpdate.Enabled = False
        End Select
    End Sub
End Class
