' Code-behind for an expense log page that lists entries in a grid and switches to a detail panel
' for editing, printing, searching and batch approval. fp_HideEditPanel and fp_LockForEdit toggle
' which controls are shown or editable, and record the mode in Session("ViewMode") and
' hdnIsLocked. Row navigation moves gridEL.SelectedIndex and reloads the entry shown in the detail
' panel. fp_Search and fp_ApproveExpense both go back through BindGrid or fp_Refresh, so they rely
' on the session query fragments and the connection in Session("cnGlobal"). Printing builds a
' report selection formula from the period, the view mode and the employee or project, and stores
' it in Session("ls_SelFormula") before calling the report module.
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.WebControls


Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "fp_HideEditPanel Control"

    ''' <summary>
    ''' True switches to list mode and sets Session("ViewMode") to "View"; False switches to the
    ''' detail panel and only reads ViewMode, so a caller that sets ViewMode to "Edit" before
    ''' passing False gets a disabled selection panel.
    ''' </summary>
    Private Sub fp_HideEditPanel(ByVal bln_HideEditPanel As Boolean)

        If bln_HideEditPanel = True Then
            lnkApprove.Visible = True
            lblRows.Style.Add("display", "inline-block")
            ddRows.Style.Add("display", "inline-block")
            Session("ViewMode") = "View"
            pnlEdit.Style.Add("display", "none")
            pnlSelection.Style.Add("border-bottom", "solid 1px #CCCCCC")
            pnlSelection.Style("width") = "960px"
            pnlSelection.Enabled = True
            pnlinnerSelection.Style.Add("display", "block")
            ' The DataSource is read as a DataTable, and the grid is shown only when that table
            ' has at least one row.
            If ((gridEL.DataSource IsNot Nothing) AndAlso (CType(gridEL.DataSource, DataTable).Rows.Count > 0)) Then
                gridEL.Visible = True
                gridEL.Style.Add("display", "block")
                gridEL.Style.Add("top", "80px")
                pnlTotal.Style("visibility") = "visible"
                ' The totals panel is displayed only when the checkbox is both enabled and
                ' checked; otherwise its display style is left as it was.
                If chkShowTotals.Enabled And chkShowTotals.Checked = True Then
                    pnlTotal.Style("display") = "block"
                End If
            End If
            ' A non-empty ShowExpenseEntryDetails query value disables New here, and the same
            ' value makes fp_ApproveExpense refuse to approve.
            If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing Then
                If Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                    lnkNew.Enabled = False
                End If
            End If
            lnkReturn.Visible = False
            lnkSave.Visible = False
            lnkPrint.Visible = True
            lnkFind.Visible = True
            lnkSubmit.Visible = True
            lnkWorkFlow.Enabled = False
            lnkWorkFlow.Attributes.Remove("href")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Log_List.htm','false')")

            lnkNext.Visible = False
            lnkPrevious.Visible = False
            lnkNext.Enabled = False
            lnkPrevious.Enabled = False
            ' This is set again outside the row check, so the totals panel is made visible in list
            ' mode even when the grid is empty.
            pnlTotal.Style("visibility") = "visible"
            If chkShowTotals.Enabled And chkShowTotals.Checked = True Then
                pnlTotal.Style("display") = "block"
            End If
            lnkAttachFiles.Visible = False
            lnkWorkFlow.Visible = False
            chkApproved.Visible = False
            chkShowTotals.Style("display") = "block"
            chkShowControlUnits.Style("display") = "none"
            pnlSummary.Style("display") = "none"
            lnkChange.Visible = True

        Else
            lblRows.Style.Add("display", "none")
            ddRows.Style.Add("display", "none")
            lnkApprove.Visible = False
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            chkShowTotals.Style("display") = "none"
            chkShowControlUnits.Style("display") = "block"

            ' The edit panel's top offset leaves room for the summary panel: 140px when it is
            ' shown, 110px when it is hidden.
            If chkShowControlUnits.Checked = True Then
                pnlSummary.Style("display") = "block"
                pnlEdit.Style.Add("top", "140px")
            Else
                pnlSummary.Style("display") = "none"
                pnlEdit.Style.Add("top", "110px")
            End If

            pnlEdit.Style.Add("display", "block")
            pnlSelection.Style.Add("border-bottom", "none")
            pnlSelection.Style("width") = "500px"
            ' Selection stays locked only while the session records "Edit" mode; any other value,
            ' including none, leaves it usable.
            If Session("ViewMode") = "Edit" Then
                pnlSelection.Enabled = False
            Else
                pnlSelection.Enabled = True
            End If
            pnlinnerSelection.Style.Add("display", "none")
            gridEL.Visible = False
            gridEL.Style.Add("display", "none")
            ' The grid is hidden and moved down to 640px while the detail panel occupies the upper
            ' area.
            gridEL.Style.Add("top", "640px")
            lnkReturn.Visible = True
            lnkSave.Visible = True
            lnkPrint.Visible = False
            lnkFind.Visible = False
            lnkSubmit.Visible = False
            lnkWorkFlow.Enabled = True
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Log_Details.htm','false')")
            lnkNext.Visible = True
            lnkPrevious.Visible = True
            lnkNext.Enabled = True
            lnkPrevious.Enabled = True
            lnkAttachFiles.Visible = True
            lnkWorkFlow.Visible = True
            chkApproved.Visible = True
            lnkChange.Visible = False
        End If
    End Sub

#End Region

#Region "fp_LockForEdit Control"
    ''' <summary>
    ''' True makes the detail fields read-only, hides the lookup lists, disables checkboxes and
    ''' Delete, and writes the state to hdnIsLocked; False reverses each of these. cmbViewBy index 0
    ''' or 2 uses the txtEmpProj2/lstcmbEmp2 pair, and index 1 uses txtEmpProj/lstcmbEmp1.
    ''' </summary>
    Private Sub fp_LockForEdit(ByVal pIsLocked As Boolean)

        If pIsLocked = True Then
            ' The Boolean is stored as text in the hidden field, so it persists across the
            ' postback.
            hdnIsLocked.Value = True

            lnkDelete.Enabled = False
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                txtEmpProj2.ReadOnly = True
                lstcmbEmp2.Style.Add("visibility", "hidden")
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                txtEmpProj.ReadOnly = True
                lstcmbEmp1.Style.Add("visibility", "hidden")
            End If
            txtUnits.ReadOnly = True
            txtForeignCost.ReadOnly = True
            txtMU.ReadOnly = True
            txtchgAmt.ReadOnly = True

            txtELTax1.ReadOnly = True
            txtELTax2.ReadOnly = True
            txtELTax3.ReadOnly = True
            chkBillable.Enabled = False
            chkApproved.Enabled = False
            chkPaid.Enabled = False
            chkELXtra.Enabled = False
            chkCostIncludesPurchaseTax.Enabled = False
            lstExpenseAccount.Style.Add("visibility", "hidden")
            lstIncomeAccount.Style.Add("visibility", "hidden")
            txtIncomeAccount.ReadOnly = True
            txtExpenseAccount.ReadOnly = True
            txtELPurchaseTaxRate.ReadOnly = True
        Else
            hdnIsLocked.Value = False
            lnkDelete.Enabled = True
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                txtEmpProj2.ReadOnly = False
                lstcmbEmp2.Style.Add("visibility", "visible")
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                txtEmpProj.ReadOnly = False
                lstcmbEmp1.Style.Add("visibility", "visible")
            End If
            ' Both lookup lists end up visible in the unlocked state whatever the cmbViewBy index,
            ' so the branch above only decides which text box becomes editable.
            lstcmbEmp1.Style.Add("visibility", "visible")
            lstcmbEmp2.Style.Add("visibility", "visible")
            txtUnits.ReadOnly = False
            txtForeignCost.ReadOnly = False
            txtForeignCost.ReadOnly = False
            txtMU.ReadOnly = False
            txtchgAmt.ReadOnly = False

            txtELTax1.ReadOnly = False
            txtELTax2.ReadOnly = False
            txtELTax3.ReadOnly = False
            chkBillable.Enabled = True
            chkApproved.Enabled = True
            chkPaid.Enabled = True
            chkELXtra.Enabled = True
            chkCostIncludesPurchaseTax.Enabled = True
            lstExpenseAccount.Style.Add("visibility", "visible")
            lstIncomeAccount.Style.Add("visibility", "visible")
            txtIncomeAccount.ReadOnly = False
            txtExpenseAccount.ReadOnly = False
            txtELPurchaseTaxRate.ReadOnly = False
            ' Only the unlock branch touches lnkApprove; locking leaves its enabled state as it
            ' was.
            lnkApprove.Enabled = True
        End If
    End Sub
