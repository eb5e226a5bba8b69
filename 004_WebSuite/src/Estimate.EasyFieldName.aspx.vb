' Partial page code for the estimate screen that turns raw field or filter names and coded field
' values into readable labels, and handles several link clicks on the page. The attach-files link
' builds a popup script from the selected estimate ID, and the email link calls fp_SendEmail. The
' add-activity and add-expense links call fp_CancelEst, then the matching add routine, then
' HideControls. HideControls switches the page between the grid view and the edit panel, using
' Session("EstimateMode") to pick the help page. Other routines show fixed grid columns or lock
' the header fields and row buttons so the estimate cannot be changed.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Data.OleDb
Imports System.Web.Util
Imports System.Web.Mail
Imports BQTimeLock2015Netx64.Util
Imports BQA.BusinessComponents
Imports BQA.UI
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web
Imports System.Text.RegularExpressions

Partial Public Class Estimate
    Inherits WebSuite.BasePage

    ''' <summary>
    ''' Maps an internal column name, or a report formula text, to a friendly label for showing a
    ''' filter. TableName only affects names that occur in more than one table, such as TEDate,
    ''' TEBill or EmployeeID. Neither ByRef argument is assigned here. With no As clause, the return
    ''' type is Object.
    ''' </summary>
    Public Function fp_MakeEasyFieldName(ByRef FilterName As String, ByRef TableName As String)
        Try
            Dim sFilterName As String = ""
            ' Each case literal is upper-cased, so matching ignores case and surrounding blanks: "
            ' tedate " matches the TEDate case.
            Select Case FilterName.Trim.ToUpper
                Case Is = "ClientSince".ToUpper
                    sFilterName = "Client Since"
                Case Is = "EmpDateHired".ToUpper
                    sFilterName = "Date Hired"
                Case Is = "Status".ToUpper
                    sFilterName = "Client Status"
                Case Is = "EmpManager".ToUpper
                    sFilterName = "Employee Manager"
                Case Is = "ELDate".ToUpper
                    sFilterName = "Expense Date"
                Case Is = "PayDate".ToUpper
                    sFilterName = "Payment Date"
                Case Is = "ProjectStartDate".ToUpper
                    sFilterName = "Project Start Date"
                Case Is = "TEDate".ToUpper
                    ' TableName is compared as given, with case and blanks kept, so "TimeExpense"
                    ' falls to the Else label "Time Entry Date".
                    If TableName = "TIMEEXPENSE" Then
                        sFilterName = "Time & ExpenseLog Date"
                    Else
                        sFilterName = "Time Entry Date"
                    End If
                Case Is = "TransactionDate".ToUpper
                    sFilterName = "Transaction Date"
                Case Is = "InvoiceDate".ToUpper
                    sFilterName = "Invoice Date"
                Case Is = "ActivityID".ToUpper
                    sFilterName = "Activity ID"
                Case Is = "ActivityBillable".ToUpper
                    sFilterName = "Activity Billable"
                Case Is = "AGID".ToUpper
                    sFilterName = "Activity Group"
                Case Is = "BudgetID".ToUpper
                    sFilterName = "Budget ID"
                Case Is = "ClientID".ToUpper
                    sFilterName = "Client ID"
                Case Is = "ClientZip".ToUpper
                    sFilterName = "Client Zip Code"
                Case Is = "CGID".ToUpper
                    sFilterName = "Client Group"
                Case Is = "EmpDepartment".ToUpper
                    sFilterName = "Employee Department"
                Case Is = "EmpTitle".ToUpper
                    sFilterName = "Employee Title"
                Case Is = "EGID".ToUpper
                    sFilterName = "Employee Group"
                Case Is = "ExpID".ToUpper
                    sFilterName = "Expense ID"
                Case Is = "XGID".ToUpper
                    sFilterName = "Expense Group"
                Case Is = "ELBillable".ToUpper
                    sFilterName = "Expense Billable"
                Case Is = "ELBilled".ToUpper
                    sFilterName = "Expense Billed Status"
                Case Is = "ExpID".ToUpper
                    sFilterName = "Expense ID"
                Case Is = "ELFlag1".ToUpper
                    sFilterName = "Expense Log Flag 1"
                Case Is = "ELFlag2".ToUpper
                    sFilterName = "Expense Log Flag 2"
                Case Is = "ELFlag3".ToUpper
                    sFilterName = "Expense Log Flag 3"
                Case Is = "ELPosted".ToUpper
                    sFilterName = "Expense Approved"
                Case Is = "ProjectID".ToUpper
                    sFilterName = "Project ID"
                Case Is = "FSID".ToUpper
                    sFilterName = "Fee Schedule ID"
                Case Is = "PayID".ToUpper
                    sFilterName = "Payment ID"
                Case Is = "PayRetainer".ToUpper
                    sFilterName = "Payment Retainer"
                Case Is = "BudgetID".ToUpper
                    sFilterName = "Budget ID"
                Case Is = "ProjectConType".ToUpper
                    sFilterName = "Contract Type"
                Case Is = "ProjectStatus".ToUpper
                    sFilterName = "Project Status"
                Case Is = "PGID".ToUpper
                    sFilterName = "Project Group"
                Case Is = "ActivityID".ToUpper
                    sFilterName = "Activity ID"
                Case Is = "TEBill".ToUpper
                    ' This case and the ones below test for "TIMEENTRY" exactly; any other table,
                    ' including Nothing, gets the combined Time/Expense wording.
                    If TableName = "TIMEENTRY" Then
                        sFilterName = "Time Entry Billable"
                    Else
                        sFilterName = "Time/Expense Billable"
                    End If
                Case Is = "TEBillStatus".ToUpper
                    If TableName = "TIMEENTRY" Then
                        sFilterName = "Time Entry Bill Status"
                    Else
                        sFilterName = "Time/Expense Bill Status"
                    End If
                Case Is = "EmployeeID".ToUpper
                    ' EmployeeID means the project manager only when the table is PROJECT; any
                    ' other table gives "Employee ID".
                    If TableName = "PROJECT" Then
                        sFilterName = "Project Manager"
                    Else
                        sFilterName = "Employee ID"
                    End If
                Case Is = "TEXtraWork".ToUpper
                    sFilterName = "Extra Work"
                Case Is = "TEPosted".ToUpper
                    If TableName = "TIMEENTRY" Then
                        sFilterName = "Time Entry Approved"
                    Else
                        sFilterName = "Time/Expense Approved"
                    End If
                Case Is = "TEFlag1".ToUpper
                    If TableName = "TIMEENTRY" Then
                        sFilterName = "Time Entry Flag 1"
                    Else
                        sFilterName = "Time/Expense Flag 1"
                    End If
                Case Is = "TEFlag2".ToUpper
                    If TableName = "TIMEENTRY" Then
                        sFilterName = "Time Entry Flag 2"
                    Else
                        sFilterName = "Time/Expense Flag 2"
                    End If
                Case Is = "TEFlag3".ToUpper
                    If TableName = "TIMEENTRY" Then
                        sFilterName = "Time Entry Flag 3"
                    Else
                        sFilterName = "Time/Expense Flag 3"
                    End If
                Case Is = "TEOT".ToUpper
                    sFilterName = "Overtime"
                Case Is = "TransactionInvNum".ToUpper
                    sFilterName = "Invoice Number"
                Case Is = "PayID".ToUpper
                    sFilterName = "Transaction Pay ID"
                Case Is = "ParentProjectID".ToUpper
                    sFilterName = "Parent Project ID"
                Case Is = "EmpOther1".ToUpper, Is = "EmpOther2".ToUpper, Is = "EmpOther3".ToUpper, Is = "EmpOther4".ToUpper, Is = "EmpOther5".ToUpper
                    ' The digit is taken from the last character of the trimmed FilterName, so
                    ' surrounding blanks are ignored. "EmpOther3" gives "Employee Other 3".
                    sFilterName = "Employee Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case Is = "ClientOther1".ToUpper, Is = "ClientOther2".ToUpper, Is = "ClientOther3".ToUpper, Is = "ClientOther4".ToUpper, Is = "ClientOther5".ToUpper
                    sFilterName = "Client Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                ' Follows the same last-character rule as the employee and client groups, but
                ' accepts seven numbered fields instead of five; "projectother7" gives "Project
                ' Other 7".
                Case Is = "ProjectOther1".ToUpper, Is = "ProjectOther2".ToUpper, Is = "ProjectOther3".ToUpper, Is = "ProjectOther4".ToUpper, Is = "ProjectOther5".ToUpper, Is = "ProjectOther6".ToUpper, Is = "ProjectOther7".ToUpper
                    sFilterName = "Project Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case Is = "PayMethod".ToUpper
                    sFilterName = "Payment Method"
                Case Is = "IsInActive".ToUpper
                    ' TableName is upper-cased here, so "activity" also matches. Any other table,
                    ' including an empty one, gets the expense label. A Nothing TableName throws
                    ' at this point, and the Catch below then returns FilterName.
                    If TableName.ToUpper = "ACTIVITY" Then
                        sFilterName = "Activity Is Inactive"
                    Else
                        sFilterName = "Expense Is Inactive"
                    End If
                ' Whole formula strings are matched after upper-casing and trimming, so the
                ' spacing and braces inside them must match exactly. Either grouping, by ClientID
                ' or by ProjectID, gives "Amount Billed".
                Case Is = "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ClientID})".ToUpper, Is = "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ProjectID})".ToUpper
                    sFilterName = "Amount Billed"
                Case Is = "Sum ({@Amount}, {TimeEntry.EmployeeID})".ToUpper
                    sFilterName = "Billable Amount"
                Case Is = "DataTbl".ToUpper
                    sFilterName = "Entry Type"
                Case Is = "LineNumber".ToUpper
                    sFilterName = "Entry Line Number"
                Case Is = "Maximum ({VendorBill.BillNumber}, {TimeExpense.VendorBillID})".ToUpper
                    sFilterName = "Vendor Bill Number"
                ' The literal is already upper case, including the doubled quotes that stand for
                ' the quoted MONTHLY argument, so ToUpper leaves it unchanged.
                Case Is = "MAXIMUM ({TRANSACTIONTABLE.INVOICEDATE}, {TRANSACTIONTABLE.INVOICEDATE}, ""MONTHLY"")".ToUpper
                    sFilterName = "Invoice Date Month"
                Case Is = "Maximum ({TransactionTable.ProjectID}, {TransactionTable.TransactionInvNum})".ToUpper
                    sFilterName = "Project ID On Invoice"
                Case Is = "Maximum ({@Emp_Name}, {@Emp_Name})".ToUpper
                    sFilterName = "Employee Name"
                ' An unknown name is returned as it was passed in, not trimmed or upper-cased, so
                ' callers can pass any column name through safely.
                Case Else
                    sFilterName = FilterName
            End Select
            Return sFilterName
        Catch ex As Exception
            ' A Nothing FilterName fails at Trim. In that case, and for any other exception, the
            ' input is returned unchanged, so the caller always gets back either a label or the
            ' original name.
            Return FilterName
        End Try
    End Function
    ''' <summary>
    ''' Turns a stored code for the given field into display text. FieldName is matched ignoring
    ''' case and surrounding blanks. Value is compared as given, with case and blanks kept, so " -1"
    ''' or "p" count as the false branch. Unknown fields return Value unchanged.
    ''' </summary>
    Public Function fp_MakeEasyFieldValue(ByRef FieldName As String, ByRef Value As String)
        Try
            Dim sValue As String = ""
            Select Case FieldName.Trim.ToUpper
                Case Is = "PAYMETHOD"
                    ' The payment method codes are mostly numeric strings, but "A" means
                    ' use-retainer. Codes 10 and 11, or any code not listed, fall to the Else
                    ' branch and are shown as the raw code.
                    Select Case Value
                        Case Is = "1"
                            ' The cheque label comes from session data rather than a fixed word.
                            ' If the entry is missing, CStr gives an empty string.
                            sValue = CStr(HttpContext.Current.Session("CMainCheck"))
                        Case Is = "2"
                            sValue = "Cash"
                        Case Is = "3"
                            sValue = "Credit"
                        Case Is = "4"
                            sValue = "Writeoff"
                        Case Is = "5"
                            sValue = "Other"
                        Case Is = "6"
                            sValue = "Debit"
                        Case Is = "7"
                            sValue = "Credit Card"
                        Case Is = "8"
                            sValue = "EFT"
                        Case Is = "9"
                            sValue = "Money Order"
                        Case Is = "A"
                            sValue = "Use Retainer"
                        Case Is = "12"
                            sValue = "PayPal"
                        Case Is = "13"
                            ' Code 13 prefixes "E-" to the same session label. With the entry
                            ' missing, concatenating Nothing yields just "E-".
                            sValue = "E-" & Session("CMainCheck")
                        Case Is = "14"
                            sValue = "Wire Transfer"
                        Case Else
                            sValue = Value
                    End Select
                    Return sValue
                Case Is = "TEBILL"
                    ' Boolean flags are stored as "-1" for true, the value VB gives True. Every
                    ' other value, including "0" and "", reads as Non-Billable.
                    If Value = "-1" Then
                        sValue = "Billable"
                    Else
                        sValue = "Non-Billable"
                    End If
                    Return sValue
                Case Is = "ActivityBillable".ToUpper
                    If Value = "-1" Then
                        sValue = "Billable"
                    Else
                        sValue = "Non-Billable"
                    End If
                    Return sValue
                Case Is = "ELBillable".ToUpper
                    If Value = "-1" Then
                        sValue = "Billable"
                    Else
                        sValue = "Non-Billable"
                    End If
                    Return sValue
                Case Is = "ELBilled".ToUpper
                    ' Bill status uses the letter code "P" for billed. Any other value, including
                    ' blank, is treated as un-billed.
                    If Value = "P" Then
                        sValue = "Billed"
                    Else
                        sValue = "Un-Billed"
                    End If
                    Return sValue
                Case Is = "ELPosted".ToUpper
                    ' The Yes/No flags below follow the same "-1" means true rule. For example,
                    ' ELPosted "0" gives "No".
                    If Value = "-1" Then
                        sValue = "Yes"
                    Else
                        sValue = "No"
                    End If
                    Return sValue
                Case Is = "PayRetainer".ToUpper
                    If Value = "-1" Then
                        sValue = "Yes"
                    Else
                        sValue = "No"
                    End If
                    Return sValue
                Case Is = "TEBillStatus".ToUpper
                    If Value = "P" Then
                        sValue = "Billed"
                    Else
                        sValue = "Un-Billed"
                    End If
                    Return sValue
                Case Is = "TEXtraWork".ToUpper
                    If Value = "-1" Then
                        sValue = "Yes"
                    Else
                        sValue = "No"
                    End If
                    Return sValue
                Case Is = "TEPosted".ToUpper
                    If Value = "-1" Then
                        sValue = "Yes"
                    Else
                        sValue = "No"
                    End If
                    Return sValue
                Case Is = "TEOT".ToUpper
                    If Value = "-1" Then
                        sValue = "Yes"
                    Else
                        sValue = "No"
                    End If
                    Return sValue
                Case Is = "TEOT".ToUpper
                    If Value = "-1" Then
                        sValue = "Yes"
                    Else
                        sValue = "No"
                    End If
                    Return sValue
                Case Else
                    ' Fields without a mapping keep their stored value, so date or ID filters
                    ' display as they are.
                    sValue = Value
                    Return sValue
            End Select
            Return sValue
        Catch ex As Exception
            ' A Nothing FieldName throws at Trim, and the raw value is returned instead.
            Return Value
        End Try
    End Function
    ''' <summary>
    ''' Opens the file attachment window for the selected estimate. It does nothing when the list
    ''' has no selection or the selected value is empty.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        If ddEstimateId.SelectedIndex <> -1 Then
            Dim sID As String = ddEstimateId.SelectedItem.Value
            ' The ID is URL-escaped before it goes into the query string, and attachment Type 14
            ' is fixed for estimates. The window name and the window.open feature string come from
            ' Session("FileLinkingWindowsOpenParams"), which must hold valid JavaScript arguments.
            Dim sScript As String = "<script language=Javascript> " & "var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(sID)
            sScript = sScript & "&Type=" & 14 & "'"
            If sID <> "" Then
                ' The block is registered under the key "MyWin", so only the first registration
                ' with this key in a request is emitted.
                ClientScript.RegisterClientScriptBlock(GetType(Estimate), "MyWin", sScript & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</" & "script>")
            End If
        End If
    End Sub
    Protected Sub lnkEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmail.Click
        fp_SendEmail()
    End Sub
    ''' <summary>
    ''' Toggles between two layouts. "Hide Edit Panel" shows the grids, bottom panel and section
    ''' links and re-enables the estimate picker. "Hide Grid" does the reverse for editing a line.
    ''' The mode is compared ignoring case and blanks; any other text leaves the page unchanged.
    ''' </summary>
    Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Dim sMode As String = pMode.Trim.ToUpper
        If sMode = "Hide Edit Panel".Trim.ToUpper Then
            pnlEditPanel.Style.Add("display", "none")
            pnlEditPanel.Style.Add("top", "160px")
            gridService.Style.Add("display", "block")
            GridExpense.Style.Add("display", "block")
            pnlBottom.Style.Add("display", "block")
            pnlBottom.Style.Add("top", "0px")
            pnlEditTB.Style.Add("display", "none")
            pnlEditTB.Style.Add("top", "0px")
            ddEstimateId.Enabled = True

            ' Restores the page-level help target, which the edit mode replaces with a service or
            ' expense help page on the edit toolbar link.
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/estimate.htm',false)")
            lnkservices.Visible = True
            lnkExpenses.Visible = True
            Panel3.Visible = True
            Panel4.Visible = True
            lnkClose.Visible = False

        ElseIf sMode = "Hide Grid".Trim.ToUpper Then
            ' The help page follows the current line type in Session("EstimateMode"). For any
            ' other mode, the edit help link keeps whatever href it already had.
            If Session("EstimateMode") = "New Activity" Or Session("EstimateMode") = "Edit Activity" Then
                lnkHelpEditTB.Attributes.Add("href", "javascript:DisplayHelp('/estimate_service.htm',false)")
            ElseIf Session("EstimateMode") = "New Expense" Or Session("EstimateMode") = "Edit Expense" Then
                lnkHelpEditTB.Attributes.Add("href", "javascript:DisplayHelp('/estimate_expense.htm',false)")
            End If

            ' The estimate picker is locked while a line is being edited, so the edit panel cannot
            ' be left pointing at a different estimate.
            ddEstimateId.Enabled = False
            pnlEditPanel.Style.Add("display", "block")
            pnlEditPanel.Style.Add("top", "245px")
            gridService.Style.Add("display", "none")
            GridExpense.Style.Add("display", "none")
            pnlBottom.Style.Add("display", "none")
            pnlBottom.Style.Add("top", "0px")
            pnlEditTB.Style.Add("display", "block")
            pnlEditTB.Style.Add("top", "0px")
            lnkservices.Visible = False
            lnkExpenses.Visible = False
            Panel3.Visible = False
            Panel4.Visible = False
            lnkClose.Visible = True
        End If

    End Sub
    Protected Sub lnkReturnEditTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkReturnEditTB.Click
        HideControls("Hide Edit Panel")
    End Sub
    ''' <summary>
    ''' The order matters: any pending edit is cancelled first, then a new activity line is started,
    ''' and HideControls runs last so the help link reflects the session mode left by the add step.
    ''' </summary>
    Protected Sub lnkAddNewActivityEditTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNewActivityEditTB.Click
        fp_CancelEst()
        fp_AddActivity()
        HideControls("Hide Grid")
    End Sub
    ''' <summary>
    ''' Same sequence as the activity handler, but it starts a new expense line.
    ''' </summary>
    Protected Sub lnkAddNewExpenseEditTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNewExpenseEditTB.Click
        fp_CancelEst()
        fp_AddExpense()
        HideControls("Hide Grid")
    End Sub
    Protected Sub lnkPrintEditTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintEditTB.Click
        ' Opens the estimate details report through the shared report helper, using the current
        ' session and page.
        gp_OpenReport("\Budget\Estimate Details.rpt", Session, Me.Page, True, False)
    End Sub
    Protected Sub txtcreatedby_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcreatedby.TextChanged
        ' After the creator text changes and posts back, focus moves to the approval checkbox so
        ' data entry continues in tab order.
        chkApprove.Focus()
    End Sub
    ''' <summary>
    ''' Shows fixed positions in each grid's column collection: 8 to 10 in the services grid and 12
    ''' to 14 in the expense grid. Adding or reordering template columns would change which columns
    ''' these indexes reach.
    ''' </summary>
    Private Sub fp_VisibleColumns()
        gridService.Columns(8).Visible = True
        gridService.Columns(9).Visible = True
        gridService.Columns(10).Visible = True

        GridExpense.Columns(12).Visible = True
        GridExpense.Columns(13).Visible = True
        GridExpense.Columns(14).Visible = True
    End Sub
    ''' <summary>
    ''' Puts the estimate header into a read-only state. It clears the selection, status, creator
    ''' and description, disables the entry controls, hides the toolbar, and hides the edit and
    ''' delete buttons on every data row of both grids.
    ''' </summary>
    Sub fp_disableDDsforMain()
        ' Any exception is swallowed. A row that lacks the named button makes CType return
        ' Nothing, and setting Enabled then throws, so every later row and the expense grid keep
        ' their buttons.
        Try
            lnkbtnshowbudget.Visible = False
            ddEstimateId.ClearSelection()
            ddEstimateId.Enabled = False
            ddStatus.ClearSelection()
            ddStatus.Enabled = False
            txtcreatedby.Text = ""
            txtcreatedby.Enabled = False
            txEstimateDesc.Text = ""
            txEstimateDesc.Enabled = False
            txtMiscAmt.Enabled = False
            chkApprove.Enabled = False
            toolbar.Visible = False

            For intCount As Integer = 0 To gridService.Items.Count - 1
                ' Only data rows (Item, AlternatingItem and EditItem) carry the row buttons;
                ' header, footer and pager rows are skipped. Or here evaluates all three tests,
                ' which is harmless because none has side effects.
                If gridService.Items(intCount).ItemType = ListItemType.Item Or _
                    gridService.Items(intCount).ItemType = ListItemType.EditItem _
                    Or gridService.Items(intCount).ItemType = ListItemType.AlternatingItem Then
                    ' Buttons are both disabled and hidden, so a button made visible again by
                    ' other code still cannot post back a command.
                    CType(gridService.Items(intCount).FindControl("imgEditSrvc"), LinkButton).Enabled = False
                    CType(gridService.Items(intCount).FindControl("imgDeleteButtonSrvc"), LinkButton).Enabled = False
                    CType(gridService.Items(intCount).FindControl("imgEditSrvc"), LinkButton).Visible = False
                    CType(gridService.Items(intCount).FindControl("imgDeleteButtonSrvc"), LinkButton).Visible = False
                End If
            Next

            'ExpenseGrid
            For intCount As Integer = 0 To GridExpense.Items.Count - 1
                ' Same row filter as the services grid; the expense rows use their own control IDs
                ' for the edit and delete buttons.
                If GridExpense.Items(intCount).ItemType = ListItemType.Item Or _
                    GridExpense.Items(intCount).ItemType = ListItemType.EditItem _
                    Or GridExpense.Items(intCount).ItemType = ListItemType.AlternatingItem Then
                    CType(GridExpense.Items(intCount).FindControl("imgEditExpense"), LinkButton).Enabled = False
                    CType(GridExpense.Items(intCount).FindControl("imgDeleteButtonExpense"), LinkButton).Enabled = False
                    CType(GridExpense.Items(intCount).FindControl("imgEditExpense"), LinkButton).Visible = False
                    CType(GridExpense.Items(intCount).FindControl("imgDeleteButtonExpense"), LinkButton).Visible = False
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

End Class
