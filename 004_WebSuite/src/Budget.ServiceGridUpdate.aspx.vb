' Runs the budget page's service (activity) grid: per-row rendering rules, paging, loading a
' selected row into the edit panel, closing the page and saving changes. Selecting a row stores
' the mode "Edit Activity" and the row's BAID in Session, and the update handlers later read that
' mode to decide which save routine runs. Permission flags held in Session and rate-visibility
' flags held in ViewState shape what each row and the footer show. When the query string has
' ProjectToBudget=true, paging and saving reload data through fp_GetBudgetDetailsForMain instead
' of the normal grid fills.
Option Explicit On
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web
Partial Public Class Budget
    Inherits BasePage


    ''' <summary>
    ''' Runs once per rendered grid item, so permission and column-visibility settings are reapplied
    ''' on every bind.
    ''' </summary>
    Protected Sub gridService_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridService.ItemDataBound
        ' Add the js attribute to the grid's delete button
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' DataGrid renders an empty cell as "&nbsp;", so a row whose first (BAID) cell is
            ' blank has nothing to delete and gets its delete link disabled.
            If e.Item.Cells(0).Text.Replace("&nbsp;", "").Trim <> "" Then

                ' The client-side confirm returns false when the user cancels, which stops the
                ' delete postback.
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")
            Else
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), LinkButton).Enabled = False
            End If
            If Not Session("DeleteRow_Budget") Then
                ' This runs after the blank-cell check, so a missing delete permission disables
                ' the link even on rows that do have a BAID.
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), LinkButton).ToolTip = "Delete disabled due to security reason,please contact system administrator."
            End If
            ' Hide the rate columns in a Service Activity DataGrid based on the checkbox status 'chkShowHide'
            gridService.Columns(GetDataGridBoundColumnIndexByName(gridService, "BARate")).Visible = CType(ViewState("ShowBillRate"), Boolean)
            ' Column visibility is set on the whole grid, not on one row, so every data row writes
            ' the same values again.
            gridService.Columns(GetDataGridBoundColumnIndexByName(gridService, "BACostRate")).Visible = CType(ViewState("ShowCostRate"), Boolean)
        ElseIf e.Item.ItemType = ListItemType.Header Then
            If ViewState("ShowBillRate") = False Then
                ' The header is bound before any data row, so the hidden class is applied to the
                ' header cells as soon as a rate flag is false.
                gridService.Columns(GetDataGridBoundColumnIndexByName(gridService, "BARate")).HeaderStyle.CssClass = "hiddenColumn"
            End If
            If ViewState("ShowCostRate") = False Then
                gridService.Columns(GetDataGridBoundColumnIndexByName(gridService, "BACostRate")).HeaderStyle.CssClass = "hiddenColumn"
            End If
        End If
        ' Enable or disable the Add New link here
        If e.Item.ItemType = ListItemType.Footer Then
            ' In the main project-to-budget mode the footer's add link is hidden, whatever the
            ' user's permissions.
            If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then
                CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Visible = False
            Else
                If Session("AllowUpdate_Budget") = True Then
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled = True
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).ToolTip = "Add new " & Session("Activity_CustomLabel")
                Else
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled = False
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).ToolTip = "Add is disabled due to security reason"
                End If
                ' The add link in the edit panel follows the footer link's enabled state, so both
                ' agree on permission.
                lnkAddNewActPnlEdit.Visible = CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled
                ' Visible is forced on only when the expense button is also enabled and the add
                ' link itself is enabled.
                If btnExpense.Enabled And CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled = True Then CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Visible = True
            End If
        End If

    End Sub

    Protected Sub gridService_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridService.PageIndexChanged
        Try
            ' The new page index must be set before rebinding, or the grid would show the old
            ' page.
            gridService.CurrentPageIndex = e.NewPageIndex

            ' A project-to-budget request with a project ID reloads through the main-budget path
            ' and returns before fp_FillServiceGrid runs.
            If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("budProjectID") IsNot Nothing AndAlso Request.QueryString("budProjectID") <> "" Then
                fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString, "", "")
                fp_disableDDsforMain(True)
                Exit Sub
            End If

            fp_FillServiceGrid()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub

    Private Sub gridService_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridService.SelectedIndexChanged
        Dim ls_Temp As String = ""

        ' Saving is turned off while a row is open for editing; Cancel stays available.
        lnkSave.Enabled = False
        lnkCancel.Enabled = True
        HideShowCombos()    ' Disable combos that are in the active 
        fp_ShowHideControls()   ' Hide/show certain optional columns 
        Session("BudgetMode") = "Edit Activity"
        ' The first cell holds the row's BAID, and the value returned by gf_IsGuidMalformed is
        ' kept in Session for the query below and for later updates.
        Session("BAID") = gf_IsGuidMalformed(gridService.SelectedItem.Cells(0).Text)

        ' Build sql select statement

        fs_SQL = "SELECT * FROM BudgetActivity " & _
                 "WHERE BAID = "

        ' JET needs a GUID literal while other providers get a quoted braced string; an ID X
        ' becomes " {guid {X}};" or " '{X}';".
        If UCase(Session("gs_DataProvider").ToString) = "JET" Then
            fs_SQL += " {guid {" & Session("BAID") & "}};"
        Else
            fs_SQL += " '{" & Session("BAID") & "}';"
        End If
        Try
            f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))

            While (f_Reader.Read())
                ' Appending "" turns a database null into an empty string before CStr, so null
                ' fields show as blank text boxes.
                txtEmp.Text = CStr((f_Reader.Item("EmployeeID") & ""))
                ddEmpGroupId.SelectedValue = CStr((f_Reader.Item("EGID") & ""))
                txtact.Text = CStr((f_Reader.Item("ActivityID") & ""))
                ddAGID.SelectedValue = CStr((f_Reader.Item("AGID") & ""))
                txtDesc.Text = CStr((f_Reader.Item("BADescription") & ""))
                txtHrs.Text = CStr((f_Reader.Item("BAHours") & ""))
                txtRate.Text = CStr((f_Reader.Item("BARate") & ""))
                TxtCostRate.Text = CStr((f_Reader.Item("BACostRate") & ""))
                txtDone.Text = CStr((f_Reader.Item("PercentComplete") & ""))
                If txtDone.Text = "" Then
                End If
                ls_Temp = CStr(f_Reader.Item("BAMemo") & "")
                If ls_Temp <> "" Then
                    ' The memo is converted from its stored rich-text form only when it is
                    ' non-empty.
                    ls_Temp = CRTF2Text(ls_Temp)
                End If
                txtBudget_ItemMemo.Text = ls_Temp
                txtTax1.Text = CStr((f_Reader.Item("BATax1_Rate") & ""))
                txtTax2.Text = CStr((f_Reader.Item("BATax2_Rate") & ""))
                txtTax3.Text = CStr((f_Reader.Item("BATax3_Rate") & ""))

                TxtOther1.Text = CStr((f_Reader.Item("Other1") & ""))
                TxtOther2.Text = CStr((f_Reader.Item("Other2") & ""))
                TxtOther3.Text = CStr((f_Reader.Item("Other3") & ""))
                ' Errors from custom-field validation are swallowed so that loading the remaining
                ' fields is not interrupted.
                Try
                    gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Page, True)
                Catch ex As Exception

                End Try

            End While
            ' The reader is closed here and again in Finally, so it is released on both the
            ' success and the error paths.
            gp_CloseReader(f_Reader)

            btnService.Enabled = True

            ' A row selected through a delete action is loaded and then removed right away;
            ' lnkDelete_Click is called with Nothing for both arguments.
            If ViewState("ActionSrvc") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)   ' Delete this item
            Else
                HideControls("Hide Grid", "Edit")
                ' Updating is allowed only when the Session update permission converts to True.
                lnkUpdate.Enabled = CBool(Session("AllowUpdate_Budget"))
                fp_ProjectInCumulative()
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            gp_CloseReader(f_Reader)
        End Try
    End Sub
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' If the edit panel is showing, Close only hides the panel; otherwise it leaves the page.
        If pnlEditPanel.Style("display").ToLower = "block" Then
            HideControls("Hide Edit Panel", "Edit")
        Else
            fp_NavigateToHome()
        End If
    End Sub
    Private Sub fp_NavigateToHome()
        ' Clears the cached table and this page's Session keys before the client navigates away.
        f_Dt = Nothing
        fp_KillSessionVariables()
        MaintainScrollPositionOnPostBack = False
        ' Budgets opened from an estimate or from a project get LogoutNavigator(true); all others
        ' call it without an argument.
        If (Request.Params("BgtCalledFrm") <> Nothing AndAlso Request.Params("BgtCalledFrm") = "Estimate") Or (Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Budget), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Budget), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub
    ''' <summary>
    ''' Removes sort, SQL, ID, mode and permission keys so the next budget opened starts from
    ''' defaults.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("fs_BudgExpOrderBy")
        Session.Remove("fs_BudgServOrderBy")
        Session.Remove("ls_BudgExpSql")
        Session.Remove("BudgetMode")
        Session.Remove("BEID")
        Session.Remove("BAID")
        Session.Remove("BudgetID")

        Session.Remove("BudgGridExp_LastSortField")
        Session.Remove("BudgGridExp_LastSortOrder")
        Session.Remove("BudgGridServ_LastSortOrder")
        Session.Remove("BudgGridServ_LastSortField")
        Session.Remove("ls_BudgServSql")

        Session.Remove("AllowToUse_Budget")
        Session.Remove("AllowToUse_Budget")
        Session.Remove("AllowUpdate_Budget")
        Session.Remove("AllowDelete_Budget")
        Session.Remove("AllowAddNew_Budget")
        Session.Remove("DeleteRow_Budget")
        Session.Remove("AllowReadUpdateDelete_Budget")
        Session.Remove("AllowPrint_Budget")
        Session.Remove("AllowUpdateApproved_Budget")
        Session.Remove("ServiceTb")
        Session.Remove("ExpenseTb")
        Session.Remove("AllowSubmit_Budget")
        Session.Remove("AllowApprove_Budget")
    End Sub
    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ' In main project-to-budget mode only the open activity or expense is saved and the main
        ' details are reloaded; the budget header itself is not updated.
        If Request.QueryString("ProjectToBudget") IsNot Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Request.QueryString("pType") IsNot Nothing AndAlso Request.QueryString("pType") = "Main" Then
            If Session("BudgetMode") = "Edit Activity" Then

                fp_UpdateBudgetActivity()
                fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString, "", "")
                fp_disableDDsforMain(True)
            ElseIf Session("BudgetMode") = "Edit Expense" Then
                fp_UpdateBudgetExpense()
                fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString, "", "")

                ' The main-mode dropdowns are disabled after saving an activity (True) but not
                ' after saving an expense (False).
                fp_disableDDsforMain(False)
            End If
            fp_ProjectInCumulative()
        Else
            fp_UpdateBudget()
        End If
    End Sub
    Private Sub fp_UpdateBudget()
        ' Updates an existing Budget 
        Dim ls_Msg, ls_TotalBudget As String
        Dim ld_TotalBudget As Double

        Try
            ' Without a selected budget, the user is shown a modal alert and nothing is saved.
            If ddBudgetId.SelectedValue = "" Then
                ls_Msg = "No " & Session("Budget_CustomLabel") & " Selected"
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_Msg & "'); </script>")
                Exit Sub
            End If

            If txtDone.Text.Trim = "" Then
            End If
            If txtMiscAmt.Text.Trim = "" Then
                ' A blank miscellaneous amount becomes "0" so that CDbl below does not fail on it.
                txtMiscAmt.Text = CStr(0)
            End If
            '*********   Update existing budget   *********
            fp_UpdateExistingBudget()
            Try
                ' Failures while writing the event log are ignored so they cannot block the
                ' update.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "Modify", ddBudgetId.SelectedValue.Trim + " ")
            Catch ex As Exception

            End Try
            ls_Msg = ""
            ' Save Employee details - Check for the employeeID, if it empty then don't save the details, but continue updating
            If Session("BudgetMode") = "Edit Activity" Or Session("BudgetMode") = "Edit Expense" Then
                ' An open activity or expense must have an employee ID or an employee group. If
                ' both are empty the user is alerted and the line item is not saved, but the
                ' budget header was already saved above.
                If (txtEmp.Text = "") And (ddEmpGroupId.SelectedValue = "") Then
                    ls_Msg = "You must enter a value for either " & Session("gs_Employee_CusLabels_0") & "ID or " & Session("gs_Employee_CusLabels_0") & " GroupID"
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Budget_CustomLabel") & "','" & ls_Msg & "'); </script>")
                    Exit Sub
                Else
                    If Session("BudgetMode") = "Edit Activity" Then

                        fp_UpdateBudgetActivity()
                    ElseIf Session("BudgetMode") = "Edit Expense" Then
                        fp_UpdateBudgetExpense()
                    End If
                End If
            End If

            ' SelectedIndex = -1 clears the selection after each rebind, so no row stays
            ' highlighted.
            fp_FillServiceGrid()    ' Repopulate grid because it could have changed
            gridService.SelectedIndex = -1

            fp_FillExpenseGrid()
            GridExpense.SelectedIndex = -1

            ' Labor, miscellaneous and expense totals are added, for example 1000 + 50 + 200 =
            ' 1250, and shown as currency.
            ld_TotalBudget = totalLab + CDbl(txtMiscAmt.Text) + totalExp
            ls_TotalBudget = Format(ld_TotalBudget, "currency")

            txtTotal.Text = ls_TotalBudget
            ' The miscellaneous box is reformatted as currency after its value has been used in
            ' the total.
            txtMiscAmt.Text = Format(txtMiscAmt.Text, "currency")
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
        End Try
    End Sub

End Class
