Imports System.Data.OleDb

Partial Public Class Estimate
    Inherits BasePage

    Private Sub gridExpense_Init(sender As Object, e As EventArgs) Handles GridExpense.Init
        ' Applies the shared decimal formatter to expense columns 4 and 5, paired by position with
        ' the labels "Unit" and "Cost".
        mdlWebUI.gf_ApplyDecimalFormatterToGridColumn(New Object() {GridExpense.Columns(4), GridExpense.Columns(5)}, New Object() {"Unit", "Cost"}, False)

    End Sub

    'Invokes while an item is clicked on the expense grid
    Private Sub GridExpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridExpense.SelectedIndexChanged
        Dim ls_sql As String
        Dim ls_memo As String
        Dim ld_markup, ld_tax1rate, ld_tax2rate, ld_tax3rate As Double
        ' The 45px top margin is added on every path that opens the edit panel: selecting an
        ' expense, selecting an activity, and adding an activity.
        pnlMain.Attributes.CssStyle.Add("margin-Top", "45px")
        ls_memo = ""
        ' While a row is being edited, Save is off and Cancel is on. The Update button then
        ' commits the change through fp_UpdateEstimate.
        lnkSave.Enabled = False
        lnkCancel.Enabled = True
        fp_ShowHideControls()
        ' fp_UpdateEstimate reads this mode to decide which detail row to write back. "Edit
        ' Expense" routes it to fp_UpdateExpenseActivity.
        Session("EstimateMode") = "Edit Expense"
        ls_sql = ""
        ' The first cell of the selected row holds the BEID key. It is kept in session so it
        ' outlives this postback.
        Session("BEID") = GridExpense.SelectedItem.Cells(0).Text
        ' Single quotes are doubled before the key is put in the literal, so a value like a'b
        ' becomes a''b.
        ls_sql = "SELECT * FROM BudgetExpense WHERE BEID ='" & Replace(Session("BEID"), "'", "''") & "'"
        Try
            ' The reader is kept in the page field f_Reader and is closed in the Finally block,
            ' whether the load works or fails.
            f_Reader = mdlGDataAccess.gf_ExecuteReader(ls_sql, Session("cnGlobal"))
            ' If no row matches, the loop never runs and the form keeps its old values. If several
            ' rows match, each one overwrites the fields and the last one wins.
            While f_Reader.Read
                ' Appending "" turns a DBNull column into an empty string, so the text boxes never
                ' receive Nothing.
                txtExp.Text = f_Reader("ExpID") & ""
                txtDesc.Text = f_Reader("BEDescription") & ""
                txtUnit.Text = f_Reader("BEUnits") & ""
                txtCost.Text = f_Reader("BEAmt") & ""
                txtMU.Text = f_Reader("BEMarkup") & ""
                txtTax1.Text = f_Reader("BETax1_Rate") & ""
                txtTax2.Text = f_Reader("BETax2_Rate") & ""
                txtTax3.Text = f_Reader("BETax3_Rate") & ""
                txtDone.Text = f_Reader("PercentComplete") & ""
                ddXGID.SelectedValue = f_Reader("XGID") & ""
                ls_memo = f_Reader("BEMemo") & ""

                ' The memo goes through CRTF2Text only when it is non-empty, so an empty memo
                ' stays empty.
                If ls_memo <> "" Then
                    ls_memo = mdlGProc.CRTF2Text(ls_memo)
                End If

                txtEstimateItemMemo.Text = ls_memo

                TxtOther1.Text = f_Reader("Other1") & ""
                TxtOther2.Text = f_Reader("Other2") & ""
                TxtOther3.Text = f_Reader("Other3") & ""

                ' The last argument is True here and False in fp_UpdateBudgetActivity. Any
                ' exception from this check is swallowed, so a bad custom field does not stop the
                ' row from loading.
                Try
                    mdlGProc.gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateExpense"), ViewState("Other2TypeEstimateExpense"), ViewState("Other3TypeEstimateExpense"), Me.Page, True)
                Catch ex As Exception

                End Try

            End While

            ' Percentages become fractions, for example a markup of 15 gives 0.15. A blank box
            ' gives 0. Non-numeric text makes CDbl throw, which jumps to the outer Catch and skips
            ' the delete and hide steps below.
            If txtMU.Text <> "" Then
                ld_markup = CDbl(txtMU.Text) / 100
            Else
                ld_markup = 0
            End If

            If txtTax1.Text <> "" Then
                ld_tax1rate = CDbl(txtTax1.Text) / 100
            Else
                ld_tax1rate = 0
            End If

            If txtTax2.Text <> "" Then
                ld_tax2rate = CDbl(txtTax2.Text) / 100
            Else
                ld_tax2rate = 0
            End If
            If txtTax3.Text <> "" Then
                ld_tax3rate = CDbl(txtTax3.Text) / 100
            Else
                ld_tax3rate = 0
            End If

            ' Expenses link is enabled again once the row has loaded.
            lnkExpenses.Enabled = True
            ' Selecting a row also serves delete. When the action flag is "Delete", the row is
            ' loaded and then lnkDelete_Click runs at once, instead of showing the edit form.
            If ViewState("ActionExpense") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                'Calling this method to hide the grid
                HideControls("Hide Grid")
            End If
        Catch ex As Exception

        Finally
            ' The reader is closed on success, on a swallowed exception, and when the loop never
            ' ran.
            mdlGProc.gp_CloseReader(f_Reader)
        End Try
    End Sub

    Private Sub gridService_Init(sender As Object, e As EventArgs) Handles gridService.Init
        ' Only column 5 of the service grid gets the decimal formatter, with the label "Rate".
        mdlWebUI.gf_ApplyDecimalFormatterToGridColumn(New Object() {gridService.Columns(5)}, New Object() {"Rate"}, False)
    End Sub

    'Invokes on the Item Click
    Protected Sub gridService_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridService.ItemCommand
        Dim li_args As String
        ' The command argument picks the action. "SelectRow" and "DeleteRow" only set
        ' ViewState("ActionSrvc"), which gridService_SelectedIndexChanged reads afterwards.
        li_args = e.CommandArgument.ToString
        Select Case li_args
            Case "SelectRow"
                ViewState("ActionSrvc") = "Select"
            Case "DeleteRow"
                ViewState("ActionSrvc") = "Delete"
            Case "AddActivity"
                ' The form is cancelled first, so leftover values from an earlier edit are cleared
                ' before the new activity form is set up.
                pnlMain.Attributes.CssStyle.Add("margin-Top", "45px")
                'Call this function cancel the form
                fp_CancelEst()
                'Call this function to add a new activity
                fp_AddActivity()
                'Calling this method to Hide the grid
                HideControls("Hide Grid")
        End Select
    End Sub

    Protected Sub gridService_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridService.ItemDataBound
        ' Only the footer row carries the lnkAddNewAct link, so every other row type is ignored.
        If e.Item.ItemType = ListItemType.Footer Then  ' if we are in the footer
            ' When the page is opened with ProjectToEstimate=true and pType=Main, the add link is
            ' hidden. Both query values must be present and match.
            If (Not Request.QueryString("ProjectToEstimate") Is Nothing) AndAlso (Request.QueryString("ProjectToEstimate") = "true" _
                AndAlso (Not Request.QueryString("pType") Is Nothing) AndAlso Request.QueryString("pType") = "Main") Then
                CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Visible = False
            Else
                ' AllowUpdate_Estimate chooses which tooltip the add link shows.
                If (Session("AllowUpdate_Estimate") = True) Then
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled = True
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).ToolTip = "Add new " & Session("Activity_CustomLabel")
                Else
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled = True
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).ToolTip = "Add is disabled due to security reason"
                End If
                ' The toolbar's add link mirrors the footer link's Enabled state.
                lnkAddNewActivityEditTB.Visible = CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled
                ' The non-short-circuit And evaluates both sides. The footer link is made visible
                ' only when lnkExpenses is also enabled.
                If ((lnkExpenses.Enabled) And (CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Enabled)) Then
                    CType(e.Item.FindControl("lnkAddNewAct"), LinkButton).Visible = True
                End If
            End If
        End If
    End Sub

    'Invokes when a page is being clicked on the Activity grid
    Protected Sub gridService_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridService.PageIndexChanged
        Try
            ' The new page index must be set before the refill, so that fp_FillServiceGrid binds
            ' the requested page. Errors here are swallowed and the grid stays as it was.
            gridService.CurrentPageIndex = e.NewPageIndex
            fp_FillServiceGrid()
        Catch ex As Exception

        End Try

    End Sub

    'Invokes while an item is clicked on the activity grid
    Private Sub gridService_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridService.SelectedIndexChanged
        Dim ls_sql As String
        Dim ls_memo As String
        pnlMain.Attributes.CssStyle.Add("margin-Top", "45px")
        ls_memo = ""
        lnkSave.Enabled = False
        lnkCancel.Enabled = True
        fp_ShowHideControls()
        ' "Edit Activity" sends the next Update through fp_UpdateBudgetActivity.
        Session("EstimateMode") = "Edit Activity"
        ' The BAID key comes from cell 0 of the selected row. fp_UpdateBudgetActivity reads the
        ' same cell again rather than using this session value.
        Session("BAID") = gridService.SelectedItem.Cells(0).Text

        ls_sql = ""
        ls_sql = "SELECT * FROM BudgetActivity WHERE BAID ='" & Replace(Session("BAID"), "'", "''") & "' "
        Try
            f_Reader = mdlGDataAccess.gf_ExecuteReader(ls_sql, Session("cnGlobal"))
            ' Works like the expense loader: DBNull becomes an empty string, an empty result
            ' leaves the fields untouched, and the last matching row wins.
            While f_Reader.Read
                txtact.Text = f_Reader("ActivityID") & ""
                txtDesc.Text = f_Reader("BADescription") & ""
                txtHrs.Text = f_Reader("BAHours") & ""
                txtRate.Text = f_Reader("BARate") & ""
                txtDone.Text = f_Reader("PercentComplete") & ""
                ddAGID.SelectedValue = f_Reader("AGID") & ""
                ls_memo = f_Reader("BAMemo") & ""

                If ls_memo <> "" Then
                    ls_memo = mdlGProc.CRTF2Text(ls_memo)
                End If

                txtEstimateItemMemo.Text = ls_memo
                TxtOther1.Text = f_Reader("Other1") & ""
                TxtOther2.Text = f_Reader("Other2") & ""
                TxtOther3.Text = f_Reader("Other3") & ""

                Try
                    mdlGProc.gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateActivity"), ViewState("Other2TypeEstimateActivity"), ViewState("Other3TypeEstimateActivity"), Me.Page, True)
                Catch ex As Exception

                End Try

            End While
            lnkservices.Enabled = True
            ' When the item command set ActionSrvc to "Delete", the row is loaded and then deleted
            ' straight away instead of opening the edit form.
            If ViewState("ActionSrvc") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                'Calling this method to hide the grid
                HideControls("Hide Grid")
            End If
        Catch ex As Exception

        Finally
            mdlGProc.gp_CloseReader(f_Reader)
        End Try
    End Sub

    'Invokes while clicking on the close button
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' The close button works in two steps. If the edit panel is showing, it closes only the
        ' panel. Otherwise it leaves the page.
        If pnlEditPanel.Style("display").ToLower = "block" Then
            HideControls("Hide Edit Panel")
        Else
            fp_NavigateToHome()
        End If
    End Sub

    'Navigate to home page
    Private Sub fp_NavigateToHome()
        Dim li_calledfromBudget As Integer
        Dim li_fromProject As Integer
        ' The page's table field is cleared and the session state is removed before the client
        ' script navigates away.
        dt = Nothing
        fp_KillSessionVariables()
        Session("EstimateMode") = ""
        MaintainScrollPositionOnPostBack = False
        ' A missing EstCalledFrm counts as not called from Budget.
        If (Request.Params("EstCalledFrm") = Nothing OrElse Request.Params("EstCalledFrm") <> "Budget") Then
            li_calledfromBudget = 0
        Else
            li_calledfromBudget = 1
        End If
        If (Not Request.QueryString("ProjectToEstimate") Is Nothing AndAlso Request.QueryString("ProjectToEstimate") = "true") Then
            li_fromProject = 1
        Else
            li_fromProject = 0
        End If
        ' Or is applied to the 0/1 flags, and any non-zero result counts as True. For example,
        ' called from Budget (1) and not from a project (0) gives 1, so LogoutNavigator(true) is
        ' emitted.
        If (li_calledfromBudget Or li_fromProject) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

        End If

    End Sub

    'Invokes to kill all the session variables
    Private Sub fp_KillSessionVariables()
        ' Removes the cached SQL, sort and order-by settings for both grids, the edit keys and
        ' mode, the permission flags, and the cached grid tables, so the next visit rebuilds them.
        Session.Remove("fs_EstExpOrderBy")
        Session.Remove("fs_EstServOrderBy")
        Session.Remove("ls_EstServSql")
        Session.Remove("ls_EstExpSql")
        Session.Remove("EstimateMode")
        Session.Remove("BEID")
        Session.Remove("BAID")

        Session.Remove("EstGridExp_LastSortField")
        Session.Remove("EstGridExp_LastSortOrder")
        Session.Remove("EstGridServ_LastSortOrder")
        Session.Remove("EstGridServ_LastSortOrder")

        Session.Remove("AllowToUse_Estimate")
        Session.Remove("AllowUpdate_Estimate")
        Session.Remove("AllowDelete_Estimate")
        Session.Remove("DeleteRow_Estimate")
        Session.Remove("AllowReadUpdateDelete_Estimate")
        Session.Remove("AllowPrint_Estimate")
        Session.Remove("AllowUpdateApproved_Estimate")
        Session.Remove("AllowSubmit_Estimate")
        Session.Remove("AllowApprove_Estimate")
        Session.Remove("EstimateServTb")
        Session.Remove("EstimateExpTb")

    End Sub

    'Invokes after clicking on the update button
    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        Call fp_UpdateEstimate()
    End Sub

    'To update the estimate
    Private Sub fp_UpdateEstimate()
        Dim ls_LastUpdated As String
        Dim ls_sql As String
        Dim li_Approved As Int16
        Dim ldbl_totalAmount As Double
        Dim ls_message As String
        Try
            ls_LastUpdated = ""

            ' The date literal is built for the provider. SQL gets a quoted string, and any other
            ' provider gets #...# delimiters, as Access-style OleDb SQL expects.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ls_LastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
                Case Else
                    ls_LastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
            End Select
            ' Without a selected estimate nothing is written. An alert is registered and the
            ' method returns before any UPDATE runs.
            If ddEstimateId.SelectedValue = "" Then
                ls_message = "You can not Update without " & Session("Estimate_CustomLabel") & "ID "
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','No Estimate Selected'); </script>")
                Exit Sub
            End If

            If chkApprove.Checked = True Then
                ' A checked box is stored as -1, which is the value of True in VB, and an
                ' unchecked box as 0.
                li_Approved = -1
            Else
                li_Approved = 0
            End If

            ' A blank misc amount is set to 0, so both the SQL and the total below have a number
            ' to use.
            If txtMiscAmt.Text = "" Then
                txtMiscAmt.Text = 0
            End If

            ls_sql = ""
            ' The estimate header is always written first. The selected detail row is written only
            ' after that, according to the mode.
            ls_sql = "UPDATE Budget SET BudgetGroupDesc='" & txEstimateDesc.Text.Replace("'", "''") & "',EmployeeID ='" & txtcreatedby.Text.Trim.Replace("'", "''") & "',Status='" & ddStatus.SelectedValue.Replace("'", "''") & "',IsLocked =" & li_Approved & ",BudgetMiscAmt =" & gf_ConvertNumToUSDecimal(txtMiscAmt.Text) & ",LastUpdated=" & ls_LastUpdated & " WHERE BudgetID ='" & ddEstimateId.SelectedValue.Replace("'", "''") & "'"

            mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), ls_sql)

            ' When the mode is neither "Edit Activity" nor "Edit Expense", only the header is
            ' updated.
            If Session("EstimateMode") = "Edit Activity" Then
                Call fp_UpdateBudgetActivity()
            ElseIf Session("EstimateMode") = "Edit Expense" Then
                Call fp_UpdateExpenseActivity()
            End If
            'To fill the service grid with latest data
            Call fp_FillServiceGrid()
            ' Both grids are refilled and their selection is cleared, so no old row stays
            ' highlighted.
            gridService.SelectedIndex = -1
            'To fill the expense grid with latest data
            Call fp_FillExpenseGrid()
            GridExpense.SelectedIndex = -1
            ldbl_totalAmount = totalExp + Convert.ToDouble(txtMiscAmt.Text.Replace("$", "")) + totalLab
            ' Any exception in this method is caught and ignored, so a failed step leaves the rest
            ' of the work undone without telling the user.
            txtTotal.Text = FormatCurrency(ldbl_totalAmount, gs_DecimalPlacesForAmounts)
            txtMiscAmt.Text = FormatCurrency(txtMiscAmt.Text, gs_DecimalPlacesForAmounts)

            'To set the session variable
            Session("EstimateMode") = ""

            ' The mode is cleared just before this, so a later Update without a new selection
            ' writes only the header.
            HideControls("Hide Grid")

        Catch ex As Exception

        Finally

        End Try



    End Sub

    'Invokes while updating a budget activity
    Private Sub fp_UpdateBudgetActivity()

        ' The key is taken from the selected grid row, passed through gf_IsGuidMalformed, and then
        ' wrapped in braces in the WHERE clause.
        Dim ls_formatedBAID As String = gf_IsGuidMalformed(gridService.SelectedItem.Cells(0).Text)
        Dim ls_sql As String = ""
        Dim ls_LastUpdated As String = ""
        Dim ls_msg As String

        ' The update goes ahead if either an activity ID is typed or an activity group is chosen.
        ' Only when both are empty does the alert show and the method stop.
        If (txtact.Text = "" And ddAGID.SelectedValue = "") Then

            ls_msg = "You must enter a value for " & Session("Activity_CustomLabel") & "ID. "
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','" & ls_msg & "'); </script>")
            Exit Sub

        End If

        ' With False as the last argument, a failed custom-field check returns False and the
        ' method exits before any SQL runs.
        If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateActivity"), ViewState("Other2TypeEstimateActivity"), ViewState("Other3TypeEstimateActivity"), Me.Page, False) = False Then
            Exit Sub
        End If

        ls_LastUpdated = ""

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                ls_LastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
            Case Else
                ls_LastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
        End Select

        ' A blank percent-complete box leaves PercentComplete out of the SET list, so the stored
        ' value is kept. Otherwise it is written in US decimal form.
        If txtDone.Text.Trim = "" Then
            ' Apostrophes are doubled in the ID, group and description, but removed entirely from
            ' Other1 to Other3. The memo is passed through gf_CleanString instead.
            ls_sql = "UPDATE BudgetActivity SET ActivityID='" & txtact.Text.Trim.Replace("'", "''") & "',AGID='" & ddAGID.SelectedValue.Replace("'", "''") & "',BADescription='" & txtDesc.Text.Replace("'", "''") & _
            "',BAHours=" & gf_ConvertNumToUSDecimal(txtHrs.Text) & _
            ",BARate=" & gf_ConvertNumToUSDecimal(txtRate.Text) & _
            ",Other1='" & TxtOther1.Text.Replace("'", "") & _
            "',Other2='" & TxtOther2.Text.Replace("'", "") & _
            "',Other3='" & TxtOther3.Text.Replace("'", "") & _
            "',BAMemo='" & gf_CleanString(txtEstimateItemMemo.Text.Trim) & "',LastUpdated=" & ls_LastUpdated & _
            " WHERE BAID ='{" & ls_formatedBAID & "}'"
        Else
            ls_sql = "UPDATE BudgetActivity SET ActivityID='" & txtact.Text.Trim.Replace("'", "''") & "',AGID='" & ddAGID.SelectedValue.Replace("'", "''") & "',BADescription='" & txtDesc.Text.Replace("'", "''") & _
            "',BAHours=" & gf_ConvertNumToUSDecimal(txtHrs.Text) & _
            ",BARate=" & gf_ConvertNumToUSDecimal(txtRate.Text) & _
            ",Other1='" & TxtOther1.Text.Replace("'", "") & _
            "',Other2='" & TxtOther2.Text.Replace("'", "") & _
            "',Other3='" & TxtOther3.Text.Replace("'", "") & _
            "',PercentComplete =" & gf_ConvertNumToUSDecimal(txtDone.Text) & _
            ",BAMemo='" & gf_CleanString(txtEstimateItemMemo.Text.Trim) & "',LastUpdated=" & ls_LastUpdated & _
            " WHERE BAID ='{" & ls_formatedBAID & "}'"
        End If

        ' The audit entry is written only after the UPDATE call returns. It records the user, the
        ' "Modify" action and the estimate ID, not the activity key.
        mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), ls_sql)

        'Write to the event audit log file
        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Estimate", "Modify", ddEstimateId.SelectedValue)
    End Sub

End Class