#End Region
#Region "BindGrid"
    ''' <summary>
    ''' Resets the DataSource and then steps back one page when the current page holds one item or
    ''' fewer. Items and PageCount still reflect the previous binding at that point, because
    ''' DataBind has not run yet. For example, Items.Count 1, CurrentPageIndex 2 and PageCount 3
    ''' give page index 1.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)

        grid.DataSource = Nothing
        grid.DataSource = pTable
        If grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
            grid.CurrentPageIndex -= 1
        End If
        ' A Nothing or empty table skips DataBind entirely.
        If Not pTable Is Nothing Then
            If pTable.Rows.Count <> 0 Then grid.DataBind()
        End If
    End Sub
#End Region

#Region "Next/Prev Link button click "

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub

    ''' <summary>
    ''' Selects the row above and reloads its details; with SelectedIndex 0 or -1, or an empty grid,
    ''' only the Previous link is disabled. Next is always re-enabled, because moving back always
    ''' leaves a row below.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Dim VBFilesFiles As String
        lnkNext.Enabled = True
        Dim ll_Rowcount As Integer
        ll_Rowcount = gridEL.Items.Count
        ' Both conditions are always evaluated (And, not AndAlso); the range check alone decides
        ' the move.
        If ll_Rowcount > 0 And gridEL.SelectedIndex > 0 Then
            gridEL.SelectedIndex = gridEL.SelectedIndex - 1
            GetExpenseEntryDetails()
        Else
            lnkPrevious.Enabled = False
        End If
        Dim giEntryExpense As Integer
        ' The attachment tooltip is refreshed even when no move happened, using whatever ELID
        ' txtELID holds at this point.
        giEntryExpense = 1
        VBFilesFiles = mdlGProc.gf_GetLinkFilesCount(giEntryExpense, txtELID.Text.ToString, 0)
        lnkAttachFiles.ToolTip = VBFilesFiles
    End Sub

    Private Sub fp_MoveNext()
        Dim VBFilesFiles As String
        lnkPrevious.Enabled = True
        Dim ll_Rowcount As Integer
        ll_Rowcount = gridEL.Items.Count
        ' With 5 rows and SelectedIndex 4, 4 < 4 is false, so Next is disabled. A SelectedIndex of
        ' -1 moves to row 0.
        If ll_Rowcount > 0 And gridEL.SelectedIndex < ll_Rowcount - 1 Then
            gridEL.SelectedIndex = gridEL.SelectedIndex + 1
            GetExpenseEntryDetails()
        Else
            lnkNext.Enabled = False
        End If
        Dim giEntryExpense As Integer
        giEntryExpense = 1
        VBFilesFiles = mdlGProc.gf_GetLinkFilesCount(giEntryExpense, txtELID.Text.ToString, 0)
        lnkAttachFiles.ToolTip = VBFilesFiles
    End Sub

#End Region
    '+++ VID-863 - show footer row in case all components are hidden. 
    Protected Sub gridEL_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEL.PreRender
        mdlWebUI.gp_SpanDataGridFooter(gridEL)
    End Sub

#Region "Print Button Click"
    ''' <summary>
    ''' Each print handler passes a path relative to Session("ReportsPath"); fp_PrintReport adds the
    ''' prefix.
    ''' </summary>
    Protected Sub lnkPrintEL1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL1.Click
        fp_PrintReport("Employee\Employee Expenses.rpt")
    End Sub

    Protected Sub lnkPrintEL3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL3.Click
        fp_PrintReport("Project\Project Expense.rpt")
    End Sub

    Protected Sub lnkPrintEL4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL4.Click
        fp_PrintReport("Project\Project Expense(with memo).rpt")
    End Sub

    Protected Sub lnkPrintEL5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL5.Click
        fp_PrintReport("Project\Project Expense by Expense Code.rpt")
    End Sub

    ''' <summary>
    ''' Builds a report selection formula, saves it in Session("ls_SelFormula") and opens the report
    ''' in "PV" mode. periodIncludingDate must hold a parseable date, because it is converted before
    ''' the empty report name check.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

        'NOTE: This procedure is very similar to fp_PrintReport in EL.aspx
        Dim ls_SelFormula, ls_PayrollStartDate, fweek, sweek As String
        Dim li_CopiesToPrint As Short
        Dim la_Formulas(), la_Values() As String
        Dim lsChildReport, lsTitle As String
        ls_SelFormula = ""
        ls_PayrollStartDate = CStr(mdlGProc.gf_ConvertDateToString(CDate(periodIncludingDate.Text).Day, CDate(periodIncludingDate.Text).Month, CDate(periodIncludingDate.Text).Year))
        ' The Pay period selected from UI always consists of the begin date of the payperiod or PayRollStartDate
        fweek = ""
        sweek = ""
        li_CopiesToPrint = 0
        la_Formulas = Nothing
        la_Values = Nothing
        lsChildReport = ""


        Dim ls_addFormula As String = "{?PARAM"
        lsTitle = ""

        If ls_report <> "" Then

            ' Coming from invoice details with an InvoiceNo, the filter is the TransactionID of
            ' that invoice's unpaid row for the project; otherwise it is the period date range.
            If Session("CalledFromInvoiceDetails") = True AndAlso Request.QueryString("InvoiceNo") <> "" Then
                Dim lsqueryTransId As String = "SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum='" & Replace(Request.QueryString("InvoiceNo"), "'", "''") & "' AND ProjectID='" & Replace(txtEmpProj.Text.Trim(), "'", "''") & "' AND PayID IS NULL;"
                Dim strTransId As String = mdlGDataAccess.gf_ExecuteQueryScalar(lsqueryTransId, CType(Session("cnGlobal"), OleDbConnection))
                ' The scalar result is wrapped in braces before it is compared with the report's
                ' TransactionID field.
                strTransId = "{" & strTransId & "}"

                ls_SelFormula = "({ExpenseLog.TransactionID}='" & strTransId & "') "
            Else
                ' Incase of Expense report the enddate including
                GetDateFilter(cmbPeriod.SelectedItem.Text, CDate(ls_PayrollStartDate), True, fweek, sweek) ' sWeek is the Payroll End date
                ls_SelFormula = " ("
                ls_SelFormula &= "{ExpenseLog.ELDate} >= Date(" & CDate(fweek).Year & ", " & CDate(fweek).Month & ", " & CDate(fweek).Day & ") "
                ls_SelFormula &= " AND {ExpenseLog.ELDate} <= Date(" & CDate(sweek).Year & ", " & CDate(sweek).Month & ", " & CDate(sweek).Day & ") "
                ls_SelFormula &= ")"
            End If

            Dim lsEmpProj As String = Replace(txtEmpProj.Text.Trim(), "'", "''")
            ' Every clause starts with " AND", relying on the non-empty formula above. A >= / <=
            ' pair on the same value is an exact match. Index 0 or 2 filters by EmployeeID;
            ' otherwise it filters by ProjectID, and without read-all rights the current user's
            ' EmployeeID is added.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                ls_SelFormula &= " AND ({ExpenseLog.EmployeeID} >= '" & lsEmpProj & "' AND {ExpenseLog.EmployeeID} <= '" & lsEmpProj & "')"
            ElseIf Session("giELReadAllEmpData") = True Then
                ls_SelFormula &= " AND ({ExpenseLog.ProjectID} >= '" & lsEmpProj & "' AND {ExpenseLog.ProjectID} <= '" & lsEmpProj & "')"
            Else
                Dim lsUserID As String = Replace(CStr(Session("gs_UserID")), "'", "''")
                ls_SelFormula += " AND ({ExpenseLog.ProjectID} >= '" + lsEmpProj & "' AND {ExpenseLog.ProjectID} <= '" & lsEmpProj & "' ) AND ({ExpenseLog.EmployeeID} >= '" & lsUserID & "' AND {ExpenseLog.EmployeeID} <= '" & lsUserID & "')"
            End If
            ' Both branches above leave the formula non-empty, so the session copy is always
            ' replaced here.
            If ls_SelFormula <> "" Then Session("ls_SelFormula") = ls_SelFormula

            Try
                lsChildReport = Session("ReportsPath") & "\" & ls_report
                ' We need to pass payperiod filter in case of expense log report
                mdlReports.gp_PrintReportNET("PV", lsChildReport, ls_SelFormula, li_CopiesToPrint, la_Formulas, la_Values, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")  ' bug 13557 ; for expense log printing ignored past number of printing copies feat.
            Catch ex As Exception
                mdlGProc.gp_ExceptionHandler(ex, False, "")
            End Try

            ' Marks the page so that focus is not moved after printing.
            Session("gs_ELFocusID") = "DoNotFocus"
        End If
    End Sub
#End Region

#Region "GetEmployeeVendorCurrency"
    ' Displays the currency in the Currencymultiplier drop-down and the value in the textbox
    ' If the currency is not set, by default it is shown as blank, so this function will set the 
    ' currency of the employee in the combo box and also adds the value in the text box
    Private Sub GetEmployeeVendorCurrency(ByVal pEmpVenID As String)

        Dim lsSQLstring, lsCurrId, lsCurrMult, lsCurrSymbol As String
        Dim ldtTable As DataRowCollection = Nothing

        lsSQLstring = String.Empty
        lsCurrId = String.Empty
        lsCurrMult = String.Empty
        lsCurrSymbol = String.Empty

        ' If the control is already loaded with the value, do not load it again.
        If Not ddELCurrency.Text = "" Then
            Return
        End If
        'Get the Employee Currency Id based on the selected EmployeeId from the grid
        lsSQLstring = "SELECT CurrencyID FROM Employee WHERE EmployeeID='" & Replace(pEmpVenID, "'", "''") & "';"
        ' The ID is looked up only in the Employee table, and the result is the employee's
        ' CurrencyID.
        lsCurrId = mdlGDataAccess.gf_ExecuteQueryScalar(lsSQLstring, Context.Session("cnGlobal"))
        ' If the CurrencyId exists, fetch the currency row and display that in the drop-down
        If Not lsCurrId = "" Then
            Try
                lsSQLstring = "SELECT CurrencyID,CurrentMultiplier,CurrencySymbol FROM CurrencyMultiplier WHERE "
                ' The SQL provider compares against a braced string literal; other providers use a
                ' guid literal.
                If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                    lsSQLstring += " CurrencyID = '{" & lsCurrId & "}';"
                Else
                    lsSQLstring += " CurrencyID = {guid {" & lsCurrId & "}};"
                End If
                ' Row 0 is read directly, so an empty result throws inside the Try and the Catch
                ' falls back to a multiplier of "1".
                ldtTable = gf_GetDataRows(lsSQLstring)
                lsCurrId = ldtTable.Item(0).Item("CurrencyID").ToString()
                lsCurrMult = ldtTable.Item(0).Item("CurrentMultiplier") & ""
                lsCurrSymbol = ldtTable.Item(0).Item("CurrencySymbol") & ""
                ' if the hidden control is 0 or blank then set the value of currencymultiplier from the table 
                If txtCurrencyMultiplier.Text = "" OrElse txtCurrencyMultiplier.Text = "0" Then
                    txtCurrencyMultiplier.Text = lsCurrMult
                End If
                ' List values are "id|multiplier|symbol" triples. When no item matches,
                ' FindByValue returns Nothing and IndexOf gives -1, which clears the selection.
                ddELCurrency.SelectedIndex = ddELCurrency.Items.IndexOf(ddELCurrency.Items.FindByValue(lsCurrId & "|" & lsCurrMult & "|" & lsCurrSymbol))
                ldtTable = Nothing
            Catch ex As Exception
                If txtCurrencyMultiplier.Text = "" OrElse txtCurrencyMultiplier.Text = "0" Then
                    txtCurrencyMultiplier.Text = "1"
                End If
            End Try
        Else
            If txtCurrencyMultiplier.Text = "" OrElse txtCurrencyMultiplier.Text = "0" Then
                txtCurrencyMultiplier.Text = "1"
            End If
        End If


    End Sub
#End Region

#Region "Search Functionality"
    ''' <summary>
    ''' Reads the search text from the posted event argument field. Empty text reloads page 0 and
    ''' drops the cached list. Otherwise it runs a whole-word quick search on the session-built
    ''' query over four columns; the first column is ProjectID in employee views and EmployeeID in
    ''' project view.
    ''' </summary>
    Private Sub fp_Search()
        Dim strEmp() As String

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            strEmp = New String() {"ExpenseLog.ProjectID", "ExpenseLog.EmployeeID", "ExpenseLog.ExpID", "ExpenseLog.ELDescription"}
        Else
            strEmp = New String() {"ExpenseLog.EmployeeID", "ExpenseLog.EmployeeID", "ExpenseLog.ExpID", "ExpenseLog.ELDescription"}
        End If

        Dim value As String = CStr(IIf(Request.Form(postEventArgumentID) Is Nothing, String.Empty, Request.Form(postEventArgumentID)))

        If value = "" Then
            fp_Refresh(0)
            Me.ViewState("CurrentList") = Nothing
        Else
            ' The query is the concatenation of the select, where, employee filter and project
            ' manager filter fragments kept in the session.
            dt = mdlGProc.gf_QuickSearch(CStr(Session("EL_Select") & Session("EL_Where") & Session("gs_EmpFilter") & Session("gs_ProjManagerFilter")), value, strEmp, "MATCH_WHOLE") 'VID-206, VID-220
            If dt IsNot Nothing Then
                ' The page index is reset first, so the page step-back check in BindGrid sees
                ' index 0 and leaves it there.
                gridEL.CurrentPageIndex = 0
                gridEL.VirtualItemCount = dt.Rows.Count()
                BindGrid(gridEL, dt)
                ' Storing the result in ViewState and flagging FromSearch lets later postbacks
                ' work on the filtered list.
                Me.ViewState("CurrentList") = dt
                Me.ViewState("FromSearch") = "True"
                fp_Bind_VendorBillImage()
                ' With no row selected, fp_MoveNext would select row 0, while fp_MovePrevious
                ' would only disable its link.
                gridEL.SelectedIndex = -1

            End If

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Unticks the filter checkbox and releases the six lookup tables cached in the session.
    ''' </summary>
    Private Sub fp_ClearAll()

        chkFilters.Checked = False

        Session("ExpEmpVenTableAJAX") = Nothing
        Session("ExpEmployeeTableAJAX") = Nothing
        Session("ExpVendorTableAJAX") = Nothing
        Session("ExpProjectTableAJAX") = Nothing
        Session("ExpenseTableAJAX") = Nothing
        Session("ELIncomeExpenseAccountTableAJAX") = Nothing

    End Sub

    ''' <summary>
    ''' Approves every checked row on the current grid page. Each entry is loaded by ELID and tested
    ''' against permission rules in order, where the first match skips it. Passing entries are
    ''' marked posted, saved, logged to the workflow and announced to their users. The grid is
    ''' refreshed afterwards unless nothing was checked.
    ''' </summary>
    Private Sub fp_ApproveExpense()
        'VID-875
        If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing Then
            If Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                Alert.Show("Billed expense entry(s) cannot be approved", "", False, "", Page.Title)
                Exit Sub
            End If
        End If

        Dim dgItem As DataGridItem = Nothing
        Dim i As Integer = 0
        Dim IsAllEntriesApprovedNotSuccessufully As Boolean = False
        Dim lbl_Notapproved As String
        Dim chk As CheckBox
        Dim blnApproved As Boolean
        ' Sized to the rows on this page and trimmed to the checked count afterwards; for example,
        ' 10 rows with 3 checked becomes a 3-element array.
        Dim lsAccProjectId(gridEL.Items.Count - 1) As String
        Dim objExpense As BQExpenseLog.ExpenseEntry
        Dim larrUsers() As String

        Try
            For Each dgItem In gridEL.Items
                ' The checkbox is the second control in cell 1, and the entry ID is the text of
                ' cell 2; a different control type throws and is reported by the Catch.
                chk = DirectCast(dgItem.Cells(1).Controls(1), CheckBox)
                If chk.Checked Then
                    lsAccProjectId(i) = dgItem.Cells(2).Text
                    objExpense = Nothing
                    ' "JET" selects the Access database type; any other provider value is treated
                    ' as SQL.
                    If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                        objExpense = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDbConnection), BQExpenseLog.DataBaseType.MSAccess)
                    Else
                        objExpense = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDbConnection), BQExpenseLog.DataBaseType.SQL)
                    End If
                    objExpense.ELID = lsAccProjectId(i)
                    'Retrieve the properties value from the DB
                    i += 1
                    If Not objExpense.GetExpenseEntryDetails("") Then
                        IsAllEntriesApprovedNotSuccessufully = True
                        Continue For
                    Else
                        ' Entries whose ELBilled is "L" are skipped without setting the failure
                        ' flag, so they cause no warning.
                        If objExpense.ELBilled = "L" Then Continue For
                        ' Rules in order: billed entries without billed-edit rights,
                        ' ApprovalStatus 2 without posted-edit rights, another employee's entry
                        ' under self-editing only, then no post right or the user's own entry
                        ' without approve-own rights. Only the last rule compares user IDs
                        ' case-insensitively.
                        If (Session("gi_ELAllowBilledEdit") = False AndAlso objExpense.TransactionID <> "") Then
                            IsAllEntriesApprovedNotSuccessufully = True
                            Continue For
                        ElseIf (Session("gi_ELAllowPostedEdit") = False AndAlso objExpense.ApprovalStatus = 2) Then
                            IsAllEntriesApprovedNotSuccessufully = True
                            Continue For
                        ElseIf Session("giEL_SelfEditingOnly") = True AndAlso Session("gs_UserID") <> objExpense.EmployeeID AndAlso objExpense.EmployeeID <> "" Then
                            'VID-863
                            IsAllEntriesApprovedNotSuccessufully = True
                            Continue For
                        ElseIf Session("giELAllowPost") = False Or
                        (Session("gs_UserID").ToUpper() = objExpense.EmployeeID.ToUpper() And Session("gi_ELAllowApproveMyExpenseEntries") = False) Then
                            IsAllEntriesApprovedNotSuccessufully = True
                            Continue For
                        Else
                            ' Reaching this branch requires giELAllowPost not to equal False, and
                            ' only then is the entry marked posted with the current user as
                            ' approver.
                            If Session("giELAllowPost") = True Then
                                objExpense.ELPosted = True
                                objExpense.ApprovedBy = HttpContext.Current.Session("gs_userID").ToString.Trim
                            End If
                            ' A zero rate leaves PurchaseTaxFlag as loaded; any other rate forces
                            ' it on.
                            If objExpense.PurchaseTaxRate = 0 Then
                            Else
                                objExpense.PurchaseTaxFlag = True
                            End If
                            ' The setting defaults to "0" and is converted with CBool before the
                            ' update.
                            objExpense.EvaluateTEBillableOnly = CBool(mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, ""))
                            ' Workflow and notification happen only after a successful update; a
                            ' failed update does not set the failure flag.
                            blnApproved = objExpense.UpdateExpenseEntry()
                            If blnApproved Then
                                'VID-565,VID-567
                                mdlGProc.gf_WriteToWorkFlow(objExpense.ELID, 7, 2, Session("gs_userID").ToString.Trim, objExpense.EmployeeID, "", "Billing and Payroll", Nothing, Nothing, "", -1)

                                'VID-652
                                larrUsers = Nothing
                                ' Notification needs a non-empty EmployeeID and a user list built
                                ' for that employee.
                                If objExpense.EmployeeID <> "" AndAlso gf_BuildListOfUsersForEmailAndNotification(larrUsers, objExpense.EmployeeID) Then
                                    gf_SendNotification(Page, larrUsers, Session("gs_UserID"), "APPROVE EXPENSE", CType(Session("cnGlobal"), OleDbConnection), "", Nothing)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' With nothing checked, i is 0 and ReDim to -1 yields an empty array, which triggers
            ' the selection alert and exits before any refresh.
            ReDim Preserve lsAccProjectId(i - 1)
            If lsAccProjectId.Length < 1 Then
                Alert.Show("Please select the expense entries to be approved.", "alert", False, "MID", "Alert Panel")
                Exit Sub
            End If
            If IsAllEntriesApprovedNotSuccessufully Then
                lbl_Notapproved = String.Empty
                lbl_Notapproved = "Some of the expense entries were not approved due to the following reason(s):\n\n"
                lbl_Notapproved += "1. They were Billed/Approved and you do not have permission to update such entries. or\n"
                lbl_Notapproved += "2. May have expense entry date prior to the closing date or\n"
                lbl_Notapproved += "3. May have DCAA restriction or\n"
                lbl_Notapproved += "4. Do not have proper permission to update."
                ' The failure text is raised through two Alert.Show calls with different
                ' arguments.
                Alert.Show(lbl_Notapproved, "alert", False, "MID", "Alert Panel")
                Alert.Show(lbl_Notapproved, "", False, "", Page.Title)
            Else
                Alert.Show("Data updated succesfully", "", True, "MID", Page.Title)
            End If

            ' The grid is reloaded from page 0 after full or partial success, so the approved
            ' flags become visible.
            fp_Refresh(0)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    Private Sub lnkClear_Click(sender As Object, e As EventArgs) Handles lnkClear.Click
        ' Clearing only resets the filter checkbox and the cached session tables; the grid is not
        ' rebound here.
        fp_ClearAll()
    End Sub

    Private Sub cmdSearch_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        ' Runs the quick search with the text posted in the event argument field.
        fp_Search()

    End Sub

    Private Sub lnkApprove_Click(sender As Object, e As EventArgs) Handles lnkApprove.Click
        ' Approval works on the checkboxes of the currently bound grid page.
        fp_ApproveExpense()
    End Sub
End Class
