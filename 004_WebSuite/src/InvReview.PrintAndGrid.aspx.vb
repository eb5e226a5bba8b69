Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.IO
Imports MeldaZa
Partial Public Class InvReview
    Inherits BasePage

#Region "Variables"
#End Region

    ''' <summary>
    ''' Fills the caller's table with one report template path per invoice or statement kind, keyed
    ''' "ls_REPORTS_…". Each path comes from gf_GetSettings, with the quoted relative path as the
    ''' default. Returns True on success and False on any error.
    ''' </summary>
    Private Function ff_getInvoiceTemplatesIntoHasTable(ByRef hTable_Invoices As Hashtable) As Boolean
        Dim ad_Data As OleDbConnection
        Try
            ' A table that already has entries is treated as loaded and returned untouched.
            ' Because of this, every Add below runs on an empty table, so duplicate keys cannot
            ' occur. A Nothing table throws here and ends in the Catch.
            If hTable_Invoices.Count <> 0 Then Return True
            ad_Data = Session("cnGlobal")

            hTable_Invoices.Add("ls_REPORTS_FIXEDINV", gf_GetSettings(ad_Data, "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_HOURLYINV", gf_GetSettings(ad_Data, "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_HNTEINV", gf_GetSettings(ad_Data, "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_MARKETINGINV", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_OVERHEADINV", gf_GetSettings(ad_Data, "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_PERCENTAGEINV", gf_GetSettings(ad_Data, "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_RECURRINGINV", gf_GetSettings(ad_Data, "REPORTS_RECURRINGINV", "Fixed Invoices\Fixed Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_RNTEINV", gf_GetSettings(ad_Data, "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_MANUALINV", gf_GetSettings(ad_Data, "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_JOINTINV", gf_GetSettings(ad_Data, "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_COSTPLUSINV", gf_GetSettings(ad_Data, "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False))
            hTable_Invoices.Add("ls_REPORTS_FIXEDST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_HOURLYST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_HNTEST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_MARKETINGST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_OVERHEADST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_PERCENTAGEST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_RECURRINGST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_RNTEST", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
            hTable_Invoices.Add("ls_REPORTS_MANUALST", gf_GetSettings(ad_Data, "REPORTS_MANUALST", "Billing\Statement(by project).rpt", False))
            hTable_Invoices.Add("ls_REPORTS_RETAINERINVOICE", gf_GetSettings(ad_Data, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False))
        Catch ex As Exception
            ' The parameter is ByRef, so the caller's variable becomes Nothing and any entries
            ' added before the failure are lost to it. Callers must check the return value before
            ' using the table.
            hTable_Invoices = Nothing
            Return False
        Finally
        End Try
        Return True
    End Function
    ''' <summary>
    ''' PRorPV is passed straight to gp_PrintReportNET. The printed-flag step below always runs with
    ''' "PRINT", whatever this value is.
    ''' </summary>
    Private Sub fp_Print(ByVal PRorPV As String)
        If Not gridIR Is Nothing Then
            If gridIR.SelectedIndex = -1 Then
                Alert.Show("None of the invoice has been selected. Please check at least one invoice in the below grid.", , , , Page.Title)
                Exit Sub
            End If
        End If

        Dim ls_SelectionFormula As String = ""
        Dim li_Index As Int16
        Dim ls_Printer As String
        Dim ls_Orientation As String
        Dim ls_ParamNames() As String
        Dim ls_ParamVals() As String
        Dim ls_FileName As String
        Session("CalledFrom") = "Billing/InvReview.aspx"
        Dim userEnteredInvoiceTemaplte As String = ""
        If gridIR.SelectedIndex <> -1 Then
            ' A template typed into the selected row's txtInvoiceTemplate overrides the project's
            ' stored template for this print.
            If Not gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate") Is Nothing Then
                If DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim <> "" Then
                    If Session("Mode") = "HOST" Then
                        ' In HOST mode the [[CIOP]] token becomes the per-database custom folder.
                        ' For example, "[[CIOP]]\A.rpc" with path "D:\Data" and DBID "42" gives
                        ' "D:\Data\Custom Invoices\42\A.rpc". That full path is printed as it is.
                        userEnteredInvoiceTemaplte = DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Replace("[[CIOP]]", Session("gs_CustomInvoicesPath") & "\" & "Custom Invoices\" & Session("DBID"))
                        Session("IR_ProjectInvoiceFile") = userEnteredInvoiceTemaplte
                    Else
                        ' Outside HOST mode the text is stored unchanged and
                        ' userEnteredInvoiceTemaplte stays "". The text is therefore later treated
                        ' as relative to InvoicesPath.
                        Session("IR_ProjectInvoiceFile") = DirectCast(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                    End If
                End If
            End If
        End If

        ' Void invoices are refused here only when more than one row is selected. The
        ' single-invoice case is handled by the formula choice below.
        If fpTotalSelectedRows() > 1 Then
            If ff_IsVoidInvoice() Then
                Alert.Show("One or more invoices are Void\n. Please deselect void invoices from selection.", , , , Page.Title)
                Exit Sub
            End If
        End If
        ' This must run before the next lines, which read the multi-invoice formula from
        ' ViewState.
        fp_SetPrintedFlagsandRetreiveFormula()

        'Store the multiple invoice selection formula in a session variable so that it can be adjusted for the custom format

        Session("IR_Selection_FormlaPrintMoreThanOne") = ViewState("IR_SelectionFormulaMultipeInv")
        ' This cuts everything from the last " or " onward, dropping the trailing connector. For
        ' example, "A or B or " becomes "A or B". This runs outside the Try, so a formula without
        ' " or " makes Remove(-1) throw here, unhandled.
        Session("IR_Selection_FormlaPrintMoreThanOne") = Session("IR_Selection_FormlaPrintMoreThanOne").Remove(Session("IR_Selection_FormlaPrintMoreThanOne").LastIndexOf(" or "))

        ls_Printer = ""
        ls_Orientation = ""
        li_Index = 0

        ' ReDim(1) gives two slots. Only slot 0 is filled, and li_Index = 1 is passed along as the
        ' count.
        ReDim ls_ParamNames(1)
        ReDim ls_ParamVals(1)
        ls_FileName = ""

        Dim ls_Param As String = "{?PARAM"
        Dim ls_PartSelectionFormula As String = ""

        ' With a current invoice number and no void row checked, only that invoice's unpaid
        ' transactions are selected. For example, "1001" gives
        ' "{TransactionTable.TransactionInvNum} = '1001' AND  ISNULL({TransactionTable.payID})".
        ' ff_IsVoidInvoice may run twice and alerts when no row is selected.
        If Session("IR_InvNum") <> "" AndAlso ff_IsVoidInvoice() = False Then
            ls_PartSelectionFormula = "{TransactionTable.TransactionInvNum} = '" & Session("IR_InvNum") & "' AND  ISNULL({TransactionTable.payID})"

        ElseIf ff_IsVoidInvoice() = True Then
            ' When a checked row is void, the trimmed multi-invoice formula is used. If neither
            ' branch applies, the formula stays "".
            ls_PartSelectionFormula = Session("IR_Selection_FormlaPrintMoreThanOne")
        End If
        ' BRINOMEX_SHOW_DRAFT is always sent as parameter 0. Only its value depends on
        ' IsDraftInvs.
        If Session("IsDraftInvs") = True Then
            ls_ParamVals(0) = "True"
            ls_ParamNames(0) = "BRINOMEX_SHOW_DRAFT"
            li_Index = 1
        Else
            ls_ParamVals(0) = "False"
            ls_ParamNames(0) = "BRINOMEX_SHOW_DRAFT"
            li_Index = 1
        End If
        Try
            ' A missing IR_ProjectInvoiceFile makes ToString throw. gp_ExceptionHandler then
            ' reports it and nothing is printed.
            ls_FileName = Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile").ToString

            Dim ls_ProjectInvoiceFileForPrint As String
            If userEnteredInvoiceTemaplte <> "" Then
                ls_ProjectInvoiceFileForPrint = System.IO.Path.GetFileNameWithoutExtension(userEnteredInvoiceTemaplte)
            Else
                ls_ProjectInvoiceFileForPrint = System.IO.Path.GetFileNameWithoutExtension(ls_FileName)
            End If
            ' The HOST-mode path is already complete after token substitution, so it is not
            ' prefixed with InvoicesPath.
            If userEnteredInvoiceTemaplte <> "" Then
                gp_PrintReportNET(PRorPV, userEnteredInvoiceTemaplte, ls_PartSelectionFormula, li_Index, ls_ParamNames, ls_ParamVals, "", True)
            Else
                gp_PrintReportNET(PRorPV, ls_FileName, ls_PartSelectionFormula, li_Index, ls_ParamNames, ls_ParamVals, "", True)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
        ' This runs after the Try, even when printing failed, so the next print never reuses this
        ' formula.
        ViewState("IR_SelectionFormulaMultipeInv") = ""
    End Sub
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' Display settings are saved before the refresh reloads the invoices.
        fp_SaveDisplaySettings()
        fp_Refresh()
    End Sub
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' Changing the page size returns to the first page. This keeps the current page index
        ' within the new page count.
        gridIR.CurrentPageIndex = 0
        gridIR.PageSize = ddRows.SelectedValue
        ' The dropdown's index, not its value, is stored per user under NUMBER_OF_ROWS_IR.
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_IR", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        gridIR.SelectedIndex = -1
        ' The grid is rebound from the cached Session("dtIR") rather than requeried. The
        ' invoice-number column and colour coding are applied afterwards because binding recreates
        ' the rows.
        BindGrid(gridIR, Session("dtIR"))
        fp_FillInvNoGridColumn()
        fp_ApplyColorCode()
    End Sub
    Private Sub gridIR_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridIR.Init
        ' Columns 7, 8, 9, 20, 21 and 22 get the "Amount" decimal format. Each column in the first
        ' array pairs with the format at the same position in the second.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridIR.Columns(7), gridIR.Columns(8), gridIR.Columns(9), gridIR.Columns(20), gridIR.Columns(21), gridIR.Columns(22)}, New Object() {"Amount", "Amount", "Amount", "Amount", "Amount", "Amount"})
    End Sub
    Protected Sub gridIR_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemCreated
        ' Header tooltips are set by cell position, so they must follow the grid's column order.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(1).ToolTip = "click to select all"
            e.Item.Cells(2).ToolTip = "Invoice Number"
            e.Item.Cells(3).ToolTip = "Invoice Date"
            e.Item.Cells(4).ToolTip = "Project ID"
            e.Item.Cells(5).ToolTip = "Project Name"
            e.Item.Cells(6).ToolTip = "Net Amount"
            e.Item.Cells(7).ToolTip = "Paid"
            e.Item.Cells(8).ToolTip = "Balance"
            e.Item.Cells(9).ToolTip = "Late Fee"
            e.Item.Cells(10).ToolTip = "Client ID"
            e.Item.Cells(11).ToolTip = "Amount"
            e.Item.Cells(12).ToolTip = "Main Service tax"
            e.Item.Cells(13).ToolTip = "Main Expense tax"
            e.Item.Cells(14).ToolTip = "Total Tax"
            e.Item.Cells(15).ToolTip = "Due Date"
            e.Item.Cells(16).ToolTip = "Over Due Date"
            e.Item.Cells(17).ToolTip = "Is Void Invoice"
            e.Item.Cells(18).ToolTip = "Project Notes"
            e.Item.Cells(19).ToolTip = "Project Manager"
            e.Item.Cells(20).ToolTip = "Retainage Paid"
            e.Item.Cells(21).ToolTip = "Retainage"
            e.Item.Cells(22).ToolTip = "Fixed Fee"
            e.Item.Cells(23).ToolTip = "Submitted By"
            e.Item.Cells(24).ToolTip = "Approved By"
            e.Item.Cells(25).ToolTip = "Approval Status"
            e.Item.Cells(26).ToolTip = "Invoice Template Attached"
            e.Item.Cells(27).ToolTip = "Row"
            e.Item.Cells(28).ToolTip = "Invoice Printed On"
            e.Item.Cells(29).ToolTip = "Invoice Emailed On"
            e.Item.Cells(30).ToolTip = "Reference Number"
            e.Item.Cells(31).ToolTip = "Referal Number"
        End If
        ' Each data row creation resets gi_CustomCount to 5 and replaces objCustomUIIR with a new
        ' instance. The object therefore always refers to the five custom text boxes of the row
        ' created last. Any box the row lacks is Nothing through TryCast.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            gi_CustomCount = 5
            objCustomUIIR = New clsCustomFields
            Dim txtOther1 As TextBox = TryCast(e.Item.FindControl("txtOther1"), TextBox)
            Dim txtOther2 As TextBox = TryCast(e.Item.FindControl("txtOther2"), TextBox)
            Dim txtOther3 As TextBox = TryCast(e.Item.FindControl("txtOther3"), TextBox)
            Dim txtOther4 As TextBox = TryCast(e.Item.FindControl("txtOther4"), TextBox)
            Dim txtOther5 As TextBox = TryCast(e.Item.FindControl("txtOther5"), TextBox)
            objCustomUIIR.CustomTextBoxes = New System.Web.UI.WebControls.TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5}
            objCustomUIIR.CustomModuleID = "Invoice"
            objCustomUIIR.IsPagePostBack = Page.IsPostBack
        End If
    End Sub
    Private Sub gridIR_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridIR.PageIndexChanged
        ' On Error Resume Next lets a failing step be skipped while the remaining steps still run,
        ' so paging never raises an error from here.
        On Error Resume Next
        gridIR.CurrentPageIndex = e.NewPageIndex
        ' The selection is cleared so that a row index from the old page does not select a row on
        ' the new one.
        gridIR.SelectedIndex = -1
        BindGrid(gridIR, Session("dtIR"))
        fp_FillInvNoGridColumn()
        gridIR.SelectedIndex = -1
        fp_ApplyColorCode()
    End Sub
End Class
