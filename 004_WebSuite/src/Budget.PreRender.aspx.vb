' Prepares the budget page's client-side behaviour just before rendering, handles the postbacks
' that change the service and expense filters, and switches the layout between the budget grids
' and the line edit panel. Session("BudgetMode") links most of it: it picks the tax-box scripts,
' the custom field set and the help topic, and Page_PreRender copies it and the grid SQL and sort
' values from Session into ViewState at the end of each request. Page_PreRender runs after the
' event handlers, so its scripts and enabled states reflect what those handlers left behind. When
' the query string asks for a project's Main view, DisableCntrlsForMain and fp_disableDDsforMain
' lock the header controls and the row delete links.
Imports System.Data
Imports System.Data.OleDb

Imports Microsoft.VisualBasic
Imports System.Web.Mail
Imports System.Web
Imports System.Drawing.Color
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Partial Public Class Budget
    Inherits BasePage


    ''' <summary>
    ''' Called last in the request cycle, after click and change handlers. The link and enabled
    ''' choices below are therefore based on the controls' final values for this request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender


        ' The four lookup boxes share the one suggestion list 'lstMatch'. Turning off browser
        ' autocomplete stops the browser's own suggestions from covering it.
        txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtEmp.Attributes.Add("autocomplete", "off")

        txtact.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtact.Attributes.Add("autocomplete", "off")

        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtExp.Attributes.Add("autocomplete", "off")

        txtCreatedby.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtCreatedby.Attributes.Add("autocomplete", "off")
        txtCreatedby.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtCreatedby')")

        ' lstEmp always opens the full list with consultants included and writes the choice into
        ' txtCreatedby. Only lnkEmpList's query depends on chkShowVendors: checked gives txtBx=2,
        ' ReqObj=1 and showConsultants=True, unchecked gives txtBx=1, ReqObj=0 and
        ' showConsultants=False.
        lstEmp.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&showConsultants=True&flts=False','divFullList','txtCreatedby');return false;")
        If chkShowVendors.Checked = True Then
            lnkEmpList.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&showConsultants=True&flts=False','divFullList','txtEmp');return false;")
            lstEmp.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&showConsultants=True&flts=False','divFullList','txtCreatedby');return false;")

        Else
            lnkEmpList.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=0&showConsultants=False&flts=False','divFullList','txtEmp');return false;")
        End If

        ' Setting Hidden2 to 1 marks that a value is being picked from the full list. The onfocus
        ' scripts below post the box back when it regains focus, so the server can act on the
        ' picked value. If the Session value is missing, VB concatenation inserts an empty string.
        lnkactList.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=3&ReqObj=&CRul=True&flts=False&SkipEmployeeControl=" & Session("giBudget_SkipEmployeeControl") & "','divFullList','txtact');document.getElementById('Hidden2').value=1;return false;")
        lnkExpList.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=4&ReqObj=&CRul=True&flts=false&SkipEmployeeControl=" & Session("giBudget_SkipEmployeeControl") & "','divFullList','txtExp');document.getElementById('Hidden2').value=1;return false;")


        ' The postback fires only while Hidden2 is 1, so focusing a box normally does not reload
        ' the page.
        txtact.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtact','');")
        txtExp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtExp','');")
        txtEmp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtEmp','');")

        txtEmp.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtEmp')")
        txtact.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtact')")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtExp')")
        ' Each value is passed through fp_HrefScriptText because it ends up inside a JavaScript
        ' string inside a URL in the href. If the permission is not set, the link gets no href.
        If Session("AllowAddNew_Budget") = True Then
            lnkNew.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Budget/NewBudget.aspx?CreatedBy=" + fp_HrefScriptText(txtCreatedby.Text) + "&SfsID=" + fp_HrefScriptText(ddSFS.SelectedValue) + "&EfsID=" + fp_HrefScriptText(ddEFS.SelectedValue) + "','AddNewBudget','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0,width=460');Nwnd.focus();")
        Else
            lnkNew.Attributes.Remove("href")
        End If
        ' Only an Active budget can be invoiced or assigned, after trimming, so "Active " also
        ' qualifies. Assigning also needs the ViewState flag, and a missing flag converts to
        ' False.
        If ddStatus.SelectedValue.Trim() = "Active" Then
            lnkInvoice.Enabled = True
            lnkAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")
            lnkInvoice.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?BudgetID=" + fp_HrefScriptText(ddBudgetId.SelectedValue.Trim()) + "&BgtCalledFrm=Estimate','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();")
            If lnkAssign.Enabled = True Then
                lnkAssign.Attributes.Add("onclick", "goToAssign(); return false")
            Else
                lnkAssign.Attributes.Remove("onclick")
            End If

        Else
            lnkInvoice.Enabled = False
            lnkAssign.Enabled = False
            lnkAssign.Attributes.Remove("onclick")
        End If
        lnkbtnshowEst.Attributes.Add("href", "javascript:OpenPageFrmBudget('../Estimate/Estimate.aspx?EstCalledFrm=Budget','Estimate')")

        ' The confirm prompt uses the budget label from Session. The script checks the link's
        ' disabled state first, so a disabled link returns false without asking.
        If ddBudgetId.Items.Count > 0 Then
            lnkDeleteBudget.Attributes.Add("onclick", "javascript:if(document.getElementById('lnkDeleteBudget').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Budget_CustomLabel") & "?');}")
        Else
            lnkDeleteBudget.Attributes.Remove("onclick")
        End If

        ' Tax boxes recompute the total on blur only in the two expense modes. The activity modes
        ' remove that handler. Any other mode, such as an empty one, leaves the attribute as it
        ' was.
        If Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense" Then
            txtTax1.Attributes.Add("onblur", "javascript:totalcost()")
            txtTax2.Attributes.Add("onblur", "javascript:totalcost()")
            txtTax3.Attributes.Add("onblur", "javascript:totalcost()")
        ElseIf Session("BudgetMode") = "New Activity" Or Session("BudgetMode") = "Edit Activity" Then
            txtTax1.Attributes.Remove("onblur")
            txtTax2.Attributes.Remove("onblur")
            txtTax3.Attributes.Remove("onblur")
        End If
        ' The numeric key filter is attached in every mode, separately from the blur handlers
        ' above.
        txtTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' With no budgets in the list, the edit panel cannot start a new expense or activity line.
        If ddBudgetId.Items.Count < 1 Then
            lnkAddNewExpPnlEdit.Enabled = False
            lnkAddNewActPnlEdit.Enabled = False
        End If

        ' Save and Update are hidden rather than shown greyed out when they are disabled.
        lnkSave.Visible = lnkSave.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled
        ' When the edit panel is showing, its own add-new links are hidden.
        If pnlEditPanel.Style("display").ToString.ToLower = "block" Then
            lnkAddNewExpPnlEdit.Visible = False
            lnkAddNewActPnlEdit.Visible = False
        End If
        ' Cancel appears only when Update is hidden, and that case also disables the total
        ' summary. HideControls enables the summary again on its next call.
        If lnkUpdate.Visible = True Then
            lnkCancel.Visible = False
        Else
            lnkCancel.Visible = True

            pnlTotalSummary.Enabled = False


        End If
        ' Custom fields are rebuilt on every render. The expense set is used in the expense modes,
        ' and "" is passed in every other mode.
        objCustomUIBudget.CreateCustomList(False)
        If Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense" Then
            objCustomUIBudget.RenderCustomFields("Expense")
        Else
            objCustomUIBudget.RenderCustomFields("")
        End If

        ' Copies the current mode and the grid SQL, sort order and last sort field from Session
        ' into ViewState, so they are carried with the page's postback.
        ViewState("BudgetMode") = Session("BudgetMode")
        ViewState("ls_BudgServSql") = Session("ls_BudgServSql")
        ViewState("fs_BudgServOrderBy") = Session("fs_BudgServOrderBy")
        ViewState("BudgGridServ_LastSortField") = Session("BudgGridServ_LastSortField")
        ViewState("fs_BudgExpOrderBy") = Session("fs_BudgExpOrderBy")
        ViewState("ls_BudgExpSql") = Session("ls_BudgExpSql")
        ViewState("BudgGridExp_LastSortField") = Session("BudgGridExp_LastSortField")
        ViewState("chkApproveChkd") = Session("chkApproveChkd")
        ' The Main-project lock is applied last, so its removal of lstEmp's onclick overrides the
        ' one added above. A missing query value compares unequal to "true" and "Main", so the
        ' lock is skipped.
        If Not Request.QueryString("ProjectToBudget") Is Nothing Then
            If Request.QueryString("ProjectToBudget") = "true" And Not Request.QueryString("pType") Is Nothing Then
                If Request.QueryString("pType") = "Main" Then
                    DisableCntrlsForMain()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' JavaScriptStringEncode escapes quotes and backslashes so the value cannot end the
    ''' surrounding JavaScript string. EscapeDataString then percent-encodes the result so it can
    ''' sit in a URL and an href attribute.
    ''' </summary>
    Private Shared Function fp_HrefScriptText(ByVal pValue As String) As String
        Return System.Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(pValue))
    End Function

    ''' <summary>
    ''' A typed employee clears the employee group. If the service grid is visible, the employee's
    ''' bill and cost rates are reloaded and hours reset to 0 before the activity code is
    ''' recomputed; otherwise the expense code is recomputed. If no Employee row matches, the loop
    ''' body never runs and the rate boxes keep their earlier values.
    ''' </summary>
    Protected Sub ddEFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEFS.SelectedIndexChanged

        If txtEmp.Text <> "" Then
            ddEmpGroupId.SelectedValue = ""
            Try
                If gridService.Visible = True Then
                    ' Doubling single quotes keeps the ID inside the SQL literal, so O'Neil
                    ' becomes 'O''Neil'. Appending "" turns a null rate column into an empty
                    ' string.
                    fs_SQL = "SELECT * FROM Employee WHERE EmployeeID = '" & Replace(Trim(txtEmp.Text), "'", "''") & "'"
                    f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))
                    Do While f_Reader.Read
                        txtRate.Text = f_Reader("EmpBillRate") & ""
                        TxtCostRate.Text = f_Reader("EmpCostRate") & ""
                    Loop
                    txtHrs.Text = 0
                    gp_CloseReader(f_Reader)
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                ' The Finally block also closes the reader when the query or the code lookup
                ' throws.
                gp_CloseReader(f_Reader)
            End Try
        End If
        ' An employee and a group are not kept together: when a group is selected, the employee
        ' box is emptied and the expense code is recomputed.
        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            fp_ExpenseCode()
        End If
        fp_EFSExpGrp()
    End Sub

    ''' <summary>
    ''' Same employee lookup as ddEFS_SelectedIndexChanged. When a group is selected, this one also
    ''' zeroes the rate, cost rate and hours before recomputing the activity code, then refreshes
    ''' the service activity group.
    ''' </summary>
    Protected Sub ddSFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddSFS.SelectedIndexChanged
        If txtEmp.Text <> "" Then
            ddEmpGroupId.SelectedValue = ""
            Try
                If gridService.Visible = True Then
                    fs_SQL = "SELECT * FROM Employee WHERE EmployeeID = '" & Replace(Trim(txtEmp.Text), "'", "''") & "'"
                    f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))
                    Do While f_Reader.Read
                        txtRate.Text = f_Reader("EmpBillRate") & ""
                        TxtCostRate.Text = f_Reader("EmpCostRate") & ""
                    Loop
                    txtHrs.Text = 0
                    gp_CloseReader(f_Reader)
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                gp_CloseReader(f_Reader)
            End Try
        End If
        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            txtRate.Text = 0
            TxtCostRate.Text = 0
            txtHrs.Text = 0
            fp_ActivityCode()
        End If
        fp_SFS_ActGrp()
    End Sub

    ''' <summary>
    ''' Recomputes the activity code so it picks up the new state of the rates option.
    ''' </summary>
    Protected Sub chkGetRatesFromActivity_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkGetRatesFromActivity.CheckedChanged
        fp_ActivityCode()
    End Sub


    ''' <summary>
    ''' Reloads the combos before the budget details, so the details are selected from the lists
    ''' filtered by the new approved-only setting.
    ''' </summary>
    Protected Sub ChkApprovedOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkApprovedOnly.CheckedChanged
        fp_FillCombos()
        fp_SelectBudgetDetails()
    End Sub
    ''' <summary>
    ''' Toggles the memo panel, and the link text switches between the (+) and (-) labels.
    ''' </summary>
    Protected Sub lnkCancel0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel0.Click
        gp_HandleCollapsible_Panel(lnkCancel0, Panel8, "(+) Memo", "(-) Memo")
    End Sub

    Protected Sub lnkShowCustomFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkShowCustomFields.Click
        gp_HandleCollapsible_Panel(lnkShowCustomFields, PanelCustomFields22, "(+) Custom Fields", "(-) Custom Fields")
    End Sub
    ''' <summary>
    ''' Opens the attachment window only when a budget is selected and its value is not empty. The
    ''' ID is percent-encoded for the query string, and the window settings come from Session. Using
    ''' the fixed key "MyWin" means the block is registered at most once per request.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim ls_IdName As String
        Dim ls_Str As String
        If ddBudgetId.SelectedIndex <> -1 Then
            ls_IdName = ddBudgetId.SelectedItem.Value
            ls_Str = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Uri.EscapeDataString(ls_IdName)
            ls_Str = ls_Str & "&Type=" & FileAttachmentEntryType.Budget & "'"
            If ls_IdName <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", ls_Str & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The mode is compared after trimming and upper-casing, so "hide grid " matches "Hide Grid".
    ''' "Hide Edit Panel" shows the grids and bottom toolbar and hides the edit panel. "Hide Grid"
    ''' does the reverse and locks the budget selector. Any other mode only enables the total
    ''' summary.
    ''' </summary>
    Sub HideControls(Optional ByVal pMode As String = "Hide Grid", Optional ByVal pAction As String = "Edit")
        Dim ls_Mode As String = pMode.Trim.ToUpper
        If ls_Mode = "Hide Edit Panel".Trim.ToUpper Then
            gridService.Style.Add("display", "block")
            gridService.Style.Add("top", "364px")
            GridExpense.Style.Add("display", "block")
            GridExpense.Style.Add("top", "364px")
            Panel1.Style.Add("display", "block")
            Panel1.Style.Add("top", "345px")
            pnlEditPanel.Style.Add("display", "none")
            pnlEditPanel.Style.Add("top", "300px")
            pnlToolBarNewEdit.Style.Add("display", "none")
            pnlBottom.Style.Add("display", "block")

            chkApprove.Visible = False
            chkShowVendors.Visible = False
            chkGetRatesFromActivity.Visible = False
            ddBudgetId.Enabled = True
            pnlMain.Style.Add("display", "block")
            pnlMain.Style.Add("top", "0px")
            lnkClose.Visible = False
            lnkHelp.Attributes.Add("onclick", "javascript: DisplayHelp('/budget.htm','false');return false;")
        ElseIf ls_Mode = "Hide Grid".Trim.ToUpper Then
            ' The edit panel's help topic follows the mode. Any other mode keeps the current
            ' onclick.
            If Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense" Then
                lnkHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/budget_expense.htm','false');return false;")
            ElseIf Session("BudgetMode") = "New Activity" Or Session("BudgetMode") = "Edit Activity" Then
                lnkHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/budget_service.htm','false');return false;")
            End If

            gridService.Style.Add("display", "none")
            gridService.Style.Add("top", "364px")
            GridExpense.Style.Add("display", "none")
            GridExpense.Style.Add("top", "364px")
            Panel1.Style.Add("display", "none")
            Panel1.Style.Add("top", "345px")
            pnlMain.Style.Add("display", "block")
            pnlMain.Style.Add("top", "45px")

            pnlEditPanel.Style.Add("display", "block")
            pnlEditPanel.Style.Add("top", "300px;")
            pnlBottom.Style.Add("display", "none")
            pnlToolBarNewEdit.Style.Add("display", "block")
            pnlToolBarNewEdit.Style.Add("top", "0px;")
            chkApprove.Visible = True
            chkShowVendors.Visible = True
            chkGetRatesFromActivity.Visible = True

            ' Stops the user from switching budgets while a line is open in the edit panel.
            ddBudgetId.Enabled = False
        End If

        ' Runs in both modes. Page_PreRender may disable the summary again later in the same
        ' request when Update is hidden.
        pnlTotalSummary.Enabled = True
    End Sub

    ''' <summary>
    ''' Clears the mode before cancelling and showing the grids, which ends the edit state. On the
    ''' Main-project path it then reloads details for budProjectID and chooses the cumulative add
    ''' link based on the mode at that point.
    ''' </summary>
    Protected Sub lnkNewClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewClose.Click
        Session("BudgetMode") = ""
        lnkCancel_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel", "Edit")
        If Not Request.QueryString("ProjectToBudget") Is Nothing Then
            If Request.QueryString("ProjectToBudget") = "true" And Not Request.QueryString("pType") Is Nothing Then
                If Request.QueryString("pType") = "Main" Then
                    fp_GetBudgetDetailsForMain(Request.QueryString("budProjectID").ToString, "", "")
                    If Session("BudgetMode") = "New Activity" Then
                        fp_disableDDsforMain()
                    Else
                        fp_disableDDsforMain(False)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' These three handlers pass the edit panel's buttons on to the main toolbar's handlers, with
    ''' no sender or event arguments.
    ''' </summary>
    Protected Sub lnkAddNewActPnlEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNewActPnlEdit.Click
        lnkAddNewAct_Click(Nothing, Nothing)
    End Sub
    Protected Sub lnkAddNewExpPnlEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNewExpPnlEdit.Click
        lnkAddNewExp_Click(Nothing, Nothing)
    End Sub
    Protected Sub lnkPrintPnlEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintPnlEdit.Click
        lnkPrintBud_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Moves focus to the status list once the creator box changes.
    ''' </summary>
    Protected Sub txtCreatedby_TextChanged(sender As Object, e As EventArgs) Handles txtCreatedby.TextChanged
        ddStatus.Focus()
    End Sub
    ''' <summary>
    ''' Finds the columns by bound field name, not by position, so reordering the grid columns does
    ''' not change which ones become visible.
    ''' </summary>
    Private Sub fp_VisibleColumns()
        gridService.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(gridService, "ActualHours")).Visible = True
        gridService.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(gridService, "CostAmount")).Visible = True
        gridService.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(gridService, "ChargeAmount")).Visible = True
        GridExpense.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(GridExpense, "ELCostAmount")).Visible = True
        GridExpense.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(GridExpense, "ELChargeAmount")).Visible = True
        GridExpense.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(GridExpense, "ActualUnits")).Visible = True
    End Sub

    ''' <summary>
    ''' Builds the project's Main view: locks the header controls, shows the activity or the expense
    ''' cumulative link depending on FromService, and shows the ProjectID columns. The item-type
    ''' check skips header and footer rows, so only data rows lose their delete links.
    ''' </summary>
    Sub fp_disableDDsforMain(Optional ByVal FromService As Boolean = True)
        Try
            DisableCntrlsForMain()
            If FromService Then
                lnkAddActivityCumulative.Visible = True
                lnkAddExpenseCumulative.Visible = False
            Else
                lnkAddActivityCumulative.Visible = False
                lnkAddExpenseCumulative.Visible = True

            End If
            gridService.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(gridService, "ProjectID")).Visible = True
            GridExpense.Columns(mdlWebUI.GetDataGridBoundColumnIndexByName(GridExpense, "ProjectID")).Visible = True
            For I As Integer = 0 To gridService.Items.Count - 1
                If gridService.Items(I).ItemType = ListItemType.Item Or gridService.Items(I).ItemType = ListItemType.EditItem Or gridService.Items(I).ItemType = ListItemType.AlternatingItem Then
                    CType(gridService.Items(I).FindControl("imgDeleteButtonSrvc"), LinkButton).Enabled = False
                    CType(gridService.Items(I).FindControl("imgDeleteButtonSrvc"), LinkButton).Visible = False
                    ' A row whose ProjectID cell reads "Multiple Phases" combines several phases,
                    ' so its edit link is hidden as well.
                    If gridService.Items(I).Cells(mdlWebUI.GetDataGridBoundColumnIndexByName(gridService, "ProjectID")).Text = "Multiple Phases" Then
                        CType(gridService.Items(I).FindControl("imgEditSrvc"), LinkButton).Visible = False
                    End If
                End If
            Next
            For I As Integer = 0 To GridExpense.Items.Count - 1
                If GridExpense.Items(I).ItemType = ListItemType.Item Or GridExpense.Items(I).ItemType = ListItemType.EditItem Or GridExpense.Items(I).ItemType = ListItemType.AlternatingItem Then
                    CType(GridExpense.Items(I).FindControl("imgDeleteButtonExpense"), LinkButton).Enabled = False
                    CType(GridExpense.Items(I).FindControl("imgDeleteButtonExpense"), LinkButton).Visible = False
                    If GridExpense.Items(I).Cells(mdlWebUI.GetDataGridBoundColumnIndexByName(GridExpense, "ProjectID")).Text = "Multiple Phases" Then
                        CType(GridExpense.Items(I).FindControl("imgEditExpense"), LinkButton).Visible = False
                    End If
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Clears and disables the budget, status, filter and creator inputs, hides the estimate link
    ''' and toolbar, and removes lstEmp's onclick. This keeps the view tied to the project given in
    ''' the query string.
    ''' </summary>
    Sub DisableCntrlsForMain()
        lnkbtnshowEst.Visible = False
        ddBudgetId.ClearSelection()
        ddBudgetId.Enabled = False
        ddStatus.ClearSelection()
        ddStatus.Enabled = False
        ddSFS.ClearSelection()
        ddSFS.Enabled = False
        ddEFS.ClearSelection()
        ddEFS.Enabled = False
        txtCreatedby.Text = ""
        txtCreatedby.Enabled = False
        txtBudgetDesc.Text = ""
        txtBudgetDesc.Enabled = False
        txtMiscAmt.Enabled = False
        ChkApprovedOnly.Enabled = False
        toolbar.Visible = False
        chkApprove.Enabled = False
        chkGetRatesFromActivity.Enabled = False
        lstEmp.Attributes.Remove("onclick")

    End Sub

End Class
