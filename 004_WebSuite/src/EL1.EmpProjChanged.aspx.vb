' Reacts on the expense log page to employee and project entry, checks required fields, locks and
' unlocks edit controls, answers a client callback and marks grid rows that have a vendor bill.
' When either ID text box changes, txtEmpProj_TextChanged decides from cmbViewBy which box holds
' the employee and which the project. It then configures obj_GetDataTable from session settings,
' reloads five lookup tables into session, and fills in classification, currency and approval
' state. The callback pair shares fs_callBackResponse: RaiseCallbackEvent sets it and
' GetCallbackResult returns it afterwards. fp_Bind_VendorBillImage walks dt and gridEL by the same
' index, so the grid must already be bound.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class EL1
    Inherits BasePage
    Implements ICallbackEventHandler

    ''' <summary>
    ''' Written by RaiseCallbackEvent and returned by GetCallbackResult, which ASP.NET calls in that
    ''' order within one callback. When the ExpID matches PreviousExpID it is not assigned, so the
    ''' result is whatever the field already holds, which is Nothing on a new page instance.
    ''' </summary>
    Private fs_callBackResponse As String


    ''' <summary>
    ''' Turns off only the cost, units, paid, reimbursable and currency inputs. Every other edit
    ''' control keeps its current state.
    ''' </summary>
    Protected Sub DisableIfLinkedToAP()
        'these are the fields from EL we don't want changed if the expense is linked to VB
        txtForeignCost.Enabled = False
        txtUnits.Enabled = False
        chkPaid.Enabled = False
        chkReimb.Enabled = False
        ddELCurrency.Enabled = False
        txtCurrencyMultiplier.Enabled = False
    End Sub
    ''' <summary>
    ''' Reopens the edit panel, attachments, memo and save link. Column 19 is shown only while the
    ''' grid itself is visible. lnkDelete and the onclick attributes added by DisableControlsDCAA
    ''' are left as they are.
    ''' </summary>
    Protected Sub EnableControlsDCAA()
        pnlEdit.Enabled = True
        lnkAttachFiles.Enabled = True
        memoTimeStamp.Disabled = False
        If gridEL.Visible = True Then
            gridEL.Columns.Item(19).Visible = True
        End If
        lnkSave.Enabled = True
    End Sub
    Protected Sub DisableControlsDCAA()
        lnkDelete.Enabled = False
        lnkAttachFiles.Enabled = False
        memoTimeStamp.Disabled = True
        ' These lists are blocked on the client by an onclick that returns false rather than
        ' through Enabled, so they still render as usual.
        lstcmbEmp2.Attributes.Add("onclick", "javascript:return false;")
        lstExpense.Attributes.Add("onclick", "javascript:return false;")
        lstClassification.Attributes.Add("onclick", "javascript:return false;")
        pnlEdit.Enabled = False
        lnkSave.Enabled = False
    End Sub
    ''' <summary>
    ''' lsSQL is only an empty string to compare against. The checks run in order: first ID box,
    ''' second ID box, then expense. The first blank one registers one alert script, stores its
    ''' control ID in gs_ELFocusID and returns False. Example: txtEmpProj "E1" and txtEmpProj2 "  "
    ''' show the alert, set gs_ELFocusID to txtEmpProj2 and return False.
    ''' </summary>
    Private Function ff_CheckELRequiredFields() As Boolean
        Dim lsSQL As String = ""
        Dim lbValidated As Boolean = True
        'first make sure both EmpID and ProjectID are filled out
        If lsSQL = txtEmpProj.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
            Session("gs_ELFocusID") = "txtEmpProj"
            lbValidated = False
            Return lbValidated
        ElseIf lsSQL = txtEmpProj2.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
            Session("gs_ELFocusID") = "txtEmpProj2"
            lbValidated = False
            Return lbValidated
        ElseIf lsSQL = txtExpense.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter Expense ID first.'); </script>")
            Session("gs_ELFocusID") = "txtExpense"
            lbValidated = False
            Return lbValidated
        End If
        Return lbValidated
    End Function
    ''' <summary>
    ''' One handler serves both ID boxes, and sender tells which one changed.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged, txtEmpProj2.TextChanged
        Dim ls_ProjectID As String = ""
        '06.02.2005 - to prevent ViewBy fieldID is kept on hidden control
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'View By Employee 
            obj_GetDataTable.CurrentEmployeeID = Me.txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = Me.txtEmpProj2.Text
            ls_ProjectID = Me.txtEmpProj2.Text
            If Not sender Is Nothing Then
                If CType(sender, TextBox).ID = "txtEmpProj" Then
                    Session("gs_ELFocusID") = "txtEmpProj2"
                Else
                    Session("gs_ELFocusID") = "txtExpense"
                End If
            End If
        Else 'view by Project    
            obj_GetDataTable.CurrentEmployeeID = Me.txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = Me.txtEmpProj.Text
            ls_ProjectID = Me.txtEmpProj.Text
            If CType(sender, TextBox).ID = "txtEmpProj" Then
                Session("gs_ELFocusID") = "txtEmpProj2"
            Else
                Session("gs_ELFocusID") = "txtExpense"
            End If
        End If

        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = Me.chkFilters.Checked

        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' MaximumRecords falls back to 1000 when the session has no value.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' UseProjectCtrl starts as True. gf_IsProjectControlON recomputes it only when the box
        ' holding the project ID is not empty: txtEmpProj in view 1, txtEmpProj2 otherwise.
        Session("UseProjectCtrl") = True
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        ElseIf txtEmpProj2.Text <> "" Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If

        obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
        ' A session key that is missing becomes False under CType to Boolean.
        obj_GetDataTable.SkipEmployeeControl = CType(Session("giEL_SkipEmployeeControl"), Boolean)
        obj_GetDataTable.ProjectControlOnEmployeeControl = CType(Session("giEL_ApplyPConEC"), Boolean)
        obj_GetDataTable.GetAllEmployeeData = CType(Session("giELReadAllEmpData"), Boolean)
        obj_GetDataTable.EmployeeManagerSecurity = CType(Session("gi_ELAllow_RUD_EmpMNGR"), Boolean)
        obj_GetDataTable.ProjectManagerSecurity = CType(Session("gi_ELAllow_RUD_ProjMgrOnly"), Boolean)

        '29.6.2012 - exp dropdownlist top 1000 changed to top 999 because other tables are loading with top 999
        Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "", CType(cmbViewBy.SelectedIndex, Integer))
        Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "", 999)
        Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Vendors, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "", 999)
        Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "", cmbViewBy.SelectedIndex)
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "", 999)

        fp_SaveDisplaySettings()

        ' The posted hidden field must equal 1 before the blank-box alert repeats and the project
        ' name is looked up. The ID is quoted with its single quotes doubled.
        If Request.Form("HdnDoPostBKtxtEmpProj2") = 1 Then
            Dim lsSQL As String = ""
            If lsSQL = txtEmpProj.Text.Trim Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
                Session("gs_ELFocusID") = "txtEmpProj"
            ElseIf lsSQL = txtEmpProj2.Text.Trim Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please enter required fields.'); </script>")
                Session("gs_ELFocusID") = "txtEmpProj2"
            End If
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID = '" & ls_ProjectID.Replace("'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
        End If

        Dim lsRefDate As String
        ' Classification is filled only when empty. ff_CheckEFSClassification is tried first, and
        ' if it returns blank, gf_GetClassification is called instead. Its arguments are ordered
        ' so the project ID always comes before the employee ID.
        If txtClassification.Text.Trim = "" Then
            lsRefDate = ff_CheckEFSClassification()
            If lsRefDate = "" Then
                If cmbViewBy.SelectedIndex = 1 Then
                    txtClassification.Text = gf_GetClassification(lsRefDate.Trim, txtEmpProj.Text.Trim, txtEmpProj2.Text.Trim)
                Else
                    txtClassification.Text = gf_GetClassification(lsRefDate.Trim, txtEmpProj2.Text.Trim, txtEmpProj.Text.Trim)
                End If
            Else
                txtClassification.Text = lsRefDate
            End If
        End If


        ' Currency refreshes only when the first box changed, and it always reads the employee or
        ' vendor box for the current view.
        If CType(sender, TextBox).ID = "txtEmpProj" Then
            'When User selects a person(EMP or VEN) update the new Currency DropDown, to have the person currency selected
            If (cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2) Then
                GetEmployeeVendorCurrency(Me.txtEmpProj.Text.Trim)
            Else
                GetEmployeeVendorCurrency(Me.txtEmpProj2.Text.Trim)
            End If
        End If
        ' Appending "" turns a missing ViewMode into an empty string, so ToUpper cannot fail on
        ' Nothing.
        If (Session("ViewMode") & "".ToString).ToUpper = "NEW" Then
            ' In NEW mode with security on, approval is cleared and locked when the employee box
            ' matches the logged-in user and self-approval is off. The match ignores case, so
            ' "abc" equals "ABC".
            If Session("gb_SecurityOn") = True Then
                If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
                    If txtEmpProj.Text.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_ELAllowApproveMyExpenseEntries") = False Then
                        chkApproved.Checked = False
                        chkApproved.Enabled = False
                        lnkApprove.Enabled = False
                    End If
                Else
                    If txtEmpProj2.Text.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_ELAllowApproveMyExpenseEntries") = False Then
                        chkApproved.Checked = False
                        chkApproved.Enabled = False
                        lnkApprove.Enabled = False
                    End If
                End If
            End If
        End If
        '150828 DashBoard direct to EL page with ApprovedAmountPayableTo list
        If Me.ViewState("FromSearch") = False AndAlso (Session("ViewMode") & "".ToString).ToUpper = "VIEW" Then
            ' AndAlso binds tighter than OrElse. The refresh therefore runs when the
            ' submitted-time flag is empty, or when both it and FromSearch are "False". Otherwise,
            ' a flag that converts to False sets the filter to Show All without refreshing.
            If String.IsNullOrEmpty(Me.ViewState("DashBoard_ShowSubmittedTime")) OrElse Me.ViewState("DashBoard_ShowSubmittedTime") = "False" AndAlso Me.ViewState("FromSearch") = "False" Then
                fp_Refresh(gridEL.CurrentPageIndex)
            ElseIf Not CBool(Me.ViewState("DashBoard_ShowSubmittedTime")) Then
                ddApplyFilters.SelectedValue = "Show All"
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    Public Function GetCallbackResult() As String Implements ICallbackEventHandler.GetCallbackResult
        ' Returns the value RaiseCallbackEvent just stored.
        Return fs_callBackResponse
    End Function
    Public Sub RaiseCallbackEvent(ByVal eventArgument As String) Implements ICallbackEventHandler.RaiseCallbackEvent
        Dim lsSQL As String
        Dim lsExp_Memo As String
        ' eventArgument is an ExpID and is compared in upper case with PreviousExpID. The response
        ' is "true" when that expense has a non-empty memo and "false" when it does not.
        If Session("PreviousExpID") <> eventArgument.ToUpper Then
            lsSQL = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & eventArgument.Replace("'", "''") & "';"
            lsExp_Memo = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If lsExp_Memo <> "" Then
                fs_callBackResponse = "true"
            Else
                fs_callBackResponse = "false"
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------------
    Protected Sub chkPaid_CheckedChanged(sender As Object, e As EventArgs) Handles chkPaid.CheckedChanged

        ' Runs whether the box was checked or unchecked, and writes today's date without the time,
        ' formatted by the current culture.
        txtddMonthPaid.Text = DateTime.Now.Date
    End Sub
    Private Sub fp_Bind_VendorBillImage()
        ' Returns without touching the grid when dt is Nothing.
        If dt Is Nothing Then
            Return
        End If


        Dim rsVB As DataTable

        Dim ls_ITEMTYPE As String = "", ls_PredecessorButton As String = ""
        Dim ls_TIMESTATUS As String = "", imgVendorBill As Image = Nothing, iRow As DataGridItem = Nothing, lsVBSQL As String
        Dim BillNumber As String = "", iRowCount As Integer = 0, VBID As String = ""
        Dim DGCurrentRow As Short

        ' The list's WHERE text is copied into ViewState for this query and cleared when the
        ' method ends.
        Me.ViewState("EL_WHERE_CONDITION") = Session("EL_Where")

        ' Opened with both an entry-details request and an invoice number, the exact invoice
        ' clause is removed from the condition. It is removed only if the stored text matches
        ' character for character.
        If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> "" AndAlso Request.QueryString("InvoiceNo") IsNot Nothing AndAlso Request.QueryString("InvoiceNo") <> "" Then
            Me.ViewState("EL_WHERE_CONDITION") = Me.ViewState("EL_WHERE_CONDITION").ToString.Replace("AND TransactionTable.TransactionInvNum='" & Request.QueryString("InvoiceNo") & "'", "")
        End If

        lsVBSQL = "SELECT ExpenseLog.VendorBillID, VendorBill.BillNumber,VendorBill.IsSystem FROM ExpenseLog INNER JOIN VendorBill ON "
        lsVBSQL = lsVBSQL & " ExpenseLog.VendorBillID = VendorBill.VendorBillID "
        ' The stored condition comes straight after the join, so it must supply the WHERE keyword.
        ' The not-null test and the employee filter are appended after it.
        lsVBSQL = lsVBSQL + (Me.ViewState("EL_WHERE_CONDITION") & " AND (ExpenseLog.VendorBillID IS NOT NULL) " & Session("gs_EmpFilter") & ";")
        rsVB = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), lsVBSQL, True)


        ' dt rows and grid items are paired by index. The loop stops when the grid runs out, so 50
        ' rows against 20 items process 20.
        For DGCurrentRow = 0 To dt.Rows.Count - 1 Step 1
            If gridEL.Items.Count = DGCurrentRow Then
                Exit For
            End If
            imgVendorBill = gridEL.Items(DGCurrentRow).FindControl("imgVendorBill")
            If Not IsDBNull(dt.Rows(DGCurrentRow).Item("VendorBillID")) Then
                VBID = dt.Rows(DGCurrentRow).Item("VendorBillID").ToString
                BillNumber = ""
                iRowCount = 0
                If rsVB IsNot Nothing AndAlso rsVB.Rows.Count > 0 Then
                    ' The VendorBillID is quoted as a string in the DataTable filter expression.
                    Dim rvResults() As DataRow = rsVB.Select("VendorBillID='" & VBID & "'")
                    If rvResults IsNot Nothing AndAlso rvResults.Length > 0 Then
                        BillNumber = rvResults(0).Item("BillNumber") & ""
                        If Not IsDBNull(rvResults(0).Item("IsSystem")) Then
                            ' iRowCount is reused to hold IsSystem. The icon is shown unless it is
                            ' -1. A bill missing from rsVB leaves 0, so its icon still appears
                            ' with an empty bill number.
                            iRowCount = CType(rvResults(0).Item("IsSystem"), Integer)
                        End If
                    End If
                End If
                If imgVendorBill IsNot Nothing AndAlso iRowCount <> -1 Then
                    imgVendorBill.ImageUrl = "~/Theme/CustomImages/vendorlink_14x14.png"
                    imgVendorBill.ToolTip = "Linked to a " & Session("gs_VendorCusLabels_0") & " Bill No: " & BillNumber
                    ' A double-click opens the vendor bill window, with the bill ID and the row's
                    ' EmployeeID URL-encoded into the query string.
                    imgVendorBill.Attributes.Add("ondblClick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & HttpUtility.UrlEncode(dt.Rows(DGCurrentRow).Item("VendorBillID").ToString) & "&teVendorID=" & HttpUtility.UrlEncode(dt.Rows(DGCurrentRow).Item("EmployeeID").ToString) & "&VBcaldFrm=TEEL','EL','status=1,scrollbars=1,resizable=0,width=935, Height=580');Nwnd.focus();")
                End If
            Else
                If imgVendorBill IsNot Nothing Then
                    ' The page-level imgVB and lblVB are hidden as well, and this repeats for
                    ' every row without a bill.
                    imgVB.Visible = False
                    lblVB.Visible = False
                    CType(gridEL.Items(DGCurrentRow).FindControl("imgVendorBill"), Image).Visible = False
                    imgVendorBill.Attributes.Remove("ondblClick")
                End If
            End If
            ' Status "N" in cell 11 gets the non-billable colour and skips the cell 13 check.
            ls_TIMESTATUS = gridEL.Items(DGCurrentRow).Cells(11).Text
            If ls_TIMESTATUS = "N" Then
                gridEL.Items(DGCurrentRow).ForeColor = gColor_NonBillableGridRowTextColor
            Else
                ls_PredecessorButton = gridEL.Items(DGCurrentRow).Cells(13).Text
                ' An empty cell renders as "&nbsp;", so it gets the default colour just like "N".
                ' Any value other than N, blank or L is coloured as billed.
                If ls_PredecessorButton = "N" Or ls_PredecessorButton = "&nbsp;" Then
                    gridEL.Items(DGCurrentRow).ForeColor = gColor_DefaultGridRowTextColor
                ElseIf ls_PredecessorButton = "L" Then
                    gridEL.Items(DGCurrentRow).ForeColor = gColor_LockedGridRowTextColor
                Else
                    gridEL.Items(DGCurrentRow).ForeColor = gColor_BilledGridRowTextColor
                End If
            End If
        Next
        ' Clearing it stops the condition being saved into the page's view state.
        ViewState("EL_WHERE_CONDITION") = Nothing
    End Sub
End Class
